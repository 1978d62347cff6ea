Imports Xunit
Imports BrameNix
Imports SpreadsheetGear

' The estimate export's sheet writers (005 WeltaFen / ExportExcel_QT, issue 16): each writes its sheet into the
' export workbook, the workbook is saved as .xlsx and opened again, and its cells are checked.
Public Class WeltaFenExportTests

    Private Shared Function NewExportView(ByVal File As String, ByVal ParamArray Sheets() As String) As SpreadsheetGear.Windows.Forms.WorkbookView
        Dim v As New SpreadsheetGear.Windows.Forms.WorkbookView
        v.ActiveWorkbook = Factory.GetWorkbookSet(ZentaLio.GetCultureInfos).Workbooks.Add()
        For Each s As String In Sheets
            v.ActiveWorkbook.Worksheets.Add().Name = s
        Next
        v.ActiveWorkbook.FullName = File
        Return v
    End Function

    Private Shared Function SaveAndOpen(ByVal v As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal File As String) As IWorkbook
        v.ActiveWorkbook.SaveAs(File, FileFormat.OpenXMLWorkbook)
        Return Factory.GetWorkbook(File, ZentaLio.GetCultureInfos)
    End Function

    ' One item as the export data holds it: its name, then the machine price table (GridGiaM) with its pricing method.
    Private Shared Function Item(ByVal Name As String, ByVal Method As String, ByVal ParamArray Machines()() As String) As RenreDex.Zendaria.EtaData.cHMData
        Dim tb As New DataTable
        For Each c As String In New String() {"State", "STT", "MSVT", "MSDM", "TenVT", "DVTinh", "GiaGoc", "GiaTB", "HSGiaTB", "GiaTBxHS", "BuGiaNG", "BuGiaNC", "BuGiaNL", "BuGia", "GiaHT", "RowIndex"}
            tb.Columns.Add(c, GetType(String))
        Next
        For i As Integer = 0 To Machines.Length - 1
            Dim m() As String = Machines(i)
            tb.Rows.Add("", CStr(i + 1), m(0), "", m(1), "ca", m(2), m(3), m(4), "", "0", "0", "0", "0", m(5), CStr(i))
        Next
        Dim s As String = MiraLio.EtaDataTable.mDataTable.DataTable2Str(tb)
        Return New RenreDex.Zendaria.EtaData.cHMData(Name & ConstDefinition.sp_oHMInfos & "GridGiaM" & ConstDefinition.sp_iHMInfos & Method & ConstDefinition.sp_iHMInfos & FenveVia.Compression.CompressFuns.CompressString(s))
    End Function

    ' Two items that use the same mixer at the same prices share one row of the machine price sheet, whose price
    ' is the average price times the coefficient (method NhanHeSo); a machine of one item only gets its own row,
    ' and the later sheets find each machine's row by code for either item.
    <Fact>
    Public Sub GiaM_SharedMachineOneRow_PriceByMethod()
        Dim f As String = IO.Path.Combine(IO.Path.GetTempPath(), "WeltaFen_GiaM.xlsx")
        Dim v = NewExportView(f, "Giá Máy")
        Dim mixer() As String = {"M101", "Máy trộn 250l", "400000", "500000", "1.1", "550000"}
        Dim hms() As RenreDex.Zendaria.EtaData.cHMData = {
            Item("Móng", "NhanHeSo", mixer),
            Item("Thân", "NhanHeSo", mixer, New String() {"M205", "Máy đầm dùi", "200000", "250000", "1", "250000"})}
        Assert.True(RenreDex.ExportExcel_QT.mExport_GiaM.Write_GiaM(hms, v))
        Dim wb As IWorkbook = SaveAndOpen(v, f)
        Dim ws As IWorksheet = wb.Worksheets("Giá Máy")
        Assert.Equal("M101", CStr(ws.Cells("C5").Value))
        Assert.Equal("M205", CStr(ws.Cells("C6").Value))
        Assert.True(ws.Cells("C7").Value Is Nothing OrElse CStr(ws.Cells("C7").Value) = "")
        Assert.Equal("=J5", ws.Cells("O5").Formula)
        Assert.Equal("=H5*I5", ws.Cells("J5").Formula)
        Assert.Equal(4, RenreDex.ExportExcel_QT.mExport_GiaM.GiaM_Map_Find(1, "M101", "", "", -1, -1, -1, -1, -1, -1, -1, -1, -1))
        Assert.Equal(5, RenreDex.ExportExcel_QT.mExport_GiaM.GiaM_Map_Find(1, "M205", "", "", -1, -1, -1, -1, -1, -1, -1, -1, -1))
        Assert.Equal(-1, RenreDex.ExportExcel_QT.mExport_GiaM.GiaM_Map_Find(0, "M999", "", "", -1, -1, -1, -1, -1, -1, -1, -1, -1))
    End Sub

    ' The machine summary (THM) of an item: the machine's row takes its prices from its row of the machine price sheet
    ' and its quantity from the works that use it, each linked to its work on the quantities sheet; the item total
    ' row is what the cost summary reads, and the unit price analyses find the machine's row by work row.
    <Fact>
    Public Sub THM_LinksPriceSheetAndQuantities()
        Dim f As String = IO.Path.Combine(IO.Path.GetTempPath(), "WeltaFen_THM.xlsx")
        Dim v = NewExportView(f, "Tiên lượng", "Giá Máy", "THM")
        Dim tl As New DataTable
        For Each c As String In New String() {"State", "STT", "MSCV", "TenCV", "DVTinh", "TenCK", "SoCK", "Dai", "Rong", "Cao",
                "HSPhu", "KLPhu", "KL", "DGVL", "DGVLp", "DGNC", "DGM", "GTVL", "GTVLp", "GTNC", "GTM", "HSVL", "HSNC", "HSM", "RowIndex"}
            tl.Columns.Add(c, GetType(String))
        Next
        Dim w As DataRow = tl.Rows.Add() : w("STT") = "1" : w("MSCV") = "AF.11111" : w("TenCV") = "Bê tông móng" : w("DVTinh") = "m3" : w("KL") = "10" : w("RowIndex") = "0"
        Dim thm As New DataTable
        For Each c As String In New String() {"State", "STT", "MSVT", "TenVT", "DVTinh", "F", "KLTC", "KLDM", "HS", "KLVT", "GiaGoc", "L", "GiaTB", "N", "O", "P",
                "HSGiaTB", "R", "S", "T", "U", "V", "W", "GiaHT", "Y", "Z", "AA", "TLRowIndex", "RowIndex"}
            thm.Columns.Add(c, GetType(String))
        Next
        Dim m As DataRow = thm.Rows.Add() : m("MSVT") = "M101" : m("TenVT") = "Máy trộn 250l" : m("DVTinh") = "ca" : m("KLVT") = "0.95" : m("GiaGoc") = "400000" : m("GiaHT") = "550000" : m("TLRowIndex") = "-1" : m("RowIndex") = "0"
        Dim d As DataRow = thm.Rows.Add() : d("MSVT") = "AF.11111" : d("KLDM") = "0.095" : d("KLTC") = "10" : d("TLRowIndex") = "0" : d("RowIndex") = "1"
        Dim enc = Function(t As DataTable) FenveVia.Compression.CompressFuns.CompressString(MiraLio.EtaDataTable.mDataTable.DataTable2Str(t))
        Dim hm As New RenreDex.Zendaria.EtaData.cHMData("Móng" _
            & ConstDefinition.sp_oHMInfos & "GridTL" & ConstDefinition.sp_iHMInfos & "" & ConstDefinition.sp_iHMInfos & enc(tl) _
            & ConstDefinition.sp_oHMInfos & "GridTHM" & ConstDefinition.sp_iHMInfos & "" & ConstDefinition.sp_iHMInfos & enc(thm))
        Dim gm = Item("Móng", "NhapTay", New String() {"M101", "Máy trộn 250l", "400000", "500000", "1", "550000"})
        hm.Datas.Add("GridGiaM", gm.Datas("GridGiaM")) : hm.DatasInfos.Add("GridGiaM", "NhapTay")
        Dim hms() As RenreDex.Zendaria.EtaData.cHMData = {hm}
        Assert.True(RenreDex.mExport_TienLuong.Write_TienLuong(hms, v))
        Assert.True(RenreDex.ExportExcel_QT.mExport_GiaM.Write_GiaM(hms, v))
        Assert.True(RenreDex.mExport_THM.Write_THM(hms, v))
        Dim ws As IWorksheet = SaveAndOpen(v, f).Worksheets("THM")
        ' Title on row 6, the machine on row 7, the work that uses it on row 8, the item total on row 9.
        Assert.Equal("M101", CStr(ws.Cells("C7").Value))
        Assert.Equal("='Giá Máy'!G5", ws.Cells("K7").Formula)
        Assert.Equal("='Giá Máy'!O5", ws.Cells("X7").Formula)
        Assert.Equal("=SUM(J8:J8)", ws.Cells("J7").Formula)
        Assert.Equal("='Tiên lượng'!M7", ws.Cells("G8").Formula)
        Assert.Equal("CỘNG HẠNG MỤC", CStr(ws.Cells("E9").Value))
        Assert.Equal(8, CInt(RenreDex.mExport_THM.THM_Map("THM0")))
        Assert.Equal(6, CInt(RenreDex.mExport_THM.txmcmckchdx8("0>M101>0")))
    End Sub

    ' The equipment cost summary (THCPTB) lists the equipment rows (group TB) from row 12, totals columns I..K of
    ' the rows that have a unit below them and, in an .xlsx workbook, writes the amount in words the data carries.
    <Fact>
    Public Sub THCPTB_ListsEquipmentAndTotals()
        Dim f As String = IO.Path.Combine(IO.Path.GetTempPath(), "WeltaFen_THCPTB.xlsx")
        Dim v = NewExportView(f, "THCPTB")
        Dim tb As New DataTable
        For c As Integer = 0 To 10
            tb.Columns.Add("C" & c, GetType(String))
        Next
        tb.Columns.Add("Nhom", GetType(String)) : tb.Columns.Add("RowIndex", GetType(Integer))
        tb.Rows.Add("", "1", "TB01", "cái", "2", "1000000", "", "", "2000000", "200000", "2200000", "TB", 0)
        tb.Rows.Add("", "2", "TB02", "bộ", "1", "3000000", "", "", "3000000", "300000", "3300000", "TB", 1)
        tb.Rows.Add("", "Năm triệu năm trăm nghìn đồng", "", "", "", "", "", "", "", "", "", "@TT", 2)
        Dim s As String = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(tb), "mHangMuc2Str")
        Assert.True(RenreDex.WeltaFen.mExport_THCPTB.Write_THCPTB(s, "", v))
        Assert.Equal(13, CInt(RenreDex.WeltaFen.mExport_THCPTB.THCPTB_Map("SUMRow")))
        Dim ws As IWorksheet = SaveAndOpen(v, f).Worksheets("THCPTB")
        Assert.Equal("TB01", CStr(ws.Cells("C12").Value))
        Assert.Equal("TB02", CStr(ws.Cells("C13").Value))
        Assert.Equal("TỔNG CỘNG", CStr(ws.Cells("A14").Value))
        Assert.Contains("I12:I13", ws.Cells("I14").Formula)
        Assert.Equal("Năm triệu năm trăm nghìn đồng", CStr(ws.Cells("B15").Value))
    End Sub
End Class
