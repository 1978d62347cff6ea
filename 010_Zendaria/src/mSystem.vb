Imports System.IO

Module mSystem
    ''' <summary>
    ''' Cache for GetCPUID. It starts empty and keeps the first non-empty result, so the WMI query
    ''' runs again only while no ID has been found.
    ''' </summary>
    Friend CPUID As String = ""

    Friend Function FolderParent(ByVal Path As String) As String
        Try
            Return System.IO.Path.GetDirectoryName(Path)
        Catch ex As Exception
            EEr.EEr.Report(ex, "FolderParent", "")
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Encodes Content as UTF-8 and, if asked, compresses it with the key AppMain.BasePassword
    ''' &amp; Password. ReadStrFile must be given the same Compress flag and Password to get the
    ''' text back.
    ''' </summary>
    Friend Function WriteStrFile(ByVal File As String, ByVal Content As String, ByVal Compress As Boolean, _
                             Optional ByVal Password As String = "") As Boolean
        Try
            ' An empty string writes nothing and returns False, so an existing file is left
            ' unchanged.
            If Content = "" Then Return False

            Dim bytes() As Byte = System.Text.UTF8Encoding.UTF8.GetBytes(Content)
            If Compress = True Then bytes = Zendaria.Compression.CompressFuns.CompressByte(bytes, AppMain.BasePassword & Password)
            System.IO.File.WriteAllBytes(File, bytes)
            Return True
        Catch ex As Exception
            EEr.EEr.Report(ex, "mSystem.WriteFile", "")
            Return False
        End Try
    End Function
    Friend Function ReadStrFile(ByVal File As String, ByVal Compress As Boolean, _
                             Optional ByVal Password As String = "") As String
        Try
            ' A missing file gives "", the same result as a failed read or an empty file.
            If IO.File.Exists(File) = False Then Return ""
            Dim bytes() As Byte = System.IO.File.ReadAllBytes(File)
            If Compress = True Then bytes = Zendaria.Compression.CompressFuns.DecompressByte(bytes, AppMain.BasePassword & Password, Nothing)

            Return System.Text.UTF8Encoding.UTF8.GetString(bytes)
        Catch ex As Exception
            EEr.EEr.Report(ex, "mSystem.WriteFile", "")
            Return ""
        End Try
    End Function

    Friend Function FontsSystemList() As String()
        Try
            Dim Flist As New System.Drawing.Text.InstalledFontCollection
            Using Flist
                If Flist Is Nothing Then Return Nothing
                If Flist.Families Is Nothing Then Return Nothing
                If Flist.Families.Length = 0 Then Return Nothing

                Dim count As Integer = 0

                ' The array is sized to the full family count before the loop fills it. The result
                ' is sorted with the default string comparer.
                Dim strs(Flist.Families.Length - 1) As String
                For i As Integer = 0 To Flist.Families.Length - 1
                    strs(i) = Flist.Families(i).Name
                    count += 1
                    If count > 1000 Then Exit For
                Next
                Flist = Nothing

                Array.Sort(Of String)(strs)
                Return strs
            End Using
        Catch ex As Exception
            EEr.EEr.Report(ex, "mSystem.SystemFontsList", "")
            Return Nothing
        End Try
    End Function
    Friend Function AppPath() As String
        ' InStrRev finds the last backslash and Left keeps everything up to and including it, so
        ' the final folder name is cut off. For example "C:\App\bin" becomes "C:\App\". A path
        ' with no backslash gives "", which becomes "\".
        Dim S As String = My.Application.Info.DirectoryPath
        Dim i As Integer = InStrRev(S, "\")
        S = Left(S, i)
        If S.EndsWith("\") = False Then S &= "\"
        Return S
    End Function
    Friend Function MyVersion() As String
        Return My.Application.Info.Version.ToString
    End Function
    Friend Function MyExecutablePath() As String
        Return Application.ExecutablePath
    End Function
    Friend Function FileVersion(ByVal FilePath As String) As String
        Try
            If IO.File.Exists(FilePath) = False Then Return "0.0.0.0"
            Return System.Diagnostics.FileVersionInfo.GetVersionInfo(FilePath).FileVersion

        Catch ex As Exception
            Return "0.0.0.0"
        End Try
    End Function
    Friend Function FileCreationTime(ByVal FilePath As String) As Date
        ' Fixed sentinel date that callers receive for a missing file or any error, in place of a
        ' real creation time.
        Dim VersionNull As New Date(1900, 1, 1)
        Try
            If IO.File.Exists(FilePath) = False Then
                Return VersionNull
            End If

            Dim finfo As New System.IO.FileInfo(FilePath)

            Return finfo.CreationTime

        Catch ex As Exception
            Return VersionNull
        End Try
    End Function
    Friend Function FileTrademarks(ByVal FilePath As String) As String

        Try
            If IO.File.Exists(FilePath) = False Then
                Return ""
            End If
            Return System.Diagnostics.FileVersionInfo.GetVersionInfo(FilePath).LegalTrademarks

        Catch ex As Exception
            Return ""
        End Try
    End Function
    Friend Function FileLastWriteTime(ByVal FilePath As String) As Date
        ' Same sentinel as in FileCreationTime, so both routines report failure the same way.
        Dim VersionNull As New Date(1900, 1, 1)
        Try
            If IO.File.Exists(FilePath) = False Then
                Return VersionNull
            End If

            Dim finfo As New System.IO.FileInfo(FilePath)

            Return finfo.LastWriteTime

        Catch ex As Exception
            Return VersionNull
        End Try
    End Function


    Friend Function GetCPUID() As String
        Try
            If CPUID <> "" Then Return CPUID
            ' Late-bound WMI query through the "winmgmts:" moniker. The loop keeps the first
            ' processor whose ProcessorID is not blank. If every ID is blank, the last one read is
            ' returned.
            Dim objWMIService As Object = GetObject("winmgmts:")
            Dim objItems As Object = objWMIService.InstancesOf("Win32_Processor")
            Dim objItem As Object
            For Each objItem In objItems
                CPUID = objItem.ProcessorID
                If CPUID.Trim <> "" Then Exit For
            Next
            Return CPUID

        Catch ex As Exception
            ' Errors return "" without touching the cache, so the next call tries the query again.
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' A 32-bit process on 64-bit Windows counts as 64-bit. Otherwise an unset value, or any
    ''' value containing x86, counts as not 64-bit.
    ''' </summary>
    Friend Function isWin64bit() As Boolean
        If System.Environment.GetEnvironmentVariable("PROCESSOR_ARCHITEW6432") <> "" Then Return True
        Dim T As String = System.Environment.GetEnvironmentVariable("PROCESSOR_ARCHITECTURE")
        If T = "" Then Return False
        If T.ToLower.Contains("x86") Then Return False
        Return True
    End Function
    Friend Function ComputerName() As String
        Return System.Environment.MachineName
    End Function
    Public Function DriveSize(ByVal DriveName As String) As ULong
        Try
            If DriveName = "" Then
                Return 0
            End If
            ' An invalid name or a drive that is not ready throws, and the catch turns that into
            ' 0.
            Dim D As New IO.DriveInfo(DriveName)
            If D IsNot Nothing Then Return D.TotalSize
            Return 0
        Catch ex As Exception
            Return 0
        End Try
    End Function
    Public Function HDDSize() As ULong
        Dim val As ULong = 0
        For i As Integer = 0 To My.Computer.FileSystem.Drives.Count - 1
            ' Only fixed drives that report ready are counted. Removable, network and optical
            ' drives add nothing.
            If My.Computer.FileSystem.Drives(i).IsReady = True AndAlso My.Computer.FileSystem.Drives(i).DriveType = IO.DriveType.Fixed Then
                val += My.Computer.FileSystem.Drives(i).TotalSize()
            End If
        Next
        Return val
    End Function
    Public Function RAMSize() As ULong
        Return My.Computer.Info.TotalPhysicalMemory
    End Function

    Public Function GetComputerID() As String
        Try
            Dim CID As String = ""
            CID = System.Environment.OSVersion.Version.ToString
            CID = CID.Replace(".", "")
            If IsNumeric(CID) Then
                CID = CStr(CLng(CID))
                CID = Hex(CID)
            End If

            ' The string is rebuilt from the hex of physical memory plus a fixed offset. The hex
            ' of the fixed-drive total, the C: drive size and the CPU ID, each with its own offset
            ' where one applies, are appended in that order.
            CID = Hex(My.Computer.Info.TotalPhysicalMemory + 39734)

            Dim TMP As String = Hex(HDDSize() + 93625471)

            CID &= TMP

            Try
                ' If the C: drive is missing or unreadable, this part becomes "" and the ID is
                ' built from the other parts.
                TMP = Hex((New System.IO.DriveInfo("C:\").TotalSize + 912365))
            Catch ex As Exception
                TMP = ""
            End Try

            CID &= TMP

            TMP = GetCPUID()

            CID &= TMP


            ' Rotates the string left one character per pass, Length \ 2 + 1 times. For example
            ' "ABCD" runs three passes: "BCDA", "CDAB", "DABC".
            For i As Integer = 0 To CID.Length \ 2
                CID = CID.Substring(1) & CID.Chars(0)
            Next
            Return CID

        Catch ex As Exception
            Return "Err"
        End Try

    End Function
    Friend Function OS_Version() As String
        Dim s As String = System.Environment.OSVersion.VersionString
        ' The version string is tested against these substrings in order, and the first match
        ' wins. For example "Microsoft Windows NT 5.1.2600 Service Pack 3" becomes "Windows XP
        ' Professional SP3 (Microsoft Windows NT 5.1.2600 Service Pack 3)". A string that matches
        ' nothing is returned unchanged.
        If s.Contains("NT 5.0.2195") Then
            s = "Windows 2000 (" & s & ")"
        ElseIf (s.Contains("Microsoft Windows NT 5.1.2500 Service Pack 2")) Then
            s = "Windows XP Professional SP2 (" & s & ")"
        ElseIf (s.Contains("Microsoft Windows NT 5.1.2500 Service Pack 3")) Then
            s = "Windows XP Professional SP3 (" & s & ")"
        ElseIf (s.Contains("Microsoft Windows NT 5.1.2600 Service Pack 2")) Then
            s = "Windows XP Professional SP2 (" & s & ")"
        ElseIf (s.Contains("Microsoft Windows NT 5.1.2600 Service Pack 3")) Then
            s = "Windows XP Professional SP3 (" & s & ")"

        ElseIf (s.Contains("5.2.3790")) Then
            s = "Windows XP Professional x64 Edition (" & s & ")"

        ElseIf s.Contains("Microsoft Windows NT 6.0.6000") Then
            s = "Windows Vista Enterprise  (" & s & ")"

        ElseIf s.Contains("Microsoft Windows NT 6.0.6001 Service Pack 1") Then
            s = "Windows Server 2008 Enterprise Edition  (" & s & ")"

        ElseIf s.Contains("Microsoft Windows NT 6.0.6002 Service Pack 2") Then
            s = "Vista Ultimate SP2 (" & s & ")"

        ElseIf s.Contains("Microsoft Windows NT 6.1.7600.0") Then
            s = "Windows 7 Ultimate (" & s & ")"

        End If
        Return s
    End Function
    Friend Function OS_Version_Short() As String
        ' Drops the prefix and shortens the service pack text. For example "Microsoft Windows NT
        ' 5.1.2600 Service Pack 3" becomes "5.1.2600 SP3".
        Dim st As String = System.Environment.OSVersion.VersionString.Replace("Microsoft Windows NT ", "").Replace("Service Pack ", "SP")
        Return st
    End Function

    Friend Function WinTempFolder() As String
        Dim Ww As String = System.IO.Path.GetTempPath()
        If Ww.EndsWith("\") = False Then Ww &= "\"
        Return Ww
    End Function
    Friend Function WindowsDrive() As String
        Dim sysfold As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.System)
        If sysfold <> "" Then
            ' Keeps the drive root, so "C:\Windows\system32" gives "C:\".
            sysfold = sysfold.Substring(0, 3)
            Return sysfold
        Else
            Return ""
        End If
    End Function

    Friend Function GetSpecialFolder(ByVal spFolder As Environment.SpecialFolder) As String
        Dim S As String = Environment.GetFolderPath(spFolder)
        ' GetFolderPath returns "" for a folder that is not available on this machine, so that
        ' case comes back as "\".
        If S.EndsWith("\") = False Then S &= "\"
        Return S
    End Function

End Module
