' Keeps one current selection range for the grid control and moves it one step at a time in a
' given direction. SheetView turns cell indexes into pixel edges, and GetRange finds the cell
' under a point just past the current rectangle. MoveSelection reads RangeSelected, StartRow and
' RowHeights. When the selection crosses the visible edge it scrolls one row, keeps VScrollBar1 in
' step under a lock flag, and finally publishes the range through RangeSelectionChanged. GotoCell
' sets the selection directly and raises no events.
Option Strict Off
Option Explicit On
Imports MiraLio.WelroVan
Partial Public Class GridTinhGiaMQT
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Graphics passed to SheetView.DrawRangeSelected when a scroll step repaints the selection.
    ''' </summary>
    Private gr As System.Drawing.Graphics
    ''' <summary>
    ''' Its length, together with StartRow, gives the index of the last visible row that
    ''' MoveSelection treats as the scroll edge.
    ''' </summary>
    Friend RowHeights() As Integer

    ''' <summary>
    ''' Column where a fresh selection starts when none exists or its row is negative.
    ''' </summary>
    Friend ColIndex_MSVT As Integer

    Public RangeSelected As MiraLio.WelroVan.Range

    Private Event BeforeRangeSelectionChanged As BeforeRangeSelectionChangedEventHandler

    Private Event RangeSelectionChanged As RangeSelectionChangedEventHandler
    Private _ViewDataRowCount As Integer
    ''' <summary>
    ''' Shifts by exactly one with each scroll step in MoveSelection, matching the one-step change
    ''' to VScrollBar1; scrolling up stops once it reaches 5.
    ''' </summary>
    Public StartRow As Integer
    ''' <summary>
    ''' True only while MoveSelection itself changes VScrollBar1.Value.
    ''' </summary>
    Private Lock_VScrollBar1_ValueChanged As Boolean

    ''' <summary>
    ''' Spans from the left edge of the first column to the right edge of the last, and from the top
    ''' of the first row to the bottom of the last. A null or not-OK range gives the default empty
    ''' Rectangle.
    ''' </summary>
    Private Function GetRectangle(ByVal Range As MiraLio.WelroVan.Range) As Rectangle
        If Range Is Nothing Then Return Nothing
        If Range.RangeOK = False Then Return Nothing
        Dim ColLeft As Integer = SheetView.ColLeft(Range.ColumnIndex, -1)
        Dim ColRight As Integer = SheetView.ColRight(Range.ColumnIndex + Range.ColumnCount - 1, -1)
        Dim RowTop As Integer = SheetView.RowTop(Range.RowIndex, -1)
        Dim RowBottom As Integer = SheetView.RowBottom(Range.RowIndex + Range.RowCount - 1, -1)
        Return New Rectangle(ColLeft, RowTop, ColRight - ColLeft, RowBottom - RowTop)
    End Function

    ''' <summary>
    ''' Negative indexes leave the selection unchanged. The rectangle is computed before any redraw,
    ''' so Draw sees the new position.
    ''' </summary>
    Public Sub GotoCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer, Optional ByVal ReDraw As Boolean = True)

        Try
            If RowIndex < 0 Then Exit Sub
            If ColumnIndex < 0 Then Exit Sub
            RangeSelected = New MiraLio.WelroVan.Range(RowIndex, ColumnIndex, 1, 1)
            RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)
            If ReDraw Then Draw()
            Exit Sub
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTL.GotoCell", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when no neighbouring cell exists or an exception occurs, and True otherwise,
    ''' even if the selection did not move.
    ''' </summary>
    Private Function MoveSelection(Optional ByVal Direction As AppMain.DirectionEnum = AppMain.DirectionEnum.Auto, Optional ByVal RaiseEventBeforeRangeSelectionChanged As Boolean = True) As Boolean
        Try
            If RaiseEventBeforeRangeSelectionChanged Then
                RaiseEvent BeforeRangeSelectionChanged()
            End If
            Dim r As Range
            If RangeSelected Is Nothing Then
                ' Hit-tests a point 2 pixels inside ColIndex_MSVT, just below the bottom edge of
                ' row 4, so the first row after row 4 is chosen.
                RangeSelected = GetRange(New Point(SheetView.ColLeft(ColIndex_MSVT, -1) + 2, SheetView.RowBottom(4, -1) + 2), False)
                GoTo Ra
            End If
            If RangeSelected.RowIndex < 0 Then
                RangeSelected = GetRange(New Point(SheetView.ColLeft(ColIndex_MSVT, -1) + 2, SheetView.RowBottom(4, -1) + 2), False)
                GoTo Ra
            End If

            ' Last visible row: for example, with 20 row heights and StartRow 8, this is 20 - 1 +
            ' 8 - 5 = 22.
            If RangeSelected.RowIndex = RowHeights.Length - 1 + StartRow - 5 Then
                Select Case Direction
                    Case AppMain.DirectionEnum.Up
                        RangeSelected.RowIndex = -1
                        RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2), False)
                        GoTo Ra
                    Case AppMain.DirectionEnum.Left
                        If (RangeSelected.ColumnIndex) = 0 Then Return False
                        RangeSelected = GetRange(New Point(RangeSelected.Left - 2, RangeSelected.Top + 2), False)
                        GoTo Ra
                    Case AppMain.DirectionEnum.Right
                        ' Column 23 is the right limit on the last visible row only; other rows
                        ' rely on the zero-width check instead.
                        If (RangeSelected.ColumnIndex) = 23 Then Return False
                        r = GetRange(New Point(RangeSelected.Right + 2, RangeSelected.Top + 2), False)
                        ' A zero or negative width means no cell lies beyond the right edge.
                        If r.Width <= 0 Then Return False
                        RangeSelected = r
                        GoTo Ra
                    Case AppMain.DirectionEnum.Down
                        ' Past the last data row nothing scrolls, and the selection is published
                        ' unchanged.
                        If RangeSelected.RowIndex - 1 >= AppMain.MyGD.TLData.RowCount + 4 Then GoTo Ra
                        StartRow += 1
                        ' The flag is raised only around the programmatic scrollbar change and
                        ' cleared straight after it.
                        Lock_VScrollBar1_ValueChanged = True
                        If VScrollBar1.Value < VScrollBar1.Maximum Then
                            VScrollBar1.Value += 1
                        End If
                        Lock_VScrollBar1_ValueChanged = False
                        Draw()
                        SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)

                        ' The rectangle must be recomputed after StartRow changes, so the hit-test
                        ' below uses the scrolled position.
                        RangeSelected.Rectangle = GetRectangle(RangeSelected)

                        r = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2), False)

                        If r.Width <= 0 Then Return False
                        RangeSelected = r
                        GoTo Ra
                    Case Else
                        GoTo Ra
                End Select
            End If


            Select Case Direction
                Case AppMain.DirectionEnum.Left
                    If (RangeSelected.ColumnIndex) = 0 Then Return False
                    RangeSelected = GetRange(New Point(RangeSelected.Left - 2, RangeSelected.Top + 2), False)
                    GoTo Ra

                Case AppMain.DirectionEnum.Right
                    r = GetRange(New Point(RangeSelected.Right + 2, RangeSelected.Top + 2), False)
                    If r.Width <= 0 Then Return False
                    RangeSelected = r
                    GoTo Ra

                Case AppMain.DirectionEnum.Up
                    If RangeSelected.RowIndex <= 0 Then
                        RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2), False)
                        GoTo Ra
                    End If
                    ' At the top visible row, with rows still scrolled away, this scrolls up one
                    ' step before hit-testing above.
                    If RangeSelected.RowIndex = StartRow And StartRow > 5 Then
                        StartRow += -1
                        Lock_VScrollBar1_ValueChanged = True
                        If VScrollBar1.Value > 0 Then
                            VScrollBar1.Value += -1
                        End If
                        Lock_VScrollBar1_ValueChanged = False
                        Draw()
                        SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                        RangeSelected.Rectangle = GetRectangle(RangeSelected)
                        r = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2), False)
                        If r.Width <= 0 Then Return False
                        RangeSelected = r
                    Else
                        RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2), False)
                    End If

                    GoTo Ra
                ' Empty on purpose: Down on an ordinary row falls through to the hit-test below
                ' the Select block.
                Case AppMain.DirectionEnum.Down

                Case Else
                    GoTo Ra
            End Select


            ' For a Group range the point is shifted right by MaBoPhanWidth(1), so the cell below
            ' is found beyond that width.
            If RangeSelected.Description = "Group" Then
                RangeSelected = GetRange(New Point(RangeSelected.Left + Me.MaBoPhanWidth(1) + 2, RangeSelected.Bottom + 2), False)
            Else
                RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2), False)
            End If
Ra:
            If MyGD.TLData.RowCount > 0 Then


                ' Only rows after row 4 are published. Rows 0 to 4 never reach TL_RangeSelected or
                ' the event.
                If RangeSelected.RowIndex > 4 Then
                    TL_RangeSelected = RangeSelected
                    ' The text reads like "1R x 1C" for a single cell, and the event also passes
                    ' the TLData item at the row index.
                    RaiseEvent RangeSelectionChanged(RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C", MyGD.TLData.Item(RangeSelected.RowIndex), RangeSelected)
                End If

            End If
            Return True
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTL.MoveSelection", "", Nothing)
            ' Errors are reported and reported as no move.
            Return False
        End Try

    End Function
    Public Property ViewDataRowCount() As Integer
        Get
            Return _ViewDataRowCount
        End Get
        Set(ByVal value As Integer)
            _ViewDataRowCount = value
        End Set
    End Property

End Class
