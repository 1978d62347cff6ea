<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class uFormulaBar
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(uFormulaBar))
        Me.pn_Search = New System.Windows.Forms.Panel()
        Me.cmd_FindPrev = New System.Windows.Forms.PictureBox()
        Me.cmd_FindNext = New System.Windows.Forms.PictureBox()
        Me.txt_Search = New System.Windows.Forms.TextBox()
        Me.pn_Address = New System.Windows.Forms.Panel()
        Me.txt_Address = New System.Windows.Forms.TextBox()
        Me.pn_Formula = New System.Windows.Forms.Panel()
        Me.txt_Formular = New System.Windows.Forms.TextBox()
        Me.pn_Main = New System.Windows.Forms.Panel()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.pn_Search.SuspendLayout()
        CType(Me.cmd_FindPrev, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmd_FindNext, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pn_Address.SuspendLayout()
        Me.pn_Formula.SuspendLayout()
        Me.pn_Main.SuspendLayout()
        Me.SuspendLayout()
        '
        'pn_Search
        '
        Me.pn_Search.BackgroundImage = CType(resources.GetObject("pn_Search.BackgroundImage"), System.Drawing.Image)
        Me.pn_Search.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pn_Search.Controls.Add(Me.cmd_FindPrev)
        Me.pn_Search.Controls.Add(Me.cmd_FindNext)
        Me.pn_Search.Controls.Add(Me.txt_Search)
        Me.pn_Search.Dock = System.Windows.Forms.DockStyle.Right
        Me.pn_Search.Location = New System.Drawing.Point(513, 0)
        Me.pn_Search.Name = "pn_Search"
        Me.pn_Search.Size = New System.Drawing.Size(235, 23)
        Me.pn_Search.TabIndex = 1
        '
        'cmd_FindPrev
        '
        Me.cmd_FindPrev.Image = CType(resources.GetObject("cmd_FindPrev.Image"), System.Drawing.Image)
        Me.cmd_FindPrev.Location = New System.Drawing.Point(187, 2)
        Me.cmd_FindPrev.Name = "cmd_FindPrev"
        Me.cmd_FindPrev.Size = New System.Drawing.Size(23, 19)
        Me.cmd_FindPrev.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.cmd_FindPrev.TabIndex = 6
        Me.cmd_FindPrev.TabStop = False
        '
        'cmd_FindNext
        '
        Me.cmd_FindNext.Image = CType(resources.GetObject("cmd_FindNext.Image"), System.Drawing.Image)
        Me.cmd_FindNext.Location = New System.Drawing.Point(210, 2)
        Me.cmd_FindNext.Name = "cmd_FindNext"
        Me.cmd_FindNext.Size = New System.Drawing.Size(23, 19)
        Me.cmd_FindNext.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.cmd_FindNext.TabIndex = 5
        Me.cmd_FindNext.TabStop = False
        '
        'txt_Search
        '
        Me.txt_Search.BackColor = System.Drawing.Color.White
        Me.txt_Search.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txt_Search.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_Search.Location = New System.Drawing.Point(65, 5)
        Me.txt_Search.Name = "txt_Search"
        Me.txt_Search.Size = New System.Drawing.Size(118, 14)
        Me.txt_Search.TabIndex = 7
        '
        'pn_Address
        '
        Me.pn_Address.BackgroundImage = CType(resources.GetObject("pn_Address.BackgroundImage"), System.Drawing.Image)
        Me.pn_Address.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pn_Address.Controls.Add(Me.txt_Address)
        Me.pn_Address.Dock = System.Windows.Forms.DockStyle.Left
        Me.pn_Address.Location = New System.Drawing.Point(1, 0)
        Me.pn_Address.Name = "pn_Address"
        Me.pn_Address.Size = New System.Drawing.Size(211, 23)
        Me.pn_Address.TabIndex = 2
        '
        'txt_Address
        '
        Me.txt_Address.BackColor = System.Drawing.Color.White
        Me.txt_Address.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txt_Address.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_Address.Location = New System.Drawing.Point(3, 4)
        Me.txt_Address.Multiline = True
        Me.txt_Address.Name = "txt_Address"
        Me.txt_Address.ReadOnly = True
        Me.txt_Address.Size = New System.Drawing.Size(105, 16)
        Me.txt_Address.TabIndex = 5
        Me.txt_Address.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'pn_Formula
        '
        Me.pn_Formula.BackgroundImage = CType(resources.GetObject("pn_Formula.BackgroundImage"), System.Drawing.Image)
        Me.pn_Formula.Controls.Add(Me.txt_Formular)
        Me.pn_Formula.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pn_Formula.Location = New System.Drawing.Point(212, 0)
        Me.pn_Formula.Name = "pn_Formula"
        Me.pn_Formula.Padding = New System.Windows.Forms.Padding(3, 4, 3, 3)
        Me.pn_Formula.Size = New System.Drawing.Size(301, 23)
        Me.pn_Formula.TabIndex = 3
        '
        'txt_Formular
        '
        Me.txt_Formular.BackColor = System.Drawing.Color.White
        Me.txt_Formular.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txt_Formular.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txt_Formular.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_Formular.Location = New System.Drawing.Point(3, 4)
        Me.txt_Formular.Multiline = True
        Me.txt_Formular.Name = "txt_Formular"
        Me.txt_Formular.Size = New System.Drawing.Size(295, 16)
        Me.txt_Formular.TabIndex = 6
        '
        'pn_Main
        '
        Me.pn_Main.BackColor = System.Drawing.Color.FromArgb(CType(CType(145, Byte), Integer), CType(CType(155, Byte), Integer), CType(CType(156, Byte), Integer))
        Me.pn_Main.Controls.Add(Me.pn_Formula)
        Me.pn_Main.Controls.Add(Me.pn_Search)
        Me.pn_Main.Controls.Add(Me.pn_Address)
        Me.pn_Main.Dock = System.Windows.Forms.DockStyle.Top
        Me.pn_Main.Location = New System.Drawing.Point(0, 0)
        Me.pn_Main.Name = "pn_Main"
        Me.pn_Main.Padding = New System.Windows.Forms.Padding(1, 0, 0, 0)
        Me.pn_Main.Size = New System.Drawing.Size(748, 23)
        Me.pn_Main.TabIndex = 4
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "FindNext")
        Me.ImageList1.Images.SetKeyName(1, "FindNextMO")
        Me.ImageList1.Images.SetKeyName(2, "FindPrev")
        Me.ImageList1.Images.SetKeyName(3, "FindPrevMO")
        '
        'uFormulaBar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pn_Main)
        Me.Name = "uFormulaBar"
        Me.Size = New System.Drawing.Size(748, 76)
        Me.pn_Search.ResumeLayout(False)
        Me.pn_Search.PerformLayout()
        CType(Me.cmd_FindPrev, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmd_FindNext, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pn_Address.ResumeLayout(False)
        Me.pn_Address.PerformLayout()
        Me.pn_Formula.ResumeLayout(False)
        Me.pn_Formula.PerformLayout()
        Me.pn_Main.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pn_Search As System.Windows.Forms.Panel
    Friend WithEvents pn_Address As System.Windows.Forms.Panel
    Friend WithEvents pn_Formula As System.Windows.Forms.Panel
    Friend WithEvents pn_Main As System.Windows.Forms.Panel
    Friend WithEvents txt_Address As System.Windows.Forms.TextBox
    Friend WithEvents txt_Formular As System.Windows.Forms.TextBox
    Friend WithEvents txt_Search As System.Windows.Forms.TextBox
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents cmd_FindPrev As System.Windows.Forms.PictureBox
    Friend WithEvents cmd_FindNext As System.Windows.Forms.PictureBox

End Class
