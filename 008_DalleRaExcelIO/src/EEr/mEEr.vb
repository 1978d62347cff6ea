' Shows an exception's message and stack trace under a caller label, returning True when shown, or
' False after a fallback box describes an error raised while showing the first.
Namespace EEr
Module mEEr

    Friend Function Report(ByVal ex As Exception, ByVal Name As String) As Boolean
        Try
            MsgBox("Error in '" & Name & "'" & vbCrLf & "Message: " & ex.Message & vbCrLf & "StackTrace: " & ex.StackTrace)
            Return True
        Catch ex1 As Exception
            MsgBox("Error in 'EEr.Report'" & vbCrLf & "Message: " & ex1.Message & vbCrLf & "StackTrace: " & ex1.StackTrace)
            Return False
        End Try
    End Function

End Module
End Namespace
