' Converts loosely typed cell values to strings and numbers with fallback defaults, maps between
' zero-based column indexes and column letters, turns text in two legacy Vietnamese encodings into
' Unicode, and formats doubles with "." between thousands and "," before decimals. ToStr, VniToUni
' and ABC2Uni catch their own errors, report them through EEr.mEEr.Report and fall back to the
' default or the input text. ABCHex and ABCHexU are inverses, and FormatDouble passes all its work
' to _FormatDouble.
Option Compare Binary
Option Strict Off
Option Explicit On


Module mConverts

    'ToStr, ToDbl, ToInt: Các hàm chuyển đổi đối tượng sang số hoặc dữ liệu tự nhiên một cách an toàn
    Function ToStr(ByVal obj As Object, Optional ByVal DefaultValue As String = "") As String
        ' Nothing and DBNull both give DefaultValue.
        If obj Is Nothing Then Return DefaultValue
        If obj Is System.DBNull.Value Then Return DefaultValue
        Try
            Return obj.ToString
        Catch ex As Exception
            Call EEr.mEEr.Report(ex, "ToStr")
            Return DefaultValue
        End Try
    End Function

    Function ToDbl(ByVal obj As Object, Optional ByVal DefaultValue As Double = 0) As Double
        If obj Is Nothing Then Return DefaultValue
        If obj.Equals(System.DBNull.Value) Then Return DefaultValue
        ' Values passing IsNumeric convert directly; only text ending in "%" gets a second try,
        ' and any other text gives DefaultValue.
        If IsNumeric(obj) Then Return CType(obj, Double)

        Dim s As String = obj.ToString
        If s = "" Then Return DefaultValue
        If s.EndsWith("%") Then
            ' A lone "%" gives 0 rather than DefaultValue; otherwise the number before the sign is
            ' divided by 100, so "50%" returns 0.5.
            If s = "%" Then Return 0
            s = s.Substring(0, s.Length - 1)
            If IsNumeric(s) Then
                Return CType(s, Double) / 100
            Else
                Return DefaultValue
            End If
        End If
        Return DefaultValue
    End Function

    Function ToInt(ByVal obj As Object, Optional ByVal DefaultValue As Integer = 0) As Integer
        If obj Is Nothing Then Return DefaultValue
        If obj.Equals(System.DBNull.Value) Then Return DefaultValue
        ' Numeric input converts implicitly to Integer under Option Strict Off; every non-numeric
        ' value, empty or not, gives DefaultValue.
        If IsNumeric(obj) Then Return obj
        If obj.ToString = "" Then Return DefaultValue
        Return DefaultValue
    End Function

    'Chuyển đổi sheet index sang excel column index
    Friend Function ABCHex(ByVal ID As Integer) As String
        If ID < 0 Then Return ""
        Dim iID As Integer = ID
        Dim s As String = ""
        ' Builds letters right to left in bijective base 26, lowering the quotient by one after
        ' each letter: 26 gives "A" (26 Mod 26 = 0), then 26 \ 26 - 1 = 0 gives another "A", then
        ' -1 ends the loop, so "AA"; 27 gives "AB".
        Do
            s = Chr(iID Mod 26 + Asc("A")) & s
            iID = iID \ 26 - 1
        Loop Until iID < 0
        Return s
    End Function
    'Chuyển đổi excel column index sang sheet index
    Friend Function ABCHexU(ByVal AHex As String) As Integer
        If AHex = "" Then Return -1
        Dim s1 As String = AHex.ToUpper
        Dim i As Integer = 0
        Dim sChar As String
        Dim iLen As Integer = s1.Length
        ' The last letter counts from 0 and each earlier letter counts from 1 times a power of 26,
        ' reversing ABCHex: "AA" gives 0 + 1 * 26 = 26.
        sChar = s1(iLen - 1).ToString
        i += Asc(sChar) - Asc("A")
        If iLen > 1 Then
            For idx As Integer = iLen - 2 To 0 Step -1
                sChar = s1(idx).ToString
                i += (Asc(sChar) - Asc("A") + 1) * 26 ^ (iLen - 1 - idx)
            Next
        End If
        Return i
    End Function

    'Chuyển VNI sang Unicode
    Friend Function VniToUni(ByVal VNIStr As String) As String
        If VNIStr = "" Then Return ""
        Try
            'Chuẩn bị chuỗi thay thế
            Dim sChuoi As String = "aù,aø,aû,aõ,aï,aâ,aê,aá,aà,aå,aã,aä,aé,aè,aú,aü,aë," & _
                                    "AÙ,AØ,AÛ,AÕ,AÏ,AÂ,AÊ,AÁ,AÀ,AÅ,AÃ,AÄ,AÉ,AÈ,AÚ,AÜ,AË," & _
                                    "eù,eø,eû,eõ,eï,eâ,eá,eà,eå,eã,eä,EÙ,EØ,EÛ,EÕ,EÏ,EÂ,EÁ,EÀ,EÅ,EÃ,EÄ," & _
                                    "í,ì,æ,ó,ò,Í,Ì,Æ,Ó,Ò," & _
                                    "où,oø,oû,oõ,oï,oá,oà,oå,oã,oä,ôù,ôø,ôû,ôõ,ôï,OÙ,OØ,OÛ,OÕ,OÏ,OÁ,OÀ,OÅ,OÃ,OÄ,ÔÙ,ÔØ,ÔÛ,ÔÕ,ÔÏ," & _
                                    "uù,uø,uû,uõ,uï,öù,öø,öû,öõ,öï,UÙ,UØ,UÛ,UÕ,UÏ,ÖÙ,ÖØ,ÖÛ,ÖÕ,ÖÏ," & _
                                    "yù,yø,yû,yõ,î,YÙ,YØ,YÛ,YÕ,Î,ñ,Ñ,ö,Ö,ô,Ô,oâ,OÂ"
            Dim sUni As String = "á,à,ả,ã,ạ,â,ă,ấ,ầ,ẩ,ẫ,ậ,ắ,ằ,ẳ,ẵ,ặ,Á,À,Ả,Ã,Ạ,Â,Ă,Ấ,Ầ,Ẩ,Ẫ,Ậ,Ắ,Ằ,Ẳ,Ẵ,Ặ,é,è,ẻ,ẽ,ẹ,ê,ế,ề,ể,ễ,ệ,É,È,Ẻ,Ẽ,Ẹ,Ê,Ế,Ề,Ể,Ễ,Ệ,í,ì,ỉ,ĩ,ị,Í,Ì,Ỉ,Ĩ,Ị,ó,ò,ỏ,õ,ọ,ố,ồ,ổ,ỗ,ộ,ớ,ờ,ở,ỡ,ợ,Ó,Ò,Ỏ,Õ,Ọ,Ố,Ồ,Ổ,Ỗ,Ộ,Ớ,Ờ,Ở,Ỡ,Ợ,ú,ù,ủ,ũ,ụ,ứ,ừ,ử,ữ,ự,Ú,Ù,Ủ,Ũ,Ụ,Ứ,Ừ,Ử,Ữ,Ự,ý,ỳ,ỷ,ỹ,ỵ,Ý,Ỳ,Ỷ,Ỹ,Ỵ,đ,Đ,ư,Ư,ơ,Ơ,ô,Ô"

            'Thay thế tất cả chuỗi VNI thành Unicode
            Dim aChuoi(), aUni() As String
            ' The two lists pair up by position; if their lengths differed, the indexing would
            ' throw and the catch would return the input unchanged.
            aChuoi = Split(sChuoi, ",")
            aUni = Split(sUni, ",")
            VniToUni = VNIStr
            ' Each replacement runs over the whole string in list order, so later entries see
            ' earlier output: "ôù" is replaced before a lone "ô", and "ô" becomes "ơ" before "oâ"
            ' produces an "ô" that nothing later touches.
            For i As Integer = 0 To aChuoi.Length - 1
                VniToUni = VniToUni.Replace(aChuoi(i), aUni(i))
            Next
        Catch ex As Exception
            Call EEr.mEEr.Report(ex, "VniToUni")
            VniToUni = VNIStr
        End Try
    End Function
    Friend Function ABC2Uni(ByVal ABCStr As String) As String
        If ABCStr = "" Then Return ""
        Try
            Dim sAnUi As String = "¸µ¶·¹¨¾»¼½Æ©ÊÇÈÉËÐÌÎÏÑªÕÒÓÔÖÝ×ØÜÞãßáâä«èåæçé¬íêëìîóïñòô" & ChrW(&HAD) & "øõö÷ùýúûüþ®" & _
                                    "¸µ¶·¹¡¾»¼½Æ¢ÊÇÈÉËÐÌÎÏÑ£ÕÒÓÔÖÝ×ØÜÞãßáâä¤èåæçé¥íêëìîóïñòô¦øõö÷ùýúûüþ§"
            Dim sChar() As String = Split("á,à,ả,ã,ạ,ă,ắ,ằ,ẳ,ẵ,ặ,â,ấ,ầ,ẩ,ẫ,ậ,é,è,ẻ,ẽ,ẹ,ê,ế,ề,ể,ễ,ệ," & _
                "í,ì,ỉ,ĩ,ị,ó,ò,ỏ,õ,ọ,ô,ố,ồ,ổ,ỗ,ộ,ơ,ớ,ờ,ở,ỡ,ợ,ú,ù,ủ,ũ,ụ,ư,ứ,ừ,ử,ữ,ự,ý,ỳ,ỷ,ỹ,ỵ,đ," & _
                "á,à,ả,ã,ạ,Ă,ắ,ằ,ẳ,ẵ,ặ,Â,ấ,ầ,ẩ,ẫ,ậ,é,è,ẻ,ẽ,ẹ,Ê,ế,ề,ể,ễ,ệ," & _
                "í,ì,ỉ,ĩ,ị,ó,ò,ỏ,õ,ọ,Ô,ố,ồ,ổ,ỗ,ộ,Ơ,ớ,ờ,ở,ỡ,ợ,ú,ù,ủ,ũ,ụ,Ư,ứ,ừ,ử,ữ,ự,ý,ỳ,ỷ,ỹ,ỵ,Đ", ",")

            Dim sRe As String = "" : Dim idx As Integer
            For i As Integer = 0 To ABCStr.Length - 1
                ' Each character of sAnUi maps to the sChar entry at the same index; IndexOf
                ' returns the first match, so a character listed twice takes its first mapping,
                ' and unlisted characters are copied as they are.
                idx = sAnUi.IndexOf(ABCStr(i))
                If idx >= 0 Then
                    sRe &= sChar(idx)
                Else : sRe &= ABCStr(i)
                End If
            Next
            ABC2Uni = sRe
        Catch ex As Exception
            Call EEr.mEEr.Report(ex, "ABC2Uni")
            ABC2Uni = ABCStr
        End Try
    End Function


#Region "Format number/double"
    ''' <summary>
    ''' Format number/double: Digits means Decimal Places when Converting to string
    ''' </summary>
    ''' <param name="Digits">: number of Decimal Places. Digits==-1, Means: No Rounding</param>
    ''' <param name="ShowZero">: if true, show zero '0'; if false, no show zero ''</param>
    ''' <param name="ShowAllDigits">: if true, pad right zeros up to Digits</param>
    ''' <returns>'value' in string format</returns>
    Friend Function FormatDouble(ByVal value As Double, ByVal Digits As Integer, _
                                 Optional ByVal ShowZero As Boolean = False, _
                                 Optional ByVal ShowAllDigits As Boolean = True) As String
        Return _FormatDouble(value, Digits, ShowZero, ShowAllDigits)
    End Function
    ''' <summary>
    ''' Example: -1234567.891 with Digits 2 rounds to 1234567.89, the integer part "1234567" becomes
    ''' "1.234.567", and the result is "-1.234.567,89".
    ''' </summary>
    Private Function _FormatDouble(ByVal value As Double, ByVal Digits As Integer, _
                                 Optional ByVal ShowZero As Boolean = False, _
                                 Optional ByVal ShowAllDigits As Boolean = True) As String
        Dim sSign As String = ""
        Dim s As String
        Dim comma As String = ","
        Dim point As String = "."
        ' With ShowZero False zero gives an empty string; with ShowZero True and Digits 2 it gives
        ' "0,00" when ShowAllDigits is set.
        If value = 0 Then
            If ShowZero Then
                s = "0"
                If ShowAllDigits And Digits > 0 Then
                    s &= comma & New String("0"c, Digits)
                End If
            Else
                s = ""
            End If
            Return s
        End If

        If value < 0 Then
            sSign = "-"
            value = -value
        End If
        ' Digits -1 keeps the full invariant-culture text with no rounding or padding.
        If Digits = -1 Then
            s = value.ToString(System.Globalization.CultureInfo.InvariantCulture)
        Else : s = System.Math.Round(value, Digits, MidpointRounding.AwayFromZero).ToString(System.Globalization.CultureInfo.InvariantCulture)
            ' The Double-to-String conversion uses the invariant culture, so "." is the decimal
            ' separator.
            Dim aStr() As String = Split(s, ".")
            ' Padding only adds zeros: with Digits 2, 5 becomes "5.00" and 2.5 becomes "2.50";
            ' AwayFromZero makes 0.125 round to 0.13.
            If aStr.Length = 1 Then
                If ShowAllDigits And Digits > 0 Then
                    s &= "." & New String("0"c, Digits)
                End If
            ElseIf aStr.Length = 2 Then
                If aStr(1).Length < Digits Then
                    If ShowAllDigits Then
                        s = aStr(0) & "." & aStr(1) & New String("0"c, Digits - aStr(1).Length)
                    End If
                End If
            End If
        End If
        Dim aParts() As String = Split(s, ".")
        s = aParts(0)
        ' Each threshold counts the points already inserted, three digits plus one point per
        ' group, so up to five points are placed, grouping integer parts of up to 18 digits.
        If s.Length > 3 Then
            'Insert points
            s = s.Insert(s.Length - 3, point)
            If s.Length > 7 Then
                s = s.Insert(s.Length - 7, point)
                If s.Length > 11 Then
                    s = s.Insert(s.Length - 11, point)
                    If s.Length > 15 Then
                        s = s.Insert(s.Length - 15, point)
                        If s.Length > 19 Then
                            s = s.Insert(s.Length - 19, point)
                        End If
                    End If
                End If
            End If
        End If

        ' Fractional digits, when present, follow a comma, the decimal mark of this format.
        If aParts.Length = 2 Then
            s &= comma & aParts(1)
        End If
        Return sSign & s
    End Function
#End Region

End Module
