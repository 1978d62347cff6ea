Imports Xunit
Imports BrameNix

' The project's cost summary (GridTHKP) and equipment cost summary (GridTHCPTB).
Public Class CostSummarySheetTests

    Private Shared Function Cell(ByVal Formula As String) As String
        Dim r As New MiraLio.WelroVan.Range(0, 0, "")
        r.Formula = Formula
        Return r.ToStrX
    End Function

    Private Shared Function Value(ByVal Cell As Object) As Double
        Return Converts.ToDbl(New MiraLio.WelroVan.Range(0, 0, Converts.ToStr(Cell, "")).Value, 0)
    End Function

    ' A line whose amount is a formula over another line's symbol (Gtb = Gxd x 10%) and a line summing cells of
    ' column G (SUM(G5:G6)) are worked out from the line given as a value.
    <Fact>
    Public Sub THKP_LinesAreWorkedOutFromSymbolsAndCellSums()
        If RenreDex.AppMain.MyCT Is Nothing Then RenreDex.AppMain.DA.CreateDefault()
        Dim g As New GridTHKP
        g.Data.Rows.Add("", "1", "Chi phí xây dựng", "Gxd", "", "", "1000", "", "", "", 0, 4, "")
        g.Data.Rows.Add("", "2", "Chi phí thiết bị", "Gtb", "", "", Cell("=Gxd x 10%"), "", "", "", 0, 5, "")
        g.Data.Rows.Add("", "", "Tổng cộng", "Gtc", "", "", Cell("=SUM(G5:G6)"), "", "", "", 0, 6, "")
        g.RefreshMe()
        Assert.Equal(100.0, Value(g(5)("ThanhTien")), 6)
        Assert.Equal(1100.0, Value(g(6)("ThanhTien")), 6)
    End Sub

    ' An equipment line kept with the project (2 pumps at 100 before tax, tax =F12*10% of its own price) gives its
    ' amounts, and the total row and the project get the sums.
    <Fact>
    Public Sub THCPTB_EquipmentLineGivesItsAmountsAndTheProjectTotals()
        If RenreDex.AppMain.MyCT Is Nothing Then RenreDex.AppMain.DA.CreateDefault()
        Dim sp As String = ConstDefinition.sp_iDataRow
        RenreDex.AppMain.MyCT.Infos.Item("CPTBs", "", True) = String.Join(sp, New String() {"011", "", "1", "Máy bơm", "cái", "2", "100",
            Cell("=F12*10%"), "", "", "", "", "TB", "11", "0", ""})
        Dim g As New GridTHCPTB
        g.FillAndDraw()
        Dim line As DataRow = g.Data.Rows.Find(11)
        Assert.Equal(10.0, Value(line("DGVAT")), 6)
        Assert.Equal(200.0, Value(line("TTTT")), 6)
        Assert.Equal(220.0, Value(line("TTST")), 6)
        Assert.Equal(220.0, RenreDex.AppMain.MyCT.ChiPhiThietBiSauThue, 6)
    End Sub
    ' The materials summary: two CTVT rows of one sand (3 and 2 m3 at base 100, site 120) become one row of 5 m3
    ' with its amounts and difference; a directly priced work (VTGroup TT) is left out; the total row follows.
    <Fact>
    Public Sub THVL_MaterialsAreAddedUpPerKindWithAmountsAndTotal()
        Dim ctvt As New DataTable
        For Each c As String In New String() {"LoaiHP", "MSVT", "MSDM", "TenVT", "DVTinh", "LVL", "VTGroup"}
            ctvt.Columns.Add(c, GetType(String))
        Next
        For Each c As String In New String() {"KL", "GiaGoc", "GiaTB", "HSGiaTB", "GiaHT"}
            ctvt.Columns.Add(c, GetType(Double))
        Next
        ctvt.Rows.Add("VL", "A01", "", "Cát vàng", "m3", "", "", 3.0, 100.0, 110.0, 1.0, 120.0)
        ctvt.Rows.Add("VL", "A01", "", "Cát vàng", "m3", "", "", 2.0, 100.0, 110.0, 1.0, 120.0)
        ctvt.Rows.Add("VL", "A02", "", "Đá", "m3", "", "TT", 9.0, 50.0, 50.0, 1.0, 50.0)
        Dim g As New GridTHVLQT
        Dim data As DataTable = g.Data.Clone
        Dim h As New Hashtable From {{"StartDataRow", 5}}
        Assert.True(Telraren.THVL.mTHVL.FillData(data, h, Nothing, ctvt, Nothing))
        Dim rows() As DataRow = data.Select("", "RowIndex")
        Assert.Equal(2, rows.Length)
        Assert.Equal("A01", rows(0)("MSVT"))
        Assert.Equal(5.0, Converts.ToDbl(rows(0)("KLVT"), 0), 6)
        Assert.Equal(600.0, CDbl(rows(0)("TTGiaHT")), 6)
        Assert.Equal(100.0, CDbl(rows(0)("TTCLGiaHT")), 6)
        Assert.Equal("SUMVT", rows(1)("MSVT"))
        Assert.Equal(500.0, CDbl(rows(1)("TTGiaGoc")), 6)
    End Sub

    ' A line over a project total the sheet does not know (#KhaoSat) stays unresolved and keeps its own explanation.
    <Fact>
    Public Sub THKP_AnUnresolvedLineKeepsItsExplanation()
        If RenreDex.AppMain.MyCT Is Nothing Then RenreDex.AppMain.DA.CreateDefault()
        Dim g As New GridTHKP
        g.Data.Rows.Add("", "1", "Chi phí xây dựng", "Gxd", "", "", "1000", "", "", "", 0, 4, "")
        g.Data.Rows.Add("", "2", "Chi phí khảo sát", "Gks", "Theo hợp đồng", "", Cell("=#KhaoSat"), "", "", "", 0, 5, "")
        g.RefreshMe()
        Assert.Equal("Theo hợp đồng", New MiraLio.WelroVan.Range(0, 0, Converts.ToStr(g(5)(g.ColIndex_DienGiaiCongThuc), "")).Value)
    End Sub

    ' The total row of the equipment sheet sums its column from row 12 down to the row above it.
    <Fact>
    Public Sub THCPTB_TotalRowSumsTheLinesAboveIt()
        If RenreDex.AppMain.MyCT Is Nothing Then RenreDex.AppMain.DA.CreateDefault()
        Dim sp As String = ConstDefinition.sp_iDataRow
        RenreDex.AppMain.MyCT.Infos.Item("CPTBs", "", True) = String.Join(sp, New String() {"011", "", "1", "Máy bơm", "cái", "2", "100",
            Cell("=F12*10%"), "", "", "", "", "TB", "11", "0", ""})
        Dim g As New GridTHCPTB
        g.FillAndDraw()
        Dim total As New MiraLio.WelroVan.Range(0, 0, Converts.ToStr(g.Data.Rows.Find(12)("TTTT"), ""))
        Assert.Equal("=SUM(I12:I12)", total.Formula)
        Assert.Equal(200.0, Converts.ToDbl(total.Value, 0), 6)
    End Sub

    ' The item's materials summary sheet on screen, once the program has started, draws and says so.
    <Fact>
    Public Sub THVL_TheSheetOnScreenReportsItsDrawingDone()
        Dim Frm As New System.Windows.Forms.Form With {.Width = 1000, .Height = 600}
        Try
            RenreDex.AppMain.StartUpOK = True
            Dim g As New GridTHVLQT With {.Dock = System.Windows.Forms.DockStyle.Fill}
            Frm.Controls.Add(g)
            Frm.Show()
            Dim Drawn As Boolean
            Assert.Equal("", BoxesShownBy(Sub() Drawn = g.Draw(), True))
            Assert.True(Drawn)
        Finally
            Frm.Dispose()
            RenreDex.AppMain.StartUpOK = False
        End Try
    End Sub
End Class
