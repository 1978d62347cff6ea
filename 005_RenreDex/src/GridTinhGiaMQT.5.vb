' A spreadsheet-style price grid for machines, backed by the DataTable _Data. It handles clipboard
' paste and clearing, keyboard navigation and editing, wheel scrolling, selection, and column
' resizing with the mouse. After a paste, TinhLaiGiaMay recalculates a machine's block of rows: it
' writes each row's ThanhTien, puts the block total on the machine row, and publishes that total
' to AppMain.MyGD. Mouse and keyboard handlers share RangeSelected and StartSelectedCell, and
' erase the old highlight before moving the selection and drawing the new one. Column resizing is
' a MouseDown, MouseMove, MouseUp sequence that shares MouseMode and the MouseDown* fields.
Imports BrameNix
Imports MiraLio
Imports MiraLio.Reports
Imports MiraLio.FontGDI
Imports MiraLio.ZendariaMath
Imports MiraLio.Checks
Imports MiraLio.Skins
Imports MiraLio.Skins.Cursors
Imports RenreDex.Zendaria.WelroVan
Imports MiraLio.ZendariaMath.mMath
Imports Newtonsoft.Json

Partial Public Class GridTinhGiaMQT
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents pn_Bottom As System.Windows.Forms.Panel
    Public WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar

    ''' <summary>
    ''' Index of the column whose value is the row's RowIndex; TinhLaiGiaMay reads it to locate
    ''' machine blocks.
    ''' </summary>
    Friend ColIndex_RowIndex As Integer
    ''' <summary>
    ''' Anchor cell of the selection, set on a plain click; Shift+click and drags build the
    ''' selection from here to the cell under the pointer.
    ''' </summary>
    Friend StartSelectedCell As MiraLio.WelroVan.Range
    ''' <summary>
    ''' Click position; MouseUp measures the column-width change as the horizontal distance from
    ''' this X.
    ''' </summary>
    Private MouseDownPoint As System.Drawing.Point
    ''' <summary>
    ''' "Resize Column" while a header border is being dragged, otherwise empty; MouseUp always
    ''' resets it.
    ''' </summary>
    Private MouseMode As String
    ''' <summary>
    ''' X of the last resize guide line drawn; a value above 0 makes MouseMove refresh the picture
    ''' first, to erase that line.
    ''' </summary>
    Private FrontX As Integer
    Private MouseDownColumn As Integer
    ''' <summary>
    ''' Left edge of the column being resized; the guide line is drawn only to the right of it, so
    ''' the width cannot be dragged below zero on screen.
    ''' </summary>
    Private MouseDownColumnLeft As Integer
#Region "Clipboard"

#Region "Paste"
    ''' <summary>
    ''' Writes tab- and newline-separated clipboard text into _Data, starting at the top-left
    ''' selected cell, then recalculates the affected machine blocks. An empty clipboard, no
    ''' selection or a negative index leaves the data unchanged.
    ''' </summary>
    Public Sub Paste()
        Try
            Dim i, j As Integer
            Dim s1 As String = Clipboard.GetText
            If s1 = "" Then Exit Sub
            If RangeSelected Is Nothing Then Exit Sub
            If RangeSelected.RowIndex < 0 Then Exit Sub
            i = RangeSelected.RowIndex
            j = RangeSelected.ColumnIndex
            If i < 0 Then Exit Sub
            If j < 0 Then Exit Sub

            ' Each line becomes one target row and each tab-separated piece one column to the
            ' right of the selection.
            Dim strs() As String = Split(s1, vbNewLine) 'Tach dong
            Dim strc() As String
            Dim MaxColCount As Integer = 0
            For i1 As Integer = 0 To strs.Length - 1
                strc = Split(strs(i1), vbTab) 'Tach cot
                MaxColCount = Math.Max(MaxColCount, strc.Length)
                ' Text copied from a spreadsheet ends with a line break, which leaves an empty
                ' last piece. A last single-cell piece is skipped when some earlier line had
                ' several columns, or when it is empty.
                If i1 = strs.Length - 1 Then
                    If strc.Length = 1 Then
                        If MaxColCount > 1 OrElse strc(0) = "" Then
                            Exit For
                        End If
                    End If
                End If

                ' A paste that runs past the last row is cut off there, as in the other price sheets.
                If i + i1 > LastRowIndex Then Exit For
                Dim fRow As DataRow = _Data.Rows(i + i1)

                ' Fields past ThanhTien, the last column shown, are not written.
                For j1 As Integer = 0 To Math.Min(strc.Length, ColIndex_ThanhTien + 1 - j) - 1
                    s1 = strc(j1)
                    ' Columns from DinhMuc to HSPhu are numeric. A comma is read as the decimal
                    ' mark and dots as thousand separators, so "1.234,5" becomes "1234,5", then
                    ' "1234.5", then 1234.5. Text without a comma is passed to ToDbl unchanged,
                    ' and anything unreadable becomes 0.
                    If j + j1 >= ColIndex_DinhMuc And j + j1 <= ColIndex_HSPhu Then
                        If s1.Contains(",") Then
                            If s1.Contains(".") Then
                                s1 = s1.Replace(".", "")
                            End If
                            s1 = s1.Replace(",", ".")
                        End If
                        ''Neu gia tri la so | Gia vat tu, gia nhan cong, Dinh muc nhan cong
                        s1 = Converts.ToDbl(s1, 0)
                    End If
                    ' Values are written by column position, so target column j + j1 must line up
                    ' with the DataTable's column order.
                    fRow.Item(j + j1) = s1
                Next
                fRow = Nothing
            Next
            ' The machine block of the first selected row is recalculated, and so is the block of
            ' each machine row that later lines reach.
            Call TinhLaiGiaMay(RangeSelected.RowIndex, True)
            For i1 As Integer = i + 1 To Math.Min(i + strs.Length - 1, LastRowIndex)
                If Converts.ToStr(_Data.Rows(i1)(ColIndex_Nhom), "") = "M" Then Call TinhLaiGiaMay(i1, True)
            Next
            strs = Nothing
            strc = Nothing
        Catch ex As Exception
            mEEr.Report(ex, "GridTL.Paste", "", Nothing)
        End Try
    End Sub
#End Region

#Region "ClearSelection"
    ''' <summary>
    ''' Empties every cell of the selection that is not read-only. The numeric columns DinhMuc, Gia
    ''' and HSPhu are set to 0 instead of an empty string, so they stay numeric. The caller redraws
    ''' afterwards.
    ''' </summary>
    Public Sub ClearSelection()
        For i As Integer = 0 To RangeSelected.RowCount - 1
            For j As Integer = 0 To RangeSelected.ColumnCount - 1
                If IsReadOnlyCell(RangeSelected.RowIndex + i, RangeSelected.ColumnIndex + j) Then Continue For
                Select Case RangeSelected.ColumnIndex + j
                    Case ColIndex_DinhMuc, ColIndex_Gia, ColIndex_HSPhu
                        _Data.Rows(RangeSelected.RowIndex + i)(RangeSelected.ColumnIndex + j) = 0
                    Case Else
                        _Data.Rows(RangeSelected.RowIndex + i)(RangeSelected.ColumnIndex + j) = ""
                End Select
            Next
        Next
    End Sub
#End Region

#End Region

#Region "Undo Redo"
    Public Function Undo() As Boolean
    End Function
    Public Function Redo() As Boolean
    End Function
#End Region

#Region "Tinh gia may"
    ''' <summary>
    ''' Recomputes the machine whose row PrevMayRow returns for RowIndex. That machine's block runs
    ''' from its own row to just before the next row with Nhom = "M", or to LastRowIndex. The result
    ''' is False when there is no machine row, its MSVT is empty, the block has no rows below the
    ''' machine, or an error occurs. With CapNhatHeSoVaoTDVT set, the price, shifts, recovery factor
    ''' and norms are also copied into DGCollect, and DGCollect is marked changed.
    ''' </summary>
    Private Function TinhLaiGiaMay(ByVal RowIndex As Integer, Optional ByVal CapNhatHeSoVaoTDVT As Boolean = False) As Boolean
        Try
            Dim dr1 As DataRow = PrevMayRow(RowIndex)
            If dr1 Is Nothing Then Return False
            Dim MSVT As String = CStr(dr1.Item("MSVT"))
            If MSVT = "" Then Return False
            Dim TenVT As String = CStr(dr1.Item("TenVT"))
            Dim DVTinh As String = CStr(dr1.Item("DVTinh"))
            Dim MRI As Integer = CInt(dr1.Item(ColIndex_RowIndex))
            ' Machine rows after this one, sorted by RowIndex; the first of them bounds the block.
            ' For example, a machine at 10 and the next at 25 give a block from 10 to 24.
            Dim drs() As DataRow = _Data.Select("(RowIndex>" & MRI & ")AND(Nhom='M')", "RowIndex")
            Dim MRIM As Integer
            If drs Is Nothing Then
                MRIM = Me.LastRowIndex
            ElseIf drs.Length = 0 Then
                MRIM = Me.LastRowIndex
            Else
                MRIM = drs(0).Item(ColIndex_RowIndex) - 1
            End If
            If MRIM <= MRI Then Return False
            ''Tinh gia may
            Dim GiaMay As Double = GetCellDouble(dr1.Item(ColIndex_Gia), 0)
            Dim SoCa As Double = Converts.ToDbl(dr1(ColIndex_SoCaTrenNam), 0)
            If CapNhatHeSoVaoTDVT Then
                DGCollect.VTInfos(MSVT, "NguyenGia") = GiaMay
                DGCollect.VTInfos(MSVT, "SoCaTrenNam") = SoCa
            End If
            ' The block includes the machine row itself. In the loop that row falls to the
            ' non-group branch with SVT 0, and LuuGia then overwrites its ThanhTien with the
            ' total.
            drs = _Data.Select("(RowIndex>=" & MRI & ")AND(RowIndex<=" & MRIM & ")", "RowIndex")
            ' A zero price or zero shifts per year would make the CT formulas divide by zero. For
            ' such machines the whole block is zeroed, and its total of 0 is stored as any total.
            ' Codes starting with "QM" skip this and are always calculated.
            If (GiaMay = 0 Or SoCa = 0) AndAlso Not MSVT.StartsWith("QM") Then
                For i As Integer = 0 To drs.Length - 1
                    drs(i).Item(ColIndex_ThanhTien) = 0
                Next
                GoTo LuuGia
            End If
            ' The factor is read from HSPhu two rows below the machine row, defaulting to 1.
            ' Values above 90 are taken as percentages, so 95 becomes 0.95.
            Dim MRIH As Double = Converts.ToDbl(DataRow(MRI + 2)(ColIndex_HSPhu), 1)
            If CapNhatHeSoVaoTDVT Then
                DGCollect.VTInfos(MSVT, "HSThuHoi") = MRIH
            End If
            If MRIH > 90 Then
                MRIH = MRIH / 100.0
                DGCollect.VTInfos(MSVT, "HSThuHoi") = MRIH
            End If
            ''Tinh gia may
            Dim SVT As Double
            Dim dr As DataRow
            Dim Sn As String
            Dim MNR As Integer = -1
            Dim dm As Double = 0
            Dim ThanhTienNhomCT As Double
            Dim MSV As String
            ' Rows with Nhom CT0, NC0 or NL0 open a group. Each later detail row adds its amount
            ' to ThanhTienNhomCT until the next group header. At that point the sum is written to
            ' the previous header and added to the machine total dm. Detail rows before the first
            ' header are not counted in dm.
            For i As Integer = 0 To drs.Length - 1
                dr = drs(i)
                Sn = Converts.ToStr(dr(ColIndex_Nhom), "")
                If Sn = "CT0" Or Sn = "NC0" Or Sn = "NL0" Then
                    If MNR >= 0 Then
                        drs(MNR)(ColIndex_ThanhTien) = ThanhTienNhomCT
                        dm += ThanhTienNhomCT
                    End If
                    MNR = i
                    ThanhTienNhomCT = 0
                Else
                    MSV = Converts.ToStr(dr.Item(ColIndex_MSVT), "")
                    SVT = 0
                    If Sn = "CT" Then
                        If MSV = "CPKhauHao" Then
                            ' Depreciation is scaled by the recovery factor. For example, DinhMuc
                            ' 12, GiaMay 500000000, MRIH 0.9 and SoCa 250 give 0.12 × 500000000 ×
                            ' 0.9 / 250 = 216000; other CT rows skip the factor and give 240000.
                            SVT = Converts.ToDbl(dr.Item(ColIndex_DinhMuc), 0) / 100 * GiaMay * MRIH / SoCa
                        Else
                            SVT = Converts.ToDbl(dr.Item(ColIndex_DinhMuc), 0) / 100 * GiaMay / SoCa
                        End If
                        If CapNhatHeSoVaoTDVT Then
                            ' The CT norm is stored as a fraction, so 12 is stored as 0.12.
                            DGCollect.VTInfos(MSVT, MSV) = Converts.ToDbl(dr.Item(ColIndex_DinhMuc), 0) / 100
                        End If
                    Else
                        If Sn = "NC" Then
                            ' Labour is norm × unit price; fuel and materials (NL) are further
                            ' multiplied by HSPhu, which defaults to 0 when unreadable, so such a
                            ' row then contributes nothing.
                            SVT = Converts.ToDbl(dr.Item(ColIndex_DinhMuc), 0) * GetCellDouble(dr.Item(ColIndex_Gia), 0)
                        ElseIf Sn = "NL" Then
                            SVT = GetCellDouble(dr.Item(ColIndex_DinhMuc), 0) * GetCellDouble(dr.Item(ColIndex_Gia), 0) * GetCellDouble(dr.Item(ColIndex_HSPhu), 0)
                        End If
                        If CapNhatHeSoVaoTDVT Then
                            DGCollect.DinhMucVT_Update(MSVT, MSV, Converts.ToDbl(dr.Item(ColIndex_DinhMuc), 0), "KL")
                        End If
                    End If
                    ' Each amount is rounded to 6 decimals before it is stored and summed, so
                    ' group sums match the stored row values.
                    SVT = mMath.Round(SVT, 6)
                    dr(ColIndex_ThanhTien) = SVT
                    ThanhTienNhomCT += SVT
                End If
                dr = Nothing
            Next
            ' Closes the last group, which has no following header to trigger the write.
            If MNR >= 0 Then
                drs(MNR)(ColIndex_ThanhTien) = ThanhTienNhomCT
                dm += ThanhTienNhomCT
            End If
' Reached normally or from the zero-price branch. On that jump dm keeps its default of 0, because
' the GoTo skips its initialiser.
LuuGia:
            dr1(ColIndex_ThanhTien) = dm
            With AppMain.MyGD.May_GiaTrucTieps
                Dim RI As Integer = CInt(dr1.Item("RowIndex"))
                ' The key joins code, name and unit with sp_iDataRow. The value is "total;cell",
                ' where cell is the ThanhTien column letters followed by the 1-based row number RI
                ' + 1.
                If .ContainsKey(MSVT & sp_iDataRow & TenVT & sp_iDataRow & DVTinh) Then
                    .Item(MSVT & sp_iDataRow & TenVT & sp_iDataRow & DVTinh) = (dm & ";" & ABCHex(ColIndex_ThanhTien) & (RI + 1))
                Else
                    .Add(MSVT & sp_iDataRow & TenVT & sp_iDataRow & DVTinh, dm & ";" & ABCHex(ColIndex_ThanhTien) & (RI + 1))
                End If
            End With
            ' Pushes the machine total into the GiaHT column of every CTVT entry with this MSVT.
            AppMain.MyGD.CTVT.UpdateColumnByMSVT(MSVT, "GiaHT", dm)
            If CapNhatHeSoVaoTDVT Then
                DGCollect.Changed = True
            End If
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridTinhGiaM.TinhLaiGiaMay", "", Nothing)
        End Try
        Return False
    End Function
#End Region

#Region "KeyBoard"
    ''' <summary>
    ''' Keyboard handling for the focus text box. Arrows and Enter commit the edit, erase the old
    ''' highlight, move the selection and draw the new one. Ctrl shortcuts act only when no cell is
    ''' being edited. Any other key that is not a modifier starts editing a single cell.
    ''' </summary>
    Private Sub txt_Focus_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt_Focus.KeyDown
        Try
            Select Case e.KeyCode
                Case Keys.F6
                    If Not e.Control Then Exit Select
                    ' Ctrl+F6 clears the machine norm string held by AppMain.MyCT.
                    Call AppMain.MyCT.ChuoiDinhMucMay_Clear()
                Case Keys.Enter, Keys.Down
                    e.SuppressKeyPress = True
                    EndEdit()
                    SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                    MoveSelection(DirectionEnum.Down, True)
                    SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
                Case Keys.Up
                    e.SuppressKeyPress = True
                    EndEdit()
                    SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                    MoveSelection(DirectionEnum.Up, True)
                    SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
                Case Keys.Left
                    e.SuppressKeyPress = True
                    EndEdit()
                    SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                    MoveSelection(DirectionEnum.Left, True)
                    SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
                Case Keys.Right
                    e.SuppressKeyPress = True
                    EndEdit()
                    SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                    MoveSelection(DirectionEnum.Right, True)
                    SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
                Case Keys.F2
                    e.SuppressKeyPress = True
                    BeginEdit(False)
                Case Keys.F5
                    ' Returns at once; RefreshMe does the redraw.
                    Call RefreshMe() : Exit Sub
                Case Keys.Escape
                    e.SuppressKeyPress = True
                    CancelEdit()
                Case Keys.Delete
                    ' While editing, Delete is left to the text box so it deletes characters
                    ' instead of cell contents.
                    If _IsEditing Then Exit Select
                    e.SuppressKeyPress = True
                    Call ClearSelection()
                    Call RefreshMe()
                Case Keys.Insert
                    e.SuppressKeyPress = True
                Case Keys.F8
                    e.SuppressKeyPress = True
                Case Keys.X
                    If Not (My.Computer.Keyboard.CtrlKeyDown AndAlso Not _IsEditing) Then Exit Select
                    e.SuppressKeyPress = True
                    Call Cut()
                    Call RefreshMe()
                Case Keys.C
                    If Not (My.Computer.Keyboard.CtrlKeyDown AndAlso Not _IsEditing) Then Exit Select
                    e.SuppressKeyPress = True
                    Call Copy()
                Case Keys.V
                    If Not (My.Computer.Keyboard.CtrlKeyDown AndAlso Not _IsEditing) Then Exit Select
                    e.SuppressKeyPress = True
                    ' Ctrl+V goes through the paste menu handler rather than calling Paste
                    ' directly.
                    mnu_PasteDMMay_Click(Nothing, Nothing)
                Case Keys.Z
                    If Not (My.Computer.Keyboard.CtrlKeyDown AndAlso Not _IsEditing) Then Exit Select
                    e.SuppressKeyPress = True
                    ' RefreshMe runs only when Undo reports True; the same holds for Redo below.
                    If Not Undo() Then Exit Select
                    Call RefreshMe()
                Case Keys.Y
                    If Not (My.Computer.Keyboard.CtrlKeyDown AndAlso Not _IsEditing) Then Exit Select
                    e.SuppressKeyPress = True
                    If Not Redo() Then Exit Select
                    Call RefreshMe()
                Case Keys.OemOpenBrackets
                    If Not (My.Computer.Keyboard.CtrlKeyDown And Not _IsEditing) Then Exit Select
                    e.SuppressKeyPress = True
                    ' Ctrl+[ jumps to the grid cell that the selected cell's formula refers to; a
                    ' missing row does nothing.
                    Dim dr As DataRow = DataRow(RangeSelected.RowIndex)
                    If dr Is Nothing Then Exit Select
                    GotoGridCell(Me.GetMyGridCellFormula(dr, RangeSelected.ColumnIndex))
                    dr = Nothing
                Case Keys.ShiftKey, Keys.ControlKey
                Case Keys.CapsLock
                Case Keys.F7
                Case Keys.Shift
                Case Keys.Control
                Case Keys.Alt
                Case Else
                    If Not IsEditing Then
                        If My.Computer.Keyboard.CtrlKeyDown Then Exit Sub
                        If My.Computer.Keyboard.AltKeyDown Then Exit Sub
                        ' Typing a character collapses the selection to its top-left cell and
                        ' recomputes its rectangle before editing starts, so the editor covers one
                        ' cell.
                        RangeSelected.RowCount = 1
                        RangeSelected.ColumnCount = 1
                        RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)
                        BeginEdit(True)
                    End If
            End Select
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaM.KeyDown", "", Nothing)
        End Try
    End Sub


#End Region

#Region "Scrolls"
    ''' <summary>
    ''' Scrolls one row per 40 units of wheel delta, so a standard notch of 120 moves 3 rows;
    ''' turning the wheel up lowers the value. The result is clamped between 0 and
    ''' VScrollBar1.Maximum, which the scroll bar's Value setter requires.
    ''' </summary>
    Private Sub txt_Focus_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txt_Focus.MouseWheel, Pic_Main.MouseWheel
        Dim n0 As Integer = VScrollBar1.Value
        n0 -= e.Delta \ 40
        If n0 > VScrollBar1.Maximum Then
            n0 = VScrollBar1.Maximum
        ElseIf n0 < 0 Then
            n0 = 0
        End If
        VScrollBar1.Value = n0
    End Sub
#End Region

#Region "Ve"

#Region "Size"
    Private Sub GridTinhGiaM_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Stacks the two panels at the bottom-left of the picture: ucs_DMHaoPhi 2 px above the
            ' bottom edge, and ucs_LuongNCs one panel height above it. This needs both panels to
            ' have the same height.
            ucs_LuongNCs.Location = New Point(RowHeaderWidth + 2, Pic_Main.Height - ucs_LuongNCs.Height * 2 - 4)
            ucs_DMHaoPhi.Location = New Point(RowHeaderWidth + 2, Pic_Main.Height - ucs_DMHaoPhi.Height - 2)
            ' Before loading has finished only the layout is updated; Draw is skipped, and any
            ' error here is ignored.
            If Not MeLoadOK Then Exit Sub
            Call Draw()
        Catch ex As Exception

        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Returns the column whose right border lies within 2 px of the pointer in the header row, or
    ''' -1. Borders are found by adding Me(i) for each column from RowHeaderWidth. For example, with
    ''' a header width of 40 and widths 60 and 80, borders fall at 100 and 180, so X = 181 returns
    ''' the second column.
    ''' </summary>
    Private Function MouseInColumnRight(ByVal p As Point) As Integer
        If p.Y > ColumnHeaderHeight Then Return -1
        If p.X < RowHeaderWidth Then Return -1
        Dim X As Integer = RowHeaderWidth
        For i As Integer = StartColumn To ColIndex_MoreInfo
            X += Me(i)
            If Math.Abs(X - p.X) < 3 Then
                Return i
            End If
        Next
        Return -1
    End Function

#Region "Edit"
    Private Sub Pic_Main_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDoubleClick
        BeginEdit(False)
        ' The editor takes the cell's own alignment, so editing does not shift the text.
        txt_Focus.TextAlign = GetAlignment(RangeSelected.RowIndex, RangeSelected.ColumnIndex)
    End Sub
    Private Sub Pic_Main_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDown
        Try
            ' A right click inside the current selection leaves it as it is, so a context menu
            ' acts on the whole range.
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim R1 As MiraLio.WelroVan.Range = GetRange(e.Location, False)
                If RangeSelected IsNot Nothing AndAlso RangeSelected.ContainsCell(R1) Then
                    Exit Sub
                End If
            End If
            If _IsEditing Then EndEdit()
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, False)
            ' Shift+click extends from the anchor without moving it; a plain click sets a new
            ' anchor and starts a new selection.
            If My.Computer.Keyboard.ShiftKeyDown Then
                RangeSelected = GetRange(StartSelectedCell, GetRange(e.Location, False))
            Else
                MouseDownPoint = e.Location
                StartSelectedCell = GetRange(e.Location, False)
                ' A press on a header border, shown by the resize cursor that MouseMove set,
                ' starts a column resize. It returns before changing the selection.
                If e.Y < ColumnHeaderHeight AndAlso Pic_Main.Cursor = Cursor_VE_SIZEB Then
                    MouseMode = "Resize Column"
                    MouseDownColumn = MouseInColumnRight(e.Location)
                    MouseDownColumnLeft = ColumnLeft(MouseDownColumn, ColWidths, RowHeaderWidth, StartColumn)
                    Exit Sub
                End If
                RangeSelected = StartSelectedCell
            End If
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, False)
            txt_Focus.Focus()
            Dim stt As Integer = SheetView.GetRowIndexFromY(e.Y, -1)
            If _Data.Rows.Count > 0 Then
                ' The status text has the form "3R x 2C"; it is raised only when the table has
                ' rows.
                RaiseEvent RangeSelectionChanged(RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C", DataRow(RangeSelected.RowIndex), RangeSelected)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridChietTinh.Pic_Main_MouseDown", "", Nothing)
        Finally
        End Try
    End Sub
    Private Sub Pic_Main_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseMove
        ' Forwards the move so that mouse-move handlers of the control itself also fire.
        Me.OnMouseMove(e)
        Try
            If MouseMode = "Resize Column" AndAlso e.Button = Windows.Forms.MouseButtons.Left Then
                Dim gr1 As Graphics = Pic_Main.CreateGraphics
                ' Refresh erases the previous guide line before the new one is drawn.
                If FrontX > 0 Then Pic_Main.Refresh()
                If e.X > MouseDownColumnLeft Then
                    FrontX = e.X
                    gr1.DrawLine(GridDotPen, e.X, 0, e.X, Pic_Main.Height - 1)
                End If
                gr1.Dispose()
            Else
                ' The cursor shows what a press would do: resize near a header border, column
                ' select elsewhere in the header, cell select in the body.
                If e.Y < ColumnHeaderHeight Then
                    If MouseInColumnRight(e.Location) >= 0 Then
                        If Pic_Main.Cursor <> Cursor_VE_SIZEB Then Pic_Main.Cursor = Cursor_VE_SIZEB
                    Else
                        If Pic_Main.Cursor <> Cursor_Down Then Pic_Main.Cursor = Cursor_Down
                    End If
                Else
                    If Pic_Main.Cursor <> Cursor_Cross Then Pic_Main.Cursor = Cursor_Cross
                    If e.Button = System.Windows.Forms.MouseButtons.Left Then
                        ' Passing True to GetRange for the pointer cell differs from MouseDown's
                        ' False.
                        Dim R1 As MiraLio.WelroVan.Range = GetRange(StartSelectedCell, GetRange(e.Location, True))
                        ' A single cell is reported as an address such as "C12", and a larger
                        ' range as "NR x NC". Rows 0 to 4 raise no event.
                        If R1.ColumnCount + R1.RowCount = 2 Then
                            If Me.RowCount > 0 AndAlso R1.RowIndex > 4 Then
                                RaiseEvent RangeSelectionChanged(mMath.ABCHex(R1.ColumnIndex) & (R1.RowIndex + 1), DataRow(R1.RowIndex), R1)
                            End If
                        ElseIf Me.RowCount > 0 AndAlso R1.RowIndex > 4 Then
                            RaiseEvent RangeSelectionChanged(R1.RowCount & "R x " & R1.ColumnCount & "C", DataRow(R1.RowIndex), R1)
                        End If
                        ' Redraws only when the range has actually changed, to avoid flicker while
                        ' dragging within one cell.
                        If RangeSelected IsNot Nothing AndAlso _
                            (R1.RowIndex <> RangeSelected.RowIndex Or _
                            R1.RowCount <> RangeSelected.RowCount Or _
                            R1.ColumnIndex <> RangeSelected.ColumnIndex Or _
                            R1.ColumnCount <> RangeSelected.ColumnCount) Then
                            ' Rows between 5 and StartRow are only assigned; the Refresh that
                            ' follows repaints them.
                            If R1.RowIndex > 4 And R1.RowIndex < StartRow Then
                                RangeSelected = R1
                            Else
                                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                                RangeSelected = R1
                                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
                            End If
                            Pic_Main.Refresh()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridChietTinh.Pic_Main_MouseMove", "", Nothing)
        End Try
    End Sub
    Private Sub pn_Bottom_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        If Not MeLoadOK Then Exit Sub
        ' Draws a border along the top of the bottom panel up to the scroll bar, and down its left
        ' side.
        e.Graphics.DrawLine(New Pen(Color.FromArgb(172, 168, 153)), 0, 0, HScrollBar1.Left, 0)
        e.Graphics.DrawLine(New Pen(Color.FromArgb(172, 168, 153)), 0, 0, 0, pn_Bottom.Height - 1)
    End Sub
    Private Sub Pic_Main_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseUp
        Try
            If e.Button = Windows.Forms.MouseButtons.Left AndAlso MouseMode = "Resize Column" Then
                ' The new width is the old width plus the horizontal drag, with a minimum of 10.
                ' For example, a width of 80 dragged from X = 300 to 260 gives 40; ending at X =
                ' 225 gives 5, which is raised to 10.
                Dim w1 As Integer = Me(MouseDownColumn) + (e.X - MouseDownPoint.X)
                If w1 <= 10 Then w1 = 10
                ColWidths(MouseDownColumn) = w1
                ' The sheet view must receive the new widths before Draw, or cells would be laid
                ' out with the old ones.
                SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
                Call Draw()
                MouseMode = ""
            End If
            ' The mode is cleared on every release and on error, so a lost drag cannot leave the
            ' grid stuck in resize mode.
            MouseMode = ""
        Catch ex As Exception
            mEEr.Report(ex, "GridChietTinh.Pic_Main_MouseUp", "", Nothing)
            MouseMode = ""
        End Try
    End Sub
#End Region

    Private Sub mnu_Edit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim dr As DataRow = PrevMayRow(RangeSelected.RowIndex)
        Catch ex As Exception
            mEEr.Report(ex, "GridTinhGiaM.mnu_Edit_Click", "", Nothing)
        End Try
    End Sub
#End Region
End Class
