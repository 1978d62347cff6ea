' Written for the build: the error report that the parts call as mEEr.Report(ex, Name, MoreInfo, Nothing) or mEEr.Report(ex)
' (and 012's own files as ErrorReporter.Report, an alias of this module in BrameNix.vbproj).
' It follows FenveVia.EEr.mEEr: a message only where the root folder holds ShowMSG.txt.
Public Module mEEr
  Public Function Report(ByVal ex As Exception, Optional ByVal Name As String = "", Optional ByVal MoreInfo As String = "", Optional ByVal Data As Object = Nothing) As Boolean
    Try
      If System.IO.File.Exists(ZentaLio.PathRoot() & "ShowMSG.txt") Then
        MsgBox(String.Format("Lỗi tại hàm '{0}: {1}{2}", Name, ex.Message, If(MoreInfo <> "", vbCrLf & MoreInfo, "")), MsgBoxStyle.Critical)
      End If
      Return True
    Catch ex1 As Exception
      MsgBox(ex1.Message)
      Return False
    End Try
  End Function
End Module
