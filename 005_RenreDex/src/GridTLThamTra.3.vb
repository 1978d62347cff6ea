' Drives a grid control's mouse handling and recalculates quantity values in its data rows. Mouse
' down sets an anchor cell (StartSelectedCell) and the selection (RangeSelected). Mouse move
' stretches the selection from that anchor, and mouse up raises the final RangeSelectionChanged
' event. A press on a column's right edge in the header instead sets MouseMode to "Resize Column"
' and records the column. Move then draws a dotted guide line, and up applies the new width and
' clears the mode. ProductDaiRongCao multiplies a row's dimension cells, TinhLaiCongThucDGKL
' writes the result and a PRODUCT formula into KLPhu, and SUM_KL adds KLPhu values across a band
' of rows.
Imports BrameNix
Imports MiraLio
Imports RenreDex.Zendaria.EtaData
Partial Class GridTLThamTra
    Inherits System.Windows.Forms.UserControl
    Friend WithEvents pn_Bottom As System.Windows.Forms.Panel
    'Doan xu dung de ve cac duong pen selected range
    Private GridDotPen As Pen
    ''' <summary>
    ''' Column positions in each DataRow that ProductDaiRongCao reads as factors and SUM_KL reads as
    ''' the quantity to add.
    ''' </summary>
    Friend ColIndex_SoCK As Integer
    Friend ColIndex_Dai As Integer
    Friend ColIndex_Rong As Integer
    Friend ColIndex_Cao As Integer
    Friend ColIndex_HSPhu As Integer
    Friend ColIndex_KLPhu As Integer
    ''' <summary>
    ''' Anchor cell from the last plain (non-Shift) mouse down; Shift+click and left-drag both build
    ''' the selection from this cell to the cell under the pointer.
    ''' </summary>
    Friend StartSelectedCell As WelroVan.Range
    ''' <summary>
    ''' Pointer position at mouse down; on mouse up the difference e.X - MouseDownPoint.X is the
    ''' amount added to the column width.
    ''' </summary>
    Private MouseDownPoint As Point
    Public Event BeforeRangeSelectionChanged As BeforeRangeSelectionChangedEventHandler
    Public Event RangeSelectionChanged As RangeSelectionChangedEventHandler
    ''' <summary>
    ''' Holds "Resize Column" from a header press on a column edge until the next left mouse up
    ''' applies the width; otherwise it is empty or unset.
    ''' </summary>
    Private MouseMode As String
    ''' <summary>
    ''' X of the last drawn guide line; once it is positive, each move refreshes Pic_Main first so
    ''' the earlier line is erased.
    ''' </summary>
    Private FrontX As Integer
    ''' <summary>
    ''' Column whose right edge was pressed, and its left edge; the guide line is drawn only to the
    ''' right of that left edge.
    ''' </summary>
    Private MouseDownColumn As Integer
    Private MouseDownColumnLeft As Integer
    ''' <summary>
    ''' Set False for a right click inside the selection away from column 0, and True just before
    ''' the state menu is shown.
    ''' </summary>
    Private CMS_Grid_Opening_Cancel As Boolean

    ''' <summary>
    ''' Every step runs inside one Try; an exception is discarded, and MeLoadOK is set only if all
    ''' steps before it succeed.
    ''' </summary>
    Private Sub GridTLThamTra_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            Pic_Main.BackColor = Color.White
            Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_Cross
            CMS_Grid.Renderer = New clsMenuRenderer
            CMS_State.Renderer = New clsMenuRenderer
            'Doan xu dung de ve cac duong pen selected range
            GridDotPen.DashStyle = Drawing2D.DashStyle.Dot

            'Doan xu dung de ve cac duong thang cua dia chi so thu tu row o cot 0
            SheetView.RowHeaderWidth = RowHeaderWidth
            SheetView.ColumnHeaderHeight = ColumnHeaderHeight
            SheetView.StartDataRow = StartDataRow

            'Doan tinh chieu rong cot tai day
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)

            'Doan khai bao txt_Focus
            'Can cho focus xuat hien vo nhin thay
            txt_Focus.BorderStyle = BorderStyle.None
            txt_Focus.Multiline = True
            ' Puts the focus textbox fully left of the visible area (its right edge lands at -3),
            ' so it can hold keyboard focus unseen.
            txt_Focus.Left = 0 - (txt_Focus.Width + 3)

            MeLoadOK = True
        Catch ex As Exception
        End Try
    End Sub


    Private Sub pn_Bottom_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pn_Bottom.Paint
        ' Draws a silver separator across the top edge of the bottom panel.
        e.Graphics.DrawLine(Pens.Silver, 0, 0, pn_Bottom.Width, 0)
    End Sub


    Private Sub Me_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        Try
            ' Repaints the whole grid on every resize; drawing errors are ignored.
            Draw()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Pic_Main_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDoubleClick
        Dim IsEmpty As Boolean = True
        If _Data IsNot Nothing Then IsEmpty = (_Data.Rows.Count = 0)
    End Sub

    Private Sub Pic_Main_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDown
        Dim oldRange As WelroVan.Range

        If e.Button = Windows.Forms.MouseButtons.Right Then
            oldRange = GetRange(e.Location, False)
            ' A right click inside the current selection keeps it. On column 0 the handler ends at
            ' once; on other columns it also ends, letting the sheet's right-click menu open.
            If RangeSelected IsNot Nothing AndAlso RangeSelected.ContainsCell(oldRange) Then
                If RangeSelected.ColumnIndex = 0 Then
                    GoTo BoQuaHanhDongBen_Duoi_
                Else
                    'Khac cot Maso nhung van nam trong selected range thi-> ko doi selected range--> Thi show sheet right menu
                    CMS_Grid_Opening_Cancel = False
                    GoTo BoQuaHanhDongBen_Duoi_
                End If
            End If
        End If

        'Truoc tien ta phai cho object tuong tac truoc neu co khoi tuong tac
        RaiseEvent BeforeRangeSelectionChanged()
        'Khi la chuot trai-->End Edit
        If _IsEditing Then EndEdit()
        'va hoac khi la chuot phai vao vung ngoai RangeSelected

        'Bo chon range truoc do
        SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)

        ' The anchor is not moved here, so repeated Shift+clicks all extend from the same starting
        ' cell.
        If My.Computer.Keyboard.ShiftKeyDown Then
            'Shift+Left Click
            RangeSelected = GetRange(StartSelectedCell, GetRange(e.Location, False))
        Else
            MouseDownPoint = e.Location
            StartSelectedCell = GetRange(e.Location, False)

            ' The resize cursor is set by MouseMove only over a column's right edge in the header.
            ' Pressing there starts a resize and leaves the selection untouched.
            If e.Y < ColumnHeaderHeight AndAlso Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_VE_SIZEB Then
                MouseMode = "Resize Column"
                MouseDownColumn = MouseInColumnRight(e.Location)
                MouseDownColumnLeft = ColumnLeft(MouseDownColumn)
                Exit Sub
            Else
                ' Left Click
                RangeSelected = GetRange(e.Location, False)
            End If
        End If
        'Ve selected range cua chuot trai tra moi
        SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
        ' Gives the off-screen textbox focus so keystrokes reach the grid.
        txt_Focus.Focus()

        Dim RowView As Integer = SheetView.GetRowIndexFromY(e.Y, -1)
        If _Data.Rows.Count > 0 AndAlso RangeSelected IsNot Nothing Then
            If RangeSelected.ColumnIndex = 0 Then
                Dim R As DataRow = Me.Item(RangeSelected.RowIndex)
                If R IsNot Nothing Then
                    'Doan nay show ra cai tooltip Error Data
                    Dim SoHieuCongTac As New WelroVan.Range(-1, -1, 0, 0)
                    ' MSCV is parsed through a Range and its Value is used, trimmed and
                    ' upper-cased. Rows whose code is empty, "HM", "THM", "*" or "T*" get no
                    ' status tooltip.
                    Dim MSCV As String = Converts.ToStr(R("MSCV"), "")
                    SoHieuCongTac.FromStr(1, 1, MSCV)
                    MSCV = Converts.ToStr(SoHieuCongTac.Value, "").ToUpper.Trim
                    If MSCV <> "" And MSCV <> "HM" And MSCV <> "THM" And _
                        MSCV <> "*" And MSCV <> "T*" Then
                        ' The State column chooses the tooltip: "OK", "Error" or "Warnning". Any
                        ' other value only hides the tooltip now showing.
                        Dim ErrorDesc As String = Converts.ToStr(R("State"), "")
                        ToolTip1.Hide(Pic_Main)
                        If ErrorDesc = "OK" Then
                            With ToolTip1
                                .SetToolTip(Pic_Main, "Công tác bạn đang chọn đúng so với dữ liệu trong đơn giá.")
                                .ToolTipIcon = ToolTipIcon.Info
                                .ToolTipTitle = "Công tác đúng"
                            End With
                        ElseIf ErrorDesc = "Error" Then
                            With ToolTip1
                                .SetToolTip(Pic_Main, "Công tác bạn đang chọn bị sai lệch so với đơn giá gốc.")
                                .ToolTipIcon = ToolTipIcon.Error
                                .ToolTipTitle = "Công tác bị sai"
                            End With
                        ElseIf ErrorDesc = "Warnning" Then
                            With ToolTip1
                                .SetToolTip(Pic_Main, "Công tác bạn đang chọn chưa được Thẩm tra vì không tìm thấy đơn giá phù hợp.")
                                .ToolTipIcon = ToolTipIcon.Warning
                                .ToolTipTitle = "Công tác chưa Thẩm tra được"
                            End With
                        End If
                    End If
                End If
            Else
                'GUI TON BO GIA TRI ROW INDEX RA NGOAI
                'la nhieu dong chuyen thanh "3R x 2C"
                If RangeSelected.RowIndex > 0 Then
                    ' A press in a column other than 0 raises an event with a size label and the
                    ' first row's DataRow. For example, 3 rows by 2 columns gives "3R x 2C". This
                    ' happens only when RowIndex is above 0.
                    RaiseEvent RangeSelectionChanged(RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C", Me.Item(RangeSelected.RowIndex), RangeSelected)
                End If
            End If
        End If

        ' A right click in column 0 at row index 5 or beyond opens the state menu at the pointer,
        ' after setting the menu flag.
        If (e.Button = System.Windows.Forms.MouseButtons.Right) AndAlso RangeSelected.ColumnIndex = 0 AndAlso RangeSelected.RowIndex >= 5 Then
Show_Sheet_Right_Menu_:
            CMS_Grid_Opening_Cancel = True
            CMS_State.Show(Pic_Main, e.Location)
        End If

        'Dam bao cho cac su kien khac hieu ung MouseDown cua chuot trai ung voi 1 Click len table export du toan\du lieu
BoQuaHanhDongBen_Duoi_:
    End Sub

    ''' <summary>
    ''' Ham bat su kien Move cua chuot
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Pic_Main_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseMove
        ' Forwards the move so the control's own MouseMove event reaches its subscribers.
        Me.OnMouseMove(e)

        Try
            If e.Y < ColumnHeaderHeight Then
                'Resize Columns
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    If MouseMode = "Resize Column" Then
                        Using LineGr As Graphics = Pic_Main.CreateGraphics()
                        ' Lines drawn with CreateGraphics do not survive a repaint, so Refresh
                        ' clears the previous guide line before the new one is drawn.
                        If FrontX > 0 Then Pic_Main.Refresh()
                        If e.X > MouseDownColumnLeft Then
                            FrontX = e.X
                            LineGr.DrawLine(GridDotPen, e.X, 0, e.X, Pic_Main.Height - 1)
                        End If
                        End Using
                    End If
                Else
                    ' Without a left button in the header, the cursor only signals what a press
                    ' would do: resize on a column edge, the down cursor elsewhere.
                    If MouseInColumnRight(e.Location) >= 0 Then
                        If Pic_Main.Cursor <> MiraLio.Skins.Cursors.mCursors.Cursor_VE_SIZEB Then Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_VE_SIZEB
                    Else
                        If Pic_Main.Cursor <> MiraLio.Skins.Cursors.mCursors.Cursor_Down Then Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_Down
                    End If
                End If
            Else
                If Pic_Main.Cursor <> MiraLio.Skins.Cursors.mCursors.Cursor_Cross Then Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_Cross
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    ' The selection runs from the anchor cell to the cell under the pointer,
                    ' whichever way the drag goes.
                    Dim moRange As WelroVan.Range = GetRange(StartSelectedCell, GetRange(e.Location, True))
                    ' A sum of 2 means 1 row and 1 column, a single cell. Its label is the column
                    ' text from mMath.ABCHex followed by the 1-based row number (RowIndex + 1).
                    If moRange.ColumnCount + moRange.RowCount = 2 Then
                        ' Events fire only for rows from index 5 on, the same lower bound
                        ' TinhLaiCongThucDGKL uses.
                        If RowCount > 0 AndAlso RangeSelected IsNot Nothing AndAlso moRange.RowIndex > 4 Then
                            RaiseEvent RangeSelectionChanged(mMath.ABCHex(moRange.ColumnIndex) & (moRange.RowIndex + 1), Me.Item(moRange.RowIndex), moRange)
                        End If
                    Else
                        'Neu la 1 dong-->Select ten cach 1 dong
                        'la nhieu dong chuyen thanh "3R x 2C"
                        If RowCount > 0 AndAlso RangeSelected IsNot Nothing AndAlso moRange.RowIndex > 4 Then
                            RaiseEvent RangeSelectionChanged(moRange.RowCount & "R x " & moRange.ColumnCount & "C", Me.Item(moRange.RowIndex), moRange)
                        End If
                    End If

                    ' Work is done only when the dragged range differs from the current one in
                    ' start row, row count, start column or column count.
                    If RangeSelected IsNot Nothing AndAlso (moRange.RowIndex <> RangeSelected.RowIndex Or moRange.RowCount <> RangeSelected.RowCount Or moRange.ColumnIndex <> RangeSelected.ColumnIndex Or moRange.ColumnCount <> RangeSelected.ColumnCount) Then
                        ' Rows 5 up to StartRow-1 are only reassigned and shown by the Refresh
                        ' below. Other rows erase the old outline and draw the new one explicitly.
                        If moRange.RowIndex > 4 And moRange.RowIndex < StartRow Then
                            RangeSelected = moRange
                        Else
                            'Xoa bo cac doan thang tre tro trong chuot truoc do # null
                            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                            RangeSelected = moRange
                            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
                        End If
                        Pic_Main.Refresh()
                    End If
                End If
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaM.Pic_Main_MouseMove", "", Nothing)
        End Try

    End Sub
    Private Sub Pic_Main_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseUp
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                If MouseMode = "Resize Column" Then
                    ' New width is the old width plus the drag distance. For example, 80 wide,
                    ' pressed at X 300 and released at X 260 gives 40. Released at X 200 gives
                    ' -20, which is clamped to 1.
                    Dim NewWidth As Integer = ColWidths(MouseDownColumn) + e.X - MouseDownPoint.X
                    If NewWidth <= 0 Then NewWidth = 1
                    ColWidths(MouseDownColumn) = NewWidth
                    ' Column positions are rebuilt from the new widths, then the scroll map and
                    ' the whole grid are refreshed.
                    SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
                    RefreshScrollMap()
                    Draw()
                    MouseMode = ""
                End If
                'Cac doan ma ben MouseUp chi lap dung 1 lan

                If My.Computer.Keyboard.ShiftKeyDown = False AndAlso RangeSelected IsNot Nothing AndAlso RowCount > 0 AndAlso RangeSelected.RowIndex >= 0 Then
                    RaiseEvent RangeSelectionChanged(mMath.ABCHex(RangeSelected.ColumnIndex) & (RangeSelected.RowIndex + 1), Me.Item(RangeSelected.RowIndex), RangeSelected)
                End If
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaM.Pic_Main_MouseUp", "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Multiplies the nonzero numeric values of the SoCK, Dai, Rong, Cao and HSPhu cells, reading
    ''' each through Range.FromStr and Value. The factors are also joined into BieuThuc. For
    ''' example, 2, 3, empty, 0.5 and 0 give 3 and "2*3*0.5". Blank, zero or non-numeric cells are
    ''' skipped.
    ''' </summary>
    Private Function ProductDaiRongCao(ByVal R As DataRow, Optional ByRef BieuThuc As String = "") As Double
        Try
            Dim KhoaSo As New WelroVan.Range(-1, -1, 0, 0)
            Dim Str As String
            ProductDaiRongCao = 1
            Dim DataError As Boolean = False
            BieuThuc = ""

            Str = Converts.ToStr(R.Item(ColIndex_SoCK), "")
            KhoaSo.FromStr(1, 1, Str)
            Dim CellValue As Double = Converts.ToDbl(KhoaSo.Value, 0)
            If CellValue <> 0 Then
                ProductDaiRongCao *= CellValue
                ' Once any factor is used the result is kept; with no factors the product stays at
                ' its starting 1 and is reset to 0 below.
                DataError = True
                BieuThuc &= "*" & CellValue
            End If

            Str = Converts.ToStr(R.Item(ColIndex_Dai), "")
            KhoaSo.FromStr(1, 1, Str)
            CellValue = Converts.ToDbl(KhoaSo.Value, 0)
            If CellValue <> 0 Then
                ProductDaiRongCao *= CellValue
                DataError = True
                BieuThuc &= "*" & CellValue
            End If

            Str = Converts.ToStr(R.Item(ColIndex_Rong), "")
            KhoaSo.FromStr(1, 1, Str)
            CellValue = Converts.ToDbl(KhoaSo.Value, 0)
            If CellValue <> 0 Then
                ProductDaiRongCao *= CellValue
                DataError = True
                BieuThuc &= "*" & CellValue
            End If

            Str = Converts.ToStr(R.Item(ColIndex_Cao), "")
            KhoaSo.FromStr(1, 1, Str)
            CellValue = Converts.ToDbl(KhoaSo.Value, 0)
            If CellValue <> 0 Then
                ProductDaiRongCao *= CellValue
                DataError = True
                BieuThuc &= "*" & CellValue
            End If

            Str = Converts.ToStr(R.Item(ColIndex_HSPhu), "")
            KhoaSo.FromStr(1, 1, Str)
            CellValue = Converts.ToDbl(KhoaSo.Value, 0)
            If CellValue <> 0 Then
                ProductDaiRongCao *= CellValue
                DataError = True
                BieuThuc &= "*" & CellValue
            End If

            ' Removes the leading "*" that the first factor added.
            If BieuThuc <> "" Then BieuThuc = BieuThuc.Substring(1)
            If Not DataError Then ProductDaiRongCao = 0
        Catch ex As Exception
            mEEr.Report(ex, "cTLData.ProductDaiRongCao(DataRow)", "", Nothing)
            ' Any failure is reported and yields 0.
            ProductDaiRongCao = 0
        End Try
    End Function

    ''' <summary>
    ''' Recomputes KLPhu for rows with an empty MSCV at RowIndex 5 or beyond, in RowIndex order.
    ''' Filter, when given, is ANDed raw into the Select expression, so it must be valid DataTable
    ''' expression syntax. Returns False when there is no data, no columns, no RowIndex column, or
    ''' on an exception. Returns True when no row matches.
    ''' </summary>
    Private Function TinhLaiCongThucDGKL(Optional ByVal Filter As String = "") As Boolean
        Dim RowX() As DataRow, Str As String
        Try
            If _Data Is Nothing Then Return False
            If _Data.Columns.Count = 0 Then Return False
            If Not _Data.Columns.Contains("RowIndex") Then Return False
            RowX = _Data.Select("(MSCV='')AND(RowIndex>=5)" & IIf(Filter = "", "", "AND(" & Filter & ")"), "RowIndex")
            If RowX Is Nothing Then Return True
            If RowX.Length = 0 Then Return True
            Dim DienGiai As cDienGiaiKL
            Dim DonGia As New WelroVan.Range(-1, -1, 0, 0)
            Dim RowIndex As Integer, FindedKL As Boolean = False
            For R As Integer = 0 To RowX.Length - 1
                With RowX(R)
                    RowIndex = .Item("RowIndex")
                    FindedKL = False
                    Str = Trim(Converts.ToStr(.Item("TenCV"), ""))
                    DonGia.FromStr(1, 1, Str)
                    Str = Converts.ToStr(DonGia.Value, "")
                    If Str <> "" Then
                        ' A non-empty TenCV is parsed by cDienGiaiKL and written back as its
                        ' normalised text. When CoDGKL is set, KLPhu takes GiaTri directly.
                        DienGiai = New cDienGiaiKL(Str)
                        .Item("TenCV") = DienGiai.DienGiaiStr
                        FindedKL = DienGiai.CoDGKL
                        If FindedKL Then .Item("KLPhu") = DienGiai.GiaTri
                    End If
                    ' Otherwise KLPhu gets the dimension product, the AppMain.sp_iCell separator
                    ' and a formula on the row's 1-based number. For example, RowIndex 7 gives
                    ' "=PRODUCT(G8:K8)".
                    If Not FindedKL Then .Item("KLPhu") = ProductDaiRongCao(RowX(R)) & AppMain.sp_iCell & "=PRODUCT(Gz:Kz)".Replace("z", RowIndex + 1)
                End With
            Next
            RowX = Nothing
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "cTLData.TinhLaiCongThucDGKL", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds the KLPhu values of rows whose RowIndex lies between the two bounds, inclusive at both
    ''' ends. Each value is read through a Range and counts as 0 if not numeric. For example, rows 5
    ''' to 7 holding 2, blank and 3 give 5. No matching rows, or an exception, returns 0.
    ''' </summary>
    Private Function SUM_KL(ByVal KLPhu_Row1 As Integer, ByVal KLPhu_Row2 As Integer) As Double
        Dim RowX() As DataRow, Str As String
        Dim CellValue As New WelroVan.Range(-1, -1, 0, 0)
        Dim KLPhu_SUMValue As Double
        Try
            RowX = _Data.Select("(RowIndex>=" & KLPhu_Row1 & ") AND (RowIndex<=" & KLPhu_Row2 & ")", "RowIndex")
            If RowX Is Nothing Then Return 0
            If RowX.Length = 0 Then Return 0

            For N As Integer = 0 To RowX.Length - 1
                Str = Converts.ToStr(RowX(N).Item(ColIndex_KLPhu), "")
                CellValue.FromStr(1, 1, Str)
                Str = Converts.ToStr(CellValue.Value, "")
                KLPhu_SUMValue += Converts.ToDbl(Str, 0)
            Next
            Return KLPhu_SUMValue
        Catch ex As Exception
            mEEr.Report(ex, "SUM_KL", "", Nothing)
            Return 0
        End Try
    End Function
End Class
