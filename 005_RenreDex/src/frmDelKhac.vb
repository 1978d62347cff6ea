' A two-button dialog whose buttons only set DialogResult, so the caller learns which one was
' pressed; OK does this inside error handling that shows the message and passes the exception on
' for reporting.
Imports BrameNix
Imports ZenriRen
Public Class frmDelKhac

    Private Sub frmTraVT_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Private Sub cmd_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Cancel.Click
        ' On a form opened with ShowDialog, setting DialogResult closes it and returns Cancel to
        ' the caller.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmd_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_OK.Click
        Try

            Me.DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As Exception
            MsgBox("Lỗi sảy ra '" & ex.Message & "'.", MsgBoxStyle.Exclamation)
            mEEr.Report(ex, "frmTraVT.cmd_Chon_Click", "", Nothing)
        End Try

    End Sub

End Class
