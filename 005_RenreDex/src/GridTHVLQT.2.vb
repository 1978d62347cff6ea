' Keyboard navigation and cell selection for a grid user control that is drawn on the picture box
' Pic_Main. MoveSelection finds the next cell by geometry: it calls GetRange with a pixel point
' two pixels past an edge of the current range, and it treats rows 0 to 4 as fixed header rows.
' The GotoCell routines instead step through SheetView's scroll maps. VScrollMap and HScrollMap
' turn a scroll position into a row or column index, and VScrollMapIndexes and HScrollMapIndexes
' turn an index back into a position. All of them share RangeSelected, StartRow, StartColumn, the
' two scrollbars and the scroll lock flags. txt_Focus_KeyDown sends each key to these routines and
' ignores navigation keys while a cell is being edited.
Imports MiraLio
Imports MiraLio.mFC
Imports MiraLio.WelroVan
Imports VBA = Microsoft.VisualBasic

Partial Public Class GridTHVLQT
    Inherits System.Windows.Forms.UserControl

#Region "   Biến Cục bộ"
    Private Round_THVL_KLVT As Byte

    ''' <summary>
    ''' Drawing surface passed with Pic_Main to every SheetView.DrawRangeSelected call here.
    ''' </summary>
    Private gr As Graphics
#Region "   Cột"
#End Region
#Region "   Các cell tiêu đề"
    ''' <summary>
    ''' Ranges for the column-title cells; MoveSelection moves the selection down from row 2 to
    ''' element 2 of this array.
    ''' </summary>
    Friend rTieuDeCot() As Range
#End Region
#Region "   Các biến lưu Scroll"
#End Region
#Region "   Range Selected"

#End Region
#End Region

#Region "   Controls"
#End Region

#Region "   Events"
    ''' <summary>
    ''' Raised at the start of MoveSelection unless the caller turns it off, before anything
    ''' changes, so it fires even when the move then fails and returns False.
    ''' </summary>
    Public Event BeforeRangeSelectionChanged As BeforeRangeSelectionChangedEventHandler
    ''' <summary>
    ''' Raised only when the data has rows and the new selection is below header row 4; it passes a
    ''' size text, the data row under the selection and the range.
    ''' </summary>
    Public Event RangeSelectionChanged As RangeSelectionChangedEventHandler
#End Region

    ''' <summary>
    ''' Moves RangeSelected one step in Direction and returns True, or False when the step is
    ''' blocked or an exception is caught. The next cell is found by probing GetRange at a point two
    ''' pixels beyond the current rectangle's edge, so hidden or merged cells are skipped by their
    ''' geometry. Header rows 1 to 3 jump straight to their stored title ranges. At the bottom or
    ''' top of the view, it scrolls one row and redraws before probing.
    ''' </summary>
    Private Function MoveSelection(Optional ByVal Direction As DirectionEnum = DirectionEnum.Auto, _
        Optional ByVal RaiseEventBeforeRangeSelectionChanged As Boolean = True) As Boolean
        Try
            If RaiseEventBeforeRangeSelectionChanged Then
                RaiseEvent BeforeRangeSelectionChanged()
            End If
            ' With nothing selected, the probe point is two pixels inside the left edge of column
            ' ColIndex_MSVT and two pixels below row 4, so it lands on the first row under the
            ' headers.
            If RangeSelected Is Nothing Then
                '   Chưa được chọn nào
                RangeSelected = GetRange(New Point(Me.SheetView.ColLeft(Me.ColIndex_MSVT, -1) + 2, Me.SheetView.RowBottom(4, -1) + 2), False)
            Else
                If RangeSelected.RowIndex < 0 Then
                    RangeSelected = GetRange(New Point(Me.SheetView.ColLeft(Me.ColIndex_MSVT, -1) + 2, Me.SheetView.RowBottom(4, -1) + 2), False)
                ElseIf RangeSelected.RowIndex = Me.RowHeights.Length - 1 + StartRow - 5 Then
                    Dim aRange As Range
                    Select Case Direction
                        Case DirectionEnum.Up
                            RangeSelected.RowIndex = -1
                            RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2), False)
                        Case DirectionEnum.Left
                            If RangeSelected.ColumnIndex = 0 Then
                                Return False
                            Else
                                RangeSelected = GetRange(New Point(RangeSelected.Left - 2, RangeSelected.Top + 2), False)
                            End If
                        Case DirectionEnum.Right
                            ' On this bottom row, column 23 is the right limit, and Right stops
                            ' there without probing.
                            If RangeSelected.ColumnIndex = 23 Then
                                Return False
                            Else
                                aRange = GetRange(New Point(RangeSelected.Right + 2, RangeSelected.Top + 2), False)
                                ' A zero-width result means nothing lies to the right, so the
                                ' selection stays where it is.
                                If aRange.Width <= 0 Then Return False
                                RangeSelected = aRange
                            End If
                        Case DirectionEnum.Down
                            ' This checks for the end of the data. With 10 data rows, scrolling
                            ' stops once RowIndex - 1 reaches 14; nothing moves, but the method
                            ' still returns True and raises the change event.
                            If RangeSelected.RowIndex - 1 >= MyGD.TLData.RowCount + 4 Then
                                '   Xống cuối cùng
                            Else
                                '   Scroll xuống 1 row
                                StartRow += 1
                                ' The lock keeps the scrollbar's ValueChanged handler from
                                ' scrolling again, since StartRow has already been advanced by
                                ' hand. The flag must be set before the assignment and cleared
                                ' after it.
                                Lock_VScrollBar1_ValueChanged = True
                                If VScrollBar1.Value < VScrollBar1.Maximum Then VScrollBar1.Value += 1
                                Lock_VScrollBar1_ValueChanged = False
                                Me.Draw()
                                ' After Draw has repainted the scrolled view, the old selection is
                                ' drawn with False. Its rectangle is then recomputed, because the
                                ' scroll shifted every row's position before the probe below it.
                                Me.SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                                RangeSelected.Rectangle = GetRectangle(RangeSelected)
                                aRange = getRange(New System.Drawing.Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2), False)
                                If aRange.Width <= 0 Then Return False
                                RangeSelected = aRange
                            End If
                    End Select
                Else
                    Dim aRange As Range
                    Select Case Direction
                        Case DirectionEnum.Left
                            Select Case RangeSelected.ColumnIndex
                                Case 0
                                    Return False
                                Case Else
                                    RangeSelected = GetRange(New Point(RangeSelected.Left - 2, RangeSelected.Top + 2), False)
                            End Select
                        Case DirectionEnum.Right
                            aRange = GetRange(New Point(RangeSelected.Right + 2, RangeSelected.Top + 2), False)
                            If aRange.Width <= 0 Then Return False
                            RangeSelected = aRange
                        Case DirectionEnum.Up
                            ' Rows 1 to 3 are the table title, the project name and the item name.
                            ' Moving up from them picks the stored range, because a pixel probe
                            ' could land on a merged header.
                            Select Case RangeSelected.RowIndex
                                Case 0
                                    Return False
                                Case 1
                                    RangeSelected = Me.rTieuDeBang
                                Case 2
                                    RangeSelected = Me.rTenCongTrinh
                                Case 3
                                    RangeSelected = Me.rTenHangMuc
                                Case Else
                                    If RangeSelected.RowIndex > 0 Then
                                        ' The selection sits on the top shown data row and the
                                        ' view is scrolled (StartRow above 5), so the view scrolls
                                        ' up one row first. Then it probes above the recomputed
                                        ' rectangle.
                                        If RangeSelected.RowIndex = StartRow And StartRow > 5 Then
                                            StartRow -= 1
                                            Lock_VScrollBar1_ValueChanged = True
                                            If Me.VScrollBar1.Value > 0 Then Me.VScrollBar1.Value -= 1
                                            Lock_VScrollBar1_ValueChanged = False
                                            Me.Draw()
                                            Me.SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                                            RangeSelected.Rectangle = GetRectangle(RangeSelected)
                                            aRange = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2), False)
                                            If aRange.Width <= 0 Then Return False
                                            RangeSelected = aRange

                                        Else
                                            RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2), False)
                                        End If
                                    Else
                                        RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2), False)
                                    End If
                            End Select
                        Case DirectionEnum.Down
                            ' Moving down mirrors Up through the header rows: row 0 goes to the
                            ' project name, row 1 to the item name, and row 2 to the third column
                            ' title.
                            Select Case RangeSelected.RowIndex
                                Case 0
                                    RangeSelected = Me.rTenCongTrinh
                                Case 1
                                    RangeSelected = Me.rTenHangMuc
                                Case 2
                                    RangeSelected = Me.rTieuDeCot(2)
                                Case 3, 4
                                    RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2), False)
                                ' This case is not a constant and is tested after "Case 3, 4", so
                                ' those rows never reach it. Its end-of-data limit here is
                                ' RowCount + 5.
                                Case Me.RowHeights.Length - 1
                                    If RangeSelected.RowIndex - 1 >= MyGD.TLData.RowCount + 5 Then
                                        '   Xống cuối cùng
                                    Else
                                        '   Scroll xuống 1 row
                                        StartRow += 1
                                        Lock_VScrollBar1_ValueChanged = True
                                        If VScrollBar1.Value < VScrollBar1.Maximum Then VScrollBar1.Value += 1
                                        Lock_VScrollBar1_ValueChanged = False
                                        Me.Draw()
                                        Me.SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                                        RangeSelected.Rectangle = GetRectangle(RangeSelected)
                                        aRange = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2), False)
                                        If aRange.Width <= 0 Then Return False
                                        RangeSelected = aRange
                                    End If
                                Case Else
                                    ' For rows whose Description is "Group", the probe point is
                                    ' moved right by Me(1) before it looks below.
                                    If RangeSelected.Description = "Group" Then
                                        RangeSelected = GetRange(New Point(RangeSelected.Left + Me(1) + 2, RangeSelected.Bottom + 2), False)
                                    Else
                                        RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2), False)
                                    End If
                            End Select
                    End Select
                End If
            End If
            '   Update SelectRow vào SoTheoDoi
            If MyGD.TLData.RowCount > 0 Then
                ' Header rows 0 to 4 are never reported. For a data row, a 3-row by 2-column
                ' selection sends the text "3R x 2C" with MyGD.TLData at the row index.
                If RangeSelected.RowIndex > 4 Then
                    TL_RangeSelected = RangeSelected
                    RaiseEvent RangeSelectionChanged(CType(RangeSelected.RowCount, String) & "R x " & CType(RangeSelected.ColumnCount, String) & "C", MyGD.TLData(RangeSelected.RowIndex), RangeSelected)
                End If
            End If
            Return True
        Catch ex As Exception
            ' Every failure is reported under the tag "GridTL.MoveSelection" and turned into a
            ' False result.
            BrameNix.mEEr.Report(ex, "GridTL.MoveSelection", "", Nothing)
            Return False
        End Try
    End Function
#Region "   GotoCell"
    ''' <summary>
    ''' Phím Ctrl + Home, chuyển focus ô đầu tiên
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GotoCell_Home()
        Try
            ' Resets the selection, StartRow and StartColumn together, then sets both scrollbars
            ' to 0 under their locks. This way the ValueChanged handlers do not scroll a second
            ' time, and InitHeaderRanges and Draw rebuild the view from the new origin.
            RangeSelected.RowIndex = StartDataRow
            RangeSelected.ColumnIndex = Me.ColIndex_State
            StartRow = StartDataRow
            StartColumn = Me.ColIndex_State
            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = 0
            Lock_VScrollBar1_ValueChanged = False
            Lock_HScrollBar1_ValueChanged = True
            HScrollBar1.Value = 0
            Lock_HScrollBar1_ValueChanged = False
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHVL.GotoCell_Home", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Phím Ctrl + End, chuyển focus cell cuối cùng
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GotoCell_End()
        Try
            ' The last VScrollMap entry is the last row that can be shown. The view starts two
            ' positions before it, and the scrollbar value is that same map position. If the map
            ' has fewer than three entries, the negative index throws and the error is reported.
            RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1)
            RangeSelected.ColumnIndex = LastVisibleColumn
            StartRow = SheetView.VScrollMap(SheetView.VScrollMapLength - 3)
            StartColumn = SheetView.HScrollMap(SheetView.HScrollMapLength - 3)
            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = SheetView.VScrollMapLength - 3
            Lock_VScrollBar1_ValueChanged = False
            Lock_HScrollBar1_ValueChanged = True
            ' HScrollMapIndexes turns StartColumn back into its scroll position, so the horizontal
            ' scrollbar matches the column chosen as the new left edge.
            HScrollBar1.Value = SheetView.HScrollMapIndexes(StartColumn)
            Lock_HScrollBar1_ValueChanged = False
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHVL.GotoCell_End", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Phím Ctrl + Up, chuyển focus row dòng đầu tiên
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GotoCell_FirstRow()
        Try
            ' Only the vertical origin and scrollbar are reset. The selected column and horizontal
            ' scroll stay unchanged.
            RangeSelected.RowIndex = Me.StartDataRow
            StartRow = Me.StartDataRow
            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = 0
            Lock_VScrollBar1_ValueChanged = False
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHVL.GotoCell_FirstRow", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Phím Ctrl + Down, chuyển focus dòng cuối cùng
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GotoCell_LastRow()
        Try
            ' Uses the same last-row layout as GotoCell_End, leaving the columns as they are.
            RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1)
            StartRow = SheetView.VScrollMap(SheetView.VScrollMapLength - 3)
            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = SheetView.VScrollMapLength - 3
            Lock_VScrollBar1_ValueChanged = False
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHVL.GotoCell_LastRow", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Phím Left, xê dịch focus ô trước đó
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GotoCell_Left()
        Try
            ' Already on the first column in HScrollMap; there is nowhere to go.
            If RangeSelected.ColumnIndex = SheetView.HScrollMap(0) Then Exit Sub
            ' Steps one position back in HScrollMap rather than one column index back, so columns
            ' missing from the map are skipped.
            RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapIndexes(RangeSelected.ColumnIndex) - 1)
            ' When the selection passes the left edge of the view, StartColumn moves back one map
            ' position and the scrollbar goes down by one under the lock, so both stay in step.
            If RangeSelected.ColumnIndex < StartColumn Then
                StartColumn = SheetView.HScrollMap(SheetView.HScrollMapIndexes(StartColumn) - 1)
                Lock_HScrollBar1_ValueChanged = True
                HScrollBar1.Value -= 1
                Lock_HScrollBar1_ValueChanged = False
            End If
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHVL.GotoCell_Left", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Phím Right, xê dịch focus đến ô kế tiếp
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GotoCell_Right()
        Try
            ' On the last mapped column, only an unlocked scrollbar step is made, if there is
            ' room, so the ValueChanged handler can show any remaining width.
            If RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapLength - 1) Then
                If HScrollBar1.Value < HScrollBar1.Maximum Then
                    HScrollBar1.Value += 1
                End If
                Exit Sub
            End If
            RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapIndexes(RangeSelected.ColumnIndex) + 1)
            ' Crossing LastViewColumn scrolls one position under the lock and moves StartColumn
            ' forward by the same amount.
            If RangeSelected.ColumnIndex > LastViewColumn Then
                '   Nếu bằng cột được view
                Lock_HScrollBar1_ValueChanged = True
                HScrollBar1.Value += 1
                StartColumn = SheetView.HScrollMap(SheetView.HScrollMapIndexes(StartColumn) + 1)
                Lock_HScrollBar1_ValueChanged = False
            End If
            InitHeaderRanges()
            Draw()
            ' Checked again after Draw. If the new column is still past LastViewColumn, an
            ' unlocked scrollbar step lets the ValueChanged handler scroll further.
            If LastViewColumn < RangeSelected.ColumnIndex Then
                HScrollBar1.Value += 1
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHVL.GotoCell_Right", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Phím Up, xê dịch đến ô phía trên
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GotoCell_Up()
        Try
            ' Row 0 is the top row, so Up does nothing.
            If RangeSelected.RowIndex = 0 Then Exit Sub
            ' The current selection is drawn with False before the row changes; the new one is
            ' drawn with True below.
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
            ' Data rows move to the previous VScrollMap position, skipping rows not in the map.
            ' StartDataRow itself and header rows just step back one index into the headers.
            If RangeSelected.RowIndex > StartDataRow Then
                RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) - 1)
            ElseIf RangeSelected.RowIndex > 0 Then
                RangeSelected.RowIndex -= 1
            End If
            ' If the new row is above the view and the view is scrolled, the scrollbar is lowered
            ' without the lock so its ValueChanged handler does the scrolling and repainting.
            ' Otherwise only the highlight is redrawn.
            If RangeSelected.RowIndex < StartRow And StartRow > StartDataRow Then
                VScrollBar1.Value -= 1
            Else
                RangeSelected.Rectangle = GetRectangle(RangeSelected)
                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHVL.GotoCell_Up", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Phím Down, di chuyển xuống ô tiếp theo
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GotoCell_Down()
        Try
            '   End
            If RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1) Then
                ' On the last mapped row, Down only scrolls further if the scrollbar allows it,
                ' and the selection stays put.
                If VScrollBar1.Value < VScrollBar1.Maximum Then
                    VScrollBar1.Value += 1
                End If
                Exit Sub
            End If
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
            If RangeSelected.RowIndex < LastRowIndex Then
                RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) + 1)
            End If
            ' This finds the first map position below the view. With StartRow at position 10, 20
            ' shown rows and a 50-entry map, reaching VScrollMap(30) raises the scrollbar without
            ' the lock and leaves the repaint to the handler.
            If SheetView.VScrollMapIndexes(StartRow) + ViewDataRowCount < SheetView.VScrollMapLength Then
                If RangeSelected.RowIndex >= SheetView.VScrollMap(SheetView.VScrollMapIndexes(StartRow) + ViewDataRowCount) Then
                    '   Nếu bằng dòng được view
                    VScrollBar1.Value += 1
                    Exit Sub
                End If
            End If
            RangeSelected.Rectangle = GetRectangle(RangeSelected)
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHVL.GotoCell_Down", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Phím Ctrl + Left, chuyển focus ô đầu tiên
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GotoCell_FirstColumn()
        Try
            ' Puts the first mapped column at the left edge and selects it, resetting only the
            ' horizontal scroll.
            StartColumn = SheetView.HScrollMap(0)
            RangeSelected.ColumnIndex = Me.StartColumn
            Lock_HScrollBar1_ValueChanged = True
            HScrollBar1.Value = 0
            Lock_HScrollBar1_ValueChanged = False
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHVL.GotoCell_FirstColumn", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Phím Ctrl + Right, chuyển focus ô cuối cùng
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GotoCell_LastColumn()
        Try
            ' The left edge goes two map positions before the last column, and the last mapped
            ' column is selected. The scrollbar gets StartColumn's map position.
            StartColumn = SheetView.HScrollMap(SheetView.HScrollMapLength - 3)
            RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapLength - 1)
            Lock_HScrollBar1_ValueChanged = True
            HScrollBar1.Value = SheetView.HScrollMapIndexes(StartColumn)
            Lock_HScrollBar1_ValueChanged = False
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHVL.GotoCell_LastColumn", "", Nothing)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Key handler for txt_Focus, which holds keyboard focus for the grid and also serves as the
    ''' cell editor. While _IsEditing is set, navigation keys are ignored so they act on the text.
    ''' </summary>
    Private Sub txt_Focus_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt_Focus.KeyDown
        Try
            Select Case e.KeyCode
                ' Enter commits an edit in progress; otherwise it acts like the Down key.
                Case Keys.Enter
                    If _IsEditing Then
                        EndEdit()
                    Else
                        GotoCell_Down()
                    End If
                Case Keys.Escape
                    If _IsEditing Then
                        ' Escape cancels without EndEdit: the box moves just off the left edge,
                        ' the flag clears and the typed text is dropped.
                        txt_Focus.Left = -txt_Focus.Width - 3
                        _IsEditing = False
                        txt_Focus.Text = ""
                    End If
                Case Keys.F5
                    ' F5 refills the grid from the data, split by TachVLChinhPhu, and repaints.
                    FillData(TachVLChinhPhu)
                    Draw()
                Case Keys.Down
                    If _IsEditing Then Exit Sub
                    If My.Computer.Keyboard.CtrlKeyDown Then GotoCell_LastRow() Else GotoCell_Down()
                Case Keys.Up
                    If _IsEditing Then Exit Sub
                    If My.Computer.Keyboard.CtrlKeyDown Then GotoCell_FirstRow() Else GotoCell_Up()
                Case Keys.Left
                    If _IsEditing Then Exit Sub
                    If My.Computer.Keyboard.CtrlKeyDown Then GotoCell_FirstColumn() Else GotoCell_Left()
                Case Keys.Right
                    If _IsEditing Then Exit Sub
                    If My.Computer.Keyboard.CtrlKeyDown Then GotoCell_LastColumn() Else GotoCell_Right()
                Case Keys.PageDown
                    If _IsEditing Then Exit Sub
                    '   Xê dịch 1 page
                    Dim I As Integer = Math.Min(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) + ViewDataRowCount, SheetView.VScrollMapLength - 1)
                    RangeSelected.RowIndex = SheetView.VScrollMap(I)
                    ' Assigning the scrollbar the value it already has raises no ValueChanged
                    ' event, so Draw is called directly in that case.
                    If VScrollBar1.Value = I Then Draw() Else VScrollBar1.Value = I
                Case Keys.PageUp
                    If _IsEditing Then Exit Sub
                    '   Xê dịch 1 page
                    Dim I As Integer = Math.Max(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) - ViewDataRowCount, 0)
                    RangeSelected.RowIndex = SheetView.VScrollMap(I)
                    If VScrollBar1.Value = I Then Draw() Else VScrollBar1.Value = I
                Case Keys.Home
                    If _IsEditing Then Exit Sub
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_Home()
                    Else
                        GotoCell_FirstColumn()
                    End If
                Case Keys.End
                    If _IsEditing Then Exit Sub
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_End()
                    Else
                        GotoCell_LastColumn()
                    End If
                Case Keys.Add, Keys.Oemplus
                    If e.Control Then
                        If RangeSelected IsNot Nothing Then
                            If RangeSelected.ColumnIndex = ColIndex_KLVT Then
                                ' Ctrl and plus raise the stored rounding for the KLVT column by
                                ' one; a missing value counts as 4. The result is capped at 4, so
                                ' 2 becomes 3 and 4 stays 4. The data is then refilled, the
                                ' selection change is re-announced and the grid is redrawn.
                                Dim I As Integer = CInt(BrameNix.Converts.ToDbl(MyGD.getProperties.Item("Round_THVL_KLVT", CStr(4), False), 4) + 1)
                                If I > 4 Then I = 4
                                MyGD.getProperties.Item("Round_THVL_KLVT", "", True) = CStr(I)
                                Me.FillData(TachVLChinhPhu)
                                DoRangeSelectionChanged()
                                Draw()
                            End If
                        End If
                    End If
                Case Keys.Subtract, Keys.OemMinus
                    If e.Control Then
                        If RangeSelected IsNot Nothing Then
                            If RangeSelected.ColumnIndex = ColIndex_KLVT Then
                                ' Ctrl and minus first cap the stored value at 4, then lower it
                                ' with a floor of 0, so 0 stays 0 and 4 becomes 3.
                                Dim I As Integer = CInt(BrameNix.Converts.ToDbl(MyGD.getProperties.Item("Round_THVL_KLVT", CStr(4), False), 4))
                                If I > 4 Then I = 4
                                I -= 1
                                If I < 0 Then I = 0
                                MyGD.getProperties.Item("Round_THVL_KLVT", "", True) = CStr(I)
                                Me.FillData(TachVLChinhPhu)
                                DoRangeSelectionChanged()
                                Draw()
                            End If
                        End If
                    End If
                Case Keys.C
                    If e.Control Then
                        ' Suppressing the key press keeps the textbox from receiving the character
                        ' while the selection is copied from _Data.
                        e.SuppressKeyPress = True
                        Zendaria.WelroVan.GridFunctions.Copy(_Data, RangeSelected)
                    End If
                Case Keys.OemOpenBrackets
                    ' Ctrl+[ jumps to the grid cell given by the formula of the selected cell's
                    ' data row. It does nothing when the row has no DataRow.
                    If My.Computer.Keyboard.CtrlKeyDown And Not _IsEditing Then
                        e.SuppressKeyPress = True
                        Dim drv As DataRow = DataRow(RangeSelected.RowIndex)
                        If drv IsNot Nothing Then
                            Zendaria.WelroVan.GridFunctions.GotoGridCell(GetMyGridCellFormula(drv, RangeSelected.ColumnIndex))
                            drv = Nothing
                        End If
                    End If
            End Select
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHVL.txt_Focus_KeyDown", "", Nothing)
        End Try
    End Sub

#Region "   Handle Scroll"
#Region "   Scroll"

    ''' <summary>
    ''' Number of data rows shown at once. GotoCell_Down uses it to find the first row below the
    ''' view, and PageUp and PageDown use it as the page size.
    ''' </summary>
    Public Property ViewDataRowCount() As Integer
        Get
            Return _ViewDataRowCount
        End Get
        Set(ByVal Value As Integer)
            _ViewDataRowCount = Value
        End Set
    End Property
    Private _ViewDataRowCount As Integer
    ''' <summary>
    ''' Last column currently in view; GotoCell_Right scrolls when the selection passes it.
    ''' </summary>
    Friend LastViewColumn As Integer
    ''' <summary>
    ''' Column selected by Ctrl+End.
    ''' </summary>
    Friend LastVisibleColumn As Integer

#End Region
#End Region

#Region "   Edit Data"
    ''' <summary>
    ''' True while a cell is being edited in txt_Focus. Escape clears it, and while it is set, the
    ''' navigation keys are ignored.
    ''' </summary>
    Private _IsEditing As Boolean
#End Region
End Class
