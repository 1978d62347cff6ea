' Reads and writes licensing data kept in numbered 512-character blocks of a hardware key reached
' through the SDX_ functions. Every access follows the same order: SDX_Find, SDX_Open with UID()
' and aPublic.HID, SDX_Read or SDX_Write, then SDX_Close on the returned handle. A block holds a
' three-hex-digit length followed by text encrypted with the module's shared passPhrase and
' initVector. DoDeCrypt may replace that pair, and later EnCrypt calls reuse it. _Check turns
' block 0 into edition, dates and limits held in shared state, ReadTime and WriteTime use block 4,
' and CustomerInfo uses block 2. _CheckUpdateKC fetches new block text from a web service and
' writes it to blocks 0 and 1.
Imports System.IO
Imports System.Xml.XPath
Imports System.Text
Imports FenveVia.EEr
Imports FenveVia.mIOKC
Imports FenveVia.Paende
Imports FenveVia.Zendaria.RijndaelEnhanced.mRijndaelEnhanced

Partial Public Module mChecks
  ' RijndaelEnhanced.mRijndaelEnhanced
  Private cipherText As String = PAEnde.GS("")
  ''' <summary>
  ''' The passphrase and vector change at run time: DoDeCrypt overwrites them when a decryption
  ''' fails, so WriteTime and _CustomerInfo_SET encrypt with whichever pair last decrypted.
  ''' </summary>
  Private passPhrase As String = PAEnde.GS("")
  Private initVector As String = PAEnde.GS("")
  '==============================================
  Private ndKC(4) As String
  Private BlockHIDs As String = ""
  ''' <summary>
  ''' A property setter cannot return a value, so CustomerInfo's setter leaves the write outcome
  ''' here; it starts as True.
  ''' </summary>
  Public _CustomerInfo_SET_Result As Boolean = True
  '
  Private Function DoDeCrypt(ByVal str As String) As String
    Dim s As String = ""
    Try
      s = DeCrypt(str, passPhrase, initVector)
    Catch ex As Exception
      Try
        ' This attempt depends on aPublic.HexHID, so it only matches a key after SDX_Open has
        ' filled aPublic.HID.
        passPhrase = PAEnde.GS("") & aPublic.HexHID
        initVector = PAEnde.GS("")
        s = DeCrypt(str, passPhrase, initVector)
      Catch ex1 As Exception
        Try
          passPhrase = PAEnde.GS("")
          initVector = PAEnde.GS("")
          s = DeCrypt(str, passPhrase, initVector)
        Catch ex2 As Exception
          Return "Err"
        End Try
      End Try
    End Try
    Return s
  End Function
  '
  Public Function rblfmnw(ByVal bix As Byte, ByVal hdl As Integer) As String
    Return _ReadBlock(bix, hdl)
  End Function
  '
  Private Function _ReadBlock(ByVal bix As Byte, ByVal hdl As Integer) As String
    Try
      ' SDX_Read is given a 512-character buffer, and the code then parses that buffer as the
      ' block contents.
      Dim BlockData As String = New String(Chr(&H0), 512)
      '
      Dim rc As Integer = SDX_Read(hdl, bix, BlockData)
      If rc < 0 Then
        Return ""
      End If
      If BlockData Is Nothing Then : Return "" : End If
      If BlockData.StartsWith(PAEnde.GS("")) Then : Return "" : End If

      Dim tmp As String = BlockData.Substring(0, 3)
      If tmp = "ÿÿÿ" Then
        Return ""
      End If

      Try : tmp = CInt("&H" & tmp) : Catch ex As Exception : Return "" : End Try

      If tmp = 0 Then
        Return ""
      End If
      ' If the stated length runs past the 512-character buffer, Substring throws and the Catch
      ' returns an empty string.
      BlockData = BlockData.Substring(3, tmp)

      ' Trailing "ÿ" padding is removed, up to 101 characters.
      If BlockData.EndsWith("ÿ") Then
        For tc As Integer = 0 To 100
          If Not BlockData.EndsWith("ÿ") Then Exit For
          BlockData = BlockData.Substring(0, BlockData.Length() - 1)
        Next
      End If

      Return BlockData
    Catch ex As Exception
      Report(ex, PAEnde.GS(""), "")
      Return ""
    End Try

  End Function
  '
  Public Function ghuikX() As Boolean
    Try
      aPublic.HID = 0
      Dim _rc As Integer = SDX_Find()
      If _rc > 0 Then
        _rc = SDX_Open(1, UID(), aPublic.HID)
        If _rc >= 0 Then
          SDX_Close(_rc)
          Return True
        End If
      End If
      Return False
    Catch ex As Exception
      Return False
    End Try
  End Function
  '
  Public Function stcuuuu() As String
    Return _Check()
  End Function

  ''' <summary>
  ''' Outside LAN, Internet and Free modes, decrypts block 0 and splits it on ";". Field 0 is a
  ''' marker, 1 the edition code, 2 and 3 the start and end dates, 4 an optional LAN computer count
  ''' and 7 an optional compressed list. Results go into shared fields (NgayBatDau, NgayKetThuc,
  ''' KyHieu, TenPhienBan, SoHM, SoCVMax, LANComputerCount, PassDGEs). The return is "OK", "Err", a
  ''' fixed prefix plus the end date, or the fixed text returned at CloseKey.
  ''' </summary>
  Private Function _Check() As String

    Dim hdl As Integer
    aPublic.HID = 0

    Dim ix As Integer = 0
    Dim rc As Integer

    If aPublic.IOMode = aPublic.IOModeEnum.LAN Then Return "OK"
    If aPublic.IOMode = aPublic.IOModeEnum.Internet Then Return "OK"
    If aPublic.IOMode = aPublic.IOModeEnum.Free Then Return "OK"

    ' When ShowMSG.txt exists in the application folder, each failure point shows a short code in
    ' a message box.
    Dim ShowMsg As Boolean = System.IO.File.Exists(AppPath() & "ShowMSG.txt")

    Try
      '
      PassDGEs = Nothing

      rc = SDX_Find()
      If rc <= 0 Then
        If ShowMsg Then : MsgBox("kc.f") : End If
        ' At CloseKey, the handle is closed only when hdl > 0. hdl keeps its default of 0 until
        ' SDX_Open succeeds.
        GoTo CloseKey
      End If

      rc = SDX_Open(1, UID(), aPublic.HID)
      If rc < 0 Then
        If ShowMsg Then : MsgBox("kc.o") : End If
        GoTo CloseKey
      End If

      hdl = rc
      ndKC(0) = rblfmnw(0, hdl)

      If ndKC(0) = "" Then
        If ShowMsg Then : MsgBox("kc.rbr") : End If

        GoTo CloseKey
      End If
      If ndKC(0) = PAEnde.GS("") Then
        If ShowMsg Then : MsgBox("kc.0rrr") : End If
        GoTo CloseKey
      End If


      Dim str_str_CN As String = DoDeCrypt(ndKC(0))

      ' A decryption failure returns "Err" rather than the CloseKey text, so the handle is closed
      ' here.
      If str_str_CN = "Err" Then
        If ShowMsg Then : MsgBox("kc.deerr") : End If

        SDX_Close(hdl)

        Return "Err"
      End If

      If str_str_CN = "" Then
        If ShowMsg Then : MsgBox("kc.semp") : End If

        GoTo CloseKey
      End If

      Dim strArr() As String = Split(str_str_CN, ";")

      ' With fewer than four fields there are not both a start and an end date.
      If strArr.Length < 4 Then
        If ShowMsg Then : MsgBox("kc.a4") : End If

        GoTo CloseKey
      End If

      ' Field 4 is optional; ToInt gives 0 when it is not a number.
      If strArr.Length >= 5 Then : LANComputerCount = BrameNix.Converts.ToInt(strArr(4), 0) : End If

      If strArr(0) <> PAEnde.GS("PA") Then
        If ShowMsg Then : MsgBox("kc.sx234") : End If

        GoTo CloseKey
      End If
      '
      NgayBatDau = BrameNix.DateTime.mDateTime.FixDateTime2(strArr(2))
      NgayKetThuc = BrameNix.DateTime.mDateTime.FixDateTime2(strArr(3))

      KyHieu = strArr(1)
      ' The edition code picks the edition name and the SoHM and SoCVMax limits; for example, the
      ' second case sets 2000 and 1,000,000. In the fourth case the end date is recomputed from
      ' the start date, and the check returns "Err" once that date has passed. An unknown code
      ' ends at CloseKey.
      Select Case KyHieu
        Case PAEnde.GS("")
          TenPhienBan = PAEnde.GS("")
          SoHM = 10000000 'DO NOT CHANGE IT
          SoCVMax = 10000000 ' DO NOT CHANGE IT

        Case PAEnde.GS("")
          TenPhienBan = PAEnde.GS("")

          SoHM = 2000
          SoCVMax = 1000000

        Case PAEnde.GS("")
          TenPhienBan = PAEnde.GS("")
          SoHM = 1 'KhongHM
          SoCVMax = 200

        Case PAEnde.GS("")
          TenPhienBan = PAEnde.GS("")

          SoHM = 1000
          SoCVMax = 1000000 'khongcv

          NgayKetThuc = NgayBatDau.AddMonths(6)
          NgayKetThuc = NgayBatDau.AddDays(3)

          If NgayKetThuc < Now Then
            If ShowMsg Then : MsgBox("kc.76ui") : End If
            SDX_Close(hdl)
            Return "Err"

          End If
        Case Else
          If ShowMsg Then : MsgBox("kc.else") : End If
          GoTo CloseKey
      End Select

      ' If the end date is earlier than LastWriteTime_RenreDex(), the result is a fixed prefix
      ' plus the formatted end date, so a caller can show when the licence ran out.
      If NgayKetThuc < LastWriteTime_RenreDex() Then
        If ShowMsg Then : MsgBox("kc.lwt") : End If

        SDX_Close(hdl)

        Return PAEnde.GS("") & BrameNix.DateTime.mDateTime.FixDateTime(NgayKetThuc)
      End If

      ' Even with valid dates, a failed MatchThongTinPB() ends at CloseKey.
      If Not MatchThongTinPB() Then
        If ShowMsg Then : MsgBox("kc.match") : End If

        GoTo CloseKey
      End If

      ' Field 7 is decompressed with a fixed key, its outer ";" characters are trimmed and doubled
      ' ";" are collapsed before splitting. For example, ";a;;b;" becomes "a;b", giving PassDGEs
      ' {"a","b"}.
      If strArr.Length > 7 Then
        If strArr(7) <> "" Then

          str_str_CN = Compression.CompressFuns.DeCompressString(strArr(7), PAEnde.GS(""))
          If str_str_CN <> "" Then
            If str_str_CN.StartsWith(";") Then : str_str_CN = str_str_CN.Substring(1) : End If
            If str_str_CN.EndsWith(";") Then : str_str_CN = str_str_CN.Substring(0, str_str_CN.Length - 1) : End If
            str_str_CN = str_str_CN.Replace(";;", ";")
            PassDGEs = Split(str_str_CN, ";")
          End If
        End If
      End If

      SDX_Close(hdl)
      Return "OK"

CloseKey:
      If hdl > 0 Then : SDX_Close(hdl) : End If
      Return PAEnde.GS("")

    Catch ex As Exception
      Report(ex, PAEnde.GS(""), "")
      Return "Err"

    End Try

  End Function
  '
  Public Function ReCheck() As String
    Try
      aPublic.HID = 0
      If (aPublic.IOMode = aPublic.IOModeEnum.Local) Then
        Return _Check_Direct()
      Else
        If SoCVMax = 10000 Then Return "OK"
        Return _Check_Direct()
      End If
    Catch ex As Exception
      Return ""
    End Try
  End Function
  '
  Public Function Init_KCInfos() As String
    Return _Init_KCInfos()
  End Function

  '
  Public Function ReadTime() As Date
    Dim hdl As Integer = -1
    Dim ndx As Integer

    ' neu loi thi tra ra ngay bat dau
    Dim defTime As Date = NgayBatDau

    Try
      Dim rc As Integer
      Dim BlockData As String

      rc = SDX_Find()
      If rc < 0 Then
        Return defTime
      End If

      rc = SDX_Open(1, UID(), aPublic.HID)
      If rc < 0 Then
        Return defTime
      End If

      hdl = rc

      ndx = 4
      BlockData = New String(Chr(&H0), 512)


      rc = SDX_Read(hdl, ndx, BlockData)
      If rc < 0 Then
        Return defTime
      End If

      Dim hd As String = BlockData.Substring(0, 3)
      Try
        hd = CInt("&H" & hd)
      Catch ex As Exception
        Return defTime
      End Try

      ' This path has no "ÿÿÿ" test. An unwritten block fails the hex parse above and returns
      ' defTime.
      Dim sD As String = BlockData.Substring(3, hd)

      BlockData = DoDeCrypt(sD)
      If BlockData = "Err" Then
        Return defTime
      End If

      If BlockData = "" Then
        Return defTime
      End If

      If BlockData.Length <> 14 Then
        Return defTime
      End If

      defTime = BrameNix.DateTime.mDateTime.FixDateTime2(BlockData)

      If defTime < New Date(2012, 2, 5) Then
        Return NgayBatDau
      End If

      Return defTime

    Catch ex As Exception
      Report(ex, PAEnde.GS(""), "")
      Return defTime
    Finally
      If hdl >= 0 Then : SDX_Close(hdl) : End If
    End Try
  End Function

  ''' <summary>
  ''' Writes d to block 4 in the layout ReadTime expects: FixDateTime text, encrypted with the
  ''' current pair, then prefixed with its length. Call a reader first so that DoDeCrypt has chosen
  ''' the pair the key's other blocks use.
  ''' </summary>
  Public Function WriteTime(ByVal d As Date) As Boolean
    Dim hdl As Integer = -1
    Dim ndx As Integer
    '
    Try
      Dim rc As Integer

      rc = SDX_Find()
      If rc <= 0 Then
        Return False
      End If

      rc = SDX_Open(1, UID(), aPublic.HID)
      If rc < 0 Then
        Return False
      End If

      hdl = rc
      ndx = 4

      Dim s As String = BrameNix.DateTime.mDateTime.FixDateTime(d)
      s = EnCrypt(s, passPhrase, initVector)

      If s = "" Then
        Return False
      End If

      ' The length is left-padded to three hex digits; for example, a 44-character cipher text
      ' gives Hex "2C", stored as "02C".
      Dim bl As String = Hex(s.Length)
      If bl.Length = 1 Then
        bl = "00" & bl
      ElseIf bl.Length = 2 Then
        bl = "0" & bl
      End If
      s = bl & s

      rc = SDX_Write(hdl, ndx, s)
      Return rc >= 0

    Catch ex As Exception
      Report(ex, PAEnde.GS(""), "")
      Return False
    Finally
      If hdl >= 0 Then
        SDX_Close(hdl)
      End If
    End Try
  End Function
  '
  Public Property CustomerInfo() As CustomerInfos.cCustomerInfo
    Get
      Return _CustomerInfo_GET()
    End Get
    Set(ByVal value As CustomerInfos.cCustomerInfo)
      _CustomerInfo_SET_Result = _CustomerInfo_SET(value)
    End Set
  End Property
  '
  Private Function _CustomerInfo_GET() As CustomerInfos.cCustomerInfo
    Dim CI As New CustomerInfos.cCustomerInfo
    Dim hdl As Integer = -1
    Try
      Dim ndx As Integer
      Dim rc As Integer
      Dim BlockData As String

      rc = SDX_Find()
      If rc <= 0 Then
        Exit Try
      End If

      rc = SDX_Open(1, UID(), aPublic.HID)
      If rc < 0 Then
        Exit Try
      End If

      hdl = rc

      BlockData = rblfmnw(2, hdl)

      If BlockData = "" Then
        Exit Try
      End If

      BlockData = DoDeCrypt(BlockData)
      Dim strs() As String = Split(BlockData, sp_oDataRow)
      For Ix As Integer = 0 To strs.Length - 1
        If strs(Ix).Contains(sp_iDataRow) Then
          If strs(Ix).Contains("�") Then : SDX_Write(hdl, 2, PAEnde.GS("")) : strs(Ix) = "" : End If
          CI.CustomerInfoStr = strs(Ix)
          Exit For
        End If
      Next

    Catch ex As Exception
      Report(ex, PAEnde.GS(""), "")
    End Try
    '
    Try
      If hdl >= 0 Then : SDX_Close(hdl) : End If
    Catch ex As Exception
    End Try
    '
    Return CI
    '
  End Function
  '
  Private Function _CustomerInfo_SET(ByVal CI As CustomerInfos.cCustomerInfo) As Boolean
    Dim hdl As Integer = -1
    Try
      Dim ndx As Integer
      Dim rc As Integer
      Dim BlockData As String

      rc = SDX_Find()
      If rc <= 0 Then
        Return False
      End If

      rc = SDX_Open(1, UID(), aPublic.HID)
      If rc < 0 Then
        Return False
      End If

      hdl = rc

      BlockData = EnCrypt(CI.CustomerInfoStr & sp_oDataRow & Now.Ticks, passPhrase, initVector)
      If BlockData = "" Then
        Return False
      End If

      Dim bl As String = Hex(BlockData.Length)
      If bl.Length = 1 Then
        bl = "00" & bl
      ElseIf bl.Length = 2 Then
        bl = "0" & bl
      End If
      BlockData = bl & BlockData

      ' The prefixed text must fit the 512-character block; anything over 510 characters is
      ' refused with a message.
      If BlockData.Length > 510 Then
        MsgBox(PAEnde.GS(""), MsgBoxStyle.Exclamation)
        Return False
      End If

      rc = SDX_Write(hdl, 2, BlockData)
      Return rc >= 0

    Catch ex As Exception
      Report(ex, PAEnde.GS(""), "")
      Return False
    Finally
      If hdl >= 0 Then
        SDX_Close(hdl)
      End If
    End Try
  End Function
  '
  Public Function CheckUpdateKC() As String
    Return _CheckUpdateKC()
  End Function

  ''' <summary>
  ''' Needs aPublic.HID set by an earlier SDX_Open. It sends the HID, computer ID, computer name and
  ''' customer info through EnCryptQS to a fixed address with "kcu&amp;s=". Reply lines are: 0 the
  ''' echoed HID, 1 the server time, 2 the new block text, 3 a value that must not be empty, and 4 a
  ''' file name. The method returns "Updated", "End" when no key is found, or an empty string.
  ''' </summary>
  Private Function _CheckUpdateKC() As String
    Dim ShowMsg As Boolean = File.Exists(AppPath() & "ShowMSG.txt")
    Try
      If aPublic.HID = 0 Then Return ""

      Dim s As String = aPublic.HexHID & sp_oDataRow & ComputerID & sp_oDataRow & ComputerName & sp_oDataRow & CustomerInfo.CustomerInfoStr
      s = EnCryptQS(s)
      s = PAEnde.GS("") & "kcu&s=" & s

      Dim WC As New Net.WebClient
      Dim ms As Byte() = WC.DownloadData(s)
      s = ""
      If Not ms Is Nothing AndAlso ms.Length > 0 Then : s = System.Text.Encoding.UTF8.GetString(ms) : End If


      If s = "" Then
        If ShowMsg Then : MsgBox("cukc.s=''") : End If
        Return ""
      End If

      ' A reply with two to four lines makes a later Arr index throw, and the Catch returns an
      ' empty string.
      Dim Arr() As String = Split(s, vbCrLf)
      If Arr.Length = 1 Then
        Return ""
      End If

      ' Lines of the form name:value go into ss: the value is everything after the first colon,
      ' trimmed, and the first value per name is kept.
      Dim ss As New Hashtable

      For ix As Integer = 0 To Arr.Length - 1
        Dim ad() As String = Split(Arr(ix), ":")
        If ad.Length >= 2 Then
          If Not ad(0) = "" Then
            If Not ss.ContainsKey(ad(0)) Then
              ss.Add(ad(0), Arr(ix).Substring(ad(0).Length + 1).Trim)
            End If
          End If
        End If
      Next
      '
      Dim aHID As String = Arr(0).Trim

      If aHID <> aPublic.HexHID Then
        If ShowMsg Then : MsgBox("cukc.aHID=|" & aHID & "|" & vbCrLf & "HID=|" & aPublic.HexHID & "|") : End If
        Return ""
      End If
      ' This rejects the update when the local clock is more than 15 minutes ahead of the server
      ' time. A local clock that is behind the server passes.
      Dim d_Time As TimeSpan = (Now.Subtract(BrameNix.DateTime.mDateTime.FixDateTime2(Arr(1))))
      If d_Time.TotalMinutes > 15 Then
        MsgBox("Nâng cấp thất bại." & vbCrLf & "Quý khách vui lòng kiểm tra lại ngày/giờ của máy tính.", MsgBoxStyle.Critical)
        If ShowMsg Then : MsgBox("cukc.TotalMinutes: " & (Now.Subtract(BrameNix.DateTime.mDateTime.FixDateTime2(Arr(1)))).TotalMinutes & vbCrLf & Arr(1) & vbCrLf & "PC Time:" & BrameNix.DateTime.mDateTime.FixDateTime(Now)) : End If

        Return ""
      End If

      If Arr(2) = "" Then Return ""
      If Arr(3) = "" Then Return ""

      Dim FileName As String = Arr(4).Trim
      If FileName = "" Then
        If ShowMsg Then : MsgBox("cukc.FileName") : End If

        Return ""
      End If

      Dim rc As Integer
      Dim hdl As Integer

      rc = SDX_Find()
      If rc <= 0 Then
        Return "End"
      End If

      ' The same text is written to blocks 0 and 1, and success is judged from the block 1 write.
      ' The result is then reported back to the server with "kcuo&fn=" and the file name.
      rc = SDX_Open(1, BrameNix.Converts.ToInt(PAEnde.GS(""), 0), aPublic.HID)
      hdl = rc
      rc = SDX_Write(hdl, 0, Arr(2))
      rc = SDX_Write(hdl, 1, Arr(2))
      SDX_Close(hdl)
      If rc >= 0 Then
        s = "Ghi khóa thành công" & vbCrLf & "----- <B>Thông tin máy tính </B>----" & vbCrLf & _
            "ComputerName: " & ComputerName & vbCrLf & _
            "ComputerID: " & ComputerID & vbCrLf & _
            "Thời gian máy: " & BrameNix.DateTime.mDateTime.DateTime2Str(Now) & vbCrLf & vbCrLf & _
            "----- <B>Thông tin khách hàng </B>-----" & vbCrLf & _
            CustomerInfo.CustomerInfoStr.Replace(sp_iDataRow, vbCrLf)
        s = EnCryptQS(s)
        s = PAEnde.GS("") & "kcuo&fn=" & FileName & "&s=" & s
        s = WC.DownloadString(s)

        GC.SuppressFinalize(ms) : ms = Nothing
        GC.SuppressFinalize(WC) : WC.Dispose()
        MsgBox("Nâng cấp khóa cứng thành công.", MsgBoxStyle.Information, "Khóa cứng Zendaria")
        Return "Updated"
      Else
        GC.SuppressFinalize(WC) : WC.Dispose()
        If Not ms Is Nothing Then GC.SuppressFinalize(ms)
        Return ""
      End If

    Catch ex As Exception
      Report(ex, "CheckUpdateKC", "")
      If ShowMsg Then : MsgBox("cukc.Err") : End If
      Return ""
    End Try

  End Function
  '
  Public Function GetDoanhThuLyDo() As String
    Dim dt As New cDoanhThuInfo
    dt.Read()
    Return dt.LyDo
  End Function
  '
  Public Function GetDoanhThuLyDoText() As String
    Dim dt As New cDoanhThuInfo
    dt.Read()
    Return dt.LyDoText
  End Function
  '
  Public Function GetDoanhThuLyDoTextInFormTitle() As String
    Dim dt As New cDoanhThuInfo
    dt.Read()
    Return dt.FormTitleLyDoText
  End Function
  '
  Public Function SetDoanhThuLyDo(ByVal Id As Integer, ByVal LD As String) As Boolean
    Dim dt As New cDoanhThuInfo
    dt.Id = Id
    dt.LyDo = LD
    Return dt.Write()
  End Function

End Module
