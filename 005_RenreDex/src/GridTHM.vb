' This partial user control keeps a selected cell range on a sheet view whose rows 0 to 2 are
' title rows with prebuilt ranges, rows 3 and 4 form a two-row column header, and data rows
' follow. GetRange turns a pixel point into a range by asking SheetView for the row and column,
' then widens header cells according to which columns of a group have nonzero width. GetRectangle
' gives that range's pixel bounds. MoveSelection and the GotoCell_ methods move RangeSelected and
' keep StartRow, StartColumn and both scroll bars in step, walking visible rows and columns
' through SheetView's scroll maps and their index lookups.
Imports MiraLio.WelroVan
Imports BrameNix
Partial Public Class GridTHM
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Drawing surface passed with Pic_Main to SheetView.DrawRangeSelected whenever the selection
    ''' highlight is redrawn.
    ''' </summary>
    Dim gr As System.Drawing.Graphics

    ''' <summary>
    ''' First data row index; Home and FirstRow reset both the selection and StartRow to it, and
    ''' GotoCell_Up uses it to choose between a map step and a plain decrement.
    ''' </summary>
    Friend StartDataRow As Integer
    ''' <summary>
    ''' MoveSelection compares the selected row against RowHeights.Length - 1 to detect the bottom
    ''' visible row.
    ''' </summary>
    Friend RowHeights() As Integer
    ''' <summary>
    ''' A width of 0 counts as a hidden column when GetRange decides how far a header cell spans.
    ''' </summary>
    Public ColWidths() As Integer
    Dim SheetView As MiraLio.cSheetView

    ''' <summary>
    ''' Column positions tested by GetRange's Select Case; each price column from ColIndex_GiaGoc on
    ''' is followed by a partner column at index + 1. A column matching several cases takes the
    ''' first case in order.
    ''' </summary>
    Friend ColIndex_State As Integer
    Friend ColIndex_STT As Integer
    Friend ColIndex_MSVT As Integer
    Friend ColIndex_TenVT As Integer
    Friend ColIndex_DVTinh As Integer
    Friend ColIndex_KLTC As Integer
    Friend ColIndex_KLDM As Integer
    Friend ColIndex_KLHS As Integer
    Friend ColIndex_KLVT As Integer
    Friend ColIndex_GiaGoc As Integer
    Friend ColIndex_GiaTB As Integer
    Friend ColIndex_BuGia As Integer
    Friend ColIndex_GiaHT As Integer
    Friend ColIndex_CLGiaHT As Integer


    ''' <summary>
    ''' Prebuilt ranges returned as the same objects for rows 0, 1 and 2, so any change made through
    ''' a returned range, such as its Rectangle, changes these fields.
    ''' </summary>
    Dim rTieuDeBang As MiraLio.WelroVan.Range
    Dim rTenCongTrinh As MiraLio.WelroVan.Range
    Dim rTenHangMuc As MiraLio.WelroVan.Range
    ''' <summary>
    ''' MoveSelection's Down step from row 2 goes to element 2 of this array.
    ''' </summary>
    Dim rTieuDeCot() As MiraLio.WelroVan.Range

    ''' <summary>
    ''' First scrolled row and column on screen; scroll handling and the GotoCell_ methods keep them
    ''' in step with the scroll bar values.
    ''' </summary>
    Public StartRow As Integer
    Public StartColumn As Integer

    ''' <summary>
    ''' Raised only for the span of a programmatic scroll bar assignment, so the change can be told
    ''' apart from one made by the user.
    ''' </summary>
    Friend Lock_VScrollBar1_ValueChanged As Boolean
    Friend Lock_HScrollBar1_ValueChanged As Boolean


#Region "Selection"
    ''' <summary>
    ''' Current selection; many methods here mutate it in place rather than replacing it, so it must
    ''' exist before they run or the exception is caught and reported.
    ''' </summary>
    Public RangeSelected As MiraLio.WelroVan.Range
    ''' <summary>
    ''' Starts from a 1x1 range, asks SheetView for the row and column under the point (Moving is
    ''' passed through), then reshapes header cells. Rows above 4 fall outside the Select Case and
    ''' keep the 1x1 shape. Example: in row 4 over ColIndex_KLDM with only KLTC and KLDM wider than
    ''' 0, k becomes 2, so the result is a single cell one row high.
    ''' </summary>
    Private Function GetRange(ByVal p As Point, Optional ByVal Moving As Boolean = False) As MiraLio.WelroVan.Range
        GetRange = New MiraLio.WelroVan.Range(-1, -1, 1, 1)
        GetRange.RowIndex = SheetView.GetRowIndexFromY(p.Y, Moving)
        GetRange.ColumnIndex = SheetView.GetColumnIndexFromX(p.X, Moving)

        Dim k As Integer
        Select Case GetRange.RowIndex
            Case 0
                GetRange = rTieuDeBang
            Case 1
                GetRange = rTenCongTrinh
            Case 2
                GetRange = rTenHangMuc
            Case 3 To 4
                Select Case GetRange.ColumnIndex
                    ' These columns have one header cell that covers both header rows.
                    Case ColIndex_State, ColIndex_STT, ColIndex_MSVT, ColIndex_TenVT, ColIndex_DVTinh
                        GetRange.RowIndex = 3
                        GetRange.RowCount = 2
                    ' Group of four columns sharing a main title in row 3. Example: a click in row
                    ' 3 moves to ColIndex_KLTC with ColumnCount 4. If just one of the four is
                    ' visible (k = 1), the range also takes RowCount 2 and covers rows 3 to 4.
                    Case ColIndex_KLTC, ColIndex_KLDM, ColIndex_KLHS, ColIndex_KLVT
                        'Nếu chuột nằm ở hàng chứa tiêu đề chính, hay trong vùng di chuyển cột
                        If GetRange.RowIndex = 3 Then
                            'Gán lại cột được chọn là cột chứa tiêu đề chính của nhóm cột
                            GetRange.ColumnIndex = ColIndex_KLTC
                            'Gán lại cho biết số cột chứa tiêu đề chính là 4 cột
                            GetRange.ColumnCount = 4
                        End If
                        k = 0
                        If ColWidths(ColIndex_KLTC) > 0 Then k += 1
                        If ColWidths(ColIndex_KLDM) > 0 Then k += 1
                        If ColWidths(ColIndex_KLHS) > 0 Then k += 1
                        If ColWidths(ColIndex_KLVT) > 0 Then k += 1
                        If k = 1 Then
                            GetRange.RowIndex = 3
                            GetRange.RowCount = 2
                        Else
                            GetRange.RowCount = 1
                        End If
                    ' First column of a price pair; its own and its partner's widths are counted.
                    ' With both visible, a row 3 click selects the two-column title, while a row 4
                    ' click stays a single cell. With one visible, the cell covers rows 3 to 4.
                    ' With neither visible (k = 0), the 1x1 range is left as it is.
                    Case ColIndex_GiaGoc, ColIndex_GiaTB, ColIndex_BuGia, ColIndex_GiaHT, ColIndex_CLGiaHT
                        k = 0
                        If ColWidths(GetRange.ColumnIndex) > 0 Then k += 1
                        If ColWidths(GetRange.ColumnIndex + 1) > 0 Then k += 1

                        If k = 1 Then
                            GetRange.RowIndex = 3
                            GetRange.RowCount = 2
                        ElseIf k = 2 Then
                            If GetRange.RowIndex = 3 Then
                                GetRange.ColumnIndex = GetRange.ColumnIndex
                                GetRange.ColumnCount = 2
                                GetRange.RowCount = 1
                            End If
                        End If

                    ' Second column of a price pair, handled in the mirror way. Example: with both
                    ' visible and a row 3 click, ColumnIndex moves back one so the two-column
                    ' title starts at the first partner.
                    Case ColIndex_GiaGoc + 1, ColIndex_GiaTB + 1, ColIndex_BuGia + 1, ColIndex_GiaHT + 1, ColIndex_CLGiaHT + 1
                        k = 0
                        If ColWidths(GetRange.ColumnIndex - 1) > 0 Then k += 1
                        If ColWidths(GetRange.ColumnIndex) > 0 Then k += 1

                        If k = 1 Then
                            GetRange.RowIndex = 3
                            GetRange.RowCount = 2
                        ElseIf k = 2 Then
                            If GetRange.RowIndex = 3 Then
                                GetRange.ColumnIndex = GetRange.ColumnIndex - 1
                                GetRange.ColumnCount = 2
                                GetRange.RowCount = 1
                            End If
                        End If
                    Case Else
                        GetRange.RowCount = 1
                End Select

        End Select
        ' Runs for every case, including the shared title ranges, so the returned range always
        ' carries bounds for the current scroll position.
        GetRange.Rectangle = GetRectangle(GetRange)
    End Function

    ''' <summary>
    ''' Bounding box of two ranges; if either is not RangeOK, the other is returned as the same
    ''' object. Example: rows 5 to 6 at column 2 with row 8 at columns 1 to 3 gives New Range(5, 1,
    ''' 4, 3), covering rows 5 to 8 and columns 1 to 3.
    ''' </summary>
    Private Function GetRange(ByVal R1 As MiraLio.WelroVan.Range, ByVal R2 As MiraLio.WelroVan.Range) As MiraLio.WelroVan.Range
        If Not R1.RangeOK Then
            GetRange = R2
            Exit Function
        End If
        If Not R2.RangeOK Then
            GetRange = R1
            Exit Function
        End If
        Dim i1 As Integer = Math.Min(R1.RowIndex, R2.RowIndex)           'Top
        Dim i2 As Integer = Math.Max(R1.BottomRowIndex, R2.BottomRowIndex) 'Bottom
        Dim k1 As Integer = Math.Min(R1.ColumnIndex, R2.ColumnIndex)      'Left
        Dim k2 As Integer = Math.Max(R1.RightColumnIndex, R2.RightColumnIndex) 'Right
        GetRange = New MiraLio.WelroVan.Range(i1, k1, i2 - i1 + 1, k2 - k1 + 1)
        GetRange.Rectangle = GetRectangle(GetRange)
    End Function

    ''' <summary>
    ''' Pixel bounds from SheetView's column and row edges, left of the first column to right of the
    ''' last and top of the first row to bottom of the last. For Nothing or a range that is not
    ''' RangeOK it exits unassigned and returns an empty Rectangle.
    ''' </summary>
    Private Function GetRectangle(ByVal Range As MiraLio.WelroVan.Range) As Rectangle
        If Range Is Nothing Then Exit Function
        If Not Range.RangeOK Then Exit Function
        Dim L As Integer = SheetView.ColLeft(Range.ColumnIndex, -1)              'Left
        Dim R As Integer = SheetView.ColRight(Range.ColumnIndex + Range.ColumnCount - 1, -1) 'Right
        Dim T As Integer = SheetView.RowTop(Range.RowIndex, -1)                  'Top
        Dim B As Integer = SheetView.RowBottom(Range.RowIndex + Range.RowCount - 1, -1)   'Bottom
        GetRectangle = New Rectangle(L, T, R - L, B - T)
    End Function
    ''' <summary>
    ''' Negative indexes are ignored; otherwise a new 1x1 selection is made, with bounds from
    ''' SheetView.GetRectangle rather than the local GetRectangle. Errors are reported, not thrown.
    ''' </summary>
    Friend Sub GotoCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer, Optional ByVal ReDraw As Boolean = True)
        Try
            If RowIndex < 0 Then Exit Sub
            If ColumnIndex < 0 Then Exit Sub
            RangeSelected = New MiraLio.WelroVan.Range(RowIndex, ColumnIndex, 1, 1)
            RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)
            If ReDraw Then Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTL.GotoCell", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the selection was set, and False at an edge, when the probe lands on no
    ''' cell, or on error. Moves work by probing GetRange two pixels beyond an edge of the current
    ''' rectangle, so they depend on Rectangle being current. BeforeRangeSelectionChanged is raised
    ''' first unless suppressed.
    ''' </summary>
    Private Function MoveSelection(Optional ByVal Direction As DirectionEnum = DirectionEnum.Auto, Optional ByVal RaiseEventBeforeRangeSelectionChanged As Boolean = True) As Boolean
        Try
            If RaiseEventBeforeRangeSelectionChanged Then
                RaiseEvent BeforeRangeSelectionChanged()
            End If
            If RangeSelected Is Nothing Then
                ' With no valid selection, the probe lands two pixels inside the ColIndex_MSVT
                ' cell just below header row 4, which is the first data cell.
                RangeSelected = GetRange(New Point(SheetView.ColLeft(ColIndex_MSVT, -1) + 2, SheetView.RowBottom(4, -1) + 2))
            ElseIf (RangeSelected.RowIndex < 0) Then
                RangeSelected = GetRange(New Point(SheetView.ColLeft(ColIndex_MSVT, -1) + 2, SheetView.RowBottom(4, -1) + 2))
            ElseIf RangeSelected.RowIndex = RowHeights.Length - 1 + StartRow - 5 Then
                Dim R1 As MiraLio.WelroVan.Range
                Select Case Direction
                    Case DirectionEnum.Down
                        ' Scrolls only while data remains below, measured against the data row
                        ' count plus the five header rows.
                        If RangeSelected.RowIndex - 1 < CurentHM.TLData.RowCount + 4 Then
' Also reached by GoTo from the normal Down branch when the selection sits on the last row.
Lb_MoveDown:
                            StartRow += 1
                            ' StartRow and the scroll bar advance together; the lock marks the
                            ' value change as programmatic.
                            Lock_VScrollBar1_ValueChanged = True
                            If VScrollBar1.Value < VScrollBar1.Maximum Then
                                VScrollBar1.Value += 1
                            End If
                            Lock_VScrollBar1_ValueChanged = False

                            ' The view is redrawn at the new StartRow, the old highlight is drawn
                            ' with False as DrawRangeSelected is before each move, and Rectangle
                            ' is recomputed so the probe below it hits the next row.
                            Draw()
                            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                            RangeSelected.Rectangle = GetRectangle(RangeSelected)
                            R1 = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2))
                            ' A zero width means the probe point found no drawable cell, so the
                            ' move is refused.
                            If R1.Width <= 0 Then
                                Return False
                                Exit Function
                            Else
                                RangeSelected = R1
                            End If
                        End If
                    Case DirectionEnum.Right
                        ' Column 23 is treated as the rightmost column here.
                        If RangeSelected.ColumnIndex = 23 Then Return False
                        R1 = GetRange(New Point(RangeSelected.Right + 2, RangeSelected.Top + 2))
                        If R1.Width <= 0 Then
                            Return False
                            Exit Function
                        Else
                            RangeSelected = R1
                        End If
                    Case DirectionEnum.Left
                        If RangeSelected.ColumnIndex = 0 Then Return False
                        RangeSelected = GetRange(New Point(RangeSelected.Left - 2, RangeSelected.Top + 2))
                    Case DirectionEnum.Up
                        RangeSelected.RowIndex = -1
                        RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2))
                End Select
            Else
                ' Ordinary movement when the selection is not on the bottom visible row.
                Dim i As Integer
                Dim R1 As MiraLio.WelroVan.Range
                Select Case Direction
                    Case DirectionEnum.Left
                        Select Case RangeSelected.ColumnIndex
                            Case 0
                                Return False
                                Exit Function
                            Case Else
                                RangeSelected = GetRange(New Point(RangeSelected.Left - 2, RangeSelected.Top + 2))
                        End Select
                    Case DirectionEnum.Right
                        R1 = GetRange(New Point(RangeSelected.Right + 2, RangeSelected.Top + 2))
                        If R1.Width <= 0 Then
                            Return False
                            Exit Function
                        Else
                            RangeSelected = R1
                        End If
                    Case DirectionEnum.Up
                        ' Header rows step to the prebuilt ranges above them; row 0 cannot move
                        ' up.
                        Select Case RangeSelected.RowIndex
                            Case 0
                                Return False
                                Exit Function
                            Case 1
                                RangeSelected = rTieuDeBang
                            Case 2
                                RangeSelected = rTenCongTrinh
                            Case 3
                                RangeSelected = rTenHangMuc
                            Case Else
                                If RangeSelected.RowIndex > 0 Then
                                    ' At the top scrolled data row, with scrolled-off rows above
                                    ' StartRow 5, the view scrolls up one row first, mirroring
                                    ' Lb_MoveDown.
                                    If (RangeSelected.RowIndex = StartRow) And (StartRow > 5) Then
                                        StartRow -= 1
                                        Lock_VScrollBar1_ValueChanged = True
                                        If VScrollBar1.Value > 0 Then
                                            VScrollBar1.Value -= 1
                                        End If
                                        Lock_VScrollBar1_ValueChanged = False

                                        Draw()
                                        SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                                        RangeSelected.Rectangle = GetRectangle(RangeSelected)
                                        R1 = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2))
                                        If R1.Width <= 0 Then
                                            Return False
                                            Exit Function
                                        Else
                                            RangeSelected = R1
                                        End If
                                    Else
                                        RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2))
                                    End If
                                Else
                                    RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2))
                                End If
                        End Select
                    Case DirectionEnum.Down
                        ' Title rows step down through the prebuilt ranges and then into the
                        ' column header; header rows 3 and 4 probe below their bottom edge.
                        Select Case RangeSelected.RowIndex
                            Case 0
                                RangeSelected = rTenCongTrinh
                            Case 1
                                RangeSelected = rTenHangMuc
                            Case 2
                                RangeSelected = rTieuDeCot(2)
                            Case 3, 4
                                RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2))
                            Case Else
                                ' The last row jumps into the scrolling Down code of the other
                                ' branch; here the limit uses + 5 where that branch uses + 4.
                                If RangeSelected.RowIndex = RowHeights.Length - 1 Then
                                    If RangeSelected.RowIndex - 1 < CurentHM.TLData.RowCount + 5 Then GoTo Lb_MoveDown
                                Else
                                    ' A range described as "Group" is probed ColWidths(1) further
                                    ' right, so the probe lands in the column one to the right.
                                    If RangeSelected.Description = "Group" Then
                                        RangeSelected = GetRange(New Point(RangeSelected.Left + ColWidths(1) + 2, RangeSelected.Bottom + 2))
                                    Else
                                        RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2))
                                    End If
                                End If
                        End Select
                End Select
            End If
            ' The change is recorded and announced only when data rows exist and the selection is
            ' below the header. The text reads like "2R x 3C", and the data row is taken from
            ' TLData at the sheet row index.
            If CurentHM.TLData.RowCount > 0 Then
                If RangeSelected.RowIndex > 4 Then
                    'Luu vi tri hien tai cua TKB
                    TL_RangeSelected = RangeSelected
                    RaiseEvent RangeSelectionChanged(CStr(RangeSelected.RowCount) & "R x " & CStr(RangeSelected.ColumnCount) & "C", CurentHM.TLData(RangeSelected.RowIndex), RangeSelected)
                End If
            End If
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridTL.MoveSelection", "", Nothing)
            Return False
        End Try
    End Function
    Public Event BeforeRangeSelectionChanged As BeforeRangeSelectionChangedEventHandler
    Public Event RangeSelectionChanged As RangeSelectionChangedEventHandler

#Region "Public Int"

    ''' <summary>
    ''' LastViewColumn is the last column on screen, which GotoCell_Right compares against to decide
    ''' whether to scroll; LastVisibleColumn is where GotoCell_End puts the selection.
    ''' </summary>
    Friend LastViewColumn As Integer
    Friend LastVisibleColumn As Integer


#End Region

    ''' <summary>
    ''' Resets selection and view to the first data row and ColIndex_State, zeroes both scroll bars
    ''' under their locks, then rebuilds the header ranges before drawing so they match the new
    ''' scroll origin.
    ''' </summary>
    Private Sub GotoCell_Home()
        Try
            'Gán Rowindex, ColumnIndex mới cho ô được focus
            RangeSelected.RowIndex = StartDataRow
            RangeSelected.ColumnIndex = ColIndex_State
            StartRow = StartDataRow
            StartColumn = ColIndex_State

            'Đọc các thanh Scroll bar
            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = 0
            Lock_VScrollBar1_ValueChanged = False

            Lock_HScrollBar1_ValueChanged = True
            HScrollBar1.Value = 0
            Lock_HScrollBar1_ValueChanged = False

            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_Home", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Selects the last mapped row and LastVisibleColumn, and starts the view at the third-last map
    ''' entry in each direction so the final rows and columns fit. Both maps need at least three
    ''' entries.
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
            ' The horizontal value is the map position of StartColumn. Example: with 10 entries,
            ' StartColumn = HScrollMap(7), and its lookup gives 7.
            HScrollBar1.Value = SheetView.HScrollMapIndexes(StartColumn)
            Lock_HScrollBar1_ValueChanged = False
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_End", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Vertical-only version of Home: the row and StartRow return to StartDataRow and the column is
    ''' kept.
    ''' </summary>
    Private Sub GotoCell_FirstRow()
        Try
            RangeSelected.RowIndex = StartDataRow
            StartRow = StartDataRow

            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = 0
            Lock_VScrollBar1_ValueChanged = False
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_FirstRow", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Vertical-only version of End, with the same third-last map entry rule for StartRow.
    ''' </summary>
    Private Sub GotoCell_LastRow()
        Try
            RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1)
            StartRow = SheetView.VScrollMap(SheetView.VScrollMapLength - 3)
            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = SheetView.VScrollMapLength - 3
            Lock_VScrollBar1_ValueChanged = False
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_LastRow", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Steps to the previous entry in HScrollMap, skipping hidden columns. Example: map 0, 1, 3, 4
    ''' with the selection on column 3 (position 2) moves to column 1. If that is left of
    ''' StartColumn, the view also steps back one map entry.
    ''' </summary>
    Private Sub GotoCell_Left()
        Try
            If RangeSelected.ColumnIndex <> SheetView.HScrollMap(0) Then
                RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapIndexes(RangeSelected.ColumnIndex) - 1)
                If RangeSelected.ColumnIndex < StartColumn Then
                    StartColumn = SheetView.HScrollMap(SheetView.HScrollMapIndexes(StartColumn) - 1)
                    Lock_HScrollBar1_ValueChanged = True
                    HScrollBar1.Value -= 1
                    Lock_HScrollBar1_ValueChanged = False
                End If
                InitHeaderRanges()
                Draw()
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_Left", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' On the last mapped column only the scroll bar advances. Otherwise the selection steps to the
    ''' next map entry, and if it passes LastViewColumn, StartColumn and the scroll bar advance one
    ''' entry under the lock.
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
            If RangeSelected.ColumnIndex > LastViewColumn Then
                Lock_HScrollBar1_ValueChanged = True
                HScrollBar1.Value += 1
                StartColumn = SheetView.HScrollMap(SheetView.HScrollMapIndexes(StartColumn) + 1)
                Lock_HScrollBar1_ValueChanged = False
            End If
            InitHeaderRanges()
            Draw()
            ' Checked again after Draw; if the selection is still past LastViewColumn, the scroll
            ' bar advances once more, this time with the lock off.
            If LastViewColumn < RangeSelected.ColumnIndex Then
                HScrollBar1.Value += 1
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_Right", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Row 0 cannot move. Data rows step back through VScrollMap, while header rows above
    ''' StartDataRow simply decrement. Moving above StartRow while scrolled scrolls the bar down by
    ''' one instead of drawing the new highlight here.
    ''' </summary>
    Private Sub GotoCell_Up()
        Try
            If RangeSelected.RowIndex = 0 Then Exit Sub
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
            If RangeSelected.RowIndex > StartDataRow Then
                RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) - 1)
            Else
                If RangeSelected.RowIndex > 0 Then
                    RangeSelected.RowIndex -= 1
                End If
            End If
            If RangeSelected.RowIndex < StartRow And StartRow > StartDataRow Then
                VScrollBar1.Value -= 1
            Else
                RangeSelected.Rectangle = GetRectangle(RangeSelected)
                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_Up", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' On the last mapped row only the scroll bar advances. Otherwise the row steps forward through
    ''' VScrollMap. Example: StartRow at map position 3, ViewDataRowCount 10 and 30 entries make
    ''' position 13 the first off-screen row, so reaching it scrolls the bar and exits.
    ''' </summary>
    Private Sub GotoCell_Down()
        Try
            If RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1) Then
                If VScrollBar1.Value < VScrollBar1.Maximum Then
                    VScrollBar1.Value += 1
                End If
            Else
                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                If RangeSelected.RowIndex < LastRowIndex Then
                    RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) + 1)
                End If
                If SheetView.VScrollMapIndexes(StartRow) + ViewDataRowCount < SheetView.VScrollMapLength Then
                    If RangeSelected.RowIndex >= SheetView.VScrollMap(SheetView.VScrollMapIndexes(StartRow) + ViewDataRowCount) Then
                        VScrollBar1.Value += 1
                        Exit Sub
                    End If
                End If
                RangeSelected.Rectangle = GetRectangle(RangeSelected)
                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_Down", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Jumps to the first mapped column and zeroes the horizontal scroll bar under its lock.
    ''' </summary>
    Private Sub GotoCell_FirstColumn()
        Try
            StartColumn = SheetView.HScrollMap(0)
            RangeSelected.ColumnIndex = StartColumn
            Lock_HScrollBar1_ValueChanged = True
            HScrollBar1.Value = 0
            Lock_HScrollBar1_ValueChanged = False
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_FirstColumn", "", Nothing)
        End Try
    End Sub
    Private Sub GotoCell_LastColumn()
        Try
            ' StartColumn and the scroll bar both take the third-last map position.
            ' HScrollMap needs at least three entries.
            StartColumn = SheetView.HScrollMap(SheetView.HScrollMapLength - 3)
            RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapLength - 1)
            Lock_HScrollBar1_ValueChanged = True
            ' Equals HScrollMapLength - 3, the position StartColumn was just taken from, so the
            ' scroll value and StartColumn agree.
            HScrollBar1.Value = SheetView.HScrollMapIndexes(StartColumn)
            Lock_HScrollBar1_ValueChanged = False
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_LastColumn", "", Nothing)
        End Try
    End Sub
#End Region
End Class
