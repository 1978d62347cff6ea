''' <summary>
''' Written for the build from its caller (cTLData._PhanTichVua_All): which mortars to show or hide the components
''' of: masonry and plaster mortars, concretes, or every one (neither option).
''' </summary>
Friend Class frmVua_BeTong_Or_XayTrat_Select
    Inherits System.Windows.Forms.Form

    Friend WithEvents opt_VuaXayTrat As New RadioButton With {.Text = "Vữa xây, trát", .AutoSize = True}
    Friend WithEvents opt_VuaBeTong As New RadioButton With {.Text = "Vữa bê tông", .AutoSize = True}
    Friend WithEvents opt_TatCa As New RadioButton With {.Text = "Tất cả các loại vữa", .AutoSize = True, .Checked = True}

    Public Sub New()
        Me.Text = "Chọn loại vữa"
        mDialogLayout.Build(Me, opt_VuaXayTrat, opt_VuaBeTong, opt_TatCa)
    End Sub
End Class
