Imports System.Windows.Forms
Imports Xunit

' The unit price bar of the main window (uToolBar): the province, then its book, through the bar's own boxes, with the
' book the program ships (Data\TinhTP\HaNoi\DonGia\HaNoi_2024.dge) put where the program's Data folder holds it.
Public Class ToolBarBookTests
  Implements IDisposable

  Private ReadOnly Province As String = BrameNix.ZentaLio.PathDataTinhTP() & "HaNoi"
  Private ReadOnly OldBooks As RenreDex.Zendaria.EtaData.cDonGiaCollection = RenreDex.DGCollection.DGCollect
  Private ReadOnly OldSoCVMax As Integer = FenveVia.mThongTinPB.SoCVMax, OldSoHM As Integer = FenveVia.mThongTinPB.SoHM
  Friend ReadOnly Main As RenreDex.Form1
  Private Shared ReadOnly Shipped() As String = {IO.Path.Combine("MauTHKPHM", "Mac dinh.kphm"), "TongHopVT.xls", "Export.xls"}

  ' The book is in place before the main window starts, as after the install; the start lists the province folders.
  Public Sub New()
    Dim dir As String = IO.Path.Combine(Province, "DonGia")
    IO.Directory.CreateDirectory(dir)
    Dim Data As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(ToolBarBookTests).Assembly.Location), "..", "Data")
    IO.File.Copy(IO.Path.Combine(Data, "TinhTP", "HaNoi", "DonGia", "HaNoi_2024.dge"), IO.Path.Combine(dir, "HaNoi_2024.dge"), True)
    ' The item's default cost summary template, the materials summary's and the export's workbooks, where the install
    ' puts them.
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
  Friend Sub ChooseBook()
    With Main.UToolBar1
      .cb_TinhTP.SelectedItem = "HaNoi"
      Assert.Equal({"HaNoi_2024"}, .cb_DonGia.Items.Cast(Of Object).Select(Function(i) CStr(i.Name)))
      .cb_DonGia.SelectedIndex = 0
    End With
  End Sub

  <Fact>
  Public Sub TheChosenBookGivesATypedWorkCodeItsWorkAndPrices()
    ChooseBook()
    ' The code typed into the code cell of the first work row (a key starts the edit), then Enter.
    Dim shown As String = BoxesShownBy(Sub() Type(5, 2, "AF.11111"), True)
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
    Dim ed = Main.UMainContents1.UHMEditor1
    Dim shown As String = BoxesShownBy(Sub()
                                         ed.TabControl_Content.SelectedIndex = 1
                                         ed.TabControl_Content.SelectedIndex = 0
                                         TypeWork(5, "AF.11111", "2")
                                         For Each t As Integer In {1, 3, 5, 6}
                                           ed.TabControl_Content.SelectedIndex = t
                                         Next
                                       End Sub, True)
    Assert.Equal("", shown)
    Assert.Single(ed.UVatLieu1.GridGiaVL1.Data.Select("MSVT='V0002'"))
    ' The quantities sheet's totals, 2 m3 at the book's unit prices: 1,292,236 materials, 554,456 labour, 101,560
    ' machines; 6.5% overheads, 5.5% pre-tax income, 10% VAT.
    Dim Gxd As DataRow = ed.UTHKPHM1.GridTHKPHM1.Data.Select("KyHieu='Gxd'")(0)
    Assert.Equal(2407907.96, MiraLio.GetCellDouble(CStr(Gxd("ThanhTien")), 0), 2)
    ' The amount as the sheet draws it: whole units with the program's separators.
    Assert.Equal("2.407.908", mSheetDraw.CellText(Gxd, ed.UTHKPHM1.GridTHKPHM1.ColIndex_ThanhTien, True))
    Assert.Equal("V0002", CStr(ed.UTongHopVT1.SgView1.WBV.ActiveWorkbook.Worksheets(0).Cells("B8").Value))
  End Sub

  ' An item whose one work (earth, AB.11312) uses no material: the materials summary's empty block keeps its total row,
  ' whose sum takes in its own cell, which gives 0 as in Excel; the labour block sums its row's price (written as text).
  <Fact>
  Public Sub TheMaterialsSummaryTotalsAnEmptyBlockAsNought()
    ChooseBook()
    Dim ed = Main.UMainContents1.UHMEditor1
    Dim shown As String = BoxesShownBy(Sub()
                                         ed.TabControl_Content.SelectedIndex = 1
                                         ed.TabControl_Content.SelectedIndex = 0
                                         Type(5, 2, "AB.11312")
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

  ' Edit > Xóa dòng on one of a work's description rows works the work out again from the rows left, its amounts and the
  ' sheet's totals with it; Edit > Undo brings the row and the old figures back.
  <Fact>
  Public Sub DeletingADescriptionRowWorksTheWorkOutAgainAndUndoBringsItBack()
    ChooseBook()
    Type(5, 2, "AB.11312")
    Type(6, 3, "2*3+1")
    Type(7, 3, "4.5*2")
    Dim tl = AppMain.MyGD.TLData
    Assert.Equal(1093296.0, MiraLio.GetCellDouble(CStr(tl(5)("GTNC")), 0))
    Main.UMainContents1.UHMEditor1.UTienLuong1.GridTL1.GotoCell(7, 3)
    Assert.Equal("", BoxesShownBy(Sub() Main.mnu_XoaDong.PerformClick(), True))
    Assert.Equal(7.0, MiraLio.GetCellDouble(CStr(tl(5)("KL")), 0))
    Assert.Equal(478317.0, MiraLio.GetCellDouble(CStr(tl(5)("GTNC")), 0))
    Assert.Equal(478317.0, tl.Data.Compute("Sum(GTNC)", ""))
    Main.mnu_Undo.PerformClick()
    Assert.EndsWith("5*2 = 9", CStr(AppMain.MyGD.TLData(7)("TenCV")))
    Assert.Equal(16.0, MiraLio.GetCellDouble(CStr(AppMain.MyGD.TLData(5)("KL")), 0))
    Assert.Equal(1093296.0, AppMain.MyGD.TLData.Data.Compute("Sum(GTNC)", ""))
  End Sub

  ' Edit > Xóa dòng with the column titles selected (rows 3 and 4, before the table's first row) deletes nothing.
  <Fact>
  Public Sub DeletingWithTheColumnTitlesSelectedLeavesTheWorks()
    TypeTwoDescribedWorks()
    Main.UMainContents1.UHMEditor1.UTienLuong1.GridTL1.RangeSelected = New MiraLio.WelroVan.Range(3, 2, 2, 1)
    Assert.Equal("", BoxesShownBy(Sub() Main.mnu_XoaDong.PerformClick(), True))
    Assert.Equal(16.0, MiraLio.GetCellDouble(CStr(AppMain.MyGD.TLData(5)("KL")), 0))
    Assert.Equal("AF.11111", CStr(AppMain.MyGD.TLData(8)("MSCV")))
  End Sub

  ' A deleted work's description row left under the work above counts in its quantity (7 + 6), as the full
  ' recalculation gives it; Edit > Undo brings the old quantity back.
  <Fact>
  Public Sub DeletingAWorkLeavesItsDescriptionRowInTheQuantityAbove()
    TypeTwoDescribedWorks()
    Main.UMainContents1.UHMEditor1.UTienLuong1.GridTL1.RangeSelected = New MiraLio.WelroVan.Range(7, 0, 2, 37)
    Assert.Equal("", BoxesShownBy(Sub() Main.mnu_XoaDong.PerformClick(), True))
    Assert.Equal(13.0, MiraLio.GetCellDouble(CStr(AppMain.MyGD.TLData(5)("KL")), 0))
    Assert.Equal(888303.0, AppMain.MyGD.TLData.Data.Compute("Sum(GTNC)", ""))
    Main.mnu_Undo.PerformClick()
    Assert.Equal(16.0, MiraLio.GetCellDouble(CStr(AppMain.MyGD.TLData(5)("KL")), 0))
  End Sub

  ' The work moved up to the first row by deleting the one above is numbered 1.
  <Fact>
  Public Sub AWorkMovedUpByADeleteIsNumberedAgain()
    TypeTwoDescribedWorks()
    Main.UMainContents1.UHMEditor1.UTienLuong1.GridTL1.RangeSelected = New MiraLio.WelroVan.Range(5, 0, 3, 37)
    Assert.Equal("", BoxesShownBy(Sub() Main.mnu_XoaDong.PerformClick(), True))
    Assert.Equal("AF.11111", CStr(AppMain.MyGD.TLData(5)("MSCV")))
    Assert.Equal("1", CStr(AppMain.MyGD.TLData(5)("STT")))
  End Sub

  ''' <summary>AB.11312 on row 5 with two description rows (16), AF.11111 on row 8 with one (6).</summary>
  Private Sub TypeTwoDescribedWorks()
    ChooseBook()
    Dim i As Integer = 5
    For Each t As String In {"AB.11312", "2*3+1", "4.5*2", "AF.11111", "(1.2+0.8)*3"}
      Type(i, If(t.StartsWith("A"), 2, 3), t) : i += 1
    Next
  End Sub

  ''' <summary>Types Text into a cell of the item on screen's quantities (a key starts the edit), then Enter.</summary>
  Private Sub Type(ByVal Row As Integer, ByVal Col As Integer, ByVal Text As String)
    Dim tl = Main.UMainContents1.UHMEditor1.UTienLuong1.GridTL1
    Dim key = Sub(k As Keys) GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(tl.txt_Focus, {New KeyEventArgs(k)})
    tl.GotoCell(Row, Col)
    key(Keys.A)
    tl.txt_Focus.Text = Text
    key(Keys.Enter)
  End Sub

  ''' <summary>Types a work into row Row of the item on screen: its code, then its quantity.</summary>
  Friend Sub TypeWork(ByVal Row As Integer, ByVal Code As String, ByVal KL As String)
    Type(Row, 2, Code)
    Type(Row, 12, KL)
  End Sub

  ''' <summary>The first row from From on whose cell in column Col reads Text.</summary>
  Friend Shared Function RowOf(ByVal ws As SpreadsheetGear.IWorksheet, ByVal Col As Integer, ByVal Text As String, Optional ByVal From As Integer = 0) As Integer
    Return Enumerable.Range(From, 300).First(Function(r) CStr(ws.Cells(r, Col).Value) = Text)
  End Function

  ' A project of two items with two works each typed from the book, exported through File > export to Excel (the user
  ' names the file and keeps every sheet): each item's sheets hold its own materials, labour, machines and prices (the
  ' item on screen's and the other's, kept when it was left), the materials analysis its works; saved and opened
  ' again, the export gives them again (the items not on screen since are worked out first), its info sheet the province
  ' and book. A third item has no works (no unit price summary). No error the handlers catch.
  <Fact>
  Public Sub TheExportHoldsEachItemsSheetsAlsoAfterSaveAndOpen()
    FenveVia.mThongTinPB.SoHM = 3
    Dim DA As New RenreDex.Zendaria.EtaData.cDuAn
    For Each n As String In {"Hạng mục 2", "Hạng mục 3"}
      DA.CongTrinh.HangMucs.Add(New RenreDex.Zendaria.EtaData.cHangMuc("") With {.TenHM = n, .TLData = New RenreDex.Zendaria.WelroVan.cTLData(10)})
    Next
    Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "toolbar_" & Now.Ticks & ".eta")
    DA.SaveAs(file)
    Dim Open = Function() RenreDex.Zendaria.ImportData.ImportData.Import(file, RenreDex.Zendaria.ImportData.ImportData.FileFilterEnum.DuToan_All)
    Try
      Assert.True(Open())
      ChooseBook()
      Assert.Equal("", BoxesShownBy(Sub()
                                      For Each w As String() In {New String() {"AF.11111", "2", "AE.22114", "3"}, New String() {"AB.11312", "5", "AF.11111", "4"}}
                                        Main.ULeftPanel1.SelectNode("n_hm" & If(w(0) = "AF.11111", 0, 1))
                                        TypeWork(5, w(0), w(1))
                                        TypeWork(6, w(2), w(3))
                                      Next
                                    End Sub, True))
      For Round As Integer = 0 To 1
        Dim xls As String = IO.Path.Combine(IO.Path.GetTempPath(), "toolbar_" & Now.Ticks & ".xls")
        Assert.DoesNotContain("Lỗi", ExportBoxes(Main, xls))
        Dim wb = SpreadsheetGear.Factory.GetWorkbook(xls)
        ' The project's info: the province and the book chosen on the bar.
        Assert.Equal({"HaNoi", "HaNoi_2024"}, {wb.Worksheets("Thông tin").Cells("E18").Value, wb.Worksheets("Thông tin").Cells("E19").Value})
        ' The prices of the materials, labour and machines of both items (the brick, mason and excavator of one each).
        For Each p As Object() In {New Object() {"Giá VL", "V0005", 1200.0}, New Object() {"Giá NC", "N1357", 212856.0}, New Object() {"Giá Máy", "M0101", 2850000.0}}
          Dim ws = wb.Worksheets(CStr(p(0)))
          Assert.Equal(p(2), ws.Cells(RowOf(ws, 2, CStr(p(1))), 6).Value)
        Next
        ' Item 2's materials summary: its cement, 4 m3 of lean concrete at 200.85 kg.
        Dim th = wb.Worksheets("THVL")
        Assert.Equal(803.4, CDbl(th.Cells(RowOf(th, 2, "V0001", RowOf(th, 1, "HẠNG MỤC: Hạng mục 2")), 9).Value), 6)
        ' Item 2's breakdown: the excavator's norm and price under its earthwork.
        Dim ct = wb.Worksheets("Chiết tính"), m As Integer = RowOf(ct, 3, "M0101", RowOf(ct, 1, "Hạng mục: Hạng mục 2"))
        Assert.Equal(0.0032, CDbl(ct.Cells(m, 6).Value), 6)
        Assert.Equal(2850000.0, ct.Cells(m, 7).Value)
        ' The unit price summary: each work's unit price as its breakdown works it out (6.5% overheads, 5.5% income,
        ' 10% VAT) and its amount: item 1's 2 m3 of lean concrete, item 2's 5 m3 of earthwork.
        Dim dg = wb.Worksheets("ĐGTH"), r1 As Integer = RowOf(dg, 2, "AF.11111"), r2 As Integer = RowOf(dg, 2, "AB.11312", RowOf(dg, 0, "Hạng mục: Hạng mục 2"))
        Assert.Equal(2407906.78, CDbl(dg.Cells(r1, 7).Value), 2)
        Assert.Equal(5.0, dg.Cells(r2, 5).Value)
        Assert.Equal(95724.02, CDbl(dg.Cells(r2, 6).Value), 2)
        ' The materials analysis gives each work its code and quantity (from the settled quantities sheet).
        Dim pt = wb.Worksheets("PTVT")
        Assert.Equal(2.0, pt.Cells(RowOf(pt, 2, "AF.11111"), 5).Value)
        AppMain.DA.FullName = file
        Main.mnu_Save.PerformClick()
        Assert.True(Open())
      Next
    Finally
      AppMain.DA.CreateDefault() : AppMain.HMIndex = 0
    End Try
  End Sub

  ' The materials summary tab chosen first on an item: its machines come through the machine price sheet, filled before
  ' it was ever shown (its column titles were set only when shown, so the fill stopped at a null reference).
  <Fact>
  Public Sub TheMaterialsSummaryListsTheMachinesBeforeTheMachinesTabWasShown()
    ChooseBook()
    Dim ed = Main.UMainContents1.UHMEditor1
    Assert.Equal("", BoxesShownBy(Sub()
                                    TypeWork(5, "AF.11111", "2")
                                    ed.TabControl_Content.SelectedIndex = 6
                                  End Sub, True))
    Dim ws = ed.UTongHopVT1.SgView1.WBV.ActiveWorkbook.Worksheets(0)
    Assert.Contains(Enumerable.Range(0, 60), Function(r) CStr(ws.Cells(r, 1).Value) = "M1201")
  End Sub
End Class
