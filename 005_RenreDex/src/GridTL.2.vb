' Handles every key pressed while the grid's focus textbox has focus. Escape always cancels the
' edit; while UTraCV1 is visible, every other key is left to it. Navigation and shortcut keys
' first commit any edit through EndEdit, then move or change RangeSelected. They redraw only the
' old and new highlight, or the whole grid when rows, scrolling or formats change. Any key not
' consumed by the Select Case, and pressed without Ctrl or Alt, starts an in-cell edit. Whenever
' the code sets VScrollBar1.Value itself, Lock_VScrollBar1_ValueChanged is set True first and
' reset right after; StartRow never goes below 5.
Imports MiraLio.WelroVan
Imports BrameNix.Converts
Imports System.Drawing
Imports System.Drawing.Imaging
Imports MiraLio.Eta3VT
Imports MiraLio
Imports BrameNix

Partial Public Class GridTL
    Inherits System.Windows.Forms.UserControl

#Region "Fields"

    Private rTenHangMuc As Range
    ''' <summary>
    ''' Graphics object passed to RefreshLayout when F5 rebuilds the layout.
    ''' </summary>
    Private gr As Graphics
    ''' <summary>
    ''' Bottom visible row index; after Enter moves the selection below it, the grid scrolls down
    ''' one step.
    ''' </summary>
    Private LastViewRowIndex As Integer
    ''' <summary>
    ''' Read by most shortcuts: while an edit is open, Delete, Insert, undo, clipboard and paging
    ''' keys do nothing, so the textbox keeps the keystroke.
    ''' </summary>
    Private _IsEditing As Boolean
    ''' <summary>
    ''' Together with _IsEditing, makes the arrow keys and Delete stay inside the textbox instead of
    ''' moving the selection.
    ''' </summary>
    Private _EditOnF2 As Boolean
    ''' <summary>
    ''' Scroll position restored by Enter when the edit was made to pick a cell for a formula in
    ''' column 12, so the view returns to where editing began.
    ''' </summary>
    Private BeginEdit_VScrollBarValue As Integer
    Private ThisEditForSelectCellIntoFormula As Boolean

#End Region

#Region "Methods"

    ''' <summary>
    ''' Each Case either handles its key and leaves with Exit Sub, or falls to the shared typing
    ''' code at the end. Ctrl+D0, Z, Y, C, X, F, G, H, R, T, V, B, I, U and 7 only act with Ctrl
    ''' held, so the plain letter or digit still starts an edit.
    ''' </summary>
    Private Sub txt_Input_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt_Focus.KeyDown
        Try
            ' Checked before the UTraCV1 visibility test, so Escape still works while that control
            ' is shown; it also clears that control's checked rows.
            If e.KeyCode = Keys.Escape Then
                e.SuppressKeyPress = True
                With UTraCV1
                    If .Visible Then .CheckedRowIndex.Clear()
                End With
                CancelEdit()
                Exit Sub
            End If

            ' EndEdit is handed this variable, and Enter then tests it for "Formula Error", so a
            ' failed formula stops Enter before the selection moves.
            Dim MSCV As String = ""
            CurentHM.VL_CuocOto588_HasLoaded = False

            ' Every key other than Escape is ignored while UTraCV1 is visible, including Enter and
            ' the arrows.
            If UTraCV1.Visible Then Exit Sub
            Select Case e.KeyCode
                ' System and media keys leave at once, without ending the edit or starting a new
                ' one.
                Case Keys.Pause, Keys.Snapshot, Keys.LWin, Keys.LaunchApplication1, Keys.LaunchApplication2, Keys.LaunchMail, Keys.RWin, Keys.VolumeMute, Keys.VolumeDown, Keys.VolumeUp 'stop lặp sound window VC++
                    Exit Sub
                ' Enter runs these steps in order: commit the edit, open the picker for column 2,
                ' set LoaiDG for column 3, paste a pending copy, then append a row or move the
                ' selection.
                Case Keys.Enter
                    e.SuppressKeyPress = True
                    EndEdit(MSCV)
                    If MSCV = "Formula Error" Then Exit Sub
                    If RangeSelected.RowIndex > CurentHM.TLData.LastRowIndex Then Exit Sub
                    If Not RangeSelected Is Nothing Then
                        ' On a data row, column 2 opens ShowfrmTraCV instead of moving, unless
                        ' MSCV starts with Ñ, # or @.
                        If RangeSelected.ColumnIndex = 2 AndAlso RangeSelected.RowIndex >= 5 Then
                            Dim vmscv As String = ToStr(GetCellValue(CurentHM.TLData.Row(RangeSelected.RowIndex), "MSCV", Nothing, False), "")
                            If Not (vmscv.StartsWith("Ñ") Or vmscv.StartsWith("#") Or vmscv.StartsWith("@")) Then
                                e.SuppressKeyPress = True
                                ShowfrmTraCV()
                                Exit Sub
                            End If
                        End If
                    End If
                    ' A column-3 Enter on a row with empty MSCV sets ThayHSVuot on the row that
                    ' GetPrevCVIndex returns for the selected row, then advances.
                    If RangeSelected.ColumnIndex = 3 AndAlso ToStr(CurentHM.TLData.Row(RangeSelected.RowIndex)("MSCV"), "") = "" Then
                        CurentHM.TLData.SetLoaiDG(mEnums.LoaiDGEnum.ThayHSVuot, CurentHM.TLData.GetPrevCVIndex(RangeSelected.RowIndex))
                        MoveSelection(AppMain.DirectionEnum.Auto, True)
                        Draw()
                        Exit Sub
                    End If

                    ' A running copy animation marks a pending copy, so Enter pastes it and stops
                    ' the animation instead of moving.
                    If tCopyingAnimation.Enabled Then
                        tCopyingAnimation.Enabled = False
                        Paste(False)
                        Exit Sub
                    End If

                    DrawRangeSelected(RangeSelected, False)
                    ' Enter on the last row appends a row before moving. InitScrollBar(-1) then
                    ' resizes the scrollbar so the new row can be reached.
                    If RangeSelected.RowIndex = CurentHM.TLData.LastRowIndex Then
                        CurentHM.TLData.RowAdd()
                        Me.MoveSelection(AppMain.DirectionEnum.Auto, True)
                        Draw()
                        InitScrollBar(-1)
                    ElseIf RangeSelected.ColumnIndex = 12 AndAlso ThisEditForSelectCellIntoFormula Then
                        VScrollBar1.Value = BeginEdit_VScrollBarValue
                    Else
                        Me.MoveSelection(AppMain.DirectionEnum.Auto, True)
                        ' With LastViewRowIndex = 30 and the selection moved to row 31, the
                        ' scrollbar value is raised by 1; otherwise only the highlight is redrawn.
                        If RangeSelected.RowIndex > LastViewRowIndex Then
                            VScrollBar1.Value += 1
                        Else
                            DrawRangeSelected(RangeSelected, True)
                        End If
                    End If
                    Exit Sub
                Case Keys.Down
                    ' Arrows in an F2 edit move the caret, not the cell. Otherwise the edit is
                    ' committed and the highlight is erased, moved and redrawn.
                    If _IsEditing And _EditOnF2 Then Exit Sub
                    e.SuppressKeyPress = True
                    ' Ctrl+Down is swallowed without ending the edit or moving.
                    If e.Control Then Exit Sub
                    Dim VMSCV As String = ""
                    EndEdit(VMSCV)
                    DrawRangeSelected(RangeSelected, False)
                    MoveSelection(AppMain.DirectionEnum.Down, True)
                    DrawRangeSelected(RangeSelected, True)
                    Exit Sub
                Case Keys.Up
                    If _IsEditing And _EditOnF2 Then Exit Sub
                    e.SuppressKeyPress = True
                    ' Ctrl+Up flips the VCLenCao flag in RowInfos for the selected row. Rows with
                    ' empty MSCV, or MSCV equal to Ñ, # or @ after trimming and upper-casing, are
                    ' left alone.
                    If e.Control Then
                        Dim dr As DataRow = Me.Row(RangeSelected.RowIndex)
                        If dr Is Nothing Then Exit Sub
                        MSCV = ToStr(GetCellValue(dr, "MSCV", "", False), "").Trim.ToUpper
                        If MSCV = "" OrElse MSCV = "Ñ" OrElse MSCV = "#" OrElse MSCV = "@" Then
                            Exit Sub
                        Else
                            RowInfos(dr, "VCLenCao") = Not ToBool(RowInfos(dr, "VCLenCao"), False)
                            Draw()
                        End If
                    Else
                        Dim VMSCV As String = ""
                        EndEdit(VMSCV)
                        DrawRangeSelected(RangeSelected, False)
                        MoveSelection(AppMain.DirectionEnum.Up, True)
                        DrawRangeSelected(RangeSelected, True)
                    End If
                    Exit Sub
                Case Keys.Left
                    If _IsEditing And _EditOnF2 Then Exit Sub
                    e.SuppressKeyPress = True
                    Dim VMSCV As String = ""
                    EndEdit(VMSCV)
                    ' Ctrl+Alt+Left collapses everything via Collapse(-1) and returns to the top.
                    ' Ctrl+Left reads Height: a negative value expands the row, otherwise an Ñ row
                    ' collapses or the selection jumps to its parent group.
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If My.Computer.Keyboard.AltKeyDown Then
                            CurentHM.TLData.Collapse(-1)
                            StartRow = 5
                        Else
                            If CurentHM.TLData.Row(RangeSelected.RowIndex)("Height") >= 0 Then
                                If CurentHM.TLData.Row(RangeSelected.RowIndex)("MSCV") = "Ñ" Then
                                    CurentHM.TLData.Collapse(RangeSelected.RowIndex)
                                Else
                                    ' GetParentGroup's result is used only when above 4. Columns 1
                                    ' to 3 of that row are then selected, and StartRow is pulled
                                    ' up so the row stays on screen.
                                    Dim Parent As Integer = CurentHM.TLData.GetParentGroup(RangeSelected.RowIndex)
                                    If Parent > 4 Then
                                        If StartRow > Parent Then StartRow = Parent
                                        With RangeSelected
                                            .RowIndex = Parent
                                            .RowCount = 1
                                            .ColumnIndex = 1
                                            .ColumnCount = 3
                                        End With
                                    End If
                                End If
                            Else
                                CurentHM.TLData.Expand(RangeSelected.RowIndex)
                            End If
                        End If

                        ' Keeps the selected row visible: with StartRow 40 and the selection moved
                        ' up to parent row 12, StartRow becomes 12 before InitScrollBar rebuilds
                        ' the scrollbar from it.
                        If StartRow > RangeSelected.RowIndex Then StartRow = RangeSelected.RowIndex
                        InitScrollBar(StartRow)
                        Draw()

                    Else
                        DrawRangeSelected(RangeSelected, False)
                        MoveSelection(AppMain.DirectionEnum.Left, True)
                        DrawRangeSelected(RangeSelected, True)
                    End If
                    Exit Sub

                Case Keys.Right
                    If _IsEditing And _EditOnF2 Then Exit Sub
                    e.SuppressKeyPress = True

                    Dim VMSCV As String = ""
                    EndEdit(VMSCV)
                    ' Ctrl+Alt+Right expands every group. Ctrl+Right toggles the selected row by
                    ' the sign of its Height: 0 or more collapses it, negative expands it.
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If My.Computer.Keyboard.AltKeyDown Then
                            CurentHM.TLData.Expand(-1)
                        Else
                            If CurentHM.TLData.Row(RangeSelected.RowIndex)("Height") >= 0 Then
                                CurentHM.TLData.Collapse(RangeSelected.RowIndex)
                            Else
                                CurentHM.TLData.Expand(RangeSelected.RowIndex)
                            End If
                        End If

                        InitScrollBar(-1)
                        Draw()
                    Else
                        DrawRangeSelected(RangeSelected, False)
                        MoveSelection(AppMain.DirectionEnum.Right, True)
                        DrawRangeSelected(RangeSelected, True)
                    End If
                    Exit Sub
                Case Keys.D0
                    ' Ctrl+0 toggles the GridTL_DienGiaiColor display option. A plain 0 falls
                    ' through and starts an edit with that digit.
                    If e.Control Then
                        AppMain.GridTL_DienGiaiColor = Not AppMain.GridTL_DienGiaiColor
                        Draw()
                        Exit Sub
                    End If
                Case Keys.F2
                    ' F2 opens an edit with the textbox aligned like the cell. Passing True, True
                    ' separates this from the typing path's BeginEdit(False, False).
                    If _IsEditing Then Exit Sub
                    e.SuppressKeyPress = True
                    If Not RangeSelected Is Nothing Then
                        txt_Focus.TextAlign = GetAlignment(RangeSelected.RowIndex, RangeSelected.ColumnIndex)
                        BeginEdit(True, True)
                    End If
                    Exit Sub
                Case Keys.F5
                    ' F5 recomputes row tops, refreshes the data, reruns DanhDauSaiLechDG,
                    ' rebuilds layout and scrollbar and redraws, all under a wait cursor.
                    Me.Cursor = Cursors.WaitCursor
                    GetRowTops()
                    e.SuppressKeyPress = True
                    CurentHM.TLData.Refresh(CurentHM)
                    DanhDauSaiLechDG(True, 0)
                    RefreshLayout(gr, True)
                    InitScrollBar(-1)
                    Draw()
                    Me.Cursor = Cursors.Default
                    Exit Sub
                Case Keys.F12
                    e.SuppressKeyPress = True
                    ' F12 is always swallowed, but only Ctrl+F12 toggles
                    ' AppMain.DanhDauSaiLechDG_Enabled.
                    If Not e.Control Then Exit Sub
                    AppMain.DanhDauSaiLechDG_Enabled = Not AppMain.DanhDauSaiLechDG_Enabled
                    Draw()
                    Exit Sub
                Case Keys.Delete
                    If _IsEditing And _EditOnF2 Then Exit Sub
                    ' While any edit is open, Delete goes to the textbox; otherwise it clears the
                    ' selected cells through the menu handler.
                    If _IsEditing Then Exit Sub
                    e.SuppressKeyPress = True
                    mnu_ClearSelection_Click(Nothing, Nothing)
                    Exit Sub
                Case Keys.Insert
                    If _IsEditing Then Exit Sub
                    e.SuppressKeyPress = True
                    ' Insert, F7 and F8 reuse the context-menu handlers, passing Nothing as sender
                    ' and event arguments.
                    mnu_RowInsert_Click(Nothing, Nothing)
                    Exit Sub
                Case Keys.F7
                    If _IsEditing Then Exit Sub
                    e.SuppressKeyPress = True
                    mnu_ThuyetMinhCongTac_Click(Nothing, Nothing)
                    Exit Sub
                Case Keys.F8
                    If _IsEditing Then Exit Sub
                    e.SuppressKeyPress = True
                    mnu_RowRemove_Click(Nothing, Nothing)
                    Exit Sub
                Case Keys.PageDown
                    e.SuppressKeyPress = True
                    If _IsEditing Then Exit Sub
                    ' PageDown moves one screen of rows, capped at Maximum - 3. Example: Value 10,
                    ' ViewDataRowCount 20 and Maximum 25 give Min(30, 22) = 22.
                    Dim NewValue As Integer = VScrollBar1.Value + ViewDataRowCount
                    NewValue = Math.Min(NewValue, VScrollBar1.Maximum - 3)
                    Lock_VScrollBar1_ValueChanged = True
                    If NewValue <= VScrollBar1.Maximum Then VScrollBar1.Value = NewValue
                    Lock_VScrollBar1_ValueChanged = False
                    ' ScrollMap turns the scrollbar position into a row index for StartRow, so
                    ' collapsed rows can be skipped.
                    NewValue = CurentHM.TLData.ScrollMap(NewValue)
                    StartRow = NewValue
                    ' The new selection is hit-tested 2 pixels inside the current column's left
                    ' edge and 2 pixels below the bottom of row 4, the first data row drawn. A
                    ' zero-width result leaves the old selection in place.
                    Dim NewRange As Range = GetRange(New Point(RangeSelected.Left + 2, RowTop(4) + RowHeights(4) + 2), False)
                    If NewRange.Width <= 0 Then Exit Sub
                    RangeSelected = NewRange
                    Draw()
                    Exit Sub
                Case Keys.PageUp
                    e.SuppressKeyPress = True
                    If _IsEditing Then Exit Sub
                    Dim NewValue As Integer = VScrollBar1.Value - ViewDataRowCount
                    ' PageUp mirrors PageDown. The scrollbar value is clamped at 0 and the mapped
                    ' row at 5, so the selection never lands in rows 0 to 4.
                    If NewValue < 0 Then NewValue = 0
                    Lock_VScrollBar1_ValueChanged = True
                    VScrollBar1.Value = NewValue
                    Lock_VScrollBar1_ValueChanged = False
                    NewValue = CurentHM.TLData.ScrollMap(NewValue)
                    NewValue = Math.Max(NewValue, 5)
                    StartRow = NewValue
                    Dim NewRange As Range = GetRange(New Point(RangeSelected.Left + 2, RowTop(4) + RowHeights(4) + 2), False)
                    If NewRange.Width <= 0 Then Exit Sub
                    RangeSelected = NewRange
                    Draw()
                    Exit Sub
                Case Keys.Home
                    If _IsEditing Then Exit Sub
                    e.SuppressKeyPress = True
                    ' Ctrl+Home resets the scrollbar and selects row 5, column 0; plain Home keeps
                    ' the row and moves to column 0.
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        StartRow = 5
                        Lock_VScrollBar1_ValueChanged = True
                        VScrollBar1.Value = 0
                        Lock_VScrollBar1_ValueChanged = False
                        RangeSelected.RowIndex = 5
                        RangeSelected.ColumnIndex = 0
                        Draw()
                        Exit Sub
                    End If
                    DrawRangeSelected(RangeSelected, False)
                    RangeSelected.ColumnIndex = 0
                    DrawRangeSelected(RangeSelected, True)
                    Exit Sub
                Case Keys.End
                    If _IsEditing Then Exit Sub
                    e.SuppressKeyPress = True
                    ' Finds the rightmost column with a positive width, scanning left; if every
                    ' width is 0 or less, column 0 is used.
                    Dim LastCol As Integer = Columns.Count - 1
                    Do While ColWidth(LastCol) <= 0
                        LastCol -= 1
                        If LastCol < 0 Then
                            LastCol = 0
                            Exit Do
                        End If
                    Loop
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        ' Ctrl+End shows the last four rows: with LastRowIndex 100 StartRow is 97,
                        ' and with LastRowIndex 6 the Max gives 5.
                        StartRow = Math.Max(CurentHM.TLData.LastRowIndex - 3, 5)
                        Lock_VScrollBar1_ValueChanged = True
                        VScrollBar1.Value = VScrollBar1.Maximum
                        Lock_VScrollBar1_ValueChanged = False
                        RangeSelected.RowIndex = CurentHM.TLData.LastRowIndex
                        RangeSelected.ColumnIndex = LastCol
                        Draw()
                        Exit Sub
                    End If
                    DrawRangeSelected(RangeSelected, False)
                    RangeSelected.ColumnIndex = LastCol
                    DrawRangeSelected(RangeSelected, True)
                    Exit Sub
                Case Keys.Z
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        ' Undo and Redo are followed by ResetUndoRedoEnable so the toolbar buttons
                        ' match the new history state.
                        Undo(True)
                        ToolBar.mToolBar.ResetUndoRedoEnable()
                        Exit Sub
                    End If
                Case Keys.Y
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        Redo(True)
                        ToolBar.mToolBar.ResetUndoRedoEnable()
                        Exit Sub
                    End If
                Case Keys.C
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        Copy()
                        Exit Sub
                    End If
                Case Keys.X
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        ' Cut is a Copy followed by ClearSelection on the same range.
                        Copy()
                        ClearSelection()
                        Exit Sub
                    End If
                Case Keys.F
                    ' Ctrl+F has no _IsEditing check, so it works mid-edit. It moves focus to the
                    ' formula bar's search box, tints it and selects its text for typing over.
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        e.SuppressKeyPress = True
                        Dim txtSearch As TextBox = My.Forms.Form1.UMainContents1.UHMEditor1.UTienLuong1.UFormulaBar1.txt_Search
                        txtSearch.BackColor = Color.LightSalmon
                        txtSearch.Focus()
                        txtSearch.SelectAll()
                        Exit Sub
                    End If
                Case Keys.G
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        TinhLaiDGCT()
                        Exit Sub
                    End If
                Case Keys.H
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        If RangeSelected Is Nothing Then Exit Sub
                        If CurentHM.TLData Is Nothing OrElse CurentHM.TLData.Data Is Nothing Then Exit Sub
                        ' Ctrl+H gets the selected rows from the DataTable by a RowIndex filter,
                        ' sorted by RowIndex. If any has a negative Height, all are set to 0;
                        ' otherwise all are set to -1. Example: heights 0, -1, 0 become 0, 0, 0.
                        Dim SelRows() As DataRow = CurentHM.TLData.Data.Select("(RowIndex>=" & RangeSelected.RowIndex & ")AND(RowIndex<=" & RangeSelected.BottomRowIndex & ")", "RowIndex")
                        If SelRows IsNot Nothing AndAlso SelRows.Length > 0 Then
                            Dim HasCollapsed As Boolean = False
                            For i As Integer = 0 To SelRows.Length - 1
                                If SelRows(i)("Height") < 0 Then
                                    HasCollapsed = True
                                    Exit For
                                End If
                            Next
                            For i As Integer = 0 To SelRows.Length - 1
                                SelRows(i)("Height") = IIf(HasCollapsed, 0, -1)
                            Next
                        End If
                        Draw()
                        Exit Sub
                    End If
                Case Keys.R
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        mnu_TraLaiDMCT_Click(Nothing, Nothing)
                        Exit Sub
                    End If
                Case Keys.T
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        mnu_TraLaiDGCT_Click(Nothing, Nothing)
                        Exit Sub
                    End If
                Case Keys.V
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        Paste(False)
                        Exit Sub
                    End If
                Case Keys.B
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        ' Bold, italic and underline toggle over the whole RangeSelected and have
                        ' no _IsEditing check.
                        FontBold(RangeSelected) = Not FontBold(RangeSelected)
                        Draw()
                        Exit Sub
                    End If
                Case Keys.I
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        FontItalic(RangeSelected) = Not FontItalic(RangeSelected)
                        Draw()
                        Exit Sub
                    End If
                Case Keys.U
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        FontUnderline(RangeSelected) = Not FontUnderline(RangeSelected)
                        Draw()
                        Exit Sub
                    End If
                Case Keys.Apps
                    ' The Apps key opens CMS_Grid at the selection's location.
                    CMS_Grid.Show(RangeSelected.Location)
                    Exit Sub
                Case Keys.D7
                    ' Ctrl+7 toggles STT "-7" on the selected rows with MSCV not empty, #, @ or Ñ
                    ' and State not TH. If any counted row has another STT, all get "-7"; only
                    ' when all already do are they set to "0".
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        Dim RowIndexes As New List(Of Integer)
                        Dim CountHidden As Integer = 0
                        Dim CountShown As Integer = 0
                        Dim vSTT As String = ""
                        For i As Integer = RangeSelected.RowIndex To RangeSelected.BottomRowIndex
                            Dim dr As DataRow = Me.Row(i)
                            Dim CVCode As String = ToStr(dr("MSCV"), "").Trim.ToUpper
                            If CVCode <> "" AndAlso CVCode <> "#" AndAlso CVCode <> "@" AndAlso CVCode <> "Ñ" AndAlso ToStr(dr("State"), "").Trim.ToUpper <> "TH" Then
                                vSTT = ToStr(dr("STT"), "").Trim
                                If vSTT = "-7" Then
                                    CountHidden += 1
                                Else
                                    CountShown += 1
                                End If
                                RowIndexes.Add(i)
                            End If
                            dr = Nothing
                        Next
                        ' With 3 counted rows and 1 not at "-7", CountShown is 1 and all three
                        ' become "-7". Nothing happens when no row is counted.
                        If RowIndexes.Count <= 0 Then Exit Sub
                        vSTT = CStr(-7)
                        If CountShown = 0 Then vSTT = CStr(0)
                        For Each idx As Integer In RowIndexes
                            Me.Row(idx)("STT") = vSTT
                            If vSTT = "-7" Then
                                ' The formatting spans 24 columns from column 0: gray italic for
                                ' "-7", black upright for "0".
                                _SetFormat(New Range(idx, 0, 1, 24), "ForeColor", Color.Gray, False)
                                _SetFormat(New Range(idx, 0, 1, 24), "FontItalic", True, False)
                            Else
                                _SetFormat(New Range(idx, 0, 1, 24), "ForeColor", Color.Black, False)
                                _SetFormat(New Range(idx, 0, 1, 24), "FontItalic", False, False)
                            End If
                        Next
                        ' Changes are accepted and the sheet recalculated; AutoSTT renumbers only
                        ' when rows were set to "0".
                        CurentHM.TLData.Data.AcceptChanges()
                        CurentHM.TLData.CalcSheet(-1)
                        If vSTT <> "-7" Then CurentHM.TLData.AutoSTT(CurentHM, False)
                        Draw()
                        Exit Sub
                    End If
                ' Tab, Alt, Caps Lock and these function keys are swallowed without starting an
                ' edit.
                Case Keys.Tab, Keys.Menu, Keys.Capital, Keys.F1, Keys.F6, Keys.F9, Keys.F10, Keys.F11, Keys.LMenu
                    Exit Sub
            End Select

            ' Typing path: a key that reaches here with no edit open and no Ctrl or Alt held
            ' shrinks the selection to one cell and begins an edit. A lone Shift press leaves
            ' without starting one.
            If Not IsEditing Then
                If My.Computer.Keyboard.CtrlKeyDown Then Exit Sub
                If My.Computer.Keyboard.AltKeyDown Then Exit Sub
                If My.Computer.Keyboard.ShiftKeyDown AndAlso (e.KeyCode = Keys.ShiftKey Or e.KeyCode = Keys.Shift Or e.KeyCode = Keys.LShiftKey Or e.KeyCode = Keys.RShiftKey) Then Exit Sub
                RangeSelected.RowCount = 1
                RangeSelected.ColumnCount = 1
                RangeSelected.Rectangle = GetRectangle(RangeSelected)
                ' Modifier keys and Caps Lock shrink the selection to one cell but do not open an
                ' editor.
                If Not e.KeyCode = Keys.Control And Not e.KeyCode = Keys.ControlKey And Not e.KeyCode = Keys.Shift And Not e.KeyCode = Keys.ShiftKey And Not e.KeyCode = Keys.Alt And Not e.KeyCode = Keys.Capital Then
                    BeginEdit(False, False)
                End If
            End If

        Catch ex As Exception
            ' Any exception is reported with the key code, and the key is not handled further.
            mEEr.Report(ex, "GridTL.txt_Forcus.KeyDown: keycode=" & e.KeyCode.ToString, "", Nothing)
        End Try
    End Sub


#End Region


End Class
