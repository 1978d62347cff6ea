Imports Xunit
Imports BrameNix
Imports SpreadsheetGear

' The estimate export's sheet writers (005 WeltaFen / ExportExcel_QT): each writes its sheet into the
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
        For Each c As String In New String() {"State", "STT", "MSVT", "MSDM", "TenVT", "DVTinh", "GiaGoc", "GiaTB", "HSGiaTB", "GiaTBxHS", "BuGiaNG", "BuGiaNC", "BuGiaNL", "BuGia", "GiaHT", "Nhom", "RowIndex"}
            tb.Columns.Add(c, GetType(String))
        Next
        For i As Integer = 0 To Machines.Length - 1
            Dim m() As String = Machines(i)
            tb.Rows.Add("", CStr(i + 1), m(0), "", m(1), "ca", m(2), m(3), m(4), "", "0", "0", "0", "0", m(5), "VT", CStr(i))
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
        Assert.Equal(6, CInt(RenreDex.mExport_THM.THM_CVMap("0>M101>0")))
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

    ' A table as a sheet of the project keeps it (GridData "Data": the MDB text, compressed).
    Private Shared Function Saved(ByVal tb As DataTable) As String
        Return FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(tb), "")
    End Function

    Private Shared Function Table(ByVal Columns As String, ByVal ParamArray Rows()() As String) As DataTable
        Dim tb As New DataTable
        For Each c As String In Split(Columns, ",")
            tb.Columns.Add(c, GetType(String))
        Next
        For Each r As String() In Rows
            tb.Rows.Add(r)
        Next
        Return tb
    End Function

    ' A cost summary cell as GridTHKP keeps it (a Range with its formula).
    Private Shared Function Cell(ByVal Formula As String) As String
        Dim r As New MiraLio.WelroVan.Range(0, 0, "")
        r.Formula = Formula
        Return r.ToStrX
    End Function

    ' An item whose sheets saved one work (quantities, unit price summary) and the fuel its machines use (THNL).
    Private Shared Function EstimateItem(ByVal Name As String, ByVal MSCV As String, ByVal KL As String) As RenreDex.Zendaria.EtaData.cHangMuc
        Dim hm As New RenreDex.Zendaria.EtaData.cHangMuc("")
        hm.TenHM = Name
        hm.May_CachTinhGiaMay = BrameNix.mEnums.CachTinhGiaMayEnum.NhanHeSo
        ' The work stands below an empty first row, as the analysis links works from the item's second row on.
        Dim tl As New RenreDex.Zendaria.WelroVan.cTLData(2)
        Dim r As DataRow = tl.Data.Rows(1)
        r("STT") = "1" : r("MSCV") = MSCV : r("TenCV") = "Bê tông " & MSCV : r("DVTinh") = "m3" : r("KL") = KL : r("DGVL") = "1000"
        hm.GridData_TienLuong.Item("Data", "", True) = Saved(tl.Data)
        hm.TLData = tl
        hm.GridData_DGTH.Item("Data", "", True) = Saved(Table("State,STT,MSCV,TenCV,DVTinh,KL,DonGia,ThanhTien,Nhom,RowIndex",
            New String() {"", "", "", "ĐƠN GIÁ TỔNG HỢP", "", "", "", "", "TH", "0"},
            New String() {"", "1", MSCV, "Bê tông " & MSCV, "m3", KL, "1000", "", "CV", "1"},
            New String() {"", "", "", "Tổng cộng", "", "", "", "", "SUM", "2"}))
        hm.GridData_THNL.Item("Data", "", True) = Saved(Table("Nhom,STT,MSVT,TenVT,DVTinh,F,G,H,I,J,K,L,M,N,O,RowIndex",
            New String() {"TH", "", "", "BẢNG TỔNG HỢP NHIÊN LIỆU", "", "", "", "", "", "", "", "", "", "", "", "0"},
            New String() {"", "1", "D", "Dầu diesel " & Name, "lít", "", "", "", "", "", "", "", "", "", "", "1"}))
        Return hm
    End Function

    ' The estimate export of a project of two items, run by the progress form cEta3ExcelIO.WriteExport shows for the
    ' program's own template kind (Eta): the export data (the works, the items' saved sheets as AllHM2Str packs them,
    ' the project summaries) fills a copy of the shipped template, and the workbook, opened again, holds the
    ' information sheet, both items on the quantities, summary and unit price sheets, the fuel summary the items
    ' saved (read back from the temp files AllHM2Str writes), and the project cost summary linked to the equipment
    ' summary.
    <Fact>
    Public Sub EstimateExport_TwoItemsToOneWorkbook()
        Dim OldDA = RenreDex.AppMain.DA, OldHMIndex As Integer = RenreDex.AppMain.HMIndex
        Try
            RenreDex.AppMain.DA = New RenreDex.Zendaria.EtaData.cDuAn
            With RenreDex.AppMain.MyCT
                .TenCT = "Trường tiểu học"
                .MauTHKP = New RenreDex.Zendaria.cMauTHKP With {.Path = ""}
                .HangMucs = New List(Of RenreDex.Zendaria.EtaData.cHangMuc) From {EstimateItem("Móng", "AF.11111", "10"), EstimateItem("Thân", "AF.22222", "2.5")}
            End With
            ' Each item's unit price analysis, as its sheet (cChietTinhDoc) works it out and saves it.
            For i As Integer = 0 To 1
                RenreDex.AppMain.HMIndex = i
                Dim ct As New RenreDex.cChietTinhDoc() With {.MeLoadOK = True, .HeSoCP = New Hashtable From {{"hsVAT", "10%ÆVAT"}}}
                Assert.True(ct.FillData())
                RenreDex.AppMain.CurentHM.GridData_ChietTinh.Item("Data", "", True) = Saved(ct.Data)
                RenreDex.AppMain.CurentHM.GridData_ChietTinh.Item("BangChietTinh", "", True) = "RenreDex.cChietTinhDoc"
            Next
            RenreDex.AppMain.HMIndex = 0
            RenreDex.AppMain.Lock_GridData_SaveAll = True
            Dim HMs As String = RenreDex.ExportExcel_QT.mHangMuc2Str.AllHM2Str()
            RenreDex.AppMain.Lock_GridData_SaveAll = False
            Dim TB As DataTable = Table("C0,C1,C2,C3,C4,C5,C6,C7,C8,C9,C10,Nhom,RowIndex",
                New String() {"", "1", "TB01", "cái", "2", "1000000", "", "", "2000000", "200000", "2200000", "TB", "0"},
                New String() {"", "Hai triệu hai trăm nghìn đồng", "", "", "", "", "", "", "", "", "", "@TT", "1"})
            Dim KP As DataTable = Table("State,STT,KMCP,KyHieu,DienGiaiCongThuc,TyLe,ThanhTien,ThueVAT,ThanhTienSauThue,Nhom,Height,RowIndex,MoreInfo",
                New String() {"", "BẢNG TỔNG HỢP KINH PHÍ", "", "", "", "", "", "", "", "", "", "0", ""},
                New String() {"", "", "", "", "", "", "", "", "", "", "", "1", ""},
                New String() {"", "", "", "", "", "", "", "", "", "", "", "2", ""},
                New String() {"", "", "", "", "", "", "", "", "", "", "", "3", ""},
                New String() {"", "1", "Chi phí thiết bị", "Gtb", "", "", Cell("=#CPTBTruocThue"), "", "", "", "", "4", ""})
            ' The project summaries follow the works (sp_iCongTrinh): tender price, construction costs, equipment
            ' costs, cost summary, each its settings text and its table.
            Dim Sums As String = String.Join(ConstDefinition.sp_oDataRow, New String() {
                ConstDefinition.sp_iCongViec, ConstDefinition.sp_iCongViec,
                ConstDefinition.sp_iCongViec & FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(TB), "mHangMuc2Str"),
                ConstDefinition.sp_iCongViec & FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(KP), "mHangMuc2Str")})
            Dim s As String = "Trường tiểu học" & ConstDefinition.sp_iDataRow & "UBND xã" & ConstDefinition.sp_oDataRow & HMs & ConstDefinition.sp_iCongTrinh & Sums
            Dim f As String = IO.Path.Combine(IO.Path.GetTempPath(), "EstimateExport.xlsx")
            IO.File.Copy(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(WeltaFenExportTests).Assembly.Location), "..", "Data", "Export.xls"), f, True)
            Dim frm As New RenreDex.frmExportExcelProgress With {.MauExcel = BrameNix.mEnums.MauExcelExportEnum.Eta, .Filename = f,
                .Data = FenveVia.Compression.CompressFuns.CompressByte(System.Text.Encoding.UTF8.GetBytes(s), "alkjsgdauhsdvfuga")}
            ' Messages the export shows (a template missing here, sheets not yet worked out) are answered as a user's OK.
            BoxesShownBy(Sub() Assert.Equal(System.Windows.Forms.DialogResult.OK, frm.ShowDialog()))

            Dim wb As IWorkbook = Factory.GetWorkbook(f, ZentaLio.GetCultureInfos)
            Assert.Equal("Trường tiểu học", CStr(wb.Worksheets("Thông tin").Cells("E5").Value))
            Assert.Equal("UBND xã", CStr(wb.Worksheets("Thông tin").Cells("E7").Value))
            Assert.Equal("HẠNG MỤC: Thân", CStr(wb.Worksheets("Tiên lượng").Cells("D11").Value))
            Assert.Equal("AF.22222", CStr(wb.Worksheets("Tiên lượng").Cells("C13").Value))
            For Each Sheet As String In New String() {"THVL", "THM", "THKPHM"}
                Assert.Equal("HẠNG MỤC: Thân", CStr(wb.Worksheets(Sheet).Cells("B8").Value))
            Next
            Assert.Equal("HẠNG MỤC: Thân", CStr(wb.Worksheets("THNC").Cells("A10").Value))
            Assert.Equal("Dầu diesel Thân", CStr(wb.Worksheets("THNL").Cells("D5").Value))
            Assert.Equal("TB01", CStr(wb.Worksheets("THCPTB").Cells("C12").Value))
            Assert.Equal("=THCPTB!I13", wb.Worksheets("THKP").Cells("G5").Formula)
            Assert.Equal("=F6*G6", wb.Worksheets("ĐGTH").Cells("H6").Formula)
            ' The second item's analysis: its work and the material at the item's unit price, linked to its quantities row.
            Assert.Equal("='Tiên lượng'!C13", wb.Worksheets("Chiết tính").Cells("C15").Formula)
            Assert.Equal("='Tiên lượng'!N13", wb.Worksheets("Chiết tính").Cells("H17").Formula)
        Finally
            RenreDex.AppMain.Lock_GridData_SaveAll = False
            RenreDex.AppMain.DA = OldDA : RenreDex.AppMain.HMIndex = OldHMIndex
            ' The writers reach the main window's pages (RenreDex.Form1): its instance made here goes with the test.
            RenreDex.My.MyProject.Forms.Form1 = Nothing
        End Try
    End Sub

    ' The works' cost summary (WeltaFen _Write_THKP) with the survey costs before and after tax (=#CPKSTruocThue,
    ' =#CPKSSauThue) in column G: each links to the items' survey rows of its own (_Gtt, _Gxd) on THKPHM; with no
    ' survey row after tax the export is still reported done.
    <Fact>
    Public Sub THKP_SurveyCostsLinkTheItemsSurveyRows()
        Dim KP As DataTable = Table("State,STT,KMCP,KyHieu,DienGiaiCongThuc,TyLe,ThanhTien,ThueVAT,ThanhTienSauThue,Nhom,Height,RowIndex,MoreInfo")
        For i As Integer = 0 To 5
            KP.Rows.Add("", "", "", "", "", "", If(i = 4, Cell("=#CPKSTruocThue"), If(i = 5, Cell("=#CPKSSauThue"), "")), "", "", "", "", CStr(i), "")
        Next
        Dim s As String = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(KP), "mHangMuc2Str")
        Dim Rows As Hashtable = RenreDex.ExportExcel_QT.mExport_THKPHM.HMKhaoSatRows
        Try
            Rows.Clear() : Rows.Add("Móng_Gtt", 10)
            Dim f As String = IO.Path.Combine(IO.Path.GetTempPath(), "WeltaFen_THKP.xlsx")
            Assert.True(RenreDex.WeltaFen.mExport_THKP._Write_THKP(s, "", NewExportView(f, "THKPHM", "THKP")))
            Rows.Add("Móng_Gxd", 11)
            Dim v = NewExportView(f, "THKPHM", "THKP")
            Assert.True(RenreDex.WeltaFen.mExport_THKP._Write_THKP(s, "", v))
            Assert.Equal("=THKPHM!F11", v.ActiveWorkbook.Worksheets("THKP").Cells("G5").Formula)
            Assert.Equal("=THKPHM!F12", v.ActiveWorkbook.Worksheets("THKP").Cells("G6").Formula)
        Finally
            Rows.Clear()
        End Try
    End Sub

    ' The items' cost summary sheet (THKPHM) of an item whose materials line is described "A1 x hsRVL", a symbol times
    ' the item's own materials coefficient (1.1): the description links the coefficient on "Thông tin" and reads
    ' "A1 x 1.1"; "(A1 + B1) x hsRVL" reads "(A1 + B1) x 1.1".
    <Fact>
    Public Sub THKPHM_ARowCoefficientAfterASymbolIsLinkedInTheDescription()
        Dim OldDA = RenreDex.AppMain.DA
        Try
            RenreDex.AppMain.DA = New RenreDex.Zendaria.EtaData.cDuAn
            Dim hm = EstimateItem("Móng", "AF.11111", "10")
            hm.MauTHKPHM(True) = New RenreDex.Zendaria.cMauTHKPHM With {.HeSo = New Hashtable From {{"hsRVL", "1,1ÆHệ số riêng vật liệu"}},
                .Lines = {New RenreDex.Zendaria.cMauTHKPHMLine("", "1", "Chi phí vật liệu", "VL", "A1 x hsRVL", "0", ""),
                          New RenreDex.Zendaria.cMauTHKPHMLine("", "2", "Chi phí nhân công", "NC", "(A1 + B1) x hsRVL", "0", "")}}
            RenreDex.AppMain.MyCT.HangMucs = New List(Of RenreDex.Zendaria.EtaData.cHangMuc) From {hm}
            Dim v = NewExportView(IO.Path.Combine(IO.Path.GetTempPath(), "WeltaFen_THKPHM.xlsx"), "Thông tin", "THKPHM")
            Assert.True(RenreDex.ExportExcel_QT.mExport_THKPHM.Write_THKPHM({New RenreDex.Zendaria.EtaData.cHMData("Móng")}, v))
            Dim ws As IWorksheet = v.ActiveWorkbook.Worksheets("THKPHM")
            Assert.Equal("A1 x 1.1", CStr(ws.Cells("E7").Value))
            Assert.Equal("(A1 + B1) x 1.1", CStr(ws.Cells("E8").Value))
        Finally
            RenreDex.AppMain.DA = OldDA
        End Try
    End Sub

    ' The works' cost summary (WeltaFen _Write_THKP) with a design appraisal fee typed with spaced multiply signs
    ' (=Gxd x nsThamTraTKKT(#LoaiCT;Gxd)) at 0.2% of Gxd: the fee's formula keeps the rule's minimum of 2,000,000, as
    ' the summary grid does.
    <Fact>
    Public Sub THKP_AFeeTypedWithSpacedMultiplySignsKeepsItsMinimum()
        Dim KP As DataTable = Table("State,STT,KMCP,KyHieu,DienGiaiCongThuc,TyLe,ThanhTien,ThueVAT,ThanhTienSauThue,Nhom,Height,RowIndex,MoreInfo")
        For i As Integer = 0 To 5
            KP.Rows.Add("", "", "", If(i = 4, "Gxd", ""), "", If(i = 5, "Gxd x 0,2%", ""), If(i = 5, Cell("=Gxd x nsThamTraTKKT(#LoaiCT;Gxd)"), ""), "", "", "", "", CStr(i), "")
        Next
        Dim s As String = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(KP), "mHangMuc2Str")
        Dim v = NewExportView(IO.Path.Combine(IO.Path.GetTempPath(), "WeltaFen_THKP2.xlsx"), "THKP")
        Assert.True(RenreDex.WeltaFen.mExport_THKP._Write_THKP(s, "", v))
        Assert.Contains("IF(G5*E6<2000000;2000000;G5*E6)", v.ActiveWorkbook.Worksheets("THKP").Cells("G6").Formula)
    End Sub

    ' The short analysis export (WeltaFen Write_ChietTinh_RutGon) of a project whose two items differ in costing
    ' materials into the analysis (ChiTinhCPVatTu), the first item open: the export is reported done, and after it each
    ' item keeps its own.
    ' The messages it shows (the items' cost summaries not yet worked out) are answered as a user's OK.
    <Fact>
    Public Sub ShortAnalysis_EachItemKeepsItsOwnMaterialCostSetting()
        Dim OldDA = RenreDex.AppMain.DA, OldHMIndex As Integer = RenreDex.AppMain.HMIndex
        Try
            RenreDex.AppMain.DA = New RenreDex.Zendaria.EtaData.cDuAn
            RenreDex.AppMain.MyCT.HangMucs = New List(Of RenreDex.Zendaria.EtaData.cHangMuc) From {EstimateItem("Móng", "AF.11111", "10"), EstimateItem("Thân", "AF.22222", "2.5")}
            RenreDex.AppMain.MyCT.HangMucs(0).getProperties.Item("ChiTinhCPVatTu") = "False"
            RenreDex.AppMain.MyCT.HangMucs(1).getProperties.Item("ChiTinhCPVatTu") = "True"
            RenreDex.AppMain.HMIndex = 0
            Dim v = AnalysisView()
            BoxesShownBy(Sub() Assert.True(RenreDex.WeltaFen.mExport_ChietTinh.Write_ChietTinh_RutGon(v)))
            Assert.Equal("False", RenreDex.AppMain.MyCT.HangMucs(0).getProperties.Item("ChiTinhCPVatTu"))
            Assert.Equal("True", RenreDex.AppMain.MyCT.HangMucs(1).getProperties.Item("ChiTinhCPVatTu"))
        Finally
            RenreDex.AppMain.DA = OldDA : RenreDex.AppMain.HMIndex = OldHMIndex
            RenreDex.My.MyProject.Forms.Form1 = Nothing
        End Try
    End Sub

    ' An item that adds freight to its material prices (GridGiaVL "CongCuocVC") with its freight table (river:
    ' GridCuocSong, manual haulage: GridCuocBo): one material and its total freight.
    Private Shared Function RiverItem(ByVal Name As String, ByVal MSVT As String, ByVal TenVT As String, ByVal TongCuoc As String, Optional ByVal Grid As String = "GridCuocSong") As RenreDex.Zendaria.EtaData.cHMData
        Dim tb As DataTable = Table("State,STT,MSVT,TenVT,DVTinh,CuLy,TongCuoc,Nhom,RowIndex",
            New String() {"", "", "", "Vận chuyển bằng đường sông", "", "", "", "TH", "0"},
            New String() {"", "1", MSVT, TenVT, "m3", "20", TongCuoc, "VT", "1"})
        Return New RenreDex.Zendaria.EtaData.cHMData(Name & ConstDefinition.sp_oHMInfos & "GridGiaVL" & ConstDefinition.sp_iHMInfos & "CongCuocVC" & ConstDefinition.sp_iHMInfos & "" _
            & ConstDefinition.sp_oHMInfos & Grid & ConstDefinition.sp_iHMInfos & "" & ConstDefinition.sp_iHMInfos & FenveVia.Compression.CompressFuns.CompressString(MiraLio.EtaDataTable.mDataTable.DataTable2Str(tb)))
    End Function

    ' The river freight sheet of twelve items, of which the first and the twelfth (index 11) carry sand at 5,000 and
    ' the rest stone: the price sheet finds a material's freight row by its item, so each of those two finds its own
    ' row, and the second item (index 1), which carries no sand, finds none and is still the item asked for.
    <Fact>
    Public Sub CuocSong_FindTakesOnlyTheRowOfTheItemAskedFor()
        Dim f As String = IO.Path.Combine(IO.Path.GetTempPath(), "WeltaFen_CuocSong.xlsx")
        Dim v = NewExportView(f, "Cước sông")
        Dim hms(11) As RenreDex.Zendaria.EtaData.cHMData
        For i As Integer = 0 To 11
            If i = 0 OrElse i = 11 Then
                hms(i) = RiverItem("Hạng mục " & (i + 1), "CAT", "Cát vàng", "5000")
            Else
                hms(i) = RiverItem("Hạng mục " & (i + 1), "DA", "Đá dăm", "7000")
            End If
        Next
        Assert.True(RenreDex.ExportExcel_QT.mExport_CuocSong.Write_CuocSong(hms, v))
        ' Each item takes four rows: its name, the table's heading, the material, a blank row.
        Dim Item As Integer = 0
        Assert.Equal(2, RenreDex.ExportExcel_QT.mExport_CuocSong.CuocSong_Find(Item, "CAT", "Cát vàng", "m3", 5000))
        Item = 11
        Assert.Equal(46, RenreDex.ExportExcel_QT.mExport_CuocSong.CuocSong_Find(Item, "CAT", "Cát vàng", "m3", 5000))
        Item = 1
        Assert.Equal(-1, RenreDex.ExportExcel_QT.mExport_CuocSong.CuocSong_Find(Item, "CAT", "Cát vàng", "m3", 5000))
        Assert.Equal(1, Item)
        Assert.Equal(6, RenreDex.ExportExcel_QT.mExport_CuocSong.CuocSong_Find(Item, "DA", "Đá dăm", "m3", 7000))
    End Sub

    ' The river freight sheet of two items that carry sand at 125 and 130: a lookup of sand at 12 finds no row,
    ' though the one freight that begins with its digits is left.
    <Fact>
    Public Sub CuocSong_FindOfAFreightThatOnlyBeginsAnothersFindsNone()
        Dim v = NewExportView(IO.Path.Combine(IO.Path.GetTempPath(), "WeltaFen_CuocSong.xlsx"), "Cước sông")
        Assert.True(RenreDex.ExportExcel_QT.mExport_CuocSong.Write_CuocSong({RiverItem("Móng", "CAT", "Cát vàng", "125"), RiverItem("Thân", "CAT", "Cát vàng", "130")}, v))
        Assert.Equal(-1, RenreDex.ExportExcel_QT.mExport_CuocSong.CuocSong_Find(0, "CAT", "Cát vàng", "m3", 12))
    End Sub

    ' The manual haulage sheet (Cước TC, a region's layout as exCuocTC_DongThap writes it) of two items that carry the
    ' same sand at different freights: a lookup by item, code, name and unit with no freight given (-1) finds the sand
    ' of the item asked for; a third item's stone, alone of its kind, is not found at a freight it does not carry.
    <Fact>
    Public Sub CuocTC_FindWithoutAFreightTakesTheRowOfTheItemAskedFor()
        Dim v = NewExportView(IO.Path.Combine(IO.Path.GetTempPath(), "WeltaFen_CuocTC.xlsx"), "Cước TC")
        Dim Map As Hashtable = RenreDex.ExportExcel_QT.mExport_CuocTC.CuocTC_VTMap
        Map.Clear()
        Dim Row As Integer = 0
        Try
            Assert.True(RenreDex.WeltaFen.exCuocTC.exCuocTC_DongThap.Write_CuocTC_DongThap_HM(RiverItem("Móng", "CAT", "Cát vàng", "87000", "GridCuocBo"), v.ActiveWorkbook.Worksheets("Cước TC"), Row, Map, 0))
            Assert.True(RenreDex.WeltaFen.exCuocTC.exCuocTC_DongThap.Write_CuocTC_DongThap_HM(RiverItem("Thân", "CAT", "Cát vàng", "65000", "GridCuocBo"), v.ActiveWorkbook.Worksheets("Cước TC"), Row, Map, 1))
            Assert.Equal(6, RenreDex.ExportExcel_QT.mExport_CuocTC.CuocTC_Find(1, "CAT", "Cát vàng", "m3"))
            Assert.Equal(2, RenreDex.ExportExcel_QT.mExport_CuocTC.CuocTC_Find(0, "CAT", "Cát vàng", "m3"))
            Assert.Equal(6, RenreDex.ExportExcel_QT.mExport_CuocTC.CuocTC_Find(1, "CAT", "Cát vàng", "m3", 65000))
            Assert.True(RenreDex.WeltaFen.exCuocTC.exCuocTC_DongThap.Write_CuocTC_DongThap_HM(RiverItem("Mái", "DA", "Đá dăm", "7000", "GridCuocBo"), v.ActiveWorkbook.Worksheets("Cước TC"), Row, Map, 2))
            Assert.Equal(-1, RenreDex.ExportExcel_QT.mExport_CuocTC.CuocTC_Find(2, "DA", "Đá dăm", "m3", 9000))
        Finally
            Map.Clear()
        End Try
    End Sub

    ' The material price sheet (Giá VL) of an item whose sand is priced by coefficient (NhanHeSo): the sand's row is
    ' written from row 5 and the export reports it written; so does the manual haulage sheet of items that carry no
    ' freight.
    <Fact>
    Public Sub GiaVL_AMaterialsRowIsWrittenAndReportedDone()
        Dim f As String = IO.Path.Combine(IO.Path.GetTempPath(), "WeltaFen_GiaVL.xlsx")
        Dim v = NewExportView(f, "Giá VL", "Cước TC")
        Dim tb As DataTable = Table("State,STT,MSVT,TenVT,DVTinh,GiaGoc,GiaTB,HSGiaTB,CuocOto,CuocDuongSong,CuocSucNguoi,CuocVCNoiBo,GiaHT,Nhom,RowIndex",
            New String() {"", "1", "CAT", "Cát vàng", "m3", "100000", "120000", "1.1", "0", "0", "0", "0", "132000", "VL", "0"})
        Dim hms() As RenreDex.Zendaria.EtaData.cHMData = {New RenreDex.Zendaria.EtaData.cHMData("Móng" & ConstDefinition.sp_oHMInfos & "GridGiaVL" & ConstDefinition.sp_iHMInfos & "NhanHeSo" _
            & ConstDefinition.sp_iHMInfos & FenveVia.Compression.CompressFuns.CompressString(MiraLio.EtaDataTable.mDataTable.DataTable2Str(tb)))}
        Assert.True(RenreDex.ExportExcel_QT.mExport_GiaVL.Write_GiaVL(hms, v))
        Assert.True(RenreDex.ExportExcel_QT.mExport_CuocTC.Write_CuocTC(hms, v))
        Dim ws As IWorksheet = SaveAndOpen(v, f).Worksheets("Giá VL")
        Assert.Equal("CAT", CStr(ws.Cells("C5").Value))
        Assert.Equal("=J5*K5", ws.Cells("L5").Formula)
    End Sub

    ' The manual haulage sheet (Write_CuocTC) of three items, the first with no freight: the second's and the third's
    ' hand haulage tables (Đồng Tháp, total in G, four head rows) carry sand at 87,000 and 65,000; each sand row is
    ' kept under its own item only, so a lookup by item finds that item's row.
    <Fact>
    Public Sub CuocTC_AnItemWithoutFreightFirstLeavesEachBlockUnderItsOwnItem()
        Dim Hand = Function(Name As String, TongCuoc As String)
                       Dim tb As DataTable = Table("State,STT,MSVT,TenVT,DVTinh,CuLy,TongCuoc,Nhom,RowIndex")
                       For i As Integer = 0 To 3
                           tb.Rows.Add("", "", "", "Vận chuyển thủ công " & i, "", "", "", "TH", CStr(i))
                       Next
                       tb.Rows.Add("", "1", "CAT", "Cát vàng", "m3", "20", TongCuoc, "VT", "4")
                       Dim h As New MiraLio.EtaData.StringHash("")
                       h("SheetType") = "RenreDex.cCuocTC_DongThap" : h("CotTongCuoc") = "G"
                       Return New RenreDex.Zendaria.EtaData.cHMData(Name & ConstDefinition.sp_oHMInfos & "GridGiaVL" & ConstDefinition.sp_iHMInfos & "CongCuocVC" & ConstDefinition.sp_iHMInfos & "" _
                           & ConstDefinition.sp_oHMInfos & "GridCuocBo" & ConstDefinition.sp_iHMInfos & FenveVia.Compression.CompressFuns.CompressString(h.ToStrX) _
                           & ConstDefinition.sp_iHMInfos & FenveVia.Compression.CompressFuns.CompressString(MiraLio.EtaDataTable.mDataTable.DataTable2Str(tb)))
                   End Function
        Dim v = NewExportView(IO.Path.Combine(IO.Path.GetTempPath(), "WeltaFen_CuocTC3.xlsx"), "Cước TC")
        Dim Map As Hashtable = RenreDex.ExportExcel_QT.mExport_CuocTC.CuocTC_VTMap
        Try
            Assert.True(RenreDex.ExportExcel_QT.mExport_CuocTC.Write_CuocTC({Item("Mái", "NhanHeSo"), Hand("Móng", "87000"), Hand("Thân", "65000")}, v))
            Assert.Equal("CAT", CStr(v.ActiveWorkbook.Worksheets("Cước TC").Cells("C13").Value))
            For Each k As String In Map.Keys
                If CInt(Map(k)) = 12 Then Assert.StartsWith("2" & ConstDefinition.sp_iDataRow, k)
            Next
            Assert.Equal(5, RenreDex.ExportExcel_QT.mExport_CuocTC.CuocTC_Find(1, "CAT", "Cát vàng", "m3"))
            Assert.Equal(12, RenreDex.ExportExcel_QT.mExport_CuocTC.CuocTC_Find(2, "CAT", "Cát vàng", "m3"))
        Finally
            Map.Clear()
        End Try
    End Sub

    ' One item whose unit price analysis (GridChietTinh, also read as Data14) is in the given layout: a row per
    ' {Nhom, MSCV, CPChung, STT} given (STT when given), CPChung the overhead's formula (value, formula), the row's height
    ' 0, the rest empty.
    Private Shared Function Analysis(ByVal Layout As String, ByVal ParamArray Rows()() As String) As RenreDex.Zendaria.EtaData.cHMData
        Dim tb As DataTable = Table("State,STT,MSCV,MSVT,ThanhPhanHP,DVTinh,DinhMuc,Gia,HS,ThanhTien,K,L,M,N,O,P,Q,R,S,Nhom,RowIndex,TLRows,DGTongHop,CPChung,Height")
        For i As Integer = 0 To Rows.Length - 1
            Dim r As DataRow = tb.Rows.Add()
            For Each c As DataColumn In tb.Columns : r(c) = "" : Next
            r("Height") = "0"
            r("Nhom") = Rows(i)(0) : r("MSCV") = Rows(i)(1) : r("CPChung") = Rows(i)(2) : r("RowIndex") = CStr(i)
            If Rows(i).Length > 3 Then r("STT") = Rows(i)(3)
        Next
        Return New RenreDex.Zendaria.EtaData.cHMData("Móng" & ConstDefinition.sp_oHMInfos & "GridChietTinh" & ConstDefinition.sp_iHMInfos & Layout _
            & ConstDefinition.sp_iHMInfos & FenveVia.Compression.CompressFuns.CompressString(MiraLio.EtaDataTable.mDataTable.DataTable2Str(tb)))
    End Function

    ' A view for the analysis sheet, whose coefficient cells the writers link to: the item's coefficients are
    ' listed below "[Name]" on the information sheet, as the template has them.
    Private Shared Function AnalysisView() As SpreadsheetGear.Windows.Forms.WorkbookView
        Dim v = NewExportView(IO.Path.Combine(IO.Path.GetTempPath(), "ChietTinh.xlsx"), "Thông tin", "Tiên lượng", "Chiết tính")
        Dim tt As IWorksheet = v.ActiveWorkbook.Worksheets("Thông tin")
        tt.Cells("A57").Value = "[Name]"
        Dim ks() As String = {"hsTTPK", "hsCPC", "hsTLTTT", "hsVAT", "hsLTNT"}
        For i As Integer = 0 To ks.Length - 1
            tt.Cells("C" & 58 + i).Value = ks(i)
        Next
        Return v
    End Function

    ' The horizontal analysis (cChietTinhNgang_HSDCDoc) of two works, the first with overhead on its direct cost (=L),
    ' the second on its labour (=J), by both exports' writers: each work's overhead (M) is worked out by its own
    ' formula, the first's on its direct cost L, the second's on its labour group J, times the overhead rate of the
    ' coefficients row (M3).
    <Fact>
    Public Sub HorizontalAnalysis_EachWorksOverheadByItsOwnFormula()
        Dim hm = Analysis("RenreDex.cChietTinhNgang_HSDCDoc", New String() {"TH", "", ""}, New String() {"CH", "", ""}, New String() {"CH", "", ""},
            New String() {"CV", "AF.11111", "0" & ConstDefinition.sp_iCell & "=L4*M3"}, New String() {"NhomNC", "", ""},
            New String() {"CV", "AF.22222", "0" & ConstDefinition.sp_iCell & "=J7*M3"}, New String() {"NhomNC", "", ""})
        For Each QT As Boolean In {True, False}
            Dim v = AnalysisView()
            Assert.Equal("", BoxesShownBy(Sub()
                                              If QT Then
                                                  RenreDex.ExportExcel_QT.mExport_ChietTinh.Write_ChietTinh({hm}, v)
                                              Else
                                                  RenreDex.WeltaFen.mExport_ChietTinh.Write_ChietTinh({hm}, v)
                                              End If
                                          End Sub, True))
            Dim ws As IWorksheet = v.ActiveWorkbook.Worksheets("Chiết tính")
            Assert.Equal("=L4*M3", ws.Cells("M4").Formula)
            Assert.Equal("=J7*M3", ws.Cells("M6").Formula)
        Next
    End Sub

    ' The vertical analyses (cChietTinhDoc_Chuan, by both exports' writers, and cChietTinhDoc_TachTieuDe) of two
    ' works, the first with an other direct cost row (hsTTPK), the second without: each work's direct cost adds its
    ' own material group, and the other direct cost row only in the work that has it.
    <Fact>
    Public Sub VerticalAnalysis_DirectCostAddsOnlyItsOwnWorksOtherDirectCost()
        Dim Rows()() As String = {New String() {"TH", "", ""},
            New String() {"CV", "AF.11111", "", "1) AF.11111 - Bê tông móng"}, New String() {"NhomVL", "", ""}, New String() {"HSCP:hsTTPK", "", ""}, New String() {"CPTrucTiep", "", ""},
            New String() {"CV", "AF.22222", "", "2) AF.22222 - Bê tông cột"}, New String() {"NhomVL", "", ""}, New String() {"CPTrucTiep", "", ""}}
        For Each w As String In {"QT:RenreDex.cChietTinhDoc_Chuan", "WeltaFen:RenreDex.cChietTinhDoc_Chuan", "QT:RenreDex.cChietTinhDoc_TachTieuDe"}
            Dim hm = Analysis(Split(w, ":")(1), Rows)
            Dim v = AnalysisView()
            Assert.Equal("", BoxesShownBy(Sub()
                                              If w.StartsWith("QT") Then
                                                  RenreDex.ExportExcel_QT.mExport_ChietTinh.Write_ChietTinh({hm}, v)
                                              Else
                                                  RenreDex.WeltaFen.mExport_ChietTinh.Write_ChietTinh({hm}, v)
                                              End If
                                          End Sub, True))
            Dim ws As IWorksheet = v.ActiveWorkbook.Worksheets("Chiết tính")
            Assert.Equal("=(J3)*G4", ws.Cells("J4").Formula)
            Assert.Equal("=J3+J4", ws.Cells("J5").Formula)
            Assert.Equal("=J7", ws.Cells("J8").Formula)
        Next
    End Sub

    ' The analysis (cChietTinhDoc_Chuan, by both exports' writers) of two items whose unit prices the export takes from
    ' the analysis, the first, on screen, recalculating them (TuDongTinhLaiDonGia) and the second not: only the first
    ' item's work on the quantities sheet (row 7; the second's row 10) takes its material price from its analysis.
    <Fact>
    Public Sub VerticalAnalysis_EachItemLinksItsPricesByItsOwnRecalculation()
        Dim OldDA = RenreDex.AppMain.DA, OldHMIndex As Integer = RenreDex.AppMain.HMIndex
        Dim Map As Hashtable = RenreDex.mExport_TienLuong.TienLuong_CVMap
        Try
            RenreDex.AppMain.DA = New RenreDex.Zendaria.EtaData.cDuAn
            RenreDex.AppMain.MyCT.HangMucs = New List(Of RenreDex.Zendaria.EtaData.cHangMuc) From {New RenreDex.Zendaria.EtaData.cHangMuc(""), New RenreDex.Zendaria.EtaData.cHangMuc("")}
            RenreDex.AppMain.MyCT.HangMucs(0).getProperties.Item("TuDongTinhLaiDonGia") = "True;False;False;False"
            RenreDex.AppMain.HMIndex = 0
            RenreDex.ExportExcel_QT.mExportExcFile.DonGia_TienLuong_Link_From = "ChietTinh" : RenreDex.WeltaFen.mExport1File_Zendaria.DonGia_TienLuong_Link_From = "ChietTinh"
            Dim sp As String = ConstDefinition.sp_iDataRow
            Map.Clear() : Map.Add("0" & sp & "AF.11111" & sp & sp & sp & "1", 6) : Map.Add("1" & sp & "AF.11111" & sp & sp & sp & "1", 9)
            Dim hm = Analysis("RenreDex.cChietTinhDoc_Chuan", New String() {"TH", "", ""}, New String() {"CV", "AF.11111", ""}, New String() {"NhomVL", "", ""})
            For Each QT As Boolean In {True, False}
                Dim v = AnalysisView()
                If QT Then
                    RenreDex.ExportExcel_QT.mExport_ChietTinh.Write_ChietTinh({hm, hm}, v)
                Else
                    RenreDex.WeltaFen.mExport_ChietTinh.Write_ChietTinh({hm, hm}, v)
                End If
                Dim tl As IWorksheet = v.ActiveWorkbook.Worksheets("Tiên lượng")
                Assert.StartsWith("='Chiết tính'!J", tl.Cells("N7").Formula)
                Assert.Equal("", tl.Cells("N10").Formula)
            Next
        Finally
            Map.Clear()
            RenreDex.ExportExcel_QT.mExportExcFile.DonGia_TienLuong_Link_From = "" : RenreDex.WeltaFen.mExport1File_Zendaria.DonGia_TienLuong_Link_From = ""
            RenreDex.AppMain.DA = OldDA : RenreDex.AppMain.HMIndex = OldHMIndex
        End Try
    End Sub

    ' The material analysis sheet (PTVT) of two items whose unit prices the export takes from it, the first, on screen,
    ' recalculating its labour (TuDongTinhLaiDonGia) and the second not: only the first item's work on the quantities
    ' sheet (row 7; the second's row 10) takes its labour price from the analysis.
    <Fact>
    Public Sub PTVT_EachItemLinksItsPricesByItsOwnRecalculation()
        Dim OldDA = RenreDex.AppMain.DA, OldHMIndex As Integer = RenreDex.AppMain.HMIndex
        Try
            RenreDex.AppMain.DA = New RenreDex.Zendaria.EtaData.cDuAn
            RenreDex.AppMain.MyCT.HangMucs = New List(Of RenreDex.Zendaria.EtaData.cHangMuc) From {New RenreDex.Zendaria.EtaData.cHangMuc(""), New RenreDex.Zendaria.EtaData.cHangMuc("")}
            RenreDex.AppMain.MyCT.HangMucs(0).getProperties.Item("TuDongTinhLaiDonGia") = "False;False;True;False"
            RenreDex.AppMain.HMIndex = 0
            RenreDex.ExportExcel_QT.mExportExcFile.DonGia_TienLuong_Link_From = "PTVT"
            Dim sp As String = ConstDefinition.sp_iDataRow
            RenreDex.mRowIndexs.PTVT_TienLuong.Item("0" & sp & "0", "", True) = "1" : RenreDex.mRowIndexs.PTVT_TienLuong.Item("1" & sp & "0", "", True) = "1"
            RenreDex.mRowIndexs.TL_xlsTL.Item("0" & sp & "1", "", True) = "6" : RenreDex.mRowIndexs.TL_xlsTL.Item("1" & sp & "1", "", True) = "9"
            Dim tb As DataTable = Table("State,STT,MSCV,TenCV,DVTinh,KLTC,KLDM,GiaGoc,H,I,J,K,L,M,N,O,GiaHT,Nhom,Height,RowIndex",
                New String() {"", "1", "AF.11111", "Bê tông", "m3", "10", "", "", "", "", "", "", "", "", "", "", "", "", "0", "0"},
                New String() {"", "", "NC", "Nhân công", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "0", "1"},
                New String() {"", "", "N1", "Nhân công 3/7", "công", "", "1", "200000", "", "", "", "", "", "", "", "", "200000", "", "0", "2"})
            Dim hm As New RenreDex.Zendaria.EtaData.cHMData("Móng" & ConstDefinition.sp_oHMInfos & "GridPTVT" & ConstDefinition.sp_iHMInfos & "BangDGHT;True;True;True" & ConstDefinition.sp_iHMInfos & FenveVia.Compression.CompressFuns.CompressString(MiraLio.EtaDataTable.mDataTable.DataTable2Str(tb)))
            Dim v = NewExportView(IO.Path.Combine(IO.Path.GetTempPath(), "WeltaFen_PTVT.xlsx"), "Tiên lượng", "PTVT")
            Assert.True(RenreDex.ExportExcel_QT.mExport_PTVT.Write_PTVT({hm, hm}, v))
            Dim tl As IWorksheet = v.ActiveWorkbook.Worksheets("Tiên lượng")
            Assert.StartsWith("='PTVT'!Q", tl.Cells("P7").Formula)
            Assert.Equal("", tl.Cells("P10").Formula)
        Finally
            RenreDex.mRowIndexs.PTVT_TienLuong.Clear() : RenreDex.mRowIndexs.TL_xlsTL.Clear()
            RenreDex.ExportExcel_QT.mExportExcFile.DonGia_TienLuong_Link_From = ""
            RenreDex.AppMain.DA = OldDA : RenreDex.AppMain.HMIndex = OldHMIndex
        End Try
    End Sub

    ' The analyses of each vertical layout, by both exports' writers, of an item that recalculates its unit prices from
    ' the analysis (TuDongTinhLaiDonGia) but whose works have no row on the quantities sheet: the analysis is written
    ' with no error.
    <Fact>
    Public Sub Analysis_OfAWorkWithoutAQuantitiesRowIsWrittenWhole()
        Dim OldDA = RenreDex.AppMain.DA, OldHMIndex As Integer = RenreDex.AppMain.HMIndex
        Try
            RenreDex.AppMain.DA = New RenreDex.Zendaria.EtaData.cDuAn
            RenreDex.AppMain.HMIndex = 0
            RenreDex.AppMain.CurentHM.getProperties.Item("TuDongTinhLaiDonGia") = "True;True;True;True"
            RenreDex.ExportExcel_QT.mExportExcFile.DonGia_TienLuong_Link_From = "ChietTinh" : RenreDex.WeltaFen.mExport1File_Zendaria.DonGia_TienLuong_Link_From = "ChietTinh"
            RenreDex.mExport_TienLuong.TienLuong_CVMap.Clear()
            For Each w As String In {"QT:Doc", "QT:Doc_Chuan", "QT:Doc_TachTieuDe", "QT:Doc_ThuyLoi", "QT:TheoTHKPHM", "WeltaFen:Doc", "WeltaFen:Doc_Chuan", "WeltaFen:Doc_TachTieuDe", "WeltaFen:Doc_ThuyLoi"}
                Dim Caption As Boolean = w.EndsWith("TachTieuDe")
                Dim hm = Analysis("RenreDex.cChietTinh" & Split(w, ":")(1), New String() {"TH", "", ""},
                    New String() {"CV", "AF.11111", "", If(Caption, "1) AF.11111 - Bê tông móng", "1")}, New String() {"NhomVL", "", ""}, New String() {"NhomNC", "", ""}, New String() {"NhomM", "", ""},
                    New String() {"CV", "AF.22222", "", If(Caption, "2) AF.22222 - Bê tông cột", "2")}, New String() {"NhomVL", "", ""})
                Dim v = AnalysisView()
                Assert.Equal(w, w & BoxesShownBy(Sub()
                                                     If w.StartsWith("QT") Then
                                                         RenreDex.ExportExcel_QT.mExport_ChietTinh.Write_ChietTinh({hm}, v)
                                                     Else
                                                         RenreDex.WeltaFen.mExport_ChietTinh.Write_ChietTinh({hm}, v)
                                                     End If
                                                 End Sub, True))
            Next
        Finally
            RenreDex.ExportExcel_QT.mExportExcFile.DonGia_TienLuong_Link_From = "" : RenreDex.WeltaFen.mExport1File_Zendaria.DonGia_TienLuong_Link_From = ""
            RenreDex.AppMain.DA = OldDA : RenreDex.AppMain.HMIndex = OldHMIndex
        End Try
    End Sub

    ' The analysis finds a work's row of the machine summary by its item and code: neither another item's (11 after 1)
    ' nor a longer code's row.
    <Fact>
    Public Sub AnalysisFindsTheMachineSummaryRowOfItsOwnItemAndCode()
        Dim Find As Reflection.MethodInfo = GetType(RenreDex.ExportExcel_QT.mExport_ChietTinh).GetMethod("FindCLGiaMayKhacRowFromTHM", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim Map As Hashtable = RenreDex.mExport_THM.THM_CVMap
        Try
            Map.Clear()
            Map.Add("11>AF.11111>0", 30) : Map.Add("1>AF.111112>0", 40)
            Assert.Equal(-1, CInt(Find.Invoke(Nothing, {1, "AF.11111"})))
            Map.Add("1>AF.11111>2", 7)
            Assert.Equal(7, CInt(Find.Invoke(Nothing, {1, "AF.11111"})))
        Finally
            Map.Clear()
        End Try
    End Sub

    ' The vertical analysis (cChietTinhDoc_Chuan, by both exports' writers) of two works, the first with a temporary
    ' housing row (hsLTNT) above its total, the second without: the first's total adds the row above it and that
    ' row's base, the second's is the row above it alone.
    <Fact>
    Public Sub VerticalAnalysis_TotalAddsTemporaryHousingOnlyInTheWorkThatHasIt()
        Dim hm = Analysis("RenreDex.cChietTinhDoc_Chuan", New String() {"TH", "", ""},
            New String() {"CV", "AF.11111", ""}, New String() {"CPSauThue", "", ""}, New String() {"HSCP:hsLTNT", "", ""}, New String() {"TongCP", "", ""},
            New String() {"CV", "AF.22222", ""}, New String() {"CPSauThue", "", ""}, New String() {"TongCP", "", ""})
        For Each QT As Boolean In {True, False}
            Dim v = AnalysisView()
            Assert.Equal("", BoxesShownBy(Sub()
                                              If QT Then
                                                  RenreDex.ExportExcel_QT.mExport_ChietTinh.Write_ChietTinh({hm}, v)
                                              Else
                                                  RenreDex.WeltaFen.mExport_ChietTinh.Write_ChietTinh({hm}, v)
                                              End If
                                          End Sub, True))
            Dim ws As IWorksheet = v.ActiveWorkbook.Worksheets("Chiết tính")
            Assert.Equal("=J3+J4", ws.Cells("J5").Formula)
            Assert.Equal("=J7", ws.Cells("J8").Formula)
        Next
    End Sub
End Class
