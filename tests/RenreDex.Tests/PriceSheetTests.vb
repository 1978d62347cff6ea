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

End Class
