' Turns a project file into a compressed block of fixed-width rows, and also offers a helper that
' reshapes three item lists. GetStandard_HCE calls Read, whose _Read decodes the file as UTF-8 and
' notes whether it carries the 2008 version marker. It then builds a text report of project
' settings that ends in a "[TLData]" section, with small helpers pulling each section out of the
' file text. GetStandard_HCE reads only the lines after that marker, rewrites each to sixteen
' fields and compresses the UTF-8 bytes. The 2008 flag from Read must travel with the text,
' because GetTLRow cuts 2008 records to ten fields and only ten-field rows are kept for that
' format.
Imports System.IO
Imports FenveVia.Paende.PAEnde
Imports FenveVia.Compression.CompressFuns
Imports BrameNix
Imports BrameNix.Converts
Imports BrameNix.ConstDefinition
Namespace DCR
Friend Module mGetStandard_HCE
    ''' <summary>
    ''' Each of these constants pairs the "Œ" field separator with a letter, the same one-character
    ''' tag that the parsing code drops with Substring(1).
    ''' </summary>
    Private sp_HangMuc As String = "ŒTHM"
    Private sp_TongHangMuc As String = "ŒTTHM"
    Private sp_Text As String = "ŒT"
    Private sp_Number As String = "ŒN"
    Private sp_Function As String = "ŒF"
    ''' <summary>
    ''' RepairVTs splits its lists into items on sp_oVatTu; sp_iVatTu holds the same "~" that it
    ''' uses as a literal to split fields.
    ''' </summary>
    Private sp_oVatTu As String = "ž"
    Private sp_iVatTu As String = "~"
    ''' <summary>
    ''' Returns Nothing for an empty file, a missing "[TLData]" marker, an empty data section or any
    ''' exception, so callers must check for Nothing before using the bytes.
    ''' </summary>
    Friend Function GetStandard_HCE(ByVal file As String) As Byte()
        Dim ddt As Date = Now()
        Try
            Dim bytes() As Byte = System.IO.File.ReadAllBytes(file)
            Dim s As String = System.Text.Encoding.Default.GetString(bytes)
            bytes = Nothing
            ' This read uses Encoding.Default and only serves as an emptiness check; the text that
            ' is parsed comes from Read, which decodes as UTF-8.
            If s = "" Then Return Nothing
            Dim Is2008Version As Boolean = False
            ' Read fills Is2008Version ByRef, and the row branch below depends on it.
            Dim j As String = Read(file, Is2008Version)
            If j = "" Then Return Nothing
            Dim vitri As Integer = j.IndexOf("[TLData]" & vbCrLf)
            If vitri < 0 Then Return Nothing
            ' The 10 skips "[TLData]" (8 characters) plus its vbCrLf (2), leaving only the records
            ' that _Read put after the marker.
            j = j.Substring(vitri + 10)
            If j = "" Then Return Nothing
            Dim def() As String = Split(j, vbCrLf)
            Dim arr() As String
            Dim s_TL As String = ""
            Dim MaxLoop As Integer = def.Length - 1
            For i As Integer = 0 To MaxLoop
                If def(i) <> "" Then
                    arr = Split(def(i), "Œ")
                    ' Rows with 29 or more fields take the full-format branch. Shorter rows are
                    ' kept only for 2008 files with exactly 10 fields, which is the shape GetTLRow
                    ' produces; any other short row is silently dropped.
                    If arr.Length < 29 Then
                        If Is2008Version And arr.Length = 10 Then

                            ' A 2008 row maps its 10 fields onto the same 16 slots as the full
                            ' branch: fields 0–2, five empty slots, fields 3–4, a literal "0",
                            ' then fields 5–9. The fields already had their tag characters
                            ' stripped and ABC2Uni applied in GetTLRow.
                            s = arr(0) & sp_iDataRow
                            s &= arr(1) & sp_iDataRow
                            s &= arr(2) & sp_iDataRow
                            s &= "" & sp_iDataRow
                            s &= "" & sp_iDataRow
                            s &= "" & sp_iDataRow
                            s &= "" & sp_iDataRow
                            s &= "" & sp_iDataRow
                            s &= arr(3) & sp_iDataRow
                            s &= arr(4) & sp_iDataRow
                            s &= "0" & sp_iDataRow
                            s &= arr(5) & sp_iDataRow
                            s &= arr(6) & sp_iDataRow
                            s &= arr(7) & sp_iDataRow
                            s &= arr(8) & sp_iDataRow
                            s &= arr(9) & sp_iDataRow

                            ' The first row is stored bare and later rows get sp_oDataRow in
                            ' front, so the result has no leading or trailing row separator.
                            If s_TL = "" Then
                                s_TL = s
                            Else
                                s_TL &= sp_oDataRow & s
                            End If
                        End If
                    Else
                        ' Full-format rows keep fields 3–10 and 12–16 and skip the others, field
                        ' 11 among them. Each field loses its first character, the type tag,
                        ' before use.
                        Dim v As Integer = 3
                        If arr(v) <> "" Then arr(v) = arr(v).Substring(1)
                        s = arr(v) & sp_iDataRow

                        v = 4
                        ' Only the two text fields 4 and 5 pass through FixFontError; field 3 is
                        ' kept as text without it.
                        If arr(v) <> "" Then arr(v) = FixFontError(arr(v).Substring(1))
                        s &= arr(v) & sp_iDataRow

                        v = 5
                        If arr(v) <> "" Then arr(v) = FixFontError(arr(v).Substring(1))
                        s &= arr(v) & sp_iDataRow

                        v = 6
                        If arr(v) <> "" Then arr(v) = arr(v).Substring(1)
                        ' Numeric fields go through ToDbl with 0 as its second argument, while
                        ' GetTLRow passes 1 for its numeric fields.
                        s &= ToDbl(arr(v), 0) & sp_iDataRow

                        v = 7
                        If arr(v) <> "" Then arr(v) = arr(v).Substring(1)
                        s &= ToDbl(arr(v), 0) & sp_iDataRow

                        v = 8
                        If arr(v) <> "" Then arr(v) = arr(v).Substring(1)
                        s &= ToDbl(arr(v), 0) & sp_iDataRow

                        v = 9
                        If arr(v) <> "" Then arr(v) = arr(v).Substring(1)
                        s &= ToDbl(arr(v), 0) & sp_iDataRow

                        v = 10
                        If arr(v) <> "" Then arr(v) = arr(v).Substring(1)
                        s &= ToDbl(arr(v), 0) & sp_iDataRow

                        v = 12
                        If arr(v) <> "" Then arr(v) = arr(v).Substring(1)
                        s &= ToDbl(arr(v), 0) & sp_iDataRow

                        v = 13
                        If arr(v) <> "" Then arr(v) = arr(v).Substring(1)
                        s &= ToDbl(arr(v), 0) & sp_iDataRow

                        v = 14
                        If arr(v) <> "" Then arr(v) = arr(v).Substring(1)
                        s &= ToDbl(arr(v), 0) & sp_iDataRow

                        v = 15
                        If arr(v) <> "" Then arr(v) = arr(v).Substring(1)
                        s &= ToDbl(arr(v), 0) & sp_iDataRow

                        v = 16
                        If arr(v) <> "" Then arr(v) = arr(v).Substring(1)
                        s &= ToDbl(arr(v), 0) & sp_iDataRow

                        ' The three trailing "1" values fill slots 14–16, the same slots that 2008
                        ' rows take from fields 7–9. Together with the 13 fields above, this gives
                        ' 16 fields.
                        s &= "1" & sp_iDataRow
                        s &= "1" & sp_iDataRow
                        s &= "1" & sp_iDataRow

                        If s_TL = "" Then
                            s_TL = s
                        Else
                            s_TL &= sp_oDataRow & s
                        End If
                    End If
                End If
            Next
            Dim bytex As Byte() = System.Text.Encoding.UTF8.GetBytes(s_TL)
            ' The rows are encoded as UTF-8 and then passed to CompressByte, so the caller gets
            ' compressed bytes rather than text.
            Return CompressByte(bytex, GS(""))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' The returned text starts at FindStartKey itself and stops just before the first FindEndKey
    ''' found after it. For example, "Ten cong trinh : ABC" &amp; vbCrLf gives "Ten cong trinh :
    ''' ABC", which is why callers then cut off the key. If either key is missing, the result is "".
    ''' </summary>
    Private Function GetString(ByVal nd As String, ByVal FindStartKey As String, ByVal FindEndKey As String) As String
        If nd = "" Then Return ""
        If FindStartKey = "" Then Return ""
        If FindEndKey = "" Then Return ""
        Dim vitri1 As Integer = nd.IndexOf(FindStartKey)
        If vitri1 < 0 Then Return ""
        Dim vitri2 As Integer = nd.IndexOf(FindEndKey, vitri1 + 1)
        If vitri2 < vitri1 Then Return ""
        Return nd.Substring(vitri1, vitri2 - vitri1)
    End Function
    ''' <summary>
    ''' Non-2008 rows are returned unchanged. A 2008 record, which spans several lines and starts
    ''' with a line break, is rebuilt into one "Œ"-joined row of exactly 10 fields, the count
    ''' GetStandard_HCE checks for.
    ''' </summary>
    Private Function GetTLRow(ByVal TLRowStr As String, Optional ByVal Is2008Version As Boolean = False) As String
        If TLRowStr = "" Then Return ""
        If Is2008Version = False Then
            Return TLRowStr
        Else
            Dim arr() As String = Split(TLRowStr, vbCrLf)
            Dim s As String
            ' Because the record starts with vbCrLf, arr(0) is empty and arr(3) is the
            ' "THM"/"TTHM" marker line. That marker becomes the first field and the next line the
            ' second, followed by eight empty fields.
            If TLRowStr.StartsWith(vbCrLf & "T" & vbCrLf & "T" & vbCrLf & "THM" & vbCrLf) Then
                s = arr(3) & "Œ" & arr(4) & "ŒŒŒŒŒŒŒŒ"
            ElseIf TLRowStr.StartsWith(vbCrLf & "T" & vbCrLf & "T" & vbCrLf & "TTHM" & vbCrLf) Then
                s = arr(3) & "Œ" & arr(4) & "ŒŒŒŒŒŒŒŒ"
            ElseIf TLRowStr.StartsWith(vbCrLf & "T" & vbCrLf & "T" & vbCrLf & "T" & vbCrLf & "T" & vbCrLf) Then
                ' A record whose first four lines are all "T" becomes seven empty fields plus
                ' three "1" values, giving 10 fields.
                s = "ŒŒŒŒŒŒŒ1Œ1Œ1"
            Else
                If arr(3) <> "" Then arr(3) = arr(3).Substring(1)
                s = arr(3) & "Œ"
                If arr(4) <> "" Then arr(4) = arr(4).Substring(1)
                s &= arr(4) & "Œ"
                If arr(5) <> "" Then arr(5) = arr(5).Substring(1)
                s &= arr(5) & "Œ"
                If arr(12) <> "" Then arr(12) = arr(12).Substring(1)
                s &= arr(12) & "Œ"
                If arr(13) <> "" Then arr(13) = arr(13).Substring(1)
                s &= arr(13) & "Œ"
                If arr(14) <> "" Then arr(14) = arr(14).Substring(1)
                s &= arr(14) & "Œ"
                If arr(15) <> "" Then arr(15) = arr(15).Substring(1)
                s &= arr(15) & "Œ"
                If arr(19) <> "" Then arr(19) = arr(19).Substring(1)
                s &= ToDbl(arr(19), 1) & "Œ"
                If arr(20) <> "" Then arr(20) = arr(20).Substring(1)
                s &= ToDbl(arr(20), 1) & "Œ"
                If arr(21) <> "" Then arr(21) = arr(21).Substring(1)
                s &= ToDbl(arr(21), 1)
            End If
            ' ABC2Uni is applied to the whole rebuilt row, so every field in a 2008 row gets the
            ' same conversion.
            s = ABC2Uni(s)
            Return s
        End If
    End Function
    Private Function GetTLData(ByVal TLDataStr As String, Optional ByVal Is2008Version As Boolean = False) As String
        If TLDataStr = "" Then Return ""
        Dim sp As String = vbCrLf
        If Is2008Version Then
            ' In 2008 files, records are separated by this five-line N/N/N/D/D sequence rather
            ' than by single line breaks.
            sp = vbCrLf & "N" & vbCrLf & "N" & vbCrLf & "N" & vbCrLf & "D" & vbCrLf & "D" & vbCrLf
        End If

        ' The rows are joined again with vbCrLf, because GetStandard_HCE splits the section on
        ' that separator.
        Dim arr() As String = Split(TLDataStr, sp)
        Dim s As String = GetTLRow(arr(0), Is2008Version)
        For i As Integer = 1 To arr.Length - 1
            s &= vbCrLf & GetTLRow(arr(i), Is2008Version)
        Next
        Return s
    End Function
    ''' <summary>
    ''' The input must have at least nine "Œ" fields, since arr(8) is read. With fewer fields, an
    ''' IndexOutOfRange exception reaches the Catch in _Read. Each field's first character is a tag
    ''' that is dropped.
    ''' </summary>
    Private Function LayThongTinCongTrinh(ByVal TTCTStr As String) As String
        If TTCTStr = "" Then Return ""

        Dim s As String = ""
        Dim arr() As String = Split(TTCTStr, "Œ")
        s = "   - Tên công trình: "
        If arr(0) <> "" Then s &= arr(0).Substring(1)
        s &= vbCrLf & "   - Địa điểm xây dựng: "
        If arr(1) <> "" Then s &= arr(1).Substring(1)
        s &= vbCrLf & "   - Chủ đầu tư: "
        If arr(2) <> "" Then s &= arr(2).Substring(1)
        s &= vbCrLf & "   - Đơn vị thực hiện: "
        If arr(3) <> "" Then s &= arr(3).Substring(1)
        s &= vbCrLf & "   - Loại dự toán: "
        ' Coded fields print the code followed by its label. For example, a field whose text after
        ' the tag trims to "2" gives "2) Quyết toán", and unknown codes print "????".
        If arr(4) <> "" Then
            Dim so As String = Trim(arr(4).Substring(1))
            Select Case so
                Case "1"
                    s &= so & ") Dự toán"
                Case "2"
                    s &= so & ") Quyết toán"
                Case "3"
                    s &= so & ") Khái toán"
                Case Else
                    s &= so & ") ????"
            End Select
        End If
        s &= vbCrLf & "   - Loại công trình: "
        If arr(5) <> "" Then
            Dim so As String = Trim(arr(5).Substring(1))
            Select Case so
                Case "1"
                    s &= so & ") Dân dụng"
                Case "2"
                    s &= so & ") Công nghiệp"
                Case "3"
                    s &= so & ") Giao thông"
                Case "4"
                    s &= so & ") Thủy lợi"
                Case "5"
                    s &= so & ") Hạ tầng kỹ thuật"
                Case Else
                    s &= so & ") ????"
            End Select
        End If
        s &= vbCrLf & "   - Loại thiết kế: "
        If arr(6) <> "" Then
            Dim so As String = Trim(arr(6).Substring(1))
            Select Case so
                Case "1"
                    s &= so & ") Thiết kế 1 bước"
                Case "2"
                    s &= so & ") Thiết kế 2 bước"
                Case "3"
                    s &= so & ") Thiết kế 3 bước"
                Case Else
                    s &= so & ") ????"
            End Select
        End If
        s &= vbCrLf & "   - Cấp công trình: "
        If arr(7) <> "" Then
            Dim so As String = Trim(arr(7).Substring(1))
            Select Case so
                Case "0"
                    s &= so & ") Đặc biệt"
                Case "1"
                    s &= so & ") Cấp I"
                Case "2"
                    s &= so & ") Cấp II"
                Case "3"
                    s &= so & ") Cấp III"
                Case "4"
                    s &= so & ") Cấp IV"
                Case Else
                    s &= so & ") ????"
            End Select
        End If
        s &= vbCrLf & "   - Hệ số điều chỉnh thiết kế phí: "
        If arr(8) <> "" Then s &= Trim(arr(8).Substring(1))
        Return s
    End Function
    Private Function ThongTinLamTronSoHoc(ByVal nd As String) As String
        If nd = "" Then Return ""
        Dim s As String = ""
        Dim vitri1 As Integer
        Dim vitri2 As Integer
        ' The header line is found first. The two IndexOf calls that follow move to the end of the
        ' header line and then to the end of the next line, so the substring is the second line
        ' below the header, which must hold at least seven "Œ" fields.
        vitri1 = nd.IndexOf(vbCrLf & "TLàm tròn số họcŒ")
        If vitri1 < 0 Then Return s
        vitri1 = nd.IndexOf(vbCrLf, vitri1 + 1)
        vitri1 = nd.IndexOf(vbCrLf, vitri1 + 1)
        vitri2 = nd.IndexOf(vbCrLf, vitri1 + 1)
        s = nd.Substring(vitri1 + vbCrLf.Length, vitri2 - vitri1 - vbCrLf.Length)
        Dim arr() As String = Split(s, "Œ")
        s = "   - Tròn hao phí ĐM: "
        If arr(0) <> "" Then s &= arr(0).Substring(1)
        s &= vbCrLf & "   - Tròn khối lượng: "
        If arr(1) <> "" Then s &= arr(1).Substring(1)
        s &= vbCrLf & "   - Tròn giá VT: "
        If arr(2) <> "" Then s &= arr(2).Substring(1)
        s &= vbCrLf & "   - Tròn đơn giá công tác: "
        If arr(3) <> "" Then s &= arr(3).Substring(1)
        s &= vbCrLf & "   - Tròn thành tiền: "
        If arr(4) <> "" Then s &= arr(4).Substring(1)
        s &= vbCrLf & "   - Tròn tổng thành tiền: "
        If arr(5) <> "" Then s &= arr(5).Substring(1)
        s &= vbCrLf & "   - Tròn hệ số: "
        If arr(6) <> "" Then s &= arr(6).Substring(1)
        Return s
    End Function
    Private Function LayHSCPHangMuc(ByVal nd As String) As String
        If nd = "" Then Return ""
        Dim s As String = ""
        Dim vitri1 As Integer
        Dim vitri2 As Integer
        ' As in ThongTinLamTronSoHoc, reading starts on the second line below this header. It runs
        ' up to the line break just before "Dong Thiet bi cuoi cung :". If that text is missing,
        ' IndexOf gives -1, the length goes negative, Substring throws, and _Read's Catch handles
        ' it.
        vitri1 = nd.IndexOf(vbCrLf & "TSTTŒTTên hạng mụcŒTHệ số chi phí chung")
        If vitri1 < 0 Then Return s
        vitri1 = nd.IndexOf(vbCrLf, vitri1 + 1)
        vitri1 = nd.IndexOf(vbCrLf, vitri1 + 1)
        vitri2 = nd.IndexOf("Dong Thiet bi cuoi cung :", vitri1 + 1) - vbCrLf.Length
        s = nd.Substring(vitri1 + vbCrLf.Length, vitri2 - vitri1 - vbCrLf.Length)
        ' "Œ" is swapped for "<>", so the coefficient rows use the same field separator that
        ' RepairVTs writes.
        s = s.Replace("Œ", "<>")
        Return s
    End Function
    Friend Function Read(ByVal File As String, ByRef Is2008Version As Boolean) As String
        Return _Read(File, Is2008Version)
    End Function
    ''' <summary>
    ''' Returns "" when the file does not exist or when any step throws, which makes GetStandard_HCE
    ''' return Nothing. Otherwise it builds a report in which each v variable is the previous one
    ''' plus one more line, so every section keeps the order of these steps.
    ''' </summary>
    Private Function _Read(ByVal File As String, ByRef Is2008Version As Boolean) As String
        Dim vitri1, vitri2 As Integer
        Dim obj As String
        Try
            If System.IO.File.Exists(File) = False Then Return ""
            Dim bytes() As Byte = System.IO.File.ReadAllBytes(File)
            Dim s As String = System.Text.Encoding.UTF8.GetString(bytes)

            ' The 2008 marker must sit on its own line and be followed directly by the "Bien dich
            ' ngay :" line.
            Is2008Version = s.Contains(vbCrLf & "Phien ban : 2008" & vbCrLf & "Bien dich ngay :")

            ':::Thông tin công trình 
            obj = GetString(s, "Ten cong trinh :", vbCrLf)
            ' If "Ten cong trinh :" is missing, GetString returns "" and this Substring throws, so
            ' the whole read returns "".
            obj = "Tên công trình: " & obj.Substring("Ten cong trinh :".Length).Trim
            Dim vThongTinCongTrinh As String = obj & vbCrLf

            vitri1 = s.IndexOf("Dong tien luong cuoi cung :")
            If vitri1 >= 0 Then
                ' The project-info block is searched for only after the "Dong tien luong cuoi cung
                ' :" line. The second line below its header is passed to LayThongTinCongTrinh; if
                ' either text is missing, the section is left empty.
                vitri1 = s.IndexOf("Thông tin chung về Công trình", vitri1 + 1)
                obj = ""
                If vitri1 > 0 Then
                    vitri1 = s.IndexOf(vbCrLf, vitri1 + 1)
                    vitri1 = s.IndexOf(vbCrLf, vitri1 + 1)
                    vitri2 = s.IndexOf(vbCrLf, vitri1 + 1)
                    obj = s.Substring(vitri1 + vbCrLf.Length, vitri2 - vitri1 - vbCrLf.Length)
                    obj = LayThongTinCongTrinh(obj)
                End If
            End If
            obj = "Thông tin công trình: " & vbCrLf & obj
            Dim vMoRong00 As String = vThongTinCongTrinh & obj & vbCrLf

            ' Each setting is read as the text from its key up to "`", and the value is the last
            ' "~" piece. For example, "Combo~CBTINH~x~Y`" gives "Y". A missing key yields a single
            ' empty piece, so the value prints blank and nothing throws.
            obj = GetString(s, "Combo~CBTINH~", "`")
            Dim o() As String = Split(obj, "~")
            obj = "Tên tỉnh: " & ABC2Uni(o(o.Length - 1))
            Dim vTenTinh As String = vMoRong00 & obj & vbCrLf

            obj = GetString(s, "Combo~CBDONGIA~", "`")
            o = Split(obj, "~")
            obj = "Đơn giá: " & o(o.Length - 1)
            Dim vDonGia As String = vTenTinh & obj & vbCrLf

            obj = GetString(s, "Combo~CBTINHLAIDG~", "`")
            o = Split(obj, "~")
            obj = "Tính lại đơn giá theo: " & o(o.Length - 1)
            Dim vTinhLaiDonGia As String = vDonGia & obj & vbCrLf

            obj = GetString(s, "Check~CHKHIENKICHTHUOC~", "`")
            o = Split(obj, "~")
            obj = "Hiện kích thước (Dài - rộng - cao): " & o(o.Length - 1)
            Dim vHienKichThuoc As String = vTinhLaiDonGia & obj & vbCrLf

            obj = GetString(s, "Check~CHKINDGKL~", "`")
            o = Split(obj, "~")
            obj = "Có in DGKL: " & o(o.Length - 1)
            Dim vInDGKL As String = vHienKichThuoc & obj & vbCrLf

            obj = GetString(s, "Check~CHKBUNL", "`")
            o = Split(obj, "~")
            obj = "Tự động tính giá ca máy: " & o(o.Length - 1)
            Dim vTuDong As String = vInDGKL & obj & vbCrLf

            ':::Tiên lượng đầu tiên
            obj = GetString(s, "Dong tien luong dau tien :", vbCrLf)
            ' Unlike the Combo/Check keys, a missing "Dong tien luong dau tien :" line makes this
            ' Substring throw. The same applies to the next key.
            obj = obj.Substring("Dong tien luong dau tien :".Length)
            obj = "Dòng Tiên lượng đầu tiên: " & obj
            Dim vTLDauTien As String = vTuDong & obj & vbCrLf

            ':::Tiên lượng cuối cùng
            obj = GetString(s, "Dong tien luong cuoi cung :", vbCrLf)
            obj = obj.Substring("Dong tien luong cuoi cung :".Length)
            obj = "Dòng Tiên lượng cuối cùng: " & obj
            Dim vTLCuoiCung As String = vTLDauTien & obj & vbCrLf

            '::Làm tròn số học
            obj = "Làm tròn số học" & vbCrLf & ThongTinLamTronSoHoc(s)
            Dim vLamTronSoHoc As String = vTLCuoiCung & obj & vbCrLf
            ':::Hệ số chi phí hạng mục
            obj = "Hệ số chi phí hạng mục" & vbCrLf & LayHSCPHangMuc(s)
            Dim vHSCPHangMuc As String = vLamTronSoHoc & obj & vbCrLf

            ' The record block starts at the line after "Cot tien luong cuoi cung :" and ends one
            ' character before "Dong He thong cuoi cung :". If either marker is missing, vitri1
            ' stays -1 or vitri2 becomes -2, the check below fails, and the section is empty.
            vitri1 = s.IndexOf("Cot tien luong cuoi cung :")
            If vitri1 >= 0 Then
                vitri1 = s.IndexOf(vbCrLf, vitri1 + 1)
                vitri1 = vitri1 + vbCrLf.Length
            End If
            vitri2 = s.IndexOf("Dong He thong cuoi cung :")
            vitri2 = vitri2 - 1
            If vitri1 >= 0 And vitri2 > vitri1 Then
                obj = s.Substring(vitri1, vitri2 - vitri1)
                obj = GetTLData(obj, Is2008Version)
            Else
                obj = ""
            End If
            ' GetStandard_HCE finds the records by this exact "[TLData]" & vbCrLf marker, so the
            ' marker must stay the last thing in the report and appear nowhere earlier.
            Return vHSCPHangMuc & vbCrLf & "[TLData]" & vbCrLf & obj
        Catch ex As Exception
            ' The exception is reported and then swallowed; the caller only sees the empty string.
            Report(ex, "HCEFile.G8Reader.Read", "", Nothing)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Each list is split into items on sp_oVatTu and each item into fields on "~". Each item is
    ''' rewritten as "&lt;&gt;" fields with a type tag, the items are joined by "|", and the three
    ''' lists are joined by "®". An empty list stays "", so the result always has two "®"
    ''' separators.
    ''' </summary>
    Friend Function RepairVTs(ByVal VLs As String, ByVal NCs As String, ByVal Ms As String) As String
        Dim arr(), arr1() As String
        If VLs <> "" Then
            arr = Split(VLs, sp_oVatTu)
            VLs = ""
            For i As Integer = 0 To arr.Length - 1
                If arr(i) <> "" Then
                    arr1 = Split(arr(i), "~")
                    ' VL items need at least 10 fields because field 9 picks "P" when it is "0"
                    ' and "C" otherwise. For example, "a~b~c~2~x~3~10~5~y~0" becomes
                    ' "a<>b<>c<>VL<>P<>2<>3<>10<>15<>". The last number is computed with + before
                    ' the & concatenation, so fields 6 and 7 are added as numbers.
                    arr(i) = arr1(0) & "<>" & arr1(1) & "<>" & arr1(2) & "<>VL<>" & IIf(arr1(9) = "0", "P", "C") & "<>" & ToDbl(arr1(3), 0) & "<>" & ToDbl(arr1(5), 0) &
                        "<>" & ToDbl(arr1(6), 0) & "<>" & ToDbl(arr1(6), 0) + ToDbl(arr1(7), 0) & "<>"
                End If
                ' Empty items are still appended, which leaves an empty slot between pipes. The
                ' "|" added before the first item is removed after the loop.
                VLs &= "|" & arr(i)
            Next
            If VLs <> "" Then VLs = VLs.Substring(1)
        End If

        If NCs <> "" Then
            arr = Split(NCs, sp_oVatTu)
            NCs = ""
            For i As Integer = 0 To arr.Length - 1
                If arr(i) <> "" Then
                    arr1 = Split(arr(i), "~")
                    ' NC items need at least eight fields and are always tagged "C". The number
                    ' layout is the same as for VL items.
                    arr(i) = arr1(0) & "<>" & arr1(1) & "<>" & arr1(2) & "<>NC<>C<>" & ToDbl(arr1(3), 0) & "<>" & ToDbl(arr1(5), 0) &
                        "<>" & ToDbl(arr1(6), 0) & "<>" & ToDbl(arr1(6), 0) + ToDbl(arr1(7), 0) & "<>"
                End If
                NCs &= "|" & arr(i)
            Next
            If NCs <> "" Then NCs = NCs.Substring(1)
        End If

        If Ms <> "" Then
            arr = Split(Ms, sp_oVatTu)
            Ms = ""
            For i As Integer = 0 To arr.Length - 1
                If arr(i) <> "" Then
                    arr1 = Split(arr(i), "~")
                    ' M items follow the NC layout with the tag "M".
                    arr(i) = arr1(0) & "<>" & arr1(1) & "<>" & arr1(2) & "<>M<>C<>" & ToDbl(arr1(3), 0) & "<>" & ToDbl(arr1(5), 0) &
                        "<>" & ToDbl(arr1(6), 0) & "<>" & ToDbl(arr1(6), 0) + ToDbl(arr1(7), 0) & "<>"
                End If
                Ms &= "|" & arr(i)
            Next
            If Ms <> "" Then Ms = Ms.Substring(1)
        End If

        Return VLs & "®" & NCs & "®" & Ms
    End Function
End Module
End Namespace
