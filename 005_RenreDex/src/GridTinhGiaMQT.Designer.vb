Partial Public Class GridTinhGiaMQT
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GridTinhGiaMQT))
        Me.txt_Focus = New System.Windows.Forms.TextBox()
        Me.pn_Right = New System.Windows.Forms.Panel()
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar()
        Me.CMS_Grid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnu_NCThem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_NCXoa = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_NLThem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_NLXoa = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_CopyDMMay = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_PasteDMMay = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_CachTinhGiaHTTL = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_GiaMFromEtaCloud = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_GiaNCFromEtaCloud = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_LoadGiaNL = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_TDNL = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_SP = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_ReportErr = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ucs_LuongNCs = New RenreDex.uComboSelect()
        Me.ucs_DMHaoPhi = New RenreDex.uComboSelect()
        Me.Pic_Main = New System.Windows.Forms.PictureBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.pn_Bottom = New System.Windows.Forms.Panel()
        Me.chk_ApDungTT062016TTBXD = New System.Windows.Forms.CheckBox()
        Me.chk_TuTinhGiaNC = New System.Windows.Forms.CheckBox()
        Me.chk_HienMSVT = New System.Windows.Forms.CheckBox()
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar()
        Me.pn_Right.SuspendLayout()
        Me.CMS_Grid.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pn_Bottom.SuspendLayout()
        Me.SuspendLayout()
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
        'pn_Right
        '
        Me.pn_Right.Controls.Add(Me.VScrollBar1)
        Me.pn_Right.Dock = System.Windows.Forms.DockStyle.Right
        Me.pn_Right.Location = New System.Drawing.Point(1017, 0)
        Me.pn_Right.Margin = New System.Windows.Forms.Padding(4)
        Me.pn_Right.Name = "pn_Right"
        Me.pn_Right.Size = New System.Drawing.Size(23, 455)
        Me.pn_Right.TabIndex = 17
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.VScrollBar1.LargeChange = 1
        Me.VScrollBar1.Location = New System.Drawing.Point(6, 0)
        Me.VScrollBar1.Maximum = 10
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(17, 455)
        Me.VScrollBar1.TabIndex = 0
        '
        'CMS_Grid
        '
        Me.CMS_Grid.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.CMS_Grid.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.CMS_Grid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_NCThem, Me.mnu_NCXoa, Me.ToolStripSeparator2, Me.mnu_NLThem, Me.mnu_NLXoa, Me.ToolStripSeparator1, Me.mnu_CopyDMMay, Me.mnu_PasteDMMay, Me.ToolStripSeparator3, Me.mnu_CachTinhGiaHTTL, Me.mnu_GiaMFromEtaCloud, Me.mnu_GiaNCFromEtaCloud, Me.mnu_LoadGiaNL, Me.mnu_TDNL, Me.mnu_SP, Me.mnu_ReportErr})
        Me.CMS_Grid.Name = "CMS_Grid"
        Me.CMS_Grid.Size = New System.Drawing.Size(303, 368)
        '
        'mnu_NCThem
        '
        Me.mnu_NCThem.Image = My.Resources.Resources.Add
        Me.mnu_NCThem.Name = "mnu_NCThem"
        Me.mnu_NCThem.Size = New System.Drawing.Size(302, 26)
        Me.mnu_NCThem.Text = "Thêm nhân công lái máy"
        '
        'mnu_NCXoa
        '
        Me.mnu_NCXoa.Image = My.Resources.Resources.Remove
        Me.mnu_NCXoa.Name = "mnu_NCXoa"
        Me.mnu_NCXoa.Size = New System.Drawing.Size(302, 26)
        Me.mnu_NCXoa.Text = "Xóa nhân công lái máy"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(299, 6)
        '
        'mnu_NLThem
        '
        Me.mnu_NLThem.Image = My.Resources.Resources.Add
        Me.mnu_NLThem.Name = "mnu_NLThem"
        Me.mnu_NLThem.Size = New System.Drawing.Size(302, 26)
        Me.mnu_NLThem.Text = "Thêm nhiên liệu"
        '
        'mnu_NLXoa
        '
        Me.mnu_NLXoa.Image = My.Resources.Resources.Remove
        Me.mnu_NLXoa.Name = "mnu_NLXoa"
        Me.mnu_NLXoa.Size = New System.Drawing.Size(302, 26)
        Me.mnu_NLXoa.Text = "Xóa nhiên liệu"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(299, 6)
        '
        'mnu_CopyDMMay
        '
        Me.mnu_CopyDMMay.Name = "mnu_CopyDMMay"
        Me.mnu_CopyDMMay.Size = New System.Drawing.Size(302, 26)
        Me.mnu_CopyDMMay.Text = "Copy định mức máy"
        '
        'mnu_PasteDMMay
        '
        Me.mnu_PasteDMMay.Name = "mnu_PasteDMMay"
        Me.mnu_PasteDMMay.Size = New System.Drawing.Size(302, 26)
        Me.mnu_PasteDMMay.Text = "Paste định mức máy"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(299, 6)
        '
        'mnu_CachTinhGiaHTTL
        '
        Me.mnu_CachTinhGiaHTTL.Name = "mnu_CachTinhGiaHTTL"
        Me.mnu_CachTinhGiaHTTL.Size = New System.Drawing.Size(302, 26)
        Me.mnu_CachTinhGiaHTTL.Text = "Cách tính Giá HT thợ lái máy"
        '
        'mnu_GiaMFromEtaCloud
        '
        Me.mnu_GiaMFromEtaCloud.Image = My.Resources.Resources.inetcpl_4487_16
        Me.mnu_GiaMFromEtaCloud.Name = "mnu_GiaMFromEtaCloud"
        Me.mnu_GiaMFromEtaCloud.Size = New System.Drawing.Size(302, 26)
        Me.mnu_GiaMFromEtaCloud.Text = "Lắp nguyên giá Máy từ cơ sở dữ liệu"
        '
        'mnu_GiaNCFromEtaCloud
        '
        Me.mnu_GiaNCFromEtaCloud.Image = My.Resources.Resources.inetcpl_4487_16
        Me.mnu_GiaNCFromEtaCloud.Name = "mnu_GiaNCFromEtaCloud"
        Me.mnu_GiaNCFromEtaCloud.Size = New System.Drawing.Size(302, 26)
        Me.mnu_GiaNCFromEtaCloud.Text = "Lắp giá nhân công từ cơ sở dữ liệu"
        '
        'mnu_LoadGiaNL
        '
        Me.mnu_LoadGiaNL.Image = My.Resources.Resources.Open2
        Me.mnu_LoadGiaNL.Name = "mnu_LoadGiaNL"
        Me.mnu_LoadGiaNL.Size = New System.Drawing.Size(302, 26)
        Me.mnu_LoadGiaNL.Text = "Lắp Giá nhiên liệu từ file giá"
        '
        'mnu_TDNL
        '
        Me.mnu_TDNL.Image = CType(resources.GetObject("mnu_TDNL.Image"), System.Drawing.Image)
        Me.mnu_TDNL.Name = "mnu_TDNL"
        Me.mnu_TDNL.Size = New System.Drawing.Size(302, 26)
        Me.mnu_TDNL.Text = "Bảng giá nhiên liệu"
        '
        'mnu_SP
        '
        Me.mnu_SP.Name = "mnu_SP"
        Me.mnu_SP.Size = New System.Drawing.Size(299, 6)
        '
        'mnu_ReportErr
        '
        Me.mnu_ReportErr.Image = CType(resources.GetObject("mnu_ReportErr.Image"), System.Drawing.Image)
        Me.mnu_ReportErr.Name = "mnu_ReportErr"
        Me.mnu_ReportErr.Size = New System.Drawing.Size(302, 26)
        Me.mnu_ReportErr.Text = "Báo cáo sai định mức máy"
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
        Me.Panel1.Size = New System.Drawing.Size(1017, 455)
        Me.Panel1.TabIndex = 19
        '
        'ucs_LuongNCs
        '
        Me.ucs_LuongNCs.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ucs_LuongNCs.BackgroundImage = CType(resources.GetObject("ucs_LuongNCs.BackgroundImage"), System.Drawing.Image)
        Me.ucs_LuongNCs.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ucs_LuongNCs.Label = "Lương thợ lái tính theo:"
        Me.ucs_LuongNCs.Location = New System.Drawing.Point(16, 357)
        Me.ucs_LuongNCs.Margin = New System.Windows.Forms.Padding(5)
        Me.ucs_LuongNCs.Name = "ucs_LuongNCs"
        Me.ucs_LuongNCs.SelectedIndex = -1
        Me.ucs_LuongNCs.Size = New System.Drawing.Size(453, 28)
        Me.ucs_LuongNCs.TabIndex = 11
        '
        'ucs_DMHaoPhi
        '
        Me.ucs_DMHaoPhi.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ucs_DMHaoPhi.BackgroundImage = CType(resources.GetObject("ucs_DMHaoPhi.BackgroundImage"), System.Drawing.Image)
        Me.ucs_DMHaoPhi.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ucs_DMHaoPhi.Label = "Định mức hao phí theo:"
        Me.ucs_DMHaoPhi.Location = New System.Drawing.Point(16, 399)
        Me.ucs_DMHaoPhi.Margin = New System.Windows.Forms.Padding(5)
        Me.ucs_DMHaoPhi.Name = "ucs_DMHaoPhi"
        Me.ucs_DMHaoPhi.SelectedIndex = -1
        Me.ucs_DMHaoPhi.Size = New System.Drawing.Size(453, 28)
        Me.ucs_DMHaoPhi.TabIndex = 10
        '
        'Pic_Main
        '
        Me.Pic_Main.ContextMenuStrip = Me.CMS_Grid
        Me.Pic_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Pic_Main.Location = New System.Drawing.Point(0, 0)
        Me.Pic_Main.Margin = New System.Windows.Forms.Padding(4)
        Me.Pic_Main.Name = "Pic_Main"
        Me.Pic_Main.Size = New System.Drawing.Size(1017, 455)
        Me.Pic_Main.TabIndex = 5
        Me.Pic_Main.TabStop = False
        '
        'pn_Bottom
        '
        Me.pn_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me.pn_Bottom.BackgroundImage = My.Resources.Resources.Grid_CheckBarH
        Me.pn_Bottom.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pn_Bottom.Controls.Add(Me.chk_ApDungTT062016TTBXD)
        Me.pn_Bottom.Controls.Add(Me.chk_TuTinhGiaNC)
        Me.pn_Bottom.Controls.Add(Me.chk_HienMSVT)
        Me.pn_Bottom.Controls.Add(Me.HScrollBar1)
        Me.pn_Bottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pn_Bottom.Location = New System.Drawing.Point(0, 455)
        Me.pn_Bottom.Margin = New System.Windows.Forms.Padding(4)
        Me.pn_Bottom.Name = "pn_Bottom"
        Me.pn_Bottom.Padding = New System.Windows.Forms.Padding(0, 0, 23, 0)
        Me.pn_Bottom.Size = New System.Drawing.Size(1040, 21)
        Me.pn_Bottom.TabIndex = 18
        '
        'chk_ApDungTT062016TTBXD
        '
        Me.chk_ApDungTT062016TTBXD.AutoSize = True
        Me.chk_ApDungTT062016TTBXD.BackColor = System.Drawing.Color.DodgerBlue
        Me.chk_ApDungTT062016TTBXD.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_ApDungTT062016TTBXD.Location = New System.Drawing.Point(465, 1)
        Me.chk_ApDungTT062016TTBXD.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_ApDungTT062016TTBXD.Name = "chk_ApDungTT062016TTBXD"
        Me.chk_ApDungTT062016TTBXD.Size = New System.Drawing.Size(241, 21)
        Me.chk_ApDungTT062016TTBXD.TabIndex = 10
        Me.chk_ApDungTT062016TTBXD.Text = "Áp dụng TT 06/2016/TT-BXD"
        Me.chk_ApDungTT062016TTBXD.UseVisualStyleBackColor = False
        Me.chk_ApDungTT062016TTBXD.Visible = False
        '
        'chk_TuTinhGiaNC
        '
        Me.chk_TuTinhGiaNC.AutoSize = True
        Me.chk_TuTinhGiaNC.Location = New System.Drawing.Point(251, 1)
        Me.chk_TuTinhGiaNC.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_TuTinhGiaNC.Name = "chk_TuTinhGiaNC"
        Me.chk_TuTinhGiaNC.Size = New System.Drawing.Size(175, 21)
        Me.chk_TuTinhGiaNC.TabIndex = 9
        Me.chk_TuTinhGiaNC.Text = "Tự động tính giá thợ lái"
        Me.chk_TuTinhGiaNC.UseVisualStyleBackColor = True
        '
        'chk_HienMSVT
        '
        Me.chk_HienMSVT.AutoSize = True
        Me.chk_HienMSVT.Location = New System.Drawing.Point(16, 1)
        Me.chk_HienMSVT.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienMSVT.Name = "chk_HienMSVT"
        Me.chk_HienMSVT.Size = New System.Drawing.Size(222, 21)
        Me.chk_HienMSVT.TabIndex = 8
        Me.chk_HienMSVT.Text = "Hiện mã nhân công, nhiên liệu"
        Me.chk_HienMSVT.UseVisualStyleBackColor = True
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.HScrollBar1.Location = New System.Drawing.Point(750, 0)
        Me.HScrollBar1.Maximum = 30
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(267, 21)
        Me.HScrollBar1.TabIndex = 0
        '
        'GridTinhGiaM
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pn_Right)
        Me.Controls.Add(Me.pn_Bottom)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "GridTinhGiaM"
        Me.Size = New System.Drawing.Size(1040, 476)
        Me.pn_Right.ResumeLayout(False)
        Me.CMS_Grid.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pn_Bottom.ResumeLayout(False)
        Me.pn_Bottom.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents mnu_GiaNCFromEtaCloud As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_GiaMFromEtaCloud As System.Windows.Forms.ToolStripMenuItem

End Class
