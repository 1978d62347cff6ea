' Handles the mouse input of a grid user control that paints a spreadsheet-like sheet onto
' Pic_Main, and recomputes and checks the quantity and price rows of the DataTable held in _Data.
' MouseDown, MouseMove and MouseUp share state: MouseMode, MouseDownPoint, StartSelectedCell,
' MouseDownColumn, MouseDownColumnLeft, FrontX and RangeSelected. A column resize or drag
' selection begun in MouseDown is therefore continued in MouseMove and finished in MouseUp. Stored
' cell text is read through WelroVan.Range.FromStr and its Value before it is compared or
' converted. ThamTraDonGia_DonVi writes an outcome into each row's State column, and MouseDown
' turns that value into a tooltip.
Imports WelroVan = Zendaria.Zendaria.WelroVan
Imports ZendariaBand = Zendaria.Zendaria.ZendariaBand
Imports ZendariaApp = MiraLio.ZendariaAppAddins.mZendariaWorkBooks
Imports Zendaria.Zendaria
Imports ZendariaData = Zendaria.Zendaria.ZendariaData
Imports MiraLio.ZendariaAppAddins.mZendariaWorkBooks
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Runtime.InteropServices.Marshal
Imports System.Security.AccessControl
Imports Microsoft.Win32
Imports System.Xml.Serialization
Imports Zendaria.Zendaria.ZendariaData
Imports Zendaria.Zendaria.ZendariaFileSys
Partial Friend Class GridTL
    Inherits System.Windows.Forms.UserControl

#Region "Events"

#End Region

#Region "Pic_Main"
    ''' <summary>
    ''' Any exception from Draw during a resize is swallowed, so a failed repaint never escapes the
    ''' SizeChanged event.
    ''' </summary>
    Private Sub GridTL_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        Try
            Draw()
        Catch ex As Exception
        End Try
    End Sub

#Region "Pic_Main Events"
    Private Sub Pic_Main_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDoubleClick
        ' A missing table counts as empty. On an empty grid a double-click opens a file instead of
        ' starting an edit, and the method returns before any editing state is touched.
        Dim IsEmpty As Boolean = True
        If Not _Data Is Nothing Then IsEmpty = (_Data.Rows.Count = 0)
        If IsEmpty Then
            'Gọi đến hàm Mở file
            AppMain.OpenFile("")
            Return
        End If

        ' Editing starts at the current selection, and the editor's alignment is copied from that
        ' cell so the text box matches how the cell is painted.
        BeginEdit(True)
        Me.txt_Focus.TextAlign = GetAlignment(RangeSelected.RowIndex, RangeSelected.ColumnIndex)

    End Sub
    Private Sub Pic_Main_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDown
        ' A right-click inside the current selection keeps that selection. In column 0 it jumps
        ' straight to the state menu; elsewhere it does nothing.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim NewSelection As WelroVan.Range = GetRange(e.Location, False)
            If Not Me.RangeSelected Is Nothing Then
                If Me.RangeSelected.ContainsCell(NewSelection) Then
                    If Me.RangeSelected.ColumnIndex = 0 Then
                        GoTo xCMS
                    Else
                        'Không xử lý gì cả
                        Return
                    End If
                End If
            End If
        End If
        ' The order matters: listeners are warned, an open edit is committed, and the old
        ' highlight is erased (the False flag) before RangeSelected is replaced and redrawn with
        ' True below.
        RaiseEvent BeforeRangeSelectionChanged()
        If _IsEditing Then EndEdit()
        SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
        ' With Shift held, the selection stretches from the anchor cell saved by an earlier plain
        ' click to the clicked cell. The anchor itself is not moved, so repeated Shift-clicks all
        ' extend from the same cell.
        If My.Computer.Keyboard.ShiftKeyDown Then
            'Select tiếp 

            RangeSelected = GetRange(StartSelectedCell, GetRange(e.Location, False))
        Else
            MouseDownPoint = e.Location
            StartSelectedCell = GetRange(e.Location, False)
            ' A press in the header while MouseMove has set the resize cursor starts a column
            ' resize. The column and its left edge are stored for MouseMove's guide line and
            ' MouseUp's width change, and the method returns without changing the selection.
            If e.Y < ColumnHeaderHeight Then
                If Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_VE_SIZEB Then
                    'Bắt đầu take giữ để thay đổi kích thước cột
                    MouseMode = "Resize Column"
                    MouseDownColumn = MouseInColumnRight(e.Location)
                    MouseDownColumnLeft = ColumnLeft(MouseDownColumn)
                    Return
                End If
            End If
            RangeSelected = GetRange(e.Location, False)
        End If
        SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)

        ' Focus moves to the hidden text box so that key presses reach the grid after a click.
        txt_Focus.Focus()
        SheetView.GetRowIndexFromY(e.Y, -1)
        If Not _Data Is Nothing AndAlso _Data.Rows.Count > 0 AndAlso Not RangeSelected Is Nothing Then
            ' Column 0 shows the checking outcome. For a row whose parsed MSCV is not blank, HM,
            ' THM, * or T*, the State value picks the tooltip text and icon. Any other State value
            ' leaves the tooltip hidden.
            If RangeSelected.ColumnIndex = 0 Then

                ' The row at the selection's first row supplies MSCV. Its stored text goes through
                ' FromStr, and only the resulting Value is trimmed, upper-cased and compared.
                Dim R As DataRow = Rows(RangeSelected.RowIndex)
                If Not R Is Nothing Then
                    Dim C As New WelroVan.Range(-1, -1, 0, 0)
                    Dim [cStr] As String = Converts.ToStr(R("MSCV"), "")
                    C.FromStr(1, 1, [cStr])
                    Dim MSCV As String = Converts.ToStr(C.Value, "").ToUpper().Trim()
                    If MSCV <> "" And MSCV <> "HM" And MSCV <> "THM" And MSCV <> "*" And MSCV <> "T*" Then
                        [cStr] = Converts.ToStr(R("State"), "")
                        ToolTip1.Hide(Pic_Main)
                        If [cStr] = "OK" Then
                            With ToolTip1
                                .SetToolTip(Pic_Main, "Công tác bạn đang chọn đúng so với dữ liệu trong đơn giá.")
                                .ToolTipIcon = ToolTipIcon.Info
                                .ToolTipTitle = "Công tác đúng"
                            End With
                        ElseIf [cStr] = "Error" Then
                            With ToolTip1
                                .SetToolTip(Pic_Main, "Công tác bạn đang chọn bị sai lệch so với đơn giá gốc.")
                                .ToolTipIcon = ToolTipIcon.Error
                                .ToolTipTitle = "Công tác bị sai"
                            End With
                        ElseIf [cStr] = "Warnning" Then
                            With ToolTip1
                                .SetToolTip(Pic_Main, "Công tác bạn đang chọn chưa được Thẩm tra vì không tìm thấy đơn giá phù hợp.")
                                .ToolTipIcon = ToolTipIcon.Warning
                                .ToolTipTitle = "Công tác chưa Thẩm tra được"
                            End With
                        End If
                    End If
                End If

            ElseIf RangeSelected.RowIndex > 0 Then
                ' Outside column 0 the event reports the selection size as rows by columns, for
                ' example "3R x 2C", together with the DataRow at the selection's first row.
                RaiseEvent RangeSelectionChanged("" & RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C", Rows(RangeSelected.RowIndex), RangeSelected)
            End If
        End If
        ' The state menu is offered only in column 0 and only for row index 5 and up. The xCMS
        ' label lets the right-click-inside-selection case reach the same code without
        ' reselecting.
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso RangeSelected.ColumnIndex = 0 AndAlso RangeSelected.RowIndex >= 5 Then
xCMS:
            Me.CMS_Grid_Opening_Cancel = True
            Me.CMS_State.Show(Pic_Main, e.Location)
        End If
    End Sub
    Private Sub Pic_Main_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseMove
        ' Forwarding to OnMouseMove lets handlers of the control's own MouseMove event see moves
        ' over the picture box.
        Me.OnMouseMove(e)
        Try
            If e.Y < ColumnHeaderHeight Then
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    If MouseMode = "Resize Column" Then
                        Using g As Graphics = Pic_Main.CreateGraphics()
                        ' The guide line is drawn straight onto the screen. After the first line
                        ' (FrontX > 0), Refresh repaints the box to wipe the previous line before
                        ' the next is drawn. No line is drawn at or left of the column's left
                        ' edge.
                        If FrontX > 0 Then Pic_Main.Refresh()
                        If e.X > MouseDownColumnLeft Then
                            FrontX = e.X
                            g.DrawLine(GridDotPen, e.X, 0, e.X, Pic_Main.Height - 1)
                        End If
                        End Using
                    End If
                Else
                    'Bắt chuột
                    If MouseInColumnRight(e.Location) >= 0 Then
                        ' With no button pressed in the header, the cursor becomes the resize
                        ' shape when the pointer is on a column's right edge. MouseDown later
                        ' reads this cursor to decide whether a resize starts. Each cursor is
                        ' assigned only when it differs, so moves do not reset it repeatedly.
                        If Pic_Main.Cursor <> MiraLio.Skins.Cursors.mCursors.Cursor_VE_SIZEB Then
                            Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_VE_SIZEB
                        End If
                    Else
                        If Pic_Main.Cursor <> MiraLio.Skins.Cursors.mCursors.Cursor_Down Then
                            Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_Down
                        End If
                    End If
                End If
            Else
                If Pic_Main.Cursor <> MiraLio.Skins.Cursors.mCursors.Cursor_Cross Then
                    Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_Cross
                End If
                ' A left drag in the body builds the range between the anchor set in MouseDown and
                ' the cell under the pointer.
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    'Kéo Thả đang xảy ra
                    Dim MouseSelectedRange As WelroVan.Range = GetRange(StartSelectedCell, GetRange(e.Location, True))
                    ' RowCount plus ColumnCount equals 2 only for a single cell (1 + 1). A single
                    ' cell is reported by address: the column part from mMath.ABCHex and the
                    ' 1-based row, so row index 9 gives a row part of "10". These events carry
                    ' RangeSelected as it was before this move, since it is updated further down.
                    ' Row indexes up to 4 raise nothing.
                    If MouseSelectedRange.ColumnCount + MouseSelectedRange.RowCount = 2 Then
                        'Chọn ô đơn
                        If RowCount > 0 AndAlso Not RangeSelected Is Nothing Then
                            If RangeSelected.RowIndex > 4 Then
                                RaiseEvent RangeSelectionChanged(mMath.ABCHex(RangeSelected.ColumnIndex) & CStr(RangeSelected.RowIndex + 1), Rows(RangeSelected.RowIndex), RangeSelected)
                            End If
                        End If
                    Else
                        'Chọn nhiều ô
                        If RowCount > 0 AndAlso Not RangeSelected Is Nothing Then
                            If RangeSelected.RowIndex > 4 Then
                                RaiseEvent RangeSelectionChanged("" & RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C", Rows(RangeSelected.RowIndex), RangeSelected)
                            End If
                        End If
                    End If
                    ' The sheet is touched only when the dragged range differs from the current
                    ' one in first row, first column or size, so small moves inside the same cell
                    ' cause no repaint.
                    If Not RangeSelected Is Nothing AndAlso _
                        ((MouseSelectedRange.RowIndex <> RangeSelected.RowIndex) Or MouseSelectedRange.RowCount <> RangeSelected.RowCount Or _
                                          MouseSelectedRange.ColumnIndex <> RangeSelected.ColumnIndex Or MouseSelectedRange.ColumnCount <> RangeSelected.ColumnCount) Then
                        ' A range whose first row lies between 5 and StartRow - 1 is stored
                        ' without the erase-and-draw calls. Any other range has its old highlight
                        ' erased before the new one is drawn. In both cases the Refresh below
                        ' repaints the box.
                        If MouseSelectedRange.RowIndex > 4 And MouseSelectedRange.RowIndex < Me.StartRow Then
                            RangeSelected = MouseSelectedRange
                        Else
                            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                            RangeSelected = MouseSelectedRange
                            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
                        End If
                        Pic_Main.Refresh()
                    End If
                End If
            End If
        Catch ex As Exception
            EEr.Report(ex, "GridGiaM.Pic_Main_MouseMove", "")
        End Try
    End Sub
    Private Sub Pic_Main_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseUp
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                If MouseMode = "Resize Column" Then
                    ' The new width is the old width plus the horizontal distance moved since the
                    ' press, and it never drops below 1. For example, width 80 pressed at x 200
                    ' and released at x 170 gives 50; released at x 100 it gives -20, which
                    ' becomes 1.
                    Dim NewWidth As Integer = ColWidths(MouseDownColumn) + e.X - MouseDownPoint.X
                    If NewWidth <= 0 Then NewWidth = 1
                    ColWidths(MouseDownColumn) = NewWidth
                    ' The widths are pushed to SheetView before the scroll map and the drawing are
                    ' rebuilt, because both depend on column positions. Clearing MouseMode ends
                    ' the resize.
                    SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
                    RefreshScrollMap()
                    Draw()
                    MouseMode = ""
                Else
                    'Mouse Move ko làm gì, giờ Mouse Up cũng ko có gì để làm
                End If 'If MouseMode = "Resize Column" Then
                ' Releasing a left button without Shift reports the final selection by its
                ' single-cell address. A Shift release reports nothing.
                If My.Computer.Keyboard.ShiftKeyDown Then
                    'Ko lam gi ca
                Else
                    If Not RangeSelected Is Nothing AndAlso RowCount > 0 AndAlso RangeSelected.RowIndex >= 0 Then
                        RaiseEvent RangeSelectionChanged(mMath.ABCHex(RangeSelected.ColumnIndex) & CStr(RangeSelected.RowIndex + 1), Rows(RangeSelected.RowIndex), RangeSelected)
                    End If
                End If
            End If
        Catch ex As Exception
            EEr.Report(ex, "GridGiaM.Pic_Main_MouseUp", "")
        End Try
    End Sub
#End Region

#End Region

#Region "Tính toán, Thẩm tra"
    ''' <summary>
    ''' Multiplies the parsed values of the ColIndex_SoCK, ColIndex_Dai, ColIndex_Rong, ColIndex_Cao
    ''' and ColIndex_HSPhu cells, skipping any blank or zero factor instead of letting it zero the
    ''' product. BieuThuc receives the used factors joined by "*". For example, 2, 3.5, blank, 0.4
    ''' and blank give 2.8 and "2*3.5*0.4". If every factor is blank or zero the result is 0, not
    ''' the starting 1, and an exception also returns 0.
    ''' </summary>
    Private Function ProductDaiRongCao(ByVal R As DataRow, Optional ByRef BieuThuc As String = "") As Double
        Try
            Dim RG As New WelroVan.Range(-1, -1, 0, 0)
            Dim CellData As String
            Dim KetQua As Double = 1
            Dim TiepHanHoan As Boolean = False
            BieuThuc = ""
            '--------------
            CellData = Converts.ToStr(R(ColIndex_SoCK), "")
            RG.FromStr(1, 1, CellData)
            Dim Value As Double = Converts.ToDbl(RG.Value, 0)
            If Value <> 0 Then
                KetQua *= Value
                TiepHanHoan = True
                BieuThuc &= "*" & Value
            End If
            '--------------
            CellData = Converts.ToStr(R(ColIndex_Dai), "")
            RG.FromStr(1, 1, CellData)
            Value = Converts.ToDbl(RG.Value, 0)
            If Value <> 0 Then
                KetQua *= Value
                TiepHanHoan = True
                BieuThuc &= "*" & Value
            End If
            '--------------
            CellData = Converts.ToStr(R(ColIndex_Rong), "")
            RG.FromStr(1, 1, CellData)
            Value = Converts.ToDbl(RG.Value, 0)
            If Value <> 0 Then
                KetQua *= Value
                TiepHanHoan = True
                BieuThuc &= "*" & Value
            End If
            '--------------
            CellData = Converts.ToStr(R(ColIndex_Cao), "")
            RG.FromStr(1, 1, CellData)
            Value = Converts.ToDbl(RG.Value, 0)
            If Value <> 0 Then
                KetQua *= Value
                TiepHanHoan = True
                BieuThuc &= "*" & Value
            End If
            '--------------
            CellData = Converts.ToStr(R(ColIndex_HSPhu), "")
            RG.FromStr(1, 1, CellData)
            Value = Converts.ToDbl(RG.Value, 0)
            If Value <> 0 Then
                KetQua *= Value
                TiepHanHoan = True
                BieuThuc &= "*" & Value
            End If

            ' Every factor is appended with a leading "*", so the first character is dropped to
            ' leave "a*b*c".
            If BieuThuc <> "" Then BieuThuc = BieuThuc.Substring(1)
            If Not TiepHanHoan Then KetQua = 0
            Return KetQua
        Catch ex As Exception
            Call EEr.Report(ex, "cTLData.ProductDaiRongCao(DataRow)", "")
            Return 0
        End Try

    End Function
    ''' <summary>
    ''' Recomputes KLPhu for rows with an empty MSCV from row index 5 onward, in RowIndex order.
    ''' Filter, when given, is appended as an extra AND condition of the Select expression. Returns
    ''' False when the table, its columns or the RowIndex column is missing, or on an exception.
    ''' Returns True otherwise, including when no row matches.
    ''' </summary>
    Private Function TinhLaiCongThucDGKL(Optional ByVal Filter As String = "") As Boolean
        Try
            If _Data Is Nothing Then Return False
            If _Data.Columns.Count = 0 Then Return False
            If Not _Data.Columns.Contains("RowIndex") Then Return False
            Dim R() As DataRow = _Data.Select("(MSCV='')AND(RowIndex>=5)" & IIf(Filter = "", "", "AND(" & Filter & ")"), "RowIndex")
            If R Is Nothing Then Return True
            If R.Length = 0 Then Return True
            Dim [cStr] As String
            Dim DienGiaiKL As cDienGiaiKL
            Dim RG As New WelroVan.Range(-1, -1, 0, 0)
            Dim CoDGKL As Boolean = False
            For i As Integer = 0 To R.Length - 1
                Dim Row As DataRow = R(i)
                CoDGKL = False
                [cStr] = Trim(Converts.ToStr(Row("TenCV"), ""))
                RG.FromStr(1, 1, [cStr])
                [cStr] = Converts.ToStr(RG.Value, "")
                ' Non-empty TenCV text is parsed by cDienGiaiKL, and TenCV is rewritten with its
                ' DienGiaiStr whether or not a formula was found. KLPhu takes GiaTri only when
                ' CoDGKL is set. Every other row, including one with blank TenCV, falls back to
                ' the product from ProductDaiRongCao.
                If [cStr] <> "" Then
                    DienGiaiKL = New cDienGiaiKL([cStr])
                    Row("TenCV") = DienGiaiKL.DienGiaiStr
                    CoDGKL = DienGiaiKL.CoDGKL
                    If CoDGKL Then Row("KLPhu") = DienGiaiKL.GiaTri
                End If
                If Not CoDGKL Then Row("KLPhu") = ProductDaiRongCao(R(i))
                Row = Nothing
            Next
            R = Nothing
            Return True
        Catch ex As Exception
            Call EEr.Report(ex, "cTLData.TinhLaiCongThucDGKL", "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Sums KLPhu over rows whose RowIndex runs from KLPhu_Row1 to KLPhu_Row2 inclusive. Each value
    ''' is rounded to AppMain.Round_KL places before it is added, so the total is a sum of rounded
    ''' values: with 2 places, 1.234 and 2.341 give 1.23 + 2.34 = 3.57. A reversed range selects
    ''' nothing and returns 0, as does an exception.
    ''' </summary>
    Private Function SUM_KL(ByVal KLPhu_Row1 As Integer, ByVal KLPhu_Row2 As Integer) As Double
        Try
            Dim R() As DataRow = _Data.Select("(RowIndex>=" & KLPhu_Row1 & ") AND (RowIndex<=" & KLPhu_Row2 & ")", "RowIndex")
            If R Is Nothing Then Return 0

            If R.Length = 0 Then Return 0
            Dim [cStr] As String
            Dim RG As New WelroVan.Range(-1, -1, 0, 0)
            Dim Tong As Double = 0
            For I As Integer = 0 To R.Length - 1
                [cStr] = Converts.ToStr(R(I)(ColIndex_KLPhu), "")
                RG.FromStr(1, 1, [cStr])
                [cStr] = Converts.ToStr(RG.Value, "")
                Tong += mMath.Round(Converts.ToDbl([cStr], 0), AppMain.Round_KL)
            Next
            Return Tong
        Catch ex As Exception
            EEr.Report(ex, "SUM_KL", "")
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Lọc các công tác trong dữ liệu và tra đơn giá
    ''' </summary>
    ''' <param name="Filter">Các cách lọc, VD: Rowindex>10</param>
    Private Sub ThamTraDonGia_DonVi(Optional ByVal Filter As String = "")
        Try
            If AppMain.DonGia Is Nothing Then Return
            If AppMain.DonGia.Count = 0 Then Return
            If _Data Is Nothing Then Return
            If _Data.Rows.Count = 0 Then Return

            ' Only rows from index 5 whose MSCV is not empty, HM, THM, * or T* are checked, in
            ' RowIndex order. Filter is appended as an extra AND condition.
            Dim R() As DataRow = _Data.Select("(MSCV<>'')AND(MSCV<>'HM')AND(MSCV<>'THM')AND(MSCV<>'*')AND(MSCV<>'T*')AND(RowIndex>=5)" & IIf(Filter = "", "", "AND(" & Filter & ")"), _
              "RowIndex")
            If R Is Nothing Then Return
            If R.Length = 0 Then Return
            Dim Mscv As String
            Dim [cStr] As String
            Dim RG As New WelroVan.Range(-1, -1, 0, 0)

            ' The progress bar on Form1 advances one step per selected row and is hidden when the
            ' loop ends.
            Form1.ProgressBar1.Value = 0
            Form1.ProgressBar1.Maximum = R.Length
            Form1.ProgressBar1.Visible = True
            For i As Integer = 0 To R.Length - 1
                Dim Row As DataRow = R(i)
                [cStr] = Converts.ToStr(Row("MSCV"), "")
                RG.FromStr(1, 1, [cStr])
                Mscv = Converts.ToStr(RG.Value, "").Trim().ToUpper()
                ' Every row is first cleared by ThamTra_Clear. A row whose parsed code is TT is
                ' left as Warnning and is never looked up; every other row starts with an empty
                ' State.
                If Mscv = "TT" Then
                    ThamTra_Clear(R(i))
                    Row("State") = "Warnning"
                Else
                    ThamTra_Clear(R(i))
                    Row("State") = ""
                End If
                If Mscv <> "" And Mscv <> "TT" Then
                    ' GetDGs returns the reference record as one string, which is split by
                    ' AppMain.sp_iDataRow. An empty string, or fewer than 8 fields, jumps to
                    ' xChuaCoDonGia and marks the row Warnning. Fields 3 to 7 supply the reference
                    ' unit and the four reference prices.
                    [cStr] = AppMain.DonGia.GetDGs(Mscv)
                    If [cStr] = "" Then
xChuaCoDonGia:
                        ThamTra_Clear(R(i))
                        Row("State") = "Warnning"
                    Else
                        Dim vDGs() As String = Split([cStr], AppMain.sp_iDataRow)
                        If vDGs.Length < 8 Then GoTo xChuaCoDonGia

                        Dim dvt As String = vDGs(3)
                        Dim dgvl_goc As Double = Converts.ToDbl(vDGs(4), 0)
                        Dim dgvlp_goc As Double = Converts.ToDbl(vDGs(5), 0)
                        Dim dgnc_goc As Double = Converts.ToDbl(vDGs(6), 0)
                        Dim dgm_goc As Double = Converts.ToDbl(vDGs(7), 0)

                        [cStr] = Converts.ToStr(Row("HSVL"), "")
                        RG.FromStr(1, 1, [cStr])
                        [cStr] = Converts.ToStr(RG.Value, "")
                        ' Only the first line of each cell is used. A cell flagged on an earlier
                        ' run holds the entered value, a line break and the reference value, so a
                        ' rerun compares the entered value again rather than the reference. A
                        ' coefficient read as 0 is replaced by 1, so HSVL, HSNC and HSM are never
                        ' 0 below.
                        Dim HSVLs() As String = Split([cStr], vbCrLf)
                        Dim HSVL As Double = Converts.ToDbl(HSVLs(0), 1)
                        If HSVL = 0 Then HSVL = 1

                        [cStr] = Converts.ToStr(Row("HSNC"), "")
                        RG.FromStr(1, 1, [cStr])
                        [cStr] = Converts.ToStr(RG.Value, "")
                        Dim HSNCs() As String = Split([cStr], vbCrLf)
                        Dim HSNC As Double = Converts.ToDbl(HSNCs(0), 1)
                        If HSNC = 0 Then HSNC = 1

                        [cStr] = Converts.ToStr(Row("HSM"), "")
                        RG.FromStr(1, 1, [cStr])
                        [cStr] = Converts.ToStr(RG.Value, "")
                        Dim HSMs() As String = Split([cStr], vbCrLf)
                        Dim HSM As Double = Converts.ToDbl(HSMs(0), 1)
                        If HSM = 0 Then HSM = 1

                        [cStr] = Converts.ToStr(Row("DVTinh"), "")
                        RG.FromStr(1, 1, [cStr])
                        [cStr] = Converts.ToStr(RG.Value, "")
                        Dim dvts() As String = Split([cStr], vbCrLf)
                        Dim mDvt As String = dvts(0)

                        [cStr] = Converts.ToStr(Row("DGVL"), "")
                        RG.FromStr(1, 1, [cStr])
                        [cStr] = Converts.ToStr(RG.Value, "")
                        Dim DGVLs() As String = Split([cStr], vbCrLf)
                        ' Prices are divided by their coefficient to get back the base price
                        ' and the reference is scaled by it for comparing. Example: DGVL 1200 with HSVL 1.2 gives 1000; if the
                        ' reference is 1000 the cell is rewritten as 1200, and if it is 950 it
                        ' becomes "1200", newline, "1140" and the row is marked Error.
                        Dim mDGVL As Double = IIf(HSVL = 0, 0, Converts.ToDbl(DGVLs(0), 0) / HSVL)

                        [cStr] = Converts.ToStr(Row("DGVLp"), "")
                        RG.FromStr(1, 1, [cStr])
                        [cStr] = Converts.ToStr(RG.Value, "")
                        Dim DGVLps() As String = Split([cStr], vbCrLf)
                        ' DGVLp is divided and rescaled by HSVL, the same coefficient as DGVL,
                        ' rather than by a coefficient of its own.
                        Dim mDGVLp As Double = IIf(HSVL = 0, 0, Converts.ToDbl(DGVLps(0), 0) / HSVL)

                        [cStr] = Converts.ToStr(Row("DGNC"), "")
                        RG.FromStr(1, 1, [cStr])
                        [cStr] = Converts.ToStr(RG.Value, "")
                        Dim DGNCs() As String = Split([cStr], vbCrLf)
                        Dim mDGNC As Double = IIf(HSNC = 0, 0, Converts.ToDbl(DGNCs(0), 0) / HSNC)

                        [cStr] = Converts.ToStr(Row("DGM"), "")
                        RG.FromStr(1, 1, [cStr])
                        [cStr] = Converts.ToStr(RG.Value, "")
                        Dim DGMs() As String = Split([cStr], vbCrLf)
                        Dim mDGM As Double = IIf(HSM = 0, 0, Converts.ToDbl(DGMs(0), 0) / HSM)

                        ' State starts as OK, and any mismatch below overwrites it with Error, so
                        ' one wrong unit or price marks the whole row. Units are compared trimmed
                        ' and case-insensitively. On a mismatch the cell holds the entered unit, a
                        ' line break and the reference unit.
                        Row("State") = "OK"
                        If dvt.Trim.ToLower <> mDvt.Trim.ToLower Then
                            Row("DVTinh") = mDvt & vbCrLf & dvt
                            Row("State") = "Error"
                        Else
                            Row("DVTinh") = mDvt
                        End If
                        ' The comparison is exact on the scaled prices: any floating-point difference, however small,
                        ' marks the row as Error.
                        If Math.Abs(dgvl_goc * HSVL - Converts.ToDbl(DGVLs(0), 0)) > 0 Then
                            Row("DGVL") = (mDGVL * HSVL) & vbCrLf & (dgvl_goc * HSVL)
                            Row("State") = "Error"
                        Else
                            Row("DGVL") = mDGVL * HSVL
                        End If
                        If Math.Abs(dgvlp_goc * HSVL - Converts.ToDbl(DGVLps(0), 0)) > 0 Then
                            Row("DGVLp") = (mDGVLp * HSVL) & vbCrLf & (dgvlp_goc * HSVL)
                            Row("State") = "Error"
                        Else
                            Row("DGVLp") = mDGVLp * HSVL
                        End If
                        If Math.Abs(dgnc_goc * HSNC - Converts.ToDbl(DGNCs(0), 0)) > 0 Then
                            Row("DGNC") = (mDGNC * HSNC) & vbCrLf & (dgnc_goc * HSNC)
                            Row("State") = "Error"
                        Else
                            Row("DGNC") = mDGNC * HSNC
                        End If
                        If Math.Abs(dgm_goc * HSM - Converts.ToDbl(DGMs(0), 0)) > 0 Then
                            Row("DGM") = (mDGM * HSM) & vbCrLf & (dgm_goc * HSM)
                            Row("State") = "Error"
                        Else
                            Row("DGM") = mDGM * HSM
                        End If


                    End If
                End If
                Row = Nothing
                Form1.ProgressBar1.Value = i + 1
            Next
            Form1.ProgressBar1.Visible = False

        Catch ex As Exception
            EEr.Report(ex, "ThamTraDonGia", "")
        End Try
    End Sub
#End Region

End Class
