' Provides path, file, font and machine-information helpers. Text files are written and read as
' UTF-8 bytes, and can optionally pass through CompressFuns with a key made of a constant string
' followed by Password. For that reason WriteStrFile and ReadStrFile need the same Compress flag
' and Password to round-trip. The font list and two machine identifiers are computed once and
' cached in module fields. The identifiers combine WMI queries, memory size and drive sizes, then
' rotate the characters of the combined string.
Imports BrameNix
Imports FenveVia.Compression

Public Module mSystem
    Public Function FolderParent(ByVal Path As String) As String
        Return _FolderParent(Path)
    End Function

    Private Function _FolderParent(ByVal Path As String) As String
        Try
            If Path = "" Then Return ""
            ' The trailing backslash is removed so GetDirectoryName returns the folder's parent
            ' rather than the folder itself, e.g. "C:\A\B\" becomes "C:\A\B" and then "C:\A".
            If Path.EndsWith("\") Then Path = Path.Substring(0, Path.Length - 1)
            Return System.IO.Path.GetDirectoryName(Path)
        Catch ex As Exception
            mEEr.Report(ex, "FolderParent: |" & Path & "|", "", Nothing) : Return ""
        End Try
    End Function

    Public Function FolderName(ByVal Path As String) As String
        Return _FolderName(Path)
    End Function

    Private Function _FolderName(ByVal Path As String) As String
        Try
            Path = Path.Trim
            If Path = "" Then Return ""
            ' A drive root such as "C:\" is returned whole instead of being split.
            If Path.EndsWith(":\") Then Return Path
            If Path.EndsWith("\") Then Path = Path.Substring(0, Path.Length - 1)

            ' The last backslash-separated segment is the folder name, e.g. "C:\A\B\" gives "B".
            Dim L() As String = Split(Path, "\")
            Return L(L.Length - 1)
        Catch ex As Exception
            mEEr.Report(ex, "_FolderName: |" & Path & "|", "", Nothing) : Return ""
        End Try
    End Function
    ''' <summary>
    ''' Writing a string to a file.
    ''' 12:51 Chiều Thứ Tư, 4 May, 2011
    ''' This is a modified version of WriteStringToFile of mFile2 project
    ''' </summary>
    ''' <param name="File">File target</param>
    ''' <param name="Content">Content</param>
    ''' <param name="Compress">Compress using GZip; Don't need to work with an archive application</param>
    ''' <param name="Password">Must be the same with Decompress</param>
    Public Function WriteStrFile(ByVal File As String, ByVal Content As String, _
                                 ByVal Compress As Boolean, Optional ByVal Password As String = "") As Boolean
        Return _WriteStrFile(File, Content, Compress, Password)
    End Function

    Private Function _WriteStrFile(ByVal File As String, ByVal Content As String, _
                                 ByVal Compress As Boolean, Optional ByVal Password As String = "") As Boolean
        ' Empty content writes nothing and returns False. Exceptions from writing are not caught
        ' here, so they reach the caller.
        If Content = "" Then Return False
        Dim B() As Byte = System.Text.Encoding.UTF8.GetBytes(Content)
        ' This key expression must match the one in _ReadStrFile, or decompression will not
        ' succeed.
        If Compress Then B = CompressFuns.CompressByte(B, "COMPRESSION_KEY_PLACEHOLDER" & Password)
        System.IO.File.WriteAllBytes(File, B)
        Return True
    End Function
    ''' <summary>
    ''' Reading a string from a file.
    ''' 12:51 Chiều Thứ Tư, 4 May, 2011
    ''' This is a modified version of ReadStringFromFile of mFile2 project
    ''' </summary>
    ''' <param name="File">File target</param>
    ''' <param name="Compress">Compress using GZip; Don't need to work with an archive application</param>
    ''' <param name="Password">Must be the same with Compress</param>
    Public Function ReadStrFile(ByVal File As String, ByVal Compress As Boolean, Optional ByVal Password As String = "") As String
        Return _ReadStrFile(File, Compress, Password)
    End Function

    Private Function _ReadStrFile(ByVal File As String, ByVal Compress As Boolean, Optional ByVal Password As String = "") As String
        Try
            ' A missing file, a decompression that returns Nothing, or any exception all yield "",
            ' which callers cannot tell apart from an empty file.
            If Not System.IO.File.Exists(File) Then Return ""

            Dim B() As Byte = System.IO.File.ReadAllBytes(File)

            If Compress Then
                B = CompressFuns.DecompressByte(B, "COMPRESSION_KEY_PLACEHOLDER" & Password)
                If B Is Nothing Then Return ""
            End If

            Dim S As String = System.Text.Encoding.UTF8.GetString(B)
            B = Nothing
            Return S
        Catch ex As Exception
            mEEr.Report(ex, "mSystem._ReadStrFile", "", Nothing) : Return ""
        End Try
    End Function


    ''' <summary>
    ''' Nothing means the list has not been loaded yet.
    ''' </summary>
    Private _FontsSystemList() As String = Nothing

    Public Function FontsSystemList(Optional ByVal GetNew As Boolean = False) As String()
        Try
            ' The first call always loads the list, whatever GetNew says.
            If _FontsSystemList Is Nothing Then GetNew = True

            If Not GetNew Then Return _FontsSystemList

            Dim obj As New System.Drawing.Text.InstalledFontCollection

            ' When no families are found, Nothing is returned and the cache stays unset, so the
            ' next call tries again.
            If obj Is Nothing OrElse obj.Families Is Nothing OrElse obj.Families.Length = 0 Then Return Nothing

            Dim F() As System.Drawing.FontFamily = obj.Families
            obj.Dispose() : obj = Nothing

            Dim L(F.Length - 1) As String
            For c As Integer = F.Length - 1 To 0 Step -1
                ' Only the names are kept, and each FontFamily is disposed as soon as its name is
                ' copied.
                L(c) = F(c).Name : F(c).Dispose() : F(c) = Nothing
            Next : F = Nothing

            ' Names are sorted with the default string comparison before being cached, so callers
            ' receive an ordered list.
            System.Array.Sort(L)

            _FontsSystemList = L
            Return _FontsSystemList
        Catch ex As Exception
            mEEr.Report(ex, "mSystem.SystemFontsList", "", Nothing) : Return Nothing
        End Try
    End Function

    Public Function MyVersion() As String
        Return My.Application.Info.Version.ToString
    End Function

    Public Sub OpenFolderContainsFile(ByVal File As String)
        Try
            ' Explorer is launched with the file selected only when a parent folder can be derived
            ' from the path.
            If FolderParent(File) <> "" Then
                Shell("explorer.exe /select,""" & File & """", AppWinStyle.NormalFocus)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "cDuAn.MoThuMuc", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Give me hard disk serial number
    ''' 11:28 Sáng Thứ Ba, 2 Aug, 2011
    ''' </summary>
    Private Function GetHDDSerialNo() As String

        Dim objWMIService As Object, objItems As Object, objItem As Object
        Dim result As String = ""

        ' Uses late-bound WMI and returns the first logical disk with a non-blank
        ' VolumeSerialNumber. Appending "" turns a Nothing property into an empty string.
        objWMIService = GetObject("winmgmts:")
        objItems = objWMIService.InstancesOf("Win32_LogicalDisk")

        For Each objItem In objItems
            result = objItem.VolumeSerialNumber & ""
            If result.Trim <> "" Then Exit For
        Next

        Return result
    End Function

    ''' <summary>
    ''' Give me Processor ID
    ''' 11:24 Sáng Thứ Ba, 2 Aug, 2011
    ''' </summary>
    Private Function GetCPUID() As String
        Dim objWMIService As Object, objItems As Object, objItem As Object
        Dim result As String = ""
        objWMIService = GetObject("winmgmts:")
        ' Works the same way as GetHDDSerialNo, taking the first non-blank ProcessorID.
        objItems = objWMIService.InstancesOf("Win32_Processor")

        For Each objItem In objItems
            result = objItem.ProcessorID & ""
            If result.Trim <> "" Then Exit For
        Next

        Return result
    End Function

    Public Function isWin64bit() As Boolean
        Return _isWin64bit()
    End Function

    Private Function _isWin64bit() As Boolean
        ' PROCESSOR_ARCHITEW6432 is set for a 32-bit process on 64-bit Windows, so it is checked
        ' before PROCESSOR_ARCHITECTURE. Any value not containing "x86" counts as 64-bit.
        Dim platform As String = System.Environment.GetEnvironmentVariable("PROCESSOR_ARCHITEW6432")
        If platform = "" Then platform = System.Environment.GetEnvironmentVariable("PROCESSOR_ARCHITECTURE")

        If platform = "" Then Return False
        If platform.ToLower.Contains("x86") Then Return False
        Return True
    End Function

    Public Function ComputerName() As String
        Return System.Environment.MachineName
    End Function

    Public Function HDDSize() As ULong
        Return _HDDSize()
    End Function

    Private Function _HDDSize() As ULong
        Dim tong As ULong = 0

        ' Sums the TotalSize of every ready fixed drive, skipping A: and B:.
        For Each O As System.IO.DriveInfo In My.Computer.FileSystem.Drives
            If O.Name <> "A:\" Then
                If O.Name <> "B:\" Then
                    If O.IsReady = True Then
                        If O.DriveType = IO.DriveType.Fixed Then tong += O.TotalSize
                    End If
                End If
            End If
        Next

        Return tong
    End Function

    ''' <summary>
    ''' An empty string means the identifier has not been computed yet.
    ''' </summary>
    Private _ComputerIMEI As String = ""

    Public Function GetComputerIMEI() As String
        Return ComputerIMEI()
    End Function

    Private Function ComputerIMEI() As String
        If _ComputerIMEI <> "" Then Return _ComputerIMEI

        _ComputerIMEI = GetHDDSerialNo()

        _ComputerIMEI &= GetCPUID()

        ' Moves the first character to the end Length \ 2 + 1 times, e.g. "ABCD" takes three
        ' rotations: BCDA, CDAB, then DABC.
        For c As Integer = 0 To _ComputerIMEI.Length \ 2
            If 1 < _ComputerIMEI.Length Then _ComputerIMEI = _ComputerIMEI.Substring(1) & _ComputerIMEI(0)
        Next

        ' This literal is used when both WMI queries return nothing.
        If String.IsNullOrEmpty(_ComputerIMEI) Then _ComputerIMEI = "kolayduocIMEI"

        Return _ComputerIMEI
    End Function

    ''' <summary>
    ''' An empty string means not yet computed. An exception returns "Err" without filling the
    ''' cache, so a later call retries.
    ''' </summary>
    Private _GetComputerID_Catch As String = ""

    Public Function GetComputerID() As String
        Return _GetComputerID()
    End Function

    Private Function _GetComputerID() As String
        Try
            If _GetComputerID_Catch <> "" Then Return _GetComputerID_Catch

            ' Memory size and fixed-drive total are each offset by a constant and hex-encoded, and
            ' the encoded parts are concatenated.
            Dim S As String = Hex(My.Computer.Info.TotalPhysicalMemory + 39734)
            Dim S_2 As String = Hex(HDDSize() + 93625471)
            S &= S_2

            ' If the C: drive cannot be read, its part is left empty and the rest of the
            ' identifier is still built.
            Try
                S_2 = Hex(New System.IO.DriveInfo("C:\").TotalSize + 912365)
            Catch ex As Exception
                S_2 = ""
            End Try

            S &= S_2

            S_2 = GetCPUID() '' Processor serial

            S &= S_2

            ' This is the same Length \ 2 + 1 rotation used for the computer IMEI, applied to the
            ' combined hex and processor string.
            For c As Integer = 0 To S.Length \ 2
                S = S.Substring(1) & S(0)
            Next

            _GetComputerID_Catch = S

            Return S
        Catch ex As Exception : Return "Err"
        End Try
    End Function
    ''' <summary>
    ''' Get the version of Microsoft Windows Operating System
    ''' 4:35 Sáng Thứ Sáu, 9 September, 2011
    ''' </summary>
    Public Function OS_Version() As String
        Return _OS_Version()
    End Function

    Private Function _OS_Version() As String
        ' Known VersionString fragments are checked in order and the first match returns a
        ' friendly name with the raw string appended. Anything unrecognised is returned as is.
        Dim S As String = Environment.OSVersion.VersionString
        If S.Contains("NT 5.0.2195") Then Return "Windows 2000 (" & S & ")"
        If S.Contains("Microsoft Windows NT 5.1.2500 Service Pack 2") Then Return "Windows XP Professional SP2 (" & S & ")"
        If S.Contains("Microsoft Windows NT 5.1.2500 Service Pack 3") Then Return "Windows XP Professional SP3 (" & S & ")"
        If S.Contains("Microsoft Windows NT 5.1.2600 Service Pack 2") Then Return "Windows XP Professional SP2 (" & S & ")"
        If S.Contains("Microsoft Windows NT 5.1.2600 Service Pack 3") Then Return "Windows XP Professional SP3 (" & S & ")"
        If S.Contains("5.2.3790") Then Return "Windows XP Professional x64 Edition (" & S & ")"
        If S.Contains("Microsoft Windows NT 6.0.6000") Then Return "Windows Vista Enterprise  (" & S & ")"
        If S.Contains("Microsoft Windows NT 6.0.6001 Service Pack 1") Then Return "Windows Server 2008 Enterprise Edition  (" & S & ")"
        If S.Contains("Microsoft Windows NT 6.0.6002 Service Pack 2") Then Return "Vista Ultimate SP2 (" & S & ")"
        If S.Contains("Microsoft Windows NT 6.1.7600.0") Then Return "Windows 7 Ultimate (" & S & ")"
        Return S
    End Function
End Module
