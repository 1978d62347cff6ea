Partial Class GridGiaNCQT
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GridGiaNCQT))
        Me.Pic_Main = New System.Windows.Forms.PictureBox()
        Me.CMS_Grid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnu_Cut = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Copy = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Paste = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_TuDongLayGiaTBTuCacHMTren = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_LayGiaTBTuHMKhac = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGiaTBFromEtaCloud = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_LoadGiaTBFromExcel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_LoadGiaTB = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_SaveGiaTB = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_ResetGiaTB = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_DatGiaGocBangGiaTB = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_DatGiaGocBangGiaHT = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_LoadGiaFromDGE = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_TraLaiGiaGoc = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_ThayNC = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ThayNhomA = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ThayNhomB = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_ThayNCKhac = New System.Windows.Forms.ToolStripMenuItem()
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar()
        Me.pn_Split_CheckBar = New System.Windows.Forms.Panel()
        Me.pn_Bottom = New System.Windows.Forms.Panel()
        Me.opt_NhanHeSo = New System.Windows.Forms.RadioButton()
        Me.opt_TrucTiep = New System.Windows.Forms.RadioButton()
        Me.opt_NhapTay = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lkTT262015 = New System.Windows.Forms.LinkLabel()
        Me.txt_Focus = New System.Windows.Forms.TextBox()
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar()
        Me.pn_Right = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.pnTinhGiaNC = New System.Windows.Forms.Panel()
        CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CMS_Grid.SuspendLayout()
        Me.pn_Bottom.SuspendLayout()
        Me.pn_Right.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Pic_Main
        '
        Me.Pic_Main.ContextMenuStrip = Me.CMS_Grid
        Me.Pic_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Pic_Main.Location = New System.Drawing.Point(0, 0)
        Me.Pic_Main.Margin = New System.Windows.Forms.Padding(4)
        Me.Pic_Main.Name = "Pic_Main"
        Me.Pic_Main.Size = New System.Drawing.Size(1264, 471)
        Me.Pic_Main.TabIndex = 5
        Me.Pic_Main.TabStop = False
        '
        'CMS_Grid
        '
        Me.CMS_Grid.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.CMS_Grid.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.CMS_Grid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_Cut, Me.mnu_Copy, Me.mnu_Paste, Me.ToolStripSeparator1, Me.mnu_TuDongLayGiaTBTuCacHMTren, Me.mnu_LayGiaTBTuHMKhac, Me.mnuGiaTBFromEtaCloud, Me.mnu_LoadGiaTBFromExcel, Me.mnu_LoadGiaTB, Me.mnu_SaveGiaTB, Me.ToolStripSeparator2, Me.mnu_ResetGiaTB, Me.mnu_DatGiaGocBangGiaTB, Me.mnu_DatGiaGocBangGiaHT, Me.mnu_LoadGiaFromDGE, Me.mnu_TraLaiGiaGoc, Me.ToolStripSeparator4, Me.mnu_ThayNC})
        Me.CMS_Grid.Name = "CMS_Grid"
        Me.CMS_Grid.Size = New System.Drawing.Size(363, 412)
        '
        'mnu_Cut
        '
        Me.mnu_Cut.Image = My.Resources.Resources.Cut
        Me.mnu_Cut.Name = "mnu_Cut"
        Me.mnu_Cut.Size = New System.Drawing.Size(362, 26)
        Me.mnu_Cut.Text = "Cu&t"
        '
        'mnu_Copy
        '
        Me.mnu_Copy.Image = My.Resources.Resources.CopyHS
        Me.mnu_Copy.Name = "mnu_Copy"
        Me.mnu_Copy.ShortcutKeyDisplayString = ""
        Me.mnu_Copy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.mnu_Copy.ShowShortcutKeys = False
        Me.mnu_Copy.Size = New System.Drawing.Size(362, 26)
        Me.mnu_Copy.Text = "&Copy"
        '
        'mnu_Paste
        '
        Me.mnu_Paste.Image = My.Resources.Resources.Paste
        Me.mnu_Paste.Name = "mnu_Paste"
        Me.mnu_Paste.Size = New System.Drawing.Size(362, 26)
        Me.mnu_Paste.Text = "&Paste"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(359, 6)
        '
        'mnu_TuDongLayGiaTBTuCacHMTren
        '
        Me.mnu_TuDongLayGiaTBTuCacHMTren.Checked = True
        Me.mnu_TuDongLayGiaTBTuCacHMTren.CheckOnClick = True
        Me.mnu_TuDongLayGiaTBTuCacHMTren.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnu_TuDongLayGiaTBTuCacHMTren.Name = "mnu_TuDongLayGiaTBTuCacHMTren"
        Me.mnu_TuDongLayGiaTBTuCacHMTren.Size = New System.Drawing.Size(362, 26)
        Me.mnu_TuDongLayGiaTBTuCacHMTren.Text = "Tự động lấy giá TB từ các hạng mục phía trên"
        '
        'mnu_LayGiaTBTuHMKhac
        '
        Me.mnu_LayGiaTBTuHMKhac.Name = "mnu_LayGiaTBTuHMKhac"
        Me.mnu_LayGiaTBTuHMKhac.Size = New System.Drawing.Size(362, 26)
        Me.mnu_LayGiaTBTuHMKhac.Text = "Lấy giá TB từ hạng mục khác"
        '
        'mnuGiaTBFromEtaCloud
        '
        Me.mnuGiaTBFromEtaCloud.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuGiaTBFromEtaCloud.ForeColor = System.Drawing.Color.Blue
        Me.mnuGiaTBFromEtaCloud.Image = My.Resources.Resources.inetcpl_4487_16
        Me.mnuGiaTBFromEtaCloud.Name = "mnuGiaTBFromEtaCloud"
        Me.mnuGiaTBFromEtaCloud.Size = New System.Drawing.Size(362, 26)
        Me.mnuGiaTBFromEtaCloud.Text = "Lắp giá thông báo từ cơ sở dữ liệu"
        '
        'mnu_LoadGiaTBFromExcel
        '
        Me.mnu_LoadGiaTBFromExcel.Image = My.Resources.Resources.icon_excel
        Me.mnu_LoadGiaTBFromExcel.Name = "mnu_LoadGiaTBFromExcel"
        Me.mnu_LoadGiaTBFromExcel.Size = New System.Drawing.Size(362, 26)
        Me.mnu_LoadGiaTBFromExcel.Text = "Lấy giá thông báo từ file Excel..."
        '
        'mnu_LoadGiaTB
        '
        Me.mnu_LoadGiaTB.Image = My.Resources.Resources.Open2
        Me.mnu_LoadGiaTB.Name = "mnu_LoadGiaTB"
        Me.mnu_LoadGiaTB.Size = New System.Drawing.Size(362, 26)
        Me.mnu_LoadGiaTB.Text = "Lắp giá thông báo từ file giá"
        '
        'mnu_SaveGiaTB
        '
        Me.mnu_SaveGiaTB.Image = My.Resources.Resources.Save
        Me.mnu_SaveGiaTB.Name = "mnu_SaveGiaTB"
        Me.mnu_SaveGiaTB.Size = New System.Drawing.Size(362, 26)
        Me.mnu_SaveGiaTB.Text = "Lưu bảng giá thông báo ra file giá"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(359, 6)
        '
        'mnu_ResetGiaTB
        '
        Me.mnu_ResetGiaTB.Name = "mnu_ResetGiaTB"
        Me.mnu_ResetGiaTB.Size = New System.Drawing.Size(362, 26)
        Me.mnu_ResetGiaTB.Text = "Đặt giá TB bằng giá gốc"
        '
        'mnu_DatGiaGocBangGiaTB
        '
        Me.mnu_DatGiaGocBangGiaTB.Name = "mnu_DatGiaGocBangGiaTB"
        Me.mnu_DatGiaGocBangGiaTB.Size = New System.Drawing.Size(362, 26)
        Me.mnu_DatGiaGocBangGiaTB.Text = "Đặt giá gốc bằng giá TB"
        '
        'mnu_DatGiaGocBangGiaHT
        '
        Me.mnu_DatGiaGocBangGiaHT.Name = "mnu_DatGiaGocBangGiaHT"
        Me.mnu_DatGiaGocBangGiaHT.Size = New System.Drawing.Size(362, 26)
        Me.mnu_DatGiaGocBangGiaHT.Text = "Đặt giá gốc bằng giá HT"
        '
        'mnu_LoadGiaFromDGE
        '
        Me.mnu_LoadGiaFromDGE.Image = My.Resources.Resources._1336611080_data_transport
        Me.mnu_LoadGiaFromDGE.Name = "mnu_LoadGiaFromDGE"
        Me.mnu_LoadGiaFromDGE.Size = New System.Drawing.Size(362, 26)
        Me.mnu_LoadGiaFromDGE.Text = "Lấy giá gốc từ file đơn giá *.dge"
        '
        'mnu_TraLaiGiaGoc
        '
        Me.mnu_TraLaiGiaGoc.Name = "mnu_TraLaiGiaGoc"
        Me.mnu_TraLaiGiaGoc.Size = New System.Drawing.Size(362, 26)
        Me.mnu_TraLaiGiaGoc.Text = "Tra lại giá gốc"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(359, 6)
        '
        'mnu_ThayNC
        '
        Me.mnu_ThayNC.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_ThayNhomA, Me.mnu_ThayNhomB, Me.ToolStripSeparator5, Me.mnu_ThayNCKhac})
        Me.mnu_ThayNC.Image = CType(resources.GetObject("mnu_ThayNC.Image"), System.Drawing.Image)
        Me.mnu_ThayNC.Name = "mnu_ThayNC"
        Me.mnu_ThayNC.Size = New System.Drawing.Size(362, 26)
        Me.mnu_ThayNC.Text = "Thay nhóm nhân công"
        '
        'mnu_ThayNhomA
        '
        Me.mnu_ThayNhomA.Name = "mnu_ThayNhomA"
        Me.mnu_ThayNhomA.Size = New System.Drawing.Size(324, 26)
        Me.mnu_ThayNhomA.Text = "Dùng ""Nhân công bậc 3,0/7 - Nhóm 1"""
        '
        'mnu_ThayNhomB
        '
        Me.mnu_ThayNhomB.Name = "mnu_ThayNhomB"
        Me.mnu_ThayNhomB.Size = New System.Drawing.Size(324, 26)
        Me.mnu_ThayNhomB.Text = "Dùng ""Nhân công bậc 3,0/7 - Nhóm 2"""
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(321, 6)
        '
        'mnu_ThayNCKhac
        '
        Me.mnu_ThayNCKhac.Name = "mnu_ThayNCKhac"
        Me.mnu_ThayNCKhac.Size = New System.Drawing.Size(324, 26)
        Me.mnu_ThayNCKhac.Text = "Thay bằng nhân công khác"
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.HScrollBar1.Location = New System.Drawing.Point(817, 0)
        Me.HScrollBar1.Maximum = 30
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(447, 21)
        Me.HScrollBar1.TabIndex = 0
        '
        'pn_Split_CheckBar
        '
        Me.pn_Split_CheckBar.BackgroundImage = My.Resources.Resources.Grid_CheckBarH
        Me.pn_Split_CheckBar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pn_Split_CheckBar.Location = New System.Drawing.Point(773, 0)
        Me.pn_Split_CheckBar.Margin = New System.Windows.Forms.Padding(4)
        Me.pn_Split_CheckBar.Name = "pn_Split_CheckBar"
        Me.pn_Split_CheckBar.Size = New System.Drawing.Size(9, 21)
        Me.pn_Split_CheckBar.TabIndex = 15
        Me.pn_Split_CheckBar.Visible = False
        '
        'pn_Bottom
        '
        Me.pn_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me.pn_Bottom.BackgroundImage = My.Resources.Resources.Grid_CheckBarH
        Me.pn_Bottom.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pn_Bottom.Controls.Add(Me.opt_NhanHeSo)
        Me.pn_Bottom.Controls.Add(Me.opt_TrucTiep)
        Me.pn_Bottom.Controls.Add(Me.opt_NhapTay)
        Me.pn_Bottom.Controls.Add(Me.Label2)
        Me.pn_Bottom.Controls.Add(Me.HScrollBar1)
        Me.pn_Bottom.Controls.Add(Me.pn_Split_CheckBar)
        Me.pn_Bottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pn_Bottom.Location = New System.Drawing.Point(0, 471)
        Me.pn_Bottom.Margin = New System.Windows.Forms.Padding(4)
        Me.pn_Bottom.Name = "pn_Bottom"
        Me.pn_Bottom.Padding = New System.Windows.Forms.Padding(0, 0, 23, 0)
        Me.pn_Bottom.Size = New System.Drawing.Size(1287, 21)
        Me.pn_Bottom.TabIndex = 12
        '
        'opt_NhanHeSo
        '
        Me.opt_NhanHeSo.AutoSize = True
        Me.opt_NhanHeSo.Location = New System.Drawing.Point(413, 1)
        Me.opt_NhanHeSo.Margin = New System.Windows.Forms.Padding(4)
        Me.opt_NhanHeSo.Name = "opt_NhanHeSo"
        Me.opt_NhanHeSo.Size = New System.Drawing.Size(102, 21)
        Me.opt_NhanHeSo.TabIndex = 27
        Me.opt_NhanHeSo.Text = "Nhân hệ số"
        Me.opt_NhanHeSo.UseVisualStyleBackColor = True
        '
        'opt_TrucTiep
        '
        Me.opt_TrucTiep.AutoSize = True
        Me.opt_TrucTiep.Location = New System.Drawing.Point(287, 1)
        Me.opt_TrucTiep.Margin = New System.Windows.Forms.Padding(4)
        Me.opt_TrucTiep.Name = "opt_TrucTiep"
        Me.opt_TrucTiep.Size = New System.Drawing.Size(112, 21)
        Me.opt_TrucTiep.TabIndex = 26
        Me.opt_TrucTiep.Text = "Tính trực tiếp"
        Me.opt_TrucTiep.UseVisualStyleBackColor = True
        '
        'opt_NhapTay
        '
        Me.opt_NhapTay.AutoSize = True
        Me.opt_NhapTay.Checked = True
        Me.opt_NhapTay.Location = New System.Drawing.Point(188, 1)
        Me.opt_NhapTay.Margin = New System.Windows.Forms.Padding(4)
        Me.opt_NhapTay.Name = "opt_NhapTay"
        Me.opt_NhapTay.Size = New System.Drawing.Size(86, 21)
        Me.opt_NhapTay.TabIndex = 25
        Me.opt_NhapTay.TabStop = True
        Me.opt_NhapTay.Text = "Nhập tay"
        Me.opt_NhapTay.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(9, 2)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(168, 17)
        Me.Label2.TabIndex = 24
        Me.Label2.Text = "Phương pháp tính giá:"
        '
        'lkTT262015
        '
        Me.lkTT262015.AutoSize = True
        Me.lkTT262015.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lkTT262015.Location = New System.Drawing.Point(879, 87)
        Me.lkTT262015.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lkTT262015.Name = "lkTT262015"
        Me.lkTT262015.Size = New System.Drawing.Size(149, 18)
        Me.lkTT262015.TabIndex = 0
        Me.lkTT262015.TabStop = True
        Me.lkTT262015.Text = "Tính theo TT26/2015"
        '
        'txt_Focus
        '
        Me.txt_Focus.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_Focus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txt_Focus.Location = New System.Drawing.Point(49, 31)
        Me.txt_Focus.Margin = New System.Windows.Forms.Padding(4)
        Me.txt_Focus.Name = "txt_Focus"
        Me.txt_Focus.Size = New System.Drawing.Size(104, 29)
        Me.txt_Focus.TabIndex = 7
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.VScrollBar1.LargeChange = 1
        Me.VScrollBar1.Location = New System.Drawing.Point(0, 0)
        Me.VScrollBar1.Maximum = 10
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(23, 471)
        Me.VScrollBar1.TabIndex = 0
        '
        'pn_Right
        '
        Me.pn_Right.Controls.Add(Me.VScrollBar1)
        Me.pn_Right.Dock = System.Windows.Forms.DockStyle.Right
        Me.pn_Right.Location = New System.Drawing.Point(1264, 0)
        Me.pn_Right.Margin = New System.Windows.Forms.Padding(4)
        Me.pn_Right.Name = "pn_Right"
        Me.pn_Right.Size = New System.Drawing.Size(23, 471)
        Me.pn_Right.TabIndex = 11
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lkTT262015)
        Me.Panel1.Controls.Add(Me.pnTinhGiaNC)
        Me.Panel1.Controls.Add(Me.txt_Focus)
        Me.Panel1.Controls.Add(Me.Pic_Main)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1264, 471)
        Me.Panel1.TabIndex = 13
        '
        'pnTinhGiaNC
        '
        Me.pnTinhGiaNC.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.pnTinhGiaNC.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnTinhGiaNC.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnTinhGiaNC.Location = New System.Drawing.Point(317, 31)
        Me.pnTinhGiaNC.Margin = New System.Windows.Forms.Padding(4)
        Me.pnTinhGiaNC.Name = "pnTinhGiaNC"
        Me.pnTinhGiaNC.Size = New System.Drawing.Size(202, 41)
        Me.pnTinhGiaNC.TabIndex = 10
        '
        'GridGiaNC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pn_Right)
        Me.Controls.Add(Me.pn_Bottom)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "GridGiaNC"
        Me.Size = New System.Drawing.Size(1287, 492)
        CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CMS_Grid.ResumeLayout(False)
        Me.pn_Bottom.ResumeLayout(False)
        Me.pn_Bottom.PerformLayout()
        Me.pn_Right.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Pic_Main As System.Windows.Forms.PictureBox
    Friend WithEvents CMS_Grid As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnu_Cut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Copy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Paste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_LoadGiaTB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_SaveGiaTB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_ResetGiaTB As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Friend WithEvents pn_Split_CheckBar As System.Windows.Forms.Panel
    Friend WithEvents pn_Bottom As System.Windows.Forms.Panel
End Class
