' Written for the build (the first commit has no frmUpdate): mUpdate.checkUpdate's question whether to install the
' new version now (OK) or later (Cancel), in its plainest working form.
Imports System.Windows.Forms

Public Class frmUpdate
    Inherits System.Windows.Forms.Form

    Public Sub New()
        Text = "Cập nhật phiên bản mới"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False : MinimizeBox = False
        ClientSize = New Drawing.Size(380, 96)
        Dim lb As New Label With {.Location = New Drawing.Point(12, 12), .Size = New Drawing.Size(356, 36),
            .Text = "Đã có phiên bản mới. Bạn có muốn cập nhật ngay bây giờ không?"}
        Dim cmd_OK As New Button With {.Text = "Cập nhật", .DialogResult = DialogResult.OK, .Location = New Drawing.Point(196, 60), .Size = New Drawing.Size(84, 26)}
        Dim cmd_Cancel As New Button With {.Text = "Để sau", .DialogResult = DialogResult.Cancel, .Location = New Drawing.Point(286, 60), .Size = New Drawing.Size(84, 26)}
        Controls.AddRange(New Control() {lb, cmd_OK, cmd_Cancel})
        AcceptButton = cmd_OK : CancelButton = cmd_Cancel
    End Sub
End Class
