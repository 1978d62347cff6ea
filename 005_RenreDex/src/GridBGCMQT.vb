' Builds the price-difference breakdown for one construction machine into the bound DataTable and
' records its totals in the project state under AppMain.MyGD. FillDataRow adds rows in a fixed
' order: a header row for the machine, an optional original-price row, one row per labour entry
' and one row per fuel entry from the machine's norm string. As it goes it accumulates base costs
' and differences. It then back-fills the original-price row and writes the machine total plus a
' SUM formula over its child rows into the header row. DaTinhGiaNCLaiMay separately reports
' whether a labour code has a row in the labour pricing grid.
Imports BrameNix
Imports RenreDex.Zendaria.EtaData
Imports MiraLio
Imports RenreDex.Zendaria.DotChinh
Imports RenreDex.Zendaria.Mays
Imports RenreDex.Zendaria.ThamSo
Imports RenreDex.Zendaria.THBTDuToan
Imports MiraLio.TempData

Partial Public Class GridBGCMQT
    Inherits UserControl

    ''' <summary>
    ''' Basis code for the base labour prices; compared with "ND2052004", "TT012015" and "TT052016"
    ''' to choose how labour codes are mapped before lookups.
    ''' </summary>
    Private _VanBanTinhGiaTL_Goc As String
    ''' <summary>
    ''' Basis code for the current labour prices; it picks the N1/N2 prefix mapping of the displayed
    ''' code and is passed to TinhGiaNC.
    ''' </summary>
    Private _VanBanTinhGiaTL_HT As String
    ''' <summary>
    ''' Appended to the "NguyenGiaGoc" key so a basis-specific original machine price is tried
    ''' before the generic keys.
    ''' </summary>
    Private _VanBanTinhGiaCM_Goc As String
    ''' <summary>
    ''' Basis code for the current machine data; it is passed to mMays to fetch the norm string and
    ''' is used as the cache key when that string is stored back.
    ''' </summary>
    Private _VanBanTinhGiaCM_HT As String
    ''' <summary>
    ''' Table that FillDataRow appends rows to; each row's position must match the sheet row that
    ''' RowIndex tracks.
    ''' </summary>
    Private _Data As DataTable
    ''' <summary>
    ''' Formula text for current operator wages. Containing "GiaGoc x " or "GiaTB x ", or starting
    ''' with "TheoGiaTBNC:", selects a branch; any other text falls through to TinhGiaNC.
    ''' </summary>
    Private CachTinhGiaHTNCLaiMay As String
    Private Co_LamTron_BGCM As Boolean
    ''' <summary>
    ''' Set when a built-in fuel price had to be written into the price collection, so the
    ''' collection has unsaved changes.
    ''' </summary>
    Private NeedSaveDonGia As Boolean
    ''' <summary>
    ''' When True, the original machine price is back-solved from the machine's base cost instead of
    ''' taken from stored data.
    ''' </summary>
    Private _TuDongNoiSuyNguyenGiaGoc As Boolean
    ''' <summary>
    ''' Column that receives the machine's total difference in the header row; its letter is also
    ''' used in the SUM formula over the child rows.
    ''' </summary>
    Friend ColIndex_BuGia As Integer
    ''' <summary>
    ''' Column in the header row that receives the SUM formula text, or an empty string when the
    ''' machine has no child rows.
    ''' </summary>
    Friend ColIndex_MoreInfo As Integer

    ''' <summary>
    ''' Appends one machine block and advances the caller's RowIndex by one for each row added, so
    ''' the next block starts right after it. The three flags decide whether the original-price,
    ''' labour and fuel difference rows are emitted. Base labour and fuel costs are still summed
    ''' when those flags are off, because the back-solve needs them.
    ''' </summary>
    Private Sub FillDataRow(ByVal DR As DataRow, ByVal STT As Integer, ByRef RowIndex As Integer, Optional ByVal CoBuNguyenGia As Boolean = True, Optional ByVal CoBuNhanCong As Boolean = True, Optional ByVal CoBuNhienLieu As Boolean = True)
        Try
            Dim arr As Object()
            ' Reused as scratch for several unrelated strings: the norm string, a wage formula,
            ' the hsBOG setting, the SUM formula and the May_BuGias key.
            Dim MayInfo As String = ""
            Dim arrStr As String()
            Dim MSNC_HL As List(Of String)
            Dim MSNC_TT As String
            Dim MSNC_HT As String
            Dim SoLuongDinhMuc As Double
            Dim DonGia_HL As String
            ' Stays at its last value between labour entries unless a branch reassigns it.
            Dim HeSoDieuChinh As String = "1"
            Dim GiaHT As Double

            Dim dblNgaySDM As Double = 0
            Dim DR1 As DataRow

            ' Index of the header row, kept so the SUM range and the cell address can be built
            ' after the child rows are added. Sheet rows are one higher than table indices.
            Dim BeginRowBuGia As Integer = RowIndex

            'Tên tỉnh
            Dim TenTinh As String = ""
            ' The province text is used only to pick the direct-price branch for base labour
            ' prices.
            If AppMain.cbTinhTP IsNot Nothing Then
                TenTinh = Converts.ToStr(AppMain.cbTinhTP.Text, "").Trim
            End If

            Dim strMayMS_TT As String
            Dim strMayName_TT As String
            Dim strMayDonVi_TT As String
            With DR
                'Máy
                strMayMS_TT = .Item("MSVT")
                strMayName_TT = .Item("TenVT")
                strMayDonVi_TT = .Item("DVTinh")

                ' Header row of type "M" with all amounts zero; its total and formula cells are
                ' filled at the end through DR1.
                arr = NewRowArr("", STT, strMayMS_TT, strMayName_TT, strMayDonVi_TT, 0, 0, 0, 0, 0, 0, 0, 0, "M", RowIndex, 0, "", "")
                DR1 = _Data.Rows.Add(arr)

                RowIndex += 1
            End With
            Dim GiaGocMay As Double = 0
            Dim NguyenGiaGoc_HT As Double = 0
            Dim NguyenGiaGoc_Goc As Double = 0
            Dim SoCaTrenNam_HT As Double = 0
            Dim HSThuHoi_HT As Double = 0
            Dim CPKhauHao_HT As Double = 0
            Dim CPSuaChua_HT As Double = 0
            Dim CPKhac_HT As Double = 0
            Dim BuChenhLechCPKhauHao As Double = 0
            Dim BuLyMTC As Double
            Dim ThanhTienMTC As Double

            Dim ThanhTienBuGiaMay_TT As Double = 0
            Dim ThanhTienBuNguyenGia As Double = 0
            Dim ThanhTienBuNhanCong As Double = 0
            Dim ThanhTienBuNhienLieu As Double = 0

            Dim arrNC_GiaTrucTieps As String() = Nothing
            Dim arrNL_GiaTrucTieps As String() = Nothing

            'Lấy Thông tin giá cả máy thi công
            Dim MSVT As String = strMayMS_TT
            Dim vbtg_HT As String = _VanBanTinhGiaCM_HT
            Dim _NhanCong_VT As Boolean = True
            Dim _NhanCong_PT As Boolean = True
            Dim _NhienLieu_VT As Boolean = True
            Dim _NhienLieu_PT As Boolean = True
            Dim _ErrorCodeInfo As String = ""
            Dim _TrongLuongCuoc_TTPT As String = AppMain.MyGD.VanBanTinhGiaNCLaiMay
            Dim _Err_MaCongVT As String = ""

            ' Returns the machine norm string for the current basis; the flags and error strings
            ' are passed along with it.
            MayInfo = mMays.GetChuoiDinhMucMay(MSVT, vbtg_HT, _NhanCong_VT, _NhanCong_PT, _
            _NhienLieu_VT, _NhienLieu_PT, _ErrorCodeInfo, _TrongLuongCuoc_TTPT, _Err_MaCongVT)

            ' Parses the norm string into the original price, shifts per year, recovery factor,
            ' cost rates and the raw labour and fuel entry arrays used by the loops below.
            mMays.InitDinhMucMayInfo(MayInfo, NguyenGiaGoc_Goc, SoCaTrenNam_HT, HSThuHoi_HT, CPKhauHao_HT, CPSuaChua_HT, CPKhac_HT, arrNC_GiaTrucTieps, arrNL_GiaTrucTieps)
            ' Caches the norm string on the project only when one was found, so an empty result
            ' never overwrites a stored one.
            If MayInfo <> "" Then
                mMays.ChuoiDinhMucMay(AppMain.MyCT, MSVT, _VanBanTinhGiaCM_HT) = MayInfo
            End If


            Dim DR_BuNguyenGia As DataRow = Nothing

            If CoBuNguyenGia Then

                ' Stored pricing data for the machine; a missing entry is replaced by an empty
                ' hash so every lookup below returns its "0" default.
                Dim VTDinhGia As MiraLio.EtaData.StringHash = DGCollection.DGCollect.VTInfos(MSVT)
                If VTDinhGia Is Nothing Then
                    VTDinhGia = New MiraLio.EtaData.StringHash("")
                End If
                ' The value parsed from the norm string becomes the current original price; the
                ' base value is then reloaded from stored data.
                NguyenGiaGoc_HT = NguyenGiaGoc_Goc
                ' Fallback chain: the basis-suffixed key first, then "NguyenGiaGoc", then
                ' "NguyenGia"; a non-positive value moves to the next key.
                NguyenGiaGoc_Goc = Converts.ToDbl(VTDinhGia.Item("NguyenGiaGoc" & _VanBanTinhGiaCM_Goc, "0", True), 0)
                If NguyenGiaGoc_Goc <= 0 Then
                    NguyenGiaGoc_Goc = Converts.ToDbl(VTDinhGia.Item("NguyenGiaGoc", "0", True), 0)
                End If
                If NguyenGiaGoc_Goc <= 0 Then
                    NguyenGiaGoc_Goc = Converts.ToDbl(VTDinhGia.Item("NguyenGia", "0", True), 0)
                End If
                SoCaTrenNam_HT = Converts.ToDbl(VTDinhGia.Item("SoCaTrenNam", "0", True), 0)
                ' Commas are turned into dots before conversion so a recovery factor written with
                ' a decimal comma still parses.
                HSThuHoi_HT = Converts.ToDbl(VTDinhGia.Item("HSThuHoi", "0", True).Replace(",", "."), 0)
                CPKhauHao_HT = Converts.ToDbl(VTDinhGia.Item("CPKhauHao", "0", True), 0)
                CPSuaChua_HT = Converts.ToDbl(VTDinhGia.Item("CPSuaChua", "0", True), 0)
                CPKhac_HT = Converts.ToDbl(VTDinhGia.Item("CPKhac", "0", True), 0)
                VTDinhGia = Nothing


                'Bù chênh lệch nguyên giá:
                arr = NewRowArr("", "", "", "Bù chênh lệch nguyên giá", "", 0, 0, 0, NguyenGiaGoc_Goc, 0, NguyenGiaGoc_HT, 0, 0, "NG", _
                                RowIndex, 0, "", "")
                DR_BuNguyenGia = _Data.Rows.Add(arr)

                RowIndex += 1

            End If

            Dim TinhGia_NLVL_TT As String
            Dim strTenVT_TP As String = ""
            Dim DVTinh_TP As String = ""
            Dim arrNC_GiaTrucTieps_TL As String() = Nothing
            'Nhân công lái máy
            If AppMain.MyGD.NC_GiaTrucTieps Is Nothing OrElse AppMain.MyGD.NC_GiaTrucTieps.Count <= 0 Then
            Else
                ' Copies the keys of the project's direct labour prices into an array so Filter
                ' can search them by substring; it stays Nothing when there are none.
                ReDim arrNC_GiaTrucTieps_TL(AppMain.MyGD.NC_GiaTrucTieps.Count - 1)
                AppMain.MyGD.NC_GiaTrucTieps.Keys.CopyTo(arrNC_GiaTrucTieps_TL, 0)
            End If

            ThanhTienBuGiaMay_TT = 0
            ThanhTienBuNhanCong = 0

            ' Each labour entry is a ";"-separated string that needs at least seven fields; field
            ' 1 is the labour code and field 2 the norm quantity. Shorter entries are skipped.
            If arrNC_GiaTrucTieps Is Nothing OrElse arrNC_GiaTrucTieps.Length = 0 Then
            Else
                For K As Integer = 0 To arrNC_GiaTrucTieps.Length - 1
                    'Tính giá nhân công
                    arrStr = Split(arrNC_GiaTrucTieps(K), ";")
                    If arrStr.Length >= 7 Then
                        MSNC_TT = arrStr(1).Trim.ToUpper
                        ' Code N0002 produces no row and adds nothing to the base labour cost or
                        ' the total labour quantity.
                        If MSNC_TT = "N0002" Then
                            'Không thu dung công lái máy
                        Else
                            'Được thu dung công lái máy
                            MSNC_HT = MSNC_TT
                            ' Maps the displayed code to the current basis: an N1 prefix becomes
                            ' N2 under "ND2052004", and an N2 prefix becomes N1 under "TT012015"
                            ' or "TT052016". Other bases keep the code.
                            If _VanBanTinhGiaTL_HT = "ND2052004" Then
                                'Mã cũ
                                If MSNC_HT.StartsWith("N1") Then
                                    MSNC_HT = MSNC_HT.Replace("N1", "N2")
                                End If
                            ElseIf _VanBanTinhGiaTL_HT = "TT012015" OrElse _VanBanTinhGiaTL_HT = "TT052016" Then
                                'Mã mới
                                If MSNC_HT.StartsWith("N2") Then
                                    MSNC_HT = MSNC_HT.Replace("N2", "N1")
                                End If
                            End If
                            DGCollection.DGCollect.Get_TenVT_DVTinh(MSNC_HT, strTenVT_TP, DVTinh_TP)

                            SoLuongDinhMuc = Converts.ToDbl(arrStr(2), 0)

                            Dim GiaGocThoLai_TT As Double = 0

                            'Kiểm tra xem có giá riêng của nhân công thì lấy trước
                            With AppMain.MyGD
                                GiaGocThoLai_TT = 0
                                ' Maps the lookup code to the base basis. Only the last branch
                                ' does an extra SpecialGia lookup; every branch then falls back to
                                ' SpecialGia, the collection's base price and finally the
                                ' interpolated wage rounded to whole units.
                                If _VanBanTinhGiaTL_Goc = "ND2052004" Then
                                    'Nghị định 205/2004/NĐ-CP
                                    'Tra theo mã cũ
                                    MSNC_TT = mMays.Get_MSNC_Theo_TT062010(MSNC_TT, MSVT)
                                ElseIf _VanBanTinhGiaTL_Goc = "TT012015" OrElse _VanBanTinhGiaTL_Goc = "TT052016" Then
                                    'Thông tư 01/2015
                                    'Tra theo mã mới
                                    If MSNC_TT.StartsWith("N2") Then
                                        MSNC_TT = MSNC_TT.Replace("N2", "N1")
                                    End If
                                Else
                                    'Bảng lương theo mã cũ
                                    MSNC_TT = mMays.Get_MSNC_Theo_TT062010(MSNC_TT, MSVT)
                                    'Tra giá của nhân công có được chiết toán riêng
                                    GiaGocThoLai_TT = .SpecialGia("GiaGocThoLai_" & MSNC_TT, 0)
                                End If
                                If GiaGocThoLai_TT <= 0 Then
                                    GiaGocThoLai_TT = .SpecialGia("GiaGocThoLai_" & MSNC_TT, 0)
                                End If
                                If GiaGocThoLai_TT <= 0 Then
                                    GiaGocThoLai_TT = DGCollection.DGCollect.GiaGoc(MSNC_TT, 0, "")
                                End If
                                If GiaGocThoLai_TT <= 0 Then
                                    GiaGocThoLai_TT = MiraLio.EtaMath.mMath.Round(DGCollection.DGCollect.NoiSuyGiaGocNC(MSNC_TT, _VanBanTinhGiaTL_Goc, 0, .PCLuuDongTheoLuongTTVung), 0)
                                End If

                                ' Direct-price branch: the displayed base price starts as the
                                ' looked-up price and may be replaced by an entry keyed "LMGOC"
                                ' plus the code between sp_iDataRow separators.
                                If TenTinh = "Lâm Đồngzzz" AndAlso arrNC_GiaTrucTieps_TL IsNot Nothing Then
                                    DonGia_HL = GiaGocThoLai_TT

                                    'Kiểm tra xem có được sửa giá của dự toán được chiết theo LMGOC hay không?
                                    arrStr = Filter(arrNC_GiaTrucTieps_TL.Clone, "LMGOC" & sp_iDataRow & MSNC_TT.Trim.ToUpper & sp_iDataRow)
                                    If arrStr.Length > 0 Then
                                        ' The matched entry's value is ";"-separated: field 0 is
                                        ' the price, and an optional field 1 is a cell on the
                                        ' labour pricing sheet that is appended as a formula after
                                        ' sp_iCell.
                                        arrStr = Split(.NC_GiaTrucTieps(arrStr(0)), ";")
                                        GiaGocThoLai_TT = Converts.ToDbl(arrStr(0), 0)
                                        DonGia_HL = GiaGocThoLai_TT
                                        If arrStr.Length > 1 Then
                                            DonGia_HL = DonGia_HL & sp_iCell & "='Bảng tính giá NC'!" & arrStr(1)
                                        End If
                                    End If
                                Else
                                    ' With auto-interpolation on, the interpolated wage replaces
                                    ' whatever the fallback chain found.
                                    If .TuDongNoiSuyGiaGocNC Then
                                        GiaGocThoLai_TT = MiraLio.EtaMath.mMath.Round(DGCollection.DGCollect.NoiSuyGiaGocNC(MSNC_TT, _VanBanTinhGiaTL_Goc, 0, .PCLuuDongTheoLuongTTVung), 0)
                                    Else
                                        GiaGocThoLai_TT = .SpecialGia("GiaGocThoLai_" & MSNC_TT, 0)
                                        If GiaGocThoLai_TT <= 0 Then
                                            Dim mDonGia As cDonGia = DGCollection.DGCollect("")
                                            If mDonGia.ContainsVT(MSNC_TT) Then
                                                GiaGocThoLai_TT = mDonGia.GiaGoc(MSNC_TT, 0)
                                            End If
                                            mDonGia = Nothing
                                            If GiaGocThoLai_TT <= 0 Then
                                                GiaGocThoLai_TT = MiraLio.EtaMath.mMath.Round(DGCollection.DGCollect.NoiSuyGiaGocNC(MSNC_TT, _VanBanTinhGiaTL_Goc, 0, .PCLuuDongTheoLuongTTVung), 0)
                                            End If
                                            ' Caches the resolved base price in SpecialGia so
                                            ' later machines using the same code reuse it without
                                            ' another lookup.
                                            .SpecialGia("GiaGocThoLai_" & MSNC_TT, 0) = GiaGocThoLai_TT
                                        End If
                                    End If
                                    DonGia_HL = GiaGocThoLai_TT
                                End If

                                ' Only the first base price seen for a code is kept; later
                                ' machines do not overwrite it.
                                If .NCLaiMays_GiaGoc.ContainsKey(MSNC_HT) = False Then
                                    .NCLaiMays_GiaGoc.Add(MSNC_HT, GiaGocThoLai_TT)
                                End If
                                ' Base labour cost and total labour quantity are summed even when
                                ' CoBuNhanCong is False, because the back-solve and the stored
                                ' properties need them.
                                ThanhTienBuNhanCong += SoLuongDinhMuc * GiaGocThoLai_TT

                                dblNgaySDM += SoLuongDinhMuc
                            End With

                            If CoBuNhanCong Then
                                ' Example with formula "=GiaGoc x 1,2", base price 200000 and
                                ' RowIndex 7: the displayed formula becomes "=I8 x 1,2", which
                                ' points at this row's own base-price cell. The evaluated text
                                ' becomes "200000 x 1.2". The factor cell holds the evaluated
                                ' "1,2" value, then sp_iCell, then "=1,2".
                                If CachTinhGiaHTNCLaiMay.Contains("GiaGoc x ") Then
                                    MayInfo = CachTinhGiaHTNCLaiMay
                                    TinhGia_NLVL_TT = CachTinhGiaHTNCLaiMay.Replace("GiaGoc", "I" & CStr(RowIndex + 1))

                                    HeSoDieuChinh = MayInfo.Replace("=GiaGoc x ", "")
                                    MayInfo = MayInfo.Replace("GiaGoc", CStr(GiaGocThoLai_TT))
                                    If MayInfo.StartsWith("=") Then MayInfo = MayInfo.Substring(1)
                                    MayInfo = MayInfo.Replace(",", ".")
                                    GiaHT = Converts.ToDbl(MiraLio.EtaMath.mMath.TinhBieuThuc(MayInfo), 0)
                                    TinhGia_NLVL_TT = CStr(GiaHT) & sp_iCell & TinhGia_NLVL_TT
                                    HeSoDieuChinh = CStr(Converts.ToDbl(MiraLio.EtaMath.mMath.TinhBieuThuc(HeSoDieuChinh.Replace(",", ".")), 0)) & sp_iCell & "=" & HeSoDieuChinh
                                ElseIf CachTinhGiaHTNCLaiMay.Contains("GiaTB x ") Then
                                    MayInfo = CachTinhGiaHTNCLaiMay


                                    'Lấy giá thu dung bình quân
                                    Dim GiaTB_Celling As Double = 0
                                    ' Uses the last sp_iDataRow field of the first match as the
                                    ' average price; when no match is found or the value is zero,
                                    ' the base price is used instead.
                                    MSNC_HL = AppMain.MyGD.GiaTBs_FindByMSVT(MSNC_HT)
                                    If MSNC_HL.Count = 1 Then
                                        arrStr = Split(MSNC_HL(0), sp_iDataRow)
                                        GiaTB_Celling = Converts.ToDbl(arrStr(arrStr.Length - 1), 0)
                                    ElseIf MSNC_HL.Count > 1 Then
                                        arrStr = Split(MSNC_HL(0), sp_iDataRow)
                                        GiaTB_Celling = Converts.ToDbl(arrStr(arrStr.Length - 1), 0)
                                    End If
                                    If GiaTB_Celling = 0 Then
                                        GiaTB_Celling = GiaGocThoLai_TT
                                    End If
                                    TinhGia_NLVL_TT = CachTinhGiaHTNCLaiMay.Replace("GiaTB", CStr(GiaTB_Celling))


                                    HeSoDieuChinh = MayInfo.Replace("=GiaTB x ", "")
                                    MayInfo = MayInfo.Replace("GiaTB", CStr(GiaTB_Celling))
                                    If MayInfo.StartsWith("=") Then MayInfo = MayInfo.Substring(1)
                                    MayInfo = MayInfo.Replace(",", ".")
                                    GiaHT = Converts.ToDbl(MiraLio.EtaMath.mMath.TinhBieuThuc(MayInfo), 0)
                                    TinhGia_NLVL_TT = CStr(GiaHT) & sp_iCell & TinhGia_NLVL_TT
                                    HeSoDieuChinh = CStr(Converts.ToDbl(MiraLio.EtaMath.mMath.TinhBieuThuc(HeSoDieuChinh.Replace(",", ".")), 0)) & sp_iCell & "=" & HeSoDieuChinh

                                ElseIf CachTinhGiaHTNCLaiMay.StartsWith("TheoGiaTBNC:") Then
                                    GiaHT = GiaGocThoLai_TT
                                    'Lấy giá thu dung bình quân
                                    MSNC_HL = AppMain.MyGD.GiaTBs_FindByMSVT(MSNC_HT)
                                    If MSNC_HL.Count = 1 Then
                                        arrStr = Split(MSNC_HL(0), sp_iDataRow)
                                        GiaHT = Converts.ToDbl(arrStr(arrStr.Length - 1), 0)
                                    ElseIf MSNC_HL.Count > 1 Then
                                        arrStr = Split(MSNC_HL(0), sp_iDataRow)
                                        GiaHT = Converts.ToDbl(arrStr(arrStr.Length - 1), 0)
                                    End If
                                    TinhGia_NLVL_TT = CStr(GiaHT)
                                Else

                                    ' Default path: the current wage comes from TinhGiaNC rounded
                                    ' to whole units with a factor of 1. An entry keyed "LM" plus
                                    ' the code may then replace it.
                                    GiaHT = MiraLio.EtaMath.mMath.Round(AppMain.MyGD.TinhGiaNC(MSNC_HT, _VanBanTinhGiaTL_HT, 0, False), 0)
                                    HeSoDieuChinh = "1"
                                    TinhGia_NLVL_TT = CStr(GiaHT)

                                    If arrNC_GiaTrucTieps_TL Is Nothing Then
                                        'Không có phần chỉnh sửa giá của dự toán được chiết theo LM
                                    Else
                                        'Kiểm tra xem có được sửa giá của dự toán được chiết theo LM hay không?
                                        arrStr = Filter(arrNC_GiaTrucTieps_TL.Clone, "LM" & sp_iDataRow & MSNC_HT.Trim.ToUpper & sp_iDataRow)
                                        If arrStr.Length > 0 Then
                                            arrStr = Split(AppMain.MyGD.NC_GiaTrucTieps(arrStr(0)), ";")
                                            GiaHT = Converts.ToDbl(arrStr(0), 0)
                                            TinhGia_NLVL_TT = GiaHT
                                            If arrStr.Length > 1 Then
                                                TinhGia_NLVL_TT = TinhGia_NLVL_TT & sp_iCell & "='Bảng tính giá NC'!" & arrStr(1)
                                            End If
                                        End If
                                    End If
                                End If

                                ' As with base prices, only the first current price per code is
                                ' recorded.
                                If AppMain.MyGD.NCLaiMays.ContainsKey(MSNC_HT) = False Then
                                    AppMain.MyGD.NCLaiMays.Add(MSNC_HT, GiaHT)
                                End If
                                Dim BuDoQuyDoiTyTrong As Double = SoLuongDinhMuc
                                ' Unit difference is current minus base. For example, quantity
                                ' 0.5, base 200000 and current 240000 give 40000 per unit and
                                ' 20000 for the row.
                                BuLyMTC = (GiaHT - GiaGocThoLai_TT)
                                ThanhTienMTC = BuDoQuyDoiTyTrong * BuLyMTC

                                If Co_LamTron_BGCM Then
                                    ThanhTienMTC = BuDoQuyDoiTyTrong * BuLyMTC
                                End If

                                arr = NewRowArr("", "", MSNC_HT, strTenVT_TP, DVTinh_TP, SoLuongDinhMuc, 0, BuDoQuyDoiTyTrong, DonGia_HL, _
                                                HeSoDieuChinh, TinhGia_NLVL_TT, BuLyMTC, ThanhTienMTC, "NC", RowIndex, 0, "", "")
                                ' Records the machine, the input code, the quantity and both
                                ' prices in the project's machine input summary.
                                AppMain.MyGD.May_THNLTL_Add(MSVT, strMayName_TT, strMayDonVi_TT, MSNC_HT, SoLuongDinhMuc, "NC", GiaGocThoLai_TT, GiaHT)

                                _Data.Rows.Add(arr)

                                RowIndex += 1


                                ' Only labour rows that are actually emitted add to the labour
                                ' difference total.
                                ThanhTienBuGiaMay_TT += ThanhTienMTC
                            End If
                        End If


                    End If
                Next
            End If


            Dim MSNL_HT As String

            Dim HeSoPhu As Double = 1
            Dim fHSChayBO As Double
            Dim tlKhauHao As Double
            Dim tlSuaChua As Double

            Dim GiaGocTT As Double
            Dim ThanhTienBG As Double

            'Nhiên liệu, vật liệu luân chuyển
            If arrNL_GiaTrucTieps Is Nothing Then
            Else
                ' Drops every fuel entry containing "ZNL999", using a case-insensitive match.
                arrNL_GiaTrucTieps = Filter(arrNL_GiaTrucTieps, "ZNL999", False, CompareMethod.Text)
                If arrNL_GiaTrucTieps.Length = 0 Then
                Else
                    For k As Integer = 0 To arrNL_GiaTrucTieps.Length - 1
                        arrStr = Split(arrNL_GiaTrucTieps(k), ";")
                        ' Fuel entries use the same layout as labour entries: field 1 is the code
                        ' and field 2 the quantity, which is rounded to six decimals.
                        If arrStr.Length >= 7 Then
                            'Tính giá nhiên liệu vật liệu luân chuyển
                            MSNL_HT = arrStr(1).Trim.ToUpper
                            strTenVT_TP = "" : DVTinh_TP = ""
                            DGCollection.DGCollect.Get_TenVT_DVTinh(MSNL_HT, strTenVT_TP, DVTinh_TP)

                            SoLuongDinhMuc = MiraLio.EtaMath.mMath.Round(Converts.ToDbl(arrStr(2), 0), 6)


                            'Nhiên liệu:
                            GiaGocTT = AppMain.MyGD.SpecialGia("GiaNLGoc_" & MSNL_HT, 0)

                            ' Looks up the project's cached base fuel price first, then the
                            ' collection, caching the collection's value even when it is zero.
                            If GiaGocTT <= 0 Then
                                GiaGocTT = DGCollection.DGCollect.GiaGoc(MSNL_HT, 0, "")
                                AppMain.MyGD.SpecialGia("GiaNLGoc_" & MSNL_HT, 0) = GiaGocTT
                            End If
                            ' When no base fuel price is found, codes Đ, X, D and M get built-in
                            ' values written into the collection. Other codes keep zero, which is
                            ' still written.
                            If GiaGocTT = 0 Then
                                Select Case MSNL_HT
                                    Case "Đ"
                                        GiaGocTT = 895
                                    Case "X"
                                        GiaGocTT = 10000
                                    Case "D"
                                        GiaGocTT = 7182
                                    Case "M"
                                        GiaGocTT = 5000
                                End Select
                                DGCollection.DGCollect.GiaGoc(MSNL_HT, 0, "") = GiaGocTT
                                NeedSaveDonGia = True
                            End If


                            'Hệ số phụ
                            Dim _HSP As Double = Converts.ToDbl(AppMain.MyGD.getProperties().Item("HSPhu_" & MSNL_HT, "0", False), 0)
                            HeSoPhu = _HSP
                            If HeSoPhu = 0 Then
                                HeSoPhu = Converts.ToDbl(DGCollection.DGCollect.VTInfos(MSNL_HT, "HSPhu"), 1)
                            End If
                            If HeSoPhu <> _HSP Then
                                AppMain.MyGD.getProperties().Item("HSPhu_" & MSNL_HT, "", True) = CStr(HeSoPhu)
                            End If

                            ' Base fuel cost is accumulated as quantity × factor × base price
                            ' whether or not fuel rows are emitted; the back-solve subtracts it
                            ' from the machine's base cost.
                            ThanhTienBuNguyenGia += SoLuongDinhMuc * HeSoPhu * GiaGocTT
                            If CoBuNhienLieu Then
                                With AppMain.MyGD
                                    ' Only the four fuel codes have stage prices; any other code
                                    ' gets -1 and so falls back to the base price.
                                    Select Case MSNL_HT
                                        Case "Đ"
                                            GiaHT = .GiaNLHT_Dien
                                        Case "X"
                                            GiaHT = .GiaNLHT_Xang
                                        Case "D"
                                            GiaHT = .GiaNLHT_Diezel
                                        Case "M"
                                            GiaHT = .GiaNLHT_Mazut
                                        Case Else
                                            GiaHT = -1
                                    End Select
                                End With
                                ' The stage's prices are 0 where no current price is set, so the base price is used.
                                If GiaHT <= 0 Then
                                    GiaHT = GiaGocTT
                                End If

                                fHSChayBO = 1
                                tlKhauHao = 0
                                tlSuaChua = 0
                                'Tỷ lệ hao nhớt:
                                MayInfo = CStr(AppMain.DefaultValue("hsBOG_" & MSNL_HT, Nothing))
                                If MayInfo <> "" Then
                                    arrStr = Split(MayInfo, sp_iCell)
                                    If arrStr.Length = 3 Then
                                        fHSChayBO = Converts.ToDbl(arrStr(0), 0)
                                        'Nếu có tỉ lệ hao
                                        If fHSChayBO <> 0 Then
                                            tlKhauHao = Converts.ToDbl(arrStr(1), 0)
                                            tlSuaChua = Converts.ToDbl(arrStr(2), 0)
                                        Else
                                            fHSChayBO = 1
                                        End If
                                    End If

                                End If

                                ' Quantity adjusted by the auxiliary factor; it goes in the column
                                ' where labour rows put their quantity.
                                ThanhTienBG = SoLuongDinhMuc * HeSoPhu

                                ' Only the part of the current price above the two amounts is
                                ' divided. For example, current 20000, amounts 1000 and 500,
                                ' divisor 1.25 and base 15000 give 18500 / 1.25 + 1500 − 15000 =
                                ' 1300 per unit. With the defaults, the result is simply current
                                ' minus base.
                                BuLyMTC = (GiaHT - tlKhauHao - tlSuaChua) / fHSChayBO + tlKhauHao + tlSuaChua - GiaGocTT
                                ThanhTienMTC = ThanhTienBG * BuLyMTC

                                If Co_LamTron_BGCM Then
                                    ThanhTienMTC = ThanhTienBG * BuLyMTC
                                End If

                                arr = NewRowArr("", "", MSNL_HT, strTenVT_TP, DVTinh_TP, SoLuongDinhMuc, HeSoPhu, ThanhTienBG, GiaGocTT, 0, GiaHT, BuLyMTC, ThanhTienMTC, _
                                                "NL", RowIndex, 0, "", "")
                                _Data.Rows.Add(arr)

                                RowIndex += 1

                                AppMain.MyGD.May_THNLTL_Add(MSVT, strMayName_TT, strMayDonVi_TT, MSNL_HT, SoLuongDinhMuc, "NL", GiaGocTT, GiaHT)

                                ThanhTienBuNhienLieu += ThanhTienMTC
                            End If
                        End If
                    Next
                End If
            End If

            ' Runs only after both loops, because the back-solve needs the base labour and fuel
            ' totals.
            If CoBuNguyenGia AndAlso DR_BuNguyenGia IsNot Nothing Then
                'Lấy hao phí nguyên giá
                Dim mHP As ElriNia.cHP = DGCollection.DGCollect.GetHP(MSVT, 0, "")
                If mHP IsNot Nothing Then
                    ' The machine's base cost comes from its cost-breakdown entry; it stays 0 when
                    ' none exists.
                    GiaGocMay = mHP.GiaGoc
                End If
                Dim NguyenGiaHC As Double = NguyenGiaGoc_Goc
                If _TuDongNoiSuyNguyenGiaGoc Then
                    ' A zero combined rate skips the back-solve and keeps the stored original
                    ' price.
                    If CPKhauHao_HT * HSThuHoi_HT + CPSuaChua_HT + CPKhac_HT = 0 Then

                    Else
                        ' Original price = shifts × (machine base cost − base labour − base fuel)
                        ' / combined rate. For example, 250 × (1000000 − 300000 − 200000) / 0.25 =
                        ' 500000000. Negative results are clamped to 0, and only a positive result
                        ' replaces the stored price.
                        NguyenGiaHC = SoCaTrenNam_HT * (GiaGocMay - ThanhTienBuNhanCong - ThanhTienBuNguyenGia) / (CPKhauHao_HT * HSThuHoi_HT + CPSuaChua_HT + CPKhac_HT)
                        If NguyenGiaHC < 0 Then NguyenGiaHC = 0
                    End If
                End If
                If NguyenGiaHC > 0 Then
                    NguyenGiaGoc_Goc = NguyenGiaHC

                End If
                NguyenGiaGoc_Goc = MiraLio.EtaMath.mMath.Round(NguyenGiaGoc_Goc, 0)
                If SoCaTrenNam_HT <> 0 Then
                    ' Original-price difference spread per shift. With rate 0.25, current
                    ' 550000000 and base 500000000 over 250 shifts, it is 50000. The amount stays
                    ' 0 when shifts per year is zero.
                    BuChenhLechCPKhauHao = (CPKhauHao_HT * HSThuHoi_HT + CPSuaChua_HT + CPKhac_HT) * (NguyenGiaGoc_HT - NguyenGiaGoc_Goc) / SoCaTrenNam_HT
                End If
                DR_BuNguyenGia.Item("GiaGoc") = MiraLio.EtaMath.mMath.Round(NguyenGiaGoc_Goc, 0)
                DR_BuNguyenGia.Item("GiaHT") = MiraLio.EtaMath.mMath.Round(NguyenGiaGoc_HT, 0)
                DR_BuNguyenGia.Item("CLGia") = MiraLio.EtaMath.mMath.Round(NguyenGiaGoc_HT - NguyenGiaGoc_Goc, 0)
                DR_BuNguyenGia.Item("BuGia") = MiraLio.EtaMath.mMath.Round(BuChenhLechCPKhauHao, 0)
            End If

            MayInfo = ""
            ' A SUM is written only when at least one child row was added. For example, with the
            ' header at index 5 and three child rows, RowIndex is 9 and the formula spans sheet
            ' rows 7 to 9.
            If RowIndex >= BeginRowBuGia + 2 Then
                MayInfo = "=SUM(" & ABCHex(ColIndex_BuGia) & CStr(BeginRowBuGia + 2) & ":" & ABCHex(ColIndex_BuGia) & CStr(RowIndex) & ")"
            End If
            ' Each component is rounded before adding, so this total can differ slightly from the
            ' rounded sum of the unrounded parts.
            DR1(ColIndex_BuGia) = MiraLio.EtaMath.mMath.Round(BuChenhLechCPKhauHao, 0) + MiraLio.EtaMath.mMath.Round(ThanhTienBuGiaMay_TT, 0) + MiraLio.EtaMath.mMath.Round(ThanhTienBuNhienLieu, 0)
            DR1(ColIndex_MoreInfo) = MayInfo

            With AppMain.MyGD
                MayInfo = MSVT & sp_iDataRow & strMayName_TT & sp_iDataRow & strMayDonVi_TT
                ' Keyed by code, name and unit; the first entry is kept. Its value holds the
                ' total, the header cell address and the three components, separated by ";".
                If .May_BuGias.ContainsKey(MayInfo) = False Then
                    .May_BuGias.Add(MayInfo, CStr(BuChenhLechCPKhauHao + ThanhTienBuGiaMay_TT + ThanhTienBuNhienLieu) & ";" & ABCHex(ColIndex_BuGia) & CStr(BeginRowBuGia + 1) & ";" & CStr(BuChenhLechCPKhauHao) & ";" & CStr(ThanhTienBuGiaMay_TT) & ";" & CStr(ThanhTienBuNhienLieu))
                End If

                ' Total labour quantity and base labour cost for the machine are overwritten on
                ' every call.
                .getProperties().Item("TongSoNC_" & MSVT, "", True) = CStr(dblNgaySDM)

                .getProperties().Item("ChiPhiNCGoc_" & MSVT, "", True) = CStr(ThanhTienBuNhanCong)

            End With

        Catch ex As Exception
            ' Errors are reported and swallowed; rows already added stay in the table and RowIndex
            ' keeps its advanced value.
            Call mEEr.Report(ex, "GridBGCM.FillDataRow", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' True when a labour code already has a row in the labour pricing grid's operator group. An
    ''' empty code counts as priced; missing grid data or any error counts as not priced.
    ''' </summary>
    Private Function DaTinhGiaNCLaiMay(ByVal MSNC As String) As Boolean
        Try
            If MSNC = "" Then
                Return True
            End If
            If My.Forms.Form1.UMainContents1.UHMEditor1.UNhanCong1.GridTinhGiaNC1.Data Is Nothing Then
                Return False
            End If
            ' Single quotes are doubled so a code containing one cannot break the filter
            ' expression.
            Dim DRs As DataRow() = My.Forms.Form1.UMainContents1.UHMEditor1.UNhanCong1.GridTinhGiaNC1.Data.Select("(MSVT='" & MSNC.Replace("'", "''") & "')AND(Nhom='NCLaiMay')")
            If DRs Is Nothing Then
                Return False
            End If
            Return DRs.Length > 0
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
