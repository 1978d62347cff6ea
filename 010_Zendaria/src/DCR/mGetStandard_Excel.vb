' Creates a cGetStandard, gives it the parent form and the file name, then returns the bytes from
' its GetStandard. Any exception is reported under "ImportExcel", and the function then returns
' Nothing.
Imports System.IO
Imports Zendaria.DCR



Imports Zendaria.Zendaria.Compression
Imports SpreadsheetGear
Imports Zendaria.Zendaria
Imports System.Windows.Forms

Namespace DCR
Friend Module mGetStandard_Excel

  Friend Function GetStandard_Excel(ByVal [file] As String, ByVal ParentForm As Object) As Byte()
    Try
      With New cGetStandard
        .ParentForm = ParentForm
        .Filename = [file]
        Return .GetStandard
      End With
    Catch ex As Exception
      EEr.EEr.Report(ex, "ImportExcel", "")
    End Try
    Return Nothing
  End Function
End Module

End Namespace
