' Converts a project file into a compressed list of 16-field rows. The bytes come from
' ZendariaFileIO.ReadFile; if that gives Nothing, the raw file is decompressed with each password
' in AppMain.DAPs in turn. The text is cut down to the part after sp_iDuAn and then after
' sp_iCongTrinh, or after "GetHMInfos" when that separator is absent. Each sp_oHangMuc segment
' then goes to FillTLLineFromHMStr, which appends rows to one shared string. The result is UTF-8
' encoded and compressed with the same key as the ETAX output.
Imports System.IO

Imports Zendaria.Zendaria.WelroVan
Imports Zendaria.Zendaria.Compression

Imports Zendaria.Zendaria

Imports Zendaria.MiraLio.ZendariaFileIO

Namespace DCR
Friend Module mGetStandard_TELRAREN
  ''' <summary>
  ''' Kept between calls. After the fallback loop it holds the password that worked, or the last one
  ''' tried, and the next call passes it to ReadFile.
  ''' </summary>
  Private DAPass As String = ""


  Friend sp_iCell_Telraren As String = Chr(150) & Chr(185)


  Friend Function GetStandard_TELRAREN(ByVal [file] As String) As Byte()
    If IO.File.Exists([file]) = False Then Return Nothing

    Dim data() As Byte = ZendariaFileIO.ReadFile([file], DAPass, False, "")
    If data Is Nothing Then
      data = IO.File.ReadAllBytes([file])
      If data Is Nothing Then
        Return Nothing
      Else
        Dim ddata() As Byte = Nothing
        For i As Integer = 0 To AppMain.DAPs.Length - 1
          DAPass = AppMain.DAPs(i)
          ' Each attempt works on its own copy of the raw bytes. The loop stops at the first
          ' result longer than 3 bytes. If no attempt succeeds, ddata keeps the final attempt's
          ' result, which is checked below.
          ddata = CompressFuns.DecompressByte(data.Clone, DAPass, Nothing)
          If Not (ddata Is Nothing) AndAlso (ddata.Length > 3) Then
            Exit For
          End If
        Next
        If ddata Is Nothing Then Return Nothing
        If ddata.Length < 3 Then Return Nothing
        data = ddata.Clone
        ddata = Nothing
      End If
    End If

    Dim FileString As String = System.Text.Encoding.UTF8.GetString(data)
    data = Nothing
    If FileString = "" Then Return Nothing

    ' strTemp(1) is the text between the first and second sp_iDuAn, or everything after the first
    ' one if it occurs only once.
    Dim strTemp() As String = Split(FileString, AppMain.sp_iDuAn)
    If strTemp.Length < 2 Then Return Nothing
    FileString = strTemp(1)
    If FileString = "" Then Return Nothing

    strTemp = Split(FileString, AppMain.sp_iCongTrinh)
    ' When "GetHMInfos" occurs exactly once, two characters are dropped from the end of the text
    ' before it. The marker is then put back at the start of the second part, so the item text
    ' begins with it.
    If strTemp.Length = 1 Then
      strTemp = Split(FileString, "GetHMInfos")
      If strTemp.Length = 2 Then
        strTemp(0) = strTemp(0).Substring(0, strTemp(0).Length - 2)
        strTemp(1) = "GetHMInfos" & strTemp(1)
      End If
    End If
    If strTemp.Length < 2 Then Return Nothing
    FileString = strTemp(1)
    If FileString = "" Then Return Nothing

    ' Every row appended later is prefixed with AppMain.sp_oDataRow, so newstr starts with that
    ' separator.
    strTemp = Split(FileString, AppMain.sp_oHangMuc)
    Dim newstr As String = ""
    For i As Integer = 0 To strTemp.Length - 1
      FillTLLineFromHMStr(newstr, strTemp(i))
    Next i


    Dim bt() As Byte = System.Text.Encoding.UTF8.GetBytes(newstr)
    Return CompressFuns.CompressByte(bt, "ajs85asd09asadjasd")
  End Function

  ''' <summary>
  ''' Parses the serialized cell into a temporary Range at row 1, column 1 and returns its value as
  ''' text, falling back to "".
  ''' </summary>
  Private Function GetCellText(ByVal CellStr As String) As String
    If CellStr = "" Then Return ""

    Dim rng As New Range(-1, -1, 0, 0)
    rng.FromStr(1, 1, CellStr)
    Return Converts.ToStr(rng.Value, "")
  End Function

  ''' <summary>
  ''' Appends to str an "HM" header row, one row for each usable data row and a "THM" total row.
  ''' Returns True only if at least one data row was written. When no _TLData.DataClass text
  ''' containing sp_iDataRow is found, only the header is appended.
  ''' </summary>
  Private Function FillTLLineFromHMStr(ByRef str As String, ByVal HMStr As String) As Boolean
    If HMStr = "" Then Return False
    Dim strTemp() As String = Split(HMStr, AppMain.sp_oHMInfos)

    Dim TLDatas() As String
    Dim TLString As String = ""
    For i As Integer = 0 To strTemp.Length - 1
      TLDatas = Split(strTemp(i), AppMain.sp_iHMInfos)
      If TLDatas.Length < 2 Then Continue For
      If TLDatas(0) = "_TLData.DataClass" Then
        TLString = TLDatas(1)
        Exit For
      End If
    Next i
    ' The item name is the second sp_iHMInfos field of the first info entry, taken from before its
    ' first sp_iDataRow. If there is no such field, "Hạng mục 1" is used.
    strTemp = Split(strTemp(0), AppMain.sp_iDataRow)
    strTemp = Split(strTemp(0), AppMain.sp_iHMInfos)

    Dim lineStr As String
    ' The header and total rows have the same 16 fields as a data row: a marker, a text, six empty
    ' fields, five "0" and three "1".
    lineStr = "HM" & AppMain.sp_iDataRow
    If strTemp.Length >= 2 Then
      lineStr = lineStr & strTemp(1) & AppMain.sp_iDataRow
    Else
      lineStr = lineStr & "Hạng mục 1" & AppMain.sp_iDataRow
    End If
    lineStr = lineStr & AppMain.sp_iDataRow    'Mã VT
    lineStr = lineStr & AppMain.sp_iDataRow    'Đơn vị
    lineStr = lineStr & AppMain.sp_iDataRow    'Đơn giá
    lineStr = lineStr & AppMain.sp_iDataRow    'Giá VC
    lineStr = lineStr & AppMain.sp_iDataRow    'Mã ĐM
    lineStr = lineStr & AppMain.sp_iDataRow    'Tên công việc

    lineStr = lineStr & "0" & AppMain.sp_iDataRow    'Mã son
    lineStr = lineStr & "0" & AppMain.sp_iDataRow    'THK
    lineStr = lineStr & "0" & AppMain.sp_iDataRow    'THH
    lineStr = lineStr & "0" & AppMain.sp_iDataRow    'Khoi luong
    lineStr = lineStr & "0" & AppMain.sp_iDataRow    'ToChucCongVu

    lineStr = lineStr & "1" & AppMain.sp_iDataRow    'k1
    lineStr = lineStr & "1" & AppMain.sp_iDataRow    'k2
    lineStr = lineStr & "1"    'Đặc biệt


    str = str & AppMain.sp_oDataRow & lineStr
    Dim ret As Boolean = False


    If TLString = "" Then Return False
    If TLString.Contains(AppMain.sp_iDataRow) = False Then Return False

    strTemp = Split(TLString, AppMain.sp_oDataRow)
    For i As Integer = 0 To strTemp.Length - 1
      Dim dataRow() As String
      dataRow = Split(strTemp(i), AppMain.sp_iDataRow)
      ' A row needs at least 24 fields because index 23 is read. Fields 0, 1, 5, 11 and 17 to 20
      ' are not copied.
      If dataRow.Length < 24 Then Continue For
      lineStr = GetCellText(dataRow(2)).Replace("Ñ", "*") & AppMain.sp_iDataRow   'Mã VT
      lineStr = lineStr & GetCellText(dataRow(3)) & AppMain.sp_iDataRow    'Đơn vị
      lineStr = lineStr & GetCellText(dataRow(4)) & AppMain.sp_iDataRow    'Đơn giá
      lineStr = lineStr & GetCellText(dataRow(6)) & AppMain.sp_iDataRow    'Giá VC
      lineStr = lineStr & GetCellText(dataRow(7)) & AppMain.sp_iDataRow    'Mã ĐM
      lineStr = lineStr & GetCellText(dataRow(8)) & AppMain.sp_iDataRow    'Tên công việc

      lineStr = lineStr & GetCellText(dataRow(9)) & AppMain.sp_iDataRow    'Mã son
      lineStr = lineStr & GetCellText(dataRow(10)) & AppMain.sp_iDataRow    'THK
      ' Numeric fields go through Converts.ToDbl with a default of 0. The last three fields use a
      ' default of 1 instead.
      lineStr = lineStr & Converts.ToDbl(GetCellText(dataRow(12)), 0) & AppMain.sp_iDataRow    'THH
      lineStr = lineStr & Converts.ToDbl(GetCellText(dataRow(13)), 0) & AppMain.sp_iDataRow    'Khoi luong
      lineStr = lineStr & Converts.ToDbl(GetCellText(dataRow(14)), 0) & AppMain.sp_iDataRow    'ToChucCongVu

      lineStr = lineStr & Converts.ToDbl(GetCellText(dataRow(15)), 0) & AppMain.sp_iDataRow    'k1
      lineStr = lineStr & Converts.ToDbl(GetCellText(dataRow(16)), 0) & AppMain.sp_iDataRow    'k2
      lineStr = lineStr & Converts.ToDbl(GetCellText(dataRow(21)), 1) & AppMain.sp_iDataRow    'Đặc biệt
      lineStr = lineStr & Converts.ToDbl(GetCellText(dataRow(22)), 1) & AppMain.sp_iDataRow    'vat tu
      lineStr = lineStr & Converts.ToDbl(GetCellText(dataRow(23)), 1)
      str = str & AppMain.sp_oDataRow & lineStr
      ret = True
    Next i

    lineStr = "THM" & AppMain.sp_iDataRow    'dòng tổng hạng mục
    lineStr = lineStr & "CỘNG HẠNG MỤC" & AppMain.sp_iDataRow    'Diễn giải
    lineStr = lineStr & AppMain.sp_iDataRow    'Đơn vị
    lineStr = lineStr & AppMain.sp_iDataRow    'Mã ĐM
    lineStr = lineStr & AppMain.sp_iDataRow    'Đơn giá
    lineStr = lineStr & AppMain.sp_iDataRow    'Giá VC
    lineStr = lineStr & AppMain.sp_iDataRow    'Mã ĐM
    lineStr = lineStr & AppMain.sp_iDataRow    'Tên công việc

    lineStr = lineStr & "0" & AppMain.sp_iDataRow    'Mã son
    lineStr = lineStr & "0" & AppMain.sp_iDataRow    'THK
    lineStr = lineStr & "0" & AppMain.sp_iDataRow    'THH
    lineStr = lineStr & "0" & AppMain.sp_iDataRow    'Khoi luong
    lineStr = lineStr & "0" & AppMain.sp_iDataRow    'ToChucCongVu

    lineStr = lineStr & "1" & AppMain.sp_iDataRow    'k1
    lineStr = lineStr & "1" & AppMain.sp_iDataRow    'k2
    lineStr = lineStr & "1"    'Đặc biệt

    str = str & AppMain.sp_oDataRow & lineStr
    Return ret
  End Function
End Module
End Namespace
