<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditHeaderFooter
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditHeaderFooter))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txt_Left = New System.Windows.Forms.TextBox()
        Me.txt_Center = New System.Windows.Forms.TextBox()
        Me.txt_Right = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmdX_Page = New System.Windows.Forms.Button()
        Me.cmdX_Pages = New System.Windows.Forms.Button()
        Me.cmdX_Date = New System.Windows.Forms.Button()
        Me.cmdX_File = New System.Windows.Forms.Button()
        Me.cmdX_Path = New System.Windows.Forms.Button()
        Me.cmdX_Time = New System.Windows.Forms.Button()
        Me.cmd_OK = New System.Windows.Forms.Button()
        Me.cmd_Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 61)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(73, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Phần bên trái:"
        '
        'txt_Left
        '
        Me.txt_Left.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_Left.Location = New System.Drawing.Point(12, 77)
        Me.txt_Left.Name = "txt_Left"
        Me.txt_Left.Size = New System.Drawing.Size(191, 25)
        Me.txt_Left.TabIndex = 1
        '
        'txt_Center
        '
        Me.txt_Center.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_Center.Location = New System.Drawing.Point(209, 77)
        Me.txt_Center.Name = "txt_Center"
        Me.txt_Center.Size = New System.Drawing.Size(191, 25)
        Me.txt_Center.TabIndex = 2
        Me.txt_Center.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txt_Right
        '
        Me.txt_Right.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_Right.Location = New System.Drawing.Point(406, 77)
        Me.txt_Right.Name = "txt_Right"
        Me.txt_Right.Size = New System.Drawing.Size(191, 25)
        Me.txt_Right.TabIndex = 3
        Me.txt_Right.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(209, 61)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(67, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Phần ở giữa:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(406, 61)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(79, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Phần bên phải:"
        '
        'cmdX_Page
        '
        Me.cmdX_Page.Image = CType(resources.GetObject("cmdX_Page.Image"), System.Drawing.Image)
        Me.cmdX_Page.Location = New System.Drawing.Point(207, 27)
        Me.cmdX_Page.Name = "cmdX_Page"
        Me.cmdX_Page.Size = New System.Drawing.Size(24, 24)
        Me.cmdX_Page.TabIndex = 6
        Me.cmdX_Page.UseVisualStyleBackColor = True
        '
        'cmdX_Pages
        '
        Me.cmdX_Pages.Image = CType(resources.GetObject("cmdX_Pages.Image"), System.Drawing.Image)
        Me.cmdX_Pages.Location = New System.Drawing.Point(234, 27)
        Me.cmdX_Pages.Name = "cmdX_Pages"
        Me.cmdX_Pages.Size = New System.Drawing.Size(24, 24)
        Me.cmdX_Pages.TabIndex = 7
        Me.cmdX_Pages.UseVisualStyleBackColor = True
        '
        'cmdX_Date
        '
        Me.cmdX_Date.Image = CType(resources.GetObject("cmdX_Date.Image"), System.Drawing.Image)
        Me.cmdX_Date.Location = New System.Drawing.Point(268, 27)
        Me.cmdX_Date.Name = "cmdX_Date"
        Me.cmdX_Date.Size = New System.Drawing.Size(24, 24)
        Me.cmdX_Date.TabIndex = 8
        Me.cmdX_Date.UseVisualStyleBackColor = True
        '
        'cmdX_File
        '
        Me.cmdX_File.Image = CType(resources.GetObject("cmdX_File.Image"), System.Drawing.Image)
        Me.cmdX_File.Location = New System.Drawing.Point(357, 27)
        Me.cmdX_File.Name = "cmdX_File"
        Me.cmdX_File.Size = New System.Drawing.Size(24, 24)
        Me.cmdX_File.TabIndex = 11
        Me.cmdX_File.UseVisualStyleBackColor = True
        '
        'cmdX_Path
        '
        Me.cmdX_Path.Image = CType(resources.GetObject("cmdX_Path.Image"), System.Drawing.Image)
        Me.cmdX_Path.Location = New System.Drawing.Point(330, 27)
        Me.cmdX_Path.Name = "cmdX_Path"
        Me.cmdX_Path.Size = New System.Drawing.Size(24, 24)
        Me.cmdX_Path.TabIndex = 10
        Me.cmdX_Path.UseVisualStyleBackColor = True
        '
        'cmdX_Time
        '
        Me.cmdX_Time.Image = CType(resources.GetObject("cmdX_Time.Image"), System.Drawing.Image)
        Me.cmdX_Time.Location = New System.Drawing.Point(296, 27)
        Me.cmdX_Time.Name = "cmdX_Time"
        Me.cmdX_Time.Size = New System.Drawing.Size(24, 24)
        Me.cmdX_Time.TabIndex = 9
        Me.cmdX_Time.UseVisualStyleBackColor = True
        '
        'cmd_OK
        '
        Me.cmd_OK.Location = New System.Drawing.Point(525, 12)
        Me.cmd_OK.Name = "cmd_OK"
        Me.cmd_OK.Size = New System.Drawing.Size(72, 22)
        Me.cmd_OK.TabIndex = 13
        Me.cmd_OK.Text = "OK"
        Me.cmd_OK.UseVisualStyleBackColor = True
        '
        'cmd_Cancel
        '
        Me.cmd_Cancel.Location = New System.Drawing.Point(525, 40)
        Me.cmd_Cancel.Name = "cmd_Cancel"
        Me.cmd_Cancel.Size = New System.Drawing.Size(72, 22)
        Me.cmd_Cancel.TabIndex = 12
        Me.cmd_Cancel.Text = "Cancel"
        Me.cmd_Cancel.UseVisualStyleBackColor = True
        '
        'frmEditHeaderFooter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(607, 114)
        Me.Controls.Add(Me.cmd_OK)
        Me.Controls.Add(Me.cmd_Cancel)
        Me.Controls.Add(Me.cmdX_File)
        Me.Controls.Add(Me.cmdX_Path)
        Me.Controls.Add(Me.cmdX_Time)
        Me.Controls.Add(Me.cmdX_Date)
        Me.Controls.Add(Me.cmdX_Pages)
        Me.Controls.Add(Me.cmdX_Page)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txt_Right)
        Me.Controls.Add(Me.txt_Center)
        Me.Controls.Add(Me.txt_Left)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEditHeaderFooter"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Header"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txt_Left As System.Windows.Forms.TextBox
    Friend WithEvents txt_Center As System.Windows.Forms.TextBox
    Friend WithEvents txt_Right As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmdX_Page As System.Windows.Forms.Button
    Friend WithEvents cmdX_Pages As System.Windows.Forms.Button
    Friend WithEvents cmdX_Date As System.Windows.Forms.Button
    Friend WithEvents cmdX_File As System.Windows.Forms.Button
    Friend WithEvents cmdX_Path As System.Windows.Forms.Button
    Friend WithEvents cmdX_Time As System.Windows.Forms.Button
    Friend WithEvents cmd_OK As System.Windows.Forms.Button
    Friend WithEvents cmd_Cancel As System.Windows.Forms.Button
End Class
