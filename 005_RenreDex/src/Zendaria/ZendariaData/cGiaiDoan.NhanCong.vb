' Supplies the labour and machine pricing inputs of a cGiaiDoan item and turns them into a daily
' labour price. Wage bases and allowance rates sit in backing fields that start slightly negative.
' While a field stays negative, its getter reads the value from DGCollection.DGCollect(""); if
' that throws, the getter reports the error and returns a fallback. Wage levels, fuel prices and
' other settings live in the item's _Properties string hash, reached by key directly or through
' SpecialGia. TinhGiaNC combines these values: one formula for the "TT012015" and "TT052016"
' documents, an allowance sum for any other document, and a final division by SoNgayCongTrenThang.
Imports MiraLio
Imports MiraLio.ZendariaData
Imports BrameNix
Imports BrameNix.ConstDefinition
Imports BrameNix.mEnums

Namespace Zendaria.ZendariaData
    Partial Friend Class cGiaiDoan

#Region "Nhân công truoc 01.2015"
        ''' <summary>
        ''' The getter returns the item's own value once it has been set to zero or more. The field
        ''' starts at a tiny negative number, so an unset item reads
        ''' DGCollection.DGCollect("").LuongTTChung instead. If that lookup throws, the error is
        ''' reported and 1150000 is returned in its place.
        ''' </summary>
        Friend Property LuongTTChung As Double
            Get
                Try
                    If _LuongTTChung >= 0 Then Return _LuongTTChung
                    Return DGCollection.DGCollect("").LuongTTChung
                Catch ex As Exception
                    mEEr.Report(ex, "LuongTTChung", "", Nothing)
                    Return 1150000
                End Try
            End Get
            Set(ByVal value As Double)
                _LuongTTChung = value
            End Set
        End Property

        ''' <summary>
        ''' Same fallback chain as LuongTTChung, for the regional base. For any document other than
        ''' the two handled separately, TinhGiaNC multiplies the wage coefficient by this value. It
        ''' also uses this value as the allowance base when PCLuuDongTheoLuongTTVung is set.
        ''' </summary>
        Friend Property LuongTTVung As Double
            Get
                Try
                    If _LuongTTvung >= 0 Then Return _LuongTTvung
                    Return DGCollection.DGCollect("").LuongTTVung
                Catch ex As Exception
                    mEEr.Report(ex, "_LuongTTvung", "", Nothing)
                    Return 1150000
                End Try
            End Get
            Set(ByVal value As Double)
                _LuongTTvung = value
            End Set
        End Property

        ''' <summary>
        ''' Reads the stored text, converting it with 1900000 as the fallback. A value of zero or
        ''' less, including the "0" default for an absent key, is replaced by 1900000 and written
        ''' back. The first read therefore persists the value, and later reads find it in
        ''' _Properties.
        ''' </summary>
        Friend Property MucLuongDauVao As Double
            Get
                Dim r As Double = Converts.ToDbl(_Properties.Item("MucLuongDauVao", "0", False), 1900000)
                If r <= 0 Then
                    r = 1900000
                    _Properties.Item("MucLuongDauVao", "", True) = r
                End If
                Return r
            End Get
            Set(ByVal value As Double)
                _Properties.Item("MucLuongDauVao", "", True) = value
            End Set
        End Property

        ''' <summary>
        ''' Wage level for the isNCLaiMay branch of TinhGiaNC. When it is not positive, it takes
        ''' MucLuongDauVao (which may itself seed 1900000) and stores that copy. Once this key holds
        ''' a positive value, later changes to MucLuongDauVao no longer reach it.
        ''' </summary>
        Friend Property MucLuongTinhGiaCM As Double
            Get
                Dim r As Double = Converts.ToDbl(_Properties.Item("MucLuongTinhGiaCM", "0", False), 1900000)
                If r <= 0 Then
                    r = MucLuongDauVao
                    _Properties.Item("MucLuongTinhGiaCM", "", True) = r
                End If
                Return r
            End Get
            Set(ByVal value As Double)
                _Properties.Item("MucLuongTinhGiaCM", "", True) = value
            End Set
        End Property

        ''' <summary>
        ''' Location texts that go with the wage level, kept only as strings in _Properties.
        ''' TinhGiaNC does not read them.
        ''' </summary>
        Friend Property MucLuongDauVao_TinhTP As String
            Get
                Return _Properties.Item("MucLuongDauVao_TinhTP", "", False)
            End Get
            Set(ByVal value As String)
                _Properties.Item("MucLuongDauVao_TinhTP", "", True) = value
            End Set
        End Property

        Friend Property MucLuongDauVao_QuanHuyen As String
            Get
                Return _Properties.Item("MucLuongDauVao_QuanHuyen", "", False)
            End Get
            Set(ByVal value As String)
                _Properties.Item("MucLuongDauVao_QuanHuyen", "", True) = value
            End Set
        End Property

        Friend Property MucLuongDauVao_XaPhuong As String
            Get
                Return _Properties.Item("MucLuongDauVao_XaPhuong", "", False)
            End Get
            Set(ByVal value As String)
                _Properties.Item("MucLuongDauVao_XaPhuong", "", True) = value
            End Set
        End Property

        ''' <summary>
        ''' Same pattern for this allowance and the seven below it. A value of zero or more set on
        ''' the item wins. Otherwise the rate comes from DGCollection.DGCollect("").PhuCap, with its
        ''' PhuCapNCEnum member and 0 as the default. A failing lookup is reported and read as 0,
        ''' which drops that allowance from TinhGiaNC's sum.
        ''' </summary>
        Friend Property PCKhuVuc As Double
            Get
                If _PCKhuVuc >= 0 Then
                    Return _PCKhuVuc
                Else
                    Try
                        Return DGCollection.DGCollect("").PhuCap(PhuCapNCEnum.xPCKhuVuc, 0)
                    Catch ex As Exception
                        mEEr.Report(ex, "PCKhuVuc", "", Nothing)
                        Return 0
                    End Try
                End If
            End Get
            Set(ByVal value As Double)
                _PCKhuVuc = value
            End Set
        End Property

        Friend Property PCLuuDong As Double
            Get
                If _PCLuuDong >= 0 Then
                    Return _PCLuuDong
                Else
                    Try
                        Return DGCollection.DGCollect("").PhuCap(PhuCapNCEnum.xPCLuuDong, 0)
                    Catch ex As Exception
                        mEEr.Report(ex, "PCLuuDong", "", Nothing)
                        Return 0
                    End Try
                End If
            End Get
            Set(ByVal value As Double)
                _PCLuuDong = value
            End Set
        End Property

        Friend Property TrachNhiem As Double
            Get
                If _TrachNhiem >= 0 Then
                    Return _TrachNhiem
                Else
                    Try
                        Return DGCollection.DGCollect("").PhuCap(PhuCapNCEnum.xPCTrachNhiem, 0)
                    Catch ex As Exception
                        mEEr.Report(ex, "TrachNhiem", "", Nothing)
                        Return 0
                    End Try
                End If
            End Get
            Set(ByVal value As Double)
                _TrachNhiem = value
            End Set
        End Property

        Friend Property PCDocHai As Double
            Get
                If _PCDocHai >= 0 Then
                    Return _PCDocHai
                Else
                    Try
                        Return DGCollection.DGCollect("").PhuCap(PhuCapNCEnum.xPCDocHai, 0)
                    Catch ex As Exception
                        mEEr.Report(ex, "PCDocHai", "", Nothing)
                        Return 0
                    End Try
                End If
            End Get
            Set(ByVal value As Double)
                _PCDocHai = value
            End Set
        End Property

        ''' <summary>
        ''' TinhGiaNC applies the four rates above to the allowance base luongpc. This rate and the
        ''' three after it are applied instead to the basic wage luongcb, which is the coefficient
        ''' times LuongTTVung.
        ''' </summary>
        Friend Property LuongPhu As Double
            Get
                If _LuongPhu >= 0 Then
                    Return _LuongPhu
                Else
                    Try
                        Return DGCollection.DGCollect("").PhuCap(PhuCapNCEnum.yLuongPhu, 0)
                    Catch ex As Exception
                        mEEr.Report(ex, "_LuongPhu", "", Nothing)
                        Return 0
                    End Try
                End If
            End Get
            Set(ByVal value As Double)
                _LuongPhu = value
            End Set
        End Property

        Friend Property KhoanTrucTiep As Double
            Get
                If _PCKhoanTT >= 0 Then
                    Return _PCKhoanTT
                Else
                    Try
                        Return DGCollection.DGCollect("").PhuCap(PhuCapNCEnum.yPCKhoanTT, 0)
                    Catch ex As Exception
                        mEEr.Report(ex, "_KhoanTrucTiep", "", Nothing)
                        Return 0
                    End Try
                End If
            End Get
            Set(ByVal value As Double)
                _PCKhoanTT = value
            End Set
        End Property

        Friend Property KhongOnDinhSX As Double
            Get
                If _PCKoOnDinhSX >= 0 Then
                    Return _PCKoOnDinhSX
                Else
                    Try
                        Return DGCollection.DGCollect("").PhuCap(PhuCapNCEnum.yPCKoOnDinhSX, 0)
                    Catch ex As Exception
                        mEEr.Report(ex, "KhongOnDinhSX", "", Nothing)
                        Return 0
                    End Try
                End If
            End Get
            Set(ByVal value As Double)
                _PCKoOnDinhSX = value
            End Set
        End Property

        Friend Property PCThuHut As Double
            Get
                If _PCThuHut >= 0 Then
                    Return _PCThuHut
                Else
                    Try
                        Return DGCollection.DGCollect("").PhuCap(PhuCapNCEnum.yPCThuHut, 0)
                    Catch ex As Exception
                        mEEr.Report(ex, "_PCThuHut", "", Nothing)
                        Return 0
                    End Try
                End If
            End Get
            Set(ByVal value As Double)
                _PCThuHut = value
            End Set
        End Property

        ''' <summary>
        ''' Coefficient used only by the "TT012015"/"TT052016" branch of TinhGiaNC, where it is
        ''' added to the wage coefficient rather than multiplied. A missing or unreadable value
        ''' reads as 0.
        ''' </summary>
        Friend Property PCKhuVuc_TT012015 As Double
            Get
                Return Converts.ToDbl(_Properties.Item("PCKhuVuc_TT012015", 0, False), 0)
            End Get
            Set(ByVal value As Double)
                _Properties.Item("PCKhuVuc_TT012015", "", True) = value
            End Set
        End Property

        ''' <summary>
        ''' Stored as the text of a Boolean, and unreadable text reads as False. When True,
        ''' TinhGiaNC takes LuongTTVung instead of LuongTTChung as the base for the four allowances
        ''' computed on luongpc.
        ''' </summary>
        Friend Property PCLuuDongTheoLuongTTVung As Boolean
            Get
                Return Converts.ToBool(getProperties().Item("PCLuuDongTheoLuongTTVung", "", True), False)
            End Get
            Set(ByVal value As Boolean)
                getProperties().Item("PCLuuDongTheoLuongTTVung", "", True) = value.ToString
            End Set
        End Property

        ''' <summary>
        ''' Returns the daily price of one labour code. GetHSLuong gives the wage coefficient for
        ''' the code under the given document; a coefficient of zero or less returns 0 before any
        ''' rate is read. Any exception is reported and also returns 0, so a result of 0 does not
        ''' tell an unknown code from a failure.
        ''' </summary>
        Friend Function TinhGiaNC(ByVal MSVT As String, ByVal _VanBanTinhGiaNC As String, Optional ByVal RoundGiaNC As Integer = 0, Optional ByVal isNCLaiMay As Boolean = False) As Double
            Try
                Dim hsluong As Double = RenreDex.Zendaria.NhanCongs.mNhanCongs.GetHSLuong(MSVT, _VanBanTinhGiaNC)
                If hsluong <= 0 Then Return 0
                Dim luongthang As Double = 0
                ' Worked example: coefficient 2.0, PCKhuVuc_TT012015 0.1 and MucLuongDauVao
                ' 1900000 give (2.0 + 0.1) × 1900000 = 3990000 for the month. With 26 working days
                ' that is 153461.54 a day. isNCLaiMay switches the wage level to
                ' MucLuongTinhGiaCM.
                If _VanBanTinhGiaNC = "TT012015" OrElse _VanBanTinhGiaNC = "TT052016" Then
                    If isNCLaiMay Then
                        luongthang = (hsluong + PCKhuVuc_TT012015) * MucLuongTinhGiaCM
                    Else
                        luongthang = (hsluong + PCKhuVuc_TT012015) * MucLuongDauVao
                    End If
                Else
                    ' Worked example for other documents: coefficient 2, LuongTTVung 2000000,
                    ' LuongTTChung 1000000, PCKhuVuc 0.2, LuongPhu 0.1, all other rates 0. That
                    ' gives luongcb = 4000000, pckv = 200000 and lp = 400000, so the month is
                    ' 4600000 and the day is 4600000 / 26 = 176923.08. With
                    ' PCLuuDongTheoLuongTTVung set, luongpc becomes 2000000 and pckv becomes
                    ' 400000.
                    Dim luongpc As Double = LuongTTChung
                    If PCLuuDongTheoLuongTTVung Then luongpc = LuongTTVung
                    Dim luongcb As Double = hsluong * LuongTTVung
                    Dim pckv As Double = luongpc * PCKhuVuc
                    Dim pcld As Double = luongpc * PCLuuDong
                    Dim pctn As Double = luongpc * TrachNhiem
                    Dim pcdh As Double = luongpc * PCDocHai
                    Dim lp As Double = luongcb * LuongPhu
                    Dim ktt As Double = luongcb * KhoanTrucTiep
                    Dim kodsx As Double = luongcb * KhongOnDinhSX
                    Dim pcth As Double = luongcb * PCThuHut
                    luongthang = luongcb + pckv + pcld + pctn + pcdh + lp + ktt + kodsx + pcth
                End If
                ' The division is on Doubles, so a zero SoNgayCongTrenThang yields Infinity or NaN
                ' rather than an exception for the Catch below.
                Return luongthang / SoNgayCongTrenThang
            Catch ex As Exception
                mEEr.Report(ex, "cGiaiDoan.TinhGiaNC", "", Nothing)
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Nhân công trực tiếp
        ''' Item(key) giá trị kiểu Double =(LuongCoSo + PhuCap * (1 - _PhuCap_KxetLuongCoSo)) * HSLuong * Ngay / SNC, trong đó _PhuCap_KxetLuongCoSo là hệ số kinh phí Phụ cấp không xét đến lương cơ sở
        ''' </summary>
        ''' <remarks></remarks>
        Friend Property NC_GiaTrucTieps As Hashtable = New Hashtable
#End Region

#Region "Máy"

        ''' <summary>
        ''' These members implement cBasicHMuc over May_CachTinhGiaMay and the _May_ flags.
        ''' DataClass writes these values and FromStr reads them back, and GridData_BuGiaCM and
        ''' GridData_TinhGiaM test the method before refreshing.
        ''' </summary>
        Public Property CachTinhGiaMay As CachTinhGiaMayEnum Implements cBasicHMuc.CachTinhGiaMay
            Get
                Return May_CachTinhGiaMay
            End Get
            Set(ByVal value As CachTinhGiaMayEnum)
                May_CachTinhGiaMay = value
            End Set
        End Property

        Public Property May_CoBuNguyenGia As Boolean Implements cBasicHMuc.May_CoBuNguyenGia
            Get
                Return _May_CoBuNguyenGia
            End Get
            Set(ByVal value As Boolean)
                _May_CoBuNguyenGia = value
            End Set
        End Property

        Public Property May_CoBuGiaNC As Boolean Implements cBasicHMuc.May_CoBuGiaNC
            Get
                Return _May_CoBuGiaNC
            End Get
            Set(ByVal value As Boolean)
                _May_CoBuGiaNC = value
            End Set
        End Property

        Public Property May_CoBuGiaNL As Boolean Implements cBasicHMuc.May_CoBuGiaNL
            Get
                Return _May_CoBuGiaNL
            End Get
            Set(ByVal value As Boolean)
                _May_CoBuGiaNL = value
            End Set
        End Property

        Public Property THM_CLGiaMayKhac As Hashtable Implements cBasicHMuc.THM_CLGiaMayKhac
            Get
                Return _THM_CLGiaMayKhac
            End Get
            Set(ByVal value As Hashtable)
                _THM_CLGiaMayKhac = value
            End Set
        End Property

        ''' <summary>
        ''' Stored coefficient, read with 1 as the default for an absent key. An unreadable stored
        ''' text converts to 0, not 1.
        ''' </summary>
        Friend Property May_HeSoDieuChinhNCLaiMay As Double
            Get
                Return Converts.ToDbl(_Properties.Item("May_HeSoDieuChinhNCLaiMay", 1, False), 0)
            End Get
            Set(ByVal value As Double)
                _Properties.Item("May_HeSoDieuChinhNCLaiMay", "", True) = value
            End Set
        End Property

        ''' <summary>
        ''' Replaces the table with a new empty one instead of clearing it. A reference kept earlier
        ''' by a caller therefore still holds the old entries.
        ''' </summary>
        Friend Sub May_THNLTL_Clear()
            May_THNLTL = New Hashtable
        End Sub

        ''' <summary>
        ''' Groups the machines that use the same fuel entry. The key is the fuel code, type, base
        ''' price and current price, joined by sp_iDataRow. Each call appends sp_oDataRow plus the
        ''' machine's code, name, unit and quantity to that key's text. Example: two machines using
        ''' the same fuel at the same prices share one key whose value holds two
        ''' sp_oDataRow-prefixed parts; a different current price starts a separate key.
        ''' </summary>
        Friend Function May_THNLTL_Add(ByVal MaMay As String, ByVal TenMay As String, ByVal DVTinhMay As String, ByVal MSNLTL As String, ByVal KLNLTL As Double, ByVal LoaiNLTL As String, ByVal GiaGoc As Double, ByVal GiaHT As Double) As Boolean
            Dim Key As String = MSNLTL & sp_iDataRow & LoaiNLTL & sp_iDataRow & GiaGoc & sp_iDataRow & GiaHT
            Dim previusvalue As String = MaMay & sp_iDataRow & TenMay & sp_iDataRow & DVTinhMay & sp_iDataRow & KLNLTL
            Dim stt As String
            '08.10.2014
            If MaMay.StartsWith("QM") Then
                ' Machine codes starting with "QM" get a "Q" in front of the key, so their entries
                ' stay apart from the same fuel used by other machines. May_THNLTL_FindByMSNLTL
                ' matches keys that start with the plain fuel code, so it does not find these.
                Key = "Q" & Key
            End If
            ' The value is read before it is written back, so repeated calls for one key keep
            ' every earlier machine entry.
            stt = ""
            If May_THNLTL.ContainsKey(Key) Then stt = May_THNLTL(Key)
            stt &= sp_oDataRow & previusvalue
            If May_THNLTL.ContainsKey(Key) Then
                May_THNLTL(Key) = stt
            Else
                May_THNLTL.Add(Key, stt)
            End If
        End Function

        ''' <summary>
        ''' Returns the first key found that starts with the fuel code plus sp_iDataRow, followed by
        ''' sp_iDataTable and that key's accumulated machine text. It returns "" when the table is
        ''' Nothing, empty or has no match. Hashtable order is unspecified, so when one fuel has
        ''' several price keys, which one comes back is not fixed.
        ''' </summary>
        Friend Function May_THNLTL_FindByMSNLTL(ByVal MSNLTL As String) As String
            If May_THNLTL Is Nothing Then Return ""
            If May_THNLTL.Count = 0 Then Return ""
            For Each s As String In May_THNLTL.Keys
                If s.StartsWith(MSNLTL & sp_iDataRow) Then
                    Return s & sp_iDataTable & May_THNLTL(s)
                End If
            Next
            Return ""
        End Function

        ''' <summary>
        ''' Routes a one-letter fuel code to one of the four price properties, ignoring case through
        ''' ToUpper. Any other code reads 0, and a write to it is dropped. The prices themselves are
        ''' stored in _Properties through SpecialGia.
        ''' </summary>
        Friend Property GiaNLHT(ByVal MSVT As String) As Double
            Get
                Select Case MSVT.ToUpper
                    Case "Đ"
                        Return GiaNLHT_Dien
                    Case "X"
                        Return GiaNLHT_Xang
                    Case "D"
                        Return GiaNLHT_Diezel
                    Case "M"
                        Return GiaNLHT_Mazut
                    Case Else
                        Return 0
                End Select
            End Get
            Set(ByVal value As Double)
                Select Case MSVT.ToUpper
                    Case "Đ"
                        GiaNLHT_Dien = value
                    Case "X"
                        GiaNLHT_Xang = value
                    Case "D"
                        GiaNLHT_Diezel = value
                    Case "M"
                        GiaNLHT_Mazut = value
                End Select
            End Set
        End Property

#End Region

#Region "ZendariaData mới"
        ''' <summary>
        ''' Stored under "GiaNLHT_Đ" in _Properties through SpecialGia. GetHMInfos also writes these
        ''' four prices as positional fields, and SetHMInfos writes them back after it has loaded
        ''' the properties.
        ''' </summary>
        Friend Property GiaNLHT_Dien As Double
            Get
                Return Converts.ToDbl(SpecialGia("GiaNLHT_Đ", 0), 0)
            End Get
            Set(ByVal value As Double)
                SpecialGia("GiaNLHT_Đ", 0) = value
            End Set
        End Property

        Friend Property GiaNLHT_Xang As Double
            Get
                Return Converts.ToDbl(SpecialGia("GiaNLHT_X", 0), 0)
            End Get
            Set(ByVal value As Double)
                SpecialGia("GiaNLHT_X", 0) = value
            End Set
        End Property

        Friend Property GiaNLHT_Diezel As Double
            Get
                Return Converts.ToDbl(SpecialGia("GiaNLHT_D", 0), 0)
            End Get
            Set(ByVal value As Double)
                SpecialGia("GiaNLHT_D", 0) = value
            End Set
        End Property

        Friend Property GiaNLHT_Mazut As Double
            Get
                Return Converts.ToDbl(SpecialGia("GiaNLHT_M", 0), 0)
            End Get
            Set(ByVal value As Double)
                SpecialGia("GiaNLHT_M", 0) = value
            End Set
        End Property
#End Region

#Region "ZendariaData mới lưu ý"

        ''' <summary>
        ''' Reads a numeric setting from _Properties. A blank keyword, a Nothing hash or an absent
        ''' key returns DefaultValue unconverted, and unreadable text also falls back to
        ''' DefaultValue. The setter ignores blank keywords, creates the hash when it is Nothing,
        ''' and then updates or adds the key.
        ''' </summary>
        Friend Property SpecialGia(ByVal keyword As String, Optional ByVal DefaultValue As Double = 0) As Double
            Get
                If keyword Is Nothing OrElse keyword.Trim = "" Then Return DefaultValue
                If _Properties Is Nothing Then Return DefaultValue
                If _Properties.ContainsKey(keyword) = False Then Return DefaultValue
                Return Converts.ToDbl(_Properties.Item(keyword, DefaultValue, False), DefaultValue)
            End Get
            Set(ByVal value As Double)
                If keyword Is Nothing OrElse keyword.Trim = "" Then Exit Property
                If _Properties Is Nothing Then
                    _Properties = New StringHash("")
                End If
                If _Properties.ContainsKey(keyword) Then
                    _Properties.Item(keyword, "", True) = value
                Else
                    _Properties.Add(keyword, value)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Xóa các Properties Special theo keyword
        ''' </summary>
        ''' <param name="keyStartsWith"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function SpecialGia_Clear(ByVal keyStartsWith As String) As Integer
            Dim ra As Integer = 0
            Try
                ' An empty prefix removes nothing and returns 0, so this call cannot clear the
                ' whole hash.
                If keyStartsWith = "" Then Return ra
                If _Properties Is Nothing OrElse _Properties.Count = 0 Then Return ra
                ' Filter with CompareMethod.Text keeps keys containing the prefix anywhere,
                ' ignoring case. The StartsWith test then keeps only keys that begin with it
                ' exactly, matching case. Filter returns a new array, so removing from _Properties
                ' inside the loop does not disturb the iteration. Example: the prefix "GiaNLHT_"
                ' removes the four fuel prices and returns 4.
                Dim ks() As String = Filter(_Properties.Keys(), keyStartsWith, True, CompareMethod.Text)
                For Each s As String In ks
                    If s.StartsWith(keyStartsWith) Then
                        _Properties.Remove(s)
                        ra += 1
                    End If
                Next
            Catch ex As Exception
                ' On an exception, the count of keys removed before the failure is still returned.
                mEEr.Report(ex, "", "", Nothing)
            End Try
            Return ra
        End Function
#End Region

    End Class
End Namespace
