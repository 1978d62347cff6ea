' Shows an exception's message, the inner exception's message when present, and a caller label in
' a message box.
Namespace EEr
Module mEEr
    Friend Sub Report(ByVal ex As Exception, ByVal Name As String)
        _Report(ex, Name)
    End Sub
    Private Sub _Report(ByVal ex As Exception, ByVal Name As String)
        Dim inner As String = ""
        If ex.InnerException IsNot Nothing Then inner = ex.InnerException.Message
        MsgBox(Name & " :" & ex.Message & " -- " & inner)
    End Sub
End Module
End Namespace
