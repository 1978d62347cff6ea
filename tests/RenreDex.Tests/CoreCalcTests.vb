Imports RenreDex.Zendaria.EtaData
Imports RenreDex.Zendaria.WelroVan
Imports Xunit

' The item's materials list (cCTVT) and the quantities sheet's sums (cTLData.CalcSheet).
Public Class CoreCalcTests

  Private Shared Function Norms(ByVal ParamArray hps() As ElriNia.cHP) As String
    Dim hpcv As New cHPCV("")
    hpcv.VatLieuCs = hps.Where(Function(h) h.LoaiHP = "VL").ToArray
    hpcv.NhanCongs = hps.Where(Function(h) h.LoaiHP = "NC").ToArray
    If hpcv.NhanCongs.Length = 0 Then hpcv.NhanCongs = Nothing
    Return hpcv.ToStrX
  End Function

  Private Shared Function Item(ByVal msvt As String, ByVal loai As String, ByVal dinhMuc As Double) As ElriNia.cHP
    Return New ElriNia.cHP("", msvt, "", msvt & " name", "kg", dinhMuc, 100, 100, 100, loai, "", "", "")
  End Function

  <Fact>
  Public Sub AMaterialOfTwoWorksCountsInEachWithItsQuantityTimesNormAndCoefficient()
    Dim tl As New cTLData(2)
    tl(0)("MSCV") = "AF.1" : tl(0)("KL") = "10" : tl(0)("VTs") = Norms(Item("XM", "VL", 0.5), Item("N1", "NC", 2))
    tl(1)("MSCV") = "AF.2" : tl(1)("KL") = "4" : tl(1)("HSVL") = "1.5" : tl(1)("VTs") = Norms(Item("XM", "VL", 2))
    Dim ct As New cCTVT(tl)
    Dim xm() As DataRow = ct.Data.Select("(LoaiHP='VL')AND(MSVT='XM')AND(VTGroup<>'TT')", "DongTL")
    Assert.Equal(2, xm.Length)
    Assert.Equal(5.0, CDbl(xm(0)("KL")), 6)
    Assert.Equal(12.0, CDbl(xm(1)("KL")), 6)
    Assert.Equal("1", xm(1)("DongTL"))
    Assert.Equal(17.0, CDbl(ct.Data.Compute("Sum(KL)", "MSVT='XM'")), 6)
    Assert.Equal(20.0, CDbl(ct.Data.Select("LoaiHP='NC'")(0)("KL")), 6)
  End Sub

  <Fact>
  Public Sub AWorksQuantityIsTheSumOfItsDetailRowsAndItsAmountQuantityTimesUnitPrice()
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    Dim tl As New cTLData(3)
    tl(0)("MSCV") = "AF.1" : tl(0)("KL") = "=SUM(L2:L3)" : tl(0)("DGVL") = "1000"
    tl(1)("SoCK") = "2" : tl(1)("Dai") = "3"
    tl(2)("Dai") = "4.5"
    tl.CalcSheet(-1)
    Assert.Equal(10.5, MiraLio.GetCellDouble(CStr(tl(0)("KL"))), 6)
    Assert.Equal(10500.0, BrameNix.Converts.ToDbl(tl(0)("GTVL"), -1), 6)
    Assert.Equal(0.0, BrameNix.Converts.ToDbl(tl(0)("GTNC"), -1), 6)
  End Sub

  ' A percent in a quantity's description divides its own number only, also when it is a divisor.
  <Fact>
  Public Sub APercentDivisorInAQuantitysDescriptionDividesByItsOwnValue()
    Dim dg As New ElriNia.cDienGiaiKL("Móng", "3/50%")
    Assert.True(dg.CoDGKL)
    Assert.Equal(6.0, dg.GiaTri, 6)
  End Sub

  ' A unit change rescales each price by its own coefficient column: the labour price (=1000*W1) by HSNC (W), not HSVL (V).
  <Fact>
  Public Sub AUnitChangeRescalesTheLabourPriceByItsOwnCoefficient()
    Dim tl As New cTLData(1)
    tl(0)("MSCV") = "AF.1" : tl(0)("DVTinh") = "m3" : tl(0)("HSVL") = 2 : tl(0)("HSNC") = 4
    tl(0)("DGNC") = "4000" & BrameNix.ConstDefinition.sp_iCell & "=1000*W1"
    Assert.True(tl.DoiDonViTinh(tl(0), "100m3", True, True, False, False, 100))
    Assert.Equal("=10*W1", New MiraLio.WelroVan.Range(1, 1, CStr(tl(0)("DGNC"))).Formula)
  End Sub

  ' A work's quantity sums its own detail rows only, also when the next work sits on the sheet's last row.
  <Fact>
  Public Sub AWorksQuantitySumStopsBeforeTheNextWorkOnTheLastRow()
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    Dim tl As New cTLData(3)
    tl(0)("MSCV") = "AF.1"
    tl(1)("TenCV") = "Móng: 2*3"
    tl(2)("MSCV") = "AF.2" : tl(2)("KL") = "7"
    Assert.True(tl.DatLaiCongThucSUMKhoiLuong(1))
    Assert.Contains("SUM(L2:L2)", CStr(tl(0)("KL")))
  End Sub

  ' The price expressions' simplifier (mMath.RutGonBieuThuc, which cTLData uses on a unit price's expression) keeps
  ' the value: a division by a bracketed product keeps its brackets, and a scale pattern does not eat the front of a
  ' longer number (0.15).
  <Fact>
  Public Sub SimplifyingAPriceExpressionKeepsADivisionByABracketedProduct()
    Assert.Equal(1.0, CDbl(RenreDex.mMath.TinhBieuThuc(RenreDex.mMath.RutGonBieuThuc("10/(2*5)"))), 6)
  End Sub

  <Fact>
  Public Sub SimplifyingAPriceExpressionLeavesALongerDivisorWhole()
    Assert.Equal(20.0, CDbl(RenreDex.mMath.TinhBieuThuc(RenreDex.mMath.RutGonBieuThuc("(30/10)/0.15"))), 6)
  End Sub

  ' max and min followed by more operators: the rest counts too.
  <Fact>
  Public Sub MaxFollowedByMoreOperatorsCountsTheRest()
    Assert.Equal(5.0, CDbl(RenreDex.mMath.TinhBieuThuc("max(1;2)+3")), 6)
  End Sub

End Class
