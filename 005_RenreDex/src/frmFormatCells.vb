''' <summary>
''' Written for the build from its callers (GridTLQT.ShowForm_FormatCells, mnu_FormatCells_Click):
''' shows the font of the selected cells.
''' </summary>
Friend Class frmFormatCells
    Inherits System.Windows.Forms.Form

    Friend WithEvents txt_FontName As New TextBox With {.Width = 220, .ReadOnly = True}
    Friend WithEvents txt_FontSize As New TextBox With {.Width = 60, .ReadOnly = True}
    Friend WithEvents txt_FontStyle As New TextBox With {.Width = 220, .ReadOnly = True}

    Public Sub New()
        Me.Text = "Định dạng ô"
        mDialogLayout.Build(Me, txt_FontName, txt_FontSize, txt_FontStyle)
    End Sub
End Class
