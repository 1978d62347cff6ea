' Written for the build (the program's callers, through DGCollection.DGCollect, use these members of the loaded
' price books; no file declares them): lookups over all books of the province, falling back to the master table
' AppMain.TDVT as GetVT does, and the edits the price sheets save back.
Namespace Zendaria.EtaData
Partial Friend Class cDonGiaCollection
    ''' <summary>Set by the sheets that edit a book; Save clears it (Form1 saves on closing when it is set).</summary>
    Public Changed As Boolean = False

    ''' <summary>The name of the active book ("" when none is active).</summary>
    Public Property ActiveDonGia As String
        Get
            Return _ActiveDonGia
        End Get
        Set(ByVal value As String)
            _ActiveDonGia = value
        End Set
    End Property
    Public ReadOnly Property TenDG As String
        Get
            Return _ActiveDonGia
        End Get
    End Property

    ''' <summary>The books; what a caller adds to the list is added to the collection.</summary>
    Public Function getDonGias() As cDonGiaList
        Dim l As New cDonGiaList(Me)
        For Each dg As cDonGia In _DonGia.Values
            l.Load(dg)
        Next
        Return l
    End Function
    ''' <summary>Replaces the books by the list (none active).</summary>
    Public Sub setDonGias(ByVal DonGias As List(Of cDonGia))
        _DonGia = New Hashtable
        _ActiveDonGia = ""
        If DonGias IsNot Nothing Then
            For Each dg As cDonGia In DonGias
                Add(dg)
            Next
        End If
    End Sub
    ''' <summary>The unit price of a work code from the first book that has it, or Nothing.</summary>
    Public Function getDonGias(ByVal MSCV As String) As ElriNia.CongViec
        For Each dg As cDonGia In _DonGia.Values
            If dg.ContainsCV(MSCV) Then Return dg.GetCViec(MSCV)
        Next
        Return Nothing
    End Function

    ''' <summary>The name of the first book that has the code as a norm, unit price or material; Nothing when none has.</summary>
    Public Function FindDonGiaContains(ByVal MaSo As String) As String
        If MaSo = "" Then Return Nothing
        For Each dg As cDonGia In _DonGia.Values
            If dg.ContainsDM(MaSo) OrElse dg.ContainsCV(MaSo) OrElse dg.ContainsVT(MaSo) Then Return dg.TenDG
        Next
        Return Nothing
    End Function

    Public Function ContainsVT(ByVal MSVT As String) As Boolean
        For Each dg As cDonGia In _DonGia.Values
            If dg.ContainsVT(MSVT) Then Return True
        Next
        Return False
    End Function
    ''' <summary>The material from the first book that lists it, else from the master table; Nothing when neither has it.</summary>
    Public Function GetVatTuFromAll(ByVal MSVT As String) As ElriNia.cVatTu
        If MSVT = "" Then Return Nothing
        For Each dg As cDonGia In _DonGia.Values
            If dg.ContainsVT(MSVT) Then Return dg.GetVatTu(MSVT)
        Next
        Dim vt As ElriNia.cVatTu = AppMain.TDVT.VatTu(MSVT)
        If vt Is Nothing OrElse vt.MSVT = "" Then Return Nothing
        Return vt
    End Function
    ''' <summary>Writes the material back where it came from (its book, else the master table).</summary>
    Private Sub PutVatTu(ByVal VT As ElriNia.cVatTu)
        For Each dg As cDonGia In _DonGia.Values
            If dg.ContainsVT(VT.MSVT) Then
                dg.SetVatTu(VT)
                Exit Sub
            End If
        Next
        AppMain.TDVT.VatTu(VT.MSVT) = VT
    End Sub

    ''' <summary>The material's info table (Nothing when no book nor the master table has it); setting it keeps it in the material's row.</summary>
    Public Property VTInfos(ByVal MSVT As String) As MiraLio.EtaData.StringHash
        Get
            Dim vt As ElriNia.cVatTu = GetVatTuFromAll(MSVT)
            If vt Is Nothing Then Return Nothing
            Return vt.InfosStringHash
        End Get
        Set(ByVal value As MiraLio.EtaData.StringHash)
            Dim vt As ElriNia.cVatTu = GetVatTuFromAll(MSVT)
            If vt Is Nothing OrElse value Is Nothing Then Exit Property
            vt.InfosStringHash = value
            PutVatTu(vt)
        End Set
    End Property
    ''' <summary>One value of the material's info table ("" when absent).</summary>
    Public Property VTInfos(ByVal MSVT As String, ByVal InfosKey As String) As String
        Get
            Dim sh As MiraLio.EtaData.StringHash = VTInfos(MSVT)
            If sh Is Nothing OrElse InfosKey = "" Then Return ""
            Return BrameNix.Converts.ToStr(sh(InfosKey), "")
        End Get
        Set(ByVal value As String)
            If InfosKey = "" Then Exit Property
            Dim sh As MiraLio.EtaData.StringHash = VTInfos(MSVT)
            If sh Is Nothing Then Exit Property
            sh(InfosKey, "", True) = value
            VTInfos(MSVT) = sh
        End Set
    End Property
    ''' <summary>The weight per unit (info "TyTrong").</summary>
    Public Function TyTrong(ByVal MSVT As String, Optional ByVal DefaultValue As Double = 0) As Double
        Return BrameNix.Converts.ToDbl(VTInfos(MSVT, "TyTrong"), DefaultValue)
    End Function
    ''' <summary>The cargo class (info "BacHang"; "" when none).</summary>
    Public Function GetBacHang(ByVal MSVT As String) As String
        Return VTInfos(MSVT, "BacHang")
    End Function
    ''' <summary>The labour grade's wage coefficient under the regulation (info "HSLuong" followed by it), else its own ("HSLuong").</summary>
    Public Function HSLuong(ByVal MSVT As String, ByVal VanBan As String) As Double
        Dim hs As Double = BrameNix.Converts.ToDbl(VTInfos(MSVT, "HSLuong" & VanBan), 0)
        If hs = 0 Then hs = BrameNix.Converts.ToDbl(VTInfos(MSVT, "HSLuong"), 0)
        Return hs
    End Function

    ''' <summary>The original price (of book TenDG, or of the first that lists it, else the master table); DefaultValue when absent or not a number.</summary>
    Public Property GiaGoc(ByVal MSVT As String, Optional ByVal DefaultValue As Double = 0, Optional ByVal TenDG As String = "") As Double
        Get
            Dim vt As ElriNia.cVatTu
            If TenDG <> "" AndAlso DonGia(TenDG) IsNot Nothing Then vt = DonGia(TenDG).GetVatTu(MSVT) Else vt = GetVatTuFromAll(MSVT)
            If vt Is Nothing Then Return DefaultValue
            Return BrameNix.Converts.ToDbl(vt.GiaGoc, DefaultValue)
        End Get
        Set(ByVal value As Double)
            If TenDG <> "" AndAlso DonGia(TenDG) IsNot Nothing Then
                DonGia(TenDG).GiaGoc(MSVT) = value
                Exit Property
            End If
            Dim vt As ElriNia.cVatTu = GetVatTuFromAll(MSVT)
            If vt Is Nothing Then Exit Property
            vt.GiaGoc = CStr(value)
            PutVatTu(vt)
        End Set
    End Property
    ''' <summary>Sets the original price when the material has none yet.</summary>
    Public Sub UpdateGiaGocIfZero(ByVal MSVT As String, ByVal Value As Double)
        If GiaGoc(MSVT, 0, "") = 0 Then
            GiaGoc(MSVT, 0, "") = Value
            Changed = True
        End If
    End Sub
    ''' <summary>Name and unit of the material (left as they are when no book nor the master table has it).</summary>
    Public Function Get_TenVT_DVTinh(ByVal MSVT As String, ByRef TenVT As String, ByRef DVTinh As String) As Boolean
        Dim vt As ElriNia.cVatTu = GetVatTuFromAll(MSVT)
        If vt Is Nothing Then Return False
        TenVT = vt.TenVT
        DVTinh = vt.DVTinh
        Return True
    End Function
    ''' <summary>All materials of the books whose name contains the keyword (case-insensitive).</summary>
    Public Function FilterAllVTs(ByVal Keyword As String) As List(Of ElriNia.cVatTu)
        Dim l As New List(Of ElriNia.cVatTu)
        For Each dg As cDonGia In _DonGia.Values
            For Each k As String In dg.VTs.Keys
                Dim vt As ElriNia.cVatTu = dg.GetVatTu(k)
                If vt IsNot Nothing AndAlso (vt.TenVT & "").ToLower.Contains(Keyword.ToLower) Then l.Add(vt)
            Next
        Next
        Return l
    End Function
    ''' <summary>
    ''' The materials of the books of cost type LoaiHP whose code starts with MaNhom and whose name holds every word
    ''' of TuBatBuoc and at least one of TuMotTrong (case-insensitive; an empty list asks nothing).
    ''' </summary>
    Public Function FilterAllVTsByLoai(ByVal MaNhom As String, ByVal LoaiHP As String, ByVal TuBatBuoc As List(Of String), ByVal TuMotTrong As List(Of String)) As List(Of ElriNia.cVatTu)
        Dim l As New List(Of ElriNia.cVatTu)
        For Each dg As cDonGia In _DonGia.Values
            For Each k As String In dg.VTs.Keys
                If Not k.StartsWith(MaNhom) Then Continue For
                Dim vt As ElriNia.cVatTu = dg.GetVatTu(k)
                If vt Is Nothing OrElse vt.LoaiHP <> LoaiHP Then Continue For
                Dim ten As String = (vt.TenVT & "").ToLower
                If TuBatBuoc IsNot Nothing AndAlso Not TuBatBuoc.TrueForAll(Function(t) ten.Contains(t.ToLower)) Then Continue For
                If TuMotTrong IsNot Nothing AndAlso TuMotTrong.Count > 0 AndAlso Not TuMotTrong.Exists(Function(t) ten.Contains(t.ToLower)) Then Continue For
                l.Add(vt)
            Next
        Next
        Return l
    End Function

    ''' <summary>The material (GetVatTuFromAll); GetHP gives it as a cost line.</summary>
    Public Function GetVT(ByVal MSVT As String) As ElriNia.cVatTu
        Return GetVatTuFromAll(MSVT)
    End Function
    ''' <summary>The material as a cost line of quantity KL (GetVT(MSVT, KL, TenDG)).</summary>
    Public Function GetHP(ByVal MSVT As String, Optional ByVal KL As Double = 0, Optional ByVal TenDG As String = "") As cHP
        Return GetVT(MSVT, KL, TenDG)
    End Function
    ''' <summary>The components of a norm (machine, mortar) as cost lines (GetVTThanhPhan).</summary>
    Public Function GetVTThanhPhanMay(ByVal MSDM As String, Optional ByVal TenDG As String = "") As cHP()
        Return GetVTThanhPhan(MSDM, TenDG)
    End Function
    ''' <summary>The components of a mortar norm as cost lines (GetVTThanhPhan).</summary>
    Public Function LapTT_VPHH(ByVal MSDM As String, Optional ByVal TenDG As String = "") As cHP()
        Return GetVTThanhPhan(MSDM, TenDG)
    End Function

    ''' <summary>
    ''' Changes one field (State, KL, LVL, LoaiHP, LastTime or MoreInfo) of component zMSVT in the norm of MSVT: in the
    ''' book that holds the norm, else in the master table. True when a field was changed.
    ''' </summary>
    Public Function DinhMucVT_Update(ByVal MSVT As String, ByVal zMSVT As String, ByVal NewValue As String, ByVal DMColName As String) As Boolean
        Dim col As Integer = Array.IndexOf({"State", "MSVT", "KL", "LVL", "LoaiHP", "LastTime", "MoreInfo"}, DMColName)
        If MSVT = "" OrElse zMSVT = "" OrElse col < 0 OrElse col = 1 Then Return False
        For Each dg As cDonGia In _DonGia.Values
            If Not dg.ContainsDM(MSVT) Then Continue For
            Dim rows() As String = Split(CStr(dg.DMs(MSVT)), sp_iDataRow)
            Dim done As Boolean = False
            For i As Integer = 0 To rows.Length - 1
                Dim f() As String = Split(rows(i), ";")
                If f.Length > col AndAlso f.Length > 1 AndAlso f(1) = zMSVT Then
                    f(col) = NewValue
                    rows(i) = Join(f, ";")
                    done = True
                End If
            Next
            If done Then
                dg.DMs(MSVT) = Join(rows, sp_iDataRow)
                Changed = True
            End If
            Return done
        Next
        If AppMain.TDVT.DinhMucVT_Update(MSVT, zMSVT, NewValue, DMColName) Then
            Changed = True
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The original price of a labour grade: its own, or, when it has none, interpolated on the wage coefficient
    ''' (under the regulation) between grades N1307 and N1357 as the master table does. DefaultValue when neither works.
    ''' </summary>
    Public Function NoiSuyGiaGocNC(ByVal MSNC As String, ByVal VanBan As String, Optional ByVal DefaultValue As Double = 0, Optional ByVal PCLuuDongTheoLuongTTVung As Boolean = False) As Double
        Dim g As Double = GiaGoc(MSNC, 0, "")
        If g > 0 Then Return g
        Dim hs1 As Double = HSLuong("N1307", VanBan), hs2 As Double = HSLuong("N1357", VanBan)
        Dim hs As Double = HSLuong(MSNC, VanBan)
        If hs1 = hs2 OrElse hs = 0 Then Return DefaultValue
        Dim g1 As Double = GiaGoc("N1307", 0, ""), g2 As Double = GiaGoc("N1357", 0, "")
        Return g1 + (hs - hs1) * (g2 - g1) / (hs2 - hs1)
    End Function
    ''' <summary>
    ''' The daily wage of a labour grade from the wage levels and allowance sums the wage dialog gives: XPhuCap
    ''' (area, mobility, responsibility, hazard) on the general wage, YPhuCap (extra, direct, unsteady, attraction)
    ''' on the basic wage (coefficient x regional wage); under TT012015/TT052016 (coefficient + XPhuCap) x regional
    ''' wage. A month is 26 days; 0 when the grade has no wage coefficient.
    ''' </summary>
    Public Function TinhGiaNC(ByVal MSNC As String, ByVal LuongTTChung As Double, ByVal LuongTTVung As Double, ByVal XPhuCap As Double, ByVal YPhuCap As Double, ByVal TT012015 As Boolean) As Double
        Dim hs As Double = HSLuong(MSNC, IIf(TT012015, "TT012015", ""))
        If hs = 0 Then Return 0
        If TT012015 Then Return (hs + XPhuCap) * LuongTTVung / 26
        Dim luongcb As Double = hs * LuongTTVung
        Return (luongcb + LuongTTChung * XPhuCap + luongcb * YPhuCap) / 26
    End Function

    ''' <summary>Writes every book back to its own file (File "" ) or, with a name, the active book there; clears Changed.</summary>
    Public Function Save(ByVal File As String, Optional ByVal TatCa As Boolean = True) As Boolean
        Dim ok As Boolean = True
        If File <> "" AndAlso DonGia("") IsNot Nothing Then
            ok = DonGia("").Save(File)
        Else
            For Each dg As cDonGia In _DonGia.Values
                If Not dg.Save("") Then ok = False
            Next
        End If
        If ok Then Changed = False
        Return ok
    End Function
    ''' <summary>Rebuilds the merged tables of all books (after a book was loaded or edited).</summary>
    Public Sub ClearDTAll()
        DGs2DGArr()
        VTs2VTArr()
    End Sub
End Class

''' <summary>The books of a collection as a list: an item added goes into the collection.</summary>
Friend Class cDonGiaList
    Inherits System.Collections.ObjectModel.Collection(Of cDonGia)
    Private ReadOnly _Owner As cDonGiaCollection
    Friend Sub New(ByVal Owner As cDonGiaCollection)
        _Owner = Owner
    End Sub
    Friend Sub Load(ByVal DG As cDonGia)
        Items.Add(DG)
    End Sub
    Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As cDonGia)
        MyBase.InsertItem(index, item)
        _Owner.Add(item)
    End Sub
End Class
End Namespace
