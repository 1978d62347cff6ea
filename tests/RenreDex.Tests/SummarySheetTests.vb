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

    ' The material analysis sheet on screen, once the program has started, draws its heading rows and its (empty) data
    ' and says so.
    <Fact>
    Public Sub PTVT_TheSheetOnScreenReportsItsDrawingDone()
        Dim Frm As New System.Windows.Forms.Form With {.Width = 1000, .Height = 600}
        Try
            RenreDex.AppMain.StartUpOK = True
            Dim g As New GridPTVTQT With {.Dock = System.Windows.Forms.DockStyle.Fill}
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

    ' The item's cost summary (GridTHKPHM): a line from the quantities sheet's materials total (TienLuong.GTVL: 10 m3 x
    ' 0.5 x 100), a line from that line's symbol and the template's rate (VL x hsCPC, 6.5%), and a line summing both cells.
    <Fact>
    Public Sub THKPHM_LinesAreWorkedOutFromTheItemsTotalsTheTemplatesRatesAndEachOther()
        RenreDex.AppMain.DA = New RenreDex.Zendaria.EtaData.cDuAn
        RenreDex.AppMain.HMIndex = 0
        Dim hm As RenreDex.Zendaria.EtaData.cHangMuc = RenreDex.AppMain.CurentHM
        Dim r As DataRow = hm.TLData(0)
        r("MSCV") = "AF.11111" : r("KL") = "10" : r("GTVL") = 500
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

    ' A line added to an item's cost summary that has none yet goes on the first data row (below the five heading
    ' rows), where the sheet shows and finds its lines; a second one added there pushes it down.
    <Fact>
    Public Sub THKPHM_ALineAddedToAnEmptySummaryIsItsFirstDataRow()
        Dim g As New GridTHKPHM
        Assert.Equal(0, g.Data.Rows.Count)
        g.RowAdd(g.StartDataRow)
        Assert.NotNull(g.Data.Rows.Find(g.StartDataRow))
        g.Data.Rows.Find(g.StartDataRow)("KMCP") = "Chi phí vật liệu"
        g.RowAdd(g.StartDataRow)
        Assert.Equal("Chi phí vật liệu", g.Data.Rows.Find(g.StartDataRow + 1)("KMCP"))
        Assert.Equal(2, g.Data.Select("RowIndex>=" & g.StartDataRow).Length)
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

    ' The item editor's materials summary tab (uTongHopVT, as the main window hosts it) fills the shipped template
    ' (Data\TongHopVT.xls): the project and item in A2/A3, then each kind of the item's work under its heading: the
    ' sand from row 7 (10 m3 of concrete x 0.5 = 5 m3 at the site price 130), the worker below the labour heading, the
    ' mixer below the machines heading.
    <Fact>
    Public Sub TongHopVT_TabFillsTheTemplateWithTheItemsMaterialsLabourAndMachines()
        Dim OldDA = RenreDex.AppMain.DA, OldHMIndex As Integer = RenreDex.AppMain.HMIndex
        ' The template as the program's set-up puts it in its Data folder.
        Dim Mau As String = ZentaLio.PathData() & "TongHopVT.xls"
        System.IO.File.Copy(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(GetType(SummarySheetTests).Assembly.Location), "..", "Data", "TongHopVT.xls"), Mau, True)
        Try
            RenreDex.AppMain.DA = New RenreDex.Zendaria.EtaData.cDuAn
            RenreDex.AppMain.HMIndex = 0
            Dim r As DataRow = RenreDex.AppMain.CurentHM.TLData(0)
            r("MSCV") = "AF.11111" : r("TenCV") = "Bê tông" : r("DVTinh") = "m3" : r("KL") = "10"
            r("VTs") = New cHP("", "A01", "", "Cát vàng", "m3", 0.5, 100, 120, 130, "VL", "", "", "").ToStrX & "§¿§¿" &
                New cHP("", "N01", "", "Nhân công 3/7", "công", 2, 200, 200, 200, "NC", "", "", "").ToStrX & "§¿" &
                New cHP("", "M01", "", "Máy trộn", "ca", 0.1, 500, 500, 500, "M", "", "", "").ToStrX
            RenreDex.AppMain.CurentHM.CTVT = Nothing
            Dim u As RenreDex.uTongHopVT = RenreDex.My.MyProject.Forms.Form1.UMainContents1.UHMEditor1.UTongHopVT1
            Dim ws As SpreadsheetGear.IWorksheet = Nothing
            Assert.Equal("", BoxesShownBy(Sub() ws = u.GetWB(0).Worksheets("Tổng hợp VT")))
            Assert.EndsWith("Hạng mục 1", CStr(ws.Cells("A3").Value))
            Assert.Equal("A01", CStr(ws.Cells("B7").Value).TrimStart("'"c))
            Assert.Equal(650.0, Converts.ToDbl(ws.Cells("H7").Value, 0), 6)
            Assert.Equal("NHÂN CÔNG", CStr(ws.Cells("C9").Value))
            Assert.Equal("N01", CStr(ws.Cells("B10").Value).TrimStart("'"c))
            Assert.Equal("MÁY THI CÔNG", CStr(ws.Cells("C12").Value))
            Assert.Equal("M01", CStr(ws.Cells("B13").Value).TrimStart("'"c))
        Finally
            System.IO.File.Delete(Mau)
            RenreDex.AppMain.DA = OldDA : RenreDex.AppMain.HMIndex = OldHMIndex
            RenreDex.My.MyProject.Forms.Form1 = Nothing
        End Try
    End Sub

    ' A new project's cost summaries. The item's (its editor tab, as it loads) takes the shipped default template
    ' (Data\MauTHKPHM, "Mặc định") and works its lines out from the quantities sheet's materials: 10 m3 x 0.5 x 100 = 500, with
    ' 6.5% overheads, 5.5% pre-tax income and 10% VAT, 617.97 after tax. The works' summary exports (WeltaFen
    ' Write_THKP: its line of 1000 in G5, reported done) with the template the new works have.
    <Fact>
    Public Sub NewProject_ItemSummaryTakesTheDefaultTemplateAndTheWorksSummaryExports()
        Dim OldDA = RenreDex.AppMain.DA, OldHMIndex As Integer = RenreDex.AppMain.HMIndex
        Dim Mau As String = ZentaLio.PathData() & "MauTHKPHM"
        System.IO.Directory.CreateDirectory(Mau)
        Mau &= "\Mac dinh.kphm"
        System.IO.File.Copy(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(GetType(SummarySheetTests).Assembly.Location), "..", "Data", "MauTHKPHM", "Mac dinh.kphm"), Mau, True)
        Try
            RenreDex.AppMain.DA = New RenreDex.Zendaria.EtaData.cDuAn
            RenreDex.AppMain.HMIndex = 0
            Dim r As DataRow = RenreDex.AppMain.CurentHM.TLData(0)
            r("MSCV") = "AF.11111" : r("KL") = "10" : r("GTVL") = 500
            r("VTs") = New cHP("", "A01", "", "Cát vàng", "m3", 0.5, 100, 120, 130, "VL", "", "", "").ToStrX & "§¿§¿§¿"
            RenreDex.AppMain.CurentHM.CTVT = Nothing
            Dim u As RenreDex.uTHKPHM = RenreDex.My.MyProject.Forms.Form1.UMainContents1.UHMEditor1.UTHKPHM1
            u.uTHKPHM_Load(u, EventArgs.Empty)
            u.GridTHKPHM1.RefreshMe()
            Dim g As DataRow = u.GridTHKPHM1.Data.Select("KyHieu='Gxd'")(0)
            Assert.Equal(617.97, Converts.ToDbl(New MiraLio.WelroVan.Range(0, 0, CStr(g("ThanhTien"))).Value, 0), 2)

            Dim kp As New DataTable
            For Each c As String In "State,STT,KMCP,KyHieu,DienGiaiCongThuc,TyLe,ThanhTien,ThueVAT,ThanhTienSauThue,Nhom,Height,RowIndex,MoreInfo".Split(","c)
                kp.Columns.Add(c, GetType(String))
            Next
            For i As Integer = 0 To 4
                kp.Rows.Add("", "", "", "", "", "", If(i = 4, "1000", ""), "", "", "", "", CStr(i), "")
            Next
            Dim v As New SpreadsheetGear.Windows.Forms.WorkbookView
            v.ActiveWorkbook = SpreadsheetGear.Factory.GetWorkbookSet(ZentaLio.GetCultureInfos).Workbooks.Add()
            v.ActiveWorkbook.Worksheets.Add().Name = "THKP"
            Assert.True(RenreDex.WeltaFen.mExport_THKP.Write_THKP(FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(kp), "mHangMuc2Str"), "", v))
            Assert.Equal(1000.0, Converts.ToDbl(v.ActiveWorkbook.Worksheets("THKP").Cells("G5").Value, 0), 6)
        Finally
            System.IO.File.Delete(Mau)
            RenreDex.AppMain.DA = OldDA : RenreDex.AppMain.HMIndex = OldHMIndex
            RenreDex.My.MyProject.Forms.Form1 = Nothing
        End Try
    End Sub

    ' The item cost summary's menu "take the cost coefficients from item ..." lists the project's items; choosing
    ' another item gives this item, whose template has none, that item's coefficients.
    <Fact>
    Public Sub THKPHM_CoefficientsAreTakenFromTheItemChosenInTheMenu()
        Dim OldDA = RenreDex.AppMain.DA, OldHMIndex As Integer = RenreDex.AppMain.HMIndex
        Try
            RenreDex.AppMain.DA = New RenreDex.Zendaria.EtaData.cDuAn
            RenreDex.AppMain.MyCT.HangMucs.Add(New RenreDex.Zendaria.EtaData.cHangMuc("") With {.TenHM = "Móng", .TLData = New RenreDex.Zendaria.WelroVan.cTLData(10)})
            RenreDex.AppMain.MyCT.HangMucs(1).MauTHKPHM = New cMauTHKPHM With {.HeSo = New Hashtable From {{"hsCPC", "7%Æ7%ÆChi phí chung"}}}
            RenreDex.AppMain.HMIndex = 0
            RenreDex.AppMain.CurentHM.MauTHKPHM = New cMauTHKPHM With {.HeSo = New Hashtable}
            Dim g As New GridTHKPHM
            GetType(System.Windows.Forms.ToolStripDropDown).GetMethod("OnOpening", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(g.CMS_Grid, {New System.ComponentModel.CancelEventArgs()})
            Dim Mong = g.mnu_LayHSCPTuHMKhac.DropDownItems.Cast(Of System.Windows.Forms.ToolStripItem).Single(Function(i) i.Text = "Móng")
            Mong.PerformClick()
            Dim m As cMauTHKPHM = RenreDex.AppMain.CurentHM.MauTHKPHM
            Assert.Equal(0.07, m("hsCPC"), 6)
        Finally
            RenreDex.AppMain.DA = OldDA : RenreDex.AppMain.HMIndex = OldHMIndex
        End Try
    End Sub

    ' The materials summary shows its total row and draws its detailed table (menu "1) Bảng khối lượng chi tiết"),
    ' which draws every row, the total too, without an error (mEEr.Report shows one where ShowMSG.txt is).
    <Fact>
    Public Sub THVL_TotalRowIsShownAndTheDetailedTableDrawsWithoutAnError()
        Dim OldDA = RenreDex.AppMain.DA, OldHMIndex As Integer = RenreDex.AppMain.HMIndex
        Dim Frm As New System.Windows.Forms.Form
        Try
            RenreDex.AppMain.DA = New RenreDex.Zendaria.EtaData.cDuAn
            RenreDex.AppMain.HMIndex = 0
            Dim r As DataRow = RenreDex.AppMain.CurentHM.TLData(0)
            r("MSCV") = "AF.11111" : r("KL") = "10"
            r("VTs") = New cHP("", "A01", "", "Cát vàng", "m3", 0.5, 100, 120, 130, "VL", "", "", "").ToStrX & "§¿§¿§¿"
            RenreDex.AppMain.CurentHM.CTVT = Nothing
            Dim g As New GridTHVLQT With {.Dock = System.Windows.Forms.DockStyle.Fill}
            RenreDex.AppMain.StartUpOK = True
            Frm.Controls.Add(g)
            Frm.Show()
            Assert.True(g.FillData())
            Assert.Equal(1, g.Data.Select("MSVT='SUMVT' AND TLRowIndex<0").Length)
            Assert.Equal("", BoxesShownBy(Sub() g.mnu_BangKLVTChiTiet.PerformClick(), True))
        Finally
            Frm.Dispose()
            RenreDex.AppMain.StartUpOK = False
            RenreDex.AppMain.DA = OldDA : RenreDex.AppMain.HMIndex = OldHMIndex
        End Try
    End Sub

    ' The machines summary is filled again each time its tab is shown: a machine changed in the item's work since
    ' replaces the one listed before.
    <Fact>
    Public Sub THM_FilledAgainListsTheItemsMachineOfNow()
        Dim OldDA = RenreDex.AppMain.DA, OldHMIndex As Integer = RenreDex.AppMain.HMIndex
        Try
            RenreDex.AppMain.DA = New RenreDex.Zendaria.EtaData.cDuAn
            RenreDex.AppMain.HMIndex = 0
            Dim r As DataRow = RenreDex.AppMain.CurentHM.TLData(0)
            r("MSCV") = "AF.11111" : r("KL") = "10"
            r("VTs") = "§¿§¿§¿" & New cHP("", "M01", "", "Máy trộn", "ca", 0.1, 500, 500, 500, "M", "", "", "").ToStrX
            RenreDex.AppMain.CurentHM.CTVT = Nothing
            Dim u As New RenreDex.uMayQT
            u.GridTHM1.FillData()
            r("VTs") = "§¿§¿§¿" & New cHP("", "M02", "", "Máy đầm", "ca", 0.2, 300, 300, 300, "M", "", "", "").ToStrX
            RenreDex.AppMain.CurentHM.CTVT = Nothing
            u.GridTHM1.FillData()
            Assert.Equal(1, u.GridTHM1.Data.Select("MSVT='M02'").Length)
            Assert.Empty(u.GridTHM1.Data.Select("MSVT='M01'"))
        Finally
            RenreDex.AppMain.DA = OldDA : RenreDex.AppMain.HMIndex = OldHMIndex
        End Try
    End Sub

    ' The materials summary lists under each material the works that use it, as its detail ticks show them: the sand
    ' of two works (10 m3 x 0.5 and 4 m3 x 0.3), each work's row with its number, code, unit, quantity, norm and the
    ' sand in it, and the sand's row their sum; ticked, the works are drawn without an error.
    <Fact>
    Public Sub THVL_WorkRowsUnderAMaterialHoldTheWorksUsingIt()
        Dim OldDA = RenreDex.AppMain.DA, OldHMIndex As Integer = RenreDex.AppMain.HMIndex
        Dim Frm As New System.Windows.Forms.Form
        Try
            RenreDex.AppMain.DA = New RenreDex.Zendaria.EtaData.cDuAn
            RenreDex.AppMain.HMIndex = 0
            Dim cat = Function(KL As Double) New cHP("", "A01", "", "Cát vàng", "m3", KL, 100, 120, 130, "VL", "", "", "").ToStrX
            Dim tl = RenreDex.AppMain.CurentHM.TLData
            tl(5)("STT") = "1" : tl(5)("MSCV") = "AF.11111" : tl(5)("TenCV") = "Bê tông" : tl(5)("DVTinh") = "m3" : tl(5)("KL") = "10"
            tl(5)("VTs") = cat(0.5) & "§¶" & New cHP("", "A02", "", "Xi măng", "kg", 300, 1, 1, 1, "VL", "", "", "").ToStrX & "§¿§¿§¿"
            tl(6)("STT") = "2" : tl(6)("MSCV") = "AE.22114" : tl(6)("TenCV") = "Xây gạch" : tl(6)("DVTinh") = "m3" : tl(6)("KL") = "4"
            tl(6)("VTs") = cat(0.3) & "§¿§¿§¿"
            RenreDex.AppMain.CurentHM.CTVT = Nothing
            Dim g As New GridTHVLQT With {.Dock = System.Windows.Forms.DockStyle.Fill}
            RenreDex.AppMain.StartUpOK = True
            Frm.Controls.Add(g)
            Frm.Show()
            Assert.True(g.FillData())
            Dim rows() As DataRow = g.Data.Select("", "RowIndex")
            Dim i As Integer = Array.FindIndex(rows, Function(r) CStr(r("MSVT")) = "A01")
            Assert.Equal(-1, CInt(rows(i)("TLRowIndex")))
            Assert.Equal(6.2, Value(rows(i)("KLVT")), 6)
            Assert.Equal({5, 6}, {CInt(rows(i + 1)("TLRowIndex")), CInt(rows(i + 2)("TLRowIndex"))})
            Assert.Equal({"AF.11111", "AE.22114"}, {CStr(rows(i + 1)("MSVT")), CStr(rows(i + 2)("MSVT"))})
            Assert.Equal({1, 2}, {CInt(rows(i + 1)("STT")), CInt(rows(i + 2)("STT"))})
            Assert.Equal("Xây gạch", rows(i + 2)("TenVT"))
            Assert.Equal("m3", rows(i + 2)("DVTinh"))
            Assert.Equal(4.0, CDbl(rows(i + 2)("KLTC")), 6)
            Assert.Equal(0.3, CDbl(rows(i + 2)("KLDM")), 6)
            Assert.Equal(1.2, Value(rows(i + 2)("KLVT")), 6)
            Assert.True(CInt(rows(i + 3)("TLRowIndex")) < 0)
            Assert.Equal("", BoxesShownBy(Sub() g.chk_HienCV.Checked = True, True))
        Finally
            Frm.Dispose()
            RenreDex.AppMain.StartUpOK = False
            RenreDex.AppMain.DA = OldDA : RenreDex.AppMain.HMIndex = OldHMIndex
        End Try
    End Sub

    ' The machines' full table after the average-price table: the average-price columns of the one before are
    ' taken off again, so the full table is the same whichever table was shown before.
    <Fact>
    Public Sub THM_FullTableAfterTheAveragePriceTableHidesTheAveragePriceColumns()
        Dim OldDA = RenreDex.AppMain.DA, OldHMIndex As Integer = RenreDex.AppMain.HMIndex
        Try
            RenreDex.AppMain.DA = New RenreDex.Zendaria.EtaData.cDuAn
            RenreDex.AppMain.HMIndex = 0
            Dim u As New RenreDex.uMayQT
            u.GridTHM1.mnu_BangGiaTB_BuGia.PerformClick()
            Assert.True(u.GridTHM1.chk_HienGTB.Checked)
            u.GridTHM1.mnu_BangDayDu.PerformClick()
            Assert.False(u.GridTHM1.chk_HienGTB.Checked)
            Assert.False(u.GridTHM1.chk_HienCLGTB.Checked)
        Finally
            RenreDex.AppMain.DA = OldDA : RenreDex.AppMain.HMIndex = OldHMIndex
        End Try
    End Sub

    ' Cost summary template: a rate given with a note for a key it does not hold yet keeps its value beside the note.
    <Fact>
    Public Sub THKPHM_NewRateWithANoteKeepsItsValue()
        Dim m As New cMauTHKPHM
        m("hsMoi", 0, False, "Ghi chú") = 0.05
        Assert.Equal(0.05, m("hsMoi"), 6)
    End Sub

    ' A cost summary template with no summary lines reads back from the text its writer gives.
    <Fact>
    Public Sub THKPHM_TemplateWithoutLinesReadsBack()
        Dim m As New cMauTHKPHM With {.TenMau = "Không dòng", .HeSo = New Hashtable From {{"hsCPC", "6.5%Æ6,5%ÆChi phí chung"}}}
        Dim r As New cMauTHKPHM
        Assert.True(r.FromStr(m.ToStrX, ""))
        Assert.Equal(0.065, r("hsCPC"), 6)
    End Sub

End Class
