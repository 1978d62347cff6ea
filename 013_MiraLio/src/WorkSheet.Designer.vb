<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WorkSheet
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
        Me.pn_Main.Margin = New System.Windows.Forms.Padding(4)
        Me.pn_Main.Name = "pn_Main"
        Me.pn_Main.Size = New System.Drawing.Size(1081, 463)
        Me.pn_Main.TabIndex = 2
        '
        'cb_Focus
        '
        Me.cb_Focus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_Focus.FormattingEnabled = True
        Me.cb_Focus.Location = New System.Drawing.Point(36, 60)
        Me.cb_Focus.Margin = New System.Windows.Forms.Padding(4)
        Me.cb_Focus.Name = "cb_Focus"
        Me.cb_Focus.Size = New System.Drawing.Size(160, 24)
        Me.cb_Focus.TabIndex = 25
        '
        'txt_Focus
        '
        Me.txt_Focus.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_Focus.Location = New System.Drawing.Point(36, 22)
        Me.txt_Focus.Margin = New System.Windows.Forms.Padding(4)
        Me.txt_Focus.Name = "txt_Focus"
        Me.txt_Focus.Size = New System.Drawing.Size(104, 29)
        Me.txt_Focus.TabIndex = 24
        '
        'Pic_Main
        '
        Me.Pic_Main.BackColor = System.Drawing.Color.Silver
        Me.Pic_Main.ContextMenuStrip = Me.CMS_Main
        Me.Pic_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Pic_Main.Location = New System.Drawing.Point(0, 0)
        Me.Pic_Main.Margin = New System.Windows.Forms.Padding(4)
        Me.Pic_Main.Name = "Pic_Main"
        Me.Pic_Main.Size = New System.Drawing.Size(1064, 442)
        Me.Pic_Main.TabIndex = 23
        Me.Pic_Main.TabStop = False
        '
        'CMS_Main
        '
        Me.CMS_Main.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.CMS_Main.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.CMS_Main.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_Cut, Me.mnu_Copy, Me.mnu_Paste, Me.mnu_Clear, Me.ToolStripSeparator1})
        Me.CMS_Main.Name = "CMS_Grid"
        Me.CMS_Main.Size = New System.Drawing.Size(158, 98)
        '
        'mnu_Cut
        '
        Me.mnu_Cut.Name = "mnu_Cut"
        Me.mnu_Cut.Size = New System.Drawing.Size(157, 22)
        Me.mnu_Cut.Text = "Cut"
        '
        'mnu_Copy
        '
        Me.mnu_Copy.Name = "mnu_Copy"
        Me.mnu_Copy.Size = New System.Drawing.Size(157, 22)
        Me.mnu_Copy.Text = "Copy"
        '
        'mnu_Paste
        '
        Me.mnu_Paste.Name = "mnu_Paste"
        Me.mnu_Paste.Size = New System.Drawing.Size(157, 22)
        Me.mnu_Paste.Text = "Paste"
        '
        'mnu_Clear
        '
        Me.mnu_Clear.Name = "mnu_Clear"
        Me.mnu_Clear.Size = New System.Drawing.Size(157, 22)
        Me.mnu_Clear.Text = "Xóa nội dung"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(154, 6)
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.VScrollBar1.LargeChange = 7
        Me.VScrollBar1.Location = New System.Drawing.Point(1064, 0)
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(17, 442)
        Me.VScrollBar1.TabIndex = 1
        '
        'pn_Bottom
        '
        Me.pn_Bottom.BackColor = System.Drawing.Color.Transparent
        Me.pn_Bottom.Controls.Add(Me.HScrollBar1)
        Me.pn_Bottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pn_Bottom.Location = New System.Drawing.Point(0, 442)
        Me.pn_Bottom.Margin = New System.Windows.Forms.Padding(4)
        Me.pn_Bottom.Name = "pn_Bottom"
        Me.pn_Bottom.Padding = New System.Windows.Forms.Padding(0, 0, 23, 0)
        Me.pn_Bottom.Size = New System.Drawing.Size(1081, 21)
        Me.pn_Bottom.TabIndex = 22
        '
        'HScrollBar1
        '
        Me.HScrollBar1.AccessibleDescription = "FixedControl"
        Me.HScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.HScrollBar1.LargeChange = 7
        Me.HScrollBar1.Location = New System.Drawing.Point(611, 0)
        Me.HScrollBar1.Maximum = 30
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(447, 21)
        Me.HScrollBar1.TabIndex = 0
        '
        'UFormulaBar1
        '
        Me.UFormulaBar1.Address = ""
        Me.UFormulaBar1.Dock = System.Windows.Forms.DockStyle.Top
        Me.UFormulaBar1.Formular = ""
        Me.UFormulaBar1.FormularFont = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UFormulaBar1.Location = New System.Drawing.Point(0, 0)
        Me.UFormulaBar1.Margin = New System.Windows.Forms.Padding(5)
        Me.UFormulaBar1.Name = "UFormulaBar1"
        Me.UFormulaBar1.SearchBoxVisible = True
        Me.UFormulaBar1.SearchText = ""
        Me.UFormulaBar1.Size = New System.Drawing.Size(1081, 23)
        Me.UFormulaBar1.TabIndex = 0
        '
        'WorkSheet
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pn_Main)
        Me.Controls.Add(Me.UFormulaBar1)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "WorkSheet"
        Me.Size = New System.Drawing.Size(1081, 486)
        Me.pn_Main.ResumeLayout(False)
        Me.pn_Main.PerformLayout()
        CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CMS_Main.ResumeLayout(False)
        Me.pn_Bottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents UFormulaBar1 As uFormulaBar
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

End Class
