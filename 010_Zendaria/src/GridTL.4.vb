' Checks the rows of the grid's `_Data` table and handles keyboard navigation for the GridTL
' control. `ThamTra` runs the checks in a fixed order. First `ThamTraDonGia_DonVi`, then
' `ThamTraKhoiLuong`, which compares each row's KL value with `SUM_KL` over the rows under it and
' marks mismatches 'Error', then `DanhDauLai`, which copies each coded row's State down onto the
' uncoded rows below it. The three checkbox handlers show or hide rows by State through the Height
' column. `ThamTra_Clear` resets State and Height and strips added second lines so a check can be
' run again. `txt_Focus_KeyDown` maps keys to the GotoCell_ movers, editing, clipboard and undo
' calls; the movers reposition `RangeSelected` and redraw.
Imports Zendaria.Zendaria

Partial Friend Class GridTL
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Checks one row. It compares the KL value stored in the row with `SUM_KL` taken over the span
    ''' from this row down to the row just before the next row that has an MSCV.
    ''' </summary>
    Private Sub ThamTraKhoiLuong(ByVal DR As DataRow)
        If DR Is Nothing Then Exit Sub
        Dim MSCV As String = Converts.ToStr(DR("MSCV"), "").Trim
        ' Rows whose MSCV is HM, THM, T or T*, or starts with * or #, are never checked. Every
        ' other code goes on to the comparison.
        If (MSCV = "HM") OrElse (MSCV = "THM") OrElse (MSCV = "T") OrElse (MSCV = "T*") OrElse (MSCV.StartsWith("*")) OrElse (MSCV.StartsWith("#")) Then Exit Sub
        Dim STT As Integer = DR("RowIndex")
        Dim Filter As String = "(RowIndex>" & STT & ")"
        ' Returns the later rows in RowIndex order, so the loop below meets them top to bottom.
        Dim DRs() As DataRow = _Data.Select(Filter, "RowIndex")
        If DRs Is Nothing Then Exit Sub
        ' If no row follows this one, the item is left unchecked.
        If DRs.Length = 0 Then Exit Sub
        Dim sText As String
        Dim I As Integer = -1
        For J As Integer = 0 To DRs.Length - 1
            sText = Trim(Converts.ToStr(DRs(J)("MSCV"), ""))
            If sText = "" Then Continue For
            I = DRs(J)("RowIndex") - 1
            Exit For
        Next
        ' When no later row has an MSCV, the span runs to the last row of the table.
        If I = -1 Then I = DRs(DRs.Length - 1)("RowIndex")
        Dim KL1 As Double = SUM_KL(STT, I)
        Dim R As New WelroVan.Range(-1, -1, 0, 0)
        sText = Converts.ToStr(DR(ColIndex_KL), "")
        ' The row's own KL cell is read through `WelroVan.Range`. Text that gives no number yields
        ' 0 for KL2.
        R.FromStr(1, 1, sText)
        Dim KL2 As Double = Converts.ToDbl(R.Value, 0)
        ' The tolerance is 10 to the power of minus `Round_KL`. With `Round_KL` = 2 it is 0.01:
        ' KL2 12.34 against KL1 12.345 passes (difference 0.005), but 12.3 fails (difference
        ' 0.045). A KL1 of 0 is never flagged.
        If KL1 <> 0 And Math.Abs(KL1 - KL2) >= (10 ^ -Round_KL) Then
            ' Stores both numbers as two lines, the stored value first and the sum second.
            ' `ThamTra_Clear` keeps only the first line, which restores the stored value.
            DR("KL") = KL2 & vbCrLf & KL1
            DR("State") = "Error"
        End If
    End Sub

    ''' <summary>
    ''' Checks every coded row from RowIndex 5 on. A non-empty Filter is appended as a raw DataTable
    ''' expression in parentheses, so it must be valid expression syntax.
    ''' </summary>
    Private Sub ThamTraKhoiLuong(Optional ByVal Filter As String = "")
        Try
            If _Data Is Nothing Then Exit Sub
            If _Data.Columns.Count = 0 Then Exit Sub
            If _Data.Columns.Contains("RowIndex") = False Then Exit Sub
            ' `TinhLaiCongThucDGKL` runs with the same filter before any row is selected, so the
            ' comparisons read whatever that call leaves in the rows.
            TinhLaiCongThucDGKL(Filter)
            ' For example, Filter "RowIndex<100" gives
            ' "(MSCV<>'')AND(RowIndex>=5)AND(RowIndex<100)". Rows below RowIndex 5 are never
            ' checked.
            Dim DRs() As DataRow = _Data.Select("(MSCV<>'')AND(RowIndex>=5)" & IIf(Filter = "", "", "AND(" & Filter & ")"), "RowIndex")
            If DRs Is Nothing Then Exit Sub
            If DRs.Length = 0 Then Exit Sub
            For I As Integer = 0 To DRs.Length - 1
                ThamTraKhoiLuong(DRs(I))
            Next
        Catch ex As Exception
            ' The exception is reported and swallowed. Rows handled before the failure keep their
            ' marks.
            Call EEr.EEr.Report(ex, "ThamTraKhoiLuong", "")
        End Try
    End Sub

    ''' <summary>
    ''' Gives each row with an empty MSCV the State of the nearest coded row above it. This lets a
    ''' block of detail rows share its heading row's result.
    ''' </summary>
    Private Sub DanhDauLai()
        Try
            If _Data Is Nothing Then Exit Sub
            If _Data.Rows.Count = 0 Then Exit Sub
            ' Only an MSCV of exactly '*' is excluded here, unlike the starts-with test in the
            ' single-row check. Rows with an empty MSCV are kept, since they are the ones that
            ' receive a State.
            Dim DRs() As DataRow = _Data.Select("(MSCV<>'HM')AND(MSCV<>'THM')AND(MSCV<>'*')AND(MSCV<>'T*')AND(RowIndex>=5)", "RowIndex")
            If DRs Is Nothing Then Exit Sub
            If DRs.Length = 0 Then Exit Sub
            ' Holds the State of the last coded row seen. Empty rows that come before any coded
            ' row get "".
            Dim StateOfPre As String = ""
            Dim sMaCV As String
            Dim R As New WelroVan.Range(-1, -1, 0, 0)
            ' The progress bar on Form1 is sized to the selected row count and advanced once per
            ' row.
            Form1.ProgressBar1.Value = 0
            Form1.ProgressBar1.Maximum = DRs.Length
            Form1.ProgressBar1.Visible = True
            For I As Integer = 0 To DRs.Length - 1
                With DRs(I)
                    sMaCV = Converts.ToStr(.Item("MSCV"), "")
                    R.FromStr(1, 1, sMaCV)
                    ' A coded row updates the carried State. For example, a row marked 'Error'
                    ' followed by two empty rows gives both empty rows 'Error'.
                    If Trim(Converts.ToStr(R.Value, "")).ToUpper <> "" Then
                        StateOfPre = Converts.ToStr(.Item("State"), "")
                    Else
                        .Item("State") = StateOfPre
                    End If
                End With
                Form1.ProgressBar1.Value = I + 1
            Next
            Form1.ProgressBar1.Visible = False
        Catch ex As Exception
            Call EEr.EEr.Report(ex, "DanhDauLai", "")
        End Try
    End Sub

    ''' <summary>
    ''' Runs the whole check and refreshes the view. The wait cursor is restored in Finally, which
    ''' also runs when a guard exits early.
    ''' </summary>
    Friend Sub ThamTra(Optional ByVal Filter As String = "")
        Cursor = Cursors.WaitCursor
        Try
            If _Data Is Nothing Then Exit Sub
            If _Data.Columns.Count = 0 Then Exit Sub
            If _Data.Columns.Contains("RowIndex") = False Then Exit Sub
            ThamTraDonGia_DonVi(Filter)
            ThamTraKhoiLuong(Filter)
            ' Must come after both checks, so the States copied down are the final ones.
            DanhDauLai()
            ' Setting the same Checked value raises no CheckedChanged event, so each unchecked
            ' box's handler is called directly. This gives newly marked rows Height -1. The
            ' handlers ignore sender and e, so Nothing is passed.
            If chkHienCV_ChuaTD.Checked = False Then Call chkHienCV_ChuaTD_CheckedChanged(Nothing, Nothing)
            If chkHienCV_Dung.Checked = False Then Call chkHienCV_Dung_CheckedChanged(Nothing, Nothing)
            If chkHienCV_Sai.Checked = False Then Call chkHienCV_Sai_CheckedChanged(Nothing, Nothing)
            AnHMRong()
            Draw()
        Catch ex As Exception
            Call EEr.EEr.Report(ex, "ThamTra", "")
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Clears one row when DR is given, otherwise the same rows `DanhDauLai` works on.
    ''' </summary>
    Friend Sub ThamTra_Clear(Optional ByVal DR As DataRow = Nothing)
        Try
            If _Data Is Nothing Then Exit Sub
            If _Data.Rows.Count = 0 Then Exit Sub
            Dim DRs() As DataRow
            If DR IsNot Nothing Then
                ReDim DRs(0)
                DRs(0) = DR
                If DRs(0) Is Nothing Then Exit Sub
            Else
                DRs = _Data.Select("(MSCV<>'HM')AND(MSCV<>'THM')AND(MSCV<>'*')AND(MSCV<>'T*')AND(RowIndex>=5)", "RowIndex")
            End If
            If DRs Is Nothing Then Exit Sub
            If DRs.Length = 0 Then Exit Sub
            Dim sText As String
            Dim Arr() As String
            Dim R As New WelroVan.Range(-1, -1, 0, 0)
            For I As Integer = 0 To DRs.Length - 1
                With DRs(I)
                    ' State and Height are reset on every selected row, even one whose MSCV is
                    ' empty.
                    .Item("State") = ""
                    .Item("Height") = 0
                    sText = Converts.ToStr(.Item("MSCV"), "")
                    R.FromStr(1, 1, sText)
                    ' Only coded rows have their value columns stripped.
                    If Converts.ToStr(R.Value, "").Trim.ToUpper <> "" Then
                        ' Walks the columns from `ColIndex_KL` to `ColIndex_DGM` inclusive. A cell
                        ' reading "12.3" + CrLf + "12.345" becomes "12.3", and single-line cells
                        ' are left unchanged.
                        For J As Integer = ColIndex_KL To ColIndex_DGM
                            sText = Converts.ToStr(.Item(J), "")
                            R.FromStr(1, 1, sText)
                            sText = Converts.ToStr(R.Value, "")
                            Arr = Split(sText, vbCrLf)
                            If Arr.Length >= 2 Then .Item(J) = Arr(0)
                        Next
                    End If
                End With
            Next
            DRs = Nothing
        Catch ex As Exception
            Call EEr.EEr.Report(ex, "ThamTra_Clear", "")
        End Try
    End Sub

    ''' <summary>
    ''' Sets Height on rows whose State is 'OK': 0 when the box is checked, -1 when unchecked.
    ''' `AnHMRong`, `InitScrollBar(0)` and `Draw` then rebuild the view. With no matching rows it
    ''' exits without redrawing.
    ''' </summary>
    Private Sub chkHienCV_Dung_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHienCV_Dung.CheckedChanged
        Try
            If _Data Is Nothing Then Exit Sub
            If _Data.Rows.Count = 0 Then Exit Sub
            Dim DR() As DataRow = _Data.Select("State='OK'", "RowIndex")
            If DR Is Nothing Then Exit Sub
            If DR.Length = 0 Then Exit Sub
            For I As Integer = 0 To DR.Length - 1
                DR(I).Item("Height") = IIf(chkHienCV_Dung.Checked, 0, -1)
            Next
            DR = Nothing
            AnHMRong()
            InitScrollBar(0)
            Draw()
        Catch ex As Exception
            Call EEr.EEr.Report(ex, "chkHienCV_Dung_CheckedChanged", "")
        End Try
    End Sub

    ''' <summary>
    ''' Same as the 'OK' handler, but for rows that `ThamTraKhoiLuong` marked 'Error'.
    ''' </summary>
    Private Sub chkHienCV_Sai_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHienCV_Sai.CheckedChanged
        Try
            If _Data Is Nothing Then Exit Sub
            If _Data.Rows.Count = 0 Then Exit Sub
            Dim DR() As DataRow = _Data.Select("State='Error'", "RowIndex")
            If DR Is Nothing Then Exit Sub
            If DR.Length = 0 Then Exit Sub
            For I As Integer = 0 To DR.Length - 1
                DR(I).Item("Height") = IIf(chkHienCV_Sai.Checked, 0, -1)
            Next
            DR = Nothing
            AnHMRong()
            InitScrollBar(0)
            Draw()
        Catch ex As Exception
            Call EEr.EEr.Report(ex, "chkHienCV_Sai_CheckedChanged", "")
        End Try
    End Sub

    ''' <summary>
    ''' Same as the 'OK' handler, but for rows whose State is 'Warnning'.
    ''' </summary>
    Private Sub chkHienCV_ChuaTD_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHienCV_ChuaTD.CheckedChanged
        Try
            If _Data Is Nothing Then Exit Sub
            If _Data.Rows.Count = 0 Then Exit Sub
            Dim DR() As DataRow = _Data.Select("State='Warnning'", "RowIndex")
            If DR Is Nothing Then Exit Sub
            If DR.Length = 0 Then Exit Sub
            For I As Integer = 0 To DR.Length - 1
                DR(I).Item("Height") = IIf(chkHienCV_ChuaTD.Checked, 0, -1)
            Next
            DR = Nothing
            AnHMRong()
            InitScrollBar(0)
            Draw()
        Catch ex As Exception
            Call EEr.EEr.Report(ex, "chkHienCV_ChuaTD_CheckedChanged", "")
        End Try
    End Sub

    ''' <summary>
    ''' Moves the selection and the top-left of the view to `StartDataRow` and `ColIndex_State`,
    ''' then draws once at the end.
    ''' </summary>
    Private Sub GotoCell_Home()
        Try
            RangeSelected.RowIndex = StartDataRow
            RangeSelected.ColumnIndex = ColIndex_State
            StartRow = StartDataRow
            StartColumn = ColIndex_State
            ' Assigning Value can raise ValueChanged, so the lock flag is held only for the
            ' assignment. `StartRow` has already been set.
            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = 0
            Lock_VScrollBar1_ValueChanged = False
            HScrollBar1.Value = 0
            Lock_HScrollBar1_ValueChanged = False
            Draw()
        Catch ex As Exception
            Call EEr.EEr.Report(ex, "GridTHM.GotoCell_Home", "")
        End Try
    End Sub

    Private Sub GotoCell_End()
        Try
            ' `VScrollMap` maps scroll positions to row indexes. For example, with 40 entries the
            ' selection goes to row `VScrollMap(39)`, the top row is `VScrollMap(37)` and the bar
            ' is set to 37. With fewer than three entries the index goes negative and the Catch
            ' reports it.
            RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1)
            RangeSelected.ColumnIndex = LastVisibleColumn
            StartRow = SheetView.VScrollMap(SheetView.VScrollMapLength - 3)
            StartColumn = SheetView.HScrollMap(SheetView.HScrollMapLength - 3)
            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = SheetView.VScrollMapLength - 3
            Lock_VScrollBar1_ValueChanged = False
            Lock_HScrollBar1_ValueChanged = True
            ' `HScrollMapIndexes` maps a column index back to its horizontal scroll position.
            HScrollBar1.Value = SheetView.HScrollMapIndexes(StartColumn)
            Lock_HScrollBar1_ValueChanged = False
            Draw()
        Catch ex As Exception
            Call EEr.EEr.Report(ex, "GridTHM.GotoCell_End", "")
        End Try
    End Sub

    ''' <summary>
    ''' Only the row changes; the selected column and horizontal scroll stay as they are.
    ''' </summary>
    Private Sub GotoCell_FirstRow()
        Try
            RangeSelected.RowIndex = StartDataRow
            StartRow = StartDataRow
            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = 0
            Lock_VScrollBar1_ValueChanged = False
            Draw()
        Catch ex As Exception
            Call EEr.EEr.Report(ex, "GridTHM.GotoCell_FirstRow", "")
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same last-three-entries positioning as `GotoCell_End`, but vertically only.
    ''' </summary>
    Private Sub GotoCell_LastRow()
        Try
            RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1)
            StartRow = SheetView.VScrollMap(SheetView.VScrollMapLength - 3)
            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = SheetView.VScrollMapLength - 3
            Lock_VScrollBar1_ValueChanged = False
            Draw()
        Catch ex As Exception
            Call EEr.EEr.Report(ex, "GridTHM.GotoCell_LastRow", "")
        End Try
    End Sub

    ''' <summary>
    ''' Skips columns with a width of 0. If every column to the left has width 0, the column stays
    ''' unchanged, though the rectangle is still recomputed.
    ''' </summary>
    Private Sub GotoCell_Left()
        Try
            If RangeSelected Is Nothing Then Exit Sub
            If RangeSelected.ColumnIndex = 0 Then Exit Sub
            For I As Integer = RangeSelected.ColumnIndex - 1 To 0 Step -1
                If ColWidths(I) > 0 Then
                    RangeSelected.ColumnIndex = I
                    Exit For
                End If
            Next
            RangeSelected.Rectangle = GetRectangle(RangeSelected)
            Draw()
        Catch ex As Exception
            Call EEr.EEr.Report(ex, "GridTHM.GotoCell_Left", "")
        End Try
    End Sub

    Private Sub GotoCell_Right()
        Try
            If RangeSelected Is Nothing Then Exit Sub
            ' `ColIndex_HSM` is the rightmost column reachable with the arrow keys.
            If RangeSelected.ColumnIndex = ColIndex_HSM Then Exit Sub
            For I As Integer = RangeSelected.ColumnIndex + 1 To ColIndex_HSM
                If ColWidths(I) > 0 Then
                    RangeSelected.ColumnIndex = I
                    Exit For
                End If
            Next
            RangeSelected.Rectangle = GetRectangle(RangeSelected)
            Draw()
        Catch ex As Exception
            Call EEr.EEr.Report(ex, "GridTHM.GotoCell_Right", "")
        End Try
    End Sub

    Private Sub GotoCell_Up()
        Try
            If RangeSelected Is Nothing Then Exit Sub
            ' Moves one row at a time down to row 0 without checking Height. The selection
            ' rectangle is recomputed with `GetRectangle` before drawing.
            If RangeSelected.RowIndex = 0 Then Exit Sub
            RangeSelected.RowIndex -= 1
            RangeSelected.Rectangle = GetRectangle(RangeSelected)
            Draw()
        Catch ex As Exception
            Call EEr.EEr.Report(ex, "GridTHM.GotoCell_Up", "")
        End Try
    End Sub

    Private Sub GotoCell_Down()
        Try
            If RangeSelected Is Nothing Then Exit Sub
            ' Stops at `LastRowIndex`. Like Up, it moves exactly one row.
            If RangeSelected.RowIndex = LastRowIndex Then Exit Sub
            RangeSelected.RowIndex += 1
            RangeSelected.Rectangle = GetRectangle(RangeSelected)
            Draw()
        Catch ex As Exception
            Call EEr.EEr.Report(ex, "GridTHM.GotoCell_Down", "")
        End Try
    End Sub

    Private Sub GotoCell_FirstColumn()
        Try
            ' The first horizontal scroll entry gives both the view's start column and the
            ' selected column.
            StartColumn = SheetView.HScrollMap(0)
            RangeSelected.ColumnIndex = StartColumn
            Lock_HScrollBar1_ValueChanged = True
            HScrollBar1.Value = 0
            Lock_HScrollBar1_ValueChanged = False
            Draw()
        Catch ex As Exception
            Call EEr.EEr.Report(ex, "GridTHM.GotoCell_FirstColumn", "")
        End Try
    End Sub

    Private Sub GotoCell_LastColumn()
        Try
            ' The view starts at the third-from-last horizontal entry, and the selection goes to
            ' the last one.
            StartColumn = SheetView.HScrollMap(SheetView.HScrollMapLength - 3)
            RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapLength - 1)
            Lock_HScrollBar1_ValueChanged = True
            HScrollBar1.Value = SheetView.HScrollMapIndexes(StartColumn)
            Lock_HScrollBar1_ValueChanged = False
            Draw()
        Catch ex As Exception
            Call EEr.EEr.Report(ex, "GridTHM.GotoCell_LastColumn", "")
        End Try
    End Sub

    ''' <summary>
    ''' Every case that handles a key exits the Sub. Keys that fall out of the Select reach the
    ''' type-to-edit block at the end.
    ''' </summary>
    Private Sub txt_Focus_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt_Focus.KeyDown
        Try
            Select Case e.KeyCode
                Case Keys.Enter
                    e.SuppressKeyPress = True
                    ' Enter commits an open edit, then moves down one row.
                    If _IsEditing Then EndEdit(False, True)
                    Call GotoCell_Down()
                    Exit Sub
                Case Keys.Down
                    e.SuppressKeyPress = True
                    If _IsEditing Then EndEdit(False, True)
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        Call GotoCell_LastRow()
                    Else
                        Call GotoCell_Down()
                    End If
                    Exit Sub
                Case Keys.Up
                    e.SuppressKeyPress = True
                    If _IsEditing Then EndEdit(False, True)
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        Call GotoCell_FirstRow()
                    Else
                        Call GotoCell_Up()
                    End If
                    Exit Sub
                Case Keys.Left
                    ' During an edit opened with F2, Left and Right are left to the text box.
                    ' Otherwise any edit is ended and the selection moves, or jumps to the first
                    ' or last column with Ctrl.
                    If _IsEditing And EditOnF2 Then Exit Sub
                    e.SuppressKeyPress = True
                    EndEdit(False, False)
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        Call GotoCell_FirstColumn()
                    Else
                        Call GotoCell_Left()
                    End If
                    Exit Sub
                Case Keys.Right
                    If _IsEditing And EditOnF2 Then Exit Sub
                    e.SuppressKeyPress = True
                    EndEdit(False, False)
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        Call GotoCell_LastColumn()
                    Else
                        Call GotoCell_Right()
                    End If
                    Exit Sub
                Case Keys.PageDown
                    If _IsEditing Then
                        Exit Sub
                    Else
                        ' `SheetView(row)` gives the row's scroll position. For example, position
                        ' 10 with `ViewDataRowCount` 25 and 30 map entries gives `Min(35, 29)` =
                        ' 29.
                        Dim I As Integer = Math.Min(SheetView(RangeSelected.RowIndex) + ViewDataRowCount, SheetView.VScrollMapLength - 1)
                        RangeSelected.RowIndex = SheetView.VScrollMap(I)
                        ' When the bar is already at that position, assigning it raises no
                        ' ValueChanged, so `Draw` is called directly. Otherwise the assignment's
                        ' ValueChanged is left to refresh the view.
                        If VScrollBar1.Value = I Then
                            Draw()
                        Else
                            VScrollBar1.Value = I
                        End If
                    End If
                    Exit Sub
                Case Keys.PageUp
                    If _IsEditing Then
                        Exit Sub
                    Else
                        ' Clamped at position 0, mirroring the PageDown clamp.
                        Dim I As Integer = Math.Max(SheetView(RangeSelected.RowIndex) - ViewDataRowCount, 0)
                        RangeSelected.RowIndex = SheetView.VScrollMap(I)
                        If VScrollBar1.Value = I Then
                            Draw()
                        Else
                            VScrollBar1.Value = I
                        End If
                    End If
                    Exit Sub
                Case Keys.Home
                    If _IsEditing Then
                        Exit Sub
                    Else
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            Call GotoCell_Home()
                        Else
                            Call GotoCell_FirstColumn()
                        End If
                    End If
                    Exit Sub
                Case Keys.End
                    If _IsEditing Then
                        Exit Sub
                    Else
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            Call GotoCell_End()
                        Else
                            Call GotoCell_LastColumn()
                        End If
                    End If
                    Exit Sub
                Case Keys.Escape
                    If _IsEditing Then Call CancelEdit()
                    Exit Sub
                Case Keys.Delete
                    If _IsEditing Then Exit Sub
                    ClearSelection(True)
                    Draw()
                    Exit Sub
                Case Keys.F2
                    If Not _IsEditing Then
                        e.SuppressKeyPress = True
                        BeginEdit(True)
                    End If
                    Exit Sub
                Case Keys.F5
                    ' F5 is swallowed and does nothing else.
                    e.SuppressKeyPress = True
                    Exit Sub
                ' Without Ctrl, C, F, V, X, Y and Z fall out of the Select and can start an edit.
                ' While editing, C, V, X, Y and Z exit at once.
                Case Keys.C
                    If _IsEditing Then Exit Sub
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        Call Copy()
                        Exit Sub
                    End If
                Case Keys.F
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        e.SuppressKeyPress = True
                        ' Ctrl+F moves focus to the formula bar's search box and tints it
                        ' LightSalmon.
                        With Form1.UTienLuong1.UFormulaBar1.txt_Search
                            .BackColor = Color.LightSalmon
                            .Focus()
                            .SelectAll()
                        End With
                        Exit Sub
                    End If
                Case Keys.V
                    If _IsEditing Then Exit Sub
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        Call Paste()
                        Draw()
                        Exit Sub
                    End If
                Case Keys.X
                    If _IsEditing Then Exit Sub
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        Call ClearSelection(False)
                        Draw()
                        Exit Sub
                    End If
                Case Keys.Y
                    If _IsEditing Then Exit Sub
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        ' `Draw` runs only when `Redo` (or `Undo` below) returns True.
                        If Redo() Then Draw()
                        Exit Sub
                    End If
                Case Keys.Z
                    If _IsEditing Then Exit Sub
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If Undo() Then Draw()
                        Exit Sub
                    End If
                Case Keys.Add, Keys.Subtract
                    If _IsEditing Then Exit Sub
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        Select Case RangeSelected.ColumnIndex
                            Case ColIndex_KL
                                ' Ctrl + numpad +/- on the KL column changes `Round_KL` by one.
                                ' Going from 2 to 3 tightens the tolerance from 0.01 to 0.001. On
                                ' other columns the keys are consumed with no effect.
                                Round_KL += IIf(e.KeyCode = Keys.Add, 1, -1)
                                ' The old marks are cleared first, so the new check starts from
                                ' the restored single-line values.
                                Call ThamTra_Clear()
                                Call ThamTra()
                                Draw()
                        End Select
                        Exit Sub
                    End If
            End Select

            ' Any other key pressed while not editing, and without Ctrl or Alt, collapses the
            ' selection to one cell and starts an edit with `BeginEdit(False)`.
            If Not IsEditing Then
                If My.Computer.Keyboard.CtrlKeyDown Then Exit Sub
                If My.Computer.Keyboard.AltKeyDown Then Exit Sub
                RangeSelected.RowCount = 1
                RangeSelected.ColumnCount = 1
                RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)
                BeginEdit(False)
            End If
        Catch ex As Exception
            Call EEr.EEr.Report(ex, "GridGiaM.KeyDown", "")
        End Try
    End Sub

End Class
