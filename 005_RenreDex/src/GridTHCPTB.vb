' Implements a scrollable grid control that draws a DataTable, where each row carries a RowIndex
' position and a Nhom group value. RowInsert, RowAdd and RowRemove renumber RowIndex values and
' then call Calc_Sheet and AcceptChanges. The scroll bars do not address rows directly.
' RefreshScrollMap builds SheetView's scroll maps, and the ValueChanged handlers turn a bar
' position into StartRow or StartColumn before calling Draw. The current selection is kept in
' RangeSelected and is moved either by probing a point just past the current cell's rectangle
' through GetRange or by stepping through the scroll maps, while the Lock flags let code move a
' bar without re-entering its ValueChanged handler.
Imports BrameNix

Partial Public Class GridTHCPTB
    Inherits System.Windows.Forms.UserControl

    Dim gr As Graphics
    ''' <summary>
    ''' RowHeaderWidth and ColumnHeaderHeight also offset the probe point that MoveSelection uses to
    ''' pick the first cell when nothing is selected.
    ''' </summary>
    Friend RowHeaderWidth As Integer, ColumnHeaderHeight As Integer, DefaultRowHeight As Integer
    Friend StartDataRow As Integer 'Tu dong tren luoi
    ''' <summary>
    ''' Both scroll handlers do nothing until this is True, so bar changes made during setup neither
    ''' remap nor redraw.
    ''' </summary>
    Dim MeLoadOK As Boolean
    ''' <summary>
    ''' MoveSelection treats RowHeights.Length - 1 + StartRow as the sheet row at the bottom of the
    ''' view.
    ''' </summary>
    Friend RowHeights() As Integer
    ''' <summary>
    ''' Passed to SheetView.SetColumns for layout and to MakeHScrollMap to build the horizontal map.
    ''' </summary>
    Public ColWidths() As Integer
    Private SheetView As MiraLio.cSheetView
    ''' <summary>
    ''' GotoCell_Home uses this as both the selected column and the first column shown.
    ''' </summary>
    Friend ColIndex_State As Integer 'Cột tiến độ
    Friend ColIndex_STT As Integer
    Friend ColIndex_TTST As Integer
    ''' <summary>
    ''' Rows are addressed by their RowIndex column, not by their position in Rows, and Select with
    ''' a "RowIndex" sort is used wherever order matters.
    ''' </summary>
    Dim _Data As DataTable
    ''' <summary>
    ''' These are sheet row and column indices of the top-left drawn cell, not scroll bar values,
    ''' and the scroll maps convert between the two.
    ''' </summary>
    Public StartRow As Integer, StartColumn As Integer
    ''' <summary>
    ''' While set, the matching ValueChanged handler ignores bar changes, so code can adjust a bar's
    ''' Value or Maximum without triggering a remap and redraw.
    ''' </summary>
    Friend Lock_VScrollBar1_ValueChanged As Boolean
    Friend Lock_HScrollBar1_ValueChanged As Boolean

    Public WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Friend WithEvents Pic_Main As System.Windows.Forms.PictureBox
    Public WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar

    ''' <summary>
    ''' Resolves the sheet row through DataRow(RowIndex) and delegates to the DataRow overload, so
    ''' both overloads read and write the same cells.
    ''' </summary>
    Private Property Cell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As MiraLio.WelroVan.Range
        Get
            Return Cell(DataRow(RowIndex), ColumnIndex)
        End Get
        Set(ByVal value As MiraLio.WelroVan.Range)
            Cell(DataRow(RowIndex), ColumnIndex) = value
        End Set
    End Property

    ''' <summary>
    ''' Get returns a Range holding the row's RowIndex, the column and the cell text, with "" passed
    ''' to Converts.ToStr as the fallback; on a Nothing row, get returns Nothing and set is ignored.
    ''' </summary>
    Private Property Cell(ByVal DR As DataRow, ByVal ColumnIndex As Integer) As MiraLio.WelroVan.Range
        Get
            If DR Is Nothing Then Return Nothing
            Return New MiraLio.WelroVan.Range(CInt(DR("RowIndex")), ColumnIndex, Converts.ToStr(DR(ColumnIndex), ""))
        End Get
        Set(ByVal value As MiraLio.WelroVan.Range)
            If DR IsNot Nothing Then DR(ColumnIndex) = value.ToStrX
        End Set
    End Property

    ''' <summary>
    ''' Appends rows by inserting them just above the first row whose Nhom is 'SUM', so the SUM row
    ''' stays below the new rows; returns False without changing anything when no SUM row exists.
    ''' </summary>
    Private Function RowAdd(Optional ByVal rCount As Integer = 1) As Boolean
        Dim DRs() As DataRow = _Data.Select("Nhom='SUM'")
        If DRs Is Nothing Then Return False
        If DRs.Length = 0 Then Return False
        Dim RowIndex_Before As Integer = DRs(0)("RowIndex")
        RowInsert(RowIndex_Before, rCount)
        Return True
    End Function

    ''' <summary>
    ''' Makes room by shifting every row at or after RowIndex down by rCount, then adds the new rows
    ''' into the gap. Example: inserting 2 at index 5 turns rows 5, 6, 7 into 7, 8, 9, and the new
    ''' rows take 5 and 6. An index past LastRowIndex is routed to RowAdd instead.
    ''' </summary>
    Private Sub RowInsert(ByVal RowIndex As Integer, Optional ByVal rCount As Integer = 1)
        If RowIndex > LastRowIndex Then
            RowAdd(rCount)
            Return
        End If

        If _Data.Rows.Count > 0 Then 'Xử lý dòng phía sau - Cần thêm cho hàng thêm
            Dim DRs() As DataRow = _Data.Select("RowIndex>=" & RowIndex)
            If DRs IsNot Nothing Then
                ' Each selected row gets the same offset, so rows after RowIndex keep their
                ' relative order.
                For i As Integer = DRs.Length - 1 To 0 Step -1
                    With DRs(i) : .Item("RowIndex") += rCount : End With
                Next
                DRs = Nothing
            End If
        End If

        For i As Integer = 0 To rCount - 1
            ' Each new row passes "TB", its own index RowIndex + i and DefaultRowHeight to
            ' NewRowArr.
            _Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", "", "", "TB", RowIndex + i, DefaultRowHeight, ""))
        Next

        ' Calc_Sheet runs on the renumbered, still uncommitted table, and AcceptChanges then
        ' commits the shifts and the added rows together.
        Calc_Sheet()
        _Data.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Only rows whose Nhom is "TB" inside [RowIndex, RowIndex + rCount - 1] are deleted, and other
    ''' rows in the block survive and are renumbered. Example: removing 2 at index 5, where row 5 is
    ''' TB and row 6 is SUM, deletes row 5 and moves row 6 to 5 and row 7 to 6.
    ''' </summary>
    Private Sub RowRemove(ByVal RowIndex As Integer, Optional ByVal rCount As Integer = 1)
        Dim DRs() As DataRow = _Data.Select("(RowIndex>=" & RowIndex & ") AND (RowIndex<=" & (RowIndex + rCount - 1) & ")")
        Dim nDelete As Integer = 0
        If DRs IsNot Nothing Then
            For i As Integer = 0 To DRs.Length - 1
                If DRs(i)("Nhom") = "TB" Then
                    DRs(i).Delete()
                    nDelete += 1
                End If
            Next
        End If
        ' When the block held no TB row, nothing is renumbered or recalculated.
        If nDelete <> 0 Then
            ' Select skips rows already marked Deleted, so the surviving rows from the start of
            ' the removed block onward are renumbered in order.
            DRs = _Data.Select("RowIndex>=" & RowIndex, "RowIndex")
            If DRs IsNot Nothing Then
                For i As Integer = 0 To DRs.Length - 1
                    With DRs(i) : .Item("RowIndex") = RowIndex + i : End With
                Next
                DRs = Nothing
            End If

            Calc_Sheet()
            _Data.AcceptChanges()
        End If
    End Sub

    ''' <summary>
    ''' Scrolls by Delta \ 40 scroll steps, clamped to 0..Maximum. A standard 120-unit notch moves 3
    ''' steps, and wheeling up (positive Delta) lowers the value. Setting Value fires
    ''' VScrollBar1_ValueChanged, which redraws.
    ''' </summary>
    Private Sub txt_Focus_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim P As Integer = VScrollBar1.Value
        P -= e.Delta \ 40
        If P > VScrollBar1.Maximum Then
            P = VScrollBar1.Maximum
        ElseIf P < 0 Then
            P = 0
        End If
        VScrollBar1.Value = P
    End Sub

    ''' <summary>
    ''' Maps the bar position through SheetView.VScrollMap to the sheet row shown at the top, then
    ''' redraws.
    ''' </summary>
    Private Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If MeLoadOK AndAlso (Not Lock_VScrollBar1_ValueChanged) Then
            Try
                StartRow = SheetView.VScrollMap(VScrollBar1.Value)
                Draw()
            Catch ex As Exception
                mEEr.Report(ex, "GridPTVT.VScrollBar1_ValueChanged", "", Nothing)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' After mapping the bar to StartColumn, SetColumns must re-lay out the columns from that start
    ''' before Draw, or the drawing would use the old column positions.
    ''' </summary>
    Private Sub HScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If MeLoadOK AndAlso (Not Lock_HScrollBar1_ValueChanged) Then
            Try
                StartColumn = SheetView.HScrollMap(HScrollBar1.Value)
                SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
                Draw()
            Catch ex As Exception
                mEEr.Report(ex, "GridPTVT.HScrollBar1_ValueChanged", "", Nothing)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds both scroll maps from rows sorted by RowIndex and from ColWidths, and sizes each
    ''' bar so that every bar value from 0 to Maximum indexes one map entry.
    ''' </summary>
    Private Sub RefreshScrollMap()
        Try
            If RowCount <= 0 Then Exit Sub
            Dim DR() As DataRow = _Data.Select("", "RowIndex")
            SheetView.MakeVScrollMap(DR)
            'Thanh cuon doc VScrollBar1
            Lock_VScrollBar1_ValueChanged = True
            ' With fewer than two map entries there is nothing to scroll, so the bar is reset to 0
            ' and disabled.
            If SheetView.VScrollMapLength < 2 Then
                VScrollBar1.Value = 0
                VScrollBar1.Maximum = 1
                VScrollBar1.Enabled = False
            Else
                ' Maximum is set to VScrollMapLength - 1; for example, a 10-entry map gives bar
                ' values 0 to 9.
                If VScrollBar1.Maximum <> SheetView.VScrollMapLength - 1 Then VScrollBar1.Maximum = SheetView.VScrollMapLength - 1
                If VScrollBar1.Enabled = False Then VScrollBar1.Enabled = True
            End If
            Lock_VScrollBar1_ValueChanged = False
            'Thanh cuon ngang HScrollBar1
            SheetView.MakeHScrollMap(ColWidths)
            ' Same handling as the vertical bar, using the column map.
            Lock_HScrollBar1_ValueChanged = True
            If SheetView.HScrollMapLength < 2 Then
                HScrollBar1.Value = 0
                HScrollBar1.Maximum = 1
                HScrollBar1.Enabled = False
            Else
                If HScrollBar1.Maximum <> SheetView.HScrollMapLength - 1 Then HScrollBar1.Maximum = SheetView.HScrollMapLength - 1
                If HScrollBar1.Enabled = False Then HScrollBar1.Enabled = True
            End If
            Lock_HScrollBar1_ValueChanged = False
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.RefreshScrollMap", "", Nothing)
        End Try

    End Sub

#Region "Range & RangeSelected"
    Friend Event BeforeRangeSelectionChanged As BeforeRangeSelectionChangedEventHandler
    Friend Event RangeSelectionChanged As RangeSelectionChangedEventHandler
    Private RangeSelected As MiraLio.WelroVan.Range

    ''' <summary>
    ''' Converts a pixel point in Pic_Main into a one-cell Range with its rectangle filled in. A
    ''' point outside any row leaves RowIndex at -1, and then the column comes from X as usual.
    ''' </summary>
    Private Function GetRange(ByVal p As Point, Optional ByVal Moving As Boolean = False) As MiraLio.WelroVan.Range
        Dim R As New MiraLio.WelroVan.Range(-1, -1, 1, 1)
        R.RowIndex = SheetView.GetRowIndexFromY(p.Y, Moving)
        Dim Nhom$ = ""
        If R.RowIndex >= 0 Then Nhom = DataRow(R.RowIndex)("Nhom")
        ' On TH and @TT rows, the click column is ignored and the whole
        ' ColIndex_STT..ColIndex_TTST span is selected. For example, STT 1 and TTST 5 give
        ' ColumnCount 5.
        If Nhom = "TH" Or Nhom = "@TT" Then
            R.ColumnIndex = ColIndex_STT
            R.ColumnCount = ColIndex_TTST - ColIndex_STT + 1
            R.Rectangle = GetRectangle(R)
            Return R
        End If

        R.ColumnIndex = SheetView.GetColumnIndexFromX(p.X, Moving)
        R.Rectangle = GetRectangle(R)
        Return R
    End Function

    ''' <summary>
    ''' Returns the bounding range of two ranges, and if either is not RangeOK it returns the other
    ''' unchanged. Example: rows 3-4 × col 2 with row 6 × cols 1-3 gives rows 3-6 × cols 1-3, which
    ''' is RowCount 4 and ColumnCount 3.
    ''' </summary>
    Private Function GetRange(ByVal R1 As MiraLio.WelroVan.Range, ByVal R2 As MiraLio.WelroVan.Range) As MiraLio.WelroVan.Range
        If Not R1.RangeOK Then Return R2
        If Not R2.RangeOK Then Return R1
        Dim T As Integer = Math.Min(R1.RowIndex, R2.RowIndex)
        Dim B As Integer = Math.Max(R1.BottomRowIndex, R2.BottomRowIndex)
        Dim L As Integer = Math.Min(R1.ColumnIndex, R2.ColumnIndex)
        Dim R As Integer = Math.Max(R1.RightColumnIndex, R2.RightColumnIndex)
        Dim _R As New MiraLio.WelroVan.Range(T, L, B - T + 1, R - L + 1)
        _R.Rectangle = GetRectangle(_R)
        Return _R
    End Function

    ''' <summary>
    ''' Builds the pixel rectangle from the left edge of the first column, the right edge of the
    ''' last column, and the top and bottom of the first and last rows. For Nothing or an invalid
    ''' range, it returns an all-zero Rectangle, so callers that test Width &lt;= 0 see "no cell".
    ''' </summary>
    Private Function GetRectangle(ByVal Range As MiraLio.WelroVan.Range) As Rectangle
        If Range Is Nothing Then Return Nothing
        If Not Range.RangeOK Then Return Nothing
        Dim L As Integer = SheetView.ColLeft(Range.ColumnIndex, -1)
        Dim R As Integer = SheetView.ColRight(Range.ColumnIndex + Range.ColumnCount - 1, -1)
        Dim T As Integer = SheetView.RowTop(Range.RowIndex, -1)
        Dim B As Integer = SheetView.RowBottom(Range.RowIndex + Range.RowCount - 1, -1)
        Return New Rectangle(L, T, R - L, B - T)
    End Function

    ''' <summary>
    ''' Negative indices are ignored, and the rectangle comes from SheetView.GetRectangle rather
    ''' than this class's GetRectangle.
    ''' </summary>
    Friend Sub GotoCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer, Optional ByVal ReDraw As Boolean = True)
        Try
            If RowIndex < 0 Then Exit Sub
            If ColumnIndex < 0 Then Exit Sub
            RangeSelected = New MiraLio.WelroVan.Range(RowIndex, ColumnIndex, 1, 1)
            RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)
            If ReDraw = True Then Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTL.GotoCell", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the selection one cell in Direction and returns False when there is no cell to move
    ''' to. Neighbours are found by probing 2 pixels beyond an edge of the current rectangle, so the
    ''' probe lands inside the adjacent cell.
    ''' </summary>
    Private Function MoveSelection(Optional ByVal Direction As AppMain.DirectionEnum = AppMain.DirectionEnum.Auto, Optional ByVal RaiseEventBeforeRangeSelectionChanged As Boolean = True) As Boolean
        Try
            ' BeforeRangeSelectionChanged fires before anything moves, so handlers still see the
            ' old RangeSelected.
            If RaiseEventBeforeRangeSelectionChanged Then RaiseEvent BeforeRangeSelectionChanged()
            ' With no usable selection, the first cell is picked by probing 2 pixels inside the
            ' header corner.
            If RangeSelected Is Nothing Then
                RangeSelected = GetRange(New Point(RowHeaderWidth + 2, ColumnHeaderHeight + 2))
            ElseIf RangeSelected.RowIndex < 0 Then
                RangeSelected = GetRange(New Point(RowHeaderWidth + 2, ColumnHeaderHeight + 2))
            ElseIf RangeSelected.RowIndex = Me.RowHeights.Length - 1 + StartRow Then
                Select Case Direction
                    Case AppMain.DirectionEnum.Up
                        RangeSelected.RowIndex = -1
                        RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2))
                    Case AppMain.DirectionEnum.Left
                        If Me.RangeSelected.ColumnIndex = 0 Then Return False
                        RangeSelected = GetRange(New Point(RangeSelected.Left - 2, RangeSelected.Top + 2))
                    Case AppMain.DirectionEnum.Right
                        If Me.RangeSelected.ColumnIndex = 23 Then Return False
                        Dim R As MiraLio.WelroVan.Range = GetRange(New Point(RangeSelected.Right + 2, RangeSelected.Top + 2))
                        If R.Width <= 0 Then Return False
                        RangeSelected = R
                    Case AppMain.DirectionEnum.Down
                        If RangeSelected.RowIndex - 1 < AppMain.CurentHM.TLData.RowCount + 4 Then
L1:
                            ' Scrolls one row: StartRow is advanced directly and the bar is nudged
                            ' under the lock, so ValueChanged does not remap StartRow a second
                            ' time.
                            StartRow += 1
                            Lock_VScrollBar1_ValueChanged = True
                            If Me.VScrollBar1.Value < Me.VScrollBar1.Maximum Then Me.VScrollBar1.Value += 1
                            Lock_VScrollBar1_ValueChanged = False
                            Draw()
                            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                            RangeSelected.Rectangle = GetRectangle(RangeSelected)
                            ' The rectangle was recomputed against the new StartRow, so the probe
                            ' below it finds the next row in the scrolled view.
                            Dim R As MiraLio.WelroVan.Range = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2))
                            If R.Width <= 0 Then Return False
                            RangeSelected = R
                        End If
                End Select
            Else
                Select Case Direction
                    Case AppMain.DirectionEnum.Left
                        If Me.RangeSelected.ColumnIndex = 0 Then Return False
                        RangeSelected = GetRange(New Point(RangeSelected.Left - 2, RangeSelected.Top + 2))
                    Case AppMain.DirectionEnum.Right
                        Dim R As MiraLio.WelroVan.Range = GetRange(New Point(RangeSelected.Right + 2, RangeSelected.Top + 2))
                        If R.Width <= 0 Then Return False
                        RangeSelected = R
                    Case AppMain.DirectionEnum.Up
                        If RangeSelected.RowIndex > 0 Then
                            ' Stepping up from the top visible row scrolls the view up one row,
                            ' but only while StartRow is above 5; otherwise the probe simply moves
                            ' inside the view.
                            If RangeSelected.RowIndex = StartRow And StartRow > 5 Then
                                StartRow -= 1
                                Lock_VScrollBar1_ValueChanged = True
                                If Me.VScrollBar1.Value > 0 Then Me.VScrollBar1.Value -= 1
                                Lock_VScrollBar1_ValueChanged = False
                                Draw()
                                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                                RangeSelected.Rectangle = GetRectangle(RangeSelected)
                                Dim R As MiraLio.WelroVan.Range = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2))
                                If R.Width <= 0 Then Return False
                                RangeSelected = R
                            Else
                                RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2))
                            End If
                        Else
                            RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2))
                        End If
                    Case AppMain.DirectionEnum.Down
                        If RangeSelected.RowIndex = Me.RowHeights.Length - 1 + StartRow Then
                            If RangeSelected.RowIndex - 1 < AppMain.CurentHM.TLData.RowCount + 5 Then GoTo L1
                        Else
                            If RangeSelected.Description = "Group" Then
                                RangeSelected = GetRange(New Point(RangeSelected.Left + Me(1) + 2, RangeSelected.Bottom + 2))
                            Else
                                RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2))
                            End If
                        End If
                End Select
            End If

            ' The selection is published to AppMain.TL_RangeSelected and the change event is
            ' raised only when TLData has rows and the row index is above 4. The text has the form
            ' "1R x 3C" for one row by three columns.
            If AppMain.CurentHM.TLData.RowCount > 0 AndAlso RangeSelected.RowIndex > 4 Then
                AppMain.TL_RangeSelected = RangeSelected
                RaiseEvent RangeSelectionChanged(RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C", AppMain.CurentHM.TLData(RangeSelected.RowIndex), RangeSelected.ColumnIndex)
            End If
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridTL.MoveSelection", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Resets the selection and view to StartDataRow and ColIndex_State, and zeroes both bars under
    ''' their locks so the handlers do not remap StartRow or StartColumn before Draw.
    ''' </summary>
    Private Sub GotoCell_Home()
        Try
            RangeSelected.RowIndex = StartDataRow
            RangeSelected.ColumnIndex = ColIndex_State
            StartRow = StartDataRow
            StartColumn = ColIndex_State
            Lock_VScrollBar1_ValueChanged = True
            Me.VScrollBar1.Value = 0
            Lock_VScrollBar1_ValueChanged = False

            Lock_HScrollBar1_ValueChanged = True
            Me.HScrollBar1.Value = 0
            Lock_HScrollBar1_ValueChanged = False

            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.GotoCell_Home", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Selects the last entry of the vertical map and LastVisibleColumn. The view start is set
    ''' three map entries back so the final rows remain on screen. A map shorter than three entries
    ''' gives a negative index, and the exception is passed to mEEr.Report.
    ''' </summary>
    Private Sub GotoCell_End()
        Try
            RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1)
            RangeSelected.ColumnIndex = LastVisibleColumn
            StartRow = SheetView.VScrollMap(SheetView.VScrollMapLength - 3)
            StartColumn = SheetView.HScrollMap(SheetView.HScrollMapLength - 3)
            Lock_VScrollBar1_ValueChanged = True
            Me.VScrollBar1.Value = SheetView.VScrollMapLength - 3
            Lock_VScrollBar1_ValueChanged = False

            Lock_HScrollBar1_ValueChanged = True
            ' HScrollMapIndexes converts a column index back into its position in the horizontal
            ' map, which is the bar value that shows that column first.
            Me.HScrollBar1.Value = SheetView.HScrollMapIndexes(StartColumn)
            Lock_HScrollBar1_ValueChanged = False

            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.GotoCell_End", "", Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' Same as GotoCell_Home, but only for rows; the column and the horizontal bar are left
    ''' unchanged.
    ''' </summary>
    Private Sub GotoCell_FirstRow()
        Try
            RangeSelected.RowIndex = StartDataRow
            StartRow = StartDataRow
            Lock_VScrollBar1_ValueChanged = True
            Me.VScrollBar1.Value = 0
            Lock_VScrollBar1_ValueChanged = False
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.GotoCell_FirstRow", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Row-only counterpart of GotoCell_End: it selects the last mapped row and starts the view
    ''' three map entries earlier.
    ''' </summary>
    Private Sub GotoCell_LastRow()
        Try
            RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1)
            StartRow = SheetView.VScrollMap(SheetView.VScrollMapLength - 3)
            Lock_VScrollBar1_ValueChanged = True
            Me.VScrollBar1.Value = SheetView.VScrollMapLength - 3
            Lock_VScrollBar1_ValueChanged = False
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.GotoCell_LastRow", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Steps one entry back in the horizontal map rather than to ColumnIndex - 1. The selection
    ''' stops at the first mapped column.
    ''' </summary>
    Private Sub GotoCell_Left()
        Try
            If RangeSelected.ColumnIndex = SheetView.HScrollMap(0) Then Exit Sub
            RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapIndexes(RangeSelected.ColumnIndex) - 1)
            'Hạn chế giá trị nhỏ nhất
            If RangeSelected.ColumnIndex < StartColumn Then
                StartColumn = SheetView.HScrollMap(SheetView.HScrollMapIndexes(StartColumn) - 1)
                SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
                Lock_HScrollBar1_ValueChanged = True : Me.HScrollBar1.Value -= 1 : Lock_HScrollBar1_ValueChanged = False
            End If
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.GotoCell_Left", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Stops at ColIndex_TTST. On the last mapped column while still short of LastViewColumn, the
    ''' only action is to advance the bar without the lock, so HScrollBar1_ValueChanged remaps and
    ''' redraws.
    ''' </summary>
    Private Sub GotoCell_Right()
        Try
            If RangeSelected.ColumnIndex = ColIndex_TTST Then Exit Sub
            If RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapLength - 1) AndAlso RangeSelected.ColumnIndex < LastViewColumn Then
                If Me.HScrollBar1.Value < Me.HScrollBar1.Maximum Then Me.HScrollBar1.Value += 1
                Exit Sub
            End If

            ' Advances one entry in the horizontal map. If that column lies past LastViewColumn,
            ' StartColumn and the bar each move one step under the lock before Draw.
            RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapIndexes(RangeSelected.ColumnIndex) + 1)
            If RangeSelected.ColumnIndex > LastViewColumn Then
                Lock_HScrollBar1_ValueChanged = True
                Me.HScrollBar1.Value += 1
                StartColumn = SheetView.HScrollMap(SheetView.HScrollMapIndexes(StartColumn) + 1)
                SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
                Lock_HScrollBar1_ValueChanged = False
            End If
            Draw()
            ' LastViewColumn is read again after Draw. An unlocked bar step here lets the
            ' ValueChanged handler scroll once more when the selection is still off the right
            ' edge.
            If LastViewColumn < RangeSelected.ColumnIndex Then Me.HScrollBar1.Value += 1
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.GotoCell_Right", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Redraws the old selection with the fourth flag False before moving, then at the new position
    ''' with True. No movement happens at row 0.
    ''' </summary>
    Private Sub GotoCell_Up()
        Try
            If RangeSelected.RowIndex = 0 Then Exit Sub
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
            ' Rows below StartDataRow are stepped through the vertical map. Rows at or above it,
            ' which lie outside the map's data range, are stepped by plain decrement.
            If RangeSelected.RowIndex > StartDataRow Then
                RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) - 1)
            ElseIf RangeSelected.RowIndex > 0 Then
                RangeSelected.RowIndex -= 1
            End If
            ' When the new row is above the view and the view can still scroll up, the bar is
            ' decremented unlocked, so ValueChanged remaps StartRow and redraws the whole grid.
            ' Otherwise only the selection is redrawn.
            If RangeSelected.RowIndex < StartRow And StartRow > StartDataRow Then
                Me.VScrollBar1.Value -= 1
            Else
                RangeSelected.Rectangle = GetRectangle(RangeSelected)
                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.GotoCell_Up", "", Nothing)
        End Try
    End Sub

#End Region


    ''' <summary>
    ''' GotoCell_Right treats LastViewColumn as the rightmost on-screen column, and passing it
    ''' triggers a one-step horizontal scroll; GotoCell_End selects LastVisibleColumn.
    ''' </summary>
    Friend LastViewColumn As Integer
    Friend LastVisibleColumn As Integer
End Class
