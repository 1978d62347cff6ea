' Keyboard, scrolling and layout handling for the grid control. Keys reach the control through the
' hidden txt_Focus textbox. The KeyDown handler first handles Escape. It then ignores everything
' while the UTraCV1 panel is shown, and otherwise dispatches navigation, outline, clipboard,
' formatting and row commands, each ending in Exit Sub; any key left over starts an in-cell edit.
' Rows 0–4 are fixed header rows and data rows start at 5, so StartRow is kept at 5 or more.
' Scrollbar positions become rows through TLData.ScrollMap. When keys move VScrollBar1 themselves,
' they set Lock_VScrollBar1_ValueChanged so the ValueChanged handler does not also reset StartRow
' and redraw.
Imports MiraLio
Imports MiraLio.WelroVan
Imports BrameNix
Imports BrameNix.Converts
Imports BrameNix.mDA
Imports BrameNix.mDAQT
Imports BrameNix.mEnums
Imports RenreDex.Zendaria.WelroVan

Partial Public Class GridTLQT
    Inherits System.Windows.Forms.UserControl

#Region "Links"

#End Region

#Region "txt_Input COMMAND"

    ''' <summary>
    ''' Bound to txt_Focus.KeyDown. A key handled by a Case leaves with Exit Sub. A key with no
    ''' Case, or whose Case only acts when Ctrl is held (D0, F3, F4 and the letter keys), falls out
    ''' of the Select and reaches the typing tail at the end, where it may start an edit.
    ''' </summary>
    Private Sub txt_Input_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt_Focus.KeyDown

        ' Reset to "" and passed to EndEdit before any move; the Enter branch stops when it holds
        ' "Formula Error" after EndEdit returns.
        Dim StringParent As String

        Try

            ' Escape is handled before the UTraCV1 visibility check, so it still works while that
            ' panel is open: it clears the panel's checked rows and cancels any edit.
            If e.KeyCode = Keys.Escape Then
                e.SuppressKeyPress = True
                'KEY_CANCEL_EDIT (15.1):
                With UTraCV1
                    If .Visible Then
                        .CheckedRowIndex.Clear()
                    End If
                End With
                CancelEdit()

                Exit Sub
            End If

            StringParent = ""
            AppMain.MyGD.VL_CuocOto588_HasLoaded = False

            ' While UTraCV1 is visible, every key other than Escape is ignored here.
            If UTraCV1.Visible = True Then
                Exit Sub
            End If
            Select Case e.KeyCode

                Case Keys.Pause, Keys.Snapshot, Keys.LWin, Keys.RWin, Keys.VolumeDown, Keys.VolumeMute, Keys.VolumeUp
                    Exit Sub
                Case Keys.Enter
                    e.SuppressKeyPress = True

                    EndEdit(StringParent)
                    If StringParent = "Formula Error" Then Exit Sub
                    ' Enter on a selection below the last data row commits the edit and does
                    ' nothing more.
                    If RangeSelected.RowIndex > TLData.LastRowIndex Then Exit Sub

                    If Not RangeSelected Is Nothing AndAlso RangeSelected.ColumnIndex = 2 Then
                        ' In column 2 on a data row, Enter opens the ShowfrmTraCV lookup instead
                        ' of moving when MSCV does not begin with Ñ, # or @; an empty MSCV also
                        ' opens it, because "" starts with none of them.
                        If RangeSelected.RowIndex >= 5 Then
                            Dim sMSCV As String = ToStr(GetCellValue(TLData(RangeSelected.RowIndex), "MSCV", Nothing, False), "")
                            If Not sMSCV.StartsWith("Ñ") And Not sMSCV.StartsWith("#") And Not sMSCV.StartsWith("@") Then
                                e.SuppressKeyPress = True
                                ShowfrmTraCV()
                                Exit Sub
                            End If

                        End If
                    End If

                    'Luu y: Khi nhan Enter tren @tra cong, thi copy Don gia cuoi cung, ve nhom hien thoi
                    If RangeSelected.ColumnIndex = 3 Then
                        ' In column 3 on a row with an empty MSCV, Enter recalculates with
                        ' TinhLaiGT from the work row that GetPrevCVIndex returns, then moves on
                        ' and redraws.
                        If ToStr(TLData(RangeSelected.RowIndex)("MSCV"), "") = "" Then
                            TLData.TinhLaiGT(LoaiDGEnum.All, TLData.GetPrevCVIndex(RangeSelected.RowIndex))
                            MoveSelection(DirectionEnum.Auto, True)
                            Me.Draw()

                            Exit Sub
                        End If
                    End If


                    ' A running copy animation means a copy is pending, so Enter stops the timer
                    ' and pastes rather than moving.
                    If tCopyingAnimation.Enabled = True Then
                        tCopyingAnimation.Enabled = False
                        Me.Paste(False)
                    Else
                        DrawRangeSelected(RangeSelected, False)

                        ' Enter on the last data row appends a row and moves into it.
                        ' InitScrollBar(-1) rebuilds the scroll range for the new row count.
                        If RangeSelected.RowIndex = TLData.LastRowIndex Then
                            TLData.RowAdd()
                            Me.MoveSelection(DirectionEnum.Auto, True)
                            Me.Draw()
                            InitScrollBar(-1)

                            Exit Sub

                        ElseIf RangeSelected.ColumnIndex = 12 AndAlso ThisEditForSelectCellIntoFormula = True Then
                            Me.VScrollBar1.Value = BeginEdit_VScrollBarValue
                            Exit Sub

                        End If


                        Me.MoveSelection(DirectionEnum.Auto, True)

                        ' Moving below the last visible row scrolls one step. That scroll goes
                        ' through the unlocked ValueChanged handler, which redraws everything, so
                        ' only the other case redraws the selection here. At the bar's end (a
                        ' window that shows fewer rows than the bar leaves below it) the rows
                        ' move up one as a step down moves them.
                        If RangeSelected.RowIndex > LastViewRowIndex AndAlso Me.VScrollBar1.Value < Me.VScrollBar1.Maximum Then
                            Me.VScrollBar1.Value += 1
                        ElseIf RangeSelected.RowIndex > LastViewRowIndex Then
                            Me.StartRow += 1
                            Me.Draw()
                        Else
                            DrawRangeSelected(RangeSelected, True)
                        End If
                    End If
                    Exit Sub


                Case Keys.Down
                    ' During an edit started with F2, the arrow keys are left to the textbox so
                    ' they move the caret; the same guard appears on Up, Left and Right.
                    If _IsEditing = True And _EditOnF2 = True Then Exit Sub

                    e.SuppressKeyPress = True

                    ' Ctrl+Down is swallowed and does nothing.
                    If e.Control = True Then
                        Exit Sub
                    Else
                        ' Commit, then erase the old selection outline, move, and draw the new
                        ' outline. Only those cells are repainted, not the whole grid.
                        StringParent = ""
                        EndEdit(StringParent)
                        DrawRangeSelected(RangeSelected, False)
                        Me.MoveSelection(DirectionEnum.Down, True)
                        DrawRangeSelected(RangeSelected, True)
                    End If
                    Exit Sub

                Case Keys.Up
                    If _IsEditing = True And _EditOnF2 = True Then Exit Sub

                    e.SuppressKeyPress = True

                    ' Ctrl+Up toggles the VCLenCao flag in RowInfos for the current row, but only
                    ' on rows whose MSCV is non-empty and not one of the marker characters. ToBool
                    ' defaults to False, so a row that has never been flagged becomes True on the
                    ' first press.
                    If e.Control = True Then
                        Dim Row As DataRow = Me(RangeSelected.RowIndex)
                        If Row Is Nothing Then Exit Sub
                        Dim MSCV As String = ToStr(GetCellValue(Row, "MSCV", "", False), "").Trim.ToUpper
                        If MSCV = "" OrElse MSCV = "Ñ" OrElse MSCV = "#" OrElse MSCV = "@" Then Exit Sub
                        RowInfos(Row, "VCLenCao") = Not ToBool(RowInfos(Row, "VCLenCao"), False)
                        Me.Draw()

                        Exit Sub
                    Else
                        StringParent = ""
                        EndEdit(StringParent)
                        DrawRangeSelected(RangeSelected, False)
                        Me.MoveSelection(DirectionEnum.Up, True)
                        DrawRangeSelected(RangeSelected, True)
                    End If
                    Exit Sub

                Case Keys.Left
                    If _IsEditing = True And _EditOnF2 = True Then Exit Sub

                    e.SuppressKeyPress = True

                    StringParent = ""
                    EndEdit(StringParent)
                    ' Ctrl+Alt+Left collapses everything through Collapse(-1) and puts the view
                    ' back at the first data row.
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If My.Computer.Keyboard.AltKeyDown Then
                            TLData.Collapse(-1)
                            Me.StartRow = 5
                        Else
                            ' A Height of 0 or more is treated as open and a negative Height as
                            ' closed. On an open group row (MSCV "Ñ") the group is collapsed. On
                            ' any other open row, the selection jumps to the parent group row
                            ' found by GetParentGroup, covering columns 1–3. A closed row is
                            ' expanded instead.
                            If TLData(RangeSelected.RowIndex).Item("Height") >= 0 Then
                                If TLData(RangeSelected.RowIndex).Item("MSCV") = "Ñ" Then
                                    TLData.Collapse(RangeSelected.RowIndex)
                                Else
                                    Dim GroupStartAt As Integer = TLData.GetParentGroup(RangeSelected.RowIndex)
                                    ' Only a result above 4 is a data row; otherwise the selection
                                    ' is left unchanged.
                                    If GroupStartAt > 4 Then
                                        If StartRow > GroupStartAt Then StartRow = GroupStartAt
                                        With RangeSelected
                                            .RowIndex = GroupStartAt
                                            .RowCount = 1
                                            .ColumnIndex = 1
                                            .ColumnCount = 3
                                        End With
                                    End If
                                End If
                            Else
                                TLData.Expand(RangeSelected.RowIndex)
                            End If
                        End If

                        ' Collapsing can leave the selection above the first visible row, so the
                        ' view is pulled up to it before the scrollbar is rebuilt from that row.
                        If StartRow > RangeSelected.RowIndex Then StartRow = RangeSelected.RowIndex
                        Me.InitScrollBar(StartRow)
                        Me.Draw()
                        Exit Sub
                    Else
                        DrawRangeSelected(RangeSelected, False)
                        Me.MoveSelection(DirectionEnum.Left, True)
                        DrawRangeSelected(RangeSelected, True)
                    End If
                    Exit Sub

                Case Keys.Right
                    If _IsEditing = True And _EditOnF2 = True Then Exit Sub

                    e.SuppressKeyPress = True

                    StringParent = ""
                    EndEdit(StringParent)
                    ' Ctrl+Alt+Right expands every group. Ctrl+Right toggles only the current row:
                    ' Collapse when its Height is 0 or more, Expand when negative. Unlike
                    ' Ctrl+Left, it never moves the selection to the group row.
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If My.Computer.Keyboard.AltKeyDown Then
                            TLData.Expand(-1)
                        Else
                            If TLData(RangeSelected.RowIndex).Item("Height") >= 0 Then
                                TLData.Collapse(RangeSelected.RowIndex)
                            Else
                                TLData.Expand(RangeSelected.RowIndex)
                            End If
                        End If
                        Me.InitScrollBar(-1)
                        Me.Draw()
                        Exit Sub
                    Else
                        DrawRangeSelected(RangeSelected, False)
                        Me.MoveSelection(DirectionEnum.Right, True)
                        DrawRangeSelected(RangeSelected, True)
                    End If
                    Exit Sub

                Case Keys.D0
                    'KEY_TOGGLE_DIENGIA (15.34):
                    If e.Control Then
                        ' Ctrl+0 flips the application-wide GridTL_DienGiaiColor setting and
                        ' redraws. A plain 0 falls through and starts an edit with that digit.
                        AppMain.GridTL_DienGiaiColor = Not AppMain.GridTL_DienGiaiColor
                        Me.Draw()
                        Exit Sub
                    End If
                Case Keys.F2
                    If _IsEditing Then Exit Sub
                    e.SuppressKeyPress = True
                    If RangeSelected Is Nothing Then Exit Sub
                    ' The textbox takes the selected cell's alignment before BeginEdit(True,
                    ' True), so the text sits where the cell draws it.
                    Me.txt_Focus.TextAlign = GetAlignment(Me.RangeSelected.RowIndex, Me.RangeSelected.ColumnIndex)
                    BeginEdit(True, True)
                    Exit Sub

                Case Keys.F3 'Start: 11.12.2009


                    ' Ctrl+F3 and Ctrl+F4 call the menu handlers directly with Nothing arguments;
                    ' plain F3 or F4 falls through to the typing tail.
                    If (Not _IsEditing) AndAlso e.Control Then
                        e.SuppressKeyPress = True
                        'KEY_DUNGPC30 (15.3):
                        mnu_DungPC30_Click(Nothing, Nothing)
                        Exit Sub
                    End If
                Case Keys.F4
                    If (Not _IsEditing) AndAlso e.Control Then
                        e.SuppressKeyPress = True
                        'KEY_DUNGPC40 (15.4):
                        mnu_DungPC40_Click(Nothing, Nothing)
                        Exit Sub
                    End If
                Case Keys.F5
                    'KEY_REFRESH (15.5):
                    Me.Cursor = Cursors.WaitCursor
                    ' F5 rebuilds the row tops, reloads TLData from AppMain.MyGD, re-marks price
                    ' differences, refits column widths, rebuilds the scrollbar and redraws,
                    ' showing the wait cursor throughout.
                    GetRowTops()
                    e.SuppressKeyPress = True

                    TLData.Refresh(AppMain.MyGD)
                    DanhDauSaiLechDG(True, 0)
                    AutoColWidths(gr, True)

                    Me.InitScrollBar(-1)
                    Me.Draw()
                    Me.Cursor = Cursors.Default

                    Exit Sub

                Case Keys.F12  'Start: 15.10.2009
                    e.SuppressKeyPress = True
                    ' F12 is swallowed even without Ctrl; only Ctrl+F12 flips
                    ' AppMain.DanhDauSaiLechDG_Enabled and redraws.
                    If Not e.Control Then Exit Sub
                    'KEY_TINHLAINHO (15.12):
                    AppMain.DanhDauSaiLechDG_Enabled = Not AppMain.DanhDauSaiLechDG_Enabled
                    Me.Draw()
                    Exit Sub

                Case Keys.Escape
                    'Start KEY_ESCAPE_MODULE (15.13):
                    e.SuppressKeyPress = True
                    If UTraCV1.Visible Then UTraCV1.CheckedRowIndex.Clear()
                    If Not _IsEditing Then Exit Sub
                    Me.CancelEdit()
                    Exit Sub
                Case Keys.Delete
                    If _IsEditing = True And _EditOnF2 = True Then Exit Sub

                    ' While editing, Delete is left to the textbox. Otherwise it clears the
                    ' selected cells through the context-menu handler.
                    If _IsEditing Then Exit Sub
                    e.SuppressKeyPress = True
                    Me.mnu_ClearSelection_Click(Nothing, Nothing)
                    Exit Sub

                Case Keys.Insert
                    ' Insert and F8 add or remove rows through the context-menu handlers, and only
                    ' when no edit is open.
                    If _IsEditing Then Exit Sub
                    e.SuppressKeyPress = True
                    Me.mnu_RowInsert_Click(Nothing, Nothing)
                    Exit Sub

                Case Keys.F8
                    If _IsEditing Then Exit Sub
                    e.SuppressKeyPress = True
                    Me.mnu_RowRemove_Click(Nothing, Nothing)
                    Exit Sub

                Case Keys.PageDown
                    e.SuppressKeyPress = True
                    If _IsEditing Then Exit Sub

                    ' PageDown moves the bar one screen of data rows, capped at Maximum - 3 and
                    ' floored at 0. For example, value 10, 20 visible rows and Maximum 25 give
                    ' min(30, 22) = 22.
                    Dim NewValue As Integer = VScrollBar1.Value + ViewDataRowCount
                    NewValue = Math.Min(NewValue, VScrollBar1.Maximum - 3)
                    If NewValue < 0 Then NewValue = 0

                    ' The lock stops ValueChanged from setting StartRow and redrawing; StartRow is
                    ' set from ScrollMap a few lines later.
                    Lock_VScrollBar1_ValueChanged = True

                    If NewValue <= VScrollBar1.Maximum Then
                        VScrollBar1.Value = NewValue
                    End If

                    Lock_VScrollBar1_ValueChanged = False

                    NewValue = TLData.ScrollMap(NewValue)

                    Me.StartRow = NewValue

                    ' The point is 2 pixels inside the current selection's left edge and 2 pixels
                    ' below header row 4, which is the first data row drawn at the top. The new
                    ' selection is the cell there, in the same column. A zero-width result keeps
                    ' the old selection and skips the redraw.
                    Dim R As Range = Me.GetRange(New Point(RangeSelected.Left + 2, Me.RowTop(4) + Me.RowHeights(4) + 2), False)
                    If R.Width <= 0 Then Exit Sub
                    Me.RangeSelected = R
                    Me.Draw()
                    Exit Sub

                Case Keys.PageUp
                    e.SuppressKeyPress = True
                    If _IsEditing Then Exit Sub

                    ' PageUp moves the bar back one screen, floored at 0. For example, value 5
                    ' with 20 visible rows gives 0. The mapped row is then raised to at least 5 so
                    ' the view never starts inside the header rows.
                    Dim NewValue As Integer = VScrollBar1.Value - ViewDataRowCount
                    If NewValue < 0 Then NewValue = 0

                    Lock_VScrollBar1_ValueChanged = True
                    VScrollBar1.Value = NewValue
                    Lock_VScrollBar1_ValueChanged = False

                    NewValue = TLData.ScrollMap(NewValue)

                    NewValue = Math.Max(NewValue, 5)

                    Me.StartRow = NewValue

                    Dim R As Range = Me.GetRange(New Point(RangeSelected.Left + 2, Me.RowTop(4) + Me.RowHeights(4) + 2), False)
                    If R.Width <= 0 Then Exit Sub
                    Me.RangeSelected = R
                    Me.Draw()
                    Exit Sub

                Case Keys.Home
                    If _IsEditing Then Exit Sub
                    e.SuppressKeyPress = True
                    ' Ctrl+Home shows the first data row, resets the bar to 0 under the lock and
                    ' selects column 0 of row 5. Plain Home only moves to column 0 of the current
                    ' row.
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        Me.StartRow = 5

                        Lock_VScrollBar1_ValueChanged = True
                        VScrollBar1.Value = 0
                        Lock_VScrollBar1_ValueChanged = False

                        RangeSelected.RowIndex = 5
                        RangeSelected.ColumnIndex = 0
                        Me.Draw()
                    Else
                        DrawRangeSelected(RangeSelected, False)
                        RangeSelected.ColumnIndex = 0
                        DrawRangeSelected(RangeSelected, True)
                    End If
                    Exit Sub
                Case Keys.End
                    If _IsEditing Then Exit Sub
                    e.SuppressKeyPress = True

                    ' Scans from the rightmost column leftward past zero-width columns. If every
                    ' column has no width, it stops at 0. For example, with 25 columns and the
                    ' last two hidden, ColIndex ends at 22.
                    Dim ColIndex As Integer = Me.Columns.Length - 1
                    While Me.Columns(ColIndex).Width <= 0
                        ColIndex -= 1
                        If ColIndex < 0 Then ColIndex = 0 : Exit While
                    End While

                    If My.Computer.Keyboard.CtrlKeyDown Then
                        ' Ctrl+End shows the last four rows and selects the last one; the view never
                        ' starts above row 5, the first data row.
                        Me.StartRow = Math.Max(TLData.LastRowIndex - 3, 5)

                        ' Setting the bar to Maximum under the lock keeps ValueChanged from
                        ' replacing the StartRow just set.
                        Lock_VScrollBar1_ValueChanged = True
                        VScrollBar1.Value = VScrollBar1.Maximum
                        Lock_VScrollBar1_ValueChanged = False

                        RangeSelected.RowIndex = TLData.LastRowIndex
                        RangeSelected.ColumnIndex = ColIndex
                        Me.Draw()
                    Else
                        DrawRangeSelected(RangeSelected, False)
                        RangeSelected.ColumnIndex = ColIndex
                        DrawRangeSelected(RangeSelected, True)
                    End If
                    Exit Sub

                Case Keys.C
                    ' Ctrl+C copies only when no edit is open. Ctrl+X below copies and then clears
                    ' the same selection.
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        'KEY_COPY (15.18)
                        Me.Copy()
                        Exit Sub
                    End If

                Case Keys.F
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        e.SuppressKeyPress = True

                        ' Ctrl+F works even during an edit. It moves focus to the search box on
                        ' the formula bar of FrmQuyetToan's single instance, tints it and selects
                        ' its text.
                        With FrmQuyetToan.getInstance().UMainContentsQT1.UGDEditor1.UTienLuong1.UFormulaBar1.txt_Search
                            .BackColor = Color.LightSalmon : .Focus() : .SelectAll()
                        End With
                        Exit Sub
                    End If

                Case Keys.G
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        'Start KEY_CTRL_G (15.20):
                        TinhLaiDGCT()
                        Exit Sub
                    End If

                Case Keys.H
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True

                        If Me.RangeSelected Is Nothing Then Exit Sub

                        If Me.TLData Is Nothing OrElse Me.TLData.Data Is Nothing Then Exit Sub

                        ' Ctrl+H takes the rows whose RowIndex lies within the selection, in
                        ' order. If any row has a negative Height, all are set to 0; otherwise all
                        ' are set to -1. For example, heights {0, -1, 0} all become 0, and a
                        ' second press makes them all -1.
                        Dim Rows() As DataRow = TLData.Data.Select("(RowIndex>=" & _
                            Me.RangeSelected.RowIndex & ")AND(RowIndex<=" & _
                            Me.RangeSelected.BottomRowIndex & ")", "RowIndex")

                        If Not Rows Is Nothing AndAlso Rows.Length > 0 Then
                            Dim M As Boolean = False
                            For I As Integer = 0 To Rows.Length - 1
                                If Rows(I)("Height") < 0 Then M = True : Exit For
                            Next

                            For I As Integer = 0 To Rows.Length - 1
                                Rows(I)("Height") = IIf(M = True, 0, -1)
                            Next

                        End If
                        Rows = Nothing

                        Me._Draw()


                        Exit Sub
                    End If
                Case Keys.R
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        'KEY_TRALAI_DMCT (15.22):
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        Me.mnu_TraLaiDMCT_Click(Nothing, Nothing)
                        Exit Sub
                    End If

                Case Keys.T
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        'KEY_TRALAI_DGCT (15.21):
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        Me.mnu_TraLaiDGCT_Click(Nothing, Nothing)
                        Exit Sub
                    End If

                Case Keys.V
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        'Start KEY_PASTE (15.19):
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        Me.Paste(False)
                        Exit Sub
                    End If

                Case Keys.X
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        Me.Copy()
                        Me.ClearSelection()
                        Exit Sub
                    End If

                Case Keys.Y
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        Me.Redo(True)
                        'Start TOOLBAR REDO/UNDO
                        ToolBar.mToolBar.ResetUndoRedoEnable()
                        Exit Sub
                    End If

                Case Keys.Z
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        Me.Undo(True)
                        ToolBar.mToolBar.ResetUndoRedoEnable()
                        Exit Sub
                    End If

                Case Keys.B
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        'KEY_BOLD (15.33):
                        Me.FontBold(Me.RangeSelected) = Not Me.FontBold(Me.RangeSelected)
                        Me.Draw()
                        Exit Sub
                    End If


                Case Keys.I
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        Me.FontItalic(Me.RangeSelected) = Not Me.FontItalic(Me.RangeSelected)
                        Me.Draw()
                        Exit Sub
                    End If

                Case Keys.U
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        Me.FontUnderline(Me.RangeSelected) = Not Me.FontUnderline(Me.RangeSelected)
                        Me.Draw()
                        Exit Sub
                    End If

                Case Keys.Apps
                    'KEY_APP (15.35):
                    Me.CMS_Grid.Show(Me.RangeSelected.Location)
                    Exit Sub
                Case Keys.D7
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        ' Ctrl+7 applies to the selected work rows: MSCV non-empty and not a
                        ' marker, and State not "TH". If at least one of them has an STT other
                        ' than "-7", all get -7, drawn gray and italic. If all are already "-7",
                        ' all get 0, drawn black and upright. For example, STT "-7", "3", "-7"
                        ' gives CoSoDong 1, so all three become -7.
                        Dim ListOfRowToSTT7 As New List(Of Integer)
                        Dim STT7SoDong As Integer = 0
                        Dim CoSoDong As Integer = 0

                        For J As Integer = Me.RangeSelected.RowIndex To Me.RangeSelected.BottomRowIndex
                            Dim Row As DataRow = Me(J)
                            Dim MSCV As String = ToStr(Row("MSCV"), "").Trim.ToUpper
                            If MSCV <> "" AndAlso MSCV <> "#" AndAlso MSCV <> "@" AndAlso MSCV <> "Ñ" Then
                                If ToStr(Row("State"), "").Trim.ToUpper <> "TH" Then

                                    Dim C As String = ToStr(Row("STT"), "").Trim
                                    If C = "-7" Then
                                        STT7SoDong += 1
                                    Else
                                        CoSoDong += 1
                                    End If
                                    ListOfRowToSTT7.Add(J)
                                End If
                            End If
                            Row = Nothing

                        Next
                        If ListOfRowToSTT7.Count <= 0 Then Exit Sub
                        ' NewSTT is a String, so the number -7 is stored as "-7" and the later
                        ' comparisons with "-7" match it.
                        Dim NewSTT As String = -7
                        If CoSoDong = 0 Then NewSTT = 0
                        For Each I As Integer In ListOfRowToSTT7
                            Me(I)("STT") = NewSTT
                            If NewSTT = "-7" Then
                                ' The format range starts at column 0 and spans 24 columns of that
                                ' single row.
                                Me._SetFormat(New Range(I, 0, 1, 24), "ForeColor", Color.Gray, False)
                                Me._SetFormat(New Range(I, 0, 1, 24), "FontItalic", True, False)
                            Else
                                Me._SetFormat(New Range(I, 0, 1, 24), "ForeColor", Color.Black, False)
                                Me._SetFormat(New Range(I, 0, 1, 24), "FontItalic", False, False)
                            End If
                        Next
                        ' After the edits are accepted, the sheet is recalculated. When rows were
                        ' set back to 0, AutoSTT renumbers STT.
                        Me.TLData.Data.AcceptChanges()
                        Me.TLData.CalcSheet(-1)
                        If NewSTT <> "-7" Then Me.TLData.AutoSTT(AppMain.MyGD, False)
                        Me.Draw()
                        Exit Sub

                    End If
                ' These keys are swallowed so they never reach the typing tail and start an edit.
                Case Keys.Tab,
                    Keys.Menu,
                    Keys.Capital,
                    Keys.F1,
                    Keys.F6,
                    Keys.F7,
                    Keys.F9,
                    Keys.F10,
                    Keys.F11,
                    Keys.LMenu,
                    Keys.LaunchMail,
                    Keys.LaunchApplication1,
                    Keys.LaunchApplication2
                    Exit Sub

            End Select

            ' Typing tail. When no edit is open, a key that got this far starts one unless Ctrl or
            ' Alt is held, or the key is only a Shift key. The selection shrinks to its top-left
            ' cell and its rectangle is recomputed before BeginEdit(False, False). During an edit
            ' nothing is done here and the key stays with the textbox.
            If Not _IsEditing Then

                If My.Computer.Keyboard.CtrlKeyDown Then Exit Sub
                If My.Computer.Keyboard.AltKeyDown Then Exit Sub
                If My.Computer.Keyboard.ShiftKeyDown Then
                    If e.KeyCode = Keys.ShiftKey Or _
                        e.KeyCode = Keys.Shift Or _
                        e.KeyCode = Keys.LShiftKey Or _
                        e.KeyCode = Keys.RShiftKey Then
                        Exit Sub
                    End If
                End If

                Me.RangeSelected.RowCount = 1

                Me.RangeSelected.ColumnCount = 1
                Me.RangeSelected.Rectangle = GetRectangle(Me.RangeSelected)

                If Not e.KeyCode = Keys.Control And _
                        Not e.KeyCode = Keys.ControlKey And _
                        Not e.KeyCode = Keys.Shift And _
                        Not e.KeyCode = Keys.ShiftKey And _
                        Not e.KeyCode = Keys.Alt And _
                        Not e.KeyCode = Keys.Capital Then

                    Me.BeginEdit(False, False) 'BEGIN EDIT 4
                End If
            End If

        Catch ex As Exception
            ' Errors are reported with the key code and not rethrown, so a failing command leaves
            ' the grid running.
            mEEr.Report(ex, "GridTLQT.txt_Forcus.KeyDown: keycode=" & e.KeyCode.ToString, "", Nothing)
        End Try
    End Sub

#End Region

#Region "Column Rights"

    ''' <summary>
    ''' Builds the right edge of each column as a running sum that starts after the row header. For
    ''' example, RowHeaderWidth 40 and widths 50, 0, 30 give 90, 90, 120, so a zero-width column
    ''' shares its left neighbour's edge.
    ''' </summary>
    Private Sub GetColumnRights()
        ReDim ColumnRights(Columns.Length - 1)
        Dim Ri As Integer = RowHeaderWidth
        For I As Integer = 0 To Columns.Length - 1
            Ri += Me.Columns(I).Width
            ColumnRights(I) = Ri
        Next
    End Sub

    ''' <summary>
    ''' Builds the top edge of each row as a running sum that starts below the column header. For
    ''' example, ColumnHeaderHeight 20 and heights 18, 18 give 20, 38. Edges are counted from row 0,
    ''' not from StartRow.
    ''' </summary>
    Private Sub GetRowTops()
        ReDim RowTops(RowHeights.Length - 1)
        Dim Ri As Integer = ColumnHeaderHeight
        For I As Integer = 0 To RowHeights.Length - 1
            RowTops(I) = Ri
            If RowHeights(I) = 0 Then RowHeights(I) = 0
            Ri += Me.RowHeights(I)
        Next
    End Sub

    'Vi zoom out nen column bi di chuyen ve phia ben trai
    '==> horizontal scrollbar chi lam viec tu phia ben trai
    Private Sub HScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HScrollBar1.ValueChanged

        ' Ignored while locked, in the designer, or before loading has finished. StartColumn
        ' becomes the bar value and every column before it is marked invisible. The header ranges
        ' are then rebuilt and the grid redrawn.
        If Lock_HScrollBar1_ValueChanged Then Exit Sub
        If Me.DesignMode = True Then Exit Sub
        If Not MeLoadOK Then Exit Sub
        Try
            StartColumn = HScrollBar1.Value

            For I As Integer = 0 To Columns.Length - 1
                Me.Columns(I).Visible = (I >= StartColumn)
            Next
            InitHeaderRanges()
            Me.Draw()

            ' After the redraw, the row-header cells of the five fixed rows 0–4 are repainted one
            ' below another, each at the running sum of the heights above it.
            Dim ri As Integer = ColumnHeaderHeight
            ReDrawRowHeaderCell(gr, 0, ri, RowHeaderWidth, RowHeights(0))
            ri += RowHeights(0)
            ReDrawRowHeaderCell(gr, 1, ri, RowHeaderWidth, RowHeights(1))
            ri += RowHeights(1)
            ReDrawRowHeaderCell(gr, 2, ri, RowHeaderWidth, RowHeights(2))
            ri += RowHeights(2)
            ReDrawRowHeaderCell(gr, 3, ri, RowHeaderWidth, RowHeights(3))
            ri += RowHeights(3)
            ReDrawRowHeaderCell(gr, 4, ri, RowHeaderWidth, RowHeights(4))
            ri += RowHeights(4)

        Catch ex As Exception
            mEEr.Report(ex, "GridTLQT.HScrollBar1_Scroll", "", Nothing)
        End Try


    End Sub

    ''' <summary>
    ''' Sends the scroll event through the same code as a value change, so it also honours the lock
    ''' and load guards.
    ''' </summary>
    Private Sub HScrollBar1_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles HScrollBar1.Scroll
        Me.HScrollBar1_ValueChanged(Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' Maps the bar value to the first shown row through ScrollMap and redraws. InitScrollBar(-1)
    ''' is called first when the map has not been built yet.
    ''' </summary>
    Private Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VScrollBar1.ValueChanged
        If Me.DesignMode = True Then Exit Sub
        If Not MeLoadOK Then Exit Sub
        If Lock_VScrollBar1_ValueChanged Then Exit Sub
        Try
            If TLData.ScrollMap Is Nothing Then Me.InitScrollBar(-1)
            StartRow = TLData.ScrollMap(VScrollBar1.Value)

            Draw()

            ' The row-header cells of rows 0–4 are repainted after the redraw only when
            ' StartColumn is above 1.
            If StartColumn > 1 Then
                Dim ri As Integer = Me.ColumnHeaderHeight
                Me.ReDrawRowHeaderCell(gr, 0, ri, RowHeaderWidth, RowHeights(0))
                ri += RowHeights(0)
                Me.ReDrawRowHeaderCell(gr, 1, ri, RowHeaderWidth, RowHeights(1))
                ri += RowHeights(1)
                Me.ReDrawRowHeaderCell(gr, 2, ri, RowHeaderWidth, RowHeights(2))
                ri += RowHeights(2)
                Me.ReDrawRowHeaderCell(gr, 3, ri, RowHeaderWidth, RowHeights(3))
                ri += RowHeights(3)
                Me.ReDrawRowHeaderCell(gr, 4, ri, RowHeaderWidth, RowHeights(4))
                ri += RowHeights(4)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridTLQT.VScrollBar1_ValueChanged", "", Nothing)
        End Try
    End Sub

#End Region

#Region "CMS"

    ''' <summary>
    ''' Greys out the insert, remove, clear and mnu_Vua items of the grid's context menu; nothing
    ''' here turns them back on.
    ''' </summary>
    Private Sub DisableCMS()
        Me.mnu_RowInsert.Enabled = False
        Me.mnu_RowRemove.Enabled = False
        Me.mnu_ClearSelection.Enabled = False
        Me.mnu_Vua.Enabled = False
    End Sub

    Private Sub CMS_Grid_Opened(ByVal sender As Object, ByVal e As System.EventArgs) Handles CMS_Grid.Opened


    End Sub

#End Region

End Class
