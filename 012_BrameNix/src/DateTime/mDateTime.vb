' Converts between Date values and two kinds of text: display strings (dd/MM/yyyy and HH:mm:ss)
' and compact digit keys (yyyyMMdd, yyyyMMddHHmmss and yyyyMMddHHmmssfff). The string overloads
' Date2Str and DateTime2Str take a 14-digit key, parse it through FixDateTime2, then format the
' result. Parsers never throw; they return MinDate for empty, wrong-length or invalid input. Most
' formatters catch errors, report them through ErrorReporter and return "".
Namespace DateTime
Public Module mDateTime
  ''' <summary>
  ''' Sentinel date that every parser here returns on bad input, so callers compare against it
  ''' rather than against Nothing. It is a public field, not a constant, so any code can change it.
  ''' </summary>
  Public MinDate As Date = New Date(2005, 1, 1, 0, 0, 0)

  ''' <summary>
  ''' Input must be a 14-digit key. A non-empty but malformed key parses to MinDate and prints as
  ''' "01/01/2005" instead of "".
  ''' </summary>
  Public Function Date2Str(ByVal DateStr As String) As String
    If DateStr = "" Then Return ""
    Dim D As Date = FixDateTime2(DateStr)
    Return Date2Str(D)
  End Function


  Public Function Date2Str(ByVal D As Date) As String
    Return _Date2Str(D)
  End Function

  Private Function _Date2Str(ByVal D As Date) As String
    Try
      Dim day As String = D.Day.ToString
      Dim month As String = D.Month.ToString
      Dim year As String = D.Year.ToString
      ' Day and month are padded to two digits, but the year is not, so years below 1000 give
      ' fewer than four digits.
      If day.Length = 1 Then day = "0" & day
      If month.Length = 1 Then month = "0" & month
      Return day & "/" & month & "/" & year
    Catch ex As Exception
      ErrorReporter.Report(ex, "mDateTime.Date2Str", "", Nothing)
      Return ""
    End Try
  End Function

  Public Function DateStr2(ByVal DateShowStr As String) As Date
    Return _DateStr2(DateShowStr)
  End Function

  Private Function _DateStr2(ByVal DateShowStr As String) As Date
    Try
      ' Exactly 10 characters are required, so a day or month written without its leading zero is
      ' rejected with MinDate.
      If DateShowStr.Length <> 10 Then Return MinDate
      Dim arr() As String = Split(DateShowStr, "/")
      If arr.Length = 3 Then
        ' Parts are in day/month/year order and are converted to Integer implicitly. A non-numeric
        ' part or an impossible day throws, and the catch returns MinDate.
        Return New Date(arr(2), arr(1), arr(0))
      Else
        Return MinDate
      End If
    Catch ex As Exception
      ErrorReporter.Report(ex, "mDateTime.DateStr2", "", Nothing)
      Return MinDate
    End Try
  End Function

  Public Function Time2Str(ByVal D As Date) As String
    Return _Time2Str(D)
  End Function

  Private Function _Time2Str(ByVal D As Date) As String
    Try
      Dim sec As String = D.Second.ToString
      Dim min As String = D.Minute.ToString
      ' Hour is 0 to 23, so the result is 24-hour time.
      Dim hrs As String = D.Hour.ToString
      If sec.Length = 1 Then sec = "0" & sec
      If min.Length = 1 Then min = "0" & min
      If hrs.Length = 1 Then hrs = "0" & hrs
      Return hrs & ":" & min & ":" & sec
    Catch ex As Exception
      ErrorReporter.Report(ex, "mDateTime.Time2Str", "", Nothing)
      Return ""
    End Try
  End Function

  Public Function DateTime2Str(ByVal DTStr As String) As String
    Return _DateTime2Str(DTStr)
  End Function

  Private Function _DateTime2Str(ByVal DTStr As String) As String
    Try
      If DTStr = "" Then Return ""
      Dim d As Date = FixDateTime2(DTStr)
      ' Time comes first, then two spaces, then the date: HH:mm:ss  dd/MM/yyyy.
      Return Time2Str(d) & "  " & Date2Str(d)
    Catch ex As Exception
      ErrorReporter.Report(ex, "mDateTime.DateTime2Str", "", Nothing)
      Return ""
    End Try
  End Function

  Public Function DateTime2Str(ByVal d As Date) As String
    Return Time2Str(d) & "  " & Date2Str(d)
  End Function


  Public Function FixDate(ByVal d As Date) As String
    Return _FixDate(d)
  End Function

  Private Function _FixDate(ByVal d As Date) As String
    Try
      ' Nothing equals the default Date (year 1). That case is answered directly because the
      ' general path would not pad the year and would give "10101".
      If d = Nothing Then
        Return "00010101"
      End If
      Dim str As String = CStr(d.Day)
      If str.Length = 1 Then 'neu la 1 chu so phai them so 0 vao de du 2 chu so
        str = "0" & str
      End If
      ' The month is put in front of the two-digit day, so a length of 3 means a single-digit
      ' month. For example, month 3 and day 05 give "305", which becomes "0305".
      str = CStr(d.Month) & str
      If str.Length = 3 Then 'neu la 1 chu so phai them so 0 vao de du 2 chu so
        str = "0" & str
      End If
      str = CStr(d.Year) & str
      Return str
    Catch ex As Exception
      ErrorReporter.Report(ex, "mDateTime.FixDate", "", Nothing)
      Return ""
    End Try
  End Function

  Public Function FixDate2(ByVal st As String) As Date
    Return _FixDate2(st)
  End Function

  Private Function _FixDate2(ByVal st As String) As Date
    Try
      If Trim(st) = "" Then Return MinDate
      If st.Length <> 8 Then Return MinDate
      ' The parsed date gets the time 00:00:01, not midnight, so it will not equal a pure date
      ' built elsewhere. Errors here return MinDate without being reported.
      Return New Date(st.Substring(0, 4), st.Substring(4, 2), st.Substring(6, 2), 0, 0, 1)
    Catch ex As Exception
      Return MinDate
    End Try
  End Function

  Public Function FixDateTime(ByVal d As Date) As String
    Return _FixDateTime(d)
  End Function

  ''' <summary>
  ''' Builds the 14-digit yyyyMMddHHmmss key that FixDateTime2 reads back. With four-digit years,
  ''' these keys sort as text in time order.
  ''' </summary>
  Private Function _FixDateTime(ByVal d As Date) As String
    Try
      Dim time As String
      'nam
      time = d.Year.ToString
      'thang
      Dim xx As String = d.Month.ToString
      If xx.Length = 1 Then
        xx = "0" & xx
      End If
      time &= xx
      'ngay
      xx = d.Day.ToString
      If xx.Length = 1 Then
        xx = "0" & xx
      End If
      time &= xx
      'gio
      xx = d.Hour.ToString
      If xx.Length = 1 Then
        xx = "0" & xx
      End If
      time &= xx
      'phut
      xx = d.Minute.ToString
      If xx.Length = 1 Then
        xx = "0" & xx
      End If
      time &= xx
      'giay
      xx = d.Second.ToString
      If xx.Length = 1 Then
        xx = "0" & xx
      End If
      time &= xx
      Return time
    Catch ex As Exception
      ErrorReporter.Report(ex, "mDateTime.FixDateTime", "", Nothing)
      Return ""
    End Try
  End Function

  Public Function FixDateTime2(ByVal s As String) As Date
    Return _FixDateTime2(s)
  End Function

  Private Function _FixDateTime2(ByVal s As String) As Date
    If s = "" Then Return MinDate
    ' Only the exact 14-digit form made by FixDateTime is accepted.
    If s.Length <> 14 Then Return MinDate
    Dim dRet As Date
    Try
      dRet = New Date(s.Substring(0, 4), s.Substring(4, 2), s.Substring(6, 2), s.Substring(8, 2), s.Substring(10, 2), s.Substring(12, 2))
    Catch ex As Exception
      dRet = MinDate
    End Try
    Return dRet
  End Function

  Public Function FixDateTime_hMsm(ByVal d As Date) As String
    Return _FixDateTime_hMsm(d)
  End Function

  Private Function _FixDateTime_hMsm(ByVal d As Date) As String

    Dim time As String
    'nam
    time = d.Year.ToString
    'thang
    Dim xx As String = d.Month.ToString
    If xx.Length = 1 Then
      xx = "0" & xx
    End If
    time &= xx
    'ngay
    xx = d.Day.ToString
    If xx.Length = 1 Then
      xx = "0" & xx
    End If
    time &= xx
    'gio
    xx = d.Hour.ToString
    If xx.Length = 1 Then
      xx = "0" & xx
    End If
    time &= xx
    'phut
    xx = d.Minute.ToString
    If xx.Length = 1 Then
      xx = "0" & xx
    End If
    time &= xx
    'giay
    xx = d.Second.ToString
    If xx.Length = 1 Then
      xx = "0" & xx
    End If
    time &= xx
    'milisecond
    xx = d.Millisecond.ToString
    ' Milliseconds are padded to three digits (7 becomes "007", 45 becomes "045"), so the key is
    ' always 17 characters, the length FixDateTime_hMsm2 requires.
    If xx.Length = 1 Then
      xx = "00" & xx
    ElseIf xx.Length = 2 Then
      xx = "0" & xx
    End If
    time &= xx
    Return time
  End Function

  Public Function FixDateTime_hMsm2(ByVal s As String) As Date
    Return _FixDateTime_hMsm2(s)
  End Function

  Private Function _FixDateTime_hMsm2(ByVal s As String) As Date
    If s = "" Then Return MinDate
    If s.Length <> 17 Then Return MinDate
    Dim dRet As Date
    Try
      ' The last three characters are the milliseconds. Any bad field throws, and the catch
      ' returns MinDate.
      dRet = New Date(s.Substring(0, 4), s.Substring(4, 2), s.Substring(6, 2), s.Substring(8, 2), s.Substring(10, 2), s.Substring(12, 2), s.Substring(14, 3), DateTimeKind.Unspecified)
    Catch ex As Exception
      dRet = MinDate
    End Try
    Return dRet
  End Function

End Module
End Namespace
