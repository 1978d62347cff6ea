<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class uTongHopVT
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
    Me.pnlBottom = New System.Windows.Forms.Panel()
    Me.btnShowCol = New System.Windows.Forms.Button()
    Me.pn_ShowHideColumns = New System.Windows.Forms.Panel()
    Me.GroupBox9 = New System.Windows.Forms.GroupBox()
    Me.chk_HienCLGHT_CL = New System.Windows.Forms.CheckBox()
    Me.chk_HienCLGHT_TT = New System.Windows.Forms.CheckBox()
    Me.GroupBox8 = New System.Windows.Forms.GroupBox()
    Me.chk_HienGHT_GiaHT = New System.Windows.Forms.CheckBox()
    Me.chk_HienGHT_TT = New System.Windows.Forms.CheckBox()
    Me.GroupBox2 = New System.Windows.Forms.GroupBox()
    Me.chk_HienGG_GiaGoc = New System.Windows.Forms.CheckBox()
    Me.chk_HienGG_TT = New System.Windows.Forms.CheckBox()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.SgView1 = New RenreDex.SGView()
    Me.pnlBottom.SuspendLayout()
    Me.pn_ShowHideColumns.SuspendLayout()
    Me.GroupBox9.SuspendLayout()
    Me.GroupBox8.SuspendLayout()
    Me.GroupBox2.SuspendLayout()
    Me.SuspendLayout()
    '
    'pnlBottom
    '
    Me.pnlBottom.BackColor = System.Drawing.SystemColors.Menu
    Me.pnlBottom.Controls.Add(Me.btnShowCol)
    Me.pnlBottom.Location = New System.Drawing.Point(0, 488)
    Me.pnlBottom.Name = "pnlBottom"
    Me.pnlBottom.Size = New System.Drawing.Size(783, 22)
    Me.pnlBottom.TabIndex = 6
    '
    'btnShowCol
    '
    Me.btnShowCol.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.btnShowCol.Location = New System.Drawing.Point(12, -2)
    Me.btnShowCol.Name = "btnShowCol"
    Me.btnShowCol.Size = New System.Drawing.Size(107, 23)
    Me.btnShowCol.TabIndex = 21
    Me.btnShowCol.Text = "Ẩn / hiện cột"
    Me.btnShowCol.UseVisualStyleBackColor = True
    '
    'pn_ShowHideColumns
    '
    Me.pn_ShowHideColumns.BackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(234, Byte), Integer), CType(CType(234, Byte), Integer))
    Me.pn_ShowHideColumns.Controls.Add(Me.GroupBox9)
    Me.pn_ShowHideColumns.Controls.Add(Me.GroupBox8)
    Me.pn_ShowHideColumns.Controls.Add(Me.GroupBox2)
    Me.pn_ShowHideColumns.Controls.Add(Me.Label2)
    Me.pn_ShowHideColumns.Cursor = System.Windows.Forms.Cursors.Default
    Me.pn_ShowHideColumns.Location = New System.Drawing.Point(245, 110)
    Me.pn_ShowHideColumns.Margin = New System.Windows.Forms.Padding(4)
    Me.pn_ShowHideColumns.Name = "pn_ShowHideColumns"
    Me.pn_ShowHideColumns.Padding = New System.Windows.Forms.Padding(1)
    Me.pn_ShowHideColumns.Size = New System.Drawing.Size(355, 219)
    Me.pn_ShowHideColumns.TabIndex = 10
    Me.pn_ShowHideColumns.Visible = False
    '
    'GroupBox9
    '
    Me.GroupBox9.Controls.Add(Me.chk_HienCLGHT_CL)
    Me.GroupBox9.Controls.Add(Me.chk_HienCLGHT_TT)
    Me.GroupBox9.Location = New System.Drawing.Point(162, 21)
    Me.GroupBox9.Name = "GroupBox9"
    Me.GroupBox9.Size = New System.Drawing.Size(147, 78)
    Me.GroupBox9.TabIndex = 53
    Me.GroupBox9.TabStop = False
    Me.GroupBox9.Text = "Chênh lệch giá HT"
    '
    'chk_HienCLGHT_CL
    '
    Me.chk_HienCLGHT_CL.AutoSize = True
    Me.chk_HienCLGHT_CL.Checked = True
    Me.chk_HienCLGHT_CL.CheckState = System.Windows.Forms.CheckState.Checked
    Me.chk_HienCLGHT_CL.Location = New System.Drawing.Point(20, 22)
    Me.chk_HienCLGHT_CL.Margin = New System.Windows.Forms.Padding(4)
    Me.chk_HienCLGHT_CL.Name = "chk_HienCLGHT_CL"
    Me.chk_HienCLGHT_CL.Size = New System.Drawing.Size(101, 21)
    Me.chk_HienCLGHT_CL.TabIndex = 10
    Me.chk_HienCLGHT_CL.Text = "Chênh lệch"
    Me.chk_HienCLGHT_CL.UseVisualStyleBackColor = True
    '
    'chk_HienCLGHT_TT
    '
    Me.chk_HienCLGHT_TT.AutoSize = True
    Me.chk_HienCLGHT_TT.Checked = True
    Me.chk_HienCLGHT_TT.CheckState = System.Windows.Forms.CheckState.Checked
    Me.chk_HienCLGHT_TT.Location = New System.Drawing.Point(20, 50)
    Me.chk_HienCLGHT_TT.Margin = New System.Windows.Forms.Padding(4)
    Me.chk_HienCLGHT_TT.Name = "chk_HienCLGHT_TT"
    Me.chk_HienCLGHT_TT.Size = New System.Drawing.Size(98, 21)
    Me.chk_HienCLGHT_TT.TabIndex = 11
    Me.chk_HienCLGHT_TT.Text = "Thành tiền"
    Me.chk_HienCLGHT_TT.UseVisualStyleBackColor = True
    '
    'GroupBox8
    '
    Me.GroupBox8.Controls.Add(Me.chk_HienGHT_GiaHT)
    Me.GroupBox8.Controls.Add(Me.chk_HienGHT_TT)
    Me.GroupBox8.Location = New System.Drawing.Point(11, 113)
    Me.GroupBox8.Name = "GroupBox8"
    Me.GroupBox8.Size = New System.Drawing.Size(147, 82)
    Me.GroupBox8.TabIndex = 52
    Me.GroupBox8.TabStop = False
    Me.GroupBox8.Text = "Đơn giá hiện trường"
    '
    'chk_HienGHT_GiaHT
    '
    Me.chk_HienGHT_GiaHT.AutoSize = True
    Me.chk_HienGHT_GiaHT.Checked = True
    Me.chk_HienGHT_GiaHT.CheckState = System.Windows.Forms.CheckState.Checked
    Me.chk_HienGHT_GiaHT.Location = New System.Drawing.Point(20, 26)
    Me.chk_HienGHT_GiaHT.Margin = New System.Windows.Forms.Padding(4)
    Me.chk_HienGHT_GiaHT.Name = "chk_HienGHT_GiaHT"
    Me.chk_HienGHT_GiaHT.Size = New System.Drawing.Size(75, 21)
    Me.chk_HienGHT_GiaHT.TabIndex = 13
    Me.chk_HienGHT_GiaHT.Text = "Giá HT"
    Me.chk_HienGHT_GiaHT.UseVisualStyleBackColor = True
    '
    'chk_HienGHT_TT
    '
    Me.chk_HienGHT_TT.AutoSize = True
    Me.chk_HienGHT_TT.Location = New System.Drawing.Point(20, 54)
    Me.chk_HienGHT_TT.Margin = New System.Windows.Forms.Padding(4)
    Me.chk_HienGHT_TT.Name = "chk_HienGHT_TT"
    Me.chk_HienGHT_TT.Size = New System.Drawing.Size(98, 21)
    Me.chk_HienGHT_TT.TabIndex = 14
    Me.chk_HienGHT_TT.Text = "Thành tiền"
    Me.chk_HienGHT_TT.UseVisualStyleBackColor = True
    '
    'GroupBox2
    '
    Me.GroupBox2.Controls.Add(Me.chk_HienGG_GiaGoc)
    Me.GroupBox2.Controls.Add(Me.chk_HienGG_TT)
    Me.GroupBox2.Location = New System.Drawing.Point(11, 21)
    Me.GroupBox2.Name = "GroupBox2"
    Me.GroupBox2.Size = New System.Drawing.Size(145, 77)
    Me.GroupBox2.TabIndex = 46
    Me.GroupBox2.TabStop = False
    Me.GroupBox2.Text = "Đơn giá gốc"
    '
    'chk_HienGG_GiaGoc
    '
    Me.chk_HienGG_GiaGoc.AutoSize = True
    Me.chk_HienGG_GiaGoc.Checked = True
    Me.chk_HienGG_GiaGoc.CheckState = System.Windows.Forms.CheckState.Checked
    Me.chk_HienGG_GiaGoc.Location = New System.Drawing.Point(7, 18)
    Me.chk_HienGG_GiaGoc.Margin = New System.Windows.Forms.Padding(4)
    Me.chk_HienGG_GiaGoc.Name = "chk_HienGG_GiaGoc"
    Me.chk_HienGG_GiaGoc.Size = New System.Drawing.Size(79, 21)
    Me.chk_HienGG_GiaGoc.TabIndex = 7
    Me.chk_HienGG_GiaGoc.Text = "Giá gốc"
    Me.chk_HienGG_GiaGoc.UseVisualStyleBackColor = True
    '
    'chk_HienGG_TT
    '
    Me.chk_HienGG_TT.AutoSize = True
    Me.chk_HienGG_TT.Location = New System.Drawing.Point(7, 46)
    Me.chk_HienGG_TT.Margin = New System.Windows.Forms.Padding(4)
    Me.chk_HienGG_TT.Name = "chk_HienGG_TT"
    Me.chk_HienGG_TT.Size = New System.Drawing.Size(98, 21)
    Me.chk_HienGG_TT.TabIndex = 8
    Me.chk_HienGG_TT.Text = "Thành tiền"
    Me.chk_HienGG_TT.UseVisualStyleBackColor = True
    Me.chk_HienGG_TT.Visible = False
    '
    'Label2
    '
    Me.Label2.BackColor = System.Drawing.SystemColors.Desktop
    Me.Label2.Cursor = System.Windows.Forms.Cursors.SizeAll
    Me.Label2.Dock = System.Windows.Forms.DockStyle.Top
    Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label2.ForeColor = System.Drawing.Color.White
    Me.Label2.Location = New System.Drawing.Point(1, 1)
    Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(353, 17)
    Me.Label2.TabIndex = 15
    Me.Label2.Text = "Ẩn / hiện cột:"
    '
    'SgView1
    '
    Me.SgView1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.SgView1.Location = New System.Drawing.Point(0, 0)
    Me.SgView1.Margin = New System.Windows.Forms.Padding(5)
    Me.SgView1.Name = "SgView1"
    Me.SgView1.Size = New System.Drawing.Size(1399, 513)
    Me.SgView1.TabIndex = 5
    '
    'uTongHopVT
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.pn_ShowHideColumns)
    Me.Controls.Add(Me.pnlBottom)
    Me.Controls.Add(Me.SgView1)
    Me.Margin = New System.Windows.Forms.Padding(4)
    Me.Name = "uTongHopVT"
    Me.Size = New System.Drawing.Size(1399, 513)
    Me.pnlBottom.ResumeLayout(False)
    Me.pn_ShowHideColumns.ResumeLayout(False)
    Me.GroupBox9.ResumeLayout(False)
    Me.GroupBox9.PerformLayout()
    Me.GroupBox8.ResumeLayout(False)
    Me.GroupBox8.PerformLayout()
    Me.GroupBox2.ResumeLayout(False)
    Me.GroupBox2.PerformLayout()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents SgView1 As RenreDex.SGView
  Friend WithEvents pnlBottom As System.Windows.Forms.Panel
  Friend WithEvents pn_ShowHideColumns As System.Windows.Forms.Panel
  Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
  Friend WithEvents chk_HienCLGHT_CL As System.Windows.Forms.CheckBox
  Friend WithEvents chk_HienCLGHT_TT As System.Windows.Forms.CheckBox
  Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
  Friend WithEvents chk_HienGHT_GiaHT As System.Windows.Forms.CheckBox
  Friend WithEvents chk_HienGHT_TT As System.Windows.Forms.CheckBox
  Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
  Friend WithEvents chk_HienGG_GiaGoc As System.Windows.Forms.CheckBox
  Friend WithEvents chk_HienGG_TT As System.Windows.Forms.CheckBox
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents btnShowCol As System.Windows.Forms.Button

End Class
