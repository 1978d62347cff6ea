Imports System.Windows.Forms
Imports Xunit

' The unit price bar of the main window (uToolBar): the province, then its book, through the bar's own boxes, with the
' book the program ships (Data\TinhTP\HaNoi\DonGia\HaNoi_2024.dge) put where the program's Data folder holds it.
Public Class ToolBarBookTests
  Implements IDisposable

  Private ReadOnly Province As String = BrameNix.ZentaLio.PathDataTinhTP() & "HaNoi"
  Private ReadOnly OldBooks As RenreDex.Zendaria.EtaData.cDonGiaCollection = RenreDex.DGCollection.DGCollect
  Private ReadOnly OldSoCVMax As Integer = FenveVia.mThongTinPB.SoCVMax, OldSoHM As Integer = FenveVia.mThongTinPB.SoHM
  Private ReadOnly Main As RenreDex.Form1
  Private Shared ReadOnly Shipped() As String = {IO.Path.Combine("MauTHKPHM", "Mac dinh.kphm"), "TongHopVT.xls"}

  ' The book is in place before the main window starts, as after the install; the start lists the province folders.
  Public Sub New()
    Dim dir As String = IO.Path.Combine(Province, "DonGia")
    IO.Directory.CreateDirectory(dir)
    Dim Data As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(ToolBarBookTests).Assembly.Location), "..", "Data")
    IO.File.Copy(IO.Path.Combine(Data, "TinhTP", "HaNoi", "DonGia", "HaNoi_2024.dge"), IO.Path.Combine(dir, "HaNoi_2024.dge"), True)
    ' The item's default cost summary template and the materials summary's workbook, where the install puts them.
    For Each f As String In Shipped
      IO.File.Copy(IO.Path.Combine(Data, f), BrameNix.ZentaLio.PathData() & f, True)
    Next
    RenreDex.DGCollection.DGCollect = New RenreDex.Zendaria.EtaData.cDonGiaCollection
    ' The limits of an edition with an item and works (the free edition has none), for this run only.
    FenveVia.mThongTinPB.SoCVMax = 200 : FenveVia.mThongTinPB.SoHM = 1
    AppMain.StartUpOK = False
    Main = RenreDex.My.MyProject.Forms.Form1
    BoxesShownBy(Sub()
                   Main.Show()
                   Dim t As Date = Now.AddSeconds(30)
                   Do Until AppMain.StartUpOK OrElse Now > t
                     Application.DoEvents()
                   Loop
                 End Sub)
    Assert.True(AppMain.StartUpOK)
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    RenreDex.My.MyProject.Forms.Form1 = Nothing
    AppMain.StartUpOK = False
    FenveVia.mThongTinPB.SoCVMax = OldSoCVMax : FenveVia.mThongTinPB.SoHM = OldSoHM
    RenreDex.DGCollection.DGCollect = OldBooks
    IO.Directory.Delete(Province, True)
    For Each f As String In Shipped
      IO.File.Delete(BrameNix.ZentaLio.PathData() & f)
    Next
  End Sub

  ''' <summary>The user picks the province and its book on the bar.</summary>
  Private Sub ChooseBook()
    With Main.UToolBar1
      .cb_TinhTP.SelectedItem = "HaNoi"
      Assert.Equal({"HaNoi_2024"}, .cb_DonGia.Items.Cast(Of Object).Select(Function(i) CStr(i.Name)))
      .cb_DonGia.SelectedIndex = 0
    End With
  End Sub

  <Fact>
  Public Sub TheChosenBookGivesATypedWorkCodeItsWorkAndPrices()
    ChooseBook()
    Dim tl = Main.UMainContents1.UHMEditor1.UTienLuong1.GridTL1
    Dim key = Sub(k As Keys) GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(tl.txt_Focus, {New KeyEventArgs(k)})
    ' The code typed into the code cell of the first work row (a key starts the edit), then Enter.
    Dim shown As String = BoxesShownBy(Sub()
                                         tl.GotoCell(5, 2)
                                         key(Keys.A)
                                         tl.txt_Focus.Text = "AF.11111"
                                         key(Keys.Enter)
                                       End Sub, True)
    Assert.Equal("", shown)
    Dim dr As DataRow = AppMain.MyGD.TLData(5)
    Assert.StartsWith("Bê tông lót móng", CStr(dr("TenCV")))
    Assert.Equal(646118.0, MiraLio.GetCellDouble(CStr(dr("DGVL")), 0))
    Assert.Equal(277228.0, MiraLio.GetCellDouble(CStr(dr("DGNC")), 0))
    Assert.Equal(50780.0, MiraLio.GetCellDouble(CStr(dr("DGM")), 0))
  End Sub

  <Fact>
  Public Sub ASavedProjectReopensWithItsBookChosen()
    ChooseBook()
    Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "toolbar_" & Now.Ticks & ".eta")
    AppMain.DA.FullName = file
    Main.mnu_Save.PerformClick()
    ' Another book state (none chosen, none loaded), then the project opened from the recent list.
    Main.UToolBar1.cb_TinhTP.SelectedIndex = -1
    RenreDex.DGCollection.DGCollect = New RenreDex.Zendaria.EtaData.cDonGiaCollection
    ToolBar.mToolBar.RecentProjects_Add(file)
    BoxesShownBy(Sub() Main.mnu_Recent1.PerformClick())
    Assert.Equal("HaNoi", Main.UToolBar1.cb_TinhTP.Text)
    Assert.Equal("HaNoi_2024", Main.UToolBar1.cb_DonGia.Text)
    Assert.True(AppMain.IsMSCVChuan("AE.22114"))
    IO.File.Delete(file)
  End Sub

  <Fact>
  Public Sub TheLabourCalculationTakesTheChosenBooksWagesWithoutAnError()
    ChooseBook()
    Dim ed = Main.UMainContents1.UHMEditor1
    ' The labour tab, then its wage calculation page, as the user opens them.
    Dim shown As String = BoxesShownBy(Sub()
                                         ed.TabControl_Content.SelectedIndex = 2
                                         ed.UNhanCong1.Tab_Main.SelectedIndex = 2
                                       End Sub, True)
    Assert.Equal("", shown)
    Assert.Equal(1210000.0, CDbl(ed.UNhanCong1.GridTinhGiaNC1.Data.Select("TongLuong='Lương tối thiểu chung:'")(0)("LuongNgayCong")))
  End Sub

  ' The item's other screens read the works typed on its quantities sheet as their tabs are chosen: the material prices
  ' list the work's materials, the cost summary (the default template a new item takes) works its lines out from the
  ' work's amounts, and the materials summary lists the materials.
  <Fact>
  Public Sub TheItemsScreensShowTheTypedWorkAsTheirTabsAreChosen()
    ChooseBook()
    Dim ed = Main.UMainContents1.UHMEditor1, tl = ed.UTienLuong1.GridTL1
    Dim key = Sub(k As Keys) GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(tl.txt_Focus, {New KeyEventArgs(k)})
    Dim shown As String = BoxesShownBy(Sub()
                                         ed.TabControl_Content.SelectedIndex = 1
                                         ed.TabControl_Content.SelectedIndex = 0
                                         For Each c As String() In {New String() {"2", "AF.11111"}, New String() {"12", "2"}}
                                           tl.GotoCell(5, CInt(c(0)))
                                           key(Keys.A)
                                           tl.txt_Focus.Text = c(1)
                                           key(Keys.Enter)
                                         Next
                                         For Each t As Integer In {1, 3, 5, 6}
                                           ed.TabControl_Content.SelectedIndex = t
                                         Next
                                       End Sub, True)
    Assert.Equal("", shown)
    Assert.Single(ed.UVatLieu1.GridGiaVL1.Data.Select("MSVT='V0002'"))
    ' 2 m3 of its norms at the book's prices: 1,292,235 materials, 554,456.04 labour, 101,560 machines; 6.5% overheads,
    ' 5.5% pre-tax income, 10% VAT.
    Dim Gxd As DataRow = ed.UTHKPHM1.GridTHKPHM1.Data.Select("KyHieu='Gxd'")(0)
    Assert.Equal(2407906.78, MiraLio.GetCellDouble(CStr(Gxd("ThanhTien")), 0), 2)
    ' The amount as the sheet draws it: whole units with the program's separators.
    Assert.Equal("2.407.907", mSheetDraw.CellText(Gxd, ed.UTHKPHM1.GridTHKPHM1.ColIndex_ThanhTien, True))
    Assert.Equal("V0002", CStr(ed.UTongHopVT1.SgView1.WBV.ActiveWorkbook.Worksheets(0).Cells("B8").Value))
  End Sub

  ' An item whose one work (earth, AB.11312) uses no material: the materials summary's empty block keeps its total row,
  ' whose sum takes in its own cell, which gives 0 as in Excel; the labour block sums its row's price (written as text).
  <Fact>
  Public Sub TheMaterialsSummaryTotalsAnEmptyBlockAsNought()
    ChooseBook()
    Dim ed = Main.UMainContents1.UHMEditor1, tl = ed.UTienLuong1.GridTL1
    Dim key = Sub(k As Keys) GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(tl.txt_Focus, {New KeyEventArgs(k)})
    Dim shown As String = BoxesShownBy(Sub()
                                         ed.TabControl_Content.SelectedIndex = 1
                                         ed.TabControl_Content.SelectedIndex = 0
                                         tl.GotoCell(5, 2)
                                         key(Keys.A)
                                         tl.txt_Focus.Text = "AB.11312"
                                         key(Keys.Enter)
                                         For Each t As Integer In {3, 6}
                                           ed.TabControl_Content.SelectedIndex = t
                                         Next
                                       End Sub, True)
    Assert.Equal("", shown)
    Dim total = ed.UTongHopVT1.SgView1.WBV.ActiveWorkbook.Worksheets(0).Cells("G6")
    Assert.Equal(0.0, total.Value)
    Assert.Equal("0,00", total.Text)
    Assert.Equal(195231.0, ed.UTongHopVT1.SgView1.WBV.ActiveWorkbook.Worksheets(0).Cells("G8").Value)
  End Sub
End Class
