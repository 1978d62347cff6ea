' Resolves and normalises machine norm strings. A string has a cost part, then "///", then rows
' separated by "\\\". GetChuoiDinhMucMay picks a string from the current project (MyCT) or from
' the unit-price collections (DGCollection). It may then overwrite the string's parameters from
' the TT112019, TT132021 or QD1134 tables, and may rewrite labour codes through the AutoConvert
' functions. InitDinhMucMayInfo parses a string into six numbers plus separate labour and fuel row
' arrays, which DinhMucMay and _Get_MSNC_Theo_TT062010 consume. A small key/label list of document
' names, joined by sp_iDataRow, supports lookups in both directions.
Imports BrameNix.ConstDefinition
Imports RenreDex.Zendaria.ZendariaData
Imports RenreDex.Zendaria.Mays.QD1134
Imports BrameNix
Imports MivaTix
Imports ElriNia

Namespace Zendaria.Mays
Module mMays
    ''' <summary>The comparison Filter is called with below: text, case ignored (VB6's name for CompareMethod.Text).</summary>
    Private Const vbText As CompareMethod = CompareMethod.Text
#Region "Văn bản giá ca máy"
    ''' <summary>
    ''' Each entry is a key and a label joined by sp_iDataRow. The lookups below split on that
    ''' separator and read parts 0 and 1, so neither part may contain it.
    ''' </summary>
    Friend VanbanGiaCMs As New List(Of String)

    Friend Sub VanbanGiaCMs_Inits()
        ' Assigning a fresh list first means calling this again does not duplicate entries. The
        ' order of the Add calls is the order VanbanGiaCMs_Values returns.
        VanbanGiaCMs = New List(Of String)
        With VanbanGiaCMs
            .Add("TT062005" & sp_iDataRow & "TT 06/2005/TT-BXD")
            .Add("TT062010" & sp_iDataRow & "TT 06/2010/TT-BXD")
            .Add("QD11342015" & sp_iDataRow & "QĐ 1134/QĐ-BXD")
            .Add("TT112019" & sp_iDataRow & "TT 11/2019/TT-BXD")
            .Add("TT132021" & sp_iDataRow & "TT 13/2021/TT-BXD")
        End With
    End Sub

    ''' <summary>
    ''' Reverse lookup from label to key, e.g. "QĐ 1134/QĐ-BXD" gives "QD11342015". An empty or
    ''' unknown label returns "".
    ''' </summary>
    Friend Function VanbanGiaCMs_GetKey(Value As String) As String
        If Value = "" Then
            Return ""
        End If
        Dim s() As String

        ' The Contains prefilter with the separator in front only narrows the candidates. The
        ' exact comparison below still rejects a label that merely starts with Value.
        Dim foundRow As List(Of String) = VanbanGiaCMs.FindAll(Function(c) c.Contains(sp_iDataRow & Value))
        If foundRow.Count = 0 Then Return ""

        For Each tr As String In foundRow
            s = Split(tr, sp_iDataRow)
            If s(1) = Value Then
                Return s(0)
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Lookup from key to label, e.g. "TT062005" gives "TT 06/2005/TT-BXD". An empty or unknown key
    ''' returns "".
    ''' </summary>
    Friend Function VanbanGiaCMs_GetValue(key As String) As String
        If key = "" Then
            Return ""
        End If
        Dim s() As String

        Dim foundRow As List(Of String) = VanbanGiaCMs.FindAll(Function(c) c.Contains(key & sp_iDataRow))
        If foundRow.Count = 0 Then Return ""

        For Each tr As String In foundRow
            s = Split(tr, sp_iDataRow)
            ' Contains(key & separator) also matches a longer key ending in key, such as "062005"
            ' inside "TT062005". This exact test on part 0 keeps only the true match.
            If s(0) = key Then
                Return s(1)
            End If
        Next
        Return ""
    End Function

    Friend Function VanbanGiaCMs_Values() As String()
        ' The array is sized to the list, so an empty list gives a zero-length array. The labels
        ' come back in list order.
        Dim kq(VanbanGiaCMs.Count - 1) As String
        Dim arr() As String
        For i As Integer = 0 To VanbanGiaCMs.Count - 1
            arr = Split(VanbanGiaCMs(i), sp_iDataRow)
            kq(i) = arr(1)
        Next
        Return kq
    End Function
#End Region
    ''' <summary>
    ''' Lấy chuỗi định mức máy: từ công trình, từ đơn giá; hoán chuyển QM -> M
    ''' </summary>
    Friend Function GetChuoiDinhMucMay(MSVT As String, VanBan As String, FromMyCT As Boolean,
                                  FromDonGia As Boolean, FromTDVT As Boolean,
                                  FromInternet As Boolean,
                                  Optional ByRef _VanBanTinhGiaCMDuocApDung As String = "",
                                  Optional ByVal VanBanTinhGiaNCLaiMay As String = "",
                                  Optional ByRef MaMay1134 As String = "") As String

        ' Any exception is reported and the function returns "". ByRef outputs keep whatever they
        ' were set to before the failure.
        Try
            ' Lan counts loop passes. There is one pass for ordinary codes and at most two for
            ' codes starting with "QM".
            Dim Lan = 0
            Dim DMKq As String = ""
            ' isQM is captured before the loop because MSVT loses its first character after the
            ' first pass. Later steps use it to know the original code was a QM code.
            Dim isQM = MSVT.StartsWith("QM")
            Dim DM1134 As String
            Dim ChuoiDinhMucMayMyCT As String = ""

            Dim NguyenGiaMyCT As Double = 0
            Dim SoCaTrenNamMyCT As Double = 0
            Dim HSThuHoiMyCT As Double = 0
            Dim CPKhauHaoMyCT As Double = 0
            Dim CPSuaChuaMyCT As Double = 0
            Dim CPKhacMyCT As Double = 0
            Dim DMTLsMyCT() As String = Nothing
            Dim DMNLsMyCT() As String = Nothing

            ' With folder "BacNinh" and document "TT062010", the unit-price source is switched off
            ' for every pass.
            Dim QuyDoi1ChieuLanh_OK As Boolean = True
            If TinhTP_FolderName = "BacNinh" AndAlso VanBan = "TT062010" Then
                QuyDoi1ChieuLanh_OK = False
            End If

            Dim ChuoiDinhMucMayDongia As String = ""
            Dim NguyenGiaDongia As Double = 0
            Dim SoCaTrenNamDongia As Double = 0
            Dim HSThuHoiDongia As Double = 0
            Dim CPKhauHaoDongia As Double = 0
            Dim CPSuaChuaDongia As Double = 0
            Dim CPKhacDongia As Double = 0
            Dim DMTLsDongia() As String = Nothing
            Dim DMNLsDongia() As String = Nothing

            ' For this province and machine only, the project source is skipped.
            If TinhTP_UniName = "Nghệ An" AndAlso MSVT = "M0896" Then FromMyCT = False
            Do
                ' Reset on each pass to the requested document. Only the unit-price branch changes
                ' it inside the loop.
                _VanBanTinhGiaCMDuocApDung = VanBan
                Lan = Lan + 1

                'TH1. Từ CT
                If FromMyCT Then
                    ChuoiDinhMucMayMyCT = ChuoiDinhMucMay(MyCT, MSVT, VanBan)
                    InitDinhMucMayInfo(ChuoiDinhMucMayMyCT, NguyenGiaMyCT, SoCaTrenNamMyCT, HSThuHoiMyCT, CPKhauHaoMyCT,
                                   CPSuaChuaMyCT, CPKhacMyCT, DMTLsMyCT, DMNLsMyCT)
                    ' Acceptance rule for the project string. QM codes need a positive repair cost
                    ' (field 4); other codes need a positive original price (field 0) and
                    ' depreciation (field 3). An accepted string ends the search at once.
                    If MSVT.StartsWith("QM") Then
                        If CPSuaChuaMyCT > 0 Then
                            DMKq = ChuoiDinhMucMayMyCT
                            Exit Do 'Dừng lại ngay lập tức
                        End If
                    Else
                        If NguyenGiaMyCT > 0 And CPKhauHaoMyCT > 0 Then
                            DMKq = ChuoiDinhMucMayMyCT
                            Exit Do 'Dừng lại ngay lập tức
                        End If
                    End If

                    ' A string that fails acceptance is still kept as the fallback. The first
                    ' non-empty candidate wins, so a partial project string outranks a later
                    ' partial unit-price string.
                    If DMKq = "" Then DMKq = ChuoiDinhMucMayMyCT
                End If

                'TH2. Từ Đơn giá
                If FromDonGia And QuyDoi1ChieuLanh_OK Then
                    ChuoiDinhMucMayDongia = ChuoiDinhMucMay(MSVT, VanBan)
                    InitDinhMucMayInfo(ChuoiDinhMucMayDongia, NguyenGiaDongia, SoCaTrenNamDongia, HSThuHoiDongia, CPKhauHaoDongia,
                                   CPSuaChuaDongia, CPKhacDongia, DMTLsDongia, DMNLsDongia)

                    ' isQM is the original code's flag, so on the second pass the stripped code is
                    ' still accepted on repair cost alone.
                    If isQM And CPSuaChuaDongia > 0 Then
                        DMKq = ChuoiDinhMucMayDongia
                        Exit Do
                    End If

                    ' Besides price and depreciation, both labour and fuel rows must exist unless
                    ' the province name contains "Nghệ An". Every branch below ends the search,
                    ' after recording which document the price applies to: TT062005 for BacNinh,
                    ' QD11342015 for Nghệ An, otherwise TT062010.
                    If NguyenGiaDongia > 0 And CPKhauHaoDongia > 0 AndAlso ((DMTLsDongia IsNot Nothing And DMNLsDongia IsNot Nothing) Or
                        TinhTP_UniName.Contains("Nghệ An")) Then
                        DMKq = ChuoiDinhMucMayDongia
                        If TinhTP_FolderName = "BacNinh" Then
                            _VanBanTinhGiaCMDuocApDung = "TT062005"
                            Exit Do
                        Else
                            _VanBanTinhGiaCMDuocApDung = "TT062010"

                            If TinhTP_UniName.Contains("Nghệ An") Then
                                _VanBanTinhGiaCMDuocApDung = "QD11342015"
                                Exit Do
                            Else
                                Exit Do 'Dừng lại ngay lập tức
                            End If


                        End If
                    End If

                    If DMKq = "" Then DMKq = ChuoiDinhMucMayDongia
                End If

                'TH3. Máy phụ trợ
                If isQM Then
                    If Lan = 1 Then
                        MSVT = MSVT.Substring(1)
                    Else
                        Exit Do 'Dừng lại sau lần 2 lặp
                    End If
                Else
                    Exit Do 'Dừng lại sau lần 1 lặp
                End If
            Loop
            ' If nothing was kept, the unit-price string is used. When both sources were empty the
            ' result is "", and the document output is left at the requested document.
            If DMKq = "" Then DMKq = ChuoiDinhMucMayDongia
            If DMKq = "" Then Return DMKq

            ' For machine M0688 only, the row code "Đ" before ";82" is rewritten as "D".
            Select Case MSVT
                Case "M0688"
                    If DMKq.Contains(";Đ;82") Then
                        DMKq = DMKq.Replace(";Đ;82", ";D;82")
                    End If
            End Select

            'Máy phụ trợ -> QM Bê tông -> Không có chi phí khấu hao
            If isQM AndAlso Not MSVT.StartsWith("QM") Then
                Dim cdmmayct As New cDMMay(DMKq)
                With cdmmayct
                    .CPKhauHao = 0
                    .CPSuaChua = 0.2
                    .CPKhac = 0
                    If .NhienLieus Is Nothing Then .NhienLieus = New List(Of String)
                    If Not .NhienLieus.Contains(";ZNL999;10;C;NL;;") Then .NhienLieus.Add(";ZNL999;10;C;NL;;")
                End With
                DMKq = cdmmayct.ToChuoiDinhMucMay()
            End If

            'Transform -> TT 11/2019, TT 13/2021
            If VanBan.Contains("TT112019") OrElse VanBan.Contains("TT132021") Then
                Dim MayTT As cMay = Nothing
                If VanBan.Contains("TT112019") Then
                    MayTT = TT112019.GetDMMay(MSVT)
                End If
                If VanBan.Contains("TT132021") Then
                    MayTT = TT132021.GetDMMay(MSVT)
                End If
                If MayTT IsNot Nothing Then
                    ' Index use here assumes the string has a "///" part and at least six cost
                    ' fields. Otherwise the exception is reported by the handler and "" is
                    ' returned.
                    Dim arrDM_Main() As String = Split(DMKq, "///")
                    Dim sCapNhatThongSoMay() As String = Split(arrDM_Main(0), ";")

                    MaMay1134 = MayTT.MaHieu
                    sCapNhatThongSoMay(1) = MayTT.SoCaNam
                    ' Table percentages become fractions (12 becomes 0.12) and the original price
                    ' is scaled by 1000 (450 becomes 450000). Field 2 is left as it was, and the
                    ' whole row part is replaced by the table's labour rows, then "\\\", then its
                    ' fuel rows.
                    sCapNhatThongSoMay(3) = Converts.ToDbl(MayTT.DMKhauHao, 0) / 100
                    sCapNhatThongSoMay(4) = Converts.ToDbl(MayTT.DMSuaChua, 0) / 100
                    sCapNhatThongSoMay(5) = Converts.ToDbl(MayTT.DMChiPhiKhac, 0) / 100
                    sCapNhatThongSoMay(0) = Converts.ToDbl(MayTT.NguyenGia, 0) * 1000

                    arrDM_Main(0) = Join(sCapNhatThongSoMay, ";")
                    arrDM_Main(1) = MayTT.DMThoLai & "\\\" & MayTT.DMNhienLieu

                    _VanBanTinhGiaCMDuocApDung = VanBan
                    Return Join(arrDM_Main, "///")
                End If
            End If

            'Transform -> 1134/QĐ-BXD
            If VanBan.Contains("QD1134") Then
                ' The row's fields, split by sp_iDataRow, are read as: 0 machine code (returned
                ' through MaMay1134), 1 shifts per year, 2 to 4 cost percentages, 5 fuel rows, 6
                ' labour rows, and optionally 7 the original price.
                DM1134 = QD1134.mQD1134.GetDMMay(MSVT)
                If DM1134 <> "" Then
                    Dim sDMKQ() As String = Split(DM1134, sp_iDataRow)
                    Dim arrDM_Main() As String = Split(DMKq, "///")
                    Dim sCapNhatThongSoMay() As String = Split(arrDM_Main(0), ";")

                    MaMay1134 = sDMKQ(0)
                    sCapNhatThongSoMay(1) = sDMKQ(1)
                    sCapNhatThongSoMay(3) = Converts.ToDbl(sDMKQ(2), 0) / 100
                    sCapNhatThongSoMay(4) = Converts.ToDbl(sDMKQ(3), 0) / 100
                    sCapNhatThongSoMay(5) = Converts.ToDbl(sDMKQ(4), 0) / 100

                    ' The original price is overwritten only when a positive eighth field exists,
                    ' so shorter rows keep the price found earlier.
                    If sDMKQ.Length >= 8 AndAlso Not String.IsNullOrEmpty(sDMKQ(7)) Then
                        If Converts.ToDbl(sDMKQ(7), 0) > 0 Then
                            sCapNhatThongSoMay(0) = Converts.ToDbl(sDMKQ(7), 0) * 1000  '450 -> 450.000
                        End If
                    End If

                    arrDM_Main(0) = Join(sCapNhatThongSoMay, ";")
                    ' Labour rows (field 6) come before fuel rows (field 5), matching the order
                    ' the table branch above uses.
                    arrDM_Main(1) = sDMKQ(6) & "\\\" & sDMKQ(5)

                    DMKq = Join(arrDM_Main, "///")
                    _VanBanTinhGiaCMDuocApDung = VanBan
                Else
                    ' With no table row, the requested document is recorded only if the current
                    ' unit-price set is marked QD11342015. When there is no current set, any set
                    ' in the list marked QD11342015 counts. Otherwise the value chosen in the loop
                    ' stays.
                    If DGCollection.DGCollect("") IsNot Nothing Then
                        'Cây đang sống
                        If DGCollection.DGCollect("").VanBanTinhGiaCM = "QD11342015" Then
                            _VanBanTinhGiaCMDuocApDung = VanBan
                        End If
                    Else
                        For Each gi In DGCollection.DGCollect.getDonGias()
                            If gi.VanBanTinhGiaCM = "QD11342015" Then
                                _VanBanTinhGiaCMDuocApDung = VanBan
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If

            'Đổi N2 -> N1 
            If CurentHM.VanBanTinhGiaNCLaiMay = "TT052016" Then
                DMKq = AutoConvertNCTheoVanBan_ChuoiDM(CurentHM.VanBanTinhGiaNCLaiMay, DMKq, MSVT, "")
            End If

            Return DMKq
        Catch ex As Exception
            mEEr.Report(ex, "mMays.GetChuoiDinhMucMay", "", Nothing)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Project-level storage keyed by code and document concatenated, e.g. "M0688" and "TT062010"
    ''' give "M0688TT062010". An empty code or a missing project reads as "" and makes writes do
    ''' nothing.
    ''' </summary>
    Friend Property ChuoiDinhMucMay(CT As cCongTrinh, MSVT As String, VanBan As String) As String
        Get
            If MSVT = "" Then Return ""
            If CT Is Nothing Then Return ""
            Return CT.ChuoiDinhMucMay(MSVT & VanBan)
        End Get
        Set(value As String)
            If MSVT = "" Then Exit Property
            If CT Is Nothing Then Exit Property
            CT.ChuoiDinhMucMay(MSVT & VanBan) = value
        End Set
    End Property

    ''' <summary>
    ''' Reads in three tiers: first the current set DGCollect("") if it lists the code, then each
    ''' set that lists the code, then every set regardless. The first non-empty string wins at each
    ''' tier.
    ''' </summary>
    Friend Property ChuoiDinhMucMay(MSVT As String, VanBan As String) As String
        Get
            If MSVT = "" Then Return ""

            Dim DM As String = ""
            If DGCollection.DGCollect("") IsNot Nothing Then
                If DGCollection.DGCollect("").ContainsVT(MSVT) Then
                    DM = DGCollection.DGCollect("").ChuoiDinhMucMay(MSVT, VanBan)
                End If
            End If
            If DM = "" Then
                For Each gi In DGCollection.DGCollect.getDonGias
                    If gi IsNot Nothing Then
                        If gi.ContainsVT(MSVT) Then
                            DM = gi.ChuoiDinhMucMay(MSVT, VanBan)
                            If DM <> "" Then
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If
            If DM = "" Then
                For Each gi In DGCollection.DGCollect.getDonGias
                    If gi IsNot Nothing Then
                        DM = gi.ChuoiDinhMucMay(MSVT, VanBan)
                        If DM <> "" Then
                            Exit For
                        End If
                    End If
                Next
            End If
            Return DM
        End Get
        Set(value As String)
            If MSVT = "" Then Exit Property
            If DGCollection.DGCollect Is Nothing Then Exit Property

            ' Writes go to every set that lists the code. If none does, the value is dropped.
            For Each dg In DGCollection.DGCollect.getDonGias
                If dg IsNot Nothing AndAlso dg.ContainsVT(MSVT) Then
                    dg.ChuoiDinhMucMay(MSVT, VanBan) = value
                End If
            Next
        End Set
    End Property

    Friend Sub InitDinhMucMayInfo(ChuoiDMMay As String,
                                  ByRef NguyenGia As Double,
                                  ByRef SoCaTrenNam As Double,
                                  ByRef HSThuHoi As Double,
                                  ByRef CPKhauHao As Double,
                                  ByRef CPSuaChua As Double,
                                  ByRef CPKhac As Double,
                                  ByRef DMTLs() As String,
                                  ByRef DMNLs() As String)
        Try
            NguyenGia = 0
            SoCaTrenNam = 0
            HSThuHoi = 0
            CPKhauHao = 0
            CPSuaChua = 0
            CPKhac = 0
            DMTLs = Nothing
            DMNLs = Nothing

            ' Outputs are reset before any exit, so a caller reusing the same variables never
            ' keeps values from an earlier string. GetChuoiDinhMucMay does this on its second pass.
            ' DMTLs and DMNLs stay Nothing when there are no rows of that kind.
            If ChuoiDMMay = "" Then Exit Sub
            Dim arrDM_Main() As String
            Dim arrDM_TLsNLs() As String
            Dim arrMR() As String

            arrDM_Main = Split(ChuoiDMMay, "///")
            ' A string without a "///" part leaves every output at zero or Nothing.
            If arrDM_Main.Length < 2 Then Exit Sub

            'Kinh tế
            arrMR = Split(arrDM_Main(0), ";")
            '( Nguyên giá/So ca ca/HSThu hoi/CP khau hao/CP SuaChua/CPKhac
            If arrMR.Length >= 6 Then
                NguyenGia = Converts.ToDbl(arrMR(0), 0)
                SoCaTrenNam = Converts.ToDbl(arrMR(1), 0)
                HSThuHoi = Converts.ToDbl(arrMR(2), 0)
                CPKhauHao = Converts.ToDbl(arrMR(3), 0)
                CPSuaChua = Converts.ToDbl(arrMR(4), 0)
                CPKhac = Converts.ToDbl(arrMR(5), 0)
            End If

            ' The parsed field 2 is always overridden. The factor is 1 by default. With
            ' ApDungTT062016TTBXD it is 0.9 from 30,000,000. Without it, it is 0.95 from
            ' 10,000,000. For example, a price of 25,000,000 gives 1 in the first case and 0.95 in
            ' the second.
            HSThuHoi = 1
            If MyCT.ApDungTT062016TTBXD Then
                If NguyenGia >= 30000000.0 Then
                    HSThuHoi = 0.9
                End If
            Else
                If NguyenGia >= 10000000.0 Then
                    HSThuHoi = 0.95
                End If
            End If

            Dim iTL As Integer = 0, iNL As Integer = 0
            Dim ZNL999 As String = ""
            If arrDM_Main(1) <> "" Then
                arrDM_TLsNLs = Split(arrDM_Main(1), "\\\")
                For J = 0 To arrDM_TLsNLs.Length - 1
                    arrMR = Split(arrDM_TLsNLs(J), ";")
                    ' Only rows with exactly seven fields and a non-empty code (field 1) are kept.
                    ' Other rows are silently skipped.
                    If arrMR.Length = 7 Then  ' 'N1;851H0130;7;TK;NC;; 
                        If arrMR(1) <> "" Then
                            Dim MHNCs = ";Đ;D;X;M;ZNL999;"
                            Dim loai = ""
                            ' Field 4 decides the kind when it is "NC" or "NL". Otherwise codes Đ,
                            ' D, X, M and ZNL999 count as fuel and everything else as labour. The
                            ' surrounding semicolons force a whole-code match, so "X" matches but
                            ' "XM" does not.
                            Select Case arrMR(4)
                                Case "NC"
                                    loai = "NC"

                                Case "NL"
                                    loai = "NL"

                                Case Else
                                    If MHNCs.Contains(";" & arrMR(1) & ";") Then
                                        loai = "NL"
                                    Else
                                        loai = "NC"
                                    End If
                            End Select

                            If loai = "NC" Then
                                ' Each array grows by one slot per row and keeps input order.
                                ReDim Preserve DMTLs(iTL)
                                DMTLs(iTL) = arrDM_TLsNLs(J)
                                iTL = iTL + 1

                            ElseIf loai = "NL" Then
                                ' Fuel rows have the look-alike character "Ð" normalised to "Đ"
                                ' before storing, so later code comparisons see one spelling.
                                If arrDM_TLsNLs(J).Contains(";Ð;") Then
                                    arrDM_TLsNLs(J) = arrDM_TLsNLs(J).Replace(";Ð;", ";Đ;")
                                End If
                                ' The ZNL999 row is held back and appended after all other fuel
                                ' rows. If several appear, only the last is kept.
                                If arrMR(1) = "ZNL999" Then
                                    ZNL999 = arrDM_TLsNLs(J)
                                Else
                                    ReDim Preserve DMNLs(iNL)
                                    DMNLs(iNL) = arrDM_TLsNLs(J)
                                    iNL = iNL + 1
                                End If
                            End If
                        End If
                    End If
                Next
                If ZNL999 <> "" Then
                    ReDim Preserve DMNLs(iNL)
                    DMNLs(iNL) = ZNL999
                    iNL = iNL + 1
                End If
            End If
        Catch ex As Exception
            mEEr.Report(ex, "InitDinhMucMayInfo", "", Nothing)
        End Try
    End Sub

    Friend Function DinhMucMayInfo_OK(NguyenGia As Double,
                                      SoCaTrenNam As Double,
                                      HSThuHoi As Double,
                                      CPKhauHao As Double,
                                      CPSuaChua As Double,
                                      CPKhac As Double,
                                      DMTLs() As String,
                                      DMNLs() As String) As Boolean
        ' True exactly when price and depreciation are both non-zero. Negative values still pass.
        If NguyenGia = 0 Then Return False
        If CPKhauHao = 0 Then Return False
        Return True
    End Function

    Friend Function DinhMucMay(MSVT As String, LoaiHP As String) As List(Of cHP)
        Try
            ' Reads the project's string keyed by code alone, not the code-plus-document key used
            ' by the ChuoiDinhMucMay properties.
            Dim ChuoiDinhMucMay As String = MyCT.ChuoiDinhMucMay(MSVT)

            If ChuoiDinhMucMay = "" Then Return Nothing

            Dim NguyenGia, SoCaTrenNam, HSThuHoi, CPKhauHao, CPSuaChua, CPKhac As Double
            Dim DMTLs() As String = Nothing
            Dim DMNLs() As String = Nothing
            InitDinhMucMayInfo(ChuoiDinhMucMay, NguyenGia, SoCaTrenNam, HSThuHoi, CPKhauHao,
                                   CPSuaChua, CPKhac, DMTLs, DMNLs)

            Dim DM() As String = Nothing
            ' LoaiHP "NL" selects fuel rows and "NC" selects labour rows. Any other value, or no
            ' rows of that kind, returns Nothing.
            If LoaiHP = "NL" Then
                DM = DMNLs
            ElseIf LoaiHP = "NC" Then
                DM = DMTLs
            End If

            If DM Is Nothing Then Return Nothing

            Dim arr() As String
            Dim Kq1VT As cHP
            Dim ketqua As New List(Of cHP)
            For I = 0 To DM.Length - 1
                arr = Split(DM(I), ";")
                ' Each row needs more than three fields. Field 1 is the code and field 2 the
                ' quantity passed to GetHP, and rows GetHP cannot resolve are skipped, so the list
                ' may be empty.
                If arr.Length <= 3 Then Continue For

                Kq1VT = DGCollection.DGCollect.GetHP(arr(1), Converts.ToDbl(arr(2), 0), "")
                If Kq1VT IsNot Nothing Then ketqua.Add(Kq1VT)
            Next

            Return ketqua
        Catch ex As Exception
            mEEr.Report(ex, "cDonGiaColl.DinhMucMay", "", Nothing)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Đổi mã nhân công, nhiên liệu trong chuỗi định mức máy theo văn bản
    ''' </summary>
    Friend Function AutoConvertNCTheoVanBan_ChuoiDM(VanBanNC As String, ChuoiDM As String, MaMay As String, TenMay As String) As String
        ' Only the part after the first "///" is converted. Later parts are rejoined untouched,
        ' and a string with no "///" comes back unchanged.
        If ChuoiDM = "" Then Return ChuoiDM
        Dim arr() As String = Split(ChuoiDM, "///")
        If arr.Length >= 2 Then
            arr(1) = _AutoConvertNCTheoVanBan(VanBanNC, arr(1), MaMay, TenMay)
            Return Join(arr, "///")
        Else
            Return ChuoiDM
        End If
    End Function
    Friend Function AutoConvertNCTheoVanBan(VanBan As String, DM_TLs_NLs As String, MaMay As String, TenMay As String) As String
        Return _AutoConvertNCTheoVanBan(VanBan, DM_TLs_NLs, MaMay, TenMay)
    End Function
    Private Function _AutoConvertNCTheoVanBan(VanBanNC As String, DM_TLs_NLs As String, MaMay As String, TenMay As String) As String
        ' TT052016 and TT012015 apply the same rules. Any other document key returns the rows
        ' unchanged.
        Select Case VanBanNC
            Case "TT052016"
                Return _AutoConvertNCTheoVanBan_TT052016(DM_TLs_NLs, MaMay, TenMay)

            Case "TT012015"
                Return _AutoConvertNCTheoVanBan_TT012015(DM_TLs_NLs, MaMay, TenMay)
        End Select
        Return DM_TLs_NLs

    End Function
    Private Function _AutoConvertNCTheoVanBan_TT052016(DM_TLs_NLs As String, MaMay As String, TenMay As String) As String
        Return _AutoConvertNCTheoVanBan_TT012015(DM_TLs_NLs, MaMay, TenMay)
    End Function

    Private Function _AutoConvertNCTheoVanBan_TT012015(DM_TLs_NLs As String, MaMay As String, TenMay As String) As String
        If DM_TLs_NLs = "" Then Return DM_TLs_NLs

        'NC:Bậc 2-> Bậc 1
        If DM_TLs_NLs.Contains(";N2") Then
            ' Rewrites level-2 codes preceded by a semicolon for digits 1 to 7, e.g. ";N23"
            ' becomes ";N13". Digits 8 and 9 are left as they are.
            For I = 1 To 7
                DM_TLs_NLs = DM_TLs_NLs.Replace(";" & "N2" & CStr(I), ";" & "N1" & CStr(I))
            Next
        End If
        'NLX

        If DM_TLs_NLs.Contains("NLX") Then
            'Theo bảng 1134 -> X6 -> X3
            DM_TLs_NLs = DM_TLs_NLs.Replace("NLX6", "NLX3")
            ' X4 to X6 are first folded into X3. Concrete pump names then force X2, though the
            ' capacity rules below may remap it again.
            DM_TLs_NLs = DM_TLs_NLs.Replace("NLX5", "NLX3")
            DM_TLs_NLs = DM_TLs_NLs.Replace("NLX4", "NLX3")

            If TenMay.ToLower.StartsWith("xe bơm bê tông") Then
                DM_TLs_NLs = DM_TLs_NLs.Replace("NLX3", "NLX2")
                DM_TLs_NLs = DM_TLs_NLs.Replace("NLX1", "NLX2")
            ElseIf TenMay.ToLower.StartsWith("xe bơm bt") Then
                DM_TLs_NLs = DM_TLs_NLs.Replace("NLX3", "NLX2")
                DM_TLs_NLs = DM_TLs_NLs.Replace("NLX1", "NLX2")
            End If

            'NLX -> Phụ thuộc trọng tải, công suất, dung tích


            Dim TrongTai As String = GetTrongTaiMay(MaMay, TenMay)
            Dim TrongTaiN As Double
            ' Tonnage bands: under 7.5 gives X1 unless the name contains "nhựa", under 25 gives
            ' X2, otherwise X3. For example, a name with "10 tấn" yields "10t", so 10 falls in the
            ' middle band and X1/X3 become X2.
            If TrongTai.EndsWith("t") Then '<7.5t
                TrongTaiN = Converts.ToDbl(TrongTai.Substring(0, TrongTai.Length - 1), 0)
                If TrongTaiN > 0 Then
                    If TrongTaiN < 7.5 Then
                        If Not TenMay.Contains("nhựa") Then
                            DM_TLs_NLs = DM_TLs_NLs.Replace("NLX2", "NLX1")
                            DM_TLs_NLs = DM_TLs_NLs.Replace("NLX3", "NLX1")
                        End If

                    ElseIf TrongTaiN < 25 Then
                        DM_TLs_NLs = DM_TLs_NLs.Replace("NLX1", "NLX2")
                        DM_TLs_NLs = DM_TLs_NLs.Replace("NLX3", "NLX2")

                    Else
                        DM_TLs_NLs = DM_TLs_NLs.Replace("NLX1", "NLX3")
                        DM_TLs_NLs = DM_TLs_NLs.Replace("NLX2", "NLX3")
                    End If
                End If

            ElseIf TrongTai.EndsWith("cv") Then
                ' Horsepower bands: under 200 gives X2, otherwise X3. A zero or unparsable number
                ' leaves the codes unchanged.
                TrongTaiN = Converts.ToDbl(TrongTai.Substring(0, TrongTai.Length - 2), 0)
                If TrongTaiN > 0 Then
                    If TrongTaiN < 200 Then
                        DM_TLs_NLs = DM_TLs_NLs.Replace("NLX1", "NLX2")
                        DM_TLs_NLs = DM_TLs_NLs.Replace("NLX3", "NLX2")
                    Else
                        DM_TLs_NLs = DM_TLs_NLs.Replace("NLX1", "NLX3")
                        DM_TLs_NLs = DM_TLs_NLs.Replace("NLX2", "NLX3")
                    End If
                End If
            ElseIf TrongTai.EndsWith("m3") Then
                'Bổ sung 25.02.2019
                TrongTaiN = Converts.ToDbl(TrongTai.Substring(0, TrongTai.Length - 2), 0)
                ' Volume bands: under 14.5 gives X2, otherwise X3.
                If TrongTaiN > 0 Then
                    If TrongTaiN < 14.5 Then
                        DM_TLs_NLs = DM_TLs_NLs.Replace("NLX1", "NLX2")
                        DM_TLs_NLs = DM_TLs_NLs.Replace("NLX3", "NLX2")
                    Else
                        DM_TLs_NLs = DM_TLs_NLs.Replace("NLX1", "NLX3")
                        DM_TLs_NLs = DM_TLs_NLs.Replace("NLX2", "NLX3")
                    End If
                End If
            End If
        End If
        Return DM_TLs_NLs
    End Function

    ''' <summary>
    ''' Returns the first numeric token of the name with its unit attached, such as "10t", "110cv"
    ''' or "6m3". It returns "" when no space-preceded digit is found.
    ''' </summary>
    Private Function GetTrongTaiMay(MaMay As String, TenMay As String) As String
        TenMay = TenMay.ToLower
        'Thêm khoảng cách giữa ký tự và số
        TenMay = TenMay.Replace("=", "= ")
        TenMay = TenMay.Replace(">", "> ")
        TenMay = TenMay.Replace("<", "< ")
        TenMay = TenMay.Replace("(", "( ")

        If TenMay.Contains(" tấn") Then
            For J = 0 To 9
                ' Joins a digit and its unit, so "10 tấn" becomes "10t" and the token later ends
                ' with the unit that the caller's EndsWith tests look for.
                TenMay = TenMay.Replace(CStr(J) & " tấn", CStr(J) & "t")
            Next
        End If
        If TenMay.Contains(" cv") Then
            For J = 0 To 9
                TenMay = TenMay.Replace(CStr(J) & " cv", CStr(J) & "cv")
            Next
        End If
        If TenMay.Contains(" m3") Then
            For J = 0 To 9
                TenMay = TenMay.Replace(CStr(J) & " m3", CStr(J) & "m3")
            Next
        End If

        Dim vt As Integer
        Dim ss() As String
        Dim ketqua As String
        vt = -1
        ' Digits are tried in order 0 to 9, so the token returned starts with the smallest leading
        ' digit found, not necessarily the earliest number in the name.
        For I = 0 To 9
            vt = TenMay.IndexOf(" " & CStr(I), vt + 1)
            If vt > 0 Then
                ss = Split(TenMay.Substring(vt + 1), " ")
                'Máy tưới nước: dung tích m3 -> trọng tải
                If ss(0).Contains("m3") AndAlso TenMay.Contains("tưới nước") Then
                    ' For watering machines, a volume is treated as tonnage, e.g. "5m3" becomes
                    ' "5t". The comma becomes a dot so "7,5t" parses as 7.5.
                    ss(0) = ss(0).Replace("m3", "t")
                End If
                ketqua = ss(0)
                Return ketqua.Replace(",", ".")
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Convert từ MSNC1 sang MSNC2
    ''' </summary>
    Friend Function Get_MSNC_Theo_TT062010(MSNCTheoTT012015 As String, MaMay As String) As String
        ' Maps a labour code to the matching code in the machine's own labour rows. A code
        ' starting with "N1" maps directly to "N2" with the same tail ("N1011" becomes "N2011")
        ' without any lookup.
        Return _Get_MSNC_Theo_TT062010(MSNCTheoTT012015, MaMay)
    End Function
    Private Function _Get_MSNC_Theo_TT062010(MSNCTheoTT012015 As String, MaMay As String) As String
        Try
            Dim NguyenGia, SoCaTrenNam, HSThuHoi, CPKhauHao, CPSuaChua, CPKhac As Double
            Dim DMTLs() As String = Nothing
            Dim DMNLs() As String = Nothing

            If MSNCTheoTT012015 <> "" Then
                '1. Đã có dấu hiệu: N1
                If MSNCTheoTT012015.StartsWith("N1") Then Return "N2" & MSNCTheoTT012015.Substring(2)
            End If

            ' Searches only the unit-price collections, with an empty document key, ignoring the
            ' current project. No string or no labour rows gives "".
            Dim ChuoiDinhMucMay As String = GetChuoiDinhMucMay(MaMay, "", False, True, True, True)

            If ChuoiDinhMucMay = "" Then Return ""
            InitDinhMucMayInfo(ChuoiDinhMucMay, NguyenGia, SoCaTrenNam, HSThuHoi, CPKhauHao,
                                   CPSuaChua, CPKhac, DMTLs, DMNLs)


            If DMTLs Is Nothing Then Return ""
            If DMTLs.Length = 0 Then Return ""


            Dim th() As String = Nothing
            If MSNCTheoTT012015.StartsWith("N1") Or MSNCTheoTT012015.StartsWith("N2") Then
                ' For N1/N2 codes, the last three characters plus ";" select the rows. For NLX
                ' codes, the last two characters plus ";" select them, and the rows must also
                ' contain ";NLX". Filter compares text ignoring case.
                Dim msnc4 As String = MSNCTheoTT012015.Substring(MSNCTheoTT012015.Length - 3, 3) 'MSNC
                th = Filter(DMTLs.Clone, msnc4 & ";", True, vbText)

            ElseIf MSNCTheoTT012015.StartsWith("NLX") Then
                Dim msnc4 As String = MSNCTheoTT012015.Substring(MSNCTheoTT012015.Length - 2, 2) 'XeBT
                th = Filter(DMTLs.Clone, msnc4 & ";", True, vbText)
                th = Filter(th, ";NLX", True, vbText)

            End If

            If th IsNot Nothing Then
                If th.Length > 0 Then
                    '"N1;011;48;NC;;"
                    Dim s2() As String = Split(th(0), ";")
                    If s2.Length > 1 Then
                        ' The first matching row's field 1, trimmed and upper-cased, is the
                        ' result. With no match, the input code is returned unchanged.
                        Return s2(1).Trim.ToUpper
                    End If
                End If
            End If

            Return MSNCTheoTT012015
        Catch ex As Exception
            mEEr.Report(ex, "mMays._Get_MSNC_Theo_TT062010", "", Nothing)
            Return ""
        End Try
    End Function

End Module
End Namespace
