' Written for the build (the first commit calls mTHVL.FillData and mTHM.FillData and has them nowhere): the filling
' of the item's summary sheets of materials (GridTHVLQT), machines (GridTHMQT) and labour (GridTHNC) from the item's
' CTVT (one row for each norm item of each work: LoaiHP, MSVT, name, unit, KL, prices): one row per item kind (MSVT,
' name, unit) with its quantity (KLVT = sum of KL), its prices (GiaGoc base, GiaTB announced, HSGiaTB, GiaHT site),
' each amount = quantity x price and each difference = price - base price, then a total row (MSVT "SUMVT", named
' TenTong). A kind's row and the total row have TLRowIndex -1, as the sheets and the summary tab (uTongHopVT) read
' them: the sheets show those rows and number the kinds up to SUMVT, the tab finds the total by its name.
' Given the item's quantities (TLData), each kind's row is followed by one row per work that uses it, as the
' materials summary's detail ticks show them (works, work number/code/unit, quantities) and its formulas read them
' (TLRowIndex = the work's row of the quantities): the work's STT, code (MSVT), name (TenVT) and unit (DVTinh), its
' quantity (KLTC), the norm (KLDM), the coefficient (KLHS) and the kind's quantity in it (KLVT).
' Works priced directly (VTGroup "TT") are left out, as the price sheets leave them out.
Imports System.Globalization

Friend Module mTongHopVT

    Private Sub SetCell(ByVal r As DataRow, ByVal Col As String, ByVal v As Object)
        If Not r.Table.Columns.Contains(Col) Then Return
        Dim t As Type = r.Table.Columns(Col).DataType
        If t Is GetType(String) AndAlso TypeOf v Is Double Then
            r(Col) = CDbl(v).ToString(CultureInfo.InvariantCulture)
        Else
            r(Col) = v
        End If
    End Sub

    Private Function Num(ByVal r As DataRow, ByVal Col As String) As Double
        If Not r.Table.Columns.Contains(Col) Then Return 0
        Return BrameNix.Converts.ToDbl(r(Col), 0)
    End Function

    ''' <summary>
    ''' Fills Data (the sheet's table, emptied first) from CTVT rows matching LoaiHPFilter, from row StartDataRow on, sorted by
    ''' name (SapXepTheoTenVT) or code. Groups: for each (Filter, title) pair of Groups a heading row (State "Nhom")
    ''' precedes its rows; Nothing for no headings. ChiHienVTCoCL hides (Height -1) rows without a site price difference.
    ''' </summary>
    Friend Function Fill(ByVal Data As DataTable, ByVal CTVT As DataTable, ByVal StartDataRow As Integer,
                         ByVal Groups()() As String, ByVal SapXepTheoTenVT As Boolean, ByVal ChiHienVTCoCL As Boolean, ByVal TenTong As String,
                         Optional ByVal TLData As DataTable = Nothing) As Boolean
        If Data Is Nothing OrElse CTVT Is Nothing Then Return False
        ' A sheet filled again (each showing of its tab fills it) starts from no rows: the rows are keyed by RowIndex.
        Data.Rows.Clear()
        ' The sheets draw each cell of every row (work quantities, supplements, the total row's too): what a row leaves
        ' unset is 0, or empty text.
        For Each c As DataColumn In Data.Columns
            If c.DataType Is GetType(Double) Then c.DefaultValue = 0.0
            If c.DataType Is GetType(String) Then c.DefaultValue = ""
        Next
        Dim RowIndex As Integer = StartDataRow, STT As Integer = 0
        Dim Tong As New Dictionary(Of String, Double)
        For Each c As String In New String() {"TTGiaGoc", "TTGiaTB", "TTCLGiaTB", "TTGiaTBxHS", "TTCLGiaTBxHS", "TTGiaHT", "TTCLGiaHT"}
            Tong(c) = 0
        Next
        For Each G() As String In Groups
            Dim Kinds As New List(Of DataRow), ByKey As New Dictionary(Of String, DataRow), Works As New Dictionary(Of DataRow, List(Of DataRow))
            For Each vt As DataRow In CTVT.Select("(" & G(0) & ")AND(VTGroup<>'TT')", If(SapXepTheoTenVT, "TenVT", "MSVT"))
                Dim key As String = vt("MSVT") & vbTab & vt("TenVT") & vbTab & vt("DVTinh")
                Dim r As DataRow = Nothing
                If Not ByKey.TryGetValue(key, r) Then
                    r = Data.NewRow
                    SetCell(r, "State", "") : SetCell(r, "MSVT", vt("MSVT")) : SetCell(r, "MSDM", vt("MSDM"))
                    SetCell(r, "TenVT", vt("TenVT")) : SetCell(r, "DVTinh", vt("DVTinh")) : SetCell(r, "LoaiHP", vt("LoaiHP"))
                    SetCell(r, "LVL", vt("LVL"))
                    For Each c As String In New String() {"GiaGoc", "GiaTB", "HSGiaTB", "GiaHT"}
                        SetCell(r, c, Num(vt, c))
                    Next
                    If Num(vt, "HSGiaTB") = 0 Then SetCell(r, "HSGiaTB", 1.0)
                    SetCell(r, "KLVT", 0.0)
                    ByKey.Add(key, r) : Kinds.Add(r) : Works.Add(r, New List(Of DataRow))
                End If
                Works(r).Add(vt)
                SetCell(r, "KLVT", Num(r, "KLVT") + Num(vt, "KL"))
            Next
            If Kinds.Count = 0 Then Continue For
            If G(1) <> "" Then
                Dim h As DataRow = Data.NewRow
                SetCell(h, "State", "Nhom") : SetCell(h, "TenVT", G(1)) : SetCell(h, "MSVT", "")
                SetCell(h, "RowIndex", RowIndex) : SetCell(h, "Height", 0) : SetCell(h, "TLRowIndex", 0)
                Data.Rows.Add(h) : RowIndex += 1
            End If
            For Each r As DataRow In Kinds
                Dim kl As Double = Num(r, "KLVT"), goc As Double = Num(r, "GiaGoc"), tb As Double = Num(r, "GiaTB")
                Dim hs As Double = Num(r, "HSGiaTB"), ht As Double = Num(r, "GiaHT")
                STT += 1
                SetCell(r, "STT", STT)
                SetCell(r, "TTGiaGoc", kl * goc)
                SetCell(r, "TTGiaTB", kl * tb) : SetCell(r, "CLGiaTB", tb - goc) : SetCell(r, "TTCLGiaTB", kl * (tb - goc))
                SetCell(r, "GiaTBxHS", tb * hs) : SetCell(r, "TTGiaTBxHS", kl * tb * hs)
                SetCell(r, "CLGiaTBxHS", tb * hs - goc) : SetCell(r, "TTCLGiaTBxHS", kl * (tb * hs - goc))
                SetCell(r, "TTGiaHT", kl * ht) : SetCell(r, "CLGiaHT", ht - goc) : SetCell(r, "TTCLGiaHT", kl * (ht - goc))
                SetCell(r, "RowIndex", RowIndex) : SetCell(r, "TLRowIndex", -1)
                SetCell(r, "Height", If(ChiHienVTCoCL AndAlso ht = goc, -1, 0))
                Data.Rows.Add(r) : RowIndex += 1
                If TLData IsNot Nothing Then
                    For Each vt As DataRow In Works(r).OrderBy(Function(w) BrameNix.Converts.ToInt(w("DongTL"), 0))
                        Dim w As DataRow = Data.NewRow
                        SetCell(w, "State", "") : SetCell(w, "STT", TLSTT(TLData, BrameNix.Converts.ToInt(vt("DongTL"), -1)))
                        SetCell(w, "MSVT", vt("MSCV")) : SetCell(w, "TenVT", vt("TenCV")) : SetCell(w, "DVTinh", vt("DVTinhCV"))
                        SetCell(w, "KLTC", Num(vt, "KLCV")) : SetCell(w, "KLDM", Num(vt, "DinhMuc")) : SetCell(w, "KLHS", Num(vt, "HeSo"))
                        SetCell(w, "KLVT", Num(vt, "KL")) : SetCell(w, "LoaiHP", vt("LoaiHP"))
                        SetCell(w, "RowIndex", RowIndex) : SetCell(w, "TLRowIndex", BrameNix.Converts.ToInt(vt("DongTL"), -1)) : SetCell(w, "Height", r("Height"))
                        Data.Rows.Add(w) : RowIndex += 1
                    Next
                End If
                For Each c As String In New List(Of String)(Tong.Keys)
                    Tong(c) += Num(r, c)
                Next
            Next
        Next
        Dim s As DataRow = Data.NewRow
        SetCell(s, "MSVT", "SUMVT") : SetCell(s, "TenVT", TenTong) : SetCell(s, "State", "") : SetCell(s, "STT", 0) : SetCell(s, "KLVT", 0.0)
        For Each c As String In Tong.Keys
            SetCell(s, c, Tong(c))
        Next
        SetCell(s, "RowIndex", RowIndex) : SetCell(s, "Height", 0) : SetCell(s, "TLRowIndex", -1)
        Data.Rows.Add(s)
        Data.AcceptChanges()
        Return True
    End Function

    ''' <summary>The number of the quantities' row TLRowIndex; a composite work's sub-item (numbered -7) shows its parent's.</summary>
    Private Function TLSTT(ByVal TLData As DataTable, ByVal TLRowIndex As Integer) As Integer
        For Each tl As DataRow In TLData.Select("RowIndex<=" & TLRowIndex, "RowIndex DESC")
            Dim STT As Integer = CInt(MiraLio.GetCellDouble(BrameNix.Converts.ToStr(tl("STT"), ""), 0))
            If STT <> -7 Then Return STT
        Next
        Return 0
    End Function

    Private Function Opt(ByVal h As Hashtable, ByVal key As String) As Boolean
        Return h IsNot Nothing AndAlso h.ContainsKey(key) AndAlso BrameNix.Converts.ToBool(h(key), False)
    End Function

    Friend Function StartRowOf(ByVal h As Hashtable, ByVal DefaultRow As Integer) As Integer
        If h Is Nothing OrElse Not h.ContainsKey("StartDataRow") Then Return DefaultRow
        Return BrameNix.Converts.ToInt(h("StartDataRow"), DefaultRow)
    End Function

    ''' <summary>The machines' summary (LoaiHP M).</summary>
    Friend Function FillTHM(ByVal Data As DataTable, ByVal h As Hashtable, ByVal CTVT As DataTable) As Boolean
        Return Fill(Data, CTVT, StartRowOf(h, 5), New String()() {New String() {"LoaiHP='M'", ""}}, False, Opt(h, "ChiHienVTCoCL"), "TỔNG MÁY THI CÔNG")
    End Function

    ''' <summary>The materials' summary (LoaiHP VL and VLP; split into main and auxiliary materials with CoTachVLChinhPhu).</summary>
    Friend Function FillTHVL(ByVal Data As DataTable, ByVal h As Hashtable, ByVal CTVT As DataTable, ByVal TLData As DataTable) As Boolean
        Dim Groups()() As String
        If Opt(h, "CoTachVLChinhPhu") Then
            Groups = New String()() {New String() {"LoaiHP='VL'", "Vật liệu chính"}, New String() {"LoaiHP='VLP'", "Vật liệu phụ"}}
        Else
            Groups = New String()() {New String() {"LoaiHP='VL' OR LoaiHP='VLP'", ""}}
        End If
        Return Fill(Data, CTVT, StartRowOf(h, 5), Groups, Opt(h, "SapXepTheoTenVT"), Opt(h, "ChiHienVTCoCL"), "TỔNG VẬT LIỆU", TLData)
    End Function
End Module

''' <summary>The machines' summary filling GridTHMQT calls (mTHM.FillData).</summary>
Friend Module mTHM
    Friend Function FillData(ByVal Data As DataTable, ByVal h As Hashtable, ByVal TLData As DataTable, ByVal CTVT As DataTable,
                             ByVal Properties As MiraLio.EtaData.StringHash) As Boolean
        Return mTongHopVT.FillTHM(Data, h, CTVT)
    End Function
End Module

Namespace Global.Telraren.THVL
    ''' <summary>The materials' summary filling GridTHVLQT calls (Imports Telraren.THVL: mTHVL.FillData).</summary>
    Friend Module mTHVL
        Friend Function FillData(ByVal Data As DataTable, ByVal h As Hashtable, ByVal TLData As DataTable, ByVal CTVT As DataTable,
                                 ByVal Properties As MiraLio.EtaData.StringHash) As Boolean
            Return RenreDex.mTongHopVT.FillTHVL(Data, h, CTVT, TLData)
        End Function
    End Module
End Namespace
