Partial Class GridBGCM
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GridBGCM))
        Me.pn_Right = New System.Windows.Forms.Panel
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar
        Me.txt_Focus = New System.Windows.Forms.TextBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ucs_LuongNCs = New RenreDex.uComboSelect
        Me.ucs_DMHaoPhi = New RenreDex.uComboSelect
        Me.Pic_Main = New System.Windows.Forms.PictureBox
        Me.CMS_Grid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnu_NCThem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_NCXoa = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.mnu_NLThem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_NLXoa = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.mnu_TuDongNoiSuyNguyenGiaGoc = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_TuDongNoiSuyGiaGocNC = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_TinhGiaGocNCLaiMay = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_CachTinhGiaHTTL = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.mnu_LoadGiaNL = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_SaveGiaNL = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_TDNL = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_SuaThongSoBinhOnGia = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.mnu_ReportErr = New System.Windows.Forms.ToolStripMenuItem
        Me.TT_Comment = New System.Windows.Forms.ToolTip(Me.components)
        Me.pn_Bottom = New System.Windows.Forms.Panel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.chk_HienMSVT = New System.Windows.Forms.CheckBox
        Me.pn_Split_CheckBar = New System.Windows.Forms.Panel
        Me.Button1 = New System.Windows.Forms.Button
        Me.chk_CoTinhBGNL = New System.Windows.Forms.CheckBox
        Me.chk_CoTinhBGThoLai = New System.Windows.Forms.CheckBox
        Me.chk_CoTinhBuNguyenGia = New System.Windows.Forms.CheckBox
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar
        Me.mnu_GiaNCFromZendariaCloud = New System.Windows.Forms.ToolStripMenuItem
        Me.pn_Right.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CMS_Grid.SuspendLayout()
        Me.pn_Bottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'pn_Right
        '
        Me.pn_Right.Controls.Add(Me.VScrollBar1)
        Me.pn_Right.Dock = System.Windows.Forms.DockStyle.Right
        Me.pn_Right.Location = New System.Drawing.Point(1150, 0)
        Me.pn_Right.Margin = New System.Windows.Forms.Padding(4)
        Me.pn_Right.Name = "pn_Right"
        Me.pn_Right.Size = New System.Drawing.Size(23, 497)
        Me.pn_Right.TabIndex = 20
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.VScrollBar1.LargeChange = 1
        Me.VScrollBar1.Location = New System.Drawing.Point(6, 0)
        Me.VScrollBar1.Maximum = 10
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(17, 497)
        Me.VScrollBar1.TabIndex = 0
        '
        'txt_Focus
        '
        Me.txt_Focus.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_Focus.Location = New System.Drawing.Point(35, 22)
        Me.txt_Focus.Margin = New System.Windows.Forms.Padding(4)
        Me.txt_Focus.Name = "txt_Focus"
        Me.txt_Focus.Size = New System.Drawing.Size(104, 29)
        Me.txt_Focus.TabIndex = 7
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ucs_LuongNCs)
        Me.Panel1.Controls.Add(Me.ucs_DMHaoPhi)
        Me.Panel1.Controls.Add(Me.txt_Focus)
        Me.Panel1.Controls.Add(Me.Pic_Main)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1150, 497)
        Me.Panel1.TabIndex = 22
        '
        'ucs_LuongNCs
        '
        Me.ucs_LuongNCs.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ucs_LuongNCs.BackgroundImage = CType(resources.GetObject("ucs_LuongNCs.BackgroundImage"), System.Drawing.Image)
        Me.ucs_LuongNCs.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ucs_LuongNCs.Label = "Lương thợ lái tính theo:"
        Me.ucs_LuongNCs.Location = New System.Drawing.Point(35, 305)
        Me.ucs_LuongNCs.Margin = New System.Windows.Forms.Padding(5)
        Me.ucs_LuongNCs.Name = "ucs_LuongNCs"
        Me.ucs_LuongNCs.SelectedIndex = -1
        Me.ucs_LuongNCs.Size = New System.Drawing.Size(453, 28)
        Me.ucs_LuongNCs.TabIndex = 9
        '
        'ucs_DMHaoPhi
        '
        Me.ucs_DMHaoPhi.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ucs_DMHaoPhi.BackgroundImage = CType(resources.GetObject("ucs_DMHaoPhi.BackgroundImage"), System.Drawing.Image)
        Me.ucs_DMHaoPhi.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ucs_DMHaoPhi.Label = "Định mức hao phí theo:"
        Me.ucs_DMHaoPhi.Location = New System.Drawing.Point(35, 347)
        Me.ucs_DMHaoPhi.Margin = New System.Windows.Forms.Padding(5)
        Me.ucs_DMHaoPhi.Name = "ucs_DMHaoPhi"
        Me.ucs_DMHaoPhi.SelectedIndex = -1
        Me.ucs_DMHaoPhi.Size = New System.Drawing.Size(453, 28)
        Me.ucs_DMHaoPhi.TabIndex = 8
        '
        'Pic_Main
        '
        Me.Pic_Main.ContextMenuStrip = Me.CMS_Grid
        Me.Pic_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Pic_Main.Location = New System.Drawing.Point(0, 0)
        Me.Pic_Main.Margin = New System.Windows.Forms.Padding(4)
        Me.Pic_Main.Name = "Pic_Main"
        Me.Pic_Main.Size = New System.Drawing.Size(1150, 497)
        Me.Pic_Main.TabIndex = 5
        Me.Pic_Main.TabStop = False
        '
        'CMS_Grid
        '
        Me.CMS_Grid.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.CMS_Grid.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.CMS_Grid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_NCThem, Me.mnu_NCXoa, Me.ToolStripSeparator2, Me.mnu_NLThem, Me.mnu_NLXoa, Me.ToolStripSeparator1, Me.mnu_TuDongNoiSuyNguyenGiaGoc, Me.mnu_TuDongNoiSuyGiaGocNC, Me.mnu_TinhGiaGocNCLaiMay, Me.mnu_CachTinhGiaHTTL, Me.ToolStripSeparator5, Me.mnu_GiaNCFromZendariaCloud, Me.mnu_LoadGiaNL, Me.mnu_SaveGiaNL, Me.mnu_TDNL, Me.mnu_SuaThongSoBinhOnGia, Me.ToolStripSeparator4, Me.mnu_ReportErr})
        Me.CMS_Grid.Name = "CMS_Grid"
        Me.CMS_Grid.Size = New System.Drawing.Size(346, 420)
        '
        'mnu_NCThem
        '
        Me.mnu_NCThem.Image = My.Resources.Resources.Add
        Me.mnu_NCThem.Name = "mnu_NCThem"
        Me.mnu_NCThem.Size = New System.Drawing.Size(345, 26)
        Me.mnu_NCThem.Text = "Thêm nhân công lái máy"
        '
        'mnu_NCXoa
        '
        Me.mnu_NCXoa.Image = My.Resources.Resources.Remove
        Me.mnu_NCXoa.Name = "mnu_NCXoa"
        Me.mnu_NCXoa.Size = New System.Drawing.Size(345, 26)
        Me.mnu_NCXoa.Text = "Xóa nhân công lái máy"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(342, 6)
        '
        'mnu_NLThem
        '
        Me.mnu_NLThem.Image = My.Resources.Resources.Add
        Me.mnu_NLThem.Name = "mnu_NLThem"
        Me.mnu_NLThem.Size = New System.Drawing.Size(345, 26)
        Me.mnu_NLThem.Text = "Thêm nhiên liệu"
        '
        'mnu_NLXoa
        '
        Me.mnu_NLXoa.Image = My.Resources.Resources.Remove
        Me.mnu_NLXoa.Name = "mnu_NLXoa"
        Me.mnu_NLXoa.Size = New System.Drawing.Size(345, 26)
        Me.mnu_NLXoa.Text = "Xóa nhiên liệu"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(342, 6)
        '
        'mnu_TuDongNoiSuyNguyenGiaGoc
        '
        Me.mnu_TuDongNoiSuyNguyenGiaGoc.Checked = True
        Me.mnu_TuDongNoiSuyNguyenGiaGoc.CheckOnClick = True
        Me.mnu_TuDongNoiSuyNguyenGiaGoc.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnu_TuDongNoiSuyNguyenGiaGoc.Name = "mnu_TuDongNoiSuyNguyenGiaGoc"
        Me.mnu_TuDongNoiSuyNguyenGiaGoc.Size = New System.Drawing.Size(345, 26)
        Me.mnu_TuDongNoiSuyNguyenGiaGoc.Text = "Tự động nội suy nguyên giá gốc"
        '
        'mnu_TuDongNoiSuyGiaGocNC
        '
        Me.mnu_TuDongNoiSuyGiaGocNC.Checked = True
        Me.mnu_TuDongNoiSuyGiaGocNC.CheckOnClick = True
        Me.mnu_TuDongNoiSuyGiaGocNC.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnu_TuDongNoiSuyGiaGocNC.Name = "mnu_TuDongNoiSuyGiaGocNC"
        Me.mnu_TuDongNoiSuyGiaGocNC.Size = New System.Drawing.Size(345, 26)
        Me.mnu_TuDongNoiSuyGiaGocNC.Text = "Tự động nội suy giá gốc nhân công lái máy"
        '
        'mnu_TinhGiaGocNCLaiMay
        '
        Me.mnu_TinhGiaGocNCLaiMay.Name = "mnu_TinhGiaGocNCLaiMay"
        Me.mnu_TinhGiaGocNCLaiMay.Size = New System.Drawing.Size(345, 26)
        Me.mnu_TinhGiaGocNCLaiMay.Text = "Tính giá gốc nhân công lái máy"
        '
        'mnu_CachTinhGiaHTTL
        '
        Me.mnu_CachTinhGiaHTTL.Name = "mnu_CachTinhGiaHTTL"
        Me.mnu_CachTinhGiaHTTL.Size = New System.Drawing.Size(345, 26)
        Me.mnu_CachTinhGiaHTTL.Text = "Cách tính Giá HT thợ lái máy"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(342, 6)
        '
        'mnu_LoadGiaNL
        '
        Me.mnu_LoadGiaNL.Image = My.Resources.Resources.Open2
        Me.mnu_LoadGiaNL.Name = "mnu_LoadGiaNL"
        Me.mnu_LoadGiaNL.Size = New System.Drawing.Size(345, 26)
        Me.mnu_LoadGiaNL.Text = "Lắp Giá nhiên liệu từ file giá"
        '
        'mnu_SaveGiaNL
        '
        Me.mnu_SaveGiaNL.Image = My.Resources.Resources.Save
        Me.mnu_SaveGiaNL.Name = "mnu_SaveGiaNL"
        Me.mnu_SaveGiaNL.Size = New System.Drawing.Size(345, 26)
        Me.mnu_SaveGiaNL.Text = "Lưu Giá nhiên liệu ra file giá"
        '
        'mnu_TDNL
        '
        Me.mnu_TDNL.Image = CType(resources.GetObject("mnu_TDNL.Image"), System.Drawing.Image)
        Me.mnu_TDNL.Name = "mnu_TDNL"
        Me.mnu_TDNL.Size = New System.Drawing.Size(345, 26)
        Me.mnu_TDNL.Text = "Bảng giá nhiên liệu"
        '
        'mnu_SuaThongSoBinhOnGia
        '
        Me.mnu_SuaThongSoBinhOnGia.Name = "mnu_SuaThongSoBinhOnGia"
        Me.mnu_SuaThongSoBinhOnGia.Size = New System.Drawing.Size(345, 26)
        Me.mnu_SuaThongSoBinhOnGia.Text = "Sửa thông số bình ổn giá 'Diezel"""
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(342, 6)
        '
        'mnu_ReportErr
        '
        Me.mnu_ReportErr.Image = CType(resources.GetObject("mnu_ReportErr.Image"), System.Drawing.Image)
        Me.mnu_ReportErr.Name = "mnu_ReportErr"
        Me.mnu_ReportErr.Size = New System.Drawing.Size(345, 26)
        Me.mnu_ReportErr.Text = "Báo cáo sai định mức máy"
        '
        'TT_Comment
        '
        Me.TT_Comment.BackColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(220, Byte), Integer))
        '
        'pn_Bottom
        '
        Me.pn_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me.pn_Bottom.BackgroundImage = My.Resources.Resources.Grid_CheckBarH
        Me.pn_Bottom.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pn_Bottom.Controls.Add(Me.Panel2)
        Me.pn_Bottom.Controls.Add(Me.chk_HienMSVT)
        Me.pn_Bottom.Controls.Add(Me.pn_Split_CheckBar)
        Me.pn_Bottom.Controls.Add(Me.Button1)
        Me.pn_Bottom.Controls.Add(Me.chk_CoTinhBGNL)
        Me.pn_Bottom.Controls.Add(Me.chk_CoTinhBGThoLai)
        Me.pn_Bottom.Controls.Add(Me.chk_CoTinhBuNguyenGia)
        Me.pn_Bottom.Controls.Add(Me.HScrollBar1)
        Me.pn_Bottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pn_Bottom.Location = New System.Drawing.Point(0, 497)
        Me.pn_Bottom.Margin = New System.Windows.Forms.Padding(4)
        Me.pn_Bottom.Name = "pn_Bottom"
        Me.pn_Bottom.Padding = New System.Windows.Forms.Padding(0, 0, 23, 0)
        Me.pn_Bottom.Size = New System.Drawing.Size(1173, 21)
        Me.pn_Bottom.TabIndex = 21
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.Silver
        Me.Panel2.Location = New System.Drawing.Point(525, 0)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(199, 1)
        Me.Panel2.TabIndex = 14
        '
        'chk_HienMSVT
        '
        Me.chk_HienMSVT.AutoSize = True
        Me.chk_HienMSVT.Location = New System.Drawing.Point(721, 1)
        Me.chk_HienMSVT.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienMSVT.Name = "chk_HienMSVT"
        Me.chk_HienMSVT.Size = New System.Drawing.Size(140, 21)
        Me.chk_HienMSVT.TabIndex = 11
        Me.chk_HienMSVT.Text = "Hiển thị mã vật tư"
        Me.chk_HienMSVT.UseVisualStyleBackColor = True
        '
        'pn_Split_CheckBar
        '
        Me.pn_Split_CheckBar.BackgroundImage = My.Resources.Resources.Grid_CheckBarH
        Me.pn_Split_CheckBar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pn_Split_CheckBar.Location = New System.Drawing.Point(707, 0)
        Me.pn_Split_CheckBar.Margin = New System.Windows.Forms.Padding(4)
        Me.pn_Split_CheckBar.Name = "pn_Split_CheckBar"
        Me.pn_Split_CheckBar.Size = New System.Drawing.Size(9, 21)
        Me.pn_Split_CheckBar.TabIndex = 10
        '
        'Button1
        '
        Me.Button1.FlatAppearance.BorderSize = 0
        Me.Button1.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Silver
        Me.Button1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me.Button1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button1.Location = New System.Drawing.Point(537, -2)
        Me.Button1.Margin = New System.Windows.Forms.Padding(4)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(173, 26)
        Me.Button1.TabIndex = 13
        Me.Button1.Text = "      Bảng giá nhiên liệu"
        Me.Button1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button1.UseVisualStyleBackColor = True
        '
        'chk_CoTinhBGNL
        '
        Me.chk_CoTinhBGNL.AutoSize = True
        Me.chk_CoTinhBGNL.Checked = True
        Me.chk_CoTinhBGNL.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_CoTinhBGNL.Location = New System.Drawing.Point(351, 1)
        Me.chk_CoTinhBGNL.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_CoTinhBGNL.Name = "chk_CoTinhBGNL"
        Me.chk_CoTinhBGNL.Size = New System.Drawing.Size(182, 21)
        Me.chk_CoTinhBGNL.TabIndex = 9
        Me.chk_CoTinhBGNL.Text = "Có tính bù giá nhiên liệu"
        Me.chk_CoTinhBGNL.UseVisualStyleBackColor = True
        '
        'chk_CoTinhBGThoLai
        '
        Me.chk_CoTinhBGThoLai.AutoSize = True
        Me.chk_CoTinhBGThoLai.Checked = True
        Me.chk_CoTinhBGThoLai.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_CoTinhBGThoLai.Location = New System.Drawing.Point(188, 1)
        Me.chk_CoTinhBGThoLai.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_CoTinhBGThoLai.Name = "chk_CoTinhBGThoLai"
        Me.chk_CoTinhBGThoLai.Size = New System.Drawing.Size(159, 21)
        Me.chk_CoTinhBGThoLai.TabIndex = 8
        Me.chk_CoTinhBGThoLai.Text = "Có tính bù giá thợ lái"
        Me.chk_CoTinhBGThoLai.UseVisualStyleBackColor = True
        '
        'chk_CoTinhBuNguyenGia
        '
        Me.chk_CoTinhBuNguyenGia.AutoSize = True
        Me.chk_CoTinhBuNguyenGia.Location = New System.Drawing.Point(17, 1)
        Me.chk_CoTinhBuNguyenGia.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_CoTinhBuNguyenGia.Name = "chk_CoTinhBuNguyenGia"
        Me.chk_CoTinhBuNguyenGia.Size = New System.Drawing.Size(168, 21)
        Me.chk_CoTinhBuNguyenGia.TabIndex = 12
        Me.chk_CoTinhBuNguyenGia.Text = "Có tính bù nguyên giá"
        Me.chk_CoTinhBuNguyenGia.UseVisualStyleBackColor = True
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.HScrollBar1.Location = New System.Drawing.Point(883, 0)
        Me.HScrollBar1.Maximum = 30
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(267, 21)
        Me.HScrollBar1.TabIndex = 0
        '
        'mnu_GiaNCFromZendariaCloud
        '
        Me.mnu_GiaNCFromZendariaCloud.Image = My.Resources.Resources.inetcpl_4487_16
        Me.mnu_GiaNCFromZendariaCloud.Name = "mnu_GiaNCFromZendariaCloud"
        Me.mnu_GiaNCFromZendariaCloud.Size = New System.Drawing.Size(345, 26)
        Me.mnu_GiaNCFromZendariaCloud.Text = "Lắp giá nhân công từ cơ sở dữ liệu"
        '
        'GridBGCM
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pn_Right)
        Me.Controls.Add(Me.pn_Bottom)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "GridBGCM"
        Me.Size = New System.Drawing.Size(1173, 518)
        Me.pn_Right.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CMS_Grid.ResumeLayout(False)
        Me.pn_Bottom.ResumeLayout(False)
        Me.pn_Bottom.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pn_Right As System.Windows.Forms.Panel
    Public WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Public WithEvents txt_Focus As System.Windows.Forms.TextBox
    Friend WithEvents pn_Bottom As System.Windows.Forms.Panel
    Public WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Pic_Main As System.Windows.Forms.PictureBox
    Friend WithEvents chk_CoTinhBGThoLai As System.Windows.Forms.CheckBox
    Friend WithEvents chk_CoTinhBGNL As System.Windows.Forms.CheckBox
    Friend WithEvents CMS_Grid As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnu_NCThem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_NCXoa As System.Windows.Forms.ToolStripMenuItem
End Class
