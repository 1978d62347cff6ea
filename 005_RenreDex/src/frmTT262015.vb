' Written for the build (the first commit has no frmTT262015): the labour prices by grade that the labour price
' sheet takes over ("TT 26/2015" link), in its plainest working form: a table of labour code and price that the user
' fills; on OK GiaNCs holds code -> price of every filled row.
Imports System.Windows.Forms

Public Class frmTT262015
    Inherits Form

    Friend GiaNCs As Hashtable
    Private dgv As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = True}
    Private WithEvents cmd_OK As New Button With {.Text = "Áp giá", .Dock = DockStyle.Bottom}

    Public Sub New()
        Text = "Giá nhân công theo TT 26/2015"
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Drawing.Size(420, 360)
        dgv.Columns.Add("MSVT", "Mã nhân công")
        dgv.Columns.Add("Gia", "Giá")
        Controls.Add(dgv)
        Controls.Add(cmd_OK)
    End Sub

    Private Sub cmd_OK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmd_OK.Click
        GiaNCs = New Hashtable
        For Each r As DataGridViewRow In dgv.Rows
            Dim ma As String = Convert.ToString(r.Cells(0).Value).Trim.ToUpper
            Dim gia As Double = BrameNix.Converts.ToDbl(r.Cells(1).Value, 0)
            If ma <> "" AndAlso gia > 0 AndAlso Not GiaNCs.ContainsKey(ma) Then GiaNCs.Add(ma, gia)
        Next
        DialogResult = DialogResult.OK
        Close()
    End Sub
End Class
