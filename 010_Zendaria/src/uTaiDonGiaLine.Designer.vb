<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class uTaiDonGiaLine
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(uTaiDonGiaLine))
        Me.lb_Title = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.cmd_Download = New System.Windows.Forms.Button()
        Me.lk_XemChiTiet = New System.Windows.Forms.LinkLabel()
        Me.pn_Right = New System.Windows.Forms.Panel()
        Me.pn_Center = New System.Windows.Forms.Panel()
        Me.cmd_BoQua = New System.Windows.Forms.Button()
        Me.pn_Left = New System.Windows.Forms.Panel()
        Me.pic_Icon = New System.Windows.Forms.PictureBox()
        Me.lb_Error = New System.Windows.Forms.Label()
        Me.lb_DaCo = New System.Windows.Forms.Label()
        Me.pn_Right.SuspendLayout()
        Me.pn_Center.SuspendLayout()
        Me.pn_Left.SuspendLayout()
        CType(Me.pic_Icon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lb_Title
        '
        Me.lb_Title.AutoSize = True
        Me.lb_Title.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lb_Title.Location = New System.Drawing.Point(31, 3)
        Me.lb_Title.Name = "lb_Title"
        Me.lb_Title.Size = New System.Drawing.Size(106, 17)
        Me.lb_Title.TabIndex = 0
        Me.lb_Title.Text = "TP Hồ Chí Minh"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ProgressBar1.Location = New System.Drawing.Point(1, 4)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(238, 16)
        Me.ProgressBar1.TabIndex = 2
        '
        'cmd_Download
        '
        Me.cmd_Download.Location = New System.Drawing.Point(78, 1)
        Me.cmd_Download.Name = "cmd_Download"
        Me.cmd_Download.Size = New System.Drawing.Size(58, 21)
        Me.cmd_Download.TabIndex = 3
        Me.cmd_Download.Text = "Tải về"
        Me.cmd_Download.UseVisualStyleBackColor = True
        '
        'lk_XemChiTiet
        '
        Me.lk_XemChiTiet.AutoSize = True
        Me.lk_XemChiTiet.Location = New System.Drawing.Point(3, 5)
        Me.lk_XemChiTiet.Name = "lk_XemChiTiet"
        Me.lk_XemChiTiet.Size = New System.Drawing.Size(62, 13)
        Me.lk_XemChiTiet.TabIndex = 4
        Me.lk_XemChiTiet.TabStop = True
        Me.lk_XemChiTiet.Text = "Xem chi tiết"
        Me.lk_XemChiTiet.Visible = False
        '
        'pn_Right
        '
        Me.pn_Right.Controls.Add(Me.lb_Error)
        Me.pn_Right.Controls.Add(Me.lk_XemChiTiet)
        Me.pn_Right.Controls.Add(Me.cmd_Download)
        Me.pn_Right.Dock = System.Windows.Forms.DockStyle.Right
        Me.pn_Right.Location = New System.Drawing.Point(477, 1)
        Me.pn_Right.Name = "pn_Right"
        Me.pn_Right.Size = New System.Drawing.Size(143, 24)
        Me.pn_Right.TabIndex = 5
        '
        'pn_Center
        '
        Me.pn_Center.Controls.Add(Me.cmd_BoQua)
        Me.pn_Center.Controls.Add(Me.ProgressBar1)
        Me.pn_Center.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pn_Center.Location = New System.Drawing.Point(166, 1)
        Me.pn_Center.Name = "pn_Center"
        Me.pn_Center.Padding = New System.Windows.Forms.Padding(1, 4, 72, 4)
        Me.pn_Center.Size = New System.Drawing.Size(311, 24)
        Me.pn_Center.TabIndex = 6
        Me.pn_Center.Visible = False
        '
        'cmd_BoQua
        '
        Me.cmd_BoQua.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_BoQua.Location = New System.Drawing.Point(247, 1)
        Me.cmd_BoQua.Name = "cmd_BoQua"
        Me.cmd_BoQua.Size = New System.Drawing.Size(58, 21)
        Me.cmd_BoQua.TabIndex = 4
        Me.cmd_BoQua.Text = "Bỏ qua"
        Me.cmd_BoQua.UseVisualStyleBackColor = True
        '
        'pn_Left
        '
        Me.pn_Left.Controls.Add(Me.lb_Title)
        Me.pn_Left.Controls.Add(Me.pic_Icon)
        Me.pn_Left.Dock = System.Windows.Forms.DockStyle.Left
        Me.pn_Left.Location = New System.Drawing.Point(1, 1)
        Me.pn_Left.Name = "pn_Left"
        Me.pn_Left.Size = New System.Drawing.Size(165, 24)
        Me.pn_Left.TabIndex = 7
        '
        'pic_Icon
        '
        Me.pic_Icon.Image = CType(resources.GetObject("pic_Icon.Image"), System.Drawing.Image)
        Me.pic_Icon.Location = New System.Drawing.Point(9, 5)
        Me.pic_Icon.Name = "pic_Icon"
        Me.pic_Icon.Size = New System.Drawing.Size(16, 16)
        Me.pic_Icon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pic_Icon.TabIndex = 1
        Me.pic_Icon.TabStop = False
        '
        'lb_Error
        '
        Me.lb_Error.AutoSize = True
        Me.lb_Error.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lb_Error.ForeColor = System.Drawing.Color.Red
        Me.lb_Error.Location = New System.Drawing.Point(30, 5)
        Me.lb_Error.Name = "lb_Error"
        Me.lb_Error.Size = New System.Drawing.Size(65, 13)
        Me.lb_Error.TabIndex = 5
        Me.lb_Error.Text = "Lỗi kết nối"
        Me.lb_Error.Visible = False
        '
        'lb_DaCo
        '
        Me.lb_DaCo.AutoSize = True
        Me.lb_DaCo.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lb_DaCo.ForeColor = System.Drawing.Color.Green
        Me.lb_DaCo.Location = New System.Drawing.Point(172, 5)
        Me.lb_DaCo.Name = "lb_DaCo"
        Me.lb_DaCo.Size = New System.Drawing.Size(54, 17)
        Me.lb_DaCo.TabIndex = 8
        Me.lb_DaCo.Text = "(Đã có)"
        '
        'uTaiDonGiaLine
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pn_Center)
        Me.Controls.Add(Me.pn_Left)
        Me.Controls.Add(Me.pn_Right)
        Me.Controls.Add(Me.lb_DaCo)
        Me.Name = "uTaiDonGiaLine"
        Me.Padding = New System.Windows.Forms.Padding(1)
        Me.Size = New System.Drawing.Size(621, 26)
        Me.pn_Right.ResumeLayout(False)
        Me.pn_Right.PerformLayout()
        Me.pn_Center.ResumeLayout(False)
        Me.pn_Left.ResumeLayout(False)
        Me.pn_Left.PerformLayout()
        CType(Me.pic_Icon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lb_Title As System.Windows.Forms.Label
    Friend WithEvents pic_Icon As System.Windows.Forms.PictureBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents cmd_Download As System.Windows.Forms.Button
    Friend WithEvents lk_XemChiTiet As System.Windows.Forms.LinkLabel
    Friend WithEvents pn_Right As System.Windows.Forms.Panel
    Friend WithEvents pn_Center As System.Windows.Forms.Panel
    Friend WithEvents pn_Left As System.Windows.Forms.Panel
    Friend WithEvents cmd_BoQua As System.Windows.Forms.Button
    Friend WithEvents lb_Error As System.Windows.Forms.Label
    Friend WithEvents lb_DaCo As System.Windows.Forms.Label
End Class
