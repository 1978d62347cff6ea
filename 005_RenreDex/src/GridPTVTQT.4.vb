' Runs the grid's interactive layer: committing or discarding the inline title edit, load-time
' setup, vertical scrolling, the floating column show/hide panel, and mouse selection and column
' resizing on Pic_Main. Checkbox states become ColWidths and header row heights in
' GetColWidthsFromChks. Most column changes then push the widths to SheetView, rebuild the header
' ranges with InitHeaderRanges and call Draw. Mouse handlers share RangeSelected,
' StartSelectedCell, MouseDownPoint, MouseMode, MouseDownColumn and FrontX: MouseMove sets the
' resize cursor that MouseDown checks, and MouseUp finishes what MouseDown began. StartUpOK and
' MeLoadOK keep many handlers idle until Load has fully succeeded.
Imports RenreDex.Zendaria.WelroVan
Imports MiraLio.EtaConstants
Imports MiraLio.CellsConstants
Imports MiraLio.UtilStrings
Imports MiraLio.Skins
Imports BrameNix

Partial Public Class GridPTVTQT
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Parks the editor off-screen and clears _IsEditing before any other check, so the edit ends
    ''' even with no selection. It returns True only when the selection starts at row 0. In that
    ''' case the text becomes the table title in txt_TieuDeBang, rTieuDeBang and the TelteTro store,
    ''' keyed by this control's type name with index -1, and the grid is redrawn. For other rows it
    ''' only enables the save button and returns False. It also returns False when nothing was being
    ''' edited; after a reported exception it returns the Boolean default, False.
    ''' </summary>
    Public Function EndEdit() As Boolean
        Try
            If _IsEditing Then
                ' Left = -(Width + 3) keeps the box off-screen but still a child control, so
                ' MouseDown can focus it; for example, width 100 gives Left -103.
                txt_Focus.Left = -1 * txt_Focus.Width - 3
                _IsEditing = False
                If RangeSelected Is Nothing Then Return False
                ' Only the row-0 title text is written back here; edits in other rows only reach
                ' the save-button step below.
                If (RangeSelected.RowIndex = 0) Then
                    txt_TieuDeBang = txt_Focus.Text
                    rTieuDeBang.Value = txt_TieuDeBang
                    Zendaria.TelteTro.mTelteTro.TieuDeBang(Me.GetType.Name, -1) = txt_TieuDeBang
                    txt_Focus.Text = ""
                    Draw()
                    Return True
                End If
                ToolBar.mToolBar.EnableSaveButton(True)
            End If
            Return False
        Catch ex As Exception
            mEEr.Report(ex, "EndEdit", "", Nothing)
        End Try
    End Function
    ''' <summary>
    ''' Throws the editor text away without storing it; unlike EndEdit it neither redraws nor
    ''' touches the save button.
    ''' </summary>
    Public Function CancelEdit() As Boolean
        txt_Focus.Left = -1 * txt_Focus.Width - 3
        _IsEditing = False
        txt_Focus.Text = ""
    End Function
    Public Sub Copy()
    End Sub

    Public Sub Paste()
    End Sub
    Public Sub ClearSelection()
    End Sub
    Public Sub Cut()
    End Sub
    Public Function UnDo() As Boolean
    End Function
    Public Function ReDo() As Boolean
    End Function

    ''' <summary>
    ''' Reloads the grid through FillData and reports any failure instead of letting it escape.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            FillData()
        Catch ex As Exception
            mEEr.Report(ex, "Button1_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Cosmetic setup runs first and always runs; the layout steps run only when StartUpOK is set.
    ''' The widths reach SheetView before InitHeaderRanges. The panel is reparented onto Pic_Main so
    ''' it floats over the grid, and the toggle button gets its normal image by calling the
    ''' MouseLeave handler directly. MeLoadOK is set last, so handlers that test it stay idle if any
    ''' earlier step throws.
    ''' </summary>
    Private Sub GridPTVT_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_Cross
            ' The dotted pen draws the vertical guide line while a column is being resized in
            ' Pic_Main_MouseMove.
            GridDotPen.DashStyle = Drawing2D.DashStyle.Dot
            SheetView.RowHeaderWidth = RowHeaderWidth
            SheetView.ColumnHeaderHeight = ColumnHeaderHeight
            SheetView.StartDataRow = StartDataRow
            txt_Focus.BorderStyle = BorderStyle.None
            txt_Focus.Multiline = True
            txt_Focus.Left = -1 * txt_Focus.Width - 3
            CMS_Grid.Renderer = New MiraLio.clsMenuRenderer
            If Not StartUpOK Then Exit Sub
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            pn_ShowHideColumns.Parent = Pic_Main
            ' Passing Nothing is fine here because the handler uses neither argument.
            pic_AnHienCot_MouseLeave(Nothing, Nothing)
            MeLoadOK = True
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT_Load", "", Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' Redraws are skipped until a successful load has set MeLoadOK.
    ''' </summary>
    Private Sub GridPTVT_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If MeLoadOK Then Draw()
    End Sub


    ''' <summary>
    ''' While Lock_VScrollBar1_ValueChanged is set, value changes are ignored entirely. Otherwise
    ''' StartRow is the scrollbar value offset by StartDataRow, so value 0 shows the first data row;
    ''' for example, StartDataRow 5 with value 3 gives StartRow 8.
    ''' </summary>
    Private Sub VScrollBar1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VScrollBar1.ValueChanged
        If Lock_VScrollBar1_ValueChanged Then Exit Sub
        Try
            If Not MeLoadOK Then Exit Sub
            StartRow = VScrollBar1.Value + StartDataRow
            Dim k = Now
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.VScrollBar1_ValueChanged", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Only when the panel is about to appear is it placed. With auto-hide on, it docks 4 px from
    ''' the left and 3 px above Pic_Main's bottom. Otherwise its last position is pulled back inside
    ''' the parent. For example, parent width 500, panel width 200 and Left 350 give Right 550, so
    ''' Left becomes 300.
    ''' </summary>
    Private Sub pic_AnHienCot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_AnHienCot.Click
        With pn_ShowHideColumns
            If Not .Visible Then
                If chk_AutoHideAHCot.Checked Then
                    .Left = 4
                    .Top = Pic_Main.Height - .Height - 3
                Else
                    If .Right > .Parent.Width Then
                        .Left = .Parent.Width - .Width
                    ElseIf .Left < 0 Then
                        .Left = 0
                    End If
                    If .Top < 0 Then .Top = 0 Else If .Bottom > .Parent.Height Then .Top = .Parent.Height - .Height
                End If
            End If
            .Visible = Not .Visible
            If .Visible Then
                ' Showing the panel resets TenBangPTVT to empty; hiding it leaves that value
                ' unchanged.
                TenBangPTVT = ""
            End If
        End With
    End Sub
    ''' <summary>
    ''' Draws the hover look into a new bitmap the size of the button. It has a light fill, a white
    ''' 1-px outline with open corners, a darker outline inset by one pixel, and then the caption.
    ''' The old image is disposed only after the new one is assigned, so the PictureBox never shows
    ''' a disposed image.
    ''' </summary>
    Private Sub pic_AnHienCot_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_AnHienCot.MouseEnter
        Try
            Dim W As Integer = pic_AnHienCot.Width, H As Integer = pic_AnHienCot.Height
            Dim B As New Bitmap(W, H)
            Dim G As Graphics = Graphics.FromImage(B)
            G.Clear(Color.FromArgb(193, 210, 238))
            G.DrawLine(Pens.White, 1, 0, W - 2, 0)
            G.DrawLine(Pens.White, 1, H - 1, W - 2, H - 1)
            G.DrawLine(Pens.White, 0, 1, 0, H - 2)
            G.DrawLine(Pens.White, W - 1, 1, W - 1, H - 2)
            Dim P As New Pen(Color.FromArgb(49, 106, 197))
            G.DrawLine(P, 2, 1, W - 3, 1)
            G.DrawLine(P, 2, H - 2, W - 3, H - 2)
            G.DrawLine(P, 1, 2, 1, H - 3)
            G.DrawLine(P, W - 2, 2, W - 2, H - 3)
            ' The font size 9 - 1.5 works out to 7.5 points.
            Using F As New Font("Tahoma", 9 - 1.5, FontStyle.Bold, GraphicsUnit.Point)
                G.DrawString("Ẩn/ hiện cột", F, Brushes.Black, 2, 2)
            End Using
            P.Dispose()
            G.Dispose()
            Dim OldImage As Image = pic_AnHienCot.Image
            pic_AnHienCot.Image = B
            If OldImage IsNot Nothing Then OldImage.Dispose()
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.pic_AnHienCot_MouseEnter", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Draws the plain look: the same caption on the parent's back colour with no border. Load also
    ''' calls this to draw the initial state. The old image is swapped and disposed as in
    ''' MouseEnter.
    ''' </summary>
    Private Sub pic_AnHienCot_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_AnHienCot.MouseLeave
        Try
            Dim W As Integer = pic_AnHienCot.Width, H As Integer = pic_AnHienCot.Height
            Dim B As New Bitmap(W, H)
            Dim G As Graphics = Graphics.FromImage(B)
            G.Clear(pic_AnHienCot.Parent.BackColor)
            Using F As New Font("Tahoma", 9 - 1.5, FontStyle.Bold, GraphicsUnit.Point)
                G.DrawString("Ẩn/ hiện cột", F, Brushes.Black, 2, 2)
            End Using
            G.Dispose()
            Dim OldImage As Image = pic_AnHienCot.Image
            pic_AnHienCot.Image = B
            If OldImage IsNot Nothing Then OldImage.Dispose()
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.pic_AnHienCot_MouseLeave", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Width - 1 and Height - 1 keep the right and bottom edges of the gray frame inside the client
    ''' area.
    ''' </summary>
    Private Sub pn_ShowHideColumns_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pn_ShowHideColumns.Paint
        e.Graphics.DrawRectangle(Pens.Gray, New Rectangle(0, 0, pn_ShowHideColumns.Width - 1, pn_ShowHideColumns.Height - 1))
    End Sub
    '-------------
    Private Sub GetColWidthsFromChks()
        ' Turning off a group's master checkbox zeroes every column in that group, and a zero
        ' width hides a column. With the master on, each sub-checkbox picks a fixed width or 0: 80
        ' for the KL quantity columns, 50 for HeSo, 85 for every price column. Header rows 3 and 4
        ' are then sized so that together they are always 40 px.
        Try
            ' Kl
            If chk_HienKL.Checked = False Then
                ColWidths(ColIndex_KLTC) = 0
                ColWidths(ColIndex_KLDM) = 0
                ColWidths(ColIndex_HeSo) = 0
                ColWidths(ColIndex_KLVT) = 0
            Else
                ColWidths(ColIndex_KLTC) = IIf(chk_HienKLTC.Checked, 80, 0)
                ColWidths(ColIndex_KLDM) = IIf(chk_HienKLDM.Checked, 80, 0)
                ColWidths(ColIndex_HeSo) = IIf(chk_HienKLHS.Checked, 50, 0)
                ColWidths(ColIndex_KLVT) = IIf(chk_HienKLVT.Checked, 80, 0)
            End If
            ' gg
            If chk_HienGG.Checked = False Then
                ColWidths(ColIndex_GiaGoc) = 0
                ColWidths(ColIndex_TTGiaGoc) = 0
            Else
                ColWidths(ColIndex_GiaGoc) = IIf(chk_HienGG_GiaGoc.Checked, 85, 0)
                ColWidths(ColIndex_TTGiaGoc) = IIf(chk_HienGG_TT.Checked, 85, 0)
            End If
            ' Gtb
            If chk_HienGTB.Checked = False Then
                ColWidths(ColIndex_GiaTB) = 0
                ColWidths(ColIndex_TTGiaTB) = 0
            Else
                ColWidths(ColIndex_GiaTB) = IIf(chk_HienGTB_GiaTB.Checked, 85, 0)
                ColWidths(ColIndex_TTGiaTB) = IIf(chk_HienGTB_TT.Checked, 85, 0)
            End If
            ' Ght
            If chk_HienGHT.Checked = False Then
                ColWidths(ColIndex_GiaHT) = 0
                ColWidths(ColIndex_TTGiaHT) = 0
            Else
                ColWidths(ColIndex_GiaHT) = IIf(chk_HienGHT_GiaHT.Checked, 85, 0)
                ColWidths(ColIndex_TTGiaHT) = IIf(chk_HienGHT_TT.Checked, 85, 0)
            End If
            ' Row 4 gets 20 px only if some single group still shows at least two columns;
            ' otherwise it stays 0 and row 3 takes the full 40.
            RowHeights(4) = 0
            Dim ShowingRows As Integer = 0
            If ColWidths(ColIndex_KLTC) > 0 Then ShowingRows += 1
            If ColWidths(ColIndex_KLDM) > 0 Then ShowingRows += 1
            If ColWidths(ColIndex_HeSo) > 0 Then ShowingRows += 1
            If ColWidths(ColIndex_KLVT) > 0 Then ShowingRows += 1
            If ShowingRows >= 2 Then RowHeights(4) = 20
            ' The counter restarts for each group and a later group is counted only while no
            ' earlier group has reached two. For example, one KL column plus one GG column gives
            ' 1, not 2. KLTC alone plus both GG columns gives 2 at the GG block, so row 4 is 20
            ' and the GTB and GHT blocks are skipped.
            If ShowingRows < 2 Then
                ShowingRows = 0
                If ColWidths(ColIndex_GiaGoc) > 0 Then ShowingRows += 1
                If ColWidths(ColIndex_TTGiaGoc) > 0 Then ShowingRows += 1
                If ShowingRows >= 2 Then RowHeights(4) = 20
            End If
            If ShowingRows < 2 Then
                ShowingRows = 0
                If ColWidths(ColIndex_GiaTB) > 0 Then ShowingRows += 1
                If ColWidths(ColIndex_TTGiaTB) > 0 Then ShowingRows += 1
                If ShowingRows >= 2 Then RowHeights(4) = 20
            End If
            If ShowingRows < 2 Then
                ShowingRows = 0
                If ColWidths(ColIndex_GiaHT) > 0 Then ShowingRows += 1
                If ColWidths(ColIndex_TTGiaHT) > 0 Then ShowingRows += 1
                If ShowingRows >= 2 Then RowHeights(4) = 20
            End If
            RowHeights(3) = 40 - RowHeights(4)
        Catch ex As Exception
            mEEr.Report(ex, "GetColWidthsFromChks", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' The KL sub-checkbox panel and chk_HienCotHeSo are enabled to match the master even before
    ''' load. The relayout (widths, SheetView, header ranges, Draw) waits for MeLoadOK.
    ''' </summary>
    Private Sub chk_HienKL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienKL.CheckedChanged
        pn_KL_Chks.Enabled = chk_HienKL.Checked
        chk_HienCotHeSo.Enabled = chk_HienKL.Checked
        If Not MeLoadOK Then Return
        GetColWidthsFromChks()
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        InitHeaderRanges()
        Draw()
    End Sub
    ''' <summary>
    ''' One handler covers the four KL sub-checkboxes and runs the same relayout only when both
    ''' StartUpOK and MeLoadOK are set.
    ''' </summary>
    Private Sub chkKLs_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienKLDM.CheckedChanged _
           , chk_HienKLTC.CheckedChanged, chk_HienKLHS.CheckedChanged, chk_HienKLVT.CheckedChanged
        If Not StartUpOK Then Return
        If Not MeLoadOK Then Return
        GetColWidthsFromChks()
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        InitHeaderRanges()
        Draw()
    End Sub
    ''' <summary>
    ''' This handler tests only StartUpOK, so it relayouts as soon as startup is flagged, whether or
    ''' not MeLoadOK is set yet.
    ''' </summary>
    Private Sub chk_HienGG_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienGG.CheckedChanged
        If Not StartUpOK Then Return
        pn_GG_Chks.Enabled = chk_HienGG.Checked
        GetColWidthsFromChks()
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        InitHeaderRanges()
        Draw()
    End Sub
    Private Sub chk_HienGTB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienGTB.CheckedChanged
        If Not StartUpOK Then Return
        pn_GTB_Chks.Enabled = chk_HienGTB.Checked
        GetColWidthsFromChks()
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        InitHeaderRanges()
        Draw()
    End Sub
    ''' <summary>
    ''' This handler tests neither StartUpOK nor MeLoadOK; it always syncs the panel's Enabled state
    ''' and relayouts.
    ''' </summary>
    Private Sub chk_HienGHT_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienGHT.CheckedChanged
        pn_GHT_Chks.Enabled = chk_HienGHT.Checked
        GetColWidthsFromChks()
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        InitHeaderRanges()
        Draw()
    End Sub
    ''' <summary>
    ''' One handler covers all six price sub-checkboxes, with both load gates.
    ''' </summary>
    Private Sub chks_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienGHT_TT.CheckedChanged, chk_HienGHT_GiaHT.CheckedChanged _
        , chk_HienGTB_TT.CheckedChanged, chk_HienGTB_GiaTB.CheckedChanged, chk_HienGG_TT.CheckedChanged _
        , chk_HienGG_GiaGoc.CheckedChanged
        If Not StartUpOK Then Return
        If Not MeLoadOK Then Return
        GetColWidthsFromChks()
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        InitHeaderRanges()
        Draw()
    End Sub
    Private Sub chk_AutoChangeColumnHeader_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_AutoChangeColumnHeader.CheckedChanged
        ' The checkbox value is copied into AutoChangeColumnHeader only once StartUpOK is set, so
        ' changes made before that leave the property alone.
        If StartUpOK Then AutoChangeColumnHeader = chk_AutoChangeColumnHeader.Checked
    End Sub

    Private Sub Label2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label2.MouseDown
        ' Stores the grab point inside Label2; Label2_MouseMove measures the drag from it.
        AnHienCot_MD = e.Location
    End Sub

    ''' <summary>
    ''' The panel moves by the mouse offset from the grab point. Top is clamped to 0 and parent
    ''' height - 20. Left is kept so that at least 30 px of the panel stays visible on the left and
    ''' no more than parent width - 20 at the right. For example, width 200 dragged to Left -190
    ''' (Right 10) becomes Left -170. Refreshing Pic_Main repaints the area the panel uncovered.
    ''' </summary>
    Private Sub Label2_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label2.MouseMove
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                Dim _Top As Integer = pn_ShowHideColumns.Top + e.Y - AnHienCot_MD.Y
                Dim _Left As Integer = pn_ShowHideColumns.Left + e.X - AnHienCot_MD.X
                If _Top < 0 Then _Top = 0 Else If _Top > pn_ShowHideColumns.Parent.Height - 20 Then _Top = pn_ShowHideColumns.Parent.Height - 20
                If _Left + pn_ShowHideColumns.Width < 30 Then _Left = 30 - pn_ShowHideColumns.Width _
                    Else If _Left > pn_ShowHideColumns.Parent.Width - 20 Then _Left = pn_ShowHideColumns.Parent.Width - 20
                pn_ShowHideColumns.Location = New Point(_Left, _Top)
                Pic_Main.Refresh()
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.Label2_MouseMove", "", Nothing)
        End Try
    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Private Function MouseInColumnRight(ByVal p As Drawing.Point) As Integer
        ' Only points in the column header and right of the row header count. From RowHeaderWidth
        ' it adds Me(i) for each column from StartColumn to ColIndex_MoreInfo and returns the
        ' first column whose running total is within 2 px of X; otherwise it returns -1. For
        ' example, with RowHeaderWidth 40 and values 80 and 50, the edges are at 120 and 170: X
        ' 118 returns StartColumn and X 145 returns -1. Zero-width columns share an edge with the
        ' column before, and the earlier one wins.
        If p.Y > ColumnHeaderHeight Then Return -1
        If p.X < RowHeaderWidth Then Return -1
        Dim X As Integer = RowHeaderWidth
        For i As Integer = StartColumn To ColIndex_MoreInfo
            X += Me(i)
            If Math.Abs(X - p.X) < 3 Then Return i
        Next
        Return -1
    End Function

    Private Sub Pic_Main_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDoubleClick
        ' A double-click starts editing through BeginEdit(True).
        BeginEdit(True)
    End Sub

    Private Sub Pic_Main_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDown
        ' Auto-hide closes the show/hide panel on any click into the grid.
        Try
            If chk_AutoHideAHCot.Checked Then
                pn_ShowHideColumns.Visible = False
            End If
            ' A right-click inside the current selection returns early, so the selection stays as
            ' it is.
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim tmpRng As MiraLio.WelroVan.Range = GetRange(e.Location, False)
                If (Not RangeSelected Is Nothing) AndAlso (RangeSelected.ContainsCell(tmpRng)) Then
                    Exit Sub
                End If
            End If
            ' Any open edit is committed before the old highlight is erased and the selection
            ' changes.
            If _IsEditing Then EndEdit()
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
            ' With Shift held, the selection grows from the stored anchor StartSelectedCell.
            ' Otherwise this click becomes the new anchor.
            If My.Computer.Keyboard.ShiftKeyDown Then
                RangeSelected = GetRange(StartSelectedCell, GetRange(e.Location, False))
            Else
                MouseDownPoint = e.Location
                StartSelectedCell = GetRange(e.Location, False)
                ' The resize cursor appears only when MouseMove found a column edge, so a header
                ' click with that cursor starts a resize. It records the column and its left X and
                ' returns without changing the selection.
                If e.Y < ColumnHeaderHeight _
                    AndAlso Pic_Main.Cursor = Cursors.mCursors.Cursor_VE_SIZEB _
                    Then
                    MouseMode = "Resize Column"
                    MouseDownColumn = MouseInColumnRight(e.Location)
                    MouseDownColumnLeft = GridFunctions.ColumnLeft(MouseDownColumn, ColWidths, RowHeaderWidth, StartColumn)
                    Exit Sub
                Else
                    RangeSelected = GetRange(e.Location, False)
                End If
            End If
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
            ' Focus goes to the off-screen txt_Focus so it receives typing while the selection is
            ' shown.
            txt_Focus.Focus()
            Dim tmpRw As Integer = SheetView.GetRowIndexFromY(e.Y, -1)
            ' Only data rows (index above 4) raise the event, and only when _Data has rows. The
            ' text has the form "nR x mC".
            If _Data.Rows.Count > 0 AndAlso RangeSelected.RowIndex > 4 Then RaiseEvent RangeSelectionChanged(RangeSelected.RowCount & "R" & " x " & RangeSelected.ColumnCount & "C", DataRow(RangeSelected.RowIndex), RangeSelected.ColumnIndex)
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.Pic_Main_MouseDown", "", Nothing)
        End Try
    End Sub

    Private Sub Pic_Main_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseMove
        ' Raises this control's MouseMove event first, with Pic_Main coordinates.
        OnMouseMove(e)
        Try
            ' During a resize drag, a Refresh erases the previous guide line once FrontX is set.
            ' The new dotted line is drawn on a temporary Graphics only right of the column's left
            ' edge, so the guide never passes the column's start. It vanishes on the next repaint.
            If MouseMode = "Resize Column" AndAlso e.Button = Windows.Forms.MouseButtons.Left Then
                Dim tmpG = Pic_Main.CreateGraphics
                If FrontX > 0 Then
                    Pic_Main.Refresh()
                End If
                If e.X > MouseDownColumnLeft Then
                    FrontX = e.X
                    tmpG.DrawLine(GridDotPen, e.X, 0, e.X, Pic_Main.Height - 1)
                End If
                tmpG.Dispose()
                Exit Sub
            End If
            ' The cursor is assigned only when it differs, so each move does not reset it: near a
            ' header edge it is the resize cursor, elsewhere in the header the down cursor, in the
            ' body the cross.
            If e.Y < ColumnHeaderHeight Then
                If MouseInColumnRight(e.Location) >= 0 Then
                    If Pic_Main.Cursor <> Cursors.mCursors.Cursor_VE_SIZEB Then Pic_Main.Cursor = Cursors.mCursors.Cursor_VE_SIZEB
                Else
                    If Pic_Main.Cursor <> Cursors.mCursors.Cursor_Down Then Pic_Main.Cursor = Cursors.mCursors.Cursor_Down
                End If
            Else
                If Pic_Main.Cursor <> Cursors.mCursors.Cursor_Cross Then Pic_Main.Cursor = Cursors.mCursors.Cursor_Cross
                ' A left-drag spans from StartSelectedCell to the cell under the mouse. A single
                ' cell (RowCount + ColumnCount = 2) is reported as mMath.ABCHex of the column
                ' followed by the 1-based row; + binds tighter than &, so row index 7 gives 8. A
                ' larger range is reported as, for example, "3R x 2C".
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    Dim tmpRange As MiraLio.WelroVan.Range = GetRange(StartSelectedCell, GetRange(e.Location, True))
                    If Not RangeSelected Is Nothing Then
                        If tmpRange.ColumnCount + tmpRange.RowCount = 2 Then
                            If RowCount > 0 AndAlso tmpRange.RowIndex > 4 Then RaiseEvent RangeSelectionChanged(mMath.ABCHex(tmpRange.ColumnIndex) & tmpRange.RowIndex + 1, DataRow(tmpRange.RowIndex), tmpRange.ColumnIndex)
                        Else
                            If RowCount > 0 AndAlso tmpRange.RowIndex > 4 Then RaiseEvent RangeSelectionChanged(tmpRange.RowCount & "R" & " x " & tmpRange.ColumnCount & "C", DataRow(tmpRange.RowIndex), tmpRange.ColumnIndex)
                        End If
                    End If
                    ' Work happens only when the range differs in start or size. A range starting
                    ' in a data row above StartRow is stored without drawing a highlight.
                    ' Otherwise the old highlight is erased, the range stored and the new one
                    ' drawn.
                    If Not RangeSelected Is Nothing AndAlso (tmpRange.RowIndex <> RangeSelected.RowIndex _
                    Or tmpRange.RowCount <> RangeSelected.RowCount _
                    Or tmpRange.ColumnIndex <> RangeSelected.ColumnIndex _
                    Or tmpRange.ColumnCount <> RangeSelected.ColumnCount) Then
                        If tmpRange.RowIndex > 4 And tmpRange.RowIndex < StartRow Then
                            RangeSelected = tmpRange
                        Else
                            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                            RangeSelected = tmpRange
                            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
                        End If
                        Pic_Main.Refresh()
                    End If
                End If
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.Pic_Main_MouseMove", "", Nothing)
        End Try
    End Sub

    Private Sub Pic_Main_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseUp
        Try
            ' The new width is Me(column) plus the horizontal travel since MouseDownPoint, with a
            ' floor of 10. For example, with 80 and a press at X 200: release at 170 gives 50,
            ' release at 100 gives -20 and so 10. MouseMode is cleared only on this left-button
            ' path.
            If e.Button = Windows.Forms.MouseButtons.Left AndAlso MouseMode = "Resize Column" Then
                Dim w As Integer = Me(MouseDownColumn) + e.X - MouseDownPoint.X
                If w <= 10 Then w = 10
                ColWidths(MouseDownColumn) = w
                InitHeaderRanges()
                SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
                Draw()
                MouseMode = ""
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.Pic_Main_MouseUp", "", Nothing)
        End Try
    End Sub

    Private Sub chk_HienVL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienVL.CheckedChanged
        ' Both gates must be set; then the flag is stored in HienVL and the grid redrawn. The NC,
        ' May and TenNhomVT handlers below follow the same pattern.
        If StartUpOK = False Then Exit Sub
        If Not MeLoadOK Then Exit Sub
        Try
            HienVL = chk_HienVL.Checked
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.chk_HienVL_CheckedChanged", "", Nothing)
        End Try
    End Sub

    Private Sub chk_HienNC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienNC.CheckedChanged
        If StartUpOK = False Then Exit Sub
        If Not MeLoadOK Then Exit Sub
        Try
            HienNC = chk_HienNC.Checked
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.chk_HienNC_CheckedChanged", "", Nothing)
        End Try
    End Sub

    Private Sub chk_HienMay_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienMay.CheckedChanged
        If StartUpOK = False Then Exit Sub
        If Not MeLoadOK Then Exit Sub
        Try
            HienMay = chk_HienMay.Checked
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.chk_HienMay_CheckedChanged", "", Nothing)
        End Try
    End Sub

    Private Sub chk_AnCotHeSo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Copies chk_HienCotHeSo into chk_HienKLHS. If that changes its value, its CheckedChanged
        ' handler (chkKLs_CheckedChanged) runs the relayout.
        chk_HienKLHS.Checked = chk_HienCotHeSo.Checked
    End Sub

    Private Sub chk_HienTenNhomVT_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienTenNhomVT.CheckedChanged
        If StartUpOK = False Then Exit Sub
        If Not MeLoadOK Then Exit Sub
        Try
            HienTenNhomVatTu = chk_HienTenNhomVT.Checked
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.chk_HienTenNhomVT_CheckedChanged", "", Nothing)
        End Try
    End Sub

    Private Sub chk_HienMSVT_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienMSVT.CheckedChanged
        ' This handler tests only StartUpOK before storing HienMSVT and redrawing.
        If StartUpOK = False Then Exit Sub
        Try
            HienMSVT = chk_HienMSVT.Checked
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.chk_HienMSVT_CheckedChanged", "", Nothing)
        End Try
    End Sub

    Private Sub pn_Bottom_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pn_Bottom.Paint
        ' Once loaded, draws a top line up to HScrollBar1's left edge and a full-height left line
        ' as the panel's border.
        If MeLoadOK Then
            Using BorderPen As New Drawing.Pen(Drawing.Color.FromArgb(172, 168, 153))
                e.Graphics.DrawLine(BorderPen, 0, 0, HScrollBar1.Left, 0)
                e.Graphics.DrawLine(BorderPen, 0, 0, 0, pn_Bottom.Height - 1)
            End Using
        End If
    End Sub
End Class
