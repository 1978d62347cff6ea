' Written for the build (the first commit has no uNhanCongQT): the labour screen of an item, in its plainest
' working form. Tab_Main holds the labour price sheet (GridGiaNC1), the labour summary (GridTHNC1) and the labour
' price calculation sheet (GridTinhGiaNC1, with the base wage by region); GridTinhGiaNC2 is 004's labour price
' grid, shown in the same tab when the item prices labour by coefficients.
Imports System.Windows.Forms

Public Class uNhanCongQT
    Inherits UserControl

    Friend WithEvents Tab_Main As New TabControl With {.Dock = DockStyle.Fill, .Alignment = TabAlignment.Bottom}
    Friend WithEvents GridGiaNC1 As GridGiaNCQT
    Public WithEvents GridTHNC1 As GridTHNC
    Friend WithEvents GridTinhGiaNC1 As GridTinhGiaNCQT
    Friend WithEvents GridTinhGiaNC2 As Telraren.TinhGiaNC.GridTinhGiaNC
    Friend Tab_GiaNC As New TabPage("Giá nhân công") With {.Name = "Tab_GiaNC"}
    Friend Tab_THNC As New TabPage("Tổng hợp nhân công") With {.Name = "Tab_THNC"}
    Friend Tab_BangTinhGiaNC As New TabPage("Bảng tính giá NC") With {.Name = "Tab_BangTinhGiaNC"}

    ''' <summary>True when the labour price sheet must be filled again from the item before it is shown.</summary>
    Friend CanTaoLai_GridGiaNC As Boolean = True
    Public MeLoadOK As Boolean

    Public Sub New()
        GridGiaNC1 = New GridGiaNCQT With {.Dock = DockStyle.Fill, .MyParent = Me}
        GridTHNC1 = New GridTHNC With {.Dock = DockStyle.Fill}
        GridTinhGiaNC1 = New GridTinhGiaNCQT With {.Dock = DockStyle.Fill, .MyParent = Me}
        GridTinhGiaNC2 = New Telraren.TinhGiaNC.GridTinhGiaNC With {.Dock = DockStyle.Fill, .Visible = False}
        Tab_GiaNC.Controls.Add(GridGiaNC1)
        Tab_THNC.Controls.Add(GridTHNC1)
        Tab_BangTinhGiaNC.Controls.Add(GridTinhGiaNC1)
        Tab_BangTinhGiaNC.Controls.Add(GridTinhGiaNC2)
        Tab_Main.TabPages.AddRange(New TabPage() {Tab_GiaNC, Tab_THNC, Tab_BangTinhGiaNC})
        Controls.Add(Tab_Main)
        MeLoadOK = True
    End Sub

    ''' <summary>Fills the labour price calculation sheet from the item and draws it.</summary>
    Friend Sub GridTinhGiaNC_FillData()
        GridTinhGiaNC1.FillAndDraw()
    End Sub

    ''' <summary>Fills the sheet of the tab named TabName from the item.</summary>
    Friend Sub FillData(ByVal TabName As String)
        Select Case TabName
            Case "Tab_GiaNC" : GridGiaNC1.FillData() : GridGiaNC1.Draw()
            Case "Tab_THNC" : GridTHNC1.Refresh()
            Case "Tab_BangTinhGiaNC" : GridTinhGiaNC_FillData()
        End Select
    End Sub

    ''' <summary>The screen, once shown, fills the sheet of its tab on screen as a change of tab does.</summary>
    Private Sub uNhanCongQT_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        If Visible Then Tab_Main_SelectedIndexChanged(sender, e)
    End Sub

    Private Sub Tab_Main_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Tab_Main.SelectedIndexChanged
        If Tab_Main.SelectedTab IsNot Nothing Then FillData(Tab_Main.SelectedTab.Name)
    End Sub
End Class
