' Exposes GetStandard_ETAX, which delegates to a private helper that returns Nothing for every
' file.
Namespace DCR
Module mGetStandard_ETAX
    Friend Function GetStandard_ETAX(ByVal file As String) As Byte()
        Return _GetStandard_ETAX(file)
    End Function

    Private Function _GetStandard_ETAX(ByVal file As String) As Byte()
        Return Nothing
    End Function
End Module
End Namespace
