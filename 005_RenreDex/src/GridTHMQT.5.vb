' Renders a spreadsheet-style grid into the Pic_Main picture box and handles in-place editing,
' mouse selection, column resizing and a show/hide-columns panel. _Draw draws the headers and then
' the data rows through DrawData. It repeats that pass until the row-header width suits the
' highest visible row number, and its Finally block repaints the selection and scroll map.
' BeginEdit places the txt_Focus text box over the selected cell, and EndEdit writes its text back
' to the title or one of three column headers and then redraws. The mouse handlers share
' RangeSelected, StartSelectedCell and MouseMode: MouseDown starts a selection or a resize,
' MouseMove extends it or drags a guide line, and MouseUp commits the new width.
Imports MiraLio
Imports MiraLio.WelroVan
Imports BrameNix
Imports RenreDex.Zendaria.WelroVan
Imports RenreDex.Zendaria.TelteTro
Imports RenreDex.ToolBar

Partial Public Class GridTHMQT
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Picture size captured at the start of each draw; drawing is skipped when it leaves no room
    ''' below the column header.
    ''' </summary>
    Dim PicSize As Size
    ''' <summary>
    ''' Width of the row-number column and the x origin for every column position; _Draw steps it
    ''' through 27, 34, 40, 47 and 54 as row numbers grow.
    ''' </summary>
    Friend RowHeaderWidth As Integer
    Friend ColumnHeaderHeight As Integer
    ''' <summary>
    ''' Set only at the end of a successful load; size-change redraws and bottom-panel painting do
    ''' nothing until then.
    ''' </summary>
    Dim MeLoadOK As Boolean

    Friend ColumnTitleBackColor As Color
    ''' <summary>
    ''' Given a dotted dash style on load and used for the vertical guide line while a column border
    ''' is dragged.
    ''' </summary>
    Dim GridDotPen As System.Drawing.Pen
    Dim HeaderGridPen As System.Drawing.Pen

#Region "Define Columns Index"
    ''' <summary>
    ''' Column positions into ColWidths and the header arrays; the edit methods switch on them, and
    ''' ColIndex_MoreInfo bounds both the grid width and the border hit test.
    ''' </summary>
    Friend ColIndex_STT As Integer
    Friend ColIndex_MSVT As Integer
    Friend ColIndex_TenVT As Integer
    Friend ColIndex_DVTinh As Integer
    Friend ColIndex_KLTC As Integer
    Friend ColIndex_KLDM As Integer
    Friend ColIndex_KLHS As Integer
    Friend ColIndex_GiaGoc As Integer
    Friend ColIndex_TTGiaGoc As Integer
    Friend ColIndex_GiaTB As Integer
    Friend ColIndex_TTGiaTB As Integer
    Friend ColIndex_CLGiaTB As Integer
    Friend ColIndex_TTCLGiaTB As Integer
    Friend ColIndex_GiaTBxHS As Integer
    Friend ColIndex_TTGiaTBxHS As Integer
    Friend ColIndex_CLGiaTBxHS As Integer
    Friend ColIndex_TTCLGiaTBxHS As Integer
    Friend ColIndex_GiaHT As Integer
    Friend ColIndex_TTGiaHT As Integer
    Friend ColIndex_CLGiaHT As Integer
    Friend ColIndex_TTCLGiaHT As Integer
    Friend ColIndex_MoreInfo As Integer
#End Region

    Friend txt_TieuDeBang As String
    Friend txt_ColHeaders() As String
    ''' <summary>
    ''' Ranges for the title and for the GiaGoc, GiaTB and GiaHT headers; EndEdit writes into them
    ''' and BeginEdit seeds the editor from their Text.
    ''' </summary>
    Dim rTieuDeBang As Range
    Dim rDonGiaGoc As Range
    Dim rDonGiaTB As Range
    Dim rDonGiaHT As Range

    ''' <summary>
    ''' Anchor cell of the selection; shift-click and drag build the range from here to the cell
    ''' under the mouse.
    ''' </summary>
    Friend StartSelectedCell As Range
    Private MouseDownPoint As Point
    Public Event RangeSelectionChanged As RangeSelectionChangedEventHandler
    ''' <summary>
    ''' Holds "Resize Column" while a header border is being dragged and is reset to an empty string
    ''' on MouseUp.
    ''' </summary>
    Private MouseMode As String
    ''' <summary>
    ''' Its Right edge ends the closing line in DrawData; its width spans from the row header to the
    ''' right edge of ColIndex_MoreInfo.
    ''' </summary>
    Private GridRec As Rectangle
    ''' <summary>
    ''' Only grows, so when all rows fit, ViewDataRowCount is set to the largest count seen so far,
    ''' not the number just drawn.
    ''' </summary>
    Friend ViewDataRowCountMax As Integer
    Private HasNhom As Boolean
    Friend HienChiTietKL As Boolean

    ''' <summary>
    ''' Draws rows with RowIndex &gt;= StartRow in RowIndex order, or only rows with negative
    ''' TLRowIndex when HienCongTac is False. DrawDataRow advances T by reference, and the loop
    ''' stops once T reaches the picture height. For example, if the 12th row pushes T past
    ''' Pic_Main.Height, ViewDataRowCount becomes 12 and the partly visible row is counted.
    ''' </summary>
    Private Sub DrawData(ByRef gr As Graphics, ByRef T As Integer, Optional ByVal HienCongTac As Boolean = True)
        If RowCount <= 0 Then Exit Sub
        ' With StartRow = 7 the filter reads "(RowIndex>=7)".
        Dim s As String = "(RowIndex>=" & StartRow & ")"
        If Not HienCongTac Then s = s & " AND (TLRowIndex<0)"
        Dim Rows() As DataRow = _Data.Select(s, "RowIndex")
        If Rows Is Nothing OrElse Rows.Length = 0 Then Exit Sub

        Dim RowHeaderX As Integer = RowHeaderWidth
        Dim IsDinhMuc As Boolean

        Dim PrevIsZM999 As Boolean = False
        Dim I As Integer
        For I = 0 To Rows.Length - 1
            IsDinhMuc = Rows(I)("TLRowIndex") < 0
            s = Converts.ToStr(Rows(I)("MSVT"), "").ToUpper
            ' The flag is updated only on rows with negative TLRowIndex, so the rows after such a
            ' row inherit its value.
            If IsDinhMuc Then PrevIsZM999 = (s = "ZM999" Or s = "ZM999")
            Me.DrawDataRow(gr, Rows(I), T, IsDinhMuc, PrevIsZM999)
            If T >= Pic_Main.Height Then
                ViewDataRowCount = I + 1
                ViewDataRowCountMax = Math.Max(ViewDataRowCountMax, ViewDataRowCount)
                Exit For
            Else
                ViewDataRowCountMax = Math.Max(ViewDataRowCountMax, I + 1)
                ViewDataRowCount = ViewDataRowCountMax
            End If
        Next
        ' Closing horizontal line under the last drawn row, at the final T.
        gr.DrawLine(Pens.Black, RowHeaderWidth, T, GridRec.Right, T)
    End Sub

    Public Function Draw() As Boolean
        Return _Draw()
    End Function

    Private Function _Draw() As Boolean
        ' Returns False without drawing until application startup has completed.
        If Not AppMain.StartUpOK Then Return False

        Dim I As Integer
        Dim T As Integer
        Dim L As Integer
        Dim R As Rectangle
        Try
            PicSize = Pic_Main.Size
            ' Exit Function returns False here, but the Finally block still repaints the selection
            ' and scroll map.
            If PicSize.Width < 1 Or PicSize.Height <= ColumnHeaderHeight Then
                Exit Function
            End If
            ' Each pass draws everything, then checks whether the row header is wide enough. For
            ' example, a first pass at 27 that ends on row 1500 switches to 34, rebuilds the
            ' header ranges and redraws; the second pass finds 34 already set and exits. From
            ' 10,000,000 up, the loop exits with the current width.
            Do
                BitmapUtil.GetGraphics(gr, Pic_Main.Image, PicSize)

                SheetView.RowClear()

                gr.TextContrast = 10
                ' Computed with the RowHeaderWidth of the current pass, so a width change in the
                ' loop gives the next pass a new grid width.
                GridRec.Width = GridFunctions.ColumnRight(ColIndex_MoreInfo, ColWidths, RowHeaderWidth, StartColumn) - RowHeaderWidth

                ' Reread from the application properties on every pass, before the headers and
                ' rows that use it are drawn.
                Round_THM_KLVT = Converts.ToInt(AppMain.MyGD.getProperties.Item("Round_THM_KLVT", 4, False), 0)
                'vẽ header cột & phần tiêu đề bảng
                DrawHeaders()

                T = ColumnHeaderHeight
                L = RowHeaderWidth

                ' Data starts below the column header plus fixed rows 0 to 4, which replaces the T
                ' set just above.
                T = ColumnHeaderHeight + RowHeights(0) + RowHeights(1) + RowHeights(2) + RowHeights(3) + RowHeights(4)
                'Tao khung
                GridRec = New Rectangle(RowHeaderWidth, T, GridRec.Width, 333)

                ' Reset on every pass before the rows are drawn.
                HasNhom = False

                Me.DrawData(gr, T, HienChiTietKL)
                ' Number of the last visible row, which decides the row-header width below.
                I = StartRow + ViewDataRowCount - 1
                If I < 1000 Then
                    If RowHeaderWidth = 27 Then Exit Do
                    RowHeaderWidth = 27
                    SheetView.RowHeaderWidth = RowHeaderWidth
                    InitHeaderRanges()
                ElseIf I < 10000 Then
                    If RowHeaderWidth = 34 Then Exit Do
                    RowHeaderWidth = 34
                    SheetView.RowHeaderWidth = RowHeaderWidth
                    InitHeaderRanges()
                ElseIf I < 100000 Then
                    If RowHeaderWidth = 40 Then Exit Do
                    RowHeaderWidth = 40
                    SheetView.RowHeaderWidth = RowHeaderWidth
                    InitHeaderRanges()
                ElseIf I < 1000000 Then
                    If RowHeaderWidth = 47 Then Exit Do
                    RowHeaderWidth = 47
                    SheetView.RowHeaderWidth = RowHeaderWidth
                    InitHeaderRanges()
                ElseIf I < 10000000 Then
                    If RowHeaderWidth = 54 Then Exit Do
                    RowHeaderWidth = 54
                    SheetView.RowHeaderWidth = RowHeaderWidth
                    InitHeaderRanges()
                Else
                    Exit Do
                End If
            Loop

            ' Writes each visible column's caption and right-hand separator in the header band;
            ' Me(I) serves as column I's width, and L accumulates from RowHeaderWidth.
            For I = 0 To ColWidths.Length - 1
                If I >= StartColumn AndAlso ColWidths(I) > 0 Then
                    L = L + Me(I)
                    gr.DrawLine(HeaderGridPen, L, 1, L, ColumnHeaderHeight - 1)
                    R = New Rectangle(L - Me(I), 0, Me(I), ColumnHeaderHeight)
                    gr.DrawString(ABCHex(I), mFonts.HeaderFont, Brushes.Black, R, mStringFormats.StrFormatMiddleCenter)
                End If
            Next
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.Draw", "", Nothing)
            Return False
        Finally
            ' Runs after success, early exit or an exception, so the selection highlight and
            ' scroll map are always redrawn.
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
            'vẽ thanh cuộn lên pic_Main
            RefreshScrollMap()
        End Try
    End Function

    ''' <summary>
    ''' Returns False without action when no edit is active. Row 0 updates the title. Row 3 changes
    ''' only the GiaGoc, GiaTB or GiaHT header, and only while that column's TT companion has zero
    ''' width. Other cells commit nothing, but the text is still cleared and the grid redrawn.
    ''' </summary>
    Friend Function EndEdit() As Boolean
        If Not _IsEditing Then Exit Function
        mToolBar.EnableSaveButton(True)

        ' Parking the editor just left of the visible area is how it is hidden; BeginEdit moves it
        ' back onto the cell.
        txt_Focus.Left = -txt_Focus.Width - 3
        _IsEditing = False

        If RangeSelected Is Nothing Then Return False

        If RangeSelected.RowIndex = 0 Then 'Tieu de bang
            txt_TieuDeBang = txt_Focus.Text
            rTieuDeBang.Value = txt_TieuDeBang
            ' The title is kept in three places: the field, the header range, and mTelteTro keyed
            ' by this type's name.
            mTelteTro.TieuDeBang(Me.GetType.Name, -1) = txt_TieuDeBang
        ElseIf RangeSelected.RowIndex = 3 Then 'Cac cot chu
            Select Case RangeSelected.ColumnIndex
                ' These header columns accept no edits; the committed text is dropped.
                Case ColIndex_STT, ColIndex_MSVT, ColIndex_TenVT, ColIndex_DVTinh, ColIndex_KLTC, ColIndex_KLDM, ColIndex_KLHS, ColIndex_KLVT
                Case ColIndex_GiaGoc
                    ' Same rule as IsReadOnlyCell: a visible TT column leaves this header
                    ' unchanged.
                    If ColWidths(ColIndex_TTGiaGoc) > 0 Then Exit Select
                    ' The header text is kept in three places (the array, ColHeadersText and the
                    ' range), and all three are updated together.
                    txt_ColHeaders(ColIndex_GiaGoc) = txt_Focus.Text
                    Me.ColHeadersText(ColIndex_GiaGoc) = txt_Focus.Text
                    rDonGiaGoc.Value = txt_Focus.Text

                Case ColIndex_TTGiaGoc
                Case ColIndex_GiaTB
                    If ColWidths(ColIndex_TTGiaTB) > 0 Then Exit Select
                    txt_ColHeaders(ColIndex_GiaTB) = txt_Focus.Text
                    Me.ColHeadersText(ColIndex_GiaTB) = txt_Focus.Text
                    rDonGiaTB.Value = txt_Focus.Text

                Case ColIndex_TTGiaTB, ColIndex_CLGiaTB, ColIndex_TTCLGiaTB, ColIndex_GiaTBxHS, ColIndex_TTGiaTBxHS, ColIndex_CLGiaTBxHS, ColIndex_TTCLGiaTBxHS

                Case ColIndex_GiaHT
                    If ColWidths(ColIndex_TTGiaHT) > 0 Then Exit Select
                    txt_ColHeaders(ColIndex_GiaHT) = txt_Focus.Text
                    Me.ColHeadersText(ColIndex_GiaHT) = txt_Focus.Text
                    rDonGiaHT.Value = txt_Focus.Text

                Case ColIndex_TTGiaHT, ColIndex_CLGiaHT

                Case ColIndex_TTCLGiaHT

            End Select
        Else

        End If
        ' Cleared because BeginEdit does not seed text for every editable cell, so leftover text
        ' would otherwise reappear.
        txt_Focus.Text = ""
        Me.Draw()
        Return True
    End Function

    ''' <summary>
    ''' Refuses when nothing is selected or the cell is read-only. Otherwise it places the text box
    ''' 1 px inside the cell and 1 px smaller, seeds it from the title or header range, and marks
    ''' editing active so later clicks and EndEdit commit it.
    ''' </summary>
    Friend Function BeginEdit(Optional ByVal OnF2 As Boolean = False) As Boolean
        Try
            If RangeSelected Is Nothing Then Return False
            If IsReadOnlyCell(RangeSelected.RowIndex, RangeSelected.ColumnIndex) Then Return False
            With txt_Focus
                .ForeColor = Color.Black
                .CharacterCasing = CharacterCasing.Normal
                .Left = RangeSelected.Left + 1
                .Top = RangeSelected.Top + 1
                .Font = RangeSelected.Font

                If RangeSelected.RowIndex = 0 Then 'Tieu de bang
                    .Text = txt_TieuDeBang
                    .BackColor = Color.White
                ElseIf RangeSelected.RowIndex = 3 Then 'Tieu de cot
                    ' Header cells get the header background and font so the editor blends with
                    ' the drawn cell.
                    .BackColor = ColumnTitleBackColor
                    .Font = mFonts.TieuDeCotFont
                    Select Case RangeSelected.ColumnIndex
                        Case ColIndex_STT, ColIndex_MSVT, ColIndex_TenVT, ColIndex_DVTinh, ColIndex_KLTC, ColIndex_KLDM, ColIndex_KLHS, ColIndex_KLVT
                        Case ColIndex_GiaGoc
                            If ColWidths(ColIndex_TTGiaGoc) > 0 Then Exit Select
                            .Text = rDonGiaGoc.Text
                        Case ColIndex_TTGiaGoc
                        Case ColIndex_GiaTB
                            If ColWidths(ColIndex_TTGiaTB) > 0 Then Exit Select
                            .Text = rDonGiaTB.Text
                        Case ColIndex_TTGiaTB, ColIndex_CLGiaTB, ColIndex_TTCLGiaTB, ColIndex_GiaTBxHS, ColIndex_TTGiaTBxHS, ColIndex_CLGiaTBxHS, ColIndex_TTCLGiaTBxHS
                        Case ColIndex_GiaHT
                            If ColWidths(ColIndex_TTGiaHT) > 0 Then Exit Select
                            .Text = rDonGiaHT.Text
                        Case ColIndex_TTGiaHT, ColIndex_CLGiaHT
                        Case ColIndex_TTCLGiaHT
                    End Select
                End If
                .Width = RangeSelected.Width - 1
                .Height = RangeSelected.Height - 1
                ' Puts the caret after the seeded text instead of selecting it.
                If .Text <> "" Then
                    .SelectionStart = .Text.Length
                    .SelectionLength = 0
                End If
            End With
            _IsEditing = True
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.BeginEdit", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Negative row or column on the selection means editable, and a locked selection means
    ''' read-only. After that the row decides: row 0 is editable, and rows 1 and 2 are not. In row 3
    ''' only the three headers qualify; for example, ColWidths(ColIndex_TTGiaTB) = 0 makes the GiaTB
    ''' header editable, and 80 makes it read-only. Every other row, data rows included, is
    ''' read-only.
    ''' </summary>
    Private Function IsReadOnlyCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Boolean
        If RangeSelected.RowIndex < 0 Then Return False
        If RangeSelected.ColumnIndex < 0 Then Return False
        If RangeSelected.Lock Then Return True

        Select Case RowIndex
            Case 0 : Return False
            Case 1, 2 : Return True
            Case 3
                If ColumnIndex = ColIndex_GiaGoc Then
                    If ColWidths(ColIndex_TTGiaGoc) <= 0 Then Return False
                ElseIf ColumnIndex = ColIndex_GiaTB Then
                    If ColWidths(ColIndex_TTGiaTB) <= 0 Then Return False
                ElseIf ColumnIndex = ColIndex_GiaHT Then
                    If ColWidths(ColIndex_TTGiaHT) <= 0 Then Return False
                End If
        End Select
        Return True
    End Function
#Region "Private controls"
    ''' <summary>
    ''' Sets the cursor, menu renderer and SheetView geometry, and hides the editor before the
    ''' startup check. After startup it lays out columns and header ranges, paints the idle button
    ''' image and sets MeLoadOK.
    ''' </summary>
    Private Sub GridTHM_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_Cross
            CMS_Grid.Renderer = New clsMenuRenderer
            GridDotPen.DashStyle = Drawing2D.DashStyle.Dot
            SheetView.RowHeaderWidth = RowHeaderWidth
            SheetView.ColumnHeaderHeight = ColumnHeaderHeight
            SheetView.StartDataRow = StartDataRow


            'CREATE FOCUS
            With txt_Focus
                .BorderStyle = BorderStyle.None
                .Multiline = True
                ' Off-screen is the "not editing" position that EndEdit also uses.
                .Left = -.Width - 3
            End With
            If Not AppMain.StartUpOK Then Exit Sub
            Me.TuDongXacDinhBangCanHienThi()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            ' Calling the leave handler directly paints the button's idle image on first show.
            pic_AnHienCot_MouseLeave(Nothing, Nothing)
            MeLoadOK = True
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM_Load", "", Nothing)
        End Try
    End Sub


    Friend Sub TuDongXacDinhBangCanHienThi()
    End Sub

    ''' <summary>
    ''' Redraws on resize only after loading has finished.
    ''' </summary>
    Private Sub GridPTVT_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not MeLoadOK Then Exit Sub
        Draw()
    End Sub
#End Region

#Region "Cells controll"
    ''' <summary>
    ''' Double-click on rows 0, 3 or 4 asks BeginEdit to start; BeginEdit can still refuse a
    ''' read-only cell, and the centre alignment is applied either way.
    ''' </summary>
    Private Sub Pic_Main_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDoubleClick
        'Edit
        If Not RangeSelected Is Nothing AndAlso (RangeSelected.RowIndex = 0 Or RangeSelected.RowIndex = 3 Or RangeSelected.RowIndex = 4) Then
            BeginEdit(False)
            txt_Focus.TextAlign = HorizontalAlignment.Center
        Else
            Exit Sub

        End If
    End Sub
    ''' <summary>
    ''' A right-click inside the current selection keeps it unchanged. Otherwise any edit is
    ''' committed and the old highlight erased. Shift extends from the anchor; a plain click sets a
    ''' new anchor, or starts a resize when the cursor is over a header border. The handler then
    ''' highlights the new range, focuses the text box and reports the selection as "nR x mC".
    ''' </summary>
    Private Sub Pic_Main_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDown
        Try

            If chk_AutoHideAHCot.Checked Then pn_ShowHideColumns.Visible = False
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim R As Range = GetRange(e.Location, False)
                If Not RangeSelected Is Nothing AndAlso RangeSelected.ContainsCell(R) Then Exit Sub
            End If

            If _IsEditing Then
                EndEdit()
            End If
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
            If My.Computer.Keyboard.ShiftKeyDown Then
                RangeSelected = GetRange(StartSelectedCell, GetRange(e.Location, False))
            Else

                ' MouseDownPoint is stored before the resize check because MouseUp measures the
                ' drag distance from it.
                MouseDownPoint = e.Location
                StartSelectedCell = GetRange(e.Location, False)

                If e.Y < ColumnHeaderHeight Then 'Tieu de cot
                    ' Relies on MouseMove having switched to the resize cursor when the pointer
                    ' came within 2 px of a column border.
                    If Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_VE_SIZEB Then
                        'resize
                        MouseMode = "Resize Column"
                        MouseDownColumn = MouseInColumnRight(e.Location)
                        MouseDownColumnLeft = GridFunctions.ColumnLeft(MouseDownColumn, ColWidths, RowHeaderWidth, StartColumn)
                        ' Returns before the selection changes, so a resize drag leaves the
                        ' current selection in place.
                        Exit Sub
                    End If
                End If
                RangeSelected = GetRange(e.Location, False)
            End If


            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)

            ' Keyboard input goes to the hidden text box, which doubles as the editor.
            txt_Focus.Focus()
            SheetView.GetRowIndexFromY(e.Y, -1)

            If _Data.Rows.Count > 0 Then 'Cho phep quet chinh xac O nao dang chon 
                ' Skips the event when the row index is negative and so has no DataRow.
                If RangeSelected.RowIndex < 0 Then Exit Sub 'Bang chi ma, nhung khong co du lieu trong DataTable
                RaiseEvent RangeSelectionChanged(RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C", Me.DataRow(RangeSelected.RowIndex), RangeSelected)
            End If

        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.Pic_Main_MouseDown", "", Nothing)
        End Try
    End Sub
    Private MouseDownColumn As Integer
    Private MouseDownColumnLeft As Integer
    ''' <summary>
    ''' X of the last guide line; once it is positive, each move refreshes the picture to erase the
    ''' old line before drawing the new one.
    ''' </summary>
    Private FrontX As Integer
    Private Sub Pic_Main_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseMove
        ' Forwards the move to the control's own MouseMove event for outside listeners.
        Me.OnMouseMove(e)


        Try

            ' While resizing, draws a dotted guide directly on screen, and only to the right of
            ' the column's left edge so the width cannot go negative visually.
            If MouseMode = "Resize Column" AndAlso e.Button = Windows.Forms.MouseButtons.Left Then
                Dim g As Graphics = Pic_Main.CreateGraphics
                If FrontX > 0 Then Pic_Main.Refresh()
                If e.X > MouseDownColumnLeft Then
                    FrontX = e.X
                    g.DrawLine(GridDotPen, e.X, 0, e.X, Pic_Main.Height - 1)
                End If
                g.Dispose()
                Exit Sub
            End If

            If e.Y < ColumnHeaderHeight Then
                If MouseInColumnRight(e.Location) >= 0 Then
                    If Pic_Main.Cursor <> Skins.Cursors.mCursors.Cursor_VE_SIZEB Then Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_VE_SIZEB
                Else
                    If Pic_Main.Cursor <> Skins.Cursors.mCursors.Cursor_Down Then Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_Down
                End If
            Else
                If Pic_Main.Cursor <> Skins.Cursors.mCursors.Cursor_Cross Then Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_Cross
                ' While dragging with the left button, builds the range from the anchor and
                ' reports it to listeners. Only ranges starting below row 4 are reported, and only
                ' while data exists.
                If e.Button = Windows.Forms.MouseButtons.Left Then 'Dang quet chon vung
                    Dim NewRange As Range = GetRange(StartSelectedCell, GetRange(e.Location, True))
                    If NewRange.ColumnCount + NewRange.RowCount = 2 Then
                        ' RowCount + ColumnCount = 2 means one cell; the label uses RowIndex + 1,
                        ' so RowIndex 6 shows as row 7.
                        If RowCount > 0 AndAlso NewRange.RowIndex > 4 Then RaiseEvent RangeSelectionChanged(ABCHex(NewRange.ColumnIndex) & CStr(NewRange.RowIndex + 1), Me.DataRow(NewRange.RowIndex), NewRange)
                    Else
                        If RowCount > 0 AndAlso NewRange.RowIndex > 4 Then RaiseEvent RangeSelectionChanged(NewRange.RowCount & "R x " & NewRange.ColumnCount & "C", Me.DataRow(NewRange.RowIndex), NewRange)
                    End If

                    ' Repaints only when position or size actually changed, which avoids flicker
                    ' on every mouse move.
                    If Not RangeSelected Is Nothing AndAlso (Not (NewRange.RowIndex = RangeSelected.RowIndex) Or Not (NewRange.RowCount = RangeSelected.RowCount) Or _
                    Not (NewRange.ColumnIndex = RangeSelected.ColumnIndex) Or Not (NewRange.ColumnCount = RangeSelected.ColumnCount)) Then
                        ' A data range starting above StartRow is scrolled out of view, so it is
                        ' stored without drawing a highlight.
                        If NewRange.RowIndex > 4 And NewRange.RowIndex < StartRow Then
                            RangeSelected = NewRange
                        Else
                            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                            RangeSelected = NewRange
                            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
                        End If
                        Pic_Main.Refresh()
                    End If
                End If
            End If

        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.Pic_Main_MouseMove", "", Nothing)
        End Try
    End Sub
    Private Sub Pic_Main_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseUp
        Try
            ' New width = old width plus horizontal drag distance. For example, width 80 pressed
            ' at x=300 and released at x=260 gives 40; released at x=200 gives -20, which is
            ' raised to 10. Then the layout is rebuilt, the grid redrawn and the widths saved.
            If e.Button = Windows.Forms.MouseButtons.Left AndAlso MouseMode = "Resize Column" Then
                Dim W As Integer = Me(MouseDownColumn) + e.X - MouseDownPoint.X
                If W <= 10 Then W = 10
                ColWidths(MouseDownColumn) = W
                SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
                InitHeaderRanges()
                Draw()
                MouseMode = ""
                Me.ColWidths_Save()

            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.Pic_Main_MouseUp", "", Nothing)
        End Try
    End Sub
    Private Sub pn_Bottom_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pn_Bottom.Paint
        If Not MeLoadOK Then Exit Sub
        ' Draws the bottom panel's top edge up to the scroll bar and its left edge, in a border
        ' grey.
        Using p As New Pen(Color.FromArgb(172, 168, 153))
            With e.Graphics
                .DrawLine(p, 0, 0, HScrollBar1.Left, 0)
                .DrawLine(p, 0, 0, 0, pn_Bottom.Height - 1)
            End With
        End Using
    End Sub

    ''' <summary>
    ''' Walks columns from StartColumn to ColIndex_MoreInfo, adding widths from RowHeaderWidth, and
    ''' returns the first column whose right edge is within 2 px of x, or -1 outside the header
    ''' band. With a 27 px row header and widths 40 and 60, the edges are at 67 and 127, so x=125
    ''' hits the second column.
    ''' </summary>
    Private Function MouseInColumnRight(ByVal p As Point) As Integer
        If p.Y > ColumnHeaderHeight Then Return -1
        If p.X < RowHeaderWidth Then Return -1
        Dim W As Integer = RowHeaderWidth
        Dim Col As Integer
        For Col = StartColumn To ColIndex_MoreInfo
            If Col >= StartColumn Then
                W = W + Me(Col)
                If Math.Abs(W - p.X) < 3 Then Return Col
            End If
        Next
        Return -1
    End Function

#End Region

#Region "Show/ hide columns"
    ''' <summary>
    ''' With auto-hide on, the panel opens pinned to the picture's bottom-left; otherwise it is
    ''' pulled back inside its parent. MouseDown in the grid hides it again while auto-hide is
    ''' checked.
    ''' </summary>
    Private Sub pic_AnHienCot_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pic_AnHienCot.Click
        With pn_ShowHideColumns
            If Not .Visible Then
                If chk_AutoHideAHCot.Checked Then
                    .Left = 4
                    .Top = Pic_Main.Height - .Height - 3
                Else
                    If .Right > .Parent.Width Then .Left = .Parent.Width - .Width Else If .Left < 0 Then .Left = 0
                    If .Top < 0 Then .Top = 0 Else If .Bottom > .Parent.Height Then .Top = .Parent.Height - .Height
                End If
            End If
            .Visible = Not .Visible
        End With

    End Sub

    ''' <summary>
    ''' Builds a highlighted hover image with a white outer and blue inner border around the
    ''' caption.
    ''' </summary>
    Private Sub pic_AnHienCot_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pic_AnHienCot.MouseEnter
        Try
            Dim W As Integer = pic_AnHienCot.Width
            Dim H As Integer = pic_AnHienCot.Height
            Dim bm As Bitmap = New Bitmap(W, H)
            Dim g As Graphics = Graphics.FromImage(bm)
            g.Clear(Color.FromArgb(193, 210, 238))
            g.DrawLine(Pens.White, 1, 0, W - 2, 0)
            g.DrawLine(Pens.White, 1, H - 1, W - 2, H - 1)
            g.DrawLine(Pens.White, 0, 1, 0, H - 2)
            g.DrawLine(Pens.White, W - 1, 1, W - 1, H - 2)
            Dim p As Pen = New Pen(Color.FromArgb(49, 106, 197))
            g.DrawLine(p, 2, 1, W - 3, 1)
            g.DrawLine(p, 2, H - 2, W - 3, H - 2)
            g.DrawLine(p, 1, 2, 1, H - 3)
            g.DrawLine(p, W - 2, 2, W - 2, H - 3)
            Using f As New Font("Tahoma", 7.5, FontStyle.Bold, GraphicsUnit.Point)
                g.DrawString("Ẩn/ hiện cột", f, Brushes.Black, 2, 2)
            End Using
            p.Dispose()
            g.Dispose()
            ' The old image is disposed only after the new one is assigned, so the picture box
            ' never shows a disposed bitmap.
            Dim oldImage As Image = pic_AnHienCot.Image
            pic_AnHienCot.Image = bm
            If oldImage IsNot Nothing Then oldImage.Dispose()
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.pic_AnHienCot_MouseEnter", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Restores the plain caption drawn on the parent's background colour.
    ''' </summary>
    Private Sub pic_AnHienCot_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pic_AnHienCot.MouseLeave
        Try
            Dim W As Integer = pic_AnHienCot.Width
            Dim H As Integer = pic_AnHienCot.Height
            Dim bm As Bitmap = New Bitmap(W, H)
            Dim g As Graphics = Graphics.FromImage(bm)
            g.Clear(pic_AnHienCot.Parent.BackColor)
            Using f As New Font("Tahoma", 7.5, FontStyle.Bold, GraphicsUnit.Point)
                g.DrawString("Ẩn/ hiện cột", f, Brushes.Black, 2, 2)
            End Using
            g.Dispose()
            Dim oldImage As Image = pic_AnHienCot.Image
            pic_AnHienCot.Image = bm
            If oldImage IsNot Nothing Then oldImage.Dispose()
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.pic_AnHienCot_MouseLeave", "", Nothing)
        End Try

    End Sub

    Private Sub pn_ShowHideColumns_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pn_ShowHideColumns.Paint
        ' Width and height minus 1 keep the right and bottom edges of the outline inside the
        ' panel.
        e.Graphics.DrawRectangle(Pens.Gray, New Rectangle(0, 0, pn_ShowHideColumns.Width - 1, pn_ShowHideColumns.Height - 1))
    End Sub

#End Region
End Class
