' Exports a labour summary sheet named "THNC" into a SpreadsheetGear workbook, writing one block
' per work item from its "GridTHNC" data table. Write_THNC prepares the shared header in rows 4–5
' and calls Write_THNC_HM once per item, passing RowIndex by reference so that each block starts
' where the previous one ended. It then hides columns to match the selected view, copies on-screen
' column widths and sets up printing. Each block's cells hold formulas that refer to the sheet
' named by WSName_KLQT and to the 'Giá NC' and PTVT sheets. THNC_Map collects row positions for
' callers to read after the export.
Imports MiraLio.WelroVan
Imports BrameNix
Imports BrameNix.ConstDefinition
Imports RenreDex.ExportExcel_QT.mExportExcFile
Imports RenreDex.SG.mSGFunctions
Imports SpreadsheetGear


Namespace ExportExcel_QT
Module mExport_THNC
    ''' <summary>
    ''' View name taken from the first ";"-separated field of the first item's "GridTHNC" info;
    ''' Write_THNC uses it to pick which columns to hide.
    ''' </summary>
    Private TenMnuBangDangXem As String = ""
    ''' <summary>
    ''' Decimal count for the quantity column J, read per item from the second info field; values
    ''' above 4 still cap the number format at 4 decimals.
    ''' </summary>
    Private Round_THNC_KLVT As Integer = 9
    ''' <summary>
    ''' Cleared at the start of each Write_THNC run, then filled with zero-based row indexes: "THNC"
    ''' plus the item index maps to that item's total row, and "NhomQ"/"NhomT" map to the first
    ''' matching group heading row; each key keeps only its first value.
    ''' </summary>
    Friend THNC_Map As New Hashtable
    ''' <summary>
    ''' Reset to False at the start of each item and set to True when a detail row reads "NCD" in
    ''' column A, so after an export it reflects only the last item written.
    ''' </summary>
    Friend HasNCD As Object = False
    ''' <summary>
    ''' Turns a stored cell string into what column ColIndex should hold on zero-based row RowIndex,
    ''' setting IsFormula so the caller knows whether to write a formula or a value; computed
    ''' columns are rebuilt for the target row, e.g. ColIndex 11 with RowIndex 9 gives "=J10*K10",
    ''' and ColIndex 20 gives "=SUM(M10:T10)".
    ''' </summary>
    Private Function GetValueOrFormula(ByVal str As String, ByVal RowIndex As Integer, ByVal ColIndex As Integer, ByRef IsFormula As Boolean)
        Dim mRange As New Range(-1, -1, 0, 0)

        ' Row references are re-anchored to the target row rather than kept from the source, so a
        ' copied row stays self-consistent wherever it lands.
        Select Case ColIndex
            Case 1 'Tl
                IsFormula = False
                Return Converts.ToInt(str, 0)
            Case 2, 3, 4, 5 'MSVT
                IsFormula = False
                Return str
            Case 11
                IsFormula = True
                Return "=J" & RowIndex + 1 & "*K" & RowIndex + 1
            Case 12, 13, 14, 15, 16, 17, 18, 19 'KLHH
                IsFormula = False
                If str = "" Then
                    Return 0
                Else
                    mRange = New Range(1, 1, str)
                    Return Converts.ToDbl(mRange.Value, 0)
                End If
            Case 20
                IsFormula = True
                Return "=SUM(M" & RowIndex + 1 & ":T" & RowIndex + 1 & ")"
            Case 21 'GiaHT
                IsFormula = False
                If str = "" Then
                    Return 0
                Else
                    mRange = New Range(1, 1, str)
                    Dim Formula As String = mRange.Formula
                    If Formula = "" Then
                        IsFormula = False
                        Return Converts.ToDbl(Formula, 0)
                    ElseIf Formula.StartsWith("=J") AndAlso MiraLio.Checks.IsInt(Formula.Substring(2)) Then
                        IsFormula = True
                        Return "=J" & RowIndex + 1
                    ElseIf Formula.StartsWith("=L") AndAlso MiraLio.Checks.IsInt(Formula.Substring(2)) Then
                        IsFormula = True
                        Return "=L" & RowIndex + 1
                    ElseIf Formula.StartsWith("=J") And Formula.Contains("+U") Then
                        IsFormula = True
                        Return "=J" & RowIndex + 1 & "+U" & RowIndex + 1
                    ElseIf Formula.StartsWith("=L") And Formula.Contains("+U") Then
                        IsFormula = True
                        Return "=L" & RowIndex + 1 & "+U" & RowIndex + 1
                    Else
                        Return Converts.ToDbl(mRange.Value, 0)
                    End If
                End If
            ' Remaining columns keep their stored formula verbatim and are not re-anchored;
            ' otherwise the value is converted to a number with 0 as default.
            Case Else
                mRange = New Range(1, 1, str)
                If mRange.Formula <> "" Then
                    IsFormula = True
                    Return mRange.Formula
                Else
                    IsFormula = False
                    Return Converts.ToDbl(mRange.Value, 0)
                End If
        End Select
    End Function

    ''' <summary>
    ''' Joins items 2 through 26 of the row, 25 fields in all, with the sp_iDataRow separator; on
    ''' any exception it reports the error and returns an empty string.
    ''' </summary>
    Private Function DataRow2Str(ByVal DR As DataRow) As String
        Try

            With DR
                Dim sP As String = ""
                sP = Converts.ToStr(.Item(2), "")
                Dim i As Integer
                For i = 3 To 26
                    sP = sP & sp_iDataRow & Converts.ToStr(.Item(i), "")
                Next
                Return sP
            End With
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "DataRow2VLStr", "", Nothing)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Writes one work item's block starting at zero-based RowIndex and leaves RowIndex on the
    ''' first row after it. Cells(row, col) takes zero-based indexes, while A1-style strings use
    ''' RowIndex + 1, so both forms here address the same row. Exceptions are reported and give
    ''' False, with RowIndex left wherever writing stopped.
    ''' </summary>
    Private Function Write_THNC_HM(ByVal HMData As cHMData, ByVal iHMIndex As Integer, ByVal WS As IWorksheet, ByRef RowIndex As Integer) As Boolean
        Try
            HasNCD = False
            With WS
                .WindowInfo.DisplayZeros = False
                ' For every item after the first, the one-based row RowIndex is the blank row
                ' closing the previous block; halving its height makes a narrower gap between
                ' blocks.
                If iHMIndex > 0 Then .Range("Az:Az".Replace("z", RowIndex)).EntireRow.RowHeight /= 2

                With .Range("A" & RowIndex + 1 & ":AA" & RowIndex + 1)
                    .Merge()
                    .HorizontalAlignment = HAlign.Center
                    With .Font
                        .Size = 14
                        .Bold = True
                    End With
                    .Value = "BẢNG TỔNG HỢP NHÂN CÔNG"
                End With
                ' Three merged title lines over A:AA are written in turn: sheet title, project
                ' name and item name.
                RowIndex += 1

                With .Range("A" & RowIndex + 1 & ":AA" & RowIndex + 1)
                    .Merge()
                    .HorizontalAlignment = HAlign.Center
                    With .Font
                        .Size = 11
                        .Bold = True
                    End With
                    .Value = "CÔNG TRÌNH: " & mExportExcFile.TenCT
                End With
                RowIndex += 1

                With .Range("A" & RowIndex + 1 & ":AA" & RowIndex + 1)
                    .Merge()
                    .HorizontalAlignment = HAlign.Center
                    With .Font
                        .Size = 11
                        .Bold = True
                    End With
                    .Value = "HẠNG MỤC: " & HMData.TenHM
                End With
                RowIndex += 1

                ' The first block begins at 0, so after its titles RowIndex is 3 and the two-row
                ' header already written by Write_THNC at rows 4–5 is used as is; later blocks
                ' copy that header below their titles and halve its second row, matching the first
                ' header.
                If RowIndex > 5 Then
                    .Range("A4:AA5").Copy(.Range("A" & RowIndex + 1 & ":AA" & RowIndex + 1))
                    .Range("Az:Az".Replace("z", RowIndex + 2)).EntireRow.RowHeight /= 2
                End If

                RowIndex += 2

                ' Info format is "view;decimals"; e.g. "mnu_BangKLVT;2" gives 2 decimals and J
                ' formatted as "###,###0.00", a missing field keeps 9, and a negative value
                ' becomes 4.
                Dim ColHeaderInfo As String() = Split(HMData.DatasInfos("GridTHNC"), ";")
                Round_THNC_KLVT = 9
                If ColHeaderInfo.Length >= 2 Then
                    Round_THNC_KLVT = CInt(Converts.ToDbl(ColHeaderInfo(1), 9))
                End If
                If Round_THNC_KLVT < 0 Then Round_THNC_KLVT = 4
                ' hMap stores "summaryRow\PTVTRow" keys so that detail rows under one summary row
                ' are steered away from reusing a PTVT row already taken; VatTuRows collects group
                ' heading rows for the QuanDoiMode subtotals.
                Dim hMap As New Hashtable()
                Dim VatTuRows As New List(Of Integer)

                '========================
                Dim DBData As Data.DataTable = HMData.Datas("GridTHNC")
                ' A missing table, or one with a single row, writes no body and only advances one
                ' row; no total row or THNC_Map entry is made for that item.
                If DBData Is Nothing Then
                    RowIndex += 1
                ElseIf DBData.Rows.Count = 1 Then
                    RowIndex += 1
                Else
                    Dim mRange As New Range(-1, -1, 0, 0)
                    Dim tlRowIndex As Integer
                    Dim MSVTTH As String = ""
                    Dim MSVT As String = ""
                    Dim TenVT As String = ""
                    Dim DVTinh As String = ""

                    Dim KLDM As Double
                    Dim p As String
                    Dim KLTC As Double

                    ' DauTuRowIndex is the zero-based first body row; every total formula below
                    ' sums from it down to the row above the total.
                    Dim DauTuRowIndex As Integer = RowIndex
                    ' Rows are written in the order of their RowIndex column, not the table's
                    ' storage order.
                    Dim arrDataRows() As Data.DataRow = DBData.Select("", "RowIndex")
                    Dim TongHopVT_RowIndex As Integer = -1 'Lưu lại rowindex của vật liệu tổng hợp
                    Dim LayGiaVL_TH As Boolean = False

                    For i As Integer = 0 To arrDataRows.Length - 1
                        Dim DR As Data.DataRow = arrDataRows(i)

                        ' A negative TLRowIndex marks a summary row; its code, name and unit are
                        ' kept in MSVTTH, TenVT and DVTinh for the detail rows that follow, which
                        ' read only MSVT, KLTC and KLDM.
                        tlRowIndex = Converts.ToInt(DR.Item("TLRowIndex"), 0)
                        If tlRowIndex < 0 Then 'Vật liệu tổng hợp
                            mRange = New Range(1, 1, Converts.ToStr(DR.Item("MSVT"), ""))
                            MSVTTH = mRange.Value
                            mRange = New Range(1, 1, Converts.ToStr(DR.Item("TenVT"), ""))
                            TenVT = mRange.Value
                            mRange = New Range(1, 1, Converts.ToStr(DR.Item("DVTinh"), ""))
                            DVTinh = mRange.Value

                            mRange = New Range(1, 1, Converts.ToStr(DR.Item("KLDM"), ""))
                            KLDM = Converts.ToDbl(mRange.Value, 0)

                            ' A summary or detail row coded "SUMVT" with a non-zero KLVT turns on
                            ' the J total on the item's total row; a later "SUMVT" row overrides
                            ' an earlier one.
                            If MSVTTH = "SUMVT" Then
                                LayGiaVL_TH = (MiraLio.Checks.GetCellDouble(Converts.ToStr(DR.Item("KLVT"), ""), 0) <> 0)
                            End If
                        Else
                            mRange = New Range(1, 1, Converts.ToStr(DR.Item("MSVT"), ""))
                            MSVT = mRange.Value

                            mRange = New Range(1, 1, Converts.ToStr(DR.Item("KLTC"), ""))
                            KLTC = Converts.ToDbl(mRange.Value, 0)

                            mRange = New Range(1, 1, Converts.ToStr(DR.Item("KLDM"), ""))
                            KLDM = Converts.ToDbl(mRange.Value, 0)

                            If MSVT = "SUMVT" Then
                                LayGiaVL_TH = (MiraLio.Checks.GetCellDouble(Converts.ToStr(DR.Item("KLVT"), ""), 0) <> 0)
                            End If
                        End If

                        If tlRowIndex < 0 Then 'copy header 
                            For j As Integer = 1 To 5
                                p = Converts.ToStr(DR.Item(j), "")
                                mRange = New Range(1, 1, p)
                                p = mRange.Value
                                If j = 1 AndAlso tlRowIndex >= 0 Then p = ""
                                WS.Cells(RowIndex, j).Value = p
                            Next

                            ' A summary row without a code becomes a group heading; one with a
                            ' code is tagged "VT", the tag every "VT" SUMIF total below matches
                            ' on.
                            If MSVTTH = "" Then
                                VatTuRows.Add(RowIndex)
                            Else
                                WS.Cells(RowIndex, 0).Value = "VT"
                                ' Closes the previous summary row's quantity over its detail rows;
                                ' e.g. a previous summary at zero-based 20 and this one at 27
                                ' gives "=SUM(J22:J27)" in J21, covering one-based rows 22–27.
                                If TongHopVT_RowIndex > 0 Then
                                    '=SUM(L21:L36)
                                    WS.Cells(TongHopVT_RowIndex, 9).Formula = "=SUM(J" & TongHopVT_RowIndex + 2 & ":J" & RowIndex & ")"
                                End If

                                ' Columns K through Y first receive plain numbers from the data,
                                ' and the price and formula steps below then overwrite some of
                                ' them.
                                For col As Integer = 10 To 24
                                    p = Converts.ToStr(DR.Item(col), "")
                                    mRange = New Range(1, 1, p)
                                    WS.Cells(RowIndex, col).Value = Converts.ToDbl(mRange.Value, 0)
                                Next

                                Dim LayGiaVatTuTamTinh As Boolean = False
                                ' The tentative-price check needs the next row, so the last row of
                                ' the table always uses the 'Giá NC' lookup; a tentative price
                                ' also falls back to it when no row is found in the WSName_KLQT
                                ' sheet.
                                If i < arrDataRows.Length - 1 Then LayGiaVatTuTamTinh = IsVTTamTinh(arrDataRows(i), arrDataRows(i + 1)) 'Kiem tra VT tam tinh
                                Dim KQRowVLTT As Integer
                                If LayGiaVatTuTamTinh Then
                                    KQRowVLTT = THVT_FindTLRow(arrDataRows(i + 1), iHMIndex, 1) 'Kiem tra VT tam tinh
                                    If KQRowVLTT <= 0 Then LayGiaVatTuTamTinh = False
                                End If
                                If LayGiaVatTuTamTinh Then 'copy gia tri
                                    ' K, M and X all take column P of the matched WSName_KLQT row,
                                    ' so the three price columns start equal.
                                    If KQRowVLTT > 0 Then WS.Cells(RowIndex, 10).Formula = "='" & WSName_KLQT & "'!P" & KQRowVLTT + 1
                                    If KQRowVLTT > 0 Then WS.Cells(RowIndex, 12).Formula = "='" & WSName_KLQT & "'!P" & KQRowVLTT + 1
                                    If KQRowVLTT > 0 Then WS.Cells(RowIndex, 23).Formula = "='" & WSName_KLQT & "'!P" & KQRowVLTT + 1
                                Else
                                    ' When a 'Giá NC' row is found, D and E and the prices K, M
                                    ' and X refer to its D, E, G, H and K columns; with no row
                                    ' found, the numbers written above stay in place.
                                    Dim iRow As Integer = GiaNC_Map_Find(iHMIndex, MSVTTH, Converts.ToStr(DR.Item("TenVT"), ""), Converts.ToStr(DR.Item("DVTinh"), ""), Converts.ToDbl(DR.Item("GiaGoc"), 0), Converts.ToDbl(DR.Item("GiaTB"), 0), Converts.ToDbl(DR.Item("HSGiaTB"), 0), Converts.ToDbl(DR.Item("GiaHT"), 0))
                                    If iRow > 0 Then
                                        WS.Cells(RowIndex, 3).Formula = "='Giá NC'!D" & iRow + 1
                                        WS.Cells(RowIndex, 4).Formula = "='Giá NC'!E" & iRow + 1

                                        WS.Cells(RowIndex, 10).Formula = "='Giá NC'!G" & iRow + 1
                                        WS.Cells(RowIndex, 12).Formula = "='Giá NC'!H" & iRow + 1
                                        WS.Cells(RowIndex, 23).Formula = "='Giá NC'!K" & iRow + 1
                                    End If
                                End If

                                '=J27*K27
                                WS.Cells(RowIndex, 11).Formula = "=J" & RowIndex + 1 & "*K" & RowIndex + 1
                                '=J27*M27
                                WS.Cells(RowIndex, 13).Formula = "=J" & RowIndex + 1 & "*M" & RowIndex + 1
                                WS.Cells(RowIndex, 14).Formula = "=Round(M" & RowIndex + 1 & "-K" & RowIndex + 1 & ";0)"

                                '=J27*O27
                                WS.Cells(RowIndex, 15).Formula = "=J" & RowIndex + 1 & "*O" & RowIndex + 1
                                '=M27*Q27
                                WS.Cells(RowIndex, 17).Formula = "=M" & RowIndex + 1 & "*Q" & RowIndex + 1
                                '=J27*R27
                                WS.Cells(RowIndex, 18).Formula = "=J" & RowIndex + 1 & "*R" & RowIndex + 1

                                '=J27*X27
                                WS.Cells(RowIndex, 24).Formula = "=J" & RowIndex + 1 & "*X" & RowIndex + 1
                                WS.Cells(RowIndex, 25).Formula = "=Round(X" & RowIndex + 1 & "-K" & RowIndex + 1 & ";0)"
                                '=J27*Z27
                                WS.Cells(RowIndex, 26).Formula = "=J" & RowIndex + 1 & "*Z" & RowIndex + 1

                                ' Detail rows written next use this row for their PTVT key and for
                                ' their AA formula.
                                TongHopVT_RowIndex = RowIndex
                            End If
                        Else 'copy value from Tl
                            ' Detail rows are greyed, italic and hidden; the "mnu_BangKLVTChiTiet"
                            ' view in Write_THNC unhides them.
                            With WS.Cells(RowIndex, 0).EntireRow
                                .Font.Color = System.Drawing.Color.Gray
                                .Font.Italic = True
                                .Hidden = True
                            End With

                            For j As Integer = 2 To 9
                                mRange = New Range(1, 1, Converts.ToStr(DR.Item(j), ""))
                                p = mRange.Value
                                If j = 1 AndAlso tlRowIndex >= 0 Then p = ""
                                WS.Cells(RowIndex, j).Value = p
                            Next

                            ' KLCV keeps its starting value unless CVTongHopParentRowIndex holds
                            ' "parentRow;quantity" for key "itemIndex_TLRowIndex" with a parent
                            ' row above zero; the two tests below treat the starting value or zero
                            ' as no parent quantity.
                            Dim KLCV As Double = -713812
                            Dim VTParentRowIndex As Integer = -1
                            If CVTongHopParentRowIndex.ContainsKey(iHMIndex & "_" & tlRowIndex) Then
                                Dim s() As String = Split(CVTongHopParentRowIndex(iHMIndex & "_" & tlRowIndex), ";")
                                If s.Length >= 2 Then
                                    VTParentRowIndex = Converts.ToInt(s(0), -1)
                                    If VTParentRowIndex > 0 Then KLCV = Converts.ToDbl(s(1), 0)
                                End If
                            End If
                            If KLCV <> -713812 And KLCV <> 0 Then
                                ' tlRowIndex is reused from here on as the matching zero-based row
                                ' in the WSName_KLQT sheet, so from this point on its meaning
                                ' changes.
                                tlRowIndex = THVT_FindTLRow(arrDataRows(i), iHMIndex, KLCV)
                            Else
                                tlRowIndex = THVT_FindTLRow(arrDataRows(i), iHMIndex, 1)
                            End If
                            If tlRowIndex > 0 Then
                                ' Column A is pointed at column A of the matched row, then read
                                ' back: "VT" is blanked so the "VT" totals skip detail rows, and
                                ' "NCD" in any case turns on the extra labour split rows.
                                WS.Cells(RowIndex, 0).Value = "='" & WSName_KLQT & "'!A" & tlRowIndex + 1
                                p = Converts.ToStr(WS.Cells(RowIndex, 0).Value, "")
                                If p = "VT" Then WS.Cells(RowIndex, 0).Value = ""
                                If p.ToUpper = "NCD" Then HasNCD = True

                                WS.Cells(RowIndex, 2).Value = "='" & WSName_KLQT & "'!C" & tlRowIndex + 1
                                WS.Cells(RowIndex, 4).Formula = "='" & WSName_KLQT & "'!D" & tlRowIndex + 1
                                WS.Cells(RowIndex, 5).Formula = "='" & WSName_KLQT & "'!E" & tlRowIndex + 1
                                WS.Cells(RowIndex, 6).Formula = "='" & WSName_KLQT & "'!M" & tlRowIndex + 1

                                ' With a parent, G multiplies the parent's M by this row's M; e.g.
                                ' parent 11 and row 40 give "='…'!M12*'…'!M41".
                                If VTParentRowIndex > 0 Then
                                    p = "='" & WSName_KLQT & "'![col]" & VTParentRowIndex + 1 & "*'" & WSName_KLQT & "'![col]" & tlRowIndex + 1
                                    p = p.Replace("[col]", "M")
                                    WS.Cells(RowIndex, 6).Formula = p
                                End If

                                WS.Cells(RowIndex, 8).Formula = "='" & WSName_KLQT & "'!W" & tlRowIndex + 1
                            End If

                            WS.Cells(RowIndex, 9).Formula = "=PRODUCT(G" & RowIndex + 1 & ";H" & RowIndex + 1 & ";I" & RowIndex + 1 & ")"

                            Dim iPTRow As Integer
                            If KLCV <> -713812 And KLCV <> 0 Then
                                iPTRow = PTVT_Map_Find("VT", iHMIndex, tlRowIndex, MSVTTH, TenVT, DVTinh, KLTC / KLCV, KLDM, -1, "", 0, "")
                            Else
                                iPTRow = PTVT_Map_Find("VT", iHMIndex, tlRowIndex, MSVTTH, TenVT, DVTinh, KLTC, KLDM, -1, "", 0, "")
                            End If

                            ' If the summary-row/PTVT-row pair is already in hMap, PTVT_Map_Find
                            ' is called again with k from 1 to 3; the loop keeps calling with
                            ' higher k even after a free row is found, but re-tests the key before
                            ' each call.
                            If iPTRow >= 0 Then
                                For k As Integer = 1 To 3
                                    If hMap.ContainsKey(TongHopVT_RowIndex & "\" & iPTRow) Then
                                        If KLCV <> -713812 And KLCV <> 0 Then
                                            iPTRow = PTVT_Map_Find("VT", iHMIndex, tlRowIndex, MSVTTH, TenVT, DVTinh, KLTC / KLCV, KLDM, -1, "", k, "")
                                        Else
                                            iPTRow = PTVT_Map_Find("VT", iHMIndex, tlRowIndex, MSVTTH, TenVT, DVTinh, KLTC, KLDM, -1, "", k, "")
                                        End If
                                    End If
                                Next
                            End If

                            ' The chosen pair is recorded even when no PTVT row was found, so
                            ' later rows with the same result also take the retry path.
                            If Not hMap.ContainsKey(TongHopVT_RowIndex & "\" & iPTRow) Then hMap.Add(TongHopVT_RowIndex & "\" & iPTRow, "")
                            If iPTRow > 0 Then
                                WS.Cells(RowIndex, 7).Formula = "=PTVT!G" & iPTRow + 1
                            End If
                            ' A detail row whose code equals its summary's code gets a factor of 1
                            ' in H instead of the PTVT reference.
                            If MSVTTH = MSVT Then WS.Cells(RowIndex, 7).Formula = "=1"
                            ''=J27*Z27
                            WS.Cells(RowIndex, 26).Formula = "=J" & RowIndex + 1 & "*Z" & TongHopVT_RowIndex + 1

                        End If
                        DR = Nothing
                        RowIndex += 1
                    Next

                    ' After the loop RowIndex is one past the last row written, so the one-based
                    ' row RowIndex is that last row; it is cleared and reused as the item's total
                    ' line.
                    Dim _Range As IRange = .Range("A" & RowIndex & ":AA" & RowIndex)
                    _Range.ClearContents()
                    With _Range.Font
                        .Color = System.Drawing.Color.Blue
                        .Bold = True
                        .Size = 10
                    End With
                    RowIndex -= 1

                    ' Only the first total row recorded under an item's key is kept in THNC_Map.
                    If Not THNC_Map.ContainsKey("THNC" & iHMIndex) Then
                        THNC_Map.Add("THNC" & iHMIndex, RowIndex)
                    End If
                    .Cells(RowIndex, 1).Value = ""
                    .Cells(RowIndex, 4).Value = "CỘNG HẠNG MỤC"
                    ' Totals count only "VT" rows between the block start and the row above; e.g.
                    ' start 5 and total at zero-based 30 give "=SUMIF(A6:A30;"VT";L6:L30)" in L31.
                    .Cells(RowIndex, 11).Formula = "=SUMIF(A" & DauTuRowIndex + 1 & ":A" & RowIndex & ";""VT"";L" & DauTuRowIndex + 1 & ":L" & RowIndex & ")"
                    .Cells(RowIndex, 13).Formula = "=SUMIF(A" & DauTuRowIndex + 1 & ":A" & RowIndex & ";""VT"";N" & DauTuRowIndex + 1 & ":N" & RowIndex & ")"
                    .Cells(RowIndex, 15).Formula = "=SUMIF(A" & DauTuRowIndex + 1 & ":A" & RowIndex & ";""VT"";P" & DauTuRowIndex + 1 & ":P" & RowIndex & ")"

                    .Cells(RowIndex, 18).Formula = "=SUMIF(A" & DauTuRowIndex + 1 & ":A" & RowIndex & ";""VT"";S" & DauTuRowIndex + 1 & ":S" & RowIndex & ")"

                    .Cells(RowIndex, 20).Formula = "=SUMIF(A" & DauTuRowIndex + 1 & ":A" & RowIndex & ";""VT"";U" & DauTuRowIndex + 1 & ":U" & RowIndex & ")"
                    .Cells(RowIndex, 22).Formula = "=SUMIF(A" & DauTuRowIndex + 1 & ":A" & RowIndex & ";""VT"";W" & DauTuRowIndex + 1 & ":W" & RowIndex & ")"
                    .Cells(RowIndex, 24).Formula = "=SUMIF(A" & DauTuRowIndex + 1 & ":A" & RowIndex & ";""VT"";Y" & DauTuRowIndex + 1 & ":Y" & RowIndex & ")"
                    .Cells(RowIndex, 26).Formula = "=SUMIF(A" & DauTuRowIndex + 1 & ":A" & RowIndex & ";""VT"";AA" & DauTuRowIndex + 1 & ":AA" & RowIndex & ")"

                    ' With "NCD" rows, two lines follow the total: the second sums the "NCD" rows
                    ' and the first is the total minus that sum, e.g. "=L31-L33" when the total is
                    ' on one-based row 31.
                    If HasNCD Then
                        .Cells(RowIndex + 2, 0).Value = "SUM_NCD"
                        .Cells(RowIndex + 2, 4).Value = "Nhân công đất:"
                        .Cells(RowIndex + 2, 11).Formula = "=SUMIF(A" & DauTuRowIndex + 1 & ":A" & RowIndex & ";""NCD"";L" & DauTuRowIndex + 1 & ":L" & RowIndex & ")"
                        .Cells(RowIndex + 2, 13).Formula = "=SUMIF(A" & DauTuRowIndex + 1 & ":A" & RowIndex & ";""NCD"";N" & DauTuRowIndex + 1 & ":N" & RowIndex & ")"
                        .Cells(RowIndex + 2, 15).Formula = "=SUMIF(A" & DauTuRowIndex + 1 & ":A" & RowIndex & ";""NCD"";P" & DauTuRowIndex + 1 & ":P" & RowIndex & ")"

                        .Cells(RowIndex + 2, 18).Formula = "=SUMIF(A" & DauTuRowIndex + 1 & ":A" & RowIndex & ";""NCD"";S" & DauTuRowIndex + 1 & ":S" & RowIndex & ")"

                        .Cells(RowIndex + 2, 20).Formula = "=SUMIF(A" & DauTuRowIndex + 1 & ":A" & RowIndex & ";""NCD"";U" & DauTuRowIndex + 1 & ":U" & RowIndex & ")"
                        .Cells(RowIndex + 2, 22).Formula = "=SUMIF(A" & DauTuRowIndex + 1 & ":A" & RowIndex & ";""NCD"";W" & DauTuRowIndex + 1 & ":W" & RowIndex & ")"
                        .Cells(RowIndex + 2, 24).Formula = "=SUMIF(A" & DauTuRowIndex + 1 & ":A" & RowIndex & ";""NCD"";Y" & DauTuRowIndex + 1 & ":Y" & RowIndex & ")"
                        .Cells(RowIndex + 2, 26).Formula = "=SUMIF(A" & DauTuRowIndex + 1 & ":A" & RowIndex & ";""NCD"";AA" & DauTuRowIndex + 1 & ":AA" & RowIndex & ")"

                        .Cells(RowIndex + 1, 0).Value = "SUM_NCXL"
                        .Cells(RowIndex + 1, 4).Value = "Nhân công xây lắp:"
                        .Cells(RowIndex + 1, 11).Formula = "=L" & RowIndex + 1 & "-L" & RowIndex + 3
                        .Cells(RowIndex + 1, 13).Formula = "=N" & RowIndex + 1 & "-N" & RowIndex + 3
                        .Cells(RowIndex + 1, 15).Formula = "=P" & RowIndex + 1 & "-P" & RowIndex + 3

                        .Cells(RowIndex + 1, 18).Formula = "=S" & RowIndex + 1 & "-S" & RowIndex + 3

                        .Cells(RowIndex + 1, 20).Formula = "=U" & RowIndex + 1 & "-U" & RowIndex + 3
                        .Cells(RowIndex + 1, 22).Formula = "=W" & RowIndex + 1 & "-W" & RowIndex + 3
                        .Cells(RowIndex + 1, 24).Formula = "=Y" & RowIndex + 1 & "-Y" & RowIndex + 3
                        .Cells(RowIndex + 1, 26).Formula = "=AA" & RowIndex + 1 & "-AA" & RowIndex + 3

                        ' K:AA on both extra rows get the same whole-number format as the block
                        ' body.
                        With .Range("K" & RowIndex + 2 & ":AA" & RowIndex + 3)
                            .NumberFormat = "###,####,###,###,##0"
                            .VerticalAlignment = VAlign.Top
                            .HorizontalAlignment = HAlign.Right
                        End With
                    End If

                    ' When enabled by a "SUMVT" row, the total's J sums the J of "VT" rows,
                    ' including the SUM formulas set on summary rows.
                    If LayGiaVL_TH Then
                        .Cells(RowIndex, 9).Formula = "=SUMIF(A" & DauTuRowIndex + 1 & ":A" & RowIndex & ";""VT"";J" & DauTuRowIndex + 1 & ":J" & RowIndex & ")"
                    End If

                    ' RowIndex now points one past the total row, so the ranges below run from the
                    ' first body row through the total row.
                    RowIndex += 1
                    _Range = .Range("A" & DauTuRowIndex + 1 & ":AA" & RowIndex)
                    SetBorders(_Range, 0, 6)

                    _Range = .Range("A" & RowIndex & ":AA" & RowIndex)
                    SetBorders(_Range, 1, 6)

                    .Range("E" & DauTuRowIndex + 1 & ":E" & RowIndex).WrapText = True
                    .Range("B" & DauTuRowIndex + 1 & ":B" & RowIndex).HorizontalAlignment = HAlign.Center
                    .Range("F" & DauTuRowIndex + 1 & ":F" & RowIndex).HorizontalAlignment = HAlign.Center
                    .Range("G" & DauTuRowIndex + 1 & ":I" & RowIndex).NumberFormat = "####,###,##0.0000"
                    ' IIf caps the displayed decimals at 4 even though Round_THNC_KLVT may be up
                    ' to 9.
                    .Range("J" & DauTuRowIndex + 1 & ":J" & RowIndex).NumberFormat = "###,###0." & New String("0"c, IIf(Round_THNC_KLVT > 4, 4, Round_THNC_KLVT))
                    .Range("K" & DauTuRowIndex + 1 & ":AA" & RowIndex).NumberFormat = "###,####,###,###,##0"
                    .Range("A" & DauTuRowIndex + 1 & ":AA" & RowIndex + 1).VerticalAlignment = VAlign.Top

                    ' In QuanDoiMode each group heading gets subtotals of the "VT" rows from the
                    ' row after it up to the row before the next heading, or up to the row above
                    ' the total for the last one.
                    If AppMain.QuanDoiMode AndAlso VatTuRows.Count > 0 Then
                        VatTuRows.Sort()
                        Dim nhomQ As Boolean
                        For i As Integer = 0 To VatTuRows.Count - 1
                            Dim irow As Integer = VatTuRows(i)
                            ' The group kind is chosen from the lowercase text in column E of the
                            ' heading row.
                            Dim sTemp As String = Converts.ToStr(.Cells("E" & irow + 1).Value, "").ToLower
                            nhomQ = sTemp.Contains("quân") Or sTemp.Contains("bộ đội") Or sTemp.Contains("đơn vị")

                            With .Range("A" & irow + 1 & ":AA" & irow + 1)
                                .Font.Bold = True
                                .Font.Color = System.Drawing.Color.Blue
                            End With
                            Dim iEndRow As Integer
                            If i < VatTuRows.Count - 1 Then
                                iEndRow = VatTuRows(i + 1)
                            Else
                                iEndRow = RowIndex - 1
                            End If

                            ' Single quotes become double quotes and z1/z2 become one-based
                            ' bounds; e.g. a heading at zero-based 10 and the next at 15 give
                            ' "=SUMIF(A12:A15;"VT";L12:L15)".
                            Dim Formula As String = "=SUMIF(Az1:Az2;'VT';[col]z1:[col]z2)".Replace("'", """")
                            Formula = Formula.Replace("z1", irow + 2)
                            Formula = Formula.Replace("z2", iEndRow)

                            .Cells("L" & irow + 1).Formula = Formula.Replace("[col]", "L")
                            .Cells("N" & irow + 1).Formula = Formula.Replace("[col]", "N")
                            .Cells("P" & irow + 1).Formula = Formula.Replace("[col]", "P")

                            .Cells("S" & irow + 1).Formula = Formula.Replace("[col]", "S")

                            .Cells("U" & irow + 1).Formula = Formula.Replace("[col]", "U")
                            .Cells("W" & irow + 1).Formula = Formula.Replace("[col]", "W")
                            .Cells("Y" & irow + 1).Formula = Formula.Replace("[col]", "Y")
                            .Cells("AA" & irow + 1).Formula = Formula.Replace("[col]", "AA")
                            If nhomQ Then
                                If Not THNC_Map.ContainsKey("NhomQ") Then THNC_Map.Add("NhomQ", irow)
                            Else
                                If Not THNC_Map.ContainsKey("NhomT") Then THNC_Map.Add("NhomT", irow)
                            End If
                        Next
                    End If
                End If
            End With

            ' Moves past the two NCD rows, then one more row leaves a blank line before the next
            ' block.
            If HasNCD Then RowIndex += 2
            RowIndex += 1
            Return True
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "Write_THNC_HM", "", Nothing)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Runs the whole export: resets THNC_Map, writes the header once, writes every item in array
    ''' order and then fits the sheet to the chosen view. An empty HMDatas fails at HMDatas(0), and
    ''' the catch returns False. Items that fail are reported inside Write_THNC_HM, and their
    ''' Boolean result is not checked here.
    ''' </summary>
    Friend Function Write_THNC(ByVal HMDatas() As cHMData, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        Try
            THNC_Map.Clear()
            Dim sp As IWorksheet = WBV.ActiveWorkbook.Worksheets("THNC")
            If sp Is Nothing Then
                Return False
            End If

            Dim RowIndex As Integer = 0
            ' The first item's info alone selects the view for the whole sheet; an empty first
            ' field falls back to "mnu_BangCLGiaHT".
            TenMnuBangDangXem = Split(HMDatas(0).DatasInfos("GridTHNC"), ";")(0)
            If TenMnuBangDangXem = "" Then TenMnuBangDangXem = "mnu_BangCLGiaHT"

            With sp
                ' Columns G through AA of rows 4–5 are merged vertically, each into one two-row
                ' cell; the first four get fixed labels, and K through AA keep their existing
                ' text.
                Dim _Range As IRange = .Range("G4:AA4")
                _Range.UnMerge()
                _Range.Value = ""
                _Range = .Range("G4:G5")
                _Range.Merge()
                _Range.Value = "KL thi công"
                _Range = .Range("H4:H5")
                _Range.Merge()
                _Range.Value = "Định mức"
                _Range = .Range("I4:I5")
                _Range.Merge()
                _Range.Value = "Hệ số"
                _Range = .Range("J4:J5")
                _Range.Merge()
                _Range.Value = "Hao phí"
                For i As Integer = mMath.ABCHexU("K") To mMath.ABCHexU("AA")
                    .Range("z4:z5".Replace("z", mMath.ABCHex(i))).Merge()
                Next
                .Range("A5:A5").EntireRow.RowHeight /= 2
                _Range = .Range("A4:AA5")
                SetBorders_All(_Range)
            End With

            ' RowIndex is passed by reference, so each block starts where the previous one ended.
            For i As Integer = 0 To HMDatas.Length - 1
                Write_THNC_HM(HMDatas(i), i, sp, RowIndex)
            Next

            With sp
                ' Each view hides a different set of whole columns, with the row 6 range only used
                ' to select them; "mnu_BangKLVTChiTiet" also unhides every row from 6 to the end,
                ' showing the hidden detail rows.
                Select Case TenMnuBangDangXem
                    Case "mnu_BangKLVTChiTiet"
                        .Range("K6:AA6").EntireColumn.Hidden = True
                        .Range("B6:B" & RowIndex + 1).EntireRow.Hidden = False
                    Case "mnu_BangKLVT"
                        .Range("G6:I6").EntireColumn.Hidden = True
                        .Range("K6:AA6").EntireColumn.Hidden = True
                    Case "mnu_BangGiaGoc"
                        .Range("G6:I6").EntireColumn.Hidden = True
                        .Range("M6:AA6").EntireColumn.Hidden = True
                    Case "mnu_BangGiaHT"
                        .Range("G6:I6").EntireColumn.Hidden = True
                        .Range("K6:W6").EntireColumn.Hidden = True
                        .Range("Z6:AA6").EntireColumn.Hidden = True
                    Case "mnu_BangCLGiaHT"
                        .Range("G6:I6").EntireColumn.Hidden = True
                        .Range("L6:W6").EntireColumn.Hidden = True
                        .Range("Y6:Y6").EntireColumn.Hidden = True
                End Select
                Dim Area As GridTHNC = AppMain.MyHMEditor.UNhanCong1.GridTHNC1
                If Not Area.ColWidths Is Nothing Then
                    ' Column widths are copied from the on-screen grid, each divided by 7.06.
                    For i As Integer = 0 To Area.ColWidths.Length - 1
                        sp.Range(6, i).EntireColumn.ColumnWidth = Area.ColWidths(i) / 7.06
                    Next
                End If
                Area = Nothing
                .UsedRange.Font.Name = AppMain.DefaultFontName
            End With

            ' The loop bound is fixed when the loop starts, so reassigning iEnd does not shorten
            ' it; iEnd ends as the last column up to AA whose width reads above zero.
            Dim iEnd As Integer = mMath.ABCHexU("AA")
            For i As Integer = 0 To iEnd
                If sp.Range("c6:c6".Replace("c", mMath.ABCHex(i))).EntireColumn.ColumnWidth > 0 Then iEnd = i
            Next
            ' The print setup gets True as its third argument only when that last column lies
            ' beyond J, index 9.
            If iEnd > 9 Then
                PageSetup(sp, mMath.ABCHex(iEnd), True, 100, "Dự toán Eta 2012", "Trang &P", "", "4:5", "", 1, 4, 54, 54)
            Else
                PageSetup(sp, mMath.ABCHex(iEnd), False, 100, "Dự toán Eta 2012", "Trang &P", "", "4:5", "", 1, 4, 54, 54)
            End If
            Return True
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "mExport_GiaVL.Write_THNC", "", Nothing)
            Return False
        End Try
    End Function

End Module
End Namespace
