Imports Xunit
Imports BrameNix
Imports RenreDex.DMBocXepVanChuyenVL

Public Class CuocTCTests

    ' The loading and carrying norms of materials (PathData\DMBocXepVanChuyenVL.txt): one row per material
    ' group in the module's order (0 sand ... 15 cement ... 20 precast concrete), columns: label, loading,
    ' carry 10 m first, carry 10 m next, cart 10 m first, cart 10 m next.
    <Fact>
    Public Sub DMBocXepVanChuyenVL_NormsByMaterialAndUnit()
        Dim f As String = ZentaLio.PathData() & "DMBocXepVanChuyenVL.txt"
        Dim Saved As String = Nothing
        If IO.File.Exists(f) Then Saved = IO.File.ReadAllText(f)
        Try
            Dim Rows As New List(Of String)
            For i As Integer = 0 To 20
                Rows.Add("Nhóm " & i & vbTab & (i + 1) & vbTab & "0,5" & vbTab & (i + 0.25).ToString(Globalization.CultureInfo.InvariantCulture) & vbTab & "3" & vbTab & "4")
            Next
            ' Ten rows are too few to count as a table.
            IO.File.WriteAllLines(f, Rows.GetRange(0, 10).ToArray)
            Assert.False(mDMBocXepVanChuyenVL.Load())
            IO.File.WriteAllLines(f, Rows.ToArray)
            Assert.True(mDMBocXepVanChuyenVL.Load())
            ' Sand by m3: row 0 as it stands; a decimal comma reads as a point.
            Assert.Equal(1.0, mDMBocXepVanChuyenVL.GetDM(mDMBocXepVanChuyenVL.LoaiDMEnums.Bốc_Xếp, "", "Cát vàng", "m3"), 9)
            Assert.Equal(0.5, mDMBocXepVanChuyenVL.GetDM(mDMBocXepVanChuyenVL.LoaiDMEnums.Gánh_Vác_Bộ_10m_Khởi_điểm, "", "Cát vàng", "m3"), 9)
            ' Cement (row 15) priced per kg: the per-tonne norm times 0.001.
            Assert.Equal(15.25 * 0.001, mDMBocXepVanChuyenVL.GetDM(mDMBocXepVanChuyenVL.LoaiDMEnums.Gánh_Vác_Bộ_10m_Tiếp_theo, "", "Xi măng PC30", "kg"), 9)
            ' Roofing sheets (row 14) per m2: the per-100 m2 norm times 0.01.
            Assert.Equal(4 * 0.01, mDMBocXepVanChuyenVL.GetDM(mDMBocXepVanChuyenVL.LoaiDMEnums.Phương_Tiện_Thô_Sơ_10m_Tiếp_theo, "", "Tấm lợp fibro", "m2"), 9)
            ' Sand not in m3 and a material of no group have no norm.
            Assert.Equal(0.0, mDMBocXepVanChuyenVL.GetDM(mDMBocXepVanChuyenVL.LoaiDMEnums.Bốc_Xếp, "", "Cát vàng", "kg"), 9)
            Assert.Equal(0.0, mDMBocXepVanChuyenVL.GetDM(mDMBocXepVanChuyenVL.LoaiDMEnums.Bốc_Xếp, "", "Sơn chống gỉ", "kg"), 9)
        Finally
            If Saved Is Nothing Then IO.File.Delete(f) Else IO.File.WriteAllText(f, Saved)
        End Try
    End Sub

    ' Manual transport by 588 on the main window's manual tab: the method chosen on the sheet's toolbar shows the 588
    ' workbook (the shipped template) filled with the item's sand; the wage (H9, 100,000) and a distance of 30 m entered
    ' price its line: 100,000 x (loading 0.35 + 0.15 + first 10 m 0.17 + two further 10 m at 0.1) = 87,000 a m3, which the
    ' material price sheet takes as the sand's manual freight (its site price 120 + 87,000, "Cộng cước VC" chosen on the
    ' sheet). The item keeps the method, its line and the workbook: saved and opened again, the price sheet takes it
    ' again and the tab shows the line priced; the export (File > export to Excel) copies the workbook's sheet.
    <Fact>
    Public Sub TheManualTabsMethod588PricesALineThatReachesThePriceSheetAndTheExport()
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "cuoctc588_" & Now.Ticks & ".eta")
        Dim xls As String = IO.Path.ChangeExtension(file, ".xls")
        Dim shown As String = CuocOtoSheetTests.OnMainWindow(
            Sub(f)
                Dim vl As RenreDex.uVatLieuQT = f.UMainContents1.UHMEditor1.UVatLieu1
                Dim ws As SpreadsheetGear.IWorksheet = Priced(f, "Theo QĐ 588")
                Assert.Equal("CuocVanChuyenTC", ws.Name)
                Assert.Equal("Cát", CStr(ws.Cells("E12").Value))
                Assert.Equal(87000.0, Converts.ToDbl(ws.Cells("M12").Value, 0), 6)
                Dim Sand = Function() vl.GridGiaVL1.Data.Select("MSVT='C1'")(0)
                vl.SelectedTabChanged("GiaVL") : vl.GridGiaVL1.opt_CuocVC.PerformClick()
                Assert.Equal("87000" & ConstDefinition.sp_iCell & "='Cước TC'!M12", CStr(Sand()("CuocSucNguoi")))
                Assert.Equal(87120.0, Converts.ToDbl(Split(CStr(Sand()("GiaHT")), ConstDefinition.sp_iCell)(0), 0), 6)

                AppMain.DA.FullName = file
                f.mnu_Save.PerformClick()
                Assert.True(RenreDex.Zendaria.ImportData.ImportData.Import(file, RenreDex.Zendaria.ImportData.ImportData.FileFilterEnum.DuToan_All))
                f.UMainContents1.UHMEditor1.TabControl_Content.SelectedIndex = 1
                vl.SelectedTabChanged("GiaVL")
                Assert.StartsWith("87000" & ConstDefinition.sp_iCell, CStr(Sand()("CuocSucNguoi")))
                vl.SelectedTabChanged("CuocBo")
                Assert.Equal(87000.0, Converts.ToDbl(View(vl.es_CuocTC).ActiveWorksheet.Cells("M12").Value, 0), 6)

                Assert.DoesNotContain("Lỗi", ExportBoxes(f, xls))
                ws = SpreadsheetGear.Factory.GetWorkbook(xls).Worksheets("Cước thủ công 588 (0)")
                Assert.Equal("C1", CStr(ws.Cells("B12").Value))
                Assert.Equal(87000.0, Converts.ToDbl(ws.Cells("M12").Value, 0), 6)
            End Sub, {New ElriNia.cHP("", "C1", "", "Cát vàng", "m3", 0.5, 100, 120, 130, "VL", "", "", "")})
        IO.File.Delete(file) : IO.File.Delete(xls)
        Assert.DoesNotContain("Lỗi", shown)
    End Sub

    ' Manual transport by TT 10 and by TT 12 (the TT 10 template, whose columns both take): the sand's line priced at
    ' 30 m (the same norms, 87,000 a m3 in Q) is saved with the item, with no error box, and comes back on the tab.
    <Fact>
    Public Sub TheManualTabsTT10AndTT12LinesAreKeptThroughSaveAndOpen()
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "cuoctctt10_" & Now.Ticks & ".eta")
        Dim shown As String = CuocOtoSheetTests.OnMainWindow(
            Sub(f)
                For Each Method As String In {"Theo TT 10", "Theo TT 12"}
                    Assert.Equal(87000.0, Converts.ToDbl(Priced(f, Method).Cells("Q12").Value, 0), 6)
                    AppMain.DA.FullName = file
                    f.mnu_Save.PerformClick()
                    Assert.True(RenreDex.Zendaria.ImportData.ImportData.Import(file, RenreDex.Zendaria.ImportData.ImportData.FileFilterEnum.DuToan_All))
                    f.UMainContents1.UHMEditor1.TabControl_Content.SelectedIndex = 1
                    f.UMainContents1.UHMEditor1.UVatLieu1.SelectedTabChanged("CuocBo")
                    Dim ws As SpreadsheetGear.IWorksheet = View(f.UMainContents1.UHMEditor1.UVatLieu1.es_CuocTC).ActiveWorksheet
                    Assert.Equal(30.0, Converts.ToDbl(ws.Cells("H12").Value, 0), 6)
                    Assert.Equal(87000.0, Converts.ToDbl(ws.Cells("Q12").Value, 0), 6)
                Next
            End Sub, {New ElriNia.cHP("", "C1", "", "Cát vàng", "m3", 0.5, 100, 120, 130, "VL", "", "", "")})
        IO.File.Delete(file)
        Assert.Equal("", shown)
    End Sub

    ' River freight on the item's river tab (the shipped sample table: class 3, 26,000 a tonne at 10 km, 78,000 at 50 km,
    ' river type 1 factor 1): the cement (kg, 0.001 t) carried 30 km is priced 52,000 a tonne, 52 a kg, which the material
    ' price sheet ("Cộng cước VC" chosen) takes as its river freight from the sheet's total column P (site price 1,000 +
    ' 52); the stone with no distance has none. The item keeps them: after item 2 is shown, and after File > Save and
    ' open, its price sheet takes the 52 again and the river tab shows it. The export (File > export to Excel; its box
    ' asking to work the sheets out again aside) links the cement's river freight on "Giá VL" to the river sheet's total:
    ' 52, site price 1,052.
    <Fact>
    Public Sub RiverFreightReachesThePriceSheetAndStaysWithTheItem()
        Dim XiMang As New ElriNia.cHP("", "V0001", "", "Xi măng PC30", "kg", 0.5, 1000, 1000, 1000, "VL", "", "", "")
        Dim Da As New ElriNia.cHP("", "V0002", "", "Đá dăm", "tấn", 0.5, 100, 100, 100, "VL", "", "", "")
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "cuocsong_" & Now.Ticks & ".eta")
        Dim xls As String = IO.Path.ChangeExtension(file, ".xls")
        Dim shown As String = CuocOtoSheetTests.OnMainWindow(
            Sub(f)
                Dim vl As RenreDex.uVatLieuQT = f.UMainContents1.UHMEditor1.UVatLieu1
                Dim Row = Function(MSVT As String) vl.GridGiaVL1.Data.Select("MSVT='" & MSVT & "'")(0)
                Dim Freight = Function(MSVT As String) MiraLio.GetCellDouble(CStr(vl.es_CuocSong.Data.Select("MSVT='" & MSVT & "'")(0)("TongCuoc")), 0)
                CuocOtoSheetTests.ShowTab(f, "n_hm0", "CuocSong")
                Dim s As RenreDex.CuocTC.cCuocTCSheet = vl.es_CuocSong.Sheet
                s.RangeSelected = New MiraLio.WelroVan.Range(CInt(vl.es_CuocSong.Data.Select("MSVT='V0001'")(0)("RowIndex")), s.ColIndex_CuLy, 1, 1)
                s.BeginEdit()
                s.txt_Focus.Text = "30"
                s.EndEdit()
                Assert.Equal(52.0, Freight("V0001"), 6)
                Assert.Equal(0.0, Freight("V0002"), 6)
                vl.SelectedTabChanged("GiaVL") : vl.GridGiaVL1.opt_CuocVC.PerformClick()
                For Each Again As Integer In {0, 1, 2}
                    If Again = 1 Then CuocOtoSheetTests.ShowTab(f, "n_hm1", "GiaVL")
                    If Again = 2 Then
                        AppMain.DA.FullName = file
                        f.mnu_Save.PerformClick()
                        Assert.True(RenreDex.Zendaria.ImportData.ImportData.Import(file, RenreDex.Zendaria.ImportData.ImportData.FileFilterEnum.DuToan_All))
                    End If
                    CuocOtoSheetTests.ShowTab(f, "n_hm0", "GiaVL")
                    Assert.Equal("52" & ConstDefinition.sp_iCell & "='Cước sông'!P" & (CInt(vl.es_CuocSong.Data.Select("MSVT='V0001'")(0)("RowIndex")) + 1), CStr(Row("V0001")("CuocDuongSong")))
                    Assert.Equal(1052.0, MiraLio.GetCellDouble(CStr(Row("V0001")("GiaHT")), 0), 6)
                    Assert.Equal(100.0, MiraLio.GetCellDouble(CStr(Row("V0002")("GiaHT")), 0), 6)
                Next
                vl.SelectedTabChanged("CuocSong")
                Assert.Equal(52.0, Freight("V0001"), 6)
                Assert.DoesNotContain("Lỗi", ExportBoxes(f, xls))
                Dim ws As SpreadsheetGear.IWorksheet = SpreadsheetGear.Factory.GetWorkbook(xls).Worksheets("Giá VL")
                Assert.Equal("V0001", CStr(ws.Cells("C5").Value))
                Assert.Equal(52.0, Converts.ToDbl(ws.Cells("N5").Value, 0), 6)
                Assert.Equal(1052.0, Converts.ToDbl(ws.Cells("V5").Value, 0), 6)
            End Sub, {XiMang, Da}, {Da})
        IO.File.Delete(file) : IO.File.Delete(xls)
        Assert.DoesNotContain("Lỗi", shown)
    End Sub

    ' Đồng Tháp on the item's manual tab (the shipped sample table: sand 20,000 at 10 m, 60,000 at 50 m): the sand with no
    ' distance has no manual freight (its site price stays 120, "Cộng cước VC" chosen); 5 m, up to the table's first
    ' distance, takes its first price, 20,000 (site price 20,120).
    <Fact>
    Public Sub AMaterialWithNoDistanceHasNoManualFreight()
        Dim shown As String = CuocOtoSheetTests.OnMainWindow(
            Sub(f)
                Dim vl As RenreDex.uVatLieuQT = f.UMainContents1.UHMEditor1.UVatLieu1
                CuocOtoSheetTests.ShowTab(f, "n_hm0", "GiaVL") : vl.GridGiaVL1.opt_CuocVC.PerformClick()
                vl.SelectedTabChanged("CuocBo")
                DirectCast(vl.es_CuocTC.Controls.Find("cb_CachTinhCuocTC", True)(0), Windows.Forms.ComboBox).SelectedItem = "Đồng Tháp"
                Dim s As RenreDex.CuocTC.cCuocTCSheet = vl.es_CuocTC.Sheet
                Dim r As DataRow = vl.es_CuocTC.Data.Select("Nhom='VT'")(0)
                For Each CuLy As String In {"", "5"}
                    If CuLy <> "" Then
                        vl.SelectedTabChanged("CuocBo")
                        s.RangeSelected = New MiraLio.WelroVan.Range(CInt(r("RowIndex")), s.ColIndex_CuLy, 1, 1)
                        s.BeginEdit()
                        s.txt_Focus.Text = CuLy
                        s.EndEdit()
                    End If
                    Dim Freight As Double = If(CuLy = "", 0, 20000)
                    Assert.Equal(Freight, MiraLio.GetCellDouble(CStr(r(s.ColIndex_TongCuoc)), 0), 6)
                    vl.SelectedTabChanged("GiaVL")
                    Assert.Equal(120 + Freight, MiraLio.GetCellDouble(CStr(vl.GridGiaVL1.Data.Select("MSVT='C1'")(0)("GiaHT")), 0), 6)
                Next
            End Sub, {New ElriNia.cHP("", "C1", "", "Cát vàng", "m3", 0.5, 100, 120, 130, "VL", "", "", "")})
        Assert.Equal("", shown)
    End Sub

    ' Cut (Ctrl+X) on the sand's distance of 5 m: the manual sheets copy no cell but one of row 1, so the distance, not
    ' on the clipboard, stays; on a road sheet, Cut of a weight and the cell beside it, which it does not copy (one cell
    ' only), leaves the weight.
    <Fact>
    Public Sub CutOfCellsTheSheetDoesNotCopyLeavesThem()
        Dim shown As String = CuocOtoSheetTests.OnMainWindow(
            Sub(f)
                Dim vl As RenreDex.uVatLieuQT = f.UMainContents1.UHMEditor1.UVatLieu1
                CuocOtoSheetTests.ShowTab(f, "n_hm0", "CuocBo")
                For Each Method As String In {"Theo QĐ 1778", "Đồng Tháp", "Lào Cai"}
                    DirectCast(vl.es_CuocTC.Controls.Find("cb_CachTinhCuocTC", True)(0), Windows.Forms.ComboBox).SelectedItem = Method
                    Dim s As RenreDex.CuocTC.cCuocTCSheet = vl.es_CuocTC.Sheet
                    Dim r As DataRow = vl.es_CuocTC.Data.Select("Nhom='VT'")(0)
                    s.RangeSelected = New MiraLio.WelroVan.Range(CInt(r("RowIndex")), s.ColIndex_CuLy, 1, 1)
                    s.BeginEdit() : s.txt_Focus.Text = "5" : s.EndEdit()
                    s.RangeSelected = New MiraLio.WelroVan.Range(CInt(r("RowIndex")), s.ColIndex_CuLy, 1, 1)
                    s.Cut()
                    Assert.Equal(5.0, MiraLio.GetCellDouble(CStr(r(s.ColIndex_CuLy)), 0), 6)
                Next
                vl.SelectedTabChanged("CuocOto")
                DirectCast(vl.es_CuocOto.Controls.Find("cb_CachTinhCuocOto", True)(0), Windows.Forms.ComboBox).SelectedItem = "Khánh Hòa"
                Dim o As RenreDex.CuocOto.cCuocOtoSheet = vl.es_CuocOto.Sheet
                Dim v As DataRow = vl.es_CuocOto.Data.Select("Nhom='VT'")(0)
                v(o.ColIndex_KLDonVi) = "1.6"
                o.RangeSelected = New MiraLio.WelroVan.Range(CInt(v("RowIndex")), o.ColIndex_KLDonVi, 1, 2)
                o.Cut()
                Assert.Equal("1.6", CStr(v(o.ColIndex_KLDonVi)))
            End Sub, {New ElriNia.cHP("", "C1", "", "Cát vàng", "m3", 0.5, 100, 120, 130, "VL", "", "", "")})
        Assert.Equal("", shown)
    End Sub

    ''' <summary>The item's manual tab on the main window with Method chosen on its toolbar, the wage (H9, 100,000) and the
    ''' distance of the first material (H12, 30 m) entered as the workbook view hands a user's entries on: its sheet.</summary>
    Private Shared Function Priced(ByVal f As RenreDex.Form1, ByVal Method As String) As SpreadsheetGear.IWorksheet
        Dim vl As RenreDex.uVatLieuQT = f.UMainContents1.UHMEditor1.UVatLieu1
        f.UMainContents1.UHMEditor1.TabControl_Content.SelectedIndex = 1
        vl.SelectedTabChanged("CuocBo")
        DirectCast(vl.es_CuocTC.Controls.Find("cb_CachTinhCuocTC", True)(0), Windows.Forms.ComboBox).SelectedItem = Method
        Dim v As SpreadsheetGear.Windows.Forms.WorkbookView = View(vl.es_CuocTC)
        Dim Enter As Reflection.MethodInfo = GetType(SpreadsheetGear.Windows.Forms.WorkbookView).GetMethod("Enter", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Enter.Invoke(v, {v.ActiveWorksheet.Cells("H9"), "100000"})
        Enter.Invoke(v, {v.ActiveWorksheet.Cells("H12"), "30"})
        Return v.ActiveWorksheet
    End Function

    ''' <summary>The workbook view a freight tab shows.</summary>
    Private Shared Function View(ByVal c As Windows.Forms.Control) As SpreadsheetGear.Windows.Forms.WorkbookView
        If TypeOf c Is SpreadsheetGear.Windows.Forms.WorkbookView Then Return DirectCast(c, SpreadsheetGear.Windows.Forms.WorkbookView)
        For Each x As Windows.Forms.Control In c.Controls
            Dim v As SpreadsheetGear.Windows.Forms.WorkbookView = View(x)
            If v IsNot Nothing Then Return v
        Next
        Return Nothing
    End Function

End Class
