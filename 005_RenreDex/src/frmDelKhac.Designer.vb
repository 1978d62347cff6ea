<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDelKhac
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
        Me.pn_Top = New System.Windows.Forms.Panel()
        Me.cbxMergeHPkhac = New System.Windows.Forms.CheckBox()
        Me.cbxDelMayKhac = New System.Windows.Forms.CheckBox()
        Me.cbxDelVLieuKhac = New System.Windows.Forms.CheckBox()
        Me.rbtnDelSelected = New System.Windows.Forms.RadioButton()
        Me.rbtnDelAll = New System.Windows.Forms.RadioButton()
        Me.pn_Bottom = New System.Windows.Forms.Panel()
        Me.cmd_OK = New System.Windows.Forms.Button()
        Me.cmd_Cancel = New System.Windows.Forms.Button()
        Me.pn_Top.SuspendLayout()
        Me.pn_Bottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'pn_Top
        '
        Me.pn_Top.Controls.Add(Me.cbxMergeHPkhac)
        Me.pn_Top.Controls.Add(Me.cbxDelMayKhac)
        Me.pn_Top.Controls.Add(Me.cbxDelVLieuKhac)
        Me.pn_Top.Controls.Add(Me.rbtnDelSelected)
        Me.pn_Top.Controls.Add(Me.rbtnDelAll)
        Me.pn_Top.Location = New System.Drawing.Point(13, 13)
        Me.pn_Top.Margin = New System.Windows.Forms.Padding(4)
        Me.pn_Top.Name = "pn_Top"
        Me.pn_Top.Size = New System.Drawing.Size(486, 131)
        Me.pn_Top.TabIndex = 8
        '
        'cbxMergeHPkhac
        '
        Me.cbxMergeHPkhac.AutoSize = True
        Me.cbxMergeHPkhac.Checked = True
        Me.cbxMergeHPkhac.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxMergeHPkhac.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxMergeHPkhac.Location = New System.Drawing.Point(18, 84)
        Me.cbxMergeHPkhac.Name = "cbxMergeHPkhac"
        Me.cbxMergeHPkhac.Size = New System.Drawing.Size(463, 22)
        Me.cbxMergeHPkhac.TabIndex = 12
        Me.cbxMergeHPkhac.Text = "Tăng hao phí vật tư tương ứng với % vật liệu khác, máy khác bị xóa"
        Me.cbxMergeHPkhac.UseVisualStyleBackColor = True
        '
        'cbxDelMayKhac
        '
        Me.cbxDelMayKhac.AutoSize = True
        Me.cbxDelMayKhac.Checked = True
        Me.cbxDelMayKhac.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxDelMayKhac.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxDelMayKhac.Location = New System.Drawing.Point(18, 42)
        Me.cbxDelMayKhac.Name = "cbxDelMayKhac"
        Me.cbxDelMayKhac.Size = New System.Drawing.Size(125, 22)
        Me.cbxDelMayKhac.TabIndex = 11
        Me.cbxDelMayKhac.Text = "Xóa máy khác"
        Me.cbxDelMayKhac.UseVisualStyleBackColor = True
        '
        'cbxDelVLieuKhac
        '
        Me.cbxDelVLieuKhac.AutoSize = True
        Me.cbxDelVLieuKhac.Checked = True
        Me.cbxDelVLieuKhac.CheckState = System.Windows.Forms.CheckState.Checked
        Me.cbxDelVLieuKhac.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbxDelVLieuKhac.Location = New System.Drawing.Point(18, 12)
        Me.cbxDelVLieuKhac.Name = "cbxDelVLieuKhac"
        Me.cbxDelVLieuKhac.Size = New System.Drawing.Size(142, 22)
        Me.cbxDelVLieuKhac.TabIndex = 10
        Me.cbxDelVLieuKhac.Text = "Xóa vật liệu khác"
        Me.cbxDelVLieuKhac.UseVisualStyleBackColor = True
        '
        'rbtnDelSelected
        '
        Me.rbtnDelSelected.AutoSize = True
        Me.rbtnDelSelected.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtnDelSelected.Location = New System.Drawing.Point(229, 42)
        Me.rbtnDelSelected.Margin = New System.Windows.Forms.Padding(4)
        Me.rbtnDelSelected.Name = "rbtnDelSelected"
        Me.rbtnDelSelected.Size = New System.Drawing.Size(232, 22)
        Me.rbtnDelSelected.TabIndex = 9
        Me.rbtnDelSelected.TabStop = True
        Me.rbtnDelSelected.Text = "Chỉ xóa ở công việc đang chọn"
        Me.rbtnDelSelected.UseVisualStyleBackColor = True
        '
        'rbtnDelAll
        '
        Me.rbtnDelAll.AutoSize = True
        Me.rbtnDelAll.Checked = True
        Me.rbtnDelAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtnDelAll.Location = New System.Drawing.Point(229, 12)
        Me.rbtnDelAll.Margin = New System.Windows.Forms.Padding(4)
        Me.rbtnDelAll.Name = "rbtnDelAll"
        Me.rbtnDelAll.Size = New System.Drawing.Size(176, 22)
        Me.rbtnDelAll.TabIndex = 2
        Me.rbtnDelAll.TabStop = True
        Me.rbtnDelAll.Text = "Xóa ở tất cả công việc"
        Me.rbtnDelAll.UseVisualStyleBackColor = True
        '
        'pn_Bottom
        '
        Me.pn_Bottom.Controls.Add(Me.cmd_OK)
        Me.pn_Bottom.Controls.Add(Me.cmd_Cancel)
        Me.pn_Bottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pn_Bottom.Location = New System.Drawing.Point(0, 170)
        Me.pn_Bottom.Margin = New System.Windows.Forms.Padding(4)
        Me.pn_Bottom.Name = "pn_Bottom"
        Me.pn_Bottom.Size = New System.Drawing.Size(521, 48)
        Me.pn_Bottom.TabIndex = 9
        '
        'cmd_OK
        '
        Me.cmd_OK.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_OK.Location = New System.Drawing.Point(275, 4)
        Me.cmd_OK.Margin = New System.Windows.Forms.Padding(4)
        Me.cmd_OK.Name = "cmd_OK"
        Me.cmd_OK.Size = New System.Drawing.Size(116, 31)
        Me.cmd_OK.TabIndex = 0
        Me.cmd_OK.Text = "Đồng ý"
        Me.cmd_OK.UseVisualStyleBackColor = True
        '
        'cmd_Cancel
        '
        Me.cmd_Cancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd_Cancel.Location = New System.Drawing.Point(411, 4)
        Me.cmd_Cancel.Margin = New System.Windows.Forms.Padding(4)
        Me.cmd_Cancel.Name = "cmd_Cancel"
        Me.cmd_Cancel.Size = New System.Drawing.Size(83, 31)
        Me.cmd_Cancel.TabIndex = 1
        Me.cmd_Cancel.Text = "Thoát"
        Me.cmd_Cancel.UseVisualStyleBackColor = True
        '
        'frmDelKhac
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(521, 218)
        Me.Controls.Add(Me.pn_Top)
        Me.Controls.Add(Me.pn_Bottom)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDelKhac"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Xóa vật liệu khác, máy khác"
        Me.pn_Top.ResumeLayout(False)
        Me.pn_Top.PerformLayout()
        Me.pn_Bottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents txt_Search As System.Windows.Forms.TextBox
    Friend WithEvents Pic_Main As System.Windows.Forms.PictureBox
    Friend WithEvents pnRight As System.Windows.Forms.Panel
    Public WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Public WithEvents txt_Focus As System.Windows.Forms.TextBox
    Friend WithEvents pn_Top As System.Windows.Forms.Panel
    Friend WithEvents pn_Bottom As System.Windows.Forms.Panel
    Friend WithEvents pn_Main As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents rbtnDelAll As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnDelSelected As System.Windows.Forms.RadioButton
    Friend WithEvents cmd_OK As System.Windows.Forms.Button
    Friend WithEvents cmd_Cancel As System.Windows.Forms.Button
    Friend WithEvents vs_lv As System.Windows.Forms.VScrollBar
    Friend WithEvents cmd_AddVT As System.Windows.Forms.Button
    Friend WithEvents cbxMergeHPkhac As System.Windows.Forms.CheckBox
    Friend WithEvents cbxDelMayKhac As System.Windows.Forms.CheckBox
    Friend WithEvents cbxDelVLieuKhac As System.Windows.Forms.CheckBox
End Class
