<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrintPreview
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
        Me.pn_Top = New System.Windows.Forms.Panel
        Me.chk_BlackAndWhite = New System.Windows.Forms.CheckBox
        Me.nud_Adjust = New System.Windows.Forms.NumericUpDown
        Me.lb_Adjust = New System.Windows.Forms.Label
        Me.cmd_EditColWidths = New System.Windows.Forms.Button
        Me.chk_ShowMarginGrids = New System.Windows.Forms.CheckBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.cmd_GopY = New System.Windows.Forms.Button
        Me.cmd_Setup = New System.Windows.Forms.Button
        Me.cmd_Zoom = New System.Windows.Forms.Button
        Me.cmd_Landscape = New System.Windows.Forms.Button
        Me.txt_StartPageNum = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmd_NextPage = New System.Windows.Forms.Button
        Me.cmd_PrevPage = New System.Windows.Forms.Button
        Me.cmd_Print = New System.Windows.Forms.Button
        Me.lb_AdjustPer = New System.Windows.Forms.Label
        Me.pn_Bottom = New System.Windows.Forms.Panel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.lk_ChuKy = New System.Windows.Forms.LinkLabel
        Me.lb_Status = New System.Windows.Forms.Label
        Me.ZendariaPrintPreview1 = New MireVel.ZendariaPrintPreview
        Me.pn_Top.SuspendLayout()
        CType(Me.nud_Adjust, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.pn_Bottom.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'pn_Top
        '
        Me.pn_Top.Controls.Add(Me.chk_BlackAndWhite)
        Me.pn_Top.Controls.Add(Me.nud_Adjust)
        Me.pn_Top.Controls.Add(Me.lb_Adjust)
        Me.pn_Top.Controls.Add(Me.cmd_EditColWidths)
        Me.pn_Top.Controls.Add(Me.chk_ShowMarginGrids)
        Me.pn_Top.Controls.Add(Me.Panel1)
        Me.pn_Top.Controls.Add(Me.cmd_Setup)
        Me.pn_Top.Controls.Add(Me.cmd_Zoom)
        Me.pn_Top.Controls.Add(Me.cmd_Landscape)
        Me.pn_Top.Controls.Add(Me.txt_StartPageNum)
        Me.pn_Top.Controls.Add(Me.Label1)
        Me.pn_Top.Controls.Add(Me.cmd_NextPage)
        Me.pn_Top.Controls.Add(Me.cmd_PrevPage)
        Me.pn_Top.Controls.Add(Me.cmd_Print)
        Me.pn_Top.Controls.Add(Me.lb_AdjustPer)
        Me.pn_Top.Dock = System.Windows.Forms.DockStyle.Top
        Me.pn_Top.Location = New System.Drawing.Point(0, 0)
        Me.pn_Top.Name = "pn_Top"
        Me.pn_Top.Size = New System.Drawing.Size(1117, 28)
        Me.pn_Top.TabIndex = 0
        '
        'chk_BlackAndWhite
        '
        Me.chk_BlackAndWhite.AutoSize = True
        Me.chk_BlackAndWhite.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_BlackAndWhite.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chk_BlackAndWhite.Location = New System.Drawing.Point(770, 6)
        Me.chk_BlackAndWhite.Name = "chk_BlackAndWhite"
        Me.chk_BlackAndWhite.Size = New System.Drawing.Size(96, 17)
        Me.chk_BlackAndWhite.TabIndex = 16
        Me.chk_BlackAndWhite.Text = "In đen trắng"
        Me.chk_BlackAndWhite.UseVisualStyleBackColor = True
        '
        'nud_Adjust
        '
        Me.nud_Adjust.Location = New System.Drawing.Point(610, 5)
        Me.nud_Adjust.Minimum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.nud_Adjust.Name = "nud_Adjust"
        Me.nud_Adjust.Size = New System.Drawing.Size(43, 20)
        Me.nud_Adjust.TabIndex = 13
        Me.nud_Adjust.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nud_Adjust.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'lb_Adjust
        '
        Me.lb_Adjust.AutoSize = True
        Me.lb_Adjust.Location = New System.Drawing.Point(562, 8)
        Me.lb_Adjust.Name = "lb_Adjust"
        Me.lb_Adjust.Size = New System.Drawing.Size(51, 13)
        Me.lb_Adjust.TabIndex = 14
        Me.lb_Adjust.Text = "Adjust to:"
        '
        'cmd_EditColWidths
        '
        Me.cmd_EditColWidths.Location = New System.Drawing.Point(985, 3)
        Me.cmd_EditColWidths.Name = "cmd_EditColWidths"
        Me.cmd_EditColWidths.Size = New System.Drawing.Size(80, 22)
        Me.cmd_EditColWidths.TabIndex = 12
        Me.cmd_EditColWidths.Text = "Độ rộng cột"
        Me.cmd_EditColWidths.UseVisualStyleBackColor = True
        Me.cmd_EditColWidths.Visible = False
        '
        'chk_ShowMarginGrids
        '
        Me.chk_ShowMarginGrids.AutoSize = True
        Me.chk_ShowMarginGrids.Location = New System.Drawing.Point(680, 6)
        Me.chk_ShowMarginGrids.Name = "chk_ShowMarginGrids"
        Me.chk_ShowMarginGrids.Size = New System.Drawing.Size(84, 17)
        Me.chk_ShowMarginGrids.TabIndex = 11
        Me.chk_ShowMarginGrids.Text = "Hiển thị lề in"
        Me.chk_ShowMarginGrids.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cmd_GopY)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel1.Location = New System.Drawing.Point(1037, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(80, 28)
        Me.Panel1.TabIndex = 10
        Me.Panel1.Visible = False
        '
        'cmd_GopY
        '
        Me.cmd_GopY.Location = New System.Drawing.Point(3, 3)
        Me.cmd_GopY.Name = "cmd_GopY"
        Me.cmd_GopY.Size = New System.Drawing.Size(65, 22)
        Me.cmd_GopY.TabIndex = 10
        Me.cmd_GopY.Text = "Góp ý"
        Me.cmd_GopY.UseVisualStyleBackColor = True
        '
        'cmd_Setup
        '
        Me.cmd_Setup.Location = New System.Drawing.Point(82, 3)
        Me.cmd_Setup.Name = "cmd_Setup"
        Me.cmd_Setup.Size = New System.Drawing.Size(87, 22)
        Me.cmd_Setup.TabIndex = 8
        Me.cmd_Setup.Text = "Đặt thông số in"
        Me.cmd_Setup.UseVisualStyleBackColor = True
        '
        'cmd_Zoom
        '
        Me.cmd_Zoom.Location = New System.Drawing.Point(511, 3)
        Me.cmd_Zoom.Name = "cmd_Zoom"
        Me.cmd_Zoom.Size = New System.Drawing.Size(47, 22)
        Me.cmd_Zoom.TabIndex = 7
        Me.cmd_Zoom.Text = "Zoom"
        Me.cmd_Zoom.UseVisualStyleBackColor = True
        '
        'cmd_Landscape
        '
        Me.cmd_Landscape.Location = New System.Drawing.Point(173, 3)
        Me.cmd_Landscape.Name = "cmd_Landscape"
        Me.cmd_Landscape.Size = New System.Drawing.Size(65, 22)
        Me.cmd_Landscape.TabIndex = 0
        Me.cmd_Landscape.Text = "Xoay giấy"
        Me.cmd_Landscape.UseVisualStyleBackColor = True
        '
        'txt_StartPageNum
        '
        Me.txt_StartPageNum.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_StartPageNum.Location = New System.Drawing.Point(327, 5)
        Me.txt_StartPageNum.Name = "txt_StartPageNum"
        Me.txt_StartPageNum.Size = New System.Drawing.Size(31, 20)
        Me.txt_StartPageNum.TabIndex = 5
        Me.txt_StartPageNum.Text = "1"
        Me.txt_StartPageNum.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(240, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(89, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Đánh số trang từ:"
        '
        'cmd_NextPage
        '
        Me.cmd_NextPage.Location = New System.Drawing.Point(438, 3)
        Me.cmd_NextPage.Name = "cmd_NextPage"
        Me.cmd_NextPage.Size = New System.Drawing.Size(68, 22)
        Me.cmd_NextPage.TabIndex = 4
        Me.cmd_NextPage.Text = "Trang sau"
        Me.cmd_NextPage.UseVisualStyleBackColor = True
        '
        'cmd_PrevPage
        '
        Me.cmd_PrevPage.Enabled = False
        Me.cmd_PrevPage.Location = New System.Drawing.Point(364, 3)
        Me.cmd_PrevPage.Name = "cmd_PrevPage"
        Me.cmd_PrevPage.Size = New System.Drawing.Size(73, 22)
        Me.cmd_PrevPage.TabIndex = 3
        Me.cmd_PrevPage.Text = "Trang trước"
        Me.cmd_PrevPage.UseVisualStyleBackColor = True
        '
        'cmd_Print
        '
        Me.cmd_Print.Location = New System.Drawing.Point(12, 3)
        Me.cmd_Print.Name = "cmd_Print"
        Me.cmd_Print.Size = New System.Drawing.Size(66, 22)
        Me.cmd_Print.TabIndex = 1
        Me.cmd_Print.Text = "In báo cáo"
        Me.cmd_Print.UseVisualStyleBackColor = True
        '
        'lb_AdjustPer
        '
        Me.lb_AdjustPer.AutoSize = True
        Me.lb_AdjustPer.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lb_AdjustPer.Location = New System.Drawing.Point(652, 7)
        Me.lb_AdjustPer.Name = "lb_AdjustPer"
        Me.lb_AdjustPer.Size = New System.Drawing.Size(19, 14)
        Me.lb_AdjustPer.TabIndex = 15
        Me.lb_AdjustPer.Text = "%"
        '
        'pn_Bottom
        '
        Me.pn_Bottom.Controls.Add(Me.Panel2)
        Me.pn_Bottom.Controls.Add(Me.lb_Status)
        Me.pn_Bottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pn_Bottom.Location = New System.Drawing.Point(0, 470)
        Me.pn_Bottom.Name = "pn_Bottom"
        Me.pn_Bottom.Size = New System.Drawing.Size(1117, 20)
        Me.pn_Bottom.TabIndex = 1
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.lk_ChuKy)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel2.Location = New System.Drawing.Point(950, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(167, 20)
        Me.Panel2.TabIndex = 1
        '
        'lk_ChuKy
        '
        Me.lk_ChuKy.AutoSize = True
        Me.lk_ChuKy.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.lk_ChuKy.Location = New System.Drawing.Point(5, 3)
        Me.lk_ChuKy.Name = "lk_ChuKy"
        Me.lk_ChuKy.Size = New System.Drawing.Size(139, 14)
        Me.lk_ChuKy.TabIndex = 0
        Me.lk_ChuKy.TabStop = True
        Me.lk_ChuKy.Text = "Thêm/ Sửa vùng ký tên"
        Me.lk_ChuKy.Visible = False
        '
        'lb_Status
        '
        Me.lb_Status.AutoSize = True
        Me.lb_Status.Location = New System.Drawing.Point(3, 3)
        Me.lb_Status.Name = "lb_Status"
        Me.lb_Status.Size = New System.Drawing.Size(39, 13)
        Me.lb_Status.TabIndex = 0
        Me.lb_Status.Text = "Label1"
        '
        'ZendariaPrintPreview1
        '
        Me.ZendariaPrintPreview1.BackColor = System.Drawing.Color.Gray
        Me.ZendariaPrintPreview1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ZendariaPrintPreview1.Location = New System.Drawing.Point(0, 28)
        Me.ZendariaPrintPreview1.Myparent = Nothing
        Me.ZendariaPrintPreview1.Name = "ZendariaPrintPreview1"
        Me.ZendariaPrintPreview1.PageCount = 0
        Me.ZendariaPrintPreview1.PageIndex = 0
        Me.ZendariaPrintPreview1.prPage = Nothing
        Me.ZendariaPrintPreview1.ScaleFactor = 1.0!
        Me.ZendariaPrintPreview1.Size = New System.Drawing.Size(1117, 442)
        Me.ZendariaPrintPreview1.TabIndex = 2
        '
        'frmPrintPreview
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1117, 490)
        Me.Controls.Add(Me.ZendariaPrintPreview1)
        Me.Controls.Add(Me.pn_Bottom)
        Me.Controls.Add(Me.pn_Top)
        Me.KeyPreview = True
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(300, 250)
        Me.Name = "frmPrintPreview"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Print Preview"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.pn_Top.ResumeLayout(False)
        Me.pn_Top.PerformLayout()
        CType(Me.nud_Adjust, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.pn_Bottom.ResumeLayout(False)
        Me.pn_Bottom.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pn_Top As System.Windows.Forms.Panel
    Friend WithEvents pn_Bottom As System.Windows.Forms.Panel
    Friend WithEvents ZendariaPrintPreview1 As MireVel.ZendariaPrintPreview
    Friend WithEvents lb_Status As System.Windows.Forms.Label
    Friend WithEvents cmd_Landscape As System.Windows.Forms.Button
    Friend WithEvents cmd_Print As System.Windows.Forms.Button
    Friend WithEvents cmd_NextPage As System.Windows.Forms.Button
    Friend WithEvents cmd_PrevPage As System.Windows.Forms.Button
    Friend WithEvents txt_StartPageNum As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmd_Zoom As System.Windows.Forms.Button
    Friend WithEvents cmd_Setup As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cmd_GopY As System.Windows.Forms.Button
    Friend WithEvents chk_ShowMarginGrids As System.Windows.Forms.CheckBox
    Friend WithEvents cmd_EditColWidths As System.Windows.Forms.Button
    Friend WithEvents nud_Adjust As System.Windows.Forms.NumericUpDown
    Friend WithEvents lb_Adjust As System.Windows.Forms.Label
    Friend WithEvents lb_AdjustPer As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents lk_ChuKy As System.Windows.Forms.LinkLabel
    Friend WithEvents chk_BlackAndWhite As System.Windows.Forms.CheckBox
End Class
