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
    Friend WithEvents es_CuocTC As New SoltaVex With {.Dock = DockStyle.Fill}
    ''' <summary>The item's road freight sheet by decision 588 (read by the exports only, not shown).</summary>
    Friend UcCuocOtoNew_5881 As New ucCuocOtoNew
    Public MeLoadOK As Boolean

    ''' <summary>Freight totals by material key, and the column letter of each freight sheet's total, which the item's
    ''' freight sheets hand on when the material price tab is shown (NhanCuocVC).</summary>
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

    ''' <summary>Each freight tab opens the item's sheet when first shown for the item: road and manual transport by the
    ''' method it was kept with (its Infos' SheetType), river transport in its one sheet; each holds the item's kept rows.</summary>
    Private Sub Tab_Main_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Tab_Main.SelectedIndexChanged
        If Tab_Main.SelectedTab Is Nothing Then Exit Sub
        Select Case Tab_Main.SelectedTab.Name
            Case "GiaVL" : NhanCuocVC() : GridGiaVL1.FillData() : GridGiaVL1.Draw()
            Case "THVL" : GridTHVL1.FillData(GridTHVL1.TachVLChinhPhu) : GridTHVL1.Draw()
            Case Else : MoSheetCuoc(Tab_Main.SelectedTab.Name, False)
        End Select
    End Sub

    ''' <summary>Opens the item's sheet on the freight tab named tab when none is open (with KeptOnly, only one the item keeps:
    ''' its rows, or its Infos alone for a workbook method's sheet, whose lines are the workbook's).</summary>
    Private Sub MoSheetCuoc(ByVal tab As String, ByVal KeptOnly As Boolean)
        Dim es As SoltaVex, GridData As MiraLio.EtaData.StringHash, NewSheet As Func(Of String, MiraLio.Interfaces.iSoltaVex)
        Select Case tab
            Case "CuocOto" : es = es_CuocOto : GridData = AppMain.CurentHM.GridData_CuocOto(False) : NewSheet = AddressOf CuocOto.mCuocOto.NewSheet
            Case "CuocSong" : es = es_CuocSong : GridData = AppMain.CurentHM.GridData_CuocSong(False) : NewSheet = Function(t) New CuocSong.cCuocSong
            Case "CuocBo" : es = es_CuocTC : GridData = AppMain.CurentHM.GridData_CuocTC(False) : NewSheet = AddressOf CuocTC.mCuocTC.NewSheet
            Case Else : Exit Sub
        End Select
        If es.Sheet Is Nothing AndAlso (Not KeptOnly OrElse GridData.Item("Data", "", True) & GridData.Item("Infos", "", True) <> "") Then es.Sheet = KeptSheet(GridData, NewSheet)
    End Sub

    ''' <summary>
    ''' The freight sheets hand the item's freight on to the material price sheet: the sheets the item keeps are opened
    ''' (each fill works its sheet out into the item's prices VL_CuocOto, VL_CuocSong, VL_CuocTC, "price&lt;&gt;row"), and
    ''' each material's freight goes on as amount &amp; sp_iDataRow &amp; row, with its sheet's total column (CotTongCuoc).
    ''' </summary>
    Friend Sub NhanCuocVC()
        For Each tab As String In {"CuocOto", "CuocSong", "CuocBo"}
            MoSheetCuoc(tab, True)
        Next
        CuocOtoValues = CuocValues(AppMain.CurentHM.VL_CuocOto, es_CuocOto, CotTongCuocOto)
        CuocSongValues = CuocValues(AppMain.CurentHM.VL_CuocSong, es_CuocSong, CotTongCuocSong)
        CuocTCValues = CuocValues(AppMain.CurentHM.VL_CuocTC, es_CuocTC, CotTongCuocTC)
    End Sub

    Private Function CuocValues(ByVal Gias As Hashtable, ByVal es As SoltaVex, ByRef CotTong As String) As Hashtable
        CotTong = If(es.Infos Is Nothing, "", es.Infos.Item("CotTongCuoc", "", True))
        Dim r As New Hashtable
        For Each k As Object In Gias.Keys
            r(k) = Replace(CStr(Gias(k)), "<>", BrameNix.ConstDefinition.sp_iDataRow)
        Next
        Return r
    End Function

    ''' <summary>The screen, once shown, fills the sheet of its tab on screen as a change of tab does.</summary>
    Private Sub uVatLieuQT_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        If Visible Then Tab_Main_SelectedIndexChanged(sender, e)
    End Sub

    ''' <summary>The editor shows another item: the freight sheets go, and each tab opens that item's sheet when shown.</summary>
    Friend Sub ClearCuocSheets()
        es_CuocOto.Sheet = Nothing : es_CuocSong.Sheet = Nothing : es_CuocTC.Sheet = Nothing
    End Sub

    ''' <summary>The sheet of an item's kept freight (GridData): the one of the sheet type its Infos name ("" if none), given
    ''' the kept Infos and rows before its first fill, which keeps the lines the user typed.</summary>
    Private Function KeptSheet(ByVal GridData As MiraLio.EtaData.StringHash, ByVal NewSheet As Func(Of String, MiraLio.Interfaces.iSoltaVex)) As MiraLio.Interfaces.iSoltaVex
        Dim Infos As String = GridData.Item("Infos", "", True)
        If Infos <> "" Then Infos = FenveVia.Compression.CompressFuns.DeCompressString(Infos, "")
        Dim s As MiraLio.Interfaces.iSoltaVex = NewSheet(New MiraLio.EtaData.StringHash(Infos).Item("SheetType", "", True))
        If Infos <> "" Then s.Infos = New MiraLio.EtaData.StringHash(Infos)
        Dim Data As String = GridData.Item("Data", "", True)
        If Data <> "" Then s.Data = RenreDex.EtaMDB.MDBFunctions.Str2DataTable(FenveVia.Compression.CompressFuns.DeCompressString(Data, ""))
        Return s
    End Function

    ''' <summary>A method chosen on the road freight sheet's toolbar (cb_CachTinhCuocOto) opens that method's sheet.</summary>
    Private Sub es_CuocOto_ToolBar_Item_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles es_CuocOto.ToolBar_Item_SelectedIndexChanged
        Dim cb As ComboBox = TryCast(sender, ComboBox)
        If cb IsNot Nothing AndAlso cb.Name = "cb_CachTinhCuocOto" Then es_CuocOto.Sheet = CuocOto.mCuocOto.NewSheet(cb.Text)
    End Sub

    ''' <summary>A method chosen on the manual transport sheet's toolbar (cb_CachTinhCuocTC) opens that method's sheet.</summary>
    Private Sub es_CuocTC_ToolBar_Item_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles es_CuocTC.ToolBar_Item_SelectedIndexChanged
        Dim cb As ComboBox = TryCast(sender, ComboBox)
        If cb IsNot Nothing AndAlso cb.Name = "cb_CachTinhCuocTC" Then es_CuocTC.Sheet = CuocTC.mCuocTC.NewSheet(cb.Text)
    End Sub

    ''' <summary>Called by the material price sheet when the price method changes: the sheets are shown again.</summary>
    Friend Sub InitShowTabs()
        Tab_Main.Refresh()
    End Sub
End Class
