<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInsertRows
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
        Me.cmd_Cancel = New System.Windows.Forms.Button
        Me.cmd_OK = New System.Windows.Forms.Button
        Me.opt_Below = New System.Windows.Forms.RadioButton
        Me.nUD_RowCount = New System.Windows.Forms.NumericUpDown
        Me.opt_Above = New System.Windows.Forms.RadioButton
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        CType(Me.nUD_RowCount, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmd_Cancel
        '
        Me.cmd_Cancel.Location = New System.Drawing.Point(159, 120)
        Me.cmd_Cancel.Name = "cmd_Cancel"
        Me.cmd_Cancel.Size = New System.Drawing.Size(73, 21)
        Me.cmd_Cancel.TabIndex = 13
        Me.cmd_Cancel.Text = "Cancel"
        Me.cmd_Cancel.UseVisualStyleBackColor = True
        '
        'cmd_OK
        '
        Me.cmd_OK.Location = New System.Drawing.Point(79, 120)
        Me.cmd_OK.Name = "cmd_OK"
        Me.cmd_OK.Size = New System.Drawing.Size(73, 21)
        Me.cmd_OK.TabIndex = 12
        Me.cmd_OK.Text = "OK"
        Me.cmd_OK.UseVisualStyleBackColor = True
        '
        'opt_Below
        '
        Me.opt_Below.AutoSize = True
        Me.opt_Below.Location = New System.Drawing.Point(29, 91)
        Me.opt_Below.Name = "opt_Below"
        Me.opt_Below.Size = New System.Drawing.Size(156, 17)
        Me.opt_Below.TabIndex = 11
        Me.opt_Below.Text = "Phía dưới dòng được chọn."
        Me.opt_Below.UseVisualStyleBackColor = True
        '
        'nUD_RowCount
        '
        Me.nUD_RowCount.Location = New System.Drawing.Point(117, 15)
        Me.nUD_RowCount.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.nUD_RowCount.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nUD_RowCount.Name = "nUD_RowCount"
        Me.nUD_RowCount.Size = New System.Drawing.Size(56, 20)
        Me.nUD_RowCount.TabIndex = 10
        Me.nUD_RowCount.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'opt_Above
        '
        Me.opt_Above.AutoSize = True
        Me.opt_Above.Checked = True
        Me.opt_Above.Location = New System.Drawing.Point(29, 68)
        Me.opt_Above.Name = "opt_Above"
        Me.opt_Above.Size = New System.Drawing.Size(154, 17)
        Me.opt_Above.TabIndex = 9
        Me.opt_Above.TabStop = True
        Me.opt_Above.Text = "Phía trên dòng được chọn."
        Me.opt_Above.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(11, 49)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(32, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Vị trí:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(11, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(79, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Số lượng dòng:"
        '
        'frmInsertRows
        '
        Me.AcceptButton = Me.cmd_OK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmd_Cancel
        Me.ClientSize = New System.Drawing.Size(238, 147)
        Me.Controls.Add(Me.cmd_Cancel)
        Me.Controls.Add(Me.cmd_OK)
        Me.Controls.Add(Me.opt_Below)
        Me.Controls.Add(Me.nUD_RowCount)
        Me.Controls.Add(Me.opt_Above)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInsertRows"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Chèn dòng"
        CType(Me.nUD_RowCount, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents cmd_Cancel As System.Windows.Forms.Button
    Private WithEvents cmd_OK As System.Windows.Forms.Button
    Private WithEvents opt_Below As System.Windows.Forms.RadioButton
    Private WithEvents nUD_RowCount As System.Windows.Forms.NumericUpDown
    Private WithEvents opt_Above As System.Windows.Forms.RadioButton
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents Label1 As System.Windows.Forms.Label
End Class
