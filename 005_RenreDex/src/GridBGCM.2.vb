' Keyboard navigation and cell selection for a grid user control that draws onto Pic_Main. The
' selection lives in RangeSelected, and the view's first row and column live in StartRow and
' StartColumn. Each scroll bar position is an index into SheetView.VScrollMap or HScrollMap, and
' VScrollMapIndexes or HScrollMapIndexes turn a row or column back into that index. Arrow keys in
' txt_Focus end any edit, erase the old highlight, call MoveSelection, then draw the highlight
' again. MoveSelection mostly finds the next cell by hit-testing a point 2 pixels past an edge of
' the current cell. Rows 0 to 4 are header rows with fixed ranges, and RangeSelectionChanged is
' raised only for rows above 4.
Imports MiraLio
Imports MiraLio.WelroVan
Partial Public Class GridBGCM
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Drawing surface passed to every SheetView.DrawRangeSelected call, both to erase a highlight
    ''' (False) and to draw one (True).
    ''' </summary>
    Private gr As Graphics
    ''' <summary>
    ''' First row that holds data. Home and FirstRow reset both the selection row and StartRow to
    ''' it, and GotoCell_Up steps through the scroll map only while above it.
    ''' </summary>
    Friend StartDataRow As Integer
    ''' <summary>
    ''' Its length fixes the last visible row. MoveSelection treats RowHeights.Length - 1 + StartRow
    ''' - 5 as that row. For example, 20 heights with StartRow 5 gives row 19, and StartRow 8 gives
    ''' row 22.
    ''' </summary>
    Friend RowHeights() As Integer


    Private SheetView As cSheetView
    ''' <summary>
    ''' Column indexes used as defaults: Home selects ColIndex_State, and a missing selection is
    ''' created in ColIndex_MSVT.
    ''' </summary>
    Friend ColIndex_State, ColIndex_MSVT As Integer

    '----------------------------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------------------------

    Private rTieuDeBang As Range
    ''' <summary>
    ''' Fixed header ranges that MoveSelection assigns directly when moving between rows 0 to 3,
    ''' instead of hit-testing.
    ''' </summary>
    Private rTenCongTrinh As Range
    Private rTenHangMuc As Range
    Private rTieuDeCot() As Range

    ''' <summary>
    ''' Builds pixel bounds from the left edge of the first column to the right edge of the last,
    ''' and from the top of the first row to the bottom of the last. For example, ColLeft 100 and
    ''' ColRight 260 give a width of 160. A missing or not-OK range returns Nothing, which for a
    ''' Rectangle structure is the empty rectangle.
    ''' </summary>
    Private Function GetRectangle(ByVal Range As Range) As Rectangle
        If Range Is Nothing Then Return Nothing
        If Not Range.RangeOK Then Return Nothing

        Dim Left As Integer = SheetView.ColLeft(Range.ColumnIndex, -1)
        Dim Right As Integer = SheetView.ColRight(Range.ColumnIndex + Range.ColumnCount - 1, -1)
        Dim Top As Integer = SheetView.RowTop(Range.RowIndex, -1)
        Dim Bottom As Integer = SheetView.RowBottom(Range.RowIndex + Range.RowCount - 1, -1)

        Return New Rectangle(Left, Top, Right - Left, Bottom - Top)
    End Function

    ''' <summary>
    ''' Selects a single cell and computes its bounds with SheetView.GetRectangle. Negative indexes
    ''' leave the selection unchanged, and any exception is swallowed.
    ''' </summary>
    Friend Sub GotoCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer, Optional ByVal ReDraw As Boolean = True)
        Try
            'Xác nhận
            If RowIndex < 0 Then Exit Sub
            If ColumnIndex < 0 Then Exit Sub

            RangeSelected = New Range(RowIndex, ColumnIndex, 1, 1)
            'Lấy vùng chữ nhật theo vùng dữ liệu
            RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)
            ' Callers that pass ReDraw False must redraw themselves; the new rectangle is already
            ' stored either way.
            If ReDraw Then
                'Vẽ lại
                Draw()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Event BeforeRangeSelectionChanged As BeforeRangeSelectionChangedEventHandler
    Public Event RangeSelectionChanged As RangeSelectionChangedEventHandler
    ''' <summary>
    ''' Moves the selection one step in Direction and returns False when no cell lies that way or an
    ''' exception occurs. It returns True otherwise, even when the cell did not change. Leaving
    ''' through Done raises RangeSelectionChanged; the early Return False paths skip it.
    ''' </summary>
    Private Function MoveSelection(Optional ByVal Direction As DirectionEnum = DirectionEnum.Auto, Optional ByVal RaiseEventBeforeRangeSelectionChanged As Boolean = True) As Boolean
        Try
            If RaiseEventBeforeRangeSelectionChanged Then
                ' Raised before any state changes, so handlers still see the old selection.
                RaiseEvent BeforeRangeSelectionChanged()
            End If

            ' Holds a hit-test result so that a result with width 0 or less can be rejected
            ' without replacing the selection.
            Dim rng As Range

            '----------------------

            If RangeSelected Is Nothing Then
                'Tạo Range mới
                RangeSelected = GetRange(New Point( _
                                            SheetView.ColLeft(ColIndex_MSVT, -1) + 2, _
                                            SheetView.RowBottom(4, -1) + 2), False)
            ElseIf Me.RangeSelected.RowIndex < 0 Then
                'Tạo Range mới
                RangeSelected = GetRange(New Point( _
                    SheetView.ColLeft(ColIndex_MSVT, -1) + 2, _
                    SheetView.RowBottom(4, -1) + 2), False)
            ElseIf Me.RangeSelected.RowIndex = RowHeights.Length - 1 + Me.StartRow - 5 Then
                'Dòng đã chọn là dòng cuối cùng trong: RowHeights
                Select Case Direction
                    ' Last visible row branch: the moves below work on the cell's pixel edges, and
                    ' Down may scroll the view by one row.
                    Case DirectionEnum.Up
                        ' The row index is cleared before the hit-test. The point still comes from
                        ' the current Left and Top, 2 pixels above the cell.
                        Me.RangeSelected.RowIndex = -1
                        RangeSelected = GetRange(New Point( _
                                                    Me.RangeSelected.Left + 2, _
                                                    Me.RangeSelected.Top - 2), False)
                        GoTo Done
                    Case DirectionEnum.Left
                        ' Column 0 has nothing to its left, so the move fails.
                        If Me.RangeSelected.ColumnIndex = 0 Then Return False
                        RangeSelected = GetRange(New Point( _
                                                    Me.RangeSelected.Left - 2, _
                                                    Me.RangeSelected.Top + 2), False)
                        GoTo Done
                    Case DirectionEnum.Right
                        ' Column 23 is treated as the last column here; a hit-test past it is not
                        ' tried.
                        If Me.RangeSelected.ColumnIndex = 23 Then Return False
                        rng = GetRange(New Point( _
                                       Me.RangeSelected.Right + 2, _
                                       Me.RangeSelected.Top + 2), False)
                        ' A non-positive width means the point hit no cell, so the selection stays
                        ' as it was.
                        If rng.Width <= 0 Then Return False
                        RangeSelected = rng
                        GoTo Done
                    Case DirectionEnum.Down
                        '1. Kiem tra
                        If Me.RangeSelected.RowIndex - 1 >= CurentHM.TLData.RowCount + 4 Then GoTo Done
                    Case Else
                        ' Any other direction on the last visible row does not move.
                        GoTo Done
                End Select

1:
                '2. Xu ly phim xuong
                StartRow += 1
                ' The lock is held only while this code changes the scroll bar value itself. The
                ' value is not raised past Maximum.
                Lock_VScrollBar1_ValueChanged = True
                If VScrollBar1.Value < VScrollBar1.Maximum Then
                    VScrollBar1.Value += 1
                End If
                Lock_VScrollBar1_ValueChanged = False

                ' Redraws after StartRow changes, removes the highlight at the old position, and
                ' recomputes the cell's bounds because the view has shifted.
                Me.Draw()
                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                RangeSelected.Rectangle = GetRectangle(RangeSelected)

                '3
                rng = GetRange(New Point( _
                Me.RangeSelected.Left + 2, _
                Me.RangeSelected.Bottom + 2), False)
                ' Hit-tests 2 pixels below the new bottom edge; a miss fails the move.
                If rng.Width <= 0 Then Return False
                RangeSelected = rng

                GoTo Done
            End If
            '----------------------

            Select Case Direction
                ' General case: any row that is not the last visible one.
                Case DirectionEnum.Left
                    Select Case Me.RangeSelected.ColumnIndex
                        Case 0
                            Return False
                        Case Else
                            RangeSelected = GetRange(New Point(Me.RangeSelected.Left - 2, Me.RangeSelected.Top + 2), False)

                    End Select
                    GoTo Done
                Case DirectionEnum.Right
                    rng = GetRange(New Point(Me.RangeSelected.Right + 2, Me.RangeSelected.Top + 2), False)
                    If rng.Width <= 0 Then Return False
                    RangeSelected = rng
                    GoTo Done
                Case DirectionEnum.Up

                    ' Rows 1 to 3 jump up to a fixed header range instead of hit-testing, and row
                    ' 0 cannot move up.
                    Select Case Me.RangeSelected.RowIndex
                        Case 0
                            Return False
                        Case 1
                            RangeSelected = rTieuDeBang
                            GoTo Done
                        Case 2
                            'Ten cong trinh
                            RangeSelected = rTenCongTrinh
                            GoTo Done
                        Case 3
                            'Dong nay luon xuat hien
                            RangeSelected = rTenHangMuc
                            GoTo Done
                        Case Is <= 0
                            RangeSelected = GetRange(New Point(Me.RangeSelected.Left + 2, Me.RangeSelected.Top - 2), False)
                        Case Else
                            ' When the selection is the first visible row and StartRow is above 5,
                            ' the view scrolls up one row before the hit-test. Otherwise it only
                            ' hit-tests 2 pixels above the top edge.
                            If Me.RangeSelected.RowIndex = Me.StartRow And Me.StartRow > 5 Then
                                Me.StartRow -= 1
                                Lock_VScrollBar1_ValueChanged = True
                                If VScrollBar1.Value > 0 Then
                                    VScrollBar1.Value -= 1
                                End If
                                Lock_VScrollBar1_ValueChanged = False
                                Me.Draw()
                                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                                RangeSelected.Rectangle = GetRectangle(RangeSelected)

                                rng = GetRange(New Point(Me.RangeSelected.Left + 2, Me.RangeSelected.Top - 2), False)
                                If rng.Width <= 0 Then Return False
                                RangeSelected = rng
                            Else
                                RangeSelected = GetRange(New Point(Me.RangeSelected.Left + 2, Me.RangeSelected.Top - 2), False)
                            End If

                    End Select

                    GoTo Done
                Case DirectionEnum.Down
                    ' Rows 0 to 2 step down to fixed header ranges, with row 2 going to
                    ' rTieuDeCot(2). Rows 3 and 4 hit-test below. Select Case takes the first
                    ' match, so the RowHeights.Length - 1 case applies only when that value is not
                    ' 0 to 4.
                    Select Case Me.RangeSelected.RowIndex
                        Case 0
                            RangeSelected = rTenCongTrinh
                        Case 1
                            RangeSelected = rTenHangMuc
                        Case 2
                            'Tiêu đề cột
                            RangeSelected = rTieuDeCot(2)
                        Case 3, 4
                            RangeSelected = GetRange(New Point(Me.RangeSelected.Left + 2, Me.RangeSelected.Bottom + 2), False)
                        Case Me.RowHeights.Length - 1
                            'Dòng cuối cùng
                            '5. Xét điều kiện đang ở dòng cuối cùng trong View
                            If Me.RangeSelected.RowIndex - 1 >= CurentHM.TLData.RowCount + 5 Then GoTo Done
                            GoTo 1
                        Case Else
                            'xet xem neu la dong binh luan thi
                            If RangeSelected.Description = "Group" Then
                                RangeSelected = GetRange(New Point(Me.RangeSelected.Left + Me(1) + 2, Me.RangeSelected.Bottom + 2), False)
                            Else
                                RangeSelected = GetRange(New Point(Me.RangeSelected.Left + 2, Me.RangeSelected.Bottom + 2), False)
                            End If
                    End Select
            End Select
Done:
            ' Only data rows (above 4) with data present are reported. The size text is built as
            ' rows and columns, so a single cell gives "1R x 1C", and the row passed comes from
            ' CurentHM.TLData.
            If CurentHM.TLData.RowCount > 0 AndAlso Me.RangeSelected.RowIndex > 4 Then
                TL_RangeSelected = Me.RangeSelected
                RaiseEvent RangeSelectionChanged(Me.RangeSelected.RowCount & "R x " & Me.RangeSelected.ColumnCount & "C", CurentHM.TLData(Me.RangeSelected.RowIndex), Me.RangeSelected)
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Resets the selection, StartRow and StartColumn to the first data cell in column
    ''' ColIndex_State and sets both scroll bars to 0, then rebuilds the headers and redraws. If
    ''' RangeSelected is Nothing, the exception is swallowed.
    ''' </summary>
    Private Sub GotoCell_Home()
        Try
            RangeSelected.RowIndex = StartDataRow
            RangeSelected.ColumnIndex = ColIndex_State
            StartRow = StartDataRow
            StartColumn = ColIndex_State
            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = 0
            Lock_VScrollBar1_ValueChanged = False
            Lock_HScrollBar1_ValueChanged = True
            HScrollBar1.Value = 0
            Lock_HScrollBar1_ValueChanged = False

            Me.InitHeaderRanges()

            Me.Draw()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Selects the last mapped row in LastVisibleColumn and scrolls so that the last three mapped
    ''' rows and columns start the view. For example, a map length of 50 puts the selection on
    ''' VScrollMap(49), sets StartRow to VScrollMap(47) and the vertical value to 47. Maps shorter
    ''' than 3 throw, and the exception is swallowed.
    ''' </summary>
    Private Sub GotoCell_End()
        Try
            RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1)
            RangeSelected.ColumnIndex = LastVisibleColumn
            StartRow = SheetView.VScrollMap(SheetView.VScrollMapLength - 3)
            StartColumn = SheetView.HScrollMap(SheetView.HScrollMapLength - 3)
            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = SheetView.VScrollMapLength - 3
            Lock_VScrollBar1_ValueChanged = False
            Lock_HScrollBar1_ValueChanged = True
            ' The horizontal value is the map position of StartColumn, looked up through
            ' HScrollMapIndexes.
            HScrollBar1.Value = SheetView.HScrollMapIndexes(StartColumn)
            Lock_HScrollBar1_ValueChanged = False

            Me.InitHeaderRanges()

            Me.Draw()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Moves only vertically. The column and horizontal scroll position are kept.
    ''' </summary>
    Private Sub GotoCell_FirstRow()
        Try
            RangeSelected.RowIndex = StartDataRow
            StartRow = StartDataRow
            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = 0
            Lock_VScrollBar1_ValueChanged = False

            Me.InitHeaderRanges()

            Me.Draw()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same row arithmetic as GotoCell_End, with the column and horizontal scroll left unchanged.
    ''' </summary>
    Private Sub GotoCell_LastRow()
        Try
            RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1)
            StartRow = SheetView.VScrollMap(SheetView.VScrollMapLength - 3)
            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = SheetView.VScrollMapLength - 3
            Lock_VScrollBar1_ValueChanged = False

            Me.InitHeaderRanges()

            Me.Draw()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Steps to the previous mapped column, so columns missing from HScrollMap are skipped. The
    ''' Finally block raises RangeSelectionChanged even on the early exit at the first column, using
    ''' Me.DataRow rather than TLData.
    ''' </summary>
    Private Sub GotoCell_Left()
        Try
            If RangeSelected.ColumnIndex = SheetView.HScrollMap(0) Then Exit Sub
            RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapIndexes(RangeSelected.ColumnIndex) - 1)
            ' If the selection leaves the view on the left, StartColumn moves back one mapped
            ' column and the scroll bar drops by one under the lock.
            If RangeSelected.ColumnIndex < StartColumn Then
                StartColumn = SheetView.HScrollMap(SheetView.HScrollMapIndexes(StartColumn) - 1)
                Lock_HScrollBar1_ValueChanged = True
                HScrollBar1.Value -= 1
                Lock_HScrollBar1_ValueChanged = False
            End If
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
        Finally
            If Not RangeSelected Is Nothing AndAlso RangeSelected.RowIndex > 4 Then
                RaiseEvent RangeSelectionChanged(Me.RangeSelected.RowCount & "R x " & Me.RangeSelected.ColumnCount & "C", Me.DataRow(Me.RangeSelected.RowIndex), Me.RangeSelected)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' At the last mapped column, only the scroll bar is advanced, without setting the lock flag,
    ''' and the selection stays put.
    ''' </summary>
    Private Sub GotoCell_Right()
        Try
            If RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapLength - 1) Then
                If HScrollBar1.Value < HScrollBar1.Maximum Then
                    HScrollBar1.Value += 1
                End If
                Exit Sub
            End If
            RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapIndexes(RangeSelected.ColumnIndex) + 1)
            ' Past LastViewColumn, the view shifts right by one mapped column under the lock
            ' before redrawing.
            If RangeSelected.ColumnIndex > LastViewColumn Then
                Lock_HScrollBar1_ValueChanged = True
                HScrollBar1.Value += 1
                StartColumn = SheetView.HScrollMap(SheetView.HScrollMapIndexes(StartColumn) + 1)
                Lock_HScrollBar1_ValueChanged = False
            End If
            InitHeaderRanges()
            Draw()
            ' LastViewColumn is checked again after Draw. If the selection is still beyond it, the
            ' scroll bar advances once more without the lock.
            If LastViewColumn < RangeSelected.ColumnIndex Then
                HScrollBar1.Value += 1
            End If
        Catch ex As Exception
        Finally
            If Not RangeSelected Is Nothing AndAlso RangeSelected.RowIndex > 4 Then
                RaiseEvent RangeSelectionChanged(Me.RangeSelected.RowCount & "R x " & Me.RangeSelected.ColumnCount & "C", Me.DataRow(Me.RangeSelected.RowIndex), Me.RangeSelected)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Erases the old highlight first. Above StartDataRow it steps through VScrollMap, so unmapped
    ''' rows are skipped, while header rows step by one.
    ''' </summary>
    Private Sub GotoCell_Up()
        Try
            If RangeSelected.RowIndex = 0 Then Exit Sub
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
            If RangeSelected.RowIndex > StartDataRow Then
                RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) - 1)
            ElseIf RangeSelected.RowIndex > 0 Then
                RangeSelected.RowIndex -= 1
            End If
            ' When the new row is above the view and the view can still scroll, only the scroll
            ' bar value changes, without the lock; the highlight is not redrawn here. Otherwise
            ' the highlight is drawn at once.
            If RangeSelected.RowIndex < StartRow And StartRow > StartDataRow Then
                VScrollBar1.Value -= 1
            Else
                RangeSelected.Rectangle = GetRectangle(RangeSelected)
                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
            End If
        Catch ex As Exception
        Finally
            If Not RangeSelected Is Nothing AndAlso RangeSelected.RowIndex > 4 Then
                RaiseEvent RangeSelectionChanged(Me.RangeSelected.RowCount & "R x " & Me.RangeSelected.ColumnCount & "C", Me.DataRow(Me.RangeSelected.RowIndex), Me.RangeSelected)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' With no selection, the cell at StartDataRow in column ColIndex_MSVT is selected and
    ''' highlighted.
    ''' </summary>
    Private Sub GotoCell_Down()
        Try
            If RangeSelected Is Nothing Then
                'Tạo Range mới
                RangeSelected = New Range(StartDataRow, ColIndex_MSVT, 1, 1)
            Else
                ' On the last mapped row, the view scrolls by one row if it can and the selection
                ' does not move.
                If RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1) Then
                    'Dòng đã chọn là dòng cuối cùng trong SheetView.VScrollMap

                    '1. Kiểm tra ScrollBar chạy tới dưới cùng chưa
                    If VScrollBar1.Value < VScrollBar1.Maximum Then
                        VScrollBar1.Value += 1
                    End If
                    Exit Sub
                End If
                '2. Kiểm tra để bỏ hiệu ứng chọn ô
                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                '3. Chuyển dòng được chọn xuống dưới 1 dòng
                If RangeSelected.RowIndex < LastRowIndex Then
                    ' Advances to the next mapped row only while below LastRowIndex.
                    RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) + 1)
                End If
                '4. Kiểm tra kéo dữ liệu lên trên nếu cần
                If SheetView.VScrollMapIndexes(StartRow) + ViewDataRowCount < SheetView.VScrollMapLength Then
                    ' Reaching that row scrolls by one, without the lock, and exits without
                    ' drawing the highlight here.
                    If RangeSelected.RowIndex >= SheetView.VScrollMap(SheetView.VScrollMapIndexes(StartRow) + ViewDataRowCount) Then
                        VScrollBar1.Value += 1
                        Exit Sub
                    End If
                End If
            End If
            '5. Vẽ ô được chọn
            RangeSelected.Rectangle = GetRectangle(RangeSelected)
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
        Catch ex As Exception
        Finally
            If Not RangeSelected Is Nothing AndAlso RangeSelected.RowIndex > 4 Then
                RaiseEvent RangeSelectionChanged(Me.RangeSelected.RowCount & "R x " & Me.RangeSelected.ColumnCount & "C", Me.DataRow(Me.RangeSelected.RowIndex), Me.RangeSelected)
            End If
        End Try
    End Sub

    Private Sub GotoCell_FirstColumn()
        Try
            StartColumn = SheetView.HScrollMap(0)
            RangeSelected.ColumnIndex = StartColumn
            Lock_HScrollBar1_ValueChanged = True
            HScrollBar1.Value = 0
            Lock_HScrollBar1_ValueChanged = False

            Me.InitHeaderRanges()

            Me.Draw()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub GotoCell_LastColumn()
        Try
            StartColumn = SheetView.HScrollMap(SheetView.HScrollMapLength - 3)
            RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapLength - 1)
            Lock_HScrollBar1_ValueChanged = True
            HScrollBar1.Value = SheetView.HScrollMapLength - 3
            Lock_HScrollBar1_ValueChanged = False

            Me.InitHeaderRanges()

            Me.Draw()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Handles keys typed into txt_Focus. Arrow keys and Enter share one pattern: commit the edit,
    ''' erase the highlight, move, then draw the highlight again. Clipboard, undo, redo and jump
    ''' shortcuts need Ctrl held and no edit in progress.
    ''' </summary>
    Private Sub txt_Focus_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt_Focus.KeyDown
        Try
            Select Case e.KeyCode
                ' Enter acts exactly like Down.
                Case Keys.Enter, Keys.Down
                    'Rê chuột xuống dưới
                    e.SuppressKeyPress = True
                    EndEdit()
                    SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                    MoveSelection(DirectionEnum.Down, True)
                    SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
                Case Keys.Up
                    'Rê chuột lên trên
                    e.SuppressKeyPress = True
                    EndEdit()
                    SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                    MoveSelection(DirectionEnum.Up, True)
                    SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
                Case Keys.Left
                    'Rê chuột sang trái
                    e.SuppressKeyPress = True
                    EndEdit()
                    SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                    MoveSelection(DirectionEnum.Left, True)
                    SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
                Case Keys.Right
                    'Rê chuột sang phải
                    e.SuppressKeyPress = True
                    EndEdit()
                    SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                    MoveSelection(DirectionEnum.Right, True)
                    SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
                Case Keys.F2
                    'Bắt đầu sửa
                    e.SuppressKeyPress = True
                    ' F2 starts editing with False, while the typed-character path below passes
                    ' True.
                    BeginEdit(False)
                Case Keys.F5
                    '1. Refresh cả chương trình
                    If e.Control = True Then
                        'Phím tắt của Xóa giá tạm thời (bỏ qua lý do giá tạm thời > ..%)
                        CurentHM.SpecialGia_Clear("GiaGocThoLai_")
                    End If
                    RefreshMe()
                Case Keys.Escape
                    'Hủy
                    e.SuppressKeyPress = True
                    CancelEdit()
                Case Keys.Delete
                    ' While editing, Delete goes to the edit box and the selection is not cleared.
                    If _IsEditing Then Exit Select
                    e.SuppressKeyPress = True
                    ClearSelection()
                    RefreshMe()
                Case Keys.Insert
                    ' Insert and F8 are swallowed and do nothing.
                    e.SuppressKeyPress = True
                Case Keys.F8
                    e.SuppressKeyPress = True
                Case Keys.X
                    '* Cut
                    If Not My.Computer.Keyboard.CtrlKeyDown Then Exit Select
                    If _IsEditing Then Exit Select
                    e.SuppressKeyPress = True
                    ' Cut and Paste change the data, so both are followed by RefreshMe; Copy is
                    ' not.
                    Cut()
                    Me.RefreshMe()
                Case Keys.C
                    '*Copy
                    If Not My.Computer.Keyboard.CtrlKeyDown Then Exit Select
                    If _IsEditing Then Exit Select
                    e.SuppressKeyPress = True
                    Copy()
                Case Keys.V
                    '* Paste
                    If Not My.Computer.Keyboard.CtrlKeyDown Then Exit Select
                    If _IsEditing Then Exit Select
                    e.SuppressKeyPress = True
                    Paste()
                    Me.RefreshMe()
                Case Keys.Z
                    '*Undo
                    If Not My.Computer.Keyboard.CtrlKeyDown Then Exit Select
                    If _IsEditing Then Exit Select
                    e.SuppressKeyPress = True
                    ' Undo and Redo refresh only when they return True.
                    If Undo() = True Then
                        Me.RefreshMe()
                    End If
                Case Keys.Y
                    '*Redo
                    If Not My.Computer.Keyboard.CtrlKeyDown Then Exit Select
                    If _IsEditing Then Exit Select
                    e.SuppressKeyPress = True
                    If Redo() = True Then
                        Me.RefreshMe()
                    End If
                Case Keys.OemOpenBrackets
                    '*Jump To
                    If Not My.Computer.Keyboard.CtrlKeyDown Then Exit Select
                    If _IsEditing Then Exit Select
                    e.SuppressKeyPress = True
                    ' Ctrl+[ passes the selected cell's formula from GetMyGridCellFormula to
                    ' GotoGridCell. It stops when the row has no DataRow.
                    Dim drSelected As DataRow = Me.DataRow(RangeSelected.RowIndex)
                    If drSelected Is Nothing Then Exit Select
                    Zendaria.WelroVan.GridFunctions.GotoGridCell(GetMyGridCellFormula(drSelected, RangeSelected.ColumnIndex))
                ' Modifier keys pressed on their own fall into these empty cases, so they never
                ' start an edit.
                Case Keys.ShiftKey, Keys.ControlKey
                    'Tổ hợp phím
                Case Keys.CapsLock
                    'Unused
                Case Keys.Shift
                    'Tổ hợp phím
                Case Keys.Control
                    'Tổ hợp phím
                Case Keys.Alt
                    'Tổ hợp phím
                Case Else
                    'Nếu nhấn tổ hợp phím ALT, CTRL thì thôi
                    If Me.IsEditing = False Then
                        ' With Ctrl or Alt held, other keys do nothing.
                        If My.Computer.Keyboard.CtrlKeyDown Then Return
                        If My.Computer.Keyboard.AltKeyDown Then Return
                        'Bắt đầu sửa với giá trị chèn vào
                        RangeSelected.RowCount = 1
                        RangeSelected.ColumnCount = 1
                        RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)
                        BeginEdit(True)
                    End If
            End Select
        Catch ex As Exception
        End Try
    End Sub


#Region "CHUC NANG: Thay doi so dong hien thi"
    ''' <summary>
    ''' Number of data rows the view shows. GotoCell_Down adds it to StartRow's map index to find
    ''' the first row below the view.
    ''' </summary>
    Public Property ViewDataRowCount() As Integer
        Get
            Return _ViewDataRowCount
        End Get
        Set(ByVal value As Integer)
            _ViewDataRowCount = value
        End Set
    End Property
    ''' <summary>
    ''' First row and column drawn in the view. Scroll bar values are map positions of these, not
    ''' raw indexes.
    ''' </summary>
    Public StartRow, StartColumn As Integer
    ''' <summary>
    ''' True only while navigation code sets a scroll bar value itself.
    ''' </summary>
    Friend Lock_VScrollBar1_ValueChanged As Boolean
    Friend Lock_HScrollBar1_ValueChanged As Boolean
#End Region
#Region "CHUC NANG: Chon vung du lieu (range) "
    ''' <summary>
    ''' Current selection. It may be Nothing until the first move, and MoveSelection and
    ''' GotoCell_Down create it when it is missing.
    ''' </summary>
    Public RangeSelected As Range

#End Region
#Region "CHUC NANG: Phím tắt"
    Private _ViewDataRowCount As Integer
    ''' <summary>
    ''' LastViewColumn is the right edge that GotoCell_Right checks before scrolling, and
    ''' LastVisibleColumn is the column that GotoCell_End selects.
    ''' </summary>
    Friend LastViewColumn, LastVisibleColumn As Integer
#End Region

#Region "CHUC NANG: Chon vung du lieu"

#End Region

#Region "CHUC NANG: Chinh sua du lieu"

    ''' <summary>
    ''' The key handler reads this flag to block Delete and the Ctrl shortcuts during an edit.
    ''' </summary>
    Private _IsEditing As Boolean

#End Region
End Class
