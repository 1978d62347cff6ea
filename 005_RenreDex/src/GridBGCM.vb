' Builds the machine price-difference grid. FillDataRow appends one machine row to _Data, then its
' difference rows: original value ("NG"), operator labor ("NC") and fuel ("NL"). It then writes
' the machine's total and a spreadsheet SUM formula over those rows. Prices come from
' AppMain.CurentHM, the DGCollect collections and the norm string from mMays, and several resolved
' prices are cached back into the project so later machines reuse them. The original-value row is
' added first but completed last, because its back-solved base value needs the labor and fuel base
' totals. The version codes, calculation mode and column indexes are read from the fields, so they
' must be set before FillDataRow runs.
Imports SpreadsheetGear
Imports MiraLio
Imports BrameNix
Imports MiraLio.EtaData
Imports MiraLio.EtaMath
Imports BrameNix.mFile
Imports BrameNix.mEEr
Imports BrameNix.ConstDefinition
Imports RenreDex.Zendaria.Mays
Imports RenreDex.Zendaria.MayBeans

Partial Public Class GridBGCM
    Inherits UserControl

#Region "Executing Define"

    ''' <summary>
    ''' _VanBanTinhGiaTL_Goc decides how each labor code is mapped and priced on the base side.
    ''' "ND2052004", "TT012015" and "TT052016" each take their own branch, and any other value goes
    ''' through Get_MSNC_Theo_TT062010.
    ''' </summary>
    Private _VanBanTinhGiaTL_Goc As String
    ''' <summary>
    ''' _VanBanTinhGiaTL_HT drives the N1/N2 prefix swap on current-side labor codes. For "TT152019"
    ''' or "TT132021" it switches labor names and current prices to TT152019NC and the project's
    ''' NhanCongs; it is also passed into the norm lookup.
    ''' </summary>
    Private _VanBanTinhGiaTL_HT As String

    ''' <summary>
    ''' _VanBanTinhGiaCM_Goc is appended to the "NguyenGiaGoc" key when reading a machine's base
    ''' original value. _VanBanTinhGiaCM_HT selects the norm string fetched and cached through
    ''' mMays.
    ''' </summary>
    Private _VanBanTinhGiaCM_Goc As String
    Private _VanBanTinhGiaCM_HT As String

    ''' <summary>
    ''' Receives every row FillDataRow creates, in the column order NewRowArr builds. A row's data
    ''' index plus one is used as its spreadsheet row number.
    ''' </summary>
    Private _Data As DataTable

    ''' <summary>
    ''' Names how current operator labor prices are computed. It is tested for "GiaGoc x ", then
    ''' "GiaTB x ", then the "TheoGiaTBNC:" prefix. It must not be Nothing when labor rows are
    ''' requested, or Contains throws and the rest of the machine goes to the Catch.
    ''' </summary>
    Private CachTinhGiaHTNCLaiMay As String
    Private Co_LamTron_BGCM As Boolean
    ''' <summary>
    ''' Set to True when a fuel base price had to be filled in and written into DGCollect, meaning
    ''' the price collection changed.
    ''' </summary>
    Private NeedSaveDonGia As Boolean
    ''' <summary>
    ''' Enables back-solving the base original value from the machine's overall base price minus its
    ''' labor and fuel base totals.
    ''' </summary>
    Private _TuDongNoiSuyNguyenGiaGoc As Boolean

    ''' <summary>
    ''' ColIndex_BuGia serves both as a DataRow column index and, through ABCHex, as the spreadsheet
    ''' column letter, so the grid column and sheet column must line up. ColIndex_MoreInfo receives
    ''' the SUM formula.
    ''' </summary>
    Friend ColIndex_BuGia As Integer
    Friend ColIndex_MoreInfo As Integer

#End Region

#Region "Create data rows"

    ''' <summary>
    ''' Appends one machine (code, name and unit taken from DR) and its difference rows to _Data,
    ''' advancing RowIndex by one per added row. The flags skip the original-value, labor or fuel
    ''' rows. Labor and fuel base totals are still accumulated, because the original-value
    ''' calculation and the saved properties need them.
    ''' </summary>
    Private Sub FillDataRow(ByVal DR As DataRow, ByVal STT As Integer, ByRef RowIndex As Integer,
                            Optional ByVal CoBuNguyenGia As Boolean = True, Optional ByVal CoBuNhanCong As Boolean = True, Optional ByVal CoBuNhienLieu As Boolean = True)

        Dim GiaHT_TP As Double

        Try
            Dim mArr0 As Object()
            Dim Info As String = ""
            Dim mArr() As String

            Dim lst As List(Of String)

            Dim MSVT As String  ''Mã số vật tư
            Dim TenVT As String  ''Tên vật tư
            Dim DVTinh As String  ''Đơn vi tính

            Dim HeSoHT As Double
            Dim CongThucGia As String
            ' Second price column text for labor rows. It starts as "1" and becomes the evaluated
            ' multiplier paired with its formula in the two multiplier modes.
            Dim Donghiep As String = "1"
            Dim CongThucGiaHT As String

            ' Sum of operator labor quantities, saved per machine under TongSoNC_ at the end.
            Dim TongSoNC As Double = 0

            Dim newDRmay As DataRow

            Dim CurRowIndex As Integer

            ' Index of the machine row itself; both the SUM range and the cell address stored in
            ' May_BuGias are derived from it.
            CurRowIndex = RowIndex

            Dim TinhTP As String = ""
            ' Province text from the main form, empty when the combo box is absent; it selects the
            ' special base-price path for labor below.
            If AppMain.cbTinhTP IsNot Nothing Then TinhTP = Converts.ToStr(AppMain.cbTinhTP.Text, "").Trim

            With DR

                MSVT = CStr(.Item("MSVT"))
                TenVT = CStr(.Item("TenVT"))
                DVTinh = CStr(.Item("DVTinh"))

                ' Header row tagged "M" with zero amounts. Its BuGia and MoreInfo cells are filled
                ' only after all sub rows exist. The code column shows MapFileMaMayTT's code for
                ' the project's MaMayTheoTT setting.
                mArr0 = NewRowArr("", CStr(STT), MapFileMaMayTT.GetMaTT(MSVT, AppMain.CurentHM.MaMayTheoTT), TenVT, DVTinh, 0, 0, 0, CStr(0), CStr(0), CStr(0), 0, 0, "M", RowIndex, 0, "", "")
                newDRmay = _Data.Rows.Add(mArr0)
                RowIndex += 1

                Dim GiaGoc As Double
                Dim GiaHT As Double
                Dim NguyenGia As Double
                Dim SoCaTrenNam As Double
                Dim HSThu As Double
                Dim CPKhauHao_BD As Double
                Dim CPSCL_BD As Double
                Dim CPKhac_HT As Double
                Dim BuHaoMon As Double

                Dim BuGia As Double
                Dim ThanhTien As Double

                Dim DM_NCKH() As String = Nothing
                Dim DM_NLKH() As String = Nothing

                Dim DR_NG As DataRow

                Dim MS_TP As String
                Dim Ten_TP As String
                Dim DVT_TP As String

                Dim SoLuong As Double
                Dim GiaGoc_TP As Double
                Dim GiaTB As Double

                Dim MSNC_HT As String

                Dim DM_NC() As String

                Dim BuNhanCong_GiaGoc As Double
                Dim TongGiaNC_GiaGoc As Double
                Dim BuNhienLieu_GiaGoc As Double
                Dim TongGiaNL_GiaGoc As Double
                Dim HSPhongphu As Double

                ' Fetches the machine's norm string for the current versions. It is parsed into
                ' the original value, shifts per year, recovery factor, cost figures, and the
                ' labor (DM_NCKH) and fuel (DM_NLKH) norm lists used below.
                Info = mMays.GetChuoiDinhMucMay(MSVT, _VanBanTinhGiaCM_HT, True, True, True, True, "", _VanBanTinhGiaTL_HT, "")
                mMays.InitDinhMucMayInfo(Info, NguyenGia, SoCaTrenNam, HSThu, CPKhauHao_BD, CPSCL_BD, CPKhac_HT, DM_NCKH, DM_NLKH)

                ' Cached in AppMain.MyCT only when a norm string was found, so an empty result is
                ' never stored.
                If Info <> "" Then
                    mMays.set_ChuoiDinhMucMay(AppMain.MyCT, MSVT, _VanBanTinhGiaCM_HT, Info)
                End If

                DR_NG = Nothing
                Dim hashVT As StringHash
                'Bu chenh lech nguyen gia
                If CoBuNguyenGia Then
                    ' When the collection has no entry for the machine, an empty hash is used
                    ' instead, so every figure read below converts to 0.
                    hashVT = DGCollect.VTInfos(MSVT)
                    If hashVT Is Nothing Then hashVT = New StringHash("")

                    ' GiaHT keeps the norm's original value as the current value, while NguyenGia
                    ' and the cost figures are replaced by base-side values. The base original
                    ' value falls back from the version-suffixed key to "NguyenGiaGoc" to
                    ' "NguyenGia" whenever the previous one is not positive.
                    GiaHT = NguyenGia
                    NguyenGia = Converts.ToDbl(hashVT.Item("NguyenGiaGoc" & _VanBanTinhGiaCM_Goc, 0, True), 0)
                    If NguyenGia <= 0 Then NguyenGia = Converts.ToDbl(hashVT.Item("NguyenGiaGoc", 0, True), 0)
                    If NguyenGia <= 0 Then NguyenGia = Converts.ToDbl(hashVT.Item("NguyenGia", 0, True), 0)
                    SoCaTrenNam = Converts.ToDbl(hashVT.Item("SoCaTrenNam", 0, True), 0)
                    ' The recovery factor may be stored with a decimal comma, so commas become
                    ' dots before conversion.
                    HSThu = Converts.ToDbl(hashVT.Item("HSThuHoi", 0, True).Replace(",", "."), 0)
                    CPKhauHao_BD = Converts.ToDbl(hashVT.Item("CPKhauHao", 0, True), 0)
                    CPSCL_BD = Converts.ToDbl(hashVT.Item("CPSuaChua", 0, True), 0)
                    CPKhac_HT = Converts.ToDbl(hashVT.Item("CPKhac", 0, True), 0)

                    hashVT = Nothing

                    ' Added now so it sits directly under the machine row. Its base value,
                    ' difference and BuGia stay provisional until the labor and fuel base totals
                    ' are known further down.
                    mArr0 = NewRowArr("", "", "", "Bù chênh lệch nguyên giá", "", 0, 0, 0, CStr(NguyenGia), CStr(0), CStr(GiaHT), 0, 0, "NG", RowIndex, 0, "", "")
                    DR_NG = _Data.Rows.Add(mArr0)
                    RowIndex += 1
                End If

                'Bu nhan cong
                Ten_TP = ""
                DVT_TP = ""

                DM_NC = Nothing
                ' Keys of the user's directly entered labor prices are copied into an array so VB
                ' Filter can search them by substring.
                If AppMain.CurentHM.NC_GiaTrucTieps IsNot Nothing AndAlso AppMain.CurentHM.NC_GiaTrucTieps.Count > 0 Then
                    ReDim DM_NC(AppMain.CurentHM.NC_GiaTrucTieps.Count - 1)
                    AppMain.CurentHM.NC_GiaTrucTieps.Keys.CopyTo(DM_NC, 0)
                End If

                BuNhanCong_GiaGoc = 0
                TongGiaNC_GiaGoc = 0

                Dim NhanCong As cNhanCong
                Dim objNC As Object

                If DM_NCKH IsNot Nothing AndAlso DM_NCKH.Length <> 0 Then
                    For I As Integer = 0 To DM_NCKH.Length - 1
                        ' Each norm entry is split on ";" and used only with at least seven
                        ' fields: field 1 is the labor code, field 2 the quantity.
                        mArr = Split(DM_NCKH(I), ";")
                        If mArr.Length >= 7 Then
                            MS_TP = mArr(1).Trim.ToUpper

                            ' Entries with code "N0002" are skipped entirely; they add to neither
                            ' the totals nor the rows.
                            If MS_TP <> "N0002" Then
                                Ten_TP = ""
                                DVT_TP = ""

                                ' MSNC_HT is the current-side code. Replace swaps every occurrence
                                ' of the prefix text in the code, not just the leading one.
                                MSNC_HT = MS_TP
                                If _VanBanTinhGiaTL_HT = "ND2052004" Then
                                    If MSNC_HT.StartsWith("N1") Then
                                        MSNC_HT = MSNC_HT.Replace("N1", "N2")
                                    End If
                                ElseIf _VanBanTinhGiaTL_HT = "TT012015" OrElse _VanBanTinhGiaTL_HT = "TT052016" Then
                                    If MSNC_HT.StartsWith("N2") Then
                                        MSNC_HT = MSNC_HT.Replace("N2", "N1")
                                    End If
                                End If

                                If _VanBanTinhGiaTL_HT = "TT152019" OrElse _VanBanTinhGiaTL_HT = "TT132021" Then
                                    GiaHT_TP = 0
                                    ' For these two versions the name and unit come from
                                    ' TT152019NC, and the current price from NhanCongs. Its
                                    ' entries may be cNhanCong objects or plain numbers. A code
                                    ' absent from NhanCongs leaves GiaHT_TP at 0.
                                    NhanCong = TT152019NC.GetNC(MS_TP)
                                    If NhanCong IsNot Nothing Then
                                        Ten_TP = NhanCong.Ten
                                        DVT_TP = NhanCong.DonVi
                                        With AppMain.CurentHM.NhanCongs
                                            If .ContainsKey(MS_TP) Then
                                                objNC = .Item(MS_TP)
                                                If TypeOf objNC Is cNhanCong Then
                                                    GiaHT_TP = CDbl(objNC.Gia)
                                                Else
                                                    GiaHT_TP = CDbl(objNC)
                                                End If
                                            End If
                                        End With
                                    End If
                                End If

                                ' Name and unit fall back to the price collection, looked up by
                                ' the current-side code.
                                If String.IsNullOrEmpty(Ten_TP) AndAlso String.IsNullOrEmpty(DVT_TP) Then
                                    DGCollect.Get_TenVT_DVTinh(MSNC_HT, Ten_TP, DVT_TP)
                                End If

                                SoLuong = Converts.ToDbl(mArr(2), 0)
                                GiaGoc_TP = 0

                                ' First base-price pass: map MS_TP to the base version's code,
                                ' then try the GiaGocThoLai_ cache, the collection's base price
                                ' and interpolation. Each step runs only when the previous one
                                ' gave 0 or less.
                                With AppMain.CurentHM
                                    If _VanBanTinhGiaTL_Goc = "ND2052004" Then
                                        MS_TP = mMays.Get_MSNC_Theo_TT062010(MS_TP, MSVT)
                                    ElseIf _VanBanTinhGiaTL_Goc = "TT012015" OrElse _VanBanTinhGiaTL_Goc = "TT052016" Then
                                        If MS_TP.StartsWith("N2") Then
                                            MS_TP = MS_TP.Replace("N2", "N1")
                                        End If
                                    Else
                                        MS_TP = mMays.Get_MSNC_Theo_TT062010(MS_TP, MSVT)
                                        GiaGoc_TP = .SpecialGia("GiaGocThoLai_" & MS_TP, 0)
                                    End If
                                    If GiaGoc_TP <= 0 Then
                                        GiaGoc_TP = .SpecialGia("GiaGocThoLai_" & MS_TP, 0)
                                    End If
                                    If GiaGoc_TP <= 0 Then
                                        GiaGoc_TP = DGCollect.GiaGoc(MS_TP, 0, "")
                                    End If
                                    If GiaGoc_TP <= 0 Then
                                        GiaGoc_TP = DGCollect.NoiSuyGiaGocNC(MS_TP, _VanBanTinhGiaTL_Goc, 0, .PCLuuDongTheoLuongTTVung)
                                    End If

                                    ' Only an exact match on this province text uses the user's
                                    ' base prices keyed "LMGOC". The price cell then pairs the
                                    ' value with a formula into the labor price sheet, joined by
                                    ' sp_iCell.
                                    If TinhTP = "Lâm Đồngzzz" Then
                                        CongThucGia = CStr(GiaGoc_TP)
                                        If (Not DM_NC Is Nothing) Then
                                            mArr = Filter(DM_NC.Clone, "LMGOC" & sp_iDataRow & MS_TP.Trim.ToUpper() & sp_iDataRow)
                                            If mArr.Length > 0 Then
                                                mArr = Split(.NC_GiaTrucTieps(mArr(0)), ";")
                                                GiaGoc_TP = Converts.ToDbl(mArr(0), 0)
                                                CongThucGia = CStr(GiaGoc_TP)
                                                If mArr.Length > 1 Then
                                                    CongThucGia &= sp_iCell & "='Bảng tính giá NC'!" & mArr(1)
                                                End If
                                            End If
                                        End If
                                    Else
                                        ' Second pass, which replaces the first pass's value. With
                                        ' automatic interpolation, the interpolated price wins.
                                        ' Otherwise the cache, DGCollect("") and interpolation are
                                        ' tried in turn, and the result is written back to the
                                        ' GiaGocThoLai_ cache even when it is 0.
                                        If .TuDongNoiSuyGiaGocNC Then
                                            GiaGoc_TP = DGCollect.NoiSuyGiaGocNC(MS_TP, _VanBanTinhGiaTL_Goc, 0, .PCLuuDongTheoLuongTTVung)
                                        Else
                                            GiaGoc_TP = .SpecialGia("GiaGocThoLai_" & MS_TP, 0)
                                            If GiaGoc_TP <= 0 Then
                                                With DGCollect("")
                                                    If .ContainsVT(MS_TP) Then
                                                        GiaGoc_TP = .GiaGoc(MS_TP, 0)
                                                    End If
                                                End With
                                                If GiaGoc_TP <= 0 Then
                                                    GiaGoc_TP = DGCollect.NoiSuyGiaGocNC(MS_TP, _VanBanTinhGiaTL_Goc, 0, .PCLuuDongTheoLuongTTVung)
                                                End If

                                                .SpecialGia("GiaGocThoLai_" & MS_TP, 0) = GiaGoc_TP
                                            End If
                                        End If
                                        CongThucGia = CStr(GiaGoc_TP)
                                    End If

                                    ' For these versions, a base price the user stored in
                                    ' NhanCongGiaGocs overrides everything above; the table is
                                    ' created on first use.
                                    If _VanBanTinhGiaTL_HT = "TT152019" OrElse _VanBanTinhGiaTL_HT = "TT132021" Then
                                        If AppMain.CurentHM.NhanCongGiaGocs Is Nothing Then
                                            AppMain.CurentHM.NhanCongGiaGocs = New Hashtable
                                        End If
                                        If AppMain.CurentHM.NhanCongGiaGocs.ContainsKey(MS_TP) Then
                                            GiaGoc_TP = CDbl(AppMain.CurentHM.NhanCongGiaGocs(MS_TP))
                                            CongThucGia = CStr(GiaGoc_TP)
                                        End If
                                    End If

                                    ' Only the first base price seen for a current-side code is
                                    ' recorded in NCLaiMays_GiaGoc.
                                    If Not .NCLaiMays_GiaGoc.ContainsKey(MSNC_HT) Then
                                        .NCLaiMays_GiaGoc.Add(MSNC_HT, GiaGoc_TP)
                                    End If

                                    ' Accumulated whether or not labor rows are wanted, because
                                    ' the original-value back-solve uses TongGiaNC_GiaGoc.
                                    TongGiaNC_GiaGoc += SoLuong * GiaGoc_TP
                                    TongSoNC += SoLuong
                                End With

                                If CoBuNhanCong Then
                                    ' Multiplier mode. Example: "=GiaGoc x 1,2" with base 150000.
                                    ' The cell formula becomes "=I<RowIndex + 1> x 1,2", pointing
                                    ' at this row's sheet row. The text passed to TinhBieuThuc is
                                    ' "150000 x 1.2", and Donghiep becomes the evaluated "1,2"
                                    ' paired with "=1,2".
                                    If CachTinhGiaHTNCLaiMay.Contains("GiaGoc x ") Then
                                        Info = CachTinhGiaHTNCLaiMay
                                        CongThucGiaHT = CachTinhGiaHTNCLaiMay.Replace("GiaGoc", "I" & (RowIndex + 1))
                                        Donghiep = Info.Replace("=GiaGoc x ", "")
                                        Info = Info.Replace("GiaGoc", CStr(GiaGoc_TP))
                                        If Info.StartsWith("=") Then
                                            Info = Info.Substring(1)
                                        End If
                                        Info = Info.Replace(",", ".")
                                        GiaHT_TP = Converts.ToDbl(mMath.TinhBieuThuc(Info), 0)
                                        CongThucGiaHT = CStr(GiaHT_TP) & sp_iCell & CongThucGiaHT
                                        Donghiep = CStr(Converts.ToDbl(mMath.TinhBieuThuc(Donghiep.Replace(",", ".")), 0)) & sp_iCell & "=" & Donghiep
                                    ElseIf CachTinhGiaHTNCLaiMay.Contains("GiaTB x ") Then
                                        Info = CachTinhGiaHTNCLaiMay
                                        GiaTB = 0
                                        lst = AppMain.CurentHM.GiaTBs_FindByMSVT(MSNC_HT)
                                        If lst.Count = 1 Then
                                            mArr = Split(lst(0), sp_iDataRow)
                                            GiaTB = Converts.ToDbl(mArr(mArr.Length - 1), 0)
                                        ElseIf lst.Count > 1 Then
                                            mArr = Split(lst(0), sp_iDataRow)
                                            GiaTB = Converts.ToDbl(mArr(mArr.Length - 1), 0)
                                        End If
                                        If GiaTB = 0 Then
                                            GiaTB = GiaGoc_TP
                                        End If
                                        CongThucGiaHT = CachTinhGiaHTNCLaiMay.Replace("GiaTB", CStr(GiaTB))
                                        Donghiep = Info.Replace("=GiaTB x ", "")
                                        Info = Info.Replace("GiaTB", CStr(GiaTB))
                                        If Info.StartsWith("=") Then
                                            Info = Info.Substring(1)
                                        End If
                                        Info = Info.Replace(",", ".")
                                        GiaHT_TP = Converts.ToDbl(mMath.TinhBieuThuc(Info), 0)
                                        CongThucGiaHT = CStr(GiaHT_TP) & sp_iCell & CongThucGiaHT
                                        Donghiep = CStr(Converts.ToDbl(mMath.TinhBieuThuc(Donghiep.Replace(",", ".")), 0)) & sp_iCell & "=" & Donghiep
                                    ElseIf CachTinhGiaHTNCLaiMay.StartsWith("TheoGiaTBNC:") Then
                                        ' Uses the first average-price match's last field directly
                                        ' as the current price. The base price is kept only when
                                        ' nothing matches; no multiplier is applied.
                                        GiaHT_TP = GiaGoc_TP
                                        lst = AppMain.CurentHM.GiaTBs_FindByMSVT(MSNC_HT)
                                        If lst.Count = 1 Then
                                            mArr = Split(lst(0), sp_iDataRow)
                                            GiaHT_TP = Converts.ToDbl(mArr(mArr.Length - 1), 0)
                                        ElseIf lst.Count > 1 Then
                                            mArr = Split(lst(0), sp_iDataRow)
                                            GiaHT_TP = Converts.ToDbl(mArr(mArr.Length - 1), 0)
                                        End If
                                        CongThucGiaHT = CStr(GiaHT_TP)
                                    ElseIf _VanBanTinhGiaTL_HT = "TT152019" OrElse _VanBanTinhGiaTL_HT = "TT132021" Then
                                        ' The current price was already set from NhanCongs earlier
                                        ' in this iteration.
                                        CongThucGiaHT = CStr(GiaHT_TP)
                                    Else
                                        ' Default: project labor pricing for the current version.
                                        ' A direct price the user saved under "LM" plus the code
                                        ' overrides it; that entry is stored as "price;sheet
                                        ' reference".
                                        GiaHT_TP = AppMain.CurentHM.TinhGiaNC(MSNC_HT, _VanBanTinhGiaTL_HT, 0, False)
                                        Donghiep = "1"
                                        CongThucGiaHT = CStr(GiaHT_TP)
                                        'Xu ly trung gia truc tiep do user luu
                                        If (Not DM_NC Is Nothing) Then
                                            mArr = Filter(DM_NC.Clone, "LM" & sp_iDataRow & MSNC_HT.Trim.ToUpper() & sp_iDataRow)
                                            If mArr.Length > 0 Then
                                                mArr = Split(AppMain.CurentHM.NC_GiaTrucTieps(mArr(0)), ";")
                                                GiaHT_TP = Converts.ToDbl(mArr(0), 0)
                                                CongThucGiaHT = CStr(GiaHT_TP)
                                                If mArr.Length > 1 Then
                                                    CongThucGiaHT &= sp_iCell & "='Bảng tính giá NC'!" & mArr(1)
                                                End If
                                            End If
                                        End If
                                    End If

                                    ' The first current price per code is the one kept in
                                    ' NCLaiMays.
                                    If Not AppMain.CurentHM.NCLaiMays.ContainsKey(MSNC_HT) Then
                                        AppMain.CurentHM.NCLaiMays.Add(MSNC_HT, GiaHT_TP)
                                    End If

                                    ' Example: quantity 0.5, base 200000, current 260000 gives
                                    ' BuGia 60000 and ThanhTien 30000.
                                    HeSoHT = SoLuong
                                    BuGia = GiaHT_TP - GiaGoc_TP
                                    ThanhTien = HeSoHT * BuGia

                                    mArr0 = NewRowArr("", "", MSNC_HT, _
                                                            Ten_TP, DVT_TP, _
                                                            SoLuong, 0, HeSoHT, _
                                                            CongThucGia, Donghiep, CongThucGiaHT, _
                                                            BuGia, ThanhTien, "NC", RowIndex, 0, "", "")
                                    ' Also passed to May_THNLTL_Add with the quantity and both
                                    ' prices, tagged "NC".
                                    AppMain.CurentHM.May_THNLTL_Add(MSVT, TenVT, DVTinh, MSNC_HT, SoLuong, "NC", GiaGoc_TP, GiaHT_TP)
                                    _Data.Rows.Add(mArr0)
                                    RowIndex += 1
                                    BuNhanCong_GiaGoc += ThanhTien
                                End If

                            End If

                        End If

                    Next
                End If

                'Bu nhien lieu
                BuNhienLieu_GiaGoc = 0
                TongGiaNL_GiaGoc = 0
                HSPhongphu = 1.0

                Dim HsChay As Double
                Dim HsChayKinhte As Double
                Dim HsUudaiTTTieuthu As Double

                If DM_NLKH IsNot Nothing Then
                    ' Entries containing "ZNL999" are dropped (Filter with False excludes matches,
                    ' compared as text). The rest need at least seven fields, like the labor
                    ' entries.
                    DM_NLKH = Filter(DM_NLKH, "ZNL999", False, CompareMethod.Text)
                    If DM_NLKH.Length <> 0 Then
                        For I As Integer = 0 To DM_NLKH.Length - 1
                            mArr = Split(DM_NLKH(I), ";")
                            If mArr.Length >= 7 Then
                                MS_TP = mArr(1).Trim.ToUpper
                                Ten_TP = "" : DVT_TP = ""
                                DGCollect.Get_TenVT_DVTinh(MS_TP, Ten_TP, DVT_TP)
                                SoLuong = Converts.ToDbl(mArr(2), 0)

                                ' Base fuel price comes from the GiaNLGoc_ cache, else from the
                                ' collection; the collection's value is cached even if 0.
                                GiaGoc_TP = AppMain.CurentHM.SpecialGia("GiaNLGoc_" & MS_TP, 0)

                                If GiaGoc_TP <= 0 Then
                                    GiaGoc_TP = DGCollect.GiaGoc(MS_TP, 0, "")
                                    AppMain.CurentHM.SpecialGia("GiaNLGoc_" & MS_TP, 0) = GiaGoc_TP
                                End If

                                ' When the price is still exactly 0, the four listed codes get
                                ' fixed fallback prices, written into DGCollect, and
                                ' NeedSaveDonGia is set. Other codes stay at 0, and a negative
                                ' price skips this block.
                                If GiaGoc_TP = 0 Then
                                    Select Case MS_TP
                                        Case "Đ"
                                            GiaGoc_TP = 895
                                        Case "X"
                                            GiaGoc_TP = 10000
                                        Case "D"
                                            GiaGoc_TP = 7182
                                        Case "M"
                                            GiaGoc_TP = 5000
                                    End Select

                                    DGCollect.GiaGoc(MS_TP, 0, "") = GiaGoc_TP
                                    NeedSaveDonGia = True
                                End If

                                ' Fuel factor comes from the project properties, else from VTInfos
                                ' "HSPhu" with 1 as default. It is then saved to the properties so
                                ' later machines read it directly.
                                HSPhongphu = Converts.ToDbl(AppMain.CurentHM.getProperties().Item("HSPhu_" & MS_TP, 0, False), 0)
                                If HSPhongphu = 0 Then
                                    HSPhongphu = Converts.ToDbl(DGCollect.VTInfos(MS_TP, "HSPhu"), 1)
                                    AppMain.CurentHM.getProperties().Item("HSPhu_" & MS_TP, "", True) = CStr(HSPhongphu)
                                End If

                                ' Accumulated regardless of CoBuNhienLieu, for the original-value
                                ' back-solve.
                                TongGiaNL_GiaGoc += SoLuong * HSPhongphu * GiaGoc_TP

                                If CoBuNhienLieu Then
                                    With AppMain.CurentHM
                                        ' Current fuel price per code from the project. Other
                                        ' codes get -1 and then take the base price, so their
                                        ' difference is 0 unless the hsBOG_ factors change it.
                                        Select Case MS_TP
                                            Case "Đ"
                                                GiaHT_TP = .GiaNLHT_Dien
                                            Case "X"
                                                GiaHT_TP = .GiaNLHT_Xang
                                            Case "D"
                                                GiaHT_TP = .GiaNLHT_Diezel
                                            Case "M"
                                                GiaHT_TP = .GiaNLHT_Mazut
                                            Case Else
                                                GiaHT_TP = -1
                                        End Select
                                    End With

                                    If GiaHT_TP = -1 Then GiaHT_TP = GiaGoc_TP
                                    HsChay = 1
                                    HsChayKinhte = 0
                                    HsUudaiTTTieuthu = 0

                                    ' Optional factors from the app defaults, three parts joined
                                    ' by sp_iCell. Any other part count is ignored. A zero first
                                    ' factor is reset to 1 with the other two left at 0, which
                                    ' avoids division by zero.
                                    Info = AppMain.DefaultValue("hsBOG_" & MS_TP, Nothing)
                                    If Info <> "" Then
                                        mArr = Split(Info, sp_iCell)
                                        If mArr.Length = 3 Then
                                            HsChay = Converts.ToDbl(mArr(0), 0)
                                            If HsChay <> 0 Then
                                                HsChayKinhte = Converts.ToDbl(mArr(1), 0)
                                                HsUudaiTTTieuthu = Converts.ToDbl(mArr(2), 0)
                                            Else
                                                HsChay = 1
                                            End If
                                        End If
                                    End If

                                    HeSoHT = SoLuong * HSPhongphu
                                    ' Only the part of the current price above the two fixed
                                    ' shares is divided by HsChay. Example: current 20000, HsChay
                                    ' 1.1, other factors 0, base 10000 gives 20000 / 1.1 - 10000,
                                    ' about 8181.8. With default factors it is simply current
                                    ' minus base.
                                    BuGia = (GiaHT_TP - HsChayKinhte - HsUudaiTTTieuthu) / HsChay + HsChayKinhte + HsUudaiTTTieuthu - GiaGoc_TP
                                    ThanhTien = HeSoHT * BuGia

                                    If Co_LamTron_BGCM Then
                                        ThanhTien = HeSoHT * BuGia
                                    End If

                                    mArr0 = NewRowArr("", "", MS_TP, _
                                                             Ten_TP, DVT_TP, _
                                                             SoLuong, HSPhongphu, HeSoHT, _
                                                CStr(GiaGoc_TP), CStr(0), CStr(GiaHT_TP), _
                                                BuGia, ThanhTien, "NL", RowIndex, 0, "", "")
                                    _Data.Rows.Add(mArr0)
                                    RowIndex += 1

                                    AppMain.CurentHM.May_THNLTL_Add(MSVT, TenVT, DVTinh, MS_TP, SoLuong, "NL", GiaGoc_TP, GiaHT_TP)
                                    BuNhienLieu_GiaGoc += ThanhTien

                                End If
                            End If
                        Next
                    End If
                End If

                Dim HP As ElriNia.cHP
                Dim GiaHT_BuNguyenGia As Double

                If CoBuNguyenGia Then

                    If Not DR_NG Is Nothing Then
                        ' GiaGoc is the machine's overall base price from GetHP and stays 0 when
                        ' there is none; only the back-solve below uses it.
                        HP = DGCollect.GetHP(MSVT, 0, "")
                        If Not HP Is Nothing Then
                            GiaGoc = HP.GiaGoc
                        End If

                        GiaHT_BuNguyenGia = NguyenGia

                        ' Back-solves the base original value. Example: 250 shifts, GiaGoc
                        ' 1000000, labor 300000, fuel 200000, cost figures 10 x 0.9 + 5 + 3 = 17.
                        ' This gives 250 x 500000 / 17, about 7352941. A negative result is
                        ' clamped to 0 and then ignored.
                        If _TuDongNoiSuyNguyenGiaGoc AndAlso (CPKhauHao_BD * HSThu + CPSCL_BD + CPKhac_HT) <> 0 Then
                            GiaHT_BuNguyenGia = SoCaTrenNam * (GiaGoc - TongGiaNC_GiaGoc - TongGiaNL_GiaGoc) / (CPKhauHao_BD * HSThu + CPSCL_BD + CPKhac_HT)
                            If GiaHT_BuNguyenGia < 0 Then GiaHT_BuNguyenGia = 0.0
                        End If

                        ' Only a positive back-solved value replaces the base original value read
                        ' from VTInfos.
                        If GiaHT_BuNguyenGia > 0 Then NguyenGia = GiaHT_BuNguyenGia

                        ' Continuing the example with GiaHT 8000000: 17 x (8000000 - 7352941) /
                        ' 250 is about 44000. With 0 shifts, BuHaoMon stays 0.
                        If SoCaTrenNam <> 0 Then
                            BuHaoMon = (CPKhauHao_BD * HSThu + CPSCL_BD + CPKhac_HT) * (GiaHT - NguyenGia) / SoCaTrenNam
                        End If

                        DR_NG("GiaGoc") = NguyenGia
                        DR_NG("GiaHT") = GiaHT
                        DR_NG("CLGia") = GiaHT - NguyenGia
                        DR_NG("BuGia") = BuHaoMon
                    End If
                End If

                Info = ""

                ' Sums the sub rows' BuGia column. Example: machine at index 10 with three sub
                ' rows; RowIndex ends at 14, giving SUM over sheet rows 12 to 14. With no sub
                ' rows, MoreInfo stays empty.
                If RowIndex >= CurRowIndex + 2 Then
                    Info = "=" & "SUM(" & ABCHex(Me.ColIndex_BuGia) & (CurRowIndex + 2) & ":" & ABCHex(Me.ColIndex_BuGia) & RowIndex & ")"
                End If
                ' The machine's numeric total adds the original-value, labor and fuel parts; each
                ' part is 0 when its flag was off.
                newDRmay.Item(Me.ColIndex_BuGia) = BuHaoMon + BuNhanCong_GiaGoc + BuNhienLieu_GiaGoc
                newDRmay.Item(Me.ColIndex_MoreInfo) = Info

                With AppMain.CurentHM
                    Info = MSVT & sp_iDataRow & TenVT & sp_iDataRow & DVTinh
                    ' Keyed by code, name and unit joined by sp_iDataRow, and the first entry is
                    ' kept. Its value is "total;cell;BuHaoMon;labor;fuel", where cell is the
                    ' machine row's sheet address.
                    If Not .May_BuGias.ContainsKey(Info) Then
                        .May_BuGias.Add(Info, (BuHaoMon + BuNhanCong_GiaGoc + BuNhienLieu_GiaGoc) & ";" & ABCHex(Me.ColIndex_BuGia) & (CurRowIndex + 1) & ";" & BuHaoMon & ";" & BuNhanCong_GiaGoc & ";" & BuNhienLieu_GiaGoc)
                    End If

                    ' Written even when labor rows were skipped, since both totals are accumulated
                    ' either way.
                    .getProperties().Item("TongSoNC_" & MSVT, "", True) = CStr(TongSoNC)
                    .getProperties().Item("ChiPhiNCGoc_" & MSVT, "", True) = CStr(TongGiaNC_GiaGoc)

                End With

            End With
        Catch ex As Exception
            ' On any error, rows already added stay in _Data and RowIndex keeps its advanced
            ' value, so the caller continues after a partial machine block.
            mEEr.Report(ex, "GridBGCM.FillDataRow", "", Nothing)
        End Try

    End Sub
#End Region

#Region "Ca Mayss"

    ''' <summary>
    ''' Reports whether a labor code already has a row with Nhom 'NCLaiMay' in the labor price grid.
    ''' An empty code counts as present, while a missing table or any error counts as absent. Single
    ''' quotes are doubled so the code fits inside the filter literal.
    ''' </summary>
    Private Function DaTinhGiaNCLaiMay(ByVal MSNC As String) As Boolean
        Try
            If MSNC = "" Then Return True
            If Form1.UMainContents1.UHMEditor1.UNhanCong1.GridTinhGiaNC1.Data Is Nothing Then Return False
            Dim drs As DataRow() = Form1.UMainContents1.UHMEditor1.UNhanCong1.GridTinhGiaNC1.Data.Select("(MSVT='" & MSNC.Replace("'", "''") & "')AND(Nhom='NCLaiMay')")
            If drs Is Nothing Then Return False
            Return drs.Length > 0
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region


End Class
