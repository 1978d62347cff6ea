Partial Class GridTHVL
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.txt_Focus = New System.Windows.Forms.TextBox
        Me.pn_Bottom = New System.Windows.Forms.Panel
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar
        Me.chk_HienDVCV = New System.Windows.Forms.CheckBox
        Me.chk_HienMSCV = New System.Windows.Forms.CheckBox
        Me.chk_HienSTTCV = New System.Windows.Forms.CheckBox
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.chk_HienCV = New System.Windows.Forms.CheckBox
        Me.pic_AnHienCot = New System.Windows.Forms.PictureBox
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar
        Me.CMS_Grid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnu_BangKLVTChiTiet = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_BangKLVT = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_BangGiaGoc = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_BangGiaTB = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_BangGiaTBxHS = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_BangCLGiaTB = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_BangCuocVC = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_BangGiaHT = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_BangGiaHTChiTiet = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_BangCLGiaHT = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_BangDayDu = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_BangKhac = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.mnu_HienKLChiTiet = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_HienSTTCV = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_HienMSCV = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_HienDVCV = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.mnu_ChiHienVTCoCL = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_TachVLChinhPhu = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.mnu_TuyChonAnHienCot = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.mnu_SapXep = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_SapXepTheoMSVT = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_SapXepTheoTenVT = New System.Windows.Forms.ToolStripMenuItem
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.pn_ShowHideColumns = New System.Windows.Forms.Panel
        Me.GroupBox7 = New System.Windows.Forms.GroupBox
        Me.chk_HienCLGTBxHS_CL = New System.Windows.Forms.CheckBox
        Me.chk_HienCLGTBxHS_TT = New System.Windows.Forms.CheckBox
        Me.GroupBox6 = New System.Windows.Forms.GroupBox
        Me.chk_HienGTBxHS_HS = New System.Windows.Forms.CheckBox
        Me.chk_HienGTBxHS_Gia = New System.Windows.Forms.CheckBox
        Me.chk_HienGTBxHS_TT = New System.Windows.Forms.CheckBox
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.chk_HienCuocVC_Cuoc = New System.Windows.Forms.CheckBox
        Me.chk_HienCuocVC_TT = New System.Windows.Forms.CheckBox
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.chk_HienGTB_GiaTB = New System.Windows.Forms.CheckBox
        Me.chk_HienGTB_TT = New System.Windows.Forms.CheckBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.chk_HienCLGTB_CL = New System.Windows.Forms.CheckBox
        Me.chk_HienCLGTB_TT = New System.Windows.Forms.CheckBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.chk_HienGG_GiaGoc = New System.Windows.Forms.CheckBox
        Me.chk_HienGG_TT = New System.Windows.Forms.CheckBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.chk_HienKLTC = New System.Windows.Forms.CheckBox
        Me.chk_HienKLDM = New System.Windows.Forms.CheckBox
        Me.chk_HienKLVT = New System.Windows.Forms.CheckBox
        Me.chk_HienKLHS = New System.Windows.Forms.CheckBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.chk_HienCLGHT_CL = New System.Windows.Forms.CheckBox
        Me.chk_HienCLGHT_TT = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.chk_HienGHT_GiaHT = New System.Windows.Forms.CheckBox
        Me.chk_HienGHT_TT = New System.Windows.Forms.CheckBox
        Me.chk_AutoHideAHCot = New System.Windows.Forms.CheckBox
        Me.chk_AutoChangeColumnHeader = New System.Windows.Forms.CheckBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Pic_Main = New System.Windows.Forms.PictureBox
        Me.pn_Right = New System.Windows.Forms.Panel
        Me.GroupBox8 = New System.Windows.Forms.GroupBox
        Me.GroupBox9 = New System.Windows.Forms.GroupBox
        Me.pn_Bottom.SuspendLayout()
        CType(Me.pic_AnHienCot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CMS_Grid.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pn_ShowHideColumns.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pn_Right.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.SuspendLayout()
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
        'pn_Bottom
        '
        Me.pn_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me.pn_Bottom.BackgroundImage = Global.RenreDex.My.Resources.Resources.Grid_CheckBarH
        Me.pn_Bottom.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pn_Bottom.Controls.Add(Me.HScrollBar1)
        Me.pn_Bottom.Controls.Add(Me.chk_HienDVCV)
        Me.pn_Bottom.Controls.Add(Me.chk_HienMSCV)
        Me.pn_Bottom.Controls.Add(Me.chk_HienSTTCV)
        Me.pn_Bottom.Controls.Add(Me.Panel2)
        Me.pn_Bottom.Controls.Add(Me.chk_HienCV)
        Me.pn_Bottom.Controls.Add(Me.pic_AnHienCot)
        Me.pn_Bottom.Controls.Add(Me.Panel3)
        Me.pn_Bottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pn_Bottom.Location = New System.Drawing.Point(0, 587)
        Me.pn_Bottom.Margin = New System.Windows.Forms.Padding(4)
        Me.pn_Bottom.Name = "pn_Bottom"
        Me.pn_Bottom.Padding = New System.Windows.Forms.Padding(0, 0, 23, 0)
        Me.pn_Bottom.Size = New System.Drawing.Size(1380, 21)
        Me.pn_Bottom.TabIndex = 12
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.HScrollBar1.LargeChange = 1
        Me.HScrollBar1.Location = New System.Drawing.Point(910, 0)
        Me.HScrollBar1.Maximum = 30
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(447, 21)
        Me.HScrollBar1.TabIndex = 0
        '
        'chk_HienDVCV
        '
        Me.chk_HienDVCV.AutoSize = True
        Me.chk_HienDVCV.Checked = True
        Me.chk_HienDVCV.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienDVCV.Enabled = False
        Me.chk_HienDVCV.Location = New System.Drawing.Point(585, 2)
        Me.chk_HienDVCV.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienDVCV.Name = "chk_HienDVCV"
        Me.chk_HienDVCV.Size = New System.Drawing.Size(123, 21)
        Me.chk_HienDVCV.TabIndex = 24
        Me.chk_HienDVCV.Text = "Hiện đơn vị CV"
        Me.chk_HienDVCV.UseVisualStyleBackColor = True
        '
        'chk_HienMSCV
        '
        Me.chk_HienMSCV.AutoSize = True
        Me.chk_HienMSCV.Checked = True
        Me.chk_HienMSCV.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienMSCV.Enabled = False
        Me.chk_HienMSCV.Location = New System.Drawing.Point(472, 1)
        Me.chk_HienMSCV.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienMSCV.Name = "chk_HienMSCV"
        Me.chk_HienMSCV.Size = New System.Drawing.Size(101, 21)
        Me.chk_HienMSCV.TabIndex = 21
        Me.chk_HienMSCV.Text = "Hiện MSCV"
        Me.chk_HienMSCV.UseVisualStyleBackColor = True
        '
        'chk_HienSTTCV
        '
        Me.chk_HienSTTCV.AutoSize = True
        Me.chk_HienSTTCV.Enabled = False
        Me.chk_HienSTTCV.Location = New System.Drawing.Point(312, 2)
        Me.chk_HienSTTCV.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienSTTCV.Name = "chk_HienSTTCV"
        Me.chk_HienSTTCV.Size = New System.Drawing.Size(154, 21)
        Me.chk_HienSTTCV.TabIndex = 22
        Me.chk_HienSTTCV.Text = "Hiện STT công việc"
        Me.chk_HienSTTCV.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.BackgroundImage = Global.RenreDex.My.Resources.Resources.Grid_CheckBarH
        Me.Panel2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Panel2.Location = New System.Drawing.Point(117, 0)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(11, 18)
        Me.Panel2.TabIndex = 20
        '
        'chk_HienCV
        '
        Me.chk_HienCV.AutoSize = True
        Me.chk_HienCV.Location = New System.Drawing.Point(133, 1)
        Me.chk_HienCV.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienCV.Name = "chk_HienCV"
        Me.chk_HienCV.Size = New System.Drawing.Size(173, 21)
        Me.chk_HienCV.TabIndex = 18
        Me.chk_HienCV.Text = "Hiện khối lượng chi tiết"
        Me.chk_HienCV.UseVisualStyleBackColor = True
        '
        'pic_AnHienCot
        '
        Me.pic_AnHienCot.BackColor = System.Drawing.Color.Gray
        Me.pic_AnHienCot.Location = New System.Drawing.Point(13, 1)
        Me.pic_AnHienCot.Margin = New System.Windows.Forms.Padding(4)
        Me.pic_AnHienCot.Name = "pic_AnHienCot"
        Me.pic_AnHienCot.Size = New System.Drawing.Size(93, 21)
        Me.pic_AnHienCot.TabIndex = 19
        Me.pic_AnHienCot.TabStop = False
        '
        'Panel3
        '
        Me.Panel3.BackgroundImage = Global.RenreDex.My.Resources.Resources.Grid_CheckBarH
        Me.Panel3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Panel3.Location = New System.Drawing.Point(720, 0)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(11, 18)
        Me.Panel3.TabIndex = 23
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.VScrollBar1.LargeChange = 1
        Me.VScrollBar1.Location = New System.Drawing.Point(6, 0)
        Me.VScrollBar1.Maximum = 10
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(17, 587)
        Me.VScrollBar1.TabIndex = 0
        '
        'CMS_Grid
        '
        Me.CMS_Grid.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.CMS_Grid.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.CMS_Grid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_BangKLVTChiTiet, Me.mnu_BangKLVT, Me.mnu_BangGiaGoc, Me.mnu_BangGiaTB, Me.mnu_BangGiaTBxHS, Me.mnu_BangCLGiaTB, Me.mnu_BangCuocVC, Me.mnu_BangGiaHT, Me.mnu_BangGiaHTChiTiet, Me.mnu_BangCLGiaHT, Me.mnu_BangDayDu, Me.mnu_BangKhac, Me.ToolStripSeparator1, Me.mnu_HienKLChiTiet, Me.mnu_HienSTTCV, Me.mnu_HienMSCV, Me.mnu_HienDVCV, Me.ToolStripSeparator2, Me.mnu_ChiHienVTCoCL, Me.mnu_TachVLChinhPhu, Me.ToolStripSeparator3, Me.mnu_TuyChonAnHienCot, Me.ToolStripSeparator4, Me.mnu_SapXep})
        Me.CMS_Grid.Name = "CMS_Grid"
        Me.CMS_Grid.Size = New System.Drawing.Size(288, 468)
        '
        'mnu_BangKLVTChiTiet
        '
        Me.mnu_BangKLVTChiTiet.Name = "mnu_BangKLVTChiTiet"
        Me.mnu_BangKLVTChiTiet.Size = New System.Drawing.Size(287, 22)
        Me.mnu_BangKLVTChiTiet.Text = "1) Bảng khối lượng chi tiết"
        '
        'mnu_BangKLVT
        '
        Me.mnu_BangKLVT.Name = "mnu_BangKLVT"
        Me.mnu_BangKLVT.Size = New System.Drawing.Size(287, 22)
        Me.mnu_BangKLVT.Text = "2) Bảng khối lượng rút gọn"
        '
        'mnu_BangGiaGoc
        '
        Me.mnu_BangGiaGoc.Name = "mnu_BangGiaGoc"
        Me.mnu_BangGiaGoc.Size = New System.Drawing.Size(287, 22)
        Me.mnu_BangGiaGoc.Text = "3) Bảng giá gốc"
        '
        'mnu_BangGiaTB
        '
        Me.mnu_BangGiaTB.Name = "mnu_BangGiaTB"
        Me.mnu_BangGiaTB.Size = New System.Drawing.Size(287, 22)
        Me.mnu_BangGiaTB.Text = "4) Bảng giá thông báo"
        '
        'mnu_BangGiaTBxHS
        '
        Me.mnu_BangGiaTBxHS.Name = "mnu_BangGiaTBxHS"
        Me.mnu_BangGiaTBxHS.Size = New System.Drawing.Size(287, 22)
        Me.mnu_BangGiaTBxHS.Text = "5) Bảng giá TB x Hệ số"
        '
        'mnu_BangCLGiaTB
        '
        Me.mnu_BangCLGiaTB.Name = "mnu_BangCLGiaTB"
        Me.mnu_BangCLGiaTB.Size = New System.Drawing.Size(287, 22)
        Me.mnu_BangCLGiaTB.Text = "6) Bảng chênh lệch giá TB"
        '
        'mnu_BangCuocVC
        '
        Me.mnu_BangCuocVC.Name = "mnu_BangCuocVC"
        Me.mnu_BangCuocVC.Size = New System.Drawing.Size(287, 22)
        Me.mnu_BangCuocVC.Text = "7) Bảng cước vận chuyển"
        '
        'mnu_BangGiaHT
        '
        Me.mnu_BangGiaHT.Name = "mnu_BangGiaHT"
        Me.mnu_BangGiaHT.Size = New System.Drawing.Size(287, 22)
        Me.mnu_BangGiaHT.Text = "8) Bảng giá hiện trường"
        '
        'mnu_BangGiaHTChiTiet
        '
        Me.mnu_BangGiaHTChiTiet.Name = "mnu_BangGiaHTChiTiet"
        Me.mnu_BangGiaHTChiTiet.Size = New System.Drawing.Size(287, 22)
        Me.mnu_BangGiaHTChiTiet.Text = "9) Bảng giá hiện trường chi tiết"
        '
        'mnu_BangCLGiaHT
        '
        Me.mnu_BangCLGiaHT.Name = "mnu_BangCLGiaHT"
        Me.mnu_BangCLGiaHT.Size = New System.Drawing.Size(287, 22)
        Me.mnu_BangCLGiaHT.Text = "10) Bảng chênh lệch giá HT"
        '
        'mnu_BangDayDu
        '
        Me.mnu_BangDayDu.Name = "mnu_BangDayDu"
        Me.mnu_BangDayDu.Size = New System.Drawing.Size(287, 22)
        Me.mnu_BangDayDu.Text = "11) Bảng tổng hợp vật liệu đầy đủ"
        '
        'mnu_BangKhac
        '
        Me.mnu_BangKhac.Name = "mnu_BangKhac"
        Me.mnu_BangKhac.Size = New System.Drawing.Size(287, 22)
        Me.mnu_BangKhac.Text = "Các bảng khác..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(284, 6)
        '
        'mnu_HienKLChiTiet
        '
        Me.mnu_HienKLChiTiet.CheckOnClick = True
        Me.mnu_HienKLChiTiet.Name = "mnu_HienKLChiTiet"
        Me.mnu_HienKLChiTiet.Size = New System.Drawing.Size(287, 22)
        Me.mnu_HienKLChiTiet.Text = "Hiện khối lượng chi tiết"
        '
        'mnu_HienSTTCV
        '
        Me.mnu_HienSTTCV.CheckOnClick = True
        Me.mnu_HienSTTCV.Enabled = False
        Me.mnu_HienSTTCV.Name = "mnu_HienSTTCV"
        Me.mnu_HienSTTCV.Size = New System.Drawing.Size(287, 22)
        Me.mnu_HienSTTCV.Text = "Hiện STT công việc"
        '
        'mnu_HienMSCV
        '
        Me.mnu_HienMSCV.CheckOnClick = True
        Me.mnu_HienMSCV.Enabled = False
        Me.mnu_HienMSCV.Name = "mnu_HienMSCV"
        Me.mnu_HienMSCV.Size = New System.Drawing.Size(287, 22)
        Me.mnu_HienMSCV.Text = "Hiện mã công việc"
        '
        'mnu_HienDVCV
        '
        Me.mnu_HienDVCV.CheckOnClick = True
        Me.mnu_HienDVCV.Enabled = False
        Me.mnu_HienDVCV.Name = "mnu_HienDVCV"
        Me.mnu_HienDVCV.Size = New System.Drawing.Size(287, 22)
        Me.mnu_HienDVCV.Text = "Hiện đơn vị công việc"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(284, 6)
        '
        'mnu_ChiHienVTCoCL
        '
        Me.mnu_ChiHienVTCoCL.CheckOnClick = True
        Me.mnu_ChiHienVTCoCL.Name = "mnu_ChiHienVTCoCL"
        Me.mnu_ChiHienVTCoCL.Size = New System.Drawing.Size(287, 22)
        Me.mnu_ChiHienVTCoCL.Text = "Chỉ hiện các vật liệu có chênh lệch"
        '
        'mnu_TachVLChinhPhu
        '
        Me.mnu_TachVLChinhPhu.CheckOnClick = True
        Me.mnu_TachVLChinhPhu.Name = "mnu_TachVLChinhPhu"
        Me.mnu_TachVLChinhPhu.Size = New System.Drawing.Size(287, 22)
        Me.mnu_TachVLChinhPhu.Text = "Tách vật liệu chính - phụ"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(284, 6)
        '
        'mnu_TuyChonAnHienCot
        '
        Me.mnu_TuyChonAnHienCot.Name = "mnu_TuyChonAnHienCot"
        Me.mnu_TuyChonAnHienCot.Size = New System.Drawing.Size(287, 22)
        Me.mnu_TuyChonAnHienCot.Text = "Tùy chọn ẩn / hiện cột"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(284, 6)
        '
        'mnu_SapXep
        '
        Me.mnu_SapXep.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_SapXepTheoMSVT, Me.mnu_SapXepTheoTenVT})
        Me.mnu_SapXep.Name = "mnu_SapXep"
        Me.mnu_SapXep.Size = New System.Drawing.Size(287, 22)
        Me.mnu_SapXep.Text = "Sắp xếp..."
        '
        'mnu_SapXepTheoMSVT
        '
        Me.mnu_SapXepTheoMSVT.Name = "mnu_SapXepTheoMSVT"
        Me.mnu_SapXepTheoMSVT.Size = New System.Drawing.Size(230, 26)
        Me.mnu_SapXepTheoMSVT.Text = "Sắp xếp theo mã vật tư"
        '
        'mnu_SapXepTheoTenVT
        '
        Me.mnu_SapXepTheoTenVT.Name = "mnu_SapXepTheoTenVT"
        Me.mnu_SapXepTheoTenVT.Size = New System.Drawing.Size(230, 26)
        Me.mnu_SapXepTheoTenVT.Text = "Sắp xếp theo tên vật tư"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.pn_ShowHideColumns)
        Me.Panel1.Controls.Add(Me.txt_Focus)
        Me.Panel1.Controls.Add(Me.Pic_Main)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1357, 587)
        Me.Panel1.TabIndex = 13
        '
        'pn_ShowHideColumns
        '
        Me.pn_ShowHideColumns.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(234, Byte), Integer), CType(CType(234, Byte), Integer))
        Me.pn_ShowHideColumns.Controls.Add(Me.GroupBox9)
        Me.pn_ShowHideColumns.Controls.Add(Me.GroupBox8)
        Me.pn_ShowHideColumns.Controls.Add(Me.GroupBox7)
        Me.pn_ShowHideColumns.Controls.Add(Me.GroupBox6)
        Me.pn_ShowHideColumns.Controls.Add(Me.GroupBox5)
        Me.pn_ShowHideColumns.Controls.Add(Me.GroupBox4)
        Me.pn_ShowHideColumns.Controls.Add(Me.GroupBox3)
        Me.pn_ShowHideColumns.Controls.Add(Me.GroupBox2)
        Me.pn_ShowHideColumns.Controls.Add(Me.GroupBox1)
        Me.pn_ShowHideColumns.Controls.Add(Me.Label6)
        Me.pn_ShowHideColumns.Controls.Add(Me.Label5)
        Me.pn_ShowHideColumns.Controls.Add(Me.Label4)
        Me.pn_ShowHideColumns.Controls.Add(Me.Label1)
        Me.pn_ShowHideColumns.Controls.Add(Me.chk_AutoHideAHCot)
        Me.pn_ShowHideColumns.Controls.Add(Me.chk_AutoChangeColumnHeader)
        Me.pn_ShowHideColumns.Controls.Add(Me.Label3)
        Me.pn_ShowHideColumns.Controls.Add(Me.Label2)
        Me.pn_ShowHideColumns.Cursor = System.Windows.Forms.Cursors.Default
        Me.pn_ShowHideColumns.Location = New System.Drawing.Point(345, 16)
        Me.pn_ShowHideColumns.Margin = New System.Windows.Forms.Padding(4)
        Me.pn_ShowHideColumns.Name = "pn_ShowHideColumns"
        Me.pn_ShowHideColumns.Padding = New System.Windows.Forms.Padding(1)
        Me.pn_ShowHideColumns.Size = New System.Drawing.Size(908, 292)
        Me.pn_ShowHideColumns.TabIndex = 9
        Me.pn_ShowHideColumns.Visible = False
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.chk_HienCLGTBxHS_CL)
        Me.GroupBox7.Controls.Add(Me.chk_HienCLGTBxHS_TT)
        Me.GroupBox7.Location = New System.Drawing.Point(371, 144)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(177, 83)
        Me.GroupBox7.TabIndex = 51
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Chênh lệch giá TB x HS"
        '
        'chk_HienCLGTBxHS_CL
        '
        Me.chk_HienCLGTBxHS_CL.AutoSize = True
        Me.chk_HienCLGTBxHS_CL.Location = New System.Drawing.Point(15, 22)
        Me.chk_HienCLGTBxHS_CL.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienCLGTBxHS_CL.Name = "chk_HienCLGTBxHS_CL"
        Me.chk_HienCLGTBxHS_CL.Size = New System.Drawing.Size(101, 21)
        Me.chk_HienCLGTBxHS_CL.TabIndex = 10
        Me.chk_HienCLGTBxHS_CL.Text = "Chênh lệch"
        Me.chk_HienCLGTBxHS_CL.UseVisualStyleBackColor = True
        '
        'chk_HienCLGTBxHS_TT
        '
        Me.chk_HienCLGTBxHS_TT.AutoSize = True
        Me.chk_HienCLGTBxHS_TT.Location = New System.Drawing.Point(15, 50)
        Me.chk_HienCLGTBxHS_TT.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienCLGTBxHS_TT.Name = "chk_HienCLGTBxHS_TT"
        Me.chk_HienCLGTBxHS_TT.Size = New System.Drawing.Size(98, 21)
        Me.chk_HienCLGTBxHS_TT.TabIndex = 11
        Me.chk_HienCLGTBxHS_TT.Text = "Thành tiền"
        Me.chk_HienCLGTBxHS_TT.UseVisualStyleBackColor = True
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.chk_HienGTBxHS_HS)
        Me.GroupBox6.Controls.Add(Me.chk_HienGTBxHS_Gia)
        Me.GroupBox6.Controls.Add(Me.chk_HienGTBxHS_TT)
        Me.GroupBox6.Location = New System.Drawing.Point(371, 26)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(147, 112)
        Me.GroupBox6.TabIndex = 50
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Đơn giá TB x Hệ số"
        '
        'chk_HienGTBxHS_HS
        '
        Me.chk_HienGTBxHS_HS.AutoSize = True
        Me.chk_HienGTBxHS_HS.Location = New System.Drawing.Point(11, 23)
        Me.chk_HienGTBxHS_HS.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienGTBxHS_HS.Name = "chk_HienGTBxHS_HS"
        Me.chk_HienGTBxHS_HS.Size = New System.Drawing.Size(67, 21)
        Me.chk_HienGTBxHS_HS.TabIndex = 12
        Me.chk_HienGTBxHS_HS.Text = "Hệ số"
        Me.chk_HienGTBxHS_HS.UseVisualStyleBackColor = True
        '
        'chk_HienGTBxHS_Gia
        '
        Me.chk_HienGTBxHS_Gia.AutoSize = True
        Me.chk_HienGTBxHS_Gia.Location = New System.Drawing.Point(11, 52)
        Me.chk_HienGTBxHS_Gia.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienGTBxHS_Gia.Name = "chk_HienGTBxHS_Gia"
        Me.chk_HienGTBxHS_Gia.Size = New System.Drawing.Size(107, 21)
        Me.chk_HienGTBxHS_Gia.TabIndex = 10
        Me.chk_HienGTBxHS_Gia.Text = "Giá TB x HS"
        Me.chk_HienGTBxHS_Gia.UseVisualStyleBackColor = True
        '
        'chk_HienGTBxHS_TT
        '
        Me.chk_HienGTBxHS_TT.AutoSize = True
        Me.chk_HienGTBxHS_TT.Location = New System.Drawing.Point(11, 80)
        Me.chk_HienGTBxHS_TT.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienGTBxHS_TT.Name = "chk_HienGTBxHS_TT"
        Me.chk_HienGTBxHS_TT.Size = New System.Drawing.Size(98, 21)
        Me.chk_HienGTBxHS_TT.TabIndex = 11
        Me.chk_HienGTBxHS_TT.Text = "Thành tiền"
        Me.chk_HienGTBxHS_TT.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.chk_HienCuocVC_Cuoc)
        Me.GroupBox5.Controls.Add(Me.chk_HienCuocVC_TT)
        Me.GroupBox5.Location = New System.Drawing.Point(563, 26)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(147, 82)
        Me.GroupBox5.TabIndex = 49
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Cước vận chuyển"
        '
        'chk_HienCuocVC_Cuoc
        '
        Me.chk_HienCuocVC_Cuoc.AutoSize = True
        Me.chk_HienCuocVC_Cuoc.Location = New System.Drawing.Point(20, 21)
        Me.chk_HienCuocVC_Cuoc.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienCuocVC_Cuoc.Name = "chk_HienCuocVC_Cuoc"
        Me.chk_HienCuocVC_Cuoc.Size = New System.Drawing.Size(84, 21)
        Me.chk_HienCuocVC_Cuoc.TabIndex = 13
        Me.chk_HienCuocVC_Cuoc.Text = "Cước VC"
        Me.chk_HienCuocVC_Cuoc.UseVisualStyleBackColor = True
        '
        'chk_HienCuocVC_TT
        '
        Me.chk_HienCuocVC_TT.AutoSize = True
        Me.chk_HienCuocVC_TT.Location = New System.Drawing.Point(20, 49)
        Me.chk_HienCuocVC_TT.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienCuocVC_TT.Name = "chk_HienCuocVC_TT"
        Me.chk_HienCuocVC_TT.Size = New System.Drawing.Size(98, 21)
        Me.chk_HienCuocVC_TT.TabIndex = 14
        Me.chk_HienCuocVC_TT.Text = "Thành tiền"
        Me.chk_HienCuocVC_TT.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.chk_HienGTB_GiaTB)
        Me.GroupBox4.Controls.Add(Me.chk_HienGTB_TT)
        Me.GroupBox4.Location = New System.Drawing.Point(180, 28)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(153, 80)
        Me.GroupBox4.TabIndex = 48
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Đơn giá thông báo"
        '
        'chk_HienGTB_GiaTB
        '
        Me.chk_HienGTB_GiaTB.AutoSize = True
        Me.chk_HienGTB_GiaTB.Location = New System.Drawing.Point(7, 21)
        Me.chk_HienGTB_GiaTB.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienGTB_GiaTB.Name = "chk_HienGTB_GiaTB"
        Me.chk_HienGTB_GiaTB.Size = New System.Drawing.Size(74, 21)
        Me.chk_HienGTB_GiaTB.TabIndex = 10
        Me.chk_HienGTB_GiaTB.Text = "Giá TB"
        Me.chk_HienGTB_GiaTB.UseVisualStyleBackColor = True
        '
        'chk_HienGTB_TT
        '
        Me.chk_HienGTB_TT.AutoSize = True
        Me.chk_HienGTB_TT.Location = New System.Drawing.Point(7, 49)
        Me.chk_HienGTB_TT.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienGTB_TT.Name = "chk_HienGTB_TT"
        Me.chk_HienGTB_TT.Size = New System.Drawing.Size(98, 21)
        Me.chk_HienGTB_TT.TabIndex = 11
        Me.chk_HienGTB_TT.Text = "Thành tiền"
        Me.chk_HienGTB_TT.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.chk_HienCLGTB_CL)
        Me.GroupBox3.Controls.Add(Me.chk_HienCLGTB_TT)
        Me.GroupBox3.Location = New System.Drawing.Point(180, 146)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(153, 81)
        Me.GroupBox3.TabIndex = 47
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Chênh lệch giá TB"
        '
        'chk_HienCLGTB_CL
        '
        Me.chk_HienCLGTB_CL.AutoSize = True
        Me.chk_HienCLGTB_CL.Location = New System.Drawing.Point(7, 21)
        Me.chk_HienCLGTB_CL.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienCLGTB_CL.Name = "chk_HienCLGTB_CL"
        Me.chk_HienCLGTB_CL.Size = New System.Drawing.Size(101, 21)
        Me.chk_HienCLGTB_CL.TabIndex = 10
        Me.chk_HienCLGTB_CL.Text = "Chênh lệch"
        Me.chk_HienCLGTB_CL.UseVisualStyleBackColor = True
        '
        'chk_HienCLGTB_TT
        '
        Me.chk_HienCLGTB_TT.AutoSize = True
        Me.chk_HienCLGTB_TT.Location = New System.Drawing.Point(7, 49)
        Me.chk_HienCLGTB_TT.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienCLGTB_TT.Name = "chk_HienCLGTB_TT"
        Me.chk_HienCLGTB_TT.Size = New System.Drawing.Size(98, 21)
        Me.chk_HienCLGTB_TT.TabIndex = 11
        Me.chk_HienCLGTB_TT.Text = "Thành tiền"
        Me.chk_HienCLGTB_TT.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chk_HienGG_GiaGoc)
        Me.GroupBox2.Controls.Add(Me.chk_HienGG_TT)
        Me.GroupBox2.Location = New System.Drawing.Point(16, 169)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(145, 77)
        Me.GroupBox2.TabIndex = 46
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Đơn giá gốc"
        '
        'chk_HienGG_GiaGoc
        '
        Me.chk_HienGG_GiaGoc.AutoSize = True
        Me.chk_HienGG_GiaGoc.Checked = True
        Me.chk_HienGG_GiaGoc.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienGG_GiaGoc.Location = New System.Drawing.Point(7, 18)
        Me.chk_HienGG_GiaGoc.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienGG_GiaGoc.Name = "chk_HienGG_GiaGoc"
        Me.chk_HienGG_GiaGoc.Size = New System.Drawing.Size(79, 21)
        Me.chk_HienGG_GiaGoc.TabIndex = 7
        Me.chk_HienGG_GiaGoc.Text = "Giá gốc"
        Me.chk_HienGG_GiaGoc.UseVisualStyleBackColor = True
        '
        'chk_HienGG_TT
        '
        Me.chk_HienGG_TT.AutoSize = True
        Me.chk_HienGG_TT.Location = New System.Drawing.Point(7, 46)
        Me.chk_HienGG_TT.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienGG_TT.Name = "chk_HienGG_TT"
        Me.chk_HienGG_TT.Size = New System.Drawing.Size(98, 21)
        Me.chk_HienGG_TT.TabIndex = 8
        Me.chk_HienGG_TT.Text = "Thành tiền"
        Me.chk_HienGG_TT.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chk_HienKLTC)
        Me.GroupBox1.Controls.Add(Me.chk_HienKLDM)
        Me.GroupBox1.Controls.Add(Me.chk_HienKLVT)
        Me.GroupBox1.Controls.Add(Me.chk_HienKLHS)
        Me.GroupBox1.Location = New System.Drawing.Point(14, 28)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(147, 135)
        Me.GroupBox1.TabIndex = 45
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Khối lượng"
        '
        'chk_HienKLTC
        '
        Me.chk_HienKLTC.AutoSize = True
        Me.chk_HienKLTC.Location = New System.Drawing.Point(22, 19)
        Me.chk_HienKLTC.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienKLTC.Name = "chk_HienKLTC"
        Me.chk_HienKLTC.Size = New System.Drawing.Size(85, 21)
        Me.chk_HienKLTC.TabIndex = 2
        Me.chk_HienKLTC.Text = "Thi công"
        Me.chk_HienKLTC.UseVisualStyleBackColor = True
        '
        'chk_HienKLDM
        '
        Me.chk_HienKLDM.AutoSize = True
        Me.chk_HienKLDM.Location = New System.Drawing.Point(22, 47)
        Me.chk_HienKLDM.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienKLDM.Name = "chk_HienKLDM"
        Me.chk_HienKLDM.Size = New System.Drawing.Size(89, 21)
        Me.chk_HienKLDM.TabIndex = 3
        Me.chk_HienKLDM.Text = "Định mức"
        Me.chk_HienKLDM.UseVisualStyleBackColor = True
        '
        'chk_HienKLVT
        '
        Me.chk_HienKLVT.AutoSize = True
        Me.chk_HienKLVT.Checked = True
        Me.chk_HienKLVT.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienKLVT.Location = New System.Drawing.Point(22, 104)
        Me.chk_HienKLVT.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienKLVT.Name = "chk_HienKLVT"
        Me.chk_HienKLVT.Size = New System.Drawing.Size(67, 21)
        Me.chk_HienKLVT.TabIndex = 5
        Me.chk_HienKLVT.Text = "Vật tư"
        Me.chk_HienKLVT.UseVisualStyleBackColor = True
        '
        'chk_HienKLHS
        '
        Me.chk_HienKLHS.AutoSize = True
        Me.chk_HienKLHS.Location = New System.Drawing.Point(22, 76)
        Me.chk_HienKLHS.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienKLHS.Name = "chk_HienKLHS"
        Me.chk_HienKLHS.Size = New System.Drawing.Size(67, 21)
        Me.chk_HienKLHS.TabIndex = 4
        Me.chk_HienKLHS.Text = "Hệ số"
        Me.chk_HienKLHS.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Gray
        Me.Label6.Location = New System.Drawing.Point(731, 26)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(1, 220)
        Me.Label6.TabIndex = 44
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Gray
        Me.Label5.Location = New System.Drawing.Point(555, 26)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(1, 220)
        Me.Label5.TabIndex = 43
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Gray
        Me.Label4.Location = New System.Drawing.Point(353, 26)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(1, 220)
        Me.Label4.TabIndex = 42
        '
        'chk_HienCLGHT_CL
        '
        Me.chk_HienCLGHT_CL.AutoSize = True
        Me.chk_HienCLGHT_CL.Checked = True
        Me.chk_HienCLGHT_CL.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienCLGHT_CL.Location = New System.Drawing.Point(20, 22)
        Me.chk_HienCLGHT_CL.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienCLGHT_CL.Name = "chk_HienCLGHT_CL"
        Me.chk_HienCLGHT_CL.Size = New System.Drawing.Size(101, 21)
        Me.chk_HienCLGHT_CL.TabIndex = 10
        Me.chk_HienCLGHT_CL.Text = "Chênh lệch"
        Me.chk_HienCLGHT_CL.UseVisualStyleBackColor = True
        '
        'chk_HienCLGHT_TT
        '
        Me.chk_HienCLGHT_TT.AutoSize = True
        Me.chk_HienCLGHT_TT.Checked = True
        Me.chk_HienCLGHT_TT.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienCLGHT_TT.Location = New System.Drawing.Point(20, 50)
        Me.chk_HienCLGHT_TT.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienCLGHT_TT.Name = "chk_HienCLGHT_TT"
        Me.chk_HienCLGHT_TT.Size = New System.Drawing.Size(98, 21)
        Me.chk_HienCLGHT_TT.TabIndex = 11
        Me.chk_HienCLGHT_TT.Text = "Thành tiền"
        Me.chk_HienCLGHT_TT.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Gray
        Me.Label1.Location = New System.Drawing.Point(168, 26)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(1, 220)
        Me.Label1.TabIndex = 31
        '
        'chk_HienGHT_GiaHT
        '
        Me.chk_HienGHT_GiaHT.AutoSize = True
        Me.chk_HienGHT_GiaHT.Checked = True
        Me.chk_HienGHT_GiaHT.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienGHT_GiaHT.Location = New System.Drawing.Point(20, 26)
        Me.chk_HienGHT_GiaHT.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienGHT_GiaHT.Name = "chk_HienGHT_GiaHT"
        Me.chk_HienGHT_GiaHT.Size = New System.Drawing.Size(75, 21)
        Me.chk_HienGHT_GiaHT.TabIndex = 13
        Me.chk_HienGHT_GiaHT.Text = "Giá HT"
        Me.chk_HienGHT_GiaHT.UseVisualStyleBackColor = True
        '
        'chk_HienGHT_TT
        '
        Me.chk_HienGHT_TT.AutoSize = True
        Me.chk_HienGHT_TT.Location = New System.Drawing.Point(20, 54)
        Me.chk_HienGHT_TT.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienGHT_TT.Name = "chk_HienGHT_TT"
        Me.chk_HienGHT_TT.Size = New System.Drawing.Size(98, 21)
        Me.chk_HienGHT_TT.TabIndex = 14
        Me.chk_HienGHT_TT.Text = "Thành tiền"
        Me.chk_HienGHT_TT.UseVisualStyleBackColor = True
        '
        'chk_AutoHideAHCot
        '
        Me.chk_AutoHideAHCot.BackColor = System.Drawing.SystemColors.Desktop
        Me.chk_AutoHideAHCot.Checked = True
        Me.chk_AutoHideAHCot.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_AutoHideAHCot.Font = New System.Drawing.Font("Tahoma", 7.5!)
        Me.chk_AutoHideAHCot.ForeColor = System.Drawing.Color.White
        Me.chk_AutoHideAHCot.Location = New System.Drawing.Point(813, 1)
        Me.chk_AutoHideAHCot.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_AutoHideAHCot.Name = "chk_AutoHideAHCot"
        Me.chk_AutoHideAHCot.Size = New System.Drawing.Size(95, 17)
        Me.chk_AutoHideAHCot.TabIndex = 22
        Me.chk_AutoHideAHCot.Text = "Auto Hide"
        Me.chk_AutoHideAHCot.UseVisualStyleBackColor = False
        '
        'chk_AutoChangeColumnHeader
        '
        Me.chk_AutoChangeColumnHeader.AutoSize = True
        Me.chk_AutoChangeColumnHeader.Checked = True
        Me.chk_AutoChangeColumnHeader.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_AutoChangeColumnHeader.Location = New System.Drawing.Point(17, 265)
        Me.chk_AutoChangeColumnHeader.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_AutoChangeColumnHeader.Name = "chk_AutoChangeColumnHeader"
        Me.chk_AutoChangeColumnHeader.Size = New System.Drawing.Size(216, 21)
        Me.chk_AutoChangeColumnHeader.TabIndex = 21
        Me.chk_AutoChangeColumnHeader.Text = "Đổi tiêu đề cột theo ngữ cảnh"
        Me.chk_AutoChangeColumnHeader.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Gray
        Me.Label3.Location = New System.Drawing.Point(11, 257)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(884, 1)
        Me.Label3.TabIndex = 20
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Desktop
        Me.Label2.Cursor = System.Windows.Forms.Cursors.SizeAll
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(1, 1)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(906, 17)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "Ẩn / hiện cột:"
        '
        'Pic_Main
        '
        Me.Pic_Main.ContextMenuStrip = Me.CMS_Grid
        Me.Pic_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Pic_Main.Location = New System.Drawing.Point(0, 0)
        Me.Pic_Main.Margin = New System.Windows.Forms.Padding(4)
        Me.Pic_Main.Name = "Pic_Main"
        Me.Pic_Main.Size = New System.Drawing.Size(1357, 587)
        Me.Pic_Main.TabIndex = 5
        Me.Pic_Main.TabStop = False
        '
        'pn_Right
        '
        Me.pn_Right.Controls.Add(Me.VScrollBar1)
        Me.pn_Right.Dock = System.Windows.Forms.DockStyle.Right
        Me.pn_Right.Location = New System.Drawing.Point(1357, 0)
        Me.pn_Right.Margin = New System.Windows.Forms.Padding(4)
        Me.pn_Right.Name = "pn_Right"
        Me.pn_Right.Size = New System.Drawing.Size(23, 587)
        Me.pn_Right.TabIndex = 11
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.chk_HienGHT_GiaHT)
        Me.GroupBox8.Controls.Add(Me.chk_HienGHT_TT)
        Me.GroupBox8.Location = New System.Drawing.Point(741, 26)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(147, 82)
        Me.GroupBox8.TabIndex = 52
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Đơn giá hiện trường"
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.chk_HienCLGHT_CL)
        Me.GroupBox9.Controls.Add(Me.chk_HienCLGHT_TT)
        Me.GroupBox9.Location = New System.Drawing.Point(741, 127)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(147, 100)
        Me.GroupBox9.TabIndex = 53
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "Chênh lệch giá HT"
        '
        'GridTHVL
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pn_Right)
        Me.Controls.Add(Me.pn_Bottom)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "GridTHVL"
        Me.Size = New System.Drawing.Size(1380, 608)
        Me.pn_Bottom.ResumeLayout(False)
        Me.pn_Bottom.PerformLayout()
        CType(Me.pic_AnHienCot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CMS_Grid.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.pn_ShowHideColumns.ResumeLayout(False)
        Me.pn_ShowHideColumns.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pn_Right.ResumeLayout(False)
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
