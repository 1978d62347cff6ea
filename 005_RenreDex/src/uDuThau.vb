' Written for the build (the first commit has no uDuThau): the item editor's bid unit price page
' (AppMain.MyHMEditor.UDuThau1), in its plainest working form: the callers (the exports mExport_ChietTinh,
' the print prChietTinhDoc_Chuan) reach its breakdown sheet GridChietTinh1; the sheets' go-to-cell its unit price
' summary GridDGTH1 (filled from the item's works when shown), on the tabs of InvTabControl1 (ChietTinh, DGDuThau).
Imports System.Windows.Forms

Public Class uDuThau
    Inherits UserControl

    Friend WithEvents InvTabControl1 As New InvTabControl With {.Dock = DockStyle.Fill, .Alignment = TabAlignment.Bottom}
    Friend WithEvents GridChietTinh1 As GridChietTinh
    Friend WithEvents GridDGTH1 As New GridDGTH With {.Dock = DockStyle.Fill}
    ''' <summary>Its sheet is built with it (Form1's export reads this, as it does the other pages').</summary>
    Public MeLoadOK As Boolean = True

    Public Sub New()
        GridChietTinh1 = New GridChietTinh With {.Dock = DockStyle.Fill}
        InvTabControl1.TabPages.Add("Tab_ChietTinh", "Chiết tính")
        InvTabControl1.TabPages.Add("Tab_DGDuThau", "Đơn giá dự thầu")
        InvTabControl1.TabPages(0).Controls.Add(GridChietTinh1)
        InvTabControl1.TabPages(1).Controls.Add(GridDGTH1)
        Controls.Add(InvTabControl1)
    End Sub
End Class
