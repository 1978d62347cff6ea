''' <summary>
''' Written for the build from its callers (GridTLQT.mnu_TraLaiDGDMForm_Click): restore prices and
''' norms of the selected work, of its group or of the work before it.
''' </summary>
Friend Class frmTraLaiDGDM
    Inherits System.Windows.Forms.Form

    Friend WithEvents opt_TraLaiCV As New RadioButton With {.Text = "Công tác đang chọn", .AutoSize = True, .Checked = True}
    Friend WithEvents opt_TraLaiNhom As New RadioButton With {.Text = "Các công tác trong nhóm", .AutoSize = True}
    Friend WithEvents opt_TraLaiCT As New RadioButton With {.Text = "Theo công tác phía trên", .AutoSize = True}

    Public Sub New()
        Me.Text = "Trả lại đơn giá, định mức"
        mDialogLayout.Build(Me, opt_TraLaiCV, opt_TraLaiNhom, opt_TraLaiCT)
    End Sub
End Class
