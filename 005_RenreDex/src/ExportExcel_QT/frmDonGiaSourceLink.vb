''' <summary>
''' Asks where the unit prices of the quantities sheet link to in the exported workbook: the material analysis
''' (opt_PTVT) or the price breakdown (opt_ChietTinh).
''' </summary>
Friend Class frmDonGiaSourceLink
    Inherits System.Windows.Forms.Form

    Friend opt_PTVT As New RadioButton
    Friend opt_ChietTinh As New RadioButton
    Friend WithEvents btn_OK As New Button

    Friend Sub New()
        Text = "Liên kết đơn giá"
        ClientSize = New Size(320, 120)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False : MinimizeBox = False
        opt_PTVT.Text = "Lấy đơn giá từ bảng Phân tích vật tư" : opt_PTVT.SetBounds(15, 12, 290, 22)
        opt_ChietTinh.Text = "Lấy đơn giá từ bảng Chiết tính" : opt_ChietTinh.SetBounds(15, 40, 290, 22)
        btn_OK.Text = "Đồng ý" : btn_OK.SetBounds(220, 80, 85, 28)
        btn_OK.DialogResult = DialogResult.OK
        AcceptButton = btn_OK
        Controls.AddRange(New Control() {opt_PTVT, opt_ChietTinh, btn_OK})
    End Sub
End Class
