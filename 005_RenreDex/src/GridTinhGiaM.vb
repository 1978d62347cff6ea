' Builds the cost breakdown of one construction machine shift as rows of a DataTable held by a
' user control. Each amount cell holds a computed value and a spreadsheet formula, joined by
' ConstDefinition.sp_iCell. FillDataRow reads the machine's norm string and appends rows in a
' fixed order: a machine header row, a usage-cost block (depreciation, repair, other), an
' operator-labour block and a fuel block. It then writes the block totals back into the header
' rows it kept. The caller's RowIndex is passed ByRef and advanced by every added row, so formulas
' can refer to other rows by spreadsheet row number RowIndex + 1. Prices and totals are also
' stored in the shared CurentHM object for later export.
Imports BrameNix
Imports RenreDex.Zendaria.EtaData
Imports RenreDex.Zendaria.SumData
Imports MiraLio
Imports RenreDex.Zendaria.Mays

Partial Public Class GridTinhGiaM
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Regulation code for operator labour; the values 'TT012015', 'TT052016', 'TT152019',
    ''' 'TT132021' and 'ND2052004' each change the code conversion or price source used in
    ''' FillDataRow.
    ''' </summary>
    Private _VanBanTinhGiaNCLaiMay As String
    ''' <summary>
    ''' Pricing rule text. An expression containing 'GiaGoc x ' or 'GiaTB x ' is evaluated with the
    ''' price substituted, a 'TheoGiaTBNC:' prefix takes the input average price directly, and
    ''' anything else goes through CurentHM.TinhGiaNC.
    ''' </summary>
    Private _CachTinhGiaHTNCLaiMay As String


    ''' <summary>
    ''' Target table; FillDataRow only appends rows to it and later patches the amount column of
    ''' header rows it kept references to.
    ''' </summary>
    Private _Data As DataTable
    ''' <summary>
    ''' Rounding argument handed to CurentHM.TinhGiaNC when labour is priced by regulation.
    ''' </summary>
    Private TinhGiaCM_Round_CPNL As Integer

    ''' <summary>
    ''' Column index of the amount cell; header totals are written into it after their detail rows
    ''' exist, and mMath.ABCHex turns it into the column letters of the stored price reference.
    ''' </summary>
    Friend ColIndex_ThanhTien As Integer

    ''' <summary>
    ''' Appends the breakdown rows for one machine and returns True, or False when an exception is
    ''' reported. On an exception, rows already added stay in _Data and RowIndex has already moved
    ''' past them.
    ''' </summary>
    Private Function FillDataRow(DR As DataRow, STT As Integer, ByRef RowIndex As Integer) As Boolean
        Dim GiaGoc As Double
        Dim Final_MayTinhTien_SoCa As Double
        Try
            Dim MSVT As String = Trim(DR("MSVT"))
            Dim TenVT As String = DR("TenVT")
            Dim DVTinh As String = DR("DVTinh")

            ' MSVT is trimmed before this check, so a blank or whitespace-only code returns False
            ' before any row is added.
            If MSVT = "" Then Return False
            Dim stemp() As String
            Dim thanhphan As New List(Of String)
            Dim SoLuong, GiaTB, tsk, ThanhTienSuDung As Double
            Dim Final_ThanhTien As String = ""
            Dim ThanhTien, ThanhTienNC As Double
            Dim ChiSoPhu As Double = 1
            Dim NguyenGia As Double = 0
            Dim SoCaNam As Double = 0
            Dim NgayCong As Double = 0
            Dim DMKhauHao As Double = 0
            Dim DMSuaChua As Double = 0
            Dim DMChiPhiKhac As Double = 0

            Dim DMTLs() As String = Nothing
            Dim DMNLs() As String = Nothing
            Dim nlht As String
            Dim infoTen As String = ""
            Dim infoDVT As String = ""
            Dim MaNC As String
            Dim Final_ChiTieuSD_ThanhTien As String
            Dim Final_MayTinhTien_ThanhTien As String
            Dim Final_MMTT_ThanhTien As String
            Dim NguyenGiaMay As String = ""
            Dim NgayCheDoLuongMay As String = ""

            ' Fetches the norm string for the machine; NgayCheDoLuongMay and NguyenGiaMay come
            ' back ByRef, and NguyenGiaMay later keys the purchase-price override and the note
            ' written in the header row.
            Dim ChuoiDMMay As String = Zendaria.Mays.mMays.GetChuoiDinhMucMay(MSVT, CurentHM.VanBanTinhGiaCM, True, True, True, True, NgayCheDoLuongMay, CurentHM.VanBanTinhGiaNCLaiMay, NguyenGiaMay)
            If _VanBanTinhGiaNCLaiMay = "TT012015" OrElse _VanBanTinhGiaNCLaiMay = "TT052016" Then 'Neu tính theo TT05/2016 thì chuyển đổi sang N1, (UPDATE 08/05/2018)

                ' Only strings containing ';N2' or 'NLX' are converted; the part after the first
                ' '///' is rewritten and rejoined, so the rest of the string is kept.
                If ChuoiDMMay.Contains(";N2") Or ChuoiDMMay.Contains("NLX") Then
                    stemp = Split(ChuoiDMMay, "///")
                    If stemp.Length > 1 Then
                        stemp(1) = AutoConvertNCTheoVanBan(_VanBanTinhGiaNCLaiMay, stemp(1), MSVT, TenVT)
                        ChuoiDMMay = Join(stemp, "///")
                    End If
                End If

            End If

            ' Parses the norm string into purchase price, shifts per year, working days, the three
            ' rate fractions, and the labour (DMTLs) and fuel (DMNLs) entry arrays.
            InitDinhMucMayInfo(ChuoiDMMay, NguyenGia, SoCaNam, NgayCong, DMKhauHao, DMSuaChua, DMChiPhiKhac, DMTLs, DMNLs)
            ' A purchase price stored in CurentHM.NguyenGiaMay under this text replaces the parsed
            ' one.
            If CurentHM.NguyenGiaMay.Contains(NguyenGiaMay) Then NguyenGia = CDbl(CurentHM.NguyenGiaMay(NguyenGiaMay))

            If ChuoiDMMay <> "" Then
                ' Caches the possibly converted norm string for this estimate, machine and
                ' regulation; an empty string is not stored.
                ChuoiDinhMucMay(MyCT, MSVT, CurentHM.VanBanTinhGiaCM) = ChuoiDMMay
            End If

            ' nHSPhu counts all labour entries, including ones later skipped for having fewer than
            ' seven fields.
            Dim nHSPhu As Integer = 0
            If DMTLs IsNot Nothing Then
                nHSPhu = DMTLs.Length
            End If

            Dim nnlht As Integer = 0
            If DMNLs IsNot Nothing Then
                nnlht = DMNLs.Length
            End If

            Dim ts1, ts2, ts3 As Double

            Dim iRow0 As Integer
            ' For machines coded 'QM', the purchase price is replaced by the total fuel cost: fuel
            ' entries are priced here as in the fuel block below, summed into ts1 and used as
            ' NguyenGia, with NgayCong forced to 1.
            If MSVT.StartsWith("QM") Then '(14/03/2018)
                ts1 = 0
                If DMNLs Is Nothing = False AndAlso DMNLs.Length > 0 Then
                    For i As Integer = 0 To DMNLs.Length - 1
                        stemp = Split(DMNLs(i), ";")
                        nlht = stemp(1).Trim.ToUpper
                        SoLuong = Converts.ToDbl(stemp(2), 0)
                        ChiSoPhu = Converts.ToDbl(DGCollect.VTInfos(nlht, "HSPhu"), 1)
                        ' 'ZNL999' is priced as a percentage of the fuel cost summed so far:
                        ' quantity 2, factor 1 and 500000 of earlier fuel give 2 * 1 * 500000 /
                        ' 100 = 10000.
                        If nlht = "ZNL999" Then
                            tsk = ts1
                            ThanhTienSuDung = SoLuong * ChiSoPhu * tsk / 100
                        Else
                            ' Price lookup order is a special price 'GiaNLHT_<code>', then the
                            ' estimate's own price for the four fixed codes, then DGCollect's base
                            ' price. A value of -1 means not found at each step, so a fixed-code
                            ' field that is itself -1 also falls through to the base price.
                            tsk = CurentHM.SpecialGia("GiaNLHT_" & nlht, -1)
                            If tsk = -1 Then
                                Select Case nlht
                                    Case "Đ"
                                        tsk = CurentHM.GiaNLHT_Dien
                                    Case "X"
                                        tsk = CurentHM.GiaNLHT_Xang
                                    Case "D"
                                        tsk = CurentHM.GiaNLHT_Diezel
                                    Case "M"
                                        tsk = CurentHM.GiaNLHT_Mazut
                                End Select
                            End If
                            If tsk = -1 Then tsk = DGCollect.GiaGoc(nlht, 0, "")
                            ThanhTienSuDung = SoLuong * ChiSoPhu * tsk
                        End If
                        ts1 = ts1 + ThanhTienSuDung
                    Next
                End If

                NguyenGia = ts1
                ' Points at the fuel header row. The machine row is iRow0, the usage header is +1,
                ' the three rate rows are +2..+4, the labour header is +5 and the labour rows
                ' start at +6. The fuel header therefore lands at spreadsheet row iRow0 + 7 +
                ' nHSPhu, provided each labour entry yields a row.
                Final_ThanhTien = "=J" & CStr(RowIndex + 7 + nHSPhu) '(17/02/2018)
                NgayCong = 1
            End If


            ' iRow0 keeps the machine row's index; the rate-row formulas read purchase price from
            ' column G and shifts per year from column H of spreadsheet row iRow0 + 1.
            iRow0 = RowIndex


            Dim DRKK As DataRow 'TINH GIA KHAU KHAU HAO, SUA CHUA, MSVT, TEN, DVT
            ' The cell holds value, separator and formula when a formula exists, otherwise the
            ' bare value.
            If Final_ThanhTien <> "" Then
                Final_ThanhTien = CStr(NguyenGia) & ConstDefinition.sp_iCell & Final_ThanhTien
            Else
                Final_ThanhTien = CStr(NguyenGia)
            End If
            ' Header row of group 'M'; its amount is left 0 here and filled at the end once the
            ' three block totals are known.
            DRKK = _Data.Rows.Add(NewRowArr("", STT, MapFileMaMayTT.GetMaTT(DR.Item("MSVT"), CurentHM.MaMayTheoTT), DR.Item("TenVT"), DR.Item("DVTinh"), "", Final_ThanhTien, CStr(SoCaNam), "", "", "M", RowIndex, 0, "", "ApDungVanBan: " & NguyenGiaMay)) 'Nhóm M: MayThietBi
            RowIndex += 1

            Dim iRow_CPKKH As Integer = RowIndex
            ts1 = 0 'TinhGiaCPKhauHao
            ts2 = 0 'TinhGiaCPSuaChua
            ts3 = 0
            ThanhTien = 0
            ' With SoCaNam zero, all three costs stay 0 and no division happens. Example:
            ' NguyenGia 500000000, DMKhauHao 0.12, NgayCong 1 and SoCaNam 250 give ts1 = 240000;
            ' DMSuaChua 0.05 gives ts2 = 100000.
            If SoCaNam <> 0 Then
                ts1 = NguyenGia * NgayCong * DMKhauHao / SoCaNam  'TinhGiaCPKhauHao
                ts2 = NguyenGia * DMSuaChua / SoCaNam  'TinhGiaCPSuaChua
                ts3 = NguyenGia * DMChiPhiKhac / SoCaNam
                ThanhTien = ts1 + ts2 + ts3
            End If

            Final_ChiTieuSD_ThanhTien = ""
            ' The usage header is at spreadsheet row iRow_CPKKH + 1, so its three detail rows are
            ' rows +2 to +4.
            Final_ChiTieuSD_ThanhTien = "=SUM(J" & iRow_CPKKH + 2 & ":J" & iRow_CPKKH + 4 & ")"
            ' When the estimate rounds, only the block total is rounded, both in the value and,
            ' through ROUND(...;digits), in the formula; the detail rows keep full precision.
            If MyCT.IsRound = True Then
                ThanhTien = MiraLio.EtaMath.mMath.Round(ThanhTien, MyCT.Round_ThanhTien)
                Final_ChiTieuSD_ThanhTien = "=ROUND(SUM(J" & iRow_CPKKH + 2 & ":J" & iRow_CPKKH + 4 & ")" & ";" & MyCT.Round_ThanhTien & ")"
            End If
            _Data.Rows.Add(NewRowArr("", "", "", "- Chỉ tiêu sử dụng", "", "", "", "", "", CStr(ThanhTien) & ConstDefinition.sp_iCell & Final_ChiTieuSD_ThanhTien, "CT0", RowIndex, 0, "", ""))
            RowIndex += 1


            Final_ChiTieuSD_ThanhTien = "=G" & CStr(iRow0 + 1) & "*" & "F" & CStr(RowIndex + 1) & "*I" & CStr(RowIndex + 1) & "/" & "H" & CStr(iRow0 + 1) & "/100"
            _Data.Rows.Add(NewRowArr("", "", "CPKhauHao", "  + Định mức khấu hao", "%", CStr(100 * DMKhauHao), "", "", CStr(NgayCong), ts1 & ConstDefinition.sp_iCell & Final_ChiTieuSD_ThanhTien, "CT", RowIndex, 0, "", ""))
            RowIndex += 1

            ' Same pattern without the working-days factor, matching ts2 here and ts3 in the next
            ' row.
            Final_ChiTieuSD_ThanhTien = "=G" & CStr(iRow0 + 1) & "*" & "F" & CStr(RowIndex + 1) & "/" & "H" & CStr(iRow0 + 1) & "/100"
            _Data.Rows.Add(NewRowArr("", "", "CPSuaChua", "  + Định mức sửa chữa", "%", CStr(100 * DMSuaChua), "", "", "", ts2 & ConstDefinition.sp_iCell & Final_ChiTieuSD_ThanhTien, "CT", RowIndex, 0, "", ""))
            RowIndex += 1

            Final_ChiTieuSD_ThanhTien = "=G" & CStr(iRow0 + 1) & "*" & "F" & CStr(RowIndex + 1) & "/" & "H" & CStr(iRow0 + 1) & "/100"
            _Data.Rows.Add(NewRowArr("", "", "CPKhac", "  + Định mức chi phí khác", "%", CStr(100 * DMChiPhiKhac), "", "", "", ts3 & ConstDefinition.sp_iCell & Final_ChiTieuSD_ThanhTien, "CT", RowIndex, 0, "", ""))

            RowIndex += 1

            '01.NHAN CONG LAI MAY
            Dim iRow_NCLaiMay As Integer = RowIndex
            ' Labour header row; its total is patched in after the loop.
            Dim rowsNC As DataRow = _Data.Rows.Add(NewRowArr("", "", "", "- Nhân công lái máy", "", "", "", "", "", "", "NC0", RowIndex, 0, "", ""))
            RowIndex += 1

            Dim IsCanHSPhu As Boolean = False
            ThanhTienNC = 0

            Dim SoCaNL As Double
            Dim GiaNC As Double
            Dim BieuThuc As String
            If DMTLs IsNot Nothing Then
                For i As Integer = 0 To DMTLs.Length - 1
                    stemp = Split(DMTLs(i), ";")
                    ' Entries with fewer than seven fields are skipped and get no row.
                    If stemp.Length >= 7 Then
                        infoTen = ""
                        infoDVT = ""
                        GiaNC = 0
                        IsCanHSPhu = False
                        nlht = stemp(1).Trim.ToUpper
                        SoCaNL = Converts.ToDbl(stemp(2), 0)

                        MaNC = nlht
                        ' For these two regulations the labour item is taken from the TT152019NC
                        ' list; for TT132021, getListNC is first called with that file name on
                        ' every entry. A found item is cached in CurentHM.NhanCongs under the
                        ' original code.
                        If _VanBanTinhGiaNCLaiMay = "TT152019" OrElse _VanBanTinhGiaNCLaiMay = "TT132021" Then
                            If _VanBanTinhGiaNCLaiMay = "TT132021" Then
                                'Thay đổi ND41 hiệu lực từ 15/02/2022.
                                Dim fileND41 As String = "TT132021NC.xls"
                                TT152019NC.getListNC(fileND41)
                            End If

                            Dim nob As cNhanCong = TT152019NC.GetNC(nlht) 'Lấy từ current list.
                            If nob IsNot Nothing Then
                                If CurentHM.NhanCongs.ContainsKey(nlht) = False Then
                                    CurentHM.NhanCongs.Add(nlht, nob)
                                End If
                            End If
                        End If

                        ' GiaNC was reset to 0 for this entry, so this block runs only for codes
                        ' not yet cached. Its result is cached at the end, so a repeated code
                        ' skips the whole computation and reuses the cached price.
                        If GiaNC = 0 AndAlso Not CurentHM.NhanCongs.ContainsKey(nlht) Then
                            If String.IsNullOrEmpty(infoTen) AndAlso String.IsNullOrEmpty(infoDVT) Then DGCollect.Get_TenVT_DVTinh(MaNC, infoTen, infoDVT)
                            If infoTen = "" Then
                                ' A name found only in the estimate's own info sets IsCanHSPhu,
                                ' which later makes the estimate's 'GiaHT.' price take over.
                                infoTen = MyCT.Infos("TenVT." & MaNC, "", False)
                                infoDVT = MyCT.Infos("DVTinh." & MaNC, "", False)
                                If infoTen <> "" Then IsCanHSPhu = True
                            End If

                            ' Base price is the special 'GiaGocThoLai_' price when it is positive,
                            ' otherwise DGCollect's base price.
                            GiaGoc = CurentHM.SpecialGia("GiaGocThoLai_" & nlht, 0)
                            If GiaGoc <= 0 Then GiaGoc = DGCollect.GiaGoc(nlht, 0, "")

                            If _CachTinhGiaHTNCLaiMay.Contains("GiaGoc x ") Then
                                'Chỉ tính theo giá gốc
                                BieuThuc = _CachTinhGiaHTNCLaiMay
                                ' Substitutes the price, drops a leading '=' and turns commas into
                                ' dots before evaluation; '=GiaGoc x 1,2' with GiaGoc 250000
                                ' becomes '250000 x 1.2'.
                                BieuThuc = BieuThuc.Replace("GiaGoc", CStr(GiaGoc))
                                If BieuThuc.StartsWith("=") Then BieuThuc = BieuThuc.Substring(1)
                                BieuThuc = BieuThuc.Replace(",", ".")

                                GiaNC = Converts.ToDbl(MiraLio.EtaMath.mMath.TinhBieuThuc(BieuThuc), 0)


                            ElseIf _CachTinhGiaHTNCLaiMay.Contains("GiaTB x ") Then
                                'Chỉ tính theo giá TB
                                BieuThuc = _CachTinhGiaHTNCLaiMay
                                'Lấy từ giá TB đầu vào.==============================================>
                                GiaTB = 0
                                ' The average price is the last sp_iDataRow field of the first
                                ' match; with no match or a zero value it falls back to GiaGoc.
                                thanhphan = CurentHM.GiaTBs_FindByMSVT(MaNC)
                                If thanhphan.Count = 1 Then
                                    stemp = Split(thanhphan(0), ConstDefinition.sp_iDataRow)
                                    GiaTB = Converts.ToDbl(stemp(stemp.Length - 1), 0)
                                ElseIf thanhphan.Count > 1 Then
                                    'Lấy giá đầu tiên.
                                    stemp = Split(thanhphan(0), ConstDefinition.sp_iDataRow)
                                    GiaTB = Converts.ToDbl(stemp(stemp.Length - 1), 0)
                                End If
                                'Lấy từ gía gốc nếu không có trong gía TB.==========================>
                                If GiaTB = 0 Then
                                    GiaTB = GiaGoc
                                End If
                                '===================================================================<


                                BieuThuc = BieuThuc.Replace("GiaTB", CStr(GiaTB))
                                If BieuThuc.StartsWith("=") Then BieuThuc = BieuThuc.Substring(1)
                                BieuThuc = BieuThuc.Replace(",", ".")

                                GiaNC = Converts.ToDbl(MiraLio.EtaMath.mMath.TinhBieuThuc(BieuThuc), 0)

                            ElseIf _CachTinhGiaHTNCLaiMay.StartsWith("TheoGiaTBNC:") Then

                                GiaNC = 0
                                ' Uses the first matching input average price as it is, or 0 when
                                ' there is none; a 0 is replaced later by the estimate's price.
                                thanhphan = CurentHM.GiaTBs_FindByMSVT(MaNC)
                                If thanhphan.Count = 1 Then
                                    stemp = Split(thanhphan(0), ConstDefinition.sp_iDataRow)
                                    GiaNC = Converts.ToDbl(stemp(stemp.Length - 1), 0)
                                ElseIf thanhphan.Count > 1 Then
                                    'Lấy giá đầu tiên.
                                    stemp = Split(thanhphan(0), ConstDefinition.sp_iDataRow)
                                    GiaNC = Converts.ToDbl(stemp(stemp.Length - 1), 0)
                                End If

                            Else
                                ' MaNC is rewritten to the grade family of the chosen regulation
                                ' (N1 to N2 for ND2052004, N2 to N1 for TT012015 and TT052016),
                                ' and its name is fetched again; the cache key stays nlht.
                                If _VanBanTinhGiaNCLaiMay = "ND2052004" Then 'ND-06/2008
                                    If MaNC.StartsWith("N1") Then
                                        MaNC = MaNC.Replace("N1", "N2")
                                        DGCollect.Get_TenVT_DVTinh(MaNC, infoTen, infoDVT)
                                    End If
                                ElseIf _VanBanTinhGiaNCLaiMay = "TT012015" OrElse _
                                    _VanBanTinhGiaNCLaiMay = "TT052016" Then
                                    'Lấy TT05/2016, TT01/2015
                                    If MaNC.StartsWith("N2") Then
                                        MaNC = MaNC.Replace("N2", "N1")
                                        DGCollect.Get_TenVT_DVTinh(MaNC, infoTen, infoDVT)
                                    End If
                                End If
                                GiaNC = CurentHM.TinhGiaNC(MaNC, _VanBanTinhGiaNCLaiMay, TinhGiaCM_Round_CPNL, True)
                            End If

                            'Chưa tìm được ma trên Nhancong table.====================>
                            If CurentHM.NhanCongs.ContainsKey(nlht) = False Then
                                ' Caches the computed item under the original code nlht, so later
                                ' lookups of that code find it.
                                Dim nob As New cNhanCong
                                nob.MaHieu = nlht
                                nob.Ten = infoTen
                                nob.DonVi = infoDVT
                                nob.Gia = GiaNC
                                CurentHM.NhanCongs.Add(nlht, nob)
                            End If
                            '=========================================!<

                        End If


                        'Xet so hang co trong CSDL Custom.
                        If CurentHM.NhanCongs.ContainsKey(nlht) Then
                            ' A cached cNhanCong supplies name, unit and price; any other cached
                            ' value is converted and used as the price itself.
                            Dim onc As Object = CurentHM.NhanCongs(nlht)
                            If TypeOf onc Is cNhanCong Then
                                infoTen = onc.Ten
                                infoDVT = onc.DonVi
                                GiaNC = onc.Gia 'Nhan the gia tu CSDLCustom. Khong tinh-xet thue (23/08/2018)
                            Else
                                'Rarely
                                GiaNC = onc
                            End If
                        End If


                        ' An entry whose name came from the estimate takes its price from there
                        ' (IsCanHSPhu is set per entry). A price of zero or less has the same
                        ' fallback.
                        If IsCanHSPhu Or GiaNC <= 0 Then GiaNC = Converts.ToDbl(MyCT.Infos("GiaHT." & MaNC, "", False), 0) 'Bổ sung lấy giá theo Dtoan.

                        ' NCLaiMays keeps the first price seen for each (possibly converted) code;
                        ' later prices do not overwrite it.
                        If CurentHM.NCLaiMays.ContainsKey(MaNC) = False Then CurentHM.NCLaiMays.Add(MaNC, GiaNC)

                        ' The block total and the total shift count accumulate per entry; the
                        ' shifts end up in the 'TongSoNC_' property.
                        ThanhTienNC = ThanhTienNC + SoCaNL * GiaNC
                        Final_MayTinhTien_SoCa += SoCaNL

                        ' The row formula is quantity (F) times price (G) on the row's own
                        ' spreadsheet row.
                        Final_MayTinhTien_ThanhTien = "=" & "F" & CStr(RowIndex + 1) & "*" & "G" & CStr(RowIndex + 1)
                        _Data.Rows.Add(NewRowArr("", "", MaNC, "  + " & infoTen, infoDVT, SoCaNL, GiaNC, "", "", CStr(SoCaNL * GiaNC) & ConstDefinition.sp_iCell & Final_MayTinhTien_ThanhTien, "NC", RowIndex, 0, "", ""))

                        'Bổ sung bảng giá trực tiếp để xuất file báo giá.
                        CurentHM.May_THNLTL_Add(MSVT, TenVT, DVTinh, MaNC, SoCaNL, "NC", GiaGoc, GiaNC)

                        RowIndex += 1
                    End If
                Next
            End If


            ' After the loop, RowIndex equals the spreadsheet row of the last labour row, so the
            ' range runs from the row after the header to the last entry.
            Final_MayTinhTien_ThanhTien = "=SUM(J" & iRow_NCLaiMay + 2 & ":J" & RowIndex & ")"
            If MyCT.IsRound = True Then
                ThanhTienNC = MiraLio.EtaMath.mMath.Round(ThanhTienNC, MyCT.Round_ThanhTien)
                Final_MayTinhTien_ThanhTien = "=ROUND(SUM(J" & iRow_NCLaiMay + 2 & ":J" & RowIndex & ")" & ";" & MyCT.Round_ThanhTien & ")"
            End If
            '-------------------------------------------------------------------------
            rowsNC(ColIndex_ThanhTien) = ThanhTienNC & ConstDefinition.sp_iCell & Final_MayTinhTien_ThanhTien


            '04: NHIEN LIEU.
            Dim iRow_NhienLieu As Integer = RowIndex
            Dim rowsNL As DataRow = _Data.Rows.Add(NewRowArr("", "", "", "- Nhiên liệu", "", "", "", "", "", "", "NL0", RowIndex, 0, "", ""))
            RowIndex += 1

            'MMTT----------------------------------------------
            ts1 = 0
            ChiSoPhu = 1
            '-------------------------------------------------
            If DMNLs Is Nothing = False AndAlso DMNLs.Length > 0 Then

                For i As Integer = 0 To DMNLs.Length - 1
                    stemp = Split(DMNLs(i), ";")
                    nlht = stemp(1).Trim.ToUpper

                    DGCollect.Get_TenVT_DVTinh(nlht, infoTen, infoDVT)

                    SoLuong = Converts.ToDbl(stemp(2), 0)

                    ' Multiplier order is the estimate's 'HSPhu_<code>' property when positive,
                    ' otherwise DGCollect's 'HSPhu' info, with 1 as the default.
                    ChiSoPhu = Converts.ToDbl(CurentHM.getProperties().Item("HSPhu_" & nlht, CStr(0), False), 0)
                    If ChiSoPhu <= 0 Then ChiSoPhu = Converts.ToDbl(DGCollect.VTInfos(nlht, "HSPhu"), 1) 'Chi so phu mac dinh 1.0

                    If nlht = "ZNL999" Then
                        tsk = ts1
                        ' For 'ZNL999', the price cell shows the sum of the fuel rows above it;
                        ' when it is the first fuel row there is nothing to sum, so the formula is
                        ' left empty.
                        If RowIndex = iRow_NhienLieu + 1 Then 'Truong hop M khong co ZNL
                            Final_ThanhTien = ""
                        Else
                            Final_ThanhTien = "=SUM(Jz1:Jz2)".Replace("z1", CStr(iRow_NhienLieu + 2)).Replace("z2", CStr(RowIndex))
                        End If
                        ThanhTienSuDung = SoLuong * ChiSoPhu * tsk / 100
                        ' The percentage row's formula divides by 100; the ordinary one below does
                        ' not.
                        Final_MMTT_ThanhTien = "=Fz*Gz*Iz/100".Replace("z", CStr(RowIndex + 1))
                    Else
                        GiaGoc = DGCollect.GiaGoc(nlht, 0, "")
                        tsk = CurentHM.SpecialGia("GiaNLHT_" & nlht, -1)
                        If tsk = -1 Then
                            Select Case nlht
                                Case "Đ"
                                    tsk = CurentHM.GiaNLHT_Dien
                                Case "X"
                                    tsk = CurentHM.GiaNLHT_Xang
                                Case "D"
                                    tsk = CurentHM.GiaNLHT_Diezel
                                Case "M"
                                    tsk = CurentHM.GiaNLHT_Mazut
                            End Select
                        End If
                        If tsk = -1 Then tsk = DGCollect.GiaGoc(nlht, 0, "")

                        Final_ThanhTien = ""
                        ThanhTienSuDung = SoLuong * ChiSoPhu * tsk
                        Final_MMTT_ThanhTien = "=Fz*Gz*Iz".Replace("z", CStr(RowIndex + 1))
                    End If
                    ts1 = ts1 + ThanhTienSuDung
                    _Data.Rows.Add(NewRowArr("", "", nlht, "  + " & infoTen, infoDVT, SoLuong, tsk & ConstDefinition.sp_iCell & Final_ThanhTien, "", ChiSoPhu, ThanhTienSuDung & ConstDefinition.sp_iCell & Final_MMTT_ThanhTien, "NL", RowIndex, 0, "", "")) 'Nhom NL: NhienLieu
                    'Bổ sung bảng giá trực tiếp để xuất file báo giá.
                    CurentHM.May_THNLTL_Add(MSVT, TenVT, DVTinh, nlht, SoLuong, "NL", GiaGoc, tsk)

                    RowIndex += 1
                Next
            End If

            Final_MMTT_ThanhTien = "=SUM(J" & CStr(iRow_NhienLieu + 2) & ":J" & RowIndex & ")"
            If MyCT.IsRound = True Then
                ts1 = MiraLio.EtaMath.mMath.Round(ts1, MyCT.Round_ThanhTien)
                Final_MMTT_ThanhTien = "=ROUND(SUM(J" & CStr(iRow_NhienLieu + 2) & ":J" & RowIndex & ")" & ";" & MyCT.Round_ThanhTien & ")"
            End If
            rowsNL(ColIndex_ThanhTien) = ts1 & ConstDefinition.sp_iCell & Final_MMTT_ThanhTien


            ' The machine total is the sum of the usage, labour and fuel header cells.
            Final_ThanhTien = "=J" & iRow_CPKKH + 1 & "+J" & iRow_NCLaiMay + 1 & "+J" & iRow_NhienLieu + 1


            'Xu ly lam tron cho ThanhTien.
            Dim ThanhTien_MMTT As Double
            ' The value is the sum of the three block totals, each already rounded when rounding
            ' is on, then rounded again as a whole.
            ThanhTien_MMTT = ThanhTien + ThanhTienNC + ts1
            If MyCT.IsRound = True Then
                ThanhTien_MMTT = MiraLio.EtaMath.mMath.Round(ThanhTien_MMTT, MyCT.Round_ThanhTien)
                Final_ThanhTien = "=ROUND(J" & iRow_CPKKH + 1 & "+J" & iRow_NCLaiMay + 1 & "+J" & iRow_NhienLieu + 1 & ";" & MyCT.Round_ThanhTien & ")"
            End If
            ' Only now is the machine header's amount filled.
            DRKK(ColIndex_ThanhTien) = ThanhTien_MMTT & ConstDefinition.sp_iCell & Final_ThanhTien


            'Cất thông tin giá dự toán.
            With CurentHM
                Dim ThanhTienM2 As Double
                ' The key is code, name and unit joined by sp_iDataRow, so the same code with a
                ' different name or unit gets its own entry.
                Dim MayElement As String = MSVT & ConstDefinition.sp_iDataRow & TenVT & ConstDefinition.sp_iDataRow & DVTinh
                Dim MayGia As String
                ThanhTienM2 = ThanhTien_MMTT
                ' Stored as '<value>;<column letters><row>', pointing at the machine row's amount
                ' cell; with SoCaNam zero the value part is forced to 0.
                MayGia = ThanhTienM2 & ";" & mMath.ABCHex(ColIndex_ThanhTien) & CStr(iRow0 + 1)
                If SoCaNam = 0 Then
                    MayGia = CStr(0) & ";" & mMath.ABCHex(ColIndex_ThanhTien) & CStr(iRow0 + 1)
                End If

                ' Inserts or overwrites, so recomputing a machine replaces its earlier price.
                If .May_GiaTrucTieps.ContainsKey(MayElement) Then
                    .May_GiaTrucTieps(MayElement) = MayGia
                Else
                    .May_GiaTrucTieps.Add(MayElement, MayGia)
                End If

                .getProperties().Item("TongSoNC_" & MSVT, "", True) = CStr(Final_MayTinhTien_SoCa)

            End With

            FillDataRow = True

        Catch ex As Exception
            ' Errors are reported and turned into a False result instead of being raised to the
            ' caller.
            mEEr.Report(ex, "GridTinhGiaM.FillDataRow", "", Nothing)
            FillDataRow = False
        End Try
    End Function

    ''' <summary>
    ''' Runs FillData and then Draw, in that order.
    ''' </summary>
    Public Sub FillAndDraw()
        FillData()
        Draw()
    End Sub


End Class
