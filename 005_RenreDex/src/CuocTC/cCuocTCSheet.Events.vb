' Handles mouse and keyboard input on the shared grid. Mouse down, move and up either select a
' range or drag a column edge to a new width, and the hidden focus text box takes keystrokes for
' moving, the clipboard, undo and starting an edit. The handlers share state through fields.
' MouseMode is set to "Resize Column" in MouseDown, read by MouseMove to draw a guide line and by
' MouseUp to apply the width, then cleared. StartSelectedCell, set by a plain click, anchors
' shift-clicks and drags. Selection changes reach listeners only through
' RaiseRangeSelectionChanged, which each sheet overrides.
Imports MiraLio.WelroVan
Imports BrameNix.ConstDefinition
Imports RenreDex.Zendaria.WelroVan.GridFunctions

' The shared grid's mouse and keyboard handlers (cCuocTCSheet), as the Dien Bien and Lao Cai sheets have them. The
' drop-down's handler is each sheet's own (it writes the sheet's columns from its rate table).
Namespace CuocTC
Partial Public MustInherit Class cCuocTCSheet

        ''' <summary>
        ''' Opens an edit of the current cell without typed text (BeginEdit(False)), then aligns the
        ''' edit box the way the cell is aligned.
        ''' </summary>
        Friend Overridable Sub Pic_Main_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDoubleClick
            BeginEdit(False)
            txt_Focus.TextAlign = GetAlignment(RangeSelected.RowIndex, RangeSelected.ColumnIndex)
        End Sub

    ''' <summary>
    ''' A right-click inside the current selection exits at once, so the selection stays whole for
    ''' the context menu.
    ''' </summary>
    Friend Overridable Sub Pic_Main_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDown
        Try
            Dim selCell As MiraLio.WelroVan.Range
            If e.Button = Windows.Forms.MouseButtons.Right Then
                selCell = GetRange(e.Location, False)
                If (RangeSelected IsNot Nothing) Then
                    If RangeSelected.ContainsCell(selCell) = True Then Exit Sub
                End If
            End If

            ' An open edit is closed and the old selection is drawn without its highlight before
            ' any new range is chosen.
            If _IsEditing = True Then EndEdit()
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, False)

            ' Shift extends from the anchor cell kept by the last plain click; the anchor itself
            ' is not moved.
            If My.Computer.Keyboard.ShiftKeyDown = True Then
                RangeSelected = GetRange(StartSelectedCell, GetRange(e.Location, False))
            Else
                MouseDownPoint = e.Location
                StartSelectedCell = GetRange(e.Location, False)

                ' A resize starts only in the header band and only when MouseMove has already set
                ' the size cursor, which happens within 3 px of a column's right edge. The
                ' column's left edge is kept so the drag guide is never drawn left of it.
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
            ' Focus moves to the hidden text box so the following keystrokes reach
            ' txt_Focus_KeyDown.
            txt_Focus.Focus()

            Dim rowIDX As Integer = SheetView.GetRowIndexFromY(e.Y, -1)
            ' Listeners hear of the new selection only when the table has rows.
            If _Data.Rows.Count > 0 Then
                DoRangeSelectionChanged()
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridCuocTC.Pic_Main_MouseDown", "", Nothing)
        End Try
    End Sub

    Friend Overridable Sub Pic_Main_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseMove
        Try
            If MouseMode = "Resize Column" AndAlso e.Button = System.Windows.Forms.MouseButtons.Left Then
                ' While a column edge is dragged, the previous guide is wiped by a Refresh (FrontX
                ' > 0 once one was drawn), then a dotted line is drawn at the pointer, but only
                ' right of the column's left edge.
                Dim g As Graphics = Pic_Main.CreateGraphics
                If FrontX > 0 Then Pic_Main.Refresh()
                If e.X > MouseDownColumnLeft Then
                    FrontX = e.X
                    g.DrawLine(GridDotPen, e.X, 0, e.X, Pic_Main.Height - 1)
                End If
                g.Dispose()
            Else
                ' Without a drag, the cursor follows the location: the size cursor near a column
                ' edge in the header, the down arrow elsewhere in the header, and a cross over
                ' cells.
                If e.Y < ColumnHeaderHeight Then
                    If MouseInColumnRight(e.Location) >= 0 Then
                        If Pic_Main.Cursor <> Skins.Cursors.mCursors.Cursor_VE_SIZEB Then Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_VE_SIZEB
                    Else
                        If Pic_Main.Cursor <> Skins.Cursors.mCursors.Cursor_Down Then Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_Down
                    End If
                Else
                    If Pic_Main.Cursor <> Skins.Cursors.mCursors.Cursor_Cross Then Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_Cross
                    If e.Button = System.Windows.Forms.MouseButtons.Left Then
                        ' With the left button held, the range runs from the anchor to the cell
                        ' under the pointer.
                        Dim RSTMP As MiraLio.WelroVan.Range = GetRange(StartSelectedCell, GetRange(e.Location, True))
                        If Not (RangeSelected Is Nothing) Then
                            ' A row count plus column count of 2 means one cell, reported as an
                            ' address such as "C12" (ABCHex letters, row index + 1). Larger ranges
                            ' are reported as, for example, "3R x 2C". Both are reported only for
                            ' rows after index 4 when the grid has rows.
                            If RSTMP.ColumnCount + RSTMP.RowCount = 2 Then
                                If RowCount > 0 AndAlso RSTMP.RowIndex > 4 Then
                                    RaiseRangeSelectionChanged(mMath.ABCHex(RSTMP.ColumnIndex) & RSTMP.RowIndex + 1, DataRow(RSTMP.RowIndex), RSTMP)
                                End If
                            Else
                                If RowCount > 0 AndAlso RSTMP.RowIndex > 4 Then
                                    RaiseRangeSelectionChanged(RSTMP.RowCount & "R x " & RSTMP.ColumnCount & "C", DataRow(RSTMP.RowIndex), RSTMP)
                                End If
                            End If
                        End If
                        ' Repainting happens only when the range really differs, so moving within
                        ' one cell draws nothing.
                        If (Not (RangeSelected Is Nothing) AndAlso (RSTMP.RowIndex <> RangeSelected.RowIndex Or RSTMP.RowCount <> RangeSelected.RowCount Or RSTMP.ColumnIndex <> RangeSelected.ColumnIndex Or RSTMP.ColumnCount <> RangeSelected.ColumnCount)) Then
                            ' Rows after index 4 and before StartRow take the new range without
                            ' the erase-and-draw of the highlight; the other rows swap the old
                            ' highlight for the new.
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

    Friend Overridable Sub Pic_Main_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseUp
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                If MouseMode = "Resize Column" Then
                    ' The new width is the old width plus the horizontal travel since MouseDown.
                    ' For example, width 80 with the button pressed at x=300 and released at x=270
                    ' gives 50. The floor of 10 px keeps a column from vanishing.
                    Dim w As Integer = ColWidth(MouseDownColumn) + e.X - MouseDownPoint.X
                    If w <= 10 Then w = 10
                    ColWidths(MouseDownColumn) = w
                    SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
                    Draw(Nothing)
                    MouseMode = ""
                Else
                    ' A plain release reports the selected cell's address; with Shift held nothing
                    ' is raised.
                    If My.Computer.Keyboard.ShiftKeyDown = False Then
                        If Not (RangeSelected Is Nothing) Then
                            RaiseRangeSelectionChanged(mMath.ABCHex(RangeSelected.ColumnIndex) & RangeSelected.RowIndex + 1, DataRow(RangeSelected.RowIndex), RangeSelected)
                        End If
                    End If
                End If
            End If
            ' MouseMode is cleared on every release, and again on error, so a failed resize cannot
            ' leave the grid stuck in resize mode.
            MouseMode = ""
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridCuocTC.Pic_Main_MouseUp", "", Nothing)
            MouseMode = ""
        End Try
    End Sub

    Friend Overridable Sub Pic_Main_SizeChanged(sender As Object, e As System.EventArgs) Handles Pic_Main.SizeChanged
        _Draw(Nothing, False)
    End Sub

    ''' <summary>
    ''' Each case tests both the raw key code and its Keys name, which share a value (13 is
    ''' Keys.Enter). Moving keys exit early so they never start an edit.
    ''' </summary>
    Friend Overridable Sub txt_Focus_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles txt_Focus.KeyDown
        Try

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
                    ' Moves one screen of rows (ViewDataRowCount) through VScrollMap, the order of
                    ' rows as shown, clamped to its last entry. For example, map position 30 with
                    ' 20 rows on screen and a map length of 40 gives 39. Setting an unchanged
                    ' scroll bar value raises no change event, so in that case Draw is called
                    ' directly.
                    Dim idxMax As Integer = Math.Min(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) + ViewDataRowCount, SheetView.VScrollMapLength - 1)
                    RangeSelected.RowIndex = SheetView.VScrollMap(idxMax)
                    If VScrollBar1.Value = idxMax Then
                        Draw(Nothing)
                    Else
                        VScrollBar1.Value = idxMax
                    End If
                    Exit Sub
                Case Keys.PageUp 'Page up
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
                    e.SuppressKeyPress = True
                    BeginEdit(False)
                    Exit Sub
                Case Keys.F5
                    RefreshMe() : Exit Sub
                Case Keys.F9
                    e.SuppressKeyPress = True
                    If e.Control = True Then
                        ' Only Ctrl+F9 acts, calling CopyCungDuongTuHMKhac with the index one
                        ' below the current item's; a plain F9 is swallowed.
                        CopyCungDuongTuHMKhac(AppMain.HMIndex - 1)
                    End If
                    Exit Sub
                Case Keys.Escape
                    e.SuppressKeyPress = True
                    CancelEdit()
                    Exit Sub
                ' While editing, Delete is left to the text box so it deletes characters instead
                ' of clearing cells.
                Case Keys.Delete 'Delete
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
                ' The Ctrl letter shortcuts act only outside an edit. The same letter without Ctrl
                ' falls through and starts an edit with that character.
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
                ' Modifier keys pressed alone change nothing.
                Case Keys.ShiftKey, Keys.ControlKey, Keys.Shift, Keys.Control, Keys.Alt _
                    , Keys.CapsLock
                    Exit Sub
            End Select
            'BeginEdit
            If IsEditing = False Then
                ' Any other key, with no edit open and no Ctrl or Alt, shrinks the selection to
                ' its top-left cell and starts an edit that takes the typed key (BeginEdit(True)).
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

    Friend Overridable Sub txt_Focus_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txt_Focus.KeyPress
        ' In a cell tagged "Number", control characters pass untouched and other characters
        ' outside digits and the two separators are overwritten. Both "." and "," become
        ' AppMain.Derchar, so either key types the decimal separator.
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

    Friend Overridable Sub txt_Focus_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txt_Focus.MouseWheel
        Dim v As Integer = VScrollBar1.Value
        ' Each 40 units of wheel delta scroll one row, so a usual notch of 120 moves 3 rows.
        ' Turning the wheel away from the user lowers the value. The result is clamped to
        ' 0..Maximum before it is set.
        v -= e.Delta \ 40
        If v > VScrollBar1.Maximum Then
            v = VScrollBar1.Maximum
        ElseIf v < 0 Then
            v = 0
        End If
        VScrollBar1.Value = v
    End Sub

    Friend Overridable Sub txt_Focus_TextChanged(sender As Object, e As System.EventArgs) Handles txt_Focus.TextChanged
        Try
            ' Widens the edit box to fit its text but never below the cell's width, using the
            ' measured width plus 16 px within a 500 px layout box. A right-aligned box grows
            ' leftwards by keeping its right edge on the cell's right. Errors are ignored so
            ' typing is never interrupted.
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

    ''' <summary>
    ''' Returns the column whose right edge lies less than 3 px from the pointer, or -1 below the
    ''' header band or over the row header. Edges are found by adding widths from RowHeaderWidth,
    ''' for columns StartColumn through ColIndex_MoreInfo. For example, a row header of 40 and
    ''' widths 60 and 80 put edges at 100 and 180, so x=178 picks the second column.
    ''' </summary>
    Friend Overridable Function MouseInColumnRight(ByVal p As System.Drawing.Point) As Integer
        If p.Y > ColumnHeaderHeight Then Return -1 'Excell hidden
        If p.X < RowHeaderWidth Then Return -1 'Excell hidden
        Dim Left As Integer = RowHeaderWidth
        For j As Integer = StartColumn To ColIndex_MoreInfo
            Left += ColWidth(j)
            If Math.Abs(Left - p.X) < 3 Then
                Return j
            End If
        Next
        Return -1
    End Function


End Class
End Namespace
