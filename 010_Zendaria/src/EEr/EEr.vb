Namespace EEr
    Module EEr
        ''' <summary>
        ''' Shows MoreInfo, the exception message and the stack trace in a message box, then returns
        ''' True once it is shown, or False if that step throws.
        ''' </summary>
        Friend Function Report(ByVal ex As Exception, ByVal MoreInfo As String, Optional ByVal AttachFile As String = "") As Boolean
            Try
                MsgBox("Lỗi xảy ra tại '" & MoreInfo & "'" & vbCrLf & "Message: " & ex.Message & vbCrLf & "StackTrace: " & ex.StackTrace)
                Return True
            Catch exbug As Exception
                Return False
            End Try
        End Function
    End Module
End Namespace
