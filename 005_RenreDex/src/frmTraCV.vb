''' <summary>
''' Written for the build from its callers (GridTLQT.ShowfrmTraCV, GridTL.ShowfrmTraCV): the work
''' search as a dialog. OK leaves the picked works in CheckedData.
''' </summary>
Friend Class frmTraCV
    Inherits System.Windows.Forms.Form

    Friend WithEvents txt_Focus As New TextBox With {.Dock = DockStyle.Top}
    Friend WithEvents UTraCV1 As New uTraCV With {.Dock = DockStyle.Fill}
    Friend WithEvents TimerStartUp As New Timer With {.Interval = 50}
    Friend CheckedData As List(Of ElriNia.CongViec)

    Public Sub New()
        Me.Text = "Tra công việc"
        Me.Size = New Size(760, 360)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ShowInTaskbar = False
        Me.KeyPreview = True
        Me.Controls.Add(UTraCV1)
        Me.Controls.Add(txt_Focus)
        UTraCV1.txt_Focus = txt_Focus
    End Sub

    Private Sub TimerStartUp_Tick(sender As Object, e As EventArgs) Handles TimerStartUp.Tick
        ' Switches itself off first, so focus is moved only once per run.
        TimerStartUp.Enabled = False
        txt_Focus.Focus()
        ' Puts the caret after any existing text, so typing extends the search rather than
        ' replacing it.
        txt_Focus.SelectionStart = txt_Focus.Text.Length
    End Sub

    Private Sub txt_Focus_TextChanged(sender As Object, e As EventArgs) Handles txt_Focus.TextChanged
        ' Every change of the text re-filters the list, one keystroke at a time.
        UTraCV1.Filter = txt_Focus.Text
    End Sub

    Private Sub UTraCV1_CVSelected(Arr As List(Of ElriNia.CongViec)) Handles UTraCV1.CVSelected
        ' Keeps the list the control raised; setting DialogResult then ends a modal ShowDialog.
        CheckedData = Arr
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub frmTraCV_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Works even while a child control has focus, because KeyPreview is on.
        If e.KeyCode = Keys.Escape Then Me.DialogResult = DialogResult.Cancel
    End Sub
End Class
