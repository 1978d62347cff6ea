' Shared helpers for the rest of the program: the application folder, a user number, and the
' last-write times of two files in that folder, each computed on first use and cached in a private
' field. It also encodes a query string and finds the local IP. The row separator sp_oDataRow
' joins report fields in mReport.
Option Strict Off
Option Explicit On
Imports MiraLio
Imports FenveVia.Paende


Module mFriends
    Friend ComputerName As String
    Friend ComputerID As String
    Friend sp_iDataRow As String = Chr(150) & Chr(159) 'Ky tu phan tach thu 1
    Friend sp_oDataRow As String = Chr(150) & Chr(160) 'Ky tu phan tach thu 2
    Dim _AppPath As String
    Dim _UID As Integer
    Dim _LastWriteTime_RenreDex As Date
    Dim _LastWriteTime_FenveVia As Date
    Friend Function AppPath() As String
        If _AppPath = "" Then
            _AppPath = My.Application.Info.DirectoryPath
            ' The trailing backslash lets callers append a file name directly, as
            ' LastWriteTime_RenreDex does.
            If Not _AppPath.EndsWith("\") Then
                _AppPath = _AppPath & "\"
            End If

        End If
        Return _AppPath

    End Function
    Friend Function UID() As Integer
        ' 0 means not yet loaded, so a lookup that converts to 0 is repeated on every call.
        If _UID = 0 Then
            _UID = PAEnde.GS(FileLicence)
        End If
        Return _UID

    End Function
    Friend Function LastWriteTime_RenreDex() As Date
        ' A cached time counts only if its year is last year or later. The default Date has year
        ' 1, which forces a file read, and a missing file keeps the default, so the check repeats
        ' next call.
        If _LastWriteTime_RenreDex.Year >= Now.Year - 1 Then Return _LastWriteTime_RenreDex
        Dim s As String = AppPath() & PAEnde.GS(RenreDex)
        If IO.File.Exists(s) Then
            _LastWriteTime_RenreDex = New IO.FileInfo(s).LastWriteTime
        End If
        Return _LastWriteTime_RenreDex
    End Function

    Friend Function LastWriteTime_FenveVia() As Date
        If _LastWriteTime_FenveVia.Year >= Now.Year - 1 Then Return _LastWriteTime_FenveVia
        Dim s As String = AppPath() & PAEnde.GS(FenveVia)

        If IO.File.Exists(s) Then
            _LastWriteTime_FenveVia = New IO.FileInfo(s).LastWriteTime
        End If
        Return _LastWriteTime_FenveVia
    End Function

    Friend Function EnCryptQS(ByVal QS As String) As String
        Try
            ' Empty input, an empty compression result and any exception all return an empty
            ' string, so callers cannot tell them apart.
            If QS = "" Then Return ""
            Dim key As String = PAEnde.GS(keyEnCryptQS)
            Dim s As String = Compression.CompressFuns.CompressString(QS, key, System.Text.Encoding.UTF8)
            If s = "" Then Return ""
            ' '+' and '/' are replaced so the compressed text can travel inside a URL query.
            s = s.Replace("+", PAEnde.GS(cPlus))
            s = s.Replace("/", PAEnde.GS(cSlth))
            Return s
        Catch ex As Exception
            Return ""
        End Try

    End Function
    Friend Function GetNetworkIP(Optional ByVal HostName As String = "", Optional ByVal DefaultValue As String = "") As String
        Dim result As String
        Try
            If HostName = "" Then HostName = System.Net.Dns.GetHostName
            If HostName = "" Then Return DefaultValue
            ' Takes the first resolved address. An empty address list throws, which is caught and
            ' yields DefaultValue.
            result = System.Net.Dns.Resolve(HostName).AddressList(0).ToString()
        Catch ex As Exception
            result = DefaultValue
        End Try
        Return result
    End Function

End Module
