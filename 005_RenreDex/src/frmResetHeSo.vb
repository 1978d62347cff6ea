''' <summary>
''' Written for the build from its callers (GridTLQT.mnu_ResetHeSo_Click): which adjustment factors
''' go back to 1.
''' </summary>
Friend Class frmResetHeSo
    Inherits System.Windows.Forms.Form

    Friend WithEvents chk_HSVL As New CheckBox With {.Text = "Hệ số vật liệu", .AutoSize = True, .Checked = True}
    Friend WithEvents chk_HSNC As New CheckBox With {.Text = "Hệ số nhân công", .AutoSize = True, .Checked = True}
    Friend WithEvents chk_HSM As New CheckBox With {.Text = "Hệ số máy", .AutoSize = True, .Checked = True}

    Public Sub New()
        Me.Text = "Đặt lại hệ số điều chỉnh"
        mDialogLayout.Build(Me, chk_HSVL, chk_HSNC, chk_HSM)
    End Sub
End Class
