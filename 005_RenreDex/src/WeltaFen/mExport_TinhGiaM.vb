' Builds the machine-cost breakdown on the "Tính giá CM" worksheet from each item's "Data13"
' table, and records where each machine row ends up. ExportVatLieu clears TinhGiaM_VTMap and then
' calls ExportVatLieu_HM once per item. It passes one zero-based RowIndex by reference, so each
' section starts below the previous one. ExportVatLieu_HM writes title and header rows, then walks
' the item rows and writes live formulas that sum each sub-group and roll the sub-totals into the
' machine row, using getThanhTienRound for optional rounding. A last pass over the written rows
' adds more keys to TinhGiaM_VTMap.
Imports BrameNix
Imports MiraLio
Imports SpreadsheetGear
Imports RenreDex.Zendaria.EtaData
Imports BrameNix.Converts

Namespace WeltaFen
Module mExport_TinhGiaM

    ''' <summary>
    ''' Maps a machine key (code, name, unit and amount joined by ConstDefinition.sp_iDataRow) to
    ''' its zero-based row on "Tính giá CM". Entries are added only when the key is absent, so the
    ''' first row written for a key is kept. ExportVatLieu clears it at the start of every export.
    ''' </summary>
    Friend TinhGiaM_VTMap As New Hashtable

    ''' <summary>
    ''' Rounding settings copied from the default price set, DGCollection.DGCollect(""), each time
    ''' ExportVatLieu_HM runs.
    ''' </summary>
    Private TinhGiaCM_Round_CPKhauHao As Integer = 0
    Private TinhGiaCM_Round_CPSuaChua As Integer = 0
    Private TinhGiaCM_Round_CPKhac As Integer = 0

    Private TinhGiaCM_Round_CPNL As Integer = 0
    Private TinhGiaCM_Round_CPTL As Integer = 0

    ''' <summary>
    ''' Paints the cell with ErrorCellColor when ToDbl turns its value into 0, which flags a missing
    ''' or zero quantity or price, and otherwise with EnableCellColor. Any failure is reported
    ''' through mEEr rather than thrown.
    ''' </summary>
    Private Sub MakeColorNoteForError(ByVal Cell As IRange)
        Try
            With Cell
                If ToDbl(.Value, 0) = 0 Then
                    .Interior.Color = ErrorCellColor
                Else
                    .Interior.Color = EnableCellColor
                End If
            End With
        Catch ex As Exception
            mEEr.Report(ex, "MakeColorNoteForError", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one item's section starting at RowIndex and leaves RowIndex one row past a blank gap
    ''' after it. Returns False when the item's cost method is not a direct one or when any step
    ''' throws.
    ''' </summary>
    Private Function ExportVatLieu_HM(ByVal HMData As cHMData, ByVal WS As IWorksheet, ByVal iHMIndex As Integer, ByRef RowIndex As Integer) As Boolean
        Try
            With WS
                Dim CellValue As String
                Dim MaHieuChiPhi() As String
                Dim VD As New WelroVan.Range(-1, -1, 0, 0)
                Dim textDG As String = ""
                ' When no default price set exists, the rounding fields keep whatever values the
                ' previous call left in them.
                If DGCollection.DGCollect("") IsNot Nothing Then
                    Dim DG As RenreDex.Zendaria.EtaData.cDonGia = DGCollection.DGCollect("")
                    TinhGiaCM_Round_CPKhauHao = DG.TinhGiaCM_Round_CPKhauHao
                    TinhGiaCM_Round_CPSuaChua = DG.TinhGiaCM_Round_CPSuaChua
                    TinhGiaCM_Round_CPKhac = DG.TinhGiaCM_Round_CPKhac

                    TinhGiaCM_Round_CPNL = DG.TinhGiaCM_Round_CPNL
                    TinhGiaCM_Round_CPTL = DG.TinhGiaCM_Round_CPTL

                End If
                Dim giaCode As String
                With WS
                    Dim dt As DataTable = CType(HMData.Datas("Data13"), DataTable)
                    Dim cInfo As Object = HMData.DatasInfos("Data13")
                    ' The info string is split on ";". Its first part must contain "tructiep"
                    ' (case-insensitive) or the item is skipped with False, before any row is
                    ' written. Its optional second part, textDG, later decides whether labour
                    ' prices link to the labour sheet.
                    If cInfo IsNot Nothing AndAlso cInfo.ToString <> "" Then
                        MaHieuChiPhi = Split(cInfo.ToString, ";")
                        If Not MaHieuChiPhi(0).ToLower.Contains("tructiep") Then Return False
                        If MaHieuChiPhi.Length > 1 Then textDG = MaHieuChiPhi(1)
                    End If

                    ' An empty or missing table still uses one row here and one more at the end,
                    ' so each item keeps its own gap.
                    If dt Is Nothing Then
                        RowIndex = RowIndex + 1
                    Else
                        If dt.Rows.Count <= 1 Then
                            RowIndex = RowIndex + 1
                        Else

                            ' Sorting on the RowIndex column makes dRows follow the sheet layout,
                            ' whatever order the table's rows are stored in. The header block
                            ' reads dRows(0) through dRows(4); with fewer rows the indexing
                            ' throws, and the Catch turns that into False.
                            Dim dRows() As DataRow = dt.Select("", "RowIndex")

                            ' The first three rows are titles, each merged across A:J. The first
                            ' title uses size 14 and the next two size 11.
                            For iROW As Integer = 0 To 2
                                CellValue = ToStr(dRows(iROW).Item("STT"), "")
                                VD = New WelroVan.Range(1, 1, CellValue)
                                CellValue = VD.Value
                                With .Range("A" & (RowIndex + 1) & ":J" & (RowIndex + 1))
                                    .Merge()
                                    .Value = CellValue
                                    .HorizontalAlignment = 2
                                    With .Font
                                        .Bold = True
                                        .Size = IIf(iROW = 0, 14, 11)
                                    End With
                                End With
                                RowIndex = RowIndex + 1
                            Next

                            ' The fourth row is a subtitle merged across A:J in italics.
                            CellValue = ToStr(dRows(3).Item("STT"), "")
                            VD = New WelroVan.Range(1, 1, CellValue)
                            CellValue = VD.Value
                            With .Range("A" & (RowIndex + 1) & ":J" & (RowIndex + 1))
                                .Merge()
                                .Value = CellValue
                                .HorizontalAlignment = 3
                                .Font.Italic = True
                            End With
                            RowIndex = RowIndex + 1

                            ' The fifth row holds the column headings, copied cell by cell into
                            ' columns A to J.
                            For iCol As Integer = 0 To 9
                                CellValue = ToStr(dRows(4).Item(iCol), "")
                                VD = New WelroVan.Range(1, 1, CellValue)
                                CellValue = VD.Value
                                With .Cells(RowIndex, iCol)
                                    .Value = CellValue
                                    .Font.Bold = True
                                    .HorizontalAlignment = 2
                                    .VerticalAlignment = 1
                                    .WrapText = True
                                End With
                            Next

                            SG.mSGFunctions.SetBorders(.Range(RowIndex, 0, RowIndex, 9), CType(1, BorderWeight), CType(6, LineStyle))

                            RowIndex = RowIndex + 1
                            ' rTamTinh marks the first item row, so the block's borders and
                            ' formats can be applied once the loop ends.
                            Dim rTamTinh As Integer = RowIndex
                            Dim VT_Code As String = ""
                            ' These hold the zero-based rows of the current machine (vtKH_Row) and
                            ' of its three sub-group headers (vtSC_Row, vtK_Row, vtM_Row). Each
                            ' stays -1 until its group type is first met.
                            Dim vtKH_Row As Integer = -1
                            Dim vtSC_Row As Integer = -1
                            Dim vtK_Row As Integer = -1
                            Dim vtM_Row As Integer = -1
                            Dim TenSpecial As String = ""
                            For iItem As Integer = 5 To dRows.Length - 1
                                Dim SoLuongKH_CPM As Double = 0
                                Dim dr As DataRow = dRows(iItem)
                                Dim Nhom As String = ToStr(dr("Nhom"), "")
                                Dim MSVT As String = ToStr(dr("MSVT"), "")

                                ' Column 0 (A) is not copied for item rows. Only columns B to J
                                ' take the source values.
                                For iCol As Integer = 1 To 9
                                    VD = New WelroVan.Range(1, 1, ToStr((dRows(iItem).Item(iCol)), ""))
                                    CellValue = VD.Value
                                    .Cells(RowIndex, iCol).Value = CellValue

                                    ' For a machine row, the name in column C and the quantity in
                                    ' column H are captured for the default-quantity and
                                    ' QuanDoiMode checks below.
                                    If Nhom = "M" Then
                                        Select Case iCol
                                            Case 2
                                                TenSpecial = ToStr(VD.Value, "")
                                            Case 3
                                                Dim teTam As String = ToStr(VD.Value, "")
                                            Case 7
                                                SoLuongKH_CPM = ToDbl(VD.Value, 0)
                                        End Select
                                    End If
                                Next


                                Select Case MSVT
                                    Case "CPKhauHao"
                                        .Cells(RowIndex, 9).Formula = "=G" & (vtKH_Row + 1) & "*F" & (RowIndex + 1) _
                                                & "*I" & (RowIndex + 1) & "/H" & (vtKH_Row + 1) & "/100"
                                        MakeColorNoteForError(.Cells(RowIndex, 8))
                                    Case "CPSuaChua"
                                        .Cells(RowIndex, 9).Formula = "=G" & (vtKH_Row + 1) & "*F" & (RowIndex + 1) _
                                                & "/H" & (vtKH_Row + 1) & "/100"
                                    Case "CPKhac"
                                        .Cells(RowIndex, 9).Formula = "=G" & (vtKH_Row + 1) & "*F" & (RowIndex + 1) _
                                                & "/H" & (vtKH_Row + 1) & "/100"
                                End Select


                                ' Sub-group headers CT0, NC0 and NL0 each close the sum of the
                                ' group before them and open their own. A new M row closes the
                                ' last group and the previous machine's total. This makes the
                                ' group order within a machine matter.
                                Select Case Nhom
                                    Case "M"
                                        ' Sums the rows strictly between the last NL0 header and
                                        ' this row. For example, vtM_Row 10 and RowIndex 14 give
                                        ' SUM(J12:J14), which is zero-based rows 11 to 13. The
                                        ' check skips a header that has no rows under it.
                                        If vtM_Row > 0 AndAlso vtM_Row + 2 <= RowIndex Then
                                            .Cells(vtM_Row, 9).Formula = "=" & getThanhTienRound("SUM(J" & (vtM_Row + 2) & ":J" & RowIndex & ")")
                                        End If
                                        ' Finishes the previous machine before vtKH_Row moves on:
                                        ' its J becomes the sum of its three sub-group headers,
                                        ' and its key is registered.
                                        If vtKH_Row > 0 Then
                                            .Cells(vtKH_Row, 9).Formula = "=" & getThanhTienRound("J" & (vtSC_Row + 1) & "+J" & (vtK_Row + 1) & "+J" & (vtM_Row + 1))
                                            If Not TinhGiaM_VTMap.ContainsKey(VT_Code) Then
                                                TinhGiaM_VTMap.Add(VT_Code, vtKH_Row)
                                            End If
                                        End If
                                        Dim maVT As String = ToStr(dRows(iItem).Item("MSVT"), "")
                                        VD.FromStr(1, 1, maVT)
                                        maVT = VD.Value
                                        Dim tenVT As String = ToStr(dRows(iItem).Item("TenVT"), "")
                                        VD.FromStr(1, 1, tenVT)
                                        tenVT = VD.Value
                                        Dim dvTinh As String = ToStr(dRows(iItem).Item("DVTinh"), "")
                                        VD.FromStr(1, 1, dvTinh)
                                        dvTinh = VD.Value
                                        Dim thanhTien As String = ToStr(dRows(iItem).Item("ThanhTien"), "")
                                        VD.FromStr(1, 1, thanhTien)
                                        thanhTien = VD.Value
                                        ' The key is built from the row's cleaned code, name, unit
                                        ' and numeric amount, so equal machines across items share
                                        ' one map entry.
                                        VT_Code = maVT & ConstDefinition.sp_iDataRow & tenVT & ConstDefinition.sp_iDataRow & dvTinh _
                                                & ConstDefinition.sp_iDataRow & ToDbl(thanhTien, 0)
                                        vtKH_Row = RowIndex
                                        ' A zero or blank machine quantity is replaced by 110,
                                        ' both for the local value and in column H. This means the
                                        ' H divisor in the cost-row formulas is never 0.
                                        If SoLuongKH_CPM = 0 Then
                                            SoLuongKH_CPM = 110
                                            .Cells("H" & (vtKH_Row + 1)).Value = 110
                                        End If
                                        .Range(RowIndex, 0, RowIndex, 9).Font.Bold = True
                                        MakeColorNoteForError(.Cells(RowIndex, 6))
                                        MakeColorNoteForError(.Cells(RowIndex, 7))
                                    Case "CT"
                                        .Cells(RowIndex, 2).Value = ""
                                        MakeColorNoteForError(.Cells(RowIndex, 5))
                                    Case "CT0"
                                        vtSC_Row = RowIndex
                                        With .Range(RowIndex, 0, RowIndex, 9).Font
                                            .Color = System.Drawing.Color.Blue
                                        End With
                                    Case "NC0"
                                        ' Closes the CT0 group in the same way, summing the rows
                                        ' between vtSC_Row and this row.
                                        If vtSC_Row + 2 <= RowIndex Then
                                            .Cells(vtSC_Row, 9).Formula = "=" & getThanhTienRound("SUM(J" & (vtSC_Row + 2) & ":J" & RowIndex & ")")
                                        End If
                                        vtK_Row = RowIndex
                                        With .Range(RowIndex, 0, RowIndex, 9).Font
                                            .Color = System.Drawing.Color.Blue
                                        End With
                                    Case "NL0"
                                        ' Closes the NC0 group, then makes this NL0 row the header
                                        ' of the last sub-group.
                                        If vtK_Row + 2 <= RowIndex Then
                                            .Cells(vtK_Row, 9).Formula = "=" & getThanhTienRound("SUM(J" & (vtK_Row + 2) & ":J" & RowIndex & ")")
                                        End If
                                        vtM_Row = RowIndex
                                        With .Range(RowIndex, 0, RowIndex, 9).Font
                                            .Color = System.Drawing.Color.Blue
                                        End With
                                        ' In QuanDoiMode, a machine whose name starts with "QM"
                                        ' takes its price (G) from this NL0 row's subtotal instead
                                        ' of a fixed value.
                                        If QuanDoiMode AndAlso TenSpecial.StartsWith("QM") AndAlso vtKH_Row > 0 Then
                                            .Cells(vtKH_Row, 6).Formula = "=J" & (RowIndex + 1)
                                        End If
                                    ' By default the price cell repeats the source price. Unless
                                    ' textDG selects the average-price or "GiaGoc x " methods, it
                                    ' links to the matching row on "Tính giá NC", found by item
                                    ' index and code, with an ">LM" variant tried second.
                                    Case "NC" '20082014
                                        VD = New WelroVan.Range(1, 1, ToStr(dRows(iItem).Item(6), ""))
                                        CellValue = VD.Value
                                        giaCode = "=" & VD.Value

                                        If textDG.StartsWith("TheoGiaTBNC:") = False AndAlso textDG.Contains("GiaGoc x ") = False Then
                                            If TinhGiaNC_VTMap.ContainsKey(iHMIndex & ">" & MSVT) Then
                                                ' Because + binds tighter than &, the zero-based map
                                                ' row is first turned into a one-based row number
                                                ' and then appended to the column letter.
                                                giaCode = "='Tính giá NC'!" & TinhGiaNC_CotGiaNC & TinhGiaNC_VTMap.Item(iHMIndex & ">" & MSVT) + 1
                                            ElseIf TinhGiaNC_VTMap.ContainsKey(iHMIndex & ">" & MSVT & ">LM") Then
                                                giaCode = "='Tính giá NC'!" & TinhGiaNC_CotGiaNC & TinhGiaNC_VTMap.Item(iHMIndex & ">" & MSVT & ">LM") + 1
                                            End If
                                        End If
                                        With .Cells(RowIndex, 6)
                                            .Formula = giaCode
                                            ' If the linked cell does not evaluate to the source
                                            ' price, the formula is replaced by the literal source
                                            ' value, so the sheet always shows the source price.
                                            If ToDbl(.Value, 0) <> ToDbl(VD.Value, 0) Then .Value = ToDbl(VD.Value, 0)
                                        End With
                                        .Cells(RowIndex, 9).Formula = "=F" & (RowIndex + 1) & "*G" & (RowIndex + 1)
                                        MakeColorNoteForError(.Cells(RowIndex, 5))
                                        MakeColorNoteForError(.Cells(RowIndex, 6))
                                    Case "NL"
                                        If MSVT = "ZNL999" Then
                                            .Cells(RowIndex, 9).Formula = "=Fz*Gz*Iz/100".Replace("z", RowIndex + 1)
                                        Else
                                            .Cells(RowIndex, 9).Formula = "=Fz*Gz*Iz".Replace("z", RowIndex + 1)
                                        End If
                                        MakeColorNoteForError(.Cells(RowIndex, 5))
                                        MakeColorNoteForError(.Cells(RowIndex, 6))
                                        MakeColorNoteForError(.Cells(RowIndex, 8))      '26092018
                                End Select

                                RowIndex = RowIndex + 1
                            Next
                            ' Runs only if at least one item row was written. It closes the last
                            ' NL0 group and the last machine, which no later M row will close.
                            If rTamTinh <> RowIndex Then
                                If vtM_Row > 0 Then
                                    If vtM_Row + 2 <= RowIndex Then
                                        .Cells(vtM_Row, 9).Formula = "=" & getThanhTienRound("SUM(J" & (vtM_Row + 2) & ":J" & RowIndex & ")")
                                    End If
                                    If Not TinhGiaM_VTMap.ContainsKey(VT_Code) Then
                                        TinhGiaM_VTMap.Add(VT_Code, vtKH_Row)
                                    End If
                                End If
                                If vtKH_Row > 0 Then
                                    .Cells(vtKH_Row, 9).Formula = "=" & getThanhTienRound("J" & (vtSC_Row + 1) & "+J" & (vtK_Row + 1) & "+J" & (vtM_Row + 1))
                                End If


                                ' Borders, alignment and number formats cover the item block from
                                ' rTamTinh down to the last written row.
                                SG.mSGFunctions.SetBorders(.Range(rTamTinh, 0, RowIndex - 1, 9), CType(0, BorderWeight), CType(6, LineStyle))
                                .Range("B" & (rTamTinh + 1) & ":B" & RowIndex).HorizontalAlignment = 2
                                .Range("E" & (rTamTinh + 1) & ":F" & RowIndex).HorizontalAlignment = 2
                                .Range("H" & (rTamTinh + 1) & ":H" & RowIndex).HorizontalAlignment = 2
                                .Range("G" & (rTamTinh + 1) & ":G" & RowIndex).NumberFormat = "###,###,###,##0"
                                .Range("J" & (rTamTinh + 1) & ":J" & RowIndex).NumberFormat = "###,###,###,##0"
                                .Range("I" & (rTamTinh + 1) & ":I" & RowIndex).NumberFormat = "###,##0.0000" '20191001
                            End If
                        End If
                    End If
                End With
                ' Leaves one blank row after every section, whether or not it had data.
                RowIndex = RowIndex + 1
            End With
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "ExportVatLieu_HM", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Wraps the formula in ROUND(...;MyCT.Round_ThanhTien) when MyCT.IsRound is set. For example,
    ''' "SUM(J12:J14)" with 0 digits becomes "ROUND(SUM(J12:J14);0)". Otherwise the formula is
    ''' returned unchanged.
    ''' </summary>
    Public Function getThanhTienRound(ByVal formula As String) As String
        If MyCT.IsRound Then
            Return "ROUND(" & formula & ";" & MyCT.Round_ThanhTien & ")"
        Else
            Return formula
        End If
    End Function

    ''' <summary>
    ''' Returns False when the sheet is missing or an error escapes. A False result from a single
    ''' ExportVatLieu_HM call is ignored, and the loop moves on to the next item.
    ''' </summary>
    Friend Function ExportVatLieu(ByVal HMDatas() As cHMData, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        Try
            ' Cleared first so that keys from an earlier export cannot point at rows on the
            ' rebuilt sheet.
            TinhGiaM_VTMap.Clear()
            Dim WS As IWorksheet = WBV.ActiveWorkbook.Worksheets("Tính giá CM")
            If WS Is Nothing Then Return False
            Dim RowIndexData As Integer = 0
            Dim VT_Code As String
            For iHM As Integer = 0 To HMDatas.Length - 1
                ExportVatLieu_HM(HMDatas(iHM), WS, iHM, RowIndexData)
            Next
            ' Any row from index 5 with a positive integer in column B gets a key from columns C,
            ' D and E plus the evaluated J amount. Keys the sections already added keep their
            ' first row.
            For iRow As Integer = 5 To RowIndexData
                With WS
                    If ToInt(.Cells(iRow, 1).Value, 0) > 0 Then
                        VT_Code = .Cells(iRow, 2).Value & ConstDefinition.sp_iDataRow & .Cells(iRow, 3).Value & ConstDefinition.sp_iDataRow & .Cells(iRow, 4).Value _
                                            & ConstDefinition.sp_iDataRow & ToStr(ToDbl(.Cells(iRow, 9).Value, 0), "")
                        If Not TinhGiaM_VTMap.ContainsKey(VT_Code) Then
                            TinhGiaM_VTMap.Add(VT_Code, iRow)
                        End If
                    End If
                End With
            Next
            ' The font is set across the whole used range in one step, after all sections are
            ' written.
            WS.UsedRange.Font.Name = AppMain.DefaultFontName
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "mExport_GiaVL.ExportVatLieu", "", Nothing)
            Return False
        End Try
    End Function

End Module
End Namespace
