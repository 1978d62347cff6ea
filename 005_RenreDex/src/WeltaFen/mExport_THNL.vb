' Builds the "THNL" worksheet from per-HM temp files. Write_THNL clears THNL_Map and walks the HM
' array, passing one zero-based row cursor by reference so each HM block starts where the previous
' one ended. Write_THNL_HM reads and deletes the HM's temp file, decompresses it twice, and parses
' it into a DataTable. It then writes the rows in RowIndex order, styling each row and building
' formulas from its Nhom value. Along the way it records named ranges and row positions that other
' code can look up, and Write_THNL finishes with column and page setup.
Imports MiraLio
Imports BrameNix
Imports RenreDex.EtaMDB
Imports FenveVia
Imports FenveVia.Compression
Imports RenreDex.SG.mSGFunctions
Imports SpreadsheetGear
Imports System.IO
Namespace WeltaFen
Module mExport_THNL
    ''' <summary>
    ''' Maps a column C code, or "Q" plus that code, to the zero-based row of its NL line; the first
    ''' row seen for a key wins, and the map is emptied on each Write_THNL call.
    ''' </summary>
    Friend THNL_Map As New Hashtable
    ''' <summary>
    ''' Returns False if the sheet is missing or an exception is reported; a failing HM does not
    ''' stop the HMs after it.
    ''' </summary>
    Friend Function Write_THNL(ByVal HMDatas() As cHMData, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        Try
            Dim WS As SpreadsheetGear.IWorksheet = WBV.ActiveWorkbook.Worksheets("THNL")
            If WS Is Nothing Then Return False

            ' Zero-based row cursor shared by every HM block; A1-style references below add 1 to
            ' it.
            Dim RowIndex As Integer = 0
            THNL_Map.Clear()
            For iHM As Integer = 0 To HMDatas.Length - 1
                ' The result is ignored; an HM skipped before any row is written leaves RowIndex
                ' unchanged.
                Write_THNL_HM(HMDatas(iHM), iHM, WS, RowIndex)
            Next

            With WS
                ' Column A keeps the Nhom tags that the SUMIF formulas test, so it is hidden
                ' rather than cleared.
                .Range("A6:A7").EntireColumn.Hidden = True
                .Range("B6:O6").EntireColumn.AutoFit()
                ' The cell loop copies every DataTable column, so columns past O spill into P
                ' onward; this clears P to R over the written rows.
                .Range("P1:R" & RowIndex + 1).Clear()

                .UsedRange.Font.Name = AppMain.DefaultFontName
                PageSetup(WS, "O", True, 100, "Dự toán Eta 2012", "Trang &P", "", "", "A1:O" & RowIndex + 1, 1, 3, 54, 54)
            End With
            Return True

        Catch ex As Exception
            mEEr.Report(ex, "Write_THNL", "", Nothing)
            Return False
        End Try
    End Function
    Private Function Write_THNL_HM(ByVal HMData As cHMData, ByVal iHMIndex As Integer, ByVal WS As SpreadsheetGear.IWorksheet, ByRef RowIndex As Integer) As Boolean
        Try
            With WS
                ' Checked before the temp file is touched, so a skipped HM's file is neither read
                ' nor deleted.
                If AppMain.MyCT.HangMucs(iHMIndex).May_CachTinhGiaMay = 0 Then
                    Return False
                End If

                ' The file name combines the HM index with AppMain.ExportExcel_TempFile_Time, so
                ' only files from the same export run match.
                If IO.File.Exists(ZentaLio.PathRoot & "Temp\TempExportExcel_THNL_HM" & iHMIndex & "_" & AppMain.ExportExcel_TempFile_Time & ".tmp") = False Then Return False
                Dim ByteData() As Byte = File.ReadAllBytes(ZentaLio.PathRoot & "Temp\TempExportExcel_THNL_HM" & iHMIndex & "_" & AppMain.ExportExcel_TempFile_Time & ".tmp")
                Try
                    ' The file is consumed once; a failed delete is ignored and the export goes
                    ' on.
                    Kill(ZentaLio.PathRoot & "Temp\TempExportExcel_THNL_HM" & iHMIndex & "_" & AppMain.ExportExcel_TempFile_Time & ".tmp")
                Catch ex As Exception

                End Try

                ' The bytes are decompressed with a key, decoded as UTF-8, decompressed again as a
                ' string, and only then parsed into a table.
                ByteData = CompressFuns.DecompressByte(ByteData, "has$7a6ysgyu")
                If ByteData Is Nothing Then Return False
                Dim Chuoi As String = System.Text.ASCIIEncoding.UTF8.GetString(ByteData)
                If Chuoi = "" Then Return False
                Chuoi = CompressFuns.DeCompressString(Chuoi, "")
                Dim HMDT As DataTable = MDBFunctions.Str2DataTable(Chuoi)
                ByteData = Nothing : Chuoi = Nothing
                If HMDT Is Nothing Then Return False

                Dim siNhom As String
                ' Leaves one blank row between consecutive HM blocks.
                If iHMIndex > 0 Then RowIndex += 1
                Dim vtNL As New List(Of Integer)

                If HMDT Is Nothing Then
                    RowIndex += 1
                ElseIf HMDT.Rows.Count = 1 Then
                    RowIndex += 1
                Else
                    Dim iCOL_COUNT As Integer = HMDT.Columns.Count
                    ' The empty filter keeps all rows, and the sort follows the RowIndex column
                    ' rather than the table's own order.
                    Dim aROW() As DataRow = HMDT.Select("", "RowIndex")
                    If aROW Is Nothing Then Return False
                    ' These hold the first NL/TNL row, the row before the latest SUM, and the
                    ' current NL parent row; -1 means none has been seen yet.
                    Dim _RowIndex_NL As Integer = -1
                    Dim _RowIndex_Sum_Last As Integer = -1
                    Dim _RowIndex_TH As Integer = -1
                    ' Once set it stays True for the rest of this HM, so every later NL key gets
                    ' the "Q" prefix.
                    Dim bThcPh_Nhan37_Next As Boolean = False
                    For iRow As Integer = 0 To aROW.Length - 1
                        siNhom = aROW(iRow).Item("Nhom")
                        For iCol As Integer = 0 To iCOL_COUNT - 1
                            ' Columns are placed by zero-based index, so table column 0 lands in A
                            ' and column 15 in P.
                            .Cells(RowIndex, iCol).Value = MiraLio.Converts.CellValue(aROW(iRow), iCol, Nothing, False)
                        Next
                        If siNhom = "TH" Then
                            ' Replacing z gives one A:O row; for example, RowIndex 0 gives
                            ' "A1:O1". The title uses size 14 only on the sheet's top row and 12
                            ' elsewhere.
                            With .Range("Az:Oz".Replace("z", RowIndex + 1))
                                .Merge()
                                .Font.Size = 14 - IIf(RowIndex = 0, 0, 2)
                                .Font.Bold = True
                                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                                If ToStr(.Value, "") = "0" Then .Value = ""
                            End With
                        ElseIf siNhom = "CH" Then
                            With .Range("Az:Oz".Replace("z", RowIndex + 1))
                                .Font.Size = AppMain.DefaultFontSize
                                .Font.Bold = True
                                .VerticalAlignment = SpreadsheetGear.VAlign.Center
                                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                                .EntireRow.RowHeight *= 1.3
                            End With
                            SetBorders_All(.Range("Az:Oz".Replace("z", RowIndex + 1)))
                        ElseIf siNhom = "SUM" Then
                            ' Overwrites column A with the tag so the SUMIF criteria below find
                            ' it.
                            .Cells(RowIndex, 0).Value = siNhom
                            If _RowIndex_TH > 0 Then
                                ' Closes the previous NL parent's total. For example, with
                                ' _RowIndex_TH 10 and RowIndex 15, I11 becomes =SUM(I12:I15),
                                ' covering the rows under the parent up to this one.
                                .Cells("I" & _RowIndex_TH + 1).Formula = "=SUM(Ix:Iy)".Replace("x", _RowIndex_TH + 1 + 1).Replace("y", RowIndex)
                            End If
                            ' As a one-based number, _RowIndex_Sum_Last + 1 is the last row before
                            ' this SUM, which sets where the block formatting after the loop ends.
                            _RowIndex_Sum_Last = RowIndex - 1

                            With .Range("Az:Oz".Replace("z", RowIndex + 1))
                                .Font.Size = AppMain.DefaultFontSize - 1
                                .Font.Bold = True
                                .Font.Color = Color.Blue
                            End With
                            ' These names are numbered by HM index and point at this SUM row's K,
                            ' M and O cells.
                            WS.Workbook.Names.Add("THNL.TTGiaGoc" & iHMIndex, "='THNL'!$K$" & RowIndex + 1)
                            WS.Workbook.Names.Add("THNL.TTGiaHT" & iHMIndex, "='THNL'!$M$" & RowIndex + 1)
                            WS.Workbook.Names.Add("THNL.TTCLGiaHT" & iHMIndex, "='THNL'!$O$" & RowIndex + 1)

                            SetBorders_All(.Range("Az:Oz".Replace("z", RowIndex + 1)))

                            If _RowIndex_NL > 0 Then
                                Dim siTemp As String = "=SUMIF(Ax:Ay;'NL';[col]x:[col]y)"
                                ' The semicolon is the argument separator, and the single quotes
                                ' become double quotes. With _RowIndex_NL 5 and RowIndex 20 this
                                ' gives =SUMIF(A6:A20;"NL";K6:K20).
                                siTemp = siTemp.Replace("x", _RowIndex_NL + 1).Replace("y", RowIndex).Replace("'", """")
                                .Cells("K" & RowIndex + 1).Formula = siTemp.Replace("[col]", "K")
                                .Cells("M" & RowIndex + 1).Formula = siTemp.Replace("[col]", "M")
                                .Cells("O" & RowIndex + 1).Formula = siTemp.Replace("[col]", "O")
                            End If

                        ElseIf siNhom = "NL" Then
                            If _RowIndex_NL = -1 Then
                                _RowIndex_NL = RowIndex
                            End If

                            .Cells(RowIndex, 0).Value = siNhom
                            Dim siMaHieu As String = ToStr(.Cells("C" & RowIndex + 1).Value, "").Trim.ToUpper
                            ' A ZNL999 row totals 10% of the NL rows from just after the latest
                            ' TNL row up to the row above it, so a TNL row must come earlier in
                            ' the same HM. With the last TNL at 8 and RowIndex 14, this gives
                            ' =10%*SUMIF(A10:A14;"NL";K10:K14).
                            If siMaHieu = "ZNL999" Then
                                Dim iR1 As Integer = vtNL.Item(vtNL.Count - 1) + 1
                                Dim iR2 As Integer = RowIndex - 1
                                Dim siTemp As String = "=10%*SUMIF(Ax:Ay;'NL';[col]x:[col]y)"
                                siTemp = siTemp.Replace("x", iR1 + 1).Replace("y", iR2 + 1).Replace("'", """")
                                .Cells("K" & RowIndex + 1).Formula = siTemp.Replace("[col]", "K")
                                .Cells("M" & RowIndex + 1).Formula = siTemp.Replace("[col]", "M")
                                .Cells("O" & RowIndex + 1).Formula = siTemp.Replace("[col]", "O")
                            Else
                                If _RowIndex_TH > 0 Then
                                    .Cells("I" & _RowIndex_TH + 1).Formula = "=SUM(Ix:Iy)".Replace("x", _RowIndex_TH + 1 + 1).Replace("y", RowIndex)
                                End If
                                _RowIndex_TH = RowIndex

                                .Range("Az:Oz".Replace("z", RowIndex + 1)).Font.Size = AppMain.DefaultFontSize

                                Dim siNamBG As String
                                siNamBG = "BGCM_GiaGoc_" & siMaHieu & "_" & iHMIndex + 1
                                ' J refers to the name only when GetNameAddress returns something
                                ' other than the name itself; otherwise the copied value stays.
                                If GetNameAddress(WS.Workbook, siNamBG, False) <> siNamBG Then
                                    .Cells("J" & RowIndex + 1).Formula = "=" & siNamBG
                                End If
                                .Cells("K" & RowIndex + 1).Formula = "=Iz*Jz".Replace("z", RowIndex + 1)

                                siNamBG = "BGCM_GiaHT_" & siMaHieu & "_" & iHMIndex + 1
                                If GetNameAddress(WS.Workbook, siNamBG, False) <> siNamBG Then
                                    .Cells("L" & RowIndex + 1).Formula = "=" & siNamBG
                                End If
                                .Cells("M" & RowIndex + 1).Formula = "=Iz*Lz".Replace("z", RowIndex + 1)

                                ' N holds the change from J to L, and O holds that change times
                                ' the quantity in I.
                                .Cells("N" & RowIndex + 1).Formula = "=Lz-Jz".Replace("z", RowIndex + 1)
                                .Cells("O" & RowIndex + 1).Formula = "=Iz*Nz".Replace("z", RowIndex + 1)

                                ' Looks one row ahead, but only until the first MSVT that starts
                                ' with "Q" is found.
                                If bThcPh_Nhan37_Next = False AndAlso iRow < aROW.Length - 1 Then
                                    bThcPh_Nhan37_Next = ToStr(aROW(iRow + 1).Item("MSVT"), "").Trim.ToUpper.StartsWith("Q")
                                End If

                                If bThcPh_Nhan37_Next Then
                                    ' A duplicate key is skipped, so the earliest row stays in the
                                    ' map.
                                    If THNL_Map.ContainsKey("Q" & siMaHieu) = False Then THNL_Map.Add("Q" & siMaHieu, RowIndex)
                                Else
                                    If THNL_Map.ContainsKey(siMaHieu) = False Then THNL_Map.Add(siMaHieu, RowIndex)
                                End If


                            End If

                        ElseIf siNhom = "M" Then
                            .Cells(RowIndex, 0).Value = siNhom
                            With .Range("Az:Oz".Replace("z", RowIndex + 1))
                                .Font.Size = AppMain.DefaultFontSize
                                .Font.Color = Color.Silver
                            End With

                            ' The formula uses the M row's own F and G and the parent's H. For
                            ' example, with RowIndex 12 and _RowIndex_TH 10, this gives
                            ' =F13*G13*H11.
                            .Cells("I" & RowIndex + 1).Formula = "=Fz*Gz*Hy".Replace("z", RowIndex + 1).Replace("y", _RowIndex_TH + 1)

                        ElseIf siNhom = "TNL" Then
                            ' Recorded for the ZNL999 range start and for the heavier borders
                            ' applied after the loop.
                            vtNL.Add(RowIndex)

                            If _RowIndex_NL = -1 Then
                                _RowIndex_NL = RowIndex
                            End If

                            .Cells(RowIndex, 0).Value = siNhom
                            With .Range("Az:Oz".Replace("z", RowIndex + 1))
                                .Font.Bold = True
                                .Font.Color = Color.Blue
                            End With

                            ' Only the row span of the last range in the copied formula text is
                            ' reused. For example, "...;K20:K25)" gives a span of 5, which is
                            ' re-anchored to the rows just below this TNL row.
                            Dim arr() As String = Split(ToStr(aROW(iRow).Item(ABCHexU("K")), ""), ConstDefinition.sp_iCell)
                            If arr.Length >= 2 Then
                                Dim si As String = arr(1).Trim
                                arr = Split(si, ";")
                                si = arr(arr.Length - 1).Replace(")", "").Replace("K", "")
                                arr = Split(si, ":")
                                If arr.Length = 2 Then
                                    Dim t1 As Integer = ToDbl(arr(0), 0)
                                    Dim t2 As Integer = ToDbl(arr(1), 0)
                                    Dim scount As Integer = t2 - t1

                                    Dim iR1 As Integer = RowIndex + 1
                                    Dim iR2 As Integer = iR1 + scount

                                    Dim siTemp As String = "=SUMIF(Ax:Ay;'NL';[col]x:[col]y)"
                                    ' With RowIndex 30 and a span of 5, this gives
                                    ' =SUMIF(A32:A37;"NL";K32:K37).
                                    siTemp = siTemp.Replace("x", iR1 + 1).Replace("y", iR2 + 1).Replace("'", """")
                                    .Cells("K" & RowIndex + 1).Formula = siTemp.Replace("[col]", "K")
                                    .Cells("M" & RowIndex + 1).Formula = siTemp.Replace("[col]", "M")
                                    .Cells("O" & RowIndex + 1).Formula = siTemp.Replace("[col]", "O")

                                End If
                            End If
                        Else
                            ' Rows with any other Nhom value only get the default font size.
                            .Range("Az:Oz".Replace("z", RowIndex + 1)).Font.Size = AppMain.DefaultFontSize
                        End If

                        ' Every table row takes exactly one sheet row, whatever its group.
                        RowIndex += 1
                    Next

                    If _RowIndex_NL > 0 Then
                        SetHorizontalAlignment(WS, New String() {"B", "E"}, SpreadsheetGear.HAlign.Center, _RowIndex_NL, _RowIndex_Sum_Last + 1)
                        ' The number formats run from the first NL/TNL row to the last row before
                        ' the final SUM.
                        .Range("Fz1:Oz2".Replace("z1", _RowIndex_NL + 1).Replace("z2", _RowIndex_Sum_Last + 1)).HorizontalAlignment = SpreadsheetGear.HAlign.Right
                        .Range("Fz1:Iz2".Replace("z1", _RowIndex_NL + 1).Replace("z2", _RowIndex_Sum_Last + 1)).NumberFormat = "###,##0.0000"
                        ' Uses +2 instead of +1 so that the final SUM row's amounts get the
                        ' integer format too.
                        .Range("Jz1:Oz2".Replace("z1", _RowIndex_NL + 1).Replace("z2", _RowIndex_Sum_Last + 2)).NumberFormat = "###,###,###,##0"
                        SetBorders_Common(.Range("Az1:Oz2".Replace("z1", _RowIndex_NL + 1).Replace("z2", _RowIndex_Sum_Last + 1)))
                    End If

                    If vtNL.Count > 0 Then
                        ' Applied after the common borders, so each TNL row keeps full borders.
                        For Each i As Integer In vtNL
                            SetBorders_All(.Range("Az:Oz".Replace("z", i + 1)))
                        Next
                    End If
                End If

            End With
        Catch ex As Exception
            mEEr.Report(ex, "Write_THNL_HM", "", Nothing)
            Return False
        End Try
    End Function

End Module
End Namespace
