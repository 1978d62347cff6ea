<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCustomImport
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.txt_DGVL = New System.Windows.Forms.TextBox()
        Me.txt_DGM = New System.Windows.Forms.TextBox()
        Me.txt_DGVLp = New System.Windows.Forms.TextBox()
        Me.txt_DGNC = New System.Windows.Forms.TextBox()
        Me.chk_DGVLp = New System.Windows.Forms.CheckBox()
        Me.chk_DGNC = New System.Windows.Forms.CheckBox()
        Me.chk_DGVL = New System.Windows.Forms.CheckBox()
        Me.chk_DGM = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txt_MSCV = New System.Windows.Forms.TextBox()
        Me.txt_KL = New System.Windows.Forms.TextBox()
        Me.txt_TenCV = New System.Windows.Forms.TextBox()
        Me.txt_DVTinh = New System.Windows.Forms.TextBox()
        Me.txt_DongBD = New System.Windows.Forms.TextBox()
        Me.cb_TenSheet = New System.Windows.Forms.ComboBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.chk_TenCV = New System.Windows.Forms.CheckBox()
        Me.chk_DVTinh = New System.Windows.Forms.CheckBox()
        Me.chk_MSCV = New System.Windows.Forms.CheckBox()
        Me.chk_KL = New System.Windows.Forms.CheckBox()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.mnu_File = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Open = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmd_OK = New System.Windows.Forms.Button()
        Me.cmd_Cancel = New System.Windows.Forms.Button()
        Me.TimerStartUp = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.txt_HSVL = New System.Windows.Forms.TextBox()
        Me.txt_HSNC = New System.Windows.Forms.TextBox()
        Me.txt_HSM = New System.Windows.Forms.TextBox()
        Me.chk_HSNC = New System.Windows.Forms.CheckBox()
        Me.chk_HSM = New System.Windows.Forms.CheckBox()
        Me.chk_HSVL = New System.Windows.Forms.CheckBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.txt_HSPhu = New System.Windows.Forms.TextBox()
        Me.chk_HSPhu = New System.Windows.Forms.CheckBox()
        Me.txt_SoCK = New System.Windows.Forms.TextBox()
        Me.txt_Cao = New System.Windows.Forms.TextBox()
        Me.txt_Dai = New System.Windows.Forms.TextBox()
        Me.txt_Rong = New System.Windows.Forms.TextBox()
        Me.chk_Dai = New System.Windows.Forms.CheckBox()
        Me.chk_Rong = New System.Windows.Forms.CheckBox()
        Me.chk_SoCK = New System.Windows.Forms.CheckBox()
        Me.chk_Cao = New System.Windows.Forms.CheckBox()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.txt_DGVL)
        Me.GroupBox4.Controls.Add(Me.txt_DGM)
        Me.GroupBox4.Controls.Add(Me.txt_DGVLp)
        Me.GroupBox4.Controls.Add(Me.txt_DGNC)
        Me.GroupBox4.Controls.Add(Me.chk_DGVLp)
        Me.GroupBox4.Controls.Add(Me.chk_DGNC)
        Me.GroupBox4.Controls.Add(Me.chk_DGVL)
        Me.GroupBox4.Controls.Add(Me.chk_DGM)
        Me.GroupBox4.Location = New System.Drawing.Point(151, 19)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(162, 154)
        Me.GroupBox4.TabIndex = 20
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Các cột đơn giá"
        '
        'txt_DGVL
        '
        Me.txt_DGVL.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_DGVL.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_DGVL.Location = New System.Drawing.Point(110, 19)
        Me.txt_DGVL.Name = "txt_DGVL"
        Me.txt_DGVL.Size = New System.Drawing.Size(32, 22)
        Me.txt_DGVL.TabIndex = 0
        Me.txt_DGVL.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ToolTip1.SetToolTip(Me.txt_DGVL, "Điền cột đơn giá vật liệu vào đây.")
        '
        'txt_DGM
        '
        Me.txt_DGM.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_DGM.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_DGM.Location = New System.Drawing.Point(110, 97)
        Me.txt_DGM.Name = "txt_DGM"
        Me.txt_DGM.Size = New System.Drawing.Size(32, 22)
        Me.txt_DGM.TabIndex = 7
        Me.txt_DGM.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ToolTip1.SetToolTip(Me.txt_DGM, "Điền cột đơn giá máy vào đây.")
        '
        'txt_DGVLp
        '
        Me.txt_DGVLp.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_DGVLp.Enabled = False
        Me.txt_DGVLp.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_DGVLp.Location = New System.Drawing.Point(110, 45)
        Me.txt_DGVLp.Name = "txt_DGVLp"
        Me.txt_DGVLp.Size = New System.Drawing.Size(32, 22)
        Me.txt_DGVLp.TabIndex = 3
        Me.txt_DGVLp.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ToolTip1.SetToolTip(Me.txt_DGVLp, "Điền cột đơn giá vật liệu phụ vào đây.")
        '
        'txt_DGNC
        '
        Me.txt_DGNC.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_DGNC.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_DGNC.Location = New System.Drawing.Point(110, 71)
        Me.txt_DGNC.Name = "txt_DGNC"
        Me.txt_DGNC.Size = New System.Drawing.Size(32, 22)
        Me.txt_DGNC.TabIndex = 5
        Me.txt_DGNC.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ToolTip1.SetToolTip(Me.txt_DGNC, "Điền cột đơn giá nhân công vào đây.")
        '
        'chk_DGVLp
        '
        Me.chk_DGVLp.AutoSize = True
        Me.chk_DGVLp.Location = New System.Drawing.Point(11, 48)
        Me.chk_DGVLp.Name = "chk_DGVLp"
        Me.chk_DGVLp.Size = New System.Drawing.Size(103, 17)
        Me.chk_DGVLp.TabIndex = 12
        Me.chk_DGVLp.Text = "Đơn giá VL phụ:"
        Me.chk_DGVLp.UseVisualStyleBackColor = True
        '
        'chk_DGNC
        '
        Me.chk_DGNC.AutoSize = True
        Me.chk_DGNC.Checked = True
        Me.chk_DGNC.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_DGNC.Location = New System.Drawing.Point(11, 74)
        Me.chk_DGNC.Name = "chk_DGNC"
        Me.chk_DGNC.Size = New System.Drawing.Size(84, 17)
        Me.chk_DGNC.TabIndex = 13
        Me.chk_DGNC.Text = "Đơn giá NC:"
        Me.chk_DGNC.UseVisualStyleBackColor = True
        '
        'chk_DGVL
        '
        Me.chk_DGVL.AutoSize = True
        Me.chk_DGVL.Checked = True
        Me.chk_DGVL.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_DGVL.Location = New System.Drawing.Point(11, 22)
        Me.chk_DGVL.Name = "chk_DGVL"
        Me.chk_DGVL.Size = New System.Drawing.Size(82, 17)
        Me.chk_DGVL.TabIndex = 16
        Me.chk_DGVL.Text = "Đơn giá VL:"
        Me.chk_DGVL.UseVisualStyleBackColor = True
        '
        'chk_DGM
        '
        Me.chk_DGM.AutoSize = True
        Me.chk_DGM.Checked = True
        Me.chk_DGM.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_DGM.Location = New System.Drawing.Point(11, 101)
        Me.chk_DGM.Name = "chk_DGM"
        Me.chk_DGM.Size = New System.Drawing.Size(88, 17)
        Me.chk_DGM.TabIndex = 14
        Me.chk_DGM.Text = "Đơn giá máy:"
        Me.chk_DGM.UseVisualStyleBackColor = True
        '
        'txt_MSCV
        '
        Me.txt_MSCV.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_MSCV.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_MSCV.Location = New System.Drawing.Point(86, 19)
        Me.txt_MSCV.Name = "txt_MSCV"
        Me.txt_MSCV.Size = New System.Drawing.Size(32, 22)
        Me.txt_MSCV.TabIndex = 0
        Me.txt_MSCV.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ToolTip1.SetToolTip(Me.txt_MSCV, "Điền cột mã hiệu công việc vào đây.")
        '
        'txt_KL
        '
        Me.txt_KL.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_KL.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_KL.Location = New System.Drawing.Point(86, 97)
        Me.txt_KL.Name = "txt_KL"
        Me.txt_KL.Size = New System.Drawing.Size(32, 22)
        Me.txt_KL.TabIndex = 7
        Me.txt_KL.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ToolTip1.SetToolTip(Me.txt_KL, "Điền cột khối lượng vào đây.")
        '
        'txt_TenCV
        '
        Me.txt_TenCV.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_TenCV.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_TenCV.Location = New System.Drawing.Point(86, 45)
        Me.txt_TenCV.Name = "txt_TenCV"
        Me.txt_TenCV.Size = New System.Drawing.Size(32, 22)
        Me.txt_TenCV.TabIndex = 3
        Me.txt_TenCV.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ToolTip1.SetToolTip(Me.txt_TenCV, "Điền cột tên công việc vào đây.")
        '
        'txt_DVTinh
        '
        Me.txt_DVTinh.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_DVTinh.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_DVTinh.Location = New System.Drawing.Point(86, 71)
        Me.txt_DVTinh.Name = "txt_DVTinh"
        Me.txt_DVTinh.Size = New System.Drawing.Size(32, 22)
        Me.txt_DVTinh.TabIndex = 5
        Me.txt_DVTinh.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ToolTip1.SetToolTip(Me.txt_DVTinh, "Điền cột đơn vị tính vào đây.")
        '
        'txt_DongBD
        '
        Me.txt_DongBD.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_DongBD.Location = New System.Drawing.Point(89, 18)
        Me.txt_DongBD.Name = "txt_DongBD"
        Me.txt_DongBD.Size = New System.Drawing.Size(37, 22)
        Me.txt_DongBD.TabIndex = 2
        Me.txt_DongBD.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.ToolTip1.SetToolTip(Me.txt_DongBD, "Dòng bắt đầu dữ liệu (bắt đầu từ sau dòng tiêu đề cột)")
        '
        'cb_TenSheet
        '
        Me.cb_TenSheet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_TenSheet.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cb_TenSheet.FormattingEnabled = True
        Me.cb_TenSheet.Location = New System.Drawing.Point(51, 18)
        Me.cb_TenSheet.Name = "cb_TenSheet"
        Me.cb_TenSheet.Size = New System.Drawing.Size(245, 22)
        Me.cb_TenSheet.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.cb_TenSheet, "Click để chọn Sheet Tiên lượng")
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.txt_MSCV)
        Me.GroupBox3.Controls.Add(Me.txt_KL)
        Me.GroupBox3.Controls.Add(Me.txt_TenCV)
        Me.GroupBox3.Controls.Add(Me.txt_DVTinh)
        Me.GroupBox3.Controls.Add(Me.chk_TenCV)
        Me.GroupBox3.Controls.Add(Me.chk_DVTinh)
        Me.GroupBox3.Controls.Add(Me.chk_MSCV)
        Me.GroupBox3.Controls.Add(Me.chk_KL)
        Me.GroupBox3.Location = New System.Drawing.Point(6, 19)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(139, 154)
        Me.GroupBox3.TabIndex = 19
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Các cột cơ bản"
        '
        'chk_TenCV
        '
        Me.chk_TenCV.AutoSize = True
        Me.chk_TenCV.Checked = True
        Me.chk_TenCV.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_TenCV.Location = New System.Drawing.Point(11, 48)
        Me.chk_TenCV.Name = "chk_TenCV"
        Me.chk_TenCV.Size = New System.Drawing.Size(65, 17)
        Me.chk_TenCV.TabIndex = 12
        Me.chk_TenCV.Text = "Tên CV:"
        Me.chk_TenCV.UseVisualStyleBackColor = True
        '
        'chk_DVTinh
        '
        Me.chk_DVTinh.AutoSize = True
        Me.chk_DVTinh.Checked = True
        Me.chk_DVTinh.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_DVTinh.Location = New System.Drawing.Point(11, 74)
        Me.chk_DVTinh.Name = "chk_DVTinh"
        Me.chk_DVTinh.Size = New System.Drawing.Size(60, 17)
        Me.chk_DVTinh.TabIndex = 13
        Me.chk_DVTinh.Text = "Đơn vị:"
        Me.chk_DVTinh.UseVisualStyleBackColor = True
        '
        'chk_MSCV
        '
        Me.chk_MSCV.AutoSize = True
        Me.chk_MSCV.Checked = True
        Me.chk_MSCV.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_MSCV.Location = New System.Drawing.Point(11, 22)
        Me.chk_MSCV.Name = "chk_MSCV"
        Me.chk_MSCV.Size = New System.Drawing.Size(61, 17)
        Me.chk_MSCV.TabIndex = 16
        Me.chk_MSCV.Text = "Mã CV:"
        Me.chk_MSCV.UseVisualStyleBackColor = True
        '
        'chk_KL
        '
        Me.chk_KL.AutoSize = True
        Me.chk_KL.Checked = True
        Me.chk_KL.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_KL.Location = New System.Drawing.Point(11, 101)
        Me.chk_KL.Name = "chk_KL"
        Me.chk_KL.Size = New System.Drawing.Size(79, 17)
        Me.chk_KL.TabIndex = 14
        Me.chk_KL.Text = "Khối lượng:"
        Me.chk_KL.UseVisualStyleBackColor = True
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.txt_DongBD)
        Me.GroupBox7.Controls.Add(Me.Label2)
        Me.GroupBox7.Controls.Add(Me.cmd_OK)
        Me.GroupBox7.Controls.Add(Me.cmd_Cancel)
        Me.GroupBox7.Location = New System.Drawing.Point(322, 14)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(313, 53)
        Me.GroupBox7.TabIndex = 12
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Dòng bắt đầu lấy dữ liệu:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(76, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Dòng bắt đầu:"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_File})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(908, 24)
        Me.MenuStrip1.TabIndex = 13
        Me.MenuStrip1.Text = "MenuStrip1"
        Me.MenuStrip1.Visible = False
        '
        'mnu_File
        '
        Me.mnu_File.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_Open})
        Me.mnu_File.Name = "mnu_File"
        Me.mnu_File.Size = New System.Drawing.Size(37, 20)
        Me.mnu_File.Text = "File"
        '
        'mnu_Open
        '
        Me.mnu_Open.Name = "mnu_Open"
        Me.mnu_Open.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.mnu_Open.Size = New System.Drawing.Size(146, 22)
        Me.mnu_Open.Text = "Open"
        '
        'cmd_OK
        '
        Me.cmd_OK.Location = New System.Drawing.Point(144, 12)
        Me.cmd_OK.Name = "cmd_OK"
        Me.cmd_OK.Size = New System.Drawing.Size(88, 23)
        Me.cmd_OK.TabIndex = 15
        Me.cmd_OK.Text = "Đồng ý"
        Me.cmd_OK.UseVisualStyleBackColor = True
        '
        'cmd_Cancel
        '
        Me.cmd_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmd_Cancel.Location = New System.Drawing.Point(238, 12)
        Me.cmd_Cancel.Name = "cmd_Cancel"
        Me.cmd_Cancel.Size = New System.Drawing.Size(75, 23)
        Me.cmd_Cancel.TabIndex = 14
        Me.cmd_Cancel.Text = "Hủy bỏ"
        Me.cmd_Cancel.UseVisualStyleBackColor = True
        '
        'TimerStartUp
        '
        Me.TimerStartUp.Interval = 1000
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.cb_TenSheet)
        Me.GroupBox1.Location = New System.Drawing.Point(3, 14)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(313, 53)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Chọn sheet Tiên lượng (sheet đơn giá)"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Sheet:"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.GroupBox6)
        Me.GroupBox2.Controls.Add(Me.GroupBox5)
        Me.GroupBox2.Controls.Add(Me.GroupBox4)
        Me.GroupBox2.Controls.Add(Me.GroupBox3)
        Me.GroupBox2.Location = New System.Drawing.Point(43, 73)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(642, 177)
        Me.GroupBox2.TabIndex = 11
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Chọn cột dữ liệu"
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.txt_HSVL)
        Me.GroupBox6.Controls.Add(Me.txt_HSNC)
        Me.GroupBox6.Controls.Add(Me.txt_HSM)
        Me.GroupBox6.Controls.Add(Me.chk_HSNC)
        Me.GroupBox6.Controls.Add(Me.chk_HSM)
        Me.GroupBox6.Controls.Add(Me.chk_HSVL)
        Me.GroupBox6.Location = New System.Drawing.Point(487, 19)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(139, 154)
        Me.GroupBox6.TabIndex = 22
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Các cột hệ số"
        '
        'txt_HSVL
        '
        Me.txt_HSVL.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_HSVL.Enabled = False
        Me.txt_HSVL.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_HSVL.Location = New System.Drawing.Point(86, 19)
        Me.txt_HSVL.Name = "txt_HSVL"
        Me.txt_HSVL.Size = New System.Drawing.Size(32, 22)
        Me.txt_HSVL.TabIndex = 0
        Me.txt_HSVL.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txt_HSNC
        '
        Me.txt_HSNC.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_HSNC.Enabled = False
        Me.txt_HSNC.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_HSNC.Location = New System.Drawing.Point(86, 45)
        Me.txt_HSNC.Name = "txt_HSNC"
        Me.txt_HSNC.Size = New System.Drawing.Size(32, 22)
        Me.txt_HSNC.TabIndex = 3
        Me.txt_HSNC.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txt_HSM
        '
        Me.txt_HSM.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_HSM.Enabled = False
        Me.txt_HSM.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_HSM.Location = New System.Drawing.Point(86, 71)
        Me.txt_HSM.Name = "txt_HSM"
        Me.txt_HSM.Size = New System.Drawing.Size(32, 22)
        Me.txt_HSM.TabIndex = 5
        Me.txt_HSM.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'chk_HSNC
        '
        Me.chk_HSNC.AutoSize = True
        Me.chk_HSNC.Location = New System.Drawing.Point(11, 48)
        Me.chk_HSNC.Name = "chk_HSNC"
        Me.chk_HSNC.Size = New System.Drawing.Size(75, 17)
        Me.chk_HSNC.TabIndex = 12
        Me.chk_HSNC.Text = "Hệ số NC:"
        Me.chk_HSNC.UseVisualStyleBackColor = True
        '
        'chk_HSM
        '
        Me.chk_HSM.AutoSize = True
        Me.chk_HSM.Location = New System.Drawing.Point(11, 74)
        Me.chk_HSM.Name = "chk_HSM"
        Me.chk_HSM.Size = New System.Drawing.Size(80, 17)
        Me.chk_HSM.TabIndex = 13
        Me.chk_HSM.Text = "Hệ số Máy:"
        Me.chk_HSM.UseVisualStyleBackColor = True
        '
        'chk_HSVL
        '
        Me.chk_HSVL.AutoSize = True
        Me.chk_HSVL.Location = New System.Drawing.Point(11, 22)
        Me.chk_HSVL.Name = "chk_HSVL"
        Me.chk_HSVL.Size = New System.Drawing.Size(73, 17)
        Me.chk_HSVL.TabIndex = 16
        Me.chk_HSVL.Text = "Hệ số VL:"
        Me.chk_HSVL.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.txt_HSPhu)
        Me.GroupBox5.Controls.Add(Me.chk_HSPhu)
        Me.GroupBox5.Controls.Add(Me.txt_SoCK)
        Me.GroupBox5.Controls.Add(Me.txt_Cao)
        Me.GroupBox5.Controls.Add(Me.txt_Dai)
        Me.GroupBox5.Controls.Add(Me.txt_Rong)
        Me.GroupBox5.Controls.Add(Me.chk_Dai)
        Me.GroupBox5.Controls.Add(Me.chk_Rong)
        Me.GroupBox5.Controls.Add(Me.chk_SoCK)
        Me.GroupBox5.Controls.Add(Me.chk_Cao)
        Me.GroupBox5.Location = New System.Drawing.Point(319, 19)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(162, 154)
        Me.GroupBox5.TabIndex = 21
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Các cột kích thước:"
        '
        'txt_HSPhu
        '
        Me.txt_HSPhu.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_HSPhu.Enabled = False
        Me.txt_HSPhu.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_HSPhu.Location = New System.Drawing.Point(110, 123)
        Me.txt_HSPhu.Name = "txt_HSPhu"
        Me.txt_HSPhu.Size = New System.Drawing.Size(32, 22)
        Me.txt_HSPhu.TabIndex = 17
        Me.txt_HSPhu.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'chk_HSPhu
        '
        Me.chk_HSPhu.AutoSize = True
        Me.chk_HSPhu.Location = New System.Drawing.Point(11, 127)
        Me.chk_HSPhu.Name = "chk_HSPhu"
        Me.chk_HSPhu.Size = New System.Drawing.Size(78, 17)
        Me.chk_HSPhu.TabIndex = 18
        Me.chk_HSPhu.Text = "Hệ số phụ:"
        Me.chk_HSPhu.UseVisualStyleBackColor = True
        '
        'txt_SoCK
        '
        Me.txt_SoCK.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_SoCK.Enabled = False
        Me.txt_SoCK.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_SoCK.Location = New System.Drawing.Point(110, 19)
        Me.txt_SoCK.Name = "txt_SoCK"
        Me.txt_SoCK.Size = New System.Drawing.Size(32, 22)
        Me.txt_SoCK.TabIndex = 0
        Me.txt_SoCK.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txt_Cao
        '
        Me.txt_Cao.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_Cao.Enabled = False
        Me.txt_Cao.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_Cao.Location = New System.Drawing.Point(110, 97)
        Me.txt_Cao.Name = "txt_Cao"
        Me.txt_Cao.Size = New System.Drawing.Size(32, 22)
        Me.txt_Cao.TabIndex = 7
        Me.txt_Cao.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txt_Dai
        '
        Me.txt_Dai.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_Dai.Enabled = False
        Me.txt_Dai.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_Dai.Location = New System.Drawing.Point(110, 45)
        Me.txt_Dai.Name = "txt_Dai"
        Me.txt_Dai.Size = New System.Drawing.Size(32, 22)
        Me.txt_Dai.TabIndex = 3
        Me.txt_Dai.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txt_Rong
        '
        Me.txt_Rong.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_Rong.Enabled = False
        Me.txt_Rong.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_Rong.Location = New System.Drawing.Point(110, 71)
        Me.txt_Rong.Name = "txt_Rong"
        Me.txt_Rong.Size = New System.Drawing.Size(32, 22)
        Me.txt_Rong.TabIndex = 5
        Me.txt_Rong.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'chk_Dai
        '
        Me.chk_Dai.AutoSize = True
        Me.chk_Dai.Location = New System.Drawing.Point(11, 48)
        Me.chk_Dai.Name = "chk_Dai"
        Me.chk_Dai.Size = New System.Drawing.Size(73, 17)
        Me.chk_Dai.TabIndex = 12
        Me.chk_Dai.Text = "Chiều dài:"
        Me.chk_Dai.UseVisualStyleBackColor = True
        '
        'chk_Rong
        '
        Me.chk_Rong.AutoSize = True
        Me.chk_Rong.Location = New System.Drawing.Point(11, 74)
        Me.chk_Rong.Name = "chk_Rong"
        Me.chk_Rong.Size = New System.Drawing.Size(80, 17)
        Me.chk_Rong.TabIndex = 13
        Me.chk_Rong.Text = "Chiều rộng:"
        Me.chk_Rong.UseVisualStyleBackColor = True
        '
        'chk_SoCK
        '
        Me.chk_SoCK.AutoSize = True
        Me.chk_SoCK.Location = New System.Drawing.Point(11, 22)
        Me.chk_SoCK.Name = "chk_SoCK"
        Me.chk_SoCK.Size = New System.Drawing.Size(86, 17)
        Me.chk_SoCK.TabIndex = 16
        Me.chk_SoCK.Text = "Số cấu kiện:"
        Me.chk_SoCK.UseVisualStyleBackColor = True
        '
        'chk_Cao
        '
        Me.chk_Cao.AutoSize = True
        Me.chk_Cao.Location = New System.Drawing.Point(11, 101)
        Me.chk_Cao.Name = "chk_Cao"
        Me.chk_Cao.Size = New System.Drawing.Size(77, 17)
        Me.chk_Cao.TabIndex = 14
        Me.chk_Cao.Text = "Chiều cao:"
        Me.chk_Cao.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 447)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(907, 22)
        Me.StatusStrip1.TabIndex = 14
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(322, 319)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(226, 58)
        Me.Panel1.TabIndex = 15
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.GroupBox2)
        Me.Panel2.Controls.Add(Me.GroupBox1)
        Me.Panel2.Controls.Add(Me.GroupBox7)
        Me.Panel2.Location = New System.Drawing.Point(38, -6)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(834, 294)
        Me.Panel2.TabIndex = 16
        '
        'frmCustomImport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(907, 469)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Name = "frmCustomImport"
        Me.Text = "frmCustomImport"
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents txt_DGVL As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents txt_DGM As System.Windows.Forms.TextBox
    Friend WithEvents txt_DGVLp As System.Windows.Forms.TextBox
    Friend WithEvents txt_DGNC As System.Windows.Forms.TextBox
    Friend WithEvents chk_DGVLp As System.Windows.Forms.CheckBox
    Friend WithEvents chk_DGNC As System.Windows.Forms.CheckBox
    Friend WithEvents chk_DGVL As System.Windows.Forms.CheckBox
    Friend WithEvents chk_DGM As System.Windows.Forms.CheckBox
    Friend WithEvents txt_MSCV As System.Windows.Forms.TextBox
    Friend WithEvents txt_KL As System.Windows.Forms.TextBox
    Friend WithEvents txt_TenCV As System.Windows.Forms.TextBox
    Friend WithEvents txt_DVTinh As System.Windows.Forms.TextBox
    Friend WithEvents txt_DongBD As System.Windows.Forms.TextBox
    Friend WithEvents cb_TenSheet As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents chk_TenCV As System.Windows.Forms.CheckBox
    Friend WithEvents chk_DVTinh As System.Windows.Forms.CheckBox
    Friend WithEvents chk_MSCV As System.Windows.Forms.CheckBox
    Friend WithEvents chk_KL As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox7 As GroupBox
    Friend WithEvents Label2 As Label
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents mnu_File As ToolStripMenuItem
    Friend WithEvents mnu_Open As ToolStripMenuItem
    Friend WithEvents cmd_OK As Button
    Friend WithEvents cmd_Cancel As Button
    Friend WithEvents TimerStartUp As Timer
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents txt_HSVL As System.Windows.Forms.TextBox
    Friend WithEvents txt_HSNC As System.Windows.Forms.TextBox
    Friend WithEvents txt_HSM As System.Windows.Forms.TextBox
    Friend WithEvents chk_HSNC As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HSM As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HSVL As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents txt_HSPhu As System.Windows.Forms.TextBox
    Friend WithEvents chk_HSPhu As System.Windows.Forms.CheckBox
    Friend WithEvents txt_SoCK As System.Windows.Forms.TextBox
    Friend WithEvents txt_Cao As System.Windows.Forms.TextBox
    Friend WithEvents txt_Dai As System.Windows.Forms.TextBox
    Friend WithEvents txt_Rong As System.Windows.Forms.TextBox
    Friend WithEvents chk_Dai As System.Windows.Forms.CheckBox
    Friend WithEvents chk_Rong As System.Windows.Forms.CheckBox
    Friend WithEvents chk_SoCK As System.Windows.Forms.CheckBox
    Friend WithEvents chk_Cao As System.Windows.Forms.CheckBox
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
End Class
