' Converts a file into a recompressed string of rows. The file is read, decompressed with one
' fixed key and decoded as UTF-8. The text is then cut at sp_iCab, and the fifth part is cut at
' sp_oSheft. Each piece goes through GetFromStr_Sheft, and the results are joined with
' AppMain.sp_oDataRow. The joined text is UTF-8 encoded and compressed with a second key. A
' missing file, empty decompressed text or an empty result gives Nothing.
Imports Zendaria.Zendaria.WelroVan
Imports Zendaria.Zendaria.ZendariaObjs

Imports System.IO
Imports Zendaria.Zendaria.Compression

Imports Zendaria.Zendaria
Imports Zendaria.MiraLio.ZendariaFileIO

Namespace DCR
Friend Module mGetStandard_ETAX

  ''' <summary>
  ''' Each level has an outer "o" and an inner "i" separator. Of these, only sp_iCab, sp_oSheft and
  ''' sp_iSheft are used to split text in this module.
  ''' </summary>
  Friend Const sp_oCab As String = "¤ð¿aî"
  Friend Const sp_iCab As String = "¤ð¿bî"

  Friend Const sp_oSheft As String = "¤ð¿cî"
  Friend Const sp_iSheft As String = "¤ð¿dî"


  Friend Const sp_oBook As String = "¤ð¿eî"
  Friend Const sp_iBook As String = "¤ð¿fî"

  Friend Const sp_oSheet As String = "¤ð¿gî"
  Friend Const sp_iSheet As String = "¤ð¿hî"

  Friend Const sp_oCell As String = "¤ð¿iî"
  Friend Const sp_iCell As String = "¤ð¿jî"

  Friend Function GetStandard_ETAX(ByVal [file] As String) As Byte()
    Return _GetStandard_ETAX([file])
  End Function
  ''' <summary>
  ''' The input is decompressed with a fixed key. The output is recompressed with the same key that
  ''' the TELRAREN converter uses.
  ''' </summary>
  Private Function _GetStandard_ETAX(ByVal [file] As String) As Byte()
    Dim str_Cab As String = ""
    If IO.File.Exists([file]) = False Then Return Nothing


    Dim data() As Byte
    data = IO.File.ReadAllBytes([file])

    Dim FileString As String = System.Text.Encoding.UTF8.GetString(CompressFuns.DecompressByte(data, "ZendariaCab891i724617823", Nothing))
    ' The raw bytes are released once they are decoded. An empty decoded string ends the
    ' conversion with Nothing.
    data = Nothing
    If FileString = "" Then Return Nothing

    str_Cab = GetFromStr_Cab(FileString)
    ' VB compares Nothing as equal to "", so the Nothing returned when there are too few cab parts
    ' also ends here with Nothing.
    If str_Cab = "" Then Return Nothing

    Dim bt() As Byte = System.Text.Encoding.UTF8.GetBytes(str_Cab)
    Return CompressFuns.CompressByte(bt, "ajs85asd09asadjasd")
  End Function

  Private Function GetFromStr_Cab(ByVal str As String) As String
    If str = "" Then Return ""
    Dim s() As String = Split(str, sp_iCab)
    ' At least five parts are needed because only index 4 is used. For example, "a", "b", "c",
    ' "d", "X" leaves X to be split into sheft segments.
    If s.Length < 5 Then Return Nothing

    s = Split(s(4), sp_oSheft)

    ' The first segment is added with no separator and each later one is prefixed with
    ' AppMain.sp_oDataRow, so a single segment gives just its own converted text.
    Dim ret As String = GetFromStr_Sheft(s(0))
    If s.Length > 1 Then
      For i As Integer = 1 To s.Length - 1
        ret = ret & AppMain.sp_oDataRow & GetFromStr_Sheft(s(i))
      Next i
    End If
    s = Nothing

    Return ret
  End Function

  Private Function GetFromStr_Sheft(ByVal str As String) As String
    If str = "" Then Return ""
    Dim s() As String = Split(str, sp_iSheft)

    Dim name As String = s(0).Trim

    Return ""
  End Function

End Module
End Namespace
