Namespace CuocTC
    ''' <summary>
    ''' The calculation and the drawing of a material line of the Dien Bien manual-transport sheet, and its
    ''' "load rate table" button, written from their callers. A line's norms follow the rate table
    ''' (cBieuCuocTC_DienBien) of its goods group.
    ''' </summary>
    Partial Public Class cCuocTC_DienBien

        ''' <summary>
        ''' For each material line: HSHinhThucVC and HSDiaHinh come from the table when the line has none;
        ''' CuLyQuyDoi = CuLy x HSDiaHinh; DMBocDo = the group's loading norm; DMVanChuyen = the first step plus the
        ''' further steps over CuLyQuyDoi (every started step when the distance is not interpolated, PPNoiSuy
        ''' other than TuyenTinh); TongCuoc = (DMBocDo + DMVanChuyen) x HSHinhThucVC x HSQuyDoiDV x loading labour
        ''' price x adjustment factor + ChiPhiKhac (per unit of the material).
        ''' </summary>
        Friend Overrides Function CalcAll() As Boolean
            Try
                If _Data Is Nothing Then Return False
                Dim drs() As DataRow = _Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
                Dim LuongNC As Double = Me.LuongNCBocXep
                Dim HSDC As Double = Me.HSDieuChinhGiaCuoc
                Dim RoundUp As Boolean = (PPNoiSuy <> BrameNix.mEnums.PPNoiSuyEnum.TuyenTinh)
                For Each r As DataRow In drs
                    Dim NhomHang As String = BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(r, ColIndex_NhomHang, "", False), "").Trim
                    Dim HinhThucVC As String = BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(r, ColIndex_HinhThucVC, "", False), "").Trim
                    Dim DiaHinh As String = BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(r, ColIndex_DiaHinh, "", False), "").Trim
                    Dim HSHT As Double = BrameNix.Converts.ToDbl(MiraLio.Converts.GetCellValue(r, ColIndex_HSHinhThucVC, 0, True), 0)
                    If HSHT <= 0 Then HSHT = _BangCuoc.HeSoHinhThucVC(HinhThucVC) : r(ColIndex_HSHinhThucVC) = HSHT
                    Dim HSDH As Double = BrameNix.Converts.ToDbl(MiraLio.Converts.GetCellValue(r, ColIndex_HSDiaHinh, 0, True), 0)
                    If HSDH <= 0 Then HSDH = _BangCuoc.HeSoDiaHinh(DiaHinh) : r(ColIndex_HSDiaHinh) = HSDH
                    Dim HSQD As Double = BrameNix.Converts.ToDbl(MiraLio.Converts.GetCellValue(r, ColIndex_HSQuyDoiDV, 1, True), 1)
                    Dim CuLy As Double = BrameNix.Converts.ToDbl(MiraLio.Converts.GetCellValue(r, ColIndex_CuLy, 0, True), 0)
                    Dim ChiPhiKhac As Double = BrameNix.Converts.ToDbl(MiraLio.Converts.GetCellValue(r, ColIndex_ChiPhiKhac, 0, True), 0)
                    Dim CuLyQuyDoi As Double = CuLy * HSDH
                    Dim DMBocDo As Double = _BangCuoc.DMBocXep(NhomHang)
                    Dim DMVanChuyen As Double = _BangCuoc.DinhMuc(NhomHang, CuLyQuyDoi, False, RoundUp)
                    r(ColIndex_CuLyQuyDoi) = CuLyQuyDoi
                    r(ColIndex_DMBocDo) = DMBocDo
                    r(ColIndex_DMVanChuyen) = DMVanChuyen
                    r(ColIndex_TongCuoc) = (DMBocDo + DMVanChuyen) * HSHT * HSQD * LuongNC * HSDC + ChiPhiKhac
                Next
                Return True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocTC_DienBien.CalcAll", "", Nothing)
                Return False
            Finally
                ' As the other manual sheets, the item keeps the sheet (GridData_CuocTC, which File > Save writes) and each
                ' material's total goes to the material price sheet (VL_CuocTC, "price<>row").
                If AppMain.CurentHM IsNot Nothing Then AppMain.CurentHM.SetGiaCollections(AppMain.CurentHM.VL_CuocTC, _Data, "Nhom='VT'", "MSVT", "TenVT", "DVTinh", "TongCuoc") : LayLaiGridDataHM()
            End Try
        End Function

        Friend Overrides Sub DrawDataRow(ByRef gr As Graphics, ByVal DR As DataRow, ByRef T As Integer)
            mCuocTC.DrawDataRow(Me, gr, DR, T, ColIndex_TongCuoc, New Integer() {ColIndex_HSQuyDoiDV, ColIndex_HSHinhThucVC, ColIndex_HSDiaHinh, ColIndex_CuLy, ColIndex_CuLyQuyDoi, ColIndex_DMBocDo, ColIndex_DMVanChuyen, ColIndex_ChiPhiKhac, ColIndex_TongCuoc})
        End Sub

        ''' <summary>Brings rate tables (.txt) into PathData\CuocVCThuCong\Mau_DienBien and refreshes the list.</summary>
        Private Sub cmd_TaiBangCuoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_TaiBangCuoc.Click
            If mCuocTC.TaiBangCuoc("Mau_DienBien") Then RefreshDanhMucBangCuoc()
        End Sub

        ''' <summary>Raises the sheet's RangeSelectionChanged for the shared grid cCuocTCSheet.</summary>
        Friend Overrides Sub RaiseRangeSelectionChanged(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal Range As MiraLio.WelroVan.Range)
            RaiseEvent RangeSelectionChanged(RangeDescription, DR, Range)
        End Sub
    End Class
End Namespace
