' Passes the file and parent form straight to GetStandard_Excel and returns its bytes unchanged.
Imports BrameNix
Imports FenveVia.Compression

Namespace DCR
Module mGetStandard_DTC8
    Friend Function GetStandard_DTC8(ByVal file As String, ByVal parentForm As Object) As Byte()
        Return GetStandard_Excel(file, parentForm)

    End Function
End Module
End Namespace
