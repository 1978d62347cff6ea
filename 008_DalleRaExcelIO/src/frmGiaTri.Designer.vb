<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGiaTri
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGiaTri))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.cmd_Open = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.cmd_PreviewResult = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.cmd_GetValues = New System.Windows.Forms.ToolStripButton
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.WBV = New SpreadsheetGear.Windows.Forms.WorkbookView
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.pn_Combo = New System.Windows.Forms.Panel
        Me.cb_Sheets = New System.Windows.Forms.ComboBox
        Me.lb_Combo = New System.Windows.Forms.Label
        Me.txtCol_GiaTri = New System.Windows.Forms.TextBox
        Me.chkCol_GiaTri = New System.Windows.Forms.CheckBox
        Me.txtCol_DonVi = New System.Windows.Forms.TextBox
        Me.chkCol_DonVi = New System.Windows.Forms.CheckBox
        Me.txtCol_Ten = New System.Windows.Forms.TextBox
        Me.chkCol_Ten = New System.Windows.Forms.CheckBox
        Me.txtCol_MaHieu = New System.Windows.Forms.TextBox
        Me.chkCol_MaHieu = New System.Windows.Forms.CheckBox
        Me.lbCol_GiaTri = New System.Windows.Forms.Label
        Me.ToolStrip1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.pn_Combo.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(855, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        Me.MenuStrip1.Visible = False
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmd_Open, Me.ToolStripSeparator1, Me.cmd_PreviewResult, Me.ToolStripSeparator2, Me.cmd_GetValues})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(809, 25)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'cmd_Open
        '
        Me.cmd_Open.Image = CType(resources.GetObject("cmd_Open.Image"), System.Drawing.Image)
        Me.cmd_Open.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmd_Open.Name = "cmd_Open"
        Me.cmd_Open.Size = New System.Drawing.Size(93, 22)
        Me.cmd_Open.Text = "Mở file Excel"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'cmd_PreviewResult
        '
        Me.cmd_PreviewResult.Image = CType(resources.GetObject("cmd_PreviewResult.Image"), System.Drawing.Image)
        Me.cmd_PreviewResult.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmd_PreviewResult.Name = "cmd_PreviewResult"
        Me.cmd_PreviewResult.Size = New System.Drawing.Size(124, 22)
        Me.cmd_PreviewResult.Text = "Xem trước kết quả"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'cmd_GetValues
        '
        Me.cmd_GetValues.Image = CType(resources.GetObject("cmd_GetValues.Image"), System.Drawing.Image)
        Me.cmd_GetValues.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmd_GetValues.Name = "cmd_GetValues"
        Me.cmd_GetValues.Size = New System.Drawing.Size(78, 22)
        Me.cmd_GetValues.Text = "Lấy giá trị"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 450)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(809, 22)
        Me.StatusStrip1.TabIndex = 2
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.WBV)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 59)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(809, 391)
        Me.Panel1.TabIndex = 3
        '
        'WBV
        '
        Me.WBV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WBV.Location = New System.Drawing.Point(0, 0)
        Me.WBV.Name = "WBV"
        Me.WBV.Size = New System.Drawing.Size(809, 391)
        Me.WBV.TabIndex = 0
        Me.WBV.WorkbookSetState = resources.GetString("WBV.WorkbookSetState")
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.txtCol_GiaTri)
        Me.Panel2.Controls.Add(Me.chkCol_GiaTri)
        Me.Panel2.Controls.Add(Me.lbCol_GiaTri)
        Me.Panel2.Controls.Add(Me.pn_Combo)
        Me.Panel2.Controls.Add(Me.txtCol_DonVi)
        Me.Panel2.Controls.Add(Me.chkCol_DonVi)
        Me.Panel2.Controls.Add(Me.txtCol_Ten)
        Me.Panel2.Controls.Add(Me.chkCol_Ten)
        Me.Panel2.Controls.Add(Me.txtCol_MaHieu)
        Me.Panel2.Controls.Add(Me.chkCol_MaHieu)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.Panel2.Location = New System.Drawing.Point(0, 25)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(809, 34)
        Me.Panel2.TabIndex = 4
        '
        'pn_Combo
        '
        Me.pn_Combo.Controls.Add(Me.cb_Sheets)
        Me.pn_Combo.Controls.Add(Me.lb_Combo)
        Me.pn_Combo.Location = New System.Drawing.Point(7, 6)
        Me.pn_Combo.Name = "pn_Combo"
        Me.pn_Combo.Size = New System.Drawing.Size(277, 22)
        Me.pn_Combo.TabIndex = 11
        '
        'cb_Sheets
        '
        Me.cb_Sheets.Dock = System.Windows.Forms.DockStyle.Top
        Me.cb_Sheets.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_Sheets.FormattingEnabled = True
        Me.cb_Sheets.Location = New System.Drawing.Point(146, 0)
        Me.cb_Sheets.Name = "cb_Sheets"
        Me.cb_Sheets.Size = New System.Drawing.Size(131, 22)
        Me.cb_Sheets.TabIndex = 1
        '
        'lb_Combo
        '
        Me.lb_Combo.Dock = System.Windows.Forms.DockStyle.Left
        Me.lb_Combo.Location = New System.Drawing.Point(0, 0)
        Me.lb_Combo.Name = "lb_Combo"
        Me.lb_Combo.Size = New System.Drawing.Size(146, 22)
        Me.lb_Combo.TabIndex = 0
        Me.lb_Combo.Text = "Sheet lấy giá thông báo:"
        Me.lb_Combo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCol_GiaTri
        '
        Me.txtCol_GiaTri.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCol_GiaTri.Location = New System.Drawing.Point(735, 6)
        Me.txtCol_GiaTri.Name = "txtCol_GiaTri"
        Me.txtCol_GiaTri.Size = New System.Drawing.Size(32, 22)
        Me.txtCol_GiaTri.TabIndex = 10
        Me.txtCol_GiaTri.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'chkCol_GiaTri
        '
        Me.chkCol_GiaTri.AutoSize = True
        Me.chkCol_GiaTri.Checked = True
        Me.chkCol_GiaTri.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCol_GiaTri.Enabled = False
        Me.chkCol_GiaTri.Location = New System.Drawing.Point(654, 10)
        Me.chkCol_GiaTri.Name = "chkCol_GiaTri"
        Me.chkCol_GiaTri.Size = New System.Drawing.Size(15, 14)
        Me.chkCol_GiaTri.TabIndex = 9
        Me.chkCol_GiaTri.UseVisualStyleBackColor = True
        '
        'txtCol_DonVi
        '
        Me.txtCol_DonVi.Enabled = False
        Me.txtCol_DonVi.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCol_DonVi.Location = New System.Drawing.Point(616, 6)
        Me.txtCol_DonVi.Name = "txtCol_DonVi"
        Me.txtCol_DonVi.Size = New System.Drawing.Size(32, 22)
        Me.txtCol_DonVi.TabIndex = 8
        Me.txtCol_DonVi.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'chkCol_DonVi
        '
        Me.chkCol_DonVi.AutoSize = True
        Me.chkCol_DonVi.Location = New System.Drawing.Point(535, 8)
        Me.chkCol_DonVi.Name = "chkCol_DonVi"
        Me.chkCol_DonVi.Size = New System.Drawing.Size(86, 18)
        Me.chkCol_DonVi.TabIndex = 7
        Me.chkCol_DonVi.Text = "Cột đơn vị:"
        Me.chkCol_DonVi.UseVisualStyleBackColor = True
        '
        'txtCol_Ten
        '
        Me.txtCol_Ten.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCol_Ten.Location = New System.Drawing.Point(493, 6)
        Me.txtCol_Ten.Name = "txtCol_Ten"
        Me.txtCol_Ten.Size = New System.Drawing.Size(32, 22)
        Me.txtCol_Ten.TabIndex = 6
        Me.txtCol_Ten.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'chkCol_Ten
        '
        Me.chkCol_Ten.AutoSize = True
        Me.chkCol_Ten.Checked = True
        Me.chkCol_Ten.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkCol_Ten.Location = New System.Drawing.Point(426, 8)
        Me.chkCol_Ten.Name = "chkCol_Ten"
        Me.chkCol_Ten.Size = New System.Drawing.Size(72, 18)
        Me.chkCol_Ten.TabIndex = 5
        Me.chkCol_Ten.Text = "Cột tên:"
        Me.chkCol_Ten.UseVisualStyleBackColor = True
        '
        'txtCol_MaHieu
        '
        Me.txtCol_MaHieu.Enabled = False
        Me.txtCol_MaHieu.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCol_MaHieu.Location = New System.Drawing.Point(381, 6)
        Me.txtCol_MaHieu.Name = "txtCol_MaHieu"
        Me.txtCol_MaHieu.Size = New System.Drawing.Size(32, 22)
        Me.txtCol_MaHieu.TabIndex = 4
        Me.txtCol_MaHieu.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'chkCol_MaHieu
        '
        Me.chkCol_MaHieu.AutoSize = True
        Me.chkCol_MaHieu.Location = New System.Drawing.Point(290, 8)
        Me.chkCol_MaHieu.Name = "chkCol_MaHieu"
        Me.chkCol_MaHieu.Size = New System.Drawing.Size(96, 18)
        Me.chkCol_MaHieu.TabIndex = 3
        Me.chkCol_MaHieu.Text = "Cột mã hiệu:"
        Me.chkCol_MaHieu.UseVisualStyleBackColor = True
        '
        'lbCol_GiaTri
        '
        Me.lbCol_GiaTri.AutoSize = True
        Me.lbCol_GiaTri.Location = New System.Drawing.Point(670, 9)
        Me.lbCol_GiaTri.Name = "lbCol_GiaTri"
        Me.lbCol_GiaTri.Size = New System.Drawing.Size(64, 14)
        Me.lbCol_GiaTri.TabIndex = 12
        Me.lbCol_GiaTri.Text = "Cột giá trị:"
        '
        'frmGiaTri
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(809, 472)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimizeBox = False
        Me.Name = "frmGiaTri"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Lấy giá thông báo từ file Excel"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.pn_Combo.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents cmd_Open As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Private WithEvents WBV As SpreadsheetGear.Windows.Forms.WorkbookView
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents cb_Sheets As System.Windows.Forms.ComboBox
    Friend WithEvents lb_Combo As System.Windows.Forms.Label
    Friend WithEvents txtCol_GiaTri As System.Windows.Forms.TextBox
    Friend WithEvents chkCol_GiaTri As System.Windows.Forms.CheckBox
    Friend WithEvents txtCol_DonVi As System.Windows.Forms.TextBox
    Friend WithEvents chkCol_DonVi As System.Windows.Forms.CheckBox
    Friend WithEvents txtCol_Ten As System.Windows.Forms.TextBox
    Friend WithEvents chkCol_Ten As System.Windows.Forms.CheckBox
    Friend WithEvents txtCol_MaHieu As System.Windows.Forms.TextBox
    Friend WithEvents chkCol_MaHieu As System.Windows.Forms.CheckBox
    Friend WithEvents cmd_PreviewResult As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmd_GetValues As System.Windows.Forms.ToolStripButton
    Friend WithEvents pn_Combo As System.Windows.Forms.Panel
    Friend WithEvents lbCol_GiaTri As System.Windows.Forms.Label
End Class
