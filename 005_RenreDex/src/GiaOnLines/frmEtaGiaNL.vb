' Written for the build (the first commit has no frmEtaGiaNL): the fuel price dialog of the machine price sheets,
' in its plainest working form. The user enters the prices of petrol, diesel and electricity; OK raises ApGiaEvent
' with them. (There is no price server here: the prices are typed in.)
Imports System.Windows.Forms

Public Class frmEtaGiaNL
    Inherits Form

    Public Event ApGiaEvent(ByVal giaNLieu As Zendaria.GiaOnLines.GiaTBNhienLieu)

    ''' <summary>Which price column the caller wants; kept as the caller sets it.</summary>
    Friend colGia As Integer

    Friend txt_GiaXang As New TextBox, txt_GiaDau As New TextBox, txt_GiaDien As New TextBox
    Friend WithEvents cmd_OK As New Button With {.Text = "Áp giá", .DialogResult = DialogResult.OK}

    Public Sub New()
        Text = "Giá nhiên liệu"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Drawing.Size(300, 150)
        Dim y As Integer = 10
        For Each p As KeyValuePair(Of String, TextBox) In New KeyValuePair(Of String, TextBox)() {
                New KeyValuePair(Of String, TextBox)("Xăng", txt_GiaXang),
                New KeyValuePair(Of String, TextBox)("Dầu diesel", txt_GiaDau),
                New KeyValuePair(Of String, TextBox)("Điện", txt_GiaDien)}
            Controls.Add(New Label With {.Text = p.Key, .Left = 10, .Top = y + 3, .Width = 100})
            p.Value.SetBounds(120, y, 160, 22)
            Controls.Add(p.Value)
            y += 30
        Next
        cmd_OK.SetBounds(200, y, 80, 26)
        Controls.Add(cmd_OK)
        AcceptButton = cmd_OK
    End Sub

    Private Sub cmd_OK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmd_OK.Click
        Dim g As New Zendaria.GiaOnLines.GiaTBNhienLieu
        g.GiaXang = BrameNix.Converts.ToDbl(txt_GiaXang.Text, 0)
        g.GiaDau = BrameNix.Converts.ToDbl(txt_GiaDau.Text, 0)
        g.GiaDien = BrameNix.Converts.ToDbl(txt_GiaDien.Text, 0)
        RaiseEvent ApGiaEvent(g)
        Close()
    End Sub
End Class

''' <summary>The same dialog under the name GridTinhGiaM's callers use.</summary>
Public Class frmZendariaGiaNL
    Inherits frmEtaGiaNL
End Class
