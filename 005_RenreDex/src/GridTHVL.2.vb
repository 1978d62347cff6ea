' Handles the grid's show/hide-columns panel, its "Ẩn/ hiện cột" toggle picture, the context menu
' of preset tables and a column-edge hit test. Each column checkbox on the panel drives one
' column's visibility; changing one runs a rebuild: set visibility, store widths, pass the columns
' to SheetView, rebuild the header ranges, then redraw. A preset menu item clears the boxes, ticks
' its own set and stores its name under "THVL.TenMnuBangDangXem", while a manual box change stores
' an empty name instead. AppMain.StartUpOK is shared state: presets turn it off while ticking, so
' the box handlers skip their rebuild, then turn it back on and rebuild once.
Imports MiraLio
Imports MiraLio.EtaData
Imports BrameNix.Converts
Imports BrameNix.mEEr
Imports BrameNix.Helpers
Imports BrameNix.GridHelpers
Imports BrameNix.GridUC.Rick
Imports BrameNix
Imports CellStyles

Partial Public Class GridTHVL
    Inherits UserControl

#Region "      Mouse"
    ''' <summary>
    ''' Returns the column whose right edge lies under p, or -1 when p is below the header band or
    ''' inside the row header. The edge is found by adding Me(i) to a running total that starts at
    ''' RowHeaderWidth, for each column from StartColumn to ColIndex_MoreInfo. Example:
    ''' RowHeaderWidth 40 and Me(StartColumn) 80 give n = 120; for p.X = 118, |120 - 118| = 2 &lt;
    ''' 3, so StartColumn is returned.
    ''' </summary>
    Private Function MouseInColumnRight(ByVal p As Point) As Integer
        If p.Y > ColumnHeaderHeight Then Return -1
        If p.X < RowHeaderWidth Then Return -1
        Dim n As Integer = RowHeaderWidth
        For i As Integer = StartColumn To ColIndex_MoreInfo
            If i >= StartColumn Then
                n += Me(i)
                ' A point counts as on the edge only when it is within 2 pixels of the running
                ' total, since the test is strictly less than 3.
                If Math.Abs(n - p.X) < 3 Then
                    Return i
                End If
            End If
        Next
        Return -1
    End Function
#End Region

#Region "      Scroll column"
    ''' <summary>
    ''' Toggles the panel. Its position is fixed only just before it is shown, so a panel that is
    ''' already open is hidden where it stands.
    ''' </summary>
    Private Sub pic_AnHienCot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_AnHienCot.Click
        With pn_ShowHideColumns
            If Not .Visible Then
                ' With auto-hide on, the panel is pinned near the bottom-left of Pic_Main, with 4
                ' pixels of margin on the left and 3 at the bottom.
                If chk_AutoHideAHCot.Checked Then
                    .Left = 4
                    .Top = Pic_Main.Height - .Height - 3
                Else
                    ' Otherwise the panel keeps its last dragged place, pulled back inside the
                    ' parent. Example: parent width 500, panel width 200, Left 350 gives Right 550
                    ' > 500, so Left becomes 300.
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
        End With
    End Sub


    ''' <summary>
    ''' Hover look: repaints the toggle into a new bitmap of the picture box's current size, with a
    ''' fill, a white outer frame, an inner frame in the second colour, and the label text.
    ''' </summary>
    Private Sub pic_AnHienCot_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pic_AnHienCot.MouseEnter
        Try
            Dim w As Integer = pic_AnHienCot.Width
            Dim h As Integer = pic_AnHienCot.Height
            Dim bm As New Bitmap(w, h)
            Dim g As Graphics = Graphics.FromImage(bm)
            g.Clear(Color.FromArgb(193, 210, 238))
            g.DrawLine(System.Drawing.Pens.White, 1, 0, w - 2, 0)
            g.DrawLine(System.Drawing.Pens.White, 1, h - 1, w - 2, h - 1)
            g.DrawLine(System.Drawing.Pens.White, 0, 1, 0, h - 2)
            g.DrawLine(System.Drawing.Pens.White, w - 1, 1, w - 1, h - 2)

            Dim p As New Pen(Color.FromArgb(49, 106, 197))
            g.DrawLine(p, 2, 1, w - 3, 1)
            g.DrawLine(p, 2, h - 2, w - 3, h - 2)
            g.DrawLine(p, 1, 2, 1, h - 3)
            g.DrawLine(p, w - 2, 2, w - 2, h - 3)
            Using fnt As New Font("Tahoma", 7.5, FontStyle.Bold, GraphicsUnit.Point)
                g.DrawString("Ẩn/ hiện cột", fnt, Brushes.Black, 2, 2)
            End Using
            p.Dispose()
            p = Nothing
            g.Dispose()
            ' The new image is assigned before the old one is disposed, so the picture box never
            ' points at a disposed image.
            Dim oldImg As Image = pic_AnHienCot.Image
            pic_AnHienCot.Image = bm
            If oldImg IsNot Nothing Then oldImg.Dispose()
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.pic_AnHienCot_MouseEnter", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Leaving restores the plain look: the label text on the parent's back colour, so the toggle
    ''' blends in. The image is swapped and the old one disposed in the same order as on enter.
    ''' </summary>
    Private Sub pic_AnHienCot_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pic_AnHienCot.MouseLeave
        Try
            Dim w As Integer = pic_AnHienCot.Width
            Dim h As Integer = pic_AnHienCot.Height
            Dim bm As New Bitmap(w, h)
            Dim g As Graphics = Graphics.FromImage(bm)
            g.Clear(pic_AnHienCot.Parent.BackColor)
            Using fnt As New Font("Tahoma", 7.5, FontStyle.Bold, GraphicsUnit.Point)
                g.DrawString("Ẩn/ hiện cột", fnt, Brushes.Black, 2, 2)
            End Using
            g.Dispose()
            Dim oldImg As Image = pic_AnHienCot.Image
            pic_AnHienCot.Image = bm
            If oldImg IsNot Nothing Then oldImg.Dispose()
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.pic_AnHienCot_MouseLeave", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Draws a one-pixel gray border. Width - 1 and Height - 1 keep the right and bottom lines
    ''' inside the client area.
    ''' </summary>
    Private Sub pn_ShowHideColumns_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pn_ShowHideColumns.Paint
        e.Graphics.DrawRectangle(Pens.Gray, New Rectangle(0, 0, pn_ShowHideColumns.Width - 1, pn_ShowHideColumns.Height - 1))
    End Sub

    ''' <summary>
    ''' Copies each column checkbox into its column's visibility, then stores ColWidths as a
    ''' comma-joined string under "ColWidths" in the current GridData_THVL and calls ColWidths_Save.
    ''' It must run before SheetView.SetColumns in the handlers below, because SetColumns is given
    ''' Columns.Cols with the new visibility.
    ''' </summary>
    Private Sub GetColWidthsFromChks()
        Try
            Columns.Cols(ColIndex_KLTC).Visible = chk_HienKLTC.Checked
            Columns.Cols(ColIndex_KLDM).Visible = chk_HienKLDM.Checked
            Columns.Cols(ColIndex_KLHS).Visible = chk_HienKLHS.Checked
            Columns.Cols(ColIndex_KLVT).Visible = chk_HienKLVT.Checked

            ' These two columns are set through Columns.ColVisible, not through Cols(...).Visible
            ' like the rest.
            Columns.ColVisible(ColIndex_GiaGoc) = chk_HienGG_GiaGoc.Checked
            Columns.ColVisible(ColIndex_TTGiaGoc) = chk_HienGG_TT.Checked

            Columns.Cols(ColIndex_GiaTB).Visible = chk_HienGTB_GiaTB.Checked
            Columns.Cols(ColIndex_TTGiaTB).Visible = chk_HienGTB_TT.Checked
            Columns.Cols(ColIndex_CLGiaTB).Visible = chk_HienCLGTB_CL.Checked
            Columns.Cols(ColIndex_TTCLGiaTB).Visible = chk_HienCLGTB_TT.Checked

            Columns.Cols(ColIndex_HSGiaTB).Visible = chk_HienGTBxHS_HS.Checked
            Columns.Cols(ColIndex_GiaTBxHS).Visible = chk_HienGTBxHS_Gia.Checked
            Columns.Cols(ColIndex_TTGiaTBxHS).Visible = chk_HienGTBxHS_TT.Checked
            Columns.Cols(ColIndex_CLGiaTBxHS).Visible = chk_HienCLGTBxHS_CL.Checked
            Columns.Cols(ColIndex_TTCLGiaTBxHS).Visible = chk_HienCLGTBxHS_TT.Checked

            Columns.Cols(ColIndex_CuocVC).Visible = chk_HienCuocVC_Cuoc.Checked
            Columns.Cols(ColIndex_TTCuocVC).Visible = chk_HienCuocVC_TT.Checked
            Columns.Cols(ColIndex_GiaHT).Visible = chk_HienGHT_GiaHT.Checked
            Columns.Cols(ColIndex_TTGiaHT).Visible = chk_HienGHT_TT.Checked

            Columns.Cols(ColIndex_CLGiaHT).Visible = chk_HienCLGHT_CL.Checked
            Columns.Cols(ColIndex_TTCLGiaHT).Visible = chk_HienCLGHT_TT.Checked

            ' The StringHash is read, changed and then assigned back through the same
            ' GridData_THVL(False) property.
            Dim sh As StringHash
            sh = AppMain.CurentHM.GridData_THVL(False)
            sh.Item("ColWidths", "", True) = ArrayInt2Str(ColWidths, ",")
            AppMain.CurentHM.GridData_THVL(False) = sh
            ColWidths_Save()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.GetColWidthsFromChks", "", Nothing)
        End Try
    End Sub

    Private Sub chk_AutoChangeColumnHeader_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_AutoChangeColumnHeader.CheckedChanged
        ' During startup, and while a preset menu item is applying its set, StartUpOK is False, so
        ' checkbox changes made from code do not overwrite AutoChangeColumnHeader.
        If AppMain.StartUpOK Then
            AutoChangeColumnHeader = chk_AutoChangeColumnHeader.Checked
        End If
    End Sub

    Private Sub Label2_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label2.MouseDown
        ' Keeps the mouse-down point inside Label2; Label2_MouseMove uses it as the offset so the
        ' panel moves by how far the mouse has travelled.
        AnHienCot_MD = e.Location
    End Sub
    Private Sub Label2_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label2.MouseMove
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                ' The new top-left is the panel's position plus the mouse's movement since the
                ' press.
                Dim y As Integer = pn_ShowHideColumns.Top + e.Y - AnHienCot_MD.Y
                Dim x As Integer = pn_ShowHideColumns.Left + e.X - AnHienCot_MD.X
                ' Clamps the panel so its top is never above 0 and at least 30 pixels of it stay
                ' visible on the left. The top-left also stays 20 pixels inside the parent's
                ' bottom and right edges. Example: width 200 and x = -190 give x + 200 = 10 < 30,
                ' so x becomes -170.
                If y < 0 Then
                    y = 0
                ElseIf y > pn_ShowHideColumns.Parent.Height - 20 Then 'cho chuột tác động nút khác
                    y = pn_ShowHideColumns.Parent.Height - 20
                End If
                If x + pn_ShowHideColumns.Width < 30 Then
                    x = 30 - pn_ShowHideColumns.Width
                ElseIf x > pn_ShowHideColumns.Parent.Width - 20 Then 'cho chuột tác động nút khác
                    x = pn_ShowHideColumns.Parent.Width - 20
                End If
                pn_ShowHideColumns.Location = New Point(x, y)
                ' Refreshes Pic_Main so the area the panel just uncovered is repainted.
                Pic_Main.Refresh()
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridPTVT.Label2_MouseMove", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuild for the four KL checkboxes. Clearing TenMnuBangDangXem records that the layout no
    ''' longer matches any preset. The order matters: visibility, then SetColumns, then header
    ''' ranges built on those columns, then Draw.
    ''' </summary>
    Private Sub chkKLs_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienKLVT.CheckedChanged, chk_HienKLHS.CheckedChanged, chk_HienKLTC.CheckedChanged, chk_HienKLDM.CheckedChanged
        If AppMain.StartUpOK Then
            TenMnuBangDangXem = ""
            GetColWidthsFromChks()
            SheetView.SetColumns(Columns.Cols, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        End If
    End Sub

    ''' <summary>
    ''' The same rebuild for every column checkbox, followed by one more ColWidths_Save. It is
    ''' skipped while StartUpOK is False, which lets a preset tick many boxes without rebuilding
    ''' after each one.
    ''' </summary>
    Private Sub chks_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienGHT_GiaHT.CheckedChanged, chk_HienGHT_TT.CheckedChanged, chk_HienCLGHT_CL.CheckedChanged, chk_HienCLGHT_TT.CheckedChanged,
        chk_HienKLTC.CheckedChanged, chk_HienKLDM.CheckedChanged, chk_HienKLHS.CheckedChanged, chk_HienKLVT.CheckedChanged,
        chk_HienGG_GiaGoc.CheckedChanged, chk_HienGG_TT.CheckedChanged, chk_HienGTB_GiaTB.CheckedChanged, chk_HienGTB_TT.CheckedChanged, chk_HienCLGTB_CL.CheckedChanged, chk_HienCLGTB_TT.CheckedChanged, chk_HienCuocVC_Cuoc.CheckedChanged, chk_HienCuocVC_TT.CheckedChanged
        If AppMain.StartUpOK Then
            TenMnuBangDangXem = ""
            GetColWidthsFromChks()
            SheetView.SetColumns(Columns.Cols, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
            ColWidths_Save()
        End If
    End Sub

#End Region

#Region "      Selection changed"
    ''' <summary>
    ''' Raises RangeSelectionChanged with a size text, the data row at the range's first row, and
    ''' the range itself. Example: 3 rows by 2 columns give "3R x 2C". With no range selected, no
    ''' event is raised.
    ''' </summary>
    Private Sub DoRangeSelectionChanged()
        Try
            If RangeSelected Is Nothing Then Exit Sub
            RaiseEvent RangeSelectionChanged(RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C", Me.DataRow(RangeSelected.RowIndex), RangeSelected)
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.DoRangeSelectionChanged", "", Nothing)
        End Try
    End Sub
#End Region

#Region "THI CÔNG"

    ''' <summary>
    ''' Turns the detail view on or off. The three sub-options (STT, MS, DV) can be ticked only
    ''' while detail is shown. Unlike the column boxes this handler is not gated by StartUpOK, so it
    ''' redraws even while a preset is applying its set.
    ''' </summary>
    Private Sub chk_HienCV_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienCV.CheckedChanged
        Try
            HienChiTietKL = chk_HienCV.Checked
            chk_HienSTTCV.Enabled = HienChiTietKL
            chk_HienMSCV.Enabled = HienChiTietKL
            chk_HienDVCV.Enabled = HienChiTietKL
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.chk_HienCV_CheckedChanged", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Each of these handlers copies one checkbox into its display flag and redraws. No column
    ''' rebuild is needed because none of them changes column visibility.
    ''' </summary>
    Private Sub chk_HienMSCV_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienMSCV.CheckedChanged
        Try
            HienMSCV = chk_HienMSCV.Checked
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.chk_HienMSCV_CheckedChanged", "", Nothing)
        End Try
    End Sub

    Private Sub chk_HienSTTCV_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienSTTCV.CheckedChanged
        Try
            HienSTTCV = chk_HienSTTCV.Checked
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.chk_HienSTTCV_CheckedChanged", "", Nothing)
        End Try
    End Sub

    Private Sub chk_HienDVCV_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienDVCV.CheckedChanged
        Try
            HienDVCV = chk_HienDVCV.Checked
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.chk_HienDVCV_CheckedChanged", "", Nothing)
        End Try
    End Sub
#End Region

#Region "SCROLL"
    Private Sub HScrollBar1_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles HScrollBar1.Scroll

    End Sub
#End Region

#Region "CMS Menu"

    ''' <summary>
    ''' Name of the preset table being shown, kept in the current HM's properties. An empty stored
    ''' value means a manual layout.
    ''' </summary>
    Friend Property TenMnuBangDangXem() As String
        Get
            ' With no current HM there is nothing to read, so the default "mnu_BangCLGiaHT" is
            ' returned.
            If AppMain.CurentHM Is Nothing Then Return "mnu_BangCLGiaHT"

            Dim sT As String
            sT = ToStr(AppMain.CurentHM.getProperties().Item("THVL.TenMnuBangDangXem", "", True), "")
            ' With nothing stored, the default follows AppMain.AutoPhuongPhapTinhDuToan(): "BuGia"
            ' gives "mnu_BangCLGiaHT" and "TrucTiep" gives "mnu_BangGiaHT". Any other result
            ' leaves sT empty, and the next line falls back to "mnu_BangCLGiaHT".
            If sT = "" Then
                'chưa có, chọn mặc định
                Dim sPP As String = AppMain.AutoPhuongPhapTinhDuToan()
                Select Case sPP
                    Case "BuGia"
                        sT = "mnu_BangCLGiaHT"
                    Case "TrucTiep"
                        sT = "mnu_BangGiaHT"
                End Select
            End If
            If sT = "" Then sT = "mnu_BangCLGiaHT"
            Return sT
        End Get

        Set(ByVal value As String)
            'value = "" thì ghi
            If AppMain.CurentHM Is Nothing Then Exit Property
            ' Writing "" is how a manual checkbox change marks the layout as custom. The write is
            ' skipped when there is no current HM.
            AppMain.CurentHM.getProperties().Item("THVL.TenMnuBangDangXem", "", True) = value
        End Set
    End Property
    ''' <summary>
    ''' Before the menu appears, its items are synced with the panel checkboxes and flags, so the
    ''' menu and the panel always show the same state.
    ''' </summary>
    Private Sub CMS_Grid_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CMS_Grid.Opening
        Try
            mnu_HienKLChiTiet.Checked = chk_HienCV.Checked
            mnu_HienSTTCV.Enabled = chk_HienSTTCV.Enabled
            mnu_HienSTTCV.Checked = chk_HienSTTCV.Checked
            mnu_HienMSCV.Enabled = chk_HienMSCV.Enabled
            mnu_HienMSCV.Checked = chk_HienMSCV.Checked
            mnu_HienDVCV.Enabled = chk_HienDVCV.Enabled
            mnu_HienDVCV.Checked = chk_HienDVCV.Checked

            mnu_TachVLChinhPhu.Checked = TachVLChinhPhu

            ' The lock flag is raised only while Checked is set from code, so code that checks the
            ' flag can tell this sync apart from a user click.
            Lock_mnu_ChiHienVTCoCL_Click = True
            mnu_ChiHienVTCoCL.Checked = ChiHienVTCoCL
            Lock_mnu_ChiHienVTCoCL_Click = False

            ' The raw stored value is read here, not TenMnuBangDangXem, so the getter's defaults
            ' are not applied. Each item whose name starts with "mnu_Bang" is checked only if its
            ' name equals the stored value.
            Dim tenBang As String = ToStr(AppMain.CurentHM.getProperties().Item("THVL.TenMnuBangDangXem", "", True), "")
            For i As Integer = 0 To CMS_Grid.Items.Count - 1
                If CMS_Grid.Items(i).Name.StartsWith("mnu_Bang") Then
                    TryCast(CMS_Grid.Items(i), System.Windows.Forms.ToolStripMenuItem).Checked = CMS_Grid.Items(i).Name = tenBang
                End If
            Next
            ' An empty stored name marks the layout as custom, shown by checking mnu_BangKhac.
            If tenBang = "" Then
                mnu_BangKhac.Checked = True
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.CMS_Grid_Opening", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Each of these menu handlers copies the menu state into its checkbox, whose own handler
    ''' applies it, and then marks the layout as custom.
    ''' </summary>
    Private Sub mnu_HienKLChiTiet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        chk_HienCV.Checked = mnu_HienKLChiTiet.Checked
        TenMnuBangDangXem = ""
    End Sub

    Private Sub mnu_HienSTTCV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        chk_HienSTTCV.Checked = mnu_HienSTTCV.Checked
        TenMnuBangDangXem = ""
    End Sub

    Private Sub mnu_HienMSCV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        chk_HienMSCV.Checked = mnu_HienMSCV.Checked
        TenMnuBangDangXem = ""
    End Sub

    Private Sub mnu_HienDVCV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        chk_HienDVCV.Checked = mnu_HienDVCV.Checked
        TenMnuBangDangXem = ""
    End Sub

    ''' <summary>
    ''' Opens or closes the column panel through its click handler; that handler does not use sender
    ''' or e, so Nothing is passed for both.
    ''' </summary>
    Private Sub mnu_TuyChonAnHienCot2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        pic_AnHienCot_Click(Nothing, Nothing)
        txt_TieuDeBang = "BẢNG TỔNG HỢP VẬT LIỆU"
    End Sub

    ''' <summary>
    ''' Preset pattern shared by the mnu_Bang handlers: StartUpOK is turned off so the ticks below
    ''' do not each rebuild, uncheckAll clears the boxes, and the preset's boxes are ticked. The
    ''' name and title are then stored, StartUpOK is turned back on, and one rebuild runs. Finally
    ''' turns StartUpOK on again even when a step throws, so the checkbox handlers are not left
    ''' disabled.
    ''' </summary>
    Private Sub mnu_BangKLVTChiTiet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_BangKLVTChiTiet.Click
        Try
            AppMain.StartUpOK = False
            uncheckAll()
            chk_HienKLTC.Checked = True
            chk_HienKLDM.Checked = True
            chk_HienKLHS.Checked = True
            chk_HienKLVT.Checked = True
            ' Setting chk_HienCV runs its ungated handler, which redraws at once.
            chk_HienCV.Checked = True

            TenMnuBangDangXem = "mnu_BangKLVTChiTiet"
            txt_TieuDeBang = "BẢNG KHỐI LƯỢNG VẬT LIỆU CHI TIẾT"
            AppMain.StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(Columns.Cols, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.mnu_BangKLVTChiTiet_Click", "", Nothing)
        Finally
            AppMain.StartUpOK = True
        End Try
    End Sub

    ''' <summary>
    ''' Quantity-only preset: only the KLVT column is ticked.
    ''' </summary>
    Private Sub mnu_BangKLVT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            AppMain.StartUpOK = False
            uncheckAll()
            chk_HienKLVT.Checked = True

            TenMnuBangDangXem = "mnu_BangKLVT"
            txt_TieuDeBang = "BẢNG KHỐI LƯỢNG VẬT LIỆU"
            AppMain.StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(Columns.Cols, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.mnu_BangKLVT_Click", "", Nothing)
        Finally
            AppMain.StartUpOK = True
        End Try
    End Sub


    ''' <summary>
    ''' Original-price preset: quantity plus the GiaGoc price and amount columns.
    ''' </summary>
    Private Sub mnu_BangGiaGoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_BangGiaGoc.Click
        Try
            AppMain.StartUpOK = False
            uncheckAll()
            chk_HienKLVT.Checked = True
            chk_HienGG_GiaGoc.Checked = True
            chk_HienGG_TT.Checked = True

            TenMnuBangDangXem = "mnu_BangGiaGoc"
            txt_TieuDeBang = "BẢNG TỔNG HỢP VẬT LIỆU THEO GIÁ GỐC"
            AppMain.StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(Columns.Cols, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.mnu_BangGiaGoc_Click", "", Nothing)
        Finally
            AppMain.StartUpOK = True
        End Try
    End Sub

    ''' <summary>
    ''' Announced-price preset: quantity plus the GiaTB price and amount columns.
    ''' </summary>
    Private Sub mnu_BangGiaTB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_BangGiaTB.Click
        Try
            AppMain.StartUpOK = False
            uncheckAll()
            chk_HienKLVT.Checked = True
            chk_HienGTB_GiaTB.Checked = True
            chk_HienGTB_TT.Checked = True

            TenMnuBangDangXem = "mnu_BangGiaTB"
            txt_TieuDeBang = "BẢNG TỔNG HỢP VẬT LIỆU THEO GIÁ THÔNG BÁO"
            AppMain.StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(Columns.Cols, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.mnu_BangGiaTB_Click", "", Nothing)
        Finally
            AppMain.StartUpOK = True
        End Try
    End Sub
    ''' <summary>
    ''' Coefficient preset: quantity, the GiaTB price, and the HS, GiaTBxHS and amount columns.
    ''' </summary>
    Private Sub mnu_BangGiaTBxHS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            AppMain.StartUpOK = False
            uncheckAll()
            chk_HienKLVT.Checked = True
            chk_HienGTB_GiaTB.Checked = True
            chk_HienGTBxHS_HS.Checked = True
            chk_HienGTBxHS_Gia.Checked = True
            chk_HienGTBxHS_TT.Checked = True

            TenMnuBangDangXem = "mnu_BangGiaTBxHS"
            txt_TieuDeBang = "BẢNG TỔNG HỢP VẬT LIỆU THEO GIÁ THÔNG BÁO X HỆ SỐ"
            AppMain.StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(Columns.Cols, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.mnu_BangGiaTB_Click", "", Nothing)
        Finally
            AppMain.StartUpOK = True
        End Try
    End Sub

    ''' <summary>
    ''' Price-difference preset. It shows GiaGoc, then picks between the plain GiaTB difference
    ''' columns and the xHS ones, based on the data.
    ''' </summary>
    Private Sub mnu_BangCLGiaTB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            AppMain.StartUpOK = False
            uncheckAll()
            chk_HienKLVT.Checked = True
            chk_HienGG_GiaGoc.Checked = True

            'dùng cách thức của giaht
            'Check xem có gì khác giá thông báo X HS ko
            Dim rsTemps As DataRow() = _Data.Select("(HSGiaTB<>1) AND (MSVT<>'ZV999') AND (MSVT<>'SUMVT') AND (TLRowIndex=-1)")
            Dim f As Boolean = False
            ' f stays False when Select returns nothing, and the plain GiaTB difference columns
            ' are used.
            If Not rsTemps Is Nothing Then f = rsTemps.Length > 0
            If Not f Then
                chk_HienGTB_GiaTB.Checked = True
                chk_HienCLGTB_CL.Checked = True
                chk_HienCLGTB_TT.Checked = True
            Else
                chk_HienGTBxHS_Gia.Checked = True
                chk_HienCLGTBxHS_CL.Checked = True
                chk_HienCLGTBxHS_TT.Checked = True
            End If

            TenMnuBangDangXem = "mnu_BangCLGiaTB"
            txt_TieuDeBang = "BẢNG TỔNG HỢP VẬT LIỆU VÀ CHÊNH LỆCH GIÁ"
            AppMain.StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(Columns.Cols, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.mnu_BangCLGiaTB_Click", "", Nothing)
        Finally
            AppMain.StartUpOK = True
        End Try
    End Sub

    ''' <summary>
    ''' Transport-cost preset: quantity plus the CuocVC cost and amount columns.
    ''' </summary>
    Private Sub mnu_BangCuocVC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            AppMain.StartUpOK = False
            uncheckAll()
            chk_HienKLVT.Checked = True
            chk_HienCuocVC_Cuoc.Checked = True
            chk_HienCuocVC_TT.Checked = True

            TenMnuBangDangXem = "mnu_BangCuocVC"
            txt_TieuDeBang = "BẢNG TỔNG HỢP VẬT LIỆU VÀ CƯỚC VẬN CHUYỂN"
            AppMain.StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(Columns.Cols, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.mnu_BangCuocVC_Click", "", Nothing)
        Finally
            AppMain.StartUpOK = True
        End Try
    End Sub


    ''' <summary>
    ''' Site-price preset: quantity plus the GiaHT price and amount columns.
    ''' </summary>
    Private Sub mnu_BangGiaHT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            AppMain.StartUpOK = False
            uncheckAll()
            chk_HienKLVT.Checked = True
            chk_HienGHT_GiaHT.Checked = True
            chk_HienGHT_TT.Checked = True

            TenMnuBangDangXem = "mnu_BangGiaHT"
            txt_TieuDeBang = "BẢNG TỔNG HỢP VẬT LIỆU THEO GIÁ HIỆN TRƯỜNG"
            AppMain.StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(Columns.Cols, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.mnu_BangGiaHT_Click", "", Nothing)
        Finally
            AppMain.StartUpOK = True
        End Try
    End Sub
    ''' <summary>
    ''' Detailed site-price preset. GiaTB, CuocVC and GiaHT with its amount are always shown. The HS
    ''' and GiaTBxHS columns are added only when some row's HSGiaTB is not 1, using the same row
    ''' filter as mnu_BangCLGiaTB_Click.
    ''' </summary>
    Private Sub mnu_BangGiaHTChiTiet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            AppMain.StartUpOK = False
            uncheckAll()
            chk_HienKLVT.Checked = True

            Dim rsTemps As DataRow() = _Data.Select("(HSGiaTB<>1) AND (MSVT<>'ZV999') AND (MSVT<>'SUMVT') AND (TLRowIndex=-1)")
            Dim f As Boolean = False
            If Not rsTemps Is Nothing Then f = rsTemps.Length > 0
            If f Then
                chk_HienGTBxHS_HS.Checked = True
                chk_HienGTBxHS_Gia.Checked = True
            End If
            chk_HienGTB_GiaTB.Checked = True
            chk_HienCuocVC_Cuoc.Checked = True
            chk_HienGHT_GiaHT.Checked = True
            chk_HienGHT_TT.Checked = True

            TenMnuBangDangXem = "mnu_BangGiaHTChiTiet"
            txt_TieuDeBang = "BẢNG TỔNG HỢP VẬT LIỆU THEO GIÁ HIỆN TRƯỜNG"
            AppMain.StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(Columns.Cols, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.mnu_BangGiaHT_Click", "", Nothing)
        Finally
            AppMain.StartUpOK = True
        End Try
    End Sub


    ''' <summary>
    ''' Site-price difference preset: quantity, GiaGoc, GiaHT and the CLGiaHT difference and amount
    ''' columns. Its name is also the getter's fallback for TenMnuBangDangXem.
    ''' </summary>
    Private Sub mnu_BangCLGiaHT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            AppMain.StartUpOK = False
            uncheckAll()
            chk_HienKLVT.Checked = True
            chk_HienGG_GiaGoc.Checked = True
            chk_HienGHT_GiaHT.Checked = True
            chk_HienCLGHT_CL.Checked = True
            chk_HienCLGHT_TT.Checked = True

            TenMnuBangDangXem = "mnu_BangCLGiaHT"
            txt_TieuDeBang = "BẢNG TỔNG HỢP VẬT LIỆU VÀ CHÊNH LỆCH GIÁ"
            AppMain.StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(Columns.Cols, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.mnu_BangCLGiaHT_Click", "", Nothing)
        Finally
            AppMain.StartUpOK = True
        End Try
    End Sub
#End Region

End Class
