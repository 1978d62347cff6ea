Namespace CompareDGTH
    ''' <summary>
    ''' Written for the build from its caller (mCompareDGTH): opens an Excel file into a workbook view.
    ''' </summary>
    Friend Module mImports
        ''' <summary>Opens XlsFile as the view's workbook; False (and reported) when the file cannot be opened.</summary>
        Friend Function OpenExcel(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal XlsFile As String) As Boolean
            Try
                WBV.ActiveWorkbook = SpreadsheetGear.Factory.GetWorkbook(XlsFile)
                Return WBV.ActiveWorkbook IsNot Nothing
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "mImports.OpenExcel", "", Nothing)
                Return False
            End Try
        End Function
    End Module
End Namespace
