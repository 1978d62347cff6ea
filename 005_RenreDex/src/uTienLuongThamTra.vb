''' <summary>
''' Written for the build from its callers (GridTLThamTra.MyParent, frmThamTra): holds the review
''' sheet, which starts with its five header rows and blank rows to paste the quantities into.
''' </summary>
Friend Class uTienLuongThamTra
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents GridTL1 As New GridTLThamTra With {.Dock = DockStyle.Fill}

    Public Sub New()
        GridTL1.MyParent = Me
        Me.Controls.Add(GridTL1)
        For i As Integer = 0 To 104
            GridTL1.RowAdd()
        Next
    End Sub
End Class
