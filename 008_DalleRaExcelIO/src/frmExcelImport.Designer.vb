<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExcelImport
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmExcelImport))
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.cmd_GetData = New System.Windows.Forms.Button()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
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
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.txt_DGVL = New System.Windows.Forms.TextBox()
        Me.txt_DGM = New System.Windows.Forms.TextBox()
        Me.txt_DGVLp = New System.Windows.Forms.TextBox()
        Me.txt_DGNC = New System.Windows.Forms.TextBox()
        Me.chk_DGVLp = New System.Windows.Forms.CheckBox()
        Me.chk_DGNC = New System.Windows.Forms.CheckBox()
        Me.chk_DGVL = New System.Windows.Forms.CheckBox()
        Me.chk_DGM = New System.Windows.Forms.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.txt_MSCV = New System.Windows.Forms.TextBox()
        Me.txt_KL = New System.Windows.Forms.TextBox()
        Me.txt_TenCV = New System.Windows.Forms.TextBox()
        Me.txt_DVTinh = New System.Windows.Forms.TextBox()
        Me.chk_TenCV = New System.Windows.Forms.CheckBox()
        Me.chk_DVTinh = New System.Windows.Forms.CheckBox()
        Me.chk_MSCV = New System.Windows.Forms.CheckBox()
        Me.chk_KL = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cb_TenSheet = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txt_FilePath = New System.Windows.Forms.TextBox()
        Me.cb_MauExcel = New System.Windows.Forms.ComboBox()
        Me.cmd_Open = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.WBV = New SpreadsheetGear.Windows.Forms.WorkbookView()
        Me.TimerStartUp = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel1.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 539)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(793, 22)
        Me.StatusStrip1.TabIndex = 1
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cmd_GetData)
        Me.Panel1.Controls.Add(Me.TextBox1)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.GroupBox6)
        Me.Panel1.Controls.Add(Me.GroupBox5)
        Me.Panel1.Controls.Add(Me.GroupBox4)
        Me.Panel1.Controls.Add(Me.GroupBox3)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.cb_TenSheet)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.txt_FilePath)
        Me.Panel1.Controls.Add(Me.cb_MauExcel)
        Me.Panel1.Controls.Add(Me.cmd_Open)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(793, 194)
        Me.Panel1.TabIndex = 2
        '
        'cmd_GetData
        '
        Me.cmd_GetData.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_GetData.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmd_GetData.Location = New System.Drawing.Point(645, 111)
        Me.cmd_GetData.Name = "cmd_GetData"
        Me.cmd_GetData.Size = New System.Drawing.Size(136, 41)
        Me.cmd_GetData.TabIndex = 28
        Me.cmd_GetData.Text = "Lấy dữ liệu"
        Me.ToolTip1.SetToolTip(Me.cmd_GetData, "Chọn file Excel cần lấy dữ liệu")
        Me.cmd_GetData.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TextBox1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox1.Location = New System.Drawing.Point(734, 84)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(47, 22)
        Me.TextBox1.TabIndex = 27
        Me.TextBox1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(642, 89)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(86, 14)
        Me.Label4.TabIndex = 26
        Me.Label4.Text = "Dòng bắt đầu:"
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.txt_HSVL)
        Me.GroupBox6.Controls.Add(Me.txt_HSNC)
        Me.GroupBox6.Controls.Add(Me.txt_HSM)
        Me.GroupBox6.Controls.Add(Me.chk_HSNC)
        Me.GroupBox6.Controls.Add(Me.chk_HSM)
        Me.GroupBox6.Controls.Add(Me.chk_HSVL)
        Me.GroupBox6.Location = New System.Drawing.Point(532, 66)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(104, 124)
        Me.GroupBox6.TabIndex = 25
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Các cột hệ số"
        '
        'txt_HSVL
        '
        Me.txt_HSVL.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_HSVL.Enabled = False
        Me.txt_HSVL.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_HSVL.Location = New System.Drawing.Point(61, 19)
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
        Me.txt_HSNC.Location = New System.Drawing.Point(61, 45)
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
        Me.txt_HSM.Location = New System.Drawing.Point(61, 71)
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
        Me.chk_HSNC.Size = New System.Drawing.Size(45, 18)
        Me.chk_HSNC.TabIndex = 12
        Me.chk_HSNC.Text = "NC:"
        Me.chk_HSNC.UseVisualStyleBackColor = True
        '
        'chk_HSM
        '
        Me.chk_HSM.AutoSize = True
        Me.chk_HSM.Location = New System.Drawing.Point(11, 74)
        Me.chk_HSM.Name = "chk_HSM"
        Me.chk_HSM.Size = New System.Drawing.Size(51, 18)
        Me.chk_HSM.TabIndex = 13
        Me.chk_HSM.Text = "Máy:"
        Me.chk_HSM.UseVisualStyleBackColor = True
        '
        'chk_HSVL
        '
        Me.chk_HSVL.AutoSize = True
        Me.chk_HSVL.Location = New System.Drawing.Point(11, 22)
        Me.chk_HSVL.Name = "chk_HSVL"
        Me.chk_HSVL.Size = New System.Drawing.Size(44, 18)
        Me.chk_HSVL.TabIndex = 16
        Me.chk_HSVL.Text = "VL:"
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
        Me.GroupBox5.Location = New System.Drawing.Point(294, 66)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(225, 124)
        Me.GroupBox5.TabIndex = 24
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Các cột kích thước:"
        '
        'txt_HSPhu
        '
        Me.txt_HSPhu.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_HSPhu.Enabled = False
        Me.txt_HSPhu.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_HSPhu.Location = New System.Drawing.Point(180, 44)
        Me.txt_HSPhu.Name = "txt_HSPhu"
        Me.txt_HSPhu.Size = New System.Drawing.Size(32, 22)
        Me.txt_HSPhu.TabIndex = 17
        Me.txt_HSPhu.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'chk_HSPhu
        '
        Me.chk_HSPhu.AutoSize = True
        Me.chk_HSPhu.Location = New System.Drawing.Point(112, 48)
        Me.chk_HSPhu.Name = "chk_HSPhu"
        Me.chk_HSPhu.Size = New System.Drawing.Size(70, 18)
        Me.chk_HSPhu.TabIndex = 18
        Me.chk_HSPhu.Text = "HS phụ:"
        Me.chk_HSPhu.UseVisualStyleBackColor = True
        '
        'txt_SoCK
        '
        Me.txt_SoCK.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_SoCK.Enabled = False
        Me.txt_SoCK.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_SoCK.Location = New System.Drawing.Point(70, 18)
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
        Me.txt_Cao.Location = New System.Drawing.Point(180, 18)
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
        Me.txt_Dai.Location = New System.Drawing.Point(70, 44)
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
        Me.txt_Rong.Location = New System.Drawing.Point(70, 70)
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
        Me.chk_Dai.Size = New System.Drawing.Size(46, 18)
        Me.chk_Dai.TabIndex = 12
        Me.chk_Dai.Text = "Dài:"
        Me.chk_Dai.UseVisualStyleBackColor = True
        '
        'chk_Rong
        '
        Me.chk_Rong.AutoSize = True
        Me.chk_Rong.Location = New System.Drawing.Point(11, 74)
        Me.chk_Rong.Name = "chk_Rong"
        Me.chk_Rong.Size = New System.Drawing.Size(58, 18)
        Me.chk_Rong.TabIndex = 13
        Me.chk_Rong.Text = "Rộng:"
        Me.chk_Rong.UseVisualStyleBackColor = True
        '
        'chk_SoCK
        '
        Me.chk_SoCK.AutoSize = True
        Me.chk_SoCK.Location = New System.Drawing.Point(11, 22)
        Me.chk_SoCK.Name = "chk_SoCK"
        Me.chk_SoCK.Size = New System.Drawing.Size(62, 18)
        Me.chk_SoCK.TabIndex = 16
        Me.chk_SoCK.Text = "Số CK:"
        Me.chk_SoCK.UseVisualStyleBackColor = True
        '
        'chk_Cao
        '
        Me.chk_Cao.AutoSize = True
        Me.chk_Cao.Location = New System.Drawing.Point(112, 22)
        Me.chk_Cao.Name = "chk_Cao"
        Me.chk_Cao.Size = New System.Drawing.Size(50, 18)
        Me.chk_Cao.TabIndex = 14
        Me.chk_Cao.Text = "Cao:"
        Me.chk_Cao.UseVisualStyleBackColor = True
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
        Me.GroupBox4.Location = New System.Drawing.Point(161, 66)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(121, 124)
        Me.GroupBox4.TabIndex = 23
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Các cột đơn giá"
        '
        'txt_DGVL
        '
        Me.txt_DGVL.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_DGVL.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_DGVL.Location = New System.Drawing.Point(78, 20)
        Me.txt_DGVL.Name = "txt_DGVL"
        Me.txt_DGVL.Size = New System.Drawing.Size(32, 22)
        Me.txt_DGVL.TabIndex = 0
        Me.txt_DGVL.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txt_DGM
        '
        Me.txt_DGM.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_DGM.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_DGM.Location = New System.Drawing.Point(78, 98)
        Me.txt_DGM.Name = "txt_DGM"
        Me.txt_DGM.Size = New System.Drawing.Size(32, 22)
        Me.txt_DGM.TabIndex = 7
        Me.txt_DGM.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txt_DGVLp
        '
        Me.txt_DGVLp.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_DGVLp.Enabled = False
        Me.txt_DGVLp.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_DGVLp.Location = New System.Drawing.Point(78, 46)
        Me.txt_DGVLp.Name = "txt_DGVLp"
        Me.txt_DGVLp.Size = New System.Drawing.Size(32, 22)
        Me.txt_DGVLp.TabIndex = 3
        Me.txt_DGVLp.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txt_DGNC
        '
        Me.txt_DGNC.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_DGNC.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_DGNC.Location = New System.Drawing.Point(78, 72)
        Me.txt_DGNC.Name = "txt_DGNC"
        Me.txt_DGNC.Size = New System.Drawing.Size(32, 22)
        Me.txt_DGNC.TabIndex = 5
        Me.txt_DGNC.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'chk_DGVLp
        '
        Me.chk_DGVLp.AutoSize = True
        Me.chk_DGVLp.Location = New System.Drawing.Point(11, 48)
        Me.chk_DGVLp.Name = "chk_DGVLp"
        Me.chk_DGVLp.Size = New System.Drawing.Size(69, 18)
        Me.chk_DGVLp.TabIndex = 12
        Me.chk_DGVLp.Text = "VL phụ:"
        Me.chk_DGVLp.UseVisualStyleBackColor = True
        '
        'chk_DGNC
        '
        Me.chk_DGNC.AutoSize = True
        Me.chk_DGNC.Checked = True
        Me.chk_DGNC.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_DGNC.Location = New System.Drawing.Point(11, 74)
        Me.chk_DGNC.Name = "chk_DGNC"
        Me.chk_DGNC.Size = New System.Drawing.Size(45, 18)
        Me.chk_DGNC.TabIndex = 13
        Me.chk_DGNC.Text = "NC:"
        Me.chk_DGNC.UseVisualStyleBackColor = True
        '
        'chk_DGVL
        '
        Me.chk_DGVL.AutoSize = True
        Me.chk_DGVL.Checked = True
        Me.chk_DGVL.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_DGVL.Location = New System.Drawing.Point(11, 22)
        Me.chk_DGVL.Name = "chk_DGVL"
        Me.chk_DGVL.Size = New System.Drawing.Size(44, 18)
        Me.chk_DGVL.TabIndex = 16
        Me.chk_DGVL.Text = "VL:"
        Me.chk_DGVL.UseVisualStyleBackColor = True
        '
        'chk_DGM
        '
        Me.chk_DGM.AutoSize = True
        Me.chk_DGM.Checked = True
        Me.chk_DGM.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_DGM.Location = New System.Drawing.Point(11, 101)
        Me.chk_DGM.Name = "chk_DGM"
        Me.chk_DGM.Size = New System.Drawing.Size(51, 18)
        Me.chk_DGM.TabIndex = 14
        Me.chk_DGM.Text = "Máy:"
        Me.chk_DGM.UseVisualStyleBackColor = True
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
        Me.GroupBox3.Location = New System.Drawing.Point(10, 66)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(139, 124)
        Me.GroupBox3.TabIndex = 20
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Các cột cơ bản"
        '
        'txt_MSCV
        '
        Me.txt_MSCV.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_MSCV.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_MSCV.Location = New System.Drawing.Point(93, 19)
        Me.txt_MSCV.Name = "txt_MSCV"
        Me.txt_MSCV.Size = New System.Drawing.Size(32, 22)
        Me.txt_MSCV.TabIndex = 0
        Me.txt_MSCV.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txt_KL
        '
        Me.txt_KL.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_KL.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_KL.Location = New System.Drawing.Point(93, 97)
        Me.txt_KL.Name = "txt_KL"
        Me.txt_KL.Size = New System.Drawing.Size(32, 22)
        Me.txt_KL.TabIndex = 7
        Me.txt_KL.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txt_TenCV
        '
        Me.txt_TenCV.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_TenCV.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_TenCV.Location = New System.Drawing.Point(93, 45)
        Me.txt_TenCV.Name = "txt_TenCV"
        Me.txt_TenCV.Size = New System.Drawing.Size(32, 22)
        Me.txt_TenCV.TabIndex = 3
        Me.txt_TenCV.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txt_DVTinh
        '
        Me.txt_DVTinh.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_DVTinh.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_DVTinh.Location = New System.Drawing.Point(93, 71)
        Me.txt_DVTinh.Name = "txt_DVTinh"
        Me.txt_DVTinh.Size = New System.Drawing.Size(32, 22)
        Me.txt_DVTinh.TabIndex = 5
        Me.txt_DVTinh.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'chk_TenCV
        '
        Me.chk_TenCV.AutoSize = True
        Me.chk_TenCV.Checked = True
        Me.chk_TenCV.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_TenCV.Location = New System.Drawing.Point(11, 48)
        Me.chk_TenCV.Name = "chk_TenCV"
        Me.chk_TenCV.Size = New System.Drawing.Size(71, 18)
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
        Me.chk_DVTinh.Size = New System.Drawing.Size(64, 18)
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
        Me.chk_MSCV.Size = New System.Drawing.Size(64, 18)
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
        Me.chk_KL.Size = New System.Drawing.Size(88, 18)
        Me.chk_KL.TabIndex = 14
        Me.chk_KL.Text = "Khối lượng:"
        Me.chk_KL.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(367, 39)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(107, 14)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Sheet Tiên lượng:"
        '
        'cb_TenSheet
        '
        Me.cb_TenSheet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_TenSheet.FormattingEnabled = True
        Me.cb_TenSheet.Location = New System.Drawing.Point(475, 36)
        Me.cb_TenSheet.Name = "cb_TenSheet"
        Me.cb_TenSheet.Size = New System.Drawing.Size(161, 22)
        Me.cb_TenSheet.TabIndex = 7
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 36)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(81, 14)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Mẫu dự toán:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(60, 14)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "File Excel:"
        '
        'txt_FilePath
        '
        Me.txt_FilePath.Location = New System.Drawing.Point(93, 8)
        Me.txt_FilePath.Name = "txt_FilePath"
        Me.txt_FilePath.ReadOnly = True
        Me.txt_FilePath.Size = New System.Drawing.Size(643, 22)
        Me.txt_FilePath.TabIndex = 4
        '
        'cb_MauExcel
        '
        Me.cb_MauExcel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_MauExcel.FormattingEnabled = True
        Me.cb_MauExcel.Location = New System.Drawing.Point(93, 33)
        Me.cb_MauExcel.Name = "cb_MauExcel"
        Me.cb_MauExcel.Size = New System.Drawing.Size(245, 22)
        Me.cb_MauExcel.TabIndex = 3
        '
        'cmd_Open
        '
        Me.cmd_Open.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmd_Open.Location = New System.Drawing.Point(742, 7)
        Me.cmd_Open.Name = "cmd_Open"
        Me.cmd_Open.Size = New System.Drawing.Size(39, 23)
        Me.cmd_Open.TabIndex = 2
        Me.cmd_Open.Text = "..."
        Me.ToolTip1.SetToolTip(Me.cmd_Open, "Chọn file Excel cần lấy dữ liệu")
        Me.cmd_Open.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.WBV)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 194)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(793, 345)
        Me.Panel2.TabIndex = 3
        '
        'WBV
        '
        Me.WBV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WBV.Location = New System.Drawing.Point(0, 0)
        Me.WBV.Name = "WBV"
        Me.WBV.Size = New System.Drawing.Size(793, 345)
        Me.WBV.TabIndex = 0
        Me.WBV.WorkbookSetState = resources.GetString("WBV.WorkbookSetState")
        '
        'TimerStartUp
        '
        '
        'ToolTip1
        '
        '
        'frmExcelImport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(793, 561)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.MinimizeBox = False
        Me.Name = "frmExcelImport"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmExcelImport"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Private WithEvents WBV As SpreadsheetGear.Windows.Forms.WorkbookView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txt_FilePath As System.Windows.Forms.TextBox
    Friend WithEvents cb_MauExcel As System.Windows.Forms.ComboBox
    Friend WithEvents cmd_Open As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cb_TenSheet As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents txt_MSCV As System.Windows.Forms.TextBox
    Friend WithEvents txt_KL As System.Windows.Forms.TextBox
    Friend WithEvents txt_TenCV As System.Windows.Forms.TextBox
    Friend WithEvents txt_DVTinh As System.Windows.Forms.TextBox
    Friend WithEvents chk_TenCV As System.Windows.Forms.CheckBox
    Friend WithEvents chk_DVTinh As System.Windows.Forms.CheckBox
    Friend WithEvents chk_MSCV As System.Windows.Forms.CheckBox
    Friend WithEvents chk_KL As System.Windows.Forms.CheckBox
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
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents txt_DGVL As System.Windows.Forms.TextBox
    Friend WithEvents txt_DGM As System.Windows.Forms.TextBox
    Friend WithEvents txt_DGVLp As System.Windows.Forms.TextBox
    Friend WithEvents txt_DGNC As System.Windows.Forms.TextBox
    Friend WithEvents chk_DGVLp As System.Windows.Forms.CheckBox
    Friend WithEvents chk_DGNC As System.Windows.Forms.CheckBox
    Friend WithEvents chk_DGVL As System.Windows.Forms.CheckBox
    Friend WithEvents chk_DGM As System.Windows.Forms.CheckBox
    Friend WithEvents TimerStartUp As System.Windows.Forms.Timer
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents cmd_GetData As System.Windows.Forms.Button
End Class
