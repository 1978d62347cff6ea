' Keyboard-style cell navigation for a grid drawn onto Pic_Main through a cSheetView. The current
' selection is kept in RangeSelected and the scroll origin in StartRow/StartColumn, which the Goto
' and Move routines keep in step with VScrollBar1 and HScrollBar1. A move either hit-tests a pixel
' point just outside the selection's rectangle or steps through SheetView's scroll maps, which
' list the row and column indexes the scrollbars visit. When the origin shifts, the scrollbar
' value is changed inside a Lock_*_ValueChanged set/clear pair, and the grid is redrawn with Draw
' or the selection is repainted with DrawRangeSelected. MoveSelection also passes data-row
' selections to AppMain and raises RangeSelectionChanged.
Imports MiraLio
Imports MiraLio.WelroVan
Imports BrameNix
Imports System.ComponentModel
Imports FormButtons = SpreadsheetGear.Windows.Forms.FormButtons
Partial Public Class GridTHKPHM
    Inherits System.Windows.Forms.UserControl
#Region "Khai bao cac bien cuc bo"
    'Khai bao cac bien chung boi can thiet
    Dim gr As Graphics
    '==========================================
    Friend RowHeights() As Integer
    ''' <summary>
    ''' Turns row and column indexes into pixel edges and holds the scroll maps, so every rectangle
    ''' and scroll step below goes through it.
    ''' </summary>
    Private SheetView As cSheetView

    'Cac cot cung truoc tieu de
    Friend ColIndex_State As Integer
    Friend ColIndex_STT As Integer             'Số thứ tự
    ''' <summary>
    ''' The span from ColIndex_STT through ColIndex_ThanhTien is the width the selection is widened
    ''' to when it lands on LastRowIndex.
    ''' </summary>
    Friend ColIndex_ThanhTien As Integer

    'Cac Range de xu ly rieng
    Friend rTieuDeBang, rTenCongTrinh, rTenHangMuc As MiraLio.WelroVan.Range
    Friend rTieuDeCot() As MiraLio.WelroVan.Range

    ''' <summary>
    ''' First scrolled-in row; MoveSelection only decrements it while it is above 5.
    ''' </summary>
    Public StartRow As Integer
    Public StartColumn As Integer

    ''' <summary>
    ''' Set only around scrollbar values changed from code, and cleared straight afterwards.
    ''' </summary>
    Friend Lock_VScrollBar1_ValueChanged As Boolean
    Friend Lock_HScrollBar1_ValueChanged As Boolean

    ''' <summary>
    ''' When False, GotoCell_Up lets a move into the header rows scroll the vertical bar back.
    ''' </summary>
    Friend CoDinhTieuDebang As Boolean

    '======================
    '1. Khai bao cac bien, cac ham cua Control Grid
    Public RangeSelected As MiraLio.WelroVan.Range
    ''' <summary>
    ''' Returns the smallest block covering both ranges, or the other range if one is not RangeOK.
    ''' Example: rows 5–6 col 2 and row 7 col 4 give Range(5, 2, 3, 3).
    ''' </summary>
    Private Function GetRange(ByVal R1 As MiraLio.WelroVan.Range, ByVal R2 As MiraLio.WelroVan.Range) As MiraLio.WelroVan.Range
        If Not R1.RangeOK Then Return R2
        If Not R2.RangeOK Then Return R1

        Dim iStartRow As Integer = Math.Min(R1.RowIndex, R2.RowIndex)
        Dim iEndRow As Integer = Math.Max(R1.BottomRowIndex, R2.BottomRowIndex)
        Dim iStartColumn As Integer = Math.Min(R1.ColumnIndex, R2.ColumnIndex)
        Dim iEndColumn As Integer = Math.Max(R1.RightColumnIndex, R2.RightColumnIndex)

        ' Counts are end - start + 1 because both end indexes are inclusive.
        Dim Result As MiraLio.WelroVan.Range = New MiraLio.WelroVan.Range(iStartRow, iStartColumn, iEndRow - iStartRow + 1, iEndColumn - iStartColumn + 1)
        Result.Rectangle = GetRectangle(Result)
        Return Result
    End Function
    ''' <summary>
    ''' Pixel rectangle of a block: left and top come from its first column and row, right and
    ''' bottom from its last (index + count - 1).
    ''' </summary>
    Private Function GetRectangle(ByVal Range As MiraLio.WelroVan.Range) As System.Drawing.Rectangle
        ' Nothing for a Structure gives the empty Rectangle (0, 0, 0, 0).
        If Range Is Nothing Then Return Nothing

        If Not Range.RangeOK Then Return Nothing

        Dim sr As Integer = SheetView.ColLeft(Range.ColumnIndex, -1)
        ' Example: ColumnIndex 3 with ColumnCount 2 makes the right edge that of column 4.
        Dim er As Integer = SheetView.ColRight(Range.ColumnIndex + Range.ColumnCount - 1, -1)
        Dim st As Integer = SheetView.RowTop(Range.RowIndex, -1)
        Dim et As Integer = SheetView.RowBottom(Range.RowIndex + Range.RowCount - 1, -1)

        Return New System.Drawing.Rectangle(sr, st, er - sr, et - st)

    End Function
    ''' <summary>
    ''' Selects one cell; negative indexes are ignored without changing the selection.
    ''' </summary>
    Friend Sub GotoCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer, Optional ByVal ReDraw As Boolean = True)
        Try
            If RowIndex < 0 Then Return
            If ColumnIndex < 0 Then Return
            RangeSelected = New MiraLio.WelroVan.Range(RowIndex, ColumnIndex, 1, 1)
            ' Uses SheetView.GetRectangle, not the local GetRectangle.
            RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)
            If ReDraw Then Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHKPHM.GotoCell", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Moves the selection one step in Direction and returns False when the move is blocked or
    ''' fails.
    ''' </summary>
    Private Function MoveSelection(Optional ByVal Direction As AppMain.DirectionEnum = AppMain.DirectionEnum.Auto, Optional ByVal RaiseEventBeforeRangeSelectionChanged As Boolean = True) As Boolean
        Try
            If RaiseEventBeforeRangeSelectionChanged Then
                ' Raised before anything changes, so handlers still see the old selection.
                RaiseEvent BeforeRangeSelectionChanged()
            End If
            If RangeSelected Is Nothing Then
                ' The probe point sits 2 px inside the STT column and 2 px below row 4, so it
                ' picks the cell just under the heading rows.
                RangeSelected = GetRange(New Point(SheetView.ColLeft(ColIndex_STT, -1) + 2, SheetView.RowBottom(4, -1) + 2), False)
            ElseIf RangeSelected.RowIndex < 0 Then
                RangeSelected = GetRange(New Point(SheetView.ColLeft(ColIndex_STT, -1) + 2, SheetView.RowBottom(4, -1) + 2), False)
            ElseIf RangeSelected.RowIndex = Me.RowHeights.Length - 1 + Me.StartRow - 5 Then
                Select Case Direction
                    Case AppMain.DirectionEnum.Down
                        'Chuyen den cong tac moi
                        If RangeSelected.RowIndex - 1 < AppMain.CurentHM.TLData.RowCount + 4 Then
PhanMem:
                            Me.StartRow += 1 'ViewRowCount == RowHeights.Length - 2
                            Lock_VScrollBar1_ValueChanged = True
                            If VScrollBar1.Value < VScrollBar1.Maximum Then VScrollBar1.Value += 1
                            Lock_VScrollBar1_ValueChanged = False
                            Me.Draw()
                            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                            ' The rows have shifted, so the rectangle is recomputed before its
                            ' Bottom is used for the probe.
                            RangeSelected.Rectangle = GetRectangle(RangeSelected)
                            Dim r As MiraLio.WelroVan.Range = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2), False)
                            ' A zero-width result means no cell is under the probe; the old
                            ' selection is kept.
                            If r.Width <= 0 Then Return False
                            RangeSelected = r
                        End If
                    Case AppMain.DirectionEnum.Left
                        ' At column 0 or column 23 the move is refused.
                        If RangeSelected.ColumnIndex = 0 Then Return False
                        RangeSelected = GetRange(New Point(RangeSelected.Left - 2, RangeSelected.Top + 2), False)
                    Case AppMain.DirectionEnum.Right
                        If RangeSelected.ColumnIndex = 23 Then Return False
                        Dim r As MiraLio.WelroVan.Range = GetRange(New Point(RangeSelected.Right + 2, RangeSelected.Top + 2), False)
                        If r.Width <= 0 Then Return False
                        RangeSelected = r
                    Case AppMain.DirectionEnum.Up
                        RangeSelected.RowIndex = -1
                        RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2), False)
                End Select
            Else
                ' Rows other than the bottom view row.
                Select Case Direction
                    Case AppMain.DirectionEnum.Left
                        Dim ColumnIndex As Integer = RangeSelected.ColumnIndex
                        Select Case ColumnIndex
                            Case 0 : Return False
                            Case Else
                                RangeSelected = GetRange(New Point(RangeSelected.Left - 2, RangeSelected.Top + 2), False)
                        End Select
                    Case AppMain.DirectionEnum.Right
                        Dim r As MiraLio.WelroVan.Range = GetRange(New Point(RangeSelected.Right + 2, RangeSelected.Top + 2), False)
                        If r.Width <= 0 Then Return False
                        RangeSelected = r
                    Case AppMain.DirectionEnum.Up
                        Select Case RangeSelected.RowIndex
                            ' Up from row 4 leaves the selection where it is.
                            Case 4
                            Case 0 : Return False
                            ' Rows 1–3 step up to the header range above them.
                            Case 1
                                RangeSelected = rTieuDeBang
                            Case 2
                                RangeSelected = rTenCongTrinh
                            Case 3
                                RangeSelected = rTenHangMuc
                            Case Else
                                If RangeSelected.RowIndex > 0 Then
                                    ' On the top visible row, the view scrolls up one row before
                                    ' the probe, so the target is on screen.
                                    If RangeSelected.RowIndex = StartRow And StartRow > 5 Then
                                        StartRow -= 1

                                        Lock_VScrollBar1_ValueChanged = True
                                        If VScrollBar1.Value > 0 Then VScrollBar1.Value -= 1
                                        Lock_VScrollBar1_ValueChanged = False
                                        Me.Draw()
                                        SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)

                                        RangeSelected.Rectangle = GetRectangle(RangeSelected)
                                        Dim r As MiraLio.WelroVan.Range = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2), False)
                                        If r.Width <= 0 Then Return False
                                        RangeSelected = r
                                    Else
                                        RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2), False)
                                    End If
                                Else
                                    RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2), False)
                                End If
                        End Select
                    Case AppMain.DirectionEnum.Down
                        Select Case RangeSelected.RowIndex
                            Case 0
                                RangeSelected = rTenCongTrinh
                            Case 1
                                RangeSelected = rTenHangMuc
                            Case 2 'Nếu là dòng nhập tên hạng mục thì chuyển xuống dòng tiêu đề cột
                                RangeSelected = rTieuDeCot(2)
                            Case 3, 4 'Tieu de cot
                                ' Rows 3 and 4 probe into the row below.
                                RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2), False)
                            Case Me.RowHeights.Length - 1 + Me.StartRow - 5 'Nếu là lưới nhập liệu thì dòng dưới
                                If RangeSelected.RowIndex - 1 < AppMain.CurentHM.TLData.RowCount + 5 Then GoTo PhanMem

                            Case Else
                                ' For a "Group" range the probe's x is shifted right by
                                ' Me.Item(1).
                                If RangeSelected.Description = "Group" Then
                                    RangeSelected = GetRange(New Point(RangeSelected.Left + Me.Item(1) + 2, RangeSelected.Bottom + 2), False)
                                Else
                                    RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2), False)
                                End If
                        End Select
                End Select
            End If
            ' Only data rows (index above 4) are reported, and only when there is data; header
            ' moves raise no RangeSelectionChanged.
            If AppMain.CurentHM.TLData.RowCount > 0 AndAlso RangeSelected.RowIndex > 4 Then
                AppMain.TL_RangeSelected = RangeSelected

                ' The text looks like "1R x 3C", and TLData is indexed by the grid row index
                ' itself.
                RaiseEvent RangeSelectionChanged(RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C", AppMain.CurentHM.TLData(RangeSelected.RowIndex), RangeSelected.ColumnIndex)
            End If


            Return True
        Catch ex As Exception
            ' Any exception is reported, and the move counts as failed.
            mEEr.Report(ex, "GridTHKPHM.MoveSelection", "", Nothing)
            Return False
        End Try
    End Function
#Region "Goto Cells"
    ''' <summary>
    ''' Jumps to the first data row and ColIndex_State and resets both scrollbars to 0.
    ''' </summary>
    Private Sub GotoCell_Home()
        Try
            ' The same no-op guard on LastRowIndex is used by End, Left, Right, FirstColumn and
            ' LastColumn.
            If RangeSelected.RowIndex = LastRowIndex Then Return
            RangeSelected.RowIndex = StartDataRow : RangeSelected.ColumnIndex = ColIndex_State
            StartRow = StartDataRow : StartColumn = ColIndex_State
            Lock_VScrollBar1_ValueChanged = True : VScrollBar1.Value = 0 : Lock_VScrollBar1_ValueChanged = False
            Lock_HScrollBar1_ValueChanged = True : HScrollBar1.Value = 0 : Lock_HScrollBar1_ValueChanged = False
            ' Runs after the origin change and before Draw, as in every routine here that resets
            ' the origin.
            InitHeaderRanges()
            Me.Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHKPHM.GotoCell_Home", "", Nothing)
        End Try
    End Sub
    Private Sub GotoCell_End()
        Try
            If RangeSelected.RowIndex = LastRowIndex Then Return
            ' Example: with VScrollMapLength 40 the selection goes to VScrollMap(39), the origin
            ' to VScrollMap(37) and the bar to 37, so bar value and origin map position stay
            ' equal.
            RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1)
            RangeSelected.ColumnIndex = LastVisibleColumn
            StartRow = SheetView.VScrollMap(SheetView.VScrollMapLength - 3) : StartColumn = SheetView.HScrollMap(SheetView.HScrollMapLength - 3)
            Lock_VScrollBar1_ValueChanged = True : VScrollBar1.Value = SheetView.VScrollMapLength - 3 : Lock_VScrollBar1_ValueChanged = False
            ' HScrollMapIndexes turns a column index back into its position in HScrollMap, so the
            ' bar matches StartColumn.
            Lock_HScrollBar1_ValueChanged = True : HScrollBar1.Value = SheetView.HScrollMapIndexes(StartColumn) : Lock_HScrollBar1_ValueChanged = False
            InitHeaderRanges()
            Me.Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHKPHM.GotoCell_End", "", Nothing)
        End Try
    End Sub
    Private Sub GotoCell_FirstRow()
        Try
            RangeSelected.RowIndex = StartDataRow
            StartRow = StartDataRow
            Lock_VScrollBar1_ValueChanged = True : VScrollBar1.Value = 0 : Lock_VScrollBar1_ValueChanged = False
            InitHeaderRanges()
            Me.Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHKPHM.GotoCell_FirstRow", "", Nothing)
        End Try
    End Sub
    Private Sub GotoCell_LastRow()
        Try
            RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1)
            ' In a single-line If every colon-separated statement is conditional. Example: STT 1
            ' and ThanhTien 10 give ColumnCount 10.
            If RangeSelected.RowIndex = LastRowIndex Then RangeSelected.ColumnIndex = ColIndex_STT : RangeSelected.ColumnCount = ColIndex_ThanhTien - ColIndex_STT + 1 : RangeSelected.Rectangle = GetRectangle(RangeSelected)
            StartRow = SheetView.VScrollMap(SheetView.VScrollMapLength - 3)
            Lock_VScrollBar1_ValueChanged = True : VScrollBar1.Value = SheetView.VScrollMapLength - 3 : Lock_VScrollBar1_ValueChanged = False
            InitHeaderRanges()
            Me.Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHKPHM.GotoCell_LastRow", "", Nothing)
        End Try
    End Sub
    Private Sub GotoCell_Left()
        Try
            If RangeSelected.RowIndex = LastRowIndex Then Return
            ' Already on the first mapped column.
            If RangeSelected.ColumnIndex = SheetView.HScrollMap(0) Then Return

            ' Steps to the previous HScrollMap entry, skipping columns that are not in the map.
            RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapIndexes(RangeSelected.ColumnIndex) - 1)
            If RangeSelected.ColumnIndex < StartColumn Then
                ' The origin shifts back one map entry only when the selection has left the view,
                ' and the bar is decremented to match.
                StartColumn = SheetView.HScrollMap(SheetView.HScrollMapIndexes(StartColumn) - 1)
                Lock_HScrollBar1_ValueChanged = True : HScrollBar1.Value -= 1 : Lock_HScrollBar1_ValueChanged = False
            End If
            InitHeaderRanges()
            Me.Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHKPHM.GotoCell_Left", "", Nothing)
        End Try
    End Sub
    Private Sub GotoCell_Right()
        Try
            If RangeSelected.RowIndex = LastRowIndex Then Return
            If RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapLength - 1) Then
                ' On the last mapped column only the bar is nudged, without the lock, and the
                ' selection stays.
                If HScrollBar1.Value < HScrollBar1.Maximum Then HScrollBar1.Value += 1
                Return
            End If
            RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapIndexes(RangeSelected.ColumnIndex) + 1)
            ' Past the last view column, the origin and the bar both advance one entry.
            If RangeSelected.ColumnIndex > LastViewColumn Then
                Lock_HScrollBar1_ValueChanged = True : HScrollBar1.Value += 1
                StartColumn = SheetView.HScrollMap(SheetView.HScrollMapIndexes(StartColumn) + 1)
                Lock_HScrollBar1_ValueChanged = False
            End If
            InitHeaderRanges()

            Me.Draw()
            ' Checked again after Draw, and if the column is still beyond the view, the bar is
            ' advanced once more without the lock.
            If LastViewColumn < RangeSelected.ColumnIndex Then HScrollBar1.Value += 1
        Catch ex As Exception
            mEEr.Report(ex, "GridTHKPHM.GotoCell_Right", "", Nothing)
        End Try
    End Sub
    Private Sub GotoCell_Up()
        Try
            If RangeSelected.RowIndex = 0 Then Return
            ' Collapses the selection to one column, undoing the last-row widening.
            RangeSelected.ColumnCount = 1
            ' The old selection is repainted with (False, False) before its row changes.
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, False)
            ' Data rows step through VScrollMap, and header rows above StartDataRow step by one.
            If RangeSelected.RowIndex > StartDataRow Then
                RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) - 1)
            ElseIf RangeSelected.RowIndex > 0 Then
                RangeSelected.RowIndex -= 1
            End If
            ' With unfrozen headings, moving into them scrolls the bar back instead of repainting
            ' in place.
            If Not Me.CoDinhTieuDebang _
                AndAlso VScrollBar1.Value > 0 AndAlso RangeSelected.RowIndex < Me.StartDataRow Then
                VScrollBar1.Value -= 1
            Else
                ' The view scrolls when the new row is above StartRow and the origin can still
                ' move up; otherwise only the selection is repainted.
                If RangeSelected.RowIndex < StartRow And StartRow > Me.StartDataRow Then
                    VScrollBar1.Value -= 1
                Else
                    RangeSelected.Rectangle = GetRectangle(RangeSelected)
                    SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
                End If
            End If

        Catch ex As Exception
            mEEr.Report(ex, "GridTHKPHM.GotoCell_Up", "", Nothing)
        End Try
    End Sub
    Private Sub GotoCell_Down()
        Try
            ' On the last mapped row only the bar is nudged and the selection stays.
            If RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1) Then
                If VScrollBar1.Value < VScrollBar1.Maximum Then VScrollBar1.Value += 1
                Return
            End If
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
            If RangeSelected.RowIndex < LastRowIndex Then
                RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) + 1)
            End If
            ' Example: origin at map position 10 with ViewDataRowCount 20 means VScrollMap(30) is
            ' the first row below the view; reaching it scrolls one step.
            If SheetView.VScrollMapIndexes(StartRow) + ViewDataRowCount < SheetView.VScrollMapLength _
                AndAlso RangeSelected.RowIndex >= SheetView.VScrollMap(SheetView.VScrollMapIndexes(StartRow) + ViewDataRowCount) Then
                VScrollBar1.Value += 1
            Else
                ' Landing on LastRowIndex widens the selection across ColIndex_STT through
                ' ColIndex_ThanhTien.
                If RangeSelected.RowIndex = LastRowIndex Then
                    RangeSelected.ColumnIndex = ColIndex_STT
                    RangeSelected.ColumnCount = ColIndex_ThanhTien - ColIndex_STT + 1
                End If
                RangeSelected.Rectangle = GetRectangle(RangeSelected)
                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridTHKPHM.GotoCell_Down", "", Nothing)
        End Try
    End Sub
    Private Sub GotoCell_FirstColumn()
        Try
            If RangeSelected.RowIndex = LastRowIndex Then Return
            ' The first HScrollMap entry becomes both the origin and the selected column.
            StartColumn = SheetView.HScrollMap(0) : RangeSelected.ColumnIndex = StartColumn
            Lock_HScrollBar1_ValueChanged = True : HScrollBar1.Value = 0 : Lock_HScrollBar1_ValueChanged = False
            InitHeaderRanges()
            Me.Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHKPHM.GotoCell_FirstColumn", "", Nothing)
        End Try
    End Sub
    Private Sub GotoCell_LastColumn()
        Try
            If RangeSelected.RowIndex = LastRowIndex Then Return
            ' StartColumn is three entries from the end of HScrollMap, and the scrollbar is set to
            ' the same position.
            StartColumn = SheetView.HScrollMap(SheetView.HScrollMapLength - 3)
            RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapLength - 1)
            Lock_HScrollBar1_ValueChanged = True : HScrollBar1.Value = SheetView.HScrollMapIndexes(StartColumn) : Lock_HScrollBar1_ValueChanged = False
            InitHeaderRanges()
            Me.Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHKPHM.GotoCell_LastColumn", "", Nothing)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Raised by MoveSelection before it changes RangeSelected.
    ''' </summary>
    Public Event BeforeRangeSelectionChanged As BeforeRangeSelectionChangedEventHandler
    ''' <summary>
    ''' Raised by MoveSelection with size text, data row and column after a move onto a data row.
    ''' </summary>
    Public Event RangeSelectionChanged As RangeSelectionChangedEventHandler
    ''' <summary>
    ''' LastViewColumn bounds GotoCell_Right's scrolling; LastVisibleColumn is the column
    ''' GotoCell_End selects.
    ''' </summary>
    Friend LastViewColumn As Integer, LastVisibleColumn As Integer
#End Region
End Class
