''' <summary>
''' Dialog that asks how many rows to insert and whether to insert them above. RowCount and Above
''' hold that choice and change only on OK, so Cancel or Escape leaves their earlier values, which
''' start as 1 and True.
''' </summary>
Friend Class frmInsertRows

    Friend RowCount As Integer = 1
    Friend Above As Boolean = True

#Region "Form events"

    Private Sub cmd_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_OK.Click
        ' NumericUpDown.Value is a Decimal, and Convert.ToInt32 rounds it to the nearest integer.
        Me.RowCount = Convert.ToInt32(Me.nUD_RowCount.Value)
        Me.Above = Me.opt_Above.Checked
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmd_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Cancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub frmInsertRows_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.Escape Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

#End Region

End Class
