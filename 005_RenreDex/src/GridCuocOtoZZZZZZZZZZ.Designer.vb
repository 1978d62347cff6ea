Partial Class GridCuocOtoZZZZZZZZZZ
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GridCuocOtoZZZZZZZZZZ))
        Me.pn_Right = New System.Windows.Forms.Panel
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar
        Me.txt_Focus = New System.Windows.Forms.TextBox
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar
        Me.pn_Bottom = New System.Windows.Forms.Panel
        Me.chk_TinhCPBocDo = New System.Windows.Forms.CheckBox
        Me.chk_AnVTKoTinhCuoc = New System.Windows.Forms.CheckBox
        Me.mnu_AnDong = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_Paste = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_Copy = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_Cut = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_XoaDong = New System.Windows.Forms.ToolStripMenuItem
        Me.pic_ComboIcon = New System.Windows.Forms.PictureBox
        Me.mnu_ChenDong = New System.Windows.Forms.ToolStripMenuItem
        Me.Pic_Main = New System.Windows.Forms.PictureBox
        Me.CMS_Grid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.mnu_CopyCungDuong = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_CopySLCuoc = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.mnu_HienDong = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.mnu_CuocCoBanLayTheoGiaTriNoiSuy = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.mnu_ReFillData = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.mnu_TinhCuocTheoLoaiPT = New System.Windows.Forms.ToolStripMenuItem
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ecb_BacHang = New RenreDex.DTECComboBox
        Me.ecb_PhuongTien = New RenreDex.DTECComboBox
        Me.ecb_LoaiDuong = New RenreDex.DTECComboBox
        Me.pn_ToolBar = New System.Windows.Forms.Panel
        Me.TS_DSMau = New System.Windows.Forms.ToolStrip
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel
        Me.cb_DSBangCuoc = New System.Windows.Forms.ToolStripComboBox
        Me.cmd_Open = New System.Windows.Forms.ToolStripButton
        Me.cmd_Edit = New System.Windows.Forms.ToolStripButton
        Me.cmd_Add = New System.Windows.Forms.ToolStripButton
        Me.chk_CoTinhHaoHut = New System.Windows.Forms.CheckBox
        Me.pn_Right.SuspendLayout()
        Me.pn_Bottom.SuspendLayout()
        CType(Me.pic_ComboIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CMS_Grid.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pn_ToolBar.SuspendLayout()
        Me.TS_DSMau.SuspendLayout()
        Me.SuspendLayout()
        '
        'pn_Right
        '
        Me.pn_Right.Controls.Add(Me.VScrollBar1)
        Me.pn_Right.Dock = System.Windows.Forms.DockStyle.Right
        Me.pn_Right.Location = New System.Drawing.Point(769, 0)
        Me.pn_Right.Name = "pn_Right"
        Me.pn_Right.Size = New System.Drawing.Size(17, 425)
        Me.pn_Right.TabIndex = 17
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.VScrollBar1.LargeChange = 1
        Me.VScrollBar1.Location = New System.Drawing.Point(0, 0)
        Me.VScrollBar1.Maximum = 10
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(17, 425)
        Me.VScrollBar1.TabIndex = 0
        '
        'txt_Focus
        '
        Me.txt_Focus.Font = New System.Drawing.Font("", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_Focus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txt_Focus.Location = New System.Drawing.Point(37, 25)
        Me.txt_Focus.Name = "txt_Focus"
        Me.txt_Focus.Size = New System.Drawing.Size(79, 25)
        Me.txt_Focus.TabIndex = 7
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.HScrollBar1.LargeChange = 1
        Me.HScrollBar1.Location = New System.Drawing.Point(434, 0)
        Me.HScrollBar1.Maximum = 10
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(335, 17)
        Me.HScrollBar1.TabIndex = 0
        '
        'pn_Bottom
        '
        Me.pn_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me.pn_Bottom.BackgroundImage = Global.RenreDex.My.Resources.Resources.ScrollBackground
        Me.pn_Bottom.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pn_Bottom.Controls.Add(Me.chk_CoTinhHaoHut)
        Me.pn_Bottom.Controls.Add(Me.chk_TinhCPBocDo)
        Me.pn_Bottom.Controls.Add(Me.chk_AnVTKoTinhCuoc)
        Me.pn_Bottom.Controls.Add(Me.HScrollBar1)
        Me.pn_Bottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pn_Bottom.Location = New System.Drawing.Point(0, 425)
        Me.pn_Bottom.Name = "pn_Bottom"
        Me.pn_Bottom.Padding = New System.Windows.Forms.Padding(0, 0, 17, 0)
        Me.pn_Bottom.Size = New System.Drawing.Size(786, 17)
        Me.pn_Bottom.TabIndex = 18
        '
        'chk_TinhCPBocDo
        '
        Me.chk_TinhCPBocDo.AutoSize = True
        Me.chk_TinhCPBocDo.Checked = True
        Me.chk_TinhCPBocDo.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_TinhCPBocDo.Location = New System.Drawing.Point(158, 1)
        Me.chk_TinhCPBocDo.Name = "chk_TinhCPBocDo"
        Me.chk_TinhCPBocDo.Size = New System.Drawing.Size(116, 17)
        Me.chk_TinhCPBocDo.TabIndex = 18
        Me.chk_TinhCPBocDo.Text = ""
        Me.chk_TinhCPBocDo.UseVisualStyleBackColor = True
        '
        'chk_AnVTKoTinhCuoc
        '
        Me.chk_AnVTKoTinhCuoc.AutoSize = True
        Me.chk_AnVTKoTinhCuoc.Location = New System.Drawing.Point(10, 1)
        Me.chk_AnVTKoTinhCuoc.Name = "chk_AnVTKoTinhCuoc"
        Me.chk_AnVTKoTinhCuoc.Size = New System.Drawing.Size(151, 17)
        Me.chk_AnVTKoTinhCuoc.TabIndex = 17
        Me.chk_AnVTKoTinhCuoc.Text = ""
        Me.chk_AnVTKoTinhCuoc.UseVisualStyleBackColor = True
        '
        'mnu_AnDong
        '
        Me.mnu_AnDong.Name = "mnu_AnDong"
        Me.mnu_AnDong.Size = New System.Drawing.Size(253, 22)
        Me.mnu_AnDong.Text = "Ẩn đồng"
        '
        'mnu_Paste
        '
        Me.mnu_Paste.Image = Global.RenreDex.My.Resources.Resources.Paste
        Me.mnu_Paste.Name = "mnu_Paste"
        Me.mnu_Paste.Size = New System.Drawing.Size(253, 22)
        Me.mnu_Paste.Text = "Dán cước trên nhiều ô"
        '
        'mnu_Copy
        '
        Me.mnu_Copy.Image = Global.RenreDex.My.Resources.Resources.CopyHS
        Me.mnu_Copy.Name = "mnu_Copy"
        Me.mnu_Copy.ShortcutKeyDisplayString = ""
        Me.mnu_Copy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.mnu_Copy.ShowShortcutKeys = False
        Me.mnu_Copy.Size = New System.Drawing.Size(253, 22)
        Me.mnu_Copy.Text = ""
        '
        'mnu_Cut
        '
        Me.mnu_Cut.Image = Global.RenreDex.My.Resources.Resources.CutHS
        Me.mnu_Cut.Name = "mnu_Cut"
        Me.mnu_Cut.Size = New System.Drawing.Size(253, 22)
        Me.mnu_Cut.Text = ""
        '
        'mnu_XoaDong
        '
        Me.mnu_XoaDong.Name = "mnu_XoaDong"
        Me.mnu_XoaDong.Size = New System.Drawing.Size(253, 22)
        Me.mnu_XoaDong.Text = ""
        '
        'pic_ComboIcon
        '
        Me.pic_ComboIcon.Image = Global.RenreDex.My.Resources.Resources.ComboIcon_No
        Me.pic_ComboIcon.Location = New System.Drawing.Point(470, 59)
        Me.pic_ComboIcon.Name = "pic_ComboIcon"
        Me.pic_ComboIcon.Size = New System.Drawing.Size(15, 17)
        Me.pic_ComboIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pic_ComboIcon.TabIndex = 8
        Me.pic_ComboIcon.TabStop = False
        Me.pic_ComboIcon.Visible = False
        '
        'mnu_ChenDong
        '
        Me.mnu_ChenDong.Name = "mnu_ChenDong"
        Me.mnu_ChenDong.Size = New System.Drawing.Size(253, 22)
        Me.mnu_ChenDong.Text = "Chèn đồng"
        '
        'Pic_Main
        '
        Me.Pic_Main.ContextMenuStrip = Me.CMS_Grid
        Me.Pic_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Pic_Main.Location = New System.Drawing.Point(0, 0)
        Me.Pic_Main.Name = "Pic_Main"
        Me.Pic_Main.Size = New System.Drawing.Size(769, 425)
        Me.Pic_Main.TabIndex = 5
        Me.Pic_Main.TabStop = False
        '
        'CMS_Grid
        '
        Me.CMS_Grid.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.CMS_Grid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_Cut, Me.mnu_Copy, Me.mnu_Paste, Me.ToolStripSeparator1, Me.mnu_ChenDong, Me.mnu_XoaDong, Me.ToolStripSeparator2, Me.mnu_CopyCungDuong, Me.mnu_CopySLCuoc, Me.ToolStripSeparator3, Me.mnu_AnDong, Me.mnu_HienDong, Me.ToolStripSeparator4, Me.mnu_CuocCoBanLayTheoGiaTriNoiSuy, Me.ToolStripSeparator5, Me.mnu_ReFillData, Me.ToolStripSeparator6, Me.mnu_TinhCuocTheoLoaiPT})
        Me.CMS_Grid.Name = "CMS_Grid"
        Me.CMS_Grid.Size = New System.Drawing.Size(254, 304)
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(250, 6)
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(250, 6)
        '
        'mnu_CopyCungDuong
        '
        Me.mnu_CopyCungDuong.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.ToolStripMenuItem2})
        Me.mnu_CopyCungDuong.Name = "mnu_CopyCungDuong"
        Me.mnu_CopyCungDuong.Size = New System.Drawing.Size(253, 22)
        Me.mnu_CopyCungDuong.Text = "Copy cước bậc hàng cùng đường"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(170, 22)
        Me.ToolStripMenuItem1.Text = "Copy cước bậc hàng cùng đường"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(170, 22)
        Me.ToolStripMenuItem2.Text = "Mọi phương tiện hiện tại"
        '
        'mnu_CopySLCuoc
        '
        Me.mnu_CopySLCuoc.Name = "mnu_CopySLCuoc"
        Me.mnu_CopySLCuoc.Size = New System.Drawing.Size(253, 22)
        Me.mnu_CopySLCuoc.Text = "Copy STC, số liệu tính cước"
        Me.mnu_CopySLCuoc.Visible = False
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(250, 6)
        '
        'mnu_HienDong
        '
        Me.mnu_HienDong.Name = "mnu_HienDong"
        Me.mnu_HienDong.Size = New System.Drawing.Size(253, 22)
        Me.mnu_HienDong.Text = ""
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(250, 6)
        '
        'mnu_CuocCoBanLayTheoGiaTriNoiSuy
        '
        Me.mnu_CuocCoBanLayTheoGiaTriNoiSuy.Checked = True
        Me.mnu_CuocCoBanLayTheoGiaTriNoiSuy.CheckOnClick = True
        Me.mnu_CuocCoBanLayTheoGiaTriNoiSuy.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnu_CuocCoBanLayTheoGiaTriNoiSuy.Name = "mnu_CuocCoBanLayTheoGiaTriNoiSuy"
        Me.mnu_CuocCoBanLayTheoGiaTriNoiSuy.Size = New System.Drawing.Size(253, 22)
        Me.mnu_CuocCoBanLayTheoGiaTriNoiSuy.Text = ""
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(250, 6)
        '
        'mnu_ReFillData
        '
        Me.mnu_ReFillData.Name = "mnu_ReFillData"
        Me.mnu_ReFillData.Size = New System.Drawing.Size(253, 22)
        Me.mnu_ReFillData.Text = ""
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(250, 6)
        '
        'mnu_TinhCuocTheoLoaiPT
        '
        Me.mnu_TinhCuocTheoLoaiPT.Image = CType(resources.GetObject("mnu_TinhCuocTheoLoaiPT.Image"), System.Drawing.Image)
        Me.mnu_TinhCuocTheoLoaiPT.Name = "mnu_TinhCuocTheoLoaiPT"
        Me.mnu_TinhCuocTheoLoaiPT.Size = New System.Drawing.Size(253, 22)
        Me.mnu_TinhCuocTheoLoaiPT.Text = ""
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.txt_Focus)
        Me.Panel1.Controls.Add(Me.ecb_BacHang)
        Me.Panel1.Controls.Add(Me.ecb_PhuongTien)
        Me.Panel1.Controls.Add(Me.ecb_LoaiDuong)
        Me.Panel1.Controls.Add(Me.pic_ComboIcon)
        Me.Panel1.Controls.Add(Me.Pic_Main)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(769, 425)
        Me.Panel1.TabIndex = 19
        '
        'ecb_BacHang
        '
        Me.ecb_BacHang.BackColor = System.Drawing.Color.White
        Me.ecb_BacHang.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ecb_BacHang.Columns = New String() {""}
        Me.ecb_BacHang.Location = New System.Drawing.Point(18, 25)
        Me.ecb_BacHang.Name = "ecb_BacHang"
        Me.ecb_BacHang.SelectedIndex = -1
        Me.ecb_BacHang.Size = New System.Drawing.Size(44, 34)
        Me.ecb_BacHang.TabIndex = 16
        Me.ecb_BacHang.Visible = False
        '
        'ecb_PhuongTien
        '
        Me.ecb_PhuongTien.BackColor = System.Drawing.Color.White
        Me.ecb_PhuongTien.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ecb_PhuongTien.Columns = New String() {""}
        Me.ecb_PhuongTien.Location = New System.Drawing.Point(112, 25)
        Me.ecb_PhuongTien.Name = "ecb_PhuongTien"
        Me.ecb_PhuongTien.SelectedIndex = -1
        Me.ecb_PhuongTien.Size = New System.Drawing.Size(44, 34)
        Me.ecb_PhuongTien.TabIndex = 15
        Me.ecb_PhuongTien.Visible = False
        '
        'ecb_LoaiDuong
        '
        Me.ecb_LoaiDuong.BackColor = System.Drawing.Color.White
        Me.ecb_LoaiDuong.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ecb_LoaiDuong.Columns = New String() {""}
        Me.ecb_LoaiDuong.Location = New System.Drawing.Point(188, 28)
        Me.ecb_LoaiDuong.Name = "ecb_LoaiDuong"
        Me.ecb_LoaiDuong.SelectedIndex = -1
        Me.ecb_LoaiDuong.Size = New System.Drawing.Size(44, 34)
        Me.ecb_LoaiDuong.TabIndex = 14
        Me.ecb_LoaiDuong.Visible = False
        '
        'pn_ToolBar
        '
        Me.pn_ToolBar.Controls.Add(Me.TS_DSMau)
        Me.pn_ToolBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pn_ToolBar.Location = New System.Drawing.Point(0, 442)
        Me.pn_ToolBar.Name = "pn_ToolBar"
        Me.pn_ToolBar.Size = New System.Drawing.Size(786, 26)
        Me.pn_ToolBar.TabIndex = 17
        '
        'TS_DSMau
        '
        Me.TS_DSMau.Dock = System.Windows.Forms.DockStyle.None
        Me.TS_DSMau.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me.cb_DSBangCuoc, Me.cmd_Open, Me.cmd_Edit, Me.cmd_Add})
        Me.TS_DSMau.Location = New System.Drawing.Point(2, 1)
        Me.TS_DSMau.Name = "TS_DSMau"
        Me.TS_DSMau.Size = New System.Drawing.Size(572, 25)
        Me.TS_DSMau.TabIndex = 3
        Me.TS_DSMau.Text = ""
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(62, 22)
        Me.ToolStripLabel1.Text = ""
        '
        'cb_DSBangCuoc
        '
        Me.cb_DSBangCuoc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_DSBangCuoc.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cb_DSBangCuoc.Items.AddRange(New Object() {"", "", "", "", "", "", "", "", "", "", "", ""})
        Me.cb_DSBangCuoc.Name = "cb_DSBangCuoc"
        Me.cb_DSBangCuoc.Size = New System.Drawing.Size(250, 25)
        Me.cb_DSBangCuoc.ToolTipText = ""
        '
        'cmd_Open
        '
        Me.cmd_Open.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmd_Open.Image = Global.RenreDex.My.Resources.Resources.Open2
        Me.cmd_Open.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmd_Open.Name = "cmd_Open"
        Me.cmd_Open.Size = New System.Drawing.Size(23, 22)
        Me.cmd_Open.Text = ""
        Me.cmd_Open.ToolTipText = ""
        Me.cmd_Open.Visible = False
        '
        'cmd_Edit
        '
        Me.cmd_Edit.Image = CType(resources.GetObject("cmd_Edit.Image"), System.Drawing.Image)
        Me.cmd_Edit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmd_Edit.Name = "cmd_Edit"
        Me.cmd_Edit.Size = New System.Drawing.Size(105, 22)
        Me.cmd_Edit.Text = ""
        Me.cmd_Edit.ToolTipText = ""
        '
        'cmd_Add
        '
        Me.cmd_Add.Image = Global.RenreDex.My.Resources.Resources.Add
        Me.cmd_Add.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmd_Add.Name = "cmd_Add"
        Me.cmd_Add.Size = New System.Drawing.Size(141, 22)
        Me.cmd_Add.Text = ""
        '
        'chk_CoTinhHaoHut
        '
        Me.chk_CoTinhHaoHut.AutoSize = True
        Me.chk_CoTinhHaoHut.Location = New System.Drawing.Point(274, 1)
        Me.chk_CoTinhHaoHut.Name = "chk_CoTinhHaoHut"
        Me.chk_CoTinhHaoHut.Size = New System.Drawing.Size(100, 17)
        Me.chk_CoTinhHaoHut.TabIndex = 19
        Me.chk_CoTinhHaoHut.Text = ""
        Me.chk_CoTinhHaoHut.UseVisualStyleBackColor = True
        '
        'GridCuocOtoZZZZZZZZZZ
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pn_Right)
        Me.Controls.Add(Me.pn_Bottom)
        Me.Controls.Add(Me.pn_ToolBar)
        Me.Name = "GridCuocOtoZZZZZZZZZZ"
        Me.Size = New System.Drawing.Size(786, 468)
        Me.pn_Right.ResumeLayout(False)
        Me.pn_Bottom.ResumeLayout(False)
        Me.pn_Bottom.PerformLayout()
        CType(Me.pic_ComboIcon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CMS_Grid.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.pn_ToolBar.ResumeLayout(False)
        Me.pn_ToolBar.PerformLayout()
        Me.TS_DSMau.ResumeLayout(False)
        Me.TS_DSMau.PerformLayout()
        Me.ResumeLayout(False)
    End Sub
    Private WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Private WithEvents pn_Bottom As System.Windows.Forms.Panel
    Private WithEvents pn_Right As System.Windows.Forms.Panel
    Private WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Private WithEvents txt_Focus As System.Windows.Forms.TextBox
    Private WithEvents TS_DSMau As System.Windows.Forms.ToolStrip
    Private WithEvents cb_DSBangCuoc As System.Windows.Forms.ToolStripComboBox
    Private WithEvents cmd_Open As System.Windows.Forms.ToolStripButton
    Private WithEvents cmd_Edit As System.Windows.Forms.ToolStripButton
    Private WithEvents cmd_Add As System.Windows.Forms.ToolStripButton
    Private WithEvents pn_ToolBar As System.Windows.Forms.Panel
    Private WithEvents chk_CoTinhHaoHut As System.Windows.Forms.CheckBox
    Private WithEvents chk_AnVTKoTinhCuoc As System.Windows.Forms.CheckBox
    Private WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Private WithEvents components As System.ComponentModel.Container
    Private WithEvents mnu_ChenDong As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents Pic_Main As System.Windows.Forms.PictureBox
    Private WithEvents CMS_Grid As System.Windows.Forms.ContextMenuStrip
    Private WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents mnu_CopyCungDuong As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents mnu_AnDong As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnu_HienDong As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents mnu_ReFillData As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents mnu_TinhCuocTheoLoaiPT As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents ecb_PhuongTien As RenreDex.DTECComboBox
    Private WithEvents Panel1 As System.Windows.Forms.Panel
    Private WithEvents ecb_BacHang As RenreDex.DTECComboBox
    Private WithEvents ecb_LoaiDuong As RenreDex.DTECComboBox
    Private WithEvents mnu_CuocCoBanLayTheoGiaTriNoiSuy As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnu_Cut As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnu_Copy As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnu_XoaDong As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents chk_TinhCPBocDo As System.Windows.Forms.CheckBox
    Private WithEvents pic_ComboIcon As System.Windows.Forms.PictureBox
    Private WithEvents mnu_Paste As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnu_CopySLCuoc As System.Windows.Forms.ToolStripMenuItem

End Class
