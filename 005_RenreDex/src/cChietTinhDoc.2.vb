' Builds the cost breakdown of one work item from the quantity sheet into the shared table _Data,
' then adds the overhead and tax rows below it. Every amount is written as a computed value joined
' by sp_iCell to a spreadsheet formula that recomputes it. FillDataRow reads the item's code, unit
' prices and coefficients from the source DataRow and parses its component string into a cHPCV. It
' then writes the material, sub-material, labour and machine groups, either from the component
' lists through WriteVL_VLp_NC_M or from the unit prices alone. Row positions follow LastRowIndex
' as rows are appended, and a local table of group positions turns symbolic names such as VL or T
' into J-column cell references. The result goes back into the source row's DGChietTinh column,
' and when like works are merged a class-level cache keyed by GetCVKey carries the first result to
' later duplicates.
Imports MiraLio
Imports MiraLio.Checks
Imports MiraLio.WelroVan
Imports MiraLio.mEEr
Imports BrameNix
Imports BrameNix.ConstDefinition
Imports BrameNix.Converts
Imports Telraren.TinhGiaNC
Imports Telraren.THVL
Imports Telraren.THNC
Imports BrameNix.mEnums
Imports SpreadsheetGear
Imports System.Runtime.InteropServices


Partial Public Class cChietTinhDoc
    Inherits cBaseChietTinh

    ''' <summary>
    ''' Returns True for a written item, a heading or an equipment row, and False after an exception
    ''' has been reported. iSTT is the running sequence number: it rises by one for each work item
    ''' given a header row, and it drops back by one for a merged duplicate.
    ''' </summary>
    Protected Overrides Function FillDataRow(ByVal DR As DataRow, ByRef iSTT As Integer) As Boolean
        ' Index of the next overhead row to write; once those rows exist, this value minus one is
        ' the index of the grand-total row. It keeps its initial 0 on paths that return before the
        ' overhead rows.
        Dim DGChietTinh_LastRowIndex As Integer
        Dim DGrRI As Integer
        ' Group totals that are never assigned stay 0. Later, the list of groups to sum keeps only
        ' the nonzero ones.
        Dim ThanhTien_VL, ThanhTien_VLP, ThanhTien_NC, ThanhTien_M As Double
        ' Stays empty unless merging of like works is on; the Finally block caches only a
        ' non-empty key.
        Dim sCVKey As String = ""
        ' Ends as the sum of the four groups when only material cost is computed, and as the grand
        ' total otherwise. The Finally block reads it for the cache.
        Dim DonGiaChuyenNoi As Double = 0
        ' Set only in the Catch block, so a failed item is never cached as already broken down.
        Dim bLoi As Boolean = False
        Try
            ' These class-level fields are reset for each work item, so values from the previous
            ' call do not carry over into this one.
            MayKhacRowIndex = -1
            DinhMucMayKhac = 0


            ' Project property, converted with False as the fallback. When True, the method stops
            ' after the direct-cost groups and writes no overhead or tax rows.
            Dim ChiTinhCPVatTu As Boolean = Converts.ToBool(hmOrgd.getProperties.item("ChiTinhCPVatTu", "", True), False)


            ' Rows are always appended at LastRowIndex + 1, so this is the table index that the
            ' work item's header row is about to take.
            DGrRI = LastRowIndex + 1
            With DR
                ' The code cell is read through WelroVan.Range and its Value is taken. The code
                ' "@" sends the whole row to FillDataRow_ThietBi, and its result is returned
                ' unchanged.
                Dim VirRg As New WelroVan.Range(BrameNix.Converts.ToStr(.Item("MSCV"), ""))
                CurMSCV = VirRg.Value
                If CurMSCV = "@" Then Return FillDataRow_ThietBi(DR, iSTT)
                Dim TenCV As String
                VirRg = New WelroVan.Range(BrameNix.Converts.ToStr(.Item("TenCV"), ""))
                TenCV = VirRg.Value

                ' A code starting with "#" becomes one heading row holding only the code and the
                ' name. It gets no sequence number and no breakdown, and iSTT is left as it was.
                If CurMSCV.StartsWith("#") Then
                    _Data.Rows.Add(NewRowArr("", "", CurMSCV, "", TenCV, "", "", "", "", "", "", "", LastRowIndex + 1, 0, "", ""))
                    Return True
                End If
                ' Zero-based row index in the quantity sheet. Formulas use iRowT + 1 because sheet
                ' rows start at 1: RowIndex 9 gives 'Tiên lượng'!C10.
                Dim iRowT As Integer = CInt(.Item("RowIndex"))
                CurDongTL = iRowT
                Dim bDaChietTinh As Boolean = False
                ' The duplicate cache is used only when the item merges like works (ChietTinh_GopCacCongTacGiongNhau).
                If hmOrgd.ChietTinh_GopCacCongTacGiongNhau Then
                    ' For a key that is already cached, the stored result is copied to this row,
                    ' and this source row is appended to the TLRows list of the first header row
                    ' built for the key, for example "12" becomes "12;31". The rows below are
                    ' still built and are flagged at the end.
                    sCVKey = GetCVKey(DR, GopCV_CVKey_HasTenCV(True))
                    If sCVKey <> "" AndAlso DSCVDaChietTinh.ContainsKey(sCVKey) Then
                        DR("DGChietTinh") = DSCVDaChietTinh(sCVKey)
                        If CTRowIndexByCVKey.ContainsKey(sCVKey) Then
                            Dim iRI As Integer = CInt(CTRowIndexByCVKey(sCVKey))
                            ' The row found through the key is checked for Nothing before its
                            ' TLRows cell is changed.
                            Dim DRi As DataRow = Me.Data(iRI)
                            If Not DRi Is Nothing Then
                                Dim sTLRows As String = Converts.ToStr(DRi("TLRows"), "").Trim
                                sTLRows = sTLRows & IIf(sTLRows <> "", ";", "") & iRowT
                                DRi("TLRows") = sTLRows
                            End If
                        End If
                        ' Makes the end of the method set Height to -1 on every row written for
                        ' this item and give back its sequence number.
                        bDaChietTinh = True
                    End If
                End If

                Dim dKL As Double = Checks.GetCellDouble(.Item("KL"), 0)
                ' CDbl raises on a missing or non-numeric coefficient, and that ends in the Catch
                ' block with False.
                Dim hsVL As Double = CDbl(.Item("HSVL"))
                Dim hsNC As Double = CDbl(.Item("HSNC"))
                Dim hsM As Double = CDbl(.Item("HSM"))
                ' Each sheet price is divided by its coefficient, and the rows below multiply by
                ' the same coefficient. DGVL 1,200 with HSVL 1.2 gives DgVLc 1,000 and
                ' ThanhTien_VL 1,200 again. A zero coefficient divides by 1 instead, so with HSVL
                ' 0 the price stays 1,200 but the amount becomes 0.
                Dim DgVLc As Double = Checks.GetCellDouble(.Item("DGVL"), 0) / IIf(hsVL = 0, 1, hsVL)
                Dim DgVLp As Double = Checks.GetCellDouble(.Item("DGVLP"), 0) / IIf(hsVL = 0, 1, hsVL)
                Dim DgNC As Double = Checks.GetCellDouble(.Item("DGNC"), 0) / IIf(hsNC = 0, 1, hsNC)
                Dim DgM As Double = Checks.GetCellDouble(.Item("DGM"), 0) / IIf(hsM = 0, 1, hsM)

                ' Header row of the work item: code, name and unit are linked to columns C, D and
                ' E of the source sheet row, the kind is "CV", and the table index is DGrRI. Its
                ' amount cell is filled only in the material-cost-only branch.
                Dim nR As DataRow = _Data.Rows.Add(NewRowArr("", iSTT, .Item("MSCV") & sp_iCell & "='Tiên lượng'!C" & (iRowT + 1), "", _
                .Item("TenCV") & sp_iCell & "='Tiên lượng'!D" & (iRowT + 1), .Item("DVTinh") & sp_iCell & "='Tiên lượng'!E" & (iRowT + 1), _
                "", "", "", "", .Item("RowIndex"), "CV", DGrRI, 0, "", ""))
                ' TLRows starts with this source row; later merged duplicates append theirs here.
                nR("TLRows") = iRowT
                ' Only the first header row per key is recorded. Duplicates do not replace it, so
                ' their source rows accumulate on that first row. With merging off, the key is the
                ' empty string.
                If Not CTRowIndexByCVKey.ContainsKey(sCVKey) Then
                    CTRowIndexByCVKey.Add(sCVKey, DGrRI)
                End If
                ' This is the one increment for a written work item; it is undone at the end for a
                ' merged duplicate.
                iSTT += 1

                Dim VTs As String = .Item("VTs")
                ' The component string of the row is parsed once. Whether its four lists are
                ' present decides the branch taken below.
                Dim CV As New Zendaria.EtaData.cHPCV(VTs)
                Dim GiaVL As BrameNix.mEnums.GiaEnum

                GiaVL = BrameNix.mEnums.GiaEnum.GiaGoc
                ' Price calculation runs for each of price kinds GiaGoc to GiaHT before any component list
                ' is read below.
                CV.TinhGiaVLKC(GiaVL)
                GiaVL = BrameNix.mEnums.GiaEnum.GiaTB
                CV.TinhGiaVLKC(GiaVL)
                GiaVL = BrameNix.mEnums.GiaEnum.GiaTBxHS
                CV.TinhGiaVLKC(GiaVL)
                GiaVL = BrameNix.mEnums.GiaEnum.GiaHT
                CV.TinhGiaVLKC(GiaVL)


                ' The same four price kinds are run for the sub-material components.
                Dim GiaVLP As BrameNix.mEnums.GiaEnum = BrameNix.mEnums.GiaEnum.GiaGoc
                CV.TinhGiaVLKP(GiaVLP)
                GiaVLP = BrameNix.mEnums.GiaEnum.GiaTB
                CV.TinhGiaVLKP(GiaVLP)
                GiaVLP = BrameNix.mEnums.GiaEnum.GiaTBxHS
                CV.TinhGiaVLKP(GiaVLP)
                GiaVLP = BrameNix.mEnums.GiaEnum.GiaHT
                CV.TinhGiaVLKP(GiaVLP)

                ' The same four price kinds are run for the machine components.
                Dim GiaM = BrameNix.mEnums.GiaEnum.GiaGoc
                CV.TinhGiaMayKhac(GiaM)
                GiaM = BrameNix.mEnums.GiaEnum.GiaTB
                CV.TinhGiaMayKhac(GiaM)
                GiaM = BrameNix.mEnums.GiaEnum.GiaTBxHS
                CV.TinhGiaMayKhac(GiaM)
                GiaM = BrameNix.mEnums.GiaEnum.GiaHT
                CV.TinhGiaMayKhac(GiaM)

                Dim Chiettinhthanhcong As Boolean = False

                ' True only when all four component lists are Nothing; the rows then come from
                ' unit prices alone. If any list exists, even an empty array, the Else branch is
                ' taken and each group falls back to unit prices on its own.
                If CV.VatLieuCs Is Nothing AndAlso CV.VatLieuPs Is Nothing AndAlso CV.NhanCongs Is Nothing AndAlso CV.Mays Is Nothing Then
                    Chiettinhthanhcong = True
                End If

                ' PosLine maps a group or cost name (VL, VLP, NC, M, T, C, TL, Gtt, GTGT, Gst,
                ' Ggt, Gxd) to the table index of its row. Hashtable.Add raises on a repeated key,
                ' so each name is added at most once per call.
                Dim CachHienThiXX As String = " - "
                Dim htTT As String = ""
                Dim sFormulaChung As String = ""
                Dim PosLine As New Hashtable
                If Chiettinhthanhcong Then
                    ' With every unit price zero, a placeholder group is still written for each
                    ' enabled kind (CoVL, CoNC, CoMay), with zero amounts.
                    If DgVLc = 0 And DgVLp = 0 And DgNC = 0 And DgM = 0 Then
                        If CoVL Then
                            ' Group layout: header at sVLStart, detail at sVLStart + 1. Table
                            ' index i is sheet row i + 1, so the detail amount is cell J(sVLStart
                            ' + 2). With sVLStart 20, the detail is index 21, sheet row 22, and
                            ' its formula is PRODUCT(G22; H22; I22).
                            Dim sVLStart As Integer = LastRowIndex + 1
                            PosLine.Add("VL", sVLStart)
                            ThanhTien_VL = DgVLc * hsVL

                            ThanhTien_VLP = 0
                            ' The header amount starts as 0 and is replaced after Write_HesoVT has
                            ' run.
                            Dim r As DataRow = _Data.Rows.Add(NewRowArr("", "", "", "", "Vật liệu", "VL", "", "", "", 0, "", "NhomVLC", sVLStart, 0, "", ""))

                            _Data.Rows.Add(NewRowArr("", "", "", "", _
                            "" & CachHienThiXX & "Vật liệu theo đơn giá", _
                            .Item("DVTinh") & sp_iCell & "='Tiên lượng'!E" & (iRowT + 1) _
                            , 1, _
                            DgVLc & sp_iCell & "='Tiên lượng'!N" & (iRowT + 1), _
                            hsVL & sp_iCell & "='Tiên lượng'!V" & (iRowT + 1), _
                            ThanhTien_VL & sp_iCell & "=PRODUCT(G" & sVLStart + 2 & "; H" & sVLStart + 2 & "; I" & sVLStart + 2 & ")", "", _
                            "VT", _
                            sVLStart + 1, 0, "", ""))

                            ' Formula that points at the detail row's amount; it is handed to
                            ' Write_HesoVT as the starting value.
                            sFormulaChung = "=J" & (sVLStart + 2)
                            ' Materials pass 1 as the first and third coefficients and hsRVL as
                            ' the second. After the call, the header is pointed at J of whatever
                            ' row is now last, so any rows Write_HesoVT appended feed the group
                            ' total.
                            Write_HesoVT(1, hsRVL, 1, ThanhTien_VL, htTT, sFormulaChung, sVLStart + 2, "VL", " - ")
                            r.Item(ColIndex_ThanhTien) = ThanhTien_VL & sp_iCell & "=J" & (LastRowIndex + 1)
                        End If
                        If CoNC Then
                            Dim sNCStart = LastRowIndex + 1
                            PosLine.Add("NC", sNCStart)
                            ' In this branch DgNC is 0, so the labour amount is 0 whatever hsNC
                            ' is.
                            ThanhTien_NC = DgNC * hsNC
                            Dim r As DataRow
                            r = _Data.Rows.Add(NewRowArr("", "", "", "", "Nhân công", "NC", "", "", "", ThanhTien_NC & sp_iCell & "=J" & (sNCStart + 2), "", "NhomNC", sNCStart, 0, "", ""))

                            _Data.Rows.Add(NewRowArr("", "", "", "", _
                            "" & CachHienThiXX & "Nhân công theo đơn giá", _
                            "công", _
                            1, _
                            DgNC & sp_iCell & "='Tiên lượng'!P" & (iRowT + 1), _
                            hsNC & sp_iCell & "='Tiên lượng'!W" & (iRowT + 1), _
                            ThanhTien_NC & sp_iCell & "=PRODUCT(G" & sNCStart + 2 & "; H" & sNCStart + 2 & "; I" & sNCStart + 2 & ")", "", _
                            "VT", _
                            sNCStart + 1, 0, "", ""))

                            sFormulaChung = "=J" & (sNCStart + 2)
                            ' Labour passes all three of its coefficients (hsBGNC, hsRNC, hsKVNC),
                            ' whereas materials pass 1 in the first and third places.
                            Write_HesoVT(hsBGNC, hsRNC, hsKVNC, ThanhTien_NC, htTT, sFormulaChung, sNCStart + 2, "NC", " - ")
                            r.Item(ColIndex_ThanhTien) = ThanhTien_NC & sp_iCell & "=J" & (LastRowIndex + 1)
                        End If
                        If CoMay Then
                            Dim sMStart = LastRowIndex + 1
                            PosLine.Add("M", sMStart)
                            ThanhTien_M = DgM * hsM
                            Dim r As DataRow = _Data.Rows.Add(NewRowArr("", "", "", "", "Máy", "M", "", "", "", ThanhTien_M, "", "NhomM", sMStart, 0, "", ""))

                            Call _Data.Rows.Add(NewRowArr("", "", "", "", _
                            "" & CachHienThiXX & "Máy theo đơn giá", _
                            "ca", _
                            1, _
                            DgM & sp_iCell & "='Tiên lượng'!Q" & (iRowT + 1), _
                            hsM & sp_iCell & "='Tiên lượng'!X" & (iRowT + 1), _
                            ThanhTien_M & sp_iCell & "=PRODUCT(G" & sMStart + 2 & "; H" & sMStart + 2 & "; I" & sMStart + 2 & ")", "", _
                            "VT", _
                            sMStart + 1, 0, "", ""))
                            sFormulaChung = "=J" & (sMStart + 2)
                            Write_HesoVT(hsBGM, hsRM, hsKVM, ThanhTien_M, htTT, sFormulaChung, sMStart + 2, "M", " - ")
                            r.Item(ColIndex_ThanhTien) = ThanhTien_M & sp_iCell & "=J" & (LastRowIndex + 1)
                        End If

                    Else

                        ' When at least one unit price is nonzero, each group is written only when
                        ' its own price is nonzero. For labour and machines, the matching Co flag
                        ' must also be set.
                        If CoVL Then
                            ' TachVLChinhPhu splits materials into a main group (VL, column N) and
                            ' a sub group (VLP, column O). Without it, the two prices are summed
                            ' into one group.
                            If TachVLChinhPhu Then
                                ' A Double used as a condition converts to True for any nonzero
                                ' value, negative values included.
                                If DgVLc Then
                                    Dim sVLStart As Integer = LastRowIndex + 1
                                    PosLine.Add("VL", sVLStart)
                                    ThanhTien_VL = DgVLc * hsVL
                                    Dim strVL As String = "Vật liệu"
                                    ' The caption says main material only when a sub-material
                                    ' price also exists; otherwise it stays plain material.
                                    If DgVLp Then
                                        strVL = "Vật liệu chính"
                                    End If
                                    Dim r As DataRow = _Data.Rows.Add(NewRowArr("", "", "", "", strVL, "VL", "", "", "", ThanhTien_VL & sp_iCell & "=J" & (sVLStart + 2), "", "NhomVLC", sVLStart, 0, "", ""))

                                    _Data.Rows.Add(NewRowArr("", "", "", "", _
                                    "" & CachHienThiXX & "" & strVL & " theo đơn giá", _
                                    .Item("DVTinh") & sp_iCell & "='Tiên lượng'!E" & (iRowT + 1), _
                                    1, _
                                    DgVLc & sp_iCell & "='Tiên lượng'!N" & (iRowT + 1), _
                                    hsVL & sp_iCell & "='Tiên lượng'!V" & (iRowT + 1), _
                                    ThanhTien_VL & sp_iCell & "=PRODUCT(G" & sVLStart + 2 & "; H" & sVLStart + 2 & "; I" & sVLStart + 2 & ")", "", _
                                    "VT", _
                                    sVLStart + 1, 0, "", ""))

                                    sFormulaChung = "=J" & (sVLStart + 2)
                                    Write_HesoVT(1, hsRVL, 1, ThanhTien_VL, htTT, sFormulaChung, sVLStart + 2, "VL", " - ")
                                    r.Item(ColIndex_ThanhTien) = ThanhTien_VL & sp_iCell & "=J" & (LastRowIndex + 1)
                                End If
                                ' The sub-material group uses its own key "VLP" and price column
                                ' O, but shares the material coefficient hsVL, column V and the
                                ' "VL" kind passed to Write_HesoVT.
                                If DgVLp Then
                                    Dim sVLStart As Integer = LastRowIndex + 1
                                    PosLine.Add("VLP", sVLStart)
                                    ThanhTien_VLP = DgVLp * hsVL
                                    Dim r As DataRow = _Data.Rows.Add(NewRowArr("", "", "", "", "Vật liệu phụ", "VLP", "", "", "", ThanhTien_VLP & sp_iCell & "=J" & (sVLStart + 2), "", "NhomVLP", sVLStart, 0, "", ""))
                                    _Data.Rows.Add(NewRowArr("", "", "", "", _
                                    "" & CachHienThiXX & "Vật liệu phụ theo đơn giá", _
                                    .Item("DVTinh") & sp_iCell & "='Tiên lượng'!E" & (iRowT + 1), _
                                    1, _
                                    DgVLp & sp_iCell & "='Tiên lượng'!O" & (iRowT + 1), _
                                    hsVL & sp_iCell & "='Tiên lượng'!V" & (iRowT + 1), _
                                    ThanhTien_VLP & sp_iCell & "=PRODUCT(G" & sVLStart + 2 & "; H" & sVLStart + 2 & "; I" & sVLStart + 2 & ")", "", _
                                    "VT", _
                                    sVLStart + 1, 0, "", ""))

                                    sFormulaChung = "=J" & (sVLStart + 2)
                                    Write_HesoVT(1, hsRVL, 1, ThanhTien_VLP, htTT, sFormulaChung, sVLStart + 2, "VL", " - ")
                                    r.Item(ColIndex_ThanhTien) = ThanhTien_VLP & sp_iCell & "=J" & (LastRowIndex + 1)
                                End If
                            Else
                                ' The combined group is skipped when the two prices sum to 0. For
                                ' DgVLc 800, DgVLp 200 and hsVL 1.1, the detail price is 1,000,
                                ' linked as N + O, and the amount is 1,100.
                                If DgVLp + DgVLc = 0 Then
                                Else
                                    Dim sVLStart As Integer = LastRowIndex + 1
                                    PosLine.Add("VL", sVLStart)
                                    ThanhTien_VL = (DgVLc + DgVLp) * hsVL
                                    Dim r As DataRow = _Data.Rows.Add(NewRowArr("", "", "", "", "Vật liệu", "VL", "", "", "", ThanhTien_VL & sp_iCell & "=J" & (sVLStart + 2), "", "NhomVLC", sVLStart, 0, "", ""))
                                    _Data.Rows.Add(NewRowArr("", "", "", "", _
                                    "" & CachHienThiXX & "Vật liệu theo đơn giá", _
                                    .Item("DVTinh") & sp_iCell & "='Tiên lượng'!E" & (iRowT + 1), _
                                    1, _
                                    (DgVLc + DgVLp) & sp_iCell & "='Tiên lượng'!N" & (iRowT + 1) & "+'Tiên lượng'!O" & (iRowT + 1), _
                                    hsVL & sp_iCell & "='Tiên lượng'!V" & (iRowT + 1), _
                                    ThanhTien_VL & sp_iCell & "=PRODUCT(G" & sVLStart + 2 & "; H" & sVLStart + 2 & "; I" & sVLStart + 2 & ")", "", _
                                    "VT", _
                                    sVLStart + 1, 0, "", ""))

                                    sFormulaChung = "=J" & (sVLStart + 2)
                                    Write_HesoVT(1, hsRVL, 1, ThanhTien_VL, htTT, sFormulaChung, sVLStart + 2, "VL", " - ")
                                    r.Item(ColIndex_ThanhTien) = ThanhTien_VL & sp_iCell & "=J" & (LastRowIndex + 1)
                                End If
                            End If
                        End If
                        ' Labour is written only with CoNC set and a nonzero price; the price is
                        ' linked to column P and the coefficient to column W.
                        If CoNC And DgNC <> 0 Then
                            Dim sNCStart = LastRowIndex + 1
                            PosLine.Add("NC", sNCStart)
                            ThanhTien_NC = DgNC * hsNC
                            Dim r As DataRow = _Data.Rows.Add(NewRowArr("", "", "", "", "Nhân công", "NC", "", "", "", ThanhTien_NC & sp_iCell & "=J" & (sNCStart + 2), "", "NhomNC", sNCStart, 0, "", ""))

                            Call _Data.Rows.Add(NewRowArr("", "", "", "", _
                            "" & CachHienThiXX & "Nhân công theo đơn giá", _
                            "công", _
                            1, _
                            DgNC & sp_iCell & "='Tiên lượng'!P" & (iRowT + 1), _
                            hsNC & sp_iCell & "='Tiên lượng'!W" & (iRowT + 1), _
                            ThanhTien_NC & sp_iCell & "=PRODUCT(G" & sNCStart + 2 & "; H" & sNCStart + 2 & "; I" & sNCStart + 2 & ")", "", _
                            "VT", _
                            sNCStart + 1, 0, "", ""))

                            sFormulaChung = "=J" & (sNCStart + 2)
                            Write_HesoVT(hsBGNC, hsRNC, hsKVNC, ThanhTien_NC, htTT, sFormulaChung, sNCStart + 2, "NC", " - ")
                            r.Item(ColIndex_ThanhTien) = ThanhTien_NC & sp_iCell & "=J" & (LastRowIndex + 1)
                        End If
                        ' Machines are written only with CoMay set and a nonzero price; the price
                        ' is linked to column Q and the coefficient to column X.
                        If CoMay And DgM <> 0 Then
                            Dim sMStart = LastRowIndex + 1
                            PosLine.Add("M", sMStart)
                            ThanhTien_M = DgM * hsM
                            Dim r As DataRow = _Data.Rows.Add(NewRowArr("", "", "", "", "Máy thi công", "M", "", "", "", ThanhTien_M & sp_iCell & "=J" & (sMStart + 2), "", "NhomM", sMStart, 0, "", ""))
                            Call _Data.Rows.Add(NewRowArr("", "", "", "", _
                            "" & CachHienThiXX & "Máy theo đơn giá", _
                            "ca", _
                            1, _
                            DgM & sp_iCell & "='Tiên lượng'!Q" & (iRowT + 1), _
                            hsM & sp_iCell & "='Tiên lượng'!X" & (iRowT + 1), _
                            ThanhTien_M & sp_iCell & "=PRODUCT(G" & sMStart + 2 & "; H" & sMStart + 2 & "; I" & sMStart + 2 & ")", "", _
                            "VT", _
                            sMStart + 1, 0, "", ""))

                            sFormulaChung = "=J" & (sMStart + 2)
                            Write_HesoVT(hsBGM, hsRM, hsKVM, ThanhTien_M, htTT, sFormulaChung, sMStart + 2, "M", " - ")
                            r.Item(ColIndex_ThanhTien) = ThanhTien_M & sp_iCell & "=J" & (LastRowIndex + 1)
                        End If
                    End If
                Else
                    ' For each group, the flag is set True first and cleared when the component
                    ' list wrote the group. While it stays True, the group falls back to
                    ' unit-price rows exactly as in the branch above.
                    Dim CV_NgoaiTruongHop As Boolean = False

                    If CoVL Then
                        If TachVLChinhPhu Then
                            CV_NgoaiTruongHop = True
                            ' The position is recorded before the call, because WriteVL_VLp_NC_M
                            ' appends its rows starting at LastRowIndex + 1. It gets the list, the
                            ' unit price, the group name, the coefficient, the header index DGrRI
                            ' and three coefficients, and returns the group total.
                            If Not CV.ShowedVatLieuCs Is Nothing AndAlso CV.ShowedVatLieuCs.Length > 0 Then
                                PosLine.Add("VL", LastRowIndex + 1)
                                ThanhTien_VL = WriteVL_VLp_NC_M(CV.ShowedVatLieuCs, DgVLc, "VL", hsVL, DGrRI, 1, hsRVL, 1)
                                CV_NgoaiTruongHop = False
                            End If
                            If CV_NgoaiTruongHop Then
                                If DgVLc <> 0 Then
                                    Dim sVLStart As Integer = LastRowIndex + 1
                                    PosLine.Add("VL", sVLStart)
                                    ThanhTien_VL = DgVLc * hsVL
                                    Dim strVL As String = "Vật liệu"
                                    If DgVLp Then
                                        strVL = "Vật liệu chính"
                                    End If
                                    Dim r As DataRow = _Data.Rows.Add(NewRowArr("", "", "", "", strVL, "VL", "", "", "", ThanhTien_VL & sp_iCell & "=J" & (sVLStart + 2), "", "NhomVLC", sVLStart, 0, "", ""))

                                    _Data.Rows.Add(NewRowArr("", "", "", "", _
                                    "" & CachHienThiXX & "" & strVL & " theo đơn giá", _
                                    .Item("DVTinh") & sp_iCell & "='Tiên lượng'!E" & (iRowT + 1), _
                                    1, _
                                    DgVLc & sp_iCell & "='Tiên lượng'!N" & (iRowT + 1), _
                                    hsVL & sp_iCell & "='Tiên lượng'!V" & (iRowT + 1), _
                                    ThanhTien_VL & sp_iCell & "=PRODUCT(G" & sVLStart + 2 & "; H" & sVLStart + 2 & "; I" & sVLStart + 2 & ")", "", _
                                    "VT", _
                                    sVLStart + 1, 0, "", ""))

                                    sFormulaChung = "=J" & (sVLStart + 2)
                                    Write_HesoVT(1, hsRVL, 1, ThanhTien_VL, htTT, sFormulaChung, sVLStart + 2, "VL", " - ")
                                    r.Item(ColIndex_ThanhTien) = ThanhTien_VL & sp_iCell & "=J" & (LastRowIndex + 1)
                                End If
                            End If
                            ' The flag is re-armed for the sub-material list, which is handled
                            ' independently of the main one.
                            CV_NgoaiTruongHop = True
                            If Not CV.ShowedVatLieuPs Is Nothing AndAlso CV.ShowedVatLieuPs.Length > 0 Then
                                Dim IDx As Integer = LastRowIndex + 1
                                PosLine.Add("VLP", LastRowIndex + 1)
                                ThanhTien_VLP = WriteVL_VLp_NC_M(CV.ShowedVatLieuPs, DgVLp, "VLP", hsVL, DGrRI, 1, hsRVL, 1)
                                ' If the call appended no rows, LastRowIndex is unchanged, so the
                                ' VLP position is dropped and no later formula points at a row
                                ' that was never written.
                                If LastRowIndex + 1 = IDx Then PosLine.Remove("VLP")
                                CV_NgoaiTruongHop = False
                            End If
                            If CV_NgoaiTruongHop Then
                                If DgVLp Then
                                    Dim sVLStart As Integer = LastRowIndex + 1
                                    PosLine.Add("VLP", sVLStart)
                                    ThanhTien_VLP = DgVLp * hsVL
                                    Dim r As DataRow = _Data.Rows.Add(NewRowArr("", "", "", "", "Vật liệu phụ", "VLP", "", "", "", ThanhTien_VLP & sp_iCell & "=J" & (sVLStart + 2), "", "NhomVLP", sVLStart, 0, "", ""))
                                    _Data.Rows.Add(NewRowArr("", "", "", "", _
                                    "" & CachHienThiXX & "Vật liệu phụ theo đơn giá", _
                                    .Item("DVTinh") & sp_iCell & "='Tiên lượng'!E" & (iRowT + 1), _
                                    1, _
                                    DgVLp & sp_iCell & "='Tiên lượng'!O" & (iRowT + 1), _
                                    hsVL & sp_iCell & "='Tiên lượng'!V" & (iRowT + 1), _
                                    ThanhTien_VLP & sp_iCell & "=PRODUCT(G" & sVLStart + 2 & "; H" & sVLStart + 2 & "; I" & sVLStart + 2 & ")", "", _
                                    "VT", _
                                    sVLStart + 1, 0, "", ""))

                                    sFormulaChung = "=J" & (sVLStart + 2)
                                    Write_HesoVT(1, hsRVL, 1, ThanhTien_VLP, htTT, sFormulaChung, sVLStart + 2, "VL", " - ")
                                    r.Item(ColIndex_ThanhTien) = ThanhTien_VLP & sp_iCell & "=J" & (LastRowIndex + 1)
                                End If
                            End If

                        Else
                            CV_NgoaiTruongHop = True
                            ' Without the split, the combined ShowedVatLieus list is written
                            ' against the summed price DgVLc + DgVLp.
                            If Not CV.ShowedVatLieus Is Nothing AndAlso CV.ShowedVatLieus.Length > 0 Then
                                PosLine.Add("VL", LastRowIndex + 1)
                                ThanhTien_VL = WriteVL_VLp_NC_M(CV.ShowedVatLieus, DgVLc + DgVLp, "VL", hsVL, DGrRI, 1, hsRVL, 1)
                                CV_NgoaiTruongHop = False
                            End If
                            If CV_NgoaiTruongHop Then
                                ' The summed price converts to True when nonzero.
                                If DgVLp + DgVLc Then
                                    Dim sVLStart As Integer = LastRowIndex + 1
                                    PosLine.Add("VL", sVLStart)
                                    ThanhTien_VL = (DgVLc + DgVLp) * hsVL
                                    Dim r As DataRow = _Data.Rows.Add(NewRowArr("", "", "", "", "Vật liệu", "VL", "", "", "", ThanhTien_VL & sp_iCell & "=J" & (sVLStart + 2), "", "NhomVLC", sVLStart, 0, "", ""))
                                    _Data.Rows.Add(NewRowArr("", "", "", "", _
                                    "" & CachHienThiXX & "Vật liệu theo đơn giá", _
                                    .Item("DVTinh") & sp_iCell & "='Tiên lượng'!E" & (iRowT + 1), _
                                    1, _
                                    (DgVLc + DgVLp) & sp_iCell & "='Tiên lượng'!N" & (iRowT + 1) & "+'Tiên lượng'!O" & (iRowT + 1), _
                                    hsVL & sp_iCell & "='Tiên lượng'!V" & (iRowT + 1), _
                                    ThanhTien_VL & sp_iCell & "=PRODUCT(G" & sVLStart + 2 & "; H" & sVLStart + 2 & "; I" & sVLStart + 2 & ")", "", _
                                    "VT", _
                                    sVLStart + 1, 0, "", ""))

                                    sFormulaChung = "=J" & (sVLStart + 2)
                                    Write_HesoVT(1, hsRVL, 1, ThanhTien_VL, htTT, sFormulaChung, sVLStart + 2, "VL", " - ")
                                    r.Item(ColIndex_ThanhTien) = ThanhTien_VL & sp_iCell & "=J" & (LastRowIndex + 1)
                                End If
                            End If
                        End If
                    End If

                    If CoNC Then
                        CV_NgoaiTruongHop = True
                        ' Labour components come from NhanCongs and use the three labour
                        ' coefficients.
                        If Not CV.NhanCongs Is Nothing AndAlso CV.NhanCongs.Length > 0 Then
                            PosLine.Add("NC", LastRowIndex + 1)
                            ThanhTien_NC = WriteVL_VLp_NC_M(CV.NhanCongs, DgNC, "NC", hsNC, DGrRI, hsBGNC, hsRNC, hsKVNC)
                            CV_NgoaiTruongHop = False
                        End If
                        ' VB And evaluates both sides; the fallback runs only when no list was
                        ' written and the price is nonzero.
                        If CV_NgoaiTruongHop And DgNC <> 0 Then
                            Dim sNCStart = LastRowIndex + 1
                            PosLine.Add("NC", sNCStart)
                            ThanhTien_NC = DgNC * hsNC
                            Dim r As DataRow = _Data.Rows.Add(NewRowArr("", "", "", "", "Nhân công", "NC", "", "", "", ThanhTien_NC & sp_iCell & "=J" & (sNCStart + 2), "", "NhomNC", sNCStart, 0, "", ""))

                            Call _Data.Rows.Add(NewRowArr("", "", "", "", _
                            "" & CachHienThiXX & "Nhân công theo đơn giá", _
                            "công", _
                            1, _
                            DgNC & sp_iCell & "='Tiên lượng'!P" & (iRowT + 1), _
                            hsNC & sp_iCell & "='Tiên lượng'!W" & (iRowT + 1), _
                            ThanhTien_NC & sp_iCell & "=PRODUCT(G" & sNCStart + 2 & "; H" & sNCStart + 2 & "; I" & sNCStart + 2 & ")", "", _
                            "VT", _
                            sNCStart + 1, 0, "", ""))

                            sFormulaChung = "=J" & (sNCStart + 2)
                            Write_HesoVT(hsBGNC, hsRNC, hsKVNC, ThanhTien_NC, htTT, sFormulaChung, sNCStart + 2, "NC", " - ")
                            r.Item(ColIndex_ThanhTien) = ThanhTien_NC & sp_iCell & "=J" & (LastRowIndex + 1)
                        End If
                    End If
                    If CoMay Then
                        CV_NgoaiTruongHop = True
                        ' Machine components come from Mays and use the three machine
                        ' coefficients.
                        If Not CV.Mays Is Nothing AndAlso CV.Mays.Length > 0 Then
                            PosLine.Add("M", LastRowIndex + 1)
                            ThanhTien_M = WriteVL_VLp_NC_M(CV.Mays, DgM, "M", hsM, DGrRI, hsBGM, hsRM, hsKVM)
                            CV_NgoaiTruongHop = False
                        End If
                        If CV_NgoaiTruongHop And DgM <> 0 Then
                            Dim sMStart = LastRowIndex + 1
                            PosLine.Add("M", sMStart)
                            ThanhTien_M = DgM * hsM
                            Dim r As DataRow = _Data.Rows.Add(NewRowArr("", "", "", "", "Máy thi công", "M", "", "", "", ThanhTien_M & sp_iCell & "=J" & (sMStart + 2), "", "NhomM", sMStart, 0, "", ""))
                            Call _Data.Rows.Add(NewRowArr("", "", "", "", _
                            "" & CachHienThiXX & "Máy theo đơn giá", _
                            "ca", _
                            1, _
                            DgM & sp_iCell & "='Tiên lượng'!Q" & (iRowT + 1), _
                            hsM & sp_iCell & "='Tiên lượng'!X" & (iRowT + 1), _
                            ThanhTien_M & sp_iCell & "=PRODUCT(G" & sMStart + 2 & "; H" & sMStart + 2 & "; I" & sMStart + 2 & ")", "", _
                            "VT", _
                            sMStart + 1, 0, "", ""))

                            sFormulaChung = "=J" & (sMStart + 2)
                            Write_HesoVT(hsBGM, hsRM, hsKVM, ThanhTien_M, htTT, sFormulaChung, sMStart + 2, "M", " - ")
                            r.Item(ColIndex_ThanhTien) = ThanhTien_M & sp_iCell & "=J" & (LastRowIndex + 1)
                        End If
                    End If
                End If

                ' Material-cost-only result: "iRowT,total;pos,value" for VL, VLP, NC and M in that
                ' order, with an empty position for an unwritten group. For iRowT 9, VL at 20
                ' worth 1,200 and NC at 24 worth 500, it is "9,1700;20,1200;,0;24,500;,0". This
                ' differs from the three-part format written at the end.
                If ChiTinhCPVatTu Then
                    DonGiaChuyenNoi = ThanhTien_VL + ThanhTien_VLP + ThanhTien_NC + ThanhTien_M
                    Dim t As String
                    t = ""
                    If PosLine.ContainsKey("VL") Then
                        t = PosLine("VL") & "," & ThanhTien_VL
                    Else
                        t = "," & ThanhTien_VL
                    End If
                    If PosLine.ContainsKey("VLP") Then
                        t = t & ";" & PosLine("VLP") & "," & ThanhTien_VLP
                    Else
                        t = t & ";," & ThanhTien_VLP
                    End If
                    If PosLine.ContainsKey("NC") Then
                        t = t & ";" & PosLine("NC") & "," & ThanhTien_NC
                    Else
                        t = t & ";," & ThanhTien_NC
                    End If
                    If PosLine.ContainsKey("M") Then
                        t = t & ";" & PosLine("M") & "," & ThanhTien_M
                    Else
                        t = t & ";," & ThanhTien_M
                    End If
                    DR("DGChietTinh") = iRowT & "," & DonGiaChuyenNoi & ";" & t
                    t = ""
                    ' The header amount sums J of each group header row, using sheet row = index +
                    ' 1. VL at 20 and NC at 24 give "=J21+J24". The leading "+" is removed when VL
                    ' is absent. With no group at all, the formula part stays empty.
                    If PosLine.ContainsKey("VL") Then
                        t = "J" & (PosLine("VL") + 1)
                    End If
                    If PosLine.ContainsKey("VLP") Then
                        t = t & "+J" & (PosLine("VLP") + 1)
                    End If

                    If PosLine.ContainsKey("NC") Then
                        t = t & "+J" & (PosLine("NC") + 1)
                    End If

                    If PosLine.ContainsKey("M") Then
                        t = t & "+J" & (PosLine("M") + 1)
                    End If
                    If t <> "" Then
                        If t.StartsWith("+") Then t = t.Substring(1)
                        t = "=" & t
                    End If
                    nR(ColIndex_ThanhTien) = DonGiaChuyenNoi & sp_iCell & t
                    ' Returns before any overhead row is written; the Finally block still runs.
                    Return True
                End If

                ' The rates are copied from class members into locals; hsDBGT is read through a
                ' call.
                Dim hsTTPK, hsCPC, hsTLTTT, hsVAT, hsLTNT, hsDBGT As Double
                hsTTPK = Me.hsTTPK
                hsCPC = Me.hsCPC
                hsTLTTT = Me.hsTLTTT
                hsVAT = Me.hsVAT
                hsLTNT = Me.hsLTNT
                hsDBGT = Me.hsDBGT()
                Dim sTmp As String
                Dim sTT As String


                ' Overhead rows start directly after the last row of the last group.
                DGChietTinh_LastRowIndex = LastRowIndex + 1


                ' Lists the groups with a nonzero total, joined by "+". The leading "+" is removed
                ' when VL is zero, so NC and M alone give "NC+M".
                sTmp = ""
                If ThanhTien_VL <> 0 Then sTmp = "VL"
                If ThanhTien_VLP <> 0 Then sTmp += "+VLP"
                If ThanhTien_NC <> 0 Then sTmp += "+NC"
                If ThanhTien_M <> 0 Then sTmp += "+M"
                If sTmp.StartsWith("+") Then sTmp = sTmp.Substring(1)
                sTT = sTmp
                If PosLine.ContainsKey("VLP") Then
                    sTT = sTT.Replace("VLP", "J" & (CInt(PosLine("VLP")) + 1))
                End If
                If PosLine.ContainsKey("VL") Then
                    sTT = sTT.Replace("VL", "J" & (CInt(PosLine("VL")) + 1))
                End If
                If PosLine.ContainsKey("NC") Then
                    sTT = sTT.Replace("NC", "J" & (CInt(PosLine("NC")) + 1))
                End If
                If PosLine.ContainsKey("M") Then
                    sTT = sTT.Replace("M", "J" & (CInt(PosLine("M")) + 1))
                End If
                sTT = "=(" & sTT & ")*G" & (DGChietTinh_LastRowIndex + 1)
                ' The direct cost is the sum of all four totals; unwritten groups contribute 0.
                Dim CPTT_VL = ThanhTien_VL + ThanhTien_VLP + ThanhTien_NC + ThanhTien_M
                sTmp = ""
                If ThanhTien_VL <> 0 Then sTmp = "VL"
                If ThanhTien_VLP <> 0 Then sTmp += "+VLP"
                If ThanhTien_NC <> 0 Then sTmp += "+NC"
                If ThanhTien_M <> 0 Then sTmp += "+M"
                If sTmp.StartsWith("+") Then sTmp = sTmp.Substring(1)
                sTT = sTmp
                ' VLP must be replaced before VL, because "VL" is a prefix of "VLP"; replacing VL
                ' first would turn "VLP" into "J21P". With VL at 20, VLP at 23 and NC at 26,
                ' "VL+VLP+NC" becomes "=J21+J24+J27".
                If PosLine.ContainsKey("VLP") Then
                    sTT = sTT.Replace("VLP", "J" & (CInt(PosLine("VLP")) + 1))
                End If
                If PosLine.ContainsKey("VL") Then
                    sTT = sTT.Replace("VL", "J" & (CInt(PosLine("VL")) + 1))
                End If
                If PosLine.ContainsKey("NC") Then
                    sTT = sTT.Replace("NC", "J" & (CInt(PosLine("NC")) + 1))
                End If
                If PosLine.ContainsKey("M") Then
                    sTT = sTT.Replace("M", "J" & (CInt(PosLine("M")) + 1))
                End If
                sTT = "=" & sTT

                ' The caption keeps the symbolic names, for example "(VL+NC)", while the formula
                ' holds cell references. The row is recorded under "T".
                sFormulaChung = "Chi phí trực tiếp (" & sTmp & ")"
                PosLine.Add("T", DGChietTinh_LastRowIndex)
                _Data.Rows.Add(NewRowArr("", "", "", "", _
                 sFormulaChung, "T", "", "", "", CPTT_VL & sp_iCell & sTT, "", _
                 "CPTrucTiep", _
                 DGChietTinh_LastRowIndex, 0, "", ""))
                DGChietTinh_LastRowIndex = DGChietTinh_LastRowIndex + 1
                Dim CPC As Double

                ' Overhead is either direct cost times hsCPC or labour times hsCPC. The rate sits
                ' in the G cell of the overhead row itself. With T at index 29, the overhead row
                ' is index 30 and the formula becomes "=J30*G31"; T 1,000,000 at 0.065 gives
                ' 65,000.
                If CPCTheoNC = False Then
                    sFormulaChung = "CHI PHÍ CHUNG (T x " & hsFormula_CPC & ")"
                    CPC = CPTT_VL * hsCPC
                    sTT = "=T*G" & (DGChietTinh_LastRowIndex + 1)
                    If PosLine.ContainsKey("T") Then
                        sTT = sTT.Replace("T", "J" & (CInt(PosLine("T")) + 1))
                    Else
                        sTT = sTT.Replace("T", "0")
                    End If
                Else
                    sFormulaChung = "CHI PHÍ CHUNG (NC x " & hsFormula_CPC & ")"
                    CPC = ThanhTien_NC * hsCPC
                    sTT = "=NC*G" & (DGChietTinh_LastRowIndex + 1)
                    If PosLine.ContainsKey("NC") Then
                        sTT = sTT.Replace("NC", "J" & (CInt(PosLine("NC")) + 1))
                    Else
                        ' Without a labour row, the formula becomes "=0*G31" while the value is
                        ' still labour times the rate.
                        sTT = sTT.Replace("NC", "0")
                    End If
                End If

                PosLine.Add("C", DGChietTinh_LastRowIndex)
                _Data.Rows.Add(NewRowArr("", "", "", "", _
                 sFormulaChung, "C", _
                    ToPercentStr(hsCPC, 255, True), "", "", CPC & sp_iCell & sTT, "", _
                 "HSCP:hsCPC", _
                    DGChietTinh_LastRowIndex, 0, "", ""))
                DGChietTinh_LastRowIndex = DGChietTinh_LastRowIndex + 1
                sFormulaChung = "THU NHẬP CHỊU THUẾ TÍNH TRƯỚC (T+C) x " & hsFormula_TLTTT
                ' Pre-tax profit is (T + C) times hsTLTTT. T 1,000,000 and C 65,000 at 0.055 give
                ' 58,575. T and C are single letters that never overlap, so their order of
                ' replacement does not matter here.
                Dim TLTTT As Double = (CPTT_VL + CPC) * hsTLTTT
                sTT = "=(T+C)*G" & (DGChietTinh_LastRowIndex + 1)
                If PosLine.ContainsKey("T") Then
                    sTT = sTT.Replace("T", "J" & (CInt(PosLine("T")) + 1))
                End If
                If PosLine.ContainsKey("C") Then
                    sTT = sTT.Replace("C", "J" & (CInt(PosLine("C")) + 1))
                End If
                PosLine.Add("TL", DGChietTinh_LastRowIndex)
                _Data.Rows.Add(NewRowArr("", "", "", "", _
                 sFormulaChung, "TL", _
                    ToPercentStr(hsTLTTT, 255, True), "", "", TLTTT & sp_iCell & sTT, "", _
                 "HSCP:hsTLTTT", _
                 DGChietTinh_LastRowIndex, 0, "", ""))
                DGChietTinh_LastRowIndex = DGChietTinh_LastRowIndex + 1
                sFormulaChung = "Chi phí xây dựng trước thuế (T+C+TL)"
                Dim Gtt As Double = CPTT_VL + CPC + TLTTT
                ' TL is replaced first, because "T" also occurs inside "TL"; replacing T first
                ' would leave "J30L" in the formula.
                sTT = "=T+C+TL"
                If PosLine.ContainsKey("TL") Then
                    sTT = sTT.Replace("TL", "J" & (CInt(PosLine("TL")) + 1))
                End If
                If PosLine.ContainsKey("T") Then
                    sTT = sTT.Replace("T", "J" & (CInt(PosLine("T")) + 1))
                End If
                If PosLine.ContainsKey("C") Then
                    sTT = sTT.Replace("C", "J" & (CInt(PosLine("C")) + 1))
                End If
                PosLine.Add("Gtt", DGChietTinh_LastRowIndex)
                _Data.Rows.Add(NewRowArr("", "", "", "", _
                 sFormulaChung, "Gtt", _
                    "", "", "", Gtt & sp_iCell & sTT, "", _
                 "CPTruocThue", _
                    DGChietTinh_LastRowIndex, 0, "", ""))
                DGChietTinh_LastRowIndex = DGChietTinh_LastRowIndex + 1
                sFormulaChung = "THUẾ GIÁ TRỊ GIA TĂNG (Gtt x " & hsFormula_VAT & ")"
                ' VAT is the pre-tax total times hsVAT: Gtt 1,123,575 at 0.1 gives 112,357.5, and
                ' the after-tax total becomes 1,235,932.5.
                Dim GTGT As Double = Gtt * hsVAT
                sTT = "=Gtt*G" & (DGChietTinh_LastRowIndex + 1)
                If PosLine.ContainsKey("Gtt") Then
                    sTT = sTT.Replace("Gtt", "J" & (CInt(PosLine("Gtt")) + 1))
                End If
                PosLine.Add("GTGT", DGChietTinh_LastRowIndex)
                _Data.Rows.Add(NewRowArr("", "", "", "", _
                 sFormulaChung, "GTGT", _
                    ToPercentStr(hsVAT, 255, True), "", "", GTGT & sp_iCell & sTT, "", _
                 "HSCP:hsVAT", _
                 DGChietTinh_LastRowIndex, 0, "", ""))
                DGChietTinh_LastRowIndex = DGChietTinh_LastRowIndex + 1
                sFormulaChung = "Chi phí xây dựng sau thuế (Gtt+GTGT)"
                Dim Gst As Double = Gtt + GTGT
                ' String.Replace is case-sensitive, so "Gtt" does not match inside "GTGT", and
                ' either order is safe.
                sTT = "=Gtt+GTGT"
                If PosLine.ContainsKey("Gtt") Then
                    sTT = sTT.Replace("Gtt", "J" & (CInt(PosLine("Gtt")) + 1))
                End If
                If PosLine.ContainsKey("GTGT") Then
                    sTT = sTT.Replace("GTGT", "J" & (CInt(PosLine("GTGT")) + 1))
                End If
                PosLine.Add("Gst", DGChietTinh_LastRowIndex)
                _Data.Rows.Add(NewRowArr("", "", "", "", _
                 sFormulaChung, "Gst", _
                    "", "", "", Gst & sp_iCell & sTT, "", _
                 "CPSauThue", _
                    DGChietTinh_LastRowIndex, 0, "", ""))
                DGChietTinh_LastRowIndex = DGChietTinh_LastRowIndex + 1


                Dim Ggt As Double = 0
                ' The optional traffic-assurance cost is Gst times hsDBGT. Its G cell holds the
                ' hsFormula_DBGT text rather than a ToPercentStr value.
                If CoTinhCPDBGiaoThong Then
                    sFormulaChung = "Chi phí đảm bảo giao thông (Gst x " & hsFormula_DBGT & ")"
                    Ggt = Gst * hsDBGT
                    sTT = "=Gst*G" & (DGChietTinh_LastRowIndex + 1)
                    If PosLine.ContainsKey("Gst") Then
                        sTT = sTT.Replace("Gst", "J" & (CInt(PosLine("Gst")) + 1))
                    End If
                    PosLine.Add("Ggt", DGChietTinh_LastRowIndex)
                    _Data.Rows.Add(NewRowArr("", "", "", "", _
                     sFormulaChung, "Ggt", _
                     ("" & hsFormula_DBGT & ""), "", "", Ggt & sp_iCell & sTT, "", _
                     "HSCP:hsDBGT", _
                     DGChietTinh_LastRowIndex, 0, "", ""))
                    DGChietTinh_LastRowIndex = DGChietTinh_LastRowIndex + 1
                End If


                ' No Gxdnt row is written in this method, and Gxdnt stays 0. With CoTinhCPLanTrai
                ' set, the caption still lists the term and the formula gets "+0".
                Dim Gxdnt As Double = 0

                sFormulaChung = "TỔNG CỘNG (Gst"
                sTT = "=Gst"
                If CoTinhCPDBGiaoThong Then
                    sFormulaChung = sFormulaChung & " + Ggt"
                    sTT = sTT & "+Ggt"
                    If PosLine.ContainsKey("Ggt") Then
                        sTT = sTT.Replace("Ggt", "J" & (CInt(PosLine("Ggt")) + 1))
                    End If
                End If

                If CoTinhCPLanTrai Then
                    sFormulaChung = sFormulaChung & " + Gxdnt"
                    sTT = sTT & "+Gxdnt"
                    If PosLine.ContainsKey("Gxdnt") Then
                        sTT = sTT.Replace("Gxdnt", "J" & (CInt(PosLine("Gxdnt")) + 1))
                    Else
                        sTT = sTT.Replace("Gxdnt", "0")
                    End If
                End If

                sFormulaChung = sFormulaChung & ")"
                ' Gst is replaced after the optional terms have been appended; it shares no text
                ' with Ggt or Gxdnt.
                If PosLine.ContainsKey("Gst") Then
                    sTT = sTT.Replace("Gst", "J" & (CInt(PosLine("Gst")) + 1))
                End If
                ' The grand total is the after-tax cost plus the optional traffic-assurance cost.
                DonGiaChuyenNoi = Gst + Ggt + Gxdnt
                PosLine.Add("Gxd", DGChietTinh_LastRowIndex)
                _Data.Rows.Add(NewRowArr("", "", "", "", _
                 sFormulaChung, "Gxd", _
                    "", "", "", DonGiaChuyenNoi & sp_iCell & sTT, "", _
                 "TongCP", _
                    DGChietTinh_LastRowIndex, 0, "", ""))
                DGChietTinh_LastRowIndex = DGChietTinh_LastRowIndex + 1


                ' Result format "total row index;total;header row index": a header at 40 and a
                ' total row at 58 worth 1,235,932.5 give "58;1235932.5;40". The cache stores the
                ' same format.
                DR("DGChietTinh") = DGChietTinh_LastRowIndex - 1 & ";" & DonGiaChuyenNoi & ";" & DGrRI

                ' A merged duplicate keeps every row from its header down to its total row, each
                ' with Height -1, and returns its sequence number to iSTT.
                If bDaChietTinh Then
                    For i As Integer = DGrRI To DGChietTinh_LastRowIndex - 1
                        Me.Data(i).Item("Height") = -1
                    Next
                    iSTT -= 1
                End If
            End With
            Return True
        Catch ex As Exception
            ' Any error is reported and the method returns False. The Finally block does not
            ' cache the key.
            bLoi = True
            ' The exception is reported under the name cChietTinhDoc.FillTLRow.
            BrameNix.mEEr.Report(ex, "cChietTinhDoc.FillTLRow", "", Nothing)
            Return False
        Finally
            ' Runs on every exit path, early returns included. A result is cached only with
            ' merging on, a non-empty key and no error, and only the first result per key is kept.
            ' The table is created here on first use.
            Try
                If hmOrgd.ChietTinh_GopCacCongTacGiongNhau Then
                    If sCVKey <> "" AndAlso Not bLoi Then
                        If DSCVDaChietTinh Is Nothing Then
                            DSCVDaChietTinh = New Hashtable
                        End If
                        If Not DSCVDaChietTinh.ContainsKey(sCVKey) Then
                            DSCVDaChietTinh.Add(sCVKey, DGChietTinh_LastRowIndex - 1 & ";" & DonGiaChuyenNoi & ";" & DGrRI)
                        End If
                    End If
                End If
            Catch ex As Exception
                ' An error while caching is reported and swallowed, so it does not replace the
                ' value the method already returned.
                BrameNix.mEEr.Report(ex, "cChietTinhDoc.FillTLRow 222", "", Nothing)
            End Try
        End Try
    End Function

End Class
