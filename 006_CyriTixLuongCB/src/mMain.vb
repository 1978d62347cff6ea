' Shared helpers: the province field used by Selector and mData, a SuppressFinalize wrapper used
' by mData, and queries for machine facts such as CPU id, drive and RAM sizes, OS string and
' folder paths. GetComputerID builds a machine identifier from hex-encoded sizes plus the CPU id
' and caches it for later calls. Folder helpers return paths with a trailing backslash so callers
' can append file names directly.
Imports System.IO

Module mMain
    ' demo hàm select luong cb vì sẽ nhiều nơi cần đến nó

#Region "TinhTP"

    ''' <summary>
    ''' mData.GetList matches stored lines that start with this value followed by ¦, ignoring case.
    ''' </summary>
    Friend TinhTPUni As String
#End Region

    Private CPUID As String = ""
    Private _GetComputerID_Catch As String = ""

    ''' <summary>
    ''' ByRef lets the helper reset the caller's own variable to Nothing after GC.SuppressFinalize.
    ''' </summary>
    Friend Sub SuppressFinalize(ByRef obj As Object)
        If obj IsNot Nothing Then
            GC.SuppressFinalize(obj)
            obj = Nothing
        End If
    End Sub

    Public Function GetCPUID() As String
        Return _GetCPUID()
    End Function
    Private Function _GetCPUID() As String
        Try
            If CPUID <> "" Then Return CPUID

            ' Late-bound WMI through COM; the first processor with a non-blank ProcessorID wins,
            ' and any failure returns "" without caching.
            Dim objWMI As Object = GetObject("winmgmts:")
            For Each objCPU As Object In objWMI.InstancesOf("Win32_Processor")
                CPUID = objCPU.ProcessorID
                If CPUID.Trim <> "" Then Exit For
            Next
            Return CPUID
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function isWin64bit() As Boolean
        Return _isWin64bit()
    End Function
    ''' <summary>
    ''' A 32-bit process on 64-bit Windows reads the real architecture from PROCESSOR_ARCHITEW6432.
    ''' </summary>
    Private Function _isWin64bit() As Boolean
        Dim arch As String = Environment.GetEnvironmentVariable("PROCESSOR_ARCHITEW6432")
        If arch = "" Then arch = Environment.GetEnvironmentVariable("PROCESSOR_ARCHITECTURE")
        If arch = "" Then Return False
        ' Any value containing x86 counts as 32-bit; other values such as AMD64 count as 64-bit.
        If arch.ToLower.Contains("x86") Then Return False
        Return True
    End Function

    Public Function ComputerName() As String
        Return Environment.MachineName
    End Function

    Public Function DriveSize(ByVal DriveName As String) As ULong
        Return _DriveSize(DriveName)
    End Function
    Private Function _DriveSize(ByVal DriveName As String) As ULong
        Try
            If DriveName = "" Then Return 0
            Dim drv As New DriveInfo(DriveName)
            ' An invalid or unready drive throws here, and the Catch turns that into 0.
            If drv IsNot Nothing Then Return CULng(drv.TotalSize)
            Return 0
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function HDDSize() As ULong
        Return _HDDSize()
    End Function
    Private Function _HDDSize() As ULong
        Dim total As ULong = 0
        For Each drv As DriveInfo In My.Computer.FileSystem.Drives
            ' Sums only ready fixed drives, excluding A: and B:.
            If drv.Name <> "A:\" AndAlso drv.Name <> "B:\" AndAlso drv.IsReady AndAlso drv.DriveType = DriveType.Fixed Then
                total = total + drv.TotalSize
            End If
        Next
        Return total
    End Function

    Public Function RAMSize() As ULong
        Return My.Computer.Info.TotalPhysicalMemory
    End Function

    Public Function GetComputerID() As String
        Return _GetComputerID()
    End Function
    Private Function _GetComputerID() As String
        Try
            If _GetComputerID_Catch <> "" Then Return _GetComputerID_Catch

            Dim id As String = ""
            ' With 8 GiB of RAM, 8589934592 + 39734 becomes "200009B36".
            id = Hex(My.Computer.Info.TotalPhysicalMemory + 39734L)
            Dim part As String = Hex(HDDSize() + 93625471L)
            id &= part
            Try
                ' If C: cannot be read, it adds nothing to the id.
                part = Hex(New DriveInfo("C:\").TotalSize + 912365L)
            Catch ex As Exception
                part = ""
            End Try
            id &= part
            part = GetCPUID()
            id &= part

            ' Rotates left by length\2 + 1 characters, for example "ABCDE" (3 steps) becomes
            ' "DEABC".
            For i As Integer = 0 To id.Length \ 2
                id = id.Substring(1) & id(0)
            Next

            ' Only a successful result is cached, so a call that returned "Err" is retried next
            ' time.
            _GetComputerID_Catch = id
            Return id
        Catch ex As Exception
            Return "Err"
        End Try
    End Function

    Public Function OS_Version_Short() As String
        ' Removes the Windows NT prefix and shortens "Service Pack " to "SP".
        Return Environment.OSVersion.VersionString.Replace("Microsoft Windows NT ", "").Replace("Service Pack ", "SP")
    End Function

    Public Function WinTempFolder() As String
        Dim folder As String = Path.GetTempPath()
        If Not folder.EndsWith("\") Then folder &= "\"
        Return folder
    End Function

    Public Function WindowsDrive() As String
        Dim sysFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.System)
        If sysFolder <> "" Then
            ' Keeps the drive root, for example "C:\" from "C:\Windows\system32".
            sysFolder = sysFolder.Substring(0, 3)
            Return sysFolder
        Else
            Return ""
        End If
    End Function

    Public Function GetSpecialFolder(ByVal spFolder As Environment.SpecialFolder) As String
        Dim folder As String = Environment.GetFolderPath(spFolder)
        ' An unavailable folder yields "" from GetFolderPath, which becomes "\".
        If Not folder.EndsWith("\") Then folder &= "\"
        Return folder
    End Function

End Module
