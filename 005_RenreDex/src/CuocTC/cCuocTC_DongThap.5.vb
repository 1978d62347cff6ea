' Handles mouse, keyboard and drawing for a spreadsheet-style grid that is painted onto a picture
' box. A hidden text box holds keyboard focus and a combo box edits list-valued cells. Mouse move
' either draws a guide line while a column border is dragged, sets the cursor for the zone under
' the pointer, or grows the selected range while the left button is held. Mouse up then either
' commits the new column width or raises the selection event. Key down sends navigation,
' clipboard, undo and edit keys to the shared navigation and edit methods, and the combo handler
' writes its choice into the current data row and fills the columns that depend on it. The two
' drawing routines lay out the table title rows and the column caption row, advancing the shared
' vertical offset T and registering each row's header rectangle with the sheet view.
Imports MiraLio.WelroVan
Imports BrameNix.Converts
Imports BrameNix.mEEr
Imports MiraLio.Skins.Cursors
Imports MiraLio

Namespace CuocTC
Partial Public Class cCuocTC_DongThap
    Inherits cCuocTCSheet


    Friend Overrides Sub Pic_Main_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            'drag to resize column
            If MouseMode = "Resize Column" AndAlso e.Button = Windows.Forms.MouseButtons.Left Then
                ' Graphics come straight from the control, so the guide line is drawn on screen
                ' only and is wiped by the next Refresh rather than kept in the grid image.
                Dim grLine As Graphics = Pic_Main.CreateGraphics
                ' FrontX above zero means a guide line was drawn earlier, so the control is
                ' refreshed to erase it before the new line is drawn.
                If FrontX > 0 Then
                    Pic_Main.Refresh()
                End If
                ' The guide line only follows the pointer to the right of the dragged column's
                ' left edge, so it cannot be dragged past the column's start.
                If e.X > MouseDownColumnLeft Then
                    FrontX = e.X
                    grLine.DrawLine(GridDotPen, e.X, 0, e.X, Pic_Main.Height - 1)
                End If
                grLine.Dispose()
            ElseIf e.Y < ColumnHeaderHeight Then
                'IsResizing
                If MouseInColumnRight(e.Location) >= 0 Then
                    ' The cursor is assigned only when it differs, so the same cursor is not set
                    ' again on every mouse move.
                    If Pic_Main.Cursor <> Cursor_VE_SIZEB Then Pic_Main.Cursor = Cursor_VE_SIZEB
                ElseIf Pic_Main.Cursor <> Cursor_Down Then
                    Pic_Main.Cursor = Cursor_Down
                End If
            Else
                If Pic_Main.Cursor <> Cursor_Cross Then
                    Pic_Main.Cursor = Cursor_Cross
                End If
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    'selected multi range
                    Dim r2 As Range = GetRange(StartSelectedCell, GetRange(e.Location, True))
                    If RangeSelected IsNot Nothing Then
                        ' A column count plus row count of 2 means a single cell (1 + 1). Because
                        ' + binds tighter than &, column 2 and row index 7 give ABCHex(2) followed
                        ' by "8". A larger range is reported by its shape instead, such as "3R x
                        ' 2C". Rows with index 4 or below are never reported.
                        If r2.ColumnCount + r2.RowCount = 2 Then
                            If RowCount > 0 AndAlso r2.RowIndex > 4 Then RaiseEvent RangeSelectionChanged(ABCHex(r2.ColumnIndex) & r2.RowIndex + 1, DataRow(r2.RowIndex), r2)
                        ElseIf RowCount > 0 AndAlso r2.RowIndex > 4 Then
                            RaiseEvent RangeSelectionChanged(r2.RowCount & "R x " & r2.ColumnCount & "C", DataRow(r2.RowIndex), r2)
                        End If
                    End If
                    ' The null check guards every comparison. The block runs whenever the dragged
                    ' range differs from the current selection in row, row count, column or
                    ' column count.
                    If RangeSelected IsNot Nothing AndAlso (r2.RowIndex <> RangeSelected.RowIndex Or r2.RowCount <> RangeSelected.RowCount Or r2.ColumnIndex <> RangeSelected.ColumnIndex Or r2.ColumnCount <> RangeSelected.ColumnCount) Then
                        ' When the new range starts above StartRow, outside the drawn area, it is
                        ' stored without redrawing. Otherwise the old highlight is erased (False)
                        ' before RangeSelected is replaced, and the new one is drawn (True), so no
                        ' stale highlight is left behind.
                        If r2.RowIndex > 4 And r2.RowIndex < StartRow Then
                            RangeSelected = r2
                        Else
                            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                            RangeSelected = r2
                            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
                        End If
                        Pic_Main.Refresh()
                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors are reported and swallowed, so a failing move does not break later mouse
            ' handling.
            Report(ex, "GridCuocTC.Pic_Main_MouseMove", "", Nothing)
        End Try
    End Sub

    Friend Overrides Sub Pic_Main_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                If MouseMode = "Resize Column" Then
                    ' The new width is the old width plus the horizontal drag distance. For
                    ' example, width 80 pressed at X=300 and released at X=340 gives 120, and any
                    ' result of 10 or less becomes 10.
                    Dim NewWidth As Integer = Me.ColWidth(MouseDownColumn) + e.X - MouseDownPoint.X
                    If NewWidth <= 10 Then NewWidth = 10
                    ColWidths(MouseDownColumn) = NewWidth
                    ' The sheet view gets the new widths before Draw, so the redraw lays out cells
                    ' with them.
                    Me.SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
                    Me.Draw(Nothing)
                    MouseMode = ""
                Else
                    ' While Shift is held the selection is being extended, so no change event is
                    ' raised on release.
                    If Not My.Computer.Keyboard.ShiftKeyDown Then
                        If Not RangeSelected Is Nothing Then
                            RaiseEvent RangeSelectionChanged(ABCHex(RangeSelected.ColumnIndex) & RangeSelected.RowIndex + 1, DataRow(RangeSelected.RowIndex), RangeSelected)
                        End If
                    End If
                End If
            End If
            ' MouseMode is cleared on every path, including the error path, so a failed resize
            ' does not leave the grid stuck in resize mode.
            MouseMode = ""
        Catch ex As Exception
            Report(ex, "GridCuocTC.Pic_Main_MouseUp", "", Nothing)
            MouseMode = ""
        End Try
    End Sub

    Friend Overrides Sub Pic_Main_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Any size change repaints the whole grid.
        _Draw(Nothing, False)
    End Sub

    Friend Overrides Sub txt_Focus_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        Try
            ' Ctrl changes each arrow, Home and End key to jump to the matching edge of the sheet.
            ' Keys handled as commands set SuppressKeyPress, so they never reach the focus text
            ' box as characters.
            Select Case e.KeyCode
                Case Keys.Enter
                    GotoCell_Down()
                Case Keys.Down
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_LastRow()
                    Else
                        GotoCell_Down()
                    End If
                Case Keys.Up
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_FirstRow()
                    Else
                        GotoCell_Up()
                    End If
                Case Keys.Left
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_FirstColumn()
                    Else
                        GotoCell_Left()
                    End If
                Case Keys.Right
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_LastColumn()
                    Else
                        GotoCell_Right()
                    End If

                Case Keys.PageDown, Keys.PageUp
                    Select Case e.KeyCode
                        Case Keys.PageDown
                            ' The selected row is turned into its position in the scroll map,
                            ' moved by one screen of rows and clamped to the last map entry. For
                            ' example, position 10 with 20 visible rows and a map length of 25
                            ' gives min(30, 24) = 24, which is mapped back to a row index.
                            ' RangeSelected must not be Nothing here, or the error handler catches
                            ' the failure.
                            Dim NewRowIndexMap As Integer = Math.Min(SheetView.VScrollMapIndexes(Me.RangeSelected.RowIndex) + ViewDataRowCount, SheetView.VScrollMapLength - 1)
                            RangeSelected.RowIndex = SheetView.VScrollMap(NewRowIndexMap)
                            ' When the scroll bar already sits at the target position its value
                            ' does not change, so the grid is drawn directly to show the moved
                            ' selection.
                            If VScrollBar1.Value <> NewRowIndexMap Then
                                VScrollBar1.Value = NewRowIndexMap
                            Else
                                Me.Draw(Nothing)
                            End If
                        Case Keys.PageUp
                            ' Page Up mirrors Page Down, clamping the map position at 0 instead of
                            ' the end.
                            Dim NewRowIndexMap As Integer = Math.Max(SheetView.VScrollMapIndexes(Me.RangeSelected.RowIndex) - ViewDataRowCount, 0)
                            RangeSelected.RowIndex = SheetView.VScrollMap(NewRowIndexMap)
                            If VScrollBar1.Value <> NewRowIndexMap Then
                                VScrollBar1.Value = NewRowIndexMap
                            Else
                                Me.Draw(Nothing)
                            End If
                    End Select

                Case Keys.Home
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_Home()
                    Else
                        GotoCell_FirstColumn()
                    End If
                Case Keys.End
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_End()
                    Else
                        GotoCell_LastColumn()
                    End If

                Case Keys.F2
                    e.SuppressKeyPress = True
                    BeginEdit(False)
                Case Keys.F5
                    RefreshMe()
                Case Keys.F9
                    e.SuppressKeyPress = True
                    ' The copy runs only with Ctrl held and passes the index just before
                    ' AppMain.HMIndex; F9 on its own is simply swallowed.
                    If e.Control Then
                        CopyCungDuongTuHMKhac(AppMain.HMIndex - 1)
                    End If
                Case Keys.Escape
                    e.SuppressKeyPress = True
                    CancelEdit()
                Case Keys.Delete
                    ' While editing, Delete is left to the text box; otherwise it clears the
                    ' selected cells and refreshes the grid.
                    If Not _IsEditing Then
                        e.SuppressKeyPress = True
                        ClearSelection()
                        RefreshMe()
                    End If

                ' Insert and F8 are suppressed and do nothing else.
                Case Keys.Insert
                    e.SuppressKeyPress = True
                Case Keys.F8
                    e.SuppressKeyPress = True

                Case Keys.X
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If Not _IsEditing Then
                            e.SuppressKeyPress = True
                            Cut()
                            RefreshMe()
                        End If
                    End If

                Case Keys.C
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If Not _IsEditing Then
                            e.SuppressKeyPress = True
                            Copy()
                        End If
                    End If

                Case Keys.V
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If Not _IsEditing Then
                            e.SuppressKeyPress = True
                            Paste()
                            RefreshMe()
                        End If
                    End If

                Case Keys.Z
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If Not _IsEditing Then
                            e.SuppressKeyPress = True
                            ' The grid refreshes only when Undo reports that it did something;
                            ' Redo below follows the same pattern.
                            If Undo(True) Then RefreshMe()
                        End If
                    End If

                Case Keys.Y
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If Not _IsEditing Then
                            e.SuppressKeyPress = True
                            If Redo(True) Then RefreshMe()
                        End If
                    End If

                ' Pressing a modifier key alone falls into this empty case, so it never starts an
                ' edit.
                Case Keys.ShiftKey, Keys.ControlKey, Keys.Capital, Keys.Shift, Keys.Control, Keys.Alt
                Case Else
                    ' Any other key, without Ctrl or Alt, starts editing. The selection first
                    ' shrinks to its top-left cell and its rectangle is recomputed, so the editor
                    ' opens over exactly one cell.
                    If Not Me.IsEditing Then
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            'Do nothing
                        ElseIf My.Computer.Keyboard.AltKeyDown Then
                            'Do nothing
                        Else
                            RangeSelected.RowCount = 1
                            RangeSelected.ColumnCount = 1
                            RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)
                            BeginEdit(True)
                        End If
                    End If
            End Select

        Catch ex As Exception
            Report(ex, "GridCuocTC.KeyDown", "", Nothing)
        End Try
    End Sub

    Friend Overrides Sub txt_Focus_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Only a focus box tagged "Number" filters keys. Characters below space, such as
        ' Backspace, pass unchanged because of the first comparison.
        If txt_Focus.Tag = "Number" Then
            If e.KeyChar >= " "c Then
                If Not "0123456789.,".Contains(e.KeyChar) Then
                    e.KeyChar = ""
                Else
                    ' Dot and comma both become Derchar, so either key types the same decimal
                    ' separator.
                    If ".,".Contains(e.KeyChar) Then
                        e.KeyChar = Derchar
                    End If
                End If
            End If

        End If
    End Sub

    Friend Overrides Sub txt_Focus_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim V As Integer = VScrollBar1.Value
        ' Integer division turns each standard wheel notch of 120 into 3 rows, and an upward
        ' (positive) delta lowers the value. The result is clamped to the range 0 to Maximum
        ' before it is assigned.
        V -= e.Delta \ 40
        If V > VScrollBar1.Maximum Then
            V = VScrollBar1.Maximum
        ElseIf V < 0 Then
            V = 0
        End If
        VScrollBar1.Value = V
    End Sub

    Friend Overrides Sub txt_Focus_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If _IsEditing AndAlso RangeSelected IsNot Nothing AndAlso RangeSelected.ColumnIndex >= 0 Then
                With txt_Focus
                    ' The text is measured against a 500-pixel width limit with 16 pixels of
                    ' padding. The editor is never narrower than the cell minus 1 and only grows
                    ' while typing; it never shrinks.
                    Dim W As Integer = gr.MeasureString(.Text, .Font, New SizeF(500, RangeSelected.Height - 1), RangeSelected.StringFormat).Width + 16
                    W = Math.Max(RangeSelected.Width - 1, W)
                    If W > .Width Then
                        .Width = W
                        ' For right-aligned text the left edge moves back as the box widens,
                        ' keeping its right edge on the cell's right border.
                        If .TextAlign = HorizontalAlignment.Right Then
                            .Left = RangeSelected.Right - W
                        End If
                    End If
                End With
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cb_Focus_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cb_Focus.SelectedIndexChanged
        ' Code that fills the combo raises this lock flag so that changing its contents does not
        ' write back into the data row.
        If Not Lock_cb_Focus_SelectedIndexChanged Then
            Try
                If cb_Focus.Visible = False Then Exit Sub
                If RangeSelected Is Nothing Then Exit Sub
                ' Only data rows, index 5 and up, in the two list columns are edited through the
                ' combo.
                If RangeSelected.RowIndex < 5 Then Exit Sub
                If RangeSelected.ColumnIndex <> ColIndex_NhomHang AndAlso RangeSelected.ColumnIndex <> ColIndex_HinhThucVC Then Exit Sub
                Dim R As DataRow = DataRow(RangeSelected.RowIndex)
                If R Is Nothing Then Exit Sub
                Dim CellText As String = cb_Focus.Text
                R(RangeSelected.ColumnIndex) = CellText

                Dim parts() As String
                Select Case RangeSelected.ColumnIndex
                    ' A goods-group choice first resets its unit and conversion factor. If the
                    ' group is found, its value is split on tabs: the second field becomes the
                    ' unit, and the factor is computed from the row's own unit, that unit and the
                    ' item name.
                    Case ColIndex_NhomHang
                        R(ColIndex_DVNhomHang) = ""
                        R(ColIndex_HSQuyDoiDonVi) = 0
                        If NhomHangs IsNot Nothing AndAlso NhomHangs.ContainsKey(CellText) Then
                            parts = Split(ToStr(NhomHangs(CellText), ""), vbTab)
                            If parts.Length >= 2 Then
                                R(ColIndex_DVNhomHang) = parts(1)
                                R(ColIndex_HSQuyDoiDonVi) = HeSoQuyDoiDonVi(R(ColIndex_DVTinh), R(ColIndex_DVNhomHang), 0, R(ColIndex_TenVT))
                            End If
                        End If
                    Case ColIndex_HinhThucVC
                        ' The transport-mode factor defaults to 1. An empty lookup is reloaded
                        ' from _BangCuoc before the lookup runs.
                        R(ColIndex_HSHinhThucVC) = 1
                        If HinhThucVCs IsNot Nothing Then
                            If HinhThucVCs.Count = 0 AndAlso _BangCuoc IsNot Nothing Then HinhThucVCs = _BangCuoc.HinhThucVCs
                            If HinhThucVCs.ContainsKey(CellText) Then
                                parts = Split(ToStr(HinhThucVCs(CellText), ""), vbTab)
                                If parts.Length >= 3 Then
                                    ' The third tab field picks how the second field is used. For
                                    ' the listed tags it becomes the factor, with a comma swapped
                                    ' for a dot first, so "1,5" parses as 1.5. Only "<BD>" also
                                    ' zeroes the freight price, and any other tag leaves the
                                    ' factor at 1.
                                    Select Case parts(2).Trim.ToUpper
                                        Case "<BD>"
                                            R(ColIndex_HSHinhThucVC) = ToDbl(parts(1).Trim.Replace(",", "."), 0)
                                            R(ColIndex_GiaCuoc) = 0
                                        Case "<BD1/2>"
                                            R(ColIndex_HSHinhThucVC) = ToDbl(parts(1).Trim.Replace(",", "."), 0)
                                        Case "PTTC", "PTTS"
                                            R(ColIndex_HSHinhThucVC) = ToDbl(parts(1).Trim.Replace(",", "."), 0)
                                    End Select

                                End If
                            End If
                        End If


                End Select
                ' Dependent values are recalculated from the updated row before the grid is
                ' redrawn.
                CalcAll()
                Me.Draw(Nothing)
            Catch ex As Exception
                Report(ex, "GridCuocTCQN.cb_Focus_SelectedIndexChanged", "", Nothing)
            End Try
        End If
    End Sub

    Private Sub chk_AnVTKoTinhCuoc_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_AnVTKoTinhCuoc.CheckedChanged
        ' Changes fire only after loading has finished and data exists, so setting the checkbox
        ' during startup is ignored.
        If MeLoadOK AndAlso StartUpOK AndAlso _Data IsNot Nothing Then
            Try
                _Infos("AnVTKoTinhCuoc", "", True) = chk_AnVTKoTinhCuoc.Checked

                ' The option is stored in _Infos first. The scroll map is rebuilt and the grid
                ' redrawn only when showing or hiding the items reports a change.
                If ShowHideVatTuKhongTinhCuoc(chk_AnVTKoTinhCuoc.Checked) Then
                    RefreshScrollMap()
                    Draw(Nothing)
                End If

            Catch ex As Exception
                Report(ex, "GridCuocTC.chk_AnVTKoTinhCuoc_CheckedChanged", "", Nothing)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns the column whose right border lies within 2 pixels of the pointer in the header
    ''' band, or -1. For example, with a 40-pixel row header, StartColumn 0 and widths 50 and 60,
    ''' the borders are at 90 and 150, so X=151 returns column 1. Columns after ColIndex_MoreInfo
    ''' are never matched.
    ''' </summary>
    Friend Overrides Function MouseInColumnRight(ByVal p As Point) As Integer
        If p.Y > Me.ColumnHeaderHeight Then Return -1
        If p.X < RowHeaderWidth Then Return -1
        Dim S As Integer = RowHeaderWidth
        For iCol As Integer = StartColumn To Me.ColIndex_MoreInfo
            S += ColWidth(iCol)
            If Math.Abs(S - p.X) < 3 Then Return iCol
        Next
        Return -1
    End Function


    Public Overrides Property ViewDataRowCount() As Integer
        Get
            Return _ViewDataRowCount
        End Get
        Set(ByVal value As Integer)
            _ViewDataRowCount = value
        End Set
    End Property

    ''' <summary>
    ''' Draws the title rows (Nhom 'TH') that start at StartRow, but only while the view begins at
    ''' row 2 or above. Each title spans the combined width of all columns and moves left by the
    ''' widths of the columns scrolled off before StartColumn.
    ''' </summary>
    Friend Overrides Sub Draw_TieuDeBang(ByRef gr As Graphics, ByRef T As Integer)
        Dim cr As Range
        Dim s As String
        Dim Height As Integer
        Dim W As Integer
        Dim i As Integer
        Dim ColL As Integer
        Dim R As Rectangle
        If Me.StartRow <= 2 Then
            Dim rs() As DataRow = Me._Data.Select("(RowIndex>=" & CStr(StartRow) & ")AND(Nhom='TH')", "RowIndex")
            Dim icol As Integer
            For icol = 0 To ColWidths.Length - 1
                W += ColWidth(icol)
            Next
            ColL = RowHeaderWidth
            ' The left edge is moved back by the widths of the columns before StartColumn, so the
            ' title scrolls with the columns.
            For icol = 0 To StartColumn - 1
                ColL -= ColWidth(icol)
            Next
            For n As Integer = 0 To rs.Length - 1
                With rs(n)
                    i = CInt(.Item("RowIndex"))
                    Height = CInt(.Item("Height"))
                    ' A negative stored height skips the title text, but the row header is still
                    ' drawn and T advances only for positive heights.
                    If Height >= 0 Then
                        '1 row = tieu de bang
                        s = ToStr(.Item("STT"), "")
                        ' The STT cell holds an encoded cell, which FromStr parses into text, font
                        ' and format for drawing.
                        cr = New Range(-1, -1, 0, 0)
                        cr.FromStr(1, 1, s)

                        s = cr.Value
                        If s <> "" Then
                            ' The measured text height is raised to fixed minimums for the first
                            ' three title rows: 26, 20 and 24 pixels.
                            Height = gr.MeasureString(s, cr.Font, New SizeF(W - 3, 100), cr.StringFormat).Height
                            If i = 0 Then
                                If Height < 26 Then Height = 26
                            ElseIf i = 1 Then
                                If Height < 20 Then Height = 20
                            ElseIf i = 2 Then
                                If Height < 24 Then Height = 24
                            End If

                            R = New Rectangle(ColL + 3, T + 1, W - 3, Height - 2)
                            gr.DrawString(s, cr.Font, Brushes.Black, R, cr.StringFormat)
                        End If
                        R = New Rectangle(ColL, T, W, Height)
                    End If
                    R = New Rectangle(-2, T, RowHeaderWidth + 4, Height)
                    ' The row header shows the 1-based row number, and the row rectangle is
                    ' registered with the sheet view so it can be hit-tested and redrawn.
                    gr.DrawString(i + 1, mFonts.HeaderFont, Brushes.Black, R, mStringFormats.StrFormatBottomCenter)
                    Me.SheetView.RowAdd(i, New Rectangle(0, T, RowHeaderWidth, Height))
                    Me.SheetView.ReDrawRowHeaderCell(gr, i, T, RowHeaderWidth, Height)
                    If Height > 0 Then T += Height
                    gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
                End With
            Next
        End If
    End Sub
    Friend Overrides Sub Draw_LU(ByRef gr As Graphics, ByRef T As Integer)
    End Sub

    ''' <summary>
    ''' Draws the first column caption row (Nhom 'CH') at or below StartRow, only while the view
    ''' begins at row 4 or above.
    ''' </summary>
    Friend Overrides Sub Draw_TieuDeCot(ByRef gr As Graphics, ByRef T As Integer)
        Dim S As String
        Dim W As Integer
        Dim H As Integer
        Dim L As Integer
        Dim R As Rectangle
        Dim i As Integer
        If Me.StartRow <= 4 Then


            Dim rs() As DataRow = _Data.Select("(Nhom='CH')AND(RowIndex>=" & StartRow & ")", "RowIndex")
            If rs IsNot Nothing AndAlso rs.Length > 0 Then
                i = rs(0).Item("RowIndex")
                H = 0
                H = DefaultRowHeight
                ' The row height is the largest measured caption over every column from
                ' ColIndex_State to ColIndex_TongCuoc, not just the visible ones, so it stays the
                ' same when scrolling sideways. It is never less than DefaultRowHeight.
                For iCol As Integer = ColIndex_State To ColIndex_TongCuoc
                    If ColWidths(iCol) > 1 Then
                        S = (New Range(1, 1, ToStr(rs(0).Item(iCol), ""))).Value
                        If S <> "" Then
                            H = Math.Max(H, gr.MeasureString(S, mFonts.BaseFonts_BaseBold, New Size(ColWidth(iCol), 100)).Height)
                        End If
                    End If
                Next iCol
                L = RowHeaderWidth
                For iCol As Integer = StartColumn To Me.ColIndex_TongCuoc
                    ' Columns with width 1 or less count as hidden and are not drawn, but L still
                    ' advances by their width.
                    If ColWidths(iCol) > 1 Then
                        S = (New Range(1, 1, ToStr(rs(0).Item(iCol), ""))).Value
                        If S <> "" Then
                            R = New Rectangle(L, T, Me.ColWidth(iCol), H)
                            gr.FillRectangle(AppMain.Brush_ColTitleBG, R)
                            gr.DrawRectangle(Pens.Black, R)
                            gr.DrawString(S, mFonts.BaseFonts_BaseBold, Brushes.Black, R, mStringFormats.StrFormatMiddleCenter)
                        End If
                    End If
                    L += Me.ColWidth(iCol)
                Next
                R = New Rectangle(-2, T, RowHeaderWidth + 4, H)
                gr.DrawString(i + 1, mFonts.HeaderFont, Brushes.Black, R, mStringFormats.StrFormatBottomCenter)
                Me.SheetView.RowAdd(i, New Rectangle(0, T, RowHeaderWidth, H))
                Me.SheetView.ReDrawRowHeaderCell(gr, i, T, RowHeaderWidth, H)
                T += H
                ' The measured caption height is stored at RowHeights index 4, whatever the
                ' caption row's actual index.
                RowHeights(4) = H
            End If
        End If
    End Sub

End Class
End Namespace
