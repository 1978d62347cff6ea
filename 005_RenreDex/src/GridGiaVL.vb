' Rebuilds the material price grid's backing table `_Data` from the parent item's CTVT rows.
' `_FillData` first adds four heading rows. It then adds one row per distinct material and merges
' repeated rows into the first by appending their DongTL indexes. Transport costs come from stored
' per-row values or from the cost tables on `_MyParent`, matched through `updatezkey`, depending
' on the chosen price calculation mode. A single ZV999 row closes the list. The Finally block
' accepts the rows, refreshes the view and stores the table as text in `DataStr_GiaVL`.
' `FillDataIfNeed` calls `FillData` only while `NeedReFillData` is set, and `_FillData` clears
' that flag on every path that enters its Try block.
Partial Public Class GridGiaVL
    Inherits UserControl


#Region " Fill Data (from MDB to _Data) "
    ''' <summary>
    ''' Returns True only when the whole rebuild finishes. It returns False when `MeLoadOK` is
    ''' unset, when the parent item is locked (after the heading rows exist), or when any step
    ''' throws.
    ''' </summary>
    Private Function _FillData() As Boolean
        ' `sp` joins five fields into the `ChiTiet` key. Rows that agree on MSVT, lower-cased
        ' TenVT, lower-cased DVTinh, GiaGoc and GiaTB collapse into one grid row.
        Const sp As String = "|||"
        ' This return comes before the Try, so the Finally block does not run: `_Data`,
        ' `DataStr_GiaVL` and `NeedReFillData` are left untouched.
        If Not MeLoadOK Then Return False
        Try
            ' `_MyParent` is bound once, on first use, to the form's material control. The column
            ' letters and cost tables read later come through it with no further null check.
            If _MyParent Is Nothing Then
                _MyParent = Form1.UMainContents1.UHMEditor1.UVatLieu1
            End If
            CheckPPTinhGiaVLANDopts()

            ' Set when any selected row has MSVT ZV999. It decides whether the closing ZV999 row
            ' is added and whether `chk_HienVLKhac` is enabled.
            Dim ToiThayVLKhac As Boolean = False
            ' The grid table, `AllMSVTs`, the parent's `VatLieus` and `GiaVL_RowMaps` are all
            ' emptied together, so that all four describe only the rows built below.
            Me.DataClear()
            Me.AllMSVTs = New List(Of String)
            With ParentHM
                .VatLieus.Clear()
                .GiaVL_RowMaps = New Hashtable
            End With
            ' Inside this With block, `.ContainsKey`, `.Add` and `.Item` act on `GiaVL_RowMaps`,
            ' which maps each `ChiTiet` key to its row index in `_Data`.
            With ParentHM.GiaVL_RowMaps
                ' Zero-based count of rows added to `_Data`. The four heading rows take 0 to 3, so
                ' the first material row has RowIndex 4 and its formulas point at sheet row 5.
                Dim RowIndex As Integer = 0

                Dim TieuDe As String = Zendaria.TelteTro.mTelteTro.TieuDeBang(Me.GetType.Name)
                ' A stored title replaces `txt_TieuDeBang` only when it is non-empty; otherwise
                ' the current title text stays.
                If TieuDe <> "" Then
                    Me.txt_TieuDeBang = TieuDe
                End If

                Dim txt As MiraLio.WelroVan.Range

                'Tieu de bang
                txt = New MiraLio.WelroVan.Range(-1, -1, 0, 0)
                txt.Value = txt_TieuDeBang
                txt.Font = MiraLio.mFonts.TieuDeBangFont
                txt.Alignment = Drawing.StringAlignment.Center
                ' The title goes in serialized by `ToStrX` as the second value, with every other
                ' column blank and the same "TH" tag used by the next two heading rows.
                _Data.Rows.Add(NewRowArr("", txt.ToStrX, _
                   "", "", "", "", "", "", "", _
                   "", "", "", "", "", "", "", _
                   "", "", "", "", "", "", "", _
                   "", "TH", RowIndex, 26))
                RowIndex += 1
                'Ghi chu tieu de bang
                txt = New MiraLio.WelroVan.Range(-1, -1, 0, 0)
                txt.Value = txt_GhiChu
                txt.Font = MiraLio.mFonts.GhiChuFont
                txt.Alignment = Drawing.StringAlignment.Center
                _Data.Rows.Add(NewRowArr("", txt.ToStrX, _
                    "", "", "", "", "", "", "", _
                    "", "", "", "", "", "", "", _
                    "", "", "", "", "", "", "", _
                    "", "TH", RowIndex, 20))
                RowIndex += 1
                'Don vi tinh
                txt = New MiraLio.WelroVan.Range(-1, -1, 0, 0)
                txt.Value = "Đơn vị tính: đồng"
                ' A new italic font is built on each fill from the application's default font name
                ' and size.
                txt.Font = New Font(AppMain.DefaultFontName, AppMain.DefaultFontSize, Drawing.FontStyle.Italic, GraphicsUnit.Point)
                txt.Alignment = Drawing.StringAlignment.Far
                _Data.Rows.Add(NewRowArr("", txt.ToStrX, _
                    "", "", "", "", "", "", "", _
                    "", "", "", "", "", "", "", _
                    "", "", "", "", "", "", "", _
                    "", "TH", RowIndex, 20))
                RowIndex += 1
                'Header
                _Data.Rows.Add(NewRowArr( _
                       Me.ColHeadersText(ColIndex_State), _
                       Me.ColHeadersText(ColIndex_STT), _
                       Me.ColHeadersText(ColIndex_MSVT), _
                       Me.ColHeadersText(ColIndex_MSDM), _
                       Me.ColHeadersText(ColIndex_TenVT), _
                       Me.ColHeadersText(ColIndex_DVTinh), _
                       Me.ColHeadersText(ColIndex_GiaGoc), _
                       Me.ColHeadersText(ColIndex_HSGiaGoc), _
                       Me.ColHeadersText(ColIndex_GiaGocxHS), _
                       Me.ColHeadersText(ColIndex_GiaTB), _
                       Me.ColHeadersText(ColIndex_HSGiaTB), _
                       Me.ColHeadersText(ColIndex_GiaTBxHS), _
                       Me.ColHeadersText(ColIndex_CuocOto), _
                       Me.ColHeadersText(ColIndex_CuocOto588), _
                       Me.ColHeadersText(ColIndex_CuocDuongSong), _
                       Me.ColHeadersText(ColIndex_CuocThoSo), _
                       Me.ColHeadersText(ColIndex_CuocSucNguoi), _
                       Me.ColHeadersText(ColIndex_CuocVCNoiBo), _
                       Me.ColHeadersText(ColIndex_CuocBien), _
                       Me.ColHeadersText(ColIndex_CuocKhac), _
                       Me.ColHeadersText(ColIndex_TongCuocVC), _
                       Me.ColHeadersText(ColIndex_GiaHT), _
                       Me.ColHeadersText(ColIndex_LoaiHP), _
                       Me.ColHeadersText(ColIndex_LVL), _
                       "CH", RowIndex, 24, , "Ghi chú"))
                RowIndex += 1

                ' A locked item stops after the heading rows. Finally still runs, so the grid
                ' shows only headings and `DataStr_GiaVL` is overwritten with that table.
                If ParentHM.isLock Then Return False

                'Neáu mH coù CTVT troáng  ==> liªn kÕt vËt t­      
                If ParentHM.CTVT.Data.Rows.Count = 0 Then
                    _ParentHM.CTVT = New Zendaria.EtaData.cCTVT(_ParentHM.TLData)
                    If ParentHM.CTVT.Data.Rows.Count = 0 Then
                        _ParentHM = CurentHM
                        If ParentHM.CTVT.Data.Rows.Count = 0 Then
                            _ParentHM.CTVT = New Zendaria.EtaData.cCTVT(_ParentHM.TLData)
                        End If
                    End If
                End If

                If ParentHM.CTVT.Data.Rows.Count > 0 Then
                    Dim Sort As String
                    ' The sort order decides the STT numbering and which of several matching rows
                    ' is met first; that first row supplies the grid values and the later ones
                    ' only add DongTL indexes.
                    If Me.SapXepTheoTenVT Then
                        Sort = "TenVT, MSVT, DVTinh, GiaGoc, GiaTB"
                    Else
                        Sort = "MSVT, TenVT, DVTinh, GiaGoc, GiaTB"
                    End If

                    ' `DataTable.Select` returns an empty array rather than Nothing when no row
                    ' matches, so the length test below is what skips the loop.
                    Dim drs As DataRow() = ParentHM.CTVT.Data.Select( _
                        "((LoaiHP='VL')OR(LoaiHP='V'))AND(VTGroup<>'TT')", _
                        Sort)

                    If Not (drs Is Nothing) AndAlso drs.Length > 0 Then
                        Dim RowAr() As Object
                        Dim ChiTiet As String
                        Dim SốDòng() As String
                        Dim r As Integer
                        Dim GiaVLForKey As String

                        Dim STT As Integer = 0
                        Dim TenVTKhac As String = "Vật liệu khác"
                        Dim DongTL As String = ""
                        Dim dr As DataRow

                        Dim GiaGoc, GiaTB, GiaHT, HSGiaTB, GiaTBxHS As Double
                        Dim HSGiaGoc, GiaGocxHS As Double
                        Dim CuocOto, CuocOto588, CuocSong, CuocBo, CuocNoiBo As Double
                        Dim CuocThoSo, CuocBien, CuocTC, CuocKhac, SumVC As Double
                        Dim StrOTo, StrOTo588, StrVC, StrBo, StrNoiBo, StrThoSo As String
                        Dim CongThuc_TongVC As String
                        Dim CongThuc_GiaHT As String
                        Dim strHash As MiraLio.EtaData.StringHash
                        Dim Key5 As String

                        ' The value tables stay Nothing in link mode, which disables every table
                        ' lookup further down. The three column letters are read in both modes.
                        Dim CuocOtoValues As Hashtable = Nothing
                        Dim CuocOto588Values As Hashtable = Nothing
                        Dim CotTongCuocOto As String = ""
                        Dim CotTongCuocOto588 As String = ""
                        Dim CuocSongValues As Hashtable = Nothing
                        Dim CuocBienValues As Hashtable = Nothing
                        Dim CuocTCValues As Hashtable = Nothing
                        Dim CotTongCuocSongKey As String = ""
                        Dim CotTongCuocTC As String = ""
                        CotTongCuocOto = _MyParent.CotTongCuocOto
                        CotTongCuocOto588 = _MyParent.CotTongCuocOto588
                        CotTongCuocTC = _MyParent.CotTongCuocTC

                        If Not CuocOtoLinkToGiaHT Then
                            With _MyParent
                                CuocOtoValues = .CuocOtoValues
                                CuocOto588Values = .CuocOto588Values
                                CuocSongValues = .CuocSongValues
                                CuocTCValues = .CuocTCValues
                                ' The sea cost table is taken only when the item uses it. Of all
                                ' the lookups, it is the only one that needs no column letter, and
                                ' it produces no sheet link.
                                If ParentHM.VL_IsUseCuocBien Then
                                    CuocBienValues = .CuocBienValues
                                End If

                                CotTongCuocSongKey = .CotTongCuocSong
                            End With
                        End If

                        ' For each selected row, an empty MSVT skips the row entirely. ZV999 only
                        ' records its name, and any other code adds a new grid row or extends an
                        ' earlier one.
                        For Each dr In drs
                            GiaVLForKey = Converts.ToStr(dr("MSVT"), "").Trim.ToUpper()

                            If GiaVLForKey <> "" Then
                                ' Each ZV999 row overwrites `TenVTKhac`, so the closing row
                                ' carries the TenVT of the last ZV999 row in sort order.
                                If GiaVLForKey.ToUpper = "ZV999" Then
                                    ToiThayVLKhac = True
                                    TenVTKhac = CType(dr("TenVT"), String)
                                Else

                                    ' Each distinct non-ZV999 code is recorded once, including
                                    ' codes whose rows are merged into an earlier grid row.
                                    If Not Me.AllMSVTs.Contains(GiaVLForKey) Then Me.AllMSVTs.Add(GiaVLForKey)

                                    ' Example: MSVT " ab1", TenVT "Sand ", DVTinh "M3", GiaGoc
                                    ' 120000 and GiaTB 150000 give
                                    ' "AB1|||sand|||m3|||120000|||150000". A different price on
                                    ' the same material therefore starts a new row.
                                    ChiTiet = GiaVLForKey & sp & Converts.ToStr(dr("TenVT"), "").Trim.ToLower & sp & Converts.ToStr(dr("DVTinh"), "").Trim.ToLower & sp & dr("GiaGoc") & sp & dr("GiaTB")
                                    If Not .ContainsKey(ChiTiet) Then
                                        DongTL = CType(dr("DongTL"), String)

                                        ' STT grows only for new grid rows, so merged duplicates
                                        ' and ZV999 rows leave no gaps in the numbering.
                                        STT += 1

                                        GiaGoc = CDbl(dr("GiaGoc"))
                                        GiaTB = CDbl(dr("GiaTB"))
                                        HSGiaTB = CDbl(dr("HSGiaTB"))

                                        ' Example: GiaTB 150000 with HSGiaTB 1.1 gives GiaTBxHS
                                        ' 165000. HSGiaGoc and GiaGocxHS are not assigned in this
                                        ' method.
                                        GiaTBxHS = GiaTB * HSGiaTB
                                        ' The costs are reset for each row so that a mode which
                                        ' sets only some of them never carries over values from
                                        ' the previous material.
                                        CuocOto = 0
                                        CuocOto588 = 0
                                        CuocSong = 0
                                        CuocBo = 0
                                        CuocNoiBo = 0
                                        CuocThoSo = 0
                                        CuocBien = 0
                                        CuocKhac = 0
                                        SumVC = 0

                                        ' Stored costs are read only outside link mode and only
                                        ' for modes other than Khoan and GiaTB_VanTai. In
                                        ' GiaTB_TronGoi, they remain the fallback for any table
                                        ' lookup that finds nothing.
                                        If Not CuocOtoLinkToGiaHT Then
                                            If ParentHM.VL_CachTinhGiaVL <> CachTinhGiaVLEnum.Khoan Then

                                                If ParentHM.VL_CachTinhGiaVL <> CachTinhGiaVLEnum.GiaTB_VanTai Then

                                                    ' Each cost is read by name from the string in
                                                    ' column position 26 of the CTVT row. A missing or
                                                    ' non-numeric entry becomes 0.
                                                    strHash = New MiraLio.EtaData.StringHash(CStr(dr(26)))
                                                    CuocOto = Converts.ToDbl(strHash("CuocOto", "", True), 0)
                                                    CuocOto588 = Converts.ToDbl(strHash("CuocOto588", "", True), 0)
                                                    CuocSong = Converts.ToDbl(strHash("CuocSong", "", True), 0)
                                                    CuocBo = Converts.ToDbl(strHash("CuocBo", "", True), 0)
                                                    CuocNoiBo = Converts.ToDbl(strHash("CuocNoiBo", "", True), 0)
                                                    CuocBien = Converts.ToDbl(strHash("CuocBien", "", True), 0)

                                                    ' CuocThoSo and CuocTC are fixed at zero here, so
                                                    ' they add nothing to the sum below.
                                                    CuocThoSo = 0

                                                    CuocTC = 0
                                                    CuocKhac = Converts.ToDbl(strHash("CuocKhac", "", True), 0)
                                                    SumVC = CuocOto + CuocOto588 + CuocSong + CuocBo + CuocNoiBo + CuocThoSo + CuocBien + CuocTC + CuocKhac
                                                End If
                                            End If
                                        End If

                                        ' This is the default sale price. Example: 165000 plus
                                        ' transport 15000 gives 180000. The modes in the Select
                                        ' below may replace it.
                                        GiaHT = GiaTBxHS + SumVC
                                        ' Assigning the Doubles to Strings gives cells that hold
                                        ' only the value. A branch that finds a table entry
                                        ' appends `sp_iCell` and a formula to the matching cell.
                                        StrOTo = CuocOto
                                        StrOTo588 = CuocOto588
                                        StrVC = CuocSong
                                        StrBo = CuocBo
                                        StrNoiBo = CuocNoiBo
                                        StrThoSo = CuocThoSo

                                        ' Each cell string holds the computed value, then
                                        ' sp_iCell, then the formula. RowIndex counts from zero
                                        ' and already includes the heading rows, while sheet rows
                                        ' count from one. RowIndex 4 gives "=SUM(M5:T5)". Replace
                                        ' changes every "z", so a formula here must contain no
                                        ' other z.
                                        CongThuc_TongVC = SumVC & sp_iCell & "=SUM(Mz:Tz)".Replace("z", RowIndex + 1)
                                        ' This default has no value part, unlike the other cell
                                        ' texts. A row keeps it when no Case matches, and also in
                                        ' GiaTB_VanTai link mode when `VL_CuocOto` lacks the key.
                                        CongThuc_GiaHT = "=Lz+Uz".Replace("z", RowIndex + 1)

                                        With ParentHM
                                            Select Case .VL_CachTinhGiaVL
                                                Case CachTinhGiaVLEnum.GiaNhap
                                                    ' Reading columns from A in the order of
                                                    ' `NewRowArr`'s arguments, L is GiaTBxHS and U is
                                                    ' TongCuocVC, so the sheet recomputes GiaTBxHS plus
                                                    ' transport.
                                                    CongThuc_GiaHT = GiaHT & sp_iCell & "=L" & RowIndex + 1 & "+U" & RowIndex + 1

                                                Case CachTinhGiaVLEnum.GiaTB_VanTai
                                                    Key5 = AppMain.GetVTKey(dr, New String() {"MSVT", "TenVT", "DVTinh"})

                                                    ' Link mode takes the final price straight from the
                                                    ' parent item's `VL_CuocOto` using the exact key,
                                                    ' with no `updatezkey` matching. The entry splits on
                                                    ' "<>" into a value and a zero-based row, so
                                                    ' "180000<>7" links to row 8 of the column
                                                    ' `CotTongCuocOto` names on 'Cước ô tô'.
                                                    If CuocOtoLinkToGiaHT Then
                                                        If .VL_CuocOto.ContainsKey(Key5) Then
                                                            SốDòng = Split(.VL_CuocOto.Item(Key5), "<>")
                                                            GiaHT = Converts.ToDbl(SốDòng(0), 0)
                                                            CongThuc_GiaHT = GiaHT & sp_iCell & "='Cước ô tô'!" & CotTongCuocOto & _
                                                                Converts.ToInt(SốDòng(1), 0) + 1
                                                        End If
                                                    Else
                                                        ' Outside link mode, each table is searched in turn.
                                                        ' Only a hit whose stored text splits on
                                                        ' `sp_iDataRow` into exactly two parts, a value and
                                                        ' a zero-based row, replaces the cost; otherwise it
                                                        ' stays at the zero set before.
                                                        If CotTongCuocOto <> "" AndAlso Not (CuocOtoValues Is Nothing) Then
                                                            ' Key5 is passed ByRef. Each later table is
                                                            ' searched with the material's own key again.
                                                            updatezkey(CuocOtoValues, Key5)
                                                            If CuocOtoValues.ContainsKey(Key5) Then
                                                                SốDòng = Split(CuocOtoValues.Item(Key5), sp_iDataRow)
                                                                If SốDòng.Length = 2 Then
                                                                    CuocOto = Converts.ToDbl(SốDòng(0), 0)
                                                                    StrOTo = CuocOto & sp_iCell & "='Cước ô tô'!" & CotTongCuocOto & _
                                                                        Converts.ToInt(SốDòng(1), 0) + 1
                                                                End If
                                                            End If
                                                        End If
                                                        If CotTongCuocOto588 <> "" AndAlso Not (CuocOto588Values Is Nothing) Then
                                                            ' Key5 is rebuilt because `updatezkey` may have
                                                            ' replaced it with a key stored in the previous
                                                            ' table.
                                                            Key5 = AppMain.GetVTKey(dr, New String() {"MSVT", "TenVT", "DVTinh"})
                                                            updatezkey(CuocOto588Values, Key5)
                                                            If CuocOto588Values.ContainsKey(Key5) Then
                                                                SốDòng = Split(CuocOto588Values.Item(Key5), sp_iDataRow)

                                                                If SốDòng.Length = 2 Then
                                                                    CuocOto588 = Converts.ToDbl(SốDòng(0), 0)
                                                                    StrOTo588 = CuocOto588 & sp_iCell & "='Cước ô tô mới'!" & CotTongCuocOto588 & _
                                                                        Converts.ToInt(SốDòng(1), 0) + 1
                                                                End If
                                                            End If
                                                        End If
                                                        If CotTongCuocSongKey <> "" AndAlso Not (CuocSongValues Is Nothing) Then
                                                            Key5 = AppMain.GetVTKey(dr, New String() {"MSVT", "TenVT", "DVTinh"})
                                                            updatezkey(CuocSongValues, Key5)
                                                            If CuocSongValues.ContainsKey(Key5) Then
                                                                SốDòng = Split(CuocSongValues.Item(Key5), sp_iDataRow)

                                                                If SốDòng.Length = 2 Then
                                                                    CuocSong = Converts.ToDbl(SốDòng(0), 0)
                                                                    StrVC = CuocSong & sp_iCell & "='Cước sông'!" & CotTongCuocSongKey & _
                                                                        Converts.ToInt(SốDòng(1), 0) + 1
                                                                End If
                                                            End If
                                                        End If
                                                        If Not (CuocBienValues Is Nothing) Then
                                                            Key5 = AppMain.GetVTKey(dr, New String() {"MSVT", "TenVT", "DVTinh"})
                                                            updatezkey(CuocBienValues, Key5)
                                                            If CuocBienValues.ContainsKey(Key5) Then
                                                                SốDòng = Split(CuocBienValues.Item(Key5), sp_iDataRow)

                                                                If SốDòng.Length = 2 Then
                                                                    CuocBien = Converts.ToDbl(SốDòng(0), 0)
                                                                End If
                                                            End If
                                                        End If

                                                        ' The 'Cước TC' table fills CuocBo and StrBo, whose
                                                        ' cell sits two places after CuocSong's in the row
                                                        ' array.
                                                        If CotTongCuocTC <> "" AndAlso Not (CuocTCValues Is Nothing) Then
                                                            Key5 = AppMain.GetVTKey(dr, New String() {"MSVT", "TenVT", "DVTinh"})
                                                            updatezkey(CuocTCValues, Key5)
                                                            If CuocTCValues.ContainsKey(Key5) Then
                                                                SốDòng = Split(CuocTCValues.Item(Key5), sp_iDataRow)

                                                                If SốDòng.Length = 2 Then
                                                                    CuocBo = Converts.ToDbl(SốDòng(0), 0)
                                                                    StrBo = CuocBo & sp_iCell & "='Cước TC'!" & CotTongCuocTC & _
                                                                        Converts.ToInt(SốDòng(1), 0) + 1
                                                                End If
                                                            End If
                                                        End If

                                                        ' CuocNoiBo, CuocThoSo and CuocKhac are always zero
                                                        ' in this mode, because the stored-cost read above
                                                        ' is skipped for GiaTB_VanTai.
                                                        SumVC = CuocOto + CuocOto588 + CuocSong + CuocBo + CuocBien

                                                        CongThuc_TongVC = SumVC & sp_iCell & "=SUM(Mz:Sz)".Replace("z", RowIndex + 1)
                                                        ' This mode adds transport to GiaTB itself, so
                                                        ' HSGiaTB has no effect. Example: 150000 plus 20000
                                                        ' gives 170000, and the sheet formula is J plus U.
                                                        GiaHT = GiaTB + SumVC
                                                        CongThuc_GiaHT = GiaHT & sp_iCell & "=J" & RowIndex + 1 & "+U" & RowIndex + 1
                                                    End If
                                                Case CachTinhGiaVLEnum.Khoan
                                                    ' Khoan carries no transport: the price is GiaTB
                                                    ' times HSGiaTB. The TongCuocVC cell keeps its
                                                    ' default text with SumVC at 0.
                                                    GiaHT = GiaTBxHS
                                                    CongThuc_GiaHT = GiaHT & sp_iCell & "=J" & RowIndex + 1 & "*K" & RowIndex + 1
                                                Case CachTinhGiaVLEnum.GiaTB_TronGoi
                                                    ' GiaTB_TronGoi runs the same five lookups as
                                                    ' GiaTB_VanTai. It differs by starting from the
                                                    ' stored costs and by basing the price on GiaTBxHS.
                                                    Dim Key09 As String = AppMain.GetVTKey(dr, New String() {"MSVT", "TenVT", "DVTinh"})

                                                    If CotTongCuocOto <> "" AndAlso CuocOtoValues IsNot Nothing Then
                                                        ' Key09 is passed ByRef as well, and set again
                                                        ' from the material for each later table.
                                                        updatezkey(CuocOtoValues, Key09)
                                                        If CuocOtoValues.ContainsKey(Key09) Then
                                                            SốDòng = Split(CuocOtoValues.Item(Key09), sp_iDataRow)

                                                            If SốDòng.Length = 2 Then
                                                                CuocOto = Converts.ToDbl(SốDòng(0), 0)
                                                                StrOTo = CuocOto & sp_iCell & "='Cước ô tô'!" & CotTongCuocOto & _
                                                                    Converts.ToInt(SốDòng(1), 0) + 1
                                                            End If
                                                        End If
                                                    End If
                                                    If CotTongCuocOto588 <> "" AndAlso CuocOto588Values IsNot Nothing Then
                                                        Key09 = AppMain.GetVTKey(dr, New String() {"MSVT", "TenVT", "DVTinh"})
                                                        updatezkey(CuocOto588Values, Key09)
                                                        If CuocOto588Values.ContainsKey(Key09) Then
                                                            SốDòng = Split(CuocOto588Values.Item(Key09), sp_iDataRow)

                                                            If SốDòng.Length = 2 Then
                                                                CuocOto588 = Converts.ToDbl(SốDòng(0), 0)
                                                                StrOTo588 = CuocOto588 & sp_iCell & "='Cước ô tô mới'!" & CotTongCuocOto588 & _
                                                                    Converts.ToInt(SốDòng(1), 0) + 1
                                                            End If
                                                        End If
                                                    End If
                                                    If CotTongCuocSongKey <> "" AndAlso CuocSongValues IsNot Nothing Then
                                                        Key09 = AppMain.GetVTKey(dr, New String() {"MSVT", "TenVT", "DVTinh"})
                                                        updatezkey(CuocSongValues, Key09)
                                                        If CuocSongValues.ContainsKey(Key09) Then
                                                            SốDòng = Split(CuocSongValues.Item(Key09), sp_iDataRow)

                                                            If SốDòng.Length = 2 Then
                                                                CuocSong = Converts.ToDbl(SốDòng(0), 0)
                                                                StrVC = CuocSong & sp_iCell & "='Cước sông'!" & CotTongCuocSongKey & _
                                                                    Converts.ToInt(SốDòng(1), 0) + 1
                                                            End If
                                                        End If
                                                    End If
                                                    If CuocBienValues IsNot Nothing Then
                                                        Key09 = AppMain.GetVTKey(dr, New String() {"MSVT", "TenVT", "DVTinh"})
                                                        updatezkey(CuocBienValues, Key09)
                                                        If CuocBienValues.ContainsKey(Key09) Then
                                                            SốDòng = Split(CuocBienValues.Item(Key09), sp_iDataRow)
                                                            If SốDòng.Length = 2 Then
                                                                CuocBien = Converts.ToDbl(SốDòng(0), 0)
                                                            End If
                                                        End If
                                                    End If

                                                    If CotTongCuocTC <> "" AndAlso CuocTCValues IsNot Nothing Then
                                                        Key09 = AppMain.GetVTKey(dr, New String() {"MSVT", "TenVT", "DVTinh"})
                                                        updatezkey(CuocTCValues, Key09)
                                                        If CuocTCValues.ContainsKey(Key09) Then
                                                            SốDòng = Split(CuocTCValues.Item(Key09), sp_iDataRow)

                                                            If SốDòng.Length = 2 Then
                                                                CuocBo = Converts.ToDbl(SốDòng(0), 0)
                                                                StrBo = CuocBo & sp_iCell & "='Cước TC'!" & CotTongCuocTC & _
                                                                    Converts.ToInt(SốDòng(1), 0) + 1
                                                            End If
                                                        End If
                                                    End If

                                                    ' Only these five costs are summed. Stored CuocNoiBo
                                                    ' and CuocKhac values can still appear in their own
                                                    ' cells without entering SumVC or GiaHT.
                                                    SumVC = CuocOto + CuocOto588 + CuocSong + CuocBo + CuocBien
                                                    CongThuc_TongVC = SumVC & sp_iCell & "=SUM(Mz:Sz)".Replace("z", RowIndex + 1)
                                                    ' Here the coefficient applies: 165000 plus 20000
                                                    ' gives 185000, with the sheet formula L plus U.
                                                    GiaHT = GiaTBxHS + SumVC
                                                    CongThuc_GiaHT = GiaHT & sp_iCell & "=L" & RowIndex + 1 & "+U" & RowIndex + 1

                                            End Select
                                        End With
                                        ' The order of the arguments fixes the column positions.
                                        ' Positions 3 to 10 are read back below to build the
                                        ' material object.
                                        RowAr = NewRowArr("", STT, GiaVLForKey, dr("MSDM"), _
                                                dr("TenVT"), dr("DVTinh"), _
                                                GiaGoc, HSGiaGoc, GiaGocxHS, _
                                                GiaTB, HSGiaTB, GiaTBxHS, _
                                                StrOTo, StrOTo588, StrVC, _
                                                StrThoSo, StrBo, StrNoiBo, _
                                                CuocBien, CuocKhac, _
                                                CongThuc_TongVC, CongThuc_GiaHT, _
                                                CType(dr("LoaiHP"), String), _
                                                CType(dr("LVL"), String), _
                                                "VL", RowIndex, 0, dr("LastTime"), dr("MoreInfo"), _
                                                DongTL)

                                        ' The row is added before the map entry, so `Rows.Count -
                                        ' 1` at the end of this branch is this row's index.
                                        _Data.Rows.Add(RowAr)
                                        RowIndex += 1

                                        ' A material object is built from the new row's values,
                                        ' and `.Clone` of it is stored in the parent's `VatLieus`
                                        ' under its `Key5`. When two grid rows share that key, the
                                        ' first one is kept.
                                        Dim NewHP As New ElriNia.cHP("")
                                        With NewHP
                                            .MSVT = GiaVLForKey
                                            .MSDM = CType(RowAr(3), String)
                                            .TenVT = CType(RowAr(4), String)
                                            .DVTinh = CType(RowAr(5), String)
                                            .GiaGoc = CDbl(RowAr(6))
                                            .GiaTB = CDbl(RowAr(9))
                                            .HSGiaTB = CDbl(RowAr(10))
                                            If Not ParentHM.VatLieus.ContainsKey(.Key5) Then
                                                ParentHM.VatLieus.Add(.Key5, .Clone)
                                            End If
                                        End With
                                        ' This records the row index, so later rows with the same
                                        ' `ChiTiet` key extend this row instead of adding one.
                                        .Add(ChiTiet, _Data.Rows.Count - 1)
                                    Else
                                        r = .Item(ChiTiet)
                                        DongTL = Converts.ToStr(_Data.Rows(r).Item("TLRowIndexes"), "") & "," & dr("DongTL")
                                        _Data.Rows(r).Item("TLRowIndexes") = DongTL
                                    End If
                                End If
                            End If
                        Next

                        ' At most one ZV999 row is added, after all the materials, with the next
                        ' STT, unit "%" and both coefficients as the text "1".
                        If ToiThayVLKhac Then
                            STT += 1

                            RowAr = NewRowArr("", STT, "ZV999", "", TenVTKhac, "%", "", CStr(1), "", _
                                  "", CStr(1), "", "", "", "", "", "", "", "", _
                                  "", "", "", "VL", "C", "VT", RowIndex, 0)

                            _Data.Rows.Add(RowAr)
                            RowIndex += 1
                        End If
                    End If
                End If

                ' The checkbox can be enabled only when material rows were selected and at least
                ' one of them had MSVT ZV999.
                Me.chk_HienVLKhac.Enabled = ToiThayVLKhac

                ' This runs after all the rows exist. An exception raised in it also ends in the
                ' Catch and gives False.
                If AppMain.DA.CongTrinh.TuDongLayGiaTBTuCacHMTren_VL Then
                    TuDongLayGiaTBTuCacHMTren()
                End If
            End With

            Return True

        Catch ex As Exception
            ' The error is reported and False returned, yet Finally still runs, so whatever rows
            ' were added before the failure are accepted and stored.
            mEEr.Report(ex, "GridGiaVL.FillData")
            Return False
        Finally
            ' This runs on success, on the locked return and after an exception. Rows are marked
            ' unchanged, hidden rows are reapplied, and the view and data are refreshed before the
            ' table is stored as text.
            Me._Data.AcceptChanges()
            AnHienVLKoTinhCuoc(AnVLKoTinhCuoc)
            Me.RefreshScrollMap()
            Me.UpdateData()

            ParentHM.DataStr_GiaVL = EtaMDB.MDBFunctions.DataTable2Str(Me._Data)
            ' The flag is cleared even after a failure, so `FillDataIfNeed` will not retry until
            ' something sets it again.
            Me.NeedReFillData = False

        End Try
    End Function


    ''' <summary>
    ''' Shortens a key the table does not hold to the one stored key that matches it. Filter keeps
    ''' every key that contains the first i characters anywhere in it, ignoring case. The loop stops
    ''' when none are left, and zzKey stays unchanged. It also stops when exactly one is left, and
    ''' zzKey becomes that key if it is of the same material code (the part before the first
    ''' sp_iDataRow), else stays unchanged. Example: keys "ABC|x" and "ABD|y" with zzKey "ABC|z"
    ''' keep both for "A" and "AB", and only "ABC|x" for "ABC". If several keys still match after the whole key,
    ''' zzKey stays unchanged. An empty table gives an empty array and leaves zzKey as it is.
    ''' </summary>
    Private Sub updatezkey(ByVal ht As Hashtable, ByRef zzKey As String)
        ' An exact match leaves the key as it is; only a missing key starts the prefix search.
        If Not ht.ContainsKey(zzKey) Then
            Dim keys(ht.Count - 1) As String
            ht.Keys.CopyTo(keys, 0)
            ' Each pass filters only the keys that survived the previous pass, so the candidate
            ' list only shrinks. An empty zzKey makes no passes.
            For i As Integer = 1 To zzKey.Length
                keys = Filter(keys, zzKey.Substring(0, i), True, CompareMethod.Text)
                If keys.Length = 0 Then
                    Exit For
                ElseIf keys.Length = 1 Then
                    If keys(0).StartsWith(Split(zzKey, sp_iDataRow)(0) & sp_iDataRow, StringComparison.OrdinalIgnoreCase) Then zzKey = keys(0)
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' True only when `_MyParent`, its `es_CuocOto` and that object's `Sheet` are all present and
    ''' the sheet's runtime type name is exactly "cCuocOto_QuangBinh". It is re-evaluated on every
    ''' read: `_FillData` reads it once before the loop and again for each material row.
    ''' </summary>
    Private ReadOnly Property CuocOtoLinkToGiaHT() As Boolean
        Get
            Try
                Dim result As Boolean = False
                If _MyParent IsNot Nothing AndAlso _MyParent.es_CuocOto IsNot Nothing AndAlso _
                    _MyParent.es_CuocOto.Sheet IsNot Nothing Then
                    Dim ClassName As String = _MyParent.es_CuocOto.Sheet.GetType.Name
                    If ClassName = "cCuocOto_QuangBinh" Then
                        result = True
                    Else
                        result = False
                    End If

                End If
                Return result
            Catch ex As Exception
                ' Any error is reported and treated as "not linked", which sends `_FillData` down
                ' the table-lookup path.
                mEEr.Report(ex, "CuocOtoLinkToGiaHT")
                Return False
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns False without doing any work while the flag is clear; otherwise it returns
    ''' `FillData`'s result.
    ''' </summary>
    Friend Function FillDataIfNeed() As Boolean
        If Not NeedReFillData Then Return False
        Return FillData()
    End Function
#End Region

End Class
