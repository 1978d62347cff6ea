' Written for the build (the first commit has no uVatLieuQT): the materials screen of an item, in its plainest
' working form. Its tabs hold the material price sheet (GridGiaVL1), the materials summary (GridTHVL1) and the
' freight sheets (es_CuocOto road, es_CuocSong river, es_CuocTC manual). The material price sheet reads the freight
' totals by material code (CuocOtoValues ...) and the freight sheets' total columns (CotTongCuoc...) from here.
Imports System.Windows.Forms

Public Class uVatLieuQT
    Inherits UserControl

    Friend WithEvents Tab_Main As New TabControl With {.Dock = DockStyle.Fill, .Alignment = TabAlignment.Bottom}
    Friend WithEvents GridGiaVL1 As GridGiaVLQT
    Friend WithEvents GridTHVL1 As GridTHVLQT
    Friend WithEvents es_CuocOto As New SoltaVex With {.Dock = DockStyle.Fill}
    Friend es_CuocSong As New SoltaVex With {.Dock = DockStyle.Fill}
    Friend es_CuocTC As New SoltaVex With {.Dock = DockStyle.Fill}
    ''' <summary>The item's road freight sheet by decision 588 (read by the exports only, not shown).</summary>
    Friend UcCuocOtoNew_5881 As New ucCuocOtoNew
    Public MeLoadOK As Boolean

    ''' <summary>Freight totals by material code, and the column letter of each freight sheet's total: empty until a
    ''' freight sheet hands them on.</summary>
    Friend CuocOtoValues As Hashtable, CuocSongValues As Hashtable, CuocTCValues As Hashtable
    Friend CotTongCuocOto As String = "", CotTongCuocSong As String = "", CotTongCuocTC As String = "", CotTongCuocOto588 As String = ""

    Public Sub New()
        GridGiaVL1 = New GridGiaVLQT With {.Dock = DockStyle.Fill, .MyParent = Me}
        GridTHVL1 = New GridTHVLQT With {.Dock = DockStyle.Fill}
        AddTab("GiaVL", "Giá vật liệu", GridGiaVL1)
        AddTab("THVL", "Tổng hợp vật liệu", GridTHVL1)
        AddTab("CuocOto", "Cước ô tô", es_CuocOto)
        AddTab("CuocSong", "Cước sông", es_CuocSong)
        AddTab("CuocBo", "Cước TC", es_CuocTC)
        Controls.Add(Tab_Main)
        MeLoadOK = True
    End Sub

    Private Sub AddTab(ByVal Name As String, ByVal Text As String, ByVal c As Control)
        Dim tp As New TabPage(Text) With {.Name = Name}
        tp.Controls.Add(c)
        Tab_Main.TabPages.Add(tp)
    End Sub

    ''' <summary>Brings the tab named tab (GiaVL, THVL, CuocOto, CuocSong, CuocBo) to the front.</summary>
    Friend Sub SelectedTabChanged(ByVal tab As String)
        If Tab_Main.TabPages.ContainsKey(tab) Then Tab_Main.SelectedTab = Tab_Main.TabPages(tab)
    End Sub

    ''' <summary>The road freight tab opens the item's sheet by the method it was kept with (its Infos' SheetType).</summary>
    Private Sub Tab_Main_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Tab_Main.SelectedIndexChanged
        If Tab_Main.SelectedTab Is Nothing OrElse Tab_Main.SelectedTab.Name <> "CuocOto" OrElse es_CuocOto.Sheet IsNot Nothing Then Exit Sub
        Dim Infos As String = AppMain.CurentHM.GridData_CuocOto(False).Item("Infos", "", True)
        If Infos <> "" Then Infos = FenveVia.Compression.CompressFuns.DeCompressString(Infos, "")
        es_CuocOto.Sheet = CuocOto.mCuocOto.NewSheet(New MiraLio.EtaData.StringHash(Infos).Item("SheetType", "", True))
    End Sub

    ''' <summary>A method chosen on the road freight sheet's toolbar (cb_CachTinhCuocOto) opens that method's sheet.</summary>
    Private Sub es_CuocOto_ToolBar_Item_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles es_CuocOto.ToolBar_Item_SelectedIndexChanged
        Dim cb As ComboBox = TryCast(sender, ComboBox)
        If cb IsNot Nothing AndAlso cb.Name = "cb_CachTinhCuocOto" Then es_CuocOto.Sheet = CuocOto.mCuocOto.NewSheet(cb.Text)
    End Sub

    ''' <summary>Called by the material price sheet when the price method changes: the sheets are shown again.</summary>
    Friend Sub InitShowTabs()
        Tab_Main.Refresh()
    End Sub
End Class
