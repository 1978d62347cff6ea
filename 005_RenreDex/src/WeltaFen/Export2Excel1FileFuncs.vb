Imports SpreadsheetGear

Namespace Zendaria.ExportData
    ''' <summary>Helpers of the one-file export that the sheet writers call on workbooks taken from the grids.</summary>
    Friend Module Export2Excel1FileFuncs
        ''' <summary>
        ''' The workbook in the program's culture (MyCultureInfo), so that its formulas and numbers read the same
        ''' in the exported workbook: the workbook itself when it already is, else a copy opened in that culture.
        ''' </summary>
        Friend Function changeCultureInfo(ByVal WB As IWorkbook) As IWorkbook
            If WB Is Nothing Then Return Nothing
            If WB.WorkbookSet.Culture.Name = AppMain.MyCultureInfo.Name Then Return WB
            Dim OldName As String = WB.FullName
            Dim TmpFile As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xlsx")
            Try
                WB.SaveAs(TmpFile, FileFormat.OpenXMLWorkbook)
                WB.FullName = OldName
                Return Factory.GetWorkbook(TmpFile, AppMain.MyCultureInfo)
            Finally
                If System.IO.File.Exists(TmpFile) Then System.IO.File.Delete(TmpFile)
            End Try
        End Function
    End Module
End Namespace
