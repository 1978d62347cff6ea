Partial Class GridTHNC
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.CMS_Grid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnu_BangKLVTChiTiet = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_BangKLVT = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_BangGiaGoc = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_BangGiaTB = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_BangCLGiaTB = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_BangGiaHT = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_bangGiaHTChiTiet = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_BangCLGiaHT = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_BangDayDu = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_BangKhac = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_HienKLChiTiet = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_HienSTTCV = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_HienMSCV = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_HienDVCV = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_TuyChonAnHienCot = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.pn_ShowHideColumns = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.chk_HienCotHeSo = New System.Windows.Forms.CheckBox()
        Me.pn_CLGHT_Chks = New System.Windows.Forms.Panel()
        Me.chk_HienCLGHT_CL = New System.Windows.Forms.CheckBox()
        Me.chk_HienCLGHT_TT = New System.Windows.Forms.CheckBox()
        Me.chk_HienCLGHT = New System.Windows.Forms.CheckBox()
        Me.pn_CLGTB_Chks = New System.Windows.Forms.Panel()
        Me.chk_HienCLGTB_CL = New System.Windows.Forms.CheckBox()
        Me.chk_HienCLGTB_TT = New System.Windows.Forms.CheckBox()
        Me.chk_HienCLGTB = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pn_GHT_Chks = New System.Windows.Forms.Panel()
        Me.chk_HienGHT_GiaHT = New System.Windows.Forms.CheckBox()
        Me.chk_HienGHT_TT = New System.Windows.Forms.CheckBox()
        Me.pn_GTB_Chks = New System.Windows.Forms.Panel()
        Me.chk_HienGTB_GiaTB = New System.Windows.Forms.CheckBox()
        Me.chk_HienGTB_TT = New System.Windows.Forms.CheckBox()
        Me.pn_GG_Chks = New System.Windows.Forms.Panel()
        Me.chk_HienGG_GiaGoc = New System.Windows.Forms.CheckBox()
        Me.chk_HienGG_TT = New System.Windows.Forms.CheckBox()
        Me.pn_KL_Chks = New System.Windows.Forms.Panel()
        Me.chk_HienKLTC = New System.Windows.Forms.CheckBox()
        Me.chk_HienKLDM = New System.Windows.Forms.CheckBox()
        Me.chk_HienKLHS = New System.Windows.Forms.CheckBox()
        Me.chk_HienKLVT = New System.Windows.Forms.CheckBox()
        Me.chk_HienGHT = New System.Windows.Forms.CheckBox()
        Me.chk_HienGTB = New System.Windows.Forms.CheckBox()
        Me.chk_HienGG = New System.Windows.Forms.CheckBox()
        Me.chk_HienKL = New System.Windows.Forms.CheckBox()
        Me.chk_AutoHideAHCot = New System.Windows.Forms.CheckBox()
        Me.chk_AutoChangeColumnHeader = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txt_Focus = New System.Windows.Forms.TextBox()
        Me.Pic_Main = New System.Windows.Forms.PictureBox()
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar()
        Me.pn_Right = New System.Windows.Forms.Panel()
        Me.pn_Bottom = New System.Windows.Forms.Panel()
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar()
        Me.chk_HienDVCV = New System.Windows.Forms.CheckBox()
        Me.chk_HienMSCV = New System.Windows.Forms.CheckBox()
        Me.chk_HienSTTCV = New System.Windows.Forms.CheckBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.chk_HienCV = New System.Windows.Forms.CheckBox()
        Me.pic_AnHienCot = New System.Windows.Forms.PictureBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.mnu_ChiHienVTCoCL = New System.Windows.Forms.ToolStripMenuItem()
        Me.CMS_Grid.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pn_ShowHideColumns.SuspendLayout()
        Me.pn_CLGHT_Chks.SuspendLayout()
        Me.pn_CLGTB_Chks.SuspendLayout()
        Me.pn_GHT_Chks.SuspendLayout()
        Me.pn_GTB_Chks.SuspendLayout()
        Me.pn_GG_Chks.SuspendLayout()
        Me.pn_KL_Chks.SuspendLayout()
        CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pn_Right.SuspendLayout()
        Me.pn_Bottom.SuspendLayout()
        CType(Me.pic_AnHienCot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CMS_Grid
        '
        Me.CMS_Grid.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.CMS_Grid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_BangKLVTChiTiet, Me.mnu_BangKLVT, Me.mnu_BangGiaGoc, Me.mnu_BangGiaTB, Me.mnu_BangCLGiaTB, Me.mnu_BangGiaHT, Me.mnu_bangGiaHTChiTiet, Me.mnu_BangCLGiaHT, Me.mnu_BangDayDu, Me.mnu_BangKhac, Me.ToolStripSeparator1, Me.mnu_HienKLChiTiet, Me.mnu_HienSTTCV, Me.mnu_HienMSCV, Me.mnu_HienDVCV, Me.ToolStripSeparator2, Me.mnu_ChiHienVTCoCL, Me.mnu_TuyChonAnHienCot})
        Me.CMS_Grid.Name = "CMS_Grid"
        Me.CMS_Grid.Size = New System.Drawing.Size(253, 390)
        '
        'mnu_BangKLVTChiTiet
        '
        Me.mnu_BangKLVTChiTiet.Name = "mnu_BangKLVTChiTiet"
        Me.mnu_BangKLVTChiTiet.Size = New System.Drawing.Size(252, 22)
        Me.mnu_BangKLVTChiTiet.Text = "1) Bảng khối lượng chi tiết"
        '
        'mnu_BangKLVT
        '
        Me.mnu_BangKLVT.Name = "mnu_BangKLVT"
        Me.mnu_BangKLVT.Size = New System.Drawing.Size(252, 22)
        Me.mnu_BangKLVT.Text = "2) Bảng khối lượng rút gọn"
        '
        'mnu_BangGiaGoc
        '
        Me.mnu_BangGiaGoc.Name = "mnu_BangGiaGoc"
        Me.mnu_BangGiaGoc.Size = New System.Drawing.Size(252, 22)
        Me.mnu_BangGiaGoc.Text = "3) Bảng giá gốc"
        '
        'mnu_BangGiaTB
        '
        Me.mnu_BangGiaTB.Name = "mnu_BangGiaTB"
        Me.mnu_BangGiaTB.Size = New System.Drawing.Size(252, 22)
        Me.mnu_BangGiaTB.Text = "...) Bảng giá thông báo"
        Me.mnu_BangGiaTB.Visible = False
        '
        'mnu_BangCLGiaTB
        '
        Me.mnu_BangCLGiaTB.Name = "mnu_BangCLGiaTB"
        Me.mnu_BangCLGiaTB.Size = New System.Drawing.Size(252, 22)
        Me.mnu_BangCLGiaTB.Text = "...) Bảng chênh lệch giá TB"
        Me.mnu_BangCLGiaTB.Visible = False
        '
        'mnu_BangGiaHT
        '
        Me.mnu_BangGiaHT.Name = "mnu_BangGiaHT"
        Me.mnu_BangGiaHT.Size = New System.Drawing.Size(252, 22)
        Me.mnu_BangGiaHT.Text = "4) Bảng giá hiện trường"
        '
        'mnu_bangGiaHTChiTiet
        '
        Me.mnu_bangGiaHTChiTiet.Name = "mnu_bangGiaHTChiTiet"
        Me.mnu_bangGiaHTChiTiet.Size = New System.Drawing.Size(252, 22)
        Me.mnu_bangGiaHTChiTiet.Text = "5) Bảng giá HT có hệ số"
        '
        'mnu_BangCLGiaHT
        '
        Me.mnu_BangCLGiaHT.Name = "mnu_BangCLGiaHT"
        Me.mnu_BangCLGiaHT.Size = New System.Drawing.Size(252, 22)
        Me.mnu_BangCLGiaHT.Text = "6) Bảng chênh lệch giá HT"
        '
        'mnu_BangDayDu
        '
        Me.mnu_BangDayDu.Name = "mnu_BangDayDu"
        Me.mnu_BangDayDu.Size = New System.Drawing.Size(252, 22)
        Me.mnu_BangDayDu.Text = "6) Bảng tổng hợp nhân công đầy đủ"
        '
        'mnu_BangKhac
        '
        Me.mnu_BangKhac.Name = "mnu_BangKhac"
        Me.mnu_BangKhac.Size = New System.Drawing.Size(252, 22)
        Me.mnu_BangKhac.Text = "Các bảng khác..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(249, 6)
        '
        'mnu_HienKLChiTiet
        '
        Me.mnu_HienKLChiTiet.CheckOnClick = True
        Me.mnu_HienKLChiTiet.Name = "mnu_HienKLChiTiet"
        Me.mnu_HienKLChiTiet.Size = New System.Drawing.Size(252, 22)
        Me.mnu_HienKLChiTiet.Text = "Hiện khối lượng chi tiết"
        '
        'mnu_HienSTTCV
        '
        Me.mnu_HienSTTCV.CheckOnClick = True
        Me.mnu_HienSTTCV.Enabled = False
        Me.mnu_HienSTTCV.Name = "mnu_HienSTTCV"
        Me.mnu_HienSTTCV.Size = New System.Drawing.Size(252, 22)
        Me.mnu_HienSTTCV.Text = "Hiện STT công việc"
        '
        'mnu_HienMSCV
        '
        Me.mnu_HienMSCV.CheckOnClick = True
        Me.mnu_HienMSCV.Enabled = False
        Me.mnu_HienMSCV.Name = "mnu_HienMSCV"
        Me.mnu_HienMSCV.Size = New System.Drawing.Size(252, 22)
        Me.mnu_HienMSCV.Text = "Hiện mã công việc"
        '
        'mnu_HienDVCV
        '
        Me.mnu_HienDVCV.CheckOnClick = True
        Me.mnu_HienDVCV.Enabled = False
        Me.mnu_HienDVCV.Name = "mnu_HienDVCV"
        Me.mnu_HienDVCV.Size = New System.Drawing.Size(252, 22)
        Me.mnu_HienDVCV.Text = "Hiện đơn vị công việc"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(249, 6)
        '
        'mnu_TuyChonAnHienCot
        '
        Me.mnu_TuyChonAnHienCot.Name = "mnu_TuyChonAnHienCot"
        Me.mnu_TuyChonAnHienCot.Size = New System.Drawing.Size(252, 22)
        Me.mnu_TuyChonAnHienCot.Text = "Tùy chọn ẩn / hiện cột"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.pn_ShowHideColumns)
        Me.Panel1.Controls.Add(Me.txt_Focus)
        Me.Panel1.Controls.Add(Me.Pic_Main)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1018, 477)
        Me.Panel1.TabIndex = 16
        '
        'pn_ShowHideColumns
        '
        Me.pn_ShowHideColumns.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(234, Byte), Integer), CType(CType(234, Byte), Integer))
        Me.pn_ShowHideColumns.Controls.Add(Me.Label4)
        Me.pn_ShowHideColumns.Controls.Add(Me.Label6)
        Me.pn_ShowHideColumns.Controls.Add(Me.chk_HienCotHeSo)
        Me.pn_ShowHideColumns.Controls.Add(Me.pn_CLGHT_Chks)
        Me.pn_ShowHideColumns.Controls.Add(Me.chk_HienCLGHT)
        Me.pn_ShowHideColumns.Controls.Add(Me.pn_CLGTB_Chks)
        Me.pn_ShowHideColumns.Controls.Add(Me.chk_HienCLGTB)
        Me.pn_ShowHideColumns.Controls.Add(Me.Label1)
        Me.pn_ShowHideColumns.Controls.Add(Me.pn_GHT_Chks)
        Me.pn_ShowHideColumns.Controls.Add(Me.pn_GTB_Chks)
        Me.pn_ShowHideColumns.Controls.Add(Me.pn_GG_Chks)
        Me.pn_ShowHideColumns.Controls.Add(Me.pn_KL_Chks)
        Me.pn_ShowHideColumns.Controls.Add(Me.chk_HienGHT)
        Me.pn_ShowHideColumns.Controls.Add(Me.chk_HienGTB)
        Me.pn_ShowHideColumns.Controls.Add(Me.chk_HienGG)
        Me.pn_ShowHideColumns.Controls.Add(Me.chk_HienKL)
        Me.pn_ShowHideColumns.Controls.Add(Me.chk_AutoHideAHCot)
        Me.pn_ShowHideColumns.Controls.Add(Me.chk_AutoChangeColumnHeader)
        Me.pn_ShowHideColumns.Controls.Add(Me.Label3)
        Me.pn_ShowHideColumns.Controls.Add(Me.Label2)
        Me.pn_ShowHideColumns.Cursor = System.Windows.Forms.Cursors.Default
        Me.pn_ShowHideColumns.Location = New System.Drawing.Point(259, 13)
        Me.pn_ShowHideColumns.Name = "pn_ShowHideColumns"
        Me.pn_ShowHideColumns.Padding = New System.Windows.Forms.Padding(1)
        Me.pn_ShowHideColumns.Size = New System.Drawing.Size(423, 242)
        Me.pn_ShowHideColumns.TabIndex = 9
        Me.pn_ShowHideColumns.Visible = False
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Gray
        Me.Label4.Location = New System.Drawing.Point(416, 21)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(1, 179)
        Me.Label4.TabIndex = 49
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Gray
        Me.Label6.Location = New System.Drawing.Point(263, 21)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(1, 179)
        Me.Label6.TabIndex = 49
        '
        'chk_HienCotHeSo
        '
        Me.chk_HienCotHeSo.AutoSize = True
        Me.chk_HienCotHeSo.Location = New System.Drawing.Point(281, 23)
        Me.chk_HienCotHeSo.Name = "chk_HienCotHeSo"
        Me.chk_HienCotHeSo.Size = New System.Drawing.Size(71, 17)
        Me.chk_HienCotHeSo.TabIndex = 44
        Me.chk_HienCotHeSo.Text = "Cột hệ số"
        Me.chk_HienCotHeSo.UseVisualStyleBackColor = True
        '
        'pn_CLGHT_Chks
        '
        Me.pn_CLGHT_Chks.Controls.Add(Me.chk_HienCLGHT_CL)
        Me.pn_CLGHT_Chks.Controls.Add(Me.chk_HienCLGHT_TT)
        Me.pn_CLGHT_Chks.Enabled = False
        Me.pn_CLGHT_Chks.Location = New System.Drawing.Point(308, 142)
        Me.pn_CLGHT_Chks.Name = "pn_CLGHT_Chks"
        Me.pn_CLGHT_Chks.Size = New System.Drawing.Size(93, 46)
        Me.pn_CLGHT_Chks.TabIndex = 37
        '
        'chk_HienCLGHT_CL
        '
        Me.chk_HienCLGHT_CL.AutoSize = True
        Me.chk_HienCLGHT_CL.Checked = True
        Me.chk_HienCLGHT_CL.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienCLGHT_CL.Location = New System.Drawing.Point(0, 0)
        Me.chk_HienCLGHT_CL.Name = "chk_HienCLGHT_CL"
        Me.chk_HienCLGHT_CL.Size = New System.Drawing.Size(80, 17)
        Me.chk_HienCLGHT_CL.TabIndex = 10
        Me.chk_HienCLGHT_CL.Text = "Chênh lệch"
        Me.chk_HienCLGHT_CL.UseVisualStyleBackColor = True
        '
        'chk_HienCLGHT_TT
        '
        Me.chk_HienCLGHT_TT.AutoSize = True
        Me.chk_HienCLGHT_TT.Checked = True
        Me.chk_HienCLGHT_TT.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienCLGHT_TT.Location = New System.Drawing.Point(0, 23)
        Me.chk_HienCLGHT_TT.Name = "chk_HienCLGHT_TT"
        Me.chk_HienCLGHT_TT.Size = New System.Drawing.Size(77, 17)
        Me.chk_HienCLGHT_TT.TabIndex = 11
        Me.chk_HienCLGHT_TT.Text = "Thành tiền"
        Me.chk_HienCLGHT_TT.UseVisualStyleBackColor = True
        '
        'chk_HienCLGHT
        '
        Me.chk_HienCLGHT.AutoSize = True
        Me.chk_HienCLGHT.Checked = True
        Me.chk_HienCLGHT.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienCLGHT.Location = New System.Drawing.Point(281, 119)
        Me.chk_HienCLGHT.Name = "chk_HienCLGHT"
        Me.chk_HienCLGHT.Size = New System.Drawing.Size(115, 17)
        Me.chk_HienCLGHT.TabIndex = 36
        Me.chk_HienCLGHT.Text = "Chênh lệch giá HT"
        Me.chk_HienCLGHT.UseVisualStyleBackColor = True
        '
        'pn_CLGTB_Chks
        '
        Me.pn_CLGTB_Chks.Controls.Add(Me.chk_HienCLGTB_CL)
        Me.pn_CLGTB_Chks.Controls.Add(Me.chk_HienCLGTB_TT)
        Me.pn_CLGTB_Chks.Enabled = False
        Me.pn_CLGTB_Chks.Location = New System.Drawing.Point(160, 121)
        Me.pn_CLGTB_Chks.Name = "pn_CLGTB_Chks"
        Me.pn_CLGTB_Chks.Size = New System.Drawing.Size(93, 46)
        Me.pn_CLGTB_Chks.TabIndex = 33
        '
        'chk_HienCLGTB_CL
        '
        Me.chk_HienCLGTB_CL.AutoSize = True
        Me.chk_HienCLGTB_CL.Checked = True
        Me.chk_HienCLGTB_CL.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienCLGTB_CL.Location = New System.Drawing.Point(0, 0)
        Me.chk_HienCLGTB_CL.Name = "chk_HienCLGTB_CL"
        Me.chk_HienCLGTB_CL.Size = New System.Drawing.Size(80, 17)
        Me.chk_HienCLGTB_CL.TabIndex = 10
        Me.chk_HienCLGTB_CL.Text = "Chênh lệch"
        Me.chk_HienCLGTB_CL.UseVisualStyleBackColor = True
        '
        'chk_HienCLGTB_TT
        '
        Me.chk_HienCLGTB_TT.AutoSize = True
        Me.chk_HienCLGTB_TT.Checked = True
        Me.chk_HienCLGTB_TT.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienCLGTB_TT.Location = New System.Drawing.Point(0, 23)
        Me.chk_HienCLGTB_TT.Name = "chk_HienCLGTB_TT"
        Me.chk_HienCLGTB_TT.Size = New System.Drawing.Size(77, 17)
        Me.chk_HienCLGTB_TT.TabIndex = 11
        Me.chk_HienCLGTB_TT.Text = "Thành tiền"
        Me.chk_HienCLGTB_TT.UseVisualStyleBackColor = True
        '
        'chk_HienCLGTB
        '
        Me.chk_HienCLGTB.AutoSize = True
        Me.chk_HienCLGTB.Location = New System.Drawing.Point(133, 98)
        Me.chk_HienCLGTB.Name = "chk_HienCLGTB"
        Me.chk_HienCLGTB.Size = New System.Drawing.Size(114, 17)
        Me.chk_HienCLGTB.TabIndex = 32
        Me.chk_HienCLGTB.Text = "Chênh lệch giá TB"
        Me.chk_HienCLGTB.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Gray
        Me.Label1.Location = New System.Drawing.Point(126, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(1, 154)
        Me.Label1.TabIndex = 31
        '
        'pn_GHT_Chks
        '
        Me.pn_GHT_Chks.Controls.Add(Me.chk_HienGHT_GiaHT)
        Me.pn_GHT_Chks.Controls.Add(Me.chk_HienGHT_TT)
        Me.pn_GHT_Chks.Location = New System.Drawing.Point(308, 63)
        Me.pn_GHT_Chks.Name = "pn_GHT_Chks"
        Me.pn_GHT_Chks.Size = New System.Drawing.Size(83, 46)
        Me.pn_GHT_Chks.TabIndex = 30
        '
        'chk_HienGHT_GiaHT
        '
        Me.chk_HienGHT_GiaHT.AutoSize = True
        Me.chk_HienGHT_GiaHT.Checked = True
        Me.chk_HienGHT_GiaHT.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienGHT_GiaHT.Location = New System.Drawing.Point(0, 0)
        Me.chk_HienGHT_GiaHT.Name = "chk_HienGHT_GiaHT"
        Me.chk_HienGHT_GiaHT.Size = New System.Drawing.Size(60, 17)
        Me.chk_HienGHT_GiaHT.TabIndex = 13
        Me.chk_HienGHT_GiaHT.Text = "Giá HT"
        Me.chk_HienGHT_GiaHT.UseVisualStyleBackColor = True
        '
        'chk_HienGHT_TT
        '
        Me.chk_HienGHT_TT.AutoSize = True
        Me.chk_HienGHT_TT.Location = New System.Drawing.Point(0, 23)
        Me.chk_HienGHT_TT.Name = "chk_HienGHT_TT"
        Me.chk_HienGHT_TT.Size = New System.Drawing.Size(77, 17)
        Me.chk_HienGHT_TT.TabIndex = 14
        Me.chk_HienGHT_TT.Text = "Thành tiền"
        Me.chk_HienGHT_TT.UseVisualStyleBackColor = True
        '
        'pn_GTB_Chks
        '
        Me.pn_GTB_Chks.Controls.Add(Me.chk_HienGTB_GiaTB)
        Me.pn_GTB_Chks.Controls.Add(Me.chk_HienGTB_TT)
        Me.pn_GTB_Chks.Enabled = False
        Me.pn_GTB_Chks.Location = New System.Drawing.Point(160, 46)
        Me.pn_GTB_Chks.Name = "pn_GTB_Chks"
        Me.pn_GTB_Chks.Size = New System.Drawing.Size(93, 46)
        Me.pn_GTB_Chks.TabIndex = 29
        '
        'chk_HienGTB_GiaTB
        '
        Me.chk_HienGTB_GiaTB.AutoSize = True
        Me.chk_HienGTB_GiaTB.Checked = True
        Me.chk_HienGTB_GiaTB.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienGTB_GiaTB.Location = New System.Drawing.Point(0, 0)
        Me.chk_HienGTB_GiaTB.Name = "chk_HienGTB_GiaTB"
        Me.chk_HienGTB_GiaTB.Size = New System.Drawing.Size(59, 17)
        Me.chk_HienGTB_GiaTB.TabIndex = 10
        Me.chk_HienGTB_GiaTB.Text = "Giá TB"
        Me.chk_HienGTB_GiaTB.UseVisualStyleBackColor = True
        '
        'chk_HienGTB_TT
        '
        Me.chk_HienGTB_TT.AutoSize = True
        Me.chk_HienGTB_TT.Checked = True
        Me.chk_HienGTB_TT.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienGTB_TT.Location = New System.Drawing.Point(0, 23)
        Me.chk_HienGTB_TT.Name = "chk_HienGTB_TT"
        Me.chk_HienGTB_TT.Size = New System.Drawing.Size(77, 17)
        Me.chk_HienGTB_TT.TabIndex = 11
        Me.chk_HienGTB_TT.Text = "Thành tiền"
        Me.chk_HienGTB_TT.UseVisualStyleBackColor = True
        '
        'pn_GG_Chks
        '
        Me.pn_GG_Chks.Controls.Add(Me.chk_HienGG_GiaGoc)
        Me.pn_GG_Chks.Controls.Add(Me.chk_HienGG_TT)
        Me.pn_GG_Chks.Enabled = False
        Me.pn_GG_Chks.Location = New System.Drawing.Point(31, 160)
        Me.pn_GG_Chks.Name = "pn_GG_Chks"
        Me.pn_GG_Chks.Size = New System.Drawing.Size(97, 46)
        Me.pn_GG_Chks.TabIndex = 28
        '
        'chk_HienGG_GiaGoc
        '
        Me.chk_HienGG_GiaGoc.AutoSize = True
        Me.chk_HienGG_GiaGoc.Checked = True
        Me.chk_HienGG_GiaGoc.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienGG_GiaGoc.Location = New System.Drawing.Point(0, 0)
        Me.chk_HienGG_GiaGoc.Name = "chk_HienGG_GiaGoc"
        Me.chk_HienGG_GiaGoc.Size = New System.Drawing.Size(63, 17)
        Me.chk_HienGG_GiaGoc.TabIndex = 7
        Me.chk_HienGG_GiaGoc.Text = "Giá gốc"
        Me.chk_HienGG_GiaGoc.UseVisualStyleBackColor = True
        '
        'chk_HienGG_TT
        '
        Me.chk_HienGG_TT.AutoSize = True
        Me.chk_HienGG_TT.Checked = True
        Me.chk_HienGG_TT.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienGG_TT.Location = New System.Drawing.Point(0, 23)
        Me.chk_HienGG_TT.Name = "chk_HienGG_TT"
        Me.chk_HienGG_TT.Size = New System.Drawing.Size(77, 17)
        Me.chk_HienGG_TT.TabIndex = 8
        Me.chk_HienGG_TT.Text = "Thành tiền"
        Me.chk_HienGG_TT.UseVisualStyleBackColor = True
        '
        'pn_KL_Chks
        '
        Me.pn_KL_Chks.Controls.Add(Me.chk_HienKLTC)
        Me.pn_KL_Chks.Controls.Add(Me.chk_HienKLDM)
        Me.pn_KL_Chks.Controls.Add(Me.chk_HienKLHS)
        Me.pn_KL_Chks.Controls.Add(Me.chk_HienKLVT)
        Me.pn_KL_Chks.Location = New System.Drawing.Point(37, 44)
        Me.pn_KL_Chks.Name = "pn_KL_Chks"
        Me.pn_KL_Chks.Size = New System.Drawing.Size(77, 89)
        Me.pn_KL_Chks.TabIndex = 27
        '
        'chk_HienKLTC
        '
        Me.chk_HienKLTC.AutoSize = True
        Me.chk_HienKLTC.Location = New System.Drawing.Point(0, 0)
        Me.chk_HienKLTC.Name = "chk_HienKLTC"
        Me.chk_HienKLTC.Size = New System.Drawing.Size(68, 17)
        Me.chk_HienKLTC.TabIndex = 2
        Me.chk_HienKLTC.Text = "Thi công"
        Me.chk_HienKLTC.UseVisualStyleBackColor = True
        '
        'chk_HienKLDM
        '
        Me.chk_HienKLDM.AutoSize = True
        Me.chk_HienKLDM.Location = New System.Drawing.Point(0, 23)
        Me.chk_HienKLDM.Name = "chk_HienKLDM"
        Me.chk_HienKLDM.Size = New System.Drawing.Size(71, 17)
        Me.chk_HienKLDM.TabIndex = 3
        Me.chk_HienKLDM.Text = "Định mức"
        Me.chk_HienKLDM.UseVisualStyleBackColor = True
        '
        'chk_HienKLHS
        '
        Me.chk_HienKLHS.AutoSize = True
        Me.chk_HienKLHS.Location = New System.Drawing.Point(0, 46)
        Me.chk_HienKLHS.Name = "chk_HienKLHS"
        Me.chk_HienKLHS.Size = New System.Drawing.Size(54, 17)
        Me.chk_HienKLHS.TabIndex = 4
        Me.chk_HienKLHS.Text = "Hệ số"
        Me.chk_HienKLHS.UseVisualStyleBackColor = True
        '
        'chk_HienKLVT
        '
        Me.chk_HienKLVT.AutoSize = True
        Me.chk_HienKLVT.Checked = True
        Me.chk_HienKLVT.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienKLVT.Location = New System.Drawing.Point(0, 69)
        Me.chk_HienKLVT.Name = "chk_HienKLVT"
        Me.chk_HienKLVT.Size = New System.Drawing.Size(54, 17)
        Me.chk_HienKLVT.TabIndex = 5
        Me.chk_HienKLVT.Text = "Vật tư"
        Me.chk_HienKLVT.UseVisualStyleBackColor = True
        '
        'chk_HienGHT
        '
        Me.chk_HienGHT.AutoSize = True
        Me.chk_HienGHT.Checked = True
        Me.chk_HienGHT.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienGHT.Location = New System.Drawing.Point(281, 44)
        Me.chk_HienGHT.Name = "chk_HienGHT"
        Me.chk_HienGHT.Size = New System.Drawing.Size(119, 17)
        Me.chk_HienGHT.TabIndex = 26
        Me.chk_HienGHT.Text = "Đơn giá hiện trường"
        Me.chk_HienGHT.UseVisualStyleBackColor = True
        '
        'chk_HienGTB
        '
        Me.chk_HienGTB.AutoSize = True
        Me.chk_HienGTB.Location = New System.Drawing.Point(133, 23)
        Me.chk_HienGTB.Name = "chk_HienGTB"
        Me.chk_HienGTB.Size = New System.Drawing.Size(114, 17)
        Me.chk_HienGTB.TabIndex = 25
        Me.chk_HienGTB.Text = "Đơn giá thông báo"
        Me.chk_HienGTB.UseVisualStyleBackColor = True
        '
        'chk_HienGG
        '
        Me.chk_HienGG.AutoSize = True
        Me.chk_HienGG.Checked = True
        Me.chk_HienGG.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienGG.Location = New System.Drawing.Point(4, 139)
        Me.chk_HienGG.Name = "chk_HienGG"
        Me.chk_HienGG.Size = New System.Drawing.Size(84, 17)
        Me.chk_HienGG.TabIndex = 24
        Me.chk_HienGG.Text = "Đơn giá gốc"
        Me.chk_HienGG.UseVisualStyleBackColor = True
        '
        'chk_HienKL
        '
        Me.chk_HienKL.AutoSize = True
        Me.chk_HienKL.Checked = True
        Me.chk_HienKL.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienKL.Location = New System.Drawing.Point(10, 23)
        Me.chk_HienKL.Name = "chk_HienKL"
        Me.chk_HienKL.Size = New System.Drawing.Size(76, 17)
        Me.chk_HienKL.TabIndex = 23
        Me.chk_HienKL.Text = "Khối lượng"
        Me.chk_HienKL.UseVisualStyleBackColor = True
        '
        'chk_AutoHideAHCot
        '
        Me.chk_AutoHideAHCot.BackColor = System.Drawing.SystemColors.Desktop
        Me.chk_AutoHideAHCot.Checked = True
        Me.chk_AutoHideAHCot.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_AutoHideAHCot.Font = New System.Drawing.Font("Tahoma", 7.5!)
        Me.chk_AutoHideAHCot.ForeColor = System.Drawing.Color.White
        Me.chk_AutoHideAHCot.Location = New System.Drawing.Point(340, 0)
        Me.chk_AutoHideAHCot.Name = "chk_AutoHideAHCot"
        Me.chk_AutoHideAHCot.Size = New System.Drawing.Size(71, 14)
        Me.chk_AutoHideAHCot.TabIndex = 22
        Me.chk_AutoHideAHCot.Text = "Auto Hide"
        Me.chk_AutoHideAHCot.UseVisualStyleBackColor = False
        '
        'chk_AutoChangeColumnHeader
        '
        Me.chk_AutoChangeColumnHeader.AutoSize = True
        Me.chk_AutoChangeColumnHeader.Checked = True
        Me.chk_AutoChangeColumnHeader.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_AutoChangeColumnHeader.Location = New System.Drawing.Point(13, 218)
        Me.chk_AutoChangeColumnHeader.Name = "chk_AutoChangeColumnHeader"
        Me.chk_AutoChangeColumnHeader.Size = New System.Drawing.Size(168, 17)
        Me.chk_AutoChangeColumnHeader.TabIndex = 21
        Me.chk_AutoChangeColumnHeader.Text = "Đổi tiêu đề cột theo ngữ cảnh"
        Me.chk_AutoChangeColumnHeader.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Gray
        Me.Label3.Location = New System.Drawing.Point(8, 212)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(392, 1)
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
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(421, 14)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "Ẩn / hiện cột:"
        '
        'txt_Focus
        '
        Me.txt_Focus.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_Focus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txt_Focus.Location = New System.Drawing.Point(37, 25)
        Me.txt_Focus.Name = "txt_Focus"
        Me.txt_Focus.Size = New System.Drawing.Size(79, 25)
        Me.txt_Focus.TabIndex = 7
        '
        'Pic_Main
        '
        Me.Pic_Main.ContextMenuStrip = Me.CMS_Grid
        Me.Pic_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Pic_Main.Location = New System.Drawing.Point(0, 0)
        Me.Pic_Main.Name = "Pic_Main"
        Me.Pic_Main.Size = New System.Drawing.Size(1018, 477)
        Me.Pic_Main.TabIndex = 5
        Me.Pic_Main.TabStop = False
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.VScrollBar1.LargeChange = 1
        Me.VScrollBar1.Location = New System.Drawing.Point(0, 0)
        Me.VScrollBar1.Maximum = 10
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(17, 477)
        Me.VScrollBar1.TabIndex = 0
        '
        'pn_Right
        '
        Me.pn_Right.Controls.Add(Me.VScrollBar1)
        Me.pn_Right.Dock = System.Windows.Forms.DockStyle.Right
        Me.pn_Right.Location = New System.Drawing.Point(1018, 0)
        Me.pn_Right.Name = "pn_Right"
        Me.pn_Right.Size = New System.Drawing.Size(17, 477)
        Me.pn_Right.TabIndex = 14
        '
        'pn_Bottom
        '
        Me.pn_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me.pn_Bottom.BackgroundImage = My.Resources.Resources.Grid_CheckBarH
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
        Me.pn_Bottom.Location = New System.Drawing.Point(0, 477)
        Me.pn_Bottom.Name = "pn_Bottom"
        Me.pn_Bottom.Padding = New System.Windows.Forms.Padding(0, 0, 17, 0)
        Me.pn_Bottom.Size = New System.Drawing.Size(1035, 17)
        Me.pn_Bottom.TabIndex = 15
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.HScrollBar1.LargeChange = 1
        Me.HScrollBar1.Location = New System.Drawing.Point(683, 0)
        Me.HScrollBar1.Maximum = 30
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(335, 17)
        Me.HScrollBar1.TabIndex = 0
        '
        'chk_HienDVCV
        '
        Me.chk_HienDVCV.AutoSize = True
        Me.chk_HienDVCV.Checked = True
        Me.chk_HienDVCV.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienDVCV.Enabled = False
        Me.chk_HienDVCV.Location = New System.Drawing.Point(439, 2)
        Me.chk_HienDVCV.Name = "chk_HienDVCV"
        Me.chk_HienDVCV.Size = New System.Drawing.Size(98, 17)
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
        Me.chk_HienMSCV.Location = New System.Drawing.Point(354, 1)
        Me.chk_HienMSCV.Name = "chk_HienMSCV"
        Me.chk_HienMSCV.Size = New System.Drawing.Size(81, 17)
        Me.chk_HienMSCV.TabIndex = 21
        Me.chk_HienMSCV.Text = "Hiện MSCV"
        Me.chk_HienMSCV.UseVisualStyleBackColor = True
        '
        'chk_HienSTTCV
        '
        Me.chk_HienSTTCV.AutoSize = True
        Me.chk_HienSTTCV.Enabled = False
        Me.chk_HienSTTCV.Location = New System.Drawing.Point(234, 2)
        Me.chk_HienSTTCV.Name = "chk_HienSTTCV"
        Me.chk_HienSTTCV.Size = New System.Drawing.Size(122, 17)
        Me.chk_HienSTTCV.TabIndex = 22
        Me.chk_HienSTTCV.Text = "Hiện STT công việc"
        Me.chk_HienSTTCV.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.BackgroundImage = My.Resources.Resources.Grid_CheckBarH
        Me.Panel2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Panel2.Location = New System.Drawing.Point(88, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(8, 15)
        Me.Panel2.TabIndex = 20
        '
        'chk_HienCV
        '
        Me.chk_HienCV.AutoSize = True
        Me.chk_HienCV.Location = New System.Drawing.Point(100, 1)
        Me.chk_HienCV.Name = "chk_HienCV"
        Me.chk_HienCV.Size = New System.Drawing.Size(134, 17)
        Me.chk_HienCV.TabIndex = 18
        Me.chk_HienCV.Text = "Hiện khối lượng chi tiết"
        Me.chk_HienCV.UseVisualStyleBackColor = True
        '
        'pic_AnHienCot
        '
        Me.pic_AnHienCot.BackColor = System.Drawing.Color.Gray
        Me.pic_AnHienCot.Location = New System.Drawing.Point(10, 1)
        Me.pic_AnHienCot.Name = "pic_AnHienCot"
        Me.pic_AnHienCot.Size = New System.Drawing.Size(70, 17)
        Me.pic_AnHienCot.TabIndex = 19
        Me.pic_AnHienCot.TabStop = False
        '
        'Panel3
        '
        Me.Panel3.BackgroundImage = My.Resources.Resources.Grid_CheckBarH
        Me.Panel3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Panel3.Location = New System.Drawing.Point(540, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(8, 15)
        Me.Panel3.TabIndex = 23
        '
        'mnu_ChiHienVTCoCL
        '
        Me.mnu_ChiHienVTCoCL.CheckOnClick = True
        Me.mnu_ChiHienVTCoCL.Name = "mnu_ChiHienVTCoCL"
        Me.mnu_ChiHienVTCoCL.Size = New System.Drawing.Size(252, 22)
        Me.mnu_ChiHienVTCoCL.Text = "Chỉ hiện các nhân công có chênh lệch"
        '
        'GridTHNC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pn_Right)
        Me.Controls.Add(Me.pn_Bottom)
        Me.Name = "GridTHNC"
        Me.Size = New System.Drawing.Size(1035, 494)
        Me.CMS_Grid.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.pn_ShowHideColumns.ResumeLayout(False)
        Me.pn_ShowHideColumns.PerformLayout()
        Me.pn_CLGHT_Chks.ResumeLayout(False)
        Me.pn_CLGHT_Chks.PerformLayout()
        Me.pn_CLGTB_Chks.ResumeLayout(False)
        Me.pn_CLGTB_Chks.PerformLayout()
        Me.pn_GHT_Chks.ResumeLayout(False)
        Me.pn_GHT_Chks.PerformLayout()
        Me.pn_GTB_Chks.ResumeLayout(False)
        Me.pn_GTB_Chks.PerformLayout()
        Me.pn_GG_Chks.ResumeLayout(False)
        Me.pn_GG_Chks.PerformLayout()
        Me.pn_KL_Chks.ResumeLayout(False)
        Me.pn_KL_Chks.PerformLayout()
        CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pn_Right.ResumeLayout(False)
        Me.pn_Bottom.ResumeLayout(False)
        Me.pn_Bottom.PerformLayout()
        CType(Me.pic_AnHienCot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
