' Maps pixel points on the wage grid to cell ranges and moves the current selection with the
' keyboard. GetRange turns a point into a Range through the sheet view's row and column lookup. It
' widens the result to whole blocks according to the row's Nhom value, and GetRectangle converts
' any Range back to pixel bounds. MoveSelection steps one cell by probing a point 2 pixels past an
' edge of the current rectangle. When the selection sits on the first or last visible row, it
' scrolls StartRow and the scroll bar first. RangeSelected, StartRow and SheetView are the shared
' state, so MoveSelection recomputes the rectangle after every scroll.
Imports BrameNix
Imports MiraLio
Imports MiraLio.WelroVan
Partial Public Class GridTinhGiaNCQT
    Inherits UserControl

    ''' <summary>
    ''' Graphics target passed to SheetView.DrawRangeSelected when a scroll redraws the selection.
    ''' </summary>
    Dim gr As System.Drawing.Graphics
    ''' <summary>
    ''' Visible row heights; MoveSelection uses its length to decide which selected row counts as
    ''' the last visible one.
    ''' </summary>
    Friend RowHeights() As Integer
    Dim SheetView As cSheetView
    Friend ColIndex_STT As Integer ' Cột số thứ tự VT
    Friend ColIndex_MSVT As Integer ' Cột mã số VT
    Friend ColIndex_PCKhuVuc As Integer ' Cột phụ cấp khu vực
    Friend ColIndex_PCThuHut As Integer ' Cột phụ cấp thu hút
    Friend ColIndex_TongLuong As Integer ' Cột tổng lương
    Friend ColIndex_LuongNgayCong As Integer ' Cột lương trên công
    ''' <summary>
    ''' Current selection; Nothing until GotoCell or the first MoveSelection, which then starts it
    ''' below row 4.
    ''' </summary>
    Public RangeSelected As Range


    Private Function GetRange(ByVal p As System.Drawing.Point, Optional ByVal Moving As Boolean = False) As Range
        Dim R As Range
        R = New Range(-1, -1, 1, 1)
        R.RowIndex = SheetView.GetRowIndexFromY(p.Y, Moving)
        Dim Nhom As String = ""
        ' A negative row index keeps Nhom empty, so the point falls through to the plain column
        ' lookup.
        If R.RowIndex >= 0 Then Nhom = DataRow(R.RowIndex)("Nhom")
        ' A TH row selects as one block from STT to LuongNgayCong; e.g. with STT at 0 and
        ' LuongNgayCong at 9 the count is 9 - 0 + 1 = 10.
        If Nhom = "TH" Then
            R.ColumnIndex = ColIndex_STT
            R.ColumnCount = ColIndex_LuongNgayCong - ColIndex_STT + 1
        ElseIf Nhom = "CH" Then
            R.ColumnIndex = SheetView.GetColumnIndexFromX(p.X, Moving)
            ' For a CH row, columns before PCKhuVuc and from TongLuong on become one block
            ' covering rows 5 to 7, whatever row was hit.
            If R.ColumnIndex < ColIndex_PCKhuVuc Then
                R.RowIndex = 5
                R.RowCount = 3
            Else
                If R.ColumnIndex >= ColIndex_TongLuong Then
                    R.RowIndex = 5
                    R.RowCount = 3
                Else
                    ' Between those columns, row 5 spans the allowance group: with PCKhuVuc 3 and
                    ' PCThuHut 5 the count is 2, covering columns 3 and 4; rows 6 and 7 keep the
                    ' single column under the point.
                    If R.RowIndex = 5 Then
                        R.ColumnIndex = ColIndex_PCKhuVuc
                        R.ColumnCount = (ColIndex_PCThuHut - ColIndex_PCKhuVuc)
                    End If
                End If
            End If
        Else
            R.ColumnIndex = SheetView.GetColumnIndexFromX(p.X, Moving)
        End If

        ' When isTT012015orTT052016 holds, the PCKhuVuc column in rows 5 or 6 collapses to one
        ' cell two rows tall, overriding any span set above.
        If isTT012015orTT052016 AndAlso R.ColumnIndex = ColIndex_PCKhuVuc AndAlso (R.RowIndex = 5 Or R.RowIndex = 6) Then
            R.RowIndex = 5
            R.RowCount = 2
            R.ColumnCount = 1
        End If

        ' The rectangle is stored on the range so MoveSelection can probe neighbours from its
        ' edges.
        R.Rectangle = GetRectangle(R)
        GetRange = R
    End Function

    ''' <summary>
    ''' Returns the bounding box of two ranges; if one is invalid, the other comes back unchanged
    ''' without a recomputed rectangle. E.g. rows 5–7 in column 2 and row 6 in columns 4–5 give top
    ''' 5, bottom 7, left 2, right 5, so Range(5, 2, 3, 4).
    ''' </summary>
    Private Function GetRange(ByVal R1 As Range, ByVal R2 As Range) As Range
        Dim R As Range
        If R1.RangeOK = False Then
            GetRange = R2
        ElseIf R2.RangeOK = False Then
            GetRange = R1
        Else
            Dim T As Integer = Math.Min(R1.RowIndex, R2.RowIndex)
            Dim B As Integer = Math.Max(R1.BottomRowIndex, R2.BottomRowIndex)
            Dim L As Integer = Math.Min(R1.ColumnIndex, R2.ColumnIndex)
            Dim Rg As Integer = Math.Max(R1.RightColumnIndex, R2.RightColumnIndex)
            R = New Range(T, L, B - T + 1, Rg - L + 1)
            R.Rectangle = GetRectangle(R)
            GetRange = R
        End If
    End Function

    ''' <summary>
    ''' Spans from the left edge of the first column to the right edge of the last, and from the top
    ''' of the first row to the bottom of the last. A null or invalid range yields the default,
    ''' all-zero Rectangle, because Rectangle is a structure.
    ''' </summary>
    Private Function GetRectangle(ByVal Range As Range) As Rectangle
        If Range Is Nothing Then Return Nothing
        If Range.RangeOK = False Then Return Nothing
        Dim L As Integer = SheetView.ColLeft(Range.ColumnIndex, -1)
        Dim R As Integer = SheetView.ColRight(Range.ColumnIndex + Range.ColumnCount - 1, -1)
        Dim T As Integer = SheetView.RowTop(Range.RowIndex, -1)
        Dim B As Integer = SheetView.RowBottom(Range.RowIndex + Range.RowCount - 1, -1)
        Return New System.Drawing.Rectangle(L, T, R - L, B - T)
    End Function

    ''' <summary>
    ''' Negative indices leave the selection unchanged. The rectangle comes from the sheet view's
    ''' own GetRectangle rather than the local one, and exceptions are reported instead of thrown.
    ''' </summary>
    Public Sub GotoCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer, Optional ByVal ReDraw As Boolean = True)
        Try
            If RowIndex < 0 Then Exit Sub
            If ColumnIndex < 0 Then Exit Sub
            RangeSelected = New Range(RowIndex, ColumnIndex, 1, 1)
            RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)
            If ReDraw Then Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTL.GotoCell", "", Nothing)
        End Try
    End Sub

#Region " Autosum "

    Public Event BeforeRangeSelectionChanged As BeforeRangeSelectionChangedEventHandler
#End Region

#Region "Move Selection"

    ''' <summary>
    ''' Returns False when an edge blocks the move or an error occurs, otherwise True, even when the
    ''' selection stays where it was.
    ''' </summary>
    Private Function MoveSelection(Optional ByVal Direction As DirectionEnum = DirectionEnum.Auto,
                                   Optional ByVal RaiseEventBeforeRangeSelectionChanged As Boolean = True) As Boolean
        Try
            If RaiseEventBeforeRangeSelectionChanged Then RaiseEvent BeforeRangeSelectionChanged()
            If RangeSelected Is Nothing Then
                ' With no selection, a point 2 pixels inside the MSVT column and 2 pixels below
                ' row 4 picks the cell just under row 4.
                RangeSelected = GetRange(New System.Drawing.Point(SheetView.ColLeft(ColIndex_MSVT, -1) + 2, SheetView.RowBottom(4, -1) + 2))
            Else
                If RangeSelected.RowIndex < 0 Then
                    RangeSelected = GetRange(New System.Drawing.Point(SheetView.ColLeft(ColIndex_MSVT, -1) + 2, SheetView.RowBottom(4, -1) + 2))
                Else
                    ' This branch handles a selection on the last row the view can show, computed
                    ' from the row-height count offset by StartRow - 5.
                    If RangeSelected.RowIndex = RowHeights.Length - 1 + StartRow - 5 Then
                        Dim R As Range
                        Select Case Direction
                            Case DirectionEnum.Up
                                RangeSelected.RowIndex = -1
                                RangeSelected = GetRange(New System.Drawing.Point(RangeSelected.Left + 2, RangeSelected.Top - 2))
                            Case DirectionEnum.Left
                                If RangeSelected.ColumnIndex = 0 Then Return False
                                RangeSelected = GetRange(New System.Drawing.Point(RangeSelected.Left - 2, RangeSelected.Top + 2))
                            Case DirectionEnum.Right
                                ' Column 23 is treated as the last column here; in the other
                                ' branch, only a zero-width probe result stops a move to the
                                ' right.
                                If RangeSelected.ColumnIndex = 23 Then Return False
                                R = GetRange(New System.Drawing.Point(RangeSelected.Right + 2, RangeSelected.Top + 2))
                                If R.Width <= 0 Then Return False
                                RangeSelected = R
                            Case DirectionEnum.Down
                                ' At or beyond the row after the last data row (data row count
                                ' plus 4), the selection stays put.
                                If RangeSelected.RowIndex - 1 >= MyGD.TLData.RowCount + 4 Then Exit Select
                                ' Scrolls one row: StartRow and the scroll bar move together with
                                ' the lock flag set around the change. The view is then redrawn
                                ' and the rectangle recomputed at the new scroll before probing
                                ' the row below.
                                StartRow += 1
                                Lock_VScrollBar1_ValueChanged = True
                                If VScrollBar1.Value < VScrollBar1.Maximum Then VScrollBar1.Value += 1
                                Lock_VScrollBar1_ValueChanged = False
                                Draw()
                                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                                RangeSelected.Rectangle = GetRectangle(RangeSelected)
                                R = GetRange(New System.Drawing.Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2))
                                If R.Width <= 0 Then Return False
                                RangeSelected = R
                        End Select
                    Else
                        Select Case Direction
                            Case DirectionEnum.Left
                                Dim x = RangeSelected.ColumnIndex
                                If x = 0 Then Return False
                                RangeSelected = GetRange(New System.Drawing.Point(RangeSelected.Left - 2, RangeSelected.Top + 2))
                            Case DirectionEnum.Right
                                Dim R As Range = GetRange(New System.Drawing.Point(RangeSelected.Right + 2, RangeSelected.Top + 2))
                                If R.Width <= 0 Then Return False
                                RangeSelected = R
                            Case DirectionEnum.Up

                                If RangeSelected.RowIndex > 0 Then
                                    ' On the first visible row with rows still hidden above
                                    ' (StartRow over 5), scrolls up one row the same way before
                                    ' probing upward; at StartRow 5 the probe just moves up.
                                    If RangeSelected.RowIndex = StartRow And StartRow > 5 Then
                                        StartRow -= 1
                                        Lock_VScrollBar1_ValueChanged = True
                                        If VScrollBar1.Value > 0 Then VScrollBar1.Value -= 1
                                        Lock_VScrollBar1_ValueChanged = False
                                        Draw()
                                        SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                                        RangeSelected.Rectangle = GetRectangle(RangeSelected)
                                        Dim R As Range = GetRange(New System.Drawing.Point(RangeSelected.Left + 2, RangeSelected.Top - 2))
                                        If R.Width <= 0 Then Return False
                                        RangeSelected = R
                                    Else
                                        RangeSelected = GetRange(New System.Drawing.Point(RangeSelected.Left + 2, RangeSelected.Top - 2))
                                    End If
                                Else
                                    RangeSelected = GetRange(New System.Drawing.Point(RangeSelected.Left + 2, RangeSelected.Top - 2))
                                End If

                            Case DirectionEnum.Down
                                ' A Group range is probed at an x offset by Me(1) plus 2 pixels
                                ' rather than just inside its left edge.
                                If RangeSelected.Description = "Group" Then
                                    RangeSelected = GetRange(New System.Drawing.Point(RangeSelected.Left + Me(1) + 2, RangeSelected.Bottom + 2))
                                Else
                                    RangeSelected = GetRange(New System.Drawing.Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2))
                                End If
                        End Select
                    End If
                End If
            End If
            ' A selection is published only when data exists and its row index is above 4. It is
            ' copied to TL_RangeSelected, and the event receives a label such as "3R x 1C", the
            ' data row at that index, and the column.
            If MyGD.TLData.RowCount > 0 Then
                If RangeSelected.RowIndex > 4 Then
                    TL_RangeSelected = RangeSelected
                    RaiseEvent RangeSelectionChanged(RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C", MyGD.TLData(RangeSelected.RowIndex), RangeSelected.ColumnIndex)
                End If
            End If
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridTL.MoveSelection", "", Nothing)
            Return False
        End Try
    End Function

    Public Event RangeSelectionChanged As RangeSelectionChangedEventHandler

#End Region

    Private _ViewDataRowCount As Integer
    Public Property ViewDataRowCount() As Integer
        Get
            Return Me._ViewDataRowCount
        End Get
        Set(ByVal value As Integer)
            Me._ViewDataRowCount = value
        End Set
    End Property
    ' Vị trí cell hiện đầu tiên
    Public StartRow As Integer
    Dim Lock_VScrollBar1_ValueChanged As Boolean ' Khóa hiệu ứng khi thay thế giá trị VScrollBar1

End Class
