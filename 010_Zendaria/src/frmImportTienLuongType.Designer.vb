<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmImportTienLuongType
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
        Me.opt_Auto = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.opt_Custom = New System.Windows.Forms.RadioButton()
        Me.cmd_Next = New System.Windows.Forms.Button()
        Me.cmd_Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'opt_Auto
        '
        Me.opt_Auto.AutoSize = True
        Me.opt_Auto.Checked = True
        Me.opt_Auto.Location = New System.Drawing.Point(46, 29)
        Me.opt_Auto.Name = "opt_Auto"
        Me.opt_Auto.Size = New System.Drawing.Size(190, 17)
        Me.opt_Auto.TabIndex = 0
        Me.opt_Auto.TabStop = True
        Me.opt_Auto.Text = "Tự động xác định và lấy tiên lượng"
        Me.opt_Auto.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Cách lấy tiên lượng:"
        '
        'opt_Custom
        '
        Me.opt_Custom.AutoSize = True
        Me.opt_Custom.Location = New System.Drawing.Point(46, 54)
        Me.opt_Custom.Name = "opt_Custom"
        Me.opt_Custom.Size = New System.Drawing.Size(219, 17)
        Me.opt_Custom.TabIndex = 2
        Me.opt_Custom.Text = "Người dùng tự xác định sheet và các cột"
        Me.opt_Custom.UseVisualStyleBackColor = True
        '
        'cmd_Next
        '
        Me.cmd_Next.Location = New System.Drawing.Point(143, 101)
        Me.cmd_Next.Name = "cmd_Next"
        Me.cmd_Next.Size = New System.Drawing.Size(84, 24)
        Me.cmd_Next.TabIndex = 3
        Me.cmd_Next.Text = "Tiếp tục"
        Me.cmd_Next.UseVisualStyleBackColor = True
        '
        'cmd_Cancel
        '
        Me.cmd_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmd_Cancel.Location = New System.Drawing.Point(232, 101)
        Me.cmd_Cancel.Name = "cmd_Cancel"
        Me.cmd_Cancel.Size = New System.Drawing.Size(63, 24)
        Me.cmd_Cancel.TabIndex = 4
        Me.cmd_Cancel.Text = "Bỏ qua"
        Me.cmd_Cancel.UseVisualStyleBackColor = True
        '
        'frmImportTienLuongType
        '
        Me.AcceptButton = Me.cmd_Next
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmd_Cancel
        Me.ClientSize = New System.Drawing.Size(307, 131)
        Me.Controls.Add(Me.cmd_Cancel)
        Me.Controls.Add(Me.cmd_Next)
        Me.Controls.Add(Me.opt_Custom)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.opt_Auto)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmImportTienLuongType"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Cách lấy tiên lượng"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents opt_Auto As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents opt_Custom As System.Windows.Forms.RadioButton
    Friend WithEvents cmd_Next As System.Windows.Forms.Button
    Friend WithEvents cmd_Cancel As System.Windows.Forms.Button
End Class
