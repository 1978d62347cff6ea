' Renders one item's "GridChietTinh" table onto a worksheet as live formulas instead of fixed
' numbers. Rows are taken in their stored RowIndex order and copied cell by cell, and each stored
' column J formula is rebased from its grid row to the sheet row it lands on. The "Nhom" code of
' each row drives a running state: a CV row starts a new work item and clears per-item state, and
' group header rows remember their own sheet rows. Component rows link to the price, PTVT, THM and
' KLQT sheets. Later coefficient, adjustment, subtotal and tax rows build their formulas from
' those remembered rows. The shared maps ChietTAdressMap, ChietTinh_CVMap, KyHieu_RowIndexMap and
' PercentageRows are filled here, and cross-sheet links are written only where the TienLuong, THM
' and price-sheet lookups already hold an entry.
Imports MiraLio
Imports BrameNix
Imports RenreDex.TL
Imports RenreDex.SG
Imports SpreadsheetGear
Imports SpreadsheetGear.Charts
Imports SpreadsheetGear.Windows.Forms
Imports RenreDex.mExportExcFile
Imports RenreDex.Zendaria.StringFunctions

Namespace ExportExcel_QT
Partial Module mExport_ChietTinh
    ''' <summary>
    ''' Writes the grid from sheet row RowIndex (zero-based) downward and, on success, leaves
    ''' RowIndex one spacer row below the block so the caller can place the next block there. A
    ''' missing or empty table skips one row and returns False. iHMIndex prefixes every key written
    ''' to or looked up in the shared maps, so keys from different items stay distinct.
    ''' </summary>
    Private Function Write_ChietTinh_HM_ChietTinhDoc_Chuan(ByVal HMData As cHMData, ByVal iHMIndex As Integer,
                                                                 ByVal WBV As WorkbookView, ByVal WS As IWorksheet,
                                                                 ByRef RowIndex As Integer) As Boolean
        ' Row of the current work item on the TienLuong sheet. It is found at each CV row and read
        ' by every later component, group and coefficient row. It starts at 0, so the '> 0' guards
        ' skip the cross-sheet links until a CV row has found one.
        Dim TLRowIndex As Integer
        Try
            With WS
                Dim dtGrid As DataTable = HMData.Datas("GridChietTinh")
                ' Both empty cases still move RowIndex down one row before returning.
                If dtGrid Is Nothing Then
                    RowIndex += 1
                    Return False
                End If
                If dtGrid.Rows.Count = 0 Then
                    RowIndex += 1
                    Return False
                End If


                ' Gives the whole of columns C and D the text format "@", so codes written there
                ' keep leading zeros and are not turned into numbers or dates.
                .Range("C8:D8").EntireColumn.NumberFormat = "@"

                ' Reused for every cell: FromStr loads a stored cell string, and then its Value or
                ' Formula is read back.
                Dim rc As New WelroVan.Range(-1, -1, 0, 0)
                Dim Value1 As String
                ' nhomhientai and nhomtruoc hold the group codes of the current and the previous
                ' grid row; several cases depend on what came just before.
                Dim nhomhientai As String = ""
                Dim nhomtruoc As String
                Dim csplit() As String
                ' Sorting by the RowIndex column makes sheet order follow grid order. The
                ' relative-offset formula rebasing below depends on this.
                Dim SortedRows() As System.Data.DataRow = dtGrid.Select("", "RowIndex")
                ' First sheet row of this block; used for the title font size and as the base of
                ' the closing column formats.
                Dim irowbatdau As Integer = RowIndex
                ' irowbatdautlcv is the first sheet row of the open work-item block whose borders
                ' are still to be drawn (-1 when none). rowindex_ is the grid row of the row being
                ' written.
                Dim irowbatdautlcv, rowindex_ As Integer
                irowbatdautlcv = -1
                rowindex_ = -1
                Dim mscvtim As String = ""
                ' Second part of the TienLuong conversion entry for the current CV row; it becomes
                ' part of the THM lookup key.
                Dim irowbatdauvt As Integer = -1
                ' mscv, mave and dvt identify the current work item. They are read at each CV row
                ' and used to key the TongCP total and the THM lookup.
                Dim mscv As String = ""
                Dim mave As String = ""
                Dim dvt As String = ""
                ' Sheet rows of the current item's group header rows, -1 until seen; CPTrucTiep
                ' and hsTTPK sum column J of whichever of them are set.
                Dim RowIndex_NhomVL As Integer = -1
                Dim RowIndex_NhomVLP As Integer = -1
                Dim RowIndex_NhomNC As Integer = -1
                Dim RowIndex_NhomM As Integer = -1
                ' Sheet row of the hsTTPK row; CPTrucTiep adds it when it is set.
                Dim irwTTPK As Integer = -1
                Dim MSVT_Row As String
                Dim iBangGiaRow As Integer = -1
                Dim iPTVTRow As Integer = -1
                ' Code of the last group header row. It decides which price sheet and which KLQT
                ' column a component row links to.
                Dim GridChietTinh_NhomPreviousTPHP As String = ""
                ' Running '+Gn*Hn' terms of the current group's component rows, used by a Z...999
                ' percentage row; it is reset at every group header and CV row.
                Dim CongThucPhanTramCP As String = ""
                ' Sheet row of the group's last Z...999 row; the THM price-difference term
                ' multiplies its G and I.
                Dim RowIndex_Z999 As Integer = -1
                ' Running '+PRODUCT(...)' terms for machine rows that found a 'Giá Máy' row, one
                ' string each for price columns K, L and M; BuGia and NhomBuGia1 rows consume
                ' them.
                Dim GCTCongThucChoTP_Nguyengia As String = ""
                Dim GCTCongThucChoTP_May As String = ""
                Dim GCTCongThucChoTP_Nhienlieu As String = ""
                ' Sheet row of the current group header; it is the top of the coefficient rows'
                ' SUM ranges.
                Dim RowIndex_NhomVT As Integer = -1
                ' RowIndex_NhomBuGia marks the current NhomBuGia row. -1 means none.
                RowIndex_NhomBuGia = -1
                ' Each pass writes exactly one sheet row and ends by advancing RowIndex, so within
                ' the loop RowIndex is the sheet row of SortedRows(imaxrw).
                For imaxrw As Integer = 0 To SortedRows.Length() - 1
                    nhomtruoc = nhomhientai
                    nhomhientai = SortedRows(imaxrw)("Nhom")
                    rowindex_ = SortedRows(imaxrw)("RowIndex")

                    MSVT_Row = SortedRows(imaxrw)("MSVT")

                    ' Copies grid columns 0 to 8 as plain values; column 9 (J) is written
                    ' separately below as a formula.
                    For jMaxCol As Integer = 0 To 8
                        Value1 = SortedRows(imaxrw)(jMaxCol)
                        rc.FromStr(1, 1, Value1)
                        .Cells(RowIndex, jMaxCol).Value = rc.Value
                    Next
                    ' Maps the grid address of this row's J cell, keyed with the item index, to
                    ' its real sheet address. For example, item 2 and grid row 10 give the key
                    ' "2J11". The first mapping of a key is kept.
                    Dim KeyAddress As String = CStr(iHMIndex) & "J" & CStr(rowindex_ + 1)
                    Dim ValueAddress As String = .Cells(RowIndex, 9).Address
                    If ChietTAdressMap.ContainsKey(KeyAddress) = False Then
                        ChietTAdressMap.Add(KeyAddress, ValueAddress)
                    End If
                    ' CV rows show grid column 2 in column D as well, replacing the column 3 value
                    ' the loop wrote.
                    If nhomhientai = "CV" Then
                        Value1 = SortedRows(imaxrw)(2)
                        rc.FromStr(1, 1, Value1)
                        .Cells(RowIndex, 3).Value = rc.Value
                    End If


                    ' Rebases the stored J formula from grid row rowindex_ to sheet row RowIndex.
                    ' An empty formula keeps the plain value, the recognised shapes are rebuilt by
                    ' hand, and any other formula goes to RelocateFormula with both rows.
                    Value1 = SortedRows(imaxrw)(9)
                    rc.FromStr(1, 1, Value1)
                    Value1 = rc.Formula
                    Dim sFormulaUpper As String = Value1.ToUpper
                    If Value1 = "" Then
                        .Cells(RowIndex, 9).Value = rc.Value

                    ElseIf StringFunctions.StartsWith(sFormulaUpper, "=PRODUCT(G") Then
                        ' Formulas that read the 'Giá ca máy' sheet are not rebuilt; only their
                        ' parsed value is written.
                        If Value1.Contains("'Giá ca máy'") Then
                            .Cells(RowIndex, 9).Value = rc.Value
                        Else
                            .Cells(RowIndex, 9).Formula = "=PRODUCT(G" & RowIndex + 1 & ";" & "H" & RowIndex + 1 & ";" & "I" & RowIndex + 1 & ")"
                        End If

                    ElseIf StringFunctions.StartsWith(sFormulaUpper, "=G") And sFormulaUpper.Contains("*H") Then
                        .Cells(RowIndex, 9).Formula = "=G" & RowIndex + 1 & "*H" & RowIndex + 1
                    ElseIf StringFunctions.StartsWith(sFormulaUpper, "=J") And sFormulaUpper.Contains("*G") Then
                        ' Takes the J row number between "=J" and "*" and turns it into how far
                        ' above its own grid row it sits. For example, rowindex_ 10 with "=J8*G11"
                        ' gives 2, so RowIndex 40 writes "=J38*G41" and keeps the same distance.
                        Value1 = Value1.Substring(2, Value1.IndexOf("*") - 2)
                        Value1 = CStr(rowindex_ - Converts.ToInt(Value1, 0))
                        .Cells(RowIndex, 9).Formula = "=J" & RowIndex - Value1 & "*G" & RowIndex + 1
                    ElseIf StringFunctions.StartsWith(sFormulaUpper, "=J") And Checks.IsInt(Value1.Substring(2)) Then
                        ' A single J reference keeps its relative distance. For example, rowindex_
                        ' 10 with "=J9" gives offset -1, and RowIndex 40 then writes "=J39".
                        Value1 = CStr(Converts.ToInt(Value1.Substring(2), 0) - rowindex_)
                        Value1 = "=J" & RowIndex + Value1
                        .Cells(RowIndex, 9).Formula = Value1

                    ElseIf StringFunctions.StartsWith(sFormulaUpper, "=SUM(J") Then
                        ' Strips "=SUM(J", ")" and the second "J", then shifts both ends by
                        ' RowIndex - rowindex_. For example, "=SUM(J12:J15)" on grid row 10
                        ' written at RowIndex 40 becomes "=SUM(J42:J45)".
                        Value1 = Value1.Substring(6)
                        Value1 = Value1.Replace(")", "")
                        Value1 = Value1.Replace("J", "")
                        csplit = Split(Value1, ":")
                        Value1 = "=SUM(J" & RowIndex + Converts.ToInt(csplit(0), 0) - rowindex_ & ":J" & RowIndex + Converts.ToInt(csplit(1), 0) - rowindex_ & ")"
                        .Cells(RowIndex, 9).Formula = Value1
                    Else
                        .Cells(RowIndex, 9).Formula = "=" & RelocateFormula(Value1, CInt(SortedRows(imaxrw)("RowIndex")), RowIndex)
                    End If

                    ' Handles each row by its group code; several branches overwrite the J formula
                    ' written above.
                    Select Case nhomhientai
                        Case "TH"

                            ' Title row, merged across A:J. The block's first row gets 14 pt and
                            ' any later title gets 11 pt.
                            Dim rng As IRange = .Range(RowIndex, 0, RowIndex, 9)

                            rng.Merge()
                            rng.HorizontalAlignment = HAlign.Center
                            With rng.Font
                                .Bold = True
                                .Size = IIf(RowIndex = irowbatdau, 14, 11)
                            End With

                        Case "CH"

                            Dim rng As IRange = .Range(RowIndex, 0, RowIndex, 9)
                            rng.HorizontalAlignment = HAlign.Center
                            rng.WrapText = True
                            rng.VerticalAlignment = VAlign.Center
                            rng.Font.Bold = True

                            mSGFunctions.SetBorders(.Range(RowIndex, 0, RowIndex, 9), BorderWeight.Thin, LineStyle.Continuous)


                        Case "CV"
                            ' Starts a new work item. FindTLRow locates its TienLuong row, given
                            ' the previous one. The conversion map entry for that row, split at
                            ' ">", yields irowbatdauvt, which stays -1 when there is no entry.
                            TLRowIndex = FindTLRow(SortedRows(imaxrw), iHMIndex, mscvtim, TLRowIndex, False)

                            irowbatdauvt = -1
                            If mExport_TienLuong.TienLuong_RowIndexConversionInv.ContainsKey(TLRowIndex) Then
                                Value1 = mExport_TienLuong.TienLuong_RowIndexConversionInv(TLRowIndex)
                                csplit = Split(Value1, ">")
                                irowbatdauvt = Converts.ToInt(csplit(1), 0)
                            End If
                            ' Closes the previous work item's block with hairline borders and top
                            ' alignment before this one opens.
                            If irowbatdautlcv > 0 Then
                                mSGFunctions.SetBorders(.Range(irowbatdautlcv, 0, RowIndex - 1, 9), BorderWeight.Hairline, LineStyle.Continuous)
                                .Range(irowbatdautlcv, 0, RowIndex - 1, 9).VerticalAlignment = VAlign.Top
                            End If
                            irowbatdautlcv = RowIndex
                            With SortedRows(imaxrw)

                                ' Each identity field is stored as a cell string and is parsed
                                ' before use.
                                mscv = .Item("MSCV")
                                rc.FromStr(1, 1, mscv)
                                mscv = rc.Value


                                mave = .Item("ThanhPhanHP")
                                rc.FromStr(1, 1, mave)
                                mave = rc.Value


                                dvt = .Item("DVTinh")
                                rc.FromStr(1, 1, dvt)
                                dvt = rc.Value


                                ' Clears every per-item tracker, so sums, percentage terms and
                                ' adjustment links from the previous item do not carry into this
                                ' one. Removing "Gxdnt" makes this item's TongCP depend only on
                                ' its own hsLTNT row.
                                RowIndex_NhomVT = -1
                                RowIndex_NhomVL = -1
                                RowIndex_NhomVLP = -1
                                RowIndex_NhomNC = -1
                                RowIndex_NhomM = -1
                                RowIndex_NhomBuGia = -1
                                irwTTPK = -1
                                KyHieu_RowIndexMap.Remove("Gxdnt")

                                GCTCongThucChoTP_Nguyengia = ""
                                GCTCongThucChoTP_May = ""
                                GCTCongThucChoTP_Nhienlieu = ""

                                CongThucPhanTramCP = ""
                                GridChietTinh_NhomPreviousTPHP = ""
                            End With
                        Case "NhomVL", "NhomVLC", "NhomVLP", "NhomNC", "NhomM"
                            ' EndNhomVT finishes the previous group first, using the previous
                            ' row's code and that group's header row, before the header row moves
                            ' here.
                            EndNhomVT(WS, nhomtruoc, RowIndex_NhomVT, RowIndex)
                            GridChietTinh_NhomPreviousTPHP = nhomhientai

                            RowIndex_NhomVT = RowIndex
                            RowIndex_NhomBuGia = -1
                            .Range(RowIndex, 0, RowIndex, 9).Font.Color = System.Drawing.Color.Blue
                            Select Case nhomhientai
                                Case "NhomVL"
                                    RowIndex_NhomVL = RowIndex
                                    GridChietTinh_NhomPreviousTPHP = "NhomVL"
                                    ' Links the item's row on the TienLuong sheet back to this
                                    ' group total. Columns 13 to 16 hold VL, VLP, NC and M, and
                                    ' all are gated by TuDongTinhLaiDonGia_VL.
                                    If TuDongTinhLaiDonGia_VL AndAlso TLRowIndex > 0 Then wsTL.Cells(TLRowIndex, 13).Formula = "='Chiết tính'!J" & RowIndex + 1
                                ' NhomVLC shares RowIndex_NhomVL and TienLuong column 13 with
                                ' NhomVL, so whichever comes later replaces the earlier one.
                                Case "NhomVLC"
                                    RowIndex_NhomVL = RowIndex
                                    GridChietTinh_NhomPreviousTPHP = "NhomVLC"
                                    If TuDongTinhLaiDonGia_VL AndAlso TLRowIndex > 0 Then wsTL.Cells(TLRowIndex, 13).Formula = "='Chiết tính'!J" & RowIndex + 1
                                Case "NhomVLP"
                                    RowIndex_NhomVLP = RowIndex
                                    GridChietTinh_NhomPreviousTPHP = "NhomVLP"
                                    If TuDongTinhLaiDonGia_VL AndAlso TLRowIndex > 0 Then wsTL.Cells(TLRowIndex, 14).Formula = "='Chiết tính'!J" & RowIndex + 1
                                Case "NhomNC"
                                    RowIndex_NhomNC = RowIndex
                                    GridChietTinh_NhomPreviousTPHP = "NhomNC"
                                    If TuDongTinhLaiDonGia_VL AndAlso TLRowIndex > 0 Then wsTL.Cells(TLRowIndex, 15).Formula = "='Chiết tính'!J" & RowIndex + 1
                                Case "NhomM"
                                    RowIndex_NhomM = RowIndex
                                    GridChietTinh_NhomPreviousTPHP = "NhomM"
                                    If TuDongTinhLaiDonGia_VL AndAlso TLRowIndex > 0 Then wsTL.Cells(TLRowIndex, 16).Formula = "='Chiết tính'!J" & RowIndex + 1
                                    RowIndex_NhomBuGia = -1

                                    ' A machine group also restarts the three 'Giá Máy'
                                    ' accumulators.
                                    GCTCongThucChoTP_Nguyengia = ""
                                    GCTCongThucChoTP_May = ""
                                    GCTCongThucChoTP_Nhienlieu = ""


                            End Select
                            ' Every group header restarts the percentage terms and forgets the
                            ' previous group's Z...999 row.
                            CongThucPhanTramCP = ""
                            RowIndex_Z999 = -1
                            RowIndex_NhomBuGia = -1

                        Case "VT"
                            iBangGiaRow = -1
                            ' Component row. When its norm row is found on PTVT, G links to that
                            ' row's column G.
                            iPTVTRow = FindPTVTRow(SortedRows(imaxrw), iHMIndex, TLRowIndex)
                            If iPTVTRow > 0 Then
                                .Cells(RowIndex, 6).Formula = "=PTVT!G" & iPTVTRow + 1
                            End If
                            .Cells(RowIndex, 6).NumberFormat = "###,##0.0000"

                            iBangGiaRow = -1

                            ' Codes starting with Z and ending with 999 are percentage rows. G
                            ' becomes the sum of G*H over the group's earlier components divided
                            ' by 100, or 0/100 when there are none. For example, components on
                            ' sheet rows 21 and 22 give "=(G21*H21+G22*H22)/100"; Substring(1)
                            ' drops the leading '+'.
                            If MSVT_Row.StartsWith("Z") And MSVT_Row.EndsWith("999") Then
                                .Cells(RowIndex, 7).Formula = "=(0)/100"

                                If CongThucPhanTramCP.Length >= 2 Then
                                    .Cells(RowIndex, 7).Formula = "=(" & CongThucPhanTramCP.Substring(1) & ")/100"
                                End If

                                RowIndex_Z999 = RowIndex
                                .Cells(RowIndex, 8).Formula = "='" & WSName_KLQT & "'!" & IIf(GridChietTinh_NhomPreviousTPHP = "NhomM", "X", IIf(GridChietTinh_NhomPreviousTPHP = "NhomNC", "W", "V")) & (TLRowIndex + 1)
                            Else
                                ' An ordinary component adds its own '+Gn*Hn' term for a later
                                ' percentage row. The "z" placeholder becomes the A1 row, so
                                ' RowIndex 20 adds "+G21*H21".
                                CongThucPhanTramCP += "+Gz*Hz".Replace("z", RowIndex + 1)
                                If GridChietTinh_NhomPreviousTPHP = "NhomM" Then
                                    ' With a matching 'Giá Máy' row, E shows " - " followed by
                                    ' that row's E, and F copies its F. G takes its column J when
                                    ' CoBuGiaCM is set, and column O otherwise.
                                    iBangGiaRow = FindMRow(SortedRows(imaxrw), iHMIndex)
                                    If iBangGiaRow > 0 Then
                                        .Cells(RowIndex, 4).Formula = "=" & Chr(34) & " - " & Chr(34) & " & 'Giá Máy'!E" & iBangGiaRow + 1
                                        .Cells(RowIndex, 5).Formula = "='Giá Máy'!F" & iBangGiaRow + 1
                                        .Cells(RowIndex, 7).Formula = "='Giá Máy'!" & IIf(CoBuGiaCM, "J", "O") & iBangGiaRow + 1
                                    ElseIf MSVT_Row = "" Then
                                        Value1 = SortedRows(imaxrw)("ThanhPhanHP")
                                        rc.FromStr(1, 1, Value1)
                                        Value1 = Mid(Converts.ToStr(rc.Value, ""), 4)
                                        If Value1.ToLower.Contains("theo đơn giá") Then
                                            .Cells(RowIndex, 7).Formula = "='" & mExportExcFile.WSName_KLQT & "'!Q" & CStr(TLRowIndex + 1)
                                        End If
                                    End If
                                ElseIf GridChietTinh_NhomPreviousTPHP = "NhomNC" Then
                                    ' Same pattern against 'Giá NC', with G taken from column K;
                                    ' the fallback uses KLQT column P.
                                    iBangGiaRow = FindNCRow(SortedRows(imaxrw), iHMIndex)
                                    If iBangGiaRow > 0 Then
                                        .Cells(RowIndex, 4).Formula = "=" & Chr(34) & " - " & Chr(34) & " & 'Giá NC'!E" & iBangGiaRow + 1
                                        .Cells(RowIndex, 5).Formula = "='Giá NC'!F" & iBangGiaRow + 1

                                        .Cells(RowIndex, 7).Formula = "='Giá NC'!K" & iBangGiaRow + 1
                                    ElseIf MSVT_Row = "" Then
                                        Value1 = SortedRows(imaxrw)("ThanhPhanHP")
                                        rc.FromStr(1, 1, Value1)
                                        Value1 = Mid(Converts.ToStr(rc.Value, ""), 4)
                                        If Value1.ToLower.Contains("theo đơn giá") Then
                                            .Cells(RowIndex, 7).Formula = "='" & mExportExcFile.WSName_KLQT & "'!P" & CStr(TLRowIndex + 1)
                                        End If
                                    End If
                                ElseIf GridChietTinh_NhomPreviousTPHP.StartsWith("NhomVL") Then
                                    ' Covers NhomVL, NhomVLC and NhomVLP alike, with G taken from
                                    ' 'Giá VL' column V. The fallback uses KLQT column O when the
                                    ' description also contains "phụ", and column N otherwise.
                                    iBangGiaRow = FindVLRow(SortedRows(imaxrw), iHMIndex)
                                    If iBangGiaRow > 0 Then
                                        .Cells(RowIndex, 4).Formula = "=" & Chr(34) & " - " & Chr(34) & " & 'Giá VL'!E" & iBangGiaRow + 1
                                        .Cells(RowIndex, 5).Formula = "='Giá VL'!F" & iBangGiaRow + 1
                                        .Cells(RowIndex, 7).Formula = "='Giá VL'!V" & iBangGiaRow + 1
                                    ElseIf MSVT_Row = "" Then
                                        Value1 = SortedRows(imaxrw)("ThanhPhanHP")
                                        rc.FromStr(1, 1, Value1)
                                        Value1 = Mid(Converts.ToStr(rc.Value, ""), 4)
                                        If Value1.ToLower.Contains("theo đơn giá") Then
                                            If Value1.ToLower.Contains("phụ") Then
                                                .Cells(RowIndex, 7).Formula = "='" & mExportExcFile.WSName_KLQT & "'!O" & CStr(TLRowIndex + 1)
                                            Else
                                                .Cells(RowIndex, 7).Formula = "='" & mExportExcFile.WSName_KLQT & "'!N" & CStr(TLRowIndex + 1)
                                            End If


                                        End If
                                    End If
                                End If

                            End If

                            ' Every component row, Z...999 included, takes H from the KLQT sheet
                            ' on the item's TienLuong row: column X under NhomM, W under NhomNC
                            ' and V otherwise. For example, TLRowIndex 30 under NhomNC gives
                            ' column W, row 31.
                            .Cells(RowIndex, 8).Formula = "='" & WSName_KLQT & "'!" & IIf(GridChietTinh_NhomPreviousTPHP = "NhomM", "X", IIf(GridChietTinh_NhomPreviousTPHP = "NhomNC", "W", "V")) & (TLRowIndex + 1)
                            .Cells(RowIndex, 9).Formula = "=PRODUCT(Gz;Hz;Iz)".Replace("z", RowIndex + 1)
                            If GridChietTinh_NhomPreviousTPHP = "NhomM" AndAlso iBangGiaRow > 0 Then
                                GCTCongThucChoTP_Nguyengia += ("+PRODUCT(Gz;Iz;'Giá Máy'!K" & iBangGiaRow + 1 & ")").Replace("z", RowIndex + 1)
                                GCTCongThucChoTP_May += ("+PRODUCT(Gz;Iz;'Giá Máy'!L" & iBangGiaRow + 1 & ")").Replace("z", RowIndex + 1)
                                GCTCongThucChoTP_Nhienlieu += ("+PRODUCT(Gz;Iz;'Giá Máy'!M" & iBangGiaRow + 1 & ")").Replace("z", RowIndex + 1)
                            End If
                            ' A component after a NhomBuGia row closes that sub-block, so later
                            ' coefficient rows sum back to the previous row again.
                            RowIndex_NhomBuGia = -1
                        Case "HSCP:hsRVL", "HSCP:hsRNC", "HSCP:hsKVNC", "HSCP:hsBGNC", "HSCP:hsRM", "HSCP:hsKVM", "HSCP:hsBGM", "TichCacHeSo:VL", "TichCacHeSo:VLC", "TichCacHeSo:VLp", "TichCacHeSo:VLP", "TichCacHeSo:NC", "TichCacHeSo:M"

                            ' Coefficient rows: G is the base. A coefficient directly after
                            ' another coefficient takes the previous row's J, so the factors
                            ' chain. Otherwise G sums J from the row below the group header down
                            ' to the open NhomBuGia row or to the previous row. For example, a
                            ' header on RowIndex 20 and this row on 25 give "=SUM(J22:J25)".
                            If nhomtruoc.StartsWith("HSCP:") Then

                                .Cells(RowIndex, 7).Formula = "=J" & RowIndex

                            ElseIf RowIndex_NhomBuGia > 0 Then
                                .Cells(RowIndex, 7).Formula = "=SUM(J" & RowIndex_NhomVT + 2 & ":J" & RowIndex_NhomBuGia + 1 & ")"
                            Else
                                .Cells(RowIndex, 7).Formula = "=SUM(J" & RowIndex_NhomVT + 2 & ":J" & RowIndex & ")"
                            End If
                            ' TichCacHeSo rows take H from the item's coefficient cells. VL, VLC
                            ' and VLP (any case of "VLp") use only hsRVL; the others multiply
                            ' hsBG, hsR and hsKV of their code, so "TichCacHeSo:NC" gives
                            ' hsBGNC*hsRNC*hsKVNC.
                            If nhomhientai.StartsWith("TichCacHeSo:") Then
                                Value1 = nhomhientai.Replace("TichCacHeSo:", "")
                                If Value1.ToUpper = "VLC" Or Value1.ToUpper = "VLP" Then
                                    Value1 = "VL"
                                End If
                                If Value1 = "VL" Then
                                    .Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsR" & Value1, iHMIndex)
                                Else
                                    .Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsBG" & Value1, iHMIndex) & "*" & FindHeSoAddress(WBV.ActiveWorkbook, "hsR" & Value1, iHMIndex) & "*" & FindHeSoAddress(WBV.ActiveWorkbook, "hsKV" & Value1, iHMIndex)
                                End If

                            Else
                                ' HSCP rows drop the five-character "HSCP:" prefix to name the
                                ' coefficient; for example, "HSCP:hsKVM" looks up hsKVM.
                                .Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, nhomhientai.Substring(5), iHMIndex)
                            End If

                            .Cells(RowIndex, 9).Formula = "=Hz*Iz".Replace("z", RowIndex + 1)

                        Case "BuGia"

                            ' Adjustment row: its E text chooses which machine accumulator becomes
                            ' J ("nguyên giá", "lái" or "nhiên liệu"), and Substring(1) drops its
                            ' leading '+'. An empty accumulator leaves the rebased J in place.
                            Dim sNoiDung As String = Converts.ToStr(.Cells(RowIndex, 4).Value, "")
                            If sNoiDung <> "" Then
                                sNoiDung = sNoiDung.ToLower
                                If sNoiDung.Contains("nguyên giá") Then
                                    If GCTCongThucChoTP_Nguyengia <> "" Then
                                        .Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nguyengia.Substring(1)
                                    End If
                                ElseIf sNoiDung.Contains("lái") Then
                                    If GCTCongThucChoTP_May <> "" Then
                                        .Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_May.Substring(1)
                                    End If
                                ElseIf sNoiDung.Contains("nhiên liệu") Then
                                    If GCTCongThucChoTP_Nhienlieu <> "" Then
                                        .Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nhienlieu.Substring(1)
                                    End If
                                End If
                            End If
                            ' Without an open NhomBuGia header, nothing more is done for this row.
                            If RowIndex_NhomBuGia <= 0 Then
                                Exit Select
                            End If
                            Dim ChenhLechTHMFormula As String = ""


                            Dim THMRowIndex As Integer
                            If RowIndex_Z999 > 0 Then
                                If mExport_THM.THM_CVMap.ContainsKey(CStr(iHMIndex) & ">" & mscv & ">" & irowbatdauvt) Then
                                    THMRowIndex = mExport_THM.THM_CVMap(CStr(iHMIndex) & ">" & mscv & ">" & irowbatdauvt)
                                    If THMRowIndex > 0 Then
                                        ChenhLechTHMFormula = "+PRODUCT(G" & RowIndex_Z999 + 1 & ";I" & RowIndex_Z999 + 1 & ";THM!Xz-THM!Rz".Replace("z", CStr(THMRowIndex + 1)) & ")"
                                    End If
                                End If
                            End If

                            ' Rewrites the header's J to sum every row below it through this one,
                            ' so after the last BuGia row it covers them all. For example, header
                            ' 30 and this row 33 give "=SUM(J32:J34)".
                            .Cells(RowIndex_NhomBuGia, 9).Formula = "=SUM(J" & RowIndex_NhomBuGia + 2 & ":J" & RowIndex + 1 & ")" & ChenhLechTHMFormula

                        Case "NhomBuGia1"
                            ' Single-row adjustment: the header itself carries the chosen machine
                            ' accumulator plus the THM term and is remembered like NhomBuGia. An
                            ' empty E or an empty accumulator leaves J as rebased.
                            RowIndex_NhomBuGia = RowIndex

                            Dim sNoiDung As String = Converts.ToStr(.Cells(RowIndex, 4).Value, "")
                            If sNoiDung = "" Then Exit Select


                            Dim ChenhLechTHMFormula As String = ""

                            Dim THMRowIndex As Integer
                            If RowIndex_Z999 > 0 Then
                                If mExport_THM.THM_CVMap.ContainsKey(CStr(iHMIndex) & ">" & mscv & ">" & irowbatdauvt) Then
                                    THMRowIndex = mExport_THM.THM_CVMap(CStr(iHMIndex) & ">" & mscv & ">" & irowbatdauvt)
                                    If THMRowIndex > 0 Then
                                        ChenhLechTHMFormula = "+PRODUCT(G" & RowIndex_Z999 + 1 & ";I" & RowIndex_Z999 + 1 & ";THM!Xz-THM!Rz".Replace("z", CStr(THMRowIndex + 1)) & ")"
                                    End If
                                End If
                            End If

                            sNoiDung = sNoiDung.ToLower
                            If sNoiDung.Contains("nguyên giá") Then
                                If GCTCongThucChoTP_Nguyengia = "" Then Exit Select
                                .Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nguyengia.Substring(1) & ChenhLechTHMFormula
                            ElseIf sNoiDung.Contains("lái") Then
                                If GCTCongThucChoTP_May = "" Then Exit Select
                                .Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_May.Substring(1) & ChenhLechTHMFormula
                            ElseIf sNoiDung.Contains("nhiên liệu") Then
                                If GCTCongThucChoTP_Nhienlieu = "" Then Exit Select
                                .Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nhienlieu.Substring(1) & ChenhLechTHMFormula
                            End If

                        Case "NhomBuGia"
                            ' Opens a multi-row adjustment block that the following BuGia rows
                            ' fill in.
                            RowIndex_NhomBuGia = RowIndex

                        Case "HSCP:hsCPC"
                            ' PercentageRows collects the sheet rows holding percentage
                            ' coefficients; this code adds each row to it at most once.
                            If PercentageRows.Contains(RowIndex) Then
                                Exit Select
                            End If
                            PercentageRows.Add(RowIndex)

                        Case "HSCP:hsTTPK"

                            If Not PercentageRows.Contains(RowIndex) Then
                                PercentageRows.Add(RowIndex)
                            End If
                            .Range(RowIndex, 0, RowIndex, 9).Font.Color = System.Drawing.Color.Blue
                            Value1 = ""
                            ' hsTTPK: J is the sum of the item's group header totals seen so far,
                            ' times this row's G. For example, VL on 20 and NC on 30 give
                            ' "=(J21+J31)*G41" at RowIndex 40, and "=(0)*G41" when no header was
                            ' seen. A leading '+' left by a missing VL row is stripped.
                            If RowIndex_NhomVL > 0 Then
                                Value1 = "J" & RowIndex_NhomVL + 1
                            End If
                            If RowIndex_NhomVLP > 0 Then
                                Value1 = Value1 & "+J" & RowIndex_NhomVLP + 1
                            End If

                            If RowIndex_NhomNC > 0 Then
                                Value1 = Value1 & "+J" & RowIndex_NhomNC + 1
                            End If

                            If RowIndex_NhomM > 0 Then
                                Value1 = Value1 & "+J" & RowIndex_NhomM + 1
                            End If

                            If Value1 = "" Then Value1 = "0"
                            If Value1.StartsWith("+") Then Value1 = Value1.Substring(1)
                            Value1 = "=(" & Value1 & ")*G" & RowIndex + 1
                            .Range(RowIndex, 9).Formula = Value1
                            ' Remembered so that CPTrucTiep can add it.
                            irwTTPK = RowIndex

                        Case "HSCP:hsTLTTT"
                            .Range(RowIndex, 0, RowIndex, 9).Font.Size = 10
                            ' J is the sum of the two rows above, times this row's G; for example,
                            ' RowIndex 40 gives "=(J39+J40)*G41".
                            .Range(RowIndex, 9).Formula = "=(J" & RowIndex - 1 & "+J" & RowIndex & ")*G" & RowIndex + 1

                            If PercentageRows.Contains(RowIndex) Then
                                Exit Select
                            End If
                            PercentageRows.Add(RowIndex)

                        Case "CPTruocThue"


                            .Range(RowIndex, 0, RowIndex, 9).Font.Bold = True
                            ' Sums J of the three rows above.
                            .Range(RowIndex, 9).Formula = "=J" & RowIndex - 2 & "+J" & RowIndex - 1 & "+J" & RowIndex
                        Case "CPSauThue"


                            .Range(RowIndex, 0, RowIndex, 9).Font.Bold = True
                            ' Sums J of the two rows above.
                            .Range(RowIndex, 9).Formula = "=J" & RowIndex - 1 & "+J" & RowIndex

                        Case "CPTrucTiep"
                            ' Sums all of the item's group totals plus the hsTTPK row, or writes 0
                            ' when none were seen.
                            Value1 = ""
                            If RowIndex_NhomVL > 0 Then
                                Value1 = "J" & RowIndex_NhomVL + 1
                            End If
                            If RowIndex_NhomVLP > 0 Then
                                Value1 = Value1 & "+J" & RowIndex_NhomVLP + 1
                            End If

                            If RowIndex_NhomNC > 0 Then
                                Value1 = Value1 & "+J" & RowIndex_NhomNC + 1
                            End If

                            If RowIndex_NhomM > 0 Then
                                Value1 = Value1 & "+J" & RowIndex_NhomM + 1
                            End If

                            If irwTTPK > 0 Then
                                Value1 = Value1 & "+J" & irwTTPK + 1
                            End If

                            If Value1 = "" Then Value1 = "0"
                            If Value1.StartsWith("+") Then Value1 = Value1.Substring(1)
                            .Range(RowIndex, 9).Formula = "=" & Value1


                        Case "HSCP:hsLTNT"

                            ' J is the previous row's J times this row's G. The row is registered
                            ' as "Gxdnt" so that TongCP adds it.
                            .Range(RowIndex, 9).Formula = "=J" & RowIndex & "*G" & RowIndex + 1
                            If Not KyHieu_RowIndexMap.ContainsKey("Gxdnt") Then
                                KyHieu_RowIndexMap.Add("Gxdnt", RowIndex)
                            End If

                            If PercentageRows.Contains(RowIndex) Then
                                Exit Select
                            End If
                            PercentageRows.Add(RowIndex)
                        Case "TongCP"
                            ' When this item has an hsLTNT row, the total adds the two rows above;
                            ' otherwise it repeats the row above.
                            If KyHieu_RowIndexMap.ContainsKey("Gxdnt") Then
                                .Range(RowIndex, 9).Formula = "=J" & RowIndex - 1 & "+J" & RowIndex
                            Else
                                .Range(RowIndex, 9).Formula = "=J" & RowIndex
                            End If

                            With .Range(RowIndex, 0, RowIndex, 9).Font
                                .Bold = True
                                .Color = System.Drawing.Color.Blue
                                .Size = 10
                            End With
                            Converts.ToDbl(.Cells(RowIndex, 9).Value, 0)
                            ' Registers the total's address under a key built from the item's
                            ' identity and the total's currently computed value; the first row for
                            ' a key is kept.
                            Value1 = ChietTinh_CVMap_GetKey(iHMIndex, "", mscv, mave, dvt, Converts.ToDbl(.Cells(RowIndex, 9).Value, 0), -1)

                            If Not ChietTinh_CVMap.ContainsKey(Value1) Then
                                ChietTinh_CVMap.Add(Value1, "J" & RowIndex + 1)
                            End If


                        Case Else
                            ' Other coefficient rows: percentage text in G has its decimal comma
                            ' turned into a dot, and the row joins PercentageRows.
                            If nhomhientai.StartsWith("HSCP:") Then
                                Dim v As IRange = .Cells(RowIndex, 6)
                                Dim vStr As String = v.Cells(RowIndex, 6).Value
                                If vStr IsNot Nothing AndAlso vStr.Contains("%") Then
                                    v.Cells(RowIndex, 6).Value = vStr.Replace(",", ".")
                                End If

                                If Not PercentageRows.Contains(RowIndex) Then
                                    PercentageRows.Add(RowIndex)
                                End If
                                v = Nothing

                            End If
                            rc = New MiraLio.WelroVan.Range(Converts.ToStr(SortedRows(imaxrw)(9), ""))
                            If nhomhientai = "CPTruocThue" Or nhomhientai = "CPSauThue" Then
                                With .Range(RowIndex, 0, RowIndex, 9).Font
                                    .Bold = True
                                    .Size = 10
                                End With
                            End If
                    End Select
                    ' Applies the comma-to-dot fix to every coefficient row, including those
                    ' handled by the named cases above.
                    If nhomhientai.StartsWith("HSCP:") Then
                        Value1 = .Cells(RowIndex, 6).Value
                        If Value1 IsNot Nothing AndAlso Value1.Contains("%") Then
                            .Cells(RowIndex, 6).Value = Value1.Replace(",", ".")
                        End If
                    End If

                    ' An MSCV of "#" marks a summary row. It closes the open item block's borders,
                    ' copies C into D, and is boxed and bolded on its own. It clears
                    ' irowbatdautlcv so the block is not bordered again at the next CV row or at
                    ' the end.
                    If Converts.ToStr(SortedRows(imaxrw)("MSCV"), "") = "#" Then
                        If irowbatdautlcv > 0 Then
                            mSGFunctions.SetBorders(.Range(irowbatdautlcv, 0, RowIndex - 1, 9), BorderWeight.Hairline, LineStyle.Continuous)
                            .Range(irowbatdautlcv, 0, RowIndex - 1, 9).VerticalAlignment = VAlign.Top
                        End If
                        .Cells(RowIndex, 3).Value = .Cells(RowIndex, 2).Value
                        mSGFunctions.SetBorders(.Range(RowIndex, 0, RowIndex, 9), BorderWeight.Hairline, LineStyle.Continuous)
                        With .Range(RowIndex, 0, RowIndex, 9).Font
                            .Bold = True
                            .Size = 10
                        End With
                        irowbatdautlcv = -1
                        nhomtruoc = ""

                    End If

                    RowIndex += 1
                Next


                ' Borders the last work item, which no later CV row or "#" row closed.
                If irowbatdautlcv > 0 Then
                    mSGFunctions.SetBorders(.Range(irowbatdautlcv, 0, RowIndex - 1, 9), BorderWeight.Hairline, LineStyle.Continuous)
                    .Range(irowbatdautlcv, 0, RowIndex - 1, 9).VerticalAlignment = VAlign.Top
                End If


                ' Column formats run from the block's sixth row (A1 row irowbatdau + 6) to the
                ' last written row, which in A1 terms equals the advanced RowIndex.
                .Range("B" & CStr(irowbatdau + 6) & ":B" & RowIndex).HorizontalAlignment = HAlign.Center
                .Range("E" & CStr(irowbatdau + 6) & ":E" & RowIndex).WrapText = True
                .Range("F" & CStr(irowbatdau + 6) & ":F" & RowIndex).HorizontalAlignment = HAlign.Center
                .Range("G" & CStr(irowbatdau + 6) & ":G" & RowIndex).HorizontalAlignment = HAlign.Right
                .Range("G" & CStr(irowbatdau + 6) & ":G" & RowIndex).NumberFormat = "###,###,##0.0000"
                .Range("I" & CStr(irowbatdau + 6) & ":I" & RowIndex).NumberFormat = "###,###,##0.0000"
                .Range("H" & CStr(irowbatdau + 6) & ":H" & RowIndex).NumberFormat = "###,###,###,###,##0"
                .Range("J" & CStr(irowbatdau + 6) & ":J" & RowIndex).NumberFormat = "###,###,###,###,##0"
            End With
            ' Leaves one empty row after the block.
            RowIndex += 1


        Catch ex As Exception
            ' Errors are reported and swallowed, so RowIndex stays at the row where writing
            ' stopped.
            mEEr.Report(ex, "mExport_ChietTinh.Write_ChietTinhDoc_Chuan_HM", "", Nothing)
        End Try
    End Function

End Module
End Namespace
