' Written for the build (the first commit has no xlsTools): Form1's tool "Link giá VL từ bảng THVL sang Chiết tính,
' PTVT" on an exported workbook. The material summary sheet "THVL" marks each material's summary row with "VT" in
' column A and holds its name in E, its unit in F and its site price in X (ExportExcel_QT Write_THVT_Sheet); the
' material lines of "Chiết tính" (name " - ..." in E, unit in F, price in H) and of "PTVT" (name " - ..." in D,
' unit in E, site price in P) get their price as a formula on that THVL row, matched by name and unit.
Namespace xlsTools
    Friend Module mLinkGiaVTFromTHVT

        ''' <summary>Links the prices and saves the workbook; True when at least one price was linked.</summary>
        Friend Function LinkGiaVTFromTHVT(ByVal FileName As String) As Boolean
            Dim wb As SpreadsheetGear.IWorkbook = SpreadsheetGear.Factory.GetWorkbook(FileName)
            Try
                Dim wsTHVL As SpreadsheetGear.IWorksheet = wb.Worksheets("THVL")
                If wsTHVL Is Nothing Then
                    MsgBox("File không có bảng THVL.", MsgBoxStyle.Exclamation)
                    Return False
                End If
                Dim THVLRows As New Hashtable
                For r As Integer = 0 To LastRow(wsTHVL)
                    If CellText(wsTHVL, r, 0) = "VT" Then
                        Dim k As String = VTKey(CellText(wsTHVL, r, 4), CellText(wsTHVL, r, 5))
                        If Not THVLRows.ContainsKey(k) Then THVLRows.Add(k, r)
                    End If
                Next
                If THVLRows.Count = 0 Then Return False

                Dim n As Integer = 0
                n += LinkSheet(wb.Worksheets("Chiết tính"), 4, 5, 7, THVLRows)
                n += LinkSheet(wb.Worksheets("PTVT"), 3, 4, 15, THVLRows)
                If n > 0 Then wb.Save()
                Return n > 0
            Finally
                wb.Close()
            End Try
        End Function

        Private Function LinkSheet(ByVal ws As SpreadsheetGear.IWorksheet, ByVal ColTen As Integer, ByVal ColDVT As Integer,
                                   ByVal ColGia As Integer, ByVal THVLRows As Hashtable) As Integer
            If ws Is Nothing Then Return 0
            Dim n As Integer = 0
            For r As Integer = 0 To LastRow(ws)
                Dim Ten As String = CellText(ws, r, ColTen)
                ' Only the lines of a work's materials (" - name") are linked.
                If Not Ten.StartsWith("-") Then Continue For
                Dim k As String = VTKey(Ten.TrimStart("-"c, " "c), CellText(ws, r, ColDVT))
                If THVLRows.ContainsKey(k) Then
                    ws.Cells(r, ColGia).Formula = "='THVL'!X" & (CInt(THVLRows(k)) + 1)
                    n += 1
                End If
            Next
            Return n
        End Function

        Private Function LastRow(ByVal ws As SpreadsheetGear.IWorksheet) As Integer
            Dim u As SpreadsheetGear.IRange = ws.UsedRange
            Return u.Row + u.RowCount - 1
        End Function

        Private Function CellText(ByVal ws As SpreadsheetGear.IWorksheet, ByVal r As Integer, ByVal c As Integer) As String
            Return BrameNix.Converts.ToStr(ws.Cells(r, c).Text, "").Trim
        End Function

        Private Function VTKey(ByVal Ten As String, ByVal DVT As String) As String
            Return Ten.Trim.ToLower & BrameNix.ConstDefinition.sp_iDataRow & DVT.Trim.ToLower
        End Function
    End Module
End Namespace
