<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChonDonGia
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.pnlFooter = New System.Windows.Forms.Panel()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.dgvDonGia = New System.Windows.Forms.DataGridView()
        Me.Checked = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.TenDonGia = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlMain = New System.Windows.Forms.Panel()
        Me.pnlFooter.SuspendLayout()
        CType(Me.dgvDonGia, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlFooter
        '
        Me.pnlFooter.Controls.Add(Me.lblInfo)
        Me.pnlFooter.Controls.Add(Me.btnApply)
        Me.pnlFooter.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlFooter.Location = New System.Drawing.Point(0, 611)
        Me.pnlFooter.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlFooter.Name = "pnlFooter"
        Me.pnlFooter.Size = New System.Drawing.Size(758, 63)
        Me.pnlFooter.TabIndex = 5
        '
        'lblInfo
        '
        Me.lblInfo.AutoSize = True
        Me.lblInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.ForeColor = System.Drawing.Color.Brown
        Me.lblInfo.Location = New System.Drawing.Point(12, 23)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(195, 25)
        Me.lblInfo.TabIndex = 1
        Me.lblInfo.Text = "Xin hãy chọn đơn giá"
        '
        'btnApply
        '
        Me.btnApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnApply.Enabled = False
        Me.btnApply.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnApply.Location = New System.Drawing.Point(498, 13)
        Me.btnApply.Margin = New System.Windows.Forms.Padding(4)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(247, 46)
        Me.btnApply.TabIndex = 0
        Me.btnApply.Text = "Sử dụng đơn giá đã chọn"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'dgvDonGia
        '
        Me.dgvDonGia.AllowUserToAddRows = False
        Me.dgvDonGia.AllowUserToDeleteRows = False
        Me.dgvDonGia.AllowUserToOrderColumns = True
        Me.dgvDonGia.AllowUserToResizeRows = False
        Me.dgvDonGia.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgvDonGia.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgvDonGia.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvDonGia.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Checked, Me.TenDonGia})
        Me.dgvDonGia.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvDonGia.Location = New System.Drawing.Point(0, 0)
        Me.dgvDonGia.Margin = New System.Windows.Forms.Padding(4)
        Me.dgvDonGia.Name = "dgvDonGia"
        Me.dgvDonGia.RowHeadersVisible = False
        Me.dgvDonGia.RowTemplate.Height = 27
        Me.dgvDonGia.Size = New System.Drawing.Size(758, 611)
        Me.dgvDonGia.TabIndex = 0
        '
        'Checked
        '
        Me.Checked.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        Me.Checked.DataPropertyName = "Checked"
        Me.Checked.HeaderText = "Chọn"
        Me.Checked.Name = "Checked"
        Me.Checked.Width = 50
        '
        'TenDonGia
        '
        Me.TenDonGia.DataPropertyName = "TenDonGia"
        Me.TenDonGia.HeaderText = "Tên"
        Me.TenDonGia.Name = "TenDonGia"
        '
        'pnlMain
        '
        Me.pnlMain.Controls.Add(Me.dgvDonGia)
        Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlMain.Location = New System.Drawing.Point(0, 0)
        Me.pnlMain.Margin = New System.Windows.Forms.Padding(4)
        Me.pnlMain.Name = "pnlMain"
        Me.pnlMain.Size = New System.Drawing.Size(758, 611)
        Me.pnlMain.TabIndex = 6
        '
        'frmChonDonGia
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(758, 674)
        Me.ControlBox = False
        Me.Controls.Add(Me.pnlMain)
        Me.Controls.Add(Me.pnlFooter)
        Me.Name = "frmChonDonGia"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Xin hãy chọn đơn giá"
        Me.pnlFooter.ResumeLayout(False)
        Me.pnlFooter.PerformLayout()
        CType(Me.dgvDonGia, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlMain.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents pnlFooter As System.Windows.Forms.Panel
    Private WithEvents btnApply As System.Windows.Forms.Button
    Private WithEvents dgvDonGia As System.Windows.Forms.DataGridView
    Private WithEvents pnlMain As System.Windows.Forms.Panel
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents Checked As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents TenDonGia As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
