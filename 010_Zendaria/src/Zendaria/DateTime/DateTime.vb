Imports System.Text
Imports Microsoft.Win32
Imports System.IO
Namespace Zendaria.DateTime
Module mDateTime
    ''' <summary>
    ''' MinDate is what each parser below returns on empty, wrong-length or invalid input, so
    ''' callers can compare against it to spot a failed parse.
    ''' </summary>
    Public MinDate As New Date(2005, 1, 1, 0, 0, 0)

#Region "Class DateTime"
#Region "Date and DateStr"
    ''' <summary>
    ''' Gives dd/MM/yyyy with day and month padded to two digits and the year unpadded, e.g. 5 March
    ''' 2021 becomes "05/03/2021".
    ''' </summary>
    Public Function Date2Str(ByVal D As Date) As String
        Try
            Dim c1, c2, c3 As String
            c1 = D.Day.ToString
            c2 = D.Month.ToString
            c3 = D.Year.ToString
            If c1.Length = 1 Then c1 = "0" & c1
            If c2.Length = 1 Then c2 = "0" & c2
            Return c1 & "/" & c2 & "/" & c3
        Catch ex As Exception
            EEr.EEr.Report(ex, "mDateTime.Date2Str", "")
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Reads the Date2Str form back as day, month, year; only exactly 10 characters split into
    ''' three parts are accepted, so "5/3/2021" gives MinDate, and out-of-range numbers throw, are
    ''' reported and give MinDate.
    ''' </summary>
    Public Function DateStr2(ByVal DateShowStr As String) As Date
        Try
            If DateShowStr.Length <> 10 Then Return MinDate
            Dim j() As String
            j = Split(DateShowStr, "/")
            If j.Length = 3 Then Return New Date(CInt(j(2)), CInt(j(1)), CInt(j(0)))
            Return MinDate
        Catch ex As Exception
            EEr.EEr.Report(ex, "mDateTime.DateStr2", "")
            Return MinDate
        End Try
    End Function
#End Region

#Region "Time"
    ''' <summary>
    ''' 24-hour HH:mm:ss, each field padded to two digits.
    ''' </summary>
    Public Function Time2Str(ByVal D As Date) As String
        Try
            Dim c1, c2, c3 As String
            c1 = D.Second.ToString
            c2 = D.Minute.ToString
            c3 = D.Hour.ToString
            If c1.Length = 1 Then c1 = "0" & c1
            If c2.Length = 1 Then c2 = "0" & c2
            If c3.Length = 1 Then c3 = "0" & c3
            Return c3 & ":" & c2 & ":" & c1
        Catch ex As Exception
            EEr.EEr.Report(ex, "mDateTime.Time2Str", "")
            Return ""
        End Try
    End Function
#End Region

#Region "DateTimeStr and DateTimeShowStr"
    ''' <summary>
    ''' Takes a 14-digit yyyyMMddHHmmss stamp and shows the time, two spaces, then the date; a bad
    ''' stamp shows MinDate as "00:00:00  01/01/2005".
    ''' </summary>
    Public Function DateTime2Str(ByVal DTStr As String) As String
        Try
            Dim DTF As Date = FixDateTime2(DTStr)

            Return Time2Str(DTF) & "  " & Date2Str(DTF)
        Catch ex As Exception
            EEr.EEr.Report(ex, "mDateTime.DateTime2Str", "")
            Return ""
        End Try
    End Function
    Public Function DateTime2Str(ByVal d As Date) As String
        Return Time2Str(d) & "  " & Date2Str(d)
    End Function

    '--------------ForBackupname------
    Public Function FixDate(ByVal d As Date) As String
        ' Builds yyyyMMdd by prepending the month and then the year to the padded day: for 5 March
        ' 2021, "05" becomes "305", is padded to "0305", then becomes "20210305"; the default Date
        ' gives "00010101".
        Try
            If d = Nothing Then Return "00010101"
            Dim s As String = d.Day
            If s.Length = 1 Then s = "0" & s
            s = d.Month & s
            If s.Length = 3 Then s = "0" & s
            s = d.Year & s
            Return s
        Catch ex As Exception
            EEr.EEr.Report(ex, "mDateTime.FixDate", "")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Reverses FixDate; an 8-character yyyyMMdd gives that day at 00:00:01, while anything else or
    ''' a bad field gives MinDate without a report.
    ''' </summary>
    Public Function FixDate2(ByVal st As String) As Date
        Try
            If Trim(st) = "" Then Return MinDate
            If st.Length <> 8 Then Return MinDate
            Return New Date(CInt(st.Substring(0, 4)), CInt(st.Substring(4, 2)), CInt(st.Substring(6, 2)), 0, 0, 1)
        Catch
            Return MinDate
        End Try
    End Function
    '------------------------------------------

    Public Function FixDateTime(ByVal d As Date) As String 'Date and Time
        ' Builds the 14-digit yyyyMMddHHmmss stamp that FixDateTime2 and the time log read back,
        ' e.g. 5 March 2021 09:07:03 gives "20210305090703".
        Try
            Dim A As String
            Dim y, Mo, D2, h, m, s As String
            y = d.Year.ToString
            Mo = d.Month.ToString
            If Mo.Length = 1 Then Mo = "0" & Mo
            A = y & Mo
            D2 = d.Day.ToString
            If D2.Length = 1 Then D2 = "0" & D2
            A = A & D2
            h = d.Hour.ToString
            If h.Length = 1 Then h = "0" & h
            A = A & h
            m = d.Minute.ToString
            If m.Length = 1 Then m = "0" & m
            A = A & m
            s = d.Second.ToString
            If s.Length = 1 Then s = "0" & s
            A = A & s

            Return A
        Catch ex As Exception
            EEr.EEr.Report(ex, "mDateTime.FixDateTime", "")
            Return ""
        End Try
    End Function
    '------------------------------------------
    Public Function FixDateTime2(ByVal s As String) As Date
        ' Nothing also matches "" here. Only 14-character stamps are parsed; out-of-range fields
        ' such as month 13 make New Date throw, which is caught silently as MinDate.
        If s = "" Then Return MinDate
        If s.Length <> 14 Then Return MinDate
        Try
            Return New Date(CInt(s.Substring(0, 4)), CInt(s.Substring(4, 2)), CInt(s.Substring(6, 2)), CInt(s.Substring(8, 2)), CInt(s.Substring(10, 2)), CInt(s.Substring(12, 2)))
        Catch
            Return MinDate
        End Try
    End Function

    ''' <summary>
    ''' Same stamp as FixDateTime plus milliseconds padded to three digits, 17 characters in all,
    ''' e.g. 7 ms appends "007".
    ''' </summary>
    Public Function FixDateTime_hMsm(ByVal d As Date) As String 'Date and Time
        Dim A As String
        Dim y, Mo, D2, h, m, s, ms As String
        y = d.Year.ToString
        Mo = d.Month.ToString
        If Mo.Length = 1 Then Mo = "0" & Mo
        A = y & Mo
        D2 = d.Day.ToString
        If D2.Length = 1 Then D2 = "0" & D2
        A = A & D2
        h = d.Hour.ToString
        If h.Length = 1 Then h = "0" & h
        A = A & h
        m = d.Minute.ToString
        If m.Length = 1 Then m = "0" & m
        A = A & m
        s = d.Second.ToString
        If s.Length = 1 Then s = "0" & s
        A = A & s
        ms = d.Millisecond.ToString
        If ms.Length = 1 Then ms = "00" & ms
        If ms.Length = 2 Then ms = "0" & ms
        Return A & ms
    End Function

    ''' <summary>
    ''' Reverses FixDateTime_hMsm; input that is not 17 characters, or has a bad field, gives
    ''' MinDate.
    ''' </summary>
    Public Function FixDateTime_hMsm2(ByVal s As String) As Date 'ket qua cua ham tren
        If s = "" Then Return MinDate
        If s.Length <> 17 Then Return MinDate
        Try
            Return New Date(CInt(s.Substring(0, 4)), CInt(s.Substring(4, 2)), CInt(s.Substring(6, 2)), CInt(s.Substring(8, 2)), CInt(s.Substring(10, 2)), CInt(s.Substring(12, 2)), CInt(s.Substring(14, 3)), DateTimeKind.Unspecified)
        Catch
            Return MinDate
        End Try
    End Function

#End Region
#End Region

#Region "Luna DateTime"
    ''' <summary>
    ''' Passes only d's day, month and year to clsLunar.GetAllLunarInfo and returns the ToLunarDate
    ''' text of the result, so the time of day is ignored.
    ''' </summary>
    Public Function ToLunar(ByVal d As Date) As String
        Try
            Dim lu As New clsLunar, fd As New clsLunar.FakeDate(d)
            Dim lunarDate As clsLunar.LunarInfo = lu.GetAllLunarInfo(d.Day, d.Month, d.Year, 7)
            Return lunarDate.ToLunarDate
        Catch ex As Exception
            EEr.EEr.Report(ex, "mDateTime.ToLunar", "")
            Return ""
        End Try
    End Function
#End Region

#Region "VIPTime"
    ''' <summary>
    ''' Whole seconds in TS, dropping milliseconds and keeping the sign; e.g. 1 day 2 h 3 min 4 s
    ''' gives 93784. If the arithmetic throws, the day count is returned instead.
    ''' </summary>
    Public Function TimeSpan2Int(ByVal TS As System.TimeSpan) As Integer
        Try
            Return (((TS.Days * 24 + TS.Hours) * 60 + TS.Minutes) * 60 + TS.Seconds)
        Catch ex As Exception
            Return TS.Days
        End Try
    End Function
    ''' <summary>
    ''' Remaining time until a yyyyMMddHHmmss end stamp, given as days, hours and minutes in
    ''' Vietnamese words; it returns "0" once less than a second remains, and an unparsable stamp
    ''' becomes MinDate, which is past, so it also gives "0".
    ''' </summary>
    Public Function VIPTimeStr(ByVal VIPEndDateStr As String) As String
        Try
            Dim temp As TimeSpan
            temp = FixDateTime2(VIPEndDateStr).Subtract(Now()) 'Lay ra khoang thoi gian con lai cua thang vip
            If TimeSpan2Int(temp) <= 0 Then Return "0"
            Return temp.Days & " ngày " & temp.Hours & " giờ " & temp.Minutes & " phút"
        Catch ex As Exception
            EEr.EEr.Report(ex, "mDateTime.Date2Str", "")
            Return ""
        End Try
    End Function
#End Region

#Region "DetectRealTime"
    ''' <summary>
    ''' Returns the last internet time logged by LogInternetRealTime rather than the clock when a
    ''' readable log exists, else Now; either way the result is raised to at least 1 January 2012.
    ''' </summary>
    Friend Function DetectRealTime() As Date
        Dim HTGio As Date = GetLogInternetRealTime(Now)
        If HTGio < New Date(2012, 1, 1) Then HTGio = New Date(2012, 1, 1)
        Try

            Return HTGio

        Catch ex As Exception
            EEr.EEr.Report(ex, "mDateTime.DetectRealTime", "")
            Return HTGio
        End Try
    End Function
    ''' <summary>
    ''' Saves InternetTime as a 14-digit stamp, compressed with a fixed password, into a fixed file
    ''' in mSystem.WinTempFolder, overwriting the previous log; times before 2012 are refused with
    ''' False.
    ''' </summary>
    Friend Function LogInternetRealTime(ByVal InternetTime As Date) As Boolean
        Try
            If InternetTime < New Date(2012, 1, 1) Then Return False
            Dim p As String = mSystem.WinTempFolder & "ie6props.propdecs"
            Dim s As String = FixDateTime(InternetTime)
            Dim b() As Byte = System.Text.Encoding.UTF8.GetBytes(s)
            b = Compression.CompressFuns.CompressByte(b, "timepropdecs")
            System.IO.File.WriteAllBytes(p, b)
            b = Nothing
            Return True
        Catch ex As Exception
            EEr.EEr.Report(ex, "mDateTime.LogInternetRealTime", "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reads that log back with the same path and password; a missing file, empty text, a stamp
    ''' that fails to parse (giving MinDate, in 2005) or one before 2012 gives DefaultValue.
    ''' </summary>
    Friend Function GetLogInternetRealTime(ByVal DefaultValue As Date) As Date
        Try
            Dim p As String = mSystem.WinTempFolder & "ie6props.propdecs"
            If File.Exists(p) = False Then Return DefaultValue
            Dim b() As Byte = File.ReadAllBytes(p)
            Dim errDecompress As Exception = Nothing
            b = Compression.CompressFuns.DecompressByte(b, "timepropdecs", errDecompress)
            p = System.Text.Encoding.UTF8.GetString(b)
            If p = "" Then Return DefaultValue
            Dim nhat As Date = FixDateTime2(p)
            If nhat < New Date(2012, 1, 1) Then Return DefaultValue
            Return nhat
        Catch ex As Exception
            EEr.EEr.Report(ex, "mDateTime.GetLogInternetRealTime", "")
            Return DefaultValue
        End Try
    End Function
#End Region
End Module
End Namespace
