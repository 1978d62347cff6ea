<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucCuocBien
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
        Me.SgView1 = New RenreDex.SGView()
        Me.cb_CachTinh = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.cbxIsUseCuocBien = New System.Windows.Forms.CheckBox()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'SgView1
        '
        Me.SgView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SgView1.Location = New System.Drawing.Point(0, 0)
        Me.SgView1.Margin = New System.Windows.Forms.Padding(5)
        Me.SgView1.Name = "SgView1"
        Me.SgView1.Size = New System.Drawing.Size(986, 411)
        Me.SgView1.TabIndex = 6
        '
        'cb_CachTinh
        '
        Me.cb_CachTinh.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_CachTinh.FormattingEnabled = True
        Me.cb_CachTinh.Location = New System.Drawing.Point(89, 5)
        Me.cb_CachTinh.Margin = New System.Windows.Forms.Padding(4)
        Me.cb_CachTinh.Name = "cb_CachTinh"
        Me.cb_CachTinh.Size = New System.Drawing.Size(239, 26)
        Me.cb_CachTinh.TabIndex = 1
        Me.cb_CachTinh.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 9)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(73, 18)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Cách tính:"
        Me.Label1.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cbxIsUseCuocBien)
        Me.Panel1.Controls.Add(Me.cb_CachTinh)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel1.Location = New System.Drawing.Point(0, 411)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(986, 37)
        Me.Panel1.TabIndex = 5
        '
        'cbxIsUseCuocBien
        '
        Me.cbxIsUseCuocBien.AutoSize = True
        Me.cbxIsUseCuocBien.Location = New System.Drawing.Point(335, 8)
        Me.cbxIsUseCuocBien.Name = "cbxIsUseCuocBien"
        Me.cbxIsUseCuocBien.Size = New System.Drawing.Size(233, 22)
        Me.cbxIsUseCuocBien.TabIndex = 2
        Me.cbxIsUseCuocBien.Text = "Cộng cước biển vào giá vật liệu"
        Me.cbxIsUseCuocBien.UseVisualStyleBackColor = True
        '
        'ucCuocBien
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SgView1)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "ucCuocBien"
        Me.Size = New System.Drawing.Size(986, 448)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SgView1 As RenreDex.SGView
    Friend WithEvents cb_CachTinh As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cbxIsUseCuocBien As System.Windows.Forms.CheckBox

End Class
