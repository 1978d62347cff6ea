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
    ' price its line: 100,000 x (loading 0.35 + 0.15 + first 10 m 0.17 + two further 10 m at 0.1) = 87,000 a m3. The item
    ' keeps the method, its line and the workbook: saved and opened again, the tab shows the line priced, and the
    ' export's manual freight writer copies the workbook's sheet with the figure.
    <Fact>
    Public Sub TheManualTabsMethod588PricesALineThatTheItemKeepsAndTheExportWrites()
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "cuoctc588_" & Now.Ticks & ".eta")
        Dim shown As String = CuocOtoSheetTests.OnMainWindow(
            Sub(f)
                Dim ed As RenreDex.uHMEditor = f.UMainContents1.UHMEditor1
                ' The item's manual tab and the sheet of the workbook it shows.
                Dim ShowTab = Sub()
                                  ed.TabControl_Content.SelectedIndex = 1
                                  ed.UVatLieu1.SelectedTabChanged("CuocBo")
                              End Sub
                Dim Workbook = Function() View(ed.UVatLieu1.es_CuocTC).ActiveWorksheet
                ShowTab()
                Dim cb As Windows.Forms.ComboBox = ed.UVatLieu1.es_CuocTC.Controls.Find("cb_CachTinhCuocTC", True)(0)
                cb.SelectedItem = "Theo QĐ 588"
                Dim ws As SpreadsheetGear.IWorksheet = Workbook()
                Assert.Equal("CuocVanChuyenTC", ws.Name)
                Assert.Equal("Cát", CStr(ws.Cells("E12").Value))
                ' The user's entries, as the workbook view hands them on.
                Dim Enter As Reflection.MethodInfo = GetType(SpreadsheetGear.Windows.Forms.WorkbookView).GetMethod("Enter", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                Enter.Invoke(View(ed.UVatLieu1.es_CuocTC), {ws.Cells("H9"), "100000"})
                Enter.Invoke(View(ed.UVatLieu1.es_CuocTC), {ws.Cells("H12"), "30"})
                Assert.Equal(87000.0, Converts.ToDbl(ws.Cells("M12").Value, 0), 6)

                AppMain.DA.FullName = file
                f.mnu_Save.PerformClick()
                Assert.True(RenreDex.Zendaria.ImportData.ImportData.Import(file, RenreDex.Zendaria.ImportData.ImportData.FileFilterEnum.DuToan_All))
                ShowTab()
                Assert.Equal(87000.0, Converts.ToDbl(Workbook().Cells("M12").Value, 0), 6)

                ' The export of an item whose material prices add the freight.
                AppMain.CurentHM.VL_CachTinhGiaVL = mEnums.CachTinhGiaVLEnum.CongCuocVC
                Dim HMs() As RenreDex.Zendaria.EtaData.cHMData = Split(RenreDex.ExportExcel_QT.mHangMuc2Str.AllHM2Str(), ConstDefinition.sp_oDataRow).Select(Function(h) New RenreDex.Zendaria.EtaData.cHMData(h)).ToArray
                Dim v As New SpreadsheetGear.Windows.Forms.WorkbookView With {.ActiveWorkbook = SpreadsheetGear.Factory.GetWorkbook(CuocOtoSheetTests.Shipped("Export.xls"), AppMain.OpenExcelCultureInfo)}
                RenreDex.ExportExcel_QT.mExport_CuocTC.Write_CuocTC(HMs, v)
                ws = v.ActiveWorkbook.Worksheets("Cước thủ công 588 (0)")
                Assert.Equal("C1", CStr(ws.Cells("B12").Value))
                Assert.Equal(87000.0, Converts.ToDbl(ws.Cells("M12").Value, 0), 6)
            End Sub, {New ElriNia.cHP("", "C1", "", "Cát vàng", "m3", 0.5, 100, 120, 130, "VL", "", "", "")})
        IO.File.Delete(file)
        Assert.Equal("", shown)
    End Sub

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
