' Writes one item's breakdown block onto a worksheet from the DataTable "Data14", one sheet row
' per source row in source RowIndex order. The Nhom column of each row picks its formatting and
' the formulas it writes. These formulas link the block to the 'Tiên lượng', PTVT, 'Giá Máy', 'Giá
' NC', 'Giá VL' and THM sheets and to coefficient cells found by FindHeSoAddress. State carries
' from row to row: the current work's 'Tiên lượng' row, the open group and adjustment header rows,
' and the formula fragments built up within a group. A row's result therefore depends on the rows
' before it. The method also writes back into wsTL, registers totals in ChietTinh_CVMap and
' PercentageRows, and advances the caller's 0-based RowIndex past the block plus one blank row.
Imports RenreDex.WeltaFen.mExport_ChietTinh
Imports RenreDex.WeltaFen.mExport_TienLuong
Imports RenreDex.SG
Imports SpreadsheetGear.Windows.Forms

Namespace WeltaFen
    Partial Module mExport_ChietTinh

        ''' <summary>
        ''' Returns True after writing the block, and False when "Data14" is missing or has no rows.
        ''' If an exception is reported in the Catch, no Return runs, so the Function yields its
        ''' default of False. RowIndex is 0-based and passed ByRef, so the caller continues from
        ''' wherever this method leaves it.
        ''' </summary>
        Private Function Write_ChietTinh_HM_ChietTinhDoc_ThuyLoi(ByVal HMData As cHMData, ByVal iHMIndex As Integer, ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal WS As SpreadsheetGear.IWorksheet, ByRef RowIndex As Integer) As Boolean
            Try
                With WS
                    Dim dtThuyLoi As DataTable = HMData.Datas("Data14")
                    ' Only an info string with exactly five ';' parts updates the four
                    ' module-level flags; part 0 is not read here. With any other count, the flags
                    ' keep the values they already had, for example from an earlier item.
                    Dim sinfothuyloi As String() = Split(HMData.DatasInfos("Data14"), ";")
                    If sinfothuyloi.Length = 5 Then
                        CoPhanTichBuGia = BrameNix.Converts.ToBool(sinfothuyloi(1), True)
                        NhanHeSoTruocBuGiaCM = BrameNix.Converts.ToBool(sinfothuyloi(2), False)
                        ChiTinhCPVatTu = BrameNix.Converts.ToBool(sinfothuyloi(3), False)
                        HienMSVT = BrameNix.Converts.ToBool(sinfothuyloi(4), True)
                    End If

                    ' A missing or empty table writes no cells but still moves RowIndex down by
                    ' one row, so the caller's layout keeps a gap.
                    If dtThuyLoi Is Nothing Then
                        RowIndex += 1
                        Return False
                    End If
                    If dtThuyLoi.Rows.Count = 0 Then
                        RowIndex += 1
                        Return False
                    End If



                    ' Columns C and D are formatted as text, so the codes copied into them keep
                    ' their literal form. A work row that gets live formulas switches its own
                    ' cells back to General first.
                    .Range("C8:D8").EntireColumn.NumberFormat = "@"
                    ' A single Range object is reused to parse every stored cell string; only its
                    ' Value or Formula is read after each FromStr call or rebuild.
                    Dim r As New MiraLio.WelroVan.Range(-1, -1, 0, 0)

                    Dim sVal As String
                    Dim sVal_CurNhom As String = ""
                    Dim sVal_lastNhom As String = ""


                    ' An empty filter with sort "RowIndex" returns every row in ascending RowIndex
                    ' order. The sheet order follows that column, not the table's storage order.
                    Dim SortedRows As System.Data.DataRow() = dtThuyLoi.Select("", "RowIndex")
                    ' The first written row is kept for two uses: the TH title's font size, and
                    ' the closing column formatting, which starts at A1 row iCCRowStartIndex + 6.
                    Dim iCCRowStartIndex As Integer = RowIndex
                    Dim iVTRowStartIndex As Integer = -1
                    Dim iNhomVtRowStartIndex As Integer = -1

                    Dim sbMSVT As String = ""
                    Dim sbTenVT As String = ""
                    Dim sMSVT As String
                    Dim sbDVT As String = ""
                    Dim iThanhTien As Double

                    Dim NhomVTBeginRow As Integer = -1
                    Dim iNhomBuGiaRowIndex As Integer = -1
                    ' Before any group header, this value matches none of the NhomM, NhomNC or
                    ' NhomVL tests. VT rows placed there get no price link in H and take column V
                    ' of 'Tiên lượng' for I.
                    Dim GridChietTinh_NhomPreviousTPHP As String = "VL"
                    Dim iBangGiaRow As Integer = -1
                    Dim iPTVTRow As Integer = -1
                    Dim sCV As String = ""
                    Dim TLRowIndex As Integer = -1
                    Dim GridChietTinh_Nguyenlieu_RowIndex As Integer = -1
                    ' Collects "+Gn*Hn" for each ordinary VT row of the current group. A later
                    ' Z...999 row turns the collected text into its percentage base. Every group
                    ' header and the hsTTPK row clear it.
                    Dim CongThucPhanTramCP As String = ""

                    ' These three strings build up the component terms of machine rows for the
                    ' BuGia rows that follow. Only NhomM and hsTTPK rows clear them, so they can
                    ' reach past other group headers.
                    Dim GCTCongThucChoTP_Nguyengia As String = ""
                    Dim GCTCongThucChoTP_May As String = ""
                    Dim GCTCongThucChoTP_Nhienlieu As String = ""
                    ' Stays -1 unless the inverse conversion map knows the current work's 'Tiên
                    ' lượng' row; it is part of the THM lookup key.
                    Dim SoThuTuTL As Integer = -1


                    For i As Integer = 0 To SortedRows.Length - 1
                        ' Holds the previous row's Nhom for the close-group and coefficient tests,
                        ' except after a "#" row, which blanks it.
                        sVal_lastNhom = sVal_CurNhom
                        sVal_CurNhom = SortedRows(i).Item("Nhom")

                        iNhomVtRowStartIndex = CInt(SortedRows(i).Item("RowIndex"))
                        sMSVT = SortedRows(i).Item("MSVT")

                        ' The first ten items of the source row go to columns A through J as
                        ' parsed values. Later cases overwrite some of these cells with formulas.
                        For j As Integer = 0 To 9
                            sVal = SortedRows(i).Item(j)
                            r.FromStr(1, 1, sVal)
                            .Cells(RowIndex, j).Value = r.Value
                        Next

                        Select Case sVal_CurNhom
                            Case "TH"
                                ' A title row is merged across A:J. Only the very first row of the
                                ' block gets size 14; later titles get 11.
                                Dim r2 = .Range(RowIndex, 0, RowIndex, 9)
                                r2.Merge()
                                r2.HorizontalAlignment = SpreadsheetGear.HAlign.Center
                                With r2.Font
                                    .Bold = True
                                    .Size = IIf(RowIndex = iCCRowStartIndex, 14, 11)
                                End With
                            Case "CH"
                                'tieude
                                Dim r2 = .Range(RowIndex, 0, RowIndex, 9)
                                r2.HorizontalAlignment = SpreadsheetGear.HAlign.Center
                                r2.WrapText = True
                                r2.VerticalAlignment = SpreadsheetGear.VAlign.Center
                                r2.Font.Bold = True

                                ' The header row gets thin borders, and fixed cell D5 is set to
                                ' its caption each time a CH row appears.
                                mSGFunctions.SetBorders(.Range(RowIndex, 0, RowIndex, 9), SpreadsheetGear.BorderWeight.Thin, SpreadsheetGear.LineStyle.None)
                                .Cells("D5").Value = "Mã hiệu"
                            Case "CV"
                                ' FindTLRow receives the TLRows text together with the previous
                                ' TLRowIndex, so the lookup can depend on the work before it.
                                sCV = SortedRows(i).Item("TLRows")
                                ' TLRowIndex is the 0-based row on 'Tiên lượng'. Formulas add 1 to it,
                                ' so TLRowIndex 4 gives 'Tiên lượng'!C5.
                                TLRowIndex = FindTLRow(SortedRows(i), iHMIndex, sCV, TLRowIndex, False)
                                SoThuTuTL = -1
                                ' The mapped value is split on '>' and its second part is read as
                                ' the work's sequence number, with 0 as the fallback. For example,
                                ' a value "x>7" gives 7.
                                If TienLuong_RowIndexConversionInv.ContainsKey(TLRowIndex) Then
                                    sVal = TienLuong_RowIndexConversionInv(TLRowIndex)
                                    SoThuTuTL = BrameNix.Converts.ToInt(Split(sVal, ">")(1), 0)
                                End If

                                ' A new work closes the previous one. Its rows, from its header to
                                ' the row above this one, get hairline borders and top alignment,
                                ' and any group still open is ended through EndNhomVT.
                                If iVTRowStartIndex > 0 Then
                                    mSGFunctions.SetBorders(.Range(iVTRowStartIndex, 0, RowIndex - 1, 9), SpreadsheetGear.BorderWeight.Hairline, SpreadsheetGear.LineStyle.None)
                                    .Range(iVTRowStartIndex, 0, RowIndex - 1, 9).VerticalAlignment = SpreadsheetGear.VAlign.Top
                                End If
                                If NhomVTBeginRow > 0 Then
                                    EndNhomVT(WS, sVal_lastNhom, NhomVTBeginRow, RowIndex)
                                End If
                                iVTRowStartIndex = RowIndex
                                ' TLRowIndex must be positive, so row 0 of 'Tiên lượng' is never
                                ' linked. Columns C and D both show that row's column C, and E and
                                ' F show its D and E.
                                If TLRowIndex > 0 Then
                                    .Range(RowIndex, 2, RowIndex, 9).NumberFormat = "General"
                                    .Cells(RowIndex, 2).Formula = "='Tiên lượng'!C" & TLRowIndex + 1
                                    .Cells(RowIndex, 3).Formula = .Cells(RowIndex, 2).Formula
                                    .Cells(RowIndex, 4).Formula = "='Tiên lượng'!D" & TLRowIndex + 1
                                    .Cells(RowIndex, 5).Formula = "='Tiên lượng'!E" & TLRowIndex + 1
                                End If


                                ' The work's code, name and unit are parsed here and kept for its
                                ' later rows. They form the THM key in the adjustment cases and
                                ' the ChietTinh_CVMap key at TongCP.
                                With SortedRows(i)
                                    sbMSVT = .Item("MSCV") : r.FromStr(1, 1, sbMSVT) : sbMSVT = r.Value
                                    sbTenVT = .Item("ThanhPhanHP") : r.FromStr(1, 1, sbTenVT) : sbTenVT = r.Value
                                    sbDVT = .Item("DVTinh") : r.FromStr(1, 1, sbDVT) : sbDVT = r.Value
                                End With
                            Case "NhomVL", "NhomVLC", "NhomVLP", "NhomNC", "NhomM"
                                ' Opening a group closes the one before it. NhomVTBeginRow then holds this
                                ' header row, which is the lower bound of the group's subtotal.
                                EndNhomVT(WS, sVal_lastNhom, NhomVTBeginRow, RowIndex)
                                NhomVTBeginRow = RowIndex
                                ' Group header rows are coloured blue across A:J.
                                .Range(RowIndex, 0, RowIndex, 9).Font.Color = System.Drawing.Color.Blue
                                Select Case sVal_CurNhom
                                    ' When TuDongTinhLaiDonGia_VL is set and the work has a 'Tiên
                                    ' lượng' row, that row's group column points at this header's
                                    ' J. The 0-based columns are 13 for NhomVL and NhomVLC, 14 for
                                    ' NhomVLP, 15 for NhomNC and 16 for NhomM. Those 'Tiên lượng'
                                    ' cells then depend on this sheet.
                                    Case "NhomVL"
                                        GridChietTinh_NhomPreviousTPHP = "NhomVL"
                                        If TuDongTinhLaiDonGia_VL AndAlso TLRowIndex > 0 Then
                                            wsTL.Cells(TLRowIndex, 13).Formula = "='Chiết tính'!J" & RowIndex + 1
                                        End If
                                    Case "NhomVLC"
                                        GridChietTinh_NhomPreviousTPHP = "NhomVLC"
                                        If TuDongTinhLaiDonGia_VL AndAlso TLRowIndex > 0 Then
                                            wsTL.Cells(TLRowIndex, 13).Formula = "='Chiết tính'!J" & RowIndex + 1
                                        End If
                                    Case "NhomVLP"
                                        GridChietTinh_NhomPreviousTPHP = "NhomVLP"
                                        If TuDongTinhLaiDonGia_VL AndAlso TLRowIndex > 0 Then
                                            wsTL.Cells(TLRowIndex, 14).Formula = "='Chiết tính'!J" & RowIndex + 1
                                        End If
                                    Case "NhomNC"
                                        GridChietTinh_NhomPreviousTPHP = "NhomNC"
                                        If TuDongTinhLaiDonGia_VL AndAlso TLRowIndex > 0 Then
                                            wsTL.Cells(TLRowIndex, 15).Formula = "='Chiết tính'!J" & RowIndex + 1
                                        End If
                                    Case "NhomM"
                                        GridChietTinh_NhomPreviousTPHP = "NhomM"
                                        If TuDongTinhLaiDonGia_VL AndAlso TLRowIndex > 0 Then
                                            wsTL.Cells(TLRowIndex, 16).Formula = "='Chiết tính'!J" & RowIndex + 1
                                        End If
                                        ' Only a machine group resets the adjustment header row
                                        ' and the three machine component strings; the other group
                                        ' headers leave them as they are.
                                        iNhomBuGiaRowIndex = -1
                                        GCTCongThucChoTP_Nguyengia = ""
                                        GCTCongThucChoTP_May = ""
                                        GCTCongThucChoTP_Nhienlieu = ""
                                End Select
                                ' The percentage base and the base row index belong to one group,
                                ' so each header clears them.
                                CongThucPhanTramCP = ""
                                GridChietTinh_Nguyenlieu_RowIndex = -1
                            Case "VT"
                                iBangGiaRow = -1
                                ' The quantity in G links to column G of the PTVT row found for
                                ' this material within the current work; with no row found, the
                                ' copied value stays.
                                iPTVTRow = FindPTVTRow(SortedRows(i), iHMIndex, TLRowIndex)
                                If iPTVTRow > 0 Then
                                    .Cells(RowIndex, 6).Formula = "=PTVT!G" & iPTVTRow + 1
                                End If
                                .Cells(RowIndex, 6).NumberFormat = "###,##0.0000"

                                iBangGiaRow = -1
                                ' A code starting with "Z" and ending in "999" marks a percentage
                                ' row: H becomes the group's sum of G*H so far divided by 100.
                                ' After rows 12 and 13 (1-based), H is "=(G12*H12+G13*H13)/100".
                                ' Substring(1) drops the leading '+'; an empty base leaves
                                ' "=(0)/100".
                                If sMSVT.StartsWith("Z") And sMSVT.EndsWith("999") Then
                                    .Cells(RowIndex, 7).Formula = "=(0)/100"
                                    If CongThucPhanTramCP.Length >= 2 Then
                                        .Cells(RowIndex, 7).Formula = "=(" & CongThucPhanTramCP.Substring(1) & ")/100"
                                    End If

                                    ' This row becomes the base for the THM term that the
                                    ' adjustment rows add.
                                    GridChietTinh_Nguyenlieu_RowIndex = RowIndex
                                    .Cells(RowIndex, 8).Formula = "='Tiên lượng'!" & IIf(GridChietTinh_NhomPreviousTPHP = "NhomM", "X", IIf(GridChietTinh_NhomPreviousTPHP = "NhomNC", "W", "V")) & (TLRowIndex + 1)
                                Else
                                    ' Each ordinary row adds its own product to the percentage
                                    ' base; at 0-based RowIndex 11 this appends "+G12*H12".
                                    CongThucPhanTramCP &= ("+Gz*Hz").Replace("z", RowIndex + 1)
                                    If GridChietTinh_NhomPreviousTPHP = "NhomM" Then
                                        iBangGiaRow = FindMRow(SortedRows(i), iHMIndex)
                                        If iBangGiaRow > 0 Then
                                            ' A machine price links to 'Giá Máy' column J when
                                            ' CoBuGiaCM is set, and otherwise to column O, on the
                                            ' 1-based row after iBangGiaRow.
                                            .Cells(RowIndex, 7).Formula = "='Giá Máy'!" & IIf(CoBuGiaCM, "J", "O") & iBangGiaRow + 1
                                        End If
                                    ElseIf GridChietTinh_NhomPreviousTPHP = "NhomNC" Then
                                        iBangGiaRow = FindNCRow(SortedRows(i), iHMIndex)
                                        If iBangGiaRow > 0 Then
                                            .Cells(RowIndex, 7).Formula = "='Giá NC'!K" & iBangGiaRow + 1
                                        End If
                                    ElseIf GridChietTinh_NhomPreviousTPHP.StartsWith("NhomVL") Then
                                        iBangGiaRow = FindVLRow(SortedRows(i), iHMIndex)
                                        If iBangGiaRow > 0 Then
                                            .Cells(RowIndex, 7).Formula = "='Giá VL'!V" & iBangGiaRow + 1
                                        End If
                                    End If
                                End If
                                .Cells(RowIndex, 8).Formula = "='Tiên lượng'!" & IIf(GridChietTinh_NhomPreviousTPHP = "NhomM", "X", IIf(GridChietTinh_NhomPreviousTPHP = "NhomNC", "W", "V")) & (TLRowIndex + 1)
                                .Cells(RowIndex, 9).Formula = ("=PRODUCT(Gz;Hz;Iz)").Replace("z", RowIndex + 1)

                                If GridChietTinh_NhomPreviousTPHP = "NhomM" AndAlso iBangGiaRow > 0 Then
                                    GCTCongThucChoTP_Nguyengia &= ("+PRODUCT(Gz;Iz;'Giá Máy'!K" & iBangGiaRow + 1 & ")").Replace("z", RowIndex + 1)
                                    GCTCongThucChoTP_May &= ("+PRODUCT(Gz;Iz;'Giá Máy'!L" & iBangGiaRow + 1 & ")").Replace("z", RowIndex + 1)
                                    GCTCongThucChoTP_Nhienlieu &= ("+PRODUCT(Gz;Iz;'Giá Máy'!M" & iBangGiaRow + 1 & ")").Replace("z", RowIndex + 1)
                                End If
                            Case "BuGia"
                                ' The lower-cased label in column E picks the component. The
                                ' labels are tested in order for "nguyên giá", "lái" and "nhiên
                                ' liệu", and the first match wins. A collected
                                ' "+PRODUCT(G20;I20;'Giá Máy'!K8)" becomes J
                                ' "=PRODUCT(G20;I20;'Giá Máy'!K8)".
                                Dim sCurPart = BrameNix.Converts.ToStr(.Cells(RowIndex, 4).Value, "")
                                If sCurPart <> "" Then
                                    sCurPart = sCurPart.ToLower
                                    If sCurPart.Contains("nguyên giá") Then
                                        If GCTCongThucChoTP_Nguyengia <> "" Then
                                            .Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nguyengia.Substring(1)
                                        End If
                                    ElseIf sCurPart.Contains("lái") Then
                                        If GCTCongThucChoTP_May <> "" Then
                                            .Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_May.Substring(1)
                                        End If
                                    ElseIf sCurPart.Contains("nhiên liệu") Then
                                        If GCTCongThucChoTP_Nhienlieu <> "" Then
                                            .Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nhienlieu.Substring(1)
                                        End If
                                    End If
                                End If

                                ' While an adjustment header is open, each BuGia row rewrites that
                                ' header's J as the sum from the row below it down to this row, so
                                ' the last BuGia row's version stays. With header 30 and RowIndex
                                ' 33 (0-based), that gives "=SUM(J32:J34)" plus any THM term.
                                If iNhomBuGiaRowIndex > 0 Then


                                    Dim sTHM As String = ""
                                    Dim THMRowIndex As Integer
                                    ' The THM term needs both a Z...999 base row in the group and
                                    ' a positive THM row under the key item>code>sequence. Replace
                                    ' acts only on the "THM!Xz-THM!Rz" literal. With base row 25
                                    ' and THM row 7, the term is
                                    ' "+PRODUCT(G26;I26;THM!X8-THM!R8)".
                                    If GridChietTinh_Nguyenlieu_RowIndex > 0 AndAlso mExport_THM.THM_CVMap.ContainsKey(iHMIndex & ">" & sbMSVT & ">" & SoThuTuTL) Then
                                        THMRowIndex = mExport_THM.THM_CVMap(iHMIndex & ">" & sbMSVT & ">" & SoThuTuTL)
                                        If THMRowIndex > 0 Then
                                            sTHM = "+PRODUCT(G" & GridChietTinh_Nguyenlieu_RowIndex + 1 & ";I" & GridChietTinh_Nguyenlieu_RowIndex + 1 & ";THM!Xz-THM!Rz".Replace("z", THMRowIndex + 1) & ")"
                                        End If
                                    End If
                                    .Cells(iNhomBuGiaRowIndex, 9).Formula = "=SUM(J" & iNhomBuGiaRowIndex + 2 & ":J" & RowIndex + 1 & ")" & sTHM
                                End If
                            ' This row becomes the adjustment header that later BuGia rows
                            ' re-total. Its own J starts as the matching machine component sum
                            ' plus the THM term.
                            Case "NhomBuGia1"
                                iNhomBuGiaRowIndex = RowIndex
                                'set them cong thuc bu cho tung loai
                                Dim sCurPart = BrameNix.Converts.ToStr(.Cells(RowIndex, 4).Value, "")
                                If sCurPart <> "" Then
                                    Dim sTHM As String = ""
                                    Dim THMRowIndex As Integer
                                    If GridChietTinh_Nguyenlieu_RowIndex > 0 AndAlso mExport_THM.THM_CVMap.ContainsKey(iHMIndex & ">" & sbMSVT & ">" & SoThuTuTL) Then
                                        THMRowIndex = mExport_THM.THM_CVMap(iHMIndex & ">" & sbMSVT & ">" & SoThuTuTL)
                                        If THMRowIndex > 0 Then
                                            sTHM = "+PRODUCT(G" & GridChietTinh_Nguyenlieu_RowIndex + 1 & ";I" & GridChietTinh_Nguyenlieu_RowIndex + 1 & ";THM!Xz-THM!Rz".Replace("z", THMRowIndex + 1) & ")"
                                        End If
                                    End If

                                    sCurPart = sCurPart.ToLower
                                    If sCurPart.Contains("nguyên giá") Then
                                        If GCTCongThucChoTP_Nguyengia <> "" Then
                                            .Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nguyengia.Substring(1) & sTHM
                                        End If
                                    ElseIf sCurPart.Contains("lái") Then
                                        If GCTCongThucChoTP_May <> "" Then
                                            .Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_May.Substring(1) & sTHM
                                        End If
                                    ElseIf sCurPart.Contains("nhiên liệu") Then
                                        If GCTCongThucChoTP_Nhienlieu <> "" Then
                                            .Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nhienlieu.Substring(1) & sTHM
                                        End If
                                    End If
                                End If
                            Case "NhomBuGia" 'nhom bu gia nang vat lieu
                                ' Same as NhomBuGia1: the header row is recorded, and J gets the
                                ' matching component sum plus the THM term when a label matches.
                                iNhomBuGiaRowIndex = RowIndex
                                'set them cong thuc bu cho tung loai
                                Dim sCurPart = BrameNix.Converts.ToStr(.Cells(RowIndex, 4).Value, "")
                                If sCurPart <> "" Then

                                    Dim sTHM As String = ""
                                    Dim THMRowIndex As Integer
                                    If GridChietTinh_Nguyenlieu_RowIndex > 0 AndAlso mExport_THM.THM_CVMap.ContainsKey(iHMIndex & ">" & sbMSVT & ">" & SoThuTuTL) Then
                                        THMRowIndex = mExport_THM.THM_CVMap(iHMIndex & ">" & sbMSVT & ">" & SoThuTuTL)
                                        If THMRowIndex > 0 Then
                                            sTHM = "+PRODUCT(G" & GridChietTinh_Nguyenlieu_RowIndex + 1 & ";I" & GridChietTinh_Nguyenlieu_RowIndex + 1 & ";THM!Xz-THM!Rz".Replace("z", THMRowIndex + 1) & ")"
                                        End If
                                    End If


                                    sCurPart = sCurPart.ToLower
                                    If sCurPart.Contains("nguyên giá") Then
                                        If GCTCongThucChoTP_Nguyengia <> "" Then
                                            .Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nguyengia.Substring(1) & sTHM
                                        End If
                                    ElseIf sCurPart.Contains("lái") Then
                                        If GCTCongThucChoTP_May <> "" Then
                                            .Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_May.Substring(1) & sTHM
                                        End If
                                    ElseIf sCurPart.Contains("nhiên liệu") Then
                                        If GCTCongThucChoTP_Nhienlieu <> "" Then
                                            .Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nhienlieu.Substring(1) & sTHM
                                        End If
                                    End If
                                End If
                            Case "TichCacHeSo:VL", "TichCacHeSo:VLC", "TichCacHeSo:VLp", "TichCacHeSo:VLP", "TichCacHeSo:NC", "TichCacHeSo:M"
                                ' When the row above is a coefficient row, its J is taken
                                ' directly; "=J" & RowIndex points one row up because RowIndex is
                                ' 0-based. Otherwise the group subtotal runs from the row after
                                ' the header down to the adjustment header, so that header's total
                                ' is counted and the BuGia rows under it are not. With no
                                ' adjustment, NhomVTBeginRow 10 and RowIndex 15 give =SUM(J12:J15).
                                If sVal_lastNhom.StartsWith("HSCP:") Then
                                    .Cells(RowIndex, 7).Formula = "=J" & RowIndex
                                Else

                                    If iNhomBuGiaRowIndex > 0 Then
                                        .Cells(RowIndex, 7).Formula = "=SUM(J" & NhomVTBeginRow + 2 & ":J" & iNhomBuGiaRowIndex + 1 & ")"
                                    Else
                                        .Cells(RowIndex, 7).Formula = "=SUM(J" & NhomVTBeginRow + 2 & ":J" & RowIndex & ")"
                                    End If
                                End If

                                Dim sHeSo As String
                                If sVal_CurNhom.StartsWith("TichCacHeSo:") Then
                                    sHeSo = sVal_CurNhom.Replace("TichCacHeSo:", "")
                                    ' "VLC", "VLP" and "VLp" all reduce to "VL", which uses only
                                    ' the hsR coefficient. NC and M multiply three addresses; for
                                    ' example, "TichCacHeSo:NC" gives hsBGNC*hsRNC*hsKVNC.
                                    If sHeSo.ToUpper = "VLC" Or sHeSo.ToUpper = "VLP" Then
                                        sHeSo = "VL"
                                    End If
                                    If sHeSo = "VL" Then
                                        .Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsR" & sHeSo, iHMIndex)
                                    Else
                                        .Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsBG" & sHeSo, iHMIndex) & "*" & FindHeSoAddress(WBV.ActiveWorkbook, "hsR" & sHeSo, iHMIndex) & "*" & FindHeSoAddress(WBV.ActiveWorkbook, "hsKV" & sHeSo, iHMIndex)
                                    End If
                                Else
                                    .Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, sVal_CurNhom.Substring(5), iHMIndex)
                                End If
                                ' At 0-based RowIndex 40, J becomes "=H41*I41".
                                .Cells(RowIndex, 9).Formula = ("=Hz*Iz").Replace("z", RowIndex + 1)
                            Case "HSCP:hsTTPK"
                                ' Rows listed in PercentageRows are added only once.
                                If Not PercentageRows.Contains(RowIndex) Then PercentageRows.Add(RowIndex)
                                ' This row closes the current group and resets all group state.
                                ' Rows after it start with no open group, no adjustment header and
                                ' no machine terms.
                                EndNhomVT(WS, sVal_lastNhom, NhomVTBeginRow, RowIndex)
                                NhomVTBeginRow = -1
                                iNhomBuGiaRowIndex = -1
                                GridChietTinh_NhomPreviousTPHP = ""
                                GCTCongThucChoTP_Nguyengia = ""
                                GCTCongThucChoTP_May = ""
                                GCTCongThucChoTP_Nhienlieu = ""

                                ' G links to the coefficient named after the 5-character "HSCP:"
                                ' prefix and is shown as a percentage, for example "HSCP:hsTTPK"
                                ' gives "hsTTPK".
                                With .Cells(RowIndex, 6)
                                    .Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, sVal_CurNhom.Substring(5), iHMIndex)
                                    .NumberFormat = "##0.000%"
                                End With
                                ' Item 9 holds the stored J text. It is rebuilt as a Range, and
                                ' its Formula is what gets relocated.
                                r = New MiraLio.WelroVan.Range(BrameNix.Converts.ToStr(SortedRows(i).Item(9), ""))
                                ' The stored J formula is passed to RelocateFormula with the source and
                                ' sheet row numbers before it is written.
                                sVal = "=" & RelocateFormula(r.Formula, SortedRows(i).Item("RowIndex"), RowIndex)
                                ' If writing the relocated formula throws, the exception is caught
                                ' here and the loop goes on, so J keeps the value copied at the
                                ' start of the row.
                                Try
                                    .Cells(RowIndex, 9).Formula = sVal
                                Catch ex As Exception

                                End Try

                            Case "HSCP:hsRVL", "HSCP:hsRNC", "HSCP:hsKVNC", "HSCP:hsBGNC" _
                                , "HSCP:hsRM", "HSCP:hsKVM", "HSCP:hsBGM"
                                ' Single-coefficient rows use the same base rule as the product
                                ' rows. Only the coefficient differs: its address comes from the
                                ' name after "HSCP:", for example "hsRNC".
                                If sVal_lastNhom.StartsWith("HSCP:") Then
                                    .Cells(RowIndex, 7).Formula = "=J" & RowIndex
                                Else

                                    If iNhomBuGiaRowIndex > 0 Then
                                        .Cells(RowIndex, 7).Formula = "=SUM(J" & NhomVTBeginRow + 2 & ":J" & iNhomBuGiaRowIndex + 1 & ")"
                                    Else
                                        .Cells(RowIndex, 7).Formula = "=SUM(J" & NhomVTBeginRow + 2 & ":J" & RowIndex & ")"
                                    End If
                                End If
                                .Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, sVal_CurNhom.Substring(5), iHMIndex)
                                .Cells(RowIndex, 9).Formula = ("=Hz*Iz").Replace("z", RowIndex + 1)

                            Case "TongCP"
                                .Range(RowIndex, 9).Formula = "=J" & RowIndex - 1 & "+J" & RowIndex
                                With .Range(RowIndex, 0, RowIndex, 9).Font
                                    .Bold = True
                                    .Color = System.Drawing.Color.Blue
                                    .Size = 10
                                End With
                                ' The row's ThanhTien is parsed to a number, with 0 as the
                                ' fallback, and becomes part of the ChietTinh_CVMap key.
                                sVal = SortedRows(i).Item("ThanhTien") : r.FromStr(1, 1, sVal) : iThanhTien = BrameNix.Converts.ToDbl(r.Value, 0)
                                r = New MiraLio.WelroVan.Range(BrameNix.Converts.ToStr(SortedRows(i).Item(9), ""))


                                ' The stored J formula is relocated from the source row to this
                                ' sheet row. This is the formula the TongCP row keeps.
                                .Cells(RowIndex, 9).Formula = "=" & RelocateFormula(r.Formula, SortedRows(i).Item("RowIndex"), RowIndex)
                                ' The work's total cell is registered under a key built from item,
                                ' code, name, unit and amount. At 0-based RowIndex 40 it is "J41".
                                ' When the key already exists, the first address is kept.
                                sVal = ChietTinh_CVMap_GetKey(iHMIndex, "", sbMSVT, sbTenVT, sbDVT, iThanhTien, -1)
                                If ChietTinh_CVMap.ContainsKey(sVal) = False Then
                                    ChietTinh_CVMap.Add(sVal, "J" & (RowIndex + 1))
                                End If
                            Case "CPTrucTiep"
                                ' A direct-cost row ends the open group only when the row just
                                ' before it was a material row.
                                If sVal_lastNhom = "VT" Then
                                    EndNhomVT(WS, sVal_lastNhom, NhomVTBeginRow, RowIndex)
                                End If
                                r = New MiraLio.WelroVan.Range(BrameNix.Converts.ToStr(SortedRows(i).Item(9), ""))
                                .Cells(RowIndex, 9).Formula = "=" & RelocateFormula(r.Formula, SortedRows(i).Item("RowIndex"), RowIndex)

                            Case "HSCP:hsCPC"
                                ' G links to the coefficient named after "HSCP:". The row is
                                ' listed for percentage handling, and J takes the relocated stored
                                ' formula.
                                .Cells(RowIndex, 6).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, sVal_CurNhom.Substring(5), iHMIndex)
                                If Not PercentageRows.Contains(RowIndex) Then PercentageRows.Add(RowIndex)
                                r = New MiraLio.WelroVan.Range(BrameNix.Converts.ToStr(SortedRows(i).Item(9), ""))
                                .Cells(RowIndex, 9).Formula = "=" & RelocateFormula(r.Formula, SortedRows(i).Item("RowIndex"), RowIndex)

                            Case Else 'Cvc_MayThiCong, CPNgoaiDinhMuc, CPTruocThue, CPSauThue

                                ' Any other "HSCP:" row gets its coefficient in G and is listed in
                                ' PercentageRows. Every row in this branch gets its stored J
                                ' formula relocated.
                                If sVal_CurNhom.StartsWith("HSCP:") Then
                                    .Cells(RowIndex, 6).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, sVal_CurNhom.Substring(5), iHMIndex)
                                    If Not PercentageRows.Contains(RowIndex) Then PercentageRows.Add(RowIndex)
                                End If
                                r = New MiraLio.WelroVan.Range(BrameNix.Converts.ToStr(SortedRows(i).Item(9), ""))
                                .Cells(RowIndex, 9).Formula = "=" & RelocateFormula(r.Formula, SortedRows(i).Item("RowIndex"), RowIndex)
                                If sVal_CurNhom = "CPTruocThue" Or sVal_CurNhom = "CPSauThue" Then
                                    With .Range(RowIndex, 0, RowIndex, 9).Font
                                        .Bold = True
                                        .Size = 10
                                    End With
                                End If

                        End Select

                        ' A "#" code marks a closing summary row. It ends the open work block's
                        ' borders, copies C into D and bolds the row. Clearing sVal_lastNhom stops
                        ' the next row from treating this one as its predecessor group.
                        If BrameNix.Converts.ToStr(SortedRows(i).Item("MSCV"), "") = "#" Then
                            If iVTRowStartIndex > 0 Then
                                mSGFunctions.SetBorders(.Range(iVTRowStartIndex, 0, RowIndex - 1, 9), SpreadsheetGear.BorderWeight.Hairline, SpreadsheetGear.LineStyle.None)
                                .Range(iVTRowStartIndex, 0, RowIndex - 1, 9).VerticalAlignment = SpreadsheetGear.VAlign.Top
                            End If
                            .Cells(RowIndex, 3).Value = .Cells(RowIndex, 2).Value

                            mSGFunctions.SetBorders(.Range(RowIndex, 0, RowIndex, 9), SpreadsheetGear.BorderWeight.Hairline, SpreadsheetGear.LineStyle.None)
                            With .Range(RowIndex, 0, RowIndex, 9).Font
                                .Bold = True
                                .Size = 10
                            End With
                            iVTRowStartIndex = -1
                            sVal_lastNhom = ""

                        End If

                        ' Each source row takes exactly one sheet row, whatever its case.
                        RowIndex += 1
                    Next
                    ' The last work's block is still open after the loop, so it gets its borders
                    ' and alignment here.
                    If iVTRowStartIndex > 0 Then
                        mSGFunctions.SetBorders(.Range(iVTRowStartIndex, 0, RowIndex - 1, 9), SpreadsheetGear.BorderWeight.Hairline, SpreadsheetGear.LineStyle.None)
                        .Range(iVTRowStartIndex, 0, RowIndex - 1, 9).VerticalAlignment = SpreadsheetGear.VAlign.Top
                    End If

                    ' Column formatting covers A1 rows iCCRowStartIndex + 6 through RowIndex.
                    ' Because RowIndex is now the 0-based row after the block, it equals the
                    ' 1-based number of the last written row. A start of 10 and an end of 40
                    ' format rows 16 to 40.
                    .Range("B" & (iCCRowStartIndex + 6) & ":B" & RowIndex).HorizontalAlignment = SpreadsheetGear.HAlign.Center
                    .Range("E" & (iCCRowStartIndex + 6) & ":E" & RowIndex).WrapText = True
                    .Range("F" & (iCCRowStartIndex + 6) & ":F" & RowIndex).HorizontalAlignment = SpreadsheetGear.HAlign.Center
                    .Range("G" & (iCCRowStartIndex + 6) & ":G" & RowIndex).HorizontalAlignment = SpreadsheetGear.HAlign.Right
                    .Range("I" & (iCCRowStartIndex + 6) & ":I" & RowIndex).NumberFormat = "###,###,##0.0000"
                    .Range("H" & (iCCRowStartIndex + 6) & ":H" & RowIndex).NumberFormat = "###,###,###,###,##0"
                    .Range("J" & (iCCRowStartIndex + 6) & ":J" & RowIndex).NumberFormat = "###,###,###,###,##0"

                    ' Column C is hidden, though its cells stay filled and linked.
                    .Range("C5").EntireColumn.Hidden = True 'ko hien thi cot MSCV
                End With
                ' One blank row is left between this block and whatever the caller writes next.
                RowIndex += 1
                Return True
            Catch ex As Exception
                ' The exception is reported under this label with no extra text; control then
                ' reaches the end of the Function, which returns False.
                BrameNix.mEEr.Report(ex, "mExport_ChietTinh.Write_ChietTinhDoc_ThuyLoi_HM", "", Nothing)
            End Try
        End Function
    End Module
End Namespace
