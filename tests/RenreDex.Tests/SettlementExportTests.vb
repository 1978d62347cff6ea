Imports Xunit
Imports BrameNix
Imports SpreadsheetGear
Imports RenreDex
Imports RenreDex.Zendaria.ZendariaData
Imports BrameNix.mEnums

' Form1's export to Excel of a settlement: the phases' saved sheet tables become the export data
' (AllHM2Str), the export's progress form fills a copy of the shipped template (Data\Export.xls) with it, and the workbook,
' opened again, holds each phase's works under its name with its total, and the project's details.
Public Class SettlementExportTests

    ' A phase whose quantities sheet saved one work: quantity KL at the materials unit price DGVL.
    Private Shared Function Phase(ByVal Name As String, ByVal MSCV As String, ByVal KL As String, ByVal DGVL As String) As cGiaiDoan
        Dim gd As New cGiaiDoan()
        gd.TenHM = Name
        Dim tl As New RenreDex.Zendaria.WelroVan.cTLData(1)
        Dim r As DataRow = tl.Data.Rows(0)
        r("STT") = "1" : r("MSCV") = MSCV : r("TenCV") = "Bê tông " & MSCV : r("DVTinh") = "m3" : r("KL") = KL : r("DGVL") = DGVL
        gd.GridData_TienLuong.Item("Data", "", True) = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(tl.Data), "")
        Return gd
    End Function

    ' The shipped template, as the build puts it beside the tests (Data\ next to their folder).
    Private Shared Function Template(ByVal Name As String) As String
        Return IO.Path.Combine(IO.Path.GetDirectoryName(GetType(SettlementExportTests).Assembly.Location), "..", "Data", Name)
    End Function

    <Fact>
    Public Sub TwoPhases_ExportedWithTheirTotalsAndTheProjectDetails()
        AppMain.DA = New Zendaria.EtaData.cDuAn
        AppMain.DA.CreateDefault()
        AppMain.DA.CongTrinh.TenCT = "Trường tiểu học"
        AppMain.DA.CongTrinh.ChuDauTu = "UBND xã"
        AppMain.DA.QuyetToans.GiaiDoans = New List(Of cGiaiDoan) From {Phase("Giai đoạn 1", "AF.11111", "10", "1000"), Phase("Giai đoạn 2", "AF.22222", "2.5", "400000")}
        ' Phase 1 is on screen (GDIndex is the works' item index, never -1 in the program); its sheets, never filled here, are not saved over its table.
        AppMain.GDIndex = 0 : AppMain.Lock_GridData_SaveAll = True
        Dim HMs As String = ExportExcel_QT.mHangMuc2Str.AllHM2Str()
        AppMain.Lock_GridData_SaveAll = False
        Assert.Equal(2, Split(HMs, ConstDefinition.sp_oDataRow).Length)
        ' The export data as Export2ExcelMotFile packs it: the project's details, then the phases.
        Dim s As String = AppMain.DA.CongTrinh.TenCT & ConstDefinition.sp_iDataRow & AppMain.DA.CongTrinh.ChuDauTu & ConstDefinition.sp_oDataRow & HMs
        Dim b() As Byte = FenveVia.Compression.CompressFuns.CompressByte(System.Text.Encoding.UTF8.GetBytes(s), "alkjsgdauhsdvfuga")
        Dim f As String = IO.Path.Combine(IO.Path.GetTempPath(), "SettlementExport.xls")
        IO.File.Copy(Template("Export.xls"), f, True)
        ' The progress form cEta3ExcelIO.WriteExport shows for the settlement template (its owner, Form1, left out): it writes the workbook when shown.
        Dim frm As New frmExportExcelProgress With {.MauExcel = MauExcelExportEnum.QuyetToan, .Data = b, .Filename = f}
        ' A message the export shows is answered as a user's OK, so the test fails rather than waits.
        BoxesShownBy(Sub() Assert.Equal(System.Windows.Forms.DialogResult.OK, frm.ShowDialog()))

        Dim wb As IWorkbook = Factory.GetWorkbook(f, ZentaLio.GetCultureInfos)
        wb.WorkbookSet.Calculate()
        Dim tl As IWorksheet = wb.Worksheets("Tiên lượng")
        ' Phase 1: title row 6, its work on row 7, its total row 8; phase 2 two rows lower.
        Assert.Equal("HẠNG MỤC: Giai đoạn 1", CStr(tl.Cells("D6").Value))
        Assert.Equal("AF.11111", CStr(tl.Cells("C7").Value))
        Assert.Equal("CỘNG HẠNG MỤC", CStr(tl.Cells("D8").Value))
        Assert.Equal(10000.0, Converts.ToDbl(tl.Cells("R8").Value, 0), 3)
        Assert.Equal("HẠNG MỤC: Giai đoạn 2", CStr(tl.Cells("D10").Value))
        Assert.Equal("AF.22222", CStr(tl.Cells("C11").Value))
        Assert.Equal(1000000.0, Converts.ToDbl(tl.Cells("R12").Value, 0), 3)
        Dim tt As IWorksheet = wb.Worksheets("Thông tin")
        Assert.Equal("Trường tiểu học", CStr(tt.Cells("E5").Value))
        Assert.Equal("UBND xã", CStr(tt.Cells("E7").Value))
    End Sub

    ' Tools > add to the 86/2011 settlement file, on the workbook exported from the README's start (book HaNoi_2024, a work
    ' typed, File > export to Excel): QT_PL03a and QT_PL08b list the work of the export's unit price summary (ĐGTH) under
    ' the headings of the columns their writers fill, its code, name, unit, quantity and price, and its amount and the
    ' item's total as ĐGTH works them out (25 m3 x 95,724.0227).
    <Fact>
    Public Sub The862011FileListsTheUnitPriceSummarysWorksWithTheirAmounts()
        Dim tpl As String = ZentaLio.PathData() & "QuyetToan.xls", xls As String = IO.Path.Combine(IO.Path.GetTempPath(), "qt86_" & Now.Ticks & ".xls")
        IO.File.Copy(Template("QuyetToan.xls"), tpl, True)
        ' The user picks the exported workbook in the open box.
        Dim answer As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler answer.Tick,
            Sub()
                For Each b As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).Where(Function(x) x.GetType.Name = "DialogForm").ToList()
                    b.Controls.OfType(Of System.Windows.Forms.ComboBox).First(Function(c) c.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown).Text = xls
                    b.AcceptButton.PerformClick()
                Next
            End Sub
        Try
            Using t As New ToolBarBookTests
                t.ChooseBook()
                Assert.Equal("", BoxesShownBy(Sub() t.TypeWork(5, "AB.11312", "25"), True))
                Assert.DoesNotContain("Lỗi", ExportBoxes(t.Main, xls))
                answer.Start()
                Assert.Equal("", BoxesShownBy(Sub() t.Main.mnuAddQT862011.PerformClick(), True))
            End Using
            Dim wb As IWorkbook = Factory.GetWorkbook(xls)
            wb.WorkbookSet.Calculate()
            Dim dg As IWorksheet = wb.Worksheets("ĐGTH"), r As Integer = ToolBarBookTests.RowOf(dg, 2, "AB.11312")
            Assert.Equal(2393100.567, CDbl(dg.Cells(r, 7).Value), 3)
            ' Each sheet's price and first amount column: I and K in QT_PL03a, J and L in QT_PL08b.
            For Each s As Object() In {New Object() {"QT_PL03a", 8, 10}, New Object() {"QT_PL08b", 9, 11}}
                Dim ws As IWorksheet = wb.Worksheets(CStr(s(0))), Price As Integer = CInt(s(1)), Amount As Integer = CInt(s(2))
                ' The headings' row, then the item's row, its work's and the item's total.
                Dim h As Integer = ToolBarBookTests.RowOf(ws, 0, "STT")
                Assert.Equal({"Mã hiệu", "Nội dung", "Đơn vị", "Khối lượng theo hợp đồng", "Đơn giá", "Thành tiền theo hợp đồng"},
                             {1, 2, 3, 4, Price, Amount}.Select(Function(c) CStr(ws.Cells(h, c).Value)))
                For c As Integer = 1 To 4
                    Assert.Equal(dg.Cells(r, c + 1).Value, ws.Cells(h + 2, c).Value)
                Next
                Assert.Equal(dg.Cells(r, 6).Value, ws.Cells(h + 2, Price).Value)
                Assert.Equal(2393100.567, CDbl(ws.Cells(h + 2, Amount).Value), 3)
                Assert.Equal(2393100.567, CDbl(ws.Cells(h + 3, Amount).Value), 3)
            Next
        Finally
            answer.Dispose()
            IO.File.Delete(tpl) : IO.File.Delete(xls)
        End Try
    End Sub

    ' File > export to Excel from the README's start (book HaNoi_2024, a work typed): the materials and machines summaries
    ' (THVL, THM) end the item with its total ("CỘNG HẠNG MỤC") right under its last kind, or that kind's last work; the
    ' total row of the item's summary table ("SUMVT") is no kind of 0 above it.
    <Fact>
    Public Sub TheMaterialsAndMachinesSummariesEndTheItemWithItsTotalRowAlone()
        Dim xls As String = IO.Path.Combine(IO.Path.GetTempPath(), "thvt_" & Now.Ticks & ".xls")
        Try
            Using t As New ToolBarBookTests
                t.ChooseBook()
                Assert.Equal("", BoxesShownBy(Sub() t.TypeWork(5, "AF.11111", "3.5"), True))
                Assert.DoesNotContain("Lỗi", ExportBoxes(t.Main, xls))
            End Using
            Dim wb As IWorkbook = Factory.GetWorkbook(xls)
            For Each n As String In {"THVL", "THM"}
                Dim ws As IWorksheet = wb.Worksheets(n), Total As Integer = ToolBarBookTests.RowOf(ws, 4, "CỘNG HẠNG MỤC")
                Assert.DoesNotContain("SUMVT", Enumerable.Range(0, Total).Select(Function(r) CStr(ws.Cells(r, 2).Value)))
                Assert.True(Converts.ToDbl(ws.Cells(Total - 1, 9).Value, 0) > 0)
            Next
        Finally
            IO.File.Delete(xls)
        End Try
    End Sub

    ' File > export to Excel from the README's start (book HaNoi_2024, a work typed, the program's machine table
    ' Data\QD1134.edb in place) with the item's machines priced directly (the machines sheet's "Tính trực tiếp", the
    ' mixer M1201's original price typed: 70,000,000): the machine price sheet ("Tính giá CM") holds each machine's
    ' calculation, the mixer's at its price and at the price the machine prices sheet gives it; no error box.
    <Fact>
    Public Sub TheExportHoldsTheCalculationOfEachDirectlyPricedMachine()
        Dim xls As String = IO.Path.Combine(IO.Path.GetTempPath(), "tgcm_" & Now.Ticks & ".xls"), Table As String = ZentaLio.PathData() & "QD1134.edb"
        IO.File.Copy(Template("QD1134.edb"), Table, True)
        Try
            Using t As New ToolBarBookTests
                t.ChooseBook()
                Dim ed = t.Main.UMainContents1.UHMEditor1, g As GridTinhGiaMQT = ed.UMay1.GridTinhGiaM1
                Assert.Equal("", BoxesShownBy(Sub()
                                                  t.TypeWork(5, "AF.11111", "3.5")
                                                  ed.TabControl_Content.SelectedIndex = 3
                                                  ed.UMay1.GridGiaM1.opt_TrucTiep.Checked = True
                                              End Sub, True))
                g.GotoCell(CInt(g.Data.Select("MSVT='M1201'")(0)("RowIndex")), g.ColIndex_Gia)
                GetType(GridTinhGiaMQT).GetMethod("BeginEdit", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g, {True})
                g.txt_Focus.Text = "70000000"
                Assert.Equal("", BoxesShownBy(Sub() GetType(System.Windows.Forms.Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g.txt_Focus, {New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.Enter)}), True))
                Assert.DoesNotContain("Lỗi", ExportBoxes(t.Main, xls))
            End Using
            Dim wb As IWorkbook = Factory.GetWorkbook(xls)
            Dim ws As IWorksheet = wb.Worksheets("Tính giá CM"), gm As IWorksheet = wb.Worksheets("Giá Máy")
            Dim m As Integer = ToolBarBookTests.RowOf(ws, 2, "M1201")
            Assert.Equal(70000000.0, Converts.ToDbl(ws.Cells(m, 6).Value, 0))
            Assert.Equal(Converts.ToDbl(gm.Cells(ToolBarBookTests.RowOf(gm, 2, "M1201"), 14).Value, 0), Converts.ToDbl(ws.Cells(m, 9).Value, 0), 0)
            Assert.Equal("M1301", CStr(ws.Cells(ToolBarBookTests.RowOf(ws, 1, "2"), 2).Value))
        Finally
            IO.File.Delete(xls) : IO.File.Delete(Table)
        End Try
    End Sub
End Class
