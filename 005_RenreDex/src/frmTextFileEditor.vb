''' <summary>
''' Written for the build from its callers (the manual-transport sheets' "edit rate table" button): edits a
''' rate table text file (fileName) in place; OK saves it, Cancel leaves it.
''' </summary>
Friend Class frmTextFileEditor
    Inherits Form

    Friend fileName As String = ""
    Private WithEvents txt As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Dock = DockStyle.Fill, .AcceptsTab = True}
    Private WithEvents cmd_OK As New Button With {.Text = "Lưu", .Dock = DockStyle.Right}
    Private WithEvents cmd_Cancel As New Button With {.Text = "Đóng", .Dock = DockStyle.Right, .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Dim pn As New Panel With {.Dock = DockStyle.Bottom, .Height = 30}
        pn.Controls.Add(cmd_OK)
        pn.Controls.Add(cmd_Cancel)
        Me.Controls.Add(txt)
        Me.Controls.Add(pn)
        Me.Size = New Size(800, 560)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.CancelButton = cmd_Cancel
    End Sub

    Private Sub frmTextFileEditor_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Me.Text = IO.Path.GetFileName(fileName)
        If IO.File.Exists(fileName) Then txt.Text = IO.File.ReadAllText(fileName, System.Text.Encoding.UTF8)
    End Sub

    Private Sub cmd_OK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmd_OK.Click
        Try
            IO.File.WriteAllText(fileName, txt.Text, System.Text.Encoding.UTF8)
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "frmTextFileEditor.Save")
        End Try
    End Sub
End Class
