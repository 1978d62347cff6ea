''' <summary>
''' Written for the build from its callers (GridTLQT.TinhLaiDGCT): recompute the chosen unit-price
''' kinds from average or site prices, for the whole sheet or the selection.
''' </summary>
Friend Class frmTinhLaiDG
    Inherits System.Windows.Forms.Form

    Friend WithEvents chk_DGVL As New CheckBox With {.Text = "Đơn giá vật liệu", .AutoSize = True, .Checked = True}
    Friend WithEvents chk_DGVLp As New CheckBox With {.Text = "Đơn giá vật liệu phụ", .AutoSize = True, .Checked = True}
    Friend WithEvents chk_DGNC As New CheckBox With {.Text = "Đơn giá nhân công", .AutoSize = True, .Checked = True}
    Friend WithEvents chk_DGM As New CheckBox With {.Text = "Đơn giá máy", .AutoSize = True, .Checked = True}
    Friend WithEvents opt_GiaTT As New RadioButton With {.Text = "Theo giá thông báo", .AutoSize = True, .Checked = True}
    Friend WithEvents opt_GiaTB As New RadioButton With {.Text = "Theo giá trung bình", .AutoSize = True}
    Friend WithEvents opt_GiaHT As New RadioButton With {.Text = "Theo giá hiện trường", .AutoSize = True}
    Friend WithEvents chk_TinhLaiAll As New CheckBox With {.Text = "Tính lại cho toàn bộ công tác", .AutoSize = True, .Checked = True}

    Public Sub New()
        Me.Text = "Tính lại đơn giá"
        Dim pGia As New FlowLayoutPanel With {.FlowDirection = FlowDirection.TopDown, .AutoSize = True}
        pGia.Controls.AddRange(New Control() {opt_GiaTT, opt_GiaTB, opt_GiaHT})
        mDialogLayout.Build(Me, chk_DGVL, chk_DGVLp, chk_DGNC, chk_DGM, pGia, chk_TinhLaiAll)
    End Sub

    ''' <summary>True: the whole sheet; False: the selected range only.</summary>
    Friend ReadOnly Property isTinhLaiDGAll As Boolean
        Get
            Return chk_TinhLaiAll.Checked
        End Get
    End Property
End Class
