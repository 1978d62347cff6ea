' Written for the build (the first commit lacks them): the rows of one work for the breakdown that follows the
' item's cost summary template (_FillData calls them): FillDataRow (the work's material / labour / machine groups,
' then the template's lines from StartDuoiLineIndex on, each evaluated by Calc_Formula over the rows written),
' FillDataRow_CVTongHop (a composite work "TH": its component works, STT -7, one line each at their unit price;
' _FillData sums them into the closing row) and waitingCalcRowIndexs_Calc (the template lines whose formula could
' not be evaluated yet, tried again). They use this class's own state, hence a part of it, not of cBaseChietTinh.
Imports BrameNix
Imports BrameNix.ConstDefinition

Partial Public Class cChietTinhTheoTHKPHM
    Inherits cBaseChietTinh

    ''' <summary>The shown text of a template cell (a Range string).</summary>
    Private Shared Function CellText(ByVal RangeStr As String) As String
        Return Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(RangeStr, "")).Value, "").Trim
    End Function

    ''' <summary>
    ''' Writes one cost group at k: its header (Nhom "Nhom" + Loai), one row per component (norm × price ×
    ''' coefficient; a code Z...999 is a percentage of the rows above), or without components one row at the
    ''' work's unit price (linked to column CotTL of the quantities sheet); then, for machines, the price adjustment
    ''' rows, and the coefficient rows. Returns the group total; writes nothing (and returns 0) for an empty group.
    ''' </summary>
    Private Function WriteNhom(ByVal VTs() As ElriNia.cHP, ByVal DonGia As Double, ByVal Ten As String, ByVal Loai As String,
                               ByVal HeSo As Double, ByVal hsBG As Double, ByVal hsR As Double, ByVal hsKV As Double,
                               ByRef k As Integer, ByVal iRowT As Integer, ByVal CotTL As String) As Double
        Dim CoVT As Boolean = VTs IsNot Nothing AndAlso VTs.Length > 0
        If Not CoVT AndAlso DonGia = 0 Then Return 0
        Dim h As Integer = k
        Dim r As DataRow = _Data.Rows.Add(NewRowArr("", "", "", "", Ten, Loai, "", "", "", 0, "", "Nhom" & Loai, k, 0, "", ""))
        k += 1
        Dim Tong As Double = 0
        Dim NG As Double = 0, NC As Double = 0, NL As Double = 0, fNG As String = "", fNC As String = "", fNL As String = ""
        If CoVT Then
            For Each vt As ElriNia.cHP In VTs
                If vt Is Nothing Then Continue For
                Dim Gia As Double = vt.Gia(GiaVTTheo), hsVT As Double = HeSo
                If vt.MSVT.ToUpper = "ZM999" Then MayKhacRowIndex = k : DinhMucMayKhac = vt.KL
                If vt.MSVT.StartsWith("Z") AndAlso vt.MSVT.EndsWith("999") Then Gia = Tong / 100 : hsVT = 1
                Tong += hsVT * vt.KL * Gia
                _Data.Rows.Add(NewRowArr("", "", "", vt.MSVT, " - " & vt.TenVT, vt.DVTinh, vt.KL, Gia, hsVT,
                                         hsVT * vt.KL * Gia & sp_iCell & "=PRODUCT(G" & (k + 1) & ";H" & (k + 1) & ";I" & (k + 1) & ")",
                                         "", "VT", k, 0, "", ""))
                If Loai = "M" AndAlso hmOrgd.Mays IsNot Nothing Then
                    Dim x As String = vt.MSVT & "<>" & vt.TenVT & "<>" & vt.DVTinh & "<>" & vt.GiaGoc
                    If hmOrgd.Mays.ContainsKey(x) Then
                        Dim May As ElriNia.cHP = CType(hmOrgd.Mays(x), ElriNia.cHP)
                        ' "value;row": the adjustment per shift and its row on the machine price sheet (columns K, L, M).
                        For Each p As String In New String() {"BuGiaNG", "BuGiaNC", "BuGiaNL"}
                            Dim s() As String = Split(Converts.ToStr(May.Properties.Item(p, "", True), ""), ";")
                            If s.Length < 2 Then Continue For
                            Dim v As Double = vt.KL * Converts.ToDbl(s(0), 0)
                            Dim f As String = "+PRODUCT(G" & (k + 1) & ";I" & (k + 1) & ";'Giá ca máy'!" &
                                              If(p = "BuGiaNG", "K", If(p = "BuGiaNC", "L", "M")) & (Converts.ToInt(s(1), 0) + 1) & ")"
                            Select Case p
                                Case "BuGiaNG" : NG += v : fNG &= f
                                Case "BuGiaNC" : NC += v : fNC &= f
                                Case Else : NL += v : fNL &= f
                            End Select
                        Next
                    End If
                End If
                k += 1
            Next
        Else
            Tong = DonGia * HeSo
            _Data.Rows.Add(NewRowArr("", "", "", "", " - " & Ten & " theo đơn giá", "", 1,
                                     DonGia & sp_iCell & "='Tiên lượng'!" & CotTL & (iRowT + 1), HeSo,
                                     Tong & sp_iCell & "=PRODUCT(G" & (k + 1) & ";H" & (k + 1) & ";I" & (k + 1) & ")",
                                     "", "VT", k, 0, "", ""))
            k += 1
        End If
        Dim lk As Integer = k
        Write_BuGiaCM(Loai, " - ", "    + ", k, Tong, NG, NC, NL, fNG, fNC, fNL, HeSo)
        ' The group's amount: its rows, and the first adjustment row (which holds the adjustments' sum).
        Dim FormulaTT As String = "=SUM(J" & (h + 2) & ":J" & If(k > lk, lk + 1, lk) & ")"
        Dim Formula As String = FormulaTT
        Write_HesoVT(hsBG, hsR, hsKV, Tong, Formula, FormulaTT, k, Loai, " - ")
        r("ThanhTien") = Tong & sp_iCell & Formula
        Return Tong
    End Function

    ''' <summary>
    ''' The rows of one work: its header (Nhom "CV", linked to the quantities sheet), the groups VL / NC / M (as
    ''' CoVL / CoNC / CoMay), then every template line from StartDuoiLineIndex on whose symbol is not written yet,
    ''' its amount evaluated from its formula over the symbols written (the groups, and the template's own symbols
    ''' whose cost name tells material / labour / machine), its coefficient in G. The line of KyHieuTongCPXD ends
    ''' the work (Nhom "TongCP"); the work's DGChietTinh gets "last row;total;header row". k and idx move on.
    ''' </summary>
    Private Overloads Function FillDataRow(ByVal DR As DataRow, ByRef k As Integer, ByRef idx As Integer) As Boolean
        Try
            MayKhacRowIndex = -1 : DinhMucMayKhac = 0
            Dim iRowT As Integer = CInt(DR("RowIndex"))
            CurDongTL = iRowT
            CurMSCV = CellText(Converts.ToStr(DR("MSCV"), ""))
            Dim h As Integer = k
            _Data.Rows.Add(NewRowArr("", idx, DR("MSCV") & sp_iCell & "='Tiên lượng'!C" & (iRowT + 1), "",
                                     DR("TenCV") & sp_iCell & "='Tiên lượng'!D" & (iRowT + 1),
                                     DR("DVTinh") & sp_iCell & "='Tiên lượng'!E" & (iRowT + 1), "", "", "", "", iRowT, "CV", k, 0, "", ""))
            k += 1 : idx += 1

            Dim hsVL As Double = Converts.ToDbl(DR("HSVL"), 1), hsNC As Double = Converts.ToDbl(DR("HSNC"), 1), hsM As Double = Converts.ToDbl(DR("HSM"), 1)
            If hsVL = 0 Then hsVL = 1
            If hsNC = 0 Then hsNC = 1
            If hsM = 0 Then hsM = 1
            Dim CV As New Zendaria.EtaData.cHPCV(Converts.ToStr(DR("VTs"), ""))
            Dim DiaChis As New Hashtable
            Dim Nhoms()() As Object = {
                New Object() {"VL", CoVL, CV.ShowedVatLieus, (MiraLio.Checks.GetCellDouble(DR("DGVL"), 0) + MiraLio.Checks.GetCellDouble(DR("DGVLp"), 0)) / hsVL, "Vật liệu", hsVL, 1.0, hsRVL, 1.0, "N"},
                New Object() {"NC", CoNC, CV.NhanCongs, MiraLio.Checks.GetCellDouble(DR("DGNC"), 0) / hsNC, "Nhân công", hsNC, hsBGNC, hsRNC, hsKVNC, "P"},
                New Object() {"M", CoMay, CV.Mays, MiraLio.Checks.GetCellDouble(DR("DGM"), 0) / hsM, "Máy thi công", hsM, hsBGM, hsRM, hsKVM, "Q"}}
            For Each n As Object() In Nhoms
                If Not CBool(n(1)) Then Continue For
                Dim at As Integer = k
                WriteNhom(CType(n(2), ElriNia.cHP()), CDbl(n(3)), CStr(n(4)), CStr(n(0)), CDbl(n(5)), CDbl(n(6)), CDbl(n(7)), CDbl(n(8)), k, iRowT, CStr(n(9)))
                If k > at Then DiaChis(CStr(n(0))) = at
            Next
            ' The template's own symbols of the direct costs point at the groups their cost names tell.
            For j As Integer = 0 To StartDuoiLineIndex - 1
                Dim sym As String = CellText(MauTHKPHM.Lines(j).KyHieu)
                If sym = "" OrElse DiaChis.ContainsKey(sym) Then Continue For
                Dim Ten As String = CellText(MauTHKPHM.Lines(j).KMCP).ToLower
                For Each g As String() In New String()() {New String() {"VL", "vật liệu"}, New String() {"NC", "nhân công"}, New String() {"M", "máy"}}
                    If Ten.Contains(g(1)) AndAlso DiaChis.ContainsKey(g(0)) Then DiaChis(sym) = DiaChis(g(0)) : Exit For
                Next
            Next

            waitingCalcRowIndexs = New List(Of Integer)
            HeSoCPRowIndexInChietTinh = New Hashtable
            Dim Tong As Double = 0, TongRow As Integer = -1, TongSym As String = ""
            For j As Integer = StartDuoiLineIndex To MauTHKPHMLinesCount - 1
                Dim Lnth As Zendaria.cMauTHKPHMLine = MauTHKPHM.Lines(j)
                Dim sym As String = CellText(Lnth.KyHieu)
                If sym = "" OrElse sym.StartsWith("@") OrElse DiaChis.ContainsKey(sym) Then Continue For
                Dim f As String = CellText(Lnth.CongThucTinh)
                If f = "" Then f = CellText(Lnth.DienGiaiCongThuc)
                If f = "" Then Continue For
                Dim org As String = f, shs As String = ""
                Dim v As String = Calc_Formula(k, org, DiaChis, shs)
                Dim G As String = ""
                If shs <> "" Then
                    G = Split(Converts.ToStr(HeSoCP(shs), ""), "Æ")(0)
                    HeSoCPRowIndexInChietTinh(shs) = k
                End If
                org = org.Replace("G[RowIndex]", "G" & (k + 1))
                Tong = Converts.ToDbl(v, 0)
                Dim Nhom As String = If(sym = KyHieuTongCPXD, "TongCP", If(shs <> "", "HSCP:" & shs, sym))
                _Data.Rows.Add(NewRowArr("", "", "", "", CellText(Lnth.KMCP) & " (" & f & ")", sym, G, "", "",
                                         Tong & sp_iCell & "=" & org, "", Nhom, k, 0, f, ""))
                DiaChis(sym) = k
                TongRow = k : TongSym = sym
                k += 1
                If sym = KyHieuTongCPXD Then Exit For
            Next
            waitingCalcRowIndexs_Calc(DiaChis, "")
            If TongRow >= 0 Then Tong = GetDiaChiValue(DiaChis, TongSym, TongRow)
            DR("DGChietTinh") = TongRow & ";" & Tong & ";" & h
            Return True
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cChietTinhTheoTHKPHM.FillDataRow", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A composite work (State "TH") and its component works (the rows after it with STT -7): the opening row
    ''' (CVParents "Begin:" + its quantities row), one line per component (its quantity × its unit price, the sum of
    ''' its DGVL, DGVLp, DGNC, DGM), the closing row (CVParents "End:" + ...), which _FillData fills with their sum.
    ''' i moves to the last component.
    ''' </summary>
    Private Function FillDataRow_CVTongHop(ByVal drs() As DataRow, ByRef i As Integer, ByRef k As Integer, ByRef idx As Integer) As Boolean
        Dim DR As DataRow = drs(i)
        Dim iRowT As Integer = CInt(DR("RowIndex"))
        CVParents("Begin:" & iRowT) = _Data.Rows.Add(NewRowArr("", idx, DR("MSCV") & sp_iCell & "='Tiên lượng'!C" & (iRowT + 1), "",
                                     DR("TenCV") & sp_iCell & "='Tiên lượng'!D" & (iRowT + 1),
                                     DR("DVTinh") & sp_iCell & "='Tiên lượng'!E" & (iRowT + 1), "", "", "", "", iRowT, "CV", k, 0, "", ""))
        k += 1 : idx += 1
        While i + 1 < drs.Length AndAlso Converts.ToInt(drs(i + 1)("STT"), 0) = -7
            i += 1
            Dim c As DataRow = drs(i)
            Dim cR As Integer = CInt(c("RowIndex"))
            Dim DG As Double = 0
            For Each col As String In New String() {"DGVL", "DGVLp", "DGNC", "DGM"}
                DG += MiraLio.Checks.GetCellDouble(c(col), 0)
            Next
            Dim KL As Double = MiraLio.Checks.GetCellDouble(c("KL"), 0)
            _Data.Rows.Add(NewRowArr("", "", c("MSCV") & sp_iCell & "='Tiên lượng'!C" & (cR + 1), "",
                                     " - " & CellText(Converts.ToStr(c("TenCV"), "")), c("DVTinh") & sp_iCell & "='Tiên lượng'!E" & (cR + 1),
                                     KL & sp_iCell & "='Tiên lượng'!M" & (cR + 1), DG, 1,
                                     KL * DG & sp_iCell & "=PRODUCT(G" & (k + 1) & ";H" & (k + 1) & ";I" & (k + 1) & ")", cR, "VT", k, 0, "", ""))
            k += 1
        End While
        CVParents("End:" & iRowT) = _Data.Rows.Add(NewRowArr("", "", "", "", "Tổng cộng", "", "", "", "", 0, iRowT, "CVTongHop", k, 0, "", ""))
        k += 1
        Return True
    End Function

    ''' <summary>
    ''' Evaluates again the template lines queued by Calc_Formula (their formula kept in Infos); a line whose
    ''' formula now gives a value gets it, with its cell formula, and leaves the queue.
    ''' </summary>
    Private Sub waitingCalcRowIndexs_Calc(ByVal DiaChis As Hashtable, ByRef shsCPXL As String)
        If waitingCalcRowIndexs Is Nothing OrElse waitingCalcRowIndexs.Count = 0 Then Exit Sub
        For Each r As Integer In waitingCalcRowIndexs.ToArray
            Dim dr As DataRow = Me(r)
            If dr Is Nothing Then waitingCalcRowIndexs.Remove(r) : Continue For
            Dim org As String = Converts.ToStr(dr("Infos"), "")
            Dim v As String = Calc_Formula(0, org, DiaChis, shsCPXL)
            If v = "" OrElse v.StartsWith("Err") Then Continue For
            dr("ThanhTien") = Converts.ToDbl(v, 0) & sp_iCell & "=" & org.Replace("G[RowIndex]", "G" & (r + 1))
            waitingCalcRowIndexs.Remove(r)
        Next
    End Sub

    ''' <summary>
    ''' Called once while the table is filled, before the works are read; nothing reads a result from it,
    ''' and no file says what it checks, so it changes nothing.
    ''' </summary>
    Private Sub Check_IsCV554_QuangNinh()
    End Sub
End Class
