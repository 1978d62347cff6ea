Namespace CuocTC
    ''' <summary>
    ''' The calculation and the drawing of a material line of the Dong Thap manual-transport sheet, and its
    ''' "load rate table" button, written from their callers. A line's price follows the [GiaCuoc] lines of its
    ''' goods group in the rate table (cBieuCuocTC_DongThap), read by the sheet's interpolation method.
    ''' </summary>
    Partial Public Class cCuocTC_DongThap

        ''' <summary>
        ''' For each material line: HSHinhThucVC from the table when the line has none; GiaCuoc = the group's
        ''' price for CuLy x HSHinhThucVC x adjustment factor; TongCuoc = GiaCuoc x HSQuyDoiDonVi + ChiPhiKhac
        ''' (per unit of the material).
        ''' </summary>
        Friend Overrides Function CalcAll() As Boolean
            Try
                If _Data Is Nothing Then Return False
                Dim drs() As DataRow = _Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
                Dim HSDC As Double = Me.HSDieuChinhGiaCuoc
                Dim PP As BrameNix.mEnums.PPNoiSuyEnum = Me.PPNoiSuy
                For Each r As DataRow In drs
                    Dim NhomHang As String = BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(r, ColIndex_NhomHang, "", False), "").Trim
                    Dim HinhThucVC As String = BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(r, ColIndex_HinhThucVC, "", False), "").Trim
                    Dim HSHT As Double = BrameNix.Converts.ToDbl(MiraLio.Converts.GetCellValue(r, ColIndex_HSHinhThucVC, 0, True), 0)
                    If HSHT <= 0 Then HSHT = _BangCuoc.HeSoHinhThucVC(HinhThucVC) : r(ColIndex_HSHinhThucVC) = HSHT
                    Dim HSQD As Double = BrameNix.Converts.ToDbl(MiraLio.Converts.GetCellValue(r, ColIndex_HSQuyDoiDonVi, 1, True), 1)
                    Dim CuLy As Double = BrameNix.Converts.ToDbl(MiraLio.Converts.GetCellValue(r, ColIndex_CuLy, 0, True), 0)
                    Dim ChiPhiKhac As Double = BrameNix.Converts.ToDbl(MiraLio.Converts.GetCellValue(r, ColIndex_ChiPhiKhac, 0, True), 0)
                    Dim Gia As Double = _BangCuoc.GiaCuoc(NhomHang, CuLy, PP) * HSHT * HSDC
                    r(ColIndex_GiaCuoc) = Gia
                    r(ColIndex_TongCuoc) = Gia * HSQD + ChiPhiKhac
                Next
                Return True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocTC_DongThap.CalcAll", "", Nothing)
                Return False
            Finally
                ' As the other manual sheets, the item keeps the sheet (GridData_CuocTC, which File > Save writes) and each
                ' material's total goes to the material price sheet (VL_CuocTC, "price<>row").
                If AppMain.CurentHM IsNot Nothing Then AppMain.CurentHM.SetGiaCollections(AppMain.CurentHM.VL_CuocTC, _Data, "Nhom='VT'", "MSVT", "TenVT", "DVTinh", "TongCuoc") : LayLaiGridDataHM()
            End Try
        End Function

        Friend Overrides Sub DrawDataRow(ByRef gr As Graphics, ByVal DR As DataRow, ByRef T As Integer)
            mCuocTC.DrawDataRow(Me, gr, DR, T, ColIndex_TongCuoc, New Integer() {ColIndex_HSQuyDoiDonVi, ColIndex_HSHinhThucVC, ColIndex_CuLy, ColIndex_GiaCuoc, ColIndex_ChiPhiKhac, ColIndex_TongCuoc})
        End Sub

        ''' <summary>Brings rate tables (.txt) into PathData\CuocVCThuCong\Mau_Chung and refreshes the list.</summary>
        Private Sub cmd_TaiBangCuoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_TaiBangCuoc.Click
            If mCuocTC.TaiBangCuoc("Mau_Chung") Then RefreshDanhMucBangCuoc()
        End Sub

        ''' <summary>Raises the sheet's RangeSelectionChanged for the shared grid cCuocTCSheet.</summary>
        Friend Overrides Sub RaiseRangeSelectionChanged(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal Range As MiraLio.WelroVan.Range)
            RaiseEvent RangeSelectionChanged(RangeDescription, DR, Range)
        End Sub
    End Class
End Namespace
