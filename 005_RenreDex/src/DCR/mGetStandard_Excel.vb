' Runs cGetStandard with the given form and filename and returns its bytes. On any exception it
' reports under "ImportExcel" and returns Nothing.
Namespace DCR
Module mGetStandard_Excel
    Friend Function GetStandard_Excel(ByVal file As String, ByVal ParentForm As Object) As Byte()
        Try
            Dim cF As New cGetStandard
            cF.ParentForm = ParentForm
            cF.Filename = file
            Return cF.GetStandard
        Catch ex As Exception : Call BrameNix.mEEr.Report(ex, "ImportExcel", "", Nothing)
        End Try
        Return Nothing
    End Function

End Module
End Namespace
