Partial Class GridPTVT
    Inherits System.Windows.Forms.UserControl

    'LƯU Ý: Thủ tục sau đây là bắt buộc đối với Trình thiết kế Windows Forms
    'Có thể sửa đổi bằng cách sử dụng Trình thiết kế Windows Form.   
    'Không sửa đổi bằng cách sử dụng trình soạn thảo mã.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.Pic_Main = New System.Windows.Forms.PictureBox
        Me.CMS_Grid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnu_BangKLVT = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_BangDGGoc = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_BangDGTB = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_BangDGHT = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_BangSoSanhDG = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_BangKhac = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.mnu_HienVL = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_HienNC = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_HienM = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.mnu_HienCotHeSo = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_HienMSVT = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_HienTenNhomVT = New System.Windows.Forms.ToolStripMenuItem
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.pn_ShowHideColumns = New System.Windows.Forms.Panel
        Me.chk_AutoHideAHCot = New System.Windows.Forms.CheckBox
        Me.chk_AutoChangeColumnHeader = New System.Windows.Forms.CheckBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.pn_GHT_Chks = New System.Windows.Forms.Panel
        Me.chk_HienGHT_GiaHT = New System.Windows.Forms.CheckBox
        Me.chk_HienGHT_TT = New System.Windows.Forms.CheckBox
        Me.pn_GTB_Chks = New System.Windows.Forms.Panel
        Me.chk_HienGTB_GiaTB = New System.Windows.Forms.CheckBox
        Me.chk_HienGTB_TT = New System.Windows.Forms.CheckBox
        Me.pn_GG_Chks = New System.Windows.Forms.Panel
        Me.chk_HienGG_GiaGoc = New System.Windows.Forms.CheckBox
        Me.chk_HienGG_TT = New System.Windows.Forms.CheckBox
        Me.pn_KL_Chks = New System.Windows.Forms.Panel
        Me.chk_HienKLTC = New System.Windows.Forms.CheckBox
        Me.chk_HienKLDM = New System.Windows.Forms.CheckBox
        Me.chk_HienKLHS = New System.Windows.Forms.CheckBox
        Me.chk_HienKLVT = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.chk_HienGHT = New System.Windows.Forms.CheckBox
        Me.chk_HienGTB = New System.Windows.Forms.CheckBox
        Me.chk_HienGG = New System.Windows.Forms.CheckBox
        Me.chk_HienKL = New System.Windows.Forms.CheckBox
        Me.txt_Focus = New System.Windows.Forms.TextBox
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar
        Me.pn_Bottom = New System.Windows.Forms.Panel
        Me.chk_HienTenNhomVT = New System.Windows.Forms.CheckBox
        Me.chk_HienMSVT = New System.Windows.Forms.CheckBox
        Me.chk_HienCotHeSo = New System.Windows.Forms.CheckBox
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.chk_HienMay = New System.Windows.Forms.CheckBox
        Me.chk_HienNC = New System.Windows.Forms.CheckBox
        Me.chk_HienVL = New System.Windows.Forms.CheckBox
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.pic_AnHienCot = New System.Windows.Forms.PictureBox
        Me.pn_Right = New System.Windows.Forms.Panel
        CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CMS_Grid.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pn_ShowHideColumns.SuspendLayout()
        Me.pn_GHT_Chks.SuspendLayout()
        Me.pn_GTB_Chks.SuspendLayout()
        Me.pn_GG_Chks.SuspendLayout()
        Me.pn_KL_Chks.SuspendLayout()
        Me.pn_Bottom.SuspendLayout()
        CType(Me.pic_AnHienCot, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pn_Right.SuspendLayout()
        Me.SuspendLayout()
        '
        'Pic_Main
        '
        Me.Pic_Main.ContextMenuStrip = Me.CMS_Grid
        Me.Pic_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Pic_Main.Location = New System.Drawing.Point(0, 0)
        Me.Pic_Main.Name = "Pic_Main"
        Me.Pic_Main.Size = New System.Drawing.Size(1010, 451)
        Me.Pic_Main.TabIndex = 5
        Me.Pic_Main.TabStop = False
        '
        'CMS_Grid
        '
        Me.CMS_Grid.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.CMS_Grid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_BangKLVT, Me.mnu_BangDGGoc, Me.mnu_BangDGTB, Me.mnu_BangDGHT, Me.mnu_BangSoSanhDG, Me.mnu_BangKhac, Me.ToolStripSeparator1, Me.mnu_HienVL, Me.mnu_HienNC, Me.mnu_HienM, Me.ToolStripSeparator2, Me.mnu_HienCotHeSo, Me.mnu_HienMSVT, Me.mnu_HienTenNhomVT})
        Me.CMS_Grid.Name = "CMS_Grid"
        Me.CMS_Grid.Size = New System.Drawing.Size(208, 302)
        '
        'mnu_BangKLVT
        '
        Me.mnu_BangKLVT.CheckOnClick = True
        Me.mnu_BangKLVT.Name = "mnu_BangKLVT"
        Me.mnu_BangKLVT.Size = New System.Drawing.Size(207, 22)
        Me.mnu_BangKLVT.Text = "1) Bảng khối lượng vật tư"
        '
        'mnu_BangDGGoc
        '
        Me.mnu_BangDGGoc.CheckOnClick = True
        Me.mnu_BangDGGoc.Name = "mnu_BangDGGoc"
        Me.mnu_BangDGGoc.Size = New System.Drawing.Size(207, 22)
        Me.mnu_BangDGGoc.Text = "2) Bảng đơn giá gốc"
        '
        'mnu_BangDGTB
        '
        Me.mnu_BangDGTB.CheckOnClick = True
        Me.mnu_BangDGTB.Name = "mnu_BangDGTB"
        Me.mnu_BangDGTB.Size = New System.Drawing.Size(207, 22)
        Me.mnu_BangDGTB.Text = "3) Bảng đơn giá TB"
        '
        'mnu_BangDGHT
        '
        Me.mnu_BangDGHT.Checked = True
        Me.mnu_BangDGHT.CheckOnClick = True
        Me.mnu_BangDGHT.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnu_BangDGHT.Name = "mnu_BangDGHT"
        Me.mnu_BangDGHT.Size = New System.Drawing.Size(207, 22)
        Me.mnu_BangDGHT.Text = "4) Bảng đơn giá HT"
        '
        'mnu_BangSoSanhDG
        '
        Me.mnu_BangSoSanhDG.CheckOnClick = True
        Me.mnu_BangSoSanhDG.Name = "mnu_BangSoSanhDG"
        Me.mnu_BangSoSanhDG.Size = New System.Drawing.Size(207, 22)
        Me.mnu_BangSoSanhDG.Text = "5) Bảng so sánh đơn giá"
        '
        'mnu_BangKhac
        '
        Me.mnu_BangKhac.CheckOnClick = True
        Me.mnu_BangKhac.Name = "mnu_BangKhac"
        Me.mnu_BangKhac.Size = New System.Drawing.Size(207, 22)
        Me.mnu_BangKhac.Text = "Các bảng khác ..."
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(204, 6)
        '
        'mnu_HienVL
        '
        Me.mnu_HienVL.Checked = True
        Me.mnu_HienVL.CheckOnClick = True
        Me.mnu_HienVL.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnu_HienVL.Name = "mnu_HienVL"
        Me.mnu_HienVL.Size = New System.Drawing.Size(207, 22)
        Me.mnu_HienVL.Text = "Hiện vật liệu"
        '
        'mnu_HienNC
        '
        Me.mnu_HienNC.Checked = True
        Me.mnu_HienNC.CheckOnClick = True
        Me.mnu_HienNC.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnu_HienNC.Name = "mnu_HienNC"
        Me.mnu_HienNC.Size = New System.Drawing.Size(207, 22)
        Me.mnu_HienNC.Text = "Hiện nhân công"
        '
        'mnu_HienM
        '
        Me.mnu_HienM.Checked = True
        Me.mnu_HienM.CheckOnClick = True
        Me.mnu_HienM.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnu_HienM.Name = "mnu_HienM"
        Me.mnu_HienM.Size = New System.Drawing.Size(207, 22)
        Me.mnu_HienM.Text = "Hiện máy"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(204, 6)
        '
        'mnu_HienCotHeSo
        '
        Me.mnu_HienCotHeSo.CheckOnClick = True
        Me.mnu_HienCotHeSo.Name = "mnu_HienCotHeSo"
        Me.mnu_HienCotHeSo.Size = New System.Drawing.Size(207, 22)
        Me.mnu_HienCotHeSo.Text = "Hiện cột hệ số"
        '
        'mnu_HienMSVT
        '
        Me.mnu_HienMSVT.CheckOnClick = True
        Me.mnu_HienMSVT.Name = "mnu_HienMSVT"
        Me.mnu_HienMSVT.Size = New System.Drawing.Size(207, 22)
        Me.mnu_HienMSVT.Text = "Hiện mã vật tư"
        '
        'mnu_HienTenNhomVT
        '
        Me.mnu_HienTenNhomVT.Checked = True
        Me.mnu_HienTenNhomVT.CheckOnClick = True
        Me.mnu_HienTenNhomVT.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnu_HienTenNhomVT.Name = "mnu_HienTenNhomVT"
        Me.mnu_HienTenNhomVT.Size = New System.Drawing.Size(207, 22)
        Me.mnu_HienTenNhomVT.Text = "Hiện tên nhóm vật tư"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.pn_ShowHideColumns)
        Me.Panel1.Controls.Add(Me.txt_Focus)
        Me.Panel1.Controls.Add(Me.Pic_Main)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1010, 451)
        Me.Panel1.TabIndex = 16
        '
        'pn_ShowHideColumns
        '
        Me.pn_ShowHideColumns.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(234, Byte), Integer), CType(CType(234, Byte), Integer))
        Me.pn_ShowHideColumns.Controls.Add(Me.chk_AutoHideAHCot)
        Me.pn_ShowHideColumns.Controls.Add(Me.chk_AutoChangeColumnHeader)
        Me.pn_ShowHideColumns.Controls.Add(Me.Label3)
        Me.pn_ShowHideColumns.Controls.Add(Me.pn_GHT_Chks)
        Me.pn_ShowHideColumns.Controls.Add(Me.pn_GTB_Chks)
        Me.pn_ShowHideColumns.Controls.Add(Me.pn_GG_Chks)
        Me.pn_ShowHideColumns.Controls.Add(Me.pn_KL_Chks)
        Me.pn_ShowHideColumns.Controls.Add(Me.Label2)
        Me.pn_ShowHideColumns.Controls.Add(Me.chk_HienGHT)
        Me.pn_ShowHideColumns.Controls.Add(Me.chk_HienGTB)
        Me.pn_ShowHideColumns.Controls.Add(Me.chk_HienGG)
        Me.pn_ShowHideColumns.Controls.Add(Me.chk_HienKL)
        Me.pn_ShowHideColumns.Cursor = System.Windows.Forms.Cursors.Default
        Me.pn_ShowHideColumns.Location = New System.Drawing.Point(415, 3)
        Me.pn_ShowHideColumns.Name = "pn_ShowHideColumns"
        Me.pn_ShowHideColumns.Padding = New System.Windows.Forms.Padding(1)
        Me.pn_ShowHideColumns.Size = New System.Drawing.Size(234, 381)
        Me.pn_ShowHideColumns.TabIndex = 8
        Me.pn_ShowHideColumns.Visible = False
        '
        'chk_AutoHideAHCot
        '
        Me.chk_AutoHideAHCot.BackColor = System.Drawing.SystemColors.Desktop
        Me.chk_AutoHideAHCot.Checked = True
        Me.chk_AutoHideAHCot.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_AutoHideAHCot.Font = New System.Drawing.Font("Tahoma", 7.5!)
        Me.chk_AutoHideAHCot.ForeColor = System.Drawing.Color.White
        Me.chk_AutoHideAHCot.Location = New System.Drawing.Point(159, 1)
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
        Me.chk_AutoChangeColumnHeader.Location = New System.Drawing.Point(13, 359)
        Me.chk_AutoChangeColumnHeader.Name = "chk_AutoChangeColumnHeader"
        Me.chk_AutoChangeColumnHeader.Size = New System.Drawing.Size(168, 17)
        Me.chk_AutoChangeColumnHeader.TabIndex = 21
        Me.chk_AutoChangeColumnHeader.Text = "Đổi tiêu đề cột theo ngữ cảnh"
        Me.chk_AutoChangeColumnHeader.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Gray
        Me.Label3.Location = New System.Drawing.Point(8, 353)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(215, 1)
        Me.Label3.TabIndex = 20
        '
        'pn_GHT_Chks
        '
        Me.pn_GHT_Chks.Controls.Add(Me.chk_HienGHT_GiaHT)
        Me.pn_GHT_Chks.Controls.Add(Me.chk_HienGHT_TT)
        Me.pn_GHT_Chks.Location = New System.Drawing.Point(40, 296)
        Me.pn_GHT_Chks.Name = "pn_GHT_Chks"
        Me.pn_GHT_Chks.Size = New System.Drawing.Size(83, 46)
        Me.pn_GHT_Chks.TabIndex = 19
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
        Me.chk_HienGHT_TT.Checked = True
        Me.chk_HienGHT_TT.CheckState = System.Windows.Forms.CheckState.Checked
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
        Me.pn_GTB_Chks.Location = New System.Drawing.Point(40, 231)
        Me.pn_GTB_Chks.Name = "pn_GTB_Chks"
        Me.pn_GTB_Chks.Size = New System.Drawing.Size(93, 46)
        Me.pn_GTB_Chks.TabIndex = 18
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
        Me.pn_GG_Chks.Location = New System.Drawing.Point(40, 160)
        Me.pn_GG_Chks.Name = "pn_GG_Chks"
        Me.pn_GG_Chks.Size = New System.Drawing.Size(97, 46)
        Me.pn_GG_Chks.TabIndex = 17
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
        Me.pn_KL_Chks.Location = New System.Drawing.Point(40, 45)
        Me.pn_KL_Chks.Name = "pn_KL_Chks"
        Me.pn_KL_Chks.Size = New System.Drawing.Size(77, 89)
        Me.pn_KL_Chks.TabIndex = 16
        '
        'chk_HienKLTC
        '
        Me.chk_HienKLTC.AutoSize = True
        Me.chk_HienKLTC.Checked = True
        Me.chk_HienKLTC.CheckState = System.Windows.Forms.CheckState.Checked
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
        Me.chk_HienKLDM.Checked = True
        Me.chk_HienKLDM.CheckState = System.Windows.Forms.CheckState.Checked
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
        Me.chk_HienKLHS.Checked = True
        Me.chk_HienKLHS.CheckState = System.Windows.Forms.CheckState.Checked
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
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.Desktop
        Me.Label2.Cursor = System.Windows.Forms.Cursors.SizeAll
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(1, 1)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(232, 14)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "Ẩn / hiện cột:"
        '
        'chk_HienGHT
        '
        Me.chk_HienGHT.AutoSize = True
        Me.chk_HienGHT.Location = New System.Drawing.Point(13, 277)
        Me.chk_HienGHT.Name = "chk_HienGHT"
        Me.chk_HienGHT.Size = New System.Drawing.Size(119, 17)
        Me.chk_HienGHT.TabIndex = 12
        Me.chk_HienGHT.Text = "Đơn giá hiện trường"
        Me.chk_HienGHT.UseVisualStyleBackColor = True
        '
        'chk_HienGTB
        '
        Me.chk_HienGTB.AutoSize = True
        Me.chk_HienGTB.Location = New System.Drawing.Point(13, 208)
        Me.chk_HienGTB.Name = "chk_HienGTB"
        Me.chk_HienGTB.Size = New System.Drawing.Size(114, 17)
        Me.chk_HienGTB.TabIndex = 9
        Me.chk_HienGTB.Text = "Đơn giá thông báo"
        Me.chk_HienGTB.UseVisualStyleBackColor = True
        '
        'chk_HienGG
        '
        Me.chk_HienGG.AutoSize = True
        Me.chk_HienGG.Location = New System.Drawing.Point(13, 139)
        Me.chk_HienGG.Name = "chk_HienGG"
        Me.chk_HienGG.Size = New System.Drawing.Size(84, 17)
        Me.chk_HienGG.TabIndex = 6
        Me.chk_HienGG.Text = "Đơn giá gốc"
        Me.chk_HienGG.UseVisualStyleBackColor = True
        '
        'chk_HienKL
        '
        Me.chk_HienKL.AutoSize = True
        Me.chk_HienKL.Checked = True
        Me.chk_HienKL.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienKL.Location = New System.Drawing.Point(13, 24)
        Me.chk_HienKL.Name = "chk_HienKL"
        Me.chk_HienKL.Size = New System.Drawing.Size(76, 17)
        Me.chk_HienKL.TabIndex = 1
        Me.chk_HienKL.Text = "Khối lượng"
        Me.chk_HienKL.UseVisualStyleBackColor = True
        '
        'txt_Focus
        '
        Me.txt_Focus.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_Focus.Location = New System.Drawing.Point(26, 18)
        Me.txt_Focus.Name = "txt_Focus"
        Me.txt_Focus.Size = New System.Drawing.Size(79, 25)
        Me.txt_Focus.TabIndex = 7
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.VScrollBar1.LargeChange = 1
        Me.VScrollBar1.Location = New System.Drawing.Point(0, 0)
        Me.VScrollBar1.Maximum = 10
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(17, 451)
        Me.VScrollBar1.TabIndex = 0
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.HScrollBar1.Location = New System.Drawing.Point(675, 0)
        Me.HScrollBar1.Maximum = 30
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(335, 17)
        Me.HScrollBar1.TabIndex = 0
        '
        'pn_Bottom
        '
        Me.pn_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me.pn_Bottom.BackgroundImage = My.Resources.Resources.Grid_CheckBarH
        Me.pn_Bottom.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pn_Bottom.Controls.Add(Me.chk_HienTenNhomVT)
        Me.pn_Bottom.Controls.Add(Me.chk_HienMSVT)
        Me.pn_Bottom.Controls.Add(Me.chk_HienCotHeSo)
        Me.pn_Bottom.Controls.Add(Me.HScrollBar1)
        Me.pn_Bottom.Controls.Add(Me.Panel3)
        Me.pn_Bottom.Controls.Add(Me.chk_HienMay)
        Me.pn_Bottom.Controls.Add(Me.chk_HienNC)
        Me.pn_Bottom.Controls.Add(Me.chk_HienVL)
        Me.pn_Bottom.Controls.Add(Me.Panel2)
        Me.pn_Bottom.Controls.Add(Me.pic_AnHienCot)
        Me.pn_Bottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pn_Bottom.Location = New System.Drawing.Point(0, 451)
        Me.pn_Bottom.Name = "pn_Bottom"
        Me.pn_Bottom.Padding = New System.Windows.Forms.Padding(0, 0, 17, 0)
        Me.pn_Bottom.Size = New System.Drawing.Size(1027, 17)
        Me.pn_Bottom.TabIndex = 15
        '
        'chk_HienTenNhomVT
        '
        Me.chk_HienTenNhomVT.AutoSize = True
        Me.chk_HienTenNhomVT.Checked = True
        Me.chk_HienTenNhomVT.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienTenNhomVT.Location = New System.Drawing.Point(505, 1)
        Me.chk_HienTenNhomVT.Name = "chk_HienTenNhomVT"
        Me.chk_HienTenNhomVT.Size = New System.Drawing.Size(125, 17)
        Me.chk_HienTenNhomVT.TabIndex = 16
        Me.chk_HienTenNhomVT.Text = "Hiện tên nhóm vật tư"
        Me.chk_HienTenNhomVT.UseVisualStyleBackColor = True
        '
        'chk_HienMSVT
        '
        Me.chk_HienMSVT.AutoSize = True
        Me.chk_HienMSVT.Location = New System.Drawing.Point(410, 1)
        Me.chk_HienMSVT.Name = "chk_HienMSVT"
        Me.chk_HienMSVT.Size = New System.Drawing.Size(95, 17)
        Me.chk_HienMSVT.TabIndex = 17
        Me.chk_HienMSVT.Text = "Hiện mã vật tư"
        Me.chk_HienMSVT.UseVisualStyleBackColor = True
        '
        'chk_HienCotHeSo
        '
        Me.chk_HienCotHeSo.AutoSize = True
        Me.chk_HienCotHeSo.Checked = True
        Me.chk_HienCotHeSo.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienCotHeSo.Location = New System.Drawing.Point(317, 1)
        Me.chk_HienCotHeSo.Name = "chk_HienCotHeSo"
        Me.chk_HienCotHeSo.Size = New System.Drawing.Size(95, 17)
        Me.chk_HienCotHeSo.TabIndex = 18
        Me.chk_HienCotHeSo.Text = "Hiện cột hệ số"
        Me.chk_HienCotHeSo.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.BackgroundImage = My.Resources.Resources.Grid_CheckBarH
        Me.Panel3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Panel3.Location = New System.Drawing.Point(305, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(8, 15)
        Me.Panel3.TabIndex = 15
        '
        'chk_HienMay
        '
        Me.chk_HienMay.AutoSize = True
        Me.chk_HienMay.Checked = True
        Me.chk_HienMay.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienMay.Location = New System.Drawing.Point(235, 1)
        Me.chk_HienMay.Name = "chk_HienMay"
        Me.chk_HienMay.Size = New System.Drawing.Size(70, 17)
        Me.chk_HienMay.TabIndex = 14
        Me.chk_HienMay.Text = "Hiện máy"
        Me.chk_HienMay.UseVisualStyleBackColor = True
        '
        'chk_HienNC
        '
        Me.chk_HienNC.AutoSize = True
        Me.chk_HienNC.Checked = True
        Me.chk_HienNC.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienNC.Location = New System.Drawing.Point(167, 1)
        Me.chk_HienNC.Name = "chk_HienNC"
        Me.chk_HienNC.Size = New System.Drawing.Size(66, 17)
        Me.chk_HienNC.TabIndex = 13
        Me.chk_HienNC.Text = "Hiện NC"
        Me.chk_HienNC.UseVisualStyleBackColor = True
        '
        'chk_HienVL
        '
        Me.chk_HienVL.AutoSize = True
        Me.chk_HienVL.Checked = True
        Me.chk_HienVL.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienVL.Location = New System.Drawing.Point(100, 1)
        Me.chk_HienVL.Name = "chk_HienVL"
        Me.chk_HienVL.Size = New System.Drawing.Size(64, 17)
        Me.chk_HienVL.TabIndex = 9
        Me.chk_HienVL.Text = "Hiện VL"
        Me.chk_HienVL.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.BackgroundImage = My.Resources.Resources.Grid_CheckBarH
        Me.Panel2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Panel2.Location = New System.Drawing.Point(88, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(8, 15)
        Me.Panel2.TabIndex = 12
        '
        'pic_AnHienCot
        '
        Me.pic_AnHienCot.BackColor = System.Drawing.Color.Gray
        Me.pic_AnHienCot.Location = New System.Drawing.Point(10, 1)
        Me.pic_AnHienCot.Name = "pic_AnHienCot"
        Me.pic_AnHienCot.Size = New System.Drawing.Size(70, 17)
        Me.pic_AnHienCot.TabIndex = 11
        Me.pic_AnHienCot.TabStop = False
        '
        'pn_Right
        '
        Me.pn_Right.Controls.Add(Me.VScrollBar1)
        Me.pn_Right.Dock = System.Windows.Forms.DockStyle.Right
        Me.pn_Right.Location = New System.Drawing.Point(1010, 0)
        Me.pn_Right.Name = "pn_Right"
        Me.pn_Right.Size = New System.Drawing.Size(17, 451)
        Me.pn_Right.TabIndex = 14
        '
        'GridPTVT
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pn_Right)
        Me.Controls.Add(Me.pn_Bottom)
        Me.Name = "GridPTVT"
        Me.Size = New System.Drawing.Size(1027, 468)
        CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CMS_Grid.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.pn_ShowHideColumns.ResumeLayout(False)
        Me.pn_ShowHideColumns.PerformLayout()
        Me.pn_GHT_Chks.ResumeLayout(False)
        Me.pn_GHT_Chks.PerformLayout()
        Me.pn_GTB_Chks.ResumeLayout(False)
        Me.pn_GTB_Chks.PerformLayout()
        Me.pn_GG_Chks.ResumeLayout(False)
        Me.pn_GG_Chks.PerformLayout()
        Me.pn_KL_Chks.ResumeLayout(False)
        Me.pn_KL_Chks.PerformLayout()
        Me.pn_Bottom.ResumeLayout(False)
        Me.pn_Bottom.PerformLayout()
        CType(Me.pic_AnHienCot, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pn_Right.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
