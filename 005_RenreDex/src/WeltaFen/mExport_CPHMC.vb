' Relinks cost formulas on the 'HM chung' sheet to the rows of the 'THKPHM' sheet that are marked
' G in column D. _getRow_GXDs numbers those marked rows in order. Update_CPHMC then looks for each
' number as a 'Gxd.n' tag in column D of HM chung and points column F at the matching THKPHM row.
Namespace WeltaFen
Module mExport_CPHMC
    Friend Sub Update_CPHMC(ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
        Dim wsHMC As SpreadsheetGear.IWorksheet = WBV.ActiveWorkbook.Worksheets("HM chung")
        Dim strRegex As String = ""
        Dim listGXD As Object = _getRow_GXDs(WBV.ActiveWorkbook)
        If listGXD IsNot Nothing AndAlso listGXD.Count > 0 Then
            For Each igxd As Integer In listGXD.Keys
                ' Keys start at 0, so key 0 looks for 'Gxd.1'. The (?!\d) lookahead stops 'Gxd.1'
                ' from also matching 'Gxd.10'. Hashtable key order is not fixed, but each key is
                ' handled on its own.
                strRegex = "Gxd." & (igxd + 1)
                For row As Integer = 5 To Math.Min(500, wsHMC.UsedRange.Row + wsHMC.UsedRange.RowCount)
                    If System.Text.RegularExpressions.Regex.IsMatch(wsHMC.Cells("D" & row).Text, System.Text.RegularExpressions.Regex.Escape(strRegex) & "(?!\d)") Then
                        Dim curGXD As Object = Split(listGXD(igxd), "|")
                        Dim HCP As String = wsHMC.Cells("F" & row).Formula
                        ' Example: a G row at THKPHM sheet row 12 is stored as 11, so F becomes
                        ' ='THKPHM'!F12 followed by the old formula from its last '*' onward. The
                        ' old formula must contain a '*', because Substring is given LastIndexOf's
                        ' result.
                        wsHMC.Cells("F" & row).Formula = "='THKPHM'!F" & (CInt(curGXD(0)) + 1) & HCP.Substring(HCP.LastIndexOf("*"))
                    End If
                Next
            Next
        End If
        wsHMC = Nothing
    End Sub

    'Dem GXD
    Private Function _getRow_GXDs(ByVal WB As SpreadsheetGear.IWorkbook) As Hashtable
        ' Keys run 0, 1, 2, ... in sheet order. Each value is the loop row, one less than the
        ' sheet row, because the address uses row + 1. An exception, such as a missing sheet,
        ' returns whatever was collected so far.
        Dim listG As New Hashtable
        Dim count As Integer = 0

        Try
            Dim ws As SpreadsheetGear.IWorksheet = WB.Worksheets("THKPHM")
            Dim TmpStr As String = ""
            For row As Integer = 5 To Math.Min(500, ws.UsedRange.Row + ws.UsedRange.RowCount)
                TmpStr = ws.Cells("D" & (row + 1)).Text
                If (TmpStr <> "") Then _
                    TmpStr = TmpStr.ToUpper.Trim

                If (TmpStr = "G") Then
                    'row
                    listG.Add(count, row)
                    count += 1
                End If
            Next
            ws = Nothing
        Catch ex As Exception
        End Try

        Return listG
    End Function
End Module
End Namespace
