' Drives an editable grid of cost rows held in the DataTable `_Data`, whose rows are built by
' splitting delimited strings and are hidden or shown through their Height column (-1 hides a
' row). Mouse handlers share MouseMode, MouseDownPoint and StartSelectedCell in a fixed order:
' MouseDown records the press and may enter "Resize Column" mode, MouseMove draws a guide line or
' grows the selection, and MouseUp applies the new width and clears the mode. Selection changes go
' through DoRangeSelectionChanged, which raises RangeSelectionChanged and then refreshes the combo
' box and the formula bar. Picking a group in cb_Focus looks up its unit in SLCuocQN and
' recalculates. Two check boxes hide the rows whose total is zero and show or hide the loading and
' unloading columns, storing each choice in `_Infos`.
Imports MiraLio.Const
Imports BrameNix.ConstDefinition
Imports BrameNix.Converts
Imports BrameNix

Imports MiraLio
Imports MiraLio.Interfaces
Imports MiraLio.WelroVan

Namespace CuocOto
Partial Public Class cCuocOto_QuangNinh
    Inherits cCuocOtoSheet
    Implements iSoltaVex

    '------------------------------------------------------------------------------------------------------

    Public Shadows Event RangeSelectionChanged As MiraLio.Interfaces.iSoltaVex.RangeSelectionChangedEventHandler Implements iSoltaVex.RangeSelectionChanged
    ''' <summary>
    ''' Lookup whose keys begin with a group name followed by sp_iDataRow, with the group's unit as
    ''' the next field; cb_Focus_SelectedIndexChanged searches only the keys and never reads the
    ''' values.
    ''' </summary>
    Private SLCuocQN As Hashtable
    ''' <summary>
    ''' Column header captions in display order; Init_txt_ColHeaders fills it with 21 entries,
    ''' position 0 being "State".
    ''' </summary>
    Friend txt_ColHeaders() As String

    'Xác định các cột 
    Friend ColIndex_NhomHang As Integer
    ''' <summary>
    ''' Receives the unit found in SLCuocQN when a group is picked in the NhomHang column, or ""
    ''' when no key matches.
    ''' </summary>
    Friend ColIndex_DVTinhNhomHang As Integer
    ''' <summary>
    ''' Receives the conversion factor from the row's own unit to the group unit; it is 0 when no
    ''' key matches.
    ''' </summary>
    Friend ColIndex_HSQuyDoiDonVi As Integer
    ''' <summary>
    ''' The three loading and unloading columns get width 0 when chk_TinhCPBocDo is cleared, and 75,
    ''' 75 and 55 when it is checked.
    ''' </summary>
    Friend ColIndex_BocLen As Integer
    Friend ColIndex_DoXuong As Integer
    Friend ColIndex_ThanhTienBX As Integer
    ''' <summary>
    ''' Read by the Left, Right, Home and End keys: while a cell is being edited and this is set,
    ''' those keys are left to the text box instead of moving the selection.
    ''' </summary>
    Private EditOnF2 As Boolean
    ''' <summary>
    ''' Toggles hiding of the VT rows whose total cost is zero, through ShowHideVatTuKhongTinhCuoc.
    ''' </summary>
    Private WithEvents chk_AnVTKoTinhCuoc As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Toggles CoTinhChiPhiBocDo and the visibility of the loading and unloading columns together
    ''' with sheet row 3.
    ''' </summary>
    Private WithEvents chk_TinhCPBocDo As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Appends one or more rows from CuocLines, splitting records on sp_oDataRow and fields on
    ''' sp_iDataRow. Only the first record gets STT in field 1, and each record gets the running
    ''' RowIndex. RowIndex is ByRef, so the caller gets back the next free index: three records
    ''' starting at 10 are written as 10, 11 and 12, and RowIndex returns as 13. An empty string
    ''' adds nothing and returns False, and so does any failure, after it is reported.
    ''' </summary>
    Friend Overrides Function FillDataRow_CuocLines(ByVal CuocLines As String, ByVal STT As Integer, ByRef RowIndex As Integer, ByVal GiaTB As Double) As Boolean
        Try

            If CuocLines = "" Then Return False
            Dim aDataRows() As String = Split(CuocLines, sp_oDataRow)
            Dim aDataRow() As String
            Dim i As Integer
            For i = 0 To aDataRows.Length - 1
                aDataRow = Split(aDataRows(i), sp_iDataRow)
                If i = 0 Then
                    ' Only the first record of a block is numbered; any following records keep
                    ' what they carry in field 1.
                    aDataRow(1) = STT
                End If
                aDataRow(ColIndex_RowIndex) = RowIndex
                ' The split array becomes the row's values by position, so field order must match
                ' the table's column order.
                _Data.Rows.Add(aDataRow)
                RowIndex += 1
            Next
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "cCuocOto_CaoBang.FillDataRow_CuocLines", "", Nothing)
            Return False
        End Try
    End Function

    Private Sub Init_txt_ColHeaders()
        txt_ColHeaders = New String() {"State", "STT", "Mã hiệu", "Tên vật liệu", "Đơn vị", "Nhóm hàng", "Đơn vị nhóm hàng", "Hệ số quy đổi đơn vị", "Nguồn hàng", "Phương tiện", "Cự ly (km)", "Giá cước", "Thành tiền", "Trọng lượng tấn", "Bốc lên", "Dỡ xuống", "Thành tiền", "ĐM hao hụt", "Thành tiền", "Cước khác", "Tổng cước"}
    End Sub

#Region " Pic_Main_MouseDoubleClick,KeyDown,Sizechange,MouseMove "
    ''' <summary>
    ''' Opens the selected cell for editing in the same mode as a typed key with no text kept (both
    ''' flags False), then aligns the editor text the way the cell is drawn.
    ''' </summary>
    Friend Overrides Sub Pic_Main_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.BeginEdit(False, False)
        Me.txt_Focus.TextAlign = GetAlignment(Me.RangeSelected.RowIndex, Me.RangeSelected.ColumnIndex)
    End Sub
    ''' <summary>
    ''' Sets the selection from a press: Shift extends it from StartSelectedCell, a press on a
    ''' column border enters resize mode, and any other press selects the single cell under the
    ''' pointer. The Finally block hides cb_Focus on every path, including the early exits.
    ''' </summary>
    Friend Overrides Sub Pic_Main_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            'Xác định chế độ "Resize Columns Width"
            If e.Button = System.Windows.Forms.MouseButtons.Right Then
                ' A right click inside the current selection returns before any state changes, so
                ' a multi-cell selection survives it.
                Dim RangeClicked As MiraLio.WelroVan.Range = Me.GetRange(e.Location, False)
                If Not Me.RangeSelected Is Nothing Then
                    If Me.RangeSelected.ContainsCell(RangeClicked) Then Return
                End If
            End If

            ' Any open edit is committed first, so the value lands in the cell that was being
            ' edited before the selection moves.
            If Me._IsEditing Then
                Me.EndEdit()
            End If

            'Hủy vùng chọn trước đó.
            Me.SheetView.DrawRangeSelected(Me.Pic_Main, gr, Me.RangeSelected, Me.StartRow, False, False)

            ' Shift keeps the old anchor, so the new range spans from StartSelectedCell to the
            ' clicked cell.
            If My.Computer.Keyboard.ShiftKeyDown Then
                Me.RangeSelected = Me.GetRange(Me.StartSelectedCell, Me.GetRange(e.Location, False))
            Else
                Me.MouseDownPoint = e.Location
                Me.StartSelectedCell = Me.GetRange(e.Location, False)
                'Xác định MouseDownColumn và MouseDownColumnLeft
                If e.Y < Me.ColumnHeaderHeight AndAlso Me.Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_VE_SIZEB Then    'Di chuyển vào phần Header
                    Me.MouseMode = "Resize Column"
                    Me.MouseDownColumn = Me.MouseInColumnRight(e.Location)
                    ' Stores the left edge of the column being resized; MouseMove draws the guide
                    ' line only to the right of it, so the column cannot be dragged past its own
                    ' left side.
                    Me.MouseDownColumnLeft = Zendaria.WelroVan.GridFunctions.ColumnLeft(Me.MouseDownColumn, Me.ColWidths, Me.RowHeaderWidth, Me.StartColumn)
                    Exit Sub
                End If
                Me.RangeSelected = Me.StartSelectedCell
            End If

            'Vẽ vùng chọn sau khi thay đổi.
            Me.SheetView.DrawRangeSelected(Me.Pic_Main, gr, Me.RangeSelected, Me.StartRow, True, False)

            Me.txt_Focus.Focus()

            Dim RowIndex As Integer = Me.SheetView.GetRowIndexFromY(e.Y, -1)
            ' Selection listeners are told only when the table has rows.
            If Me._Data.Rows.Count > 0 Then Me.DoRangeSelectionChanged("")

            Exit Sub
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOto.Pic_Main_MouseDown", "", Nothing)
        Finally
            Me.cb_Focus.Hide()
        End Try
    End Sub
    ''' <summary>
    ''' While resizing with the left button held, it draws a vertical dotted guide at the pointer.
    ''' Without a button, it sets the cursor to resize on a header border, to Down elsewhere in the
    ''' header, and to Cross over cells. A left-button drag over cells grows the selection from
    ''' StartSelectedCell and reports its size.
    ''' </summary>
    Friend Overrides Sub Pic_Main_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            '----------------------------------------------------------------------------------------
            'Chế độ thay đổi độ rộng của cột.
            If Me.MouseMode = "Resize Column" AndAlso e.Button = Windows.Forms.MouseButtons.Left Then
                Dim gr As Graphics = Me.Pic_Main.CreateGraphics

                ' FrontX > 0 means a guide line was drawn before; the refresh erases it before the
                ' new line is drawn.
                If Me.FrontX > 0 Then
                    Me.Pic_Main.Refresh()
                End If

                If e.X > Me.MouseDownColumnLeft Then
                    Me.FrontX = e.X
                    gr.DrawLine(Me.GridDotPen, e.X, 0, e.X, Me.Pic_Main.Height - 1)
                End If
                gr.Dispose()
            Else

                If e.Y < Me.ColumnHeaderHeight Then
                    If Me.MouseInColumnRight(e.Location) >= 0 Then
                        If Me.Pic_Main.Cursor <> Skins.Cursors.mCursors.Cursor_VE_SIZEB Then Me.Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_VE_SIZEB
                    ElseIf Me.Pic_Main.Cursor <> Skins.Cursors.mCursors.Cursor_Down Then
                        Me.Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_Down
                    End If
                Else
                    Dim R As Range

                    If Me.Pic_Main.Cursor <> Skins.Cursors.mCursors.Cursor_Cross Then Me.Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_Cross

                    If e.Button = System.Windows.Forms.MouseButtons.Left Then
                        R = Me.GetRange(Me.StartSelectedCell, Me.GetRange(e.Location, True))

                        ' No anchor selection means no drag to extend, so the move is ignored.
                        If Me.RangeSelected Is Nothing Then Exit Sub
                        If Not (R.RowIndex = Me.RangeSelected.RowIndex) Or Not (R.RowCount = Me.RangeSelected.RowCount) Or Not (R.ColumnIndex = Me.RangeSelected.ColumnIndex) Or Not (R.ColumnCount = Me.RangeSelected.ColumnCount) Then

                            ' A range starting at a row from 5 up to just below StartRow is only
                            ' assigned, without being erased and redrawn here; the Refresh below
                            ' repaints it either way.
                            If R.RowIndex > 4 And R.RowIndex < Me.StartRow Then
                                Me.RangeSelected = R
                            Else
                                Me.SheetView.DrawRangeSelected(Me.Pic_Main, gr, Me.RangeSelected, Me.StartRow, False, True)
                                Me.RangeSelected = R
                                Me.SheetView.DrawRangeSelected(Me.Pic_Main, gr, Me.RangeSelected, Me.StartRow, True, True)
                            End If
                            Me.Pic_Main.Refresh()
                        End If

                        ' A single cell gives RowCount + ColumnCount = 2 and is reported by its
                        ' address; a larger range is reported by its size, e.g. 3 rows by 2
                        ' columns gives "3R x 2C". Selections in rows 0 to 4 are not reported.
                        If R.ColumnCount + R.RowCount = 2 Then
                            If Me.RowCount > 0 AndAlso Me.RangeSelected.RowIndex > 4 Then Me.DoRangeSelectionChanged("")
                        Else
                            If Me.RowCount > 0 AndAlso Me.RangeSelected.RowIndex > 4 Then Me.DoRangeSelectionChanged(Me.RangeSelected.RowCount & "R x " & Me.RangeSelected.ColumnCount & "C")
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOtoQN.Pic_Main_MouseMove", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Finishes a mouse action: in resize mode it applies the dragged width, then it reports the
    ''' selection unless Shift is held or the selection starts in one of rows 0 to 4.
    ''' </summary>
    Friend Overrides Sub Pic_Main_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Dim NewColWidth As Integer
        Try

            If e.Button = System.Windows.Forms.MouseButtons.Left Then

                If Me.MouseMode = "Resize Column" Then
                    ' The new width is the old width plus the horizontal drag. With width 80, a
                    ' press at x=300 and a release at x=340 give 120; a release at x=220 gives 0,
                    ' which is raised to the floor of 10.
                    NewColWidth = MyBase.ColWidth(Me.MouseDownColumn) + e.X - Me.MouseDownPoint.X
                    If NewColWidth <= 10 Then NewColWidth = 10
                    Me.ColWidths(Me.MouseDownColumn) = NewColWidth
                    ' SetColumns must get the updated widths before Draw, or the grid is painted
                    ' with the old column layout.
                    Me.SheetView.SetColumns(Me.ColWidths, Me.RowHeaderWidth, Me.StartColumn)
                    Me.Draw(Nothing)
                    Me.MouseMode = ""
                End If

            End If
            ' The mode is cleared even for a release of another button, so a resize never stays
            ' armed after any mouse button is released.
            Me.MouseMode = ""

            If My.Computer.Keyboard.ShiftKeyDown Then Exit Sub

            ' The check counts the rows of AppMain.CurentHM.TLData, not this sheet's `_Data`.
            If AppMain.CurentHM.TLData.RowCount > 0 Then
                Select Case Me.RangeSelected.RowIndex
                    Case 0, 1, 2, 3, 4
                        Exit Sub
                End Select
                Me.DoRangeSelectionChanged("")
            End If

        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOtoQN.Pic_Main_MouseUp", "", Nothing)
            Me.MouseMode = ""
        End Try

    End Sub
    Private Shadows Sub Pic_Main_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Me._Draw(Nothing, False)
    End Sub

    ''' <summary>
    ''' Navigation keys commit any open edit before they move. Function keys work only when no edit
    ''' is open. Digit keys choose an item while the combo box is on screen. Ctrl keys run the
    ''' formatting, undo/redo and clipboard commands. Any other key starts typing into the selected
    ''' cell.
    ''' </summary>
    Friend Overrides Sub txt_Focus_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            Select Case e.KeyCode
                Case System.Windows.Forms.Keys.Enter
                    e.SuppressKeyPress = True
                    Me.EndEdit()
                    Me.GotoCell_Down()

                Case System.Windows.Forms.Keys.Down
                    e.SuppressKeyPress = True
                    Me.EndEdit()
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        Me.GotoCell_LastRow()
                    Else
                        Me.GotoCell_Down()
                    End If

                Case System.Windows.Forms.Keys.Up
                    e.SuppressKeyPress = True
                    Me.EndEdit()
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        Me.GotoCell_FirstRow()
                    Else
                        Me.GotoCell_Up()
                    End If

                Case System.Windows.Forms.Keys.Left
                    If Me._IsEditing And EditOnF2 Then Exit Sub
                    e.SuppressKeyPress = True
                    Me.EndEdit()
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        Me.GotoCell_FirstColumn()
                    Else
                        Me.GotoCell_Left()
                    End If

                Case System.Windows.Forms.Keys.Right
                    If Me._IsEditing And EditOnF2 Then Exit Sub
                    e.SuppressKeyPress = True
                    Me.EndEdit()
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        Me.GotoCell_LastColumn()
                    Else
                        Me.GotoCell_Right()
                    End If

                Case System.Windows.Forms.Keys.PageDown
                    e.SuppressKeyPress = True
                    Me.EndEdit()
                    ' VScrollMapIndexes turns a row index into a scroll position and VScrollMap
                    ' turns it back. The page jump adds ViewDataRowCount and stops at the last
                    ' position: from position 10 with 20 rows per page and a map of length 25, it
                    ' gives Min(30, 24) = 24.
                    Dim Idx As Integer = Math.Min(Me.SheetView.VScrollMapIndexes(Me.RangeSelected.RowIndex) + Me.ViewDataRowCount, Me.SheetView.VScrollMapLength - 1)
                    Me.RangeSelected.RowIndex = Me.SheetView.VScrollMap(Idx)
                    ' Assigning the value the scroll bar already holds raises no change, so in
                    ' that case the grid is redrawn directly to show the moved selection.
                    If Me.VScrollBar1.Value = Idx Then
                        Me.Draw(Nothing)
                    Else
                        Me.VScrollBar1.Value = Idx
                    End If
                Case System.Windows.Forms.Keys.PageUp
                    e.SuppressKeyPress = True
                    Me.EndEdit()
                    ' Mirror of PageDown, clamped at scroll position 0 instead of the end of the
                    ' map.
                    Dim Idx As Integer = Math.Max(Me.SheetView.VScrollMapIndexes(Me.RangeSelected.RowIndex) - Me.ViewDataRowCount, 0)
                    Me.RangeSelected.RowIndex = Me.SheetView.VScrollMap(Idx)
                    If Me.VScrollBar1.Value = Idx Then
                        Me.Draw(Nothing)
                    Else
                        Me.VScrollBar1.Value = Idx
                    End If

                Case System.Windows.Forms.Keys.Home
                    If Me._IsEditing And EditOnF2 Then Exit Sub
                    e.SuppressKeyPress = True
                    Me.EndEdit()
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        Me.GotoCell_Home()
                    Else
                        Me.GotoCell_FirstColumn()
                    End If
                Case System.Windows.Forms.Keys.End
                    If Me._IsEditing And EditOnF2 Then Exit Sub
                    e.SuppressKeyPress = True
                    Me.EndEdit()
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        Me.GotoCell_End()
                    Else
                        Me.GotoCell_LastColumn()
                    End If
                Case System.Windows.Forms.Keys.F2
                    If Me._IsEditing Then Exit Sub
                    e.SuppressKeyPress = True
                    Me.BeginEdit(False, True)
                    If Me.RangeSelected Is Nothing Then Exit Sub
                    Me.txt_Focus.TextAlign = GetAlignment(Me.RangeSelected.RowIndex, Me.RangeSelected.ColumnIndex)
                Case System.Windows.Forms.Keys.F5
                    If Me._IsEditing Then Exit Sub
                    e.SuppressKeyPress = True
                    Me.RefreshMe()
                ' F8, Insert and Delete are swallowed outside edit mode and run no action here.
                Case System.Windows.Forms.Keys.F8
                    If Me._IsEditing Then Exit Sub
                    e.SuppressKeyPress = True
                Case System.Windows.Forms.Keys.Insert
                    If Me._IsEditing Then Exit Sub
                    e.SuppressKeyPress = True
                Case System.Windows.Forms.Keys.Delete
                    If Me._IsEditing Then Exit Sub
                    e.SuppressKeyPress = True
                Case System.Windows.Forms.Keys.Escape
                    If Me._IsEditing Then
                        Me.CancelEdit()
                        Exit Sub
                    End If
                ' Lock and modifier keys alone fall through with no action, so pressing Shift or
                ' Ctrl does not start an edit.
                Case Keys.ShiftKey, Keys.ControlKey
                Case Keys.Pause
                Case Keys.Capital
                Case Keys.Snapshot
                Case Keys.Scroll, Keys.NumLock

                Case Keys.Shift, Keys.Control, Keys.Alt
                Case Else
                    ' A combo box with a negative Left counts as not shown. While one is on
                    ' screen, keys 1 to 9 pick items 0 to 8: key 3 gives index 2 and works only if
                    ' there are at least three items.
                    If Me.cb_Focus.Visible And Me.cb_Focus.Left >= 0 Then
                        If e.KeyCode >= Keys.D1 And e.KeyCode <= Keys.D9 Then
                            If Me.cb_Focus.Items.Count > e.KeyCode - Keys.D1 Then
                                Me.cb_Focus.SelectedIndex = e.KeyCode - Keys.D1
                            End If
                        End If
                    Else
                        If Not Me.IsEditing Then
                            If My.Computer.Keyboard.CtrlKeyDown Then
                                ' Xử lý thêm.
                                Select Case e.KeyCode
                                    Case System.Windows.Forms.Keys.B
                                        e.SuppressKeyPress = True
                                        Me.Bold()
                                        Me.Draw(Nothing)
                                    Case System.Windows.Forms.Keys.I
                                        e.SuppressKeyPress = True
                                        Me.Italic()
                                        Me.Draw(Nothing)
                                    Case System.Windows.Forms.Keys.U
                                        e.SuppressKeyPress = True
                                        Me.Underline()
                                        Me.Draw(Nothing)
                                    Case System.Windows.Forms.Keys.Y
                                        e.SuppressKeyPress = True
                                        If Me.Redo(True) Then
                                            ToolBar.mToolBar.ResetUndoRedoEnable()
                                            Me.Draw(Nothing)
                                        End If
                                    Case System.Windows.Forms.Keys.Z
                                        e.SuppressKeyPress = True
                                        If Me.Undo(True) Then
                                            ToolBar.mToolBar.ResetUndoRedoEnable()
                                            Me.Draw(Nothing)
                                        End If
                                    Case System.Windows.Forms.Keys.X
                                        e.SuppressKeyPress = True
                                        Me.Cut()
                                        Me.Draw(Nothing)
                                    Case System.Windows.Forms.Keys.C
                                        e.SuppressKeyPress = True
                                        Me.Copy()
                                        Me.Draw(Nothing)
                                    Case System.Windows.Forms.Keys.V
                                        e.SuppressKeyPress = True
                                        Me.Paste()
                                        Me.Draw(Nothing)
                                End Select

                                Exit Sub
                            Else
                                'Chuyển qua chế độ nhập dữ liệu (cả F2)
                                Me.RangeSelected.RowCount = 1
                                ' Typing into a multi-cell selection first shrinks it to its
                                ' top-left cell and recomputes its rectangle, so the editor covers
                                ' exactly one cell.
                                Me.RangeSelected.ColumnCount = 1
                                Me.RangeSelected.Rectangle = Me.SheetView.GetRectangle(Me.RangeSelected)
                                Me.BeginEdit(True, False)
                            End If
                        End If
                    End If
            End Select


        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOtoQN.txt_Focus_KeyDown", "", Nothing)
        End Try

    End Sub

#End Region

#Region " cb_Focus_SelectedIndexChanged,chk_AnVTKoTinhCuoc_CheckedChanged,ResetSTT,ShowHideVatTuKhongTinhCuoc "

    ''' <summary>
    ''' Writes the picked text into the selected cell, but only while the combo box is visible, the
    ''' row is past 5 and the column is NhomHang or PhuongTien. A new group also sets the row's
    ''' group unit and conversion factor, and every accepted pick ends with Calc and Draw.
    ''' </summary>
    Friend Overrides Sub cb_Focus_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' This flag lets the sheet fill or reposition the combo box without its change being
        ' written into the data.
        If Me.Lock_cb_Focus_SelectedIndexChanged Then Exit Sub

        Try
            If Not Me.cb_Focus.Visible Then Exit Sub
            If Me.RangeSelected Is Nothing Then Exit Sub
            If Me.RangeSelected.RowIndex <= 5 Then Exit Sub
            If Me.RangeSelected.ColumnIndex <> ColIndex_NhomHang And Me.RangeSelected.ColumnIndex <> ColIndex_PhuongTien Then Exit Sub

            Dim dr As System.Data.DataRow = Me.DataRow(Me.RangeSelected.RowIndex)
            If dr Is Nothing Then Exit Sub
            dr(Me.RangeSelected.ColumnIndex) = Me.cb_Focus.Text

            If Me.RangeSelected.ColumnIndex = Me.ColIndex_NhomHang Then
                Dim DVTinhNhomHang As String = ""
                Dim HSQuyDoiDonVi As Double = 0D
                Dim DATA(Me.SLCuocQN.Count - 1) As String
                Me.SLCuocQN.Keys.CopyTo(DATA, 0)
                ' Filter keeps every key that contains the group text plus the separator anywhere;
                ' the loop below then keeps only a key that starts with it, so a group name that
                ' appears in the middle of another key is not taken.
                DATA = Filter(DATA, Me.cb_Focus.Text & sp_iDataRow, True)
                If DATA.Length > 0 Then
                    Dim Index As Integer
                    For Index = 0 To DATA.Length - 1
                        If DATA(Index).ToUpper().StartsWith(Me.cb_Focus.Text.ToUpper() & sp_iDataRow.ToUpper()) Then
                            Dim Arr() As String = Split(DATA(Index), sp_iDataRow)
                            If Arr.Length >= 2 Then
                                DVTinhNhomHang = Arr(1)
                                ' The factor converts the row's unit (ColIndex_DVTinh) into the
                                ' group's unit; the first matching key wins.
                                HSQuyDoiDonVi = MiraLio.Converts.HSQuyDoiDonVi(CStr(MiraLio.Converts.CellValue(dr, Me.ColIndex_DVTinh, "", False)), DVTinhNhomHang, 0D, "")
                                Exit For
                            End If
                        End If
                    Next
                End If

                ' Both cells are overwritten even when nothing matched, so switching to an unknown
                ' group clears the old unit and sets the factor to 0.
                dr(Me.ColIndex_DVTinhNhomHang) = DVTinhNhomHang
                dr(Me.ColIndex_HSQuyDoiDonVi) = HSQuyDoiDonVi
            End If

            Me.Calc()
            Me.Draw(Nothing)
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOtoQN.cb_Focus_SelectedIndexChanged", "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Ignored until startup has finished and data is loaded, so loading a saved state into the
    ''' check box does not rewrite the rows.
    ''' </summary>
    Private Sub chk_AnVTKoTinhCuoc_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_AnVTKoTinhCuoc.CheckedChanged
        If Not AppMain.StartUpOK Then Exit Sub
        If Me._Data Is Nothing Then Exit Sub

        Try
            ' The choice is kept in the sheet's Infos, so the setting is stored with the sheet's
            ' other Infos values.
            Me._Infos.Item("AnVTKoTinhCuoc", "", True) = Me.chk_AnVTKoTinhCuoc.Checked.ToString
            Dim RowIndexDone As Boolean = Me.ShowHideVatTuKhongTinhCuoc(Me.chk_AnVTKoTinhCuoc.Checked)
            ' Redraws only when rows were actually changed; ShowHideVatTuKhongTinhCuoc returns
            ' False when no row matched or on error.
            If RowIndexDone Then
                Me.RefreshScrollMap()
                Me.Draw(Nothing)
                Dim GridData = AppMain.CurentHM.GridData_CuocOto(True)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOto.chk_AnVTKoTinhCuoc_CheckedChanged", "", Nothing)
        End Try

    End Sub

    Private Sub chk_TinhCPBocDo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_TinhCPBocDo.CheckedChanged

        If Not AppMain.StartUpOK Then Exit Sub
        If Me._Data Is Nothing Then Exit Sub

        Try

            Me.CoTinhChiPhiBocDo = Me.chk_TinhCPBocDo.Checked
            ' Kept in the sheet's Infos: the export (exCuocOto_QuangNinh) shows the loading columns by it.
            Me._Infos.Item("CoTinhChiPhiBocDo", "", True) = Me.CoTinhChiPhiBocDo.ToString

            ' Widths 75, 75 and 55 show the three loading columns; width 0 hides them. Sheet row 3
            ' follows the same switch through its Height, where 0 shows it and -1 hides it.
            If Me.CoTinhChiPhiBocDo Then
                Me.ColWidths(Me.ColIndex_BocLen) = 75
                Me.ColWidths(Me.ColIndex_DoXuong) = 75
                Me.ColWidths(Me.ColIndex_ThanhTienBX) = 55
                Me.DataRow(3).Item("Height") = 0
            Else
                Me.ColWidths(Me.ColIndex_BocLen) = 0
                Me.ColWidths(Me.ColIndex_DoXuong) = 0
                Me.ColWidths(Me.ColIndex_ThanhTienBX) = 0
                Me.DataRow(3).Item("Height") = -1
            End If

            ' The scroll map has to be rebuilt after a row's Height changes, or paging and
            ' scrolling would still count row 3 in its old state.
            Me.RefreshScrollMap()
            Me.RefreshMe()

        Catch ex As Exception
            mEEr.Report(ex, "chk_TinhCPBocDo_CheckedChanged", "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Renumbers STT with 1, 2, 3, … over the visible rows in RowIndex order, counting only VT
    ''' rows. For VT, other, hidden VT, VT, the numbers are 1, none, unchanged, 2. Hidden rows keep
    ''' their old STT, and TH, LU and CH rows are never selected.
    ''' </summary>
    Private Shadows Sub ResetSTT()
        If Me._Data Is Nothing Then Return
        Dim DataRows() As System.Data.DataRow = Me._Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')AND(Height>=0)", "RowIndex")
        If DataRows Is Nothing Then Exit Sub
        If DataRows.Length = 0 Then Exit Sub

        Dim DataRow As System.Data.DataRow
        Dim STT As Integer = 1
        For Each DataRow In DataRows
            If BrameNix.Converts.ToStr(DataRow("Nhom"), "") = "VT" Then
                DataRow("STT") = STT
                STT += 1
            End If
        Next
        DataRows = Nothing
        ' Commits the new numbers as the table's current values.
        Me._Data.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Hiding sets Height to 0 on each VT row whose total cost is nonzero and to -1 on each whose
    ''' total is zero. Showing sets every row with Height -1 back to 0, apart from TH, LU and CH
    ''' rows. Both paths then renumber STT. It returns False when no row matched or on error, so the
    ''' caller skips the redraw.
    ''' </summary>
    Private Shadows Function ShowHideVatTuKhongTinhCuoc(ByVal IsHide As Boolean) As Boolean
        Try
            If Me._Data Is Nothing Then Return False
            Dim DataRows() As System.Data.DataRow
            If IsHide Then
                DataRows = Me._Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
                If DataRows Is Nothing Then Return False
                If DataRows.Length = 0 Then Return False
                Dim DataRow As System.Data.DataRow
                Dim Thuc_te As Double
                Dim Val As String
                For Each DataRow In DataRows
                    If BrameNix.Converts.ToStr(DataRow("Nhom"), "") = "VT" Then
                        Thuc_te = 0
                        Val = BrameNix.Converts.ToStr(DataRow(Me.ColIndex_TongCuoc), "")
                        If Val <> "" Then
                            ' Only the part before the first sp_iCell separator is parsed. An
                            ' empty cell, or text that does not parse, counts as 0, so that row is
                            ' hidden.
                            Val = Split(Val, sp_iCell)(0)
                            Thuc_te = BrameNix.Converts.ToDbl(Val, 0)
                        End If
                    End If
                    DataRow.Item("Height") = IIf(Thuc_te <> 0, 0, -1)
                Next
            Else
                ' Brings back every hidden row of the selected groups, whatever hid it.
                DataRows = Me._Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')AND(Height=-1)", "RowIndex")
                If DataRows Is Nothing Then Return False
                If DataRows.Length = 0 Then Return False
                Dim DataRow As System.Data.DataRow
                For Each DataRow In DataRows
                    DataRow.Item("Height") = 0
                Next
            End If
            DataRows = Nothing
            Me._Data.AcceptChanges()
            Me.ResetSTT()
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridCuocOto.ShowHideVatTuKoTinhCuoc", "", Nothing)
            Return False
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Returns the column whose right edge lies within 2 pixels of the pointer in the header, or
    ''' -1. Edges are summed from the row header width across the columns from StartColumn: with
    ''' RowHeaderWidth 40 and widths 60 and 80, the edges are at 100 and 180, so x=178 gives the
    ''' second column and x=177 gives -1. A column of width 0 shares its edge with the column before
    ''' it, and that earlier column is found first, so a hidden column cannot be grabbed.
    ''' </summary>
    Friend Overrides Function MouseInColumnRight(ByVal p As Point) As Integer
        If p.Y > Me.ColumnHeaderHeight Then Return -1
        If p.X < Me.RowHeaderWidth Then Return -1
        If Me.ColWidths Is Nothing Then Return -1

        Dim X As Integer = Me.RowHeaderWidth
        Dim i As Integer
        For i = Me.StartColumn To Me.ColWidths.Length - 1
            X += MyBase.ColWidth(i)
            If Math.Abs(X - p.X) < 3 Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Raises RangeSelectionChanged with a text, the data row of the first selected row and the
    ''' range. An empty text is replaced by the range's address. The combo box and the formula bar
    ''' are updated only after the event, so handlers see the new selection before either of them
    ''' changes.
    ''' </summary>
    Public Overloads Sub DoRangeSelectionChanged(Optional ByVal Description As String = "")
        If Me.RangeSelected Is Nothing Then Exit Sub
        If Description = "" Then Description = Me.RangeSelected.Address(True)
        RaiseEvent RangeSelectionChanged(Description, Me.DataRow(Me.RangeSelected.RowIndex), Me.RangeSelected)
        Me.InitShowComboBox()
        Me.ShowValueInuFormulaBar()
    End Sub

End Class

End Namespace
