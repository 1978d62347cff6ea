Imports Xunit
Imports BrameNix
Imports RenreDex.CuocTC
Imports RenreDex.Zendaria.EtaData

' The transport rules, each through its own calculation on a material line made here.
Public Class CuocTCRuleTests

    ' data\cuoctc-bang.txt, a rate table of the manual-transport sheets (cBieuCuocTC): sand (m3) and cement (t);
    ' carrying on foot (1) or by barrow (0.8); flat (1) or slope (1.5); sand's prices at 10 m and 30 m.
    Private Shared Function BangTC(Of T As cBieuCuocTCBase)(ByVal b As T) As T
        b.Load(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(CuocTCRuleTests).Assembly.Location), "data", "cuoctc-bang.txt"))
        Return b
    End Function

    Private Shared Function Dong(ByVal t As DataTable, ByVal RowIndex As Integer, ByVal ParamArray kv() As String) As DataRow
        Dim r As DataRow = t.NewRow()
        r("RowIndex") = RowIndex
        r("Height") = 20
        For k As Integer = 0 To kv.Length - 1 Step 2
            r(kv(k)) = kv(k + 1)
        Next
        t.Rows.Add(r)
        Return r
    End Function

    Private Shared Function Infos(ByVal ParamArray kv() As String) As MiraLio.EtaData.StringHash
        Dim h As New MiraLio.EtaData.StringHash("")
        For k As Integer = 0 To kv.Length - 1 Step 2
            h.Item(kv(k), "", True) = kv(k + 1)
        Next
        Return h
    End Function

    Private Shared Function CalcAll(ByVal Sheet As Object) As Boolean
        Return CBool(Sheet.GetType().GetMethod("CalcAll", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Sheet, Nothing))
    End Function

    Private Shared Function So(ByVal Cell As Object) As Double
        Return Converts.ToDbl(Split(Converts.ToStr(Cell, ""), ConstDefinition.sp_iCell)(0), 0)
    End Function

    ' 442: 2 m3 of sand goes 2 km on a class 1 road, then 1 km on a class 2 road; each leg takes the rate of the
    ' whole route (3 km, between the 2 and 4 km rows) of its road class. Loading 0.01 workday at 100,000 and 500
    ' of other costs; the total of the material sums its legs, loading and other costs.
    <Fact>
    Public Sub CuocTC442_LegsPricedByRouteDistanceAndSummedOnTheMaterial()
        Dim s As New cCuocTC442
        Dim t As DataTable = Nothing
        s.DataClear(t)
        Dim vt As DataRow = Dong(t, 0, "STT", "1", "MSVT", "C1", "TenVT", "Cát vàng", "DVTinh", "m3", "KLDonVi", "2", "BacHang", "Bậc 1", _
            "HSBacHang", "1", "HSPhuongTien", "1", "LoaiDuong", "Loại 1", "CuLy", "2", "DMNCBocDo", "0.01", "ChiPhiKhac", "500", "Nhom", "VT")
        Dim leg As DataRow = Dong(t, 1, "HSPhuongTien", "1", "LoaiDuong", "Loại 2", "CuLy", "1", "Nhom", "")
        s.Data = t
        s.Infos = Infos("LuongNCBocXep", "100000")
        Dim b As New cNoiSuyCuoc89
        b.RowAdd("", 1, 10000, 12000, 0, 0, 0, 0, "", 0)
        b.RowAdd("", 2, 6000, 7000, 0, 0, 0, 0, "", 1)
        b.RowAdd("", 4, 4000, 5000, 0, 0, 0, 0, "", 2)
        s.BangCuoc = b
        Dim HMIndex As Integer = AppMain.HMIndex
        Try
            ' No item on screen: the sheet's figures alone (the item's transport data is left alone).
            AppMain.HMIndex = -1
            CalcAll(s)
        Finally
            AppMain.HMIndex = HMIndex
        End Try
        Assert.Equal(3.0, So(vt("TongCuLy")))
        Assert.Equal(20000.0, So(vt("CuocSauThue")), 6)
        Assert.Equal(2000.0, So(vt("ThanhTienBocDo")), 6)
        Assert.Equal(12000.0, So(leg("CuocSauThue")), 6)
        Assert.Equal(34500.0, So(vt("TongCuoc")), 6)
        ' The sheet's formula of that total sums the same columns (Q, T and X, other costs).
        Assert.EndsWith("=SUM(Q1:Q2)+SUM(T1:T2)+SUM(X1:X2)", CStr(vt("TongCuoc")))
    End Sub

    ' 442, route copied from the sand (2 rows) onto the cement (3 rows) with both selected from the sand's row: the
    ' cement's surplus row goes, the sand keeps its leg, and the cement takes the sand's route.
    <Fact>
    Public Sub CuocTC442_RouteCopiedOntoALongerMaterialDropsItsOwnSurplusRow()
        Dim s As New cCuocTC442
        Dim t As DataTable = Nothing
        s.DataClear(t)
        Dong(t, 0, "STT", "1", "MSVT", "C1", "TenVT", "Cát vàng", "DVTinh", "m3", "LoaiDuong", "Loại 1", "CuLy", "2", "Nhom", "VT")
        Dong(t, 1, "MSVT", "C1", "TenVT", "Cát vàng", "DVTinh", "m3", "LoaiDuong", "Loại 2", "CuLy", "1", "Nhom", "")
        Dong(t, 2, "STT", "2", "MSVT", "X1", "TenVT", "Xi măng", "DVTinh", "tấn", "LoaiDuong", "Loại 1", "CuLy", "5", "Nhom", "VT")
        Dong(t, 3, "MSVT", "X1", "TenVT", "Xi măng", "DVTinh", "tấn", "LoaiDuong", "Loại 3", "CuLy", "3", "Nhom", "")
        Dong(t, 4, "MSVT", "X1", "TenVT", "Xi măng", "DVTinh", "tấn", "LoaiDuong", "Loại 3", "CuLy", "4", "Nhom", "")
        s.Data = t
        s.RangeSelected = New MiraLio.WelroVan.Range(0, s.ColIndex_CuLy, 5, 1)
        Dim Rows = Function(MSVT As String) s.Data.Select("MSVT='" & MSVT & "'", "RowIndex")
        GetType(cCuocTC442).GetMethod("GanCungDuong", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(s, New Object() {Rows("C1"), Rows("X1")})
        Assert.Equal({"2", "1"}, Rows("C1").Select(Function(r) CStr(r("CuLy"))).ToArray)
        Assert.Equal({"2", "1"}, Rows("X1").Select(Function(r) CStr(r("CuLy"))).ToArray)
        Assert.Equal({"Loại 1", "Loại 2"}, Rows("X1").Select(Function(r) CStr(r("LoaiDuong"))).ToArray)
    End Sub

    ' 442 with no rate tables in its list and none kept by the item: choosing the table selects nothing.
    <Fact>
    Public Sub CuocTC442_NoRateTableToChoose()
        Dim DA As cDuAn = AppMain.DA, HMIndex As Integer = AppMain.HMIndex
        Try
            AppMain.DA = New cDuAn : AppMain.HMIndex = 0
            Dim s As New cCuocTC442
            Dim cb As New Windows.Forms.ComboBox
            GetType(cCuocTC442).GetProperty("cb_DSBangCuoc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(s, cb)
            s.InitTenBangCuoc()
            Assert.Equal(-1, cb.SelectedIndex)
        Finally
            AppMain.DA = DA : AppMain.HMIndex = HMIndex
        End Try
    End Sub

    ' 1778: sand by barrow (0.8) 25 m on a slope (1.5): 37.5 m, the first 10 m step and 2.75 further steps (the
    ' distance interpolated), loading included; norms times the mode's coefficient, times the wage 200,000.
    <Fact>
    Public Sub CuocTC1778_NormsByGroupModeAndTerrain()
        Dim s As New cCuocTC_1778
        Dim t As DataTable = Nothing
        s.DataClear(t)
        Dim r As DataRow = Dong(t, 0, "MSVT", "C1", "TenVT", "Cát vàng", "DVTinh", "m3", "NhomHang", "Cát", "HSQuyDoiDonVi", "1", _
            "DiaHinh", "Dốc", "HinhThucVC", "Xe cút kít", "CuLy", "25", "Nhom", "VT")
        s.Data = t
        s.Infos = Infos("LuongNCBocXep", "200000")
        GetType(cCuocTC_1778).GetField("_BangCuoc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(s, BangTC(New cBieuCuocTC_1778))
        Assert.True(CalcAll(s))
        Assert.Equal(1.5, So(r("HSDiaHinh")), 9)
        Assert.Equal(0.4, So(r("DMBocXep")), 9)
        Assert.Equal(0.16, So(r("DM10mDau")), 9)
        Assert.Equal(0.78, So(r("TongDM")), 9)
        Assert.Equal(156000.0, So(r("TongCuoc")), 6)
    End Sub

    ' Dien Bien: cement carried on foot 25 m on flat ground, priced per kg (0.001 t); every started step counts
    ' (upper bound): loading 1 + first step 0.4 + 2 x 0.2, at 200,000, plus 10 of other costs.
    <Fact>
    Public Sub CuocTCDienBien_LoadingAndCarryingByStartedSteps()
        Dim s As New cCuocTC_DienBien
        Dim t As DataTable = Nothing
        s.DataClear(t)
        Dim r As DataRow = Dong(t, 0, "MSVT", "X1", "TenVT", "Xi măng", "DVTinh", "kg", "NhomHang", "Xi măng", "HSQuyDoiDV", "0.001", _
            "HinhThucVC", "Gánh bộ", "DiaHinh", "Bằng", "CuLy", "25", "ChiPhiKhac", "10", "Nhom", "VT")
        s.Data = t
        s.Infos = Infos("LuongNCBocXep", "200000", "PPNoiSuy", "Can_Tren")
        s.BangCuoc = BangTC(New cBieuCuocTC_DienBien)
        Assert.True(CalcAll(s))
        Assert.Equal(1.0, So(r("HSHinhThucVC")), 9)
        Assert.Equal(25.0, So(r("CuLyQuyDoi")), 9)
        Assert.Equal(1.0, So(r("DMBocDo")), 9)
        Assert.Equal(0.8, So(r("DMVanChuyen")), 9)
        Assert.Equal(370.0, So(r("TongCuoc")), 6)
    End Sub

    ' Dong Thap: sand by barrow 20 m, the price between the table's 10 m and 30 m prices (interpolated), times the
    ' mode's coefficient and the adjustment factor 1.1.
    <Fact>
    Public Sub CuocTCDongThap_PriceByDistanceFromTheTable()
        Dim s As New cCuocTC_DongThap
        Dim t As DataTable = Nothing
        s.DataClear(t)
        Dim r As DataRow = Dong(t, 0, "MSVT", "C1", "TenVT", "Cát vàng", "DVTinh", "m3", "NhomHang", "Cát", "HSQuyDoiDonVi", "1", _
            "HinhThucVC", "Xe cút kít", "CuLy", "20", "Nhom", "VT")
        s.Data = t
        s.Infos = Infos("HSDieuChinhGiaCuoc", "1.1")
        s.BangCuoc = BangTC(New cBieuCuocTC_DongThap)
        Assert.True(CalcAll(s))
        Assert.Equal(0.8, So(r("HSHinhThucVC")), 9)
        Assert.Equal(1760.0, So(r("GiaCuoc")), 6)
        Assert.Equal(1760.0, So(r("TongCuoc")), 6)
    End Sub

    ' Copying a route onto the materials of a selection (GanCungDuong, for each of them): the selection starts on the
    ' sand (one line, 40 m); the stone below it has three lines and takes the sand's one, so its own two extra lines
    ' go: it keeps its first line, now at 40 m, and the cement under it keeps its line (Dien Bien, Dong Thap, Lao Cai).
    <Fact>
    Public Sub CopyingARouteDropsTheTargetsOwnExtraLines()
        Dim db As New cCuocTC_DienBien, dt As New cCuocTC_DongThap, lc As New cCuocTC_LaoCai
        Dim t1 As DataTable = Nothing, t2 As DataTable = Nothing, t3 As DataTable = Nothing
        db.DataClear(t1) : dt.DataClear(t2) : lc.DataClear(t3)
        For Each t As DataTable In {t1, t2, t3}
            Dong(t, 5, "STT", "1", "MSVT", "C1", "TenVT", "Cát", "DVTinh", "m3", "HinhThucVC", "Xe cút kít", "CuLy", "40", "Nhom", "VT")
            Dong(t, 6, "STT", "2", "MSVT", "D1", "TenVT", "Đá", "DVTinh", "m3", "CuLy", "10", "Nhom", "VT")
            Dong(t, 7, "MSVT", "D1", "TenVT", "Đá", "DVTinh", "m3", "CuLy", "20")
            Dong(t, 8, "MSVT", "D1", "TenVT", "Đá", "DVTinh", "m3", "CuLy", "30")
            Dong(t, 9, "STT", "3", "MSVT", "X1", "TenVT", "Xi măng", "DVTinh", "kg", "CuLy", "50", "Nhom", "VT")
        Next
        db.Data = t1 : dt.Data = t2 : lc.Data = t3
        db.RangeSelected = New MiraLio.WelroVan.Range(5, 1, 5, 1)
        dt.RangeSelected = New MiraLio.WelroVan.Range(5, 1, 5, 1)
        lc.RangeSelected = New MiraLio.WelroVan.Range(5, 1, 5, 1)
        Dim Sheets() As Object = {db, dt, lc}, Tables() As DataTable = {t1, t2, t3}
        For i As Integer = 0 To 2
            Dim t As DataTable = Tables(i)
            Sheets(i).GetType().GetMethod("GanCungDuong", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Sheets(i), New Object() {t.Select("MSVT='C1'"), t.Select("MSVT='D1'", "RowIndex")})
            Dim Da() As DataRow = t.Select("MSVT='D1'", "RowIndex")
            Assert.Equal(1, Da.Length)
            Assert.Equal("2", Converts.ToStr(Da(0)("STT"), ""))
            Assert.Equal("40", Converts.ToStr(Da(0)("CuLy"), ""))
            Assert.Equal("50", Converts.ToStr(t.Select("MSVT='X1'")(0)("CuLy"), ""))
        Next
    End Sub

    ' Lao Cai: cement by barrow 25 m with loading, slope factor 1.2, steps rounded up (the default): (1 + 0.4 +
    ' 2 x 0.2) x 0.8 x 1.2 x 100,000 per tonne; the material weighs 0.5 t a unit, VAT 10%.
    <Fact>
    Public Sub CuocTCLaoCai_RatesByGroupModeSlopeAndWeight()
        Dim s As New cCuocTC_LaoCai
        Dim t As DataTable = Nothing
        s.DataClear(t)
        Dim r As DataRow = Dong(t, 0, "MSVT", "X1", "TenVT", "Xi măng", "DVTinh", "bao", "KLDonVi", "0.5", "NhomHang", "Xi măng", _
            "HinhThucVC", "Xe cút kít", "CuLy", "25", "CuocBocXep", "1", "HSDoDoc", "1.2", "HSKhuVuc", "1", "Nhom", "VT")
        s.Data = t
        s.Infos = Infos("LuongNCBocXep", "100000", "ThueVAT", "0.1")
        s.BangCuoc = BangTC(New cBieuCuocTC_LaoCai)
        Assert.True(CalcAll(s))
        Assert.Equal(0.32, So(r("Cuoc10mDau")), 9)
        Assert.Equal(0.16, So(r("Cuoc10mTiepTheo")), 9)
        Assert.Equal(172800.0, So(r("ThanhTien")), 6)
        Assert.Equal(95040.0, So(r("TongCuoc")), 6)
    End Sub

    ' River (cCuocSong): 1.5 m3 of sand of class 1 by two legs, 25 km on a river of factor 1.2, then 10 km. The
    ' common method prices the whole converted route (40 km) by the table (data\cuocsong.cse, 5,000 at 10 km to
    ' 3,000 at 50 km); the Ca Mau method prices each leg by its own distance, times its factor, and sums them.
    <Fact>
    Public Sub CuocSong_RouteByCommonAndCaMauMethods()
        Dim s As New RenreDex.CuocSong.cCuocSong
        Dim t As DataTable = Nothing
        s.DataClear(t)
        Dim r As DataRow = Dong(t, 0, "MSVT", "C1", "TenVT", "Cát vàng", "DVTinh", "m3", "KLDonVi", "1.5", "BacHang", "Bậc 1", _
            "HSLoaiSong", "1.2", "CuLy", "25", "ChiPhiKhac", "100", "Nhom", "VT")
        Dong(t, 1, "MSVT", "C1", "TenVT", "Cát vàng", "DVTinh", "m3", "HSLoaiSong", "1", "CuLy", "10", "Nhom", "VT")
        s.Data = t
        Dim b As New RenreDex.CuocSong.cBieuCuocSong
        b.Load(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(CuocTCRuleTests).Assembly.Location), "data", "cuocsong.cse"))
        GetType(RenreDex.CuocSong.cCuocSong).GetField("_BangCuoc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(s, b)
        Dim DA As cDuAn = AppMain.DA, HMIndex As Integer = AppMain.HMIndex
        Try
            AppMain.DA = New cDuAn : AppMain.HMIndex = 0
            Assert.True(CalcAll(s))
            Assert.Equal(40.0, So(r("TongCuLy")), 9)
            Assert.Equal(3500.0, So(r("GiaCuoc")), 6)
            Assert.Equal(5350.0, So(r("TongCuoc")), 6)
            AppMain.CurentHM.VL_CachTinhCuocSong = RenreDex.CuocSong.mCuocSong.DSCachTinhCuocSong(1)
            Assert.True(CalcAll(s))
            Assert.Equal(4250 * 1.2 + 5000, So(r("GiaCuoc")), 6)
            Assert.Equal(1.5 * (4250 * 1.2 + 5000) + 100, So(r("TongCuoc")), 6)
        Finally
            AppMain.DA = DA : AppMain.HMIndex = HMIndex
        End Try
    End Sub

    ' River, Ca Mau method: bricks of class 2 (no rates in data\cuocsong.cse), then sand of class 1, 10 km on a river of
    ' factor 1: the sand's group takes its own class, 5,000 at 10 km; its leg's total distance is the converted distance
    ' times the factor of its own sheet row (J2*L2).
    <Fact>
    Public Sub CuocSong_CaMauPricesEachMaterialByItsOwnClass()
        Dim s As New RenreDex.CuocSong.cCuocSong
        Dim t As DataTable = Nothing
        s.DataClear(t)
        Dong(t, 0, "MSVT", "G1", "TenVT", "Gạch chỉ", "DVTinh", "viên", "KLDonVi", "1", "BacHang", "Bậc 2", "HSLoaiSong", "1", "CuLy", "10", "Nhom", "VT")
        Dim r As DataRow = Dong(t, 1, "MSVT", "C1", "TenVT", "Cát vàng", "DVTinh", "m3", "KLDonVi", "1", "BacHang", "Bậc 1", _
            "HSLoaiSong", "1", "CuLy", "10", "Nhom", "VT")
        s.Data = t
        Dim b As New RenreDex.CuocSong.cBieuCuocSong
        b.Load(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(CuocTCRuleTests).Assembly.Location), "data", "cuocsong.cse"))
        GetType(RenreDex.CuocSong.cCuocSong).GetField("_BangCuoc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(s, b)
        Dim DA As cDuAn = AppMain.DA, HMIndex As Integer = AppMain.HMIndex
        Try
            AppMain.DA = New cDuAn : AppMain.HMIndex = 0
            AppMain.CurentHM.VL_CachTinhCuocSong = RenreDex.CuocSong.mCuocSong.DSCachTinhCuocSong(1)
            Assert.True(CalcAll(s))
            Assert.Equal(5000.0, So(r("GiaCuoc")), 6)
            Assert.Equal(5000.0, So(r("TongCuoc")), 6)
            Assert.EndsWith("=J2*L2", CStr(r("TongCuLy")))
        Finally
            AppMain.DA = DA : AppMain.HMIndex = HMIndex
        End Try
    End Sub

    ' Cao Bang norms by name and unit: floor tiles load 0.013 workday a m2, so 1.3 a 100 m2; stone powder not in bags
    ' loses 2 %, other stone powder 0.25 %.
    <Fact>
    Public Sub CuocSong_CaoBangNormsByNameAndUnit()
        Assert.Equal(0.013, RenreDex.CuocSong.mCuocSong.AutoDetect_DMBocXep_CaoBang("Gạch lát 40x40", "m2"), 9)
        Assert.Equal(1.3, RenreDex.CuocSong.mCuocSong.AutoDetect_DMBocXep_CaoBang("Gạch lát 40x40", "100m2"), 9)
        Assert.Equal("2%", RenreDex.CuocSong.mCuocSong.AutoDetect_DMhaoHut_CaoBang("Bột đá không bao", "tấn"))
        Assert.Equal("0.25%", RenreDex.CuocSong.mCuocSong.AutoDetect_DMhaoHut_CaoBang("Bột đá", "tấn"))
    End Sub

    ' The item on screen as the workbook rules read it: a new project whose one item uses MSVT (TenVT, DVTinh) in a work
    ' (its materials list built again from the works).
    Private Shared Sub HangMucVoiVatLieu(ByVal MSVT As String, ByVal TenVT As String, ByVal DVTinh As String)
        AppMain.DA = New cDuAn : AppMain.HMIndex = 0
        Dim hpcv As New cHPCV("")
        hpcv.VatLieuCs = {New ElriNia.cHP("", MSVT, "", TenVT, DVTinh, 1, 100, 100, 100, "VL", "", "", "")}
        AppMain.CurentHM.TLData = New RenreDex.Zendaria.WelroVan.cTLData(1)
        AppMain.CurentHM.TLData(0)("MSCV") = "AF.1" : AppMain.CurentHM.TLData(0)("KL") = "1" : AppMain.CurentHM.TLData(0)("VTs") = hpcv.ToStrX
        AppMain.CurentHM.CTVT = Nothing
    End Sub

    Private Shared Function SheetView() As SpreadsheetGear.Windows.Forms.WorkbookView
        Dim v As New SpreadsheetGear.Windows.Forms.WorkbookView
        v.ActiveWorkbook = SpreadsheetGear.Factory.GetWorkbookSet(AppMain.OpenExcelCultureInfo).Workbooks.Add()
        Return v
    End Function

    ' Sea (cCuocBien_588): the rates per tonne of row 6 (G6..P6: 1,000 to 10,000) times the weight of a unit of the
    ' material (0.001 t a kg); the total of the line sums its ten costs. The weight the user keeps (GetCurData)
    ' comes back on the next fill, also a weight cleared, and so does a rate of row 6 over the template's.
    <Fact>
    Public Sub CuocBien588_CostsPerTonneTimesWeight()
        Dim DA As cDuAn = AppMain.DA, HMIndex As Integer = AppMain.HMIndex
        Dim v As SpreadsheetGear.Windows.Forms.WorkbookView = SheetView()
        Try
            HangMucVoiVatLieu("XM", "Xi măng", "kg")
            Dim ws As SpreadsheetGear.IWorksheet = v.ActiveWorksheet
            For c As Integer = 6 To 15
                ws.Cells(5, c).Value = (c - 5) * 1000.0
            Next
            Dim s As New cCuocBien_588
            s.FillData(v)
            Assert.Equal("XM", Converts.ToStr(ws.Cells(6, s.Col_MSVT).Value, ""))
            Assert.Equal(0.001, Converts.ToDbl(ws.Cells(6, s.Col_TrongLuong).Value, 0), 9)
            Assert.Equal(1.0, Converts.ToDbl(ws.Cells(6, s.Col_PhiInOut1).Value, 0), 9)
            Assert.Equal(55.0, Converts.ToDbl(ws.Cells(6, s.Col_TongCuoc).Value, 0), 9)
            ws.Cells(6, s.Col_NguonMua).Value = "Mỏ A"
            ws.Cells(6, s.Col_TrongLuong).Value = 0.002
            s.GetCurData(v)
            s.FillData(v)
            Assert.Equal("Mỏ A", Converts.ToStr(ws.Cells(6, s.Col_NguonMua).Value, ""))
            Assert.Equal(110.0, Converts.ToDbl(ws.Cells(6, s.Col_TongCuoc).Value, 0), 9)
            ws.Cells(6, s.Col_TrongLuong).Value = Nothing
            s.GetCurData(v)
            s.FillData(v)
            Assert.Equal(0.0, Converts.ToDbl(ws.Cells(6, s.Col_TongCuoc).Value, -1), 9)
            ws.Cells("G6").Value = 2000.0
            s.GetCurData(v)
            ws.Cells("G6").Value = 1000.0
            s.FillData(v)
            Assert.Equal(2000.0, Converts.ToDbl(ws.Cells("G6").Value, 0), 9)
        Finally
            v.Dispose()
            AppMain.DA = DA : AppMain.HMIndex = HMIndex
        End Try
    End Sub

    ' The workbook the manual-transport rules 588, TT10 and TT12 fill, as their template holds it: a first sheet for the
    ' materials (wage in H9) and "CauHinh" with the goods types (B3:G7: name, unit, loading up, down, first 10 m,
    ' next 10 m) and the slope (DoDocs) and terrain (DiaHinhs) factors.
    Private Shared Function MauCuocTC(ByVal v As SpreadsheetGear.Windows.Forms.WorkbookView) As SpreadsheetGear.IWorksheet
        Dim wb As SpreadsheetGear.IWorkbook = v.ActiveWorkbook
        Dim ch As SpreadsheetGear.IWorksheet = wb.Worksheets.Add()
        ch.Name = "CauHinh"
        Dim Loai(,) As Object = {{"Cát", "m3", 2, 1, 0.5, 0.4}, {"Đất", "m3", 1, 1, 1, 1}, {"Sỏi", "m3", 1, 1, 1, 1},
                                 {"Đá", "m3", 1, 1, 1, 1}, {"Xi măng", "tấn", 1.5, 1, 0.6, 0.3}}
        For r As Integer = 0 To 4
            For c As Integer = 0 To 5
                ch.Cells(r + 2, c + 1).Value = Loai(r, c)
            Next
        Next
        ch.Cells("B20").Value = "<=7°" : ch.Cells("C20").Value = 1 : ch.Cells("B21").Value = ">7°" : ch.Cells("C21").Value = 1.2
        ch.Cells("D20").Value = "không" : ch.Cells("E20").Value = 1 : ch.Cells("D21").Value = "lầy" : ch.Cells("E21").Value = 1.5
        wb.Names.Add("DoDocs", "=CauHinh!$B$20:$C$21")
        wb.Names.Add("DiaHinhs", "=CauHinh!$D$20:$E$21")
        wb.Names.Add("DoDoc", "=CauHinh!$B$20:$B$21")
        wb.Names.Add("DiaHinh", "=CauHinh!$D$20:$D$21")
        wb.Names.Add("CuocTC588s", "=CauHinh!$B$3:$B$7")
        wb.Worksheets(0).Select()
        Return wb.Worksheets(0)
    End Function

    ' The user's entry in a cell of the sheet, as the workbook view reports it to the rule.
    Private Shared Sub Nhap(ByVal s As cCuocTC, ByVal v As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal Row As Integer, ByVal Col As Integer, ByVal Value As Object)
        v.ActiveWorksheet.Cells(Row, Col).Value = Value
        s.RangeChanged(v, New SpreadsheetGear.Windows.Forms.RangeChangedEventArgs(v.ActiveWorksheet.Cells(Row, Col)))
    End Sub

    ' TT10: sand carried 30 m on a slope over 7° (1.2), flat terrain (as filled): wage x (loading 2 + 1 + first 10 m 0.5 with the
    ' slope's excess 0.1 + two further 10 m at 0.4 with the same excess) = 4.56 x 100,000 per m3; the line is kept.
    <Fact>
    Public Sub CuocTCTT10_NormsOfTheGoodsTypeTimesSlopeAndTerrain()
        Dim DA As cDuAn = AppMain.DA, HMIndex As Integer = AppMain.HMIndex
        Dim v As SpreadsheetGear.Windows.Forms.WorkbookView = SheetView()
        Try
            HangMucVoiVatLieu("C1", "Cát vàng", "m3")
            Dim ws As SpreadsheetGear.IWorksheet = MauCuocTC(v)
            ws.Cells("H9").Value = 100000.0
            Dim s As New cCuocTC_TT10
            s.InitLoaiHinhVanChuyen(v)
            s.FillData(v)
            Assert.Equal("Cát", Converts.ToStr(ws.Cells(11, s.Col_NhomHang).Value, ""))
            Assert.Equal(0.5, Converts.ToDbl(ws.Cells(11, s.Col_Dm_10m_dau).Value, 0), 9)
            Nhap(s, v, 11, s.Col_DoDoc, ">7°")
            Nhap(s, v, 11, s.Col_CuLy, 30.0)
            Assert.Equal(456000.0, Converts.ToDbl(ws.Cells(11, s.Col_TongCuoc).Value, 0), 6)
            s.GetCurData(v)
            Dim Kept As CuocTC588 = AppMain.CurentHM.VL_CuocTCTT10("C1" & ConstDefinition.sp_iDataRow & "Cát vàng" & ConstDefinition.sp_iDataRow & "m3")
            Assert.Equal(30.0, Kept.CuLy)
            Assert.Equal(">7°", Kept.DoDoc)
        Finally
            v.Dispose()
            AppMain.DA = DA : AppMain.HMIndex = HMIndex
        End Try
    End Sub

    ' TT12: cement in kg (the per-tonne norms over 1,000), its line kept from before (8 m, marsh 1.5, wage 100,000)
    ' filled back with its factors; within the first 10 m: wage x (1.5 + 1 + 0.6 + 0.6 x 0.5) / 1,000. A leg of 4 m typed
    ' in the row below adds to the line's distance. Filled again for an item without materials, the line's norms and
    ' cost go.
    <Fact>
    Public Sub CuocTCTT12_KeptLineFilledBackAndPricedPerKg()
        Dim DA As cDuAn = AppMain.DA, HMIndex As Integer = AppMain.HMIndex
        Dim v As SpreadsheetGear.Windows.Forms.WorkbookView = SheetView()
        Try
            HangMucVoiVatLieu("X1", "Xi măng PC30", "kg")
            Dim Kept As New CuocTC588 With {.NhomHang = "Xi măng", .CuLy = 8, .DoDoc = "<=7°", .DiaHinh = "lầy"}
            AppMain.CurentHM.VL_CuocTCTT10 = New Hashtable From {{"H9LuongNC", 100000.0},
                {"X1" & ConstDefinition.sp_iDataRow & "Xi măng PC30" & ConstDefinition.sp_iDataRow & "kg", Kept}}
            Dim ws As SpreadsheetGear.IWorksheet = MauCuocTC(v)
            Dim s As New cCuocTC_TT12
            s.InitLoaiHinhVanChuyen(v)
            s.FillData(v)
            Assert.Equal(1000.0, Converts.ToDbl(ws.Cells(11, s.Col_HeSoQuyDoiDV).Value, 0), 9)
            Assert.Equal(8.0, Converts.ToDbl(ws.Cells(11, s.Col_CuLy).Value, 0), 9)
            Nhap(s, v, 11, s.Col_CuLy, ws.Cells(11, s.Col_CuLy).Value)
            Assert.Equal(340.0, Converts.ToDbl(ws.Cells(11, s.Col_TongCuoc).Value, 0), 6)
            ws.Cells(11, s.Col_CuLy).Formula = "=8"
            s.CellEndEdit(v, New SpreadsheetGear.Windows.Forms.CellEndEditEventArgs(ws.Cells(12, s.Col_CuLy), "4"))
            ws.Cells(12, s.Col_CuLy).Value = 4.0
            Assert.Equal(12.0, Converts.ToDbl(ws.Cells(11, s.Col_CuLy).Value, 0), 9)
            AppMain.CurentHM.TLData(0)("VTs") = New cHPCV("").ToStrX : AppMain.CurentHM.CTVT = Nothing
            s.FillData(v)
            Assert.Null(ws.Cells(11, s.Col_Dm_10m_dau).Value)
            Assert.Null(ws.Cells(11, s.Col_TongCuoc).Value)
        Finally
            v.Dispose()
            AppMain.DA = DA : AppMain.HMIndex = HMIndex
        End Try
    End Sub

    ' Manual transport by 588 (cCuocTC_588): sand carried 30 m, the item's wage 100,000 kept from before (H9): wage x
    ' (loading 2 + 1 + first 10 m 0.5 + two further 10 m at 0.4), no slope or terrain. A leg of 5 m typed in the row
    ' below adds to the line's distance.
    <Fact>
    Public Sub CuocTC588_NormsOfTheGoodsTypeTimesKeptWage()
        Dim DA As cDuAn = AppMain.DA, HMIndex As Integer = AppMain.HMIndex
        Dim v As SpreadsheetGear.Windows.Forms.WorkbookView = SheetView()
        Try
            HangMucVoiVatLieu("C1", "Cát vàng", "m3")
            AppMain.CurentHM.VL_CuocTC588 = New Hashtable From {{"H9LuongNC", 100000.0}}
            Dim ws As SpreadsheetGear.IWorksheet = MauCuocTC(v)
            Dim s As New cCuocTC_588
            s.InitLoaiHinhVanChuyen(v)
            s.FillData(v)
            Nhap(s, v, 11, s.Col_CuLy, 30.0)
            Assert.Equal(430000.0, Converts.ToDbl(ws.Cells(11, s.Col_TongCuoc).Value, 0), 6)
            s.CellEndEdit(v, New SpreadsheetGear.Windows.Forms.CellEndEditEventArgs(ws.Cells(12, s.Col_CuLy), "5"))
            ws.Cells(12, s.Col_CuLy).Value = 5.0
            Assert.Equal(35.0, Converts.ToDbl(ws.Cells(11, s.Col_CuLy).Value, 0), 9)
            Assert.Equal(1.0, Converts.ToDbl(ws.Cells(11, s.Col_STT).Value, 0), 9)
        Finally
            v.Dispose()
            AppMain.DA = DA : AppMain.HMIndex = HMIndex
        End Try
    End Sub

    ' Manual transport by 588, TT10 and TT12: gravel in tonnes takes its group's norms (per m3 on CauHinh) as they stand,
    ' as sand or stone in any unit, the sheet holding no weight per volume: 10 m at 100,000 x (1 + 1 + 1).
    <Fact>
    Public Sub CuocTC588TT10TT12_GravelInTonnesTakesItsGroupsNorms()
        Dim DA As cDuAn = AppMain.DA, HMIndex As Integer = AppMain.HMIndex
        For Each s As cCuocTC In {New cCuocTC_588, New cCuocTC_TT10, New cCuocTC_TT12}
            Dim v As SpreadsheetGear.Windows.Forms.WorkbookView = SheetView()
            Try
                HangMucVoiVatLieu("S1", "Sỏi 1x2", "tấn")
                Dim ws As SpreadsheetGear.IWorksheet = MauCuocTC(v)
                s.InitLoaiHinhVanChuyen(v)
                s.FillData(v)
                ws.Cells("H9").Value = 100000.0
                Nhap(s, v, 11, s.Col_CuLy, 10.0)
                Assert.Equal(1.0, Converts.ToDbl(ws.Cells(11, s.Col_HeSoQuyDoiDV).Value, 0), 9)
                Assert.Equal(300000.0, Converts.ToDbl(ws.Cells(11, s.Col_TongCuoc).Value, 0), 6)
            Finally
                v.Dispose()
                AppMain.DA = DA : AppMain.HMIndex = HMIndex
            End Try
        Next
    End Sub

    ' The workbook the road rules by TT10 and TT12 (FileCuocTT10, FileCuocTT12) fill, as their template holds it: a
    ' first sheet for the materials and "CauHinh" with the road types and factors (B1:C2), the vehicles' machine
    ' shift prices (C7:D7), the machine shift norms of a vehicle by distance band and the goods groups it carries
    ' (LoaiHinhVC, row 23 under its titles, from column B) and the goods groups (nhomHang).
    Private Shared Function MauCuocOto(ByVal v As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal ParamArray LoaiHinhVC() As Object) As SpreadsheetGear.IWorksheet
        Dim wb As SpreadsheetGear.IWorkbook = v.ActiveWorkbook
        Dim ch As SpreadsheetGear.IWorksheet = wb.Worksheets.Add()
        ch.Name = "CauHinh"
        ch.Cells("B1").Value = "Loại 1" : ch.Cells("C1").Value = "Loại 2" : ch.Cells("B2").Value = 1 : ch.Cells("C2").Value = 1.2
        ch.Cells("C7").Value = "Ô tô tự đổ 7T" : ch.Cells("D7").Value = 1000000
        ch.Cells("B22").Value = "Phương tiện" : ch.Cells("C22").Value = "<= 1 km"
        For c As Integer = 0 To LoaiHinhVC.Length - 1
            ch.Cells(22, c + 1).Value = LoaiHinhVC(c)
        Next
        ch.Cells("G26").Value = "Bậc 1" : ch.Cells("G27").Value = "Bậc 2"
        wb.Names.Add("LoaiHinhVC", "=CauHinh!$B$23:$G$23")
        wb.Names.Add("nhomHang", "=CauHinh!$G$26:$G$27")
        wb.Names.Add("PhuongTiens", "=CauHinh!$C$7:$C$7")
        wb.Names.Add("LoaiDuongs", "=CauHinh!$B$1:$C$1")
        wb.Names.Add("BocLen", "=CauHinh!$B$2:$C$2")
        wb.Names.Add("BocXuong", "=CauHinh!$B$2:$C$2")
        wb.Worksheets(0).Select()
        Return wb.Worksheets(0)
    End Function

    ' The road rule filled for a new item's material, its lists read from CauHinh, as the sheet is opened.
    Private Shared Sub MoCuocOto(ByVal s As FileCuocOto, ByVal v As SpreadsheetGear.Windows.Forms.WorkbookView)
        s.InitNhomHang(v) : s.InitLoaiDuong(v) : s.InitLoaiHinhVanChuyen(v) : s.InitDonGiaVanChuyen(v)
        s.FillData(v)
    End Sub

    Private Shared Sub NhapOto(ByVal s As FileCuocOto, ByVal v As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal Row As Integer, ByVal Col As Integer, ByVal Value As Object)
        v.ActiveWorksheet.Cells(Row, Col).Value = Value
        s.RangeChanged(v, New SpreadsheetGear.Windows.Forms.RangeChangedEventArgs(v.ActiveWorksheet.Cells(Row, Col)))
    End Sub

    ' Road by TT10: cement (t) 25 km by the 7 t tipper on a class 1 road, priced per 10 t: the bands 1, 9 and 15 km
    ' times the vehicle's norms (0.02, 0.01, 0.005 shift) times its shift price 1,000,000: 185,000 / 10.
    <Fact>
    Public Sub CuocOtoTT10_DistanceBandsTimesMachineShiftNormsAndPrice()
        Dim DA As cDuAn = AppMain.DA, HMIndex As Integer = AppMain.HMIndex
        Dim v As SpreadsheetGear.Windows.Forms.WorkbookView = SheetView()
        Try
            HangMucVoiVatLieu("X1", "Xi măng PC30", "tấn")
            Dim ws As SpreadsheetGear.IWorksheet = MauCuocOto(v, "Ô tô tự đổ 7T", 0.02, 0.01, 0.005, "Bậc 1, Bậc 2")
            Dim s As New FileCuocTT10
            MoCuocOto(s, v)
            NhapOto(s, v, 5, s.Col_CuLyTraCuoc, 25.0)
            Assert.Equal(0.005, Converts.ToDbl(ws.Cells(5, s.Col_DinhMucCaMay2).Value, 0), 9)
            Assert.Equal(1000000.0, Converts.ToDbl(ws.Cells(5, s.Col_DonGiaCaMay).Value, 0), 6)
            Assert.Equal(18500.0, Converts.ToDbl(ws.Cells(5, s.Col_ThanhTienSauThue).Value, 0), 6)
            ' A price cleared by the user is filled again from the vehicle once the goods group changes.
            ws.Cells(5, s.Col_DonGiaCaMay).Value = Nothing
            NhapOto(s, v, 5, s.Col_NhomHang, "Bậc 2")
            Assert.Equal(1000000.0, Converts.ToDbl(ws.Cells(5, s.Col_DonGiaCaMay).Value, 0), 6)
            ' With the vehicle cleared, a new distance leaves the norms and the price as they were.
            ws.Cells(5, s.Col_PhuongTien).Value = Nothing
            NhapOto(s, v, 5, s.Col_CuLyTraCuoc, 30.0)
            Assert.Equal(1000000.0, Converts.ToDbl(ws.Cells(5, s.Col_DonGiaCaMay).Value, 0), 6)
        Finally
            v.Dispose()
            AppMain.DA = DA : AppMain.HMIndex = HMIndex
        End Try
    End Sub

    ' Road by TT12: the same cement 75 km on a class 2 road (factor 1.2): four bands, 1, 9, 50 and 15 km, times the
    ' norms 0.02, 0.01, 0.005 and 0.004 shift at 1,000,000: 420,000 x 1.2 / 10.
    <Fact>
    Public Sub CuocOtoTT12_FourDistanceBandsAndRoadFactor()
        Dim DA As cDuAn = AppMain.DA, HMIndex As Integer = AppMain.HMIndex
        Dim v As SpreadsheetGear.Windows.Forms.WorkbookView = SheetView()
        Try
            HangMucVoiVatLieu("X1", "Xi măng PC30", "tấn")
            Dim ws As SpreadsheetGear.IWorksheet = MauCuocOto(v, "Ô tô tự đổ 7T", 0.02, 0.01, 0.005, 0.004, "Bậc 1, Bậc 2")
            Dim s As New FileCuocTT12
            MoCuocOto(s, v)
            NhapOto(s, v, 5, s.Col_VC1_LoaiDuong, "Loại 2")
            NhapOto(s, v, 5, s.Col_CuLyTraCuoc, 75.0)
            Assert.Equal(1.2, Converts.ToDbl(ws.Cells(5, s.Col_HSPhuongTien).Value, 0), 9)
            Assert.Equal(15.0, Converts.ToDbl(ws.Cells(5, s.Col_VC1_CuLy3).Value, 0), 9)
            Assert.Equal(50400.0, Converts.ToDbl(ws.Cells(5, s.Col_ThanhTienSauThue).Value, 0), 6)
            ws.Cells(5, s.Col_DonGiaCaMay).Value = Nothing
            NhapOto(s, v, 5, s.Col_NhomHang, "Bậc 2")
            Assert.Equal(1000000.0, Converts.ToDbl(ws.Cells(5, s.Col_DonGiaCaMay).Value, 0), 6)
            ws.Cells(5, s.Col_PhuongTien).Value = Nothing
            NhapOto(s, v, 5, s.Col_CuLyTraCuoc, 30.0)
            Assert.Equal(1000000.0, Converts.ToDbl(ws.Cells(5, s.Col_DonGiaCaMay).Value, 0), 6)
        Finally
            v.Dispose()
            AppMain.DA = DA : AppMain.HMIndex = HMIndex
        End Try
    End Sub

    ' Road by 588, TT10 and TT12: a material in gram is priced per 10 t as one in gam, its amount divided by 10,000,000.
    <Fact>
    Public Sub CuocOto588TT10TT12_GramDividedAsGam()
        Dim DA As cDuAn = AppMain.DA, HMIndex As Integer = AppMain.HMIndex
        For Each s As FileCuocOto In {New FileCuoc588, New FileCuocTT10, New FileCuocTT12}
            Dim v As SpreadsheetGear.Windows.Forms.WorkbookView = SheetView()
            Try
                HangMucVoiVatLieu("P1", "Phụ gia", "gram")
                Dim ws As SpreadsheetGear.IWorksheet = MauCuocOto(v, "Ô tô tự đổ 7T", 0.1, 0.08, 0.06, 0.05, 0.04, 0.03, "Bậc 1, Bậc 2")
                MoCuocOto(s, v)
                Assert.Equal(10000000.0, Converts.ToDbl(ws.Cells(5, s.Col_QuyDoi).Value, 0), 6)
            Finally
                v.Dispose()
                AppMain.DA = DA : AppMain.HMIndex = HMIndex
            End Try
        Next
    End Sub

    ' Road by Quang Nam 38/2021 (FileCuocQNam38_2021): its CauHinh lists rates by vehicle, goods group and road class
    ' up to a distance (A..E: 10 km 5,000, 20 km 4,500, 30 km 4,000 a tonne-km); cement (t) 15 km takes the 20 km rate.
    <Fact>
    Public Sub CuocOtoQNam38_RateOfTheDistanceBandTimesDistance()
        Dim DA As cDuAn = AppMain.DA, HMIndex As Integer = AppMain.HMIndex
        Dim v As SpreadsheetGear.Windows.Forms.WorkbookView = SheetView()
        Try
            HangMucVoiVatLieu("X1", "Xi măng PC30", "tấn")
            Dim wb As SpreadsheetGear.IWorkbook = v.ActiveWorkbook
            Dim ch As SpreadsheetGear.IWorksheet = wb.Worksheets.Add()
            ch.Name = "CauHinh"
            For r As Integer = 1 To 3
                ch.Cells(r, 0).Value = "Ô tô tự đổ 7 tấn" : ch.Cells(r, 1).Value = "Bậc 1" : ch.Cells(r, 2).Value = "1"
                ch.Cells(r, 3).Value = r * 10 : ch.Cells(r, 4).Value = 5500 - r * 500
            Next
            ch.Cells("J7").Value = "Bậc 1"
            wb.Names.Add("NhomHang", "=CauHinh!$J$7:$J$7")
            wb.Worksheets(0).Select()
            Dim ws As SpreadsheetGear.IWorksheet = wb.Worksheets(0)
            Dim s As New FileCuocQNam38_2021
            MoCuocOto(s, v)
            NhapOto(s, v, 5, s.Col_CuLyTraCuoc, 15.0)
            Assert.Equal(4500.0, Converts.ToDbl(ws.Cells(5, s.Col_VC1_DonGiaCuoc).Value, 0), 6)
            Assert.Equal(67500.0, Converts.ToDbl(ws.Cells(5, s.Col_ThanhTienSauThue).Value, 0), 6)
        Finally
            v.Dispose()
            AppMain.DA = DA : AppMain.HMIndex = HMIndex
        End Try
    End Sub

    ' Quang Nam 38/2021, routes copied from another item (CopyCungDuongHM): the sand (A1) goes by five more legs there
    ' (1 to 5 km), so five rows go in under it and push the stone (B1) below the sheet's last row as it was; the stone
    ' still takes its own route (7 km, then a leg of 4 km), and the item keeps that leg.
    <Fact>
    Public Sub CuocOtoQNam38_RoutesCopiedFromAnotherItemReachAMaterialPushedDown()
        Dim DA As cDuAn = AppMain.DA, HMIndex As Integer = AppMain.HMIndex
        Dim v As SpreadsheetGear.Windows.Forms.WorkbookView = SheetView()
        Try
            HangMucVoiVatLieu("A1", "Cát vàng", "m3")
            Dim hpcv As New cHPCV("")
            hpcv.VatLieuCs = {New ElriNia.cHP("", "A1", "", "Cát vàng", "m3", 1, 100, 100, 100, "VL", "", "", ""),
                              New ElriNia.cHP("", "B1", "", "Đá dăm", "tấn", 1, 100, 100, 100, "VL", "", "", "")}
            AppMain.CurentHM.TLData(0)("VTs") = hpcv.ToStrX
            Dim Ka As String = "A1" & ConstDefinition.sp_iDataRow & "Cát vàng" & ConstDefinition.sp_iDataRow & "m3"
            Dim Kb As String = "B1" & ConstDefinition.sp_iDataRow & "Đá dăm" & ConstDefinition.sp_iDataRow & "tấn"
            Dim Nguon As New cHangMuc("")
            Nguon.DataCuocTT10 = New List(Of CuocUser) From {
                New CuocUser With {.CurrentKey = Ka, .ParentKey = "", .CuLy = 5, .LoaiDuong = "1"},
                New CuocUser With {.CurrentKey = Kb, .ParentKey = "", .CuLy = 7, .LoaiDuong = "1"},
                New CuocUser With {.CurrentKey = "", .ParentKey = Kb, .CuLy = 4, .LoaiDuong = "1"}}
            For k As Integer = 1 To 5
                Nguon.DataCuocTT10.Add(New CuocUser With {.CurrentKey = "", .ParentKey = Ka, .CuLy = k, .LoaiDuong = "1"})
            Next
            AppMain.DA.CongTrinh.HangMucs.Add(Nguon)
            Dim ws As SpreadsheetGear.IWorksheet = v.ActiveWorksheet
            Dim s As New FileCuocQNam38_2021
            s.FillData(v)
            Assert.Equal("B1", Converts.ToStr(ws.Cells(6, s.Col_MSVT).Value, ""))
            s.CopyCungDuongHM(v, 1)
            Assert.Equal("B1", Converts.ToStr(ws.Cells(11, s.Col_MSVT).Value, ""))
            Assert.Equal(7.0, Converts.ToDbl(ws.Cells(11, s.Col_CuLyTraCuoc).Value, 0), 9)
            Assert.Equal(4.0, Converts.ToDbl(ws.Cells(12, s.Col_CuLyTraCuoc).Value, 0), 9)
            Assert.Equal({4.0}, AppMain.CurentHM.DataCuocTT10.FindAll(Function(x) x.ParentKey = Kb).Select(Function(x) x.CuLy).ToArray)
        Finally
            v.Dispose()
            AppMain.DA = DA : AppMain.HMIndex = HMIndex
        End Try
    End Sub

    ' Quang Nam 38/2021, routes copied onto materials that had none: the stone takes another item's (7 km, then a leg of
    ' 4 km) and the cement the sand's (5 km, then 3 km); each copied leg gets its freight formula and the material's
    ' sums take it in (legs and materials priced 1,000 a km here).
    <Fact>
    Public Sub CuocOtoQNam38_CopiedRoutesCountInTheMaterialsSums()
        Dim DA As cDuAn = AppMain.DA, HMIndex As Integer = AppMain.HMIndex
        Dim v As SpreadsheetGear.Windows.Forms.WorkbookView = SheetView()
        Try
            HangMucVoiVatLieu("A1", "Cát vàng", "m3")
            Dim hpcv As New cHPCV("")
            hpcv.VatLieuCs = {New ElriNia.cHP("", "A1", "", "Cát vàng", "m3", 1, 100, 100, 100, "VL", "", "", ""),
                              New ElriNia.cHP("", "B1", "", "Đá dăm", "tấn", 1, 100, 100, 100, "VL", "", "", ""),
                              New ElriNia.cHP("", "X1", "", "Xi măng", "tấn", 1, 100, 100, 100, "VL", "", "", "")}
            AppMain.CurentHM.TLData(0)("VTs") = hpcv.ToStrX
            Dim Ka As String = "A1" & ConstDefinition.sp_iDataRow & "Cát vàng" & ConstDefinition.sp_iDataRow & "m3"
            Dim Kb As String = "B1" & ConstDefinition.sp_iDataRow & "Đá dăm" & ConstDefinition.sp_iDataRow & "tấn"
            AppMain.CurentHM.DataCuocTT10 = New List(Of CuocUser) From {
                New CuocUser With {.CurrentKey = Ka, .ParentKey = "", .CuLy = 5, .LoaiDuong = "1"},
                New CuocUser With {.CurrentKey = "", .ParentKey = Ka, .CuLy = 3, .LoaiDuong = "1"}}
            Dim Nguon As New cHangMuc("")
            Nguon.DataCuocTT10 = New List(Of CuocUser) From {
                New CuocUser With {.CurrentKey = Kb, .ParentKey = "", .CuLy = 7, .LoaiDuong = "1"},
                New CuocUser With {.CurrentKey = "", .ParentKey = Kb, .CuLy = 4, .LoaiDuong = "1"}}
            AppMain.DA.CongTrinh.HangMucs.Add(Nguon)
            Dim ws As SpreadsheetGear.IWorksheet = v.ActiveWorksheet
            ws.Cells("A1").Value = "BẢNG TÍNH CƯỚC"
            Dim s As New FileCuocQNam38_2021
            s.FillData(v)
            s.CopyCungDuongHM(v, 1)
            Assert.Equal("X1", Converts.ToStr(ws.Cells(9, s.Col_MSVT).Value, ""))
            s.CopyCungDuong(v, 9, Ka)
            For r As Integer = 7 To 10
                ws.Cells(r, s.Col_VC1_DonGiaCuoc).Value = 1000.0
            Next
            Assert.Equal(11.0, Converts.ToDbl(ws.Cells(7, s.Col_TongCuLyTraCuoc).Value, 0), 9)
            Assert.Equal(11000.0, Converts.ToDbl(ws.Cells(7, s.Col_ThanhTienCoThue).Value, 0), 6)
            Assert.Equal(8.0, Converts.ToDbl(ws.Cells(9, s.Col_TongCuLyTraCuoc).Value, 0), 9)
            Assert.Equal(8000.0, Converts.ToDbl(ws.Cells(9, s.Col_ThanhTienCoThue).Value, 0), 6)
        Finally
            v.Dispose()
            AppMain.DA = DA : AppMain.HMIndex = HMIndex
        End Try
    End Sub

    ' TT10 and TT12, routes copied from another item (CopyCungDuongHM) as for Quang Nam above: the sand's five more legs
    ' push the stone below the sheet's last row as it was, and the stone still takes its own route (7 km, then 4 km).
    <Fact>
    Public Sub CuocOtoTT10AndTT12_RoutesCopiedFromAnotherItemReachAMaterialPushedDown()
        Dim DA As cDuAn = AppMain.DA, HMIndex As Integer = AppMain.HMIndex
        For Each s As FileCuocOto In {New FileCuocTT10, New FileCuocTT12}
            Dim v As SpreadsheetGear.Windows.Forms.WorkbookView = SheetView()
            Try
                HangMucVoiVatLieu("A1", "Cát vàng", "m3")
                Dim hpcv As New cHPCV("")
                hpcv.VatLieuCs = {New ElriNia.cHP("", "A1", "", "Cát vàng", "m3", 1, 100, 100, 100, "VL", "", "", ""),
                                  New ElriNia.cHP("", "B1", "", "Đá dăm", "tấn", 1, 100, 100, 100, "VL", "", "", "")}
                AppMain.CurentHM.TLData(0)("VTs") = hpcv.ToStrX
                Dim Ka As String = "A1" & ConstDefinition.sp_iDataRow & "Cát vàng" & ConstDefinition.sp_iDataRow & "m3"
                Dim Kb As String = "B1" & ConstDefinition.sp_iDataRow & "Đá dăm" & ConstDefinition.sp_iDataRow & "tấn"
                Dim Nguon As New cHangMuc("")
                Nguon.DataCuocTT10 = New List(Of CuocUser) From {
                    New CuocUser With {.CurrentKey = Ka, .ParentKey = "", .CuLy = 5, .LoaiDuong = "Loại 1"},
                    New CuocUser With {.CurrentKey = Kb, .ParentKey = "", .CuLy = 7, .LoaiDuong = "Loại 1"},
                    New CuocUser With {.CurrentKey = "", .ParentKey = Kb, .CuLy = 4, .LoaiDuong = "Loại 2"}}
                For k As Integer = 1 To 5
                    Nguon.DataCuocTT10.Add(New CuocUser With {.CurrentKey = "", .ParentKey = Ka, .CuLy = k, .LoaiDuong = "Loại 1"})
                Next
                AppMain.DA.CongTrinh.HangMucs.Add(Nguon)
                Dim ws As SpreadsheetGear.IWorksheet = MauCuocOto(v, "Ô tô tự đổ 7T", 0.02, 0.01, 0.005, 0.004, "Bậc 1, Bậc 2")
                MoCuocOto(s, v)
                Assert.Equal("B1", Converts.ToStr(ws.Cells(6, s.Col_MSVT).Value, ""))
                s.CopyCungDuongHM(v, 1)
                Assert.Equal("B1", Converts.ToStr(ws.Cells(11, s.Col_MSVT).Value, ""))
                Assert.Equal(7.0, Converts.ToDbl(ws.Cells(11, s.Col_CuLyTraCuoc).Value, 0), 9)
                Assert.Equal(4.0, Converts.ToDbl(ws.Cells(12, s.Col_CuLyTraCuoc).Value, 0), 9)
                Assert.Equal("Loại 2", Converts.ToStr(ws.Cells(12, s.Col_VC1_LoaiDuong).Value, ""))
            Finally
                v.Dispose()
                AppMain.DA = DA : AppMain.HMIndex = HMIndex
            End Try
        Next
    End Sub

    ' TT10, TT12 and Quang Nam 38/2021, routes copied from another item onto materials that have legs of their own, a
    ' different number: the sand (three legs of 1 km) takes the one leg of 2 km there, the stone (one of 9 km) the two of
    ' 4 and 6 km; each keeps the source's legs alone.
    <Fact>
    Public Sub CuocOto_RoutesCopiedFromAnotherItemReplaceTheMaterialsOwnLegs()
        Dim DA As cDuAn = AppMain.DA, HMIndex As Integer = AppMain.HMIndex
        For Each s As FileCuocOto In {New FileCuocTT10, New FileCuocTT12, New FileCuocQNam38_2021}
            Dim v As SpreadsheetGear.Windows.Forms.WorkbookView = SheetView()
            Try
                HangMucVoiVatLieu("A1", "Cát vàng", "m3")
                Dim hpcv As New cHPCV("")
                hpcv.VatLieuCs = {New ElriNia.cHP("", "A1", "", "Cát vàng", "m3", 1, 100, 100, 100, "VL", "", "", ""),
                                  New ElriNia.cHP("", "B1", "", "Đá dăm", "tấn", 1, 100, 100, 100, "VL", "", "", "")}
                AppMain.CurentHM.TLData(0)("VTs") = hpcv.ToStrX
                Dim Ka As String = "A1" & ConstDefinition.sp_iDataRow & "Cát vàng" & ConstDefinition.sp_iDataRow & "m3"
                Dim Kb As String = "B1" & ConstDefinition.sp_iDataRow & "Đá dăm" & ConstDefinition.sp_iDataRow & "tấn"
                Dim Chang = Function(Key As String, Cha As String, CuLy As Double) New CuocUser With {.CurrentKey = Key, .ParentKey = Cha, .CuLy = CuLy, .LoaiDuong = "Loại 1", .PTVC = "Ô tô tự đổ 7T"}
                AppMain.CurentHM.DataCuocTT10 = New List(Of CuocUser) From {Chang(Ka, "", 5), Chang("", Ka, 1), Chang("", Ka, 1), Chang("", Ka, 1), Chang(Kb, "", 7), Chang("", Kb, 9)}
                Dim Nguon As New cHangMuc("")
                Nguon.DataCuocTT10 = New List(Of CuocUser) From {Chang(Ka, "", 5), Chang("", Ka, 2), Chang(Kb, "", 7), Chang("", Kb, 4), Chang("", Kb, 6)}
                AppMain.DA.CongTrinh.HangMucs.Add(Nguon)
                Dim ws As SpreadsheetGear.IWorksheet = MauCuocOto(v, "Ô tô tự đổ 7T", 0.02, 0.01, 0.005, 0.004, "Bậc 1, Bậc 2")
                MoCuocOto(s, v)
                Assert.Equal("B1", Converts.ToStr(ws.Cells(9, s.Col_MSVT).Value, ""))
                s.CopyCungDuongHM(v, 1)
                Assert.Equal({5.0, 2, 7, 4, 6, 0}, Enumerable.Range(5, 6).Select(Function(r) Converts.ToDbl(ws.Cells(r, s.Col_CuLyTraCuoc).Value, 0)).ToArray)
                Assert.Equal("B1", Converts.ToStr(ws.Cells(7, s.Col_MSVT).Value, ""))
                Assert.Equal({2.0}, AppMain.CurentHM.DataCuocTT10.FindAll(Function(x) x.ParentKey = Ka).Select(Function(x) x.CuLy).ToArray)
            Finally
                v.Dispose()
                AppMain.DA = DA : AppMain.HMIndex = HMIndex
            End Try
        Next
    End Sub

    ' 588, TT10, TT12 and Quang Nam 38/2021, the sand's route (5 km, then a leg of 2 km) copied onto the stone below it
    ' (CopyCungDuong), which has two legs of its own: the stone takes the sand's route alone.
    <Fact>
    Public Sub CuocOto_RouteCopiedOntoAMaterialReplacesItsOwnLegs()
        Dim DA As cDuAn = AppMain.DA, HMIndex As Integer = AppMain.HMIndex
        For Each s As FileCuocOto In {New FileCuoc588, New FileCuocTT10, New FileCuocTT12, New FileCuocQNam38_2021}
            Dim v As SpreadsheetGear.Windows.Forms.WorkbookView = SheetView()
            Try
                HangMucVoiVatLieu("A1", "Cát vàng", "m3")
                Dim hpcv As New cHPCV("")
                hpcv.VatLieuCs = {New ElriNia.cHP("", "A1", "", "Cát vàng", "m3", 1, 100, 100, 100, "VL", "", "", ""),
                                  New ElriNia.cHP("", "B1", "", "Đá dăm", "tấn", 1, 100, 100, 100, "VL", "", "", "")}
                AppMain.CurentHM.TLData(0)("VTs") = hpcv.ToStrX
                Dim Ka As String = "A1" & ConstDefinition.sp_iDataRow & "Cát vàng" & ConstDefinition.sp_iDataRow & "m3"
                Dim Kb As String = "B1" & ConstDefinition.sp_iDataRow & "Đá dăm" & ConstDefinition.sp_iDataRow & "tấn"
                Dim Chang = Function(Key As String, Cha As String, CuLy As Double) New CuocUser With {.CurrentKey = Key, .ParentKey = Cha, .CuLy = CuLy, .LoaiDuong = "Loại 1", .PTVC = "Ô tô tự đổ 7T"}
                Dim Duong As New List(Of CuocUser) From {Chang(Ka, "", 5), Chang("", Ka, 2), Chang(Kb, "", 7), Chang("", Kb, 1), Chang("", Kb, 1)}
                Dim Is588 As Boolean = TypeOf s Is FileCuoc588
                If Is588 Then AppMain.CurentHM.DataCuoc588 = Duong Else AppMain.CurentHM.DataCuocTT10 = Duong
                Dim CotCuLy As Integer = If(Is588, s.Col_VC1_CuLy, s.Col_CuLyTraCuoc)
                Dim ws As SpreadsheetGear.IWorksheet = MauCuocOto(v, "Ô tô tự đổ 7T", 0.1, 0.08, 0.06, 0.05, 0.04, 0.03, "Bậc 1, Bậc 2")
                MoCuocOto(s, v)
                Assert.Equal("B1", Converts.ToStr(ws.Cells(7, s.Col_MSVT).Value, ""))
                s.CopyCungDuong(v, 7, Ka)
                Assert.Equal({5.0, 2, 5, 2, 0}, Enumerable.Range(5, 5).Select(Function(r) Converts.ToDbl(ws.Cells(r, CotCuLy).Value, 0)).ToArray)
                Dim Luu As List(Of CuocUser) = If(Is588, AppMain.CurentHM.DataCuoc588, AppMain.CurentHM.DataCuocTT10)
                Assert.Equal({2.0}, Luu.FindAll(Function(x) x.ParentKey = Kb).Select(Function(x) x.CuLy).ToArray)
            Finally
                v.Dispose()
                AppMain.DA = DA : AppMain.HMIndex = HMIndex
            End Try
        Next
    End Sub

    ' Road by 588 (FileCuoc588): cement (t) 12 km by the 5 t tipper: the vehicle's machine shift norm of the 10 to
    ' 15 km band (LoaiHinhVC, B23:I23) times its shift price 1,000,000 times the distance, per 10 t.
    <Fact>
    Public Sub CuocOto588_NormOfTheDistanceBandTimesPriceAndDistance()
        Dim DA As cDuAn = AppMain.DA, HMIndex As Integer = AppMain.HMIndex
        Dim v As SpreadsheetGear.Windows.Forms.WorkbookView = SheetView()
        Try
            HangMucVoiVatLieu("X1", "Xi măng PC30", "tấn")
            Dim ws As SpreadsheetGear.IWorksheet = MauCuocOto(v, "Ô tô tự đổ 5T", 0.1, 0.08, 0.06, 0.05, 0.04, 0.03, "Bậc 1, Bậc 2")
            Dim ch As SpreadsheetGear.IWorksheet = v.ActiveWorkbook.Worksheets("CauHinh")
            ch.Cells("C7").Value = "Ô tô tự đổ 5T" : ch.Cells("J22").Value = "Bậc 1"
            Dim s As New FileCuoc588
            MoCuocOto(s, v)
            NhapOto(s, v, 5, s.Col_VC1_CuLy, 12.0)
            Assert.Equal(0.05, Converts.ToDbl(ws.Cells(5, s.Col_DinhMucCaMay).Value, 0), 9)
            Assert.Equal(60000.0, Converts.ToDbl(ws.Cells(5, s.Col_ThanhTienSauThue).Value, 0), 6)
            ws.Cells(5, s.Col_PhuongTien).Value = Nothing
            NhapOto(s, v, 5, s.Col_VC1_CuLy, 20.0)
            Assert.Equal(0.05, Converts.ToDbl(ws.Cells(5, s.Col_DinhMucCaMay).Value, 0), 9)
        Finally
            v.Dispose()
            AppMain.DA = DA : AppMain.HMIndex = HMIndex
        End Try
    End Sub

End Class
