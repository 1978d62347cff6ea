''' <summary>
''' Written for the build from its callers (GridTLQT.mnu_Font_Click). A blank name, size 0 or an
''' indeterminate box means "keep each cell's value".
''' </summary>
Friend Class frmFormatFont
    Inherits System.Windows.Forms.Form

    Friend WithEvents cbo_FontName As New ComboBox With {.Width = 220}
    Friend WithEvents txt_FontSize As New TextBox With {.Width = 60}
    Friend WithEvents chk_FontBold As New CheckBox With {.Text = "Đậm", .AutoSize = True, .ThreeState = True}
    Friend WithEvents chk_FontItalic As New CheckBox With {.Text = "Nghiêng", .AutoSize = True, .ThreeState = True}
    Friend WithEvents chk_FontUnderline As New CheckBox With {.Text = "Gạch chân", .AutoSize = True, .ThreeState = True}
    Friend WithEvents chk_FontStrikeout As New CheckBox With {.Text = "Gạch ngang", .AutoSize = True, .ThreeState = True}

    Public Sub New()
        Me.Text = "Phông chữ"
        ' Lists every installed family, but the box stays editable, so a typed name that is not in
        ' the list comes back as typed.
        For Each ff As FontFamily In FontFamily.Families
            cbo_FontName.Items.Add(ff.Name)
        Next
        mDialogLayout.Build(Me, cbo_FontName, txt_FontSize, chk_FontBold, chk_FontItalic, chk_FontUnderline, chk_FontStrikeout)
    End Sub

    Friend Property FontName As String
        Get
            ' Trimmed on read, so a name made only of spaces reads as blank, which means keep each
            ' cell's font.
            Return cbo_FontName.Text.Trim
        End Get
        Set(value As String)
            cbo_FontName.Text = value
        End Set
    End Property

    Friend Property FontSize As Single
        Get
            ' Blank or unreadable text falls back to 0 through ToDbl's default, which is the keep
            ' size; for example, "11" gives 11.
            Return CSng(BrameNix.Converts.ToDbl(txt_FontSize.Text, 0))
        End Get
        Set(value As Single)
            ' A size of zero or less is written as an empty box, so a keep size reads back as 0
            ' after a set followed by a get.
            txt_FontSize.Text = If(value > 0, value.ToString, "")
        End Set
    End Property
End Class
