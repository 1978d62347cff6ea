<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmThemVungMoi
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
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.dtpNgayBanHanh = New System.Windows.Forms.DateTimePicker
        Me.cbVung = New System.Windows.Forms.ComboBox
        Me.txtSoHieu = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.cbTenHienThiDemo = New System.Windows.Forms.ComboBox
        Me.nud_MucLuong = New System.Windows.Forms.NumericUpDown
        Me.cbLoaiVB = New System.Windows.Forms.ComboBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.lbTitle = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmdAdd = New System.Windows.Forms.Button
        Me.Panel1.SuspendLayout()
        CType(Me.nud_MucLuong, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.Location = New System.Drawing.Point(405, 218)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(63, 26)
        Me.cmdCancel.TabIndex = 0
        Me.cmdCancel.Text = "Hủy bỏ"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'dtpNgayBanHanh
        '
        Me.dtpNgayBanHanh.CustomFormat = "dd/MM/yyyy"
        Me.dtpNgayBanHanh.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpNgayBanHanh.Location = New System.Drawing.Point(270, 114)
        Me.dtpNgayBanHanh.Name = "dtpNgayBanHanh"
        Me.dtpNgayBanHanh.Size = New System.Drawing.Size(171, 22)
        Me.dtpNgayBanHanh.TabIndex = 1
        '
        'cbVung
        '
        Me.cbVung.FormattingEnabled = True
        Me.cbVung.Items.AddRange(New Object() {"Vùng I", "Vùng II", "Vùng III", "Vùng IV", "Vùng V", "Vùng VI"})
        Me.cbVung.Location = New System.Drawing.Point(270, 30)
        Me.cbVung.Name = "cbVung"
        Me.cbVung.Size = New System.Drawing.Size(171, 22)
        Me.cbVung.TabIndex = 2
        '
        'txtSoHieu
        '
        Me.txtSoHieu.BackColor = System.Drawing.Color.Red
        Me.txtSoHieu.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtSoHieu.Location = New System.Drawing.Point(270, 63)
        Me.txtSoHieu.Name = "txtSoHieu"
        Me.txtSoHieu.Size = New System.Drawing.Size(171, 22)
        Me.txtSoHieu.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(18, 33)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(69, 14)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Mức lương:"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.cbTenHienThiDemo)
        Me.Panel1.Controls.Add(Me.txtSoHieu)
        Me.Panel1.Controls.Add(Me.nud_MucLuong)
        Me.Panel1.Controls.Add(Me.cbLoaiVB)
        Me.Panel1.Controls.Add(Me.cbVung)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.lbTitle)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.dtpNgayBanHanh)
        Me.Panel1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Panel1.Location = New System.Drawing.Point(12, 12)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(456, 200)
        Me.Panel1.TabIndex = 5
        '
        'cbTenHienThiDemo
        '
        Me.cbTenHienThiDemo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbTenHienThiDemo.ForeColor = System.Drawing.Color.Black
        Me.cbTenHienThiDemo.FormattingEnabled = True
        Me.cbTenHienThiDemo.Location = New System.Drawing.Point(114, 169)
        Me.cbTenHienThiDemo.Name = "cbTenHienThiDemo"
        Me.cbTenHienThiDemo.Size = New System.Drawing.Size(327, 22)
        Me.cbTenHienThiDemo.TabIndex = 6
        '
        'nud_MucLuong
        '
        Me.nud_MucLuong.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nud_MucLuong.Increment = New Decimal(New Integer() {50000, 0, 0, 0})
        Me.nud_MucLuong.Location = New System.Drawing.Point(97, 31)
        Me.nud_MucLuong.Maximum = New Decimal(New Integer() {10000000, 0, 0, 0})
        Me.nud_MucLuong.Minimum = New Decimal(New Integer() {1800000, 0, 0, 0})
        Me.nud_MucLuong.Name = "nud_MucLuong"
        Me.nud_MucLuong.Size = New System.Drawing.Size(107, 22)
        Me.nud_MucLuong.TabIndex = 5
        Me.nud_MucLuong.ThousandsSeparator = True
        Me.nud_MucLuong.Value = New Decimal(New Integer() {1800000, 0, 0, 0})
        '
        'cbLoaiVB
        '
        Me.cbLoaiVB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbLoaiVB.FormattingEnabled = True
        Me.cbLoaiVB.Items.AddRange(New Object() {"Thông tư", "Quyết định", "Công bố", "Công văn", "Hướng dẫn", "Khác"})
        Me.cbLoaiVB.Location = New System.Drawing.Point(97, 63)
        Me.cbLoaiVB.Name = "cbLoaiVB"
        Me.cbLoaiVB.Size = New System.Drawing.Size(107, 22)
        Me.cbLoaiVB.TabIndex = 2
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(18, 66)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(79, 14)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "Loại văn bản:"
        '
        'lbTitle
        '
        Me.lbTitle.AutoSize = True
        Me.lbTitle.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbTitle.Location = New System.Drawing.Point(4, 5)
        Me.lbTitle.Name = "lbTitle"
        Me.lbTitle.Size = New System.Drawing.Size(240, 16)
        Me.lbTitle.TabIndex = 4
        Me.lbTitle.Text = "Thêm mức lương đầu vào của Hà Nội"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(217, 33)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(40, 14)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Vùng:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.ForeColor = System.Drawing.Color.Gray
        Me.Label7.Location = New System.Drawing.Point(7, 172)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(106, 14)
        Me.Label7.TabIndex = 4
        Me.Label7.Text = "Tên hiển thị sẽ là:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(164, 118)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(100, 14)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Ngày banh hành:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.ForeColor = System.Drawing.Color.Silver
        Me.Label8.Location = New System.Drawing.Point(267, 88)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(121, 14)
        Me.Label8.TabIndex = 4
        Me.Label8.Text = "Ví dụ: 888/QĐ-UBND"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(215, 66)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(52, 14)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Số hiệu:"
        '
        'cmdAdd
        '
        Me.cmdAdd.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAdd.Location = New System.Drawing.Point(312, 218)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(87, 26)
        Me.cmdAdd.TabIndex = 0
        Me.cmdAdd.Text = "Thêm"
        Me.cmdAdd.UseVisualStyleBackColor = True
        '
        'frmThemVungMoi
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(477, 250)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.cmdCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmThemVungMoi"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Thêm mức lương vùng"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.nud_MucLuong, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents dtpNgayBanHanh As System.Windows.Forms.DateTimePicker
    Friend WithEvents cbVung As System.Windows.Forms.ComboBox
    Friend WithEvents txtSoHieu As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents nud_MucLuong As System.Windows.Forms.NumericUpDown
    Friend WithEvents lbTitle As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cbLoaiVB As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cbTenHienThiDemo As System.Windows.Forms.ComboBox
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
End Class
