Imports RenreDex.Zendaria.EtaData
Imports RenreDex.Zendaria.WelroVan
Imports Xunit

' The project data model of 005.
Public Class DuAnTests

  <Fact>
  Public Sub AProjectSavedAndOpenedAgainGivesBackItsWorksItemsAndQuantities()
    ' A Guid in the name gives each run its own temporary project file.
    Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "da" & Guid.NewGuid().ToString("N") & ".eta")
    Dim da As New cDuAn
    da.CreateDefault()
    da.CongTrinh.TenCT = "Nhà làm việc"
    Dim hm As cHangMuc = da.CongTrinh.HangMucs(0)
    hm.TenHM = "Phần móng"
    ' cTLData(0) starts with no rows, so the two rows RowAdd gives are the table's only rows,
    ' which is why the reopened RowCount is 2.
    hm.TLData = New cTLData(0)
    Dim rows() As DataRow = hm.TLData.RowAdd(-1, 2)
    rows(0)("MSCV") = "AB.11312" : rows(0)("TenCV") = "Đào móng" : rows(0)("DVTinh") = "m3" : rows(0)("KL") = "12.5"
    hm.MauTHKPHM = New RenreDex.Zendaria.cMauTHKPHM With {.TenMau = "Mặc định"}
    Assert.True(da.SaveAs(file))
    ' SaveAs also records the saved path as the project's FullName.
    Assert.Equal(file, da.FullName)

    Dim back As New cDuAn
    Assert.True(back.Open(file))
    Assert.Equal("Nhà làm việc", back.CongTrinh.TenCT)
    Assert.Equal(1, back.CongTrinh.HangMucs.Count)
    Dim hm2 As cHangMuc = back.CongTrinh.HangMucs(0)
    Assert.Equal("Phần móng", hm2.TenHM)
    ' The item keeps its cost template's name (the project-wide analysis reads it).
    Assert.Equal("Mặc định", hm2.TenMauTHKPHM)
    ' The second row, never filled, still comes back, so empty rows are kept.
    Assert.Equal(2, hm2.TLData.RowCount)
    Assert.Equal("AB.11312", hm2.TLData(0)("MSCV"))
    Assert.Equal("12.5", hm2.TLData(0)("KL"))
    IO.File.Delete(file)
  End Sub

  <Fact>
  Public Sub TheQuantityOfARowIsTheProductOfItsFilledDimensionsAndZeroWithoutAny()
    Dim tl As New cTLData(1)
    Dim r As DataRow = tl(0)
    ' Rong "0" counts as unfilled, so the product is 2*3*0.5 = 3 and the expression leaves the
    ' zero out.
    r("SoCK") = "2" : r("Dai") = "3" : r("Rong") = "0" : r("Cao") = "0.5"
    Dim bieuThuc As String = ""
    Assert.Equal(3.0, tl.ProductDaiRongCao(r, bieuThuc), 6)
    Assert.Equal("2*3*0.5", bieuThuc)
    ' A fresh row has no dimension filled, and the product gives 0 rather than 1.
    Assert.Equal(0.0, tl.ProductDaiRongCao(tl.RowAdd()(0)))
  End Sub

  <Fact>
  Public Sub AGroupRunsToTheNextGroupHeaderAndCollapsesAsOne()
    Dim tl As New cTLData(5)
    ' "Ñ" in MSCV marks rows 0 and 3 of the five as group headers.
    tl(0)("MSCV") = "Ñ" : tl(3)("MSCV") = "Ñ"
    ' Each header's last row is written into its DVTinh as text. Group 0 ends at row 2, before the
    ' next header, and group 3 ends at row 4, the table's last row.
    tl.ResetGroupsLastRow()
    Assert.Equal("2", tl(0)("DVTinh"))
    Assert.Equal("4", tl(3)("DVTinh"))
    Assert.Equal(0, tl.GetParentGroup(2))
    Assert.Equal(3, tl.GetParentGroup(4))
    ' Collapsing through row 1 marks only its header, row 0, with Height -1, while header 3 keeps
    ' Height 0.
    tl.Collapse(1)
    Assert.Equal(-1, tl(0)("Height"))
    Assert.Equal(0, tl(3)("Height"))
    tl.Expand(-1)
    Assert.Equal(0, tl(0)("Height"))
  End Sub

  <Fact>
  Public Sub ADefaultValueSavedIsReadBackAtTheNextStart()
    ' The global settings are kept here so the Finally block can put them back for other tests.
    Dim kept As MiraLio.EtaData.StringHash = RenreDex.AppMain.Settings_ini
    Try
      ' A phase's choice is also the default value (Settings.ini) for phases that keep none.
      Dim gd As New RenreDex.Zendaria.ZendariaData.cGiaiDoan()
      gd.TuDongNoiSuyNguyenGiaGoc = False
      ' With an empty settings hash, SetBasicSettings has to take the value the setter saved, so a
      ' new phase starts with False.
      RenreDex.AppMain.Settings_ini = New MiraLio.EtaData.StringHash("")
      RenreDex.mForm1.SetBasicSettings()
      Assert.False(New RenreDex.Zendaria.ZendariaData.cGiaiDoan().TuDongNoiSuyNguyenGiaGoc)
    Finally
      ' Deleting the Settings.ini the setter wrote keeps False from reaching later tests.
      IO.File.Delete(BrameNix.ZentaLio.PathData() & "Settings.ini")
      RenreDex.AppMain.Settings_ini = kept
    End Try
  End Sub

  ' A phase's chosen manual freight table comes back with the phase.
  <Fact>
  Public Sub APhaseKeepsItsManualFreightTableThroughItsText()
    Dim gd As New RenreDex.Zendaria.ZendariaData.cGiaiDoan()
    gd.VL_TenBangCuocTC = "Mau_CuocTC"
    ' DataClass() gives the phase as data, and the constructor rebuilds a phase from it, so the
    ' table name must survive that round trip.
    Assert.Equal("Mau_CuocTC", New RenreDex.Zendaria.ZendariaData.cGiaiDoan(gd.DataClass()).VL_TenBangCuocTC)
  End Sub

End Class
