' Turns a compressed estimate file into a compressed table of delimited rows. The file is read,
' and each key in AppMain.DAPs is tried for decompression until one gives more than two bytes. The
' bytes are then decoded as UTF-8. The text is narrowed in steps: first to the part after
' sp_iDuAn, then to the part after sp_iCongTrinh (or after the "GetHMInfos" fallback), and then it
' is split into item blocks on sp_oHangMuc. FillTLLineFromHMStr appends the rows for each block to
' one shared DataString. The result is UTF-8 encoded and compressed with the key from
' FenveVia.Paende.PAEnde.GS. A missing file, a failed decompression or a missing section returns
' Nothing.
Namespace DCR
Module mGetStandard_ETA

#Region "Tao DAC Standard for File"
    Friend sp_iCell_Telraren As String = Chr(&H96) & Chr(&HB9)
    Friend Function GetStandard_ETA(ByVal [file] As String) As Byte()
        If Not IO.File.Exists([file]) Then Return Nothing

        Dim data As Byte() = IO.File.ReadAllBytes([file])
        If data Is Nothing Then Return Nothing

        Dim bytedecompress As Byte() = Nothing
        ' Each attempt gets its own clone of the raw bytes. The loop stops at the first result
        ' longer than two bytes. If no key qualifies, the last attempt's result is left in place,
        ' and the checks below reject it when it is Nothing or shorter than three bytes.
        For i As Integer = 0 To AppMain.DAPs.Length - 1
            bytedecompress = FenveVia.Compression.CompressFuns.DecompressByte(CType(data.Clone, Byte()), AppMain.DAPs(i))
            If bytedecompress IsNot Nothing Then If bytedecompress.Length > 2 Then Exit For
        Next
        If bytedecompress Is Nothing Then Return Nothing
        If bytedecompress.Length < 3 Then Return Nothing
        data = CType(bytedecompress.Clone, Byte())
        GC.SuppressFinalize(bytedecompress) : bytedecompress = Nothing
        If data Is Nothing Then Return Nothing

        Dim str As String = System.Text.Encoding.UTF8.GetString(data)
        data = Nothing
        If str = "" Then Return Nothing

        ' Only the text between the first and second sp_iDuAn markers is kept. Fewer than two
        ' parts means the marker is absent.
        Dim str1 As String() = Split(str, BrameNix.ConstDefinition.sp_iDuAn)
        If str1.Length < 2 Then Return Nothing
        str = str1(1)
        If str = "" Then Return Nothing

        str1 = Split(str, BrameNix.ConstDefinition.sp_iCongTrinh)
        ' If sp_iCongTrinh is not found, the text is split on the literal "GetHMInfos". With
        ' exactly two parts, the last two characters of the first part are dropped, and the key is
        ' put back at the start of the second part so the item data keeps its leading entry.
        If str1.Length = 1 Then
            '--Tương thích ngược giữa 2 phiên bản
            str1 = Split(str, "GetHMInfos")
            If str1.Length = 2 Then
                str1(0) = str1(0).Substring(0, str1(0).Length - 2)
                str1(1) = "GetHMInfos" & str1(1)
            End If
        End If
        If str1.Length < 2 Then Return Nothing
        str = str1(1)
        If str = "" Then Return Nothing

        '------Đoạn dữ liệu dự toán
        str1 = Split(str, BrameNix.ConstDefinition.sp_oHangMuc)
        Dim DataString As String = ""
        For i As Integer = 0 To str1.Length - 1
            FillTLLineFromHMStr(DataString, str1(i))
        Next

        '-------------------------------------------------------------------
        Return FenveVia.Compression.CompressFuns.CompressByte(System.Text.Encoding.UTF8.GetBytes(DataString), FenveVia.Paende.PAEnde.GS(""))

    End Function

    ''' <summary>
    ''' Empty text returns "" without building a Range. Otherwise a Range loads its state from the
    ''' serialized cell through FromStr(1, 1, ...), and its Value is returned as a string, with ""
    ''' passed as the ToStr fallback.
    ''' </summary>
    Private Function GetCellText(ByVal CellStr As String) As String
        If CellStr = "" Then Return ""
        Dim a As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
        a.FromStr(1, 1, CellStr)
        Return BrameNix.Converts.ToStr(a.Value, "")
    End Function
    ''' <summary>
    ''' Điền dữ liệu thông tin công trình, hạng mục vào chuỗi kết xuất. Chỉ duy nhất 1 hạng mục
    ''' </summary>
    Private Function FillTLLineFromHMStr(ByRef str As String, ByVal HMStr As String) As Boolean
        ' str is the shared accumulator passed ByRef. The function returns True only when at least
        ' one data row with 24 or more fields was appended.
        If HMStr = "" Then Return False

        Dim str1() As String
        ' The item is split into info entries on sp_oHMInfos, and each entry into key and value on
        ' sp_iHMInfos. The value of the first entry keyed "_TLData.DataClass" is kept as the row
        ' data.
        Dim str2() As String = Split(HMStr, BrameNix.ConstDefinition.sp_oHMInfos)
        Dim str3 As String = ""
        For i As Integer = 0 To str2.Length - 1
            str1 = Split(str2(i), BrameNix.ConstDefinition.sp_iHMInfos)
            If str1.Length >= 2 Then
                If str1(0) = "_TLData.DataClass" Then
                    str3 = str1(1)
                    Exit For
                End If
            End If
        Next

        ' The item name is taken from the first info entry: the text before its first sp_iDataRow,
        ' split on sp_iHMInfos, keeping the second part. When that part is missing, "Hạng mục 1"
        ' is used.
        str2 = Split(str2(0), BrameNix.ConstDefinition.sp_iDataRow)
        str2 = Split(str2(0), BrameNix.ConstDefinition.sp_iHMInfos)

        ' The header row has 16 fields: "HM", the name, six empty fields, five zeros and three
        ' ones. This matches the 16 fields of each data row (8 texts, 5 prices, 3 ratios) and of
        ' the THM row.
        Dim str4 As String = "HM" & BrameNix.ConstDefinition.sp_iDataRow
        If str2.Length >= 2 Then
            str4 &= str2(1) & BrameNix.ConstDefinition.sp_iDataRow
        Else
            str4 &= "Hạng mục 1" & BrameNix.ConstDefinition.sp_iDataRow     '0 - Ten HM
        End If
        str4 &= BrameNix.ConstDefinition.sp_iDataRow 'Ma HM
        str4 &= BrameNix.ConstDefinition.sp_iDataRow ' '2 - Ma
        str4 &= BrameNix.ConstDefinition.sp_iDataRow ' '3 - DVT
        str4 &= BrameNix.ConstDefinition.sp_iDataRow ' '4 - Quy cach
        str4 &= BrameNix.ConstDefinition.sp_iDataRow ' '5 - Xuat su
        str4 &= BrameNix.ConstDefinition.sp_iDataRow ' '6 - Hao phi vat tu
        str4 &= "0" & BrameNix.ConstDefinition.sp_iDataRow ' Hao phi xe may
        str4 &= "0" & BrameNix.ConstDefinition.sp_iDataRow & "0" & BrameNix.ConstDefinition.sp_iDataRow '10 - don gia vat lieu (DameInput + DieuChinh)
        str4 &= "0"    '9 - OpName
        str4 &= BrameNix.ConstDefinition.sp_iDataRow & "0" & BrameNix.ConstDefinition.sp_iDataRow '9 - OpDef_CodeNote, OpDef_ConFix --Use for Khac MTC
        str4 &= "1" & BrameNix.ConstDefinition.sp_iDataRow ' '16 - KL thi cong
        str4 &= "1" & BrameNix.ConstDefinition.sp_iDataRow ' '17 - Ty le ngay cong
        str4 &= "1"       '16 - KL nghiem thu

        ' The header is appended before the DataClass check. An item with no DataClass therefore
        ' still leaves an HM row, but returns False.
        str &= BrameNix.ConstDefinition.sp_oDataRow & str4

        Dim DataAdded As Boolean = False
        If str3 = "" Then Return False
        ' Without any sp_iDataRow in the data, neither data rows nor the THM row are written.
        If str3.Contains(BrameNix.ConstDefinition.sp_iDataRow) Then
            str2 = Split(str3, BrameNix.ConstDefinition.sp_oDataRow)
            Dim XYZ As Integer = 0
            For i As Integer = 0 To str2.Length - 1
                str1 = Split(str2(i), BrameNix.ConstDefinition.sp_iDataRow)
                XYZ = XYZ
                ' Rows with fewer than 24 fields are skipped. Fields 0, 1, 5, 11 and 17–20 are
                ' never copied. "Ñ" in the code field becomes "*".
                If str1.Length >= 24 Then
                    '------------------Them dong tranh MTC--------------------
                    str4 = GetCellText(str1(2)).Replace("Ñ", "*") & BrameNix.ConstDefinition.sp_iDataRow
                    str4 &= GetCellText(str1(3)) & BrameNix.ConstDefinition.sp_iDataRow
                    str4 &= GetCellText(str1(4)) & BrameNix.ConstDefinition.sp_iDataRow
                    str4 &= GetCellText(str1(6)) & BrameNix.ConstDefinition.sp_iDataRow
                    str4 &= GetCellText(str1(7)) & BrameNix.ConstDefinition.sp_iDataRow
                    str4 &= GetCellText(str1(8)) & BrameNix.ConstDefinition.sp_iDataRow
                    str4 &= GetCellText(str1(9)) & BrameNix.ConstDefinition.sp_iDataRow
                    str4 &= GetCellText(str1(10)) & BrameNix.ConstDefinition.sp_iDataRow
                    '-------------------Don gia: _Datainput + _dieuChinhDA
                    str4 &= BrameNix.Converts.ToDbl(GetCellText(str1(12)), 0) & BrameNix.ConstDefinition.sp_iDataRow
                    str4 &= BrameNix.Converts.ToDbl(GetCellText(str1(13)), 0) & BrameNix.ConstDefinition.sp_iDataRow
                    str4 &= BrameNix.Converts.ToDbl(GetCellText(str1(14)), 0) & BrameNix.ConstDefinition.sp_iDataRow
                    str4 &= BrameNix.Converts.ToDbl(GetCellText(str1(15)), 0) & BrameNix.ConstDefinition.sp_iDataRow
                    str4 &= BrameNix.Converts.ToDbl(GetCellText(str1(16)), 0) & BrameNix.ConstDefinition.sp_iDataRow

                    str4 &= BrameNix.Converts.ToDbl(GetCellText(str1(21)), 1) & BrameNix.ConstDefinition.sp_iDataRow   'Giá trị này có
                    str4 &= BrameNix.Converts.ToDbl(GetCellText(str1(22)), 1) & BrameNix.ConstDefinition.sp_iDataRow   'xác định công việc thêm, bớt
                    str4 &= BrameNix.Converts.ToDbl(GetCellText(str1(23)), 1)  '23-Tỷ lệ nghiệm thu (Cong_nThu)

                    str &= BrameNix.ConstDefinition.sp_oDataRow & str4

                    DataAdded = True
                End If
            Next

            '------------------Them TongHM--------------------
            str4 = "THM" & BrameNix.ConstDefinition.sp_iDataRow  'Type ID
            ' The THM total row follows the data rows and is written even when no row qualified,
            ' in which case DataAdded stays False.
            str4 &= "CỘNG HẠNG MỤC" & BrameNix.ConstDefinition.sp_iDataRow  '0
            str4 &= BrameNix.ConstDefinition.sp_iDataRow  '1 - Ma NC
            str4 &= BrameNix.ConstDefinition.sp_iDataRow  '2 - Ma MTC
            str4 &= BrameNix.ConstDefinition.sp_iDataRow  '3 - Don vi tinh
            str4 &= BrameNix.ConstDefinition.sp_iDataRow  '4 - Quy cách
            str4 &= BrameNix.ConstDefinition.sp_iDataRow  '5 - Xuất xứ
            str4 &= BrameNix.ConstDefinition.sp_iDataRow  '6 - Hệ số VL
            str4 &= "0" & BrameNix.ConstDefinition.sp_iDataRow
            str4 &= "0" & BrameNix.ConstDefinition.sp_iDataRow
            str4 &= "0" & BrameNix.ConstDefinition.sp_iDataRow
            str4 &= "0" & BrameNix.ConstDefinition.sp_iDataRow
            str4 &= "0" & BrameNix.ConstDefinition.sp_iDataRow
            str4 &= "1" & BrameNix.ConstDefinition.sp_iDataRow
            str4 &= "1" & BrameNix.ConstDefinition.sp_iDataRow
            str4 &= "1"
            'tro ngai phu, Cong tac do, Mo nen dat

            str &= BrameNix.ConstDefinition.sp_oDataRow & str4

        End If
        Return DataAdded
    End Function
#End Region
End Module
End Namespace
