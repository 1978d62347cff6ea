<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ZendariaPrintPreview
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ZendariaPrintPreview))
        Me.pn_BottomLine = New System.Windows.Forms.Panel
        Me.pn_TopLine = New System.Windows.Forms.Panel
        Me.pic_Main = New System.Windows.Forms.PictureBox
        Me.txt_Focus = New System.Windows.Forms.TextBox
        Me.pn_Main = New System.Windows.Forms.Panel
        Me.pn_ScrollArea = New System.Windows.Forms.Panel
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar
        CType(Me.pic_Main, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pn_Main.SuspendLayout()
        Me.SuspendLayout()
        '
        'pn_BottomLine
        '
        Me.pn_BottomLine.BackgroundImage = CType(resources.GetObject("pn_BottomLine.BackgroundImage"), System.Drawing.Image)
        Me.pn_BottomLine.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pn_BottomLine.Location = New System.Drawing.Point(0, 490)
        Me.pn_BottomLine.Name = "pn_BottomLine"
        Me.pn_BottomLine.Size = New System.Drawing.Size(763, 2)
        Me.pn_BottomLine.TabIndex = 3
        '
        'pn_TopLine
        '
        Me.pn_TopLine.BackgroundImage = CType(resources.GetObject("pn_TopLine.BackgroundImage"), System.Drawing.Image)
        Me.pn_TopLine.Dock = System.Windows.Forms.DockStyle.Top
        Me.pn_TopLine.Location = New System.Drawing.Point(0, 0)
        Me.pn_TopLine.Name = "pn_TopLine"
        Me.pn_TopLine.Size = New System.Drawing.Size(763, 2)
        Me.pn_TopLine.TabIndex = 2
        '
        'pic_Main
        '
        Me.pic_Main.BackColor = System.Drawing.Color.White
        Me.pic_Main.Location = New System.Drawing.Point(75, 3)
        Me.pic_Main.Name = "pic_Main"
        Me.pic_Main.Size = New System.Drawing.Size(484, 334)
        Me.pic_Main.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pic_Main.TabIndex = 1
        Me.pic_Main.TabStop = False
        '
        'txt_Focus
        '
        Me.txt_Focus.Location = New System.Drawing.Point(32, 22)
        Me.txt_Focus.Name = "txt_Focus"
        Me.txt_Focus.Size = New System.Drawing.Size(100, 20)
        Me.txt_Focus.TabIndex = 4
        '
        'pn_Main
        '
        Me.pn_Main.AutoScroll = True
        Me.pn_Main.BackColor = System.Drawing.Color.Gray
        Me.pn_Main.Controls.Add(Me.pn_ScrollArea)
        Me.pn_Main.Controls.Add(Me.pic_Main)
        Me.pn_Main.Controls.Add(Me.txt_Focus)
        Me.pn_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pn_Main.Location = New System.Drawing.Point(0, 2)
        Me.pn_Main.Name = "pn_Main"
        Me.pn_Main.Size = New System.Drawing.Size(746, 488)
        Me.pn_Main.TabIndex = 5
        '
        'pn_ScrollArea
        '
        Me.pn_ScrollArea.BackColor = System.Drawing.Color.Red
        Me.pn_ScrollArea.Location = New System.Drawing.Point(706, 445)
        Me.pn_ScrollArea.Name = "pn_ScrollArea"
        Me.pn_ScrollArea.Size = New System.Drawing.Size(19, 16)
        Me.pn_ScrollArea.TabIndex = 6
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.VScrollBar1.LargeChange = 1
        Me.VScrollBar1.Location = New System.Drawing.Point(746, 2)
        Me.VScrollBar1.Maximum = 10
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(17, 488)
        Me.VScrollBar1.TabIndex = 5
        '
        'ZendariaPrintPreview
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pn_Main)
        Me.Controls.Add(Me.VScrollBar1)
        Me.Controls.Add(Me.pn_BottomLine)
        Me.Controls.Add(Me.pn_TopLine)
        Me.Name = "ZendariaPrintPreview"
        Me.Size = New System.Drawing.Size(763, 492)
        CType(Me.pic_Main, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pn_Main.ResumeLayout(False)
        Me.pn_Main.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pic_Main As System.Windows.Forms.PictureBox
    Friend WithEvents pn_TopLine As System.Windows.Forms.Panel
    Friend WithEvents pn_BottomLine As System.Windows.Forms.Panel
    Friend WithEvents txt_Focus As System.Windows.Forms.TextBox
    Friend WithEvents pn_Main As System.Windows.Forms.Panel
    Friend WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Friend WithEvents pn_ScrollArea As System.Windows.Forms.Panel

End Class
