' Written for the build (the first commit has no uDuThau): the item editor's bid unit price page
' (AppMain.MyHMEditor.UDuThau1), in its plainest working form: the callers (the exports mExport_ChietTinh,
' the print prChietTinhDoc_Chuan) reach only its breakdown sheet GridChietTinh1.
Imports System.Windows.Forms

Public Class uDuThau
    Inherits UserControl

    Friend WithEvents GridChietTinh1 As GridChietTinh
    ''' <summary>Its sheet is built with it (Form1's export reads this late-bound, as it does the other pages').</summary>
    Public MeLoadOK As Boolean = True

    Public Sub New()
        GridChietTinh1 = New GridChietTinh With {.Dock = DockStyle.Fill}
        Controls.Add(GridChietTinh1)
    End Sub
End Class
