Imports Xunit
Imports BrameNix
Imports SpreadsheetGear

' The estimate export's writers of the WeltaFen export (005 Write_DGTH_RutGon, Write_THKPHM, Write_GGTXD).
Public Class WritersTests

    ' Each row of "ĐGTH" comes over as links; a plain-layout row takes its price/amount from G/H, a row of the
    ' wide layout (materials, labour, machines apart) from K/P.
    <Fact>
    Public Sub DGTHRutGon_LinksPriceAndAmountByLayout()
        Dim f As String = IO.Path.Combine(IO.Path.GetTempPath(), "Writers_DGTHRutGon.xlsx")
        Dim v As New SpreadsheetGear.Windows.Forms.WorkbookView
        v.ActiveWorkbook = Factory.GetWorkbookSet(ZentaLio.GetCultureInfos).Workbooks.Add()
        Dim src As IWorksheet = v.ActiveWorkbook.Worksheets.Add()
        src.Name = "ĐGTH"
        src.Cells("B6").Value = "1" : src.Cells("C6").Value = "AB.111" : src.Cells("D6").Value = "Đào đất" : src.Cells("E6").Value = "m3"
        src.Cells("F6").Value = 2 : src.Cells("G6").Value = 100 : src.Cells("H6").Formula = "=F6*G6"
        src.Cells("B7").Value = "2" : src.Cells("C7").Value = "AF.222" : src.Cells("D7").Value = "Bê tông" : src.Cells("E7").Value = "m3"
        src.Cells("F7").Value = 3 : src.Cells("G7").Value = 100 : src.Cells("H7").Value = 200 : src.Cells("K7").Formula = "=G7+H7" : src.Cells("P7").Formula = "=F7*K7"
        Assert.True(RenreDex.ExportExcel_QT.mExport_DGTH.Write_DGTH_RutGon(v))
        v.ActiveWorkbook.SaveAs(f, FileFormat.OpenXMLWorkbook)
        Dim ws As IWorksheet = Factory.GetWorkbook(f, ZentaLio.GetCultureInfos).Worksheets("ĐGTH rút gọn")
        Assert.Equal("AB.111", CStr(ws.Cells("B6").Value))
        Assert.Equal(200.0, Converts.ToDbl(ws.Cells("G6").Value, 0))
        Assert.Equal(300.0, Converts.ToDbl(ws.Cells("F7").Value, 0))
        Assert.Equal(900.0, Converts.ToDbl(ws.Cells("G7").Value, 0))
        Assert.True(ws.Cells("C5").Value Is Nothing OrElse CStr(ws.Cells("C5").Value) = "")
    End Sub
    ' The item's cost summary template lines become the "THKPHM" rows; a line's formula over the symbols of the
    ' lines (G = VL + NC, Gxdlt = G x 2%) links their amounts, and THKPHM_Map keeps the G / Gxdlt rows.
    <Fact>
    Public Sub THKPHM_LineFormulasLinkSymbolRows()
        If RenreDex.AppMain.MyCT Is Nothing Then RenreDex.AppMain.DA.CreateDefault()
        ' This workbook has no information sheet, so none of its rate rows (an earlier export's stay in the map).
        RenreDex.ExportExcel_QT.mExport_THKPHM.HSCP_Map.Clear()
        Dim mau As New RenreDex.Zendaria.cMauTHKPHM
        mau.Lines = New RenreDex.Zendaria.cMauTHKPHMLine() {
            New RenreDex.Zendaria.cMauTHKPHMLine("", "1", "Chi phí vật liệu", "VL", "", "1000", "1000"),
            New RenreDex.Zendaria.cMauTHKPHMLine("", "2", "Chi phí nhân công", "NC", "", "500", "500"),
            New RenreDex.Zendaria.cMauTHKPHMLine("", "", "Giá trị trước thuế", "G", "VL + NC", "1500", "VL + NC"),
            New RenreDex.Zendaria.cMauTHKPHMLine("", "", "Nhà tạm", "Gxdlt", "G x 2%", "30", "G x 2%")}
        RenreDex.AppMain.MyCT.HangMucs(0).MauTHKPHM = mau
        Dim v As New SpreadsheetGear.Windows.Forms.WorkbookView
        v.ActiveWorkbook = Factory.GetWorkbookSet(ZentaLio.GetCultureInfos).Workbooks.Add()
        Assert.True(RenreDex.ExportExcel_QT.mExport_THKPHM.Write_THKPHM(New RenreDex.Zendaria.EtaData.cHMData() {New RenreDex.Zendaria.EtaData.cHMData("Móng")}, v))
        Dim ws As IWorksheet = v.ActiveWorkbook.Worksheets("THKPHM")
        Assert.Equal("G", CStr(ws.Cells("D9").Value))
        Assert.Equal(1500.0, Converts.ToDbl(ws.Cells("F9").Value, 0))
        Assert.Equal(30.0, Converts.ToDbl(ws.Cells("F10").Value, 0))
        Assert.Equal(8, CInt(RenreDex.ExportExcel_QT.mExport_THKPHM.THKPHM_Map("G0")))
        Assert.Equal(9, CInt(RenreDex.ExportExcel_QT.mExport_THKPHM.THKPHM_Map("Gxdlt0")))
        ' The construction value sheet takes the item's G and Gxdlt rows: 1500 + 10% VAT + 30.
        Assert.True(RenreDex.WeltaFen.mExport_GGTXD.Write_GGTXD("", "", v))
        Assert.Equal(1680.0, Converts.ToDbl(v.ActiveWorkbook.Worksheets("GGTXD").Cells("H11").Value, 0))
    End Sub
    ' A line whose formula names one symbol twice between the same signs (NC x 2% + NC x 3%) links both to its row:
    ' 1000 x 1% + 500 x 2% + 500 x 3% = 35.
    <Fact>
    Public Sub THKPHM_SymbolNamedTwiceIsLinkedBothTimes()
        If RenreDex.AppMain.MyCT Is Nothing Then RenreDex.AppMain.DA.CreateDefault()
        RenreDex.ExportExcel_QT.mExport_THKPHM.HSCP_Map.Clear()
        Dim mau As New RenreDex.Zendaria.cMauTHKPHM
        mau.Lines = New RenreDex.Zendaria.cMauTHKPHMLine() {
            New RenreDex.Zendaria.cMauTHKPHMLine("", "1", "Chi phí vật liệu", "VL", "", "1000", "1000"),
            New RenreDex.Zendaria.cMauTHKPHMLine("", "2", "Chi phí nhân công", "NC", "", "500", "500"),
            New RenreDex.Zendaria.cMauTHKPHMLine("", "", "Chi phí khác", "K", "VL x 1% + NC x 2% + NC x 3%", "", "VL x 1% + NC x 2% + NC x 3%")}
        RenreDex.AppMain.MyCT.HangMucs(0).MauTHKPHM = mau
        Dim v As New SpreadsheetGear.Windows.Forms.WorkbookView
        v.ActiveWorkbook = Factory.GetWorkbookSet(ZentaLio.GetCultureInfos).Workbooks.Add()
        Assert.True(RenreDex.ExportExcel_QT.mExport_THKPHM.Write_THKPHM(New RenreDex.Zendaria.EtaData.cHMData() {New RenreDex.Zendaria.EtaData.cHMData("Móng")}, v))
        Dim ws As IWorksheet = v.ActiveWorkbook.Worksheets("THKPHM")
        Assert.Equal("K", CStr(ws.Cells("D9").Value))
        Assert.Equal(35.0, Converts.ToDbl(ws.Cells("F9").Value, 0), 6)
    End Sub
    ' Two works of the same quantity, each using the same material at a norm of 1/3 (0.3333333333): the PTVT sheet
    ' keeps the norm rounded to 6 places, and a lookup with the norm as the grid holds it finds the material's row.
    <Fact>
    Public Sub PTVT_MaterialIsFoundByItsUnroundedNorm()
        Dim t As New DataTable
        For Each c As String In {"State", "STT", "MSCV", "TenCV", "DVTinh", "KLTC", "KLDM", "GiaGoc", "GiaHT", "C9", "C10", "C11", "C12", "C13", "C14", "C15", "C16", "Nhom"}
            t.Columns.Add(c)
        Next
        t.Columns.Add("RowIndex", GetType(Integer)) : t.Columns.Add("Height", GetType(Integer))
        For w As Integer = 0 To 1
            t.Rows.Add("", CStr(w + 1), "AF.1111" & w, "Bê tông " & w, "m3", "3", "", "", "", "", "", "", "", "", "", "", "", "", 3 * w, 0)
            t.Rows.Add("", "", "VL", "Vật liệu", "", "", "", "", "", "", "", "", "", "", "", "", "", "VL", 3 * w + 1, 0)
            t.Rows.Add("", "", "V001", "Xi măng", "kg", "", "0.3333333333", "1000", "1000", "", "", "", "", "", "", "", "", "VL", 3 * w + 2, 0)
        Next
        Dim Keys() As String = {"0" & ConstDefinition.sp_iDataRow & "0", "0" & ConstDefinition.sp_iDataRow & "3", "0" & ConstDefinition.sp_iDataRow & "-1"}
        Try
            ' Each work's quantities sheet row, as the settlement's sheets map them (none written here).
            RenreDex.mRowIndexs.PTVT_TienLuong.Item(Keys(0)) = "-1" : RenreDex.mRowIndexs.PTVT_TienLuong.Item(Keys(1)) = "-1"
            RenreDex.mRowIndexs.TL_xlsTL.Item(Keys(2)) = "-1"
            Dim hm As New RenreDex.Zendaria.EtaData.cHMData("Móng")
            hm.Datas("GridPTVT") = t : hm.DatasInfos("GridPTVT") = ""
            Dim v As New SpreadsheetGear.Windows.Forms.WorkbookView
            v.ActiveWorkbook = Factory.GetWorkbookSet(ZentaLio.GetCultureInfos).Workbooks.Add()
            v.ActiveWorkbook.Worksheets.Add().Name = "PTVT"
            Assert.Equal("", BoxesShownBy(Sub() Assert.True(RenreDex.ExportExcel_QT.mExport_PTVT.Write_PTVT(New RenreDex.Zendaria.EtaData.cHMData() {hm}, v)), True))
            ' The titles take rows 0-2 and the column header 3-4, so the two material rows are 7 and 10.
            Dim r As Integer = RenreDex.ExportExcel_QT.mExport_PTVT.PTVT_Map_Find("VT", 0, 0, "V001", "Xi măng", "kg", 3, 0.3333333333, -1, "", 0, "")
            Assert.Contains(r, {7, 10})
        Finally
            RenreDex.mRowIndexs.PTVT_TienLuong.Remove(Keys(0)) : RenreDex.mRowIndexs.PTVT_TienLuong.Remove(Keys(1))
            RenreDex.mRowIndexs.TL_xlsTL.Remove(Keys(2))
        End Try
    End Sub
    ' The wide "ĐGTH" layout with the materials parts in one column (DGTH99_GopVLCVoiVLP): a work whose breakdown has no
    ' main materials group ("-1" in its "Chiết tính" rows) takes its auxiliary materials row alone in G.
    <Fact>
    Public Sub DGTHWide_MaterialsInOneColumnWithoutMainMaterialsTakeTheAuxiliaryRow()
        Dim t As New DataTable
        For c As Integer = 0 To 19 : t.Columns.Add("C" & c).DefaultValue = "" : Next
        For Each n As String In {"Nhom", "STT", "MSCV", "TenCV", "DVTinh", "KL", "DonGia", "RowIndex"} : t.Columns.Add(n).DefaultValue = "" : Next
        t.Rows.Add(t.NewRow()) : t.Rows(0)("Nhom") = "TH" : t.Rows(0)("RowIndex") = "0"
        t.Rows.Add(t.NewRow()) : t.Rows(1)("Nhom") = "CV" : t.Rows(1)("RowIndex") = "1"
        t.Rows(1)("STT") = "1" : t.Rows(1)("MSCV") = "AF.111" : t.Rows(1)("TenCV") = "Bê tông" : t.Rows(1)("DVTinh") = "m3" : t.Rows(1)("DonGia") = "300"
        Dim hm As New RenreDex.Zendaria.EtaData.cHMData("Móng")
        hm.Datas.Add("GridDGTH", t)
        ' The breakdown export's map of the work to its groups' rows ("Chiết tính" is written first).
        Dim map As Hashtable = CType(GetType(RenreDex.ExportExcel_QT.mExport_ChietTinh).GetField("ChietTinh_CVMap", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), Hashtable)
        map.Clear()
        map.Add(RenreDex.ExportExcel_QT.mExport_ChietTinh.ChietTinh_CVMap_GetKey(0, "1", "AF.111", "Bê tông", "m3", 300), "-1;7;9;11")
        Dim v As New SpreadsheetGear.Windows.Forms.WorkbookView
        v.ActiveWorkbook = Factory.GetWorkbookSet(ZentaLio.GetCultureInfos).Workbooks.Add()
        v.ActiveWorkbook.Worksheets(0).Name = "ĐGTH"
        Dim ct As IWorksheet = v.ActiveWorkbook.Worksheets.Add()
        ct.Name = "Chiết tính"
        ct.Cells("J1").Value = "BẢNG CHIẾT TÍNH" : ct.Cells("J8").Value = 120
        Dim Gop As Boolean = RenreDex.AppMain.DGTH99_GopVLCVoiVLP
        RenreDex.AppMain.DGTH99_GopVLCVoiVLP = True
        Try
            Assert.True(RenreDex.ExportExcel_QT.mExport_DGTH.Write_DGTH(New RenreDex.Zendaria.EtaData.cHMData() {hm}, v))
        Finally
            RenreDex.AppMain.DGTH99_GopVLCVoiVLP = Gop
        End Try
        v.ActiveWorkbook.WorkbookSet.Calculate()
        Assert.Equal(120.0, Converts.ToDbl(v.ActiveWorkbook.Worksheets("ĐGTH").Cells("G2").Value, 0))
    End Sub
    ' The breakdown export's map of works to their rows, with "Đào đất" of item 2 and of item 12 (index 11): item 1 (index
    ' 1), which has none, finds none.
    <Fact>
    Public Sub BreakdownLookupTakesNoRowOfAnotherItem()
        Dim map As Hashtable = CType(GetType(RenreDex.ExportExcel_QT.mExport_ChietTinh).GetField("ChietTinh_CVMap", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), Hashtable)
        map.Clear()
        map.Add(RenreDex.ExportExcel_QT.mExport_ChietTinh.ChietTinh_CVMap_GetKey(2, "3", "AB.1234", "Đào đất", "m3", 100), "-1;5;7;9")
        map.Add(RenreDex.ExportExcel_QT.mExport_ChietTinh.ChietTinh_CVMap_GetKey(11, "3", "AB.1234", "Đào đất", "m3", 100), "-1;25;27;29")
        Try
            Assert.Equal("-1;25;27;29", RenreDex.ExportExcel_QT.mExport_ChietTinh.ChietTinh_CVMap_Find(11, "", "AB.1234", "", "m3"))
            Assert.Equal("", RenreDex.ExportExcel_QT.mExport_ChietTinh.ChietTinh_CVMap_Find(1, "", "AB.1234", "", "m3"))
        Finally
            map.Clear()
        End Try
    End Sub
    ' The breakdown export moves a row's formula with the row (10 rows down here): the coefficient typed with spaces
    ' "(1 + G12)" points at G22, and a formula of two sums times a coefficient keeps all three factors.
    <Fact>
    Public Sub BreakdownFormulasMoveWithTheirRow()
        Assert.Equal("(1+G22)", RenreDex.ExportExcel_QT.mExport_ChietTinh.RelocateFormula("(1 + G12)", 10, 20))
        Assert.Equal("(J21+J22)*(J23+J24)*G25", RenreDex.ExportExcel_QT.mExport_ChietTinh.RelocateFormula("=(J11+J12)*(J13+J14)*G15", 14, 24))
    End Sub
    ' The freight lookup of the material price export: of two road freight rows of sand, priced 1200 and 500, a price of
    ' 12 finds neither (1200 only starts with its digits), in both copies of the lookup.
    <Fact>
    Public Sub FreightLookupDoesNotTakeAPriceThatOnlyStartsWithTheDigits()
        Dim sp As String = ConstDefinition.sp_iDataRow
        For Each map As Hashtable In {RenreDex.WeltaFen.mExport_CuocOto.CuocOto_VTMap, RenreDex.ExportExcel_QT.mExport_CuocOto.CuocOto_VTMap}
            map.Clear()
            map.Add("0" & sp & "C1" & sp & "Cát" & sp & "m3" & sp & "1200", 7)
            map.Add("0" & sp & "C1" & sp & "Cát" & sp & "m3" & sp & "500", 9)
        Next
        Try
            Assert.Equal(-1, RenreDex.WeltaFen.mExport_CuocOto.CuocOto_Find(0, "C1", "Cát", "m3", 12))
            Assert.Equal(-1, RenreDex.ExportExcel_QT.mExport_CuocOto.CuocOto_Find(0, "C1", "Cát", "m3", 12))
            Assert.Equal(7, RenreDex.ExportExcel_QT.mExport_CuocOto.CuocOto_Find(0, "C1", "Cát", "m3", 1200))
        Finally
            RenreDex.WeltaFen.mExport_CuocOto.CuocOto_VTMap.Clear()
            RenreDex.ExportExcel_QT.mExport_CuocOto.CuocOto_VTMap.Clear()
        End Try
    End Sub
End Class
