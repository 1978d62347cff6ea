''' <summary>
''' Written for the build from its callers (GridTLQT.mnu_Comment_Click, GridGiaVLQT): edit a cell
''' comment.
''' </summary>
Friend Class frmComment
    Inherits System.Windows.Forms.Form

    Friend WithEvents TextBox1 As New TextBox With {.Multiline = True, .Width = 360, .Height = 160, .ScrollBars = ScrollBars.Vertical}

    Public Sub New()
        Me.Text = "Ghi chú"
        mDialogLayout.Build(Me, TextBox1)
    End Sub
End Class
