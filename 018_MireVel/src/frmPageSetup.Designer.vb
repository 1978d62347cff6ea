<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPageSetup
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
        Me.txt_MarginBottom = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txt_MarginRight = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txt_MarginTop = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txt_MarginLeft = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmd_Cancel = New System.Windows.Forms.Button
        Me.cmd_OK = New System.Windows.Forms.Button
        Me.TabPage_HeaderFooter = New System.Windows.Forms.TabPage
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.cmd_Footer = New System.Windows.Forms.Button
        Me.cmd_Header = New System.Windows.Forms.Button
        Me.Label6 = New System.Windows.Forms.Label
        Me.cb_Footer = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.cb_Header = New System.Windows.Forms.ComboBox
        Me.pic_Footer = New System.Windows.Forms.PictureBox
        Me.pic_Header = New System.Windows.Forms.PictureBox
        Me.TabPage_Main = New System.Windows.Forms.TabPage
        Me.txt_TitleRows = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.chk_BlackAndWhite = New System.Windows.Forms.CheckBox
        Me.chk_Landscape = New System.Windows.Forms.CheckBox
        Me.txt_PrintRangeAddr = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.txt_MarginFooter = New System.Windows.Forms.TextBox
        Me.txt_MarginHeader = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage_HeaderFooter.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.pic_Footer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic_Header, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage_Main.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'txt_MarginBottom
        '
        Me.txt_MarginBottom.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_MarginBottom.Location = New System.Drawing.Point(81, 101)
        Me.txt_MarginBottom.Name = "txt_MarginBottom"
        Me.txt_MarginBottom.Size = New System.Drawing.Size(48, 22)
        Me.txt_MarginBottom.TabIndex = 7
        Me.txt_MarginBottom.Text = "3,2"
        Me.txt_MarginBottom.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(23, 104)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(57, 14)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Lề dưới:"
        '
        'txt_MarginRight
        '
        Me.txt_MarginRight.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_MarginRight.Location = New System.Drawing.Point(81, 48)
        Me.txt_MarginRight.Name = "txt_MarginRight"
        Me.txt_MarginRight.Size = New System.Drawing.Size(48, 22)
        Me.txt_MarginRight.TabIndex = 5
        Me.txt_MarginRight.Text = "3,2"
        Me.txt_MarginRight.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(23, 51)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(55, 14)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Lề phải:"
        '
        'txt_MarginTop
        '
        Me.txt_MarginTop.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_MarginTop.Location = New System.Drawing.Point(81, 76)
        Me.txt_MarginTop.Name = "txt_MarginTop"
        Me.txt_MarginTop.Size = New System.Drawing.Size(48, 22)
        Me.txt_MarginTop.TabIndex = 3
        Me.txt_MarginTop.Text = "3,2"
        Me.txt_MarginTop.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(23, 79)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(55, 14)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Lề trên:"
        '
        'txt_MarginLeft
        '
        Me.txt_MarginLeft.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_MarginLeft.Location = New System.Drawing.Point(81, 20)
        Me.txt_MarginLeft.Name = "txt_MarginLeft"
        Me.txt_MarginLeft.Size = New System.Drawing.Size(48, 22)
        Me.txt_MarginLeft.TabIndex = 1
        Me.txt_MarginLeft.Text = "3,2"
        Me.txt_MarginLeft.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(23, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(50, 14)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Lề trái:"
        '
        'cmd_Cancel
        '
        Me.cmd_Cancel.Location = New System.Drawing.Point(322, 262)
        Me.cmd_Cancel.Name = "cmd_Cancel"
        Me.cmd_Cancel.Size = New System.Drawing.Size(72, 22)
        Me.cmd_Cancel.TabIndex = 1
        Me.cmd_Cancel.Text = "Cancel"
        Me.cmd_Cancel.UseVisualStyleBackColor = True
        '
        'cmd_OK
        '
        Me.cmd_OK.Location = New System.Drawing.Point(244, 262)
        Me.cmd_OK.Name = "cmd_OK"
        Me.cmd_OK.Size = New System.Drawing.Size(72, 22)
        Me.cmd_OK.TabIndex = 2
        Me.cmd_OK.Text = "OK"
        Me.cmd_OK.UseVisualStyleBackColor = True
        '
        'TabPage_HeaderFooter
        '
        Me.TabPage_HeaderFooter.Controls.Add(Me.Panel1)
        Me.TabPage_HeaderFooter.Controls.Add(Me.pic_Footer)
        Me.TabPage_HeaderFooter.Controls.Add(Me.pic_Header)
        Me.TabPage_HeaderFooter.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_HeaderFooter.Name = "TabPage_HeaderFooter"
        Me.TabPage_HeaderFooter.Size = New System.Drawing.Size(380, 222)
        Me.TabPage_HeaderFooter.TabIndex = 2
        Me.TabPage_HeaderFooter.Text = "Header/Footer"
        Me.TabPage_HeaderFooter.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cmd_Footer)
        Me.Panel1.Controls.Add(Me.cmd_Header)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.cb_Footer)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.cb_Header)
        Me.Panel1.Location = New System.Drawing.Point(3, 64)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(436, 141)
        Me.Panel1.TabIndex = 3
        '
        'cmd_Footer
        '
        Me.cmd_Footer.Location = New System.Drawing.Point(274, 54)
        Me.cmd_Footer.Name = "cmd_Footer"
        Me.cmd_Footer.Size = New System.Drawing.Size(148, 27)
        Me.cmd_Footer.TabIndex = 5
        Me.cmd_Footer.Text = "Tùy chỉnh Footer ..."
        Me.cmd_Footer.UseVisualStyleBackColor = True
        '
        'cmd_Header
        '
        Me.cmd_Header.Location = New System.Drawing.Point(15, 54)
        Me.cmd_Header.Name = "cmd_Header"
        Me.cmd_Header.Size = New System.Drawing.Size(163, 27)
        Me.cmd_Header.TabIndex = 4
        Me.cmd_Header.Text = "Tùy chỉnh Header ..."
        Me.cmd_Header.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 94)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(40, 13)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Footer:"
        '
        'cb_Footer
        '
        Me.cb_Footer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_Footer.FormattingEnabled = True
        Me.cb_Footer.Items.AddRange(New Object() {"(Không có)", ";Trang [Page];", ";Trang [Page]/[Pages];", "Thẩm tra Zendaria;Trang [Page];", "Thẩm tra Zendaria;;Trang [Page]", "[Path];Trang [Page];", "[Path];;Trang [Page]"})
        Me.cb_Footer.Location = New System.Drawing.Point(15, 110)
        Me.cb_Footer.Name = "cb_Footer"
        Me.cb_Footer.Size = New System.Drawing.Size(408, 21)
        Me.cb_Footer.TabIndex = 3
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 4)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(45, 13)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Header:"
        '
        'cb_Header
        '
        Me.cb_Header.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_Header.FormattingEnabled = True
        Me.cb_Header.Items.AddRange(New Object() {"(Không có)", "Công ty cổ phần tin học Zendaria;;[Date]", "Công ty cổ phần tin học Zendaria;;[Path]", ";;[Date]", ";;[Path]", "[Date];;[Path]"})
        Me.cb_Header.Location = New System.Drawing.Point(15, 20)
        Me.cb_Header.Name = "cb_Header"
        Me.cb_Header.Size = New System.Drawing.Size(408, 21)
        Me.cb_Header.TabIndex = 1
        '
        'pic_Footer
        '
        Me.pic_Footer.BackColor = System.Drawing.Color.White
        Me.pic_Footer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pic_Footer.Location = New System.Drawing.Point(18, 198)
        Me.pic_Footer.Name = "pic_Footer"
        Me.pic_Footer.Size = New System.Drawing.Size(408, 56)
        Me.pic_Footer.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pic_Footer.TabIndex = 2
        Me.pic_Footer.TabStop = False
        '
        'pic_Header
        '
        Me.pic_Header.BackColor = System.Drawing.Color.White
        Me.pic_Header.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pic_Header.Location = New System.Drawing.Point(18, 14)
        Me.pic_Header.Name = "pic_Header"
        Me.pic_Header.Size = New System.Drawing.Size(408, 56)
        Me.pic_Header.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pic_Header.TabIndex = 0
        Me.pic_Header.TabStop = False
        '
        'TabPage_Main
        '
        Me.TabPage_Main.Controls.Add(Me.txt_TitleRows)
        Me.TabPage_Main.Controls.Add(Me.Label10)
        Me.TabPage_Main.Controls.Add(Me.chk_BlackAndWhite)
        Me.TabPage_Main.Controls.Add(Me.chk_Landscape)
        Me.TabPage_Main.Controls.Add(Me.txt_PrintRangeAddr)
        Me.TabPage_Main.Controls.Add(Me.GroupBox1)
        Me.TabPage_Main.Controls.Add(Me.Label9)
        Me.TabPage_Main.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.TabPage_Main.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_Main.Name = "TabPage_Main"
        Me.TabPage_Main.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage_Main.Size = New System.Drawing.Size(380, 222)
        Me.TabPage_Main.TabIndex = 1
        Me.TabPage_Main.Text = "Main"
        Me.TabPage_Main.UseVisualStyleBackColor = True
        '
        'txt_TitleRows
        '
        Me.txt_TitleRows.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_TitleRows.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_TitleRows.Location = New System.Drawing.Point(91, 33)
        Me.txt_TitleRows.Name = "txt_TitleRows"
        Me.txt_TitleRows.Size = New System.Drawing.Size(119, 22)
        Me.txt_TitleRows.TabIndex = 18
        Me.txt_TitleRows.Text = "4:5"
        Me.txt_TitleRows.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(6, 36)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(79, 14)
        Me.Label10.TabIndex = 17
        Me.Label10.Text = "Tiêu đề cột:"
        '
        'chk_BlackAndWhite
        '
        Me.chk_BlackAndWhite.AutoSize = True
        Me.chk_BlackAndWhite.Location = New System.Drawing.Point(65, 92)
        Me.chk_BlackAndWhite.Name = "chk_BlackAndWhite"
        Me.chk_BlackAndWhite.Size = New System.Drawing.Size(95, 18)
        Me.chk_BlackAndWhite.TabIndex = 16
        Me.chk_BlackAndWhite.Text = "In đen trắng"
        Me.chk_BlackAndWhite.UseVisualStyleBackColor = True
        '
        'chk_Landscape
        '
        Me.chk_Landscape.AutoSize = True
        Me.chk_Landscape.Location = New System.Drawing.Point(65, 68)
        Me.chk_Landscape.Name = "chk_Landscape"
        Me.chk_Landscape.Size = New System.Drawing.Size(75, 18)
        Me.chk_Landscape.TabIndex = 15
        Me.chk_Landscape.Text = "In ngang"
        Me.chk_Landscape.UseVisualStyleBackColor = True
        '
        'txt_PrintRangeAddr
        '
        Me.txt_PrintRangeAddr.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txt_PrintRangeAddr.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_PrintRangeAddr.Location = New System.Drawing.Point(91, 7)
        Me.txt_PrintRangeAddr.Name = "txt_PrintRangeAddr"
        Me.txt_PrintRangeAddr.Size = New System.Drawing.Size(119, 22)
        Me.txt_PrintRangeAddr.TabIndex = 14
        Me.txt_PrintRangeAddr.Text = "A1:G666"
        Me.txt_PrintRangeAddr.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txt_MarginLeft)
        Me.GroupBox1.Controls.Add(Me.txt_MarginFooter)
        Me.GroupBox1.Controls.Add(Me.txt_MarginHeader)
        Me.GroupBox1.Controls.Add(Me.txt_MarginTop)
        Me.GroupBox1.Controls.Add(Me.txt_MarginBottom)
        Me.GroupBox1.Controls.Add(Me.txt_MarginRight)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Location = New System.Drawing.Point(222, 10)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(145, 191)
        Me.GroupBox1.TabIndex = 12
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Căn lề"
        '
        'txt_MarginFooter
        '
        Me.txt_MarginFooter.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_MarginFooter.ForeColor = System.Drawing.Color.Gray
        Me.txt_MarginFooter.Location = New System.Drawing.Point(81, 155)
        Me.txt_MarginFooter.Name = "txt_MarginFooter"
        Me.txt_MarginFooter.Size = New System.Drawing.Size(48, 22)
        Me.txt_MarginFooter.TabIndex = 11
        Me.txt_MarginFooter.Text = "3,2"
        Me.txt_MarginFooter.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txt_MarginFooter.Visible = False
        '
        'txt_MarginHeader
        '
        Me.txt_MarginHeader.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_MarginHeader.ForeColor = System.Drawing.Color.Gray
        Me.txt_MarginHeader.Location = New System.Drawing.Point(81, 127)
        Me.txt_MarginHeader.Name = "txt_MarginHeader"
        Me.txt_MarginHeader.Size = New System.Drawing.Size(48, 22)
        Me.txt_MarginHeader.TabIndex = 9
        Me.txt_MarginHeader.Text = "3,2"
        Me.txt_MarginHeader.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txt_MarginHeader.Visible = False
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.Gray
        Me.Label8.Location = New System.Drawing.Point(23, 158)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(51, 14)
        Me.Label8.TabIndex = 10
        Me.Label8.Text = "Footer:"
        Me.Label8.Visible = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.Gray
        Me.Label7.Location = New System.Drawing.Point(23, 130)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(54, 14)
        Me.Label7.TabIndex = 8
        Me.Label7.Text = "Header:"
        Me.Label7.Visible = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(6, 10)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(58, 14)
        Me.Label9.TabIndex = 13
        Me.Label9.Text = "Vùng in:"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage_Main)
        Me.TabControl1.Controls.Add(Me.TabPage_HeaderFooter)
        Me.TabControl1.Location = New System.Drawing.Point(6, 8)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(388, 248)
        Me.TabControl1.TabIndex = 0
        '
        'frmPageSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(401, 291)
        Me.Controls.Add(Me.cmd_OK)
        Me.Controls.Add(Me.cmd_Cancel)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPageSetup"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Page Setup"
        Me.TabPage_HeaderFooter.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.pic_Footer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic_Header, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage_Main.ResumeLayout(False)
        Me.TabPage_Main.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmd_Cancel As System.Windows.Forms.Button
    Friend WithEvents cmd_OK As System.Windows.Forms.Button
    Friend WithEvents txt_MarginBottom As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txt_MarginRight As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txt_MarginTop As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txt_MarginLeft As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TabPage_HeaderFooter As System.Windows.Forms.TabPage
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cmd_Footer As System.Windows.Forms.Button
    Friend WithEvents cmd_Header As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cb_Footer As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cb_Header As System.Windows.Forms.ComboBox
    Friend WithEvents pic_Footer As System.Windows.Forms.PictureBox
    Friend WithEvents pic_Header As System.Windows.Forms.PictureBox
    Friend WithEvents TabPage_Main As System.Windows.Forms.TabPage
    Friend WithEvents txt_MarginFooter As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txt_MarginHeader As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents txt_PrintRangeAddr As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents chk_Landscape As System.Windows.Forms.CheckBox
    Friend WithEvents chk_BlackAndWhite As System.Windows.Forms.CheckBox
    Friend WithEvents txt_TitleRows As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
End Class
