' Writes one item's breakdown table onto WS. The rows of the DataTable stored as "Data14" are
' taken in RowIndex order and written from RowIndex down. Each row's first nine stored cells are
' copied, and its column J formula is rebuilt for the new position. A Select Case on the row's
' "Nhom" code then adds links to the price, quantity and coefficient sheets, running sums and
' styling. Local trackers hold the start rows of the current work item's groups and are reset at
' each "CV" row, while module-level maps and lists (PercentageRows, KyHieu_RowIndexMap,
' ChietTinh_CVMap, THM_CVMap, RowIndex_NhomBuGia) are read and filled across calls.
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports MiraLio.WelroVan

Imports RenreDex.SG.mSGFunctions
Imports RenreDex.Zendaria.StringFunctions

Namespace WeltaFen

Partial Module mExport_ChietTinh
    ''' <summary>
    ''' HMData supplies the table. iHMIndex selects the item for every lookup in the price, quantity
    ''' and coefficient sheets. The active workbook of WBV is searched for coefficient addresses.
    ''' RowIndex is the zero-based first row to write, passed by reference and advanced by one per
    ''' written row.
    ''' </summary>
    Private Function Write_ChietTinh_HM_ChietTinhDoc_Chuan(ByVal HMData As cHMData, ByVal iHMIndex As Integer, ByVal WBV As WorkbookView, ByVal WS As IWorksheet, ByRef RowIndex As Integer) As Boolean
        ' Any exception is caught at the end and reported, so RowIndex may then be left partway
        ' through the block.
        Try
            With WS
                Dim Data As DataTable
                ' The table is read both by position, where columns 0 to 9 map to sheet columns A
                ' to J, and by name (Nhom, RowIndex, MSVT, MSCV, ThanhPhanHP, DVTinh).
                Data = HMData.Datas("Data14")
                ' A missing or empty table still moves RowIndex down by one before False is
                ' returned.
                If Data Is Nothing = True Then RowIndex += 1 : Return False
                If Data.Rows.Count = 0 Then RowIndex += 1 : Return False
                ' The text format "@" on whole columns C and D makes values written there stay as
                ' text.
                .Range("C8:D8").EntireColumn.NumberFormat = "@"
                ' R is reused for every stored cell: FromStr loads the stored string, and then its
                ' Value or Formula is written to the sheet.
                Dim R As New Range(-1, -1, 0, 0)
                Dim sCellValue, sNhomcp As String
                sNhomcp = ""
                Dim sNhomPrev As String ' group cu
                Dim arrStr() As String
                ' Rows are taken in RowIndex order. The formula shifts below rely on each row's
                ' OldRowIndex matching its source position.
                Dim SortedRows() As DataRow = Data.Select("", "RowIndex")

                ' RowIndexOff remembers the block's first row. A TH title there gets a larger
                ' font, and the final column formats start five rows below it.
                Dim RowIndexOff As Integer = RowIndex

                ' This is the first row of the open work-item border block, or -1 when no block is
                ' open.
                Dim BMStartRowIndex As Integer = -1
                Dim OldRowIndex As Integer = -1
                Dim MSVT As String = ""
                Dim MaCongViec As String = ""
                Dim TenCongViec As String = ""
                Dim DonViTinh As String = ""
                Dim iBangGiaRow As Integer = -1
                Dim GridChietTinh_Nguyenlieu_RowIndex As Integer = -1
                ' The Nhom...BeginRow values hold the zero-based header row of each group in the
                ' current work item, or -1 until one is seen. The TTPK and direct-cost rows add
                ' the column J of those headers.
                Dim NhomVLBeginRow As Integer = -1
                Dim NhomVLPBeginRow As Integer = -1
                Dim NhomNCBeginRow As Integer = -1
                Dim NhomMBeginRow As Integer = -1
                Dim TTPKRowIndex As Integer = -1
                ' These three strings gather "+PRODUCT(...)" terms from machine items, one string
                ' each for 'Giá Máy' columns K, L and M. The leading "+" is cut off when a BuGia
                ' row uses them.
                Dim GCTCongThucChoTP_Nguyengia As String = ""
                Dim GCTCongThucChoTP_May As String = ""
                Dim GCTCongThucChoTP_Nhienlieu As String = ""
                Dim CongThucPhanTramCP As String = ""
                ' Holds the code of the latest group header in the work item. It chooses the price
                ' sheet and the quantity-sheet column for each VT row.
                Dim GridChietTinh_NhomPreviousTPHP As String = ""
                Dim NhomVTBeginRow As Integer = -1
                Dim iPTVTRow As Integer = -1
                ' TLRowIndex is the quantity-sheet row found for the current work item. It is
                ' passed back into FindTLRow at the next CV row.
                Dim TLRowIndex As Integer
                Dim TLRows As String = ""
                ' This is the sequence number taken from TienLuong_RowIndexConversionInv for the
                ' work item. It forms part of the THM_CVMap key, and stays -1 when no entry is
                ' found.
                Dim SoThuTuTL As Integer = -1
                ' The module-level NhomBuGia marker is reset so that a value left by an earlier
                ' call is not used here.
                RowIndex_NhomBuGia = -1
                For i As Integer = 0 To SortedRows.Length - 1
                    ' sNhomPrev keeps the previous row's group code, which the coefficient rows test.
                    sNhomPrev = sNhomcp
                    sNhomcp = SortedRows(i)("Nhom")
                    ' OldRowIndex is the row's source position, used as the base for every formula
                    ' shift below.
                    OldRowIndex = SortedRows(i)("RowIndex")
                    MSVT = SortedRows(i)("MSVT")
                    For j As Integer = 0 To 8
                        sCellValue = SortedRows(i)(j)
                        R.FromStr(1, 1, sCellValue)
                        .Cells(RowIndex, j).Value = R.Value
                    Next
                    ' Work-item rows also repeat stored column 2 in column D.
                    If sNhomcp = "CV" Then
                        sCellValue = SortedRows(i)(2)
                        R.FromStr(1, 1, sCellValue)
                        .Cells(RowIndex, 3).Value = R.Value
                    End If
                    sCellValue = SortedRows(i)(9)
                    R.FromStr(1, 1, sCellValue)
                    ' Column J carries the stored formula, written for the source layout. Each
                    ' pattern below rebuilds it for the new row, using OldRowIndex as the source position.
                    ' RowIndex is zero-based, so the sheet row is RowIndex + 1.
                    sCellValue = R.Formula
                    Dim sCellValueU As String = sCellValue.ToUpper
                    ' When there is no formula, the stored value is written as it is.
                    If sCellValue = "" Then
                        .Cells(RowIndex, 9).Value = R.Value
                    Else

                        If StringFunctions.StartsWith(sCellValueU, "=PRODUCT(G") Then
                            ' Products that point to the 'Giá ca máy' sheet keep only their value,
                            ' not a formula.
                            If sCellValue.Contains("'Giá ca máy'") Then
                                .Cells(RowIndex, 9).Value = R.Value
                            Else
                                .Cells(RowIndex, 9).Formula = "=PRODUCT(G" & RowIndex + 1 & ";H" & RowIndex + 1 & ";I" & RowIndex + 1 & ")"
                            End If
                        ElseIf StringFunctions.StartsWith(sCellValueU, "=G") And sCellValueU.Contains("*H") Then
                            ' Example: "=G11*H11" written at index 40 becomes "=G41*H41".
                            .Cells(RowIndex, 9).Formula = "=G" & RowIndex + 1 & "*H" & RowIndex + 1
                        ElseIf StringFunctions.StartsWith(sCellValueU, "=J") And sCellValueU.Contains("*G") Then
                            ' Takes the row number between "J" and "*" and keeps its distance from
                            ' OldRowIndex. Example: "=J5*G11" from index 10 gives a distance of 5,
                            ' so at index 40 it becomes "=J35*G41".
                            sCellValue = sCellValue.Substring(2, sCellValue.IndexOf("*") - 2)
                            sCellValue = OldRowIndex - BrameNix.Converts.ToInt(sCellValue, 0)
                            .Cells(RowIndex, 9).Formula = "=J" & RowIndex - sCellValue & "*G" & RowIndex + 1
                        ElseIf StringFunctions.StartsWith(sCellValueU, "=J") And MiraLio.Checks.IsInt(sCellValue.Substring(2)) Then
                            ' A plain "=Jn" keeps its offset n minus OldRowIndex. Example: "=J7"
                            ' from index 10 gives -3, so at index 40 it becomes "=J37".
                            sCellValue = BrameNix.Converts.ToInt(sCellValue.Substring(2), 0) - OldRowIndex
                            sCellValue = "=J" & RowIndex + sCellValue
                            .Cells(RowIndex, 9).Formula = sCellValue
                        ElseIf StringFunctions.StartsWith(sCellValueU, "=SUM(J") Then
                            ' Both ends of the SUM range move by RowIndex - OldRowIndex. Example:
                            ' "=SUM(J5:J9)" from index 10 written at index 40 becomes
                            ' "=SUM(J35:J39)". A range without ":" throws and ends up in the
                            ' handler below.
                            sCellValue = sCellValue.Substring(6)
                            sCellValue = sCellValue.Replace(")", "")
                            sCellValue = sCellValue.Replace("J", "")
                            Dim xi() As String = Split(sCellValue, ":")
                            sCellValue = "=SUM(J" & RowIndex + BrameNix.Converts.ToInt(xi(0), 0) - OldRowIndex & ":J" & RowIndex + BrameNix.Converts.ToInt(xi(1), 0) - OldRowIndex & ")"
                            .Cells(RowIndex, 9).Formula = sCellValue
                        Else
                            ' Every other formula is moved by RelocateFormula from the source
                            ' index to the new one, and the "=" is prepended here.
                            .Cells(RowIndex, 9).Formula = "=" & RelocateFormula(sCellValue, SortedRows(i)("RowIndex"), RowIndex)
                        End If

                    End If

                    ' The group code then adds links, sums and styling on top of the copied row.
                    Select Case sNhomcp

                        ' A TH title is merged across A to J, and only the block's first row gets
                        ' size 14.
                        Case "TH"
                            Dim jr As IRange = .Range(RowIndex, 0, RowIndex, 9)
                            jr.Merge()
                            jr.HorizontalAlignment = HAlign.Center
                            With jr.Font
                                .Bold = True
                                .Size = IIf(RowIndex = RowIndexOff, 14, 11)
                            End With

                        ' A CH row is a header line: centred, wrapped, bold and bordered across A
                        ' to J.
                        Case "CH"
                            Dim jr As IRange = .Range(RowIndex, 0, RowIndex, 9)
                            jr.HorizontalAlignment = HAlign.Center
                            jr.WrapText = True
                            jr.VerticalAlignment = VAlign.Center
                            jr.Font.Bold = True
                            SetBorders(.Range(RowIndex, 0, RowIndex, 9), BorderWeight.Thin, LineStyle.Continuous)

                        Case "CV"

                            ' Finds the quantity-sheet row for this work item. Its conversion
                            ' entry is a string split on ">", and the second part is read as the
                            ' sequence number, defaulting to 0 when it does not convert.
                            TLRowIndex = FindTLRow(SortedRows(i), iHMIndex, TLRows, TLRowIndex, False)
                            SoThuTuTL = -1
                            If TienLuong_RowIndexConversionInv.ContainsKey(TLRowIndex) Then
                                sCellValue = TienLuong_RowIndexConversionInv(TLRowIndex)
                                arrStr = Split(sCellValue, ">")
                                SoThuTuTL = BrameNix.Converts.ToInt(arrStr(1), 0)
                            End If

                            ' A new work item closes the previous item's border block, from its CV
                            ' row down to the row above this one.
                            If BMStartRowIndex > 0 Then
                                SetBorders(.Range(BMStartRowIndex, 0, RowIndex - 1, 9), BorderWeight.Hairline, LineStyle.Continuous)
                                .Range(BMStartRowIndex, 0, RowIndex - 1, 9).VerticalAlignment = VAlign.Top
                            End If
                            BMStartRowIndex = RowIndex
                            With SortedRows(i)
                                ' Code, description and unit feed the ChietTinh_CVMap key at TongCP.
                                MaCongViec = .Item("MSCV") : R.FromStr(1, 1, MaCongViec) : MaCongViec = R.Value
                                TenCongViec = .Item("ThanhPhanHP") : R.FromStr(1, 1, TenCongViec) : TenCongViec = R.Value
                                DonViTinh = .Item("DVTinh") : R.FromStr(1, 1, DonViTinh) : DonViTinh = R.Value

                                ' All per-item trackers are cleared so that group starts, gathered
                                ' price formulas and the "Gxdnt" entry of the previous item do not
                                ' carry over into this one.
                                NhomVTBeginRow = -1
                                NhomVLBeginRow = -1
                                NhomVLPBeginRow = -1
                                NhomNCBeginRow = -1
                                NhomMBeginRow = -1
                                RowIndex_NhomBuGia = -1
                                TTPKRowIndex = -1
                                KyHieu_RowIndexMap.Remove("Gxdnt")
                                GCTCongThucChoTP_Nguyengia = ""
                                GCTCongThucChoTP_May = ""
                                GCTCongThucChoTP_Nhienlieu = ""
                                CongThucPhanTramCP = ""
                                GridChietTinh_NhomPreviousTPHP = ""
                            End With


                        Case "NhomVL", "NhomVLC", "NhomVLP", "NhomNC", "NhomM"

                            ' This must run before NhomVTBeginRow and GridChietTinh_NhomPreviousTPHP are overwritten, because it
                            ' receives the previous group's code and start row.
                            EndNhomVT(WS, sNhomPrev, NhomVTBeginRow, RowIndex)

                            GridChietTinh_NhomPreviousTPHP = sNhomcp
                            ' Coefficient rows sum J from NhomVTBeginRow + 2, the sheet row just below this
                            ' header.
                            NhomVTBeginRow = RowIndex
                            RowIndex_NhomBuGia = -1
                            ' The whole header row is shown in blue.
                            .Range(RowIndex, 0, RowIndex, 9).Font.Color = Color.Blue
                            Select Case sNhomcp
                                Case "NhomVL"
                                    ' VL and VLC both record into NhomVLBeginRow, so a later VLC header
                                    ' replaces an earlier VL one in the TTPK and direct-cost sums.
                                    NhomVLBeginRow = RowIndex
                                    GridChietTinh_NhomPreviousTPHP = "NhomVL"
                                    ' When TuDongTinhLaiDonGia_VL is set and a quantity row was
                                    ' found, the quantity sheet's column N for this work item
                                    ' links back to this header's total. NhomVLP, NhomNC and NhomM
                                    ' use columns O, P and Q.
                                    If TuDongTinhLaiDonGia_VL = True AndAlso TLRowIndex > 0 Then
                                        wsTL.Cells(TLRowIndex, 13).Formula = "='Chiết tính'!J" & RowIndex + 1
                                    End If

                                Case "NhomVLC"

                                    NhomVLBeginRow = RowIndex
                                    GridChietTinh_NhomPreviousTPHP = "NhomVLC"
                                    If TuDongTinhLaiDonGia_VL = True AndAlso TLRowIndex > 0 Then
                                        wsTL.Cells(TLRowIndex, 13).Formula = "='Chiết tính'!J" & RowIndex + 1
                                    End If

                                Case "NhomVLP"
                                    NhomVLPBeginRow = RowIndex
                                    GridChietTinh_NhomPreviousTPHP = "NhomVLP"
                                    If TuDongTinhLaiDonGia_VL = True AndAlso TLRowIndex > 0 Then
                                        wsTL.Cells(TLRowIndex, 14).Formula = "='Chiết tính'!J" & RowIndex + 1
                                    End If

                                Case "NhomNC"
                                    NhomNCBeginRow = RowIndex
                                    GridChietTinh_NhomPreviousTPHP = "NhomNC"
                                    If TuDongTinhLaiDonGia_VL = True AndAlso TLRowIndex > 0 Then
                                        wsTL.Cells(TLRowIndex, 15).Formula = "='Chiết tính'!J" & RowIndex + 1
                                    End If

                                Case "NhomM"
                                    NhomMBeginRow = RowIndex
                                    GridChietTinh_NhomPreviousTPHP = "NhomM"
                                    If TuDongTinhLaiDonGia_VL = True AndAlso TLRowIndex > 0 Then
                                        wsTL.Cells(TLRowIndex, 16).Formula = "='Chiết tính'!J" & RowIndex + 1
                                    End If
                                    ' Machine groups also drop the price terms gathered so far, so
                                    ' later BuGia rows see only this group's machines.
                                    RowIndex_NhomBuGia = -1
                                    GCTCongThucChoTP_Nguyengia = ""
                                    GCTCongThucChoTP_May = ""
                                    GCTCongThucChoTP_Nhienlieu = ""
                            End Select
                            ' CongThucPhanTramCP collects only the current group's items for its Z...999 row.
                            CongThucPhanTramCP = ""
                            ' Clearing this makes the THM term of BuGia rows use only a Z...999
                            ' row of the current group.
                            GridChietTinh_Nguyenlieu_RowIndex = -1
                            RowIndex_NhomBuGia = -1

                        Case "VT"

                            ' VT is an item row. Column G links to the PTVT sheet only when
                            ' FindPTVTRow returns a positive row.
                            iBangGiaRow = -1
                            iPTVTRow = FindPTVTRow(SortedRows(i), iHMIndex, TLRowIndex)
                            If iPTVTRow > 0 Then
                                .Cells(RowIndex, 6).Formula = "=PTVT!G" & iPTVTRow + 1
                            End If
                            .Cells(RowIndex, 6).NumberFormat = "###,##0.0000"

                            iBangGiaRow = -1
                            ' A Z...999 row prices a percentage of the group's earlier items.
                            ' Example: after rows 31 and 32, CongThucPhanTramCP is "+G31*H31+G32*H32" and H
                            ' becomes "=(G31*H31+G32*H32)/100". Items below it in the group are
                            ' not included.
                            If (MSVT.StartsWith("Z") And MSVT.EndsWith("999")) Then
                                .Cells(RowIndex, 7).Formula = "=(0)/100"
                                If CongThucPhanTramCP.Length >= 2 Then .Cells(RowIndex, 7).Formula = "=(" & CongThucPhanTramCP.Substring(1) & ")/100"
                                ' This row is remembered for the THM term that BuGia totals add.
                                GridChietTinh_Nguyenlieu_RowIndex = RowIndex
                                .Cells(RowIndex, 8).Formula = "='Tiên lượng'!" & IIf(GridChietTinh_NhomPreviousTPHP = "NhomM", "X", IIf(GridChietTinh_NhomPreviousTPHP = "NhomNC", "W", "V")) & (TLRowIndex + 1)
                            Else
                                CongThucPhanTramCP &= ("+Gz*Hz").Replace("z", RowIndex + 1)
                                If GridChietTinh_NhomPreviousTPHP = "NhomM" Then
                                    ' For machine items, a positive 'Giá Máy' row links E to " - "
                                    ' followed by that sheet's column E, F to its unit, and H to
                                    ' its price. CoBuGiaCM chooses column J instead of O for the
                                    ' price.
                                    iBangGiaRow = FindMRow(SortedRows(i), iHMIndex)
                                    If iBangGiaRow > 0 Then
                                        .Cells(RowIndex, 4).Formula = "="" - "" & 'Giá Máy'!E" & iBangGiaRow + 1
                                        .Cells(RowIndex, 5).Formula = "='Giá Máy'!F" & iBangGiaRow + 1
                                        .Cells(RowIndex, 7).Formula = "='Giá Máy'!" & IIf(CoBuGiaCM, "J", "O") & iBangGiaRow + 1
                                    ElseIf MSVT = "" Then
                                        sCellValue = SortedRows(i)("ThanhPhanHP") : R.FromStr(1, 1, sCellValue) : sCellValue = BrameNix.Converts.ToStr(R.Value, "")
                                        sCellValue = sCellValue.Substring(3) : If sCellValue.ToLower.Contains("theo đơn giá") = True Then .Cells(RowIndex, 7).Formula = "='Tiên lượng'!Q" & (TLRowIndex + 1)
                                    End If

                                ElseIf GridChietTinh_NhomPreviousTPHP = "NhomNC" Then
                                    iBangGiaRow = FindNCRow(SortedRows(i), iHMIndex)
                                    If iBangGiaRow > 0 Then
                                        .Cells(RowIndex, 4).Formula = "=""" & " - " & """ & 'Giá NC'!E" & iBangGiaRow + 1
                                        .Cells(RowIndex, 5).Formula = "='Giá NC'!F" & iBangGiaRow + 1
                                        .Cells(RowIndex, 7).Formula = "='Giá NC'!K" & iBangGiaRow + 1
                                    ElseIf MSVT = "" Then
                                        sCellValue = SortedRows(i)("ThanhPhanHP") : R.FromStr(1, 1, sCellValue) : sCellValue = BrameNix.Converts.ToStr(R.Value, "")
                                        sCellValue = sCellValue.Substring(3) : If sCellValue.ToLower.Contains("theo đơn giá") = True Then .Cells(RowIndex, 7).Formula = "='Tiên lượng'!P" & (TLRowIndex + 1)
                                    End If

                                ElseIf GridChietTinh_NhomPreviousTPHP.StartsWith("NhomVL") Then
                                    iBangGiaRow = FindVLRow(SortedRows(i), iHMIndex)
                                    If iBangGiaRow > 0 Then
                                        .Cells(RowIndex, 4).Formula = "=""" & " - " & """ & 'Giá VL'!E" & iBangGiaRow + 1
                                        .Cells(RowIndex, 5).Formula = "='Giá VL'!F" & iBangGiaRow + 1
                                        .Cells(RowIndex, 7).Formula = "='Giá VL'!V" & iBangGiaRow + 1
                                    ElseIf MSVT = "" Then
                                        sCellValue = SortedRows(i)("ThanhPhanHP") : R.FromStr(1, 1, sCellValue) : sCellValue = BrameNix.Converts.ToStr(R.Value, "")
                                        sCellValue = sCellValue.Substring(3)
                                        If sCellValue.ToLower.Contains("theo đơn giá") = True Then
                                            If sCellValue.ToLower.Contains("phụ") = True Then
                                                .Cells(RowIndex, 7).Formula = "='Tiên lượng'!O" & (TLRowIndex + 1)
                                            Else
                                                .Cells(RowIndex, 7).Formula = "='Tiên lượng'!N" & (TLRowIndex + 1)
                                            End If
                                        End If
                                    End If
                                End If

                            End If
                            .Cells(RowIndex, 8).Formula = "='Tiên lượng'!" & IIf(GridChietTinh_NhomPreviousTPHP = "NhomM", "X", IIf(GridChietTinh_NhomPreviousTPHP = "NhomNC", "W", "V")) & (TLRowIndex + 1)
                            .Cells(RowIndex, 9).Formula = "=PRODUCT(Gz;Hz;Iz)".Replace("z", RowIndex + 1)

                            If GridChietTinh_NhomPreviousTPHP = "NhomM" AndAlso iBangGiaRow > 0 Then
                                GCTCongThucChoTP_Nguyengia &= ("+PRODUCT(Gz;Iz;'Giá Máy'!K" & iBangGiaRow + 1 & ")").Replace("z", RowIndex + 1)
                                GCTCongThucChoTP_May &= ("+PRODUCT(Gz;Iz;'Giá Máy'!L" & iBangGiaRow + 1 & ")").Replace("z", RowIndex + 1)
                                GCTCongThucChoTP_Nhienlieu &= ("+PRODUCT(Gz;Iz;'Giá Máy'!M" & iBangGiaRow + 1 & ")").Replace("z", RowIndex + 1)
                            End If

                            RowIndex_NhomBuGia = -1

                        Case "HSCP:hsRVL", "HSCP:hsRNC", "HSCP:hsKVNC", "HSCP:hsBGNC", "HSCP:hsRM", "HSCP:hsKVM", "HSCP:hsBGM", _
                            "TichCacHeSo:VL", "TichCacHeSo:VLC", "TichCacHeSo:VLp", "TichCacHeSo:VLP", "TichCacHeSo:NC", "TichCacHeSo:M"
                            ' Right after another HSCP row, the base is the J of the row above.
                            ' Otherwise it is the J sum from the row below the group header, up to
                            ' the NhomBuGia row when one is open, or else up to the row above.
                            ' Example: a header at 20 and this row at 26 with no NhomBuGia give
                            ' "=SUM(J22:J26)".
                            If sNhomPrev.StartsWith("HSCP:") Then
                                .Cells(RowIndex, 7).Formula = "=J" & RowIndex
                            ElseIf RowIndex_NhomBuGia > 0 Then
                                .Cells(RowIndex, 7).Formula = "=SUM(J" & NhomVTBeginRow + 2 & ":J" & RowIndex_NhomBuGia + 1 & ")"
                            Else
                                .Cells(RowIndex, 7).Formula = "=SUM(J" & NhomVTBeginRow + 2 & ":J" & RowIndex & ")"
                            End If
                            ' TichCacHeSo rows multiply coefficients found in the workbook. VL,
                            ' VLC and VLP (in any letter case) use only hsRVL, while NC and M
                            ' multiply hsBG, hsR and hsKV of their own code.
                            If sNhomcp.StartsWith("TichCacHeSo:") Then
                                Dim sTCHS As String = sNhomcp.Replace("TichCacHeSo:", "")
                                If (sTCHS.ToUpper = "VLC" Or sTCHS.ToUpper = "VLP") Then sTCHS = ("VL")
                                If sTCHS = "VL" Then
                                    .Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, ("hsR" & sTCHS), iHMIndex)
                                Else
                                    .Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, ("hsBG" & sTCHS), iHMIndex) &
                                             "*" & FindHeSoAddress(WBV.ActiveWorkbook, ("hsR" & sTCHS), iHMIndex) &
                                             "*" & FindHeSoAddress(WBV.ActiveWorkbook, ("hsKV" & sTCHS), iHMIndex)

                                End If
                            Else
                                ' For HSCP codes, the text after "HSCP:" is the coefficient name
                                ' looked up for this item.
                                .Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, sNhomcp.Substring(5), iHMIndex)

                            End If
                            .Cells(RowIndex, 9).Formula = "=Hz*Iz".Replace("z", RowIndex + 1)

                        ' BuGia rows read the label already copied into column E, in lower case,
                        ' to choose which machine price part fills J. When nothing has been
                        ' gathered, the copied J stays.
                        Case "BuGia"
                            Dim sHgia As String = BrameNix.Converts.ToStr(.Cells(RowIndex, 4).Value, "")
                            If sHgia = "" Then
                            Else
                                sHgia = sHgia.ToLower
                                If sHgia.Contains("nguyên giá") = True Then
                                    If GCTCongThucChoTP_Nguyengia <> "" Then .Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nguyengia.Substring(1)
                                ElseIf sHgia.Contains("lái") = True Then
                                    If GCTCongThucChoTP_May <> "" Then .Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_May.Substring(1)
                                ElseIf sHgia.Contains("nhiên liệu") = True Then
                                    If GCTCongThucChoTP_Nhienlieu <> "" Then .Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nhienlieu.Substring(1)
                                End If
                            End If

                            ' The rest needs an open NhomBuGia header. That header's J becomes the
                            ' sum of the rows below it through this one, plus the THM term.
                            ' Example: a header at 40 and BuGia at 43 give "=SUM(J42:J44)".
                            If RowIndex_NhomBuGia <= 0 Then Exit Select

                            Dim sTHM As String = ""
                            Dim THMRowIndex As Integer
                            If GridChietTinh_Nguyenlieu_RowIndex > 0 Then
                                If THM_CVMap.ContainsKey(iHMIndex & ">" & MaCongViec & ">" & SoThuTuTL) Then
                                    THMRowIndex = THM_CVMap(iHMIndex & ">" & MaCongViec & ">" & SoThuTuTL)
                                    If THMRowIndex > 0 Then
                                        sTHM = "+PRODUCT(G" & GridChietTinh_Nguyenlieu_RowIndex + 1 & ";I" & GridChietTinh_Nguyenlieu_RowIndex + 1 & ";THM!Xz-THM!Rz".Replace("z", THMRowIndex + 1) & ")"
                                    End If
                                End If
                            End If

                            ' sTHM is empty unless a Z...999 row and a THM row were found.
                            .Cells(RowIndex_NhomBuGia, 9).Formula = "=SUM(J" & RowIndex_NhomBuGia + 2 & ":J" & RowIndex + 1 & ")" & sTHM

                        Case "NhomBuGia1"
                            ' This header holds the BuGia total itself, and RowIndex_NhomBuGia marks it for
                            ' the coefficient sum that follows.
                            RowIndex_NhomBuGia = RowIndex
                            ' Without a label in E the header keeps only its copied J. With a
                            ' label, the matching price part plus the THM term replaces it.
                            Dim sHgia As String = BrameNix.Converts.ToStr(.Cells(RowIndex, 4).Value, "")
                            If sHgia = "" Then
                                Exit Select
                            End If
                            Dim sTHM As String = ""
                            Dim THMRowIndex As Integer
                            If GridChietTinh_Nguyenlieu_RowIndex > 0 Then
                                If THM_CVMap.ContainsKey(iHMIndex & ">" & MaCongViec & ">" & SoThuTuTL) Then
                                    THMRowIndex = THM_CVMap(iHMIndex & ">" & MaCongViec & ">" & SoThuTuTL)
                                    If THMRowIndex > 0 Then
                                        sTHM = "+PRODUCT(G" & GridChietTinh_Nguyenlieu_RowIndex + 1 & ";I" & GridChietTinh_Nguyenlieu_RowIndex + 1 & ";THM!Xz-THM!Rz".Replace("z", THMRowIndex + 1) & ")"
                                    End If
                                End If
                            End If
                            sHgia = sHgia.ToLower
                            If sHgia.Contains("nguyên giá") = True Then
                                If GCTCongThucChoTP_Nguyengia = "" Then Exit Select
                                .Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nguyengia.Substring(1) & sTHM
                            ElseIf sHgia.Contains("lái") = True Then
                                If GCTCongThucChoTP_May = "" Then Exit Select
                                .Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_May.Substring(1) & sTHM
                            ElseIf sHgia.Contains("nhiên liệu") = True Then
                                If GCTCongThucChoTP_Nhienlieu = "" Then Exit Select
                                .Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nhienlieu.Substring(1) & sTHM
                            End If

                        ' A plain NhomBuGia header only marks its row, and a later BuGia row
                        ' writes its sum.
                        Case "NhomBuGia"

                            RowIndex_NhomBuGia = RowIndex

                        Case "HSCP:hsCPC"

                            ' PercentageRows is module-level and collects HSCP rows, and each row
                            ' is added only once.
                            If PercentageRows.Contains(RowIndex) Then Exit Select

                            PercentageRows.Add(RowIndex)

                        Case "HSCP:hsTTPK"

                            If PercentageRows.Contains(RowIndex) = False Then PercentageRows.Add(RowIndex)
                            ' J is the sum of the group header totals seen so far in this work
                            ' item, times this row's G, or "=(0)*G..." with no group. Example: VL
                            ' at 21 and NC at 30, written at 40, give "=(J22+J31)*G41".
                            .Range(RowIndex, 0, RowIndex, 9).Font.Color = Color.Blue
                            sCellValue = ""
                            If NhomVLBeginRow > 0 Then sCellValue = "J" & NhomVLBeginRow + 1
                            If NhomVLPBeginRow > 0 Then sCellValue &= "+J" & NhomVLPBeginRow + 1
                            If NhomNCBeginRow > 0 Then sCellValue &= "+J" & NhomNCBeginRow + 1
                            If NhomMBeginRow > 0 Then sCellValue &= "+J" & NhomMBeginRow + 1
                            If sCellValue = "" Then sCellValue = "0"
                            ' Strips the leading "+" that is left when no VL header was seen.
                            If sCellValue.StartsWith("+") Then sCellValue = sCellValue.Substring(1)
                            sCellValue = "=(" & sCellValue & ")*G" & RowIndex + 1
                            .Range(RowIndex, 9).Formula = sCellValue
                            TTPKRowIndex = RowIndex

                        Case "HSCP:hsTLTTT"
                            .Range(RowIndex, 0, RowIndex, 9).Font.Size = 10.0
                            ' J is the sum of the two rows above, times G. Example: at index 50 it
                            ' is "=(J49+J50)*G51".
                            .Range(RowIndex, 9).Formula = "=(J" & RowIndex - 1 & "+J" & RowIndex & ")*G" & RowIndex + 1
                            If PercentageRows.Contains(RowIndex) Then Exit Select

                            PercentageRows.Add(RowIndex)

                        Case "CPTruocThue"
                            .Range(RowIndex, 0, RowIndex, 9).Font.Bold = True
                            ' Adds the J of the three rows above. Example: at index 50 it is
                            ' "=J48+J49+J50".
                            .Range(RowIndex, 9).Formula = "=J" & RowIndex - 2 & "+J" & RowIndex - 1 & "+J" & RowIndex

                        Case "CPSauThue"
                            .Range(RowIndex, 0, RowIndex, 9).Font.Bold = True
                            ' Adds the J of the two rows above.
                            .Range(RowIndex, 9).Formula = "=J" & RowIndex - 1 & "+J" & RowIndex

                        Case "CPTrucTiep"

                            ' Direct cost adds the group header totals and the TTPK row, each only
                            ' when it was seen in this work item.
                            sCellValue = ""
                            If NhomVLBeginRow > 0 Then sCellValue = "J" & NhomVLBeginRow + 1
                            If NhomVLPBeginRow > 0 Then sCellValue &= "+J" & NhomVLPBeginRow + 1
                            If NhomNCBeginRow > 0 Then sCellValue &= "+J" & NhomNCBeginRow + 1
                            If NhomMBeginRow > 0 Then sCellValue &= "+J" & NhomMBeginRow + 1
                            If TTPKRowIndex > 0 Then sCellValue &= "+J" & TTPKRowIndex + 1
                            If sCellValue = "" Then sCellValue = "0"
                            If sCellValue.StartsWith("+") Then sCellValue = sCellValue.Substring(1)
                            .Range(RowIndex, 9).Formula = "=" & sCellValue

                        Case "HSCP:hsLTNT"


                            ' J is the row above times this row's G.
                            .Range(RowIndex, 9).Formula = "=J" & RowIndex & "*G" & RowIndex + 1
                            ' Only the first hsLTNT row of the work is recorded, and from then on the
                            ' work's TongCP row also adds the row above it.
                            If KyHieu_RowIndexMap.ContainsKey("Gxdnt") = False Then
                                KyHieu_RowIndexMap.Add("Gxdnt", RowIndex)
                            End If

                            If PercentageRows.Contains(RowIndex) Then Exit Select

                            PercentageRows.Add(RowIndex)

                        Case "TongCP"
                            If KyHieu_RowIndexMap.ContainsKey("Gxdnt") Then
                                ' With "Gxdnt" recorded, the total adds the two rows above,
                                ' otherwise only the one above.
                                .Range(RowIndex, 9).Formula = "=J" & RowIndex - 1 & "+J" & RowIndex
                            Else
                                .Range(RowIndex, 9).Formula = "=J" & RowIndex
                            End If
                            With .Range(RowIndex, 0, RowIndex, 9).Font
                                .Bold = True
                                .Color = Color.Blue
                                .Size = 10.0
                            End With

                            ' The value read back from J is part of the ChietTinh_CVMap key
                            ' together with the item, code, name and unit. The entry points to
                            ' this row's J, and the first entry for a key is kept.
                            sCellValue = ChietTinh_CVMap_GetKey(iHMIndex, "", MaCongViec, TenCongViec, DonViTinh, BrameNix.Converts.ToDbl(.Cells(RowIndex, 9).Value, 0), -1)
                            If Not ChietTinh_CVMap.ContainsKey(sCellValue) Then
                                ChietTinh_CVMap.Add(sCellValue, "J" & RowIndex + 1)
                            End If


                        Case Else


                            If sNhomcp.StartsWith("HSCP:") Then

                                ' Any other HSCP code links G to its coefficient and joins
                                ' PercentageRows.
                                .Cells(RowIndex, 6).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, sNhomcp.Substring(5), iHMIndex)
                                If PercentageRows.Contains(RowIndex) = False Then PercentageRows.Add(RowIndex)

                            End If

                            R = New Range(BrameNix.Converts.ToStr(SortedRows(i)(9), ""))
                            If (sNhomcp = "CPTruocThue") Or (sNhomcp = "CPSauThue") Then
                                With .Range(RowIndex, 0, RowIndex, 9).Font
                                    .Bold = True
                                    .Size = 10.0
                                End With
                            End If

                    End Select

                    ' Every HSCP row, including those handled above, gets G linked to its
                    ' coefficient. For hsTTPK and hsLTNT, this is where the G used in their J
                    ' formulas is set.
                    If sNhomcp.StartsWith("HSCP:") Then .Cells(RowIndex, 6).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, sNhomcp.Substring(5), iHMIndex)

                    ' A "#" code marks the closing row of a work item. It shuts the open border
                    ' block, and BMStartRowIndex = -1 keeps the next CV from bordering it again.
                    If BrameNix.Converts.ToStr(SortedRows(i)("MSCV"), "") = "#" Then
                        If BMStartRowIndex > 0 Then
                            SetBorders(.Range(BMStartRowIndex, 0, RowIndex - 1, 9), BorderWeight.Hairline, LineStyle.Continuous)
                            .Range(BMStartRowIndex, 0, RowIndex - 1, 9).VerticalAlignment = VAlign.Top
                        End If

                        ' The closing row copies C into D and is bordered and bold on its own.
                        .Cells(RowIndex, 3).Value = .Cells(RowIndex, 2).Value

                        SetBorders(.Range(RowIndex, 0, RowIndex, 9), BorderWeight.Hairline, LineStyle.Continuous)
                        With .Range(RowIndex, 0, RowIndex, 9).Font
                            .Bold = True
                            .Size = 10.0
                        End With
                        BMStartRowIndex = -1
                        sNhomPrev = ""
                    End If
                    RowIndex += 1
                Next
                ' After the loop, the last open work item is bordered down to the last written
                ' row.
                If BMStartRowIndex > 0 Then
                    SetBorders(.Range(BMStartRowIndex, 0, RowIndex - 1, 9), BorderWeight.Hairline, LineStyle.Continuous)
                    .Range(BMStartRowIndex, 0, RowIndex - 1, 9).VerticalAlignment = VAlign.Top
                End If


                ' RowIndex is now one past the last index, which makes it that index's sheet row.
                ' So the formats cover sheet rows from five below the block's first row through
                ' the last written row.
                .Range("B" & RowIndexOff + 6 & ":B" & RowIndex).HorizontalAlignment = HAlign.Center
                .Range("E" & RowIndexOff + 6 & ":E" & RowIndex).WrapText = True
                .Range("F" & RowIndexOff + 6 & ":F" & RowIndex).HorizontalAlignment = HAlign.Center
                .Range("G" & RowIndexOff + 6 & ":G" & RowIndex).HorizontalAlignment = HAlign.Right
                .Range("G" & RowIndexOff + 6 & ":G" & RowIndex).NumberFormat = "###,###,##0.0000"
                .Range("I" & RowIndexOff + 6 & ":I" & RowIndex).NumberFormat = "###,###,##0.0000"
                .Range("H" & RowIndexOff + 6 & ":H" & RowIndex).NumberFormat = "###,###,###,###,##0"
                .Range("J" & RowIndexOff + 6 & ":J" & RowIndex).NumberFormat = "###,###,###,###,##0"
            End With
            ' One more row is skipped after the block.
            RowIndex += 1
        Catch ex As Exception
            ' Errors are reported and not rethrown, so the caller gets False with whatever rows
            ' were already written.
            BrameNix.mEEr.Report(ex, "mExport_ChietTinh.Write_ChietTinhDoc_Chuan_HM", "", Nothing)
        End Try
    End Function

End Module
End Namespace
