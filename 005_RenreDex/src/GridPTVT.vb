' A spreadsheet-style grid control that draws onto the Pic_Main surface via Draw() and keeps
' selection, column widths and header layout in shared fields. Mouse handlers on Pic_Main update
' RangeSelected, or switch to a column-resize mode tracked by the MouseMode string. Check boxes on
' the floating pn_ShowHideColumns panel rewrite ColWidths. Each layout change then runs the same
' sequence: recompute widths, push them to SheetView, rebuild header ranges, redraw. The
' off-screen txt_Focus box takes keyboard focus and edit text, and MeLoadOK keeps redraws from
' running before the load handler has finished setting up.
Imports MiraLio.WelroVan
Imports Eta.Print
Imports System.Drawing.Drawing2D
Imports System.Data.SqlClient
Imports RenreDex.Zendaria.WelroVan

Partial Public Class GridPTVT
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Commits an in-progress edit and returns False when no range is selected. If the selected
    ''' range starts on row 0, the text becomes the table title: it is stored in the field, in
    ''' rTieuDeBang and in the shared TelteTro store, then the box is cleared, the grid is redrawn
    ''' and True is returned. Any other row only enables the toolbar's save button. Exceptions are
    ''' reported and not rethrown.
    ''' </summary>
    Public Function EndEdit() As Boolean
        Try
            If _IsEditing Then
                ' Moving the box left by its own width plus 3 pixels puts it entirely outside the
                ' visible area, while it stays on the control to receive focus and keystrokes.
                txt_Focus.Left = -txt_Focus.Width - 3
                _IsEditing = False
                ' The editing flag is already cleared at this point, so a missing selection still
                ' ends editing mode.
                If RangeSelected Is Nothing Then Return False
                If RangeSelected.RowIndex = 0 Then
                    txt_TieuDeBang = txt_Focus.Text
                    rTieuDeBang.Value = txt_TieuDeBang
                    ' Stored under this control's type name with index -1, alongside the local
                    ' field and rTieuDeBang.
                    Zendaria.TelteTro.mTelteTro.TieuDeBang(Me.GetType.Name, -1) = txt_TieuDeBang

                    txt_Focus.Text = ""
                    Draw()
                    Return True
                Else
                    ToolBar.mToolBar.EnableSaveButton(True)
                End If
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "EndEdit", "", Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Discards the edit: the text box is parked off-screen and emptied, with no title update and
    ''' no redraw.
    ''' </summary>
    Public Function CancelEdit() As Boolean
        txt_Focus.Left = -txt_Focus.Width - 3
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
    ''' Reloads the grid contents through FillData and reports any failure.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            FillData()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "Button1_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Steps before the StartUpOK check always run: the cursor, the dotted pen for the resize guide
    ''' line, SheetView geometry, and the borderless multiline txt_Focus parked off-screen. Column
    ''' setup, header ranges and MeLoadOK happen only after a successful start-up. MeLoadOK is set
    ''' last, so size, scroll and bottom-panel paint handlers do nothing until layout exists.
    ''' </summary>
    Private Sub GridPTVT_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_Cross
            GridDotPen.DashStyle = DashStyle.Dot
            SheetView.RowHeaderWidth = RowHeaderWidth
            SheetView.ColumnHeaderHeight = ColumnHeaderHeight
            SheetView.StartDataRow = StartDataRow
            txt_Focus.BorderStyle = BorderStyle.None
            txt_Focus.Multiline = True
            txt_Focus.Left = -txt_Focus.Width - 3
            CMS_Grid.Renderer = New MiraLio.clsMenuRenderer()
            If AppMain.StartUpOK = False Then Return
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            ' Reparenting puts the panel in Pic_Main's coordinates, which the drag and clamping
            ' code measure through .Parent.
            pn_ShowHideColumns.Parent = Pic_Main

            ' Paints the label's idle image once, before any mouse has entered it.
            pic_AnHienCot_MouseLeave(Nothing, Nothing)

            MeLoadOK = True
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridPTVT_Load", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Resizes before loading has finished are ignored, because columns and header ranges may not
    ''' exist yet.
    ''' </summary>
    Private Sub GridPTVT_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If MeLoadOK Then
            Draw()
        End If
    End Sub

    ''' <summary>
    ''' While Lock_VScrollBar1_ValueChanged is set, value changes are ignored entirely, with no
    ''' redraw.
    ''' </summary>
    Private Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VScrollBar1.ValueChanged
        If Lock_VScrollBar1_ValueChanged Then Return
        Try
            If MeLoadOK = False Then Return
            ' The scroll value counts data rows only, so the header rows are skipped. For example,
            ' with StartDataRow 5 and a scroll value of 10, drawing starts at row 15.
            StartRow = VScrollBar1.Value + StartDataRow
            Dim dtm As DateTime = Now
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridPTVT.VScrollBar1_ValueChanged", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the show/hide-columns panel. Before showing it, the panel is either docked at the
    ''' bottom-left of Pic_Main (auto-hide mode) or pulled back inside the parent's bounds if it was
    ''' left partly outside. TenBangPTVT is cleared each time the panel is shown.
    ''' </summary>
    Private Sub pic_AnHienCot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_AnHienCot.Click
        With pn_ShowHideColumns
            If .Visible = False Then
                If chk_AutoHideAHCot.Checked = True Then
                    .Left = 4
                    .Top = Pic_Main.Height - .Height - 3
                Else
                    If .Right > .Parent.Width Then
                        .Left = .Parent.Width - .Width
                    ElseIf .Left < 0 Then
                        .Left = 0
                    End If

                    If .Top < 0 Then
                        .Top = 0
                    ElseIf .Bottom > .Parent.Height Then
                        .Top = .Parent.Height - .Height
                    End If
                End If
            End If

            .Visible = Not .Visible
            If .Visible Then
                TenBangPTVT = ""
            End If
        End With
    End Sub

    ''' <summary>
    ''' Builds the hover image at the picture box's exact size: a light-blue fill, a white one-pixel
    ''' frame with cut corners, a blue inner frame, then the caption in bold Tahoma.
    ''' </summary>
    Private Sub pic_AnHienCot_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pic_AnHienCot.MouseEnter
        Try
            Dim W As Integer = pic_AnHienCot.Width
            Dim H As Integer = pic_AnHienCot.Height
            Dim bmp As New Bitmap(W, H)
            Dim gr As Graphics = Graphics.FromImage(bmp)
            gr.Clear(Color.FromArgb(193, 210, 238))
            gr.DrawLine(Pens.White, 1, 0, W - 2, 0)
            gr.DrawLine(Pens.White, 1, H - 1, W - 2, H - 1)
            gr.DrawLine(Pens.White, 0, 1, 0, H - 2)
            gr.DrawLine(Pens.White, W - 1, 1, W - 1, H - 2)
            Dim bluePen As New Pen(Color.FromArgb(49, 106, 197))
            gr.DrawLine(bluePen, 2, 1, W - 3, 1)
            gr.DrawLine(bluePen, 2, H - 2, W - 3, H - 2)
            gr.DrawLine(bluePen, 1, 2, 1, H - 3)
            gr.DrawLine(bluePen, W - 2, 2, W - 2, H - 3)

            Dim fnt As New Font("Tahoma", 7.5!, FontStyle.Bold, GraphicsUnit.Point)
            gr.DrawString("Ẩn/ hiện cột", fnt, Brushes.Black, 2, 2)
            fnt.Dispose()
            bluePen.Dispose()
            bluePen = Nothing
            gr.Dispose()
            ' The old image is disposed only after the new one is assigned, so the picture box
            ' never holds a disposed image and the previous bitmap's GDI resources are released.
            Dim oldImage As Image = pic_AnHienCot.Image
            pic_AnHienCot.Image = bmp
            If oldImage IsNot Nothing Then oldImage.Dispose()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridPTVT.pic_AnHienCot_MouseEnter", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' The idle image fills with the parent's back colour so only the caption shows; the old bitmap
    ''' is swapped and disposed the same way as on hover.
    ''' </summary>
    Private Sub pic_AnHienCot_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pic_AnHienCot.MouseLeave
        Try
            Dim W As Integer = pic_AnHienCot.Width
            Dim H As Integer = pic_AnHienCot.Height
            Dim bmp As New Bitmap(W, H)
            Dim gr As Graphics = Graphics.FromImage(bmp)
            gr.Clear(pic_AnHienCot.Parent.BackColor)
            Dim fnt As New Font("Tahoma", 7.5!, FontStyle.Bold, GraphicsUnit.Point)
            gr.DrawString("Ẩn/ hiện cột", fnt, Brushes.Black, 2, 2)
            fnt.Dispose()
            gr.Dispose()
            Dim oldImage As Image = pic_AnHienCot.Image
            pic_AnHienCot.Image = bmp
            If oldImage IsNot Nothing Then oldImage.Dispose()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridPTVT.pic_AnHienCot_MouseLeave", "", Nothing)
        End Try
    End Sub

    Private Sub pn_ShowHideColumns_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pn_ShowHideColumns.Paint
        ' Width - 1 and Height - 1 are needed because DrawRectangle covers one pixel more than its
        ' size, so the full size would put the right and bottom edges outside the panel.
        e.Graphics.DrawRectangle(Pens.Gray, New Rectangle(0, 0, pn_ShowHideColumns.Width - 1, pn_ShowHideColumns.Height - 1))
    End Sub

    ''' <summary>
    ''' Translates check-box states into ColWidths, where a width of 0 hides the column. When a
    ''' group's master box is off, all its columns become 0. When it is on, each sub-box gives a
    ''' fixed width (80 or 50 for the KL columns, 85 for price columns) or 0.
    ''' </summary>
    Private Sub GetColWidthsFromChks()
        Try

            If chk_HienKL.Checked = False Then
                ColWidths(ColIndex_KLTC) = 0
                ColWidths(ColIndex_KLDM) = 0
                ColWidths(ColIndex_HeSo) = 0
                ColWidths(ColIndex_KLVT) = 0
            Else
                ColWidths(ColIndex_KLTC) = IIf(chk_HienKLTC.Checked = True, 80, 0)
                ColWidths(ColIndex_KLDM) = IIf(chk_HienKLDM.Checked = True, 80, 0)
                ColWidths(ColIndex_HeSo) = IIf(chk_HienKLHS.Checked = True, 50, 0)
                ColWidths(ColIndex_KLVT) = IIf(chk_HienKLVT.Checked = True, 80, 0)
            End If

            If chk_HienGG.Checked = False Then
                ColWidths(ColIndex_GiaGoc) = 0
                ColWidths(ColIndex_TTGiaGoc) = 0
            Else
                ColWidths(ColIndex_GiaGoc) = IIf(chk_HienGG_GiaGoc.Checked = True, 85, 0)
                ColWidths(ColIndex_TTGiaGoc) = IIf(chk_HienGG_TT.Checked = True, 85, 0)
            End If

            If chk_HienGTB.Checked = False Then
                ColWidths(ColIndex_GiaTB) = 0
                ColWidths(ColIndex_TTGiaTB) = 0
            Else
                ColWidths(ColIndex_GiaTB) = IIf(chk_HienGTB_GiaTB.Checked = True, 85, 0)
                ColWidths(ColIndex_TTGiaTB) = IIf(chk_HienGTB_TT.Checked = True, 85, 0)
            End If

            If chk_HienGHT.Checked = False Then
                ColWidths(ColIndex_GiaHT) = 0
                ColWidths(ColIndex_TTGiaHT) = 0
            Else
                ColWidths(ColIndex_GiaHT) = IIf(chk_HienGHT_GiaHT.Checked = True, 85, 0)
                ColWidths(ColIndex_TTGiaHT) = IIf(chk_HienGHT_TT.Checked = True, 85, 0)
            End If

            ' Header rows 3 and 4 always share 40 pixels. Row 4 gets 20 only when some group shows
            ' two or more columns; otherwise it is 0 and row 3 takes all 40.
            RowHeights(4) = 0

            Dim SoColHienThiKLs As Integer = 0
            If ColWidths(ColIndex_KLTC) > 0 Then SoColHienThiKLs += 1
            If ColWidths(ColIndex_KLDM) > 0 Then SoColHienThiKLs += 1
            If ColWidths(ColIndex_HeSo) > 0 Then SoColHienThiKLs += 1
            If ColWidths(ColIndex_KLVT) > 0 Then SoColHienThiKLs += 1

            ' Example: with KLTC and KLDM both visible the count is 2, so row 4 is 20 and row 3 is
            ' 20. With only GiaGoc visible across all groups, row 4 stays 0 and row 3 is 40.
            If SoColHienThiKLs >= 2 Then RowHeights(4) = 20

            Dim SoColHienThiGGs As Integer
            ' The price groups are counted only while the KL count is below 2, since once row 4 is
            ' 20 no further group can change it; each group resets its own counter.
            If SoColHienThiKLs < 2 Then
                SoColHienThiGGs = 0
                If ColWidths(ColIndex_GiaGoc) > 0 Then SoColHienThiGGs += 1
                If ColWidths(ColIndex_TTGiaGoc) > 0 Then SoColHienThiGGs += 1

                If SoColHienThiGGs >= 2 Then RowHeights(4) = 20
            End If

            If SoColHienThiKLs < 2 Then
                SoColHienThiGGs = 0
                If ColWidths(ColIndex_GiaTB) > 0 Then SoColHienThiGGs += 1
                If ColWidths(ColIndex_TTGiaTB) > 0 Then SoColHienThiGGs += 1

                If SoColHienThiGGs >= 2 Then RowHeights(4) = 20
            End If

            If SoColHienThiKLs < 2 Then
                SoColHienThiGGs = 0
                If ColWidths(ColIndex_GiaHT) > 0 Then SoColHienThiGGs += 1
                If ColWidths(ColIndex_TTGiaHT) > 0 Then SoColHienThiGGs += 1

                If SoColHienThiGGs >= 2 Then RowHeights(4) = 20
            End If

            RowHeights(3) = 40 - RowHeights(4)

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GetColWidthsFromChks", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Enabling the sub-box panel and the coefficient box follows the master box. The rest is the
    ''' shared layout sequence: widths must be recomputed before SetColumns reads ColWidths, then
    ''' header ranges are rebuilt and the grid redrawn.
    ''' </summary>
    Private Sub chk_HienKL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienKL.CheckedChanged
        pn_KL_Chks.Enabled = chk_HienKL.Checked
        chk_HienCotHeSo.Enabled = chk_HienKL.Checked
        GetColWidthsFromChks()
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        InitHeaderRanges()
        Draw()
    End Sub

    ''' <summary>
    ''' Any single KL sub-box runs the same recompute, push, rebuild and redraw sequence, but only
    ''' after application start-up has succeeded.
    ''' </summary>
    Private Sub chkKLs_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienKLVT.CheckedChanged, chk_HienKLHS.CheckedChanged, _
     chk_HienKLDM.CheckedChanged, chk_HienKLTC.CheckedChanged
        If AppMain.StartUpOK = False Then Return
        GetColWidthsFromChks()
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        InitHeaderRanges()
        Draw()
    End Sub

    Private Sub chk_HienGG_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienGG.CheckedChanged
        If AppMain.StartUpOK = False Then Return
        pn_GG_Chks.Enabled = chk_HienGG.Checked
        GetColWidthsFromChks()
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        InitHeaderRanges()
        Draw()
    End Sub

    Private Sub chk_HienGTB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienGTB.CheckedChanged
        If AppMain.StartUpOK = False Then Return
        pn_GTB_Chks.Enabled = chk_HienGTB.Checked
        GetColWidthsFromChks()
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        InitHeaderRanges()
        Draw()
    End Sub

    Private Sub chk_HienGHT_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienGHT.CheckedChanged
        pn_GHT_Chks.Enabled = chk_HienGHT.Checked
        GetColWidthsFromChks()
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        InitHeaderRanges()
        Draw()
    End Sub

    ''' <summary>
    ''' Shared handler for every price sub-box across the three price groups.
    ''' </summary>
    Private Sub chks_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienGHT_TT.CheckedChanged, _
    chk_HienGHT_GiaHT.CheckedChanged, chk_HienGTB_TT.CheckedChanged, chk_HienGTB_GiaTB.CheckedChanged, chk_HienGG_TT.CheckedChanged, chk_HienGG_GiaGoc.CheckedChanged
        If AppMain.StartUpOK = False Then Return
        GetColWidthsFromChks()
        SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
        InitHeaderRanges()
        Draw()
    End Sub

    ''' <summary>
    ''' Only stores the flag; nothing is redrawn here.
    ''' </summary>
    Private Sub chk_AutoChangeColumnHeader_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_AutoChangeColumnHeader.CheckedChanged
        If AppMain.StartUpOK = False Then Return
        AutoChangeColumnHeader = chk_AutoChangeColumnHeader.Checked
    End Sub

    Private Sub Label2_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label2.MouseDown
        ' Remembers where inside Label2 the drag began, so the panel moves by the mouse's offset
        ' from that point.
        AnHienCot_MD = e.Location
    End Sub

    ''' <summary>
    ''' Drags the panel with the left button. Vertically the top stays between 0 and 20 pixels above
    ''' the parent's bottom. Horizontally at least 30 pixels remain visible on the left, and the
    ''' left edge stays at least 20 pixels from the parent's right. Example: for a 200-pixel-wide
    ''' panel dragged to X = -190, X + 200 = 10 &lt; 30, so X becomes -170.
    ''' </summary>
    Private Sub Label2_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label2.MouseMove
        Try
            If e.Button <> Windows.Forms.MouseButtons.Left Then Return
            Dim Y As Integer = pn_ShowHideColumns.Top + e.Y - AnHienCot_MD.Y
            Dim X As Integer = pn_ShowHideColumns.Left + e.X - AnHienCot_MD.X
            If Y < 0 Then
                Y = 0
            ElseIf Y > pn_ShowHideColumns.Parent.Height - 20 Then
                Y = pn_ShowHideColumns.Parent.Height - 20
            End If

            If X + pn_ShowHideColumns.Width < 30 Then
                X = 30 - pn_ShowHideColumns.Width
            ElseIf X > pn_ShowHideColumns.Parent.Width - 20 Then
                X = pn_ShowHideColumns.Parent.Width - 20
            End If
            pn_ShowHideColumns.Location = New Point(X, Y)
            ' Repaints Pic_Main so the area the panel just uncovered is redrawn.
            Pic_Main.Refresh()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridPTVT.Label2_MouseMove", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the column whose right border lies within 2 pixels of p, or -1 outside the header
    ''' band, left of the row header, or away from any border. It walks from StartColumn to
    ''' ColIndex_MoreInfo, adding Me(c) as each column's width. Example: RowHeaderWidth 40 and
    ''' widths 80, 50 give borders at 120 and 170, so X = 118 returns StartColumn.
    ''' </summary>
    Private Function MouseInColumnRight(ByVal p As Point) As Integer
        If p.Y > ColumnHeaderHeight Then Return -1
        If p.X < RowHeaderWidth Then Return -1
        Dim StartX As Integer = RowHeaderWidth
        For c As Integer = StartColumn To ColIndex_MoreInfo
            StartX += Me(c)
            If Math.Abs(StartX - p.X) < 3 Then
                Return c
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' A double click hands over to BeginEdit with True.
    ''' </summary>
    Private Sub Pic_Main_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDoubleClick
        BeginEdit(True)
    End Sub

    ''' <summary>
    ''' A right click inside the current selection returns at once, leaving selection and edit state
    ''' untouched. Otherwise any edit is committed, the old highlight is erased, and the new
    ''' selection is drawn, with focus given to txt_Focus. With Shift held, the selection runs from
    ''' the stored anchor cell to the clicked cell; without it, the click becomes the new anchor.
    ''' </summary>
    Private Sub Pic_Main_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDown
        Try
            If chk_AutoHideAHCot.Checked Then pn_ShowHideColumns.Visible = False
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim r As Range = GetRange(e.Location)
                If Not RangeSelected Is Nothing Then
                    If RangeSelected.ContainsCell(r) Then
                        Return
                    End If
                End If
            End If

            If _IsEditing Then EndEdit()
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False)
            If My.Computer.Keyboard.ShiftKeyDown Then
                RangeSelected = GetRange(StartSelectedCell, GetRange(e.Location))
            Else
                MouseDownPoint = e.Location
                StartSelectedCell = GetRange(e.Location)
                If e.Y < ColumnHeaderHeight Then
                    ' The resize cursor is set by the mouse-move handler only over a column
                    ' border, so it serves as the hit test here. Resize mode returns early without
                    ' changing the selection.
                    If Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_VE_SIZEB Then
                        MouseMode = "Resize Column"
                        MouseDownColumn = MouseInColumnRight(e.Location)
                        ' The column's left edge is kept so the guide line in the move handler is
                        ' never drawn left of the column being resized.
                        MouseDownColumnLeft = GridFunctions.ColumnLeft(MouseDownColumn, ColWidths, RowHeaderWidth, StartColumn)
                        Return
                    End If
                End If
                RangeSelected = GetRange(e.Location)
            End If

            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True)
            txt_Focus.Focus()

            Dim RowIndex_Mouse As Integer = SheetView.GetRowIndexFromY(e.Y)
            ' Rows up to index 4 are header rows, so the event fires only for data rows and only
            ' when the table has rows.
            If _Data.Rows.Count > 0 AndAlso RangeSelected.RowIndex > 4 Then
                RaiseEvent RangeSelectionChanged(RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C", get_DataRow(RangeSelected.RowIndex), RangeSelected.ColumnIndex)
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridPTVT.Pic_Main_MouseDown", "", Nothing)
        End Try
    End Sub

    Private Sub Pic_Main_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseMove
        ' Forwards the event, so subscribers to the UserControl's own MouseMove also see moves
        ' over Pic_Main.
        Me.OnMouseMove(e)

        Try
            ' During a resize, a dotted guide line is drawn straight onto Pic_Main. When FrontX is
            ' positive, a Refresh first clears the previous line; no line is drawn left of the
            ' column's left edge.
            If MouseMode = "Resize Column" Then
                If e.Button <> Windows.Forms.MouseButtons.Left Then Return
                Dim gr As Graphics = Pic_Main.CreateGraphics()
                If FrontX > 0 Then Pic_Main.Refresh()
                If e.X > MouseDownColumnLeft Then
                    FrontX = e.X
                    gr.DrawLine(GridDotPen, e.X, 0, e.X, Pic_Main.Height - 1)
                End If
                gr.Dispose()
                Return
            End If

            ' Over the header band the cursor shows a sizing arrow near a column border and a down
            ' arrow elsewhere; below it, a cross.
            If e.Y < ColumnHeaderHeight Then
                If MouseInColumnRight(e.Location) >= 0 Then
                    If Pic_Main.Cursor <> MiraLio.Skins.Cursors.mCursors.Cursor_VE_SIZEB Then Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_VE_SIZEB
                ElseIf Pic_Main.Cursor <> MiraLio.Skins.Cursors.mCursors.Cursor_Down Then
                    Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_Down
                End If
            Else
                If Pic_Main.Cursor <> MiraLio.Skins.Cursors.mCursors.Cursor_Cross Then Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_Cross
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    ' A left-button drag builds the range from the anchor cell to the cell under
                    ' the mouse.
                    Dim CurrRange As Range = GetRange(StartSelectedCell, GetRange(e.Location, True))

                    If Not RangeSelected Is Nothing Then
                        ' A single cell (row count plus column count equal to 2) is reported by
                        ' name: mMath.ABCHex of the column followed by the one-based row number.
                        ' Larger ranges are reported in the form "3R x 2C".
                        If (CurrRange.ColumnCount + CurrRange.RowCount) = 2 Then
                            If RowCount > 0 AndAlso CurrRange.RowIndex > 4 Then
                                RaiseEvent RangeSelectionChanged(mMath.ABCHex(CurrRange.ColumnIndex) & (CurrRange.RowIndex + 1), get_DataRow(CurrRange.RowIndex), CurrRange.ColumnIndex)
                            End If
                        ElseIf RowCount > 0 AndAlso CurrRange.RowIndex > 4 Then
                            RaiseEvent RangeSelectionChanged(CurrRange.RowCount & "R x " & CurrRange.ColumnCount & "C", get_DataRow(CurrRange.RowIndex), CurrRange.ColumnIndex)
                        End If
                    End If

                    ' The highlight is redrawn only when the range actually changed, not on every
                    ' pixel of movement.
                    If Not RangeSelected Is Nothing AndAlso _
    ((CurrRange.RowIndex <> RangeSelected.RowIndex) Or _
    (CurrRange.RowCount <> RangeSelected.RowCount) Or _
    (CurrRange.ColumnIndex <> RangeSelected.ColumnIndex) Or _
    (CurrRange.ColumnCount <> RangeSelected.ColumnCount)) Then
                        ' When the new range starts on a data row above StartRow, it is assigned
                        ' without the erase-and-draw step; the refresh below repaints either way.
                        If CurrRange.RowIndex > 4 And CurrRange.RowIndex < StartRow Then
                            RangeSelected = CurrRange
                        Else
                            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False)
                            RangeSelected = CurrRange
                            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True)
                        End If

                        Pic_Main.Refresh()
                    End If
                End If
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridPTVT.Pic_Main_MouseMove", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Ends a column resize. The new width is the old width plus the horizontal drag distance, with
    ''' a minimum of 10. Example: width 80, pressed at X 300 and released at 340, gives 120;
    ''' released at 220 gives 0, which is raised to 10. Resize mode is cleared only on this path.
    ''' </summary>
    Private Sub Pic_Main_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseUp
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                If MouseMode = "Resize Column" Then
                    Dim w As Integer = Me(MouseDownColumn) + e.X - MouseDownPoint.X
                    If w <= 10 Then w = 10
                    ColWidths(MouseDownColumn) = w
                    InitHeaderRanges()
                    SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
                    Draw()
                    MouseMode = ""
                End If
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHVL.Pic_Main_MouseUp", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' This and the following toggles each store the check state in a display flag and redraw, once
    ''' start-up has succeeded.
    ''' </summary>
    Private Sub chk_HienVL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienVL.CheckedChanged
        If AppMain.StartUpOK = False Then Return
        Try
            HienVL = chk_HienVL.Checked
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridPTVT.chk_HienVL_CheckedChanged", "", Nothing)
        End Try
    End Sub

    Private Sub chk_HienNC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienNC.CheckedChanged
        If AppMain.StartUpOK = False Then Return
        Try
            HienNC = chk_HienNC.Checked
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridPTVT.chk_HienNC_CheckedChanged", "", Nothing)
        End Try
    End Sub

    Private Sub chk_HienMay_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienMay.CheckedChanged
        If AppMain.StartUpOK = False Then Return
        Try
            HienMay = chk_HienMay.Checked
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridPTVT.chk_HienMay_CheckedChanged", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors chk_HienCotHeSo onto chk_HienKLHS; when the value changes, that box's own handler
    ''' recomputes the column layout.
    ''' </summary>
    Private Sub chk_AnCotHeSo_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        chk_HienKLHS.Checked = chk_HienCotHeSo.Checked
    End Sub

    Private Sub chk_HienTenNhomVT_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienTenNhomVT.CheckedChanged
        If AppMain.StartUpOK = False Then Return
        Try
            HienTenNhomVatTu = chk_HienTenNhomVT.Checked
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridPTVT.chk_HienTenNhomVT_CheckedChanged", "", Nothing)
        End Try
    End Sub

    Private Sub chk_HienMSVT_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienMSVT.CheckedChanged
        If AppMain.StartUpOK = False Then Return
        Try
            HienMSVT = chk_HienMSVT.Checked
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridPTVT.chk_HienMSVT_CheckedChanged", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Draws the top and left border lines of the bottom panel, with the top line stopping where
    ''' the horizontal scroll bar begins; nothing is drawn before loading finishes.
    ''' </summary>
    Private Sub pn_Bottom_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pn_Bottom.Paint
        If MeLoadOK Then
            Using borderPen As New Pen(Color.FromArgb(172, 168, 153))
                e.Graphics.DrawLine(borderPen, 0, 0, HScrollBar1.Left, 0)
                e.Graphics.DrawLine(borderPen, 0, 0, 0, pn_Bottom.Height - 1)
            End Using
        End If
    End Sub
End Class
