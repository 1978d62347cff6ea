' Draws a spreadsheet-style grid into the image of Pic_Main and moves a cell selection in response
' to keys and the mouse. _Draw paints headers, title rows and data through the shared Graphics gr,
' then draws the top column header row and recomputes LastVisibleColumn and LastViewColumn, which
' GotoCell_Right reads to decide when to scroll. The GotoCell routines step RangeSelected through
' SheetView's scroll maps, adjust StartRow, StartColumn and the scroll bars, then redraw. The
' mouse handlers turn pixel positions into Range objects with GetRange and merge them with the
' anchor StartSelectedCell for shift or drag selection. A press on a header border switches to
' column-resize mode instead of selecting.
Imports MiraLio.Skins
Imports MiraLio
Imports MiraLio.WelroVan
Imports MiraLio.Skins.SkinScrollBar
Imports MiraLio.Skins.Cursors
Imports BrameNix
Imports System.Data.OleDb


Partial Public Class GridGiaMQT
    Inherits System.Windows.Forms.UserControl

#Region "Declares"
    Private PicSize As Size
    ''' <summary>
    ''' Height in pixels of the top header band; MouseDown and MouseMove treat points above it as
    ''' header and points below it as grid.
    ''' </summary>
    Friend ColumnHeaderHeight As Integer
    ''' <summary>
    ''' First row index holding data; Home and FirstRow reset both the selection and StartRow to it,
    ''' and GotoCell_Up uses it as the boundary between map stepping and plain decrement.
    ''' </summary>
    Private StartDataRow As Integer
    Private GridPen As Pen
    Friend ColIndex_MoreInfo As Integer
    ''' <summary>
    ''' Both lock flags are set True only for the duration of a programmatic scroll bar Value
    ''' assignment in the GotoCell routines, which then call Draw themselves.
    ''' </summary>
    Private Lock_VScrollBar1_ValueChanged As Boolean
    Private Lock_HScrollBar1_ValueChanged As Boolean
#End Region
    ''' <summary>
    ''' Data area rectangle; _Draw sets its width from the column layout, then recomputes its height
    ''' from BottomY once the data has been drawn.
    ''' </summary>
    Private GridRec As Rectangle
    ''' <summary>
    ''' Last column whose right edge falls inside the picture width, recomputed on every _Draw.
    ''' </summary>
    Friend LastViewColumn As Integer
    ''' <summary>
    ''' Last column with a positive width, recomputed on every _Draw; GotoCell_End moves the
    ''' selection here.
    ''' </summary>
    Friend LastVisibleColumn As Integer
    ''' <summary>
    ''' X of the dotted resize guide last drawn; while it is positive, the next resize move
    ''' refreshes the picture first so the old guide disappears.
    ''' </summary>
    Private FrontX As Integer
    Private MouseDownColumn As Integer
    ''' <summary>
    ''' Left edge of the column being resized; the guide is drawn only to the right of it.
    ''' </summary>
    Private MouseDownColumnLeft As Integer
    ''' <summary>
    ''' Current selection; after its indexes change, its Rectangle must be recomputed before it is
    ''' drawn.
    ''' </summary>
    Public RangeSelected As Range
    ''' <summary>
    ''' Anchor set by a plain mouse press; shift-click and dragging both merge it with the cell
    ''' under the mouse.
    ''' </summary>
    Friend StartSelectedCell As Range
    Private MouseDownPoint As Point
    Friend Event BeforeRangeSelectionChanged As BeforeRangeSelectionChangedEventHandler
    ''' <summary>
    ''' While this equals "Resize Column" and the left button is held, MouseMove draws a resize
    ''' guide instead of extending the selection.
    ''' </summary>
    Private MouseMode As String
    ''' <summary>
    ''' When True, _Draw keeps txt_Focus over the selection and MouseDown ends the edit before
    ''' changing the selection.
    ''' </summary>
    Private _IsEditing As Boolean

#Region "Draw"
    ''' <summary>
    ''' First column scrolled into view; it is passed to the ColumnLeft and ColumnRight helpers, and
    ''' MouseInColumnRight scans from it.
    ''' </summary>
    Public StartColumn As Integer
    ''' <summary>
    ''' Returns False if startup has not completed, the picture is too small, there is no data, or
    ''' an exception is reported. Returns inside Try still run Finally, so the selection and editor
    ''' box are repositioned even on those early exits.
    ''' </summary>
    Private Function _Draw() As Boolean
        If StartUpOK = False Then Return False
        Try
            PicSize = Pic_Main.Size
            If PicSize.Width < 1 Or PicSize.Height <= ColumnHeaderHeight Then Return False

            ' Prepares gr for the picture's image; every drawing call in this class then goes
            ' through gr.
            BitmapUtil.GetGraphics(gr, Pic_Main.Image, PicSize)
            SheetView.RowClear()


            gr.TextContrast = 10


            ' The grid spans from the row header to the right edge of ColIndex_MoreInfo, so its
            ' width is that edge minus RowHeaderWidth.
            GridRec.Width = Zendaria.WelroVan.GridFunctions.ColumnRight(ColIndex_MoreInfo, ColWidths, RowHeaderWidth, StartColumn) - RowHeaderWidth

            ' Running y position; the grid height computed later is BottomY minus GridRec.Top, so
            ' it reflects whatever BottomY holds after the title and data drawing.
            Dim BottomY As Integer = ColumnHeaderHeight
            Dim X1 As Integer = RowHeaderWidth

            ' Headers are drawn before the data check, so they still appear when _Data is Nothing.
            DrawHeaders()

            If _Data Is Nothing Then
                Return False
            End If


            Draw_TieuDeBang(gr, BottomY)
            Draw_TieuDeCot(gr, BottomY)

            GridRec = New Rectangle(RowHeaderWidth, BottomY, GridRec.Width, 333)

            DrawData(gr, BottomY)

            GridRec = New Rectangle(RowHeaderWidth, GridRec.Top, GridRec.Width, BottomY - GridRec.Top)

            ' Closes the grid with a horizontal line under the last drawn row.
            gr.DrawLine(GridPen, GridRec.Left + 1, BottomY, GridRec.Right, BottomY)

            'Vẽ Lưới 

            'vẽ cột phía trên
            For C As Integer = 0 To ColWidths.Length - 1
                ' Zero-width columns are skipped, so they take no space and get no label. Widths
                ' come from the control's default indexer. For example, with RowHeaderWidth 40 and
                ' widths 60 and 80, separators land at 100 and 180, and column 0's label is
                ' centred in 40..100.
                If ColWidths(C) > 0 Then
                    X1 = X1 + Me(C)
                    gr.DrawLine(HeaderGridPen, X1, 1, X1, ColumnHeaderHeight - 1)
                    Dim rec As New Rectangle(X1 - Me(C), 0, Me(C), ColumnHeaderHeight)
                    gr.DrawString(mMath.ABCHex(C), mFonts.HeaderFont, Brushes.Black, rec, mStringFormats.StrFormatMiddleCenter)
                    LastVisibleColumn = C
                    ' LastVisibleColumn always advances, but LastViewColumn advances only while
                    ' the column's right edge stays left of the picture width.
                    If X1 < PicSize.Width Then LastViewColumn = C
                End If
            Next

            ' Separates the row header from the column header cells.
            gr.DrawLine(HeaderGridPen, RowHeaderWidth, 0, RowHeaderWidth, ColumnHeaderHeight)
            Return True


        Catch ex As Exception
            mEEr.Report(ex, "GridGiaM.Draw")
            Return False
        Finally
            ' Runs after every exit from the Try, so the selection highlight is drawn on top of
            ' whatever was painted.
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow)
            If _IsEditing AndAlso RangeSelected IsNot Nothing Then
                txt_Focus.Location = RangeSelected.Location
                txt_Focus.Size = RangeSelected.Size
            End If
        End Try
    End Function
#End Region

#Region "MousePoint Function"
    ''' <summary>
    ''' Builds a Range from the cell's text, converted with Converts.ToStr, and returns its Formula;
    ''' a null row or any error yields an empty string.
    ''' </summary>
    Private Function GetMyGridCellFormula(ByVal DR As DataRow, ByVal col As Integer) As String
        Try
            Dim FX As String = ""
            If DR Is Nothing Then Return FX


            Dim R1 As Range = New Range(1, 1, Converts.ToStr(DR(col)))
            FX = R1.Formula

            Return FX
        Catch ex As Exception
            mEEr.Report(ex, "GridTinhGiaNC._GetMyGridCellFormula")
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Returns the column whose right border lies within 2 pixels of p.X inside the header band,
    ''' else -1. For a zero-width column, X does not move and vC keeps the previous visible column.
    ''' For example, with RowHeaderWidth 40, StartColumn 0 and width 60, any X from 98 to 102
    ''' returns 0.
    ''' </summary>
    Private Function MouseInColumnRight(ByVal p As Point) As Integer
        If ColWidths Is Nothing Then Return -1
        If p.Y > ColumnHeaderHeight Then Return -1
        If p.X < RowHeaderWidth Then Return -1

        Dim X As Integer = RowHeaderWidth
        Dim vC As Integer = 0
        For C As Integer = StartColumn To ColWidths.Length - 1
            X = X + Me(C)

            If ColWidths(C) > 0 Then
                vC = C
            End If

            If Math.Abs(X - p.X) < 3 Then
                Return vC
            End If
        Next

        Return -1
    End Function
#End Region

#Region "Go Next Cell"
    ''' <summary>
    ''' Moves the selection to StartDataRow in column ColIndex_State, scrolls both bars back to 0
    ''' and redraws.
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

            Draw()

        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_Home")
        End Try
    End Sub
    ''' <summary>
    ''' The last VScrollMap entry is the final row. StartRow becomes the entry three from the end,
    ''' so the last rows stay in view. The vertical bar Value is that map index, while
    ''' HScrollMapIndexes converts a column back to its index. Maps shorter than three entries give
    ''' a negative index, and the exception is reported.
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
            HScrollBar1.Value = SheetView.HScrollMapIndexes(StartColumn)
            Lock_HScrollBar1_ValueChanged = False

            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_End")
        End Try
    End Sub
    ''' <summary>
    ''' Same as Home, but only the row changes; the column and horizontal scroll stay as they are.
    ''' </summary>
    Private Sub GotoCell_FirstRow()
        Try
            RangeSelected.RowIndex = StartDataRow

            StartRow = StartDataRow

            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = 0
            Lock_VScrollBar1_ValueChanged = False
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_FirstRow")
        End Try
    End Sub
    ''' <summary>
    ''' Same row handling as GotoCell_End, without touching the column.
    ''' </summary>
    Private Sub GotoCell_LastRow()
        Try
            RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1)
            StartRow = SheetView.VScrollMap(SheetView.VScrollMapLength - 3)

            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = SheetView.VScrollMapLength - 3
            Lock_VScrollBar1_ValueChanged = False
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_LastRow")
        End Try
    End Sub
    ''' <summary>
    ''' Steps one entry back in HScrollMap, so columns missing from the map are skipped. If the new
    ''' column is left of StartColumn, the view also moves back one map entry.
    ''' </summary>
    Private Sub GotoCell_Left()
        Try
            If RangeSelected.ColumnIndex = SheetView.HScrollMap(0) Then Exit Sub
            RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapIndexes(RangeSelected.ColumnIndex) - 1)
            If RangeSelected.ColumnIndex < StartColumn Then
                StartColumn = SheetView.HScrollMap(SheetView.HScrollMapIndexes(StartColumn) - 1)
                Lock_HScrollBar1_ValueChanged = True
                HScrollBar1.Value -= 1
                Lock_HScrollBar1_ValueChanged = False
            End If
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_Left")
        End Try
    End Sub
    ''' <summary>
    ''' At the last mapped column, it only nudges the scroll bar and returns. Otherwise it steps
    ''' forward one map entry and scrolls once the column passes LastViewColumn. Because Draw
    ''' recomputes LastViewColumn, the check after Draw scrolls one more step if the column is still
    ''' not fully visible.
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

            Draw()
            If LastViewColumn < RangeSelected.ColumnIndex Then
                HScrollBar1.Value += 1
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_Right")
        End Try
    End Sub
    ''' <summary>
    ''' Erases the old highlight first. Rows above StartDataRow move by one, while data rows move
    ''' through VScrollMap. If the row leaves the top of a scrolled view, the scroll bar moves;
    ''' otherwise only the highlight is redrawn.
    ''' </summary>
    Private Sub GotoCell_Up()
        Try
            If RangeSelected.RowIndex = 0 Then Exit Sub

            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False)
            If RangeSelected.RowIndex > StartDataRow Then
                RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) - 1)
            ElseIf RangeSelected.RowIndex > 0 Then
                RangeSelected.RowIndex -= 1
            End If


            If RangeSelected.RowIndex < StartRow And StartRow > StartDataRow Then
                VScrollBar1.Value -= 1
            Else
                RangeSelected.Rectangle = GetRectangle(RangeSelected)
                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_Up")
        End Try
    End Sub
    ''' <summary>
    ''' On the last mapped row, nothing happens while the selection's bottom is on screen; otherwise
    ''' the view scrolls one step. The first row below the view is the map entry ViewDataRowCount
    ''' past StartRow's index. For example, with StartRow at index 10 and 20 visible rows, reaching
    ''' VScrollMap(30) scrolls, but only if 30 is below the map length.
    ''' </summary>
    Private Sub GotoCell_Down()
        Try
            If RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1) Then
                If RangeSelected.Bottom < Pic_Main.Height Then
                    Exit Sub
                Else
                    If VScrollBar1.Value < VScrollBar1.Maximum Then
                        VScrollBar1.Value += 1
                    End If
                    Exit Sub
                End If
            End If


            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False)

            If RangeSelected.RowIndex < LastRowIndex Then RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) + 1)

            If SheetView.VScrollMapIndexes(StartRow) + ViewDataRowCount < SheetView.VScrollMapLength Then
                If RangeSelected.RowIndex >= SheetView.VScrollMap(SheetView.VScrollMapIndexes(StartRow) + ViewDataRowCount) Then
                    VScrollBar1.Value += 1
                Else
                    RangeSelected.Rectangle = GetRectangle(RangeSelected)
                    SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow)
                End If
            Else
                RangeSelected.Rectangle = GetRectangle(RangeSelected)
                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow)
            End If

        Catch ex As Exception
            mEEr.Report(ex, "GridGiaM.GotoCell_Down")
        End Try
    End Sub
    ''' <summary>
    ''' Moves both the view and the selection to the first mapped column.
    ''' </summary>
    Private Sub GotoCell_FirstColumn()
        Try
            StartColumn = SheetView.HScrollMap(0)
            RangeSelected.ColumnIndex = StartColumn
            Lock_HScrollBar1_ValueChanged = True
            HScrollBar1.Value = 0
            Lock_HScrollBar1_ValueChanged = False
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_FirstColumn")
        End Try
    End Sub
    ''' <summary>
    ''' Selects the last mapped column and scrolls so it begins three entries from the end, as
    ''' GotoCell_End does.
    ''' </summary>
    Private Sub GotoCell_LastColumn()
        Try
            StartColumn = SheetView.HScrollMap(SheetView.HScrollMapLength - 3)
            RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapLength - 1)
            Lock_HScrollBar1_ValueChanged = True
            HScrollBar1.Value = SheetView.HScrollMapLength - 3
            Lock_HScrollBar1_ValueChanged = False
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.GotoCell_LastColumn")
        End Try
    End Sub

#End Region

#Region "Datatable -> Range -> Point"


    ''' <summary>
    ''' Converts a pixel point to a 1x1 cell. Row indexes up to 2 widen to span ColIndex_STT through
    ''' ColIndex_GiaHT; for example, indexes 0 and 7 give 8 columns. On error it returns a range at
    ''' -1,-1.
    ''' </summary>
    Private Function GetRange(ByVal p As System.Drawing.Point, Optional ByVal Moving As Boolean = False) As Range
        Try
            Dim Item As Range = New Range(-1, -1, 1, 1)
            Item.RowIndex = SheetView.GetRowIndexFromY(p.Y)
            Item.ColumnIndex = SheetView.GetColumnIndexFromX(p.X)

            If Item.RowIndex <= 2 Then
                Item.ColumnIndex = ColIndex_STT
                Item.ColumnCount = ColIndex_GiaHT - ColIndex_STT + 1
            End If

            Item.Rectangle = SheetView.GetRectangle(Item)
            Return Item
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaM.GetRange")
            Return New Range(-1, -1, 1, 1)
        End Try
    End Function
    ''' <summary>
    ''' Returns the smallest range covering both inputs; if one is invalid, the other is returned
    ''' unchanged. For example, a cell at row 5, column 2 and a cell at row 8, column 1 give a range
    ''' starting at 5,1 with 4 rows and 2 columns.
    ''' </summary>
    Private Function GetRange(ByVal R1 As Range, ByVal R2 As Range) As Range

        If Not R1.RangeOK Then Return R2
        If Not R2.RangeOK Then Return R1

        Dim R1Y As Integer = Math.Min(R1.RowIndex, R2.RowIndex)
        Dim R2Y As Integer = Math.Max(R1.BottomRowIndex, R2.BottomRowIndex)

        Dim R1X As Integer = Math.Min(R1.ColumnIndex, R2.ColumnIndex)
        Dim R2X As Integer = Math.Max(R1.RightColumnIndex, R2.RightColumnIndex)

        Dim newItem As New Range(R1Y, R1X, R2Y - R1Y + 1, R2X - R1X + 1)
        newItem.Rectangle = SheetView.GetRectangle(newItem)
        Return newItem
    End Function
    ''' <summary>
    ''' Builds the pixel rectangle from SheetView's column and row edges of the first and last
    ''' cells; Nothing or an invalid range gives an empty rectangle.
    ''' </summary>
    Private Function GetRectangle(ByVal Range As Range) As Rectangle
        If Range Is Nothing Then Return New Rectangle
        If Not Range.RangeOK Then Return New Rectangle

        Dim Left, Right As Integer
        Dim Top, Bottom As Integer
        Left = SheetView.ColLeft(Range.ColumnIndex)
        Right = SheetView.ColRight(Range.ColumnIndex + Range.ColumnCount - 1)
        Top = SheetView.RowTop(Range.RowIndex)
        Bottom = SheetView.RowBottom(Range.RowIndex + Range.RowCount - 1)
        Return New Rectangle(Left, Top, Right - Left, Bottom - Top)
    End Function
#End Region
#Region "Public"
    ''' <summary>
    ''' Negative indexes are ignored. The selection is replaced by a new 1x1 range without changing
    ''' StartRow, StartColumn or the scroll bars. Passing ReDraw False lets a caller defer drawing.
    ''' </summary>
    Public Sub GotoCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer, Optional ByVal ReDraw As Boolean = True)
        Try
            If RowIndex < 0 Then Exit Sub
            If ColumnIndex < 0 Then Exit Sub

            RangeSelected = New Range(RowIndex, ColumnIndex, 1, 1)
            RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)

            If ReDraw Then Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTL.GotoCell")
        End Try
    End Sub
#End Region

#Region "Design Event"
    Private Sub Pic_Main_HandleDestroyed(sender As Object, e As EventArgs) Handles Pic_Main.HandleDestroyed

    End Sub

    ''' <summary>
    ''' Starts editing the selected cell and aligns the edit box text like that cell.
    ''' </summary>
    Private Sub Pic_Main_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDoubleClick
        BeginEdit(True)
        txt_Focus.TextAlign = GetAlignment(RangeSelected.RowIndex, RangeSelected.ColumnIndex)
    End Sub
    ''' <summary>
    ''' A right press inside the current selection keeps it. Otherwise, the order is: raise the
    ''' event, end any edit, erase the old highlight, then change the selection. Shift extends from
    ''' the unchanged anchor. A header press showing the resize cursor enters resize mode and
    ''' returns before any selection is drawn.
    ''' </summary>
    Private Sub Pic_Main_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim R As Range = GetRange(e.Location)
            If RangeSelected IsNot Nothing Then
                If RangeSelected.ContainsCell(R) Then
                    Exit Sub
                End If
            End If
        End If

        RaiseEvent BeforeRangeSelectionChanged()
        If _IsEditing Then EndEdit()
        SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False)


        If My.Computer.Keyboard.ShiftKeyDown Then  'Calculating
            RangeSelected = GetRange(StartSelectedCell, GetRange(e.Location))
        Else 'Mouse down - START SELECTING / RESIZING
            MouseDownPoint = e.Location
            StartSelectedCell = GetRange(e.Location)

            If e.Y < ColumnHeaderHeight AndAlso (Pic_Main.Cursor = mCursors.Cursor_VE_SIZEB) Then
                MouseMode = "Resize Column"
                MouseDownColumn = MouseInColumnRight(e.Location)
                MouseDownColumnLeft = Zendaria.WelroVan.GridFunctions.ColumnLeft(MouseDownColumn, ColWidths, RowHeaderWidth, StartColumn)
                Exit Sub
            Else
                RangeSelected = GetRange(e.Location)
            End If
        End If

        SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow)
        txt_Focus.Focus()

        Dim mouseRow As Integer
        mouseRow = SheetView.GetRowIndexFromY(e.Y)

        ' The label sent with the event is rows and columns in the form "3R x 2C", raised only
        ' when data exists and the row is valid.
        If _Data IsNot Nothing AndAlso _Data.Rows.Count > 0 AndAlso RangeSelected.RowIndex >= 0 Then
            InitShow_cmdEnableSuggestGiaTB()
            RaiseEvent RangeSelectionChanged(RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C",
                                             DataRow(RangeSelected.RowIndex), RangeSelected)
        End If
    End Sub
    Private Sub Pic_Main_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseMove
        ' Forwards the picture's move event so subscribers to the control's own MouseMove still
        ' receive it.
        Me.OnMouseMove(e)
        Try
            If MouseMode = "Resize Column" AndAlso (e.Button = Windows.Forms.MouseButtons.Left) Then
                Using g As Graphics = Pic_Main.CreateGraphics
                ' Drawing goes straight to the screen, so a refresh is needed to wipe the previous
                ' guide line before the new one is drawn.
                If FrontX > 0 Then Pic_Main.Refresh()

                If e.X > MouseDownColumnLeft Then
                    FrontX = e.X
                    g.DrawLine(GridDotPen, e.X, 0, e.X, Pic_Main.Height - 1)
                End If
                End Using
            Else

                If e.Y < ColumnHeaderHeight Then
                    If MouseInColumnRight(e.Location) >= 0 Then
                        ' The resize cursor shown here is what MouseDown checks to enter resize
                        ' mode.
                        If Pic_Main.Cursor <> mCursors.Cursor_VE_SIZEB Then Pic_Main.Cursor = mCursors.Cursor_VE_SIZEB
                    Else
                        If Pic_Main.Cursor <> mCursors.Cursor_Down Then Pic_Main.Cursor = mCursors.Cursor_Down
                    End If
                Else
                    If Pic_Main.Cursor <> mCursors.Cursor_Cross Then Pic_Main.Cursor = mCursors.Cursor_Cross

                    If e.Button = Windows.Forms.MouseButtons.Left Then
                        Dim R As Range = GetRange(StartSelectedCell, GetRange(e.Location, True))


                        ' A 1x1 range is labelled with the column's ABCHex text plus the 1-based
                        ' row; for example, row index 9 gives row text 10. Events fire only for
                        ' rows above index 4.
                        If (R.ColumnCount + R.RowCount) = 2 Then
                            'Select mot cell
                            If RowCount > 0 AndAlso RangeSelected IsNot Nothing AndAlso R.RowIndex > 4 Then
                                RaiseEvent RangeSelectionChanged(mMath.ABCHex(R.ColumnIndex) & R.RowIndex + 1, DataRow(R.RowIndex), R)
                            End If
                        Else
                            'select cell
                            If RowCount > 0 AndAlso RangeSelected IsNot Nothing AndAlso R.RowIndex > 4 Then
                                RaiseEvent RangeSelectionChanged(R.RowCount & "R x " & R.ColumnCount & "C",
                                                             DataRow(R.RowIndex), R)
                            End If
                        End If

                        'Mousedown different location


                        If RangeSelected IsNot Nothing AndAlso ((R.RowIndex <> RangeSelected.RowIndex) Or (R.RowCount <> RangeSelected.RowCount) Or (R.ColumnIndex <> RangeSelected.ColumnIndex) Or (R.ColumnCount <> RangeSelected.ColumnCount)) Then
                            ' A new range starting above StartRow is assigned without erase or
                            ' draw calls; the Refresh below repaints the picture either way.
                            If R.RowIndex > 4 And R.RowIndex < StartRow Then
                                RangeSelected = R
                            Else
                                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False)
                                RangeSelected = R
                                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True)
                            End If

                            Pic_Main.Refresh()
                        End If

                    End If

                End If
            End If

        Catch ex As Exception
            mEEr.Report(ex, "GridGiaM.Pic_Main_MouseMove")
        End Try
    End Sub
#End Region


End Class
