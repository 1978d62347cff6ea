' Handles mouse and keyboard input for a grid painted onto the Pic_Main picture box. It covers
' range selection, column resizing by dragging a header border, and cell editing through
' txt_Focus, a text box that keeps focus to receive keystrokes. That box is moved over a cell
' while editing and parked off-screen otherwise. Mouse down fixes the anchor cell and either
' starts a column resize or selects a cell; mouse move extends the selection from that anchor or
' draws a resize guide line; mouse up applies the new width. The _IsEditing flag, set by BeginEdit
' and cleared by CancelEdit, decides whether Delete and the Ctrl shortcuts act on the grid or are
' left to the text box.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing

Imports MiraLio.cSheetView
Imports MiraLio.cDrawingModel
Imports BrameNix
Imports MiraLio
Imports MiraLio.WelroVan
Imports BrameNix.Converts
Imports System.Drawing.Text
Imports MiraLio.mFile
Imports E = RenreDex.Zendaria

Partial Public Class GridGiaNCQT
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Column of the grid's data rows holding a comma-separated list of row indexes into
    ''' AppMain.MyGD.TLData; Ctrl+Q walks that list.
    ''' </summary>
    Friend ColIndex_TLRowIndexes As Integer

    Private FrontX As Integer                       ' Current mouse x-position when resizing

    Private MouseDownColumn As Integer              ' Column number when resizing (mouse down)
    Private MouseDownColumnLeft As Integer          ' Left border of the column being resized

    ''' <summary>
    ''' Anchor cell of the selection, set on a plain mouse down; Shift+click and left-button drags
    ''' build the selected range from this cell to the cell under the pointer.
    ''' </summary>
    Friend StartSelectedCell As Range
    ''' <summary>
    ''' Point of the last plain mouse down; on mouse up its X is subtracted from the release X to
    ''' get how far a column border was dragged.
    ''' </summary>
    Private MouseDownPoint As Point

    ''' <summary>
    ''' Raised on mouse down before the selection is touched, except for a right-click inside the
    ''' current selection, which leaves everything as it is.
    ''' </summary>
    Event BeforeRangeSelectionChanged As BeforeRangeSelectionChangedEventHandler
    ''' <summary>
    ''' Carries a label (a cell address such as column letters plus a 1-based row, or a size such as
    ''' "3R x 2C"), the data row at the range's top row and the range's column index.
    ''' </summary>
    Event RangeSelectionChanged As RangeSelectionChangedEventHandler

    ''' <summary>
    ''' Holds "Resize Column" from a mouse down on a header border until the matching left-button
    ''' mouse up, and "" otherwise.
    ''' </summary>
    Dim MouseMode As String

    Private Sub Pic_Main_MouseDown(sender As Object, e As MouseEventArgs) Handles Pic_Main.MouseDown
        Try
            ' A right-click inside the current selection returns early so a context action can use
            ' the whole selection instead of collapsing it to one cell.
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim c As Range = GetRange(e.Location, False)
                If RangeSelected IsNot Nothing AndAlso RangeSelected.ContainsCell(c) Then
                    Return
                End If
            End If
            RaiseEvent BeforeRangeSelectionChanged()

            If _IsEditing Then
                Me.EndEdit()
            End If
            ' The old highlight is erased before RangeSelected is replaced, because afterwards
            ' nothing refers to the old rectangle.
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)

            ' With Shift held the anchor is kept, so the new selection runs from the earlier
            ' clicked cell to this one.
            If My.Computer.Keyboard.ShiftKeyDown Then
                RangeSelected = GetRange(StartSelectedCell, GetRange(e.Location, False))
            Else
                MouseDownPoint = e.Location
                StartSelectedCell = GetRange(e.Location, False)

                ' The header counts as a resize handle only when MouseMove has already set the
                ' size cursor, which it does when MouseInColumnRight finds a column border under
                ' the pointer.
                If e.Y < ColumnHeaderHeight AndAlso Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_VE_SIZEB Then
                    MouseMode = "Resize Column"
                    MouseDownColumn = MouseInColumnRight(e.Location)
                    MouseDownColumnLeft = Zendaria.WelroVan.GridFunctions.ColumnLeft(MouseDownColumn, ColWidths, RowHeaderWidth, StartColumn)
                    ' Exits before any highlight is drawn or event raised; the width change
                    ' happens in Pic_Main_MouseUp.
                    Exit Sub
                Else
                    RangeSelected = GetRange(e.Location, False)
                End If
            End If

            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
            ' Focus goes back to the hidden text box so the following keystrokes reach
            ' txt_Focus_KeyDown.
            Me.txt_Focus.Focus()
            SheetView.GetRowIndexFromY(e.Y, -1)
            ' The event passes DataRow(RangeSelected.RowIndex), so it is skipped when the data has
            ' no rows.
            If _Data.Rows.Count > 0 Then
                RaiseEvent RangeSelectionChanged(RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C", Me.DataRow(RangeSelected.RowIndex), RangeSelected.ColumnIndex)
            End If

        Catch ex As Exception
            mEEr.Report(ex, "Pic_Main_MouseDown", "", Nothing)
        End Try
    End Sub

    Private Sub Pic_Main_MouseMove(sender As Object, e As MouseEventArgs) Handles Pic_Main.MouseMove
        Me.OnMouseMove(e)
        Try

            If MouseMode = "Resize Column" AndAlso e.Button = Windows.Forms.MouseButtons.Left Then
                ' The guide line is drawn straight onto the control; Refresh repaints the picture
                ' box and wipes the previous line before the new one is drawn.
                Dim GraphicsR As Graphics = Pic_Main.CreateGraphics
                ' If this is not the first line remove the existing line
                If FrontX > 0 Then Pic_Main.Refresh()
                ' Only allow to drag from left to right
                If e.X > MouseDownColumnLeft Then
                    FrontX = e.X
                    GraphicsR.DrawLine(GridDotPen, e.X, 0, e.X, Pic_Main.Height - 1)
                End If
                GraphicsR.Dispose()
                Exit Sub
            End If

            ' In the header the pointer shows the size cursor over a column border and the down
            ' cursor elsewhere; no selection drag is handled there.
            If e.Y < ColumnHeaderHeight Then
                If MouseInColumnRight(e.Location) >= 0 Then
                    If Pic_Main.Cursor <> MiraLio.Skins.Cursors.mCursors.Cursor_VE_SIZEB Then Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_VE_SIZEB
                Else
                    If Pic_Main.Cursor <> MiraLio.Skins.Cursors.mCursors.Cursor_Down Then Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_Down
                End If
                Exit Sub
            Else
                If Pic_Main.Cursor <> MiraLio.Skins.Cursors.mCursors.Cursor_Cross Then Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_Cross
            End If

            If e.Button = Windows.Forms.MouseButtons.Left Then
                ' Builds the range between the anchor and the cell under the pointer.
                Dim c As Range = GetRange(StartSelectedCell, GetRange(e.Location, True))
                ' One row plus one column totals 2, meaning a single cell, so an address label
                ' such as ABCHex(2) & "7" is sent instead of a size. Rows up to index 4 raise no
                ' event.
                If c.ColumnCount + c.RowCount = 2 Then
                    If RowCount > 0 AndAlso c.RowIndex > 4 Then RaiseEvent RangeSelectionChanged(ABCHex(c.ColumnIndex) & (c.RowIndex + 1), Me.DataRow(c.RowIndex), c.ColumnIndex)
                Else
                    If RowCount > 0 AndAlso c.RowIndex > 4 Then RaiseEvent RangeSelectionChanged(c.RowCount & "R x " & c.ColumnCount & "C", Me.DataRow(c.RowIndex), c.ColumnIndex)
                End If
                If RangeSelected IsNot Nothing AndAlso ((c.RowIndex <> RangeSelected.RowIndex) Or (c.RowCount <> RangeSelected.RowCount) Or (c.ColumnIndex <> RangeSelected.ColumnIndex) Or (c.ColumnCount <> RangeSelected.ColumnCount)) Then
                    ' For a range starting between row 5 and StartRow - 1 the range is stored
                    ' without the erase-and-draw pair; other ranges get the old highlight removed
                    ' and the new one drawn before the full Refresh.
                    If c.RowIndex > 4 And c.RowIndex < StartRow Then
                        RangeSelected = c
                    Else
                        SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                        RangeSelected = c
                        SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)

                    End If
                    Pic_Main.Refresh()

                End If
            End If

        Catch ex As Exception
            mEEr.Report(ex, "GridGiaNC.Pic_Main_MouseMove", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Finishes a column resize and reports the final selection when the left button is released.
    ''' </summary>
    Private Sub Pic_Main_MouseUp(sender As Object, e As MouseEventArgs) Handles Pic_Main.MouseUp
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                If MouseMode = "Resize Column" Then
                    ' The new width is the column's current width plus the horizontal drag
                    ' distance. For example, width 80 pressed at x=300 and released at x=340 gives
                    ' 120.
                    Dim w As Integer = Me(MouseDownColumn) + e.X - MouseDownPoint.X   'new column width
                    ' A drag far enough to the left gives a small or negative width, such as 80 +
                    ' 200 - 300 = -20, so 10 px is the floor.
                    If w <= 10 Then w = 10 'minimum width
                    ColWidths(MouseDownColumn) = w
                    ' After the width is stored, the sheet layout and header ranges are rebuilt
                    ' before Draw so hit-testing matches the new column positions.
                    SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
                    InitHeaderRanges()
                    Draw()

                    MouseMode = ""
                End If
                ' Reports the selected cell's address after a plain click or drag, except for
                ' ranges starting at row 4 or above.
                If My.Computer.Keyboard.ShiftKeyDown = False AndAlso RowCount > 0 AndAlso RangeSelected.RowIndex > 4 Then RaiseEvent RangeSelectionChanged(ABCHex(RangeSelected.ColumnIndex) & (RangeSelected.RowIndex + 1), Me.DataRow(RangeSelected.RowIndex), RangeSelected.ColumnIndex)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaNC.Pic_Main_MouseUp", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Keystrokes reach the grid through txt_Focus, which holds focus both while editing and while
    ''' idle.
    ''' </summary>
    Private Sub txt_Focus_KeyDown(sender As Object, e As KeyEventArgs) Handles txt_Focus.KeyDown
        Try
            Dim Changed As Boolean = False
            Select Case e.KeyCode
                ' Navigation keys commit any edit, then erase the highlight, move the selection
                ' and draw it at its new place, in that order.
                Case Keys.Enter, Keys.Down
                    e.SuppressKeyPress = True
                    Me.EndEdit()
                    SheetView.DrawRangeSelected(Me.Pic_Main, gr, RangeSelected, StartRow, False, True)
                    MoveSelection(AppMain.DirectionEnum.Down)
                    SheetView.DrawRangeSelected(Me.Pic_Main, gr, RangeSelected, StartRow, True, True)
                    Exit Sub

                Case Keys.Up
                    e.SuppressKeyPress = True
                    Me.EndEdit()
                    SheetView.DrawRangeSelected(Me.Pic_Main, gr, RangeSelected, StartRow, False, True)
                    MoveSelection(AppMain.DirectionEnum.Up)
                    SheetView.DrawRangeSelected(Me.Pic_Main, gr, RangeSelected, StartRow, True, True)
                    Exit Sub

                Case Keys.Left
                    e.SuppressKeyPress = True
                    Me.EndEdit()
                    SheetView.DrawRangeSelected(Me.Pic_Main, gr, RangeSelected, StartRow, False, True)
                    MoveSelection(AppMain.DirectionEnum.Left)
                    SheetView.DrawRangeSelected(Me.Pic_Main, gr, RangeSelected, StartRow, True, True)
                    Exit Sub

                Case Keys.Right
                    e.SuppressKeyPress = True
                    Me.EndEdit()
                    SheetView.DrawRangeSelected(Me.Pic_Main, gr, RangeSelected, StartRow, False, True)
                    MoveSelection(AppMain.DirectionEnum.Right)
                    SheetView.DrawRangeSelected(Me.Pic_Main, gr, RangeSelected, StartRow, True, True)
                    Exit Sub

                Case Keys.F2
                    e.SuppressKeyPress = True
                    ' F2 edits the cell keeping its current value, with the caret at the end.
                    BeginEdit(False)
                    Exit Sub

                Case Keys.F5
                    Me.RefreshMe()
                    Exit Sub

                Case Keys.Escape
                    e.SuppressKeyPress = True
                    CancelEdit()
                    Exit Sub

                ' While editing, Delete is left to the text box; otherwise it clears the selected
                ' cells and redraws.
                Case Keys.Delete
                    If _IsEditing Then Exit Sub
                    e.SuppressKeyPress = True
                    ClearSelection(True)
                    RefreshMe()
                    Exit Sub

                ' Insert and F8 are swallowed so they neither type into the box nor start an edit.
                Case Keys.Insert
                    e.SuppressKeyPress = True
                    Exit Sub

                Case Keys.F8
                    e.SuppressKeyPress = True
                    Exit Sub

                ' X, C, V, Z and Y without Ctrl leave the Select and fall through to the
                ' type-to-edit code at the end.
                Case Keys.X
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        Cut()
                        RefreshMe()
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
                        Paste()
                        RefreshMe()
                        Exit Sub
                    End If

                Case Keys.Z
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        If Undo(True) Then RefreshMe()
                        Exit Sub
                    End If

                Case Keys.Y
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        If Redo(True) Then RefreshMe()
                        Exit Sub
                    End If


                ' Ctrl+Q switches the selected row's MSVT code between a plain form and a
                ' Q-prefixed group form inside every linked TLData row.
                Case Keys.Q
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        Changed = False
                        Dim Drow As DataRow = DataRow(RangeSelected.RowIndex)
                        If Drow Is Nothing Then Exit Sub
                        ' The code is trimmed and upper-cased first so the prefix test does not
                        ' depend on case or spaces.
                        Dim MSVT As String = ToStr(MiraLio.Converts.GetCellValue(Drow, ColIndex_MSVT, "", False), "").Trim.ToUpper
                        Dim Nhom As String
                        ' "QN12" turns into "N12" by dropping the leading character, and "N12"
                        ' turns into "QN12", so two presses restore the code.
                        If MSVT.StartsWith("QN") Then
                            Nhom = MSVT.Substring(1)
                        Else
                            Nhom = "Q" & MSVT
                        End If
                        ' An empty list means no linked rows, so nothing is changed.
                        Dim sTLRowIndexes As String = ToStr(Drow(ColIndex_TLRowIndexes), "")
                        If sTLRowIndexes = "" Then Exit Sub
                        Dim TLRowIndexes As String() = Split(sTLRowIndexes, ",")
                        Dim TLRowIndex As Integer
                        Dim TLDRow As DataRow
                        Dim HP As Zendaria.EtaData.cHPCV
                        With AppMain.MyGD.TLData
                            For idx As Integer = 0 To TLRowIndexes.Length - 1
                                ' Each entry is converted to a number; entries that are not
                                ' numeric or are 0 or below are skipped.
                                TLRowIndex = ToDbl(TLRowIndexes(idx), 0)
                                If TLRowIndex > 0 Then
                                    TLDRow = .DataRow(TLRowIndex)
                                    If TLDRow IsNot Nothing Then
                                        ' Column 31 of the linked row is parsed with cHPCV and
                                        ' written back through ToStrX only when ThayMSVT reports
                                        ' at least one replacement.
                                        HP = New Zendaria.EtaData.cHPCV(TLDRow(31))
                                        If HP.ThayMSVT(MSVT, Nhom) > 0 Then
                                            TLDRow(31) = HP.ToStrX
                                            Changed = True
                                        End If
                                    End If
                                End If
                            Next
                        End With


                        ' Cached data is cleared and the grid refilled only if at least one linked
                        ' row was changed.
                        If Changed = False Then Exit Sub

                        ' Lam moi
                        AppMain.MyGD.CTVT = Nothing
                        FillAndDraw()
                        Exit Sub

                    End If

                ' Ctrl+[ passes the selected cell's formula, from GetMyGridCellFormula, to
                ' GotoGridCell; the key is consumed whether or not Ctrl is held.
                Case Keys.OemOpenBrackets
                    If My.Computer.Keyboard.CtrlKeyDown And _IsEditing = False Then
                        e.SuppressKeyPress = True
                        Dim DRow As DataRow = Me.DataRow(RangeSelected.RowIndex)
                        If DRow Is Nothing Then Exit Sub
                        Zendaria.WelroVan.GridFunctions.GotoGridCell(GetMyGridCellFormula(DRow, RangeSelected.ColumnIndex))
                    End If
                    Exit Sub

                ' Modifier keys pressed alone must not start an edit.
                Case Keys.ShiftKey, Keys.ControlKey, Keys.CapsLock, Keys.Shift, Keys.Control, Keys.Alt
                    Exit Sub
            End Select

            ' Any other key with neither Ctrl nor Alt held starts an edit on an emptied box. The
            ' key is not suppressed, so its character becomes the first one typed.
            If Not IsEditing Then
                If My.Computer.Keyboard.CtrlKeyDown Then
                ElseIf My.Computer.Keyboard.AltKeyDown Then
                Else
                    ' The selection collapses to its top-left cell and its rectangle is recomputed
                    ' so the text box covers that one cell.
                    RangeSelected.RowCount = 1
                    RangeSelected.ColumnCount = 1
                    RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)
                    BeginEdit(True)
                End If
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaNC.KeyDown", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Wheel scrolling only changes VScrollBar1.Value; the grid reacts through the scroll bar.
    ''' </summary>
    Private Sub txt_Focus_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txt_Focus.MouseWheel, Pic_Main.MouseWheel
        Dim v As Integer = Me.VScrollBar1.Value
        ' A standard wheel notch of 120 gives 120 \ 40 = 3 steps; scrolling up gives a positive
        ' Delta and a smaller value, and the result is clamped to 0..Maximum.
        v = v - e.Delta \ 40
        If v > Me.VScrollBar1.Maximum Then
            v = Me.VScrollBar1.Maximum
        ElseIf v < 0 Then
            v = 0
        End If
        Me.VScrollBar1.Value = v
    End Sub

    Public ReadOnly Property IsEditing As Boolean
        Get
            Return _IsEditing
        End Get
    End Property

    ''' <summary>
    ''' Decides whether a cell may be edited; BeginEdit refuses to open the editor when this returns
    ''' True.
    ''' </summary>
    Private Function IsReadOnlyCell(RowIndex As Integer, ColumnIndex As Integer) As Boolean
        Try
            ' Rows above StartRow are never locked here; BeginEdit handles them through its
            ' header-range branches.
            If RowIndex < StartRow Then Return False
            If ColumnIndex <= 2 Then Return True
            If ColumnIndex = ColIndex_GiaTBxHS Then Return True
            ' GiaHT is editable only when the price method is NhapTay or when the row's Nhom
            ' column equals "NCQ".
            If ColumnIndex = ColIndex_GiaHT AndAlso AppMain.MyGD.NC_CachTinhGiaNC <> mEnums.CachTinhGiaNCEnum.NhapTay Then
                If ToStr(DataRow(RowIndex)("Nhom"), "") = "NCQ" Then Return False
                Return True
            End If
            Return False
        Catch ex As Exception
            ' If the check fails with an exception, the cell is treated as editable.
            mEEr.Report(ex, "IsReadOnlyCell", "", Nothing)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Places txt_Focus over the selected cell, loads its text and sets _IsEditing. With
    ''' EmptyCellValue True the text is not loaded, so typing replaces the value.
    ''' </summary>
    Private Function BeginEdit(Optional EmptyCellValue As Boolean = False) As Boolean
        Try
            If RangeSelected Is Nothing Then Return False
            If RangeSelected.RowIndex < 0 Then Return False
            If RangeSelected.ColumnIndex < 0 Then Return False
            If RangeSelected.Lock Then Return False
            ' A locked GiaHT cell in TinhTrucTiep mode switches the editor's tab to index 2
            ' instead of opening an edit box.
            If IsReadOnlyCell(RangeSelected.RowIndex, RangeSelected.ColumnIndex) Then
                If RangeSelected IsNot Nothing AndAlso
                    RangeSelected.ColumnCount = 1 AndAlso
                    RangeSelected.ColumnIndex = ColIndex_GiaHT AndAlso
                    RangeSelected.RowIndex >= 4 AndAlso
                    AppMain.MyGD.NC_CachTinhGiaNC = mEnums.CachTinhGiaNCEnum.TinhTrucTiep Then
                    AppMain.MyHMEditor.UNhanCong1.Tab_Main.SelectedIndex = 2
                End If
                Return False
            End If

            With txt_Focus
                ' Column 12 is edited in blue text, all other columns in black.
                If RangeSelected.ColumnIndex = 12 Then
                    .ForeColor = Color.Blue
                Else
                    .ForeColor = Color.Black
                End If
                .CharacterCasing = CharacterCasing.Normal
                .Left = RangeSelected.Left + 1
                .Top = RangeSelected.Top + 1
                .BackColor = RangeSelected.BackColor

                ' The title, note and billing-unit header cells swap RangeSelected for the stored
                ' header range, so the box takes that range's font, alignment and size.
                If RangeSelected.RowIndex = rTieuDeBang.RowIndex Then
                    If RangeSelected.ColumnIndex = rTieuDeBang.ColumnIndex Then
                        RangeSelected = Me.rTieuDeBang
                        .Font = RangeSelected.Font
                        .TextAlign = RangeSelected.HorizontalAlignment
                        If EmptyCellValue = False Then
                            .Text = RangeSelected.Value
                        End If
                        ' The title is typed in upper case.
                        .CharacterCasing = CharacterCasing.Upper
                    End If
                ElseIf RangeSelected.RowIndex = rGhiChu.RowIndex Then
                    If RangeSelected.ColumnIndex = rGhiChu.ColumnIndex Then
                        RangeSelected = Me.rGhiChu
                        .Font = RangeSelected.Font
                        .TextAlign = RangeSelected.HorizontalAlignment
                        If EmptyCellValue = False Then
                            .Text = RangeSelected.Value
                        End If
                    End If

                ElseIf RangeSelected.RowIndex = rDVTinhTien.RowIndex Then
                    If RangeSelected.ColumnIndex = rDVTinhTien.ColumnIndex Then
                        RangeSelected = rDVTinhTien
                        .Font = RangeSelected.Font
                        .TextAlign = RangeSelected.HorizontalAlignment
                        If EmptyCellValue = False Then
                            .Text = RangeSelected.Value
                        End If
                    End If
                ElseIf RangeSelected.RowIndex = 3 Then
                    ' Row 3 is not editable; the box is parked off-screen to the left and no edit
                    ' starts.
                    .Left = -.Width - 3
                    Return False
                Else
                    .Font = mFonts.CellFont
                    If RangeSelected.Description = "Group" Then
                        'Title
                        Dim DRow As DataRow = Me.DataRow(RangeSelected.RowIndex)
                        Dim Level As Integer = CInt(DRow.Item(1))
                        .TextAlign = HorizontalAlignment.Left
                        .Text = DRow.Item(3)
                        ' Group rows are indented by their level from column 1. Level 2 gives 7 +
                        ' 18 + 9 + 4 = 38 px past the State column, and the box shrinks by the
                        ' same amount.
                        Dim SpaceBefor As Integer = 7 + Level * 9 + 9 + 4
                        .Left = RowHeaderWidth + Me(ColIndex_State) + SpaceBefor
                        .Width = RangeSelected.Width - SpaceBefor
                        .Height = RangeSelected.Height - 1

                        If .Text <> "" Then
                            .SelectionStart = .Text.Length
                            .SelectionLength = 0
                        End If
                        .Focus()
                        _IsEditing = True
                        ' Group rows return here with their own width, so the shared sizing below
                        ' does not undo the indent.
                        Return True
                    Else
                        If EmptyCellValue = False Then
                            ' The cell value is read as text from the data row at the selected row
                            ' and column.
                            Dim val As Object = ToStr(Me.DataRow(RangeSelected.RowIndex)(RangeSelected.ColumnIndex), "")
                            If val Is Nothing Then
                                val = ""
                            Else
                                Select Case RangeSelected.ColumnIndex
                                    Case ColIndex_State, ColIndex_MSVT, ColIndex_TenVT, ColIndex_DVTinh
                                        val = ToStr(val, "")
                                    Case ColIndex_GiaGoc, ColIndex_GiaTB, ColIndex_GiaHT
                                        ' Price columns show "." replaced by AppMain.Derchar, so
                                        ' the stored number appears with that separator.
                                        val = val.ToString.Replace(".", AppMain.Derchar)
                                    Case ColIndex_HSGiaTB
                                        val = val.ToString.Replace(".", AppMain.Derchar)
                                End Select
                            End If
                            .Text = val
                        End If
                    End If
                End If
                ' The box is one pixel smaller than the cell so the grid lines stay visible.
                .Width = RangeSelected.Width - 1
                .Height = RangeSelected.Height - 1

                If .Text <> "" Then
                    .SelectionStart = .Text.Length
                    .SelectionLength = 0
                End If
            End With
            _IsEditing = True
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaNC.BeginEdit", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Drops the typed text and parks the box off-screen without writing anything to the grid.
    ''' </summary>
    Private Function CancelEdit() As Boolean
        txt_Focus.Left = -txt_Focus.Width - 3
        _IsEditing = False
        txt_Focus.Text = ""
    End Function

    ''' <summary>
    ''' Turns edited text back into a cell value: text columns keep the string, column 1 becomes an
    ''' integer, and other columns become a number.
    ''' </summary>
    Private Function GetCellValueFromText(txt As String, ColumnIndex As Integer) As Object
        Select Case ColumnIndex
            Case ColIndex_State, ColIndex_MSVT, ColIndex_TenVT, ColIndex_DVTinh
                Return txt
            Case 1
                Return BrameNix.Converts.ToInt(txt, 0)
            Case Else
                ' An emptied numeric cell becomes 0 rather than a blank value.
                If txt = "" Then Return 0
                ' Dots are removed as thousands separators and the comma becomes the decimal
                ' point, so "1.234,5" becomes 1234.5; text that will not convert gives 0.
                Return BrameNix.Converts.ToDbl(txt.Replace(".", "").Replace(",", "."), 0)
        End Select
    End Function
End Class
