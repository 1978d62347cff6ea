<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SoltaVex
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
        Me.components = New System.ComponentModel.Container()
        Me.pn_Main = New System.Windows.Forms.Panel()
        Me.cb_Focus = New System.Windows.Forms.ComboBox()
        Me.txt_Focus = New System.Windows.Forms.TextBox()
        Me.Pic_Main = New System.Windows.Forms.PictureBox()
        Me.CMS_Main = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnu_Cut = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Copy = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Paste = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Clear = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar()
        Me.pn_Bottom = New System.Windows.Forms.Panel()
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar()
        Me.pn_ToolBar = New System.Windows.Forms.Panel()
        Me.UFormulaBar1 = New MiraLio.uFormulaBar()
        Me.pn_Main.SuspendLayout()
        CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CMS_Main.SuspendLayout()
        Me.pn_Bottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'pn_Main
        '
        Me.pn_Main.BackColor = System.Drawing.Color.Transparent
        Me.pn_Main.Controls.Add(Me.cb_Focus)
        Me.pn_Main.Controls.Add(Me.txt_Focus)
        Me.pn_Main.Controls.Add(Me.Pic_Main)
        Me.pn_Main.Controls.Add(Me.VScrollBar1)
        Me.pn_Main.Controls.Add(Me.pn_Bottom)
        Me.pn_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pn_Main.Location = New System.Drawing.Point(0, 23)
        Me.pn_Main.Name = "pn_Main"
        Me.pn_Main.Size = New System.Drawing.Size(811, 343)
        Me.pn_Main.TabIndex = 2
        '
        'cb_Focus
        '
        Me.cb_Focus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_Focus.FormattingEnabled = True
        Me.cb_Focus.Location = New System.Drawing.Point(27, 49)
        Me.cb_Focus.Name = "cb_Focus"
        Me.cb_Focus.Size = New System.Drawing.Size(121, 21)
        Me.cb_Focus.TabIndex = 25
        '
        'txt_Focus
        '
        Me.txt_Focus.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_Focus.Location = New System.Drawing.Point(27, 18)
        Me.txt_Focus.Name = "txt_Focus"
        Me.txt_Focus.Size = New System.Drawing.Size(79, 25)
        Me.txt_Focus.TabIndex = 24
        '
        'Pic_Main
        '
        Me.Pic_Main.BackColor = System.Drawing.Color.Silver
        Me.Pic_Main.ContextMenuStrip = Me.CMS_Main
        Me.Pic_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Pic_Main.Location = New System.Drawing.Point(0, 0)
        Me.Pic_Main.Name = "Pic_Main"
        Me.Pic_Main.Size = New System.Drawing.Size(794, 326)
        Me.Pic_Main.TabIndex = 23
        Me.Pic_Main.TabStop = False
        '
        'CMS_Main
        '
        Me.CMS_Main.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.CMS_Main.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_Cut, Me.mnu_Copy, Me.mnu_Paste, Me.mnu_Clear, Me.ToolStripSeparator1})
        Me.CMS_Main.Name = "CMS_Grid"
        Me.CMS_Main.Size = New System.Drawing.Size(137, 98)
        '
        'mnu_Cut
        '
        Me.mnu_Cut.Name = "mnu_Cut"
        Me.mnu_Cut.Size = New System.Drawing.Size(136, 22)
        Me.mnu_Cut.Text = "Cut"
        '
        'mnu_Copy
        '
        Me.mnu_Copy.Name = "mnu_Copy"
        Me.mnu_Copy.Size = New System.Drawing.Size(136, 22)
        Me.mnu_Copy.Text = "Copy"
        '
        'mnu_Paste
        '
        Me.mnu_Paste.Name = "mnu_Paste"
        Me.mnu_Paste.Size = New System.Drawing.Size(136, 22)
        Me.mnu_Paste.Text = "Paste"
        '
        'mnu_Clear
        '
        Me.mnu_Clear.Name = "mnu_Clear"
        Me.mnu_Clear.Size = New System.Drawing.Size(136, 22)
        Me.mnu_Clear.Text = "Xóa nội dung"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(133, 6)
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.VScrollBar1.LargeChange = 1
        Me.VScrollBar1.Location = New System.Drawing.Point(794, 0)
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(17, 326)
        Me.VScrollBar1.TabIndex = 1
        '
        'pn_Bottom
        '
        Me.pn_Bottom.BackColor = System.Drawing.Color.Transparent
        Me.pn_Bottom.Controls.Add(Me.HScrollBar1)
        Me.pn_Bottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pn_Bottom.Location = New System.Drawing.Point(0, 326)
        Me.pn_Bottom.Name = "pn_Bottom"
        Me.pn_Bottom.Padding = New System.Windows.Forms.Padding(0, 0, 17, 0)
        Me.pn_Bottom.Size = New System.Drawing.Size(811, 17)
        Me.pn_Bottom.TabIndex = 22
        '
        'HScrollBar1
        '
        Me.HScrollBar1.AccessibleDescription = "FixedControl"
        Me.HScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.HScrollBar1.LargeChange = 1
        Me.HScrollBar1.Location = New System.Drawing.Point(459, 0)
        Me.HScrollBar1.Maximum = 30
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(335, 17)
        Me.HScrollBar1.TabIndex = 0
        '
        'pn_ToolBar
        '
        Me.pn_ToolBar.BackColor = System.Drawing.Color.FromArgb(CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.pn_ToolBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pn_ToolBar.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.pn_ToolBar.Location = New System.Drawing.Point(0, 366)
        Me.pn_ToolBar.Name = "pn_ToolBar"
        Me.pn_ToolBar.Size = New System.Drawing.Size(811, 29)
        Me.pn_ToolBar.TabIndex = 3
        '
        'UFormulaBar1
        '
        Me.UFormulaBar1.Address = ""
        Me.UFormulaBar1.Dock = System.Windows.Forms.DockStyle.Top
        Me.UFormulaBar1.Formular = ""
        Me.UFormulaBar1.Location = New System.Drawing.Point(0, 0)
        Me.UFormulaBar1.Name = "UFormulaBar1"
        Me.UFormulaBar1.SearchBoxVisible = True
        Me.UFormulaBar1.SearchText = ""
        Me.UFormulaBar1.Size = New System.Drawing.Size(811, 23)
        Me.UFormulaBar1.TabIndex = 0
        '
        'SoltaVex
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pn_Main)
        Me.Controls.Add(Me.UFormulaBar1)
        Me.Controls.Add(Me.pn_ToolBar)
        Me.Name = "SoltaVex"
        Me.Size = New System.Drawing.Size(811, 395)
        Me.pn_Main.ResumeLayout(False)
        Me.pn_Main.PerformLayout()
        CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CMS_Main.ResumeLayout(False)
        Me.pn_Bottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents UFormulaBar1 As MiraLio.uFormulaBar
    Public WithEvents pn_Main As System.Windows.Forms.Panel
    Public WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Public WithEvents pn_Bottom As System.Windows.Forms.Panel
    Public WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Public WithEvents Pic_Main As System.Windows.Forms.PictureBox
    Public WithEvents cb_Focus As System.Windows.Forms.ComboBox
    Public WithEvents txt_Focus As System.Windows.Forms.TextBox
    Public WithEvents mnu_Cut As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu_Copy As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu_Paste As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu_Clear As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents CMS_Main As System.Windows.Forms.ContextMenuStrip
    Public WithEvents pn_ToolBar As System.Windows.Forms.Panel

End Class
