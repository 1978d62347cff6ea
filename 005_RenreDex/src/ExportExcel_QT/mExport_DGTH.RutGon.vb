Imports BrameNix
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports RenreDex.SG.mSGFunctions

Namespace ExportExcel_QT
Partial Module mExport_DGTH

    ''' <summary>
    ''' The short unit price summary "ĐGTH rút gọn": every row of the "ĐGTH" sheet (written by Write_DGTH) linked
    ''' back to it with only A STT, B code, C name, D unit, E quantity, F unit price and G amount. A row of the
    ''' wide layout (materials/labour/machines apart, total in P) takes its unit price from K and its amount
    ''' from P; a row of the plain layout from G and H. Returns False when there is no "ĐGTH" sheet.
    ''' </summary>
    Friend Function Write_DGTH_RutGon(ByRef WBV As WorkbookView) As Boolean
        Try
            Dim Src As IWorksheet = WBV.ActiveWorkbook.Worksheets("ĐGTH")
            If Src Is Nothing Then Return False
            Dim WS As IWorksheet = WBV.ActiveWorkbook.Worksheets("ĐGTH rút gọn")
            If WS Is Nothing Then
                WS = WBV.ActiveWorkbook.Worksheets.Add()
                WS.Name = "ĐGTH rút gọn"
            End If
            WS.WindowInfo.DisplayZeros = False
            Dim LastRow As Integer = Src.UsedRange.Row + Src.UsedRange.RowCount - 1
            Dim r As String
            For RowIndex As Integer = 0 To LastRow
                r = CStr(RowIndex + 1)
                If Converts.ToStr(Src.Cells(RowIndex, 1).Text, "") = "" AndAlso Converts.ToStr(Src.Cells(RowIndex, 2).Text, "") = "" _
                    AndAlso Converts.ToStr(Src.Cells(RowIndex, 3).Text, "") = "" Then Continue For
                Dim Wide As Boolean = (Src.Cells(RowIndex, 15).Formula <> "" OrElse Src.Cells(RowIndex, 10).Formula <> "")
                For c As Integer = 0 To 4
                    WS.Cells(RowIndex, c).Formula = "=IF('ĐGTH'!" & mMath.ABCHex(c + 1) & r & "="""";"""";'ĐGTH'!" & mMath.ABCHex(c + 1) & r & ")"
                Next
                WS.Cells(RowIndex, 5).Formula = "='ĐGTH'!" & If(Wide, "K", "G") & r
                WS.Cells(RowIndex, 6).Formula = "='ĐGTH'!" & If(Wide, "P", "H") & r
                WS.Cells(RowIndex, 0).EntireRow.Font.Bold = Src.Cells(RowIndex, 3).Font.Bold
            Next
            If LastRow >= 0 Then
                WS.Range("E1:E" & (LastRow + 1)).NumberFormat = "###,##0.0000"
                WS.Range("F1:G" & (LastRow + 1)).NumberFormat = "###,###,###,##0"
            End If
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "Write_DGTH_RutGon", "", Nothing)
            Return False
        End Try
    End Function

End Module
End Namespace
