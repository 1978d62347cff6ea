''' <summary>
''' Written for the build from its callers (ToolBar.mToolBar.GridTL_mnu_ChuyenDoiPC_Click, GridTL.5):
''' the mortar grade to convert the works to, for the selection or for every work of the sheet.
''' </summary>
Friend Class frmChuyenDoiPC
    Inherits System.Windows.Forms.Form

    Friend WithEvents opt_PC30 As New RadioButton With {.Text = "Dùng vữa PC30", .AutoSize = True, .Checked = True}
    Friend WithEvents opt_PC40 As New RadioButton With {.Text = "Dùng vữa PC40", .AutoSize = True}
    Friend WithEvents chk_AllCV As New CheckBox With {.Text = "Chuyển tất cả các công tác", .AutoSize = True}

    Public Sub New()
        Me.Text = "Đổi PC vữa"
        mDialogLayout.Build(Me, opt_PC30, opt_PC40, chk_AllCV)
    End Sub

    Friend ReadOnly Property ToPC As BrameNix.mEnums.PCVuaEnum
        Get
            Return If(opt_PC40.Checked, BrameNix.mEnums.PCVuaEnum.PC40, BrameNix.mEnums.PCVuaEnum.PC30)
        End Get
    End Property

    Friend ReadOnly Property DoiPCVuaAllCV As Boolean
        Get
            Return chk_AllCV.Checked
        End Get
    End Property
End Class
