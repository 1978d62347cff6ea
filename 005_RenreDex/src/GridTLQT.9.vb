' Handles cell alignment and moving the selected cell in the GridTLQT grid, which draws rows of
' TLData onto Pic_Main with its own scroll bars. MoveSelection is the entry point: it raises
' BeforeRangeSelectionChanged, lets AutoGotoCell pick the next cell when the direction is Auto,
' then moves RangeSelected by probing pixel points just outside the current rectangle with
' GetRange. When the selection sits at a viewport edge, it scrolls through StartRow and the scroll
' bars. AutoGotoCell chooses the next cell from the row's MSCV and VTs values, using
' GetEmptyCellInRow to find the next unfilled visible column. Rows 0 to 4 form the heading block:
' they are centred, never published as a selection, and row 5 is where a fresh selection starts.
Imports MiraLio
Imports MiraLio.WelroVan
Imports BrameNixMod = BrameNix

Partial Public Class GridTLQT
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Rules apply in order: heading rows are centred, a data row whose column 2 holds the "Ñ"
    ''' marker is left-aligned in every column, and otherwise the column decides. For example, row
    ''' 7, column 6 with no marker gives Right, while row 2 gives Center whatever the column.
    ''' </summary>
    Friend Function GetAlignment(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As HorizontalAlignment
        If RowIndex < 5 Then Return HorizontalAlignment.Center
        If TLData IsNot Nothing AndAlso BrameNixMod.Converts.ToStr(TLData.Cell(RowIndex, 2), "") = "Ñ" Then Return HorizontalAlignment.Left

        Select Case ColumnIndex
            Case 1, 4
                Return HorizontalAlignment.Center
            Case 0, 2, 3, 5
                Return HorizontalAlignment.Left
            Case Else
                Return HorizontalAlignment.Right
        End Select
    End Function

    ''' <summary>
    ''' Returns the first visible column between the two bounds whose value is Nothing, a database null, an empty
    ''' string or zero. Returns -1 when the range is inverted or no such cell exists. Zero-width
    ''' columns are never chosen.
    ''' </summary>
    Private Function GetEmptyCellInRow(ByVal TLRow As DataRow, ByVal RowIndex As Integer, ByVal StartColumnIndex As Integer, ByVal EndColumnIndex As Integer) As Integer
        If StartColumnIndex > EndColumnIndex Then Return -1
        For i As Integer = StartColumnIndex To EndColumnIndex
            If Me.Columns(i).Width > 0 Then
                Dim kq As Object = TLRow.Item(i)
                ' The Nothing and DBNull test must come before GetType, because calling GetType on
                ' Nothing would throw.
                If kq Is Nothing OrElse IsDBNull(kq) Then Return i
                ' Strings are recognised by their type name, so only text is compared with "";
                ' every other type falls through to the late-bound comparison with 0, which
                ' matches Integer, Decimal or Double zeros alike.
                If kq.GetType.ToString.EndsWith("String") Then
                    If kq = "" Then Return i
                ElseIf kq = 0 Then
                    Return i
                End If
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Returns True when a custom offset was applied or the row has an MSCV value. A row with an
    ''' empty MSCV still moves the selection but reaches the final Return False, and MoveSelection
    ''' ignores the result either way.
    ''' </summary>
    Private Function AutoGotoCell() As Boolean
        Try
            If RangeSelected Is Nothing Then
                ' A fresh selection starts at row 5, column 2, the first data cell. The rectangle
                ' is recomputed so that MoveSelection can probe pixel points around it.
                RangeSelected = New Range(5, 2, 1, 1)
                RangeSelected.RowIndex = 5
                RangeSelected.ColumnIndex = 2
                RangeSelected.Rectangle = GetRectangle(RangeSelected)

            ElseIf RangeSelected.RowIndex < 0 Then
                RangeSelected.RowIndex = 5
                RangeSelected.ColumnIndex = 2
                RangeSelected.Rectangle = GetRectangle(RangeSelected)

            ElseIf RangeSelected.ColumnIndex > -1 Then
                ' A per-column setting such as "1,-2" read at column 6 moves the selection from
                ' (r, 6) to (r+1, 4), skipping all MSCV rules. Each part passes 0 as the fallback
                ' to ToInt.
                Dim Custom As String = AppMain.DefaultValue("CustomTLGotoCell_" & RangeSelected.ColumnIndex, "")
                If Custom <> "" Then
                    Dim m() As String = Split(Custom, ",")
                    ' A setting that does not split into exactly two parts is ignored, and the
                    ' normal rules below apply.
                    If m.Length = 2 Then
                        RangeSelected.RowIndex += BrameNixMod.Converts.ToInt(m(0), 0)
                        RangeSelected.ColumnIndex += BrameNixMod.Converts.ToInt(m(1), 0)
                        RangeSelected.Rectangle = GetRectangle(RangeSelected)
                        Return True
                    End If
                End If

                Dim TLRow As DataRow = Me.TLData(RangeSelected.RowIndex)
                If TLRow IsNot Nothing Then
                    Dim ms As String = BrameNixMod.Converts.ToStr(Me.TLData(RangeSelected.RowIndex).Item("MSCV"), "")
                    ' With an empty MSCV, columns 5 to 9 step right, column 10 wraps to column 5
                    ' of the next row, and any other column goes straight down. For example, row
                    ' 8, column 10 becomes row 9, column 5.
                    If ms = "" Then
                        If RangeSelected.ColumnIndex >= 5 And RangeSelected.ColumnIndex <= 9 Then
                            RangeSelected.ColumnIndex += 1

                        ElseIf RangeSelected.ColumnIndex = 10 Then
                            RangeSelected.ColumnIndex = 5
                            RangeSelected.RowIndex += 1
                        Else
                            RangeSelected.RowIndex += 1
                        End If
                        RangeSelected.Rectangle = GetRectangle(RangeSelected)

                    Else
                        ' With a non-empty MSCV, a cell in the 5 to 9 block jumps to column 5 of
                        ' the next row instead of stepping right.
                        If RangeSelected.ColumnIndex >= 5 And RangeSelected.ColumnIndex <= 9 Then
                            RangeSelected.RowIndex += 1
                            RangeSelected.ColumnIndex = 5
                            RangeSelected.Rectangle = GetRectangle(RangeSelected)

                        ElseIf ms = "TT" Then
                            Dim i As Integer = RangeSelected.ColumnIndex
                            i += 1
                            If Me.ColumnWidth(i) > 0 Then
                                RangeSelected.ColumnIndex = i
                            Else
                                Do While True
                                    If Me.ColumnWidth(i) > 0 Then
                                        RangeSelected.ColumnIndex = i
                                        Exit Do
                                    End If
                                    i += 1
                                    If i >= 24 Then
                                        RangeSelected.ColumnIndex = 2
                                        RangeSelected.RowIndex += 1
                                        Exit Do
                                    End If
                                Loop
                            End If
                            RangeSelected.Rectangle = GetRectangle(RangeSelected)

                        Else
                            Dim VTs As String = BrameNixMod.Converts.ToStr(Me.TLData(RangeSelected.RowIndex).Item("VTs"), "")
                            Dim rIndex As Integer
                            ' VTs decides how far to look for an empty cell: "®®" or empty
                            ' searches up to column 16, anything else only up to 12. A start past
                            ' the bound, such as column 13 with the limit 12, makes
                            ' GetEmptyCellInRow return -1.
                            If VTs = "®®" Or VTs = "" Then
                                rIndex = GetEmptyCellInRow(TLRow, RangeSelected.RowIndex, RangeSelected.ColumnIndex + 1, 16)
                            Else
                                rIndex = GetEmptyCellInRow(TLRow, RangeSelected.RowIndex, RangeSelected.ColumnIndex + 1, 12)
                            End If
                            If rIndex >= 0 Then
                                RangeSelected.ColumnIndex = rIndex
                                RangeSelected.Rectangle = GetRectangle(RangeSelected)
                            Else
                                ' No empty cell left in range, so the selection goes to column 3
                                ' of the next row. For example, column 3 with columns 4 to 16 all
                                ' filled moves down one row and stays in column 3.
                                RangeSelected.RowIndex += 1
                                RangeSelected.ColumnIndex = 3
                                RangeSelected.Rectangle = GetRectangle(RangeSelected)
                            End If
                            VTs = Nothing
                        End If
                        TLRow = Nothing
                        ms = Nothing
                        Return True
                    End If
                End If
                TLRow = Nothing
            End If
            Return False
        Catch ex As Exception
            BrameNixMod.mEEr.Report(ex, "GridTLQT.AutoGotoCell", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True once the move is processed, and False when blocked at an edge, when the probed
    ''' range has no width, or on an exception. BeforeRangeSelectionChanged is raised even when the
    ''' move then fails.
    ''' </summary>
    Private Function MoveSelection(Optional ByVal Direction As AppMain.DirectionEnum = AppMain.DirectionEnum.Auto, Optional ByVal RaiseEventBeforeRangeSelectionChanged As Boolean = True) As Boolean
        Try
            If RaiseEventBeforeRangeSelectionChanged Then RaiseEvent BeforeRangeSelectionChanged()
            If Direction = AppMain.DirectionEnum.Auto Then AutoGotoCell()
            ' Select Case True takes the first true case, so the Nothing test guards every later
            ' read of RangeSelected.RowIndex.
            Select Case True
                Case RangeSelected Is Nothing
                    ' Probes 2 pixels below the bottom of row 4 at column 4's left edge, which
                    ' hits the first data row.
                    RangeSelected = Me.GetRange(New Point(Me.ColumnLeft(4), Me.RowBottom(4) + 2), False)
                Case RangeSelected.RowIndex < 0
                    RangeSelected = Me.GetRange(New Point(Me.ColumnLeft(4), Me.RowBottom(4) + 2), False)
                ' This is the last row shown on the page. For example, with 30 row heights and
                ' StartRow 8, it is 30 - 1 + 8 - 5 = 32.
                Case RangeSelected.RowIndex = Me.RowHeights.Length - 1 + Me.StartRow - 5 'Cuối trang
                    Select Case Direction
                        Case AppMain.DirectionEnum.Up
                            RangeSelected.RowIndex = -1
                            RangeSelected = Me.GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2), False)

                        Case AppMain.DirectionEnum.Left
                            If RangeSelected.ColumnIndex = 0 Then Return False
                            RangeSelected = Me.GetRange(New Point(RangeSelected.Left - 2, RangeSelected.Top + 2), False)

                        Case AppMain.DirectionEnum.Right
                            If RangeSelected.ColumnIndex = 23 Then Return False
                            Dim rs As Range = Me.GetRange(New Point(RangeSelected.Right + 2, RangeSelected.Top + 2), False)
                            If rs.Width <= 0 Then Return False
                            RangeSelected = rs

                        Case AppMain.DirectionEnum.Down
                            ' Scrolls only while RowIndex - 1 < RowCount + 4. For example, with 20
                            ' data rows, a selection up to row 24 can still scroll down.
                            If RangeSelected.RowIndex - 1 < Me.TLData.RowCount + 4 Then
                                Me.StartRow += 1
                                ' The flag is raised only around the scroll bar change. Draw then
                                ' repaints from the new StartRow, and the rectangle is recomputed
                                ' because the same row now sits one row higher before probing
                                ' below it.
                                Me.Lock_VScrollBar1_ValueChanged = True
                                If Me.VScrollBar1.Value < Me.VScrollBar1.Maximum Then Me.VScrollBar1.Value += 1
                                Me.Lock_VScrollBar1_ValueChanged = False
                                Draw()
                                Me.DrawRangeSelected(Me.RangeSelected, False)
                                RangeSelected.Rectangle = GetRectangle(RangeSelected)
                                Dim rs As Range = Me.GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2), False)
                                If rs.Width <= 0 Then Return False
                                RangeSelected = rs
                            End If
                    End Select

                Case Else
                    Select Case Direction
                        Case AppMain.DirectionEnum.Left
                            Dim i As Integer = RangeSelected.ColumnIndex
                            If i = 0 Then Return False
                            ' At the left edge, probing further left would land in the row header,
                            ' so the column index is stepped directly and the view scrolls one
                            ' column horizontally.
                            If RangeSelected.Left <= Me.RowHeaderWidth Then
                                If RangeSelected.ColumnIndex > 0 Then
                                    RangeSelected.ColumnIndex -= 1
                                    RangeSelected.Rectangle = GetRectangle(RangeSelected)
                                    If Me.HScrollBar1.Value > 0 Then
                                        Me.HScrollBar1.Value -= 1
                                        DrawRangeSelected(RangeSelected, True)
                                    End If
                                End If
                            Else
                                RangeSelected = Me.GetRange(New Point(RangeSelected.Left - 2, RangeSelected.Top + 2), False)
                            End If

                        Case AppMain.DirectionEnum.Right
                            Dim rs As Range = Me.GetRange(New Point(RangeSelected.Right + 2, RangeSelected.Top + 2), False)
                            If rs.Width <= 0 Then Return False
                            RangeSelected = rs
                            ' When the new range extends past Pic_Main's width, the view scrolls
                            ' right by one step and the selection is redrawn.
                            If RangeSelected.Right > Me.Pic_Main.Width AndAlso Me.HScrollBar1.Value < Me.HScrollBar1.Maximum Then
                                Me.HScrollBar1.Value += 1
                                DrawRangeSelected(RangeSelected, True)
                            End If

                        Case AppMain.DirectionEnum.Up
                            Select Case RangeSelected.RowIndex
                                ' Row 0 is the top. Rows 1 to 3 jump to fixed heading ranges
                                ' rather than probing pixels, since heading cells may span several
                                ' columns.
                                Case 0
                                    Return False

                                Case 1
                                    RangeSelected = rTieuDeBang

                                Case 2
                                    RangeSelected = rTenCongTrinh

                                Case 3
                                    RangeSelected = rTenHangMuc

                                Case Else
                                    If RangeSelected.RowIndex > 0 Then
                                        ' Scrolls up only from the first visible row and only
                                        ' while StartRow is above 5, so data scrolling never
                                        ' uncovers the heading rows.
                                        If RangeSelected.RowIndex = Me.StartRow And Me.StartRow > 5 Then
                                            Me.StartRow -= 1
                                            Me.Lock_VScrollBar1_ValueChanged = True
                                            If Me.VScrollBar1.Value > 0 Then Me.VScrollBar1.Value -= 1
                                            Me.Lock_VScrollBar1_ValueChanged = False
                                            Draw()
                                            DrawRangeSelected(RangeSelected, False)
                                            RangeSelected.Rectangle = GetRectangle(RangeSelected)
                                            Dim rs As Range = Me.GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2), False)
                                            If rs.Width <= 0 Then Return False
                                            RangeSelected = rs

                                        Else
                                            RangeSelected = Me.GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2), False)
                                        End If
                                    Else
                                        RangeSelected = Me.GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2), False)
                                    End If
                            End Select

                        Case AppMain.DirectionEnum.Down
                            Select Case RangeSelected.RowIndex
                                ' Down from the heading rows follows a fixed chain of heading
                                ' ranges; from rows 3 and 4 it probes normally.
                                Case 0
                                    RangeSelected = rTenCongTrinh
                                Case 1
                                    RangeSelected = rTenHangMuc
                                Case 2
                                    RangeSelected = Me.rTieuDeCot(2)
                                Case 3, 4
                                    RangeSelected = Me.GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2), False)
                                ' This case is evaluated at run time against RowHeights.Length -
                                ' 1. If that value equals 3 or 4, the earlier case wins.
                                Case Me.RowHeights.Length - 1
                                    ' For example, with 20 data rows, scrolling continues while
                                    ' the row is at most 25.
                                    If RangeSelected.RowIndex - 1 < Me.TLData.RowCount + 5 Then
                                        Me.StartRow += 1
                                        Me.Lock_VScrollBar1_ValueChanged = True
                                        If Me.VScrollBar1.Value < Me.VScrollBar1.Maximum Then Me.VScrollBar1.Value += 1
                                        Me.Lock_VScrollBar1_ValueChanged = False
                                        Draw()
                                        DrawRangeSelected(RangeSelected, False)
                                        RangeSelected.Rectangle = GetRectangle(RangeSelected)
                                        Dim rs As Range = Me.GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2), False)
                                        If rs.Width <= 0 Then Return False
                                        RangeSelected = rs
                                    End If

                                Case Else
                                    ' For a "Group" range, the probe point is shifted right by
                                    ' column 1's width rather than starting from the group's left
                                    ' edge.
                                    If RangeSelected.Description = "Group" Then
                                        RangeSelected = GetRange(New Point(RangeSelected.Left + Columns(1).Width + 2, RangeSelected.Bottom + 2), False)
                                    Else
                                        RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2), False)
                                    End If
                            End Select
                    End Select
            End Select
            ' Only data rows are published, and only when the table has rows. The first event
            ' argument reads like "2R x 3C" for two rows by three columns.
            If Me.TLData.RowCount > 0 AndAlso RangeSelected.RowIndex > 4 Then
                AppMain.TL_RangeSelected = RangeSelected
                RaiseEvent RangeSelectionChanged(RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C", Me.TLData(RangeSelected.RowIndex), RangeSelected.RowIndex, RangeSelected.ColumnIndex)
            End If
            Return True
        Catch ex As Exception
            ' Errors are reported with the method name and False is returned. Any change already
            ' made to RangeSelected, StartRow or the scroll bars is kept.
            BrameNixMod.mEEr.Report(ex, "GridTLQT.MoveSelection", "", Nothing)
            Return False
        End Try
    End Function
End Class
