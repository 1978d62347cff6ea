<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmThuyetMinhCongTac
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
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TbPgTT10 = New System.Windows.Forms.TabPage()
        Me.wbrDisplay1 = New System.Windows.Forms.WebBrowser()
        Me.TbPgCu = New System.Windows.Forms.TabPage()
        Me.wbrDisplay = New System.Windows.Forms.WebBrowser()
        Me.TbPgTT12 = New System.Windows.Forms.TabPage()
        Me.wbrDisplay2 = New System.Windows.Forms.WebBrowser()
        Me.TabControl1.SuspendLayout()
        Me.TbPgTT10.SuspendLayout()
        Me.TbPgCu.SuspendLayout()
        Me.TbPgTT12.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TbPgTT12)
        Me.TabControl1.Controls.Add(Me.TbPgTT10)
        Me.TabControl1.Controls.Add(Me.TbPgCu)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(1209, 775)
        Me.TabControl1.TabIndex = 2
        '
        'TbPgTT10
        '
        Me.TbPgTT10.Controls.Add(Me.wbrDisplay1)
        Me.TbPgTT10.Location = New System.Drawing.Point(4, 31)
        Me.TbPgTT10.Name = "TbPgTT10"
        Me.TbPgTT10.Padding = New System.Windows.Forms.Padding(3)
        Me.TbPgTT10.Size = New System.Drawing.Size(1014, 583)
        Me.TbPgTT10.TabIndex = 0
        Me.TbPgTT10.Text = "Thuyết minh TT10"
        Me.TbPgTT10.UseVisualStyleBackColor = True
        '
        'wbrDisplay1
        '
        Me.wbrDisplay1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wbrDisplay1.Location = New System.Drawing.Point(3, 3)
        Me.wbrDisplay1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.wbrDisplay1.Name = "wbrDisplay1"
        Me.wbrDisplay1.Size = New System.Drawing.Size(1008, 577)
        Me.wbrDisplay1.TabIndex = 4
        '
        'TbPgCu
        '
        Me.TbPgCu.Controls.Add(Me.wbrDisplay)
        Me.TbPgCu.Location = New System.Drawing.Point(4, 31)
        Me.TbPgCu.Name = "TbPgCu"
        Me.TbPgCu.Padding = New System.Windows.Forms.Padding(3)
        Me.TbPgCu.Size = New System.Drawing.Size(1014, 583)
        Me.TbPgCu.TabIndex = 1
        Me.TbPgCu.Text = "Thuyết minh cũ"
        Me.TbPgCu.UseVisualStyleBackColor = True
        '
        'wbrDisplay
        '
        Me.wbrDisplay.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wbrDisplay.Location = New System.Drawing.Point(3, 3)
        Me.wbrDisplay.MinimumSize = New System.Drawing.Size(20, 20)
        Me.wbrDisplay.Name = "wbrDisplay"
        Me.wbrDisplay.Size = New System.Drawing.Size(1008, 577)
        Me.wbrDisplay.TabIndex = 3
        '
        'TbPgTT12
        '
        Me.TbPgTT12.Controls.Add(Me.wbrDisplay2)
        Me.TbPgTT12.Location = New System.Drawing.Point(4, 31)
        Me.TbPgTT12.Name = "TbPgTT12"
        Me.TbPgTT12.Padding = New System.Windows.Forms.Padding(3)
        Me.TbPgTT12.Size = New System.Drawing.Size(1201, 740)
        Me.TbPgTT12.TabIndex = 2
        Me.TbPgTT12.Text = "Thuyết minh TT12"
        Me.TbPgTT12.UseVisualStyleBackColor = True
        '
        'wbrDisplay2
        '
        Me.wbrDisplay2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wbrDisplay2.Location = New System.Drawing.Point(3, 3)
        Me.wbrDisplay2.MinimumSize = New System.Drawing.Size(20, 20)
        Me.wbrDisplay2.Name = "wbrDisplay2"
        Me.wbrDisplay2.Size = New System.Drawing.Size(1195, 734)
        Me.wbrDisplay2.TabIndex = 5
        '
        'frmThuyetMinhCongTac
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1209, 775)
        Me.Controls.Add(Me.TabControl1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmThuyetMinhCongTac"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Thuyết Minh Công Tác"
        Me.TabControl1.ResumeLayout(False)
        Me.TbPgTT10.ResumeLayout(False)
        Me.TbPgCu.ResumeLayout(False)
        Me.TbPgTT12.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TbPgTT10 As System.Windows.Forms.TabPage
    Friend WithEvents TbPgCu As System.Windows.Forms.TabPage
    Friend WithEvents wbrDisplay1 As System.Windows.Forms.WebBrowser
    Friend WithEvents wbrDisplay As System.Windows.Forms.WebBrowser
    Friend WithEvents TbPgTT12 As System.Windows.Forms.TabPage
    Friend WithEvents wbrDisplay2 As System.Windows.Forms.WebBrowser
End Class
