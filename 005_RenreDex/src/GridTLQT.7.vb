' Turns mouse input on the Pic_Main picture into cell selection, column resizing, row expand and
' collapse, drag auto-scrolling and hover comments for the grid, and draws the selection highlight
' and its headers. MouseDown sets StartSelectedCell, MouseDownPoint, MouseMode and RangeSelected,
' and MouseMove and MouseUp read them to extend the selection or finish a column resize. Rows 0 to
' 4 always stay on screen, while later rows are drawn only from StartRow, so row indices between 5
' and StartRow - 1 are scrolled off and get no drawing. DrawRangeSelected is called on the old
' range before RangeSelected is replaced and again on the new range, so header colours follow the
' selection. Selection changes go out through RangeSelectionChanged, either as a single-cell
' address or as a "nR x mC" size text.
Imports MiraLio
Imports BrameNix
Partial Public Class GridTLQT
    Inherits System.Windows.Forms.UserControl

    Private Sub Pic_Main_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDoubleClick
        Try
            ' A double-click in the column header auto-fits a column only when MouseMove has
            ' already set the resize cursor, meaning the pointer is on a column's right edge.
            If e.Y <= ColumnHeaderHeight Then
                If Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_VE_SIZEB Then
                    ' The 4-pixel shift moves the hit test back inside the column whose right edge
                    ' was clicked.
                    Dim ColIndex As Integer = GetColumnIndexFromX(e.X - 4, False)
                    If ColIndex < 0 Then Return
                    Dim NewWidth As Integer = TLData.ColumnAutoWith(ColIndex, AppMain.DA.QuyetToans)
                    ' A width of zero or less from ColumnAutoWith leaves the column unchanged;
                    ' InitHeaderRanges runs before Draw so the new width is used in the redraw.
                    If NewWidth > 0 Then
                        Columns(ColIndex).Width = NewWidth
                        InitHeaderRanges()
                        Draw()
                    End If
                End If
            Else
                ' A double-click on an expand marker is left to MouseDown, which toggles the row,
                ' so it does not also open the cell editor.
                If ExpandRecsMouseOn(e.Location) Then Return
                If RangeSelected Is Nothing Then Return
                ' The editor text box takes the alignment of the selected cell before editing
                ' starts.
                txt_Focus.TextAlign = GetAlignment(RangeSelected.RowIndex, RangeSelected.ColumnIndex)
                BeginEdit(True, True)
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTLQT.Pic_Main_MouseDoubleClick", "", Nothing)
        End Try
    End Sub

    Private Sub Pic_Main_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDown
        Try
            If AppMain.MyGD Is Nothing Then Return
            If TLData Is Nothing Then Return
            Dim dr As DataRow
            Dim Msg As String = ""
            Dim CellRange As MiraLio.WelroVan.Range, ClickRange As MiraLio.WelroVan.Range
            ' Ctrl+Alt+left click stores where the clicked cell lies relative to the selection,
            ' keyed by the selected column. Example: selection at row 10, column 3 and click at
            ' row 12, column 5 saves "2,2" under CustomTLGotoCell_3. The click then goes on to be
            ' handled as a normal selection.
            If e.Button = MouseButtons.Left AndAlso My.Computer.Keyboard.CtrlKeyDown Then
                If My.Computer.Keyboard.AltKeyDown Then
                    If RangeSelected IsNot Nothing Then
                        CellRange = GetRange(e.Location, False)
                        If CellRange IsNot Nothing AndAlso (CellRange.RowIndex <> RangeSelected.RowIndex Or CellRange.ColumnIndex <> RangeSelected.ColumnIndex) Then
                            AppMain.DefaultValue("CustomTLGotoCell_" & RangeSelected.ColumnIndex, Nothing) = (CellRange.RowIndex - RangeSelected.RowIndex) & "," & (CellRange.ColumnIndex - RangeSelected.ColumnIndex)
                            AppMain.SaveDefaultValues()
                        End If
                    End If
                Else
                    ClickRange = GetRange(e.Location, False)
                    ' Ctrl+left click on column 2 shows field 27 of the row in a message box, but
                    ' only when field 2 of that row is not blank.
                    If ClickRange.ColumnIndex = 2 Then
                        dr = Me(ClickRange.RowIndex)
                        If dr IsNot Nothing Then
                            Msg = BrameNix.Converts.ToStr(dr(2), "").Trim().ToUpper()
                            If Msg <> "" Then
                                Msg = BrameNix.Converts.ToStr(dr(27), "").Trim()
                                If Msg <> "" Then
                                    MsgBox(Msg, MsgBoxStyle.OkOnly)
                                End If
                            End If
                            dr = Nothing
                        End If
                    End If
                End If
            End If

            Dim ClickedRange As MiraLio.WelroVan.Range
            ' A right click inside the current selection returns here, so the selection stays as
            ' it is.
            If e.Button = MouseButtons.Right Then
                ClickedRange = GetRange(e.Location, False)
                If RangeSelected IsNot Nothing AndAlso RangeSelected.ContainsCell(ClickedRange) Then Return
            End If

            CurrentLastRowIndex = TLData.LastRowIndex
            CurrentLastColumnIndex = 23

            ' In formula cell-picking mode a click adds the clicked cell's address to the editor
            ' text and moves the caret to the end. It returns before the selection or the edit
            ' state changes.
            If InSelectCellIntoFormulaMode Then
                StartSelectedCell = GetRange(e.Location, False)
                If StartSelectedCell IsNot Nothing Then
                    txt_Focus.Text &= StartSelectedCell.Address(True)
                    txt_Focus.SelectionLength = 0
                    txt_Focus.SelectionStart = txt_Focus.Text.Length
                    ThisEditForSelectCellIntoFormula = True
                End If
                Return
            End If

            RaiseEvent BeforeRangeSelectionChanged()
            ' An open edit is committed before the selection moves; if EndEdit reports "Formula
            ' Error" through Msg, the click goes no further.
            If _IsEditing Then
                EndEdit(Msg)
                If Msg = "Formula Error" Then Return
            End If

            MouseMode = ""
            ' The old range is redrawn with IsSelect False before RangeSelected is replaced, so
            ' its header highlight is cleared.
            DrawRangeSelected(RangeSelected, False)
            ' A click in the row header selects the whole row and starts "Select Rows" mode, which
            ' MouseMove uses to extend the selection over more rows.
            If e.X < RowHeaderWidth Then
                RangeSelected = New MiraLio.WelroVan.Range(-1, -1, 0, 0)
                With RangeSelected
                    .RowIndex = GetRowIndexFromY(e.Y, False)
                    .RowCount = 1
                    .ColumnIndex = 0
                    .ColumnCount = 37
                End With
                MouseMode = "Select Rows"
                MouseDownPoint = e.Location
                DrawRangeSelected(RangeSelected, True)
                StartSelectedCell = GetRange(e.Location, False)
                Return
            End If

            ' Shift+click extends from the anchor cell of the last plain click to the clicked
            ' cell, without moving the anchor.
            If My.Computer.Keyboard.ShiftKeyDown Then
                RangeSelected = GetRange(StartSelectedCell, GetRange(e.Location, False))
            Else
                MouseDownPoint = e.Location
                StartSelectedCell = GetRange(e.Location, False)
                ' On a column edge in the header, the click only records the column and its left
                ' edge for the resize. It returns before the selection changes, and MouseUp then
                ' applies the new width.
                If e.Y < ColumnHeaderHeight AndAlso Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_VE_SIZEB Then
                    MouseMode = "Resize Column"
                    MouseDownColumn = MouseInColumnRight(e.Location)
                    MouseDownColumnLeft = ColumnLeft(MouseDownColumn)
                    Return
                End If
                RangeSelected = GetRange(e.Location, False)
            End If
            AppMain.TL_RangeSelected = RangeSelected

            ' Clicking an expand marker toggles that row, and only when its DVTinh value is at
            ' least its row index. A Height of zero or more means the row is expanded and gets
            ' collapsed; a negative Height means it gets expanded. The scroll bar is rebuilt
            ' because the number of visible rows changes.
            If ExpandRecsMouseOn(e.Location) AndAlso BrameNix.Converts.ToInt(TLData(RangeSelected.RowIndex)("DVTinh"), 0) >= RangeSelected.RowIndex Then
                If TLData(RangeSelected.RowIndex)("Height") >= 0 Then
                    TLData.Collapse(RangeSelected.RowIndex)
                Else
                    TLData.Expand(RangeSelected.RowIndex)
                End If
                InitScrollBar(-1)
                Draw()
                Return
            End If

            DrawRangeSelected(RangeSelected, True)
            txt_Focus.Focus()
            GetRowIndexFromY(e.Y, False)
            If TLData.RowCount > 0 Then
                ' Selections starting in the five fixed top rows send Nothing in place of a data
                ' row.
                If RangeSelected.RowIndex < 5 Then
                    RaiseEvent RangeSelectionChanged(RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C", Nothing, RangeSelected.RowIndex, RangeSelected.ColumnIndex)
                Else
                    RaiseEvent RangeSelectionChanged(RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C", TLData(RangeSelected.RowIndex), RangeSelected.RowIndex, RangeSelected.ColumnIndex)
                End If
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTLQT.Pic_Main.MouseDown", "", Nothing)
        End Try
    End Sub

    Private Sub Pic_Main_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseMove
        ' Re-raises the event as the control's own MouseMove so that code using the control sees
        ' pointer movement over the picture.
        Me.OnMouseMove(e)
        ' While a cell is being edited, moving the mouse does nothing here.
        If Not _IsEditing Then
            Try
                If ExpandRecsMouseOn(e.Location) Then
                    If Pic_Main.Cursor <> System.Windows.Forms.Cursors.Default Then
                        Pic_Main.Cursor = System.Windows.Forms.Cursors.Default
                    End If
                    Return
                End If

                ' During a left drag, leaving the picture or crossing back over the fixed header
                ' rows or the row header starts timer-driven auto-scrolling, and the move is
                ' handled no further. Otherwise the timer is stopped.
                If e.Button = MouseButtons.Left Then
                    If CheckVuotLeDuoiPhai(e) Then Return
                    If CheckScrollOnColumnHeaderMove(e) Then Return
                    If CheckScrollOnRowHeaderMove(e) Then Return
                End If
                TimerAutoScroll.Enabled = False

                ' During a column resize a dotted guide line is drawn straight onto the screen.
                ' Refresh wipes the previous line first, and the line is drawn only right of the
                ' column's left edge, so it cannot show a negative width.
                If MouseMode = "Resize Column" AndAlso e.Button = MouseButtons.Left Then
                    Dim PicGraphics As Graphics = Pic_Main.CreateGraphics()
                    If FrontX > 0 Then Pic_Main.Refresh()
                    If e.X > MouseDownColumnLeft Then
                        FrontX = e.X
                        PicGraphics.DrawLine(AppMain.GridDotPen, e.X, 0, e.X, Pic_Main.Height - 1)
                    End If
                    PicGraphics.Dispose()
                    Return
                End If

                ' Hovering over the column header shows the resize cursor on a column's right edge
                ' and the down-arrow cursor elsewhere.
                If e.Y < ColumnHeaderHeight Then
                    If MouseInColumnRight(e.Location) >= 0 Then
                        If Pic_Main.Cursor <> MiraLio.Skins.Cursors.mCursors.Cursor_VE_SIZEB Then
                            Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_VE_SIZEB
                        End If
                    Else
                        If Pic_Main.Cursor <> MiraLio.Skins.Cursors.mCursors.Cursor_Down Then
                            Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_Down
                        End If
                    End If
                ElseIf MouseMode = "Select Rows" And e.X < RowHeaderWidth And e.Button = MouseButtons.Left Then
                    ' Dragging in the row header extends the row selection from the anchor.
                    ' Redrawing happens only when the address actually changes, which avoids
                    ' flicker.
                    Dim RowsRange As MiraLio.WelroVan.Range = GetRange(StartSelectedCell, GetRange(e.Location, True))
                    If RowsRange.Address(True) <> RangeSelected.Address(True) Then
                        DrawRangeSelected(RangeSelected, False)
                        RangeSelected = RowsRange
                        DrawRangeSelected(RangeSelected, True)
                    End If
                Else
                    If Pic_Main.Cursor <> MiraLio.Skins.Cursors.mCursors.Cursor_Cross Then
                        Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_Cross
                    End If
                    If e.Button = MouseButtons.Left Then
                        If AppMain.MyGD Is Nothing Then Return
                        If TLData Is Nothing Then Return
                        Dim CellsRange As MiraLio.WelroVan.Range = GetRange(StartSelectedCell, GetRange(e.Location, True))
                        ' A 1x1 range has ColumnCount + RowCount = 2 and is reported by its cell
                        ' address; larger ranges are reported as a size such as "3R x 2C". Ranges
                        ' starting in rows 0 to 4 are not reported.
                        If CellsRange.ColumnCount + CellsRange.RowCount = 2 Then
                            If TLData.RowCount > 0 AndAlso RangeSelected IsNot Nothing AndAlso CellsRange.RowIndex > 4 Then
                                RaiseEvent RangeSelectionChanged(mMath.ABCHex(CellsRange.ColumnIndex) & (CellsRange.RowIndex + 1), TLData(CellsRange.RowIndex), CellsRange.RowIndex, CellsRange.ColumnIndex)
                            End If
                        ElseIf TLData.RowCount > 0 AndAlso RangeSelected IsNot Nothing AndAlso CellsRange.RowIndex > 4 Then
                            RaiseEvent RangeSelectionChanged(CellsRange.RowCount & "R x " & CellsRange.ColumnCount & "C", TLData(CellsRange.RowIndex), CellsRange.RowIndex, CellsRange.ColumnIndex)
                        End If

                        If RangeSelected IsNot Nothing AndAlso (CellsRange.RowIndex <> RangeSelected.RowIndex Or CellsRange.RowCount <> RangeSelected.RowCount Or CellsRange.ColumnIndex <> RangeSelected.ColumnIndex Or CellsRange.ColumnCount <> RangeSelected.ColumnCount) Then
                            ' A range starting in the scrolled-off band between row 5 and StartRow
                            ' is assigned without drawing, because its rows are not on screen.
                            If CellsRange.RowIndex > 4 And CellsRange.RowIndex < StartRow Then
                                RangeSelected = CellsRange
                            Else
                                DrawRangeSelected(RangeSelected, False)
                                RangeSelected = CellsRange
                                DrawRangeSelected(RangeSelected, True)
                            End If
                            Pic_Main.Refresh()
                        End If
                    End If
                End If

                ' Comment and note pop-ups are updated only while no button is pressed, so they do
                ' not appear during drags.
                If e.Button = MouseButtons.None Then
                    InitShowComment(e.Location)
                    InitShowDMNote(e.Location)
                End If
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "GridTLQT.Pic_Main_MouseMove", "", Nothing)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Shows pn_Comment beside the hovered cell when that cell's format range holds non-blank text
    ''' in Value, and hides it otherwise. The Finally block hides the panel on every path where
    ''' nothing was shown, including early returns, the fixed top rows and errors.
    ''' </summary>
    Private Sub InitShowComment(ByVal MousePoint As Point)
        Dim IsShown As Boolean = False
        Try
            Dim RowIndex As Integer = GetRowIndexFromY(MousePoint.Y, False)
            If RowIndex < 5 Then Return
            Dim ColIndex As Integer = GetColumnIndexFromX(MousePoint.X, False)
            If ColIndex < 0 Then Return

            Dim Formats() As MiraLio.WelroVan.Range = Nothing
            ' RowFormats is fetched only when the hovered row changes and is kept in
            ' OldRowFormats, so moving along one row reuses it.
            If RowIndex = OldRowFormats_RowIndex Then
                If OldRowFormats IsNot Nothing Then Formats = OldRowFormats
            Else
                OldRowFormats_RowIndex = RowIndex
                Formats = RowFormats(RowIndex)
                OldRowFormats = Formats
            End If
            If Formats Is Nothing Then Return

            If Formats(ColIndex) IsNot Nothing AndAlso BrameNix.Converts.ToStr(Formats(ColIndex).Value, "").Trim() <> "" Then
                If Formats(ColIndex).Value <> txt_Comment.Text Then
                    txt_Comment.Text = CStr(Formats(ColIndex).Value)
                End If
                IsShown = True
                ' The panel Tag holds "row;col", so the panel is placed again only when the
                ' hovered cell changes.
                If BrameNix.Converts.ToStr(pn_Comment.Tag, "") <> RowIndex & ";" & ColIndex Then
                    Dim Rec As Rectangle = GetRectangle(New MiraLio.WelroVan.Range(RowIndex, ColIndex, ""))
                    ' The panel sits 8 pixels right of and above the cell. It moves up when it
                    ' would pass the picture's bottom, and flips to the left of the cell when it
                    ' would pass the right edge and there is room on the left.
                    pn_Comment.Left = Rec.Right + 8
                    pn_Comment.Top = Rec.Top - 8
                    If pn_Comment.Bottom > Pic_Main.Height Then
                        pn_Comment.Top -= pn_Comment.Bottom - Pic_Main.Height
                    End If
                    If pn_Comment.Right > Pic_Main.Width AndAlso Rec.Left - pn_Comment.Width > 0 Then
                        pn_Comment.Left = Rec.Left - pn_Comment.Width - 8
                    End If
                    pn_Comment.Tag = RowIndex & ";" & ColIndex
                End If
                If Not pn_Comment.Visible Then pn_Comment.Visible = True
            End If
            If Formats IsNot Nothing Then GC.SuppressFinalize(Formats)
        Catch ex As Exception
        Finally
            If Not IsShown Then pn_Comment.Visible = False
        End Try
    End Sub

#Region "AutoScroll"

    ''' <summary>
    ''' Starts auto-scrolling down or right once the pointer leaves the bottom or right edge of the
    ''' picture. A pointer exactly on the bottom edge gives a distance of 0, which starts the timer
    ''' but keeps its last interval. When the pointer is inside, the timer is switched off here.
    ''' </summary>
    Private Function CheckVuotLeDuoiPhai(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
        Dim IsOut As Boolean = False
        Dim Distance As Integer = -1
        If e.Y >= Pic_Main.Height Then
            Distance = e.Y - Pic_Main.Height
            TimerAutoScroll_For = "RowDown"
            IsOut = True
        ElseIf e.X > Pic_Main.Width Then
            Distance = e.X - Pic_Main.Width
            TimerAutoScroll_For = "ColumnRight"
            IsOut = True
        End If
        TimerAutoScroll.Enabled = IsOut
        If IsOut AndAlso Distance > 0 Then
            ' The further out the pointer is, the faster the timer fires. Example: 10 pixels out
            ' gives 100 - 40 = 60 ms, and 24 pixels or more gives a value under 5, which is raised
            ' to 5 ms.
            Distance = 100 - 4 * Distance
            If Distance < 5 Then Distance = 5
            TimerAutoScroll.Interval = Distance
        End If
        If IsOut Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function CheckScrollOnColumnHeaderMove(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
        Try
            ' Applies only when rows are scrolled past the fixed top rows and the drag began below
            ' them. Dragging up over the bottom of row 4 then scrolls rows up, with the same
            ' distance-to-interval rule.
            If StartRow > 4 Then
                Dim HeaderBottom As Integer = RowBottom(4)
                If e.Y <= HeaderBottom AndAlso MouseDownPoint.Y >= HeaderBottom Then
                    Dim Distance As Integer = HeaderBottom - e.Y
                    TimerAutoScroll_For = "RowUp"
                    TimerAutoScroll.Enabled = True
                    Distance = 100 - 4 * Distance
                    If Distance < 5 Then Distance = 5
                    TimerAutoScroll.Interval = Distance
                    Return True
                End If
            End If
            Return False
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "CheckScrollOnColumnHeaderMove", "", Nothing)
            Return False
        End Try
    End Function

    Private Function CheckScrollOnRowHeaderMove(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
        ' Dragging left from the cell area into the row header scrolls columns left. The speed
        ' follows how far into the header the pointer is, with a floor of 5 ms.
        If e.X <= RowHeaderWidth AndAlso MouseDownPoint.X >= RowHeaderWidth Then
            Dim Distance As Integer = RowHeaderWidth - e.X
            TimerAutoScroll_For = "ColumnLeft"
            TimerAutoScroll.Enabled = True
            Distance = 100 - 4 * Distance
            If Distance < 5 Then Distance = 5
            TimerAutoScroll.Interval = Distance
            Return True
        Else
            Return False
        End If
    End Function

#End Region

    Private Sub Pic_Main_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseUp
        Try
            ' Auto-scrolling always stops on button release, even during editing.
            TimerAutoScroll.Enabled = False
            TimerAutoScroll_For = ""
            If _IsEditing Then Return
            If e.Button = MouseButtons.Left Then
                If MouseMode = "Resize Column" Then
                    ' The new width is the old width plus the horizontal drag, and never less than
                    ' 10. Example: width 80 with the button pressed at X 300 and released at 340
                    ' gives 120; released at 200 gives -20, which becomes 10.
                    Dim NewWidth As Integer = Columns(MouseDownColumn).Width + e.X - MouseDownPoint.X
                    If NewWidth <= 10 Then NewWidth = 10
                    Columns(MouseDownColumn).Width = NewWidth
                    InitHeaderRanges()
                    ' Rows whose TenCV is not empty and whose Height is positive get Height set to
                    ' 0 before the redraw after a resize.
                    Dim CVRows() As DataRow = TLData.Data.Select("TenCV<>''")
                    If CVRows IsNot Nothing AndAlso CVRows.Length > 0 Then
                        For i As Integer = 0 To CVRows.Length - 1
                            If CVRows(i)("Height") > 0 Then
                                CVRows(i)("Height") = 0
                            End If
                        Next
                    End If
                    CVRows = Nothing
                    Draw()
                    MouseMode = ""
                End If
                ' A plain left release reports the selection's cell address. The row is read from
                ' AppMain.MyGD.TLData, and only selections starting below the five fixed rows are
                ' reported.
                If Not My.Computer.Keyboard.ShiftKeyDown Then
                    If AppMain.MyGD Is Nothing Then Return
                    If TLData Is Nothing Then Return
                    With AppMain.MyGD
                        If .TLData.RowCount > 0 AndAlso RangeSelected IsNot Nothing AndAlso RangeSelected.RowIndex > 4 Then
                            RaiseEvent RangeSelectionChanged(mMath.ABCHex(RangeSelected.ColumnIndex) & (RangeSelected.RowIndex + 1), .TLData(RangeSelected.RowIndex), RangeSelected.RowIndex, RangeSelected.ColumnIndex)
                        End If
                    End With
                End If
            End If
            Draw()
            txt_Focus.Focus()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTLQT.Pic_Main_MouseUp", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the pixel rectangle from the first column's left and first row's top to the last
    ''' column's right and last row's bottom. For a missing or invalid range, Return Nothing gives
    ''' an empty Rectangle, and callers check its width and height.
    ''' </summary>
    Private Function GetRectangle(ByVal Range As MiraLio.WelroVan.Range) As Rectangle
        If Range Is Nothing Then Return Nothing
        If Range.RangeOK = False Then Return Nothing

        Dim X1 As Integer = ColumnLeft(Range.ColumnIndex)
        Dim X2 As Integer = ColumnRight(Range.ColumnIndex + Range.ColumnCount - 1)
        Dim y1 As Integer = RowTop(Range.RowIndex)
        Dim y2 As Integer = RowBottom(Range.RowIndex + Range.RowCount - 1)

        Return New Rectangle(X1, y1, X2 - X1, y2 - y1)

    End Function
    ''' <summary>
    ''' Repaints row-header cells from RowIndex1 to RowIndex2 in either order, with active or normal
    ''' colours, and writes each row's one-based number. Step0 records how far drawing got and is
    ''' included in the error report.
    ''' </summary>
    Private Sub DrawSelectedRowHeader(ByRef gr As Graphics, ByVal RowIndex1 As Integer, ByVal RowIndex2 As Integer, Optional ByVal IsSelect As Boolean = True)
        Dim Step0 As String = "0"
        Try

            Dim r1 As Integer = RowIndex1
            Dim r2 As Integer = RowIndex2
            If r1 > r2 Then
                r1 = RowIndex2
                r2 = RowIndex1
            End If
            'Skip draw ...

            If r2 > 4 And r2 < StartRow Then
                Return
            End If


            If r1 > 4 And r1 < StartRow Then
                r1 = StartRow
            End If


            Step0 = 1
            Dim Y1 As Integer = Me.RowTop(r1)
            Step0 = 2
            ' Nothing is drawn when the first row's top is not below 0, or when the computed
            ' bottom is not below the top.
            If Y1 > 0 Then
                Step0 = 3
                Dim Y2 As Integer = Me.RowBottom(r2)
                Step0 = 4
                If Y2 > Y1 Then
                    Dim Rec As Rectangle = New Rectangle(1, Y1 + 1, RowHeaderWidth - 1, Y2 - Y1 - 1)
                    Dim DrawPen As Pen
                    If IsSelect Then
                        DrawPen = New Pen(Me.HeaderActiveGridColor)
                        Using FillBrush As New SolidBrush(Me.HeaderActiveBackColor)
                            gr.FillRectangle(FillBrush, Rec)
                        End Using
                    Else
                        DrawPen = New Pen(Me.HeaderGridColor)
                        Using FillBrush As New SolidBrush(Me.HeaderBackColor)
                            gr.FillRectangle(FillBrush, Rec)
                        End Using
                    End If
                    gr.DrawLine(DrawPen, RowHeaderWidth, Y1 + 1, RowHeaderWidth, Y2)

                    Dim RowTop As Integer = Y1
                    Step0 = 5
                    Dim ARowIndex As Integer
                    For i As Integer = r1 To r2
                        ARowIndex = i
                        ' Converts a row index to its slot in RowHeights, where scrolled rows
                        ' follow the five fixed ones. Example: with StartRow 20, row 22 maps to
                        ' slot 7.
                        If ARowIndex > 4 Then ARowIndex = ARowIndex - StartRow + 5
                        If ARowIndex >= 0 AndAlso ARowIndex < RowHeights.Length Then
                            ' A row of zero height gets no number, only a black line marking where
                            ' it sits.
                            If RowHeights(ARowIndex) > 0 Then
                                Rec = New Rectangle(-2, RowTop, RowHeaderWidth + 4, RowHeights(ARowIndex))
                                gr.DrawString(CStr(i + 1), MiraLio.mFonts.HeaderFont, Brushes.Black, Rec, MiraLio.mStringFormats.StrFormatBottomCenter)

                                RowTop = RowTop + RowHeights(ARowIndex)
                                gr.DrawLine(DrawPen, 1, RowTop, RowHeaderWidth - 1, RowTop)
                            Else
                                gr.DrawLine(Pens.Black, 1, RowTop + 1, RowHeaderWidth - 1, RowTop + 1)
                            End If
                        End If
                    Next
                    DrawPen.Dispose()
                    Step0 = 9
                End If
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "DrawSelectedRowHeader ErrStep =" & Step0, "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Repaints column-header cells from ColumnIndex1 to ColumnIndex2 in either order, labelling
    ''' each with mMath.ABCHex of its index. Hidden and zero-width columns are skipped, and the loop
    ''' stops at the end of Columns.
    ''' </summary>
    Private Sub DrawSelectedColumnHeader(ByRef gr As Graphics, ByVal ColumnIndex1 As Integer, ByVal ColumnIndex2 As Integer, Optional ByVal IsSelect As Boolean = True)
        Dim c1 As Integer = ColumnIndex1
        Dim c2 As Integer = ColumnIndex2
        If c1 > c2 Then
            c1 = ColumnIndex2
            c2 = ColumnIndex1
        End If
        Dim X1 As Integer = ColumnLeft(c1)
        If X1 > 0 Then
            Dim X2 As Integer = ColumnRight(c2)
            If X2 > X1 Then
                Dim Rec As Rectangle = New Rectangle(X1 + 1, 1, X2 - X1 - 1, ColumnHeaderHeight - 1)
                Dim DrawPen As Pen
                If IsSelect Then
                    DrawPen = New Pen(Me.HeaderActiveGridColor)
                    Using FillBrush As New SolidBrush(Me.HeaderActiveBackColor)
                        gr.FillRectangle(FillBrush, Rec)
                    End Using
                Else
                    DrawPen = New Pen(Me.HeaderGridColor)
                    Using FillBrush As New SolidBrush(Me.HeaderBackColor)
                        gr.FillRectangle(FillBrush, Rec)
                    End Using
                End If
                gr.DrawLine(DrawPen, X1 + 1, ColumnHeaderHeight, X2, ColumnHeaderHeight)

                Dim ColLeft As Integer = X1
                For i As Integer = c1 To c2
                    If i >= Me.Columns.Length Then Exit For
                    If Me.Columns(i).Visible AndAlso Me.Columns(i).Width > 0 Then
                        Rec = New Rectangle(ColLeft, 0, Me.Columns(i).Width, ColumnHeaderHeight)
                        gr.DrawString(mMath.ABCHex(i), MiraLio.mFonts.HeaderFont, Brushes.Black, Rec, MiraLio.mStringFormats.StrFormatMiddleCenter)
                        ColLeft = ColLeft + Me.Columns(i).Width
                        gr.DrawLine(DrawPen, ColLeft, 1, ColLeft, ColumnHeaderHeight - 1)
                    End If
                Next
                DrawPen.Dispose()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Marks a range on the picture's bitmap and repaints its column and row headers. The same
    ''' InvertColorRectangle call runs whatever IsSelect is; IsSelect only picks the header colours.
    ''' The computed rectangle is stored on the range.
    ''' </summary>
    Private Sub DrawRangeSelected(ByRef Range As MiraLio.WelroVan.Range, Optional ByVal IsSelect As Boolean = True)
        Try
            If Range Is Nothing Then Return
            If Pic_Main.Image Is Nothing Then Return


            'Draw Range
            Dim Rec As Rectangle = GetRectangle(Range)
            Range.Rectangle = Rec
            If Rec.Height > 0 And Rec.Width > 0 Then
                With Pic_Main
                    Dim bm As Bitmap = CType(.Image, Bitmap)
                    ' The last two arguments keep the inversion off the row and column header
                    ' areas.
                    Zendaria.WelroVan.GridFunctions.InvertColorRectangle(bm, Rec, RowHeaderWidth + 1, ColumnHeaderHeight + 1)
                    .Image = bm
                End With
                ' Me.gr is recreated from the image after the bitmap is put back, so later header
                ' drawing goes onto the current image.
                If Me.gr IsNot Nothing Then Me.gr.Dispose()
                Me.gr = Graphics.FromImage(Me.Pic_Main.Image)
            End If

            ' Headers are drawn only for a range with a visible width or height.
            If Rec.Width > 0 Then DrawSelectedColumnHeader(Me.gr, Range.ColumnIndex, Range.ColumnIndex + Range.ColumnCount - 1, IsSelect)
            If Rec.Height > 0 Then DrawSelectedRowHeader(Me.gr, Range.RowIndex, Range.RowIndex + Range.RowCount - 1, IsSelect)

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "DrawRangeSelected", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Selects the single cell at the given indices and stores its rectangle; negative indices are
    ''' ignored. The screen changes only when ReDraw is True.
    ''' </summary>
    Public Sub GotoCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer, Optional ByVal ReDraw As Boolean = True)
        Try
            If RowIndex < 0 Then Return
            If ColumnIndex < 0 Then Return
            Me.RangeSelected = New MiraLio.WelroVan.Range(RowIndex, ColumnIndex, 1, 1)
            Me.RangeSelected.Rectangle = GetRectangle(Me.RangeSelected)
            If ReDraw Then Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTLQT.GotoCell", "", Nothing)
        End Try
    End Sub


End Class
