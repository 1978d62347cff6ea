Partial Class GridTinhGiaNC
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GridTinhGiaNC))
        Me.pn_Bottom = New System.Windows.Forms.Panel()
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar()
        Me.chk_PC_ThuHut = New System.Windows.Forms.CheckBox()
        Me.chk_PC_KhongOnDinhSX = New System.Windows.Forms.CheckBox()
        Me.chk_PC_KhoanTT = New System.Windows.Forms.CheckBox()
        Me.chk_PC_LuongPhu = New System.Windows.Forms.CheckBox()
        Me.chk_PC_DocHai = New System.Windows.Forms.CheckBox()
        Me.chk_PC_TrachNhiem = New System.Windows.Forms.CheckBox()
        Me.chk_PC_LuuDong = New System.Windows.Forms.CheckBox()
        Me.chk_PC_KhuVuc = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txt_Focus = New System.Windows.Forms.TextBox()
        Me.pn_Right = New System.Windows.Forms.Panel()
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar()
        Me.CMS_Grid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnu_TachNCXLvaLM = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_PCLuuDongTheoLuongTTVung = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_CoNCXL = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_CoNCLM = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_HienPCKV = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_HienPCLD = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_HienPCTN = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_HienPCDH = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_HienLuongPhu = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_HienKhoanTT = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_HienPCKoOnDinhSX = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_HienPCThuHut = New System.Windows.Forms.ToolStripMenuItem()
        Me.Pic_Main = New System.Windows.Forms.PictureBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lkTT132021 = New System.Windows.Forms.LinkLabel()
        Me.lkQDEVN = New System.Windows.Forms.LinkLabel()
        Me.lkTT152019 = New System.Windows.Forms.LinkLabel()
        Me.lkTT172019 = New System.Windows.Forms.LinkLabel()
        Me.lkTT262015 = New System.Windows.Forms.LinkLabel()
        Me.cbLuongCBSelector = New CyriTix.LuongCB.Selector()
        Me.ucs_LuongNCs = New RenreDex.uComboSelect()
        Me.pn_ChonVungDDEELL = New System.Windows.Forms.Panel()
        Me.cb_ChonVung_XaPhuong = New System.Windows.Forms.ComboBox()
        Me.cb_ChonVung_QuanHuyen = New System.Windows.Forms.ComboBox()
        Me.cb_ChonVung_TinhTP = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lk_ND1032014 = New System.Windows.Forms.LinkLabel()
        Me.pn_Tools = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cb_QuanHuyen = New System.Windows.Forms.ComboBox()
        Me.cb_TinhTP = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lk_TT012015 = New System.Windows.Forms.LinkLabel()
        Me.chk_TinhTheoTT012015 = New System.Windows.Forms.CheckBox()
        Me.pn_ToolsHeader = New System.Windows.Forms.Panel()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.pn_Bottom.SuspendLayout()
        Me.pn_Right.SuspendLayout()
        Me.CMS_Grid.SuspendLayout()
        CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.pn_ChonVungDDEELL.SuspendLayout()
        Me.pn_Tools.SuspendLayout()
        Me.SuspendLayout()
        '
        'pn_Bottom
        '
        Me.pn_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me.pn_Bottom.BackgroundImage = My.Resources.Resources.Grid_CheckBarH
        Me.pn_Bottom.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pn_Bottom.Controls.Add(Me.HScrollBar1)
        Me.pn_Bottom.Controls.Add(Me.chk_PC_ThuHut)
        Me.pn_Bottom.Controls.Add(Me.chk_PC_KhongOnDinhSX)
        Me.pn_Bottom.Controls.Add(Me.chk_PC_KhoanTT)
        Me.pn_Bottom.Controls.Add(Me.chk_PC_LuongPhu)
        Me.pn_Bottom.Controls.Add(Me.chk_PC_DocHai)
        Me.pn_Bottom.Controls.Add(Me.chk_PC_TrachNhiem)
        Me.pn_Bottom.Controls.Add(Me.chk_PC_LuuDong)
        Me.pn_Bottom.Controls.Add(Me.chk_PC_KhuVuc)
        Me.pn_Bottom.Controls.Add(Me.Label1)
        Me.pn_Bottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pn_Bottom.Location = New System.Drawing.Point(0, 442)
        Me.pn_Bottom.Margin = New System.Windows.Forms.Padding(4)
        Me.pn_Bottom.Name = "pn_Bottom"
        Me.pn_Bottom.Padding = New System.Windows.Forms.Padding(0, 0, 23, 0)
        Me.pn_Bottom.Size = New System.Drawing.Size(1365, 21)
        Me.pn_Bottom.TabIndex = 18
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.HScrollBar1.LargeChange = 1
        Me.HScrollBar1.Location = New System.Drawing.Point(937, 0)
        Me.HScrollBar1.Maximum = 30
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(405, 21)
        Me.HScrollBar1.TabIndex = 0
        '
        'chk_PC_ThuHut
        '
        Me.chk_PC_ThuHut.AutoSize = True
        Me.chk_PC_ThuHut.Location = New System.Drawing.Point(831, 1)
        Me.chk_PC_ThuHut.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_PC_ThuHut.Name = "chk_PC_ThuHut"
        Me.chk_PC_ThuHut.Size = New System.Drawing.Size(79, 21)
        Me.chk_PC_ThuHut.TabIndex = 17
        Me.chk_PC_ThuHut.Text = "Thu hút"
        Me.chk_PC_ThuHut.UseVisualStyleBackColor = True
        '
        'chk_PC_KhongOnDinhSX
        '
        Me.chk_PC_KhongOnDinhSX.AutoSize = True
        Me.chk_PC_KhongOnDinhSX.Checked = True
        Me.chk_PC_KhongOnDinhSX.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_PC_KhongOnDinhSX.Location = New System.Drawing.Point(681, 1)
        Me.chk_PC_KhongOnDinhSX.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_PC_KhongOnDinhSX.Name = "chk_PC_KhongOnDinhSX"
        Me.chk_PC_KhongOnDinhSX.Size = New System.Drawing.Size(144, 21)
        Me.chk_PC_KhongOnDinhSX.TabIndex = 16
        Me.chk_PC_KhongOnDinhSX.Text = "Không ổn định SX"
        Me.chk_PC_KhongOnDinhSX.UseVisualStyleBackColor = True
        '
        'chk_PC_KhoanTT
        '
        Me.chk_PC_KhoanTT.AutoSize = True
        Me.chk_PC_KhoanTT.Checked = True
        Me.chk_PC_KhoanTT.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_PC_KhoanTT.Location = New System.Drawing.Point(553, 1)
        Me.chk_PC_KhoanTT.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_PC_KhoanTT.Name = "chk_PC_KhoanTT"
        Me.chk_PC_KhoanTT.Size = New System.Drawing.Size(126, 21)
        Me.chk_PC_KhoanTT.TabIndex = 15
        Me.chk_PC_KhoanTT.Text = "Khoán trực tiếp"
        Me.chk_PC_KhoanTT.UseVisualStyleBackColor = True
        '
        'chk_PC_LuongPhu
        '
        Me.chk_PC_LuongPhu.AutoSize = True
        Me.chk_PC_LuongPhu.Checked = True
        Me.chk_PC_LuongPhu.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_PC_LuongPhu.Location = New System.Drawing.Point(453, 1)
        Me.chk_PC_LuongPhu.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_PC_LuongPhu.Name = "chk_PC_LuongPhu"
        Me.chk_PC_LuongPhu.Size = New System.Drawing.Size(98, 21)
        Me.chk_PC_LuongPhu.TabIndex = 14
        Me.chk_PC_LuongPhu.Text = "Lương phụ"
        Me.chk_PC_LuongPhu.UseVisualStyleBackColor = True
        '
        'chk_PC_DocHai
        '
        Me.chk_PC_DocHai.AutoSize = True
        Me.chk_PC_DocHai.Location = New System.Drawing.Point(369, 1)
        Me.chk_PC_DocHai.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_PC_DocHai.Name = "chk_PC_DocHai"
        Me.chk_PC_DocHai.Size = New System.Drawing.Size(78, 21)
        Me.chk_PC_DocHai.TabIndex = 13
        Me.chk_PC_DocHai.Text = "Độc hại"
        Me.chk_PC_DocHai.UseVisualStyleBackColor = True
        '
        'chk_PC_TrachNhiem
        '
        Me.chk_PC_TrachNhiem.AutoSize = True
        Me.chk_PC_TrachNhiem.Location = New System.Drawing.Point(260, 1)
        Me.chk_PC_TrachNhiem.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_PC_TrachNhiem.Name = "chk_PC_TrachNhiem"
        Me.chk_PC_TrachNhiem.Size = New System.Drawing.Size(109, 21)
        Me.chk_PC_TrachNhiem.TabIndex = 12
        Me.chk_PC_TrachNhiem.Text = "Trách nhiệm"
        Me.chk_PC_TrachNhiem.UseVisualStyleBackColor = True
        '
        'chk_PC_LuuDong
        '
        Me.chk_PC_LuuDong.AutoSize = True
        Me.chk_PC_LuuDong.Checked = True
        Me.chk_PC_LuuDong.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_PC_LuuDong.Location = New System.Drawing.Point(169, 1)
        Me.chk_PC_LuuDong.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_PC_LuuDong.Name = "chk_PC_LuuDong"
        Me.chk_PC_LuuDong.Size = New System.Drawing.Size(90, 21)
        Me.chk_PC_LuuDong.TabIndex = 11
        Me.chk_PC_LuuDong.Text = "Lưu động"
        Me.chk_PC_LuuDong.UseVisualStyleBackColor = True
        '
        'chk_PC_KhuVuc
        '
        Me.chk_PC_KhuVuc.AutoSize = True
        Me.chk_PC_KhuVuc.Location = New System.Drawing.Point(85, 1)
        Me.chk_PC_KhuVuc.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_PC_KhuVuc.Name = "chk_PC_KhuVuc"
        Me.chk_PC_KhuVuc.Size = New System.Drawing.Size(81, 21)
        Me.chk_PC_KhuVuc.TabIndex = 10
        Me.chk_PC_KhuVuc.Text = "Khu vực"
        Me.chk_PC_KhuVuc.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(9, 2)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(68, 17)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Phụ cấp:"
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
        Me.pn_Right.Location = New System.Drawing.Point(1342, 0)
        Me.pn_Right.Margin = New System.Windows.Forms.Padding(4)
        Me.pn_Right.Name = "pn_Right"
        Me.pn_Right.Size = New System.Drawing.Size(23, 442)
        Me.pn_Right.TabIndex = 17
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.VScrollBar1.LargeChange = 1
        Me.VScrollBar1.Location = New System.Drawing.Point(6, 0)
        Me.VScrollBar1.Maximum = 10
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(17, 442)
        Me.VScrollBar1.TabIndex = 0
        '
        'CMS_Grid
        '
        Me.CMS_Grid.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.CMS_Grid.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.CMS_Grid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_TachNCXLvaLM, Me.mnu_PCLuuDongTheoLuongTTVung, Me.ToolStripSeparator2, Me.mnu_CoNCXL, Me.mnu_CoNCLM, Me.ToolStripSeparator1, Me.mnu_HienPCKV, Me.mnu_HienPCLD, Me.mnu_HienPCTN, Me.mnu_HienPCDH, Me.mnu_HienLuongPhu, Me.mnu_HienKhoanTT, Me.mnu_HienPCKoOnDinhSX, Me.mnu_HienPCThuHut})
        Me.CMS_Grid.Name = "CMS_Grid"
        Me.CMS_Grid.Size = New System.Drawing.Size(331, 328)
        '
        'mnu_TachNCXLvaLM
        '
        Me.mnu_TachNCXLvaLM.Checked = True
        Me.mnu_TachNCXLvaLM.CheckOnClick = True
        Me.mnu_TachNCXLvaLM.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnu_TachNCXLvaLM.Name = "mnu_TachNCXLvaLM"
        Me.mnu_TachNCXLvaLM.Size = New System.Drawing.Size(330, 26)
        Me.mnu_TachNCXLvaLM.Text = "Tách riêng nhân công xây lắp và lái máy"
        '
        'mnu_PCLuuDongTheoLuongTTVung
        '
        Me.mnu_PCLuuDongTheoLuongTTVung.CheckOnClick = True
        Me.mnu_PCLuuDongTheoLuongTTVung.Name = "mnu_PCLuuDongTheoLuongTTVung"
        Me.mnu_PCLuuDongTheoLuongTTVung.Size = New System.Drawing.Size(330, 26)
        Me.mnu_PCLuuDongTheoLuongTTVung.Text = "Phụ cấp lưu động theo lương TT vùng"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(327, 6)
        '
        'mnu_CoNCXL
        '
        Me.mnu_CoNCXL.Checked = True
        Me.mnu_CoNCXL.CheckOnClick = True
        Me.mnu_CoNCXL.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnu_CoNCXL.Name = "mnu_CoNCXL"
        Me.mnu_CoNCXL.Size = New System.Drawing.Size(330, 26)
        Me.mnu_CoNCXL.Text = "Có nhân công xây lắp"
        '
        'mnu_CoNCLM
        '
        Me.mnu_CoNCLM.Checked = True
        Me.mnu_CoNCLM.CheckOnClick = True
        Me.mnu_CoNCLM.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnu_CoNCLM.Name = "mnu_CoNCLM"
        Me.mnu_CoNCLM.Size = New System.Drawing.Size(330, 26)
        Me.mnu_CoNCLM.Text = "Có nhân công lái máy"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(327, 6)
        '
        'mnu_HienPCKV
        '
        Me.mnu_HienPCKV.CheckOnClick = True
        Me.mnu_HienPCKV.Name = "mnu_HienPCKV"
        Me.mnu_HienPCKV.Size = New System.Drawing.Size(330, 26)
        Me.mnu_HienPCKV.Text = "Hiện cột phụ cấp khu vực"
        '
        'mnu_HienPCLD
        '
        Me.mnu_HienPCLD.CheckOnClick = True
        Me.mnu_HienPCLD.Name = "mnu_HienPCLD"
        Me.mnu_HienPCLD.Size = New System.Drawing.Size(330, 26)
        Me.mnu_HienPCLD.Text = "Hiện cột phụ cấp lưu động"
        '
        'mnu_HienPCTN
        '
        Me.mnu_HienPCTN.CheckOnClick = True
        Me.mnu_HienPCTN.Name = "mnu_HienPCTN"
        Me.mnu_HienPCTN.Size = New System.Drawing.Size(330, 26)
        Me.mnu_HienPCTN.Text = "Hiện cột phụ cấp trách nhiệm"
        '
        'mnu_HienPCDH
        '
        Me.mnu_HienPCDH.CheckOnClick = True
        Me.mnu_HienPCDH.Name = "mnu_HienPCDH"
        Me.mnu_HienPCDH.Size = New System.Drawing.Size(330, 26)
        Me.mnu_HienPCDH.Text = "Hiện cột phụ cấp độc hại"
        '
        'mnu_HienLuongPhu
        '
        Me.mnu_HienLuongPhu.CheckOnClick = True
        Me.mnu_HienLuongPhu.Name = "mnu_HienLuongPhu"
        Me.mnu_HienLuongPhu.Size = New System.Drawing.Size(330, 26)
        Me.mnu_HienLuongPhu.Text = "Hiện cột lương phụ"
        '
        'mnu_HienKhoanTT
        '
        Me.mnu_HienKhoanTT.CheckOnClick = True
        Me.mnu_HienKhoanTT.Name = "mnu_HienKhoanTT"
        Me.mnu_HienKhoanTT.Size = New System.Drawing.Size(330, 26)
        Me.mnu_HienKhoanTT.Text = "Hiện cột phụ cấp khoán trực tiếp"
        '
        'mnu_HienPCKoOnDinhSX
        '
        Me.mnu_HienPCKoOnDinhSX.CheckOnClick = True
        Me.mnu_HienPCKoOnDinhSX.Name = "mnu_HienPCKoOnDinhSX"
        Me.mnu_HienPCKoOnDinhSX.Size = New System.Drawing.Size(330, 26)
        Me.mnu_HienPCKoOnDinhSX.Text = "Hiện cột phụ cấp không ổn định sản xuất"
        '
        'mnu_HienPCThuHut
        '
        Me.mnu_HienPCThuHut.CheckOnClick = True
        Me.mnu_HienPCThuHut.Name = "mnu_HienPCThuHut"
        Me.mnu_HienPCThuHut.Size = New System.Drawing.Size(330, 26)
        Me.mnu_HienPCThuHut.Text = "Hiện cột phụ cấp thu hút"
        '
        'Pic_Main
        '
        Me.Pic_Main.ContextMenuStrip = Me.CMS_Grid
        Me.Pic_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Pic_Main.Location = New System.Drawing.Point(0, 0)
        Me.Pic_Main.Margin = New System.Windows.Forms.Padding(4)
        Me.Pic_Main.Name = "Pic_Main"
        Me.Pic_Main.Size = New System.Drawing.Size(1342, 442)
        Me.Pic_Main.TabIndex = 5
        Me.Pic_Main.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lkTT132021)
        Me.Panel1.Controls.Add(Me.lkQDEVN)
        Me.Panel1.Controls.Add(Me.lkTT152019)
        Me.Panel1.Controls.Add(Me.lkTT172019)
        Me.Panel1.Controls.Add(Me.lkTT262015)
        Me.Panel1.Controls.Add(Me.cbLuongCBSelector)
        Me.Panel1.Controls.Add(Me.ucs_LuongNCs)
        Me.Panel1.Controls.Add(Me.pn_ChonVungDDEELL)
        Me.Panel1.Controls.Add(Me.pn_Tools)
        Me.Panel1.Controls.Add(Me.txt_Focus)
        Me.Panel1.Controls.Add(Me.Pic_Main)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1342, 442)
        Me.Panel1.TabIndex = 19
        '
        'lkTT132021
        '
        Me.lkTT132021.AutoSize = True
        Me.lkTT132021.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lkTT132021.Location = New System.Drawing.Point(1046, 224)
        Me.lkTT132021.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lkTT132021.Name = "lkTT132021"
        Me.lkTT132021.Size = New System.Drawing.Size(149, 18)
        Me.lkTT132021.TabIndex = 16
        Me.lkTT132021.TabStop = True
        Me.lkTT132021.Text = "Tính theo TT13/2021"
        '
        'lkQDEVN
        '
        Me.lkQDEVN.AutoSize = True
        Me.lkQDEVN.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lkQDEVN.Location = New System.Drawing.Point(1046, 191)
        Me.lkQDEVN.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lkQDEVN.Name = "lkQDEVN"
        Me.lkQDEVN.Size = New System.Drawing.Size(158, 18)
        Me.lkQDEVN.TabIndex = 15
        Me.lkQDEVN.TabStop = True
        Me.lkQDEVN.Text = "Tính theo 234/QĐ-EVN"
        '
        'lkTT152019
        '
        Me.lkTT152019.AutoSize = True
        Me.lkTT152019.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lkTT152019.Location = New System.Drawing.Point(1046, 153)
        Me.lkTT152019.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lkTT152019.Name = "lkTT152019"
        Me.lkTT152019.Size = New System.Drawing.Size(149, 18)
        Me.lkTT152019.TabIndex = 14
        Me.lkTT152019.TabStop = True
        Me.lkTT152019.Text = "Tính theo TT15/2019"
        '
        'lkTT172019
        '
        Me.lkTT172019.AutoSize = True
        Me.lkTT172019.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lkTT172019.Location = New System.Drawing.Point(1046, 116)
        Me.lkTT172019.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lkTT172019.Name = "lkTT172019"
        Me.lkTT172019.Size = New System.Drawing.Size(149, 18)
        Me.lkTT172019.TabIndex = 13
        Me.lkTT172019.TabStop = True
        Me.lkTT172019.Text = "Tính theo TT17/2019"
        '
        'lkTT262015
        '
        Me.lkTT262015.AutoSize = True
        Me.lkTT262015.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lkTT262015.Location = New System.Drawing.Point(1046, 81)
        Me.lkTT262015.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lkTT262015.Name = "lkTT262015"
        Me.lkTT262015.Size = New System.Drawing.Size(149, 18)
        Me.lkTT262015.TabIndex = 12
        Me.lkTT262015.TabStop = True
        Me.lkTT262015.Text = "Tính theo TT26/2015"
        '
        'cbLuongCBSelector
        '
        Me.cbLuongCBSelector.Location = New System.Drawing.Point(286, 56)
        Me.cbLuongCBSelector.Margin = New System.Windows.Forms.Padding(5)
        Me.cbLuongCBSelector.Name = "cbLuongCBSelector"
        Me.cbLuongCBSelector.Size = New System.Drawing.Size(348, 26)
        Me.cbLuongCBSelector.TabIndex = 11
        Me.cbLuongCBSelector.TinhTP = Nothing
        Me.cbLuongCBSelector.Visible = False
        '
        'ucs_LuongNCs
        '
        Me.ucs_LuongNCs.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ucs_LuongNCs.BackgroundImage = CType(resources.GetObject("ucs_LuongNCs.BackgroundImage"), System.Drawing.Image)
        Me.ucs_LuongNCs.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ucs_LuongNCs.Label = "Lương NC tính theo:"
        Me.ucs_LuongNCs.Location = New System.Drawing.Point(13, 348)
        Me.ucs_LuongNCs.Margin = New System.Windows.Forms.Padding(5)
        Me.ucs_LuongNCs.Name = "ucs_LuongNCs"
        Me.ucs_LuongNCs.SelectedIndex = -1
        Me.ucs_LuongNCs.Size = New System.Drawing.Size(433, 28)
        Me.ucs_LuongNCs.TabIndex = 10
        '
        'pn_ChonVungDDEELL
        '
        Me.pn_ChonVungDDEELL.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.pn_ChonVungDDEELL.Controls.Add(Me.cb_ChonVung_XaPhuong)
        Me.pn_ChonVungDDEELL.Controls.Add(Me.cb_ChonVung_QuanHuyen)
        Me.pn_ChonVungDDEELL.Controls.Add(Me.cb_ChonVung_TinhTP)
        Me.pn_ChonVungDDEELL.Controls.Add(Me.Label6)
        Me.pn_ChonVungDDEELL.Controls.Add(Me.Label8)
        Me.pn_ChonVungDDEELL.Controls.Add(Me.Label7)
        Me.pn_ChonVungDDEELL.Controls.Add(Me.lk_ND1032014)
        Me.pn_ChonVungDDEELL.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pn_ChonVungDDEELL.Location = New System.Drawing.Point(560, 165)
        Me.pn_ChonVungDDEELL.Margin = New System.Windows.Forms.Padding(4)
        Me.pn_ChonVungDDEELL.Name = "pn_ChonVungDDEELL"
        Me.pn_ChonVungDDEELL.Size = New System.Drawing.Size(433, 105)
        Me.pn_ChonVungDDEELL.TabIndex = 9
        Me.pn_ChonVungDDEELL.Visible = False
        '
        'cb_ChonVung_XaPhuong
        '
        Me.cb_ChonVung_XaPhuong.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_ChonVung_XaPhuong.FormattingEnabled = True
        Me.cb_ChonVung_XaPhuong.Location = New System.Drawing.Point(112, 70)
        Me.cb_ChonVung_XaPhuong.Margin = New System.Windows.Forms.Padding(4)
        Me.cb_ChonVung_XaPhuong.Name = "cb_ChonVung_XaPhuong"
        Me.cb_ChonVung_XaPhuong.Size = New System.Drawing.Size(311, 26)
        Me.cb_ChonVung_XaPhuong.TabIndex = 11
        '
        'cb_ChonVung_QuanHuyen
        '
        Me.cb_ChonVung_QuanHuyen.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_ChonVung_QuanHuyen.FormattingEnabled = True
        Me.cb_ChonVung_QuanHuyen.Location = New System.Drawing.Point(112, 38)
        Me.cb_ChonVung_QuanHuyen.Margin = New System.Windows.Forms.Padding(4)
        Me.cb_ChonVung_QuanHuyen.Name = "cb_ChonVung_QuanHuyen"
        Me.cb_ChonVung_QuanHuyen.Size = New System.Drawing.Size(311, 26)
        Me.cb_ChonVung_QuanHuyen.TabIndex = 10
        '
        'cb_ChonVung_TinhTP
        '
        Me.cb_ChonVung_TinhTP.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_ChonVung_TinhTP.FormattingEnabled = True
        Me.cb_ChonVung_TinhTP.Location = New System.Drawing.Point(112, 6)
        Me.cb_ChonVung_TinhTP.Margin = New System.Windows.Forms.Padding(4)
        Me.cb_ChonVung_TinhTP.Name = "cb_ChonVung_TinhTP"
        Me.cb_ChonVung_TinhTP.Size = New System.Drawing.Size(311, 26)
        Me.cb_ChonVung_TinhTP.TabIndex = 8
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(9, 42)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(94, 18)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "Quận/huyện:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(9, 74)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(85, 18)
        Me.Label8.TabIndex = 7
        Me.Label8.Text = "Xã/Phường:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(9, 10)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(65, 18)
        Me.Label7.TabIndex = 7
        Me.Label7.Text = "Tỉnh/TP:"
        '
        'lk_ND1032014
        '
        Me.lk_ND1032014.AutoSize = True
        Me.lk_ND1032014.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lk_ND1032014.LinkColor = System.Drawing.Color.Gray
        Me.lk_ND1032014.Location = New System.Drawing.Point(68, 121)
        Me.lk_ND1032014.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lk_ND1032014.Name = "lk_ND1032014"
        Me.lk_ND1032014.Size = New System.Drawing.Size(304, 18)
        Me.lk_ND1032014.TabIndex = 9
        Me.lk_ND1032014.TabStop = True
        Me.lk_ND1032014.Text = "(Phân vùng theo Nghị Định 103/2014/NĐ-CP)"
        '
        'pn_Tools
        '
        Me.pn_Tools.BackColor = System.Drawing.Color.White
        Me.pn_Tools.Controls.Add(Me.Label4)
        Me.pn_Tools.Controls.Add(Me.Label5)
        Me.pn_Tools.Controls.Add(Me.cb_QuanHuyen)
        Me.pn_Tools.Controls.Add(Me.cb_TinhTP)
        Me.pn_Tools.Controls.Add(Me.Label3)
        Me.pn_Tools.Controls.Add(Me.Label2)
        Me.pn_Tools.Controls.Add(Me.lk_TT012015)
        Me.pn_Tools.Controls.Add(Me.chk_TinhTheoTT012015)
        Me.pn_Tools.Controls.Add(Me.pn_ToolsHeader)
        Me.pn_Tools.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pn_Tools.Location = New System.Drawing.Point(13, 390)
        Me.pn_Tools.Margin = New System.Windows.Forms.Padding(4)
        Me.pn_Tools.Name = "pn_Tools"
        Me.pn_Tools.Padding = New System.Windows.Forms.Padding(1)
        Me.pn_Tools.Size = New System.Drawing.Size(353, 44)
        Me.pn_Tools.TabIndex = 8
        Me.pn_Tools.Visible = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(5, 122)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(140, 18)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Mức lương đầu vào:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.Red
        Me.Label5.Location = New System.Drawing.Point(220, 122)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(119, 18)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "2.350.000 vnđ"
        '
        'cb_QuanHuyen
        '
        Me.cb_QuanHuyen.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_QuanHuyen.FormattingEnabled = True
        Me.cb_QuanHuyen.Location = New System.Drawing.Point(111, 85)
        Me.cb_QuanHuyen.Margin = New System.Windows.Forms.Padding(4)
        Me.cb_QuanHuyen.Name = "cb_QuanHuyen"
        Me.cb_QuanHuyen.Size = New System.Drawing.Size(233, 26)
        Me.cb_QuanHuyen.TabIndex = 6
        '
        'cb_TinhTP
        '
        Me.cb_TinhTP.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_TinhTP.FormattingEnabled = True
        Me.cb_TinhTP.Items.AddRange(New Object() {"(Chọn Tỉnh/Thành phố)", "An Giang", "Bà Rịa - Vũng Tàu", "Bình Định", "Bình Dương", "Bình Phước", "Bình Thuận", "Bắc Giang", "Bắc Kạn", "Bắc Ninh", "Bạc Liêu", "Bến Tre", "Cà Mau", "Cao Bằng", "Cần Thơ", "Đăknông", "Đà Nẵng", "Đắc Lắk", "Đồng Nai", "Đồng Tháp", "Điện Biên", "Gia Lai", "Hà Giang", "Hà Nam", "Hà Nội", "Hà Tĩnh", "Hải Dương", "Hải Phòng", "Hồ Chí Minh", "Hậu Giang", "Hưng Yên", "Hoà Bình", "Huế", "Khánh Hoà", "Kiên Giang", "Kon Tum", "Lâm Đồng", "Lào Cai", "Lạng Sơn", "Lai Châu", "Long An", "Nam Định", "Nghệ An", "Ninh Bình", "Ninh Thuận", "Phú Thọ", "Phú Yên", "Quảng Bình", "Quảng Nam", "Quảng Ngãi", "Quảng Ninh", "Quảng Trị", "Sơn La", "Sóc Trăng", "Tây Ninh", "Thái Bình", "Thái Nguyên", "Thanh Hoá", "Tiền Giang", "Trà Vinh", "Tuyên Quang", "Vĩnh Long", "Vĩnh Phúc", "Yên Bái"})
        Me.cb_TinhTP.Location = New System.Drawing.Point(111, 53)
        Me.cb_TinhTP.Margin = New System.Windows.Forms.Padding(4)
        Me.cb_TinhTP.Name = "cb_TinhTP"
        Me.cb_TinhTP.Size = New System.Drawing.Size(233, 26)
        Me.cb_TinhTP.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(5, 89)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(94, 18)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Quận/huyện:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(5, 57)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(65, 18)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Tỉnh/TP:"
        '
        'lk_TT012015
        '
        Me.lk_TT012015.AutoSize = True
        Me.lk_TT012015.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lk_TT012015.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lk_TT012015.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.lk_TT012015.LinkColor = System.Drawing.Color.Black
        Me.lk_TT012015.Location = New System.Drawing.Point(171, 18)
        Me.lk_TT012015.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lk_TT012015.Name = "lk_TT012015"
        Me.lk_TT012015.Size = New System.Drawing.Size(163, 18)
        Me.lk_TT012015.TabIndex = 2
        Me.lk_TT012015.TabStop = True
        Me.lk_TT012015.Text = "TT 01/2015/TT-BXD"
        Me.ToolTip1.SetToolTip(Me.lk_TT012015, "Thông tư số 01/2015/TT-BXD ngày 20/03/2015 của Bộ Xây dựng")
        '
        'chk_TinhTheoTT012015
        '
        Me.chk_TinhTheoTT012015.AutoSize = True
        Me.chk_TinhTheoTT012015.BackColor = System.Drawing.Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.chk_TinhTheoTT012015.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_TinhTheoTT012015.Location = New System.Drawing.Point(9, 16)
        Me.chk_TinhTheoTT012015.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_TinhTheoTT012015.Name = "chk_TinhTheoTT012015"
        Me.chk_TinhTheoTT012015.Size = New System.Drawing.Size(152, 22)
        Me.chk_TinhTheoTT012015.TabIndex = 1
        Me.chk_TinhTheoTT012015.Text = "Tính giá NC theo"
        Me.chk_TinhTheoTT012015.UseVisualStyleBackColor = False
        '
        'pn_ToolsHeader
        '
        Me.pn_ToolsHeader.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.pn_ToolsHeader.Cursor = System.Windows.Forms.Cursors.SizeAll
        Me.pn_ToolsHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pn_ToolsHeader.Location = New System.Drawing.Point(1, 1)
        Me.pn_ToolsHeader.Margin = New System.Windows.Forms.Padding(4)
        Me.pn_ToolsHeader.Name = "pn_ToolsHeader"
        Me.pn_ToolsHeader.Size = New System.Drawing.Size(351, 10)
        Me.pn_ToolsHeader.TabIndex = 0
        '
        'GridTinhGiaNC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pn_Right)
        Me.Controls.Add(Me.pn_Bottom)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "GridTinhGiaNC"
        Me.Size = New System.Drawing.Size(1365, 463)
        Me.pn_Bottom.ResumeLayout(False)
        Me.pn_Bottom.PerformLayout()
        Me.pn_Right.ResumeLayout(False)
        Me.CMS_Grid.ResumeLayout(False)
        CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.pn_ChonVungDDEELL.ResumeLayout(False)
        Me.pn_ChonVungDDEELL.PerformLayout()
        Me.pn_Tools.ResumeLayout(False)
        Me.pn_Tools.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
