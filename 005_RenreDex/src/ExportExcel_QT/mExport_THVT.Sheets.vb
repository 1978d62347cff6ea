Imports BrameNix
Imports RenreDex.SG

''' <summary>
''' The material (THVL) and machine (THM) summary sheets of the Excel exports, from each item's summary table
''' (GridTHVL / GridTHM, laid out as GridTHNC: summary rows with TLRowIndex &lt; 0, then the rows of the works
''' that use them with their row of the quantities). Columns as the labour summary: B..F code, name, unit;
''' G work quantity, H norm, I coefficient, J quantity; K/L base price and amount, M/N average price and
''' amount, O/P difference, Q..S coefficient, price x coefficient and amount, T/U difference, V/W transport,
''' X/Y site price and amount, Z/AA difference. Summary rows are marked "VT" in column A for the item total.
''' </summary>
Partial Friend Module mExport_THVL

    Private Function THVT_Text(ByVal v As Object) As String
        Return Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(v, "")).Value, "").Trim
    End Function

    ''' <summary>Writes one summary sheet; IsMay picks the machine sheet (prices on "Giá Máy") over the material one ("Giá VL").</summary>
    Friend Function Write_THVT_Sheet(ByVal HMDatas() As cHMData, ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal IsMay As Boolean) As Boolean
        Try
            Dim SheetName As String = If(IsMay, "THM", "THVL")
            Dim WS As SpreadsheetGear.IWorksheet = WBV.ActiveWorkbook.Worksheets(SheetName)
            If WS Is Nothing Then Return False
            If IsMay Then
                mExport_THM.THM_Map.Clear() : mExport_THM.THM_RowsMap.Clear() : mExport_THM.THM_CVMap.Clear()
            Else
                THVL_Map.Clear()
            End If
            WS.WindowInfo.DisplayZeros = False
            Dim RowIndex As Integer = 5
            For iHM As Integer = 0 To HMDatas.Length - 1
                ' Item title row, then its rows.
                WS.Cells(RowIndex, 1).Value = "HẠNG MỤC: " & HMDatas(iHM).TenHM
                WS.Cells(RowIndex, 1).Font.Bold = True
                RowIndex += 1
                Dim dt As DataTable = HMDatas(iHM).Datas(If(IsMay, "GridTHM", "GridTHVL"))
                If dt Is Nothing OrElse dt.Rows.Count <= 1 Then RowIndex += 1 : Continue For
                Dim FirstRow As Integer = RowIndex
                Dim SumRow As Integer = -1
                Dim MSVT As String = ""
                For Each DR As DataRow In dt.Select("", "RowIndex")
                    Dim r As String = CStr(RowIndex + 1)
                    Dim TLRow As Integer = Converts.ToInt(DR.Item("TLRowIndex"), 0)
                    If TLRow < 0 Then
                        MSVT = THVT_Text(DR.Item("MSVT"))
                        If MSVT = "SUMVT" Then Continue For ' the table's total row: the item's total is written below
                        For c As Integer = 1 To 5
                            WS.Cells(RowIndex, c).Value = THVT_Text(DR.Item(c))
                        Next
                        If MSVT = "" Then RowIndex += 1 : Continue For ' a group heading
                        WS.Cells(RowIndex, 0).Value = "VT"
                        If SumRow >= 0 AndAlso RowIndex > SumRow + 1 Then WS.Cells(SumRow, 9).Formula = "=SUM(J" & SumRow + 2 & ":J" & RowIndex & ")"
                        SumRow = RowIndex
                        For c As Integer = 9 To 24
                            WS.Cells(RowIndex, c).Value = Converts.ToDbl(THVT_Text(DR.Item(c)), 0)
                        Next
                        Dim TenVT As String = THVT_Text(DR.Item("TenVT")), DVTinh As String = THVT_Text(DR.Item("DVTinh"))
                        Dim GiaGoc As Double = Converts.ToDbl(THVT_Text(DR.Item("GiaGoc")), 0), GiaHT As Double = Converts.ToDbl(THVT_Text(DR.Item("GiaHT")), 0)
                        If IsMay Then
                            Dim g As Integer = ExportExcel_QT.mExport_GiaM.GiaM_Map_Find(iHM, MSVT, TenVT, DVTinh, GiaGoc, -1, -1, -1, -1, -1, -1, -1, GiaHT)
                            If g > 0 Then
                                WS.Cells(RowIndex, 10).Formula = "='Giá Máy'!G" & g + 1
                                WS.Cells(RowIndex, 12).Formula = "='Giá Máy'!H" & g + 1
                                WS.Cells(RowIndex, 16).Formula = "='Giá Máy'!I" & g + 1
                                WS.Cells(RowIndex, 23).Formula = "='Giá Máy'!O" & g + 1
                            End If
                        Else
                            Dim g As Integer = ExportExcel_QT.mExport_GiaVL.GiaVL_Map_Find(iHM, MSVT, TenVT, DVTinh, GiaGoc, -1, -1, -1, -1, GiaHT)
                            If g > 0 Then
                                WS.Cells(RowIndex, 10).Formula = "='Giá VL'!G" & g + 1
                                WS.Cells(RowIndex, 23).Formula = "='Giá VL'!V" & g + 1
                            End If
                        End If
                        WS.Cells(RowIndex, 11).Formula = "=J" & r & "*K" & r
                        WS.Cells(RowIndex, 13).Formula = "=J" & r & "*M" & r
                        WS.Cells(RowIndex, 14).Formula = "=Round(M" & r & "-K" & r & ";0)"
                        WS.Cells(RowIndex, 15).Formula = "=J" & r & "*O" & r
                        WS.Cells(RowIndex, 17).Formula = "=M" & r & "*Q" & r
                        WS.Cells(RowIndex, 18).Formula = "=J" & r & "*R" & r
                        WS.Cells(RowIndex, 19).Formula = "=Round(R" & r & "-K" & r & ";0)"
                        WS.Cells(RowIndex, 20).Formula = "=J" & r & "*T" & r
                        WS.Cells(RowIndex, 22).Formula = "=J" & r & "*V" & r
                        WS.Cells(RowIndex, 24).Formula = "=J" & r & "*X" & r
                        WS.Cells(RowIndex, 25).Formula = "=Round(X" & r & "-K" & r & ";0)"
                        WS.Cells(RowIndex, 26).Formula = "=J" & r & "*Z" & r
                    Else
                        ' A work that uses the summary row above: its quantity from the quantities sheet, the norm, the coefficient.
                        For c As Integer = 2 To 5
                            WS.Cells(RowIndex, c).Value = THVT_Text(DR.Item(c))
                        Next
                        WS.Cells(RowIndex, 7).Value = Converts.ToDbl(THVT_Text(DR.Item("KLDM")), 0)
                        WS.Cells(RowIndex, 8).Value = 1
                        Dim tl As Integer = THVT_FindTLRow(DR, iHM, 1)
                        If tl > 0 Then
                            WS.Cells(RowIndex, 2).Formula = "='Tiên lượng'!C" & tl + 1
                            WS.Cells(RowIndex, 3).Formula = "='Tiên lượng'!D" & tl + 1
                            WS.Cells(RowIndex, 4).Formula = "='Tiên lượng'!E" & tl + 1
                            WS.Cells(RowIndex, 6).Formula = "='Tiên lượng'!M" & tl + 1
                        Else
                            WS.Cells(RowIndex, 6).Value = Converts.ToDbl(THVT_Text(DR.Item("KLTC")), 0)
                        End If
                        WS.Cells(RowIndex, 9).Formula = "=PRODUCT(G" & r & ";H" & r & ";I" & r & ")"
                        If SumRow >= 0 Then WS.Cells(RowIndex, 26).Formula = "=J" & r & "*Z" & SumRow + 1
                        If IsMay AndAlso MSVT <> "" AndAlso Not mExport_THM.THM_CVMap.ContainsKey(iHM & ">" & MSVT & ">" & TLRow) Then
                            mExport_THM.THM_CVMap.Add(iHM & ">" & MSVT & ">" & TLRow, SumRow)
                        End If
                        With WS.Cells(RowIndex, 0).EntireRow
                            .Font.Color = System.Drawing.Color.Gray
                            .Font.Italic = True
                        End With
                    End If
                    RowIndex += 1
                Next
                If SumRow >= 0 AndAlso RowIndex > SumRow + 1 Then WS.Cells(SumRow, 9).Formula = "=SUM(J" & SumRow + 2 & ":J" & RowIndex & ")"
                ' The item total: the sums of the summary rows ("VT").
                Dim a As String = (FirstRow + 1) & ":A" & RowIndex
                WS.Cells(RowIndex, 4).Value = "CỘNG HẠNG MỤC"
                For Each c As String In New String() {"L", "N", "P", "S", "U", "W", "Y", "AA"}
                    WS.Range(c & (RowIndex + 1)).Formula = "=SUMIF(A" & a & ";""VT"";" & c & (FirstRow + 1) & ":" & c & RowIndex & ")"
                Next
                WS.Range("A" & (RowIndex + 1) & ":AA" & (RowIndex + 1)).Font.Bold = True
                If IsMay Then
                    mExport_THM.THM_Map("THM" & iHM) = RowIndex
                Else
                    THVL_Map("THVL" & iHM) = RowIndex
                End If
                mSGFunctions.SetBorders(WS.Range("A" & (FirstRow + 1) & ":AA" & (RowIndex + 1)), SpreadsheetGear.BorderWeight.Hairline, SpreadsheetGear.LineStyle.Continuous)
                RowIndex += 2
            Next
            WS.Range("G6:AA" & RowIndex).NumberFormat = "###,###,###,##0.###"
            WS.Range("A6:A6").EntireColumn.Hidden = True
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "Write_THVT_Sheet", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>The material summary sheet ("THVL").</summary>
    Friend Function Write_THVL(ByVal HMDatas() As cHMData, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        Return Write_THVT_Sheet(HMDatas, WBV, False)
    End Function
End Module

Partial Friend Module mExport_THM
    ''' <summary>The machine summary sheet ("THM").</summary>
    Friend Function Write_THM(ByVal HMDatas() As cHMData, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        Return mExport_THVL.Write_THVT_Sheet(HMDatas, WBV, True)
    End Function
End Module
