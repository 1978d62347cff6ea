''' <summary>
''' Written for the build from its callers (GridTLQT.mnu_TraLaiDGDMAll_Click): restore names, units,
''' prices and norms of every work from the unit-price book.
''' </summary>
Friend Class frmTraLaiDGDMAll
    Inherits System.Windows.Forms.Form

    Friend WithEvents chk_TraLaiTenCV As New CheckBox With {.Text = "Trả lại tên công việc", .AutoSize = True}
    Friend WithEvents chk_TraLaiDVTinh As New CheckBox With {.Text = "Trả lại đơn vị tính", .AutoSize = True, .Checked = True}
    Friend WithEvents chk_TraLaiDG As New CheckBox With {.Text = "Trả lại đơn giá", .AutoSize = True, .Checked = True}
    Friend WithEvents chk_TraLaiDM As New CheckBox With {.Text = "Trả lại định mức", .AutoSize = True, .Checked = True}
    Friend WithEvents chk_GiuLaiGiaTB As New CheckBox With {.Text = "Giữ lại giá trung bình", .AutoSize = True, .Checked = True}

    Public Sub New()
        Me.Text = "Trả lại đơn giá, định mức"
        mDialogLayout.Build(Me, chk_TraLaiTenCV, chk_TraLaiDVTinh, chk_TraLaiDG, chk_TraLaiDM, chk_GiuLaiGiaTB)
    End Sub
End Class
