''' <summary>
''' The IsAuto property reads and sets the opt_Auto option directly. Next returns DialogResult OK
''' and Cancel returns Cancel, so the caller reads IsAuto after an OK result.
''' </summary>
Friend Class frmImportTienLuongType

    Public Property IsAuto As Boolean
        Set(value As Boolean)
            opt_Auto.Checked = value
        End Set
        Get
            Return opt_Auto.Checked
        End Get
    End Property

    Private Sub cmd_Cancel_Click(sender As Object, e As EventArgs) Handles cmd_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub cmd_Next_Click(sender As Object, e As EventArgs) Handles cmd_Next.Click
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
