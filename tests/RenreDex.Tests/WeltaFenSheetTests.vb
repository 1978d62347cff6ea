Imports Xunit
Imports BrameNix
Imports SpreadsheetGear

' Sheets of the estimate export written from a project of two items: the workbook is saved as .xlsx,
' opened again and its cells checked.
Public Class WeltaFenSheetTests

    Private Shared Function Item(ByVal Name As String, ByVal Table As String, ByVal tb As DataTable) As RenreDex.Zendaria.EtaData.cHMData
        Dim s As String = MiraLio.EtaDataTable.mDataTable.DataTable2Str(tb)
        Return New RenreDex.Zendaria.EtaData.cHMData(Name & ConstDefinition.sp_oHMInfos & Table & ConstDefinition.sp_iHMInfos & "" & ConstDefinition.sp_iHMInfos & FenveVia.Compression.CompressFuns.CompressString(s))
    End Function

    Private Shared Function Quantities(ByVal ParamArray Works()() As String) As DataTable
        ' The columns of the quantities table (cTLData) up to the coefficients, and its RowIndex.
        Dim tb As New DataTable
        For Each c As String In New String() {"State", "STT", "MSCV", "TenCV", "DVTinh", "TenCK", "SoCK", "Dai", "Rong", "Cao",
                "HSPhu", "KLPhu", "KL", "DGVL", "DGVLp", "DGNC", "DGM", "GTVL", "GTVLp", "GTNC", "GTM", "HSVL", "HSNC", "HSM", "RowIndex"}
            tb.Columns.Add(c, If(c = "RowIndex", GetType(Integer), GetType(String)))
        Next
        For i As Integer = 0 To Works.Length - 1
            Dim r As DataRow = tb.Rows.Add()
            r("RowIndex") = i
            r("STT") = CStr(i + 1) : r("MSCV") = Works(i)(0) : r("TenCV") = Works(i)(1) : r("DVTinh") = Works(i)(2) : r("KL") = Works(i)(3) : r("DGVL") = Works(i)(4)
        Next
        Return tb
    End Function

    Private Shared Function SaveAndOpen(ByVal wb As IWorkbook, ByVal Name As String) As IWorkbook
        Dim f As String = IO.Path.Combine(IO.Path.GetTempPath(), Name & ".xlsx")
        wb.SaveAs(f, FileFormat.OpenXMLWorkbook)
        Return Factory.GetWorkbook(f, ZentaLio.GetCultureInfos)
    End Function

    ' Each item's works go under its name with their amounts (quantity x unit price) and an item total; the later
    ' sheets find a work's row by item, code, name and unit, and by the row it has in the item's quantities.
    <Fact>
    Public Sub TienLuong_TwoItems_RowsTotalsAndMaps()
        ' The export workbook is in the program's culture (formulas separate arguments with ";").
        Dim wb As IWorkbook = Factory.GetWorkbookSet(ZentaLio.GetCultureInfos).Workbooks.Add()
        wb.Worksheets(0).Name = "Tiên lượng"
        Dim hms() As RenreDex.Zendaria.EtaData.cHMData = {
            Item("Móng", "GridTL", Quantities(New String() {"AF.11111", "Bê tông móng", "m3", "10", "1000"}, New String() {"AF.61110", "Cốt thép móng", "tấn", "2", "15000"})),
            Item("Thân", "GridTL", Quantities(New String() {"AF.11111", "Bê tông móng", "m3", "4", "1000"}))}
        Assert.True(RenreDex.mExport_TienLuong.Write_TienLuong(hms, wb.Worksheets("Tiên lượng")))
        Dim ws As IWorksheet = SaveAndOpen(wb, "WeltaFen_TienLuong").Worksheets("Tiên lượng")
        Assert.Equal("HẠNG MỤC: Móng", CStr(ws.Cells("D6").Value))
        Assert.Equal("AF.11111", CStr(ws.Cells("C7").Value))
        Assert.Equal(10.0, Converts.ToDbl(ws.Cells("M7").Value, 0))
        Assert.Equal("=M7*N7", ws.Cells("R7").Formula)
        Assert.Equal("CỘNG HẠNG MỤC", CStr(ws.Cells("D9").Value))
        Assert.Equal("HẠNG MỤC: Thân", CStr(ws.Cells("D11").Value))
        Assert.Equal("AF.11111", CStr(ws.Cells("C12").Value))
        Assert.Equal(8, CInt(RenreDex.mExport_TienLuong.TienLuong_THMMap(0)))
        Assert.Equal(7, CInt(RenreDex.mExport_TienLuong.TienLuong_RowIndexConversion("0>1")))
        Assert.Equal("1>0", CStr(RenreDex.mExport_TienLuong.TienLuong_RowIndexConversionInv(11)))
        ' The same work in both items: each item finds its own row; among two works of one item the quantity decides.
        Assert.Equal(11, RenreDex.mExport_TienLuong.TienLuong_CVMap_Find(1, "", "AF.11111", "Bê tông móng", "m3", -1))
        Assert.Equal(6, RenreDex.mExport_TienLuong.TienLuong_CVMap_Find(0, "", "AF.11111", "", "", -1))
        Assert.Equal(-1, RenreDex.mExport_TienLuong.TienLuong_CVMap_Find(1, "", "AF.61110", "", "", -1))
    End Sub

    ' A road freight table (QĐ 89 layout) is written column by column at the grid's positions under the item's name,
    ' and the material's row is found by item, code, name and unit with its total freight.
    <Fact>
    Public Sub CuocOto89_WritesTableAndMapsMaterialRow()
        Dim tb As New DataTable
        For Each c As String In New String() {"State", "STT", "MSVT", "TenVT", "DVTinh", "CuLy", "TongCuoc", "Nhom", "RowIndex"}
            tb.Columns.Add(c, GetType(String))
        Next
        tb.Rows.Add("", "", "", "Vận chuyển bằng ô tô", "", "", "", "TH", "0")
        tb.Rows.Add("", "1", "A01", "Cát vàng", "m3", "12", "35000", "VT", "1")
        Dim hm = Item("Móng", "GridCuocOto", tb)
        Dim wb As IWorkbook = Factory.GetWorkbook()
        wb.Worksheets(0).Name = "Cước ô tô"
        Dim map As New Hashtable
        Dim row As Integer = 0
        Assert.True(RenreDex.WeltaFen.exCuocOto_89.exCuocOto_89.Write_CuocOto_HM(hm, wb.Worksheets(0), row, map, 0, New MiraLio.EtaData.StringHash("")))
        Dim ws As IWorksheet = SaveAndOpen(wb, "WeltaFen_CuocOto").Worksheets("Cước ô tô")
        Assert.Equal("HẠNG MỤC: Móng", CStr(ws.Cells("B1").Value))
        Assert.Equal("Vận chuyển bằng ô tô", CStr(ws.Cells("D2").Value))
        Assert.Equal("A01", CStr(ws.Cells("C3").Value))
        Assert.Equal(35000.0, Converts.ToDbl(ws.Cells("G3").Value, 0))
        Assert.True(ws.Cells("H3").Value Is Nothing OrElse CStr(ws.Cells("H3").Value) = "")
        Dim key As String = "0" & ConstDefinition.sp_iDataRow & "A01" & ConstDefinition.sp_iDataRow & "Cát vàng" & ConstDefinition.sp_iDataRow & "m3" & ConstDefinition.sp_iDataRow & "35000"
        Assert.Equal(2, CInt(map(key)))
    End Sub
End Class
