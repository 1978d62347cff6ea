' Stand-in for Windows Management Instrumentation (the "winmgmts:" moniker of GetObject), which Mono's Visual Basic
' run time cannot give. Compiled into MiraLio, where this module's GetObject comes before Microsoft.VisualBasic's, so
' that mSystem's calls stay as they are. Only what they ask: InstancesOf("Win32_LogicalDisk") with each mounted
' volume's VolumeSerialNumber (the file system id that statvfs gives) and InstancesOf("Win32_Processor") with the
' ProcessorID (CPUID leaf 1: feature bits EDX, then signature EAX), read from /proc/cpuinfo.
Imports System.Runtime.InteropServices

Friend Module mWMI
    Friend Function GetObject(ByVal PathName As String) As Object
        If PathName = "winmgmts:" Then Return New WMIService
        Return Interaction.GetObject(PathName)
    End Function

    <DllImport("libc")>
    Private Function statvfs(ByVal path As String, ByVal buf As ULong()) As Integer
    End Function

    ''' <summary>The file system id of the volume mounted at Root (f_fsid, the ninth word of struct statvfs).</summary>
    Friend Function VolumeSerial(ByVal Root As String) As String
        Dim buf(15) As ULong
        If statvfs(Root, buf) <> 0 OrElse buf(8) = 0UL Then Return ""
        Return Hex(buf(8))
    End Function

    ' The Linux names of CPUID leaf 1's EDX bits, bit 0 first ("" where none).
    Private ReadOnly EDXFlags() As String = {"fpu", "vme", "de", "pse", "tsc", "msr", "pae", "mce", "cx8", "apic", "", "sep", "mtrr", "pge", "mca", "cmov",
        "pat", "pse36", "pn", "clflush", "", "dts", "acpi", "mmx", "fxsr", "sse", "sse2", "ss", "ht", "tm", "ia64", "pbe"}

    Friend Function ProcessorID() As String
        Dim f As String = "/proc/cpuinfo"
        If Not IO.File.Exists(f) Then Return ""
        Dim v As New Dictionary(Of String, String)
        For Each l As String In IO.File.ReadLines(f).TakeWhile(Function(x) x.Trim <> "")
            If l.Contains(":") Then v(l.Split(":"c)(0).Trim) = l.Substring(l.IndexOf(":") + 1).Trim
        Next
        If Not (v.ContainsKey("cpu family") AndAlso v.ContainsKey("model") AndAlso v.ContainsKey("stepping") AndAlso v.ContainsKey("flags")) Then Return ""
        Dim fam As Integer = CInt(v("cpu family")), model As Integer = CInt(v("model"))
        Dim eax As Long = CInt(v("stepping")) Or (model And 15) << 4 Or Math.Min(fam, 15) << 8 Or (model >> 4) << 16 Or Math.Max(fam - 15, 0) << 20
        Dim flags() As String = v("flags").Split(" "c)
        Dim edx As Long = 0
        For b As Integer = 0 To 31
            If EDXFlags(b) <> "" AndAlso flags.Contains(EDXFlags(b)) Then edx = edx Or (1L << b)
        Next
        Return edx.ToString("X8") & eax.ToString("X8")
    End Function
End Module

Friend Class WMIService
    Public Function InstancesOf(ByVal ClassName As String) As IEnumerable
        Select Case ClassName
            Case "Win32_LogicalDisk"
                Return IO.DriveInfo.GetDrives().Select(Function(d) New Win32_LogicalDisk With {.VolumeSerialNumber = VolumeSerial(d.Name)}).ToList()
            Case "Win32_Processor"
                Return {New Win32_Processor With {.ProcessorID = ProcessorID()}}
        End Select
        Throw New ArgumentException("Invalid class: " & ClassName)
    End Function
End Class

Friend Class Win32_LogicalDisk
    Public VolumeSerialNumber As String
End Class

Friend Class Win32_Processor
    Public ProcessorID As String
End Class
