Imports Xunit
Imports BrameNix
Imports ElriNia
Imports RenreDex.Zendaria

Public Class SummarySheetTests

    Private Shared Function Value(ByVal Cell As Object) As Double
        Return Converts.ToDbl(Split(Converts.ToStr(Cell, ""), ConstDefinition.sp_iCell)(0), 0)
    End Function

    ' Material analysis (PTVT) of one work: 10 m3 of concrete whose resources hold 0.5 m3 of sand per m3, with the
    ' materials coefficient 1.2 of the quantities sheet, needs 6 m3 of sand; the sand's amount at its base price is
    ' per unit of work (0.5 x 1.2 x 100) and the heading of the materials carries their sum.
    <Fact>
    Public Sub PTVT_WorkListsItsMaterialsByQuantityNormAndCoefficient()
        Dim tl As New RenreDex.Zendaria.WelroVan.cTLData(1)
        Dim r As DataRow = tl.Data.Rows(0)
        r("MSCV") = "AF.11111" : r("TenCV") = "Bê tông" : r("DVTinh") = "m3" : r("KL") = "10" : r("HSVL") = "1.2"
        Dim cat As New cHP("", "A01", "", "Cát vàng", "m3", 0.5, 100, 120, 130, "VL", "", "", "")
        r("VTs") = cat.ToStrX & "§¿§¿§¿"
        ' The analysis reads the stage's switches (other materials analysed or not): one stage is open.
        If RenreDex.AppMain.MyGD Is Nothing Then
            RenreDex.AppMain.DA.QuyetToans.GiaiDoans = New List(Of RenreDex.Zendaria.ZendariaData.cGiaiDoan) From {New RenreDex.Zendaria.ZendariaData.cGiaiDoan()}
            RenreDex.AppMain.GDIndex = 0
        End If
        Dim g As New GridPTVTQT
        GetType(GridPTVTQT).GetMethod("FillTLRow", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g, New Object() {r, 1})
        Dim rows() As DataRow = g.Data.Select("", "RowIndex")
        Assert.Equal(3, rows.Length)
        Assert.Equal("AF.11111", rows(0)("MSCV"))
        Assert.Equal(10.0, Value(rows(0)("KLTC")), 6)
        Assert.Equal("VL", rows(1)("MSCV"))
        Assert.Equal("A01", rows(2)("MSCV"))
        Assert.Equal(6.0, Value(rows(2)("KLVT")), 6)
        Assert.Equal(60.0, Value(rows(2)("TTGiaGoc")), 6)
        Assert.Equal(60.0, Value(rows(1)("TTGiaGoc")), 6)
    End Sub

    ' The item's cost summary (GridTHKPHM): a line from the item's materials total (TienLuong.GTVL: 10 m3 x 0.5 x 100),
    ' a line from that line's symbol and the template's rate (VL x hsCPC, 6.5%), and a line summing both cells.
    <Fact>
    Public Sub THKPHM_LinesAreWorkedOutFromTheItemsTotalsTheTemplatesRatesAndEachOther()
        RenreDex.AppMain.DA = New RenreDex.Zendaria.EtaData.cDuAn
        RenreDex.AppMain.HMIndex = 0
        Dim hm As RenreDex.Zendaria.EtaData.cHangMuc = RenreDex.AppMain.CurentHM
        Dim r As DataRow = hm.TLData(0)
        r("MSCV") = "AF.11111" : r("KL") = "10"
        r("VTs") = New cHP("", "A01", "", "Cát vàng", "m3", 0.5, 100, 120, 130, "VL", "", "", "").ToStrX & "§¿§¿§¿"
        hm.CTVT = Nothing
        hm.MauTHKPHM = New cMauTHKPHM With {.HeSo = New Hashtable From {{"hsCPC", "6.5%Æ6,5%ÆChi phí chung"}}}
        Dim g As New GridTHKPHM
        For Each l As Object() In {New Object() {"Chi phí vật liệu", "VL", "=TienLuong.GTVL"}, New Object() {"Chi phí chung", "C", "=VL x hsCPC"},
                                   New Object() {"Cộng", "G", "=SUM(F6:F7)"}}
            Dim c As New MiraLio.WelroVan.Range(0, 0, "") With {.Formula = CStr(l(2))}
            g.Data.Rows.Add("", "", l(0), l(1), "", c.ToStrX, "", 0, 5 + g.Data.Rows.Count, "")
        Next
        g.RefreshMe()
        Dim Amount = Function(Row As Integer) Converts.ToDbl(New MiraLio.WelroVan.Range(0, 0, CStr(g.Data.Rows.Find(Row)("ThanhTien"))).Value, 0)
        Assert.Equal(500.0, Amount(5), 6)
        Assert.Equal(32.5, Amount(6), 6)
        Assert.Equal(532.5, Amount(7), 6)
    End Sub

    ' Cost summary template: a rate kept with a formula of operators is worked out from its formula whatever value
    ' is given ("6,5% x 1,1" gives 7.15%), and read back as a fraction.
    <Fact>
    Public Sub THKPHM_RateWithFormulaIsWorkedOutFromIt()
        Dim m As New cMauTHKPHM
        m.HeSo = New Hashtable From {{"hsTLTT", "6.5%Æ6,5% x 1,1ÆThu nhập chịu thuế tính trước"}}
        m("hsTLTT", 0, True) = 0.01
        Assert.Equal(0.0715, m("hsTLTT"), 6)
        Assert.Equal(0.0, m("hsKhongCo", 0), 6)
    End Sub
End Class
