' Converts loosely typed values to and from numbers, display strings, colors and fonts, and also
' converts units and Vietnamese text. The To* readers share one pattern: Nothing and DBNull give
' the caller's default, and several of them report failures through mEEr.Report and answer with
' the default or the input. FormatDouble, ToPercentStr, FormatedNumberToDbl and PerCentStr2Dbl all
' rely on the SepChar and DerChar values, so text formatted by one reads back through the others
' only while those values stay the same. ConVertFont picks VniToUni or ABC2Uni by a source code.
' VniToUni, ChuyenSangCoDau and FixFontError apply ordered substring replacements, and ABC2Uni and
' ChuyenSangKhongDau replace one character at a time, so the order of their table entries decides
' the result.
Partial Public Module Converts
    Public Const Pixel2cm As Single = 0.03514598F
    ''' <summary>
    ''' Evaluates to 0.1 / 2.54, about 0.03937.
    ''' </summary>
    Public Const mm2inch As Single = CSng((1 / 10) / 2.54)
    Public Const Point2PixelX As Double = 1.3442622950819672
    Public Const Point2PixelY As Double = 1.4

    Public Function ToStr(ByVal obj As Object, Optional ByVal DefaultValue As String = "") As String
        If obj Is Nothing Then Return DefaultValue
        ' DBNull is checked by reference, which works because DBNull.Value is the only instance of
        ' DBNull.
        If obj Is System.DBNull.Value Then Return DefaultValue
        Try
            Return CStr(obj)
        Catch ex As Exception
            mEEr.Report(ex, "ToStr", "") : Return DefaultValue
        End Try
    End Function

    Public Function ToDbl(ByVal obj As Object, Optional ByVal DefaultValue As Double = 0) As Double
        If obj Is Nothing Then Return DefaultValue
        If obj.Equals(System.DBNull.Value) Then Return DefaultValue
        ' Text that IsNumeric accepts goes straight to CDbl. Only text ending in "%" reaches the
        ' branch below.
        If IsNumeric(obj) Then Return CDbl(obj)
        Dim str As String = obj.ToString
        If str = "" Then Return DefaultValue
        If str.EndsWith("%") Then
            ' A lone "%" gives 0 rather than DefaultValue.
            If str = "%" Then
                Return 0.0#
            Else
                ' For example, "12.5%" becomes "12.5" and returns 0.125. "abc%" returns
                ' DefaultValue.
                str = str.Substring(0, str.Length - 1)
                If IsNumeric(str) Then Return CDbl(str) / 100 Else Return DefaultValue
            End If
        Else
            ' Any other non-numeric text, such as "abc", returns DefaultValue without raising an
            ' error.
            Return DefaultValue
        End If
    End Function
    Public Function FormatedNumberToDbl(FormatedNumber As String, Optional ByVal DefaultValue As Double = 0) As Double
        ' DefaultValue is used only for empty input. Text that is still not a number after
        ' cleaning makes CDbl throw to the caller.
        If FormatedNumber = "" Then Return DefaultValue
        ' The group separator is removed before the decimal mark is turned into ".". For example,
        ' with SepChar "." and DerChar ",", "1.234,5%" becomes "1234.5" and returns 12.345.
        FormatedNumber = FormatedNumber.Replace(SepChar, "")
        FormatedNumber = FormatedNumber.Replace(DerChar, ".")
        If FormatedNumber.EndsWith("%") Then
            FormatedNumber = FormatedNumber.Substring(0, FormatedNumber.Length - 1)
            Return CDbl(FormatedNumber) / 100
        Else
            Return CDbl(FormatedNumber)
        End If
    End Function
    Public Function PerCentStr2Dbl(ByVal PerCentStr As String, Optional ByVal DefaultValue As Double = 0) As Double
        If PerCentStr = "" Then Return DefaultValue
        PerCentStr = PerCentStr.Replace(DerChar, ".")
        Try
            If PerCentStr = "%" Then Return 0.0#
            If PerCentStr.EndsWith("%") Then
                PerCentStr = PerCentStr.Substring(0, PerCentStr.Length - 1)
                ' The default is scaled by 100 so that dividing by 100 afterwards returns it
                ' unchanged. For example, a DefaultValue of 0.3 goes in as 30 and comes back as
                ' 0.3.
                Return ToDbl(PerCentStr, 100 * DefaultValue) / 100
            Else
                Return ToDbl(PerCentStr, DefaultValue)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "PerCentStr2Dbl", "") : Return DefaultValue
        End Try
    End Function
    ''' <summary>
    ''' The default Digits of 255 is above the 15 limit, so no rounding is done. x = 0.125 with
    ''' Digits 2 gives 12.5, which is padded to "12.50" and then returned with DerChar and "%".
    ''' </summary>
    Public Function ToPercentStr(ByVal x As Double, Optional ByVal Digits As Integer = 255, Optional ByVal ShowAllDigits As Boolean = True) As String
        Dim percent As Double = 100 * x
        Dim S As String
        If Digits > 15 Then
            S = CStr(percent)
        Else
            percent = Math.Round(percent, Digits)
            If ShowAllDigits Then
                S = CStr(percent)
                ' The split on "." counts the decimals CStr produced. n is then how many zeros are
                ' still needed to reach Digits, and a "." is added first when there were no
                ' decimals.
                Dim a() As String = Split(S, ".")
                Dim n As Integer = 0
                If a.Length = 2 Then n = a(1).Length
                n = Digits - n
                If n > 0 Then S &= If(a.Length = 1, ".", "") & New String("0"c, n)
            Else
                S = CStr(percent)
            End If
        End If
        ' "." is swapped for DerChar only at the end, because the padding logic above splits on
        ' ".".
        S = S.Replace(".", DerChar)
        Return S & "%"
    End Function
    Public Function ToInt(ByVal obj As Object, Optional ByVal DefaultValue As Integer = 0) As Integer
        If obj Is Nothing Then Return DefaultValue
        If obj.Equals(System.DBNull.Value) Then Return DefaultValue
        ' CInt rounds halves to the even integer, so 2.5 gives 2 and 3.5 gives 4. Non-numeric text
        ' reaches the CInt below, which throws.
        If IsNumeric(obj) Then Return CInt(obj)
        If obj.ToString = "" Then Return DefaultValue
        Return CInt(obj)
    End Function
    Public Function ToBool(ByVal obj As Object, Optional ByVal DefaultValue As Boolean = False) As Boolean
        If obj Is Nothing Then Return DefaultValue
        If obj Is DBNull.Value Then Return DefaultValue
        Dim S As String = obj.ToString
        ' "1" and "0" are handled directly. Any other text goes to CBool, which accepts "True",
        ' "False" and numeric text and throws for anything else.
        Select Case S
            Case "" : Return DefaultValue
            Case "1" : Return True
            Case "0" : Return False
            Case Else : Return CBool(S)
        End Select
    End Function

    Public Function FormatDouble(ByVal value As Double, ByVal Digits As Integer, Optional ByVal ShowZero As Boolean = False, Optional ByVal ShowAllDigits As Boolean = True) As String
        Dim S As String
        Dim smis As String = ""
        ' 255 means full precision: it turns off zero padding and rounds to 15 digits.
        If Digits = 255 Then ShowAllDigits = False : Digits = 15
        ' Zero is returned early, either as "" or, with ShowZero, as "0" plus Digits zeros after
        ' DerChar, for example "0" & DerChar & "00" for Digits 2.
        If value = 0.0# Then
            If ShowZero Then
                S = "0"
                If ShowAllDigits And Digits > 0 Then S &= DerChar & New String("0"c, Digits)
            Else
                S = ""
            End If
            Return S
        End If
        ' The sign is taken off here and put back at the end, so the minus is not counted as a
        ' digit when the separators are placed.
        If value < 0 Then smis = "-" : value = -value

        ' A Digits of -1 skips rounding and padding.
        If Digits = -1 Then
            S = CStr(value)
        Else
            ' Halves round away from zero here, unlike CInt, so 2.345 at 2 digits gives 2.35 when
            ' the stored double is exactly at the half.
            S = CStr(Math.Round(value, Digits, MidpointRounding.AwayFromZero))
            Dim stacheck() As String = Split(S, ".")
            If stacheck.Length = 1 Then ' no decimal
                ' The padding uses "." rather than DerChar because the string is split on "."
                ' again below.
                If ShowAllDigits And Digits > 0 Then S &= "." & New String("0"c, Digits)
            ElseIf stacheck.Length = 2 Then
                If stacheck(1).Length < Digits Then
                    If ShowAllDigits Then S = stacheck(0) & "." & stacheck(1) & New String("0"c, Digits - stacheck(1).Length)
                End If
            End If
        End If
        ' The separators go into the integer part only. Example: 1234567.89 gives "1234567", which
        ' becomes "1234" & SepChar & "567" and then "1" & SepChar & "234" & SepChar & "567". The
        ' decimals are then added after DerChar.
        Dim sta() As String = Split(S, ".")
        S = sta(0)
        If S.Length > 3 Then
            ' The insert offsets 3, 7, 11, 15 and 19 step by four because each earlier insert
            ' added one separator character. This holds while SepChar is one character long, and
            ' it groups integer parts of up to 15 digits.
            S = S.Insert(S.Length - 3, SepChar)
            If S.Length > 7 Then
                S = S.Insert(S.Length - 7, SepChar)
                If S.Length > 11 Then
                    S = S.Insert(S.Length - 11, SepChar)
                    If S.Length > 15 Then
                        S = S.Insert(S.Length - 15, SepChar)
                        If S.Length > 19 Then S = S.Insert(S.Length - 19, SepChar)
                    End If
                End If
            End If
        End If
        If sta.Length = 2 Then S &= DerChar & sta(1)
        Return smis & S
    End Function
    ''' <summary>
    ''' The sign is dropped, so -2.5 and 2.5 format the same.
    ''' </summary>
    Public Function FormatGiaVatTu(ByVal value As Double, Optional ByVal ShowZero As Boolean = False) As String
        If value = 0.0# Then
            If ShowZero Then Return "0" Else Return ""
        Else
            value = Math.Abs(value)
            Dim str As String
            ' Values under 10 keep up to two decimals with trailing zeros cut: 3 gives "3", 2.5
            ' gives "2" & DerChar & "5", and 2.57 is left as is.
            If value < 10 Then
                str = FormatDouble(value, 2, False, True)
                If str.EndsWith(DerChar & "00") Then
                    str = str.Substring(0, str.Length - 3)
                ElseIf str.EndsWith("0") Then
                    str = str.Substring(0, str.Length - 1)
                End If
            ElseIf value < 1000 Then
                str = FormatDouble(value, 1, False, True)
                If str.EndsWith(DerChar & "0") Then
                    str = str.Substring(0, str.Length - 2)
                End If
            Else
                str = FormatDouble(value, 0, False, True)
            End If
            Return str
        End If
    End Function
    Public Function ConVertFont(ByVal sNoiDung As String, ByVal FontNguon As Byte) As String
        Try
            Dim fn As String = ""
            ' FontNguon 2 passes the text through, 1 uses the VNI table and 0 uses the ABC table.
            ' Any other code leaves fn empty, so "" is returned.
            If FontNguon = 2 Then fn = sNoiDung Else If FontNguon = 1 Then fn = VniToUni(sNoiDung) Else If FontNguon = 0 Then fn = ABC2Uni(sNoiDung)
            ' Only one leading "=" is removed. Any error returns the original text.
            If fn.StartsWith("=") Then fn = fn.Substring(1)
            Return fn
        Catch ex As Exception
            Return sNoiDung
        End Try
    End Function
    Public Function VniToUni(ByVal VNIStr As String) As String
        Try
            If VNIStr = "" Then Return ""
            Dim VNIStr1 As String = "aù,aø,aû,aõ,aï,aâ,aê,aá,aà,aå,aã,aä,aé,aè,aú,aü,aë,AÙ,AØ,AÛ,AÕ,AÏ,AÂ,AÊ,AÁ,AÀ,AÅ,AÃ,AÄ,AÉ,AÈ,AÚ,AÜ,AË,eù,eø,eû,eõ,eï,eâ,eá,eà,eå,eã,eä,EÙ,EØ,EÛ,EÕ,EÏ,EÂ,EÁ,EÀ,EÅ,EÃ,EÄ,í,ì,æ,ó,ò,Í,Ì,Æ,Ó,Ò,où,oø,oû,oõ,oï,oá,oà,oå,oã,oä,ôù,ôø,ôû,ôõ,ôï,OÙ,OØ,OÛ,OÕ,OÏ,OÁ,OÀ,OÅ,OÃ,OÄ,ÔÙ,ÔØ,ÔÛ,ÔÕ,ÔÏ,uù,uø,uû,uõ,uï,öù,öø,öû,öõ,öï,UÙ,UØ,UÛ,UÕ,UÏ,ÖÙ,ÖØ,ÖÛ,ÖÕ,ÖÏ,yù,yø,yû,yõ,î,YÙ,YØ,YÛ,YÕ,Î,ñ,Ñ,ö,Ö,ô,Ô,oâ,OÂ"
            Dim UnicodeStr As String = "á,à,ả,ã,ạ,â,ă,ấ,ầ,ẩ,ẫ,ậ,ắ,ằ,ẳ,ẵ,ặ,Á,À,Ả,Ã,Ạ,Â,Ă,Ấ,Ầ,Ẩ,Ẫ,Ậ,Ắ,Ằ,Ẳ,Ẵ,Ặ,é,è,ẻ,ẽ,ẹ,ê,ế,ề,ể,ễ,ệ,É,È,Ẻ,Ẽ,Ẹ,Ê,Ế,Ề,Ể,Ễ,Ệ,í,ì,ỉ,ĩ,ị,Í,Ì,Ỉ,Ĩ,Ị,ó,ò,ỏ,õ,ọ,ố,ồ,ổ,ỗ,ộ,ớ,ờ,ở,ỡ,ợ,Ó,Ò,Ỏ,Õ,Ọ,Ố,Ồ,Ổ,Ỗ,Ộ,Ớ,Ờ,Ở,Ỡ,Ợ,ú,ù,ủ,ũ,ụ,ứ,ừ,ử,ữ,ự,Ú,Ù,Ủ,Ũ,Ụ,Ứ,Ừ,Ử,Ữ,Ự,ý,ỳ,ỷ,ỹ,ỵ,Ý,Ỳ,Ỷ,Ỹ,Ỵ,đ,Đ,ư,Ư,ơ,Ơ,ô,Ô"
            ' The two lists are matched by position, so entry i of the first is replaced by entry
            ' i of the second. If the second list is shorter, indexing throws, and the handler
            ' returns the input unchanged.
            Dim VNIChars() As String = Split(VNIStr1, ",")
            Dim UnicodeStr1() As String = Split(UnicodeStr, ",")
            Dim S As String = VNIStr
            ' Replacements run in list order over the whole string. A longer entry must come
            ' before any shorter entry it contains, or the shorter one would consume its
            ' characters first.
            For i As Integer = 0 To VNIChars.Length - 1
                S = S.Replace(VNIChars(i), UnicodeStr1(i))
            Next
            Return S
        Catch ex As Exception
            mEEr.Report(ex, "VniToUni", "")
            Return VNIStr
        End Try
    End Function
    Public Function ABC2Uni(ByVal ABCStr As String) As String
        Try
            If ABCStr = "" Then Return ""
            Dim ABC As String = "¸µ¶·¹¨¾»¼½Æ©ÊÇÈÉËÐÌÎÏÑªÕÒÓÔÖÝ×ØÜÞãßáâä«èåæçé¬íêëìîóïñòô" & ChrW(173) & "øõö÷ùýúûüþ®¸µ¶·¹¡¾»¼½Æ¢ÊÇÈÉËÐÌÎÏÑ£ÕÒÓÔÖÝ×ØÜÞãßáâä¤èåæçé¥íêëìîóïñòô¦øõö÷ùýúûüþ§"

            Dim Unicode() As String = Split("á,à,ả,ã,ạ,ă,ắ,ằ,ẳ,ẵ,ặ,â,ấ,ầ,ẩ,ẫ,ậ,é,è,ẻ,ẽ,ẹ,ê,ế,ề,ể,ễ,ệ,í,ì,ỉ,ĩ,ị,ó,ò,ỏ,õ,ọ,ô,ố,ồ,ổ,ỗ,ộ,ơ,ớ,ờ,ở,ỡ,ợ,ú,ù,ủ,ũ,ụ,ư,ứ,ừ,ử,ữ,ự,ý,ỳ,ỷ,ỹ,ỵ,đ,á,à,ả,ã,ạ,Ă,ắ,ằ,ẳ,ẵ,ặ,Â,ấ,ầ,ẩ,ẫ,ậ,é,è,ẻ,ẽ,ẹ,Ê,ế,ề,ể,ễ,ệ,í,ì,ỉ,ĩ,ị,ó,ò,ỏ,õ,ọ,Ô,ố,ồ,ổ,ỗ,ộ,Ơ,ớ,ờ,ở,ỡ,ợ,ú,ù,ủ,ũ,ụ,Ư,ứ,ừ,ử,ữ,ự,ý,ỳ,ỷ,ỹ,ỵ,Đ", ",")
            Dim Str As String = ""
            Dim i As Integer
            ' Each input character is looked up by its position in ABC and replaced with the
            ' Unicode entry at the same index. Characters not in ABC are copied unchanged. IndexOf
            ' returns the first match, so a character listed twice always uses its first position.
            For n As Integer = 0 To ABCStr.Length - 1
                i = ABC.IndexOf(ABCStr.Chars(n))
                If i >= 0 Then Str &= Unicode(i) Else Str &= ABCStr.Chars(n)
            Next
            Return Str
        Catch ex As Exception
            mEEr.Report(ex, "ABC2Uni", "")
            Return ABCStr
        End Try
    End Function
    Function ChuyenSangKhongDau(ByVal mystr As String) As String
        Try
            ' s(j) lists a base letter and its marked forms, and z(j) is the plain letter that
            ' replaces any of them.
            Dim s(0 To 13) As String
            s(0) = "aàáảãạăằắẳẵặâầấẩẫậ"
            Dim z(0 To 13) As String
            z(0) = "a"
            s(1) = "AÀÁẢÃẠĂẰẮẲẴẶÂẦẤẨẪẬ"
            z(1) = "A"
            s(2) = "đ"

            z(2) = "d"
            s(3) = "Đ"

            z(3) = "D"
            s(4) = "eèéẻẽẹêềếểễệ"

            z(4) = "e"
            s(5) = "EÈÉẺẼẸÊỀẾỂỄỆ"

            z(5) = "E"
            s(6) = "iìíỉĩị"

            z(6) = "i"
            s(7) = "IÌÍỈĨỊ"

            z(7) = "I"
            s(8) = "oòóỏõọôồốổỗộơờớởỡợ"

            z(8) = "o"
            s(9) = "ÒÒÓỎÕỌÔỒỐỔỖỘƠỜỚỞỠỢ"

            z(9) = "O"
            s(10) = "uùúủũụưừứửữự"

            z(10) = "u"
            s(11) = "UÙÚỦŨỤƯỪỨỬỮỰ"

            z(11) = "U"
            s(12) = "yỳýỷỹỵ"

            z(12) = "y"
            s(13) = "YỲÝỶỸỴ"

            z(13) = "Y"
            Dim tmp As String = mystr
            Dim outt As String = ""

            Dim i As Integer
            Dim t As String
            Dim j As Integer
            ' Each character is looked up in the groups in order and replaced by the base letter
            ' of the first group that contains it. For example, "Đường" becomes "Duong", and
            ' characters in no group, such as digits, pass through unchanged.
            For i = 0 To tmp.Length - 1

                t = tmp.Substring(i, 1)

                For j = 0 To s.Length - 1

                    If s(j).IndexOf(t) >= 0 Then

                        t = z(j)
                        Exit For
                    End If
                Next
                outt &= t
            Next
            Return outt
        Catch ex As Exception
            mEEr.Report(ex, "ChuyenSangKhongDau", "")
            Return mystr
        End Try
    End Function
    Function ChuyenSangCoDau(ByVal Str As String) As String
        If Str = "" Then Return ""
        If Str.Trim = "" Then Return Str
        ' Replace is case-sensitive and matches anywhere inside words. Each pair therefore also
        ' acts on text produced by earlier pairs, and the two-word phrases run before the single
        ' words that would otherwise change their parts.
        Str = Str.Replace("be tong", "bê tông")
        Str = Str.Replace("cong tac", "công tác")
        Str = Str.Replace("do be tong", "đổ bê tông")
        Str = Str.Replace("goc cay", "gốc cây")
        Str = Str.Replace("lap dat", "lắp đặt")
        Str = Str.Replace("mat duong", "mặt đường")
        Str = Str.Replace("pha do", "phá dỡ")
        Str = Str.Replace("thu cong", "thủ công")
        Str = Str.Replace("van chuyen", "vận chuyển")
        Str = Str.Replace("xi mang", "xi măng")

        Str = Str.Replace("be", "bê")
        Str = Str.Replace("cao", "cào")
        Str = Str.Replace("cay", "cây")
        Str = Str.Replace("chuyen", "chuyển")
        Str = Str.Replace("coc", "cọc")
        Str = Str.Replace("cong", "công")
        Str = Str.Replace("dat", "đất")
        Str = Str.Replace("dao", "đào")
        Str = Str.Replace("do", "đổ")
        Str = Str.Replace("dung", "dựng")
        Str = Str.Replace("duong", "đường")
        Str = Str.Replace("ket", "kết")
        Str = Str.Replace("lam", "làm")
        Str = Str.Replace("loai", "loại")
        Str = Str.Replace("mat", "mặt")
        Str = Str.Replace("may", "máy")
        Str = Str.Replace("mong", "móng")
        Str = Str.Replace("phat", "phát")
        Str = Str.Replace("pha", "phá")
        Str = Str.Replace("rung", "rừng")
        Str = Str.Replace("tac", "tác")
        Str = Str.Replace("thep", "thép")
        Str = Str.Replace("tong", "tông")
        Str = Str.Replace("tuong", "tường")
        Str = Str.Replace("van", "vận")
        Str = Str.Replace("xay", "xây")
        Str = Str.Replace("ap", "áp")
        Str = Str.Replace("ong", "ống")

        Return Str
    End Function

    Public Function InvertColor(ByVal iColor As Color) As Color
        Dim a As Byte = iColor.A
        ' Alpha is kept and each channel is mirrored: (R 200, G 10, B 0) becomes (55, 245, 255).
        Dim r As Byte = 255 - iColor.R
        Dim g As Byte = 255 - iColor.G
        Dim b As Byte = 255 - iColor.B
        Return Color.FromArgb(a, r, g, b)
    End Function
    Public Function Font2Str(ByVal FO As Font) As String
        Try
            If FO Is Nothing Then Return ""
            ' Concatenating the FontStyle enum writes its numeric value, which Str2Font reads back
            ' with CInt.
            Return FO.Name & ";" & FO.Size & ";" & FO.Style
        Catch ex As Exception
            mEEr.Report(ex, "Font2Str", "") : Return ""
        End Try
    End Function
    Public Function Str2Font(ByVal FontStr As String) As Font
        ' The default font is returned for empty, malformed or failing input. It is disposed only
        ' once a replacement font has been built.
        Dim mfo As New Font("Times New Roman", 11, FontStyle.Regular, GraphicsUnit.Point)
        Try
            If FontStr = "" Then Return mfo
            Dim a() As String = Split(FontStr, ";")
            ' Exactly three parts are needed, so a font name containing ";" yields the default
            ' font.
            If a.Length <> 3 Then Return mfo
            Dim nfo As New Font(a(0), CSng(a(1)), CType(CInt(a(2)), FontStyle), GraphicsUnit.Point)
            mfo.Dispose()
            mfo = nfo
            Return mfo
        Catch ex As Exception
            mEEr.Report(ex, "Font2Str", "")
            Return mfo
        End Try
    End Function
    Public Function Color2Hex(ByVal Col As Color) As String
        ' Builds AARRGGBB, padding each byte to two hex digits by checking the total length after
        ' each prepend. A=255, R=0, G=128, B=5 gives "05", then "8005", then "008005", then
        ' "FF008005".
        Dim Str As String = Hex(Col.B)
        If Str.Length = 1 Then Str = "0" & Str
        Str = Hex(Col.G) & Str
        If Str.Length = 3 Then Str = "0" & Str
        Str = Hex(Col.R) & Str
        If Str.Length = 5 Then Str = "0" & Str
        Str = Hex(Col.A) & Str
        If Str.Length = 7 Then Str = "0" & Str
        Return Str
    End Function
    Public Function Hex2Color(ByVal HexCol As String) As Color
        Dim mColor As Color = Color.Black
        Try
            If HexCol = "" Then Return mColor
            If HexCol = "FF000000" Then Return Color.Black
            If HexCol = "FFFFFFFF" Then Return Color.White
            Dim Alpha As Integer = 255
            Dim R As Integer
            Dim G As Integer
            Dim B As Integer
            ' Six digits are read as opaque RRGGBB and eight as AARRGGBB, matching Color2Hex. Any
            ' other length stays black. An invalid hex digit makes CInt throw before mColor
            ' changes, so the result is black.
            If HexCol.Length = 6 Then
                R = CInt("&H" & HexCol.Substring(0, 2))
                G = CInt("&H" & HexCol.Substring(2, 2))
                B = CInt("&H" & HexCol.Substring(4, 2))
                mColor = Color.FromArgb(Alpha, R, G, B)
            ElseIf HexCol.Length = 8 Then
                Alpha = CInt("&H" & HexCol.Substring(0, 2))
                R = CInt("&H" & HexCol.Substring(2, 2))
                G = CInt("&H" & HexCol.Substring(4, 2))
                B = CInt("&H" & HexCol.Substring(6, 2))
                mColor = Color.FromArgb(Alpha, R, G, B)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "Hex2Color", "")
        End Try
        Return mColor
    End Function
    Public Function ArrayInt2Str(ByVal arr() As Integer, Optional ByVal splitChar As String = ",") As String
        If arr Is Nothing Then Return ""
        If arr.Length = 0 Then Return ""
        Dim S As String = ToStr(arr(0))
        If arr.Length > 1 Then
            For i As Integer = 1 To arr.Length - 1
                S &= splitChar & ToStr(arr(i))
            Next
        End If
        Return S
    End Function
    Public Function Str2StringArray(ByVal arrStr As String, Optional ByVal splitChar As String = ",") As String()
        ' Empty input returns Nothing, not an empty array, so callers must check for Nothing.
        If arrStr = "" Then Return Nothing
        Return Split(arrStr, splitChar)
    End Function
    Public Function Str2DoubleArray(ByVal arrStr As String, Optional ByVal splitChar As String = ",") As Double()
        If arrStr = "" Then Return Nothing
        Dim S() As String = Split(arrStr, splitChar)
        Dim a(0 To S.Length - 1) As Double
        For i As Integer = 0 To S.Length - 1
            ' Parts that are not numbers become 0 through ToDbl, and a "%" suffix divides by 100,
            ' so "50%" gives 0.5.
            a(i) = ToDbl(S(i), 0.0#)
        Next
        Return a
    End Function
    Public Function Str2IntArray(ByVal arrStr As String, Optional ByVal splitChar As String = ",") As Integer()
        If arrStr = "" Then Return Nothing
        Dim S() As String = Split(arrStr, splitChar)
        Dim a(0 To S.Length - 1) As Integer
        For i As Integer = 0 To S.Length - 1
            ' Int rounds down toward negative infinity, so "2.7" gives 2 and "-2.7" gives -3.
            ' Non-numeric text throws, and nothing here catches it.
            a(i) = CInt(Int(CObj(S(i))))
        Next
        Return a
    End Function
    ''' <summary>
    ''' Returns the factor that turns a quantity in the source unit into the target unit. For
    ''' example, 1 kg times the "kg:tấn" factor of 0.001 gives 0.001 tấn.
    ''' </summary>
    Public Function HeSoQuyDoiDonVi(ByVal DonViNguon As String, ByVal DonViDich As String, Optional ByVal DefaultValue As Double = 1.0#, Optional ByVal TenVatTu As String = "") As Double
        If DonViNguon = "" Then Return DefaultValue
        If DonViDich = "" Then Return DefaultValue
        ' The equality check runs before normalization, so "Kg" against "kg" becomes the key
        ' "kg:kg", which matches no case and returns DefaultValue.
        If DonViNguon = DonViDich Then Return 1.0#
        Dim Key As String = DonViNguon & ":" & DonViDich
        ' Lowercasing and removing spaces make " Kg : Tấn " match the "kg:tấn" case.
        Key = Key.ToLower
        Key = Key.Replace(" ", "")
        Select Case Key
            Case "m:km", "mm:m", "kg:tấn", "g:kg", "ml:lít", "cái:1000cái", "viên:1000viên", "chiếc:1000chiếc", "lít:1000lít"
                Return 0.001
            Case "m:100m", "m2:100m2", "m3:100m3", "km:100km", "kg:100kg", "viên:100viên", "lít:100lít", "cái:100cái", "chiếc:100chiếc"
                Return 0.01
            Case "m:10m", "m2:10m2", "m3:10m3", "km:10km", "kg:10kg", "viên:10viên", "lít:10lít", "cái:10cái", "chiếc:10chiếc"
                Return 0.1
            Case "km:m", "m:mm", "tấn:kg", "kg:g", "lít:ml", "1000cái:cái", "1000viên:viên", "1000chiếc:chiếc", "1000lít:lít"
                Return 1000
            Case "km:10m", "tấn:10kg", "kg:10g", "lít:10ml", "1000cái:10cái", "100viên:viên", "1000chiếc:10chiếc", "1000lít:10lít"
                Return 100
            Case "km:100m", "tấn:100kg", "kg:100g", "lít:100ml", "1000cái:100cái", "10viên:viên", "1000chiếc:100chiếc", "1000lít:100lít"
                Return 10
            Case Else
                ' The litre and m3 conversion applies only when TenVatTu ends with "Nước", matched
                ' with its case. Every other unmatched key returns DefaultValue.
                If TenVatTu.EndsWith("Nước") Then
                    If Key = "lít:m3" Then Return 0.001 Else If Key = "m3:lít" Then Return 1000
                End If
                Return DefaultValue
        End Select
    End Function
    Public Function FixFontError(Str As String) As String
        If Str = "" Then Return ""
        ' The pairs are applied in order as case-sensitive substring replacements. Longer phrases
        ' such as "ờ tụng đỳc sẵn" run before the fragments they contain, such as "ờ tụng" and
        ' "ỳc".
        Str = Str.Replace("yờu", "yêu")
        Str = Str.Replace("ờ tụng đỳc sẵn", "ê tông đúc sẵn")
        Str = Str.Replace("ờtụng", "êtông")
        Str = Str.Replace("ờ tụng", "ê tông")
        Str = Str.Replace("thộp", "thép")
        Str = Str.Replace("Thộp", "Thép")
        Str = Str.Replace("đường kớnh", "đường kính")
        Str = Str.Replace("chụn sẵn", "chôn sẵn")
        Str = Str.Replace("hỏo dỡ", "háo dỡ")
        Str = Str.Replace("ỏn khuụn", "án khuôn")
        Str = Str.Replace("kớch", "kích")
        Str = Str.Replace("uụn", "uôn")
        Str = Str.Replace("ụ tụ", "ô tô")
        Str = Str.Replace("ụtụ", "ôtô")
        Str = Str.Replace("cụng trỡnh", "công trình")
        Str = Str.Replace("múng", "móng")
        Str = Str.Replace("thủ cụng", "thủ công")
        Str = Str.Replace("sõu", "sâu")
        Str = Str.Replace("ớnh", "ính")
        Str = Str.Replace("ớch", "ích")
        Str = Str.Replace("mỏy", "máy")
        Str = Str.Replace("ụng tỏc", "ông tác")
        ' This pair matches only when a space follows, so "õy" at the very end of the text is left
        ' unchanged.
        Str = Str.Replace("õy ", "ây ")
        Str = Str.Replace("ỏt", "át")
        Str = Str.Replace("mỏ cửa", "má cửa")
        Str = Str.Replace("Lỏng", "Láng")
        Str = Str.Replace("lỏng mỏi", "láng mái")
        Str = Str.Replace("lỏng nền", "láng nền")
        Str = Str.Replace("lỏng granit", "láng granit")
        Str = Str.Replace("chống núng", "chống nóng")
        Str = Str.Replace("lút", "lót")
        Str = Str.Replace("cú đỏnh", "có đánh")
        Str = Str.Replace("quột", "quét")
        Str = Str.Replace("Quột", "Quét")
        Str = Str.Replace("granitụ", "granitô")
        Str = Str.Replace("tụn", "tôn")
        Str = Str.Replace("oỏ", "oá")
        Str = Str.Replace("ỏc", "ác")
        Str = Str.Replace("sờ nụ", "sê nô")
        Str = Str.Replace("pa nụ", "pa nô")
        Str = Str.Replace("sỏng", "sáng")
        Str = Str.Replace("khụng cú", "không có")
        Str = Str.Replace("cỏi", "cái")
        Str = Str.Replace("hõn", "hân")
        ' These short fragments run after the longer phrases that contain them, so those phrases
        ' are already fixed before the fragments are replaced anywhere else in the text.
        Str = Str.Replace("ỳc", "úc")
        Str = Str.Replace("ỳp", "úp")
        Str = Str.Replace("ỳi", "úi")
        Str = Str.Replace("ỳn", "ún")
        Str = Str.Replace("ỳm", "úm")
        Str = Str.Replace("ỳt", "út")
        Str = Str.Replace("ỳy", "úy")
        Str = Str.Replace("nõng", "nâng")
        Str = Str.Replace("ỏnh", "ánh")
        Str = Str.Replace("gõm", "gâm")
        Str = Str.Replace("mỏi", "mái")
        Str = Str.Replace("Mỏi", "Mái")
        Str = Str.Replace("anh tụ", "anh tô")
        Str = Str.Replace("ụ văng", "ô văng")
        Str = Str.Replace("iờn", "iên")
        Return Str
    End Function
End Module
