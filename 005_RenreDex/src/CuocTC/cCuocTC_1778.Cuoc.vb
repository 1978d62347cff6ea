Namespace CuocTC
    ''' <summary>
    ''' The calculation of a material line of the 1778 manual-transport sheet and its two toolbar handlers, written
    ''' from their callers. A line's norms follow the rate table (cBieuCuocTC_1778) of its goods group.
    ''' </summary>
    Partial Public Class cCuocTC_1778

        ''' <summary>Brush of the row header band.</summary>
        Private HeaderGridBrush As New SolidBrush(HeaderBackColor)

        Private Function CalcRow(ByVal RowIndex As Integer) As Boolean
            Return CalcAll()
        End Function

        ''' <summary>
        ''' For each material line: DMBocXep, DM10mDau and DM10mTiep take the group's norms times the transport
        ''' mode's coefficient; HSDiaHinh from the table when the line has none; TongDM = DMBocXep + DM10mDau +
        ''' further steps over CuLy x HSDiaHinh x DM10mTiep (every started step when the distance is not
        ''' interpolated, PPNoiSuy other than TuyenTinh), nothing but loading for CuLy 0; TongCuoc = TongDM x
        ''' HSQuyDoiDonVi x loading labour price x adjustment factor + ChiPhiKhac (per unit of the material).
        ''' </summary>
        Private Function CalcAll() As Boolean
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
                    Dim HSHT As Double = _BangCuoc.HeSoHinhThucVC(HinhThucVC)
                    Dim HSDH As Double = BrameNix.Converts.ToDbl(MiraLio.Converts.GetCellValue(r, ColIndex_HSDiaHinh, 0, True), 0)
                    If HSDH <= 0 Then HSDH = _BangCuoc.HeSoDiaHinh(DiaHinh) : r(ColIndex_HSDiaHinh) = HSDH
                    Dim HSQD As Double = BrameNix.Converts.ToDbl(MiraLio.Converts.GetCellValue(r, ColIndex_HSQuyDoiDonVi, 1, True), 1)
                    Dim CuLy As Double = BrameNix.Converts.ToDbl(MiraLio.Converts.GetCellValue(r, ColIndex_CuLy, 0, True), 0)
                    Dim ChiPhiKhac As Double = BrameNix.Converts.ToDbl(MiraLio.Converts.GetCellValue(r, ColIndex_ChiPhiKhac, 0, True), 0)
                    r(ColIndex_DMBocXep) = _BangCuoc.DMBocXep(NhomHang) * HSHT
                    r(ColIndex_DM10mDau) = _BangCuoc.DMCuLyDau(NhomHang) * HSHT
                    r(ColIndex_DM10mTiep) = _BangCuoc.DMCuLyTiep(NhomHang) * HSHT
                    Dim TongDM As Double = _BangCuoc.DinhMuc(NhomHang, CuLy * HSDH, True, RoundUp) * HSHT
                    r(ColIndex_TongDM) = TongDM
                    r(ColIndex_TongCuoc) = TongDM * HSQD * LuongNC * HSDC + ChiPhiKhac
                Next
                Return True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocTC_1778.CalcAll", "", Nothing)
                Return False
            End Try
        End Function

        ''' <summary>The terrains of the loaded rate table (shared with it, not copied).</summary>
        Friend Sub InitDiaHinhs()
            DiaHinhs = New Hashtable
            DiaHinhsArr = Nothing
            If _BangCuoc IsNot Nothing Then
                DiaHinhs = _BangCuoc.DiaHinhs
                DiaHinhsArr = _BangCuoc.DiaHinhsArr
            End If
        End Sub

        ''' <summary>Brings rate tables (.txt) into PathData\CuocVCThuCong\Mau_1778 and refreshes the list.</summary>
        Private Sub cmd_TaiBangCuoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_TaiBangCuoc.Click
            If mCuocTC.TaiBangCuoc("Mau_1778") Then RefreshDanhMucBangCuoc()
        End Sub

        ''' <summary>Hides (or shows again) the materials whose transport costs nothing.</summary>
        Private Sub chk_AnVTKoTinhCuoc_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_AnVTKoTinhCuoc.CheckedChanged
            If MeLoadOK = False Then Exit Sub
            If AppMain.StartUpOK = False Then Exit Sub
            If _Data Is Nothing Then Exit Sub
            Try
                _Infos.Item("AnVTKoTinhCuoc", "", True) = chk_AnVTKoTinhCuoc.Checked
                If ShowHideVatTuKhongTinhCuoc(chk_AnVTKoTinhCuoc.Checked) Then
                    RefreshScrollMap()
                    Draw(Nothing)
                End If
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocTC_1778.chk_AnVTKoTinhCuoc_CheckedChanged", "", Nothing)
            End Try
        End Sub
    End Class
End Namespace
