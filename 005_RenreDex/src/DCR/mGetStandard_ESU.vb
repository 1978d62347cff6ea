' Ignores the file and returns the compressed UTF-8 bytes of an empty string, keyed with
' PAEnde.GS.
Imports BrameNix
Imports FenveVia.Compression
Imports FenveVia.Paende

Namespace DCR
Module mGetStandard_ESU
    Friend Function GetStandard_ESU(ByVal file As String) As Byte()
        Dim txt As String = ""
        Return CompressFuns.CompressByte(System.Text.Encoding.UTF8.GetBytes(txt), PAEnde.GS(""))
    End Function
End Module
End Namespace
