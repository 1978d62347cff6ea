' Handles mouse and keyboard input for a grid painted on Pic_Main: click, shift-click and drag
' selection, column resizing by dragging a header border, keyboard navigation, clipboard, undo and
' redo, and starting an edit when a key is typed. Mouse down records the anchor cell and the mode.
' Mouse move then either draws a resize guide line or extends the selection, and mouse up either
' commits the column width or raises RangeSelectionChanged. These three handlers share
' RangeSelected, StartSelectedCell, MouseMode, MouseDownPoint and MouseDownColumn, so they depend
' on running in down, move, up order. The class also writes combo choices into a data row and
' recalculates, toggles rows through ShowHideVatTuKhongTinhCuoc, and draws the rows whose Nhom is
' 'TH' at the top of the sheet.
Option Strict Off
Option Explicit On
Imports MiraLio
Imports MiraLio.WelroVan
Namespace CuocTC
Partial Public Class cCuocTC_DienBien
    Inherits cCuocTCSheet
    Implements MiraLio.Interfaces.iSoltaVex
    '------------------------------
    '===MEMBERS===================
    '============================
    'CODE AREA****************************************************************************************
    Friend Overrides Sub Pic_Main_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Try
            Dim selCell As MiraLio.WelroVan.Range
            ' A right click inside the current selection exits before anything is redrawn, so a
            ' multi-cell selection survives the right click unchanged.
            If e.Button = Windows.Forms.MouseButtons.Right Then
                selCell = GetRange(e.Location, False)
                If (RangeSelected IsNot Nothing) Then
                    If RangeSelected.ContainsCell(selCell) = True Then Exit Sub
                End If
            End If

            ' Any edit in progress is ended first. The DrawRangeSelected call with False here and
            ' the one with True after the new range is set bracket the change of RangeSelected.
            If _IsEditing = True Then EndEdit()
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, False)

            ' Shift-click builds a range from the anchor StartSelectedCell, which stays unchanged,
            ' to the clicked cell. A plain click moves the anchor to the clicked cell.
            If My.Computer.Keyboard.ShiftKeyDown = True Then
                RangeSelected = GetRange(StartSelectedCell, GetRange(e.Location, False))
            Else
                MouseDownPoint = e.Location
                StartSelectedCell = GetRange(e.Location, False)

                ' A press in the header band while the cursor is the resize cursor enters resize
                ' mode. MouseMove sets that cursor when the pointer sits on a column's right
                ' border. MouseDownColumn and MouseDownColumnLeft are kept for MouseMove and
                ' MouseUp, and the method returns before the selection changes.
                If e.Y < ColumnHeaderHeight AndAlso Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_VE_SIZEB Then
                    MouseMode = "Resize Column"
                    MouseDownColumn = MouseInColumnRight(e.Location)
                    MouseDownColumnLeft = Zendaria.WelroVan.GridFunctions.ColumnLeft(MouseDownColumn, ColWidths, RowHeaderWidth, StartColumn)
                    Exit Sub
                Else
                    '---Frist Range--------- 
                    RangeSelected = StartSelectedCell
                End If
            End If
            'Draw-------
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, False)
            ' Focus goes to txt_Focus because the key handlers for navigation and typing belong to
            ' it.
            txt_Focus.Focus()

            Dim rowIDX As Integer = SheetView.GetRowIndexFromY(e.Y, -1)
            ' The selection notification runs only when the data table has at least one row.
            If _Data.Rows.Count > 0 Then
                DoRangeSelectionChanged()
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridCuocTC.Pic_Main_MouseDown", "", Nothing)
        End Try
    End Sub
    Friend Overrides Sub Pic_Main_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Try
            ' In resize mode with the left button held, Refresh clears the previous guide line and
            ' a dotted vertical line is drawn at the pointer. The line is drawn only while the
            ' pointer is right of the column's left edge. FrontX is 0 until a line has been drawn,
            ' so the first move skips the refresh.
            If MouseMode = "Resize Column" AndAlso e.Button = System.Windows.Forms.MouseButtons.Left Then
                ' This Graphics draws straight onto the control and is disposed at the end, so the
                ' guide line lasts only until the next Refresh or repaint.
                Dim g As Graphics = Pic_Main.CreateGraphics
                If FrontX > 0 Then Pic_Main.Refresh()
                If e.X > MouseDownColumnLeft Then
                    FrontX = e.X
                    g.DrawLine(GridDotPen, e.X, 0, e.X, Pic_Main.Height - 1)
                End If
                g.Dispose()
            Else
                ' Outside resize mode the cursor is updated, and only when it differs from the
                ' current one. In the header band it is the resize cursor when MouseInColumnRight
                ' returns a column (0 or more), otherwise the down cursor. Over cells it is the
                ' cross cursor.
                If e.Y < ColumnHeaderHeight Then
                    If MouseInColumnRight(e.Location) >= 0 Then
                        If Pic_Main.Cursor <> Skins.Cursors.mCursors.Cursor_VE_SIZEB Then Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_VE_SIZEB
                    Else
                        If Pic_Main.Cursor <> Skins.Cursors.mCursors.Cursor_Down Then Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_Down
                    End If
                Else
                    If Pic_Main.Cursor <> Skins.Cursors.mCursors.Cursor_Cross Then Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_Cross
                    If e.Button = System.Windows.Forms.MouseButtons.Left Then
                        ' During a left drag, the candidate range runs from the anchor to the cell
                        ' under the pointer and is built with GetRange's True flag, unlike the
                        ' False used on mouse down.
                        Dim RSTMP As MiraLio.WelroVan.Range = GetRange(StartSelectedCell, GetRange(e.Location, True))
                        If Not (RangeSelected Is Nothing) Then
                            ' RowCount + ColumnCount = 2 means a single cell. In that case the
                            ' event text is ABCHex of the column index followed by the 1-based
                            ' row, so row index 6 shows 7. Otherwise the text is "<rows>R x
                            ' <cols>C", for example "3R x 2C". Events are raised only for row
                            ' index 5 and above.
                            If RSTMP.ColumnCount + RSTMP.RowCount = 2 Then
                                If RowCount > 0 AndAlso RSTMP.RowIndex > 4 Then
                                    RaiseEvent RangeSelectionChanged(mMath.ABCHex(RSTMP.ColumnIndex) & RSTMP.RowIndex + 1, DataRow(RSTMP.RowIndex), RSTMP)
                                End If
                            Else
                                If RowCount > 0 AndAlso RSTMP.RowIndex > 4 Then
                                    RaiseEvent RangeSelectionChanged(RSTMP.RowCount & "R x " & RSTMP.ColumnCount & "C", DataRow(RSTMP.RowIndex), RSTMP)
                                End If
                            End If
                        End If
                        ' The selection is replaced only when the position or size really differs.
                        ' Redrawing and Refresh therefore happen when the pointer crosses a cell
                        ' boundary, not on every pixel of movement.
                        If (Not (RangeSelected Is Nothing) AndAlso (RSTMP.RowIndex <> RangeSelected.RowIndex Or RSTMP.RowCount <> RangeSelected.RowCount Or RSTMP.ColumnIndex <> RangeSelected.ColumnIndex Or RSTMP.ColumnCount <> RangeSelected.ColumnCount)) Then
                            ' A range starting between row 5 and StartRow - 1 is assigned without
                            ' the two partial redraws. Refresh still repaints it.
                            If RSTMP.RowIndex > 4 And RSTMP.RowIndex < StartRow Then
                                RangeSelected = RSTMP
                            Else
                                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                                RangeSelected = RSTMP
                                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
                            End If
                            Pic_Main.Refresh()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridCuocTC.Pic_Main_MouseMove", "", Nothing)
        End Try
    End Sub
    Friend Overrides Sub Pic_Main_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                If MouseMode = "Resize Column" Then
                    ' The new width is the old width plus the horizontal distance dragged since
                    ' mouse down. For example, width 80 dragged from X 200 to 170 gives 50. A drag
                    ' to X 100 gives -20, which is raised to the 10-pixel minimum.
                    Dim w As Integer = ColWidth(MouseDownColumn) + e.X - MouseDownPoint.X
                    If w <= 10 Then w = 10
                    ColWidths(MouseDownColumn) = w
                    ' SheetView receives the new widths before Draw, so its cell geometry matches
                    ' what is painted.
                    SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
                    Draw(Nothing)
                    MouseMode = ""
                Else
                    ' After a plain left click or drag, the final selection is reported with its
                    ' top-left cell address, whatever its size. Shift-clicks are not reported
                    ' here.
                    If My.Computer.Keyboard.ShiftKeyDown = False Then
                        If Not (RangeSelected Is Nothing) Then
                            RaiseEvent RangeSelectionChanged(mMath.ABCHex(RangeSelected.ColumnIndex) & RangeSelected.RowIndex + 1, DataRow(RangeSelected.RowIndex), RangeSelected)
                        End If
                    End If
                End If
            End If
            ' MouseMode is reset after every button and also in the Catch, so a failed resize
            ' cannot leave the grid stuck in resize mode.
            MouseMode = ""
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridCuocTC.Pic_Main_MouseUp", "", Nothing)
            MouseMode = ""
        End Try
    End Sub
    Friend Overrides Sub Pic_Main_SizeChanged(sender As Object, e As System.EventArgs)
        _Draw(Nothing, False)
    End Sub
    Friend Overrides Sub txt_Focus_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs)
        Try

            ' Each Case lists a numeric code next to a Keys constant. 13, 40, 38, 37 and 39 equal
            ' Enter, Down, Up, Left and Right, so each pair matches a single key.
            Select Case e.KeyCode
                Case 13, Keys.Enter
                    GotoCell_Down()
                    Exit Sub
                Case 40, Keys.Down
                    If My.Computer.Keyboard.CtrlKeyDown = True Then GotoCell_LastRow() Else GotoCell_Down()
                    Exit Sub
                Case 38, Keys.Up
                    If My.Computer.Keyboard.CtrlKeyDown = True Then GotoCell_FirstRow() Else GotoCell_Up()
                    Exit Sub
                Case 37, Keys.Left
                    If My.Computer.Keyboard.CtrlKeyDown Then GotoCell_FirstColumn() Else GotoCell_Left()
                    Exit Sub
                Case 39, Keys.Right
                    If My.Computer.Keyboard.CtrlKeyDown Then GotoCell_LastColumn() Else GotoCell_Right()
                    Exit Sub
                Case Keys.PageDown 'Page Down
                    ' Page Down works on SheetView's scroll map. VScrollMapIndexes turns a row
                    ' index into a map position and VScrollMap turns it back, so the jump counts
                    ' map entries rather than raw rows. The position advances by ViewDataRowCount
                    ' and is clamped to the last entry: position 10 with 20 visible rows and a map
                    ' of length 25 gives 24.
                    Dim idxMax As Integer = Math.Min(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) + ViewDataRowCount, SheetView.VScrollMapLength - 1)
                    RangeSelected.RowIndex = SheetView.VScrollMap(idxMax)
                    ' Assigning the scroll bar the value it already holds changes nothing, so Draw
                    ' is called directly in that case.
                    If VScrollBar1.Value = idxMax Then
                        Draw(Nothing)
                    Else
                        VScrollBar1.Value = idxMax
                    End If
                    Exit Sub
                Case Keys.PageUp 'Page up
                    ' Page Up mirrors Page Down: it moves back ViewDataRowCount entries and clamps
                    ' at map position 0.
                    Dim IdxMin As Integer = Math.Max(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) - ViewDataRowCount, 0)
                    RangeSelected.RowIndex = SheetView.VScrollMap(IdxMin)
                    If VScrollBar1.Value = IdxMin Then
                        Draw(Nothing)
                    Else
                        VScrollBar1.Value = IdxMin
                    End If
                    Exit Sub
                Case Keys.Home
                    If My.Computer.Keyboard.CtrlKeyDown Then GotoCell_Home() Else GotoCell_FirstColumn()
                    Exit Sub
                Case Keys.End
                    If My.Computer.Keyboard.CtrlKeyDown Then GotoCell_End() Else GotoCell_LastColumn()
                    Exit Sub
                Case Keys.F2
                    ' SuppressKeyPress keeps the key from reaching KeyPress, so it is not typed
                    ' into txt_Focus.
                    e.SuppressKeyPress = True
                    BeginEdit(False)
                    Exit Sub
                Case Keys.F5
                    RefreshMe() : Exit Sub
                Case Keys.F9
                    e.SuppressKeyPress = True
                    If e.Control = True Then
                        ' Ctrl+F9 passes the index just before AppMain.HMIndex to
                        ' CopyCungDuongTuHMKhac. Plain F9 is only suppressed.
                        CopyCungDuongTuHMKhac(AppMain.HMIndex - 1)
                    End If
                    Exit Sub
                Case Keys.Escape
                    e.SuppressKeyPress = True
                    CancelEdit()
                    Exit Sub
                Case Keys.Delete 'Delete
                    ' While editing, Delete is left to the text box. Otherwise it clears the
                    ' selection and refreshes.
                    If _IsEditing = True Then Exit Sub
                    e.SuppressKeyPress = True
                    ClearSelection() : RefreshMe()
                    Exit Sub
                Case Keys.Insert 'Insert
                    e.SuppressKeyPress = True
                    Exit Sub
                Case Keys.F8
                    e.SuppressKeyPress = True
                    Exit Sub
                ' The Ctrl+X, C, V, Z and Y branches do nothing while editing. Without Ctrl, these
                ' letters fall out of the Select and start an edit below.
                Case Keys.X
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        Cut() : RefreshMe()
                        Exit Sub
                    End If
                Case Keys.C
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        Copy()
                        Exit Sub
                    End If
                Case Keys.V
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        Paste() : RefreshMe()
                        Exit Sub
                    End If
                Case Keys.Z
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        If Undo(True) = True Then RefreshMe()
                        Exit Sub
                    End If
                Case Keys.Y
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        If Redo(True) = True Then RefreshMe()
                        Exit Sub
                    End If
                ' Pressing a modifier or Caps Lock on its own does not start an edit.
                Case Keys.ShiftKey, Keys.ControlKey, Keys.Shift, Keys.Control, Keys.Alt _
                    , Keys.CapsLock
                    Exit Sub
            End Select
            'BeginEdit
            If IsEditing = False Then
                ' Any other key starts an edit unless Ctrl or Alt is held. First the selection is
                ' collapsed to its top-left cell and its rectangle is recomputed, so the editor
                ' covers one cell. This path calls BeginEdit(True), whereas F2 calls
                ' BeginEdit(False).
                If My.Computer.Keyboard.CtrlKeyDown Then Exit Sub
                If My.Computer.Keyboard.AltKeyDown Then Exit Sub
                RangeSelected.RowCount = 1
                RangeSelected.ColumnCount = 1
                RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)
                BeginEdit(True)
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridCuocTC.KeyDown", "", Nothing)
        End Try
    End Sub
    Friend Overrides Sub txt_Focus_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs)
        ' In a box tagged "Number", control characters pass through and anything other than
        ' digits, '.' and ',' is dropped. Both separators are replaced by AppMain.Derchar, so
        ' typed numbers use a single decimal character.
        If txt_Focus.Tag = "Number" Then
            If e.KeyChar < Chr(32) Then Exit Sub
            If "0123456789.,".Contains(e.KeyChar) = False Then
                e.KeyChar = ""
                Exit Sub
            End If
            If ".,".Contains(e.KeyChar) Then
                e.KeyChar = AppMain.Derchar
            End If
        End If
    End Sub
    Friend Overrides Sub txt_Focus_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Dim v As Integer = VScrollBar1.Value
        ' Each 40 units of wheel delta is one scroll position, so a 120-unit notch moves 3. A
        ' positive delta (wheel up) lowers the value, which is then clamped to 0..Maximum.
        v -= e.Delta \ 40
        If v > VScrollBar1.Maximum Then
            v = VScrollBar1.Maximum
        ElseIf v < 0 Then
            v = 0
        End If
        VScrollBar1.Value = v
    End Sub
    Friend Overrides Sub txt_Focus_TextChanged(sender As Object, e As System.EventArgs)
        Try
            ' The editor widens when the measured text, capped at 500 pixels wide, plus 16 pixels
            ' exceeds the cell width less 1. It never shrinks here. For right-aligned text the
            ' left edge moves so the right edge stays on the cell's right edge.
            If _IsEditing = False OrElse RangeSelected Is Nothing OrElse RangeSelected.ColumnIndex < 0 Then Exit Sub
            With txt_Focus
                Dim w As Integer = Math.Max(RangeSelected.Width - 1, CInt(gr.MeasureString(.Text, .Font, New SizeF(500, RangeSelected.Height - 1), RangeSelected.StringFormat).Width + 16))
                If w > .Width Then 'auto size
                    .Width = w
                    If .TextAlign = HorizontalAlignment.Right Then .Left = RangeSelected.Right - w
                End If
            End With
        Catch ex As Exception
        End Try
    End Sub
    Private Sub cb_Focus_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cb_Focus.SelectedIndexChanged
        If Lock_cb_Focus_SelectedIndexChanged Then Exit Sub
        Try
            If cb_Focus.Visible = False Then Exit Sub
            If RangeSelected Is Nothing Then Exit Sub
            ' The combo text is written only when the combo is visible over a row with index 5 or
            ' more, in ColIndex_NhomHang, ColIndex_HinhThucVC or ColIndex_DiaHinh, and DataRow
            ' returns a row.
            If RangeSelected.RowIndex < 5 Then Exit Sub
            If RangeSelected.ColumnIndex <> ColIndex_NhomHang AndAlso RangeSelected.ColumnIndex <> ColIndex_HinhThucVC _
                AndAlso RangeSelected.ColumnIndex <> ColIndex_DiaHinh Then Exit Sub
            Dim r As System.Data.DataRow = DataRow(RangeSelected.RowIndex)
            If r Is Nothing Then Exit Sub
            Dim s As String = cb_Focus.Text
            r(RangeSelected.ColumnIndex) = s
            Dim mavt As String = MiraLio.Converts.GetCellValue(r, ColIndex_MSVT, "", False)
            Dim tenvt As String = MiraLio.Converts.GetCellValue(r, ColIndex_TenVT, "", False)
            Dim dvT As String = MiraLio.Converts.GetCellValue(r, ColIndex_DVTinh, "", False)
            Select Case RangeSelected.ColumnIndex
                Case ColIndex_NhomHang
                    'tinh lai HSQuyDoiDV
                    Dim nhom As String = MiraLio.Converts.GetCellValue(r, ColIndex_NhomHang, "", False)
                    ' The group's unit comes from _BangCuoc and is stored in the row.
                    ' HSQuyDoiDonVi converts between the row's unit dvT and that unit. If it
                    ' yields 0 or less and the group unit is "tấn", the TyTrong value of the
                    ' item's VTInfos entry (keyed by mavt) is used instead, or 0 when that value
                    ' is absent.
                    Dim dvNhom As String = _BangCuoc(nhom)
                    r(ColIndex_DVNhomHang) = dvNhom
                    Dim quyDoi As Double = MiraLio.Converts.HSQuyDoiDonVi(dvT, dvNhom, 0, tenvt)
                    If quyDoi <= 0 AndAlso dvNhom.Trim.ToLower = "tấn" Then
                        'xu ly truong hop dac biet ton kem, ton xam: tinh quy doi
                        Dim vti As EtaData.StringHash = DGCollection.DGCollect.VTInfos(mavt)
                        If vti IsNot Nothing AndAlso vti.ContainsKey("TyTrong") Then
                            quyDoi = BrameNix.Converts.ToDbl(vti("TyTrong", 0, False), 0)
                        End If
                    End If
                    r(ColIndex_HSQuyDoiDV) = quyDoi
                Case ColIndex_HinhThucVC
                    ' The lookup value is a tab-separated string whose second field is the factor.
                    ' A comma there becomes a period before conversion, so "a<Tab>1,5" gives 1.5.
                    ' A value without a tab leaves the factor untouched.
                    If HinhThucVCs IsNot Nothing AndAlso HinhThucVCs.ContainsKey(s) Then
                        Dim sp() As String = Split(HinhThucVCs(s), vbTab)
                        If sp.Length > 1 Then r(ColIndex_HSHinhThucVC) = BrameNix.Converts.ToDbl(sp(1).Trim.Replace(",", "."), 0)
                    End If
                Case ColIndex_DiaHinh
                    If DiaHinhs IsNot Nothing AndAlso DiaHinhs.ContainsKey(s) Then
                        Dim sp() As String = Split(DiaHinhs(s), vbTab)
                        If sp.Length > 1 Then r(ColIndex_HSDiaHinh) = BrameNix.Converts.ToDbl(sp(1).Trim.Replace(",", "."), 0)
                    End If
            End Select
            ' CalcAll runs after any of the three changes so dependent values use the new factor
            ' before Draw repaints.
            CalcAll()
            Draw(Nothing)
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridCuocTCQN.cb_Focus_SelectedIndexChanged", "", Nothing)
        End Try
    End Sub

    Private Sub chk_AnVTKoTinhCuoc_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chk_AnVTKoTinhCuoc.CheckedChanged
        ' Nothing happens until the form and application report loading finished and data exists.
        ' The choice is then saved in _Infos under "AnVTKoTinhCuoc". The scroll map is rebuilt and
        ' the grid redrawn only when ShowHideVatTuKhongTinhCuoc returns True.
        If MeLoadOK = False Then Exit Sub
        If AppMain.StartUpOK = False Then Exit Sub
        If _Data Is Nothing Then Exit Sub
        Try
            _Infos.Item("AnVTKoTinhCuoc", "", True) = chk_AnVTKoTinhCuoc.Checked
            If ShowHideVatTuKhongTinhCuoc(chk_AnVTKoTinhCuoc.Checked) Then
                RefreshScrollMap()
                Draw(Nothing)
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridCuocTC.chk_AnVTKoTinhCuoc_CheckedChanged", "", Nothing)
        End Try
    End Sub

    Private Sub chk_TinhCPBocDo_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chk_TinhCPBocDo.CheckedChanged

    End Sub

    'Tim dong va cot tuong ung voi toa do Point. 
    Public Overrides Property ViewDataRowCount As Integer
        Get
            Return _ViewDataRowCount
        End Get
        Set(value As Integer)
            _ViewDataRowCount = value
        End Set
    End Property

    Friend Overrides Sub Draw_TieuDeBang(ByRef gr As System.Drawing.Graphics, ByRef T As Integer)
        ' These rows are drawn only while the view starts at row 2 or above. They are the Nhom
        ' 'TH' rows from StartRow on, ordered by RowIndex. T is ByRef and advances by each drawn
        ' height, so the caller continues below them.
        If StartRow <= 2 Then
            Dim Hi As Integer
            Dim rw As System.Data.DataRow()
            rw = _Data.Select("(RowIndex>=" & StartRow & ")AND(Nhom='TH')", "RowIndex")
            Dim w As Integer
            ' w is the sum of all column widths, so each text spans the whole sheet rather than
            ' one column.
            For j As Integer = 0 To (ColWidths.Length - 1)
                w += ColWidth(j)
            Next
            ' L starts left of the row header by the widths of the columns before StartColumn.
            ' For example, RowHeaderWidth 40, StartColumn 1 and ColWidth(0) 30 give L=10.
            Dim L As Integer = RowHeaderWidth 'Bo cot
            For j As Integer = 0 To StartColumn - 1
                L -= ColWidth(j)
            Next
            For j As Integer = 0 To rw.Length - 1
                With rw(j)
                    Dim idx As Integer = .Item("RowIndex")
                    Hi = .Item("Height")
                    ' A negative stored Height skips the text, but the row header is still drawn
                    ' and registered with that height. T advances only for positive heights.
                    If Hi >= 0 Then
                        Dim s As String = BrameNix.Converts.ToStr(.Item("STT"), "")
                        Dim d As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
                        ' Range.FromStr parses the STT cell into a Range that supplies the text,
                        ' font and format. When the text is empty, the stored Height is kept.
                        d.FromStr(1, 1, s)
                        s = d.Value
                        If s <> "" Then
                            ' Height is measured with the text wrapped to w - 3, then minimums
                            ' apply: 26 for row index 0, 20 for 1 and 24 for 2. A measured 14 in
                            ' row 0 therefore becomes 26.
                            Hi = gr.MeasureString(s, d.Font, New SizeF(w - 3, 100), d.StringFormat).Height
                            If idx = 0 Then
                                If Hi < 26 Then Hi = 26
                            ElseIf idx = 1 Then
                                If Hi < 20 Then Hi = 20
                            ElseIf idx = 2 Then
                                If Hi < 24 Then Hi = 24
                            End If
                            'viet stt
                            Dim r As Rectangle = New Rectangle(L + 3, T + 1, w - 3, Hi - 2)
                            gr.DrawString(s, d.Font, Brushes.Black, r, d.StringFormat)
                        End If
                        Dim rh As New Rectangle(L, T, w, Hi)
                    End If
                    'STT Cot
                    Dim r2 As Rectangle = New Rectangle(-2, T, RowHeaderWidth + 4, Hi)
                    ' Header numbers are 1-based, so row index 0 is labelled 1.
                    gr.DrawString((idx + 1), mFonts.HeaderFont, Brushes.Black, r2, MiraLio.mStringFormats.StrFormatBottomCenter)
                    '----------------------------------------
                    SheetView.RowAdd(idx, New System.Drawing.Rectangle(0, T, RowHeaderWidth, Hi))
                    '--------------------------
                    SheetView.ReDrawRowHeaderCell(gr, idx, T, RowHeaderWidth, Hi)
                    '------------------------
                    If Hi > 0 Then T += Hi
                    ' A separator is drawn under each row header at the advanced T.
                    gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
                End With
            Next
        End If
    End Sub

End Class
End Namespace
