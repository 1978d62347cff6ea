' Turns a file into a plain-text report. _Read loads the file as UTF-8 and sets the 2008 flag. It
' then pulls header values by marker text through GetString and the section parsers, and appends a
' "[TLData]" block of rows. Each section parser finds a header line, skips past it and the line
' after it, and splits the next row on "Œ", dropping each field's first character. GetTLData and
' GetTLRow reshape 2008 rows so each comes out with ten Œ-separated fields. RepairVTs is a
' separate helper that turns three "ž"-separated lists into "<>"-joined records.
Namespace Zendaria.eRead_G8.HCEFile
Module G8Reader
    Private sp_HangMuc As String = "ŒTHM"
    Private sp_TongHangMuc As String = "ŒTTHM"
    Private sp_Text As String = "ŒT"
    Private sp_Number As String = "ŒN"
    Private sp_Function As String = "ŒF"
    ''' <summary>
    ''' Item separator that RepairVTs splits each of its three lists on.
    ''' </summary>
    Private sp_oVatTu As String = "ž"
    Private sp_iVatTu As String = "~"

    ''' <summary>
    ''' Returns the text from the first FindStartKey up to the next FindEndKey, with the start key
    ''' included and the end key left out. Callers strip the key themselves. For "xTen cong trinh
    ''' :ABC" + vbNewLine with that key and vbNewLine, the result is "Ten cong trinh :ABC". Any
    ''' empty argument or missing key gives "".
    ''' </summary>
    Private Function GetString(nd As String, FindStartKey As String, FindEndKey As String) As String
        'Da XONG/22.02.2014

        GetString = ""

        If nd = "" Then Return GetString
        If FindStartKey = "" Then Return GetString
        If FindEndKey = "" Then Return GetString

        Dim iStart As Integer
        Dim iEnd As Integer

        iStart = nd.IndexOf(FindStartKey)
        If iStart < 0 Then Return GetString
        ' The search starts one past iStart, so an end key at iStart itself is not matched. When
        ' it is missing, IndexOf returns -1, and the check below turns that into "".
        iEnd = nd.IndexOf(FindEndKey, iStart + 1)
        If iEnd < iStart Then Return GetString

        Return nd.Substring(iStart, iEnd - iStart)
    End Function

    ''' <summary>
    ''' Reshapes one quantity row. Non-2008 rows pass through untouched. 2008 rows are split into
    ''' lines and rebuilt as ten Œ-separated fields, so every branch yields nine separators: a
    ''' header row gives S(3), S(4) and eight more separators, and a five-"T" row gives seven
    ''' separators plus "1Œ1Œ1".
    ''' </summary>
    Private Function GetTLRow(TLRowStr As String, Optional Is2008Version As Boolean = False) As String
        'Da Xong/22.02.2014
        GetTLRow = ""

        If TLRowStr = "" Then Return GetTLRow

        If Is2008Version = False Then
            GetTLRow = TLRowStr
            Return GetTLRow
        End If

        Dim S() As String
        Dim R As String

        ' The row is expected to begin with a line break, so S(0) is empty and the first value
        ' line is S(3) in the header patterns.
        S = Split(TLRowStr, vbNewLine)

        If TLRowStr.StartsWith(vbNewLine + "T" + vbNewLine + "T" + vbNewLine + "THM" + vbNewLine) Then
            R = S(3) + "Œ" + S(4) + New String("Œ"c, 8)
        ElseIf TLRowStr.StartsWith(vbNewLine + "T" + vbNewLine + "T" + vbNewLine + "TTHM" + vbNewLine) Then
            R = S(3) + "Œ" + S(4) + New String("Œ"c, 8)
        ElseIf TLRowStr.StartsWith(vbNewLine + "T" + vbNewLine + "T" + vbNewLine + "T" + vbNewLine + "T" + vbNewLine) Then
            R = New String("Œ"c, 7) + "1Œ1Œ1"
        Else

            If S(3) <> "" Then S(3) = S(3).Substring(1)
            R = S(3) + "Œ"

            If S(4) <> "" Then S(4) = S(4).Substring(1)
            R = R & S(4) + "Œ"

            If S(5) <> "" Then S(5) = S(5).Substring(1)
            R = R & S(5) + "Œ"

            If S(12) <> "" Then S(12) = S(12).Substring(1)
            R = R & S(12) + "Œ"

            If S(13) <> "" Then S(13) = S(13).Substring(1)
            R = R & S(13) + "Œ"

            If S(14) <> "" Then S(14) = S(14).Substring(1)
            R = R & S(14) + "Œ"

            If S(15) <> "" Then S(15) = S(15).Substring(1)
            R = R & S(15) + "Œ"

            If S(19) <> "" Then S(19) = S(19).Substring(1)
            R = R & BrameNix.Converts.ToDbl(S(19), 1) & "Œ"

            If S(20) <> "" Then S(20) = S(20).Substring(1)
            R = R & BrameNix.Converts.ToDbl(S(20), 1) & "Œ"

            If S(21) <> "" Then S(21) = S(21).Substring(1)
            R = R & BrameNix.Converts.ToDbl(S(21), 1)

        End If

        ' All three branches share this final pass through ABC2Uni.
        R = BrameNix.Converts.ABC2Uni(R)
        GetTLRow = R


    End Function

    ''' <summary>
    ''' Splits the block into rows and rejoins the reshaped rows with vbNewLine. The row count is
    ''' kept, so an empty piece still yields an empty row.
    ''' </summary>
    Private Function GetTLData(TLDataStr As String, Optional Is2008Version As Boolean = False) As String
        'Da Xong/22.02.2014
        GetTLData = ""

        If TLDataStr = "" Then Return GetTLData

        Dim S() As String
        Dim R As String
        Dim D As String
        Dim I As Integer

        D = vbNewLine
        ' In 2008 files rows are separated by this five-line N/N/N/D/D marker, not by single line
        ' breaks.
        If Is2008Version Then D = vbNewLine + "N" + vbNewLine + "N" + vbNewLine + "N" + vbNewLine + "D" + vbNewLine + "D" + vbNewLine
        S = Split(TLDataStr, D)

        R = GetTLRow(S(0), Is2008Version)

        For I = 1 To S.Length - 1
            R = R & vbNewLine & GetTLRow(S(I), Is2008Version)
        Next I

        GetTLData = R

    End Function

    ''' <summary>
    ''' Formats the project-info row. Fields 0–3 and 8 are copied after dropping their first
    ''' character. Fields 4–7 are codes mapped to labels, with "????" for unknown codes. For
    ''' example, field 5 whose text after its first character is "2" gives "2) Công nghiệp". The row
    ''' must have at least nine Œ-separated fields.
    ''' </summary>
    Private Function LayThongTinCongTrinh(TTCTStr As String) As String
        'Da Xong/22.02.2014
        LayThongTinCongTrinh = ""

        If TTCTStr = "" Then Return LayThongTinCongTrinh

        Dim TTCT() As String
        Dim R, S As String

        R = ""
        TTCT = Split(TTCTStr, "Œ")

        R = "   - Tên công trình: "
        If TTCT(0) <> "" Then R = R & TTCT(0).Substring(1)

        R = R & vbNewLine & "   - Địa điểm xây dựng: "
        If TTCT(1) <> "" Then R = R & TTCT(1).Substring(1)

        R = R & vbNewLine & "   - Chủ đầu tư: "
        If TTCT(2) <> "" Then R = R & TTCT(2).Substring(1)

        R = R & vbNewLine & "   - Đơn vị thực hiện: "
        If TTCT(3) <> "" Then R = R & TTCT(3).Substring(1)

        R = R & vbNewLine & "   - Loại dự toán: "
        If TTCT(4) <> "" Then
            S = Trim(TTCT(4).Substring(1))
            Select Case S
                Case "1" : R = R & S & ") Dự toán"
                Case "2" : R = R & S & ") Quyết toán"
                Case "3" : R = R & S & ") Khái toán"
                Case Else : R = R & S & ") ????"
            End Select
        End If

        R = R & vbNewLine & "   - Loại công trình: "
        If TTCT(5) <> "" Then
            S = Trim(TTCT(5).Substring(1))
            Select Case S
                Case "1" : R = R & S & ") Dân dụng"
                Case "2" : R = R & S & ") Công nghiệp"
                Case "3" : R = R & S & ") Giao thông"
                Case "4" : R = R & S & ") Thủy lợi"
                Case "5" : R = R & S & ") Hạ tầng kỹ thuật"
                Case Else : R = R & S & ") ????"
            End Select
        End If

        R = R & vbNewLine & "   - Loại thiết kế: "
        If TTCT(6) <> "" Then
            S = Trim(TTCT(6).Substring(1))
            Select Case S
                Case "1" : R = R & S & ") Thiết kế 1 bước"
                Case "2" : R = R & S & ") Thiết kế 2 bước"
                Case "3" : R = R & S & ") Thiết kế 3 bước"
                Case Else : R = R & S & ") ????"
            End Select
        End If

        R = R & vbNewLine & "   - Cấp công trình: "
        If TTCT(7) <> "" Then
            S = Trim(TTCT(7).Substring(1))
            Select Case S
                Case "0" : R = R & S & ") Đặc biệt"
                Case "1" : R = R & S & ") Cấp I"
                Case "2" : R = R & S & ") Cấp II"
                Case "3" : R = R & S & ") Cấp III"
                Case "4" : R = R & S & ") Cấp IV"
                Case Else : R = R & S & ") ????"
            End Select
        End If

        R = R & vbNewLine & "   - Hệ số điều chỉnh thiết kế phí: "
        If TTCT(8) <> "" Then R = R & Trim(TTCT(8).Substring(1))

        Return R

    End Function

    ''' <summary>
    ''' Finds the rounding header line and reads the second line after it as seven Œ-separated
    ''' values. If the header is absent the result is "".
    ''' </summary>
    Private Function ThongTinLamTronSoHoc(nd As String) As String
        'Da Xom/23.02.2014
        ThongTinLamTronSoHoc = ""

        If nd = "" Then Return ThongTinLamTronSoHoc

        Dim R As String
        Dim I As Integer
        Dim TLSH() As String
        Dim iEnd As Integer

        R = ""

        I = nd.IndexOf(vbNewLine + "TLàm tròn số họcŒ")
        If I >= 0 Then

            ' The first search lands on the end of the header line and the second on the end of
            ' the line after it. The data is the line that follows, up to iEnd.
            I = nd.IndexOf(vbNewLine, I + 1)
            I = nd.IndexOf(vbNewLine, I + 1)
            iEnd = nd.IndexOf(vbNewLine, I + 1)

            R = nd.Substring(I + vbNewLine.Length, iEnd - I - vbNewLine.Length)

            TLSH = Split(R, "Œ")

            R = "   - Tròn hao phí ĐM: "
            If TLSH(0) <> "" Then R = R & TLSH(0).Substring(1)

            R = R & vbNewLine & "   - Tròn khối lượng: "
            If TLSH(1) <> "" Then R = R & TLSH(1).Substring(1)

            R = R & vbNewLine & "   - Tròn giá VT: "
            If TLSH(2) <> "" Then R = R & TLSH(2).Substring(1)

            R = R & vbNewLine & "   - Tròn đơn giá công tác: "
            If TLSH(3) <> "" Then R = R & TLSH(3).Substring(1)

            R = R & vbNewLine & "   - Tròn thành tiền: "
            If TLSH(4) <> "" Then R = R & TLSH(4).Substring(1)

            R = R & vbNewLine & "   - Tròn tổng thành tiền: "
            If TLSH(5) <> "" Then R = R & TLSH(5).Substring(1)

            R = R & vbNewLine & "   - Tròn hệ số: "
            If TLSH(6) <> "" Then R = R & TLSH(6).Substring(1)

        End If

        ThongTinLamTronSoHoc = R

    End Function

    ''' <summary>
    ''' Returns the lines between the second line break after the cost-factor header and the line
    ''' break before "Dong Thiet bi cuoi cung :", with each "Œ" replaced by "&lt;&gt;". If that
    ''' closing marker is missing, iEnd goes negative, Substring throws, and _Read's Catch handles
    ''' it.
    ''' </summary>
    Private Function LayHSCPHangMuc(nd As String) As String
        'Da Xong/23.02.2014

        LayHSCPHangMuc = ""

        If nd = "" Then Return LayHSCPHangMuc

        Dim I As Integer
        Dim R As String
        Dim iEnd As Integer

        R = ""

        I = nd.IndexOf(vbNewLine + "TSTTŒTTên hạng mụcŒTHệ số chi phí chung")

        If I >= 0 Then
            I = nd.IndexOf(vbNewLine, I + 1)

            I = nd.IndexOf(vbNewLine, I + 1)

            iEnd = nd.IndexOf("Dong Thiet bi cuoi cung :", I + 1) - vbNewLine.Length

            R = nd.Substring(I + vbNewLine.Length, iEnd - I - vbNewLine.Length)
            R = R.Replace("Œ", "<>")
        End If

        LayHSCPHangMuc = R

    End Function

    ''' <summary>
    ''' Public entry point. Is2008Version is set through the reference so the caller learns which
    ''' layout was found.
    ''' </summary>
    Public Function Read(File As String, ByRef Is2008Version As Boolean) As String
        Read = _Read(File, Is2008Version)
    End Function
    Private Function _Read(File As String, ByRef Is2008Version As Boolean) As String
        _Read = ""
        Try
            ' A missing file yields "" without any exception being reported.
            If System.IO.File.Exists(File) = False Then Exit Function

            Dim D As Byte()
            Dim R As String
            Dim I, ITuS As Integer
            Dim S As String
            Dim O() As String
            Dim ThongTin As String


            D = System.IO.File.ReadAllBytes(File)
            R = System.Text.Encoding.UTF8.GetString(D)

            ' The layout is decided only by this version line; that flag then selects how
            ' GetTLData splits and rebuilds rows.
            Is2008Version = R.Contains(vbNewLine + "Phien ban : 2008" + vbNewLine + "Bien dich ngay :")

            S = GetString(R, "Ten cong trinh :", vbNewLine)
            ' When the project-name key is absent, S is "" and this Substring throws, so the whole
            ' read returns "" through the Catch.
            S = "Tên công trình: " + S.Substring("Ten cong trinh :".Length).Trim
            ThongTin = S + vbNewLine

            I = R.IndexOf("Dong tien luong cuoi cung :")
            If I >= 0 Then
                ' Project info is only searched for after the last-quantity-line marker. The row
                ' used is the second line after its header, as in the other section parsers.
                I = R.IndexOf("Thông tin chung về Công trình", I + 1)
                S = ""
                If I > 0 Then
                    I = R.IndexOf(vbNewLine, I + 1)
                    I = R.IndexOf(vbNewLine, I + 1)

                    ITuS = R.IndexOf(vbNewLine, I + 1)
                    S = R.Substring(I + vbNewLine.Length, ITuS - I - vbNewLine.Length)
                    S = LayThongTinCongTrinh(S)
                End If
            End If
            S = "Thông tin công trình: " + vbNewLine + S

            ThongTin = ThongTin + S + vbNewLine

            ' Each Combo/Check setting runs from its key to the next "`". The value is the last
            ' "~"-separated piece, so "Combo~CBTINH~X" gives "X". A missing key gives Split of "",
            ' a single empty piece, so the label is written with an empty value.
            S = GetString(R, "Combo~CBTINH~", "`")
            O = Split(S, "~")
            S = "Tên tỉnh: " + BrameNix.Converts.ABC2Uni(O(O.Length - 1))
            ThongTin = ThongTin + S + vbNewLine

            S = GetString(R, "Combo~CBDONGIA~", "`")
            O = Split(S, "~")
            S = "Đơn giá: " + O(O.Length - 1)
            ThongTin = ThongTin + S + vbNewLine

            S = GetString(R, "Combo~CBTINHLAIDG~", "`")
            O = Split(S, "~")
            S = "Tính lại đơn giá theo: " + O(O.Length - 1)
            ThongTin = ThongTin + S + vbNewLine

            S = GetString(R, "Check~CHKHIENKICHTHUOC~", "`")
            O = Split(S, "~")
            S = "Hiện kích thước (Dài - rộng - cao): " + O(O.Length - 1)
            ThongTin = ThongTin + S + vbNewLine

            S = GetString(R, "Check~CHKINDGKL~", "`")
            O = Split(S, "~")
            S = "Có in DGKL: " + O(O.Length - 1)
            ThongTin = ThongTin + S + vbNewLine

            S = GetString(R, "Check~CHKBUNL", "`")
            O = Split(S, "~")
            S = "Tự động tính giá ca máy: " + O(O.Length - 1)
            ThongTin = ThongTin + S + vbNewLine

            S = GetString(R, "Dong tien luong dau tien :", vbNewLine)
            ' Like the project-name line, a missing marker makes this Substring throw and ends the
            ' read through the Catch.
            S = S.Substring("Dong tien luong dau tien :".Length)
            S = "Dòng Tiên lượng đầu tiên: " + S
            ThongTin = ThongTin + S + vbNewLine

            S = GetString(R, "Dong tien luong cuoi cung :", vbNewLine)
            S = S.Substring("Dong tien luong cuoi cung :".Length)
            S = "Dòng Tiên lượng cuối cùng: " + S
            ThongTin = ThongTin + S + vbNewLine

            S = "Làm tròn số học" + vbNewLine + ThongTinLamTronSoHoc(R)
            ThongTin = ThongTin + S + vbNewLine

            S = "Hệ số chi phí hạng mục" + vbNewLine + LayHSCPHangMuc(R)
            ThongTin = ThongTin + S + vbNewLine

            S = ""
            ' The TLData slice starts at the line after "Cot tien luong cuoi cung :" and stops one
            ' character before "Dong He thong cuoi cung :". If either marker is missing or they
            ' are out of order, S stays "" and GetTLData returns "".
            I = R.IndexOf("Cot tien luong cuoi cung :")
            If I >= 0 Then
                I = R.IndexOf(vbNewLine, I + 1)
                I = I + vbNewLine.Length
            End If
            ITuS = R.IndexOf("Dong He thong cuoi cung :")
            ITuS = ITuS - 1
            If I >= 0 And ITuS > I Then S = R.Substring(I, ITuS - I)

            S = GetTLData(S, Is2008Version)
            Return ThongTin + vbNewLine + "[TLData]" + vbNewLine + S

        Catch ex As Exception
            ' Any failure is reported under this name and gives an empty result, never a partial
            ' report.
            BrameNix.mEEr.Report(ex, "HCEFile.G8Reader.Read", "", Nothing)
            _Read = ""
        End Try
    End Function

    ''' <summary>
    ''' Rewrites three lists. Each list is split on sp_oVatTu and each item on "~". An item becomes
    ''' fields 0–2, a kind tag (VL, NC or M), a flag, ToDbl of fields 3, 5 and 6, and the sum of
    ''' fields 6 and 7, all joined by "&lt;&gt;" with a trailing "&lt;&gt;". Because + binds tighter
    ''' than &amp;, that last value is a numeric sum and not two joined strings.
    ''' </summary>
    Friend Function RepairVTs(VLs As String, NCs As String, Ms As String) As String
        Dim C() As String, C2() As String, I As Integer

        If VLs <> "" Then
            C = Split(VLs, sp_oVatTu)
            VLs = ""
            For I = 0 To C.Length - 1
                If C(I) <> "" Then
                    C2 = Split(C(I), "~")
                    ' Only material items read field 9: "P" when it is "0", otherwise "C". So VL
                    ' items need at least ten "~" fields, while NC and M items need eight.
                    C(I) = C2(0) & "<>" & C2(1) & "<>" & C2(2) & "<>VL<>" & IIf(C2(9) = "0", "P", "C") & "<>" & BrameNix.Converts.ToDbl(C2(3), 0) & "<>" & BrameNix.Converts.ToDbl(C2(5), 0) & "<>" & BrameNix.Converts.ToDbl(C2(6), 0) & "<>" & BrameNix.Converts.ToDbl(C2(6), 0) + BrameNix.Converts.ToDbl(C2(7), 0) & "<>"
                End If
                ' Empty items still add a "|", which keeps their position, and the leading "|" is
                ' removed afterwards.
                VLs = VLs & "|" & C(I)
            Next I
            If VLs <> "" Then VLs = VLs.Substring(1)
        End If

        If NCs <> "" Then
            C = Split(NCs, sp_oVatTu)
            NCs = ""
            For I = 0 To C.Length - 1
                If C(I) <> "" Then
                    C2 = Split(C(I), "~")
                    C(I) = C2(0) & "<>" & C2(1) & "<>" & C2(2) & "<>NC<>C<>" & BrameNix.Converts.ToDbl(C2(3), 0) & "<>" & BrameNix.Converts.ToDbl(C2(5), 0) & "<>" & BrameNix.Converts.ToDbl(C2(6), 0) & "<>" & BrameNix.Converts.ToDbl(C2(6), 0) + BrameNix.Converts.ToDbl(C2(7), 0) & "<>"
                End If
                NCs = NCs & "|" & C(I)
            Next I
            If NCs <> "" Then NCs = NCs.Substring(1)
        End If

        If Ms <> "" Then
            C = Split(Ms, sp_oVatTu)
            Ms = ""
            For I = 0 To C.Length - 1
                If C(I) <> "" Then
                    C2 = Split(C(I), "~")
                    C(I) = C2(0) & "<>" & C2(1) & "<>" & C2(2) & "<>M<>C<>" & BrameNix.Converts.ToDbl(C2(3), 0) & "<>" & BrameNix.Converts.ToDbl(C2(5), 0) & "<>" & BrameNix.Converts.ToDbl(C2(6), 0) & "<>" & BrameNix.Converts.ToDbl(C2(6), 0) + BrameNix.Converts.ToDbl(C2(7), 0) & "<>"
                End If
                Ms = Ms & "|" & C(I)
            Next I
            If Ms <> "" Then Ms = Ms.Substring(1)
        End If
        ' The lists are joined with "®" even when empty, so three empty inputs give "®®".
        RepairVTs = VLs & "®" & NCs & "®" & Ms
    End Function
End Module
End Namespace
