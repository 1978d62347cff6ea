' Handles cell selection, keyboard movement and scrolling for a custom-drawn grid whose rows come
' from a DataTable and whose geometry comes from a MiraLio.cSheetView. RefreshScrollMap builds the
' vertical and horizontal scroll maps and sizes the scroll bars. The GotoCell_* movers and the
' Left/Right/Up/Down branches of MoveSelection index those maps, so the maps must be built first.
' Every mover updates RangeSelected, StartRow/StartColumn and the scroll bars, redraws, and then
' usually raises RangeSelectionChanged. The Lock_*ScrollBar1_ValueChanged flags are set around
' many programmatic changes to a scroll bar's Value.
Imports BrameNix
Imports BrameNix.CenterControlV2
Imports MiraLio.cStr
Imports BrameNix.mConstantCells
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing
Imports System.Drawing.Drawing2D


Partial Public Class GridTHKP
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' GotoCell_Up and GotoCell_Down remove a row index from this list once the selection covers
    ''' it, and then do a full Draw.
    ''' </summary>
    Friend HighLightKMCP_UntilSelect As List(Of Integer)

    ''' <summary>
    ''' Graphics handed to SheetView.DrawRangeSelected so the selection frame can be painted
    ''' straight onto Pic_Main without a full redraw.
    ''' </summary>
    Dim gr As Graphics

    Friend RowHeaderWidth As Integer
    Friend ColumnHeaderHeight As Integer
    Friend StartDataRow As Integer
    ''' <summary>
    ''' MoveSelection treats RowHeights.Length - 1 + StartRow as the bottom visible row.
    ''' </summary>
    Friend RowHeights() As Integer
    ''' <summary>
    ''' RefreshScrollMap builds the horizontal scroll map from these widths, and MoveSelection uses
    ''' ColWidths(1) as an offset for Group rows.
    ''' </summary>
    Public ColWidths() As Integer
    Dim SheetView As MiraLio.cSheetView
    Dim _Data As DataTable

    Friend ColIndex_State As Integer
    Friend ColIndex_STT As Integer
    Friend ColIndex_ThanhTienSauThue As Integer
    ''' <summary>
    ''' StartRow and StartColumn are the first row and column in view; GotoCell_Left and
    ''' GotoCell_Right step StartColumn through HScrollMap.
    ''' </summary>
    Public StartRow As Integer
    Public StartColumn As Integer

    ''' <summary>
    ''' True while this code changes a scroll bar's Value or Maximum; GotoCell_Up, GotoCell_Down and
    ''' the edge case of GotoCell_Right change Value with the flag left False.
    ''' </summary>
    Friend Lock_VScrollBar1_ValueChanged As Boolean
    Friend Lock_HScrollBar1_ValueChanged As Boolean

    ''' <summary>
    ''' Current selection, whose Rectangle is in pixels. It can be Nothing until MoveSelection or
    ''' GotoCell creates one, and the GotoCell_* movers dereference it without a check.
    ''' </summary>
    Public RangeSelected As MiraLio.WelroVan.Range

    ''' <summary>
    ''' GotoCell_Right scrolls once the selected column passes LastViewColumn; GotoCell_End jumps to
    ''' LastVisibleColumn.
    ''' </summary>
    Friend LastViewColumn As Integer
    Friend LastVisibleColumn As Integer

    Public WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Friend WithEvents Pic_Main As System.Windows.Forms.PictureBox
    Public WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar

    Friend Delegate Sub BeforeRangeSelectionChangedEventHandler()
    Friend Delegate Sub RangeSelectionChangedEventHandler(ByVal SelectBoxDescription As String, ByVal drBoQ As DataRow, ByVal ColumnIndex As Integer)

    Friend Event BeforeRangeSelectionChanged As BeforeRangeSelectionChangedEventHandler


    ''' <summary>
    ''' Sorts the rows by RowIndex, builds the vertical map from them and the horizontal map from
    ''' ColWidths, then sets each bar's Maximum to map length - 1 so each Value picks one map entry.
    ''' For example, 12 entries give Maximum 11, while a map with fewer than 2 entries disables the
    ''' bar at Value 0.
    ''' </summary>
    Private Sub RefreshScrollMap() 'Tạo lưới cuộn
        Try
            ' With no rows the existing maps and scroll bar settings are left untouched.
            If Me.RowCount <= 0 Then Exit Sub
            Dim r() As DataRow = _Data.Select("", "RowIndex")
            SheetView.MakeVScrollMap(r)
            Me.Lock_VScrollBar1_ValueChanged = True
            If SheetView.VScrollMapLength < 2 Then
                VScrollBar1.Value = 0
                VScrollBar1.Maximum = 1
                VScrollBar1.Enabled = False
            Else
                ' Maximum is written only when it differs, so an unchanged map leaves the bar as
                ' it is.
                If VScrollBar1.Maximum <> SheetView.VScrollMapLength - 1 Then
                    VScrollBar1.Maximum = SheetView.VScrollMapLength - 1
                End If
                If VScrollBar1.Enabled = False Then VScrollBar1.Enabled = True
            End If
            Me.Lock_VScrollBar1_ValueChanged = False

            SheetView.MakeHScrollMap(Me.ColWidths)
            Me.Lock_HScrollBar1_ValueChanged = True
            If SheetView.HScrollMapLength < 2 Then
                HScrollBar1.Value = 0
                HScrollBar1.Maximum = 1
                HScrollBar1.Enabled = False
            Else
                If HScrollBar1.Maximum <> SheetView.HScrollMapLength - 1 Then
                    HScrollBar1.Maximum = SheetView.HScrollMapLength - 1
                End If
                If HScrollBar1.Enabled = False Then HScrollBar1.Enabled = True
            End If
            Me.Lock_HScrollBar1_ValueChanged = False
            r = Nothing
        Catch ex As Exception
            ' Errors are reported and the method returns normally; a lock flag set before the
            ' failure stays True.
            mEEr.Report(ex, "GridPTVT.RefreshScrollMap", "", Nothing)
        End Try
    End Sub

    Private Function GetRange(ByVal p As Point, Optional ByVal Moving As Boolean = False) As MiraLio.WelroVan.Range
        Dim Rng As New MiraLio.WelroVan.Range(-1, -1, 1, 1)
        Rng.RowIndex = SheetView.GetRowIndexFromY(p.Y, CInt(Moving))

        Dim sNhom As String = ""
        ' When Y hits no row, sNhom stays empty and the column is still taken from X.
        If Rng.RowIndex >= 0 Then sNhom = Me(Rng.RowIndex)("Nhom")


        If sNhom = "TH" Or sNhom = "@TT" Then 'Hàng TỔNG HỢP
            Rng.ColumnIndex = ColIndex_STT
            ' With ColIndex_STT = 1 and ColIndex_ThanhTienSauThue = 9, the summary range is 9
            ' columns wide.
            Rng.ColumnCount = ColIndex_ThanhTienSauThue - ColIndex_STT + 1
            Rng.Rectangle = GetRectangle(Rng)
            Return Rng
        Else
            Rng.ColumnIndex = SheetView.GetColumnIndexFromX(p.X, CInt(Moving))
            Rng.Rectangle = GetRectangle(Rng)
            Return Rng
        End If

    End Function

    ''' <summary>
    ''' Returns the bounding box of two ranges, or the valid one if the other fails RangeOK. Rows
    ''' 3–4 × column 2 combined with row 6 × columns 5–6 give Range(3, 2, 4, 5), that is rows 3–6
    ''' and columns 2–6.
    ''' </summary>
    Private Function GetRange(ByVal R1 As MiraLio.WelroVan.Range, ByVal R2 As MiraLio.WelroVan.Range) As MiraLio.WelroVan.Range
        If R1.RangeOK = False Then
            Return R2
        ElseIf R2.RangeOK = False Then
            Return R1
        Else
            Dim TopRowIndex As Integer = Math.Min(R1.RowIndex, R2.RowIndex)
            Dim BottomRowIndex As Integer = Math.Max(R1.BottomRowIndex, R2.BottomRowIndex)
            Dim LeftColumnIndex As Integer = Math.Min(R1.ColumnIndex, R2.ColumnIndex)
            Dim RightColumnIndex As Integer = Math.Max(R1.RightColumnIndex, R2.RightColumnIndex)
            Dim R As New MiraLio.WelroVan.Range(TopRowIndex, LeftColumnIndex, BottomRowIndex - TopRowIndex + 1, RightColumnIndex - LeftColumnIndex + 1)
            R.Rectangle = GetRectangle(R)
            Return R
        End If
    End Function

    ''' <summary>
    ''' Returns an empty Rectangle for Nothing or a range that fails RangeOK. Otherwise it spans
    ''' from the left edge of the first column to the right edge of the last (ColumnIndex +
    ''' ColumnCount - 1), and likewise for rows.
    ''' </summary>
    Private Function GetRectangle(ByVal Range As MiraLio.WelroVan.Range) As Rectangle
        If Range Is Nothing Then
            Return New Rectangle
        End If
        If Not Range.RangeOK Then Return New Rectangle
        Dim ColLeft As Integer = SheetView.ColLeft(Range.ColumnIndex, -1)
        Dim ColRight As Integer = SheetView.ColRight(Range.ColumnIndex + Range.ColumnCount - 1, -1)
        Dim RowTop As Integer = SheetView.RowTop(Range.RowIndex, -1)
        Dim RowBottom As Integer = SheetView.RowBottom(Range.RowIndex + Range.RowCount - 1, -1)
        Return New Rectangle(ColLeft, RowTop, ColRight - ColLeft, RowBottom - RowTop)
    End Function

    ''' <summary>
    ''' Puts a 1×1 selection at the given cell without raising any event; a negative index leaves
    ''' the selection unchanged. Passing ReDraw False lets a caller set several things before one
    ''' Draw.
    ''' </summary>
    Friend Sub GotoCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer,
                        Optional ByVal ReDraw As Boolean = True)
        Try
            If RowIndex < 0 Then Exit Sub
            If ColumnIndex < 0 Then Exit Sub
            RangeSelected = New MiraLio.WelroVan.Range(RowIndex, ColumnIndex, 1, 1)
            ' Uses SheetView.GetRectangle rather than this class's GetRectangle.
            RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)
            If ReDraw = True Then Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTL.GotoCell", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Moves by probing: it takes a point 2 px beyond the selection's edge in the requested
    ''' direction and lets GetRange resolve it, so merged summary rows and uneven cell sizes are
    ''' handled. It returns False when no move is made, such as at column 0 or when the probe lands
    ''' on a zero-width cell, and True otherwise.
    ''' </summary>
    Private Function MoveSelection(Optional ByVal Direction As AppMain.DirectionEnum = AppMain.DirectionEnum.Auto,
                                   Optional ByVal RaiseEventBeforeRangeSelectionChanged As Boolean = True) As Boolean
        Try
            If RaiseEventBeforeRangeSelectionChanged Then RaiseEvent BeforeRangeSelectionChanged()
            If RangeSelected Is Nothing Then
                ' A point 2 px inside both headers lands on the first visible data cell.
                RangeSelected = GetRange(New Point(Me.RowHeaderWidth + 2, Me.ColumnHeaderHeight + 2))
            ElseIf RangeSelected.RowIndex < 0 Then
                RangeSelected = GetRange(New Point(Me.RowHeaderWidth + 2, Me.ColumnHeaderHeight + 2))
            ElseIf RangeSelected.RowIndex = Me.RowHeights.Length - 1 + Me.StartRow Then
                ' Bottom

                Select Case Direction
                    Case AppMain.DirectionEnum.Up
                        Me.RangeSelected.RowIndex = -1
                        Me.RangeSelected = Me.GetRange(New Point(Me.RangeSelected.Left + 2, Me.RangeSelected.Top - 2))
                    Case AppMain.DirectionEnum.Left
                        If (Me.RangeSelected.ColumnIndex = 0) Then Return False
                        Me.RangeSelected = Me.GetRange(New Point(Me.RangeSelected.Left - 2, Me.RangeSelected.Top + 2))
                    Case AppMain.DirectionEnum.Right
                        If (Me.RangeSelected.ColumnIndex = 23) Then Return False
                        Dim newRange As MiraLio.WelroVan.Range = Me.GetRange(New Point(Me.RangeSelected.Right + 2, Me.RangeSelected.Top + 2))
                        ' A probe past the last drawn column gives a zero-width rectangle, and the
                        ' move is refused.
                        If newRange.Width <= 0 Then Return False
                        Me.RangeSelected = newRange
                    Case AppMain.DirectionEnum.Down
                        ' Jumps into the shared scroll-down block further down.
                        If Me.RangeSelected.RowIndex - 1 < AppMain.CurentHM.TLData.RowCount + 4 Then GoTo INCREMENT_StartRow
                End Select

            Else
                '  Other row
                Select Case Direction
                    Case AppMain.DirectionEnum.Left
                        Dim c As Integer = Me.RangeSelected.ColumnIndex
                        If c = 0 Then Return False
                        Me.RangeSelected = Me.GetRange(New Point(Me.RangeSelected.Left - 2, Me.RangeSelected.Top + 2))
                    Case AppMain.DirectionEnum.Right
                        Dim newRange As MiraLio.WelroVan.Range = Me.GetRange(New Point(Me.RangeSelected.Right + 2, Me.RangeSelected.Top + 2))
                        If newRange.Width <= 0 Then Return False 'Không hiển thị trên TreeCell
                        Me.RangeSelected = newRange
                    Case AppMain.DirectionEnum.Up
                        If Me.RangeSelected.RowIndex > 0 Then
                            ' At the top of the view with StartRow above 5, the view scrolls up
                            ' one row and redraws before probing upward.
                            If Me.RangeSelected.RowIndex = Me.StartRow And Me.StartRow > 5 Then
REDUCE_StartRow:
                                Me.StartRow -= 1
                                Me.Lock_VScrollBar1_ValueChanged = True
                                If Me.VScrollBar1.Value > 0 Then Me.VScrollBar1.Value -= 1
                                Me.Lock_VScrollBar1_ValueChanged = False
                                Me.Draw()
                                ' Repaints the old frame with the show flag False; the GotoCell
                                ' movers pass True when painting the new position.
                                Me.SheetView.DrawRangeSelected(Me.Pic_Main, Me.gr, Me.RangeSelected, Me.StartRow, False, True)
                                ' Scrolling moved the selected cell in pixels, so its rectangle is
                                ' recomputed before the next probe.
                                Me.RangeSelected.Rectangle = Me.GetRectangle(Me.RangeSelected)
                                Dim newRange As MiraLio.WelroVan.Range = Me.GetRange(New Point(Me.RangeSelected.Left + 2, Me.RangeSelected.Top - 2))
                                If newRange.Width <= 0 Then Return False
                                Me.RangeSelected = newRange
                            Else
                                Me.RangeSelected = Me.GetRange(New Point(Me.RangeSelected.Left + 2, Me.RangeSelected.Top - 2))
                            End If
                        Else
                            Me.RangeSelected = Me.GetRange(New Point(Me.RangeSelected.Left + 2, Me.RangeSelected.Top - 2))

                        End If

                    Case AppMain.DirectionEnum.Down
                        If Me.RangeSelected.RowIndex = Me.RowHeights.Length - 1 Then
                            If Me.RangeSelected.RowIndex - 1 < AppMain.CurentHM.TLData.RowCount + 5 Then GoTo INCREMENT_StartRow
                        Else
                            If (Me.RangeSelected.Description = "Group") Then
                                ' For a Group selection the probe is shifted right by ColWidths(1)
                                ' before reading the row below.
                                Me.RangeSelected = Me.GetRange(New Point(Me.RangeSelected.Left + Me.ColWidths(1) + 2, Me.RangeSelected.Bottom + 2))
                            Else
                                Me.RangeSelected = Me.GetRange(New Point(Me.RangeSelected.Left + 2, Me.RangeSelected.Bottom + 2))
                            End If

                        End If

                End Select


            End If

            GoTo RangeSelectionChanged

' Shared by the Down branches: scrolls one row, repaints, recomputes the shifted rectangle, then
' probes just below the selection.
INCREMENT_StartRow:
            Me.StartRow += 1
            Me.Lock_VScrollBar1_ValueChanged = True
            If Me.VScrollBar1.Value < Me.VScrollBar1.Maximum Then Me.VScrollBar1.Value += 1
            Me.Lock_VScrollBar1_ValueChanged = False
            Me.Draw()

            Me.SheetView.DrawRangeSelected(Me.Pic_Main, Me.gr, Me.RangeSelected, Me.StartRow, False, True)
            Me.RangeSelected.Rectangle = Me.GetRectangle(Me.RangeSelected)
            Dim newRange1 As MiraLio.WelroVan.Range = Me.GetRange(New Point(Me.RangeSelected.Left + 2, Me.RangeSelected.Bottom + 2))
            If newRange1.Width <= 0 Then Return False
            Me.RangeSelected = newRange1


            'CHUYỂN QUA DÒNG MỚI
RangeSelectionChanged:
            ' The event fires only when TLData has rows and the new row index is above 4;
            ' otherwise the move still returns True.
            If AppMain.CurentHM.TLData.RowCount > 0 AndAlso Me.RangeSelected.RowIndex > 4 Then
                AppMain.TL_RangeSelected = Me.RangeSelected
                ' The description reads like "2R x 3C", and the row is taken from TLData at the
                ' selection's RowIndex.
                RaiseEvent RangeSelectionChanged(Me.RangeSelected.RowCount & "R x " & Me.RangeSelected.ColumnCount & "C", AppMain.CurentHM.TLData(Me.RangeSelected.RowIndex), Me.RangeSelected.ColumnIndex)
            End If
            Return True
        Catch ex As Exception
            ' Failures are reported and return False.
            mEEr.Report(ex, "GridTHKP.MoveSelection", "", Nothing)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Jumps to StartDataRow and ColIndex_State and resets both bars to 0. It changes the existing
    ''' RangeSelected in place without recomputing its Rectangle, then raises the event before Draw.
    ''' </summary>
    Private Sub GotoCell_Home()
        Try
            Me.RangeSelected.RowIndex = Me.StartDataRow
            Me.RangeSelected.ColumnIndex = Me.ColIndex_State
            Me.StartRow = Me.StartDataRow
            Me.StartColumn = Me.ColIndex_State
            Me.Lock_VScrollBar1_ValueChanged = True
            Me.VScrollBar1.Value = 0
            Me.Lock_VScrollBar1_ValueChanged = False
            Me.Lock_HScrollBar1_ValueChanged = True
            Me.HScrollBar1.Value = 0
            Me.Lock_HScrollBar1_ValueChanged = False
            RaiseEvent RangeSelectionChanged(Me.RangeSelected.RowCount & "R x " & Me.RangeSelected.ColumnCount & "C", Me(Me.RangeSelected.RowIndex), Me.RangeSelected.ColumnIndex)

            Me.Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.GotoCell_Home", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Selects the last VScrollMap row at LastVisibleColumn and sets StartRow to the third-to-last
    ''' map entry, so the final rows stay in view. With a map length of 20, VScrollBar1.Value
    ''' becomes 17 and StartRow becomes VScrollMap(17); the map needs at least 3 entries.
    ''' </summary>
    Private Sub GotoCell_End()
        Try

            Me.RangeSelected.RowIndex = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 1)
            Me.RangeSelected.ColumnIndex = Me.LastVisibleColumn
            Me.StartRow = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 3)
            Me.StartColumn = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapLength - 3)
            Me.Lock_VScrollBar1_ValueChanged = True
            Me.VScrollBar1.Value = Me.SheetView.VScrollMapLength - 3
            Me.Lock_VScrollBar1_ValueChanged = False
            Me.Lock_HScrollBar1_ValueChanged = True
            ' HScrollMapIndexes converts a column index back to its position in the map, which is
            ' the matching scroll bar value.
            Me.HScrollBar1.Value = Me.SheetView.HScrollMapIndexes(Me.StartColumn)
            Me.Lock_HScrollBar1_ValueChanged = False

            RaiseEvent RangeSelectionChanged(Me.RangeSelected.RowCount & "R x " & Me.RangeSelected.ColumnCount & "C", Me(Me.RangeSelected.RowIndex), Me.RangeSelected.ColumnIndex)
            Me.Draw()


        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.GotoCell_End", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Moves to StartDataRow and resets the vertical bar, keeping the current column.
    ''' </summary>
    Private Sub GotoCell_FirstRow()
        Try
            Me.RangeSelected.RowIndex = Me.StartDataRow
            Me.StartRow = Me.StartDataRow
            Me.Lock_VScrollBar1_ValueChanged = True
            Me.VScrollBar1.Value = 0
            Me.Lock_VScrollBar1_ValueChanged = False
            RaiseEvent RangeSelectionChanged(Me.RangeSelected.RowCount & "R x " & Me.RangeSelected.ColumnCount & "C", Me(Me.RangeSelected.RowIndex), Me.RangeSelected.ColumnIndex)
            Me.Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.GotoCell_FirstRow", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Moves to the last map row, using the same third-from-last StartRow rule as GotoCell_End, and
    ''' keeps the column.
    ''' </summary>
    Private Sub GotoCell_LastRow()
        Try
            Me.RangeSelected.RowIndex = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 1)
            Me.StartRow = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 3)
            Me.Lock_VScrollBar1_ValueChanged = True
            Me.VScrollBar1.Value = Me.SheetView.VScrollMapLength - 3
            Me.Lock_VScrollBar1_ValueChanged = False
            RaiseEvent RangeSelectionChanged(Me.RangeSelected.RowCount & "R x " & Me.RangeSelected.ColumnCount & "C", Me(Me.RangeSelected.RowIndex), Me.RangeSelected.ColumnIndex)
            Me.Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.GotoCell_LastRow", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Steps to the previous HScrollMap entry by way of HScrollMapIndexes. If that column is left
    ''' of StartColumn, StartColumn also moves back one entry and the bar drops by 1.
    ''' </summary>
    Private Sub GotoCell_Left()
        Try
            If Me.RangeSelected.ColumnIndex = SheetView.HScrollMap(0) Then Exit Sub
            Me.RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapIndexes(Me.RangeSelected.ColumnIndex) - 1)
            If Me.RangeSelected.ColumnIndex < Me.StartColumn Then
                Me.StartColumn = SheetView.HScrollMap(SheetView.HScrollMapIndexes(StartColumn) - 1)
                Me.Lock_HScrollBar1_ValueChanged = True
                HScrollBar1.Value -= 1
                Me.Lock_HScrollBar1_ValueChanged = False
            End If
            RaiseEvent RangeSelectionChanged(Me.RangeSelected.RowCount & "R x " & Me.RangeSelected.ColumnCount & "C", Me(Me.RangeSelected.RowIndex), Me.RangeSelected.ColumnIndex)
            Me.Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.GotoCell_Left", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' On the last map column only the horizontal bar is nudged, without the lock. Otherwise it
    ''' moves to the next map entry and scrolls one step when passing LastViewColumn.
    ''' </summary>
    Private Sub GotoCell_Right()
        Try
            If Me.RangeSelected.ColumnIndex = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapLength - 1) Then
                If Me.HScrollBar1.Value < Me.HScrollBar1.Maximum Then Me.HScrollBar1.Value += 1
                Exit Sub
            End If
            Me.RangeSelected.ColumnIndex = Me.SheetView.HScrollMap(SheetView.HScrollMapIndexes(Me.RangeSelected.ColumnIndex) + 1)
            If Me.RangeSelected.ColumnIndex > Me.LastViewColumn Then
                Lock_HScrollBar1_ValueChanged = True
                HScrollBar1.Value += 1
                StartColumn = SheetView.HScrollMap(Me.SheetView.HScrollMapIndexes(Me.StartColumn) + 1)
                Lock_HScrollBar1_ValueChanged = False
            End If
            Me.Draw()
            ' After Draw refreshes LastViewColumn, a selection still out of view scrolls one more
            ' step, this time without the lock.
            If Me.LastViewColumn < Me.RangeSelected.ColumnIndex Then Me.HScrollBar1.Value += 1
            RaiseEvent RangeSelectionChanged(Me.RangeSelected.RowCount & "R x " & Me.RangeSelected.ColumnCount & "C", Me(Me.RangeSelected.RowIndex), Me.RangeSelected.ColumnIndex)
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.GotoCell_Right", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Row 0 cannot move. Above StartDataRow the step follows VScrollMap, and in the rows before it
    ''' the index just drops by 1.
    ''' </summary>
    Private Sub GotoCell_Up()
        Try
            If Me.RangeSelected.RowIndex = 0 Then Exit Sub
            Me.SheetView.DrawRangeSelected(Me.Pic_Main, Me.gr, Me.RangeSelected, Me.StartRow, False, True)
            If Me.RangeSelected.RowIndex > Me.StartDataRow Then
                Me.RangeSelected.RowIndex = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapIndexes(Me.RangeSelected.RowIndex) - 1)
            ElseIf Me.RangeSelected.RowIndex > 0 Then
                Me.RangeSelected.RowIndex -= 1
            End If
            ' Leaving the top of the view scrolls the bar by 1 without the lock, and no frame is
            ' drawn here.
            If Me.RangeSelected.RowIndex < Me.StartRow And Me.StartRow > Me.StartDataRow Then
                Me.VScrollBar1.Value -= 1
            Else
                Me.RangeSelected.Rectangle = Me.GetRectangle(Me.RangeSelected)
                Me.SheetView.DrawRangeSelected(Me.Pic_Main, Me.gr, Me.RangeSelected, Me.StartRow, True, True)

            End If

            ' Clears pending highlights for every row the selection now covers, and redraws only
            ' if one was removed.
            Dim bMustRedraw As Boolean = False
            For RowIndex As Integer = RangeSelected.RowIndex To RangeSelected.BottomRowIndex
                If HighLightKMCP_UntilSelect.Contains(RowIndex) Then
                    HighLightKMCP_UntilSelect.Remove(RowIndex)
                    bMustRedraw = True
                End If
            Next
            If bMustRedraw Then Draw()

            RaiseEvent RangeSelectionChanged(Me.RangeSelected.RowCount & "R x " & Me.RangeSelected.ColumnCount & "C", Me(Me.RangeSelected.RowIndex), Me.RangeSelected.ColumnIndex)
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.GotoCell_Up", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' On the last map row it only scrolls further down. Otherwise it steps to the next map row,
    ''' and if that row lies beyond the visible block it scrolls one row and returns without raising
    ''' the event.
    ''' </summary>
    Private Sub GotoCell_Down()
        Try
            If Me.RangeSelected.RowIndex = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 1) Then
                'Xuống cuối danh sách
                If Me.VScrollBar1.Value < Me.VScrollBar1.Maximum Then Me.VScrollBar1.Value += 1
                Exit Sub
            End If
            Me.SheetView.DrawRangeSelected(Me.Pic_Main, Me.gr, Me.RangeSelected, Me.StartRow, False, True)

            If Me.RangeSelected.RowIndex < Me.LastRowIndex Then
                Me.RangeSelected.RowIndex = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapIndexes(Me.RangeSelected.RowIndex) + 1)
            End If

            ' Taking StartRow at map position 4 and ViewDataRowCount as 10, the first row outside
            ' the view is VScrollMap(14); the check runs only when that entry exists.
            If Me.SheetView.VScrollMapIndexes(Me.StartRow) + Me.ViewDataRowCount < Me.SheetView.VScrollMapLength Then
                If Me.RangeSelected.RowIndex >= Me.SheetView.VScrollMap(Me.SheetView.VScrollMapIndexes(Me.StartRow) + Me.ViewDataRowCount) Then
                    'Cuộn xuống 1 hàng
                    Me.VScrollBar1.Value += 1

                    Exit Sub
                End If
            End If
            Me.RangeSelected.Rectangle = Me.GetRectangle(Me.RangeSelected)
            Me.SheetView.DrawRangeSelected(Me.Pic_Main, Me.gr, Me.RangeSelected, Me.StartRow, True, True)

            Dim bMustRedraw As Boolean = False
            For RowIndex As Integer = RangeSelected.RowIndex To RangeSelected.BottomRowIndex
                If HighLightKMCP_UntilSelect.Contains(RowIndex) Then
                    HighLightKMCP_UntilSelect.Remove(RowIndex)
                    bMustRedraw = True
                End If
            Next
            If bMustRedraw Then Draw()

            RaiseEvent RangeSelectionChanged(Me.RangeSelected.RowCount & "R x " & Me.RangeSelected.ColumnCount & "C", Me(Me.RangeSelected.RowIndex), Me.RangeSelected.ColumnIndex)
ExitLine:
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.GotoCell_Down", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Moves to the first HScrollMap column, makes it StartColumn and resets the horizontal bar,
    ''' keeping the row.
    ''' </summary>
    Private Sub GotoCell_FirstColumn()
        Try
            Me.StartColumn = Me.SheetView.HScrollMap(0)
            Me.RangeSelected.ColumnIndex = Me.StartColumn
            Me.Lock_HScrollBar1_ValueChanged = True
            Me.HScrollBar1.Value = 0
            Me.Lock_HScrollBar1_ValueChanged = False
            RaiseEvent RangeSelectionChanged(Me.RangeSelected.RowCount & "R x " & Me.RangeSelected.ColumnCount & "C", Me(Me.RangeSelected.RowIndex), Me.RangeSelected.ColumnIndex)
            Me.Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.GotoCell_FirstColumn", "", Nothing)
        End Try
    End Sub

End Class
