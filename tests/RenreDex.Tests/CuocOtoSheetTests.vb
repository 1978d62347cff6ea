Imports Xunit
Imports BrameNix
Imports RenreDex.CuocOto
Imports RenreDex.Zendaria.EtaData

Public Class CuocOtoSheetTests

    Private Shared Function Bang() As cNoiSuyCuoc89
        Dim b As New cNoiSuyCuoc89
        b.RowAdd("", 1, 10000, 12000, 0, 0, 0, 0, "", 0)
        b.RowAdd("", 2, 6000, 7000, 0, 0, 0, 0, "", 1)
        b.RowAdd("", 4, 4000, 5000, 0, 0, 0, 0, "", 2)
        Return b
    End Function

    Private Shared Function Value(ByVal Cell As Object) As Double
        Return Converts.ToDbl(Split(Converts.ToStr(Cell, ""), ConstDefinition.sp_iCell)(0), 0)
    End Function

    ' Khánh Hòa: a material of 1.5 t per unit goes 2 km on a class 1 road, then 1 km on a class 2
    ' road. Every leg takes the rate of the whole route (3 km) of its road class.
    <Fact>
    Public Sub KhanhHoa_RoutePricedByTotalDistance()
        Dim s As New cCuocOto_KhanhHoa
        Dim t As DataTable = Nothing
        s.DataClear(t)
        t.Rows.Add(s.NewRowArr("", "1", "C1", "Cát vàng", "m3", "1.5", "Bậc 1", "1", "", "", "1", "Loại 1", "2", "", _
                               "", "", "", "", "", "", "", "", "", "", "", "VT", "", "8", "20", "", ""))
        t.Rows.Add(s.NewRowArr("", "", "", "", "", "", "", "", "", "", "1", "Loại 2", "1", "", _
                               "", "", "", "", "", "", "", "", "", "", "", "", "", "9", "20", "", ""))
        s.Data = t
        s.BangCuoc = Bang()
        GetType(cCuocOto_KhanhHoa).GetMethod("CalcAll", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(s, Nothing)
        Assert.Equal(3.0, Converts.ToDbl(t.Rows(0)("TongCuLy"), 0))
        Assert.Equal(15000.0, Value(t.Rows(0)("CuocSauThue")), 6)
        Assert.Equal(9000.0, Value(t.Rows(1)("CuocSauThue")), 6)
        Assert.Equal(24000.0, Value(t.Rows(0)("TongCuoc")), 6)

        ' "Ẩn vật tư không tính cước": a second material with no route is hidden, the priced one
        ' and its legs stay.
        t.Rows.Add(s.NewRowArr("", "2", "X1", "Xi măng", "tấn", "1", "Bậc 1", "1", "", "", "1", "", "", "", _
                               "", "", "", "", "", "", "", "", "", "", "", "VT", "", "10", "20", "", ""))
        GetType(cCuocOto_KhanhHoa).GetMethod("CalcAll", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(s, Nothing)
        GetType(cCuocOto_KhanhHoa).GetMethod("ShowHideVatTuKhongTinhCuoc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(s, New Object() {True})
        Assert.Equal(0, CInt(t.Select("RowIndex=8")(0)("Height")))
        Assert.Equal(0, CInt(t.Select("RowIndex=9")(0)("Height")))
        Assert.Equal(-1, CInt(t.Select("RowIndex=10")(0)("Height")))
    End Sub

    ' QĐ 89: one leg of 3 km on a class 1 road; the rate of 3 km (between 2 and 4 km) times the load, the goods class
    ' and the vehicle factors, with no provincial adjustment.
    <Fact>
    Public Sub QD89_LegPricedByLoadClassAndVehicleFactors()
        Dim s As New cCuocOto_89
        Dim t As DataTable = Nothing
        s.DataClear(t)
        t.Rows.Add(s.NewRowArr("", "1", "C1", "Cát vàng", "m3", "1.5", "Bậc 2", "1.1", "", "", "1.2", "Loại 1", "3", "", _
                               "", "", "", "", "", "", "", "", "", "", "", "VT", "", "8", "20", "", ""))
        s.Data = t
        s.BangCuoc = Bang()
        GetType(cCuocOto_89).GetMethod("CalcAll", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(s, Nothing)
        Assert.Equal(5000.0, Converts.ToDbl(t.Rows(0)("CuocCoBan"), 0), 6)
        Assert.Equal(29700.0, Value(t.Rows(0)("CuocSauThue")), 6)
    End Sub

    ' Ctrl+V on a material row: text pasted on the worked-out total (read-only) leaves it, on the distance it is taken.
    <Fact>
    Public Sub PasteOnAReadOnlyCellLeavesIt()
        Dim s As New cCuocOto_89
        Dim t As DataTable = Nothing
        s.DataClear(t)
        t.Rows.Add(s.NewRowArr("", "1", "C1", "Cát vàng", "m3", "1.5", "Bậc 1", "1", "", "", "1", "Loại 1", "3", "", _
                               "", "", "", "", "", "", "", "", "", "", "", "VT", "", "8", "20", "", ""))
        s.Data = t
        t.Rows(0)("TongCuoc") = "24000"
        Windows.Forms.Clipboard.SetText("5")
        s.RangeSelected = New MiraLio.WelroVan.Range(8, s.ColIndex_TongCuoc, 1, 1)
        s.Paste()
        s.RangeSelected = New MiraLio.WelroVan.Range(8, s.ColIndex_CuLy, 1, 1)
        s.Paste()
        Assert.Equal("24000", CStr(t.Rows(0)("TongCuoc")))
        Assert.Equal("5", CStr(t.Rows(0)("CuLy")))
    End Sub

    ' The road sheet's VAT row: its label "Thuế VAT:" in the other costs column retyped as "Thuế GTGT:" stays that text;
    ' the rate typed as 10 in the total column is 10%.
    <Fact>
    Public Sub VATRowLabelRetypedStaysText()
        Dim s As New cCuocOto_89
        Assert.Equal("Thuế GTGT:", s.GetCellValueFromText("Thuế GTGT:", New MiraLio.WelroVan.Range(4, s.ColIndex_ChiPhiKhac, 1, 1)))
        Assert.Equal(0.1, Converts.ToDbl(s.GetCellValueFromText("10", New MiraLio.WelroVan.Range(4, s.ColIndex_TongCuoc, 1, 1)), 0), 6)
    End Sub

    Private Shared Function QBRow(ByVal t As DataTable, ByVal RowIndex As Integer, ByVal ParamArray kv() As String) As DataRow
        Dim r As DataRow = t.NewRow()
        r("RowIndex") = RowIndex
        r("Height") = 20
        For k As Integer = 0 To kv.Length - 1 Step 2
            r(kv(k)) = kv(k + 1)
        Next
        t.Rows.Add(r)
        Return r
    End Function

    ' Quảng Bình: a material bought from two sources (60% and 40%), carried 3 km on a class 1 road and 2 km on a class
    ' 2 road, the first handled on the way (0.1 workday/t, 1% loss), then carried 25 m on the site. Rates at the
    ' lower bound of the table, wage 100,000.
    <Fact>
    Public Sub QuangBinh_SitePriceFromAveragedSourcesAndSiteCosts()
        Dim s As New cCuocOto_QuangBinh
        Dim t As DataTable = Nothing
        s.DataClear(t)
        Dim vt As DataRow = QBRow(t, 9, "Nhom", "VT", "MSVT", "C1", "KLDonVi", "1", "BacHang", "Bậc 1", "HSBacHang", "1", _
            "NguonMua", "Mỏ A", "GiaMua", "100000", "TyLeKL", "60%", "HSPhuongTien", "1", "LoaiDuong", "Loại 1", "CuLy", "3", _
            "TC_DMBocXep", "0.1", "TC_DMHaoHut", "0.01", "HT_DMBocXep", "0.05", "HT_DMHaoHut", "0.005", "HT_CuLy", "25", _
            "HT_DM10mDau", "0.1", "HT_DM10mTiep", "0.05")
        Dim b As DataRow = QBRow(t, 10, "Nhom", "", "NguonMua", "Mỏ B", "GiaMua", "90000", "TyLeKL", "40%", "HSPhuongTien", "1", _
            "LoaiDuong", "Loại 2", "CuLy", "2")
        s.Data = t
        s.BangCuoc = Bang()
        s.PPNoiSuy = mEnums.PPNoiSuyEnum.Can_Duoi
        s.LuongNCBocXep = 100000
        GetType(cCuocOto_QuangBinh).GetMethod("CalcAll", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(s, Nothing)
        Assert.Equal(18000.0, Value(vt("ThanhTienVC")), 6)
        Assert.Equal(129180.0, Value(vt("GiaVLDenChanCT")), 6)
        Assert.Equal(104000.0, Value(b("GiaVLDenChanCT")), 6)
        Assert.Equal(144703.54, Value(vt("GiaVLDenHT")), 6)
        Assert.Equal("Block", CStr(b("GiaVLBQDenChanCT")))
    End Sub

    ' Quảng Bình, "copy the route of ..." with the sand (two rows) selected: the cement (three rows) takes the route of
    ' the stone (one row); the cement's own two further legs go, the sand keeps both its rows.
    <Fact>
    Public Sub QuangBinh_RouteCopiedOntoAMaterialDropsItsOwnSurplusRowsOnly()
        Dim s As New cCuocOto_QuangBinh
        Dim t As DataTable = Nothing
        s.DataClear(t)
        QBRow(t, 9, "Nhom", "VT", "MSVT", "C1", "TenVT", "Cát vàng", "DVTinh", "m3", "CuLy", "2")
        QBRow(t, 10, "Nhom", "", "MSVT", "C1", "TenVT", "Cát vàng", "DVTinh", "m3", "CuLy", "1")
        QBRow(t, 11, "Nhom", "VT", "MSVT", "X1", "TenVT", "Xi măng", "DVTinh", "tấn", "CuLy", "3")
        QBRow(t, 12, "Nhom", "", "MSVT", "X1", "TenVT", "Xi măng", "DVTinh", "tấn", "CuLy", "4")
        QBRow(t, 13, "Nhom", "", "MSVT", "X1", "TenVT", "Xi măng", "DVTinh", "tấn", "CuLy", "5")
        QBRow(t, 14, "Nhom", "VT", "MSVT", "D1", "TenVT", "Đá 1x2", "DVTinh", "m3", "CuLy", "7")
        s.Data = t
        s.RangeSelected = New MiraLio.WelroVan.Range(9, 2, 2, 1)
        GetType(cCuocOto_QuangBinh).GetMethod("GanCungDuong", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(s, _
            New Object() {t.Select("MSVT='D1'", "RowIndex"), t.Select("MSVT='X1'", "RowIndex")})
        Assert.Equal(New Integer() {9, 10}, t.Select("MSVT='C1'", "RowIndex").Select(Function(r) CInt(r("RowIndex"))).ToArray())
        Dim XiMang() As DataRow = t.Select("MSVT='X1'", "RowIndex")
        Assert.Equal(New Integer() {11}, XiMang.Select(Function(r) CInt(r("RowIndex"))).ToArray())
        Assert.Equal("7", CStr(XiMang(0)("CuLy")))
    End Sub

    ' Quảng Bình chosen on the item's road tab: in the second header row "CP vận chuyển nội bộ" spans its 5 columns, whose
    ' other 4 (distance, norms of the first and further 10 m, amount) are hidden there and captioned in the third row.
    <Fact>
    Public Sub QuangBinh_SiteCarriageCaptionSpansItsFiveColumns()
        Dim shown As String = OnMainWindow(
            Sub(f)
                Dim vl As RenreDex.uVatLieuQT = f.UMainContents1.UHMEditor1.UVatLieu1
                ShowTab(f, "n_hm0", "CuocOto")
                DirectCast(vl.es_CuocOto.Controls.Find("cb_CachTinhCuocOto", True)(0), Windows.Forms.ComboBox).SelectedItem = "Quảng Bình"
                Dim s As cCuocOto_QuangBinh = DirectCast(vl.es_CuocOto.Sheet, cCuocOto_QuangBinh)
                Dim CH() As DataRow = vl.es_CuocOto.Data.Select("Nhom='CH'", "RowIndex")
                Assert.Equal("CP vận chuyển nội bộ" & ConstDefinition.sp_iCell & "5", CStr(CH(1)(s.ColIndex_HT_HinhThuc)))
                For C As Integer = s.ColIndex_HT_CuLy To s.ColIndex_HT_ThanhTien
                    Assert.Equal("Hide", CStr(CH(1)(C)))
                    Assert.Equal(s.txt_TieuDeCot(C), CStr(CH(2)(C)))
                Next
            End Sub, {New ElriNia.cHP("", "X1", "", "Xi măng PC30", "tấn", 0.3, 1000, 1000, 1000, "VL", "", "", "")})
        Assert.Equal("", shown)
    End Sub

    ' Cao Bằng: a material of 1.5 t per unit (goods class factor 1.1) goes 2 km on a class 1 road, then 1 km on a class 2
    ' road; each leg takes its class's rate at the whole route (3 km, linear). Loading 0.5 workday at the wage of row 3,
    ' loss 2% of the price.
    <Fact>
    Public Sub CaoBang_RoutePricedByTotalDistanceWithLoadingAndLoss()
        Dim s As New cCuocOto_CaoBang
        s.DataClear()
        Dim t As DataTable = s.Data
        t.Rows.Add(s.NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "200000", "LU", "", 3, 20, "", ""))
        t.Rows.Add(s.NewRowArr("", "1", "C1", "Cát vàng", "m3", "1.5", "", "100000", "Bậc 2", "1.1", "Ô tô", "1", "Loại 1", "2", "", "", "", _
                               "0.5", "", "2%", "", "0", "", "VT", "", 8, 20, "", ""))
        t.Rows.Add(s.NewRowArr("", "", "C1", "Cát vàng", "m3", "", "", "", "", "", "Ô tô", "1", "Loại 2", "1", "", "", "", _
                               "", "", "", "", "", "", "", "", 9, 20, "", ""))
        s.Data = t
        s.BangCuoc = Bang()
        s.CalcAll()
        Assert.Equal(5000.0, Value(t.Rows(1)("CuocCoBan")), 6)
        Assert.Equal(16500.0, Value(t.Rows(1)("ThanhTienVC")), 6)
        Assert.Equal(9900.0, Value(t.Rows(2)("ThanhTienVC")), 6)
        Assert.Equal(128400.0, Value(t.Rows(1)("TongCuoc")), 6)
    End Sub

    ' Cao Bằng thêm: the same route with the fuel price (rows 3 and 5) 2,500 above the table's (a band of 5.76%): each
    ' rate is raised by that much before it is multiplied out.
    <Fact>
    Public Sub CaoBangThem_FuelPriceChangeRaisesTheRates()
        Dim s As New cCuocOto_CaoBangThem
        s.DataClear()
        Dim t As DataTable = s.Data
        t.Rows.Add(s.NewRowArr("", "", "Giá NL gốc", "20000", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "200000", "LU", "", 3, 20, "", ""))
        t.Rows.Add(s.NewRowArr("", "", "Giá NL hiện tại", "22500", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "1", "LU", "", 5, 20, "", ""))
        t.Rows.Add(s.NewRowArr("", "1", "C1", "Cát vàng", "m3", "1.5", "", "100000", "Bậc 2", "1.1", "Ô tô", "1", "Loại 1", "2", "", "", "", "", _
                               "0.5", "", "2%", "", "0", "", "VT", "", 8, 20, "", ""))
        t.Rows.Add(s.NewRowArr("", "", "C1", "Cát vàng", "m3", "", "", "", "", "", "Ô tô", "1", "Loại 2", "1", "", "", "", "", _
                               "", "", "", "", "", "", "", "", 9, 20, "", ""))
        s.Data = t
        s.BangCuoc = Bang()
        s.CalcAll()
        Assert.Equal(288.0, Value(t.Rows(2)("CuocThem")), 6)
        Assert.Equal(17450.4, Value(t.Rows(2)("ThanhTienVC")), 6)
        Assert.Equal(10470.24, Value(t.Rows(3)("ThanhTienVC")), 6)
        Assert.Equal(129920.64, Value(t.Rows(2)("TongCuoc")), 6)
    End Sub

    ' Cao Bằng thêm, "copy the route of ..." with the sand (two rows) selected: the cement (three rows) takes the route of
    ' the stone (one row); the cement's own two further legs go, the sand keeps both its rows.
    <Fact>
    Public Sub CaoBangThem_RouteCopiedOntoAMaterialDropsItsOwnSurplusRowsOnly()
        Dim s As New cCuocOto_CaoBangThem
        s.DataClear()
        Dim t As DataTable = s.Data
        t.Rows.Add(s.NewRowArr("", "1", "C1", "Cát vàng", "m3", "1.5", "", "100000", "Bậc 1", "1", "Ô tô", "1", "Loại 1", "2", "", "", "", "", _
                               "", "", "", "", "", "", "VT", "", 8, 20, "", ""))
        t.Rows.Add(s.NewRowArr("", "", "C1", "Cát vàng", "m3", "", "", "", "", "", "Ô tô", "1", "Loại 2", "1", "", "", "", "", _
                               "", "", "", "", "", "", "", "", 9, 20, "", ""))
        t.Rows.Add(s.NewRowArr("", "2", "X1", "Xi măng", "tấn", "1", "", "1000000", "Bậc 1", "1", "Ô tô", "1", "Loại 1", "3", "", "", "", "", _
                               "", "", "", "", "", "", "VT", "", 10, 20, "", ""))
        t.Rows.Add(s.NewRowArr("", "", "X1", "Xi măng", "tấn", "", "", "", "", "", "Ô tô", "1", "Loại 2", "4", "", "", "", "", _
                               "", "", "", "", "", "", "", "", 11, 20, "", ""))
        t.Rows.Add(s.NewRowArr("", "", "X1", "Xi măng", "tấn", "", "", "", "", "", "Ô tô", "1", "Loại 3", "5", "", "", "", "", _
                               "", "", "", "", "", "", "", "", 12, 20, "", ""))
        t.Rows.Add(s.NewRowArr("", "3", "D1", "Đá 1x2", "m3", "1.6", "", "200000", "Bậc 1", "1", "Ô tô", "1", "Loại 1", "7", "", "", "", "", _
                               "", "", "", "", "", "", "VT", "", 13, 20, "", ""))
        s.Data = t
        s.RangeSelected = New MiraLio.WelroVan.Range(8, 2, 2, 1)
        GetType(cCuocOto_CaoBangThem).GetMethod("GanCungDuong", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(s, _
            New Object() {t.Select("MSVT='D1'", "RowIndex"), t.Select("MSVT='X1'", "RowIndex")})
        Assert.Equal(New Integer() {8, 9}, t.Select("MSVT='C1'", "RowIndex").Select(Function(r) CInt(r("RowIndex"))).ToArray())
        Dim XiMang() As DataRow = t.Select("MSVT='X1'", "RowIndex")
        Assert.Equal(New Integer() {10}, XiMang.Select(Function(r) CInt(r("RowIndex"))).ToArray())
        Assert.Equal("7", CStr(XiMang(0)("CuLy")))
    End Sub

    ' Quảng Ninh: the goods groups of its rate table are offered on a material's group cell; choosing one gives the
    ' material the group's unit and the factor to it, and the material's legs are priced: factor x distance x rate,
    ' plus its other costs.
    <Fact>
    Public Sub QuangNinh_GroupFromRateTableAndLegsPriced()
        Dim s As New cCuocOto_QuangNinh
        s.DataClear()
        Dim t As DataTable = s.Data
        Dim VT(20) As String
        VT(1) = "1" : VT(2) = "X1" : VT(3) = "Xi măng" : VT(4) = "tấn" : VT(19) = "1000"
        t.Rows.Add(s.NewRowArr(VT, "VT", "", 6, 0))
        t.Rows.Add(s.NewRowArr(New String() {"", "", "", "", "", "", "", "", "Mỏ A", "Ô tô", "10", "2000"}, "", "", 7, 0))
        t.Rows.Add(s.NewRowArr(New String() {"", "", "", "", "", "", "", "", "", "Ô tô", "5", "3000"}, "", "", 8, 0))
        s.Data = t
        Dim b As New cNoiSuyCuoc89
        b.BacHangAdd("Hàng bậc 1", 1, "", "", "")
        s.BangCuoc = b
        s.InitNhomHang()
        s.cb_Focus = New Windows.Forms.ComboBox
        Try
            s.RangeSelected = New MiraLio.WelroVan.Range(6, s.ColIndex_NhomHang, 1, 1)
            s.InitShowComboBox()
            Assert.Equal(New Object() {"Hàng bậc 1"}, s.cb_Focus.Items.Cast(Of Object).ToArray())
            s.cb_Focus.SelectedIndex = 0
            Assert.Equal("tấn", CStr(t.Rows(0)("DVTinhNhomHang")))
            Assert.Equal(1.0, Value(t.Rows(0)("HSQuyDoiDonVi")), 6)
            Assert.Equal(35000.0, Value(t.Rows(0)("ThanhTien")), 6)
            Assert.Equal(36000.0, Value(t.Rows(0)("TongCuoc")), 6)
        Finally
            s.cb_Focus.Dispose()
        End Try
    End Sub

    ''' <summary>A data file the program ships (005's Data, which the build puts beside the tests' folder).</summary>
    Friend Shared Function Shipped(ByVal Name As String) As String
        Return IO.Path.Combine(IO.Path.GetDirectoryName(GetType(CuocOtoSheetTests).Assembly.Location), "..", "Data", Name)
    End Function
    ''' <summary>The item chosen in the project tree, its materials page and there the tab Tab.</summary>
    Friend Shared Sub ShowTab(ByVal f As RenreDex.Form1, ByVal Node As String, ByVal Tab As String)
        f.ULeftPanel1.SelectNode(Node)
        f.UMainContents1.UHMEditor1.TabControl_Content.SelectedIndex = 1
        f.UMainContents1.UHMEditor1.UVatLieu1.SelectedTabChanged(Tab)
    End Sub

    ''' <summary>
    ''' Runs Act on the main window as the program starts it (Form1 shown, its start-up done), then on a new project of
    ''' one item for each list of materials (each item one work using them), with the edition's item and work limits
    ''' of an edition that has them (the free edition's are 0, which locks the items) and the shipped files the freight
    ''' tabs and the export read in the program's data folder, for this run only. The errors the handlers catch are shown as where
    ''' ShowMSG.txt is; the text of the boxes comes back. The window goes afterwards, as when the program closes.
    ''' </summary>
    Friend Shared Function OnMainWindow(ByVal Act As Action(Of RenreDex.Form1), ByVal ParamArray Items()() As ElriNia.cHP) As String
        Dim Placed As New List(Of String)
        For Each f() As String In {New String() {"MauTHKPHM", "Mac dinh.kphm"}, New String() {"CuocVC", "Mau_CuocOto.CVC"}, New String() {"CuocVCSong", "Mau_CuocSong.cse"}, _
                                   New String() {IO.Path.Combine("CuocVCThuCong", "Mau_Chung"), "Mau_CuocTC.txt"}, _
                                   New String() {"", "MauCuocTC588.xls"}, New String() {"", "MauCuocTCTT10.xls"}, _
                                   New String() {"", "Export.xls"}, New String() {"", "TongHopVT.xls"}}
            Dim t As String = ZentaLio.PathData & If(f(0) = "", "", f(0) & "\") & f(1)
            If IO.File.Exists(t) Then Continue For
            IO.Directory.CreateDirectory(ZentaLio.PathData & f(0))
            IO.File.Copy(Shipped(IO.Path.Combine(f(0), f(1))), t)
            Placed.Add(t)
        Next
        Dim OldSoHM As Integer = FenveVia.mThongTinPB.SoHM, OldSoCVMax As Integer = FenveVia.mThongTinPB.SoCVMax
        Dim OldEditor As Object = AppMain.MyHMEditor, OldHMIndex As Integer = AppMain.HMIndex
        FenveVia.mThongTinPB.SoHM = Items.Length : FenveVia.mThongTinPB.SoCVMax = 200
        AppMain.StartUpOK = False
        Dim Main As RenreDex.Form1 = RenreDex.My.MyProject.Forms.Form1
        Try
            Return BoxesShownBy(Sub()
                                    Main.Show()
                                    Dim t As Date = Now.AddSeconds(30)
                                    Do Until AppMain.StartUpOK OrElse Now > t
                                        Windows.Forms.Application.DoEvents()
                                    Loop
                                    AppMain.DA = New cDuAn
                                    For i As Integer = 0 To Items.Length - 1
                                        If i > 0 Then AppMain.DA.CongTrinh.HangMucs.Add(New cHangMuc(""))
                                        Dim hm As cHangMuc = AppMain.DA.CongTrinh.HangMucs(i)
                                        hm.TenHM = "Hạng mục " & (i + 1)
                                        hm.TLData = New RenreDex.Zendaria.WelroVan.cTLData(10)
                                        Dim hpcv As New cHPCV("")
                                        hpcv.VatLieuCs = Items(i)
                                        hm.TLData(5)("MSCV") = "AF.11111" : hm.TLData(5)("KL") = "10" : hm.TLData(5)("VTs") = hpcv.ToStrX
                                    Next
                                    Main.ULeftPanel1.RefreshInfo()
                                    Main.ULeftPanel1.SelectNode("n_hm0")
                                    Act(Main)
                                End Sub, True)
        Finally
            AppMain.DA.Changed = False
            RenreDex.My.MyProject.Forms.Form1 = Nothing
            AppMain.StartUpOK = False
            AppMain.MyHMEditor = OldEditor : AppMain.HMIndex = OldHMIndex
            FenveVia.mThongTinPB.SoHM = OldSoHM : FenveVia.mThongTinPB.SoCVMax = OldSoCVMax
            Placed.ForEach(Sub(f) IO.File.Delete(f))
        End Try
    End Function

    ''' <summary>Text typed into a cell of a road freight sheet as a user does (F2, the text, Enter).</summary>
    Private Shared Sub Type(ByVal s As cCuocOtoSheet, ByVal RowIndex As Integer, ByVal ColumnIndex As Integer, ByVal Text As String)
        s.RangeSelected = New MiraLio.WelroVan.Range(RowIndex, ColumnIndex, 1, 1)
        s.BeginEdit()
        s.txt_Focus.Text = Text
        s.EndEdit()
    End Sub

    ' Road freight (QĐ 89, the shipped sample table: 3,000 a tonne-km at 5 km, 2,000 at 10 km, class 1 road) typed on the
    ' main window's road tab: item 1's cement (t, goods of class 3: x 1.3) 5 km and its steel (kg) 10 km. Item 2, chosen
    ' in the tree, shows its own materials with no freight, and takes item 1's route of the cement they share from the
    ' sheet's menu ("copy the freight from item ..."); saved and opened again, each item shows its own freight.
    <Fact>
    Public Sub RoadFreightTypedOnAnItemIsKeptWithItThroughSaveAndOpenAndCopiedToAnotherItem()
        Dim XiMang As New ElriNia.cHP("", "X1", "", "Xi măng PC30", "tấn", 0.3, 1000, 1000, 1000, "VL", "", "", "")
        Dim Thep As New ElriNia.cHP("", "T1", "", "Thép tròn", "kg", 10, 10, 10, 10, "VL", "", "", "")
        Dim Da As New ElriNia.cHP("", "D1", "", "Đá dăm", "tấn", 1, 10, 10, 10, "VL", "", "", "")
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "freight_" & Now.Ticks & ".eta")
        Dim shown As String = OnMainWindow(
            Sub(f)
                Dim ed As RenreDex.uHMEditor = f.UMainContents1.UHMEditor1
                ' The item's road tab; the freight of a material (its total) and the materials listed.
                Dim Show = Sub(Node As String)
                               f.ULeftPanel1.SelectNode(Node)
                               ed.TabControl_Content.SelectedIndex = 1
                               ed.UVatLieu1.SelectedTabChanged("CuocOto")
                           End Sub
                Dim Road = Function() DirectCast(ed.UVatLieu1.es_CuocOto.Sheet, cCuocOto_89)
                Dim Freight = Function(MSVT As String) Value(ed.UVatLieu1.es_CuocOto.Data.Select("Nhom='VT' AND MSVT='" & MSVT & "'")(0)("TongCuoc"))
                Dim Listed = Function() ed.UVatLieu1.es_CuocOto.Data.Select("Nhom='VT'", "RowIndex").Select(Function(r) CStr(r("MSVT"))).ToArray
                Show("n_hm0")
                Road.Invoke.cb_DSBangCuoc.SelectedItem = "Mau_CuocOto"
                Type(Road.Invoke, 8, Road.Invoke.ColIndex_CuLy, "10")
                Type(Road.Invoke, 9, Road.Invoke.ColIndex_CuLy, "5")
                Assert.Equal(20.0, Freight("T1"), 6)
                Assert.Equal(19500.0, Freight("X1"), 6)

                Show("n_hm1")
                Assert.Equal({"D1", "X1"}, Listed())
                Assert.Equal(0.0, Freight("X1"), 6)
                Dim s As cCuocOto_89 = Road.Invoke
                s.cb_DSBangCuoc.SelectedItem = "Mau_CuocOto"
                ' The sheet's right-click menu, drawn with its ticked item, then its list of the other items.
                s.CMS_Main.Show(s.Pic_Main, New Drawing.Point(40, 200))
                s.mnu_CopyCuoctuHM.ShowDropDown()
                Windows.Forms.Application.DoEvents()
                Assert.Equal("Hạng mục 1", s.mnu_CopyCuoctuHM.DropDownItems(0).Text)
                s.mnu_CopyCuoctuHM.DropDownItems(0).PerformClick()
                s.CMS_Main.Close()
                Assert.Equal(19500.0, Freight("X1"), 6)
                Assert.Equal(0.0, Freight("D1"), 6)

                AppMain.DA.FullName = file
                f.mnu_Save.PerformClick()
                Assert.True(RenreDex.Zendaria.ImportData.ImportData.Import(file, RenreDex.Zendaria.ImportData.ImportData.FileFilterEnum.DuToan_All))
                Show("n_hm0")
                Assert.Equal({"T1", "X1"}, Listed())
                Assert.Equal(20.0, Freight("T1"), 6)
                Assert.Equal(19500.0, Freight("X1"), 6)
                Show("n_hm1")
                Assert.Equal({"D1", "X1"}, Listed())
                Assert.Equal(19500.0, Freight("X1"), 6)
            End Sub, {XiMang, Thep}, {XiMang, Da})
        IO.File.Delete(file)
        Assert.Equal("", shown)
    End Sub

    ' The cement's road freight (19,500 a tonne: 5 km on the shipped table, goods of class 3) worked out on the item's road
    ' tab shows on its material price sheet as its road freight, taken from the road sheet's total, and raises its site
    ' price (1,000 + 19,500, "Cộng cước VC" chosen on the sheet), which the materials summary takes; the steel carried
    ' nowhere keeps its price.
    <Fact>
    Public Sub RoadFreightWorkedOutRaisesTheSitePriceOnTheItemsMaterialPriceSheet()
        Dim XiMang As New ElriNia.cHP("", "X1", "", "Xi măng PC30", "tấn", 0.3, 1000, 1000, 1000, "VL", "", "", "")
        Dim Thep As New ElriNia.cHP("", "T1", "", "Thép tròn", "kg", 10, 10, 10, 10, "VL", "", "", "")
        Dim shown As String = OnMainWindow(
            Sub(f)
                Dim vl As RenreDex.uVatLieuQT = f.UMainContents1.UHMEditor1.UVatLieu1
                f.UMainContents1.UHMEditor1.TabControl_Content.SelectedIndex = 1
                vl.SelectedTabChanged("CuocOto")
                Dim s As cCuocOto_89 = DirectCast(vl.es_CuocOto.Sheet, cCuocOto_89)
                s.cb_DSBangCuoc.SelectedItem = "Mau_CuocOto"
                Type(s, 9, s.ColIndex_CuLy, "5")
                vl.SelectedTabChanged("GiaVL") : vl.GridGiaVL1.opt_CuocVC.PerformClick()
                Dim Row = Function(MSVT As String) vl.GridGiaVL1.Data.Select("MSVT='" & MSVT & "'")(0)
                Assert.Equal(mEnums.CachTinhGiaVLEnum.CongCuocVC, AppMain.CurentHM.VL_CachTinhGiaVL)
                Assert.Equal(19500.0, Value(Row("X1")("CuocOto")), 6)
                Assert.EndsWith("'Cước ô tô'!Y10", CStr(Row("X1")("CuocOto")))
                Assert.Equal(20500.0, Value(Row("X1")("GiaHT")), 6)
                Assert.Equal(10.0, Value(Row("T1")("GiaHT")), 6)
                vl.SelectedTabChanged("THVL")
                Assert.Equal(20500.0, Value(vl.GridTHVL1.Data.Select("MSVT='X1'")(0)("GiaHT")), 6)
            End Sub, {XiMang, Thep})
        Assert.Equal("", shown)
    End Sub

    ' A work whose materials list the cement under one code with two names, the first of them twice (PC30, PC40, PC30):
    ' the item's road tab lists each name once, PC30 and PC40, numbered 1 and 2.
    <Fact>
    Public Sub ACodeUnderTwoNamesIsListedOnceForEachNameOnTheRoadTab()
        Dim PC30 As New ElriNia.cHP("", "X1", "", "Xi măng PC30", "tấn", 0.3, 1000, 1000, 1000, "VL", "", "", "")
        Dim PC40 As New ElriNia.cHP("", "X1", "", "Xi măng PC40", "tấn", 0.2, 1200, 1200, 1200, "VL", "", "", "")
        Dim PC30b As New ElriNia.cHP("", "X1", "", "Xi măng PC30", "tấn", 0.1, 1000, 1000, 1000, "VL", "", "", "")
        Dim shown As String = OnMainWindow(
            Sub(f)
                ShowTab(f, "n_hm0", "CuocOto")
                Dim Listed = f.UMainContents1.UHMEditor1.UVatLieu1.es_CuocOto.Data.Select("Nhom='VT'", "RowIndex")
                Assert.Equal({"Xi măng PC30", "Xi măng PC40"}, Listed.Select(Function(r) CStr(r("TenVT"))).ToArray)
                Assert.Equal({"1", "2"}, Listed.Select(Function(r) CStr(r("STT"))).ToArray)
            End Sub, {PC30, PC40, PC30b})
        Assert.Equal("", shown)
    End Sub

    ' The material price sheet's method decides whose freight its site price adds: the cement's road freight worked out on
    ' the item's road tab (19,500) is not taken under "Nhập tay" (a new item's), whose site price adds the freight typed on
    ' the cement's own row (1,000 + 500); "Cộng cước VC" adds the road sheet's (1,000 + 19,500).
    <Fact>
    Public Sub TheSitePriceAddsTheFreightSheetsUnderCongCuocVCAndTheRowsOwnUnderNhapTay()
        Dim shown As String = OnMainWindow(
            Sub(f)
                Dim vl As RenreDex.uVatLieuQT = f.UMainContents1.UHMEditor1.UVatLieu1
                ShowTab(f, "n_hm0", "CuocOto")
                Dim s As cCuocOto_89 = DirectCast(vl.es_CuocOto.Sheet, cCuocOto_89)
                s.cb_DSBangCuoc.SelectedItem = "Mau_CuocOto"
                Type(s, CInt(vl.es_CuocOto.Data.Select("Nhom='VT' AND MSVT='X1'")(0)("RowIndex")), s.ColIndex_CuLy, "5")
                vl.SelectedTabChanged("GiaVL")
                Dim g As RenreDex.GridGiaVLQT = vl.GridGiaVL1
                Dim X1 = Function() g.Data.Select("MSVT='X1'")(0)
                Assert.Equal(1000.0, Value(X1()("GiaHT")), 6)
                g.GotoCell(CInt(X1()("RowIndex")), g.ColIndex_CuocOto)
                g.BeginEdit(False) : g.txt_Focus.Text = "500" : g.EndEdit()
                Assert.Equal(1500.0, Value(X1()("GiaHT")), 6)
                g.opt_CuocVC.PerformClick()
                Assert.Equal(19500.0, Value(X1()("CuocOto")), 6)
                Assert.Equal(20500.0, Value(X1()("GiaHT")), 6)
            End Sub, {New ElriNia.cHP("", "X1", "", "Xi măng PC30", "tấn", 0.3, 1000, 1000, 1000, "VL", "", "", "")})
        Assert.Equal("", shown)
    End Sub

    ' A coefficient typed under "Nhân hệ số" (1.1 on the cement's Giá TB 1,000: 1,100) is no part of the site price under
    ' "Nhập tay", which is its formula =J+U, Giá TB + the row's freight (1,000 + 500): on the sheet as in the export's
    ' "Giá VL". The site price cell does not open for typing there.
    <Fact>
    Public Sub UnderNhapTayTheSitePriceIsGiaTBPlusFreightOnTheSheetAndInTheExportWhateverTheCoefficient()
        Dim xls As String = IO.Path.Combine(IO.Path.GetTempPath(), "nhaptay_hs_" & Now.Ticks & ".xls")
        Dim shown As String = OnMainWindow(
            Sub(f)
                Dim g As RenreDex.GridGiaVLQT = f.UMainContents1.UHMEditor1.UVatLieu1.GridGiaVL1
                Dim X1 = Function() g.Data.Select("MSVT='X1'")(0)
                Dim Enter = Sub(Col As Integer, Text As String)
                                g.GotoCell(CInt(X1()("RowIndex")), Col)
                                g.BeginEdit(False) : g.txt_Focus.Text = Text : g.EndEdit()
                            End Sub
                ShowTab(f, "n_hm0", "GiaVL")
                g.opt_NhanHeSo.PerformClick()
                Enter(g.ColIndex_HSGiaTB, "1.1")
                Assert.Equal(1100.0, Value(X1()("GiaHT")), 6)
                g.opt_NhapTay.PerformClick()
                Assert.Equal(1000.0, Value(X1()("GiaHT")), 6)
                Enter(g.ColIndex_CuocOto, "500")
                Assert.Equal(1500.0, Value(X1()("GiaHT")), 6)
                g.GotoCell(CInt(X1()("RowIndex")), g.ColIndex_GiaHT)
                Assert.False(g.BeginEdit(True))
                Assert.DoesNotContain("Lỗi", ExportBoxes(f, xls))
                Dim ws As SpreadsheetGear.IWorksheet = SpreadsheetGear.Factory.GetWorkbook(xls).Worksheets("Giá VL")
                Assert.Equal("X1", CStr(ws.Cells("C5").Value))
                Assert.Equal(1500.0, Converts.ToDbl(ws.Cells("V5").Value, 0), 6)
            End Sub, {New ElriNia.cHP("", "X1", "", "Xi măng PC30", "tấn", 0.3, 1000, 1000, 1000, "VL", "", "", "")})
        IO.File.Delete(xls)
        Assert.DoesNotContain("Lỗi", shown)
    End Sub

    ' Freight typed on a row under "Nhập tay" stays with the item's material: the cement's road freight typed (500, site
    ' price 1,000 + 500) is there again when the sheet fills again after item 2 is shown, after File > Save and open,
    ' and in the export's "Giá VL".
    <Fact>
    Public Sub AFreightTypedUnderNhapTayStaysWithTheMaterialWhenTheSheetFillsAgainAndAfterSaveAndOpen()
        Dim XiMang As New ElriNia.cHP("", "X1", "", "Xi măng PC30", "tấn", 0.3, 1000, 1000, 1000, "VL", "", "", "")
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "nhaptay_" & Now.Ticks & ".eta")
        Dim xls As String = IO.Path.ChangeExtension(file, ".xls")
        Dim shown As String = OnMainWindow(
            Sub(f)
                Dim g As RenreDex.GridGiaVLQT = f.UMainContents1.UHMEditor1.UVatLieu1.GridGiaVL1
                Dim X1 = Function() g.Data.Select("MSVT='X1'")(0)
                ShowTab(f, "n_hm0", "GiaVL")
                g.GotoCell(CInt(X1()("RowIndex")), g.ColIndex_CuocOto)
                g.BeginEdit(False) : g.txt_Focus.Text = "500" : g.EndEdit()
                For Each Again As Integer In {1, 2}
                    If Again = 1 Then ShowTab(f, "n_hm1", "GiaVL")
                    If Again = 2 Then
                        AppMain.DA.FullName = file
                        f.mnu_Save.PerformClick()
                        Assert.True(RenreDex.Zendaria.ImportData.ImportData.Import(file, RenreDex.Zendaria.ImportData.ImportData.FileFilterEnum.DuToan_All))
                    End If
                    ShowTab(f, "n_hm0", "GiaVL")
                    Assert.Equal(500.0, Value(X1()("CuocOto")), 6)
                    Assert.Equal(1500.0, Value(X1()("GiaHT")), 6)
                Next
                Assert.DoesNotContain("Lỗi", ExportBoxes(f, xls))
                Dim ws As SpreadsheetGear.IWorksheet = SpreadsheetGear.Factory.GetWorkbook(xls).Worksheets("Giá VL")
                Assert.Equal("X1", CStr(ws.Cells("C5").Value))
                Assert.Equal(500.0, Converts.ToDbl(ws.Cells("M5").Value, 0), 6)
                Assert.Equal(1500.0, Converts.ToDbl(ws.Cells("V5").Value, 0), 6)
            End Sub, {XiMang}, {New ElriNia.cHP("", "Y1", "", "Đá dăm", "tấn", 1, 10, 10, 10, "VL", "", "", "")})
        IO.File.Delete(file) : IO.File.Delete(xls)
        Assert.DoesNotContain("Lỗi", shown)
    End Sub

    ' Road freight by Quảng Ninh: the item's road method switched from Quảng Bình (whose sheet hands on each material's
    ' price at the site) to Quảng Ninh, and the sand's first leg typed there, 10 km at 2 a km (unit factor 1): its total,
    ' 20, is the sand's road freight on the material price sheet ("Cộng cước VC"), taken from the sheet's total column U
    ' (site price 100 + 20); the cement carried nowhere keeps its price of 1,000 (Quảng Bình's site price is no freight of Quảng Ninh's).
    ' The item keeps Quảng Ninh and its lines: after item 2 is shown, and after File > Save and open, its road tab is
    ' Quảng Ninh's with the sand's 20 and its price sheet takes it again.
    <Fact>
    Public Sub QuangNinhRoadFreightChosenAfterQuangBinhReachesThePriceSheet()
        Dim Cat As New ElriNia.cHP("", "V0001", "", "Cát vàng", "m3", 0.5, 100, 100, 100, "VL", "", "", "")
        Dim XiMang As New ElriNia.cHP("", "V0002", "", "Xi măng", "kg", 0.5, 1000, 1000, 1000, "VL", "", "", "")
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "quangninh_" & Now.Ticks & ".eta")
        Dim shown As String = OnMainWindow(
            Sub(f)
                Dim vl As RenreDex.uVatLieuQT = f.UMainContents1.UHMEditor1.UVatLieu1
                f.UMainContents1.UHMEditor1.TabControl_Content.SelectedIndex = 1
                vl.SelectedTabChanged("CuocOto")
                For Each Method As String In {"Quảng Bình", "Quảng Ninh"}
                    DirectCast(vl.es_CuocOto.Controls.Find("cb_CachTinhCuocOto", True)(0), Windows.Forms.ComboBox).SelectedItem = Method
                Next
                Dim s As cCuocOto_QuangNinh = DirectCast(vl.es_CuocOto.Sheet, cCuocOto_QuangNinh)
                Type(s, 7, s.ColIndex_CuLy, "10")
                Type(s, 7, s.ColIndex_GiaCuoc, "2")
                Assert.Equal(20.0, Value(vl.es_CuocOto.Data.Select("RowIndex=6")(0)("TongCuoc")), 6)
                vl.SelectedTabChanged("GiaVL") : vl.GridGiaVL1.opt_CuocVC.PerformClick()
                Dim Row = Function(MSVT As String) vl.GridGiaVL1.Data.Select("MSVT='" & MSVT & "'")(0)
                Assert.Equal("20" & ConstDefinition.sp_iCell & "='Cước ô tô'!U7", CStr(Row("V0001")("CuocOto")))
                Assert.Equal(120.0, Value(Row("V0001")("GiaHT")), 6)
                Assert.Equal(1000.0, Value(Row("V0002")("GiaHT")), 6)
                For Each Again As Integer In {1, 2}
                    If Again = 1 Then ShowTab(f, "n_hm1", "CuocOto")
                    If Again = 2 Then
                        AppMain.DA.FullName = file
                        f.mnu_Save.PerformClick()
                        Assert.True(RenreDex.Zendaria.ImportData.ImportData.Import(file, RenreDex.Zendaria.ImportData.ImportData.FileFilterEnum.DuToan_All))
                    End If
                    ShowTab(f, "n_hm0", "CuocOto")
                    Assert.IsType(Of cCuocOto_QuangNinh)(vl.es_CuocOto.Sheet)
                    Assert.Equal(20.0, Value(vl.es_CuocOto.Data.Select("RowIndex=6")(0)("TongCuoc")), 6)
                    vl.SelectedTabChanged("GiaVL")
                    Assert.Equal(120.0, Value(Row("V0001")("GiaHT")), 6)
                Next
            End Sub, {Cat, XiMang}, {Cat})
        IO.File.Delete(file)
        Assert.Equal("", shown)
    End Sub

    ' Under "Cộng cước VC" the cement's freight is its road, river and manual freight: the river freight the river sheet
    ' hands on (300) is in the value and in the formula of its freight total (=M+N+P), and the site price adds it.
    <Fact>
    Public Sub UnderCongCuocVCTheFreightTotalFormulaTakesTheRiverFreight()
        Dim shown As String = OnMainWindow(
            Sub(f)
                Dim vl As RenreDex.uVatLieuQT = f.UMainContents1.UHMEditor1.UVatLieu1
                ShowTab(f, "n_hm0", "GiaVL")
                Dim g As RenreDex.GridGiaVLQT = vl.GridGiaVL1
                g.opt_CuocVC.PerformClick()
                Dim sp As String = ConstDefinition.sp_iDataRow
                vl.CuocSongValues = New Hashtable From {{"X1" & sp & "Xi măng PC30" & sp & "tấn", "300" & sp & "6"}}
                vl.CotTongCuocSong = "K"
                g.FillData()
                Dim X1 As DataRow = g.Data.Select("MSVT='X1'")(0)
                Dim r As Integer = CInt(X1("RowIndex")) + 1
                Assert.Equal(300.0, Value(X1(g.ColIndex_TongCuocVC)), 6)
                Assert.Equal("=M" & r & "+N" & r & "+P" & r, New MiraLio.WelroVan.Range(0, 0, CStr(X1(g.ColIndex_TongCuocVC))).Formula)
                Assert.Equal(1300.0, Value(X1("GiaHT")), 6)
            End Sub, {New ElriNia.cHP("", "X1", "", "Xi măng PC30", "tấn", 0.3, 1000, 1000, 1000, "VL", "", "", "")})
        Assert.Equal("", shown)
    End Sub
End Class
