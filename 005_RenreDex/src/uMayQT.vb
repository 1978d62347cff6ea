' Written for the build (the first commit has no uMayQT): the machines screen of an item, in its plainest working
' form. Its tabs hold the machine price sheet (GridGiaM1), the machines summary (GridTHM1), the machine price
' supplement sheet (GridBGCM1) and the machine price calculation sheet (GridTinhGiaM1). The sheets call back
' FillData(tab) and InitShowTabs, and read CanTaoLai_GridGiaM.
Imports System.Windows.Forms

Public Class uMayQT
    Inherits UserControl

    Friend WithEvents InvTabControl1 As New InvTabControl With {.Dock = DockStyle.Fill, .Alignment = TabAlignment.Bottom}
    Friend WithEvents GridGiaM1 As GridGiaMQT
    Friend WithEvents GridTHM1 As GridTHMQT
    Friend WithEvents GridBGCM1 As GridBGCMQT
    Friend WithEvents GridTinhGiaM1 As GridTinhGiaMQT
    Friend Tab_GiaM As New TabPage("Giá ca máy") With {.Name = "Tab_GiaM"}
    Friend Tab_THM As New TabPage("Tổng hợp máy") With {.Name = "Tab_THM"}
    Friend Tab_BGCM As New TabPage("Bù giá ca máy") With {.Name = "Tab_BGCM"}
    Friend Tab_BangTinhGiaM As New TabPage("Bảng tính giá ca máy") With {.Name = "Tab_BangTinhGiaM"}

    ''' <summary>True when the machine price sheet must be filled again from the item before it is shown.</summary>
    Public CanTaoLai_GridGiaM As Boolean = True
    Public MeLoadOK As Boolean

    Public Sub New()
        GridGiaM1 = New GridGiaMQT With {.Dock = DockStyle.Fill, .MyParent = Me}
        GridTHM1 = New GridTHMQT With {.Dock = DockStyle.Fill, .MyParent = Me}
        GridBGCM1 = New GridBGCMQT With {.Dock = DockStyle.Fill, .MyParent = Me}
        GridTinhGiaM1 = New GridTinhGiaMQT With {.Dock = DockStyle.Fill, .MyParent = Me}
        Tab_GiaM.Controls.Add(GridGiaM1)
        Tab_THM.Controls.Add(GridTHM1)
        Tab_BGCM.Controls.Add(GridBGCM1)
        Tab_BangTinhGiaM.Controls.Add(GridTinhGiaM1)
        InvTabControl1.TabPages.AddRange(New TabPage() {Tab_GiaM, Tab_THM, Tab_BGCM, Tab_BangTinhGiaM})
        Controls.Add(InvTabControl1)
        MeLoadOK = True
    End Sub

    ''' <summary>Fills the sheet of the tab named TabName (Tab_GiaM, Tab_THM, Tab_BGCM, Tab_BangTinhGiaM) from the item.</summary>
    Friend Sub FillData(ByVal TabName As String)
        Select Case TabName
            Case "Tab_GiaM" : GridGiaM1.FillData() : GridGiaM1.Draw()
            Case "Tab_THM" : GridTHM1.FillData() : GridTHM1.Draw()
            Case "Tab_BGCM" : GridBGCM1.FillData() : GridBGCM1.Draw()
            Case "Tab_BangTinhGiaM" : GridTinhGiaM1.FillData() : GridTinhGiaM1.Draw()
        End Select
    End Sub

    ''' <summary>Shows the supplement and calculation tabs only where the item's machine price method uses them.</summary>
    Friend Sub InitShowTabs()
        If AppMain.MyGD Is Nothing Then Exit Sub
        Dim m As BrameNix.mEnums.CachTinhGiaMayEnum = AppMain.MyGD.May_CachTinhGiaMay
        ShowTab(Tab_BGCM, m = BrameNix.mEnums.CachTinhGiaMayEnum.TinhTheoBuGia OrElse m = BrameNix.mEnums.CachTinhGiaMayEnum.NhanHeSoVaBuGia)
        ShowTab(Tab_BangTinhGiaM, m = BrameNix.mEnums.CachTinhGiaMayEnum.TinhTrucTiepTuNguyenGia)
    End Sub

    Private Sub ShowTab(ByVal tp As TabPage, ByVal Show As Boolean)
        If Show AndAlso Not InvTabControl1.TabPages.Contains(tp) Then
            InvTabControl1.TabPages.Add(tp)
        ElseIf Not Show AndAlso InvTabControl1.TabPages.Contains(tp) Then
            InvTabControl1.TabPages.Remove(tp)
        End If
    End Sub

    ''' <summary>The screen, once shown, fills the sheet of its tab on screen as a change of tab does.</summary>
    Private Sub uMayQT_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        If Visible Then InvTabControl1_SelectedIndexChanged(sender, e)
    End Sub

    Private Sub InvTabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles InvTabControl1.SelectedIndexChanged
        If InvTabControl1.SelectedTab IsNot Nothing Then FillData(InvTabControl1.SelectedTab.Name)
    End Sub
End Class
