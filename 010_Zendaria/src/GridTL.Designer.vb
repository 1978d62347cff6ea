Partial Class GridTL
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GridTL))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Pic_ExpandBG = New System.Windows.Forms.PictureBox
        Me.txt_Focus = New System.Windows.Forms.TextBox
        Me.Pic_Main = New System.Windows.Forms.PictureBox
        Me.CMS_Grid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnu_Cut = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_Copy = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_Paste = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.mnu_RowInsert = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_RowRemove = New System.Windows.Forms.ToolStripMenuItem
        Me.pn_Bottom = New System.Windows.Forms.Panel
        Me.chk_HienCotHS = New System.Windows.Forms.CheckBox
        Me.chkHienCV_Dung = New System.Windows.Forms.CheckBox
        Me.chkHienCV_ChuaTD = New System.Windows.Forms.CheckBox
        Me.chkHienCV_Sai = New System.Windows.Forms.CheckBox
        Me.HScrollBar2 = New System.Windows.Forms.HScrollBar
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar
        Me.pn_Right = New System.Windows.Forms.Panel
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CMS_State = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuS_OK = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuS_Warnning = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuS_Error = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.mnus_Clear = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_TraLaiDGCT = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.mnu_TraLaiDMCT = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_TraLaiDMAll = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator
        Me.mnu_TraLaiDGDMForm = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_TinhLaiDGCT = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_TinhLaiDGAll = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_TinhLaiDGForm = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_PhanTichVua = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_VuaThuongPham = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator
        Me.mnu_DungPC30 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_DungPC40 = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_DanhDau_ClearAll = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_DanhDau_DongHienTai = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_DanhDau_LechDG = New System.Windows.Forms.ToolStripMenuItem
        Dim mnu_TraLaiDGAll As System.Windows.Forms.ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Panel1.SuspendLayout()
        CType(Me.Pic_ExpandBG, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CMS_Grid.SuspendLayout()
        Me.pn_Bottom.SuspendLayout()
        Me.pn_Right.SuspendLayout()
        Me.CMS_State.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnu_TraLaiDGAll
        '
        mnu_TraLaiDGAll.Name = "mnu_TraLaiDGAll"
        mnu_TraLaiDGAll.Size = New System.Drawing.Size(338, 22)
        mnu_TraLaiDGAll.Text = "Tra lại đơn giá cho toàn bộ công tác"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Pic_ExpandBG)
        Me.Panel1.Controls.Add(Me.txt_Focus)
        Me.Panel1.Controls.Add(Me.Pic_Main)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1024, 469)
        Me.Panel1.TabIndex = 22
        '
        'Pic_ExpandBG
        '
        Me.Pic_ExpandBG.Image = CType(resources.GetObject("Pic_ExpandBG.Image"), System.Drawing.Image)
        Me.Pic_ExpandBG.Location = New System.Drawing.Point(213, 18)
        Me.Pic_ExpandBG.Name = "Pic_ExpandBG"
        Me.Pic_ExpandBG.Size = New System.Drawing.Size(9, 9)
        Me.Pic_ExpandBG.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Pic_ExpandBG.TabIndex = 8
        Me.Pic_ExpandBG.TabStop = False
        Me.Pic_ExpandBG.Visible = False
        '
        'txt_Focus
        '
        Me.txt_Focus.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_Focus.Location = New System.Drawing.Point(26, 18)
        Me.txt_Focus.Name = "txt_Focus"
        Me.txt_Focus.Size = New System.Drawing.Size(79, 25)
        Me.txt_Focus.TabIndex = 7
        '
        'Pic_Main
        '
        Me.Pic_Main.BackColor = System.Drawing.Color.White
        Me.Pic_Main.ContextMenuStrip = Me.CMS_Grid
        Me.Pic_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Pic_Main.Location = New System.Drawing.Point(0, 0)
        Me.Pic_Main.Name = "Pic_Main"
        Me.Pic_Main.Size = New System.Drawing.Size(1024, 469)
        Me.Pic_Main.TabIndex = 5
        Me.Pic_Main.TabStop = False
        '
        'CMS_Grid
        '
        Me.CMS_Grid.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.CMS_Grid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_Cut, Me.mnu_Copy, Me.mnu_Paste, Me.ToolStripSeparator1, Me.mnu_RowInsert, Me.mnu_RowRemove})
        Me.CMS_Grid.Name = "CMS_Grid"
        Me.CMS_Grid.Size = New System.Drawing.Size(160, 120)
        '
        'mnu_Cut
        '
        Me.mnu_Cut.Image = My.Resources.Resources.Cut
        Me.mnu_Cut.Name = "mnu_Cut"
        Me.mnu_Cut.ShortcutKeyDisplayString = "Ctrl+X"
        Me.mnu_Cut.Size = New System.Drawing.Size(159, 22)
        Me.mnu_Cut.Text = "Cu&t"
        '
        'mnu_Copy
        '
        Me.mnu_Copy.Image = My.Resources.Resources.Copy
        Me.mnu_Copy.Name = "mnu_Copy"
        Me.mnu_Copy.ShortcutKeyDisplayString = "Ctrl+C"
        Me.mnu_Copy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.mnu_Copy.Size = New System.Drawing.Size(159, 22)
        Me.mnu_Copy.Text = "&Copy"
        '
        'mnu_Paste
        '
        Me.mnu_Paste.Image = My.Resources.Resources.Paste
        Me.mnu_Paste.Name = "mnu_Paste"
        Me.mnu_Paste.ShortcutKeyDisplayString = "Ctrl+V"
        Me.mnu_Paste.Size = New System.Drawing.Size(159, 22)
        Me.mnu_Paste.Text = "&Paste"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(156, 6)
        '
        'mnu_RowInsert
        '
        Me.mnu_RowInsert.Name = "mnu_RowInsert"
        Me.mnu_RowInsert.ShortcutKeyDisplayString = "Ins"
        Me.mnu_RowInsert.Size = New System.Drawing.Size(159, 22)
        Me.mnu_RowInsert.Text = "Chèn dòng"
        '
        'mnu_RowRemove
        '
        Me.mnu_RowRemove.Name = "mnu_RowRemove"
        Me.mnu_RowRemove.ShortcutKeyDisplayString = "F8"
        Me.mnu_RowRemove.Size = New System.Drawing.Size(159, 22)
        Me.mnu_RowRemove.Text = "Xóa dòng"
        '
        'pn_Bottom
        '
        Me.pn_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me.pn_Bottom.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pn_Bottom.Controls.Add(Me.chk_HienCotHS)
        Me.pn_Bottom.Controls.Add(Me.chkHienCV_Dung)
        Me.pn_Bottom.Controls.Add(Me.chkHienCV_ChuaTD)
        Me.pn_Bottom.Controls.Add(Me.chkHienCV_Sai)
        Me.pn_Bottom.Controls.Add(Me.HScrollBar2)
        Me.pn_Bottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pn_Bottom.Location = New System.Drawing.Point(0, 469)
        Me.pn_Bottom.Name = "pn_Bottom"
        Me.pn_Bottom.Padding = New System.Windows.Forms.Padding(0, 0, 17, 0)
        Me.pn_Bottom.Size = New System.Drawing.Size(1024, 17)
        Me.pn_Bottom.TabIndex = 21
        '
        'chk_HienCotHS
        '
        Me.chk_HienCotHS.AutoSize = True
        Me.chk_HienCotHS.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_HienCotHS.Location = New System.Drawing.Point(499, 1)
        Me.chk_HienCotHS.Name = "chk_HienCotHS"
        Me.chk_HienCotHS.Size = New System.Drawing.Size(114, 18)
        Me.chk_HienCotHS.TabIndex = 4
        Me.chk_HienCotHS.Text = "Hiện cột hệ số"
        Me.chk_HienCotHS.UseVisualStyleBackColor = True
        '
        'chkHienCV_Dung
        '
        Me.chkHienCV_Dung.AutoSize = True
        Me.chkHienCV_Dung.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkHienCV_Dung.Location = New System.Drawing.Point(299, 1)
        Me.chkHienCV_Dung.Name = "chkHienCV_Dung"
        Me.chkHienCV_Dung.Size = New System.Drawing.Size(109, 18)
        Me.chkHienCV_Dung.TabIndex = 3
        Me.chkHienCV_Dung.Text = "Hiện CV đúng"
        Me.chkHienCV_Dung.UseVisualStyleBackColor = True
        '
        'chkHienCV_ChuaTD
        '
        Me.chkHienCV_ChuaTD.AutoSize = True
        Me.chkHienCV_ChuaTD.Checked = True
        Me.chkHienCV_ChuaTD.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkHienCV_ChuaTD.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkHienCV_ChuaTD.Location = New System.Drawing.Point(119, 1)
        Me.chkHienCV_ChuaTD.Name = "chkHienCV_ChuaTD"
        Me.chkHienCV_ChuaTD.Size = New System.Drawing.Size(174, 18)
        Me.chkHienCV_ChuaTD.TabIndex = 2
        Me.chkHienCV_ChuaTD.Text = "Hiện CV chưa Thẩm tra"
        Me.chkHienCV_ChuaTD.UseVisualStyleBackColor = True
        '
        'chkHienCV_Sai
        '
        Me.chkHienCV_Sai.AutoSize = True
        Me.chkHienCV_Sai.Checked = True
        Me.chkHienCV_Sai.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkHienCV_Sai.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkHienCV_Sai.Location = New System.Drawing.Point(11, 1)
        Me.chkHienCV_Sai.Name = "chkHienCV_Sai"
        Me.chkHienCV_Sai.Size = New System.Drawing.Size(93, 18)
        Me.chkHienCV_Sai.TabIndex = 1
        Me.chkHienCV_Sai.Text = "Hiện CV sai"
        Me.chkHienCV_Sai.UseVisualStyleBackColor = True
        '
        'HScrollBar2
        '
        Me.HScrollBar2.Dock = System.Windows.Forms.DockStyle.Right
        Me.HScrollBar2.Location = New System.Drawing.Point(772, 0)
        Me.HScrollBar2.Name = "HScrollBar2"
        Me.HScrollBar2.Size = New System.Drawing.Size(235, 17)
        Me.HScrollBar2.TabIndex = 0
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.HScrollBar1.Location = New System.Drawing.Point(752, 0)
        Me.HScrollBar1.Maximum = 30
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(255, 17)
        Me.HScrollBar1.TabIndex = 0
        '
        'pn_Right
        '
        Me.pn_Right.Controls.Add(Me.VScrollBar1)
        Me.pn_Right.Dock = System.Windows.Forms.DockStyle.Right
        Me.pn_Right.Location = New System.Drawing.Point(1007, 0)
        Me.pn_Right.Name = "pn_Right"
        Me.pn_Right.Size = New System.Drawing.Size(17, 469)
        Me.pn_Right.TabIndex = 20
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.VScrollBar1.LargeChange = 1
        Me.VScrollBar1.Location = New System.Drawing.Point(0, 0)
        Me.VScrollBar1.Maximum = 10
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(17, 469)
        Me.VScrollBar1.TabIndex = 0
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "Error")
        Me.ImageList1.Images.SetKeyName(1, "OK")
        Me.ImageList1.Images.SetKeyName(2, "Warnning")
        '
        'CMS_State
        '
        Me.CMS_State.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuS_OK, Me.mnuS_Warnning, Me.mnuS_Error, Me.ToolStripSeparator3, Me.mnus_Clear})
        Me.CMS_State.Name = "CMS_State"
        Me.CMS_State.Size = New System.Drawing.Size(189, 98)
        '
        'mnuS_OK
        '
        Me.mnuS_OK.Image = CType(resources.GetObject("mnuS_OK.Image"), System.Drawing.Image)
        Me.mnuS_OK.Name = "mnuS_OK"
        Me.mnuS_OK.Size = New System.Drawing.Size(188, 22)
        Me.mnuS_OK.Text = "Đúng"
        '
        'mnuS_Warnning
        '
        Me.mnuS_Warnning.Image = CType(resources.GetObject("mnuS_Warnning.Image"), System.Drawing.Image)
        Me.mnuS_Warnning.Name = "mnuS_Warnning"
        Me.mnuS_Warnning.Size = New System.Drawing.Size(188, 22)
        Me.mnuS_Warnning.Text = "Chưa được Thẩm tra"
        '
        'mnuS_Error
        '
        Me.mnuS_Error.Image = CType(resources.GetObject("mnuS_Error.Image"), System.Drawing.Image)
        Me.mnuS_Error.Name = "mnuS_Error"
        Me.mnuS_Error.Size = New System.Drawing.Size(188, 22)
        Me.mnuS_Error.Text = "Sai"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(185, 6)
        '
        'mnus_Clear
        '
        Me.mnus_Clear.Name = "mnus_Clear"
        Me.mnus_Clear.Size = New System.Drawing.Size(188, 22)
        Me.mnus_Clear.Text = "Bỏ đánh dấu"
        '
        'mnu_TraLaiDGCT
        '
        Me.mnu_TraLaiDGCT.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnu_TraLaiDGCT.Name = "mnu_TraLaiDGCT"
        Me.mnu_TraLaiDGCT.ShortcutKeyDisplayString = "Ctrl+T"
        Me.mnu_TraLaiDGCT.Size = New System.Drawing.Size(338, 22)
        Me.mnu_TraLaiDGCT.Text = "Tra lại đơn giá cho công tác hiện tại"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(156, 6)
        '
        'mnu_TraLaiDMCT
        '
        Me.mnu_TraLaiDMCT.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnu_TraLaiDMCT.Name = "mnu_TraLaiDMCT"
        Me.mnu_TraLaiDMCT.ShortcutKeyDisplayString = "Ctrl+R"
        Me.mnu_TraLaiDMCT.Size = New System.Drawing.Size(338, 22)
        Me.mnu_TraLaiDMCT.Text = "Tra lại định mức cho công tác hiện tại"
        '
        'mnu_TraLaiDMAll
        '
        Me.mnu_TraLaiDMAll.Name = "mnu_TraLaiDMAll"
        Me.mnu_TraLaiDMAll.Size = New System.Drawing.Size(338, 22)
        Me.mnu_TraLaiDMAll.Text = "Tra lại định mức cho tất cả các công tác"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(156, 6)
        Me.ToolStripSeparator10.Visible = False
        '
        'mnu_TraLaiDGDMForm
        '
        Me.mnu_TraLaiDGDMForm.Name = "mnu_TraLaiDGDMForm"
        Me.mnu_TraLaiDGDMForm.Size = New System.Drawing.Size(338, 22)
        Me.mnu_TraLaiDGDMForm.Text = "Tùy chọn cách tra lại đơn giá, định mức"
        Me.mnu_TraLaiDGDMForm.Visible = False
        '
        'mnu_TinhLaiDGCT
        '
        Me.mnu_TinhLaiDGCT.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnu_TinhLaiDGCT.Name = "mnu_TinhLaiDGCT"
        Me.mnu_TinhLaiDGCT.ShortcutKeyDisplayString = "Ctrl+G"
        Me.mnu_TinhLaiDGCT.Size = New System.Drawing.Size(332, 22)
        Me.mnu_TinhLaiDGCT.Text = "Tính lại đơn giá cho công tác hiện tại"
        '
        'mnu_TinhLaiDGAll
        '
        Me.mnu_TinhLaiDGAll.Name = "mnu_TinhLaiDGAll"
        Me.mnu_TinhLaiDGAll.Size = New System.Drawing.Size(332, 22)
        Me.mnu_TinhLaiDGAll.Text = "Tính lại đơn giá cho toàn bộ các công tác"
        '
        'mnu_TinhLaiDGForm
        '
        Me.mnu_TinhLaiDGForm.Name = "mnu_TinhLaiDGForm"
        Me.mnu_TinhLaiDGForm.Size = New System.Drawing.Size(332, 22)
        Me.mnu_TinhLaiDGForm.Text = "Tùy chọn Tính lại đơn giá"
        Me.mnu_TinhLaiDGForm.Visible = False
        '
        'mnu_PhanTichVua
        '
        Me.mnu_PhanTichVua.Name = "mnu_PhanTichVua"
        Me.mnu_PhanTichVua.Size = New System.Drawing.Size(199, 22)
        Me.mnu_PhanTichVua.Text = "Phân tích chi tiết vữa"
        '
        'mnu_VuaThuongPham
        '
        Me.mnu_VuaThuongPham.Name = "mnu_VuaThuongPham"
        Me.mnu_VuaThuongPham.Size = New System.Drawing.Size(199, 22)
        Me.mnu_VuaThuongPham.Text = "Dùng vữa thương phẩm"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(156, 6)
        '
        'mnu_DungPC30
        '
        Me.mnu_DungPC30.Name = "mnu_DungPC30"
        Me.mnu_DungPC30.Size = New System.Drawing.Size(199, 22)
        Me.mnu_DungPC30.Text = "Dùng vữa PC30"
        '
        'mnu_DungPC40
        '
        Me.mnu_DungPC40.Name = "mnu_DungPC40"
        Me.mnu_DungPC40.Size = New System.Drawing.Size(199, 22)
        Me.mnu_DungPC40.Text = "Dùng vữa PC40"
        '
        'mnu_DanhDau_ClearAll
        '
        Me.mnu_DanhDau_ClearAll.Name = "mnu_DanhDau_ClearAll"
        Me.mnu_DanhDau_ClearAll.Size = New System.Drawing.Size(252, 22)
        Me.mnu_DanhDau_ClearAll.Text = "Bỏ toàn bộ đánh dầu"
        '
        'mnu_DanhDau_DongHienTai
        '
        Me.mnu_DanhDau_DongHienTai.Name = "mnu_DanhDau_DongHienTai"
        Me.mnu_DanhDau_DongHienTai.Size = New System.Drawing.Size(252, 22)
        Me.mnu_DanhDau_DongHienTai.Text = "Dòng hiện tại"
        '
        'mnu_DanhDau_LechDG
        '
        Me.mnu_DanhDau_LechDG.Name = "mnu_DanhDau_LechDG"
        Me.mnu_DanhDau_LechDG.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.L), System.Windows.Forms.Keys)
        Me.mnu_DanhDau_LechDG.Size = New System.Drawing.Size(252, 22)
        Me.mnu_DanhDau_LechDG.Text = "Công tác bị sai lệch đơn giá"
        '
        'GridTL
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pn_Right)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pn_Bottom)
        Me.Name = "GridTL"
        Me.Size = New System.Drawing.Size(1024, 486)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.Pic_ExpandBG, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CMS_Grid.ResumeLayout(False)
        Me.pn_Bottom.ResumeLayout(False)
        Me.pn_Bottom.PerformLayout()
        Me.pn_Right.ResumeLayout(False)
        Me.CMS_State.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Pic_Main As System.Windows.Forms.PictureBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Public WithEvents txt_Focus As System.Windows.Forms.TextBox
    Friend WithEvents pn_Bottom As System.Windows.Forms.Panel
    Friend WithEvents pn_Right As System.Windows.Forms.Panel
    Public WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Friend WithEvents Pic_ExpandBG As System.Windows.Forms.PictureBox
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents CMS_State As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuS_OK As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuS_Warnning As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuS_Error As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator

End Class
