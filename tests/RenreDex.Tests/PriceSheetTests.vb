Imports RenreDex.Zendaria.EtaData
Imports BrameNix.ConstDefinition
Imports Xunit

' The price sheets of 005 (GridGiaNCQT, GridTinhGiaNCQT, GridGiaMQT, GridTinhGiaMQT) through their own methods.
Public Class PriceSheetTests

  <Fact>
  Public Sub AverageLabourPricesSavedFromOneItemAreLoadedIntoAnotherWhoseOtherLabourPricesGoAndTheRestStay()
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    AppMain.DA.CongTrinh.HangMucs.Add(New cHangMuc(""))
    Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "gnc" & Guid.NewGuid().ToString("N") & ".gnc")
    Try
      ' Item 2's labour sheet saves its average prices to the file (mGiaTBIO.SaveGiaTB, the file named).
      AppMain.HMIndex = 1
      Dim src As New RenreDex.GridGiaNCQT
      src.Data.Rows.Add("", "1", "N1307", "Nhân công 3,5/7", "công", "200000", "250000", "", "", "", "NC", 4, 0, "", "", "")
      RenreDex.GiaTBIO.mGiaTBIO.SaveGiaTB(src.Data, "MSVT", "TenVT", "DVTinh", "GiaTB", "NC", file)
      ' Item 1 loads it: its labour prices are replaced, its material prices stay.
      AppMain.HMIndex = 0
      Dim gd As RenreDex.Zendaria.ZendariaData.cGiaiDoan = AppMain.MyGD
      gd.GiaTBs.Clear()
      gd.GiaTBs.Add("N1306", 1.0) : gd.GiaTBs.Add("V001", 5.0)
      Dim g As New RenreDex.GridGiaNCQT
      GetType(RenreDex.GridGiaNCQT).GetMethod("ApDungGiaTB", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g, {file})
      Assert.False(gd.GiaTBs.ContainsKey("N1306"))
      Assert.Equal(5.0, gd.GiaTBs("V001"))
      Assert.Equal(250000.0, gd.GiaTBs("N1307"))
      Assert.Equal("TheoGiaTBNC: " & IO.Path.GetFileNameWithoutExtension(file), gd.CachTinhGiaHTNCLaiMay)
    Finally
      AppMain.HMIndex = 0
      IO.File.Delete(file)
    End Try
  End Sub

  <Fact>
  Public Sub AnAllowanceBoxShowsOrHidesItsColumnAndTheItemKeepsItForTheNextSheet()
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    AppMain.HMIndex = 0
    Dim g As New RenreDex.GridTinhGiaNCQT
    g.chk_PC_DocHai.Checked = False : g.chk_PC_DocHai.Checked = True
    g.chk_PC_LuuDong.Checked = True : g.chk_PC_LuuDong.Checked = False
    Assert.Equal(70, g.ColWidths(g.ColIndex_DocHai))
    Assert.Equal(0, g.ColWidths(g.ColIndex_PCLuuDong))
    ' A new sheet of the same item reads the widths back (LuuDong would be 70 when nothing were kept).
    Dim g2 As New RenreDex.GridTinhGiaNCQT
    GetType(RenreDex.GridTinhGiaNCQT).GetMethod("_ShowHideColumns", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g2, Nothing)
    Assert.Equal(70, g2.ColWidths(g2.ColIndex_DocHai))
    Assert.Equal(0, g2.ColWidths(g2.ColIndex_PCLuuDong))
    Assert.Equal(70, g2.ColWidths(g2.ColIndex_LuongPhu))
  End Sub

  ' An item whose one work needs labour N1307, with the allowance rates all 0 but the one given.
  Private Shared Function LabourItem(ByVal VanBan As String) As cHangMuc
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    AppMain.HMIndex = 0
    Dim hm As cHangMuc = AppMain.CurentHM
    Dim hpcv As New cHPCV("")
    hpcv.NhanCongs = {New ElriNia.cHP("", "N1307", "", "Nhân công 3,5/7", "công", 1, 0, 0, 0, "NC", "", "", "")}
    hm.TLData(0)("MSCV") = "AF.1" : hm.TLData(0)("KL") = "1" : hm.TLData(0)("VTs") = hpcv.ToStrX
    hm.CTVT = Nothing
    hm.VanBanTinhGiaNC = VanBan
    hm.LuongTTChung = 1000000 : hm.LuongTTVung = 2000000 : hm.PCKhuVuc_TT012015 = 0
    hm.PCKhuVuc = 0 : hm.PCLuuDong = 0 : hm.TrachNhiem = 0 : hm.PCDocHai = 0
    hm.LuongPhu = 0 : hm.KhoanTrucTiep = 0 : hm.KhongOnDinhSX = 0 : hm.PCThuHut = 0
    Return hm
  End Function

  Private Shared Function LabourRow(ByVal g As RenreDex.GridTinhGiaNCQT) As DataRow
    Return g.Data.Select("MSVT='N1307'")(0)
  End Function

  <Fact>
  Public Sub ATickedAllowanceWithItsRateAddsToTheLabourPriceOnTheGeneralMinimumWage()
    Dim hm As cHangMuc = LabourItem("TT062010")
    Dim g As New RenreDex.GridTinhGiaNCQT
    g.chk_PC_DocHai.Checked = True
    g.FillAndDraw()
    Dim without As Double = CDbl(LabourRow(g)("TongLuong"))
    hm.PCDocHai = 0.2
    g.FillAndDraw()
    ' 20% of the general minimum wage 1000000 in its column and in the month's total; the day's price is a 26th.
    Assert.Equal(200000.0, CDbl(LabourRow(g)("DocHai")))
    Dim total As Double = CDbl(LabourRow(g)("TongLuong"))
    Assert.Equal(without + 200000.0, total)
    Assert.Equal(Math.Round(total / 26), CDbl(LabourRow(g)("LuongNgayCong")))
    Assert.StartsWith(CStr(LabourRow(g)("LuongNgayCong")) & ";Q", CStr(hm.NC_GiaTrucTieps("N1307" & sp_iDataRow & "Nhân công 3,5/7" & sp_iDataRow & "công")))
  End Sub

  <Fact>
  Public Sub ClickingTheTT012015BoxPutsTheItemOnItsMonthlyWageAndLocksTheOtherAllowances()
    Dim hm As cHangMuc = LabourItem("TT062010")
    hm.PCDocHai = 0.2
    Dim g As New RenreDex.GridTinhGiaNCQT
    g.chk_PC_DocHai.Checked = True
    g.FillAndDraw()
    Dim before As Double = CDbl(LabourRow(g)("TongLuong"))
    g.chk_TinhTheoTT012015.Checked = True
    GetType(Windows.Forms.Control).GetMethod("OnMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g.chk_TinhTheoTT012015, {New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 1, 0, 0, 0)})
    Assert.Equal("TT012015", hm.VanBanTinhGiaNC)
    ' (TT01/2015 coefficient + area 0) x regional wage 2000000; the 20% toxic allowance is left out.
    Assert.Equal(Math.Round(RenreDex.Zendaria.NhanCongs.mNhanCongs.GetHSLuong("N1307", "TT012015") * 2000000.0), CDbl(LabourRow(g)("TongLuong")))
    Assert.NotEqual(before, CDbl(LabourRow(g)("TongLuong")))
    Assert.False(g.chk_PC_DocHai.Enabled)
  End Sub

  <Fact>
  Public Sub TheChosenProvinceAndDistrictGiveTheRegionsEntryWageAndTheLabourPriceFollows()
    Dim hm As cHangMuc = LabourItem("TT052016")
    hm.PCKhuVuc_TT012015 = 0.5
    Dim g As New RenreDex.GridTinhGiaNCQT
    g.FillAndDraw()
    ' Hà Nội, Quận Hoàn Kiếm is region I (2350000): (0 + 0.5) x 2350000 a month, a 26th of it a day.
    g.cb_ChonVung_TinhTP.Items.Add("Hà Nội") : g.cb_ChonVung_QuanHuyen.Items.Add("Quận Hoàn Kiếm")
    g.cb_ChonVung_TinhTP.SelectedIndex = 0
    g.cb_ChonVung_QuanHuyen.SelectedIndex = 0
    Assert.Equal(2350000.0, hm.MucLuongDauVao)
    Assert.Equal("I", hm.getProperties.Item("GridTinhGiaNC.Vung"))
    Assert.Equal("Quận Hoàn Kiếm", hm.MucLuongDauVao_QuanHuyen)
    Assert.Equal(1175000.0, CDbl(LabourRow(g)("TongLuong")))
    Assert.Equal(Math.Round(1175000.0 / 26), CDbl(LabourRow(g)("LuongNgayCong")))
    ' A new province drops the district: its own region (Hà Giang, IV) sets the wage.
    g.cb_ChonVung_TinhTP.Items.Add("Hà Giang")
    g.cb_ChonVung_TinhTP.SelectedIndex = 1
    Assert.Equal("", hm.MucLuongDauVao_QuanHuyen)
    Assert.Equal(1900000.0, hm.MucLuongDauVao)
    Assert.Equal(950000.0, CDbl(LabourRow(g)("TongLuong")))
  End Sub

  <Fact>
  Public Sub AMachinesShiftPriceAddsItsDepreciationAndItsFuelAtTheFuelPriceTimesTheExtraCoefficient()
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    AppMain.HMIndex = 0
    Dim g As New RenreDex.GridTinhGiaMQT
    ' State, STT, MSVT, TenVT, DVTinh, DinhMuc, Gia, SoCaTrenNam, HSPhu, ThanhTien, Nhom, RowIndex, Height, LastTime, MoreInfo
    With g.Data.Rows
      .Add("", "1", "M101", "Máy trộn", "ca", "", "300000000", "250", "", "", "M", 0, 20, "", "")
      .Add("", "", "", "Chi phí", "", "", "", "", "", "", "CT0", 1, 20, "", "")
      .Add("", "", "CPKhauHao", "Khấu hao", "", "12", "", "", "", "", "CT", 2, 20, "", "")
      .Add("", "", "", "Nhiên liệu", "", "", "", "", "", "", "NL0", 3, 20, "", "")
      .Add("", "", "X", "Xăng", "lít", "10", "20000", "", "1.05", "", "NL", 4, 20, "", "")
      .Add("", "", "D", "Dầu", "lít", "2", "20000", "", "", "", "NL", 5, 20, "", "")
    End With
    Dim ok As Object = GetType(RenreDex.GridTinhGiaMQT).GetMethod("TinhLaiGiaMay", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g, {4, False})
    ' 12/100*300000000/250 = 144000 (recovery 1 when empty); fuel 10*20000*1.05 = 210000, a fuel row without coefficient 0.
    Assert.Equal("144000", g.Data.Rows(2)("ThanhTien"))
    Assert.Equal("210000", g.Data.Rows(4)("ThanhTien"))
    Assert.Equal("0", g.Data.Rows(5)("ThanhTien"))
    Assert.Equal("210000", g.Data.Rows(3)("ThanhTien"))
    Assert.Equal("354000", g.Data.Rows(0)("ThanhTien"))
    Assert.True(CBool(ok))
    Assert.StartsWith("354000;", CStr(AppMain.MyGD.May_GiaTrucTieps("M101" & BrameNix.ConstDefinition.sp_iDataRow & "Máy trộn" & BrameNix.ConstDefinition.sp_iDataRow & "ca")))
  End Sub

  ' A machine whose price is set to 0 after its shift price was worked out: the shift price kept for the item's works is
  ' 0 too, as the sheet shows, not the earlier 144,000.
  <Fact>
  Public Sub AMachinePriceSetToZeroAfterwardsKeepsAShiftPriceOfZeroForTheWorks()
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    AppMain.HMIndex = 0
    Dim g As New RenreDex.GridTinhGiaMQT
    With g.Data.Rows
      .Add("", "1", "M101", "Máy trộn", "ca", "", "300000000", "250", "", "", "M", 0, 20, "", "")
      .Add("", "", "", "Chi phí", "", "", "", "", "", "", "CT0", 1, 20, "", "")
      .Add("", "", "CPKhauHao", "Khấu hao", "", "12", "", "", "", "", "CT", 2, 20, "", "")
    End With
    Dim Calc As Reflection.MethodInfo = GetType(RenreDex.GridTinhGiaMQT).GetMethod("TinhLaiGiaMay", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
    Calc.Invoke(g, {2, False})
    g.Data.Rows(0)("Gia") = "0"
    Calc.Invoke(g, {2, False})
    Assert.Equal("0", g.Data.Rows(0)("ThanhTien"))
    Assert.StartsWith("0;", CStr(AppMain.MyGD.May_GiaTrucTieps("M101" & BrameNix.ConstDefinition.sp_iDataRow & "Máy trộn" & BrameNix.ConstDefinition.sp_iDataRow & "ca")))
  End Sub

  ' A column of norms pasted on the last row of the sheet fills that row, the lines past it left out, and works the
  ' machine out: the depreciation at 15% is 15/100 x 300,000,000 / 250 = 180,000.
  <Fact>
  Public Sub NormsPastedPastTheLastRowFillItAndWorkTheMachineOut()
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    AppMain.HMIndex = 0
    Dim g As New RenreDex.GridTinhGiaMQT
    With g.Data.Rows
      .Add("", "1", "M101", "Máy trộn", "ca", "", "300000000", "250", "", "", "M", 0, 20, "", "")
      .Add("", "", "", "Chi phí", "", "", "", "", "", "", "CT0", 1, 20, "", "")
      .Add("", "", "CPKhauHao", "Khấu hao", "", "12", "", "", "", "", "CT", 2, 20, "", "")
    End With
    g.RangeSelected = New MiraLio.WelroVan.Range(2, g.ColIndex_DinhMuc, 1, 1)
    Windows.Forms.Clipboard.SetText("15" & vbCrLf & "16" & vbCrLf)
    g.Paste()
    Assert.Equal("15", g.Data.Rows(2)("DinhMuc"))
    Assert.Equal("180000", g.Data.Rows(2)("ThanhTien"))
    Assert.Equal("180000", g.Data.Rows(0)("ThanhTien"))
  End Sub

  ' Three cells of a row pasted on a fuel row's coefficient, two columns before the sheet's last: the coefficient is
  ' pasted, the rest left out, so the row stays a fuel row and the fuel is worked out (10 x 20,000 x 1.05).
  <Fact>
  Public Sub ARowPastedPastTheLastColumnLeavesTheRowsKind()
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    AppMain.HMIndex = 0
    Dim g As New RenreDex.GridTinhGiaMQT
    With g.Data.Rows
      .Add("", "1", "M101", "Máy trộn", "ca", "", "300000000", "250", "", "", "M", 0, 20, "", "")
      .Add("", "", "", "Nhiên liệu", "", "", "", "", "", "", "NL0", 1, 20, "", "")
      .Add("", "", "X", "Xăng", "lít", "10", "20000", "", "1", "", "NL", 2, 20, "", "")
    End With
    g.RangeSelected = New MiraLio.WelroVan.Range(2, g.ColIndex_HSPhu, 1, 1)
    Windows.Forms.Clipboard.SetText("1.05" & vbTab & "0" & vbTab & "5")
    g.Paste()
    Assert.Equal("NL", g.Data.Rows(2)("Nhom"))
    Assert.Equal("210000", g.Data.Rows(2)("ThanhTien"))
  End Sub

  ' A blank row under a machine's fuel costs nothing: the fuel total and the shift price stay the fuel row's.
  <Fact>
  Public Sub ABlankRowInAMachinesBlockAddsNothingToItsShiftPrice()
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    AppMain.HMIndex = 0
    Dim g As New RenreDex.GridTinhGiaMQT
    With g.Data.Rows
      .Add("", "1", "M101", "Máy trộn", "ca", "", "300000000", "250", "", "", "M", 0, 20, "", "")
      .Add("", "", "", "Nhiên liệu", "", "", "", "", "", "", "NL0", 1, 20, "", "")
      .Add("", "", "X", "Xăng", "lít", "10", "20000", "", "1.05", "", "NL", 2, 20, "", "")
      .Add("", "", "", "", "", "", "", "", "", "", "", 3, 20, "", "")
    End With
    GetType(RenreDex.GridTinhGiaMQT).GetMethod("TinhLaiGiaMay", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g, {2, False})
    Assert.Equal("210000", g.Data.Rows(1)("ThanhTien"))
    Assert.Equal("210000", g.Data.Rows(0)("ThanhTien"))
  End Sub

  ' A column of one price copied from a spreadsheet (it ends with a line break) pasted into a fuel row's norm fills
  ' that norm alone: the norm of the row below keeps its value.
  <Fact>
  Public Sub AOneCellColumnPastedFromASpreadsheetLeavesTheRowBelow()
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    AppMain.HMIndex = 0
    Dim g As New RenreDex.GridTinhGiaMQT
    With g.Data.Rows
      .Add("", "1", "M101", "Máy trộn", "ca", "", "300000000", "250", "", "", "M", 0, 20, "", "")
      .Add("", "", "", "Nhiên liệu", "", "", "", "", "", "", "NL0", 1, 20, "", "")
      .Add("", "", "X", "Xăng", "lít", "10", "20000", "", "1", "", "NL", 2, 20, "", "")
      .Add("", "", "D", "Dầu", "lít", "2", "20000", "", "1", "", "NL", 3, 20, "", "")
    End With
    g.RangeSelected = New MiraLio.WelroVan.Range(2, g.ColIndex_DinhMuc, 1, 1)
    Windows.Forms.Clipboard.SetText("5" & vbCrLf)
    g.Paste()
    Assert.Equal("5", g.Data.Rows(2)("DinhMuc"))
    Assert.Equal("2", g.Data.Rows(3)("DinhMuc"))
  End Sub

  ' A column of prices pasted from a fuel row's price down onto the next machine's original price prices both: the
  ' fuel of the first machine (10 x 30,000) and the depreciation of the second (12% x 500,000,000 / 250 shifts).
  <Fact>
  Public Sub PricesPastedAcrossTwoMachinesRecalculateBoth()
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    AppMain.HMIndex = 0
    Dim g As New RenreDex.GridTinhGiaMQT
    With g.Data.Rows
      .Add("", "1", "M101", "Máy trộn", "ca", "", "300000000", "250", "", "", "M", 0, 20, "", "")
      .Add("", "", "", "Nhiên liệu", "", "", "", "", "", "", "NL0", 1, 20, "", "")
      .Add("", "", "X", "Xăng", "lít", "10", "20000", "", "1", "", "NL", 2, 20, "", "")
      .Add("", "2", "M102", "Máy đào", "ca", "", "300000000", "250", "", "", "M", 3, 20, "", "")
      .Add("", "", "", "Chi phí", "", "", "", "", "", "", "CT0", 4, 20, "", "")
      .Add("", "", "CPKhauHao", "Khấu hao", "", "12", "", "", "", "", "CT", 5, 20, "", "")
    End With
    g.RangeSelected = New MiraLio.WelroVan.Range(2, g.ColIndex_Gia, 1, 1)
    Windows.Forms.Clipboard.SetText("30000" & vbCrLf & "500000000" & vbCrLf)
    g.Paste()
    Assert.Equal("300000", g.Data.Rows(0)("ThanhTien"))
    Assert.Equal("240000", g.Data.Rows(5)("ThanhTien"))
    Assert.Equal("240000", g.Data.Rows(3)("ThanhTien"))
  End Sub

  ' The machine price supplement sheet's paste of a one-cell column copied from a spreadsheet (ending with a line
  ' break) fills the cell chosen alone: the row below keeps its value.
  <Fact>
  Public Sub AOneCellColumnPastedIntoTheMachinePriceSupplementSheetLeavesTheRowBelow()
    Dim g As New RenreDex.GridBGCMQT
    g.Data.Rows.Add("", "1", "X", "Xăng", "lít", "10", "", "", "20000", "", "", "", "", "NL", 5, 20, "", "")
    g.Data.Rows.Add("", "2", "D", "Dầu", "lít", "2", "", "", "20000", "", "", "", "", "NL", 6, 20, "", "")
    g.RangeSelected = New MiraLio.WelroVan.Range(5, g.ColIndex_GiaGoc, 1, 1)
    Windows.Forms.Clipboard.SetText("25000" & vbCrLf)
    g.Paste()
    Assert.Equal("25000", g.Data.Rows(0)("GiaGoc"))
    Assert.Equal("20000", g.Data.Rows(1)("GiaGoc"))
  End Sub

  ' The item's materials and labour screens, once shown (as the item editor's tab shows them), fill the price sheet
  ' of their tab on screen from the item's work (on the quantities sheet's first data row, which its showing keeps):
  ' the sand and the worker are there to be priced.
  <Fact>
  Public Sub AnItemsMaterialsOrLabourScreenShownFillsItsPriceSheet()
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    AppMain.HMIndex = 0
    Dim r As DataRow = AppMain.CurentHM.TLData(5)
    r("MSCV") = "AF.11111" : r("KL") = "10"
    r("VTs") = New ElriNia.cHP("", "A01", "", "Cát vàng", "m3", 0.5, 100, 120, 130, "VL", "", "", "").ToStrX & "§¿§¿" &
      New ElriNia.cHP("", "N1307", "", "Nhân công 3,5/7", "công", 2, 200, 200, 200, "NC", "", "", "").ToStrX & "§¿"
    AppMain.CurentHM.CTVT = Nothing
    Dim ed As New RenreDex.uHMEditor With {.Dock = Windows.Forms.DockStyle.Fill}
    Dim Frm As New Windows.Forms.Form
    Try
      ' The sheets fill once the program has started (their MeLoadOK).
      AppMain.StartUpOK = True
      Frm.Controls.Add(ed)
      Frm.Show()
      ed.TabControl_Content.SelectedIndex = 1
      Assert.Equal(1, ed.UVatLieu1.GridGiaVL1.Data.Select("MSVT='A01'").Length)
      ed.TabControl_Content.SelectedIndex = 2
      Assert.Equal(1, ed.UNhanCong1.GridGiaNC1.Data.Select("MSVT='N1307'").Length)
    Finally
      Frm.Dispose()
      AppMain.StartUpOK = False
    End Try
  End Sub

  ' The machine price supplement sheet (shown when the item's machines are priced by supplement) draws its five
  ' heading rows and its data below them without an error (mEEr.Report shows one where ShowMSG.txt is).
  <Fact>
  Public Sub TheMachinePriceSupplementSheetDrawsWithoutAnError()
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    AppMain.HMIndex = 0
    Dim Frm As New Windows.Forms.Form
    Try
      AppMain.StartUpOK = True
      Dim g As New RenreDex.GridBGCMQT With {.Dock = Windows.Forms.DockStyle.Fill}
      Frm.Controls.Add(g)
      Frm.Show()
      Assert.Equal("", BoxesShownBy(Sub() g.Draw(), True))
    Finally
      Frm.Dispose()
      AppMain.StartUpOK = False
    End Try
  End Sub

  ' The machine price calculation sheet (shown when the item's machines are priced directly) fills the item's machine
  ' from its first row, as its drawing reads the rows (by position), and draws without an error.
  <Fact>
  Public Sub TheMachinePriceCalculationSheetFillsTheItemsMachineAndDrawsWithoutAnError()
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    AppMain.HMIndex = 0
    Dim r As DataRow = AppMain.CurentHM.TLData(0)
    r("MSCV") = "AF.11111" : r("KL") = "10"
    r("VTs") = "§¿§¿§¿" & New ElriNia.cHP("", "M101", "", "Máy trộn", "ca", 0.1, 500, 500, 500, "M", "", "", "").ToStrX
    AppMain.CurentHM.CTVT = Nothing
    Dim Frm As New Windows.Forms.Form
    Try
      AppMain.StartUpOK = True
      Dim g As New RenreDex.GridTinhGiaMQT With {.Dock = Windows.Forms.DockStyle.Fill}
      Frm.Controls.Add(g)
      Frm.Show()
      g.FillData()
      Assert.Equal("M101", g.Data.Select("", "RowIndex")(0)("MSVT"))
      Assert.Equal("", BoxesShownBy(Sub() g.Draw(), True))
    Finally
      Frm.Dispose()
      AppMain.StartUpOK = False
    End Try
  End Sub

  ' The materials price sheet's "save to an Excel file": the file named in the save box holds its materials'
  ' average prices (written over the program's own empty workbook); a box then offers to open it.
  <Fact>
  Public Sub SavingTheMaterialPricesToExcelWritesThemIntoTheWorkbookNamed()
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    AppMain.HMIndex = 0
    Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "giavl" & Guid.NewGuid().ToString("N") & ".xls")
    Dim g As New RenreDex.GridGiaVLQT
    Dim r As DataRow = g.Data.NewRow
    r("MSVT") = "A01" : r("TenVT") = "Cát vàng" : r("DVTinh") = "m3" : r("GiaTB") = "120" : r("Nhom") = "VL" : r("RowIndex") = 0
    g.Data.Rows.Add(r)
    Dim answer As New Windows.Forms.Timer With {.Interval = 100}
    AddHandler answer.Tick,
      Sub()
        For Each b As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToList()
          ' The box offering to open the file in Excel is closed (no other program started).
          If b.GetType.Name = "MessageBoxForm" Then b.Close()
          If b.GetType.Name <> "DialogForm" Then Continue For
          b.Controls.OfType(Of Windows.Forms.ComboBox).First(Function(c) c.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDown).Text = file
          b.AcceptButton.PerformClick()
        Next
      End Sub
    answer.Start()
    Try
      g.mnu_SaveExcel.PerformClick()
    Finally
      answer.Dispose()
    End Try
    Dim ws = SpreadsheetGear.Factory.GetWorkbook(file).Worksheets("Giá VL")
    Assert.Equal("Cát vàng", CStr(ws.Cells(4, 2).Value))
    IO.File.Delete(file)
  End Sub

  ' The labour sheet's "take the average prices from item ...": item 2's labour takes the price its twin has in item 1's
  ' work (matched on code, name, unit and base price).
  <Fact>
  Public Sub LabourPricesTakenFromAnotherItemAreThatItemsPricesOfTheSameLabour()
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    AppMain.DA.CongTrinh.HangMucs.Add(New cHangMuc(""))
    Dim r As DataRow = AppMain.DA.CongTrinh.HangMucs(0).TLData(0)
    r("MSCV") = "AF.1" : r("KL") = "1"
    Dim hpcv As New cHPCV("")
    hpcv.NhanCongs = {New ElriNia.cHP("", "N1307", "", "Nhân công 3,5/7", "công", 1, 200000, 250000, 250000, "NC", "", "", "")}
    r("VTs") = hpcv.ToStrX
    Try
      AppMain.HMIndex = 1
      Dim g As New RenreDex.GridGiaNCQT
      g.Data.Rows.Add("", "1", "N1307", "Nhân công 3,5/7", "công", "200000", "200000", "", "", "", "NC", 4, 0, "", "", "")
      Dim item As New Windows.Forms.ToolStripMenuItem With {.Tag = 0}
      Assert.Equal("", BoxesShownBy(Sub() GetType(RenreDex.GridGiaNCQT).GetMethod("mnu_LayGiaTBTuHMKhac_DropDownItemClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g, {g.mnu_LayGiaTBTuHMKhac, New Windows.Forms.ToolStripItemClickedEventArgs(item)})))
      Assert.Equal(250000.0, CDbl(AppMain.MyGD.GiaTBs("N1307" & BrameNix.ConstDefinition.sp_iDataRow & "Nhân công 3,5/7" & BrameNix.ConstDefinition.sp_iDataRow & "công" & BrameNix.ConstDefinition.sp_iDataRow & "200000")))
    Finally
      AppMain.HMIndex = 0
    End Try
  End Sub

  ' An item's materials tab on screen (the item editor shown, as the main window hosts it), for item HMIndex.
  Private Shared Function MaterialsOnScreen(ByVal Frm As Windows.Forms.Form) As RenreDex.uVatLieuQT
    Dim ed As New RenreDex.uHMEditor With {.Dock = Windows.Forms.DockStyle.Fill}
    ' The quantities sheet draws through the main window, made before the start is over as in the program (a test on
    ' the main window may have closed it).
    RenreDex.My.MyProject.Forms.Form1.Hide()
    AppMain.StartUpOK = True
    Frm.Controls.Add(ed)
    Frm.Show()
    ed.TabControl_Content.SelectedIndex = 1
    Return ed.UVatLieu1
  End Function

  ' The materials sheet, freight added ("Cộng cước VC"), with the sand (A01) absent from the road freight: the one road
  ' line, a brick whose name holds an "a", gives the sand no road freight; and where the road's one line of code A01 is
  ' another sand, the manual freight of the sand is its own line's, 30, not that other sand's.
  <Fact>
  Public Sub AMaterialTheRoadFreightLacksTakesNoOtherMaterialsFreight()
    NewProjectWithSand()
    AppMain.MyGD.VL_CachTinhGiaVL = BrameNix.mEnums.CachTinhGiaVLEnum.CongCuocVC
    Dim Frm As New Windows.Forms.Form With {.Width = 1000, .Height = 700}
    Try
      Dim u As RenreDex.uVatLieuQT = MaterialsOnScreen(Frm)
      Dim Sand = Function(TenVT As String) "A01" & sp_iDataRow & TenVT & sp_iDataRow & "m3"
      Dim Freight = Function(Col As String) MiraLio.GetCellDouble(CStr(u.GridGiaVL1.Data.Select("MSVT='A01'")(0)(Col)), 0)
      u.CotTongCuocOto = "M" : u.CotTongCuocTC = "M"
      u.CuocOtoValues = New Hashtable From {{"B01" & sp_iDataRow & "Gạch ba banh" & sp_iDataRow & "viên", "50000" & sp_iDataRow & "7"}}
      u.GridGiaVL1.FillData()
      Assert.Equal(0.0, Freight("CuocOto"))
      u.CuocOtoValues = New Hashtable From {{Sand("Cát đen"), "10" & sp_iDataRow & "7"}}
      u.CuocTCValues = New Hashtable From {{Sand("Cát đen"), "20" & sp_iDataRow & "7"}, {Sand("Cát vàng"), "30" & sp_iDataRow & "8"}}
      u.GridGiaVL1.FillData()
      Assert.Equal(30.0, Freight("CuocSucNguoi"))
    Finally
      Frm.Dispose()
      AppMain.StartUpOK = False
    End Try
  End Sub

  Private Shared Function SandWork() As String
    Return New ElriNia.cHP("", "A01", "", "Cát vàng", "m3", 0.5, 100, 120, 130, "VL", "", "", "").ToStrX & "§¿§¿§¿"
  End Function

  ' A new project whose first item holds 10 m3 of a work that takes the sand, its materials not yet summed.
  Private Shared Sub NewProjectWithSand()
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    AppMain.HMIndex = 0
    Dim r As DataRow = AppMain.CurentHM.TLData(5)
    r("MSCV") = "AF.11111" : r("KL") = "10" : r("VTs") = SandWork()
    AppMain.CurentHM.CTVT = Nothing
  End Sub

  ' The materials sheet's "load average prices" (a .gvl file chosen in the open box): the sand's new price stays in
  ' the sheet and reaches the item's works and the materials summary tab (10 m3 x 0.5 x 150).
  <Fact>
  Public Sub AverageMaterialPricesLoadedFromAFileReachTheMaterialsSummary()
    NewProjectWithSand()
    Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "gvl" & Guid.NewGuid().ToString("N") & ".gvl")
    Dim src As New RenreDex.GridGiaVLQT
    Dim p As DataRow = src.Data.NewRow
    p("MSVT") = "A01" : p("TenVT") = "Cát vàng" : p("DVTinh") = "m3" : p("GiaTB") = "150" : p("Nhom") = "VL" : p("RowIndex") = 4
    src.Data.Rows.Add(p)
    RenreDex.GiaTBIO.mGiaTBIO.SaveGiaTB(src.Data, "MSVT", "TenVT", "DVTinh", "GiaTB", "VL", file)
    Dim Frm As New Windows.Forms.Form With {.Width = 1000, .Height = 700}
    Dim answer As New Windows.Forms.Timer With {.Interval = 100}
    AddHandler answer.Tick,
      Sub()
        For Each b As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToList()
          If b.GetType.Name <> "DialogForm" Then Continue For
          b.Controls.OfType(Of Windows.Forms.ComboBox).First(Function(c) c.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDown).Text = file
          b.AcceptButton.PerformClick()
        Next
      End Sub
    Try
      Dim u As RenreDex.uVatLieuQT = MaterialsOnScreen(Frm)
      answer.Start()
      Assert.Equal("", BoxesShownBy(Sub() u.GridGiaVL1.mnu_LoadGiaTB.PerformClick(), True))
      answer.Stop()
      Assert.Equal(150.0, CDbl(u.GridGiaVL1.Data.Select("MSVT='A01'")(0)("GiaTB")))
      Assert.Equal(150.0, New cHPCV(CStr(AppMain.CurentHM.TLData(5)("VTs"))).VatLieuCs(0).GiaTB)
      u.Tab_Main.SelectedIndex = 1
      Dim vl As DataRow = u.GridTHVL1.Data.Select("MSVT='A01'")(0)
      Assert.Equal(150.0, CDbl(vl("GiaTB")))
      Assert.Equal(750.0, CDbl(vl("TTGiaTB")))
    Finally
      answer.Dispose()
      Frm.Dispose()
      AppMain.StartUpOK = False
      IO.File.Delete(file)
    End Try
  End Sub

  ' Project > automatic average prices for materials: item 2's materials tab takes the sand's average price that item
  ' 1 keeps, in its sheet and its works, and fills once (its fill handed the prices on and filled again, without end).
  <Fact>
  Public Sub WithAutomaticAveragePricesAnItemsMaterialsTabTakesThePriceOfTheItemAbove()
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    AppMain.DA.CongTrinh.HangMucs.Add(New cHangMuc("") With {.TLData = New RenreDex.Zendaria.WelroVan.cTLData(10)})
    AppMain.DA.CongTrinh.TuDongLayGiaTBTuCacHMTren_VL = True
    ' Item 1's sheet kept 150 for the sand (its average prices by code).
    AppMain.DA.CongTrinh.HangMucs(0).GiaTBs.Add("A01", 150.0)
    AppMain.HMIndex = 1
    Dim r As DataRow = AppMain.CurentHM.TLData(5)
    r("MSCV") = "AF.11111" : r("KL") = "10" : r("VTs") = SandWork()
    AppMain.CurentHM.CTVT = Nothing
    Dim Frm As New Windows.Forms.Form With {.Width = 1000, .Height = 700}
    Try
      Dim u As RenreDex.uVatLieuQT = Nothing
      Assert.Equal("", BoxesShownBy(Sub() u = MaterialsOnScreen(Frm), True))
      Assert.Equal(150.0, CDbl(u.GridGiaVL1.Data.Select("MSVT='A01'")(0)("GiaTB")))
      Assert.Equal(150.0, New cHPCV(CStr(AppMain.CurentHM.TLData(5)("VTs"))).VatLieuCs(0).GiaTB)
      Assert.Equal(150.0, CDbl(AppMain.MyGD.GiaTBs("A01")))
    Finally
      Frm.Dispose()
      AppMain.StartUpOK = False
      AppMain.HMIndex = 0
    End Try
  End Sub

  ' The same switches for labour and machines: item 2's labour and machine tabs take item 1's average prices, their
  ' site prices follow (the default methods take the average price) and reach the works; item 1's prices stay its own.
  <Fact>
  Public Sub WithAutomaticAveragePricesTheLabourAndMachineTabsPriceTheWorksByTheItemAbove()
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    AppMain.DA.CongTrinh.HangMucs.Add(New cHangMuc("") With {.TLData = New RenreDex.Zendaria.WelroVan.cTLData(10)})
    AppMain.DA.CongTrinh.TuDongLayGiaTBTuCacHMTren_NC = True
    AppMain.DA.CongTrinh.TuDongLayGiaTBTuCacHMTren_M = True
    AppMain.DA.CongTrinh.HangMucs(0).GiaTBs.Add("N1307", 250000.0)
    AppMain.DA.CongTrinh.HangMucs(0).GiaTBs.Add("M101", 900.0)
    AppMain.HMIndex = 1
    Dim r As DataRow = AppMain.CurentHM.TLData(5)
    r("MSCV") = "AF.11111" : r("KL") = "10"
    r("VTs") = "§¿§¿" & New ElriNia.cHP("", "N1307", "", "Nhân công 3,5/7", "công", 2, 200000, 200000, 200000, "NC", "", "", "").ToStrX & "§¿" &
      New ElriNia.cHP("", "M101", "", "Máy trộn", "ca", 0.1, 500, 500, 500, "M", "", "", "").ToStrX
    AppMain.CurentHM.CTVT = Nothing
    Dim ed As New RenreDex.uHMEditor With {.Dock = Windows.Forms.DockStyle.Fill}
    Dim Frm As New Windows.Forms.Form
    Try
      AppMain.StartUpOK = True
      Frm.Controls.Add(ed)
      Frm.Show()
      Assert.Equal("", BoxesShownBy(Sub()
                                      ed.TabControl_Content.SelectedIndex = 2
                                      ed.TabControl_Content.SelectedIndex = 3
                                    End Sub, True))
      Dim work As New cHPCV(CStr(AppMain.CurentHM.TLData(5)("VTs")))
      Assert.Equal({250000.0, 250000.0}, {work.NhanCongs(0).GiaTB, work.NhanCongs(0).GiaHT})
      Assert.Equal({900.0, 900.0}, {work.Mays(0).GiaTB, work.Mays(0).GiaHT})
      Assert.Equal(2, AppMain.DA.CongTrinh.HangMucs(0).GiaTBs.Count)
    Finally
      Frm.Dispose()
      AppMain.StartUpOK = False
      AppMain.HMIndex = 0
    End Try
  End Sub

  ' The machine sheet of item 2 on "average price x coefficient" with automatic average prices: the price taken from
  ' item 1 leaves the machine's "average x coefficient" cell with its value and the formula of the sheet's own columns,
  ' average price (H) times coefficient (I).
  <Fact>
  Public Sub AMachinePriceTakenFromTheItemAboveKeepsTheSheetsFormulaForAverageTimesCoefficient()
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    AppMain.DA.CongTrinh.HangMucs.Add(New cHangMuc("") With {.TLData = New RenreDex.Zendaria.WelroVan.cTLData(10)})
    AppMain.DA.CongTrinh.TuDongLayGiaTBTuCacHMTren_M = True
    AppMain.DA.CongTrinh.HangMucs(0).GiaTBs.Add("M101", 900.0)
    AppMain.HMIndex = 1
    AppMain.CurentHM.May_CachTinhGiaMay = BrameNix.mEnums.CachTinhGiaMayEnum.NhanHeSo
    Dim r As DataRow = AppMain.CurentHM.TLData(5)
    r("MSCV") = "AF.11111" : r("KL") = "10"
    r("VTs") = "§¿§¿§¿" & New ElriNia.cHP("", "M101", "", "Máy trộn", "ca", 0.1, 500, 500, 500, "M", "", "", "").ToStrX
    AppMain.CurentHM.CTVT = Nothing
    Dim ed As New RenreDex.uHMEditor With {.Dock = Windows.Forms.DockStyle.Fill}
    Dim Frm As New Windows.Forms.Form
    Try
      AppMain.StartUpOK = True
      Frm.Controls.Add(ed)
      Frm.Show()
      Assert.Equal("", BoxesShownBy(Sub() ed.TabControl_Content.SelectedIndex = 3, True))
      Dim m As DataRow = ed.UMay1.GridGiaM1.Data.Select("MSVT='M101'")(0), Row As Integer = CInt(m("RowIndex")) + 1
      Assert.Equal("900" & sp_iCell & "=H" & Row & "*I" & Row, CStr(m("GiaTBxHS")))
    Finally
      Frm.Dispose()
      AppMain.StartUpOK = False
      AppMain.HMIndex = 0
    End Try
  End Sub

  ' The item editor: a work typed on the quantities tab after the item's lists were made (the tab on screen) is on the
  ' materials tab once shown.
  <Fact>
  Public Sub AWorkTypedOnTheQuantitiesTabIsOnTheMaterialsTab()
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    AppMain.HMIndex = 0
    Dim ed As New RenreDex.uHMEditor With {.Dock = Windows.Forms.DockStyle.Fill}
    Dim Frm As New Windows.Forms.Form
    Try
      AppMain.StartUpOK = True
      Frm.Controls.Add(ed)
      Frm.Show()
      ed.HM = AppMain.CurentHM
      Assert.Equal(0, AppMain.CurentHM.CTVT.Data.Rows.Count)
      Dim r As DataRow = AppMain.CurentHM.TLData(5)
      r("MSCV") = "AF.11111" : r("KL") = "10" : r("VTs") = SandWork()
      ed.TabControl_Content.SelectedIndex = 1
      Assert.Equal(1, ed.UVatLieu1.GridGiaVL1.Data.Select("MSVT='A01'").Length)
    Finally
      Frm.Dispose()
      AppMain.StartUpOK = False
    End Try
  End Sub

  ' The labour sheet's menu opens with "take the average prices from the items above" showing the project's switch (off
  ' in a new project), so the first click turns it on.
  <Fact>
  Public Sub TheLabourSheetsAutomaticPriceSwitchShowsItsStateSoAClickTurnsItOn()
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    AppMain.DA.CongTrinh.HangMucs.Add(New cHangMuc("") With {.TLData = New RenreDex.Zendaria.WelroVan.cTLData(10)})
    AppMain.HMIndex = 1
    Try
      Dim g As New RenreDex.GridGiaNCQT
      g.CMS_Grid.Show(g, Drawing.Point.Empty)
      Assert.False(g.mnu_TuDongLayGiaTBTuCacHMTren.Checked)
      g.mnu_TuDongLayGiaTBTuCacHMTren.PerformClick()
      Assert.True(AppMain.DA.QuyetToans.TuDongLayGiaTBTuCacHMTren_NC)
    Finally
      AppMain.HMIndex = 0
    End Try
  End Sub

  ' The materials sheet's menu shows the project's materials switch (Project menu, on here) ticked, and a click there
  ' turns the project's switch off.
  <Fact>
  Public Sub TheMaterialsSheetsAutomaticPriceSwitchShowsAndSetsTheProjectsSwitch()
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    AppMain.DA.CongTrinh.HangMucs.Add(New cHangMuc("") With {.TLData = New RenreDex.Zendaria.WelroVan.cTLData(10)})
    AppMain.DA.CongTrinh.TuDongLayGiaTBTuCacHMTren_VL = True
    AppMain.HMIndex = 1
    Try
      Dim g As New RenreDex.GridGiaVLQT
      g.CMS_Grid.Show(g, Drawing.Point.Empty)
      Assert.True(g.mnu_TuDongLayGiaTBTuCacHMTren.Checked)
      Assert.Equal("", BoxesShownBy(Sub() g.mnu_TuDongLayGiaTBTuCacHMTren.PerformClick(), True))
      Assert.False(AppMain.DA.CongTrinh.TuDongLayGiaTBTuCacHMTren_VL)
    Finally
      AppMain.HMIndex = 0
    End Try
  End Sub

  ' A price typed on the materials price sheet, then the quantities sheet's "work the unit prices out again" by the
  ' average prices: the item's cost summary (the shipped default template) takes the quantities sheet's materials total
  ' (10 m3 x 0.5 x 150), not the works' base prices (500), and its direct cost follows.
  <Fact>
  Public Sub TheCostSummaryTakesTheQuantitiesSheetsTotalsAtThePricesSet()
    NewProjectWithSand()
    AppMain.CurentHM.MauTHKPHM = New RenreDex.Zendaria.cMauTHKPHM
    AppMain.CurentHM.MauTHKPHM.Open(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(PriceSheetTests).Assembly.Location), "..", "Data", "MauTHKPHM", "Mac dinh.kphm"))
    Dim Frm As New Windows.Forms.Form With {.Width = 1000, .Height = 700}
    Dim answer As New Windows.Forms.Timer With {.Interval = 100}
    AddHandler answer.Tick,
      Sub()
        For Each b As RenreDex.frmTinhLaiDG In Windows.Forms.Application.OpenForms.OfType(Of RenreDex.frmTinhLaiDG).ToList()
          b.opt_GiaTB.Checked = True
          b.AcceptButton.PerformClick()
        Next
      End Sub
    Try
      Dim g As RenreDex.GridGiaVLQT = MaterialsOnScreen(Frm).GridGiaVL1
      g.GotoCell(CInt(g.Data.Select("MSVT='A01'")(0)("RowIndex")), g.ColIndex_GiaTB)
      g.BeginEdit(False) : g.txt_Focus.Text = "150" : g.EndEdit()
      Dim ed As RenreDex.uHMEditor = CType(Frm.Controls(0), RenreDex.uHMEditor)
      ed.TabControl_Content.SelectedIndex = 0
      answer.Start()
      Assert.Equal("", BoxesShownBy(Sub() ed.UTienLuong1.GridTL1.mnu_TinhLaiDG.PerformClick(), True))
      answer.Stop()
      Assert.Equal(750.0, CDbl(AppMain.CurentHM.TLData(5)("GTVL")))
      ed.TabControl_Content.SelectedIndex = 5
      Dim Amount = Function(k As String) MiraLio.GetCellDouble(CStr(ed.UTHKPHM1.GridTHKPHM1.Data.Select("KyHieu='" & k & "'")(0)("ThanhTien")), 0)
      Assert.Equal(750.0, Amount("VL"), 6)
      Assert.Equal(750.0, Amount("T"), 6)
    Finally
      answer.Dispose()
      Frm.Dispose()
      AppMain.StartUpOK = False
    End Try
  End Sub

  ' The materials price sheet on screen, the selection on the sand's average price: a click on the base price cell left
  ' of it selects that cell, a price typed there is the sand's base price, and the right arrow goes back to the average
  ' price (over the hidden columns), with no error box (the click left the selection where it was).
  <Fact>
  Public Sub AClickOnAMaterialsCellSelectsItSoAPriceTypedGoesThere()
    NewProjectWithSand()
    Dim Frm As New Windows.Forms.Form With {.Width = 1000, .Height = 700}
    Try
      Dim g As RenreDex.GridGiaVLQT = MaterialsOnScreen(Frm).GridGiaVL1
      Dim Sand As DataRow = g.Data.Select("MSVT='A01'")(0)
      g.GotoCell(CInt(Sand("RowIndex")), g.ColIndex_GiaTB)
      Dim Cell As Drawing.Rectangle = g.RangeSelected.Rectangle
      Dim Fire = Function(Name As String) GetType(Windows.Forms.Control).GetMethod(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
      Assert.Equal("", BoxesShownBy(Sub()
                                      For Each Name As String In {"OnMouseDown", "OnMouseUp"}
                                        Fire(Name).Invoke(g.Pic_Main, {New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 1, Cell.Left - 10, Cell.Top + Cell.Height \ 2, 0)})
                                      Next
                                      Fire("OnKeyPress").Invoke(g.txt_Focus, {New Windows.Forms.KeyPressEventArgs("9"c)})
                                      g.txt_Focus.Text = "90"
                                      Fire("OnKeyDown").Invoke(g.txt_Focus, {New Windows.Forms.KeyEventArgs(Windows.Forms.Keys.Enter)})
                                      Fire("OnKeyDown").Invoke(g.txt_Focus, {New Windows.Forms.KeyEventArgs(Windows.Forms.Keys.Right)})
                                    End Sub, True))
      Assert.Equal(90.0, CDbl(Sand("GiaGoc")))
      Assert.Equal({CInt(Sand("RowIndex")), g.ColIndex_GiaTB}, {g.RangeSelected.RowIndex, g.RangeSelected.ColumnIndex})
    Finally
      Frm.Dispose()
      AppMain.StartUpOK = False
    End Try
  End Sub

  ' A drag on the sand's row from its road freight to its total freight selects the hidden freight columns between them;
  ' a right click on that selection keeps it, so the sheet's menu "Hiện cột ẩn" shows the river freight column.
  <Fact>
  Public Sub ARightClickOnSelectedMaterialsCellsKeepsThemForTheSheetsMenu()
    NewProjectWithSand()
    Dim Frm As New Windows.Forms.Form With {.Width = 1000, .Height = 700}
    Try
      Dim g As RenreDex.GridGiaVLQT = MaterialsOnScreen(Frm).GridGiaVL1
      Dim Row As Integer = CInt(g.Data.Select("MSVT='A01'")(0)("RowIndex"))
      Dim At = Function(c As Integer) As Drawing.Point
                 g.GotoCell(Row, c)
                 Return g.RangeSelected.Rectangle.Location + New Drawing.Size(5, 5)
               End Function
      Dim Road As Drawing.Point = At(g.ColIndex_CuocOto), Total As Drawing.Point = At(g.ColIndex_TongCuocVC)
      Dim Mouse = Sub(Name As String, b As Windows.Forms.MouseButtons, p As Drawing.Point) GetType(Windows.Forms.Control).GetMethod(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g.Pic_Main, {New Windows.Forms.MouseEventArgs(b, 1, p.X, p.Y, 0)})
      Mouse("OnMouseDown", Windows.Forms.MouseButtons.Left, Road)
      Mouse("OnMouseMove", Windows.Forms.MouseButtons.Left, Total)
      Mouse("OnMouseUp", Windows.Forms.MouseButtons.Left, Total)
      Mouse("OnMouseDown", Windows.Forms.MouseButtons.Right, Road)
      g.mnu_ColumnShow.PerformClick()
      Assert.Equal(75, g.ColWidths(g.ColIndex_CuocDuongSong))
    Finally
      Frm.Dispose()
      AppMain.StartUpOK = False
    End Try
  End Sub

  ' A new project whose first item holds a work of Count materials, V0001 on.
  Private Shared Sub NewProjectWithMaterials(ByVal Count As Integer)
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    AppMain.HMIndex = 0
    Dim hpcv As New cHPCV("") With {.VatLieuCs = Enumerable.Range(1, Count).Select(Function(i) New ElriNia.cHP("", "V" & i.ToString("0000"), "", "Vật liệu " & i, "kg", 1, 100, 100, 100, "VL", "", "", "")).ToArray()}
    Dim r As DataRow = AppMain.CurentHM.TLData(5)
    r("MSCV") = "AF.11111" : r("KL") = "10" : r("VTs") = hpcv.ToStrX
    AppMain.CurentHM.CTVT = Nothing
  End Sub

  ' The materials sheet on screen with 40 materials, more than it shows: Down from the last row drawn goes on down and
  ' the view scrolls with it, Up goes back up, and the row selected stays among the rows drawn, with no error box.
  <Fact>
  Public Sub UpAndDownOnTheMaterialsSheetScrollItSoTheSelectedRowStaysInView()
    NewProjectWithMaterials(40)
    Dim Frm As New Windows.Forms.Form With {.Width = 1000, .Height = 700}
    Try
      Dim g As RenreDex.GridGiaVLQT = MaterialsOnScreen(Frm).GridGiaVL1
      Dim LastDrawn = Function() g.StartRow + g.ViewDataRowCount - 1
      Dim Press = Sub(k As Windows.Forms.Keys)
                    Assert.Equal("", BoxesShownBy(Sub() GetType(Windows.Forms.Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g.txt_Focus, {New Windows.Forms.KeyEventArgs(k)}), True))
                    Assert.InRange(g.RangeSelected.RowIndex, Math.Max(g.StartRow, 4), LastDrawn())
                  End Sub
      Dim Last As Integer = LastDrawn()
      g.GotoCell(Last, g.ColIndex_GiaTB)
      For i As Integer = 1 To 5
        Press(Windows.Forms.Keys.Down)
      Next
      Assert.Equal(Last + 5, g.RangeSelected.RowIndex)
      Assert.True(g.StartRow > 0)
      For i As Integer = 1 To Last + 5
        Press(Windows.Forms.Keys.Up)
      Next
      Assert.Equal(4, g.RangeSelected.RowIndex)
    Finally
      Frm.Dispose()
      AppMain.StartUpOK = False
    End Try
  End Sub

  ' The materials sheet on screen with 6 materials, all drawn below the table's title rows: Down from V0002 selects V0003
  ' and the title rows stay in view.
  <Fact>
  Public Sub DownOnAMaterialsSheetShowingEveryRowKeepsItsTitleRowsInView()
    NewProjectWithMaterials(6)
    Dim Frm As New Windows.Forms.Form With {.Width = 1000, .Height = 700}
    Try
      Dim g As RenreDex.GridGiaVLQT = MaterialsOnScreen(Frm).GridGiaVL1
      g.GotoCell(CInt(g.Data.Select("MSVT='V0002'")(0)("RowIndex")), g.ColIndex_GiaTB)
      Assert.Equal("", BoxesShownBy(Sub() GetType(Windows.Forms.Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g.txt_Focus, {New Windows.Forms.KeyEventArgs(Windows.Forms.Keys.Down)}), True))
      Assert.Equal("V0003", g.Data.Select("RowIndex=" & g.RangeSelected.RowIndex)(0)("MSVT"))
      Assert.Equal(0, g.StartRow)
    Finally
      Frm.Dispose()
      AppMain.StartUpOK = False
    End Try
  End Sub

  ' The materials sheet in a window so low that V0004's row is drawn only in part at its bottom: Down from V0003
  ' selects V0004 and scrolls the sheet so that the row is drawn whole.
  <Fact>
  Public Sub DownOntoARowTheWindowCutsScrollsItIntoViewWhole()
    NewProjectWithMaterials(6)
    Dim Frm As New Windows.Forms.Form With {.Width = 1000, .Height = 700}
    Try
      Dim g As RenreDex.GridGiaVLQT = MaterialsOnScreen(Frm).GridGiaVL1
      Dim V4 As Integer = CInt(g.Data.Select("MSVT='V0004'")(0)("RowIndex"))
      g.GotoCell(V4, g.ColIndex_GiaTB)
      Frm.Height -= g.Pic_Main.Height - (g.RangeSelected.Bottom - 10)
      g.GotoCell(V4 - 1, g.ColIndex_GiaTB)
      Assert.Equal("", BoxesShownBy(Sub() GetType(Windows.Forms.Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g.txt_Focus, {New Windows.Forms.KeyEventArgs(Windows.Forms.Keys.Down)}), True))
      Assert.Equal(V4, g.RangeSelected.RowIndex)
      Assert.True(g.StartRow > 0)
      Assert.InRange(g.RangeSelected.Bottom, 0, g.Pic_Main.Height)
    Finally
      Frm.Dispose()
      AppMain.StartUpOK = False
    End Try
  End Sub

  ' A project saved and opened again on the main window is unchanged after its item's materials sheet is shown (Open
  ' and Exit ask nothing), and changed once a price is typed there.
  <Fact>
  Public Sub AnOpenedProjectStaysUnchangedWhenItsMaterialsSheetIsShownAndChangesWhenAPriceIsTyped()
    Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "vl" & Guid.NewGuid().ToString("N") & ".eta")
    Try
      Assert.Equal("", CuocOtoSheetTests.OnMainWindow(
        Sub(f)
          AppMain.DA.SaveAs(file)
          Assert.True(Zendaria.ImportData.ImportData.Import(file, Zendaria.ImportData.ImportData.FileFilterEnum.DuToan_All))
          AppMain.DA.Changed = False
          CuocOtoSheetTests.ShowTab(f, "n_hm0", "GiaVL")
          Assert.False(AppMain.DA.Changed)
          Dim g As RenreDex.GridGiaVLQT = f.UMainContents1.UHMEditor1.UVatLieu1.GridGiaVL1
          g.GotoCell(CInt(g.Data.Select("MSVT='A01'")(0)("RowIndex")), g.ColIndex_GiaTB)
          Dim Key = Function(Name As String) GetType(Windows.Forms.Control).GetMethod(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
          Key("OnKeyPress").Invoke(g.txt_Focus, {New Windows.Forms.KeyPressEventArgs("1"c)})
          g.txt_Focus.Text = "150"
          Key("OnKeyDown").Invoke(g.txt_Focus, {New Windows.Forms.KeyEventArgs(Windows.Forms.Keys.Enter)})
          Assert.True(AppMain.DA.Changed)
        End Sub, {New ElriNia.cHP("", "A01", "", "Cát vàng", "m3", 0.5, 100, 120, 130, "VL", "", "", "")}))
    Finally
      IO.File.Delete(file)
    End Try
  End Sub

  ' Project A0 (both items "Nhập tay", no widths kept) saved; item 2's materials on "Nhân hệ số" and its sheet shown;
  ' File > Open of A0 and a look at item 2's materials sheet leave A0 unchanged (Open and Exit ask nothing).
  <Fact>
  Public Sub AProjectOpenedAfterAnothersMaterialsSheetWasShownStaysUnchangedWhenItsSheetIsShown()
    Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "vl" & Guid.NewGuid().ToString("N") & ".eta")
    Dim Sand = {New ElriNia.cHP("", "A01", "", "Cát vàng", "m3", 0.5, 100, 120, 130, "VL", "", "", "")}
    Try
      Assert.Equal("", CuocOtoSheetTests.OnMainWindow(
        Sub(f)
          AppMain.DA.SaveAs(file)
          AppMain.DA.CongTrinh.HangMucs(1).VL_CachTinhGiaVL = BrameNix.mEnums.CachTinhGiaVLEnum.NhanHeSo
          CuocOtoSheetTests.ShowTab(f, "n_hm1", "GiaVL")
          AppMain.DA.Changed = False
          Assert.Equal("", ExportBoxes(f, file, f.mnu_Open))
          CuocOtoSheetTests.ShowTab(f, "n_hm1", "GiaVL")
          Assert.False(AppMain.DA.Changed)
        End Sub, Sand, Sand))
    Finally
      IO.File.Delete(file)
    End Try
  End Sub

  ' The machine price calculation sheet (direct method) of an item whose work needs the shipped book's mixer M1201,
  ' priced under QD11342015 by the shipped machine table (Data\QD1134.edb, put in the program's Data folder), the
  ' book a copy (the sheet saves the books). Act runs with it on screen; the files go after.
  Private Shared Sub WithMachineSheet(ByVal Act As Action(Of RenreDex.GridTinhGiaMQT))
    Dim Shipped As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(PriceSheetTests).Assembly.Location), "..", "Data")
    Dim Table As String = BrameNix.ZentaLio.PathData() & "QD1134.edb"
    Dim Book As String = IO.Path.Combine(IO.Path.GetTempPath(), "dg" & Guid.NewGuid().ToString("N") & ".dge")
    IO.File.Copy(IO.Path.Combine(Shipped, "QD1134.edb"), Table, True)
    IO.File.Copy(IO.Path.Combine(Shipped, "TinhTP", "HaNoi", "DonGia", "HaNoi_2024.dge"), Book)
    Dim OldBooks = RenreDex.DGCollection.DGCollect
    RenreDex.DGCollection.DGCollect = New RenreDex.Zendaria.EtaData.cDonGiaCollection
    Dim Frm As New Windows.Forms.Form With {.Width = 1000, .Height = 700}
    Try
      Assert.True(RenreDex.DGCollection.DGCollect.Load(Book))
      AppMain.DA = New cDuAn
      AppMain.DA.CreateDefault()
      AppMain.HMIndex = 0
      Dim r As DataRow = AppMain.CurentHM.TLData(5)
      r("MSCV") = "AF.11111" : r("KL") = "10"
      r("VTs") = "§¿§¿§¿" & New ElriNia.cHP("", "M1201", "", "Máy trộn bê tông - dung tích 250 lít", "ca", 0.095, 305000, 305000, 305000, "M", "", "", "").ToStrX
      AppMain.CurentHM.CTVT = Nothing
      Dim g As New RenreDex.GridTinhGiaMQT With {.Dock = Windows.Forms.DockStyle.Fill}
      ' An edit ends through the main window's Save (made before the start is over, as MaterialsOnScreen's).
      RenreDex.My.MyProject.Forms.Form1.Hide()
      AppMain.StartUpOK = True
      Frm.Controls.Add(g)
      Frm.Show()
      g.FillAndDraw()
      Act(g)
    Finally
      Frm.Dispose()
      AppMain.StartUpOK = False
      RenreDex.DGCollection.DGCollect = OldBooks
      IO.File.Delete(Table) : IO.File.Delete(Book)
    End Try
  End Sub

  Private Shared Function MachineRow(ByVal g As RenreDex.GridTinhGiaMQT, ByVal MSVT As String) As DataRow
    Return g.Data.Select("MSVT='" & MSVT & "'")(0)
  End Function

  ' An original price typed for the mixer stays when the sheet fills again (the table's 62,000,000 gave way to it once
  ' only): its depreciation is 70,000,000 x 18% x the recovery coefficient / 200 shifts a year. Its electricity, with no
  ' site price set, is at the book's price (1,622): 10.8 kWh x 1,622 x 1.07 (it was 0).
  <Fact>
  Public Sub AnOriginalPriceTypedForAMachineStaysWhenItsSheetFillsAgain()
    WithMachineSheet(
      Sub(g)
        Assert.Equal(62000000.0, MiraLio.GetCellDouble(CStr(MachineRow(g, "M1201")("Gia")), 0))
        Assert.Equal(10.8 * 1622 * 1.07, MiraLio.GetCellDouble(CStr(MachineRow(g, "Đ")("ThanhTien")), 0), 3)
        g.GotoCell(CInt(MachineRow(g, "M1201")("RowIndex")), g.ColIndex_Gia)
        GetType(RenreDex.GridTinhGiaMQT).GetMethod("BeginEdit", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g, {True})
        g.txt_Focus.Text = "70000000"
        Assert.Equal("", BoxesShownBy(Sub() GetType(Windows.Forms.Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g.txt_Focus, {New Windows.Forms.KeyEventArgs(Windows.Forms.Keys.Enter)}), True))
        g.FillData()
        Assert.Equal(70000000.0, MiraLio.GetCellDouble(CStr(MachineRow(g, "M1201")("Gia")), 0))
        Dim KhauHao As DataRow = MachineRow(g, "CPKhauHao")
        Assert.Equal(70000000.0 * 0.18 * MiraLio.GetCellDouble(CStr(KhauHao("HSPhu")), 0) / 200, MiraLio.GetCellDouble(CStr(KhauHao("ThanhTien")), 0), 3)
      End Sub)
  End Sub

  ' The sheet's menu items "machine prices / operators' labour prices from the database": the files chosen (a packed
  ' price list of machines, code-name-price, and one of labour) price the mixer at 30,000,000 and its operator N1307 at
  ' 300,000, which the operators take by the item's labour average prices.
  <Fact>
  Public Sub MachineAndOperatorPricesComeFromThePriceListFilesChosen()
    WithMachineSheet(
      Sub(g)
        Dim Machines As String = TT152019Tests.PackedFile(".GMayx", {New Object() {"Mã", "Tên", "Giá"}, New Object() {"M1201", "Máy trộn", 30000000.0}})
        Dim Labour As String = TT152019Tests.PackedFile(".GNCx", {New Object() {"Mã", "Tên", "ĐV", "x", "y", "Giá"}, New Object() {"N1307", "Nhân công", "công", 1.0, 1.0, 300000.0}})
        For Each Choice As Object() In {New Object() {g.mnu_GiaMFromEtaCloud, Machines}, New Object() {g.mnu_GiaNCFromEtaCloud, Labour}}
          Dim answer As New Windows.Forms.Timer With {.Interval = 100}
          AddHandler answer.Tick,
            Sub()
              For Each b As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToList()
                If b.GetType.Name <> "DialogForm" Then Continue For
                b.Controls.OfType(Of Windows.Forms.ComboBox).First(Function(c) c.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDown).Text = CStr(Choice(1))
                b.AcceptButton.PerformClick()
              Next
            End Sub
          answer.Start()
          Try
            Assert.Equal("", BoxesShownBy(Sub() CType(Choice(0), Windows.Forms.ToolStripMenuItem).PerformClick(), True))
          Finally
            answer.Dispose()
            IO.File.Delete(CStr(Choice(1)))
          End Try
        Next
        Assert.Equal(30000000.0, MiraLio.GetCellDouble(CStr(MachineRow(g, "M1201")("Gia")), 0))
        Assert.Equal(300000.0, MiraLio.GetCellDouble(CStr(MachineRow(g, "N1307")("Gia")), 0))
      End Sub)
  End Sub

  ' The machine price sheet's method buttons show the method of the item on screen: item 1 chose "Tính trực tiếp", item 2
  ' (still "Nhập tay") shows "Nhập tay" when the editor switches to it, so choosing "Tính trực tiếp" there works at once;
  ' item 1 shows its own method again and leaves the project unchanged.
  <Fact>
  Public Sub TheMachineSheetsMethodButtonsShowTheItemsMethodSoChoosingAnotherWorksAtOnce()
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    AppMain.DA.CongTrinh.HangMucs.Add(New cHangMuc("") With {.TLData = New RenreDex.Zendaria.WelroVan.cTLData(10)})
    Dim ed As New RenreDex.uHMEditor With {.Dock = Windows.Forms.DockStyle.Fill}
    Dim Frm As New Windows.Forms.Form With {.Width = 1000, .Height = 700}
    Dim ShowItem = Sub(i As Integer)
                     AppMain.HMIndex = i
                     ed.HM = AppMain.CurentHM
                     ed.TabControl_Content.SelectedIndex = 3
                   End Sub
    Try
      AppMain.StartUpOK = True
      Frm.Controls.Add(ed)
      Frm.Show()
      Dim g As RenreDex.GridGiaMQT = ed.UMay1.GridGiaM1
      Assert.Equal("", BoxesShownBy(Sub()
                                      ShowItem(0)
                                      g.opt_TrucTiep.PerformClick()
                                      ShowItem(1)
                                    End Sub, True))
      Assert.Equal(BrameNix.mEnums.CachTinhGiaMayEnum.TinhTrucTiepTuNguyenGia, AppMain.DA.CongTrinh.HangMucs(0).May_CachTinhGiaMay)
      Assert.True(g.opt_NhapTay.Checked)
      Assert.Equal("", BoxesShownBy(Sub() g.opt_TrucTiep.PerformClick(), True))
      Assert.Equal(BrameNix.mEnums.CachTinhGiaMayEnum.TinhTrucTiepTuNguyenGia, AppMain.DA.CongTrinh.HangMucs(1).May_CachTinhGiaMay)
      AppMain.DA.CongTrinh.HangMucs(0).May_CachTinhGiaMay = BrameNix.mEnums.CachTinhGiaMayEnum.NhanHeSo
      AppMain.DA.Changed = False
      ShowItem(0)
      Assert.True(g.opt_NhanHeSo.Checked)
      Assert.False(AppMain.DA.Changed)
    Finally
      Frm.Dispose()
      AppMain.StartUpOK = False
      AppMain.HMIndex = 0
    End Try
  End Sub

  ' The labour price sheet's method buttons show the method of the item on screen (book HaNoi_2024, a work on each item):
  ' Móng on "Tính trực tiếp", Thân (still "Nhập tay") shows "Nhập tay" when chosen in the tree, so "Tính trực tiếp"
  ' there prices its worker at once, as Móng's; Móng shows its own method again.
  <Fact>
  Public Sub TheLabourSheetsMethodButtonsShowTheItemsMethodSoChoosingAnotherWorksAtOnce()
    Using t As New ToolBarBookTests
      FenveVia.mThongTinPB.SoHM = 2
      AppMain.DA.CongTrinh.HangMucs.Add(New cHangMuc("") With {.TenHM = "Thân", .TLData = New RenreDex.Zendaria.WelroVan.cTLData(10)})
      t.Main.ULeftPanel1.RefreshInfo()
      t.ChooseBook()
      Dim ed As RenreDex.uHMEditor = t.Main.UMainContents1.UHMEditor1, g As RenreDex.GridGiaNCQT = ed.UNhanCong1.GridGiaNC1
      Dim ShowItem = Sub(i As Integer)
                       t.Main.ULeftPanel1.SelectNode("n_hm" & i)
                       ed.TabControl_Content.SelectedIndex = 2
                     End Sub
      Dim Price = Function() MiraLio.GetCellDouble(CStr(g.Data.Select("MSVT='N1307'")(0)("GiaHT")), 0)
      Try
        Assert.Equal("", BoxesShownBy(Sub()
                                        For i As Integer = 0 To 1
                                          t.Main.ULeftPanel1.SelectNode("n_hm" & i)
                                          t.TypeWork(5, "AF.11111", "2")
                                        Next
                                        ShowItem(0)
                                        g.opt_TrucTiep.PerformClick()
                                      End Sub, True))
        Assert.Equal(157846.0, Price())
        Assert.Equal("", BoxesShownBy(Sub() ShowItem(1), True))
        Assert.True(g.opt_NhapTay.Checked)
        Assert.Equal(195231.0, Price())
        Assert.Equal("", BoxesShownBy(Sub() g.opt_TrucTiep.PerformClick(), True))
        Assert.Equal(157846.0, Price())
        ShowItem(0)
        Assert.True(g.opt_TrucTiep.Checked)
      Finally
        AppMain.DA.CreateDefault() : AppMain.HMIndex = 0
      End Try
    End Using
  End Sub

  ' A project saved with its labour on "Tính trực tiếp" (book HaNoi_2024), opened by File > Open where no book is loaded:
  ' its own book is chosen before its item is worked out, so no box, the worker's price and the labour summary's site
  ' amount are as saved, and the project is unchanged.
  <Fact>
  Public Sub AProjectOpenedWithItsLabourWorkedOutDirectlyIsWorkedOutWithItsOwnBook()
    Using t As New ToolBarBookTests
      t.ChooseBook()
      Dim ed As RenreDex.uHMEditor = t.Main.UMainContents1.UHMEditor1, g As RenreDex.GridGiaNCQT = ed.UNhanCong1.GridGiaNC1
      Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "direct_" & Now.Ticks & ".eta")
      Try
        Assert.Equal("", BoxesShownBy(Sub()
                                        t.TypeWork(5, "AF.11111", "2")
                                        ed.TabControl_Content.SelectedIndex = 2
                                        g.opt_TrucTiep.PerformClick()
                                        ed.TabControl_Content.SelectedIndex = 0
                                      End Sub, True))
        AppMain.DA.FullName = file
        t.Main.mnu_Save.PerformClick()
        t.Main.UToolBar1.cb_TinhTP.SelectedIndex = -1
        RenreDex.DGCollection.DGCollect = New cDonGiaCollection
        Assert.Equal("", ExportBoxes(t.Main, file, t.Main.mnu_Open))
        ed.TabControl_Content.SelectedIndex = 2
        Assert.Equal(157846.0, MiraLio.GetCellDouble(CStr(g.Data.Select("MSVT='N1307'")(0)("GiaHT")), 0))
        ed.UNhanCong1.Tab_Main.SelectedIndex = 1
        Assert.Equal(448282.64, CDbl(ed.UNhanCong1.GridTHNC1.Data.Select("MSVT='SUMVT'")(0)("TTGiaHT")), 2)
        Assert.False(AppMain.DA.Changed)
      Finally
        AppMain.DA.CreateDefault() : AppMain.HMIndex = 0
        IO.File.Delete(file)
      End Try
    End Using
  End Sub

  ' The same project opened by File > Open in a program that has not shown the labour sheet yet: the sheet, once shown,
  ' has the columns of "Tính trực tiếp" (Giá TB hidden, Giá HT 80), as a click on it gives.
  <Fact>
  Public Sub AProjectOpenedWithItsLabourWorkedOutDirectlyShowsThatMethodsColumns()
    Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "directcols_" & Now.Ticks & ".eta")
    Try
      Using t As New ToolBarBookTests
        t.ChooseBook()
        Dim ed As RenreDex.uHMEditor = t.Main.UMainContents1.UHMEditor1
        Assert.Equal("", BoxesShownBy(Sub()
                                        t.TypeWork(5, "AF.11111", "2")
                                        ed.TabControl_Content.SelectedIndex = 2
                                        ed.UNhanCong1.GridGiaNC1.opt_TrucTiep.PerformClick()
                                      End Sub, True))
        AppMain.DA.FullName = file
        t.Main.mnu_Save.PerformClick()
      End Using
      Using t As New ToolBarBookTests
        Dim ed As RenreDex.uHMEditor = t.Main.UMainContents1.UHMEditor1, g As RenreDex.GridGiaNCQT = ed.UNhanCong1.GridGiaNC1
        Assert.Equal("", ExportBoxes(t.Main, file, t.Main.mnu_Open))
        ed.TabControl_Content.SelectedIndex = 2
        Assert.Equal({0, 80}, {g.ColWidths(g.ColIndex_GiaTB), g.ColWidths(g.ColIndex_GiaHT)})
      End Using
    Finally
      AppMain.DA.CreateDefault() : AppMain.HMIndex = 0
      IO.File.Delete(file)
    End Try
  End Sub

  ' A new project from the start, its item on "Nhập tay": its labour and materials sheets, once shown, have the columns
  ' that a click on another method and back on "Nhập tay" gives them, and showing leaves the project unchanged.
  <Fact>
  Public Sub ANewProjectsSheetsShowTheColumnsOfTheirManualEntryMethod()
    Using t As New ToolBarBookTests
      t.ChooseBook()
      Dim ed As RenreDex.uHMEditor = t.Main.UMainContents1.UHMEditor1
      Dim nc As RenreDex.GridGiaNCQT = ed.UNhanCong1.GridGiaNC1, vl As RenreDex.GridGiaVLQT = ed.UVatLieu1.GridGiaVL1
      Dim Shown() As Integer = Nothing
      Assert.Equal("", BoxesShownBy(Sub()
                                      t.TypeWork(5, "AF.11111", "2")
                                      AppMain.DA.Changed = False
                                      ed.TabControl_Content.SelectedIndex = 2
                                      ed.TabControl_Content.SelectedIndex = 1
                                      ed.UVatLieu1.SelectedTabChanged("GiaVL")
                                      Assert.False(AppMain.DA.Changed)
                                      Shown = nc.ColWidths.Concat(vl.ColWidths).ToArray()
                                      ed.TabControl_Content.SelectedIndex = 2
                                      nc.opt_TrucTiep.PerformClick() : nc.opt_NhapTay.PerformClick()
                                      ed.TabControl_Content.SelectedIndex = 1
                                      vl.opt_NhanHeSo.PerformClick() : vl.opt_NhapTay.PerformClick()
                                    End Sub, True))
      Assert.Equal(nc.ColWidths.Concat(vl.ColWidths).ToArray(), Shown)
    End Using
  End Sub

  ' The machine price sheet as the item's screen fills it (book HaNoi_2024, AF.11111 typed): Delete on the first
  ' machine's average price clears that price, and no other row of the sheet changes.
  <Fact>
  Public Sub DeleteOnAMachinesAveragePriceClearsThatPriceAndNoOtherRow()
    Using t As New ToolBarBookTests
      t.ChooseBook()
      Dim ed As RenreDex.uHMEditor = t.Main.UMainContents1.UHMEditor1
      Dim g As RenreDex.GridGiaMQT = ed.UMay1.GridGiaM1
      Dim Prices = Function() g.Data.Select("", "RowIndex").Select(Function(r) r(g.ColIndex_GiaTB)).ToArray()
      Dim Before() As Object = Nothing, Machine As DataRow = Nothing
      Assert.Equal("", BoxesShownBy(Sub()
                                      t.TypeWork(5, "AF.11111", "3.5")
                                      ed.TabControl_Content.SelectedIndex = 3
                                      Machine = g.Data.Select("Nhom='VT'", "RowIndex")(0)
                                      Before = Prices()
                                      g.GotoCell(CInt(Machine("RowIndex")), g.ColIndex_GiaTB)
                                      GetType(Windows.Forms.Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g.txt_Focus, {New Windows.Forms.KeyEventArgs(Windows.Forms.Keys.Delete)})
                                    End Sub, True))
      Assert.NotEqual(0.0, CDbl(Before(CInt(Machine("RowIndex")))))
      Before(CInt(Machine("RowIndex"))) = 0.0
      Assert.Equal(Before.Select(Function(v) CStr(v)), Prices().Select(Function(v) CStr(v)))
    End Using
  End Sub

  ' The labour price sheet as the item's screen fills it (book HaNoi_2024, AF.11111 typed): a price typed into a worker's
  ' average price, ended by Return, prices the work and marks the project changed (File > Exit asks to save).
  <Fact>
  Public Sub ALabourPriceTypedPricesTheWorkAndChangesTheProject()
    Using t As New ToolBarBookTests
      t.ChooseBook()
      Dim ed As RenreDex.uHMEditor = t.Main.UMainContents1.UHMEditor1, g As RenreDex.GridGiaNCQT = ed.UNhanCong1.GridGiaNC1
      Dim Key = Sub(k As Windows.Forms.Keys) GetType(Windows.Forms.Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g.txt_Focus, {New Windows.Forms.KeyEventArgs(k)})
      Assert.Equal("", BoxesShownBy(Sub()
                                      t.TypeWork(5, "AF.11111", "2")
                                      ed.TabControl_Content.SelectedIndex = 2
                                      AppMain.DA.Changed = False
                                      g.GotoCell(CInt(g.Data.Select("MSVT='N1307'")(0)("RowIndex")), g.ColIndex_GiaTB)
                                      Key(Windows.Forms.Keys.D2)
                                      g.txt_Focus.Text = "215000"
                                      Key(Windows.Forms.Keys.Enter)
                                    End Sub, True))
      Assert.Equal(215000.0, New cHPCV(CStr(AppMain.CurentHM.TLData(5)("VTs"))).NhanCongs.First(Function(h) h.MSVT = "N1307").GiaTB)
      Assert.True(AppMain.DA.Changed)
    End Using
  End Sub

  ' The machine price sheet filled again (its own FillData) after a machine work was typed into an item whose list of
  ' materials was worked out while it had no work: the empty list is worked out again and the machine is listed.
  <Fact>
  Public Sub TheMachineSheetFilledAgainListsAMachineTypedAfterTheItemsEmptyListWasWorkedOut()
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    AppMain.HMIndex = 0
    Dim ed As New RenreDex.uHMEditor With {.Dock = Windows.Forms.DockStyle.Fill}
    Dim Frm As New Windows.Forms.Form With {.Width = 1000, .Height = 700}
    Try
      AppMain.StartUpOK = True
      Frm.Controls.Add(ed)
      Frm.Show()
      Dim g As RenreDex.GridGiaMQT = ed.UMay1.GridGiaM1
      Assert.Equal("", BoxesShownBy(Sub()
                                      ed.HM = AppMain.CurentHM
                                      ed.TabControl_Content.SelectedIndex = 3
                                    End Sub, True))
      Assert.Equal(0, AppMain.MyGD.CTVT.Data.Rows.Count)
      Dim hpcv As New cHPCV("")
      hpcv.Mays = {New ElriNia.cHP("", "M101", "", "Máy trộn", "ca", 0.1, 500, 500, 500, "M", "", "", "")}
      AppMain.CurentHM.TLData(5)("MSCV") = "AF.11111" : AppMain.CurentHM.TLData(5)("KL") = "10" : AppMain.CurentHM.TLData(5)("VTs") = hpcv.ToStrX
      Assert.Equal("", BoxesShownBy(Sub() g.FillData(), True))
      Assert.Equal(1, g.Data.Select("MSVT='M101'").Length)
    Finally
      Frm.Dispose()
      AppMain.StartUpOK = False
    End Try
  End Sub

  ' The mixer's norm in the project (under TT062010, which no machine table rewrites) lists first an operator the
  ' project names (its name and price in the project's infos), then the book's N1307: N1307 keeps the price worked out
  ' for it (it took the project's price for its code, 0).
  <Fact>
  Public Sub AMachinesBookOperatorKeepsItsPriceAfterAnOperatorTheProjectNames()
    WithMachineSheet(
      Sub(g)
        Dim Price As Double = MiraLio.GetCellDouble(CStr(MachineRow(g, "N1307")("Gia")), 0)
        Assert.True(Price > 0)
        AppMain.MyGD.VanBanTinhGiaCM = "TT062010"
        RenreDex.Zendaria.Mays.mMays.ChuoiDinhMucMay(AppMain.MyCT, "M1201", "TT062010") = "62000000;200;1;0.18;0.06;0.05///;NX01;1;C;NC;;\\\;N1307;1;C;NC;;\\\;Đ;10.8;C;NL;;"
        AppMain.MyCT.Infos.Item("TenVT.NX01", "", True) = "Thợ lái"
        AppMain.MyCT.Infos.Item("GiaHT.NX01", "", True) = "300000"
        g.FillData()
        Assert.Equal(300000.0, MiraLio.GetCellDouble(CStr(MachineRow(g, "NX01")("Gia")), 0))
        Assert.Equal(Price, MiraLio.GetCellDouble(CStr(MachineRow(g, "N1307")("Gia")), 0))
      End Sub)
  End Sub

  ' Shifts a year typed with a decimal comma for the mixer (as the editor shows a decimal) are 200.5, not 2005.
  <Fact>
  Public Sub ShiftsAYearTypedWithADecimalCommaKeepTheirFraction()
    WithMachineSheet(
      Sub(g)
        g.GotoCell(CInt(MachineRow(g, "M1201")("RowIndex")), g.ColIndex_SoCaTrenNam)
        GetType(RenreDex.GridTinhGiaMQT).GetMethod("BeginEdit", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g, {True})
        g.txt_Focus.Text = "200,5"
        Assert.Equal("", BoxesShownBy(Sub() GetType(Windows.Forms.Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g.txt_Focus, {New Windows.Forms.KeyEventArgs(Windows.Forms.Keys.Enter)}), True))
        g.FillData()
        Assert.Equal(200.5, MiraLio.GetCellDouble(CStr(MachineRow(g, "M1201")("SoCaTrenNam")), 0))
      End Sub)
  End Sub

  ' The machine code map (Data\mapMaMayTT.txt) written with lower-case codes, one of them twice: it loads, and a code
  ' is found whatever its case, by the first of its lines.
  <Fact>
  Public Sub TheMachineCodeMapFindsALowerCaseCodeWrittenTwice()
    Dim f As String = BrameNix.ZentaLio.PathData() & "mapMaMayTT.txt"
    Dim Cache As Reflection.FieldInfo = GetType(RenreDex.MapFileMaMayTT).GetField("_row", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
    IO.File.WriteAllLines(f, {"Mã|TT11", "m101|M1.0101", "m101|M1.0102"})
    Try
      Cache.SetValue(Nothing, Nothing)
      Assert.Equal("M1.0101", RenreDex.MapFileMaMayTT.GetMaTT("M101", 1))
      Assert.Equal("M1.0101", RenreDex.MapFileMaMayTT.GetMaTT("m101", 1))
    Finally
      Cache.SetValue(Nothing, Nothing)
      IO.File.Delete(f)
    End Try
  End Sub

  ' The labour price sheet's Copy (Ctrl+C) of a worker's row from its name across its prices: the prices are given with
  ' the decimal comma, the name as it is.
  <Fact>
  Public Sub ALabourRowCopiedFromItsNameAcrossItsPricesGivesThePricesWithTheDecimalComma()
    Dim g As New RenreDex.GridGiaNCQT
    g.Data.Rows.Add("", "1", "N1307", "Nhân công 3.5/7", "công", "200000.5", "250000.5", "", "", "", "NC", 4, 0, "", "", "")
    g.RangeSelected = New MiraLio.WelroVan.Range(4, g.ColIndex_TenVT, 1, 4)
    g.Copy()
    Assert.Equal("Nhân công 3.5/7" & vbTab & "công" & vbTab & "200000,5" & vbTab & "250000,5", Windows.Forms.Clipboard.GetText())
  End Sub

  ' The machine price sheet as the item's screen fills it (book HaNoi_2024, AF.11111 typed): Ctrl+X on the first
  ' machine's average price puts that price on the clipboard, as Copy gives it, and clears it.
  <Fact>
  Public Sub CtrlXOnAMachinesAveragePricePutsItOnTheClipboardAndClearsIt()
    Using t As New ToolBarBookTests
      t.ChooseBook()
      Dim ed As RenreDex.uHMEditor = t.Main.UMainContents1.UHMEditor1
      Dim g As RenreDex.GridGiaMQT = ed.UMay1.GridGiaM1
      Dim Copied As String = "", Machine As DataRow = Nothing
      Assert.Equal("", BoxesShownBy(Sub()
                                      t.TypeWork(5, "AF.11111", "3.5")
                                      ed.TabControl_Content.SelectedIndex = 3
                                      Machine = g.Data.Select("Nhom='VT'", "RowIndex")(0)
                                      g.GotoCell(CInt(Machine("RowIndex")), g.ColIndex_GiaTB)
                                      g.Copy()
                                      Copied = Windows.Forms.Clipboard.GetText()
                                      Windows.Forms.Clipboard.Clear()
                                      WithCtrlDown(Sub() GetType(Windows.Forms.Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g.txt_Focus, {New Windows.Forms.KeyEventArgs(Windows.Forms.Keys.X Or Windows.Forms.Keys.Control)}))
                                    End Sub, True))
      Assert.NotEqual(0.0, MiraLio.GetCellDouble(Copied, 0))
      Assert.Equal(Copied, Windows.Forms.Clipboard.GetText())
      Assert.Equal(0.0, CDbl(Machine(g.ColIndex_GiaTB)))
    End Using
  End Sub

  ' Holds Ctrl down for Act as Mono's X11 keyboard gives it to Control.ModifierKeys (My.Computer.Keyboard.CtrlKeyDown).
  Private Shared Sub WithCtrlDown(ByVal Act As Action)
    Dim Flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.Instance
    Dim Keyboard As Object = GetType(Windows.Forms.Control).Assembly.GetType("System.Windows.Forms.XplatUIX11").GetField("Keyboard", Flags).GetValue(Nothing)
    Dim KeyStates() As Byte = CType(Keyboard.GetType().GetField("key_state_table", Flags).GetValue(Keyboard), Byte())
    KeyStates(&H11) = &H80
    Try
      Act()
    Finally
      KeyStates(&H11) = 0
    End Try
  End Sub

  ' The machine, labour and machine price supplement sheets on screen, once the program has started, draw and say so.
  <Fact>
  Public Sub ThePriceSheetsOnScreenReportTheirDrawingDone()
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    AppMain.HMIndex = 0
    For Each g As Windows.Forms.Control In New Windows.Forms.Control() {New RenreDex.GridGiaMQT, New RenreDex.GridGiaNCQT, New RenreDex.GridBGCMQT}
      Dim Frm As New Windows.Forms.Form With {.Width = 1000, .Height = 600}
      Try
        AppMain.StartUpOK = True
        g.Dock = Windows.Forms.DockStyle.Fill
        Frm.Controls.Add(g)
        Frm.Show()
        Dim Drawn As Boolean
        Assert.Equal("", BoxesShownBy(Sub() Drawn = CallByName(g, "Draw", CallType.Method), True))
        Assert.True(Drawn, g.GetType.Name)
      Finally
        Frm.Dispose()
        AppMain.StartUpOK = False
      End Try
    Next
  End Sub
End Class
