Imports BrameNix
Imports SpreadsheetGear


Namespace CompareDGTH
Module mCompareDGTH
    Dim WBV As New SpreadsheetGear.Windows.Forms.WorkbookView
    ''' <summary>
    ''' Looks for the "STT" cell on sheet "ĐGTH" and starts at B1, making iHMIndex + 1 successive
    ''' Find calls, so iHMIndex = 0 takes the first match and 1 takes the second. The table rows are
    ''' then matched against the sheet rows below that cell. If Find returns Nothing, the loop stops
    ''' searching and no cell is compared.
    ''' </summary>
    Friend Sub CompareDGTH(ByVal XlsFile As String, DGTHDataTable As DataTable, iHMIndex As Integer)

        If IO.File.Exists(XlsFile) Then
            Dim iSheet As SpreadsheetGear.IWorksheet
            Dim iRng1 As SpreadsheetGear.IRange
            Dim bLocked As Boolean = False
            Try
                If Not (IO.File.Exists(XlsFile)) Then Exit Sub

                ' A fresh WorkbookView replaces the module field on every call, so nothing from a
                ' previous workbook carries over.
                WBV = New SpreadsheetGear.Windows.Forms.WorkbookView

                WBV.GetLock()
                ' bLocked records that the lock is held, so that Finally releases it only when the
                ' normal path has not already done so.
                bLocked = True

                Dim bHasChange As Boolean = False
                If Not mImports.OpenExcel(WBV, XlsFile) Then Exit Sub

                iSheet = WBV.ActiveWorkbook.Worksheets("ĐGTH")
                If iSheet Is Nothing Then Exit Sub

                iRng1 = iSheet.Cells("B1")
                ''"STT"
                For i As Integer = 0 To iHMIndex
                    If iRng1 IsNot Nothing Then
                        iRng1 = iSheet.UsedRange.Find("STT", iRng1, SpreadsheetGear.FindLookIn.Values, SpreadsheetGear.LookAt.Whole, SpreadsheetGear.SearchOrder.ByRows, SpreadsheetGear.SearchDirection.Next, True)
                    End If
                Next
                If (iRng1 IsNot Nothing) Then
                    ' Skips the TH, CH and SUM group rows and sorts the rest by RowIndex. Each
                    ' remaining row is then paired in order with the next sheet row below the
                    ' header, so the sheet rows must follow the same order with no gaps.
                    Dim sDataRows() = DGTHDataTable.Select("(Nhom<>'TH')AND(Nhom<>'CH')AND(Nhom<>'SUM')", "RowIndex")
                    If sDataRows IsNot Nothing AndAlso sDataRows.Length > 0 Then
                        Dim indR As Integer = iRng1.Row
                        Dim thanhtien, thanhtienth As Double
                        For iRow As Integer = 0 To sDataRows.Length - 1
                            indR += 1
                            thanhtien = Converts.ToDbl(sDataRows(iRow)("ThanhTien"), 0)
                            ' Cells(row, column) here takes indexes relative to the sheet, with
                            ' indR starting from the header's Row. A blank or non-numeric cell
                            ' reads as 0 through the default of ToDbl.
                            thanhtienth = Converts.ToDbl(iSheet.Cells(indR, 7).Value, 0)
                            ' Small rounding differences are tolerated: for example, 100.05
                            ' against 100 gives 0.05 and is not marked, while 100.2 gives 0.2 and
                            ' turns the cell red.
                            If Math.Abs(thanhtien - thanhtienth) >= 0.1 Then
                                iSheet.Cells(indR, 7).Interior.Color = Color.Red
                                bHasChange = True
                            End If
                        Next
                    End If
                End If
                ' The workbook is written back only when at least one cell was marked.
                If bHasChange Then WBV.ActiveWorkbook.Save()
                iSheet = Nothing
                WBV.ReleaseLock()
                ' Cleared so that Finally does not release the lock a second time.
                bLocked = False

            Catch ex As Exception
                ' Errors are reported and swallowed, so the caller gets no sign of failure.
                mEEr.Report(ex, "ExtractGiaTB", "", Nothing)
            Finally
                If bLocked Then WBV.ReleaseLock()
            End Try
        End If ''IO.File.Exists(XlsFile) 
    End Sub

End Module
End Namespace
