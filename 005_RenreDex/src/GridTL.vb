' Handles cell selection and keyboard movement in a grid control whose first five rows are headers
' and whose later rows show rows of CurentHM.TLData. MoveSelection is the entry point: it raises
' BeforeRangeSelectionChanged, lets AutoGotoCell choose the next entry cell for Auto moves, and
' otherwise steps by asking GetRange for the cell at a pixel point just beside the current range.
' When the selection leaves the visible area, it scrolls by changing StartRow and the scroll bars.
' RangeSelected is the shared state, and its Rectangle is recomputed after every index change
' because later moves read its edges. Selecting a data row raises RangeSelectionChanged, and
' key-ups on txt_Focus raise it again with a cell address.
Imports BrameNix

Partial Public Class GridTL
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Heights of the rows drawn on screen. UBound(RowHeights) is the last visible grid row, which
    ''' MoveSelection combines with StartRow to tell when the selection is on that last row.
    ''' </summary>
    Friend RowHeights() As Integer
    ''' <summary>
    ''' A selection whose Left is at or left of this width counts as cut off by the row header, so a
    ''' Left move scrolls instead of probing pixels.
    ''' </summary>
    Friend RowHeaderWidth As Integer
    ''' <summary>
    ''' After any change to RowIndex or ColumnIndex, Rectangle must be refreshed with GetRectangle,
    ''' since every pixel-probing move reads Left, Top, Right and Bottom.
    ''' </summary>
    Public RangeSelected As MiraLio.WelroVan.Range 'Thông tin ô đang chọn
    ''' <summary>
    ''' Raised at the start of MoveSelection, before anything moves, unless the caller passes False.
    ''' </summary>
    Public Event BeforeRangeSelectionChanged As BeforeRangeSelectionChangedEventHandler

    ''' <summary>
    ''' Stored header ranges. Judging by how Up and Down pair them, the first three stand for grid
    ''' rows 0, 1 and 2, so vertical moves into those rows use them instead of a pixel lookup.
    ''' </summary>
    Private rTieuDeBang As MiraLio.WelroVan.Range,
            rTenCongTrinh As MiraLio.WelroVan.Range,
            rTenHangMuc As MiraLio.WelroVan.Range,
            rTieuDeCot() As MiraLio.WelroVan.Range
    ''' <summary>
    ''' Up scrolling never takes this below 5, the first row after the five header rows.
    ''' </summary>
    Public StartRow As Integer '(ID-Index) Dòng đầu tiên hiển thị trên lưới.

    ''' <summary>
    ''' Header rows (0-4) are always centred. A data row whose column 2 holds the marker "Ñ" is
    ''' left-aligned in every column. Otherwise the column decides, so column 7 of an ordinary row
    ''' is right-aligned.
    ''' </summary>
    Friend Function GetAlignment(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As System.Windows.Forms.HorizontalAlignment
        If RowIndex < 5 Then Return HorizontalAlignment.Center
        If CurentHM.TLData IsNot Nothing AndAlso BrameNix.Converts.ToStr(CurentHM.TLData.Cell(RowIndex, 2), "") = "Ñ" Then Return HorizontalAlignment.Left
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
    ''' Returns the first visible column in StartColumnIndex..EndColumnIndex whose value is missing,
    ''' an empty string or zero, or -1 when none is found or the range is empty. Columns with
    ''' ColWidth &lt;= 0 are skipped as hidden.
    ''' </summary>
    Private Function GetEmptyCellInRow(ByVal TLRow As DataRow, ByVal RowIndex As Integer, ByVal StartColumnIndex As Integer, ByVal EndColumnIndex As Integer) As Integer
        If StartColumnIndex > EndColumnIndex Then Return -1
        Dim Value As Object
        For i As Integer = StartColumnIndex To EndColumnIndex
            If Me.ColWidth(i) > 0 Then
                Value = TLRow(i)
                If Value Is Nothing OrElse IsDBNull(Value) Then Return i
                ' System.String is the only type here whose name ends in "String", so string
                ' values are tested against "" and never against 0.
                If Value.GetType.ToString.EndsWith("String") Then
                    If Value = "" Then Return i
                    Continue For
                Else
                    ' Any non-string value equal to 0 counts as empty, so a quantity of 0 is
                    ' offered for entry just like a blank cell.
                    If Value = 0 Then Return i
                End If
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Moves RangeSelected to the next cell to fill after an entry, using per-column settings, the
    ''' row's MSCV and VTs values and hidden columns. It returns True when a move was made and False
    ''' otherwise.
    ''' </summary>
    Private Function AutoGotoCell() As Boolean
        Try
            If RangeSelected Is Nothing Then
                ' With no usable selection, the first data cell is row 5, column 2.
                RangeSelected = New MiraLio.WelroVan.Range(5, 2, 1, 1)
                RangeSelected.RowIndex = 5
                RangeSelected.ColumnIndex = 2
                RangeSelected.Rectangle = GetRectangle(RangeSelected)
            ElseIf RangeSelected.RowIndex < 0 Then
                RangeSelected.RowIndex = 5
                RangeSelected.ColumnIndex = 2
                RangeSelected.Rectangle = GetRectangle(RangeSelected)
            Else
                If RangeSelected.ColumnIndex <= -1 Then Return False
                Dim sGoto() As String,
                    TLRow As DataRow
                ' A per-column setting "rowDelta,colDelta" takes priority over all other rules.
                ' For example, "1,-2" stored for column 7 moves from row 9, column 7 to row 10,
                ' column 5. A value without exactly two parts is ignored.
                Dim sGotoCell As String = AppMain.DefaultValue("CustomTLGotoCell_" & RangeSelected.ColumnIndex, "")
                If sGotoCell <> "" Then
                    sGoto = Split(sGotoCell, ",")
                    If sGoto.Length = 2 Then
                        RangeSelected.RowIndex += BrameNix.Converts.ToInt(sGoto(0), 0)
                        RangeSelected.ColumnIndex += BrameNix.Converts.ToInt(sGoto(1), 0)
                        RangeSelected.Rectangle = GetRectangle(RangeSelected)
                        Return True
                    End If
                End If
                ' TLData is indexed with the grid row index itself, the same numbering
                ' RangeSelected uses.
                TLRow = CurentHM.TLData(RangeSelected.RowIndex)
                If TLRow Is Nothing Then Return False
                Dim MSCV As String = BrameNix.Converts.ToStr(CurentHM.TLData(RangeSelected.RowIndex).Item("MSCV"), "")
                ' Rows without MSCV walk columns 5 to 10 and then wrap: column 7 goes to column 8,
                ' while column 10 goes to column 5 of the next row. Any other column simply moves
                ' down one row.
                If MSCV = "" Then
                    If RangeSelected.ColumnIndex >= 5 And RangeSelected.ColumnIndex <= 9 Then
                        RangeSelected.ColumnIndex += 1
                    ElseIf RangeSelected.ColumnIndex = 10 Then
                        RangeSelected.ColumnIndex = 5
                        RangeSelected.RowIndex += 1
                    Else
                        RangeSelected.RowIndex += 1
                    End If
                    RangeSelected.Rectangle = GetRectangle(RangeSelected)
                    Return True
                End If
                ' For rows that have an MSCV, columns 5-9 always continue at column 5 of the next
                ' row.
                If RangeSelected.ColumnIndex >= 5 And RangeSelected.ColumnIndex <= 9 Then
                    RangeSelected.RowIndex += 1
                    RangeSelected.ColumnIndex = 5
                    RangeSelected.Rectangle = GetRectangle(RangeSelected)
                ElseIf MSCV = "TT" Then
                    Dim i As Integer = RangeSelected.ColumnIndex
                    i += 1
                    If Me.ColWidth(i) > 0 Then
                        RangeSelected.ColumnIndex = i
                    Else
loc_MoveFor:
                        i += 1
                        If i >= 24 Then
                            RangeSelected.ColumnIndex = 2
                            RangeSelected.RowIndex += 1
                        ElseIf Me.ColWidth(i) > 0 Then
                            RangeSelected.ColumnIndex = i
                        ElseIf Me.ColWidth(i) <= 0 Then
                            GoTo loc_MoveFor
                        End If
                    End If
                    RangeSelected.Rectangle = GetRectangle(RangeSelected)

                Else
                    Dim VTs As String = BrameNix.Converts.ToStr(CurentHM.TLData(RangeSelected.RowIndex).Item("VTs"), "")
                    Dim Col As Integer
                    ' VTs being "®®" or empty widens the search for an empty cell to column 16.
                    ' Any other value stops it at column 12.
                    If VTs = "®®" Or VTs = "" Then
                        Col = GetEmptyCellInRow(TLRow, RangeSelected.RowIndex, RangeSelected.ColumnIndex + 1, 16)
                    Else
                        Col = GetEmptyCellInRow(TLRow, RangeSelected.RowIndex, RangeSelected.ColumnIndex + 1, 12)
                    End If
                    If Col >= 0 Then
                        RangeSelected.ColumnIndex = Col
                        RangeSelected.Rectangle = GetRectangle(RangeSelected)
                    Else
                        ' With no empty cell left in the row, entry continues at column 3 of the
                        ' next row.
                        RangeSelected.RowIndex += 1
                        RangeSelected.ColumnIndex = 3
                        RangeSelected.Rectangle = GetRectangle(RangeSelected)
                    End If
                    VTs = Nothing
                End If
                TLRow = Nothing
                MSCV = Nothing
                Return True
            End If
            Return False
        Catch ex As Exception
            mEEr.Report(ex, "GridTL.AutoGotoCell", "", Nothing)
            Return False
        End Try
    End Function

    Public Event RangeSelectionChanged As RangeSelectionChangedEventHandler

    Friend Lock_VScrollBar1_ValueChanged As Boolean
    ''' <summary>
    ''' Moves the selection in Direction and returns False when no move is possible. Horizontal and
    ''' vertical steps probe a point 2 pixels outside the current range, and GetRange resolves that
    ''' point to a cell.
    ''' </summary>
    Private Function MoveSelection(Optional ByVal Direction As AppMain.DirectionEnum = AppMain.DirectionEnum.Auto, Optional ByVal RaiseEventBeforeRangeSelectionChanged As Boolean = True) As Boolean
        Try
            If RaiseEventBeforeRangeSelectionChanged Then
                RaiseEvent BeforeRangeSelectionChanged()
            End If
            If Direction = AppMain.DirectionEnum.Auto Then
                ' The Boolean result is not used. AutoGotoCell has already rewritten RangeSelected
                ' by the time the checks below run.
                AutoGotoCell()
            End If
            If RangeSelected Is Nothing Then
                ' The probe point is just below grid row 4 in column 4, so it lands on the first
                ' data row under the headers.
                RangeSelected = GetRange(New System.Drawing.Point(Me.ColumnLeft(4), Me.RowBottom(4) + 2), False)
            ElseIf RangeSelected.RowIndex < 0 Then
                RangeSelected = GetRange(New System.Drawing.Point(Me.ColumnLeft(4), Me.RowBottom(4) + 2), False)
            ElseIf RangeSelected.RowIndex = UBound(RowHeights) + Me.StartRow - 5 Then '<== Dang o dong cuoi tren luoi, chuyen den dong du lieu tiep theo
                Select Case Direction
                    Case AppMain.DirectionEnum.Up
                        RangeSelected.RowIndex = -1
                        RangeSelected = Me.GetRange(New System.Drawing.Point(RangeSelected.Left + 2, RangeSelected.Top - 2), False)
                    Case AppMain.DirectionEnum.Left
                        If RangeSelected.ColumnIndex = 0 Then Return False
                        RangeSelected = Me.GetRange(New System.Drawing.Point(RangeSelected.Left - 2, RangeSelected.Top + 2), False)
                    Case AppMain.DirectionEnum.Right
                        If RangeSelected.ColumnIndex = 23 Then Return False
                        Dim r As MiraLio.WelroVan.Range = Me.GetRange(New System.Drawing.Point(RangeSelected.Right + 2, RangeSelected.Top + 2), False)
                        ' A zero-width range from GetRange means no cell exists at the probe
                        ' point, so the selection stays put.
                        If r.Width <= 0 Then Return False
                        RangeSelected = r
                    Case AppMain.DirectionEnum.Down
                        ' Exit Function leaves the result at its default of False. Below that
                        ' limit, the grid scrolls down one row.
                        If Me.RangeSelected.RowIndex - 1 >= CurentHM.TLData.RowCount + 4 Then Exit Function
                        Me.StartRow += 1
                        ' StartRow has already been advanced, and this flag is true only while the
                        ' scroll bar is being moved to match it.
                        Me.Lock_VScrollBar1_ValueChanged = True
                        If Me.VScrollBar1.Value < Me.VScrollBar1.Maximum Then
                            Me.VScrollBar1.Value += 1
                        End If
                        Me.Lock_VScrollBar1_ValueChanged = False
                        Me.Draw()
                        Me.DrawRangeSelected(Me.RangeSelected, False)
                        ' After Draw, the same indices sit one row higher on screen, so the
                        ' rectangle is refreshed before probing below it.
                        Me.RangeSelected.Rectangle = GetRectangle(Me.RangeSelected)
                        Dim r As MiraLio.WelroVan.Range = Me.GetRange(New System.Drawing.Point(Me.RangeSelected.Left + 2, Me.RangeSelected.Bottom + 2), False)
                        If r.Width <= 0 Then Return False
                        RangeSelected = r
                End Select
            Else
                Select Case Direction
                    Case AppMain.DirectionEnum.Left
                        Dim iCol As Integer = RangeSelected.ColumnIndex
                        If iCol = 0 Then Return False
                        ' The cell is partly hidden behind the row header, so the column index is
                        ' stepped back and the view scrolls left by one instead of probing pixels.
                        If RangeSelected.Left <= RowHeaderWidth Then
                            If RangeSelected.ColumnIndex > 0 Then
                                RangeSelected.ColumnIndex -= 1
                                RangeSelected.Rectangle = GetRectangle(RangeSelected)
                                If HScrollBar1.Value > 0 Then
                                    HScrollBar1.Value -= 1
                                    DrawRangeSelected(RangeSelected, True)
                                End If
                            End If
                        Else
                            RangeSelected = GetRange(New System.Drawing.Point(RangeSelected.Left - 2, RangeSelected.Top + 2), False)
                        End If
                        Exit Select
                    Case AppMain.DirectionEnum.Right
                        Dim r As MiraLio.WelroVan.Range = Me.GetRange(New System.Drawing.Point(RangeSelected.Right + 2, RangeSelected.Top + 2), False)
                        If r.Width <= 0 Then Return False
                        RangeSelected = r
                        ' A cell that extends past Pic_Main's right edge makes the view scroll
                        ' right by one, when the scroll bar allows it.
                        If RangeSelected.Right > Pic_Main.Width Then
                            If HScrollBar1.Value < HScrollBar1.Maximum Then
                                HScrollBar1.Value += 1
                                DrawRangeSelected(RangeSelected, True)
                            End If
                        End If
                        Exit Select
                    Case AppMain.DirectionEnum.Up
                        Select Case RangeSelected.RowIndex
                            ' Row 0 is the top, so Up fails there. Rows 1-3 move to the stored
                            ' range for the row above.
                            Case 0
                                Return False
                            Case 1
                                RangeSelected = rTieuDeBang
                            Case 2
                                RangeSelected = rTenCongTrinh
                            Case 3
                                RangeSelected = rTenHangMuc
                            Case Is > 0
                                ' On the first displayed data row, Up scrolls the view back one
                                ' row before probing, but only while StartRow is above 5.
                                If RangeSelected.RowIndex = Me.StartRow And Me.StartRow > 5 Then
                                    Me.StartRow -= 1
                                    Me.Lock_VScrollBar1_ValueChanged = True
                                    If Me.VScrollBar1.Value > 0 Then
                                        Me.VScrollBar1.Value -= 1
                                    End If
                                    Me.Lock_VScrollBar1_ValueChanged = False
                                    Me.Draw()
                                    Me.DrawRangeSelected(Me.RangeSelected, False)
                                    Me.RangeSelected.Rectangle = GetRectangle(Me.RangeSelected)
                                    Dim r As MiraLio.WelroVan.Range = Me.GetRange(New System.Drawing.Point(RangeSelected.Left + 2, RangeSelected.Top - 2), False)
                                    If r.Width <= 0 Then Return False
                                    RangeSelected = r
                                Else
                                    RangeSelected = GetRange(New System.Drawing.Point(RangeSelected.Left + 2, RangeSelected.Top - 2), False)
                                End If
                            Case Else
                                RangeSelected = GetRange(New System.Drawing.Point(RangeSelected.Left + 2, RangeSelected.Top - 2), False)
                        End Select
                    Case AppMain.DirectionEnum.Down
                        Select Case RangeSelected.RowIndex
                            ' Rows 0-2 hand over to the stored range of the row below. Row 2 goes
                            ' to rTieuDeCot(2).
                            Case 0 : RangeSelected = rTenCongTrinh
                            Case 1 : RangeSelected = rTenHangMuc
                            Case 2 : RangeSelected = rTieuDeCot(2)
                            Case 3, 4
                                RangeSelected = GetRange(New System.Drawing.Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2), False)
                            ' Matches when RowIndex equals UBound(RowHeights). It scrolls down
                            ' like the last-row branch above, but its limit is RowCount + 5
                            ' instead of RowCount + 4.
                            Case UBound(RowHeights)
                                'Kiểm tra xem đã đến vùng hạng mục chưa. Nếu sang hạng mục khác thì di chuyển xuống.
                                If Me.RangeSelected.RowIndex - 1 >= CurentHM.TLData.RowCount + 5 Then Return False
                                Me.StartRow += 1
                                Me.Lock_VScrollBar1_ValueChanged = True
                                If Me.VScrollBar1.Value < Me.VScrollBar1.Maximum Then
                                    Me.VScrollBar1.Value += 1
                                End If
                                Me.Lock_VScrollBar1_ValueChanged = False
                                Me.Draw()
                                Me.DrawRangeSelected(Me.RangeSelected, False)
                                Me.RangeSelected.Rectangle = GetRectangle(Me.RangeSelected)
                                Dim r As MiraLio.WelroVan.Range = Me.GetRange(New System.Drawing.Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2), False)
                                If r.Width <= 0 Then Return False
                                RangeSelected = r
                            Case Else
                                ' For a "Group" range, the probe is shifted right by column 1's
                                ' width, so the cell below is found past that column rather than
                                ' under the range's left edge.
                                If RangeSelected.Description = "Group" Then '>> DON VI > NPC > dinh muc
                                    'Me.ColWidth(1) và trong RangeSelected.Left Làộng rộng cột "Đơn Vị"
                                    RangeSelected = GetRange(New System.Drawing.Point(RangeSelected.Left + Me.ColWidth(1) + 2, RangeSelected.Bottom + 2), False)
                                Else '>> So luong
                                    RangeSelected = GetRange(New System.Drawing.Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2), False)
                                End If
                        End Select
                    ' Auto also lands here, so after AutoGotoCell has moved the selection the
                    ' method returns False and raises no RangeSelectionChanged.
                    Case Else
                        Return False
                End Select
            End If
            ' Only data rows (index above 4) are published. The shared TL_RangeSelected is updated
            ' before listeners receive a size text such as "1R x 1C" together with the data row
            ' and indices.
            If CurentHM.TLData.RowCount > 0 Then
                If RangeSelected.RowIndex > 4 Then
                    TL_RangeSelected = RangeSelected
                    RaiseEvent RangeSelectionChanged(RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C", _
                                                 CurentHM.TLData(RangeSelected.RowIndex), RangeSelected.RowIndex, RangeSelected.ColumnIndex)
                End If
            End If
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridTL.MoveSelection", "", Nothing)
            Return False
        End Try
    End Function

    Private Sub txt_Focus_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txt_Focus.KeyPress

    End Sub
    ''' <summary>
    ''' Republishes the current cell on every key release except modifier keys. Nothing is published
    ''' while UTraCV1 is shown.
    ''' </summary>
    Private Sub txt_Focus_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt_Focus.KeyUp
        If UTraCV1.Visible Then Exit Sub
        Select Case e.KeyCode
            Case Keys.Shift, Keys.Control, Keys.ControlKey, Keys.ShiftKey, Keys.LControlKey, Keys.LShiftKey, Keys.RControlKey, Keys.RShiftKey

            Case Else
                If CurentHM.TLData.RowCount > 0 Then
                    ' Because + binds tighter than &, RowIndex + 1 is added first and then
                    ' appended. Row index 5 gives the suffix "6" after mMath.ABCHex's text for the
                    ' column.
                    RaiseEvent RangeSelectionChanged(mMath.ABCHex(RangeSelected.ColumnIndex) & RangeSelected.RowIndex + 1, CurentHM.TLData(RangeSelected.RowIndex), RangeSelected.RowIndex, RangeSelected.ColumnIndex)
                End If
        End Select
    End Sub
End Class
