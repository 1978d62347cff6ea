' Writes one item's chiet tinh rows from its "GridChietTinh" DataTable into a worksheet, one sheet
' row per grid row starting at the zero-based RowIndex, and rebuilds column J formulas so their
' row references match the new sheet rows. Each row's "Nhom" value picks extra work: header
' merges, coefficient cells found by FindHeSoAddress, price links to the KLQT, PTVT, 'Giá Máy',
' 'Giá NC' and 'Giá VL' sheets, and bù giá totals. State carried across the loop (current CV row,
' group row indexes, accumulated formula text) is handed to EndCV_Of_ChietTinhNgang_HSDCDoc when
' the next CV row starts and once more after the last row. RowIndex is ByRef, so the caller gets
' back the next free row. Each CV's S-column address is also recorded in ChietTinh_CVMap.
Option Strict Off
Option Explicit On


Imports BrameNix

Imports MiraLio
Imports DalleRa.ExcelIO
Imports RenreDex.SG.mSGFunctions
Imports SpreadsheetGear

Namespace ExportExcel_QT
    Partial Module mExport_ChietTinh


#Region "Giao Thong"

        ''' <summary>
        ''' RowIndex is a zero-based sheet row, which is why every A1-style reference below adds 1.
        ''' On a normal finish it ends one past the last written row plus one blank row. A missing
        ''' or empty grid only advances it by one.
        ''' </summary>
        Private Function Write_ChietTinh_HM_ChietTinhNgang_HSDCDoc(ByVal HMData As cHMData, ByVal iHMIndex As Integer, ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal WS As IWorksheet, ByRef RowIndex As Integer) As Boolean
            ' Set by every CH row after the first, so it holds the last such row; EndCV receives
            ' it for each work item.
            Dim HSCPRow As Integer
            ' Per-CV key part for THM_CVMap, read by the BuGia and NhomBuGia1 rows of that work
            ' item; -1 when the quantity row has no conversion entry.
            Dim cvtlkeyindex As Integer
            Try
                With WS

                    Dim GridChietTinh As DataTable = HMData.Datas("GridChietTinh")
                    ' Both the missing and the empty grid advance RowIndex by one before leaving.
                    If GridChietTinh Is Nothing Then
                        RowIndex += 1
                        Return False
                    End If
                    If GridChietTinh.Rows.Count = 0 Then
                        RowIndex += 1
                        Return False
                    End If

                    ' Columns C and D get the General number format before any values are written
                    ' into them.
                    .Range("C8:D8").EntireColumn.NumberFormat = "General"

                    ' r is reused as a one-cell parser: each stored grid string is loaded into it
                    ' and its Value or Formula is read back.
                    Dim r As MiraLio.WelroVan.Range = New MiraLio.WelroVan.Range(-1, -1, 0, 0)
                    Dim s As String
                    ' PR_Nhom holds the previous row's Nhom, so coefficient rows can tell whether
                    ' the row above was also a HSCP row.
                    Dim PR_Nhom As String = ""
                    Dim CR_Nhom As String = ""
                    Dim AS_START As String()

                    ' Rows are ordered by the RowIndex column, which is the same numbering
                    ' GridRowIndex uses for rebasing.
                    Dim SortedRows As DataRow() = GridChietTinh.Select("", "RowIndex")
                    ' A TH row written on this first row gets a 14-point font; other TH rows get
                    ' 11.
                    Dim iHMStartRowIndex As Integer = RowIndex
                    Dim CVRow As Integer = -1
                    Dim GridRowIndex As Integer = -1
                    ' Counts CH rows: the first becomes a two-row header, every later one carries
                    ' the coefficient links.
                    Dim bcvend As Integer = 0
                    Dim rCV As DataRow = Nothing

                    Dim MSCV_CV As String = ""
                    Dim ThanhPhanHP_CV As String = ""
                    Dim MSVT_Row As String
                    Dim DVTinh_CV As String = ""
                    Dim DGTongHop_CV As Double

                    ' Sheet row after the last non-first CH row; the column formatting at the end
                    ' starts from here.
                    Dim HSKH_rowindex As Integer = -1
                    Dim TLRows As String = ""
                    Dim PriceRow As Integer = -1
                    Dim PTVTRowIndex As Integer = -1
                    Dim TLRowIndex As Integer = -1
                    ' Accumulates "+Gz*Hz" terms of the non-Z items since the last CV or group
                    ' row, consumed by a Z...999 row.
                    Dim CongThucPhanTramCP As String = ""
                    ' Row of the latest Z...999 item in the current group; needed for the THM
                    ' difference term in bù giá rows.
                    Dim RowIndex_Z999 As Integer = -1
                    Dim NhomM As String = ""
                    Dim RowIndex_Nhom As Integer = -1
                    ' The three ChiTiet strings collect PRODUCT terms of machine items in the
                    ' current NhomM group, each with a leading "+", and are consumed by BuGia and
                    ' NhomBuGia1 rows.
                    Dim ChiTietNguyenGia As String = ""
                    Dim ChiTietGiaNC As String = ""
                    Dim ChiTietNhienLieu As String = ""
                    ' Group header rows of the current work item, passed to EndCV and reset at
                    ' each CV row.
                    Dim nhomvl_rowindex As Integer = -1
                    Dim nhomvlp_rowindex As Integer = -1
                    Dim nhomnc_rowindex As Integer = -1
                    Dim nhomm_rowindex As Integer = -1

                    For i As Integer = 0 To SortedRows.Length - 1 Step 1
                        PR_Nhom = CR_Nhom
                        ' Nhom, RowIndex and MSVT are read as strings or numbers through Option
                        ' Strict Off conversions; a DBNull in them would raise and end the export
                        ' through the Catch.
                        CR_Nhom = SortedRows(i)("Nhom")

                        GridRowIndex = SortedRows(i)("RowIndex")

                        MSVT_Row = SortedRows(i)("MSVT")

                        ' Copies grid columns 0 to 18 into sheet columns A to S, writing only
                        ' parsed values; column J formulas are rebuilt right after. Column D gets
                        ' a leading apostrophe so it stays text.
                        For j As Integer = 0 To 18 Step 1
                            r = New MiraLio.WelroVan.Range(1, 1, ToStr(SortedRows(i)(j), ""))
                            s = r.Value
                            If j = 3 Then s = "'" & s
                            .Cells(RowIndex, j).Value = s
                        Next

                        ' CV rows show the column C value in D, and column C is hidden at the end.
                        If CR_Nhom = "CV" Then
                            ' Overwrites what the loop wrote into D with the parsed column C
                            ' value, without the apostrophe.
                            s = SortedRows(i)(2)
                            r.FromStr(1, 1, s)
                            .Cells(RowIndex, 3).Value = r.Value
                        End If

                        ' Column J (index 9) is the only column whose stored formula is rewritten;
                        ' the branches below are tried in order and the first match wins.
                        s = SortedRows(i)(9)
                        r.FromStr(1, 1, s)
                        s = r.Formula
                        If s = "" Then
                            .Cells(RowIndex, 9).Value = r.Value
                        ElseIf s.ToUpper.StartsWith("=PRODUCT(G") Then
                            ' PRODUCT formulas that mention 'Giá ca máy' are written as r.Value;
                            ' any other =PRODUCT(G... is rebuilt on this row, so RowIndex 40 gives
                            ' =PRODUCT(G41;H41;I41).
                            If s.Contains("'Giá ca máy'") Then
                                .Cells(RowIndex, 9).Value = r.Value
                            Else
                                .Cells(RowIndex, 9).Formula = "=PRODUCT(G" & RowIndex + 1 & ";H" & RowIndex + 1 & ";I" & RowIndex + 1 & ")"
                            End If
                        ElseIf s.ToUpper.StartsWith("=G") And s.ToUpper.Contains("*H") Then
                            ' Any =G...*H... formula is rebuilt to point at this row: RowIndex 40
                            ' gives =G41*H41.
                            .Cells(RowIndex, 9).Formula = "=G" & RowIndex + 1 & "*H" & RowIndex + 1
                        ElseIf s.ToUpper.StartsWith("=J") And s.ToUpper.Contains("*G") Then
                            ' Takes the text between "=J" and the first "*", so "=J5*G21" yields
                            ' "5".
                            s = s.Substring(2, s.IndexOf("*") - 2)
                            ' A "=J5*G21" pattern keeps the referenced J row at the same distance
                            ' from this row as in the grid. With GridRowIndex 20 the distance is 15,
                            ' so at RowIndex 50 the formula becomes =J35*G51.
                            s = GridRowIndex - ToInt(s, 0)

                            .Cells(RowIndex, 9).Formula = "=J" & RowIndex - s & "*G" & RowIndex + 1
                        ElseIf s.ToUpper.StartsWith("=J") And IsInt(s.Substring(2)) Then
                            ' A bare J reference is shifted by RowIndex - GridRowIndex. With =J12,
                            ' GridRowIndex 15 and RowIndex 40, the result is =J37.
                            s = ToInt(s.Substring(2), 0) - GridRowIndex
                            s = "=J" & RowIndex + s
                            .Cells(RowIndex, 9).Formula = s
                        ElseIf s.ToUpper.StartsWith("=SUM(J") Then
                            ' Removing "=SUM(J", the ")" and the "J" turns "=SUM(J3:J7)" into
                            ' "3:7", which Split breaks into the two row numbers.
                            s = s.Substring(6)
                            s = s.Replace(")", "")
                            s = s.Replace("J", "")
                            AS_START = Split(s, ":")
                            ' Both ends of the SUM shift by the same amount. =SUM(J3:J7) with
                            ' GridRowIndex 10 at RowIndex 30 becomes =SUM(J23:J27).
                            s = "=SUM(J" & RowIndex + ToInt(AS_START(0), 0) - GridRowIndex & ":J" & RowIndex + ToInt(AS_START(1), 0) - GridRowIndex & ")"

                            .Cells(RowIndex, 9).Formula = s
                        Else
                            ' Any other formula is written from r.Value as stored, so its row
                            ' references are not shifted.
                            .Cells(RowIndex, 9).Formula = r.Value
                        End If

                        Select Case CR_Nhom
                            Case "TH"
                                Dim rMerge As IRange

                                ' TH rows merge A:S of the row into one bold, centred title.
                                rMerge = .Range(RowIndex, 0, RowIndex, 18)
                                rMerge.Merge()
                                rMerge.HorizontalAlignment = HAlign.Center
                                With rMerge.Font
                                    .Bold = True
                                    .Size = IIf(RowIndex = iHMStartRowIndex, 14, 11)
                                End With
                            Case "CH"

                                bcvend += 1


                                If bcvend = 1 Then
                                    Dim rMerge As IRange

                                    rMerge = .Range(RowIndex, 0, RowIndex, 18)
                                    rMerge.HorizontalAlignment = HAlign.Center
                                    rMerge.WrapText = True
                                    rMerge.VerticalAlignment = VAlign.Center

                                    rMerge.Font.Bold = True

                                    rMerge = .Range(RowIndex, 0, RowIndex, 18)
                                    SetBorders(rMerge)

                                    ' Columns K, M, N, P and R (10, 12, 13, 15, 17) stay unmerged,
                                    ' and their cells on the next row are coloured for input;
                                    ' every other column is cleared on the next row and merged
                                    ' down, so this CH row and the one below form a two-row
                                    ' header.
                                    For c As Integer = 0 To 18 Step 1
                                        If ",10,12,13,15,17,".Contains("," & c & ",") = False Then
                                            .Range(RowIndex + 1, c).ClearContents()
                                            .Range(RowIndex, c, RowIndex + 1, c).Merge()
                                        Else
                                            .Range(RowIndex + 1, c).Interior.Color = EnableCellColor
                                        End If
                                    Next
                                Else
                                    Dim rMerge As IRange

                                    HSCPRow = RowIndex
                                    rMerge = .Range(RowIndex, 0, RowIndex, 18)
                                    rMerge.HorizontalAlignment = HAlign.Center
                                    rMerge.WrapText = True
                                    rMerge.Font.Bold = True

                                    rMerge.VerticalAlignment = VAlign.Center


                                    ' These five formulas fill the same K, M, N, P and R columns
                                    ' left open in the first header, each pointing at the hệ số
                                    ' cell FindHeSoAddress finds for this iHMIndex.
                                    .Cells(RowIndex, 10).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsTTPK", iHMIndex)
                                    AutoPercentageCellFormat(.Cells(RowIndex, 10), EnableCellColor)

                                    .Cells(RowIndex, 12).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsCPC", iHMIndex)
                                    AutoPercentageCellFormat(.Cells(RowIndex, 12), EnableCellColor)

                                    .Cells(RowIndex, 13).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsTLTTT", iHMIndex)
                                    AutoPercentageCellFormat(.Cells(RowIndex, 13), EnableCellColor)

                                    .Cells(RowIndex, 15).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsVAT", iHMIndex)
                                    AutoPercentageCellFormat(.Cells(RowIndex, 15), EnableCellColor)

                                    .Cells(RowIndex, 17).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsLTNT", iHMIndex)
                                    AutoPercentageCellFormat(.Cells(RowIndex, 17), EnableCellColor)

                                    rMerge = .Range(RowIndex, 0, RowIndex, 18)
                                    SetBorders(rMerge)

                                    ' Column formatting at the end starts from the row after this
                                    ' CH row.
                                    HSKH_rowindex = RowIndex + 1
                                End If


                            Case "CV"
                                ' This closes the previous work item. Its rows get hairline
                                ' borders, and EndCV runs while rCV, CVRow and the group row
                                ' indexes still hold that item's values, which are overwritten below.
                                If CVRow > 0 Then
                                    'Them duong ke ke cho cac dong tren - du chua gap Het CV
                                    Dim rMerge As IRange
                                    rMerge = .Range(CVRow, 0, RowIndex - 1, 18)
                                    SetBorders(rMerge, BorderWeight.Hairline)
                                End If

                                ' Called on every CV row, including the first, when rCV is still
                                ' Nothing and CVRow is -1.
                                Call EndCV_Of_ChietTinhNgang_HSDCDoc(WS, rCV,
                                                                    CVRow, HSCPRow,
                                                                    nhomvl_rowindex,
                                                                    nhomvlp_rowindex,
                                                                    nhomnc_rowindex,
                                                                    nhomm_rowindex)

                                CVRow = RowIndex
                                rCV = SortedRows(i)

                                TLRows = SortedRows(i)("TLRows")
                                ' FindTLRow also receives the previous TLRowIndex and the row's
                                ' TLRows text.
                                TLRowIndex = FindTLRow(SortedRows(i), iHMIndex, TLRows, TLRowIndex, False)

                                If TLRowIndex > 0 Then
                                    ' D, E and F are linked to columns C, D and E of the matching
                                    ' row on the KLQT sheet; TLRowIndex 9 gives row 10.
                                    .Cells("D" & RowIndex + 1).Formula = "='" & WSName_KLQT & "'!C" & TLRowIndex + 1
                                    .Cells("E" & RowIndex + 1).Formula = "='" & WSName_KLQT & "'!D" & TLRowIndex + 1
                                    .Cells("F" & RowIndex + 1).Formula = "='" & WSName_KLQT & "'!E" & TLRowIndex + 1

                                End If

                                ' The part after ">" in the conversion entry is the key index used
                                ' with THM_CVMap. It stays -1 when the quantity row has no
                                ' entry.
                                cvtlkeyindex = -1
                                If mExport_TienLuong.TienLuong_RowIndexConversionInv.ContainsKey(TLRowIndex) Then
                                    s = mExport_TienLuong.TienLuong_RowIndexConversionInv(TLRowIndex)
                                    AS_START = Split(s, ">")
                                    ' Only the second part of the entry is used; ToInt turns a
                                    ' non-numeric part into 0.
                                    cvtlkeyindex = ToInt(AS_START(1), 0)
                                End If

                                ' The map key is built from parsed display values of the CV row,
                                ' not from the raw stored strings.
                                r = New MiraLio.WelroVan.Range(1, 1, ToStr(SortedRows(i)("MSCV"), ""))
                                MSCV_CV = r.Value
                                r = New MiraLio.WelroVan.Range(1, 1, ToStr(SortedRows(i)("ThanhPhanHP"), ""))
                                ThanhPhanHP_CV = r.Value
                                r = New MiraLio.WelroVan.Range(1, 1, ToStr(SortedRows(i)("DVTinh"), ""))
                                DVTinh_CV = r.Value
                                r = New MiraLio.WelroVan.Range(1, 1, ToStr(SortedRows(i)("DGTongHop"), ""))
                                DGTongHop_CV = ToDbl(r.Value, 0)

                                s = ChietTinh_CVMap_GetKey(iHMIndex, "", MSCV_CV, ThanhPhanHP_CV, DVTinh_CV, DGTongHop_CV, -1)

                                ' The first CV row producing a given key keeps its address; a CV
                                ' at RowIndex 30 stores "S31", and later duplicates are ignored.
                                If ChietTinh_CVMap.ContainsKey(s) = False Then
                                    ChietTinh_CVMap.Add(s, "S" & RowIndex + 1)
                                End If

                                ' Group rows and the percentage formula start empty for every work
                                ' item.
                                nhomvl_rowindex = -1
                                nhomvlp_rowindex = -1
                                nhomnc_rowindex = -1
                                nhomm_rowindex = -1
                                CongThucPhanTramCP = ""
                            Case "NhomVL", "NhomVLC", "NhomVLP", "NhomNC", "NhomM"
                                ' Columns A to J of every group header row get a blue font.
                                .Range(RowIndex, 0, RowIndex, 9).Font.Color = System.Drawing.Color.Blue

                                RowIndex_Nhom = RowIndex
                                .Range(RowIndex, 0, RowIndex, 9).Font.Color = System.Drawing.Color.Blue

                                Select Case CR_Nhom
                                    Case "NhomVL"
                                        nhomvl_rowindex = RowIndex
                                        NhomM = "NhomVL"
                                    Case "NhomVLC"
                                        ' NhomVLC shares nhomvl_rowindex with NhomVL; only NhomM
                                        ' clears the bù giá marker and the three ChiTiet
                                        ' accumulators.
                                        nhomvl_rowindex = RowIndex
                                        NhomM = "NhomVLC"
                                    Case "NhomVLP"
                                        nhomvlp_rowindex = RowIndex
                                        NhomM = "NhomVLP"
                                    Case "NhomNC"
                                        nhomnc_rowindex = RowIndex
                                        NhomM = "NhomNC"
                                    Case "NhomM"
                                        nhomm_rowindex = RowIndex
                                        NhomM = "NhomM"
                                        RowIndex_NhomBuGia = -1
                                        ChiTietNguyenGia = ""
                                        ChiTietGiaNC = ""
                                        ChiTietNhienLieu = ""

                                End Select
                                ' Both reset at every group header, so a Z...999 row only covers
                                ' items of its own group.
                                CongThucPhanTramCP = ""

                                RowIndex_Z999 = -1
                            Case "HSCP:hsRVL", "HSCP:hsRNC", "HSCP:hsKVNC", "HSCP:hsBGNC", "HSCP:hsRM", "HSCP:hsKVM", "HSCP:hsBGM",
                                 "TichCacHeSo:VL", "TichCacHeSo:VLC", "TichCacHeSo:VLp", "TichCacHeSo:VLP", "TichCacHeSo:NC", "TichCacHeSo:M"

                                ' When the row above is also a HSCP row, H takes its J: at
                                ' RowIndex 25 the formula =J25 reads RowIndex 24. Otherwise H sums
                                ' J from the row after the group header down to the row above, so
                                ' a header at 20 and this row at 27 give =SUM(J22:J27).
                                If PR_Nhom.StartsWith("HSCP:") Then
                                    .Cells(RowIndex, 7).Formula = "=J" & RowIndex
                                Else
                                    ' With a NhomBuGia header at RowIndex 25, the sum stops at
                                    ' that header, =SUM(J22:J26), taking its J total and leaving
                                    ' out the bù giá rows below it.
                                    If (RowIndex_NhomBuGia > 0) Then
                                        .Cells(RowIndex, 7).Formula = "=SUM(J" & RowIndex_Nhom + 2 & ":J" & RowIndex_NhomBuGia + 1 & ")"
                                    Else
                                        .Cells(RowIndex, 7).Formula = "=SUM(J" & RowIndex_Nhom + 2 & ":J" & RowIndex & ")"
                                    End If
                                End If

                                ' TichCacHeSo rows get their coefficient in G. VLC and VLP (either
                                ' case) collapse to VL and use hsRVL alone; NC and M multiply
                                ' hsBG, hsR and hsKV, e.g. hsBGNC*hsRNC*hsKVNC.
                                If CR_Nhom.StartsWith("TichCacHeSo:") Then
                                    s = CR_Nhom.Replace("TichCacHeSo:", "")
                                    If s.ToUpper = "VLC" Or s.ToUpper = "VLP" Then s = "VL"
                                    If s = "VL" Then
                                        .Cells(RowIndex, 6).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsR" & s, iHMIndex)
                                    Else
                                        .Cells(RowIndex, 6).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsBG" & s, iHMIndex) & "*" & FindHeSoAddress(WBV.ActiveWorkbook, "hsR" & s, iHMIndex) & "*" & FindHeSoAddress(WBV.ActiveWorkbook, "hsKV" & s, iHMIndex)
                                    End If
                                Else
                                    ' HSCP rows keep the copied text in G, but a percentage with a
                                    ' comma such as "5,5%" is rewritten as "5.5%".
                                    s = .Cells(RowIndex, 6).Value
                                    If s IsNot Nothing Then
                                        If s.Contains("%") Then .Cells(RowIndex, 6).Value = s.Replace(",", ".")
                                    End If

                                End If
                                .Cells(RowIndex, 6).Interior.Color = EnableCellColor

                                ' J becomes G*H on this row: RowIndex 27 gives =G28*H28.
                                .Cells(RowIndex, 9).Formula = "=Gz*Hz".Replace("z", RowIndex + 1)
                            Case "VT"
                                ' Cleared per item so the machine PRODUCT terms below use only a
                                ' price row found for this item.
                                PriceRow = -1

                                PTVTRowIndex = FindPTVTRow(SortedRows(i), iHMIndex, TLRowIndex)
                                If PTVTRowIndex > 0 Then
                                    ' G links to column G of the PTVT row FindPTVTRow returns,
                                    ' when one is found.
                                    .Cells(RowIndex, 6).Formula = "=PTVT!G" & PTVTRowIndex + 1
                                End If
                                .Cells(RowIndex, 6).NumberFormat = "###,##0.0000"
                                ' A material code that starts with Z and ends in 999 is priced as
                                ' a percentage of the G*H amounts of the items above it in the
                                ' same group, as gathered in CongThucPhanTramCP. Two items on sheet rows 21
                                ' and 22 give =(G21*H21+G22*H22)/100. With no item before it the
                                ' price is =(0)/100. The Z row itself adds nothing to CongThucPhanTramCP.
                                If MSVT_Row.StartsWith("Z") And MSVT_Row.EndsWith("999") Then
                                    .Cells(RowIndex, 7).Formula = "=(0)/100"

                                    If CongThucPhanTramCP.Length >= 2 Then
                                        .Cells(RowIndex, 7).Formula = "=(" & CongThucPhanTramCP.Substring(1) & ")/100"
                                    End If

                                    RowIndex_Z999 = RowIndex
                                    .Cells(RowIndex, 8).Formula = "='" & WSName_KLQT & "'!" & IIf(NhomM = "NhomM", "X", IIf(NhomM = "NhomNC", "W", "V")) & TLRowIndex + 1
                                Else
                                    ' Each ordinary item adds its own term: RowIndex 20 appends
                                    ' "+G21*H21".
                                    CongThucPhanTramCP &= "+Gz*Hz".Replace("z", RowIndex + 1)
                                    s = SortedRows(i)("ThanhPhanHP")
                                    r.FromStr(1, 1, s)
                                    ' Items whose ThanhPhanHP contains "theo đơn giá" take H from
                                    ' the KLQT row: Q for NhomM, P for NhomNC, O for NhomVLP, N
                                    ' for NhomVL and NhomVLC. Nothing is linked when TLRowIndex is
                                    ' not positive.
                                    If ToStr(r.Value, "").ToLower.Contains("theo đơn giá") Then

                                        If TLRowIndex > 0 Then
                                            If NhomM = "NhomM" Then
                                                .Cells(RowIndex, 7).Formula = "='" & WSName_KLQT & "'!Q" & TLRowIndex + 1
                                            ElseIf NhomM = "NhomNC" Then
                                                .Cells(RowIndex, 7).Formula = "='" & WSName_KLQT & "'!P" & TLRowIndex + 1
                                            ElseIf NhomM = "NhomVLP" Then
                                                .Cells(RowIndex, 7).Formula = "='" & WSName_KLQT & "'!O" & TLRowIndex + 1
                                            ElseIf NhomM = "NhomVL" Or NhomM = "NhomVLC" Then
                                                .Cells(RowIndex, 7).Formula = "='" & WSName_KLQT & "'!N" & TLRowIndex + 1
                                            End If

                                        End If
                                    Else
                                        ' Other items look up their price row per group. E gets "
                                        ' - " joined to the name from column E of that row, F the
                                        ' unit, and H the price: 'Giá Máy' column J when CoBuGiaCM
                                        ' is set and O otherwise, 'Giá NC' column K and 'Giá VL'
                                        ' column V.
                                        If NhomM = "NhomM" Then
                                            PriceRow = FindMRow(SortedRows(i), iHMIndex)
                                            If PriceRow > 0 Then
                                                .Cells(RowIndex, 4).Formula = "="" - "" & 'Giá Máy'!E" & PriceRow + 1
                                                .Cells(RowIndex, 5).Formula = "='Giá Máy'!F" & PriceRow + 1
                                                .Cells(RowIndex, 7).Formula = "='Giá Máy'!" & IIf(CoBuGiaCM, "J", "O") & PriceRow + 1
                                            End If
                                        ElseIf NhomM = "NhomNC" Then

                                            PriceRow = FindNCRow(SortedRows(i), iHMIndex)
                                            If PriceRow > 0 Then
                                                .Cells(RowIndex, 4).Formula = "="" - "" & 'Giá NC'!E" & PriceRow + 1
                                                .Cells(RowIndex, 5).Formula = "='Giá NC'!F" & PriceRow + 1
                                                .Cells(RowIndex, 7).Formula = "='Giá NC'!K" & PriceRow + 1
                                            End If
                                        ElseIf NhomM.StartsWith("NhomVL") Then

                                            PriceRow = FindVLRow(SortedRows(i), iHMIndex)
                                            If PriceRow > 0 Then
                                                .Cells(RowIndex, 4).Formula = "="" - "" & 'Giá VL'!E" & PriceRow + 1
                                                .Cells(RowIndex, 5).Formula = "='Giá VL'!F" & PriceRow + 1
                                                .Cells(RowIndex, 7).Formula = "='Giá VL'!V" & PriceRow + 1
                                            End If
                                        End If
                                        .Cells(RowIndex, 8).Formula = "='" & WSName_KLQT & "'!" & IIf(NhomM = "NhomM", "X", IIf(NhomM = "NhomNC", "W", "V")) & TLRowIndex + 1
                                    End If


                                End If

                                If NhomM = "NhomM" AndAlso PriceRow > 0 Then
                                    ' For RowIndex 30 and PriceRow 4 the first term is
                                    ' "+PRODUCT(G31;I31;'Giá Máy'!K5)"; the three strings differ
                                    ' only in the 'Giá Máy' column K, L or M.
                                    ChiTietNguyenGia &= ("+PRODUCT(Gz;Iz;'Giá Máy'!K" & PriceRow + 1 & ")").Replace("z", RowIndex + 1)
                                    ChiTietGiaNC &= ("+PRODUCT(Gz;Iz;'Giá Máy'!L" & PriceRow + 1 & ")").Replace("z", RowIndex + 1)
                                    ChiTietNhienLieu &= ("+PRODUCT(Gz;Iz;'Giá Máy'!M" & PriceRow + 1 & ")").Replace("z", RowIndex + 1)
                                End If
                                ' RowIndex_NhomBuGia is cleared after every VT row, so it stays set only when
                                ' bù giá rows follow the group's last item.
                                RowIndex_NhomBuGia = -1
                            Case "BuGia"
                                ' The label in E picks the accumulator, checked in order "nguyên
                                ' giá", "lái", "nhiên liệu"; Substring(1) drops the leading "+".
                                ' An empty accumulator leaves J as copied.
                                s = ToStr(.Cells(RowIndex, 4).Value, "")
                                If s <> "" Then
                                    s = s.ToLower
                                    If s.Contains("nguyên giá") Then
                                        If ChiTietNguyenGia <> "" Then
                                            .Cells(RowIndex, 9).Formula = "=" & ChiTietNguyenGia.Substring(1)
                                        End If
                                    ElseIf s.Contains("lái") Then
                                        If ChiTietGiaNC <> "" Then
                                            .Cells(RowIndex, 9).Formula = "=" & ChiTietGiaNC.Substring(1)
                                        End If
                                    ElseIf (s.Contains("nhiên liệu")) Then
                                        If ChiTietNhienLieu <> "" Then
                                            .Cells(RowIndex, 9).Formula = "=" & ChiTietNhienLieu.Substring(1)
                                        End If
                                    End If

                                End If

                                ' Each BuGia row under a NhomBuGia header rewrites the header's J
                                ' to total every row from just below it through this row: header
                                ' at 40 and this row at 43 give =SUM(J42:J44). Later rows widen
                                ' the range.
                                If RowIndex_NhomBuGia > 0 Then
                                    Dim ChenhLechTHMFormula As String = ""
                                    ' The THM term is added only after a Z...999 item and when the
                                    ' key exists; iHMIndex 2, MSCV_CV "AB.1" and cvtlkeyindex 3
                                    ' give the key "2>AB.1>3".
                                    If RowIndex_Z999 > 0 AndAlso THM_CVMap.ContainsKey(iHMIndex & ">" & MSCV_CV & ">" & cvtlkeyindex) Then
                                        Dim THMRowIndex As Integer = THM_CVMap(iHMIndex & ">" & MSCV_CV & ">" & cvtlkeyindex)

                                        If THMRowIndex > 0 Then ChenhLechTHMFormula = "+PRODUCT(G" & RowIndex_Z999 + 1 & ";I" & RowIndex_Z999 + 1 & ";THM!Xz-THM!Rz".Replace("z", THMRowIndex + 1) & ")"
                                    End If

                                    .Cells(RowIndex_NhomBuGia, 9).Formula = "=SUM(J" & RowIndex_NhomBuGia + 2 & ":J" & RowIndex + 1 & ")" & ChenhLechTHMFormula
                                End If
                            Case "NhomBuGia1"
                                ' RowIndex_NhomBuGia is set before the empty-label exit so that later BuGia
                                ' rows still total into this header.
                                RowIndex_NhomBuGia = RowIndex
                                s = ToStr(.Cells(RowIndex, 4).Value, "")
                                If s = "" Then Exit Select

                                Dim ChenhLechTHMFormula As String = ""
                                If RowIndex_Z999 > 0 AndAlso THM_CVMap.ContainsKey(iHMIndex & ">" & MSCV_CV & ">" & cvtlkeyindex) Then
                                    Dim THMRowIndex As Integer = THM_CVMap(iHMIndex & ">" & MSCV_CV & ">" & cvtlkeyindex)

                                    ' Same THM difference term as in BuGia rows, but here it is
                                    ' appended to this header's own ChiTiet formula.
                                    If THMRowIndex > 0 Then ChenhLechTHMFormula = "+PRODUCT(G" & RowIndex_Z999 + 1 & ";I" & RowIndex_Z999 + 1 & ";THM!Xz-THM!Rz".Replace("z", THMRowIndex + 1) & ")"
                                End If

                                s = s.ToLower
                                ' Same label order as BuGia rows; an empty accumulator leaves J as
                                ' copied and skips the THM term.
                                If s.Contains("nguyên giá") Then
                                    If ChiTietNguyenGia = "" Then Exit Select
                                    .Cells(RowIndex, 9).Formula = "=" & ChiTietNguyenGia.Substring(1) & ChenhLechTHMFormula
                                ElseIf s.Contains("lái") Then
                                    If ChiTietGiaNC = "" Then Exit Select
                                    .Cells(RowIndex, 9).Formula = "=" & ChiTietGiaNC.Substring(1) & ChenhLechTHMFormula
                                ElseIf (s.Contains("nhiên liệu")) Then
                                    If ChiTietNhienLieu = "" Then Exit Select
                                    .Cells(RowIndex, 9).Formula = "=" & ChiTietNhienLieu.Substring(1) & ChenhLechTHMFormula
                                End If

                            Case "NhomBuGia"
                                ' NhomBuGia only records its row; later BuGia rows give it its J
                                ' total.
                                RowIndex_NhomBuGia = RowIndex
                        End Select

                        ' Every grid row takes exactly one sheet row, whatever its Nhom.
                        RowIndex += 1

                    Next

                    'Kẻ viền khung cho hạng mục tiếp theo - mà chưa gặp hạng mục tiếp
                    If CVRow > 0 Then
                        Dim rMerge As IRange
                        ' The last work item gets its hairline borders and its EndCV call here,
                        ' since no further CV row follows to trigger them.
                        rMerge = .Range(CVRow, 0, RowIndex - 1, 18)
                        SetBorders(rMerge, BorderWeight.Hairline)
                    End If

                    Call EndCV_Of_ChietTinhNgang_HSDCDoc(WS, rCV,
                                                                    CVRow, HSCPRow,
                                                                    nhomvl_rowindex,
                                                                    nhomvlp_rowindex,
                                                                    nhomnc_rowindex,
                                                                    nhomm_rowindex)

                    ' Column C was copied for every row but stays hidden; CV rows show its value
                    ' in D.
                    .Range("C5").EntireColumn.Hidden = True

                    'Format cho các cột
                    .Range("A" & HSKH_rowindex + 1 & ":S" & RowIndex + 1).VerticalAlignment = VAlign.Top
                    .Range("S" & HSKH_rowindex + 1 & ":S" & RowIndex + 1).Font.Bold = True
                    .Range("B" & HSKH_rowindex + 1 & ":B" & RowIndex + 1).HorizontalAlignment = HAlign.Center
                    .Range("E" & HSKH_rowindex + 1 & ":E" & RowIndex + 1).WrapText = True
                    .Range("F" & HSKH_rowindex + 1 & ":F" & RowIndex + 1).HorizontalAlignment = HAlign.Center
                    .Range("G" & HSKH_rowindex + 1 & ":G" & RowIndex + 1).HorizontalAlignment = HAlign.Right
                    .Range("G" & HSKH_rowindex + 1 & ":G" & RowIndex + 1).NumberFormat = "###,###,##0.0000"
                    .Range("I" & HSKH_rowindex + 1 & ":I" & RowIndex + 1).NumberFormat = "###,###,##0.0000"
                    .Range("H" & HSKH_rowindex + 1 & ":H" & RowIndex + 1).NumberFormat = "###,###,###,###,##0"
                    .Range("J" & HSKH_rowindex + 1 & ":S" & RowIndex + 1).NumberFormat = "###,###,###,###,##0"

                End With

                ' Leaves one blank row before whatever the caller writes next.
                RowIndex += 1
            Catch ex As Exception
                ' The exception is passed to mEEr.Report; RowIndex stays wherever writing stopped.
                mEEr.Report(ex, "mExport_ChietTinh.Write_ChietTinhNganh_HSDCDoc_HM", "", Nothing)
            End Try
            Return False
        End Function

#End Region

    End Module
End Namespace
