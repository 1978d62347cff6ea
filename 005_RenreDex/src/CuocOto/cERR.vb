Namespace CuocOto
    ''' <summary>
    ''' Error display of the freight sheets: the error goes to the program's error report.
    ''' </summary>
    Friend Module cERR
        Friend Sub ShowError(ByVal ex As Exception, ByVal Name As String)
            BrameNix.mEEr.Report(ex, Name)
        End Sub
    End Module
End Namespace
