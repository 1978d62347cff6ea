Imports System.Drawing
Imports System.Windows.Forms
Imports Xunit

' The small data files shipped under 005_RenreDex/src/Data (copied beside the program), each through the job that reads it.
Public Class DataFilesTests

  ''' <summary>A file the build copies from 005_RenreDex/src/Data.</summary>
  Private Shared Function InData(ParamArray Path() As String) As String
    Return IO.Path.Combine({IO.Path.GetDirectoryName(GetType(DataFilesTests).Assembly.Location), "..", "Data"}.Concat(Path).ToArray)
  End Function

  ''' <summary>Puts the shipped file into the program's data folder (ZentaLio.PathData), as the build puts it beside the program.</summary>
  Private Shared Function Shipped(ByVal Name As String) As String
    Dim f As String = BrameNix.ZentaLio.PathData() & Name
    IO.File.Copy(InData(Name), f, True)
    Return f
  End Function

  ' luongcbs.dat: the region selector offers the shipped regions (common to all provinces) and its last item opens the
  ' add-region dialog.
  <Fact>
  Public Sub TheRegionSelectorOffersTheShippedRegionsAndOpensTheAddRegionDialog()
    Dim f As String = Shipped("luongcbs.dat")
    ' 006 keeps the list it has read for the whole run: it is emptied before and after, so the file is read and other
    ' tests' lists stay theirs.
    Dim Unload As Reflection.MethodInfo = GetType(CyriTix.LuongCB.Selector).Assembly.GetType("CyriTix.LuongCB.mData").GetMethod("_StartInits", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
    Unload.Invoke(Nothing, Nothing)
    Dim Title As String = ""
    Dim Dialog As New Timer With {.Interval = 100}
    AddHandler Dialog.Tick, Sub()
                              For Each d As CyriTix.LuongCB.frmThemVungMoi In Application.OpenForms.OfType(Of CyriTix.LuongCB.frmThemVungMoi).ToList()
                                Title = d.lbTitle.Text
                                d.cmdCancel.PerformClick()
                              Next
                            End Sub
    Try
      Using Frm As New Form
        Dim sel As New CyriTix.LuongCB.Selector
        Frm.Controls.Add(sel)
        Frm.Show()
        sel.TinhTP = "Hà Nội"
        Assert.Equal({"Click để chọn vùng...", "4.680.000đ   Vùng I", "4.160.000đ   Vùng II", "3.640.000đ   Vùng III", "3.250.000đ   Vùng IV", "Thêm mới..."},
                     sel.ComboBox1.Items.Cast(Of String)().ToArray())
        Dialog.Start()
        sel.ComboBox1.SelectedIndex = sel.ComboBox1.Items.Count - 1
        Assert.Equal("Thêm mức lương đầu vào của Hà Nội", Title)
      End Using
    Finally
      Dialog.Dispose()
      IO.File.Delete(f)
      Unload.Invoke(Nothing, Nothing)
    End Try
  End Sub

  ' DMSuaDois.edb: a work whose norm differs from the changed norm the file lists for its code (here a project's older
  ' cement quantity) shows the note on its code cell under the mouse, and "apply" lays in the book's norm.
  <Fact>
  Public Sub ApplyingAChangedNormLaysInTheBooksNormOfTheWork()
    Dim f As String = Shipped("DMSuaDois.edb")
    Using s As New QuantitiesSheetTests.SheetOnScreen
      RenreDex.DGCollection.DGCollect = New RenreDex.Zendaria.EtaData.cDonGiaCollection
      Assert.True(RenreDex.DGCollection.DGCollect.Load(InData("TinhTP", "HaNoi", "DonGia", "HaNoi_2024.dge")))
      s.Type(5, 2, "AF.11111")
      Dim dr As DataRow = AppMain.MyGD.TLData(5)
      Dim hp As New RenreDex.Zendaria.EtaData.cHPCV(CStr(dr("VTs")))
      Assert.Equal("V0001", hp.VatLieuCs(0).MSVT)
      hp.VatLieuCs(0).KL = 180
      dr("VTs") = hp.ToStrX
      Dim r As Rectangle = CType(GetType(RenreDex.GridTLQT).GetMethod("GetRectangle", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(s.Sheet, {New MiraLio.WelroVan.Range(5, 2, "")}), Rectangle)
      Assert.Equal("", BoxesShownBy(Sub() GetType(Control).GetMethod("OnMouseMove", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(s.Sheet.Pic_Main, {New MouseEventArgs(MouseButtons.None, 0, r.X + 3, r.Y + 3, 0)}), True))
      Assert.True(s.Sheet.pn_DMNote.Visible)
      Assert.Contains("'AF.11111' đã được sửa đổi", s.Sheet.rtxt_DMInfo.Text)
      Assert.Equal("", BoxesShownBy(Sub() s.Sheet.cmd_ApDungDM.PerformClick(), True))
      Assert.Equal(200.85, New RenreDex.Zendaria.EtaData.cHPCV(CStr(AppMain.MyGD.TLData(5)("VTs"))).VatLieuCs(0).KL)
    End Using
    IO.File.Delete(f)
  End Sub

  ' TT132021.xls, TT112019.edb: the machine price calculation sheet, its circular chosen, prices the item's machine
  ' with that circular's table (purchase price in thousands, shifts a year, depreciation) in place of the book's.
  <Fact>
  Public Sub AChosenCircularPricesTheMachineWithItsTable()
    Dim files() As String = {Shipped("TT132021.xls"), Shipped("TT112019.edb")}
    Dim OldBooks As RenreDex.Zendaria.EtaData.cDonGiaCollection = RenreDex.DGCollection.DGCollect
    RenreDex.DGCollection.DGCollect = New RenreDex.Zendaria.EtaData.cDonGiaCollection
    Assert.True(RenreDex.DGCollection.DGCollect.Load(InData("TinhTP", "HaNoi", "DonGia", "HaNoi_2024.dge")))
    RenreDex.Zendaria.Mays.mMays.VanbanGiaCMs_Inits()
    AppMain.DA = New RenreDex.Zendaria.EtaData.cDuAn
    AppMain.DA.CreateDefault()
    AppMain.HMIndex = 0
    Dim hp As New RenreDex.Zendaria.EtaData.cHPCV
    Assert.True(hp.FromMSDM("AB.11312", RenreDex.DGCollection.DGCollect))
    Dim r As DataRow = AppMain.CurentHM.TLData(0)
    r("MSCV") = "AB.11312" : r("KL") = "100" : r("VTs") = hp.ToStrX
    AppMain.CurentHM.CTVT = Nothing
    Dim Frm As New Form
    Try
      AppMain.StartUpOK = True
      Dim g As New RenreDex.GridTinhGiaMQT With {.Dock = DockStyle.Fill}
      Frm.Controls.Add(g)
      Frm.Show()
      BoxesShownBy(Sub() g.FillData())
      For Each c As String() In {({"TT 13/2021/TT-BXD", "1800000000", "15", "M101.0101"}), ({"TT 11/2019/TT-BXD", "1750000000", "16", "M101.0101"})}
        Assert.Equal("", BoxesShownBy(Sub() g.ucs_DMHaoPhi.Text = c(0), True))
        Dim rows() As DataRow = g.Data.Select("", "RowIndex")
        Assert.Equal("M0101", rows(0)("MSVT"))
        Assert.Equal(c(1), rows(0)("Gia"))
        Assert.Equal("280", rows(0)("SoCaTrenNam"))
        Assert.Equal(c(2), rows(2)("DinhMuc"))
        Assert.Equal("ApDungVanBan: " & c(3), rows(0)("MoreInfo"))
      Next
    Finally
      Frm.Dispose()
      AppMain.StartUpOK = False
      RenreDex.DGCollection.DGCollect = OldBooks
      For Each f As String In files
        IO.File.Delete(f)
      Next
    End Try
  End Sub

  ' CuocVCThuCong\Mau_1778, Mau_Chung, Mau_DienBien, Mau_LaoCai: each of these methods, chosen on the item's manual tab,
  ' lists its folder's table and takes it; the group drop-down offers the table's groups, and the sand is priced by it
  ' once the user types the loading wage (100,000) and 20 m: loading 0.5 + first 10 m 0.2 + one more 0.1 a m3 (1778,
  ' Điện Biên); Đồng Tháp's price of 20 m lies between 20,000 at 10 m and 60,000 at 50 m; Lào Cai leaves loading out and
  ' prices a tonne, 2 t a m3 typed. The total is the sand's manual freight on the material price sheet, taken from the
  ' sheet's total column, in place of the method chosen before, and its site price is 120 + it ("Cộng cước VC" chosen on
  ' the price sheet), also after File > Save and open; the export (File > export to Excel) writes the last one's
  ' table on its "Cước TC" sheet under the item's name. No error box.
  <Fact>
  Public Sub EachManualMethodListsItsTableAndPricesTheSandByIt()
    Dim Placed As New List(Of String)
    For Each d As String() In {({"Mau_1778", "Mau_1778"}), ({"Mau_Chung", "Mau_CuocTC"}), ({"Mau_DienBien", "Mau_DienBien"}), ({"Mau_LaoCai", "Mau_LaoCai"})}
      IO.Directory.CreateDirectory(BrameNix.ZentaLio.PathData() & "CuocVCThuCong\" & d(0))
      Placed.Add(Shipped(IO.Path.Combine("CuocVCThuCong", d(0), d(1) & ".txt")))
    Next
    Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "cuoctc_" & Now.Ticks & ".eta")
    Dim xls As String = IO.Path.ChangeExtension(file, ".xls")
    Try
      Assert.DoesNotContain("Lỗi", CuocOtoSheetTests.OnMainWindow(
        Sub(f)
          Dim vl As RenreDex.uVatLieuQT = f.UMainContents1.UHMEditor1.UVatLieu1
          Dim es As MiraLio.SoltaVex = vl.es_CuocTC
          Dim Sand = Function() vl.GridGiaVL1.Data.Select("MSVT='C1'")(0)
          CuocOtoSheetTests.ShowTab(f, "n_hm0", "GiaVL") : vl.GridGiaVL1.opt_CuocVC.PerformClick()
          For Each m As Object() In {New Object() {"Theo QĐ 1778", "Mau_1778", "Cát", 80000.0, "R"}, New Object() {"Đồng Tháp", "Mau_CuocTC", "Cát", 30000.0, "O"},
                                     New Object() {"Lào Cai", "Mau_LaoCai", "Nhóm 1", 60000.0, "Q"}, New Object() {"Điện Biên", "Mau_DienBien", "Cát", 80000.0, "S"}}
            f.UMainContents1.UHMEditor1.TabControl_Content.SelectedIndex = 1
            vl.SelectedTabChanged("CuocBo")
            DirectCast(es.Controls.Find("cb_CachTinhCuocTC", True)(0), ComboBox).SelectedItem = m(0)
            Dim Tables As ComboBox = es.Controls.Find("cb_DSBangCuoc", True)(0)
            Assert.Equal({CStr(m(1))}, Tables.Items.Cast(Of String))
            Assert.Equal(m(1), Tables.Text)
            Dim s As RenreDex.CuocTC.cCuocTCSheet = es.Sheet
            Dim r As DataRow = es.Data.Select("Nhom='VT'")(0)
            Dim Type = Sub(Row As Integer, Col As Integer, Text As String)
                         s.RangeSelected = New MiraLio.WelroVan.Range(Row, Col, 1, 1)
                         s.BeginEdit()
                         s.txt_Focus.Text = Text
                         s.EndEdit()
                       End Sub
            Type(3, s.ColIndex_TongCuoc, "100000")
            Type(CInt(r("RowIndex")), s.ColIndex_CuLy, "20")
            If s.ColIndex_KLDonVi >= 0 Then Type(CInt(r("RowIndex")), s.ColIndex_KLDonVi, "2")
            s.RangeSelected = New MiraLio.WelroVan.Range(CInt(r("RowIndex")), s.ColIndex_NhomHang, 1, 1)
            s.DoRangeSelectionChanged()
            Assert.Contains(CStr(m(2)), s.cb_Focus.Items.Cast(Of String))
            Assert.Equal(m(2), MiraLio.Converts.GetCellValue(r, s.ColIndex_NhomHang, "", False))
            Assert.Equal(m(3), MiraLio.GetCellDouble(CStr(r(s.ColIndex_TongCuoc)), 0), 6)
            vl.SelectedTabChanged("GiaVL")
            Assert.Equal(m(3) & BrameNix.ConstDefinition.sp_iCell & "='Cước TC'!" & m(4) & (CInt(r("RowIndex")) + 1), CStr(Sand()("CuocSucNguoi")))
            Assert.Equal(120 + m(3), MiraLio.GetCellDouble(CStr(Sand()("GiaHT")), 0), 6)
            AppMain.DA.FullName = file
            f.mnu_Save.PerformClick()
            Assert.True(RenreDex.Zendaria.ImportData.ImportData.Import(file, RenreDex.Zendaria.ImportData.ImportData.FileFilterEnum.DuToan_All))
            f.UMainContents1.UHMEditor1.TabControl_Content.SelectedIndex = 1
            vl.SelectedTabChanged("GiaVL")
            Assert.Equal(120 + m(3), MiraLio.GetCellDouble(CStr(Sand()("GiaHT")), 0), 6)
          Next
          Assert.DoesNotContain("Lỗi", ExportBoxes(f, xls))
          Dim ws As SpreadsheetGear.IWorksheet = SpreadsheetGear.Factory.GetWorkbook(xls).Worksheets("Cước TC")
          Assert.Equal("C1", CStr(ws.Cells("C7").Value))
          Assert.Equal(80000.0, BrameNix.Converts.ToDbl(ws.Cells("S7").Value, 0), 6)
        End Sub, {New ElriNia.cHP("", "C1", "", "Cát vàng", "m3", 0.5, 100, 120, 130, "VL", "", "", "")}))
    Finally
      Placed.ForEach(Sub(x) IO.File.Delete(x))
      IO.File.Delete(file) : IO.File.Delete(xls)
    End Try
  End Sub

End Class
