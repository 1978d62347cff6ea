' Written for the build (the program's callers use these members of a price book; no file declares them):
' lookups and edits over the book's tables (DGs, VTs, DMs) and the values of its header table (Infos).
Namespace Zendaria.EtaData
Partial Friend Class cDonGia
    ''' <summary>Load(DGEFile); a province folder name given as TinhTP (a String) becomes the book's TenTinh.</summary>
    Public Function Load(ByVal DGEFile As String, ByVal TinhTP As Object) As Boolean
        If Not Load(DGEFile) Then Return False
        If TypeOf TinhTP Is String AndAlso CStr(TinhTP) <> "" Then TenTinh = CStr(TinhTP)
        Return True
    End Function
    ''' <summary>True when the book lists the material (or labour, machine) code.</summary>
    Public Function ContainsVT(ByVal MSVT As String) As Boolean
        Return MSVT <> "" AndAlso VTs.ContainsKey(MSVT)
    End Function
    ''' <summary>True when the book has a unit price for the work code.</summary>
    Public Function ContainsCV(ByVal MSCV As String) As Boolean
        Return MSCV <> "" AndAlso DGs.ContainsKey(MSCV)
    End Function
    ''' <summary>True when the book has a norm for the code.</summary>
    Public Function ContainsDM(ByVal MSDM As String) As Boolean
        Return MSDM <> "" AndAlso DMs.ContainsKey(MSDM)
    End Function

    ''' <summary>The material row as a cVatTu (its TenDG is this book), or Nothing when the book lacks it.</summary>
    Public Function GetVatTu(ByVal MSVT As String) As ElriNia.cVatTu
        If Not ContainsVT(MSVT) Then Return Nothing
        Dim vt As New ElriNia.cVatTu(CStr(VTs(MSVT)))
        If vt.MSVT = "" Then Return Nothing
        vt.TenDG = TenDG
        Return vt
    End Function
    ''' <summary>Adds the material to the book or replaces its row.</summary>
    Public Sub SetVatTu(ByVal VT As ElriNia.cVatTu)
        If VT Is Nothing OrElse VT.MSVT = "" Then Exit Sub
        VTs(VT.MSVT) = VT.ToStrX
        Dim rows(VTs.Count - 1) As String
        VTs.Values.CopyTo(rows, 0)
        VTArr = rows
    End Sub
    ''' <summary>The material's original price in this book (DefaultValue when absent); setting it changes a listed material only.</summary>
    Public Property GiaGoc(ByVal MSVT As String, Optional ByVal DefaultValue As Double = 0) As Double
        Get
            Dim vt As ElriNia.cVatTu = GetVatTu(MSVT)
            If vt Is Nothing Then Return DefaultValue
            Return BrameNix.Converts.ToDbl(vt.GiaGoc, DefaultValue)
        End Get
        Set(ByVal value As Double)
            Dim vt As ElriNia.cVatTu = GetVatTu(MSVT)
            If vt Is Nothing Then Exit Property
            vt.GiaGoc = CStr(value)
            SetVatTu(vt)
        End Set
    End Property

    ''' <summary>The unit price of a work code (row: State, MSCV, TenCV, DVTinh, DGVL, DGVLp, DGNC, DGM, LastTime, MoreInfo), or Nothing.</summary>
    Public Function GetCViec(ByVal MSCV As String) As ElriNia.CongViec
        If Not ContainsCV(MSCV) Then Return Nothing
        Dim f() As String = Split(CStr(DGs(MSCV)), sp_iDataRow)
        ReDim Preserve f(9)
        Dim cv As New ElriNia.CongViec
        cv.State = f(0) : cv.MSCV = f(1) : cv.TenCV = f(2) : cv.DVTinh = f(3)
        cv.DGVL = f(4) : cv.DGVLp = f(5) : cv.DGNC = f(6) : cv.DGM = f(7)
        cv.LastTime = f(8) : cv.MoreInfo = f(9) : cv.TenDG = TenDG
        Return cv
    End Function

    ''' <summary>Stores a norm (its rows joined by sp_iDataRow) under the code.</summary>
    Public Sub SetDM(ByVal MSDM As String, ByVal DMDetail As String)
        If MSDM = "" Then Exit Sub
        DMs(MSDM) = DMDetail
    End Sub
    ''' <summary>The machine's norm under the regulation (kept as the code followed by the regulation, as SetDM stores it), or "".</summary>
    Public Property ChuoiDinhMucMay(ByVal MSVT As String, ByVal VanBan As String) As String
        Get
            If MSVT = "" Then Return ""
            Return BrameNix.Converts.ToStr(DMs(MSVT & VanBan), "")
        End Get
        Set(ByVal value As String)
            If MSVT = "" Then Exit Property
            SetDM(MSVT & VanBan, value)
        End Set
    End Property

    ''' <summary>A value of the header table, or "" when the book has none.</summary>
    Friend Function InfoValue(ByVal InfoID As String) As String
        If Infos Is Nothing Then Return ""
        Dim it As ElriNia.cInfoLine = Infos(InfoID)
        If it Is Nothing Then Return ""
        Return it.InfoValue
    End Function
    Private Function InfoDbl(ByVal InfoID As String, ByVal DefaultValue As Double) As Double
        Return BrameNix.Converts.ToDbl(InfoValue(InfoID), DefaultValue)
    End Function

    ''' <summary>The allowance rate the book sets (header line named as the enum member).</summary>
    Public Function PhuCap(ByVal PC As BrameNix.mEnums.PhuCapNCEnum, Optional ByVal DefaultValue As Double = 0) As Double
        Return InfoDbl(PC.ToString, DefaultValue)
    End Function
    Public ReadOnly Property LuongTTChung As Double
        Get
            Return InfoDbl("LuongTTChung", 0)
        End Get
    End Property
    Public ReadOnly Property LuongTTVung As Double
        Get
            Return InfoDbl("LuongTTVung", 0)
        End Get
    End Property
    Public ReadOnly Property MucLuongDauVao As Double
        Get
            Return InfoDbl("MucLuongDauVao", 0)
        End Get
    End Property
    ''' <summary>The regulation the book's machine prices follow.</summary>
    Public ReadOnly Property VanBanTinhGiaCM As String
        Get
            Return InfoValue("VanBanTinhGiaCM")
        End Get
    End Property
    ''' <summary>The regulation the book's machine operators' wages follow.</summary>
    Public ReadOnly Property VanBanTinhGiaNCLaiMay As String
        Get
            Return InfoValue("VanBanTinhGiaNCLaiMay")
        End Get
    End Property
    ''' <summary>Fuel and power prices the book's machine prices were made with.</summary>
    Public Function GiaDien(Optional ByVal DefaultValue As Double = 0) As Double
        Return InfoDbl("GiaDien", DefaultValue)
    End Function
    Public Function GiaXang(Optional ByVal DefaultValue As Double = 0) As Double
        Return InfoDbl("GiaXang", DefaultValue)
    End Function
    Public Function GiaDiezel(Optional ByVal DefaultValue As Double = 0) As Double
        Return InfoDbl("GiaDiezel", DefaultValue)
    End Function
    Public Function GiaMazut(Optional ByVal DefaultValue As Double = 0) As Double
        Return InfoDbl("GiaMazut", DefaultValue)
    End Function
    ''' <summary>Digits the machine price parts are rounded to (0 when the book sets none).</summary>
    Public ReadOnly Property TinhGiaCM_Round_CPKhauHao As Integer
        Get
            Return CInt(InfoDbl("TinhGiaCM_Round_CPKhauHao", 0))
        End Get
    End Property
    Public ReadOnly Property TinhGiaCM_Round_CPSuaChua As Integer
        Get
            Return CInt(InfoDbl("TinhGiaCM_Round_CPSuaChua", 0))
        End Get
    End Property
    Public ReadOnly Property TinhGiaCM_Round_CPKhac As Integer
        Get
            Return CInt(InfoDbl("TinhGiaCM_Round_CPKhac", 0))
        End Get
    End Property
    Public ReadOnly Property TinhGiaCM_Round_CPNL As Integer
        Get
            Return CInt(InfoDbl("TinhGiaCM_Round_CPNL", 0))
        End Get
    End Property
    Public ReadOnly Property TinhGiaCM_Round_CPTL As Integer
        Get
            Return CInt(InfoDbl("TinhGiaCM_Round_CPTL", 0))
        End Get
    End Property

    ''' <summary>
    ''' The daily wage of a labour grade by the book's wage levels and allowances, as the labour sheets work it
    ''' out: under TT012015/TT052016 (wage coefficient + area allowance) x MucLuongDauVao, otherwise coefficient x
    ''' regional wage plus the x-allowances on the general (or, when PCLuuDongTheoLuongTTVung, regional) wage and the
    ''' y-allowances on the basic wage; a month is 26 days. DefaultValue when the grade has no wage coefficient.
    ''' </summary>
    Public Function TinhGiaNC(ByVal MSNC As String, ByVal VanBan As String, Optional ByVal DefaultValue As Double = 0, Optional ByVal PCLuuDongTheoLuongTTVung As Boolean = False) As Double
        Dim vt As ElriNia.cVatTu = GetVatTu(MSNC)
        If vt Is Nothing Then Return DefaultValue
        Dim sh As MiraLio.EtaData.StringHash = vt.InfosStringHash
        Dim hs As Double = 0
        If sh IsNot Nothing Then hs = BrameNix.Converts.ToDbl(sh("HSLuong" & VanBan), 0)
        If hs = 0 AndAlso sh IsNot Nothing Then hs = BrameNix.Converts.ToDbl(sh("HSLuong"), 0)
        If hs = 0 Then Return DefaultValue
        Dim thang As Double
        If VanBan = "TT012015" OrElse VanBan = "TT052016" Then
            thang = (hs + PhuCap(BrameNix.mEnums.PhuCapNCEnum.xPCKhuVuc)) * MucLuongDauVao
        Else
            Dim luongpc As Double = LuongTTChung
            If PCLuuDongTheoLuongTTVung Then luongpc = LuongTTVung
            Dim luongcb As Double = hs * LuongTTVung
            thang = luongcb _
                + luongpc * (PhuCap(BrameNix.mEnums.PhuCapNCEnum.xPCKhuVuc) + PhuCap(BrameNix.mEnums.PhuCapNCEnum.xPCLuuDong) + PhuCap(BrameNix.mEnums.PhuCapNCEnum.xPCTrachNhiem) + PhuCap(BrameNix.mEnums.PhuCapNCEnum.xPCDocHai)) _
                + luongcb * (PhuCap(BrameNix.mEnums.PhuCapNCEnum.yLuongPhu) + PhuCap(BrameNix.mEnums.PhuCapNCEnum.yPCKhoanTT) + PhuCap(BrameNix.mEnums.PhuCapNCEnum.yPCKoOnDinhSX) + PhuCap(BrameNix.mEnums.PhuCapNCEnum.yPCThuHut))
        End If
        Return thang / 26
    End Function

    ''' <summary>Writes the book (compressed, in the layout Load reads) to File, or back to its own file when File is "".</summary>
    Public Function Save(ByVal File As String) As Boolean
        Try
            If File = "" Then File = FilePath
            If File = "" Then Return False
            Dim dmRows As New List(Of String)
            For Each k As String In DMs.Keys
                dmRows.Add(k & ":" & CStr(DMs(k)))
            Next
            Dim s As String = Infos.ToStrX & sp_oDataTable & JoinRows(DGs) & sp_oDataTable & JoinRows(VTs) & sp_oDataTable & String.Join(sp_oDataRow, dmRows)
            System.IO.File.WriteAllBytes(File, Global.Zendaria.Zendaria.Compression.CompressFuns.CompressByte(System.Text.Encoding.UTF8.GetBytes(s), "COMPRESSION_KEY_PLACEHOLDER"))
            Return True
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cDonGia.Save", "", Nothing)
            Return False
        End Try
    End Function
    Private Shared Function JoinRows(ByVal HT As Hashtable) As String
        Dim rows As New List(Of String)
        For Each v As Object In HT.Values
            rows.Add(CStr(v))
        Next
        Return String.Join(sp_oDataRow, rows)
    End Function
End Class
End Namespace
