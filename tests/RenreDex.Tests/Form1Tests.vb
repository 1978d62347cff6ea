Imports System.Windows.Forms
Imports RenreDex
Imports Xunit

' The main window's menus, run through Form1's own handlers on the project the program starts with.
Public Class Form1Tests
  Implements IDisposable, IClassFixture(Of Form1Tests.MainWindowCloses)

  Private Shared Main As Form1, StartedOn As String
  Private Shared WithEvents CloseBoxes As New Timer With {.Interval = 200}

  ' Shows the main window once (the program's own instance, which the menus' code reaches as Form1; the program
  ' runs one per process) and lets its start-up timer open the new project, as the program's start does.
  ' With no key the free edition locks the item and shows its notice in a modal box: the tests start behind it,
  ' and CloseBoxes answers any message box (as a user's OK) so that none can hang the run.
  Private Shared Function Started() As Form1
    CloseBoxes.Start()
    If Main IsNot Nothing Then AppMain.StartUpOK = True : Return Main
    AppMain.StartUpOK = False
    Main = RenreDex.My.MyProject.Forms.Form1
    Main.Show()
    Dim t As Date = Now.AddSeconds(30)
    Do Until AppMain.StartUpOK OrElse Now > t
      Application.DoEvents()
    Loop
    Assert.True(AppMain.StartUpOK)
    StartedOn = AppMain.DA.FullName
    Return Main
  End Function

  Private Shared Sub CloseBoxes_Tick(sender As Object, e As EventArgs) Handles CloseBoxes.Tick
    For Each b As Form In Application.OpenForms.Cast(Of Form).ToList()
      If b.GetType.Name = "MessageBoxForm" Then b.Close()
    Next
  End Sub

  ' A test first lets the window show the boxes it still has to (the free edition's notice comes 500 ms after the
  ' item is selected), then stops answering, so the other classes' boxes stay theirs; they build their sheets as the
  ' program does before its start (StartUpOK False).
  Public Sub Dispose() Implements IDisposable.Dispose
    If TwoItemsOpen Then
      TwoItemsOpen = False
      FenveVia.mThongTinPB.SoHM = OldSoHM
      For Each m As String In {"MauTHKPHM", "MauTHKP"}
        IO.File.Delete(BrameNix.ZentaLio.PathData() & m & "\Mac dinh.kphm")
      Next
      AppMain.DA.CreateDefault() : AppMain.HMIndex = 0
      Main.ULeftPanel1.RefreshInfo() : Main.ULeftPanel1.SelectNode("n_hm0")
    End If
    Dim t As Date = Now.AddSeconds(10)
    Do While (Main.Timer_MsgBox.Enabled OrElse Application.OpenForms.Cast(Of Form).Any(Function(b) b.Modal)) AndAlso Now < t
      Application.DoEvents()
    Loop
    CloseBoxes.Stop()
    AppMain.StartUpOK = False
  End Sub

  ' After the class the main window goes (with its timers), as when the program closes, so that the classes after
  ' this one find no window started on the data this one left.
  Public NotInheritable Class MainWindowCloses
    Implements IDisposable

    Public Sub Dispose() Implements IDisposable.Dispose
      CloseBoxes.Stop()
      If Main Is Nothing Then Exit Sub
      RenreDex.My.MyProject.Forms.Form1 = Nothing
      Main = Nothing
      AppMain.StartUpOK = False
    End Sub
  End Class

  Private Shared Function Rows() As DataTable
    Return AppMain.CurentHM.TLData.Data
  End Function

  ' A project file of two items, each with one work of 10 (then 20) m3 holding 0.5 m3 of sand at 100 per m3 (its amount
  ' on the quantities sheet 500, then 1000), under the
  ' shipped templates (the program's Data folder: the item's "Mặc định", 6.5% overheads, 5.5% pre-tax income, 10% VAT;
  ' the project's), and one equipment line the project keeps (2 pumps at 100, tax 10%). Item 1 gives 561.79 before tax
  ' and 617.97 after, item 2 twice that. The class's Dispose takes the templates away and puts a new project on screen again.
  Private Shared TwoItemsOpen As Boolean, OldSoHM As Integer

  Private Shared Function TwoItems() As Form1
    Dim f = Started()
    TwoItemsOpen = True
    ' An edition of two items (the free one has none); Dispose puts it back.
    OldSoHM = FenveVia.mThongTinPB.SoHM : FenveVia.mThongTinPB.SoHM = 2
    Dim Bin As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Form1Tests).Assembly.Location), "..", "Data")
    For Each m As String In {"MauTHKPHM", "MauTHKP"}
      IO.Directory.CreateDirectory(BrameNix.ZentaLio.PathData() & m)
      IO.File.Copy(IO.Path.Combine(Bin, m, "Mac dinh.kphm"), BrameNix.ZentaLio.PathData() & m & "\Mac dinh.kphm", True)
    Next
    Dim DA As New Zendaria.EtaData.cDuAn
    DA.CongTrinh.HangMucs.Add(New Zendaria.EtaData.cHangMuc("") With {.TenHM = "Hạng mục 2", .TLData = New Zendaria.WelroVan.cTLData(10)})
    For i As Integer = 0 To 1
      Dim hm = DA.CongTrinh.HangMucs(i), r As DataRow = hm.TLData(5)
      r("MSCV") = "AF.11111" : r("KL") = CStr(10 * (i + 1)) : r("GTVL") = 500 * (i + 1)
      r("VTs") = New ElriNia.cHP("", "A01", "", "Cát vàng", "m3", 0.5, 100, 120, 130, "VL", "", "", "").ToStrX & "§¿§¿§¿"
      hm.MauTHKPHM(True) = New Zendaria.cMauTHKPHM
      hm.MauTHKPHM(True).Open(BrameNix.ZentaLio.PathData() & "MauTHKPHM\Mac dinh.kphm")
    Next
    Dim c As String = BrameNix.ConstDefinition.sp_iCell
    DA.CongTrinh.Infos.Item("CPTBs", "", True) = String.Join(BrameNix.ConstDefinition.sp_iDataRow, New String() {"011", "", "1", "Máy bơm", "cái", "2", "100",
      c & "=F12*10%", "", "", "", "", "TB", "11", "0", ""})
    ' The user opens it.
    Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "form1_" & Now.Ticks & ".eta")
    DA.SaveAs(file)
    AppMain.DA.Changed = False
    Assert.True(Zendaria.ImportData.ImportData.Import(file, Zendaria.ImportData.ImportData.FileFilterEnum.DuToan_All))
    Return f
  End Function

  ' Clicks the tree's node as a user does, once the edition's notice is gone, and gives the text of the boxes it brings
  ' (the errors the handlers catch included).
  Private Shared Function Click(ByVal f As Form1, ByVal Node As String) As String
    Dim t As Date = Now.AddSeconds(10)
    Do While f.Timer_MsgBox.Enabled AndAlso Now < t
      Application.DoEvents()
    Loop
    CloseBoxes.Stop()
    Try
      Return BoxesShownBy(Sub() f.ULeftPanel1.SelectNode(Node), True)
    Finally
      CloseBoxes.Start()
    End Try
  End Function

  Private Shared Function Amount(ByVal Sheet As DataTable, ByVal Nhom As String, ByVal Col As Integer, Optional ByVal i As Integer = 0) As Double
    Return BrameNix.Converts.ToDbl(New MiraLio.WelroVan.Range(0, 0, BrameNix.Converts.ToStr(Sheet.Select("Nhom='" & Nhom & "'", "RowIndex")(i)(Col), "")).Value, 0)
  End Function

  <Fact>
  Public Sub ConstructionCostsPageSumsTheItemsBeforeAndAfterTax()
    Dim f = TwoItems()
    Assert.Equal("", Click(f, "n_thcpxd"))
    Assert.Equal(3, f.UMainContents1.TabControl1.SelectedIndex)
    Dim d As DataTable = f.UMainContents1.UTHCPXD1.GridTHCPXD1.Data
    Assert.Equal("Hạng mục 2", d.Select("Nhom='HM'", "RowIndex")(1)("C1"))
    Assert.Equal(1123.58, Amount(d, "HM", 3, 1), 2)
    Assert.Equal(1685.36, Amount(d, "SUM", 3), 2)
    Assert.Equal(1853.9, Amount(d, "SUM", 5), 2)
  End Sub

  ' An edition of one item: the second, which the main window locks, is not worked out.
  <Fact>
  Public Sub ConstructionCostsPageLeavesTheItemPastTheEditionsLimitOut()
    Dim f = TwoItems()
    FenveVia.mThongTinPB.SoHM = 1
    Assert.Equal("", Click(f, "n_thcpxd"))
    Assert.Equal(561.79, Amount(f.UMainContents1.UTHCPXD1.GridTHCPXD1.Data, "SUM", 3), 2)
  End Sub

  <Fact>
  Public Sub TenderPricePageGivesEachItemsPriceAfterTaxAndTheirSum()
    Dim f = TwoItems()
    Assert.Equal("", Click(f, "n_thgiaduthau"))
    Assert.Equal(2, f.UMainContents1.TabControl1.SelectedIndex)
    Dim d As DataTable = f.UMainContents1.UTHGiaDuThau1.GridTHGiaDuThau1.Data
    Assert.Equal(617.97, Amount(d, "HM", 3), 2)
    Assert.Equal(1853.9, Amount(d, "SUM", 3), 2)
  End Sub

  <Fact>
  Public Sub EquipmentCostsPageWorksOutTheProjectsEquipmentLine()
    Dim f = TwoItems()
    Assert.Equal("", Click(f, "n_thcptb"))
    Assert.Equal(4, f.UMainContents1.TabControl1.SelectedIndex)
    Dim d As DataTable = f.UMainContents1.UTHCPTB1.GridTHCPTB1.Data
    Assert.Equal(220.0, Amount(d, "TB", 10), 6)
    Assert.Equal(200.0, Amount(d, "SUM", 8), 6)
  End Sub

  ' The overheads rate worked out over the project (no works type named, civil works) for items of 2000 billion direct
  ' cost, past the table's top bracket (above 1000 billion): every item takes the table's last rate, 5.2%.
  <Fact>
  Public Sub OverheadsRateAboveTheTopBracketIsTheTablesLastRate()
    Dim f = TwoItems()
    AppMain.MyCT.LoaiCongTrinh = BrameNix.mEnums.Dan_Dung
    For Each hm As Zendaria.EtaData.cHangMuc In AppMain.MyCT.HangMucs : hm.ChiPhiTrucTiep = 2000000000000.0 : Next
    GetType(Form1).GetMethod("NoiSuy_hsCPC", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, Nothing)
    Assert.All(AppMain.MyCT.HangMucs, Sub(hm) Assert.Equal(0.052, hm.MauTHKPHM.HeSoValue("hsCPC", 0, False, ""), 6))
  End Sub

  ' The project's cost summary takes the shipped template's lines: construction (the items' costs before tax),
  ' equipment (as its sheet worked it out) and their total; saved and opened again, the pages give the same figures.
  <Fact>
  Public Sub CostSummaryPageHasTheTemplatesLinesAndTheFiguresSurviveSaveAndOpen()
    Dim f = TwoItems()
    Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "form1_" & Now.Ticks & ".eta")
    For Round As Integer = 0 To 1
      ' The equipment's costs as the project keeps them once its sheet has worked them out.
      If Round = 0 Then Assert.Equal("", Click(f, "n_thcptb"))
      Assert.Equal("", Click(f, "n_thkp"))
      Assert.Equal(7, f.UMainContents1.TabControl1.SelectedIndex)
      Dim g As GridTHKP = f.UMainContents1.UTHKP1.GridTHKP1
      Assert.Equal("Chi phí xây dựng", g(4)("KMCP"))
      Assert.Equal(1685.36, Amount(g.Data, "", 6), 2)
      Assert.Equal(200.0, Amount(g.Data, "", 6, 1), 6)
      Assert.Equal(1885.36, Amount(g.Data, "", 6, 2), 2)
      Assert.Equal("", Click(f, "n_thcpxd"))
      Assert.Equal(1853.9, Amount(f.UMainContents1.UTHCPXD1.GridTHCPXD1.Data, "SUM", 5), 2)
      AppMain.DA.FullName = file
      f.mnu_Save.PerformClick()
      Assert.True(Zendaria.ImportData.ImportData.Import(file, Zendaria.ImportData.ImportData.FileFilterEnum.DuToan_All))
    Next
  End Sub

  <Fact>
  Public Sub TheProgramStartsOnANewProjectWithItsItemInTheTree()
    Dim f = Started()
    Assert.Equal(1, AppMain.MyCT.HangMucs.Count)
    Assert.Equal("", StartedOn)
    Assert.NotEmpty(f.ULeftPanel1.TreeView1.Nodes.Find("n_hm0", True))
    Assert.Equal(1, f.UMainContents1.TabControl1.SelectedIndex)
  End Sub

  <Fact>
  Public Sub SaveWritesTheProjectThatOpenReadsBackAndListsAsRecent()
    Dim f = Started()
    Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "form1_" & Now.Ticks & ".eta")
    AppMain.MyCT.TenCT = "Nhà A"
    AppMain.DA.FullName = file
    f.mnu_Save.PerformClick()
    Assert.True(IO.File.Exists(file))
    Assert.False(AppMain.DA.Changed)
    AppMain.MyCT.TenCT = "khác"
    AppMain.DA.Changed = False
    Assert.True(Zendaria.ImportData.ImportData.Import(file, Zendaria.ImportData.ImportData.FileFilterEnum.DuToan_All))
    Assert.Equal("Nhà A", AppMain.MyCT.TenCT)
    Assert.Contains(file, f.Text)
    Assert.Equal(file, f.mnu_Recent1.Text)
  End Sub

  ' File > Save As, the user naming the file in the save box: the title names it, as after File > Open.
  <Fact>
  Public Sub SaveAsNamesTheFileInTheTitle()
    Dim f = Started()
    Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "form1_" & Now.Ticks & ".eta")
    Assert.Equal("", ExportBoxes(f, file, f.mnu_SaveAs))
    Assert.Contains(file, f.Text)
  End Sub

  <Fact>
  Public Sub TheToolBarsSaveButtonRunsFileSave()
    Dim f = Started()
    Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "form1_" & Now.Ticks & ".eta")
    AppMain.DA.FullName = file
    f.UToolBar1.TS_Standard.Items.Cast(Of ToolStripItem).First(Function(b) CStr(b.Tag) = "mnu_Save").PerformClick()
    Assert.True(IO.File.Exists(file))
  End Sub

  <Fact>
  Public Sub PrintShowsThePreviewOfTheItemsQuantities()
    Dim f = Started()
    Dim shown As Boolean = False
    Dim answer As New Timer With {.Interval = 100}
    AddHandler answer.Tick,
      Sub()
        For Each b As Form In Application.OpenForms.Cast(Of Form).Where(Function(p) p.GetType.Name = "frmPrintPreview" AndAlso p.Modal).ToList()
          shown = True : b.Close()
        Next
      End Sub
    answer.Start()
    Try
      f.mnu_Print.PerformClick()
    Finally
      answer.Dispose()
    End Try
    Assert.True(shown)
  End Sub

  <Fact>
  Public Sub InsertAndDeleteRowThenUndoAndRedoGoThroughTheQuantitiesSheet()
    Dim f = Started()
    Dim n As Integer = Rows().Rows.Count
    f.Mnu_ChenDong.PerformClick()
    Assert.Equal(n + 1, Rows().Rows.Count)
    f.mnu_XoaDong.PerformClick()
    Assert.Equal(n, Rows().Rows.Count)
    ' The row menus leave Undo/Redo as they were; the program's own refresh (as the sheet's edits call it) sets them.
    ToolBar.mToolBar.ResetUndoRedoEnable()
    f.mnu_Undo.PerformClick()
    Assert.Equal(n + 1, Rows().Rows.Count)
    ToolBar.mToolBar.ResetUndoRedoEnable()
    f.mnu_Redo.PerformClick()
    Assert.Equal(n, Rows().Rows.Count)
  End Sub

  <Fact>
  Public Sub DeleteEmptyRowsKeepsOnlyTheRowWithANameOrQuantityAndUndoesInOneStep()
    Dim f = Started()
    Dim n As Integer = Rows().Rows.Count, first As Integer = CInt(Rows().Compute("Min(RowIndex)", ""))
    ' Rows as the sheet adds them, each under its RowIndex (the position the sheet reads them by).
    For Each tc As String In {"", "", "Đào đất"}
      Dim dr = AppMain.CurentHM.TLData.RowAdd()(0) : dr("TenCV") = tc : dr("KL") = If(tc = "", "", "12")
    Next
    f.mnu_XoaCacDongTLTrong.PerformClick()
    Assert.Equal(1, Rows().Rows.Count)
    ' The kept row moves up to the sheet's first row, where Copy and the drawing read it.
    Assert.Equal("Đào đất", AppMain.CurentHM.TLData(first)("TenCV"))
    ToolBar.mToolBar.ResetUndoRedoEnable()
    f.mnu_Undo.PerformClick()
    Assert.Equal(n + 3, Rows().Rows.Count)
  End Sub

  <Fact>
  Public Sub GoingToACellOfTheMachinesSummaryOpensTheMachinesScreenOnItsTab()
    ' The main window's editor, as the sheets reach it (a window another class made since may have been the last one).
    Dim ed = Started().UMainContents1.UHMEditor1, old = AppMain.MyHMEditor
    Dim tab As Integer = ed.TabControl_Content.SelectedIndex
    AppMain.MyHMEditor = ed
    Try
      Assert.True(Zendaria.WelroVan.GridFunctions.GotoGridCell("='Tổng hợp máy'!B6"))
      Assert.Equal(3, ed.TabControl_Content.SelectedIndex)
      Assert.Equal("Tab_THM", ed.UMay1.InvTabControl1.SelectedTab.Name)
    Finally
      ed.UMay1.InvTabControl1.SelectedIndex = 0 : ed.TabControl_Content.SelectedIndex = tab : AppMain.MyHMEditor = old
    End Try
  End Sub

  <Fact>
  Public Sub GoingToACellOfTheUnitPriceSummaryOpensTheUnitPriceScreenOnItsTab()
    Dim ed = Started().UMainContents1.UHMEditor1, old = AppMain.MyHMEditor
    Dim tab As Integer = ed.TabControl_Content.SelectedIndex
    AppMain.MyHMEditor = ed
    Try
      Assert.True(Zendaria.WelroVan.GridFunctions.GotoGridCell("='ĐG tổng hợp'!B6"))
      Assert.Equal(4, ed.TabControl_Content.SelectedIndex)
      Assert.Equal("Tab_DGDuThau", ed.UDuThau1.InvTabControl1.SelectedTab.Name)
    Finally
      ed.UDuThau1.InvTabControl1.SelectedIndex = 0 : ed.TabControl_Content.SelectedIndex = tab : AppMain.MyHMEditor = old
    End Try
  End Sub

  ' The works typed in are analysed into the materials analysis sheet (PTVT) too, which links their rows to the
  ' quantities; an edition with items and works (the item unlocked) lets the analysis have them. No error the handlers catch.
  <Fact>
  Public Sub ExportToExcelWritesTheProjectAndItsItemIntoTheWorkbookNamed()
    Dim f = Started()
    Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "form1_" & Now.Ticks & ".xls")
    ' The shipped template, where the program's install puts it (its Data folder).
    Dim tpl As String = BrameNix.ZentaLio.PathData() & "Export.xls"
    IO.File.Copy(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Form1Tests).Assembly.Location), "..", "Data", "Export.xls"), tpl, True)
    AppMain.MyCT.TenCT = "Nhà B" : AppMain.CurentHM.TenHM = "Móng"
    ' Two works typed into the item's quantities sheet (code in column C, name in D, quantity in M).
    With f.UMainContents1.UHMEditor1.UTienLuong1.GridTL1
      For Each KL As String In {"7", "3"}
        .TLData.RowAdd()
        .CellValue(.TLData.LastRowIndex, 2) = "AB.11111"
        .CellValue(.TLData.LastRowIndex, 3) = "Đào móng" : .CellValue(.TLData.LastRowIndex, 12) = KL
      Next
    End With
    Dim OldSoHM As Integer = FenveVia.mThongTinPB.SoHM, OldSoCVMax As Integer = FenveVia.mThongTinPB.SoCVMax, OldLock As Boolean = AppMain.CurentHM.isLock
    FenveVia.mThongTinPB.SoHM = 1 : FenveVia.mThongTinPB.SoCVMax = 200 : AppMain.CurentHM.isLock = False
    ' The user names the file in the save box and keeps every sheet the settings box offers.
    CloseBoxes.Stop()
    Dim boxes As String
    Try
      boxes = ExportBoxes(f, file)
    Finally
      IO.File.Delete(tpl)
      FenveVia.mThongTinPB.SoHM = OldSoHM : FenveVia.mThongTinPB.SoCVMax = OldSoCVMax : AppMain.CurentHM.isLock = OldLock
      CloseBoxes.Start()
    End Try
    Assert.DoesNotContain("Lỗi", boxes)
    Dim wb = SpreadsheetGear.Factory.GetWorkbook(file)
    Assert.Equal("Nhà B", CStr(wb.Worksheets("Thông tin").Cells("E5").Value))
    Assert.Equal("HẠNG MỤC: Móng", CStr(wb.Worksheets("Tiên lượng").Cells("D6").Value))
    Dim ws = wb.Worksheets("Tiên lượng")
    Assert.Contains(Enumerable.Range(6, 20), Function(r) CStr(ws.Cells(r, 3).Value) = "Đào móng" AndAlso Equals(ws.Cells(r, 12).Value, 7.0))
  End Sub

  <Fact>
  Public Sub SaveSheetToFileRunsTheExporterOfTestEtaExportOnTheQuantitiesSheet()
    Dim f = Started()
    Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "form1_" & Now.Ticks & ".xlsx")
    ' The exporter's command as the build writes it beside the program's Data folder, where the program reads it.
    Dim cmd As String = BrameNix.ZentaLio.PathRoot() & "testEtaExport.txt"
    IO.File.Copy(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Form1Tests).Assembly.Location), "..", "testEtaExport.txt"), cmd, True)
    AppMain.MyCT.TenCT = "Nhà C"
    Dim tl = f.UMainContents1.UHMEditor1.UTienLuong1.GridTL1
    tl.TLData.RowAdd()
    tl.CellValue(tl.TLData.LastRowIndex, 3) = "Lát gạch"
    ' A price typed as a formula: the sheet keeps its worked-out value packed with it.
    tl.TLData.CellFormula(tl.TLData.LastRowIndex, tl.TLData.Data.Columns("DGVL").Ordinal) = "=500*2"
    ' The user names the file in the save box.
    Dim answer As New Timer With {.Interval = 100}
    AddHandler answer.Tick,
      Sub()
        For Each b As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.GetType.Name = "DialogForm").ToList()
          b.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
          b.AcceptButton.PerformClick()
        Next
      End Sub
    answer.Start()
    Try
      f.mnu_SaveSheetToFile.PerformClick()
    Finally
      answer.Dispose()
      IO.File.Delete(cmd)
      tl.TLData.RowRemove(tl.TLData.LastRowIndex)
    End Try
    Dim ws = SpreadsheetGear.Factory.GetWorkbook(file).Worksheets(0)
    Assert.Equal("Nhà C", CStr(ws.Cells(0, 0).Value))
    Dim col As Integer = Enumerable.Range(0, 60).First(Function(c) CStr(ws.Cells(3, c).Value) = "TenCV")
    Dim row As Integer = Enumerable.Range(4, 30).First(Function(r) CStr(ws.Cells(r, col).Value) = "Lát gạch")
    ' The price cell holds its value, a number.
    Dim dgvl As Integer = Enumerable.Range(0, 60).First(Function(c) CStr(ws.Cells(3, c).Value) = "DGVL")
    Assert.Equal(1000.0, ws.Cells(row, dgvl).Value)
  End Sub

  ' A plain PageUp (no Ctrl) reaches the control that has the focus, as a plain PageDown does; only Ctrl+PageUp steps
  ' the editor's tabs.
  <Fact>
  Public Sub APlainPageUpIsLeftToTheControlWithTheFocusAsPageDownIs()
    Dim f = Started()
    For Each k As Keys In {Keys.PageDown, Keys.PageUp}
      Dim e As New KeyEventArgs(k)
      GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {e})
      Assert.False(e.SuppressKeyPress, k.ToString)
    Next
  End Sub

End Class
