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
