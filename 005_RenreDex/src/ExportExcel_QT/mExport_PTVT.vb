' Builds the "PTVT" sheet of the active workbook, one block per work section. Each block gets
' title rows, a copied column header and its grid rows, with formulas linking to the KLQT sheet,
' the price sheets and, optionally, back into "Tiên lượng". Write_PTVT runs the export and resets
' the shared lookup state. It then calls Write_PTVT_HM for each section, passing one zero-based
' RowIndex by reference so the blocks stack down the sheet. Each written row is registered in
' PTVT_Map under a composite key. PTVT_Map_Find answers later lookups against that map, memoizing
' results until the next Write_PTVT call.
Imports BrameNix.VBAVietNamFunctions
Imports BrameNix
Imports MiraLio.EtaMath.mMath
Imports RenreDex.LinkToIndexs
Imports BrameNix.ConstDefinition
Imports RenreDex.SG.mSGFunctions
Imports SpreadsheetGear

Namespace ExportExcel_QT
Module mExport_PTVT
    ''' <summary>
    ''' Maps each composite key string to the zero-based PTVT sheet row it was written on. When two
    ''' rows produce the same key, the first one written keeps it.
    ''' </summary>
    Friend PTVT_Map As New Hashtable
    ''' <summary>
    ''' Snapshot of PTVT_Map keys, copied on the first find after Write_PTVT sets it to Nothing.
    ''' Later finds reuse it instead of re-enumerating the Hashtable.
    ''' </summary>
    Private PTVTKeys() As String
    ''' <summary>
    ''' Caches key lists already narrowed by code, keyed by section index and code. Write_PTVT
    ''' creates it, so PTVT_Map_Find depends on Write_PTVT having run first.
    ''' </summary>
    Private PTVTKeysByNhom As Hashtable
    ''' <summary>
    ''' Comma-prefixed list of zero-based rows that precede each section's header. Reset at the
    ''' start of every export; for example, the first section appends ",3".
    ''' </summary>
    Private ColTitleRows As String = ""
    ''' <summary>
    ''' Visibility of material, labour and machine rows. Write_PTVT overwrites these only when the
    ''' GridPTVT info has at least four parts; otherwise values from the previous export remain.
    ''' </summary>
    Friend PTVT_HienVL As Boolean = True
    Friend PTVT_HienNC As Boolean = True
    Friend PTVT_HienM As Boolean = True

    ''' <summary>
    ''' Memo of every PTVT_Map_Find call, keyed by all of its arguments joined. Results of -1 are
    ''' stored too. Write_PTVT clears it after rebuilding the map.
    ''' </summary>
    Private PTVT_Map_FindLogs As New Hashtable
    ''' <summary>
    ''' Finds the PTVT sheet row for a material or work item. Keys are built in Write_PTVT_HM from
    ''' these parts joined by sp_iDataRow: type, item index, code, name, unit, KLTC rounded to 6,
    ''' KLDM rounded to 6, letter, TL row, sheet row, work item code, GiaGoc rounded to 2. The Split part numbers used
    ''' below (1, 6, 8, 10) depend on that order. Returns -1 when a filter leaves no key.
    ''' </summary>
    Friend Function PTVT_Map_Find(ByVal Nhom As String, ByVal iHMIndex As Integer, ByVal iExcelTLRowIndex As Integer, ByVal MSVT As String, ByVal TenVT As String, ByVal DVTinh As String, ByVal KLTC As Double, Optional ByVal KLDM As Double = -1, _
                                  Optional ByVal GiaGoc As Double = -1, Optional ByVal LVL As String = "", Optional ByVal DefaultIndex As Integer = 0, Optional ByVal MSCV As String = "") As Integer
        Dim iIndex As Integer = -1
        ' Includes every argument, so two calls share a cached result only when all their inputs
        ' print identically.
        Dim LogsKey As String = Nhom & sp_iDataRow & iHMIndex & sp_iDataRow & iExcelTLRowIndex & sp_iDataRow & MSVT & sp_iDataRow & TenVT & sp_iDataRow & DVTinh & sp_iDataRow & KLTC & sp_iDataRow & KLDM & sp_iDataRow & GiaGoc & sp_iDataRow & LVL & sp_iDataRow & DefaultIndex & sp_iDataRow & MSCV
        Try
            ' A repeated call returns here. The Finally block then sees the key already present
            ' and adds nothing.
            If PTVT_Map_FindLogs.ContainsKey(LogsKey) Then
                Return PTVT_Map_FindLogs(LogsKey)
            End If
            If PTVT_Map Is Nothing Then Return -1
            If PTVT_Map.Count = 0 Then Return -1
            ' The key array is copied once per export. Later narrowing produces new arrays from
            ' Filter, so this snapshot stays intact.
            If PTVTKeys Is Nothing Then
                ReDim PTVTKeys(PTVT_Map.Count - 1)
                PTVT_Map.Keys.CopyTo(PTVTKeys, 0)
            End If
            Dim Keys() As String = PTVTKeys
            ' Filter keeps every key containing the text anywhere, case-insensitively. Wrapping
            ' the value in separators stops, for example, code "AB1" from matching "AB12", but the
            ' value can still match in any field.
            If MSVT <> "" Then
                If PTVTKeysByNhom.ContainsKey(iHMIndex & sp_iDataRow & MSVT) Then
                    Keys = PTVTKeysByNhom.Item(iHMIndex & sp_iDataRow & MSVT)
                Else
                    ' The first narrowing for a section and code pair is stored, so later calls
                    ' with the same pair skip scanning all keys.
                    Keys = Filter(Keys, sp_iDataRow & MSVT & sp_iDataRow, True, CompareMethod.Text)
                    PTVTKeysByNhom.Add(iHMIndex & sp_iDataRow & MSVT, Keys)
                End If
            End If
            ' For codes ZV999 and ZM999, name and unit are not used to narrow. Write_PTVT_HM gives
            ' those rows percentage formulas built from the rows above them.
            If MSVT <> "ZV999" And MSVT <> "ZM999" Then
                If TenVT <> "" Then
                    Keys = Filter(Keys, sp_iDataRow & TenVT & sp_iDataRow, True, CompareMethod.Text)
                End If
                If DVTinh <> "" Then
                    Keys = Filter(Keys, sp_iDataRow & DVTinh & sp_iDataRow, True, CompareMethod.Text)
                End If
            End If
            ' The value is rounded exactly as Write_PTVT_HM rounded it before joining it into the
            ' key. Both sides print the same way; for example, 1.23456789 becomes 1.234568 on
            ' both. Zero or negative skips this narrowing.
            If KLTC > 0 Then
                Keys = Filter(Keys, sp_iDataRow & MiraLio.EtaMath.mMath.Round(KLTC, 6) & sp_iDataRow, True, CompareMethod.Text)
            End If
            If Keys.Length = 0 Then Return -1
            If KLDM > 0 Then
                Keys = Filter(Keys, sp_iDataRow & MiraLio.EtaMath.mMath.Round(KLDM, 6) & sp_iDataRow, True, CompareMethod.Text)
            End If
            If Keys.Length = 0 Then Return -1
            ' GiaGoc is rounded to 2 places to match the last part of the key. That part is
            ' followed by a trailing separator, so the separator-wrapped match works.
            If GiaGoc > 0 Then
                Keys = Filter(Keys, sp_iDataRow & MiraLio.EtaMath.mMath.Round(GiaGoc, 2) & sp_iDataRow, True, CompareMethod.Text)
            End If
            If LVL <> "" Then
                Keys = Filter(Keys, sp_iDataRow & LVL & sp_iDataRow, True, CompareMethod.Text)
            End If
            If Keys.Length = 0 Then Return -1
            ' Each narrowing step returns as soon as exactly one key is left. Later, stricter
            ' steps run only while the result is still ambiguous.
            If Keys.Length = 1 Then iIndex = PTVT_Map.Item(Keys(0)) : Return iIndex
            Dim Parts() As String
            If Nhom <> "" Then
                ' This substring match can also hit a later field equal to Nhom. The loop below
                ' then keeps only keys whose type part, at the start, is Nhom.
                Keys = Filter(Keys, Nhom & sp_iDataRow, True, CompareMethod.Text)
                If Keys.Length = 0 Then Return -1
                If Keys.Length = 1 Then iIndex = PTVT_Map.Item(Keys(0)) : Return iIndex
                For i As Integer = 0 To Keys.Length - 1
                    ' Failing entries are overwritten with a marker string. The Filter on
                    ' sp_iDataRow then keeps only entries that contain the separator, dropping the
                    ' markers, as long as the separator does not appear in the marker.
                    If Not StringFunctions.StringFunctions.StartsWith(Keys(i), Nhom & sp_iDataRow) Then
                        Keys(i) = "AAAAAAAAAAAA"
                    End If
                Next
                Keys = Filter(Keys, sp_iDataRow, True, CompareMethod.Text)
                If Keys.Length = 0 Then Return -1
                If Keys.Length = 1 Then iIndex = PTVT_Map.Item(Keys(0)) : Return iIndex
            End If
            If Keys.Length = 0 Then Return -1
            If Keys.Length = 1 Then iIndex = PTVT_Map.Item(Keys(0)) : Return iIndex
            ' The separator-wrapped index can match the code, TL row or sheet row as well. For
            ' example, index 1 also matches a key whose TL row is 1. Part 1 is therefore compared
            ' exactly below.
            If iHMIndex >= 0 Then
                Keys = Filter(Keys, sp_iDataRow & iHMIndex & sp_iDataRow, True, CompareMethod.Text)
                If Keys.Length = 0 Then Return -1
                If Keys.Length = 1 Then iIndex = PTVT_Map.Item(Keys(0)) : Return iIndex
                For i As Integer = 0 To Keys.Length - 1
                    Parts = Split(Keys(i), sp_iDataRow)
                    If Parts.Length > 1 Then
                        If Parts(1) <> iHMIndex.ToString Then
                            Keys(i) = "AAAAAAAAAAAA"
                        End If
                    End If
                Next
                Keys = Filter(Keys, sp_iDataRow, True, CompareMethod.Text)
                If Keys.Length = 0 Then Return -1
                If Keys.Length = 1 Then iIndex = PTVT_Map.Item(Keys(0)) : Return iIndex
            End If
            ' Part 6 holds the rounded KLDM. The earlier substring match at KLDM could have hit
            ' part 5 instead, for example a key with KLTC 2 and KLDM 3 when KLDM 2 is sought.
            If KLDM > 0 Then
                For i As Integer = 0 To Keys.Length - 1
                    Parts = Split(Keys(i), sp_iDataRow)
                    If Parts.Length > 6 Then
                        If Converts.ToDbl(Parts(6)) <> MiraLio.EtaMath.mMath.Round(KLDM, 6) Then
                            Keys(i) = "AAAAAAAAAAAA"
                        End If
                    End If
                Next
                Keys = Filter(Keys, sp_iDataRow, True, CompareMethod.Text)
                If Keys.Length = 0 Then Return -1
                If Keys.Length = 1 Then iIndex = PTVT_Map.Item(Keys(0)) : Return iIndex
            End If
            ' The TL row is a soft criterion. If nothing matches, the previous candidate list is
            ' restored and the search continues.
            If iExcelTLRowIndex > 0 Then
                Dim Keys_orig() As String = Keys.Clone
                ' This match has no trailing separator, so row 12 also matches 120 or 125. With
                ' several hits, part 8 is compared as a number to keep only exact rows.
                Keys = Filter(Keys, sp_iDataRow & iExcelTLRowIndex, True, CompareMethod.Text)
                If Keys.Length = 0 Then
                    Keys = Keys_orig.Clone
                    Keys_orig = Nothing
                ElseIf Keys.Length = 1 Then
                    iIndex = PTVT_Map.Item(Keys(0)) : Return iIndex
                Else
                    For i As Integer = 0 To Keys.Length - 1
                        Parts = Split(Keys(i), sp_iDataRow)
                        If Converts.ToDbl(Parts(8)) <> iExcelTLRowIndex Then
                            Keys(i) = "AAAAAAAAAAAA"
                        End If
                    Next
                    Keys = Filter(Keys, sp_iDataRow, True, CompareMethod.Text)
                    If Keys.Length = 0 Then Return -1
                    If Keys.Length = 1 Then iIndex = PTVT_Map.Item(Keys(0)) : Return iIndex
                End If
            End If
            ' Part 10 holds the work item code. The substring filter is followed by an exact
            ' comparison of that part.
            If MSCV <> "" Then
                Keys = Filter(Keys, sp_iDataRow & MSCV, True, CompareMethod.Text)
                For i As Integer = 0 To Keys.Length - 1
                    Parts = Split(Keys(i), sp_iDataRow)
                    If Parts.Length > 10 Then
                        If Parts(10) <> MSCV Then
                            Keys(i) = "AAAAAAAAAAAA"
                        End If
                    End If
                Next
                Keys = Filter(Keys, sp_iDataRow, True, CompareMethod.Text)
                If Keys.Length = 0 Then Return -1
                If Keys.Length = 1 Then iIndex = PTVT_Map.Item(Keys(0)) : Return iIndex
            End If
            ' With several candidates still left, DefaultIndex picks one of them. The order comes
            ' from the Hashtable key enumeration, not from sheet order. An index past the end
            ' falls back to the first candidate.
            If DefaultIndex < Keys.Length Then
                iIndex = PTVT_Map.Item(Keys(DefaultIndex)) : Return iIndex
            End If
            iIndex = PTVT_Map.Item(Keys(0)) : Return iIndex
        Catch ex As Exception
            Call mEEr.Report(ex, "PTVT_Map_Find")
        Finally
            ' Records the outcome of this call, including -1 after an exception, so the same
            ' arguments are answered from the memo next time.
            If Not PTVT_Map_FindLogs.ContainsKey(LogsKey) Then
                PTVT_Map_FindLogs.Add(LogsKey, iIndex)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Writes one section block starting at zero-based RowIndex and leaves RowIndex one row past
    ''' the block. A1-style strings use RowIndex + 1 because Cells and Range(row, col, ...) are
    ''' zero-based. Each grid row is registered in PTVT_Map as "CV" (STT &gt; 0) or "VT"
    ''' (components), with parts in the order PTVT_Map_Find splits on. Returns False after reporting
    ''' any exception.
    ''' </summary>
    Private Function Write_PTVT_HM(ByVal HMData As cHMData, ByVal WS As SpreadsheetGear.IWorksheet, ByRef RowIndex As Integer, ByVal iHMIndex As Integer) As Boolean
        Try
            With WS
                .WindowInfo.DisplayZeros = False
                ' Column C holds codes and is formatted as text so they keep leading zeros. Cells
                ' that receive formulas later reset this to General.
                .Range("C6").EntireColumn.NumberFormat = "@"
                Dim rCT As SpreadsheetGear.IRange = .Range("A" & RowIndex + 1 & ":Q" & RowIndex + 1)
                rCT.Merge()
                rCT.HorizontalAlignment = SpreadsheetGear.HAlign.Center
                With rCT.Font
                    .Size = 14
                    .Bold = True
                    .Name = AppMain.DefaultFontName
                End With
                rCT.Value = "BẢNG PHÂN TÍCH VẬT TƯ"

                RowIndex += 1
                rCT = .Range("A" & RowIndex + 1 & ":Q" & RowIndex + 1)
                rCT.Merge()
                rCT.HorizontalAlignment = SpreadsheetGear.HAlign.Center
                With rCT.Font
                    .Size = 11 : .Bold = True
                    .Name = AppMain.DefaultFontName
                End With
                rCT.Value = "CÔNG TRÌNH: " & TenCT

                RowIndex += 1
                rCT = .Range("A" & RowIndex + 1 & ":Q" & RowIndex + 1)
                rCT.Merge()
                rCT.HorizontalAlignment = SpreadsheetGear.HAlign.Center
                With rCT.Font
                    .Size = 11 : .Bold = True
                    .Name = AppMain.DefaultFontName
                End With
                rCT.Value = "HẠNG MỤC: " & HMData.TenHM

                RowIndex += 1
                ' For the first section, RowIndex is 3 here, so rows A4:Q5 (zero-based 3 and 4)
                ' are the template header itself. Later sections copy that header below their own
                ' titles.
                ColTitleRows &= "," & RowIndex
                If RowIndex > 5 Then
                    .Range("A4:Q5").Copy(.Range("A" & RowIndex + 1 & ":Q" & RowIndex + 2))
                End If

                ' Skips the two header rows. The first section's data starts at zero-based row 5,
                ' Excel row 6.
                RowIndex += 2
                Dim sKey As String
                Dim DGToanBo As Boolean = False
                Dim DGVL As Boolean = False
                Dim DGNC As Boolean = False
                Dim DGM As Boolean = False
                Dim UpdateGia As Boolean = False

                ' The property holds four ';'-separated booleans: whole, materials, labour and
                ' machines. Any other part count leaves all four False, so no "Tiên lượng" cells
                ' are relinked.
                If DonGia_TienLuong_Link_From = "PTVT" Then
                    sKey = Converts.ToStr(DA.QuyetToans.GiaiDoans(iHMIndex).getProperties.Item("TuDongTinhLaiDonGia", , True))
                    If sKey <> "" Then
                        Dim sParts() As String = Split(sKey, ";")
                        If sParts.Length = 4 Then
                            DGToanBo = Converts.ToBool(sParts(0), False)
                            DGVL = Converts.ToBool(sParts(1), False)
                            DGNC = Converts.ToBool(sParts(2), False)
                            DGM = Converts.ToBool(sParts(3), False)
                            UpdateGia = DGToanBo Or DGVL Or DGNC Or DGM
                        End If
                    End If
                End If
                Dim oDt As DataTable = HMData.Datas.Item("GridPTVT")
                ' A missing grid, or one with a single row, still advances RowIndex by one,
                ' leaving an empty row under the header.
                If oDt Is Nothing Then
                    RowIndex += 1
                ElseIf oDt.Rows.Count <= 1 Then
                    RowIndex += 1
                Else
                    Dim RowsRange As New MiraLio.WelroVan.Range
                    ' Rows are written in ascending RowIndex order, not table order. The running
                    ' state below (current work item, current group, letter, sTLNC) depends on
                    ' that order.
                    Dim Rows() As DataRow = oDt.Select("", "RowIndex")
                    Dim iRowIndex_HangMucStart As Integer = -1
                    Dim iRowIndex_VatLieuStart As Integer = -1
                    Dim iSTT_ As Integer = 0
                    Dim sNhomCV As String = ""
                    Dim iKLQTIndex As Integer = -1
                    Dim sMSCV As String = ""
                    Dim sTenCV As String = ""
                    Dim sDVT As String = ""
                    Dim dKLTC, dKLDM, dGiaGoc, dGiaHT As Double
                    Dim sTmp_MSCV As String = ""
                    Dim sTmp_TenCV As String = ""
                    Dim sTmp_DVTinh As String = ""
                    Dim WSTL As SpreadsheetGear.IWorksheet = Nothing
                    If UpdateGia Then
                        WSTL = .Workbook.Worksheets.Item("Tiên lượng")
                    End If
                    Dim iRowIndex_TLToanBo As Integer = RowIndex
                    Dim iDonGiaIndex As Integer = -1
                    Dim iDonGiaIndex_ As Integer = -1
                    Dim sTLNC As String = ""
                    Dim scLetter As String = "C"
                    ' State carried across rows: the current work item row and TL row, the open
                    ' group header row with its group code, and the current main or secondary
                    ' material letter. sTLNC accumulates the terms of the percentage formula.
                    For i As Integer = 0 To Rows.Length - 1
                        With Rows(i)
                            iDonGiaIndex_ = -1
                            iKLQTIndex = .Item("RowIndex")
                            For j As Integer = 0 To 16
                                ' Columns 0 to 16 of the data row are written as plain values
                                ' first. Later formulas overwrite some of them, so a failed lookup
                                ' leaves the stored value visible.
                                sKey = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(.Item(j))).Value
                                If j = 1 Then iSTT_ = Converts.ToInt(sKey)
                                ' The leading apostrophe keeps the code as text in the cell.
                                If j = 2 Then sTmp_MSCV = sKey.Trim.ToUpper : sKey = "'" & sKey
                                ' Component rows (STT 0) with a real code are indented with " - ".
                                ' Group header codes VL, VLC, VLP, NC and M are not indented.
                                If j = 3 AndAlso iSTT_ = 0 AndAlso sTmp_MSCV <> "" _
                                    And sTmp_MSCV <> "VL" _
                                    And sTmp_MSCV <> "VLC" _
                                    And sTmp_MSCV <> "VLP" _
                                    And sTmp_MSCV <> "NC" _
                                    And sTmp_MSCV <> "M" Then
                                    sKey = " - " & sKey
                                End If
                                WS.Cells(RowIndex, j).Value = sKey
                            Next
                            sKey = .Item("STT")
                            iSTT_ = Converts.ToInt(New MiraLio.WelroVan.Range(1, 1, sKey).Value, 0)
                            ' STT above zero marks a work item row. Its code, name, unit and KLTC
                            ' become the context for the component rows that follow.
                            If iSTT_ > 0 Then
                                sKey = .Item("MSCV")
                                sMSCV = Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, sKey).Value, "").Trim.ToUpper
                                sKey = .Item("TenCV")
                                sTenCV = Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, sKey).Value, "")
                                sKey = .Item("DVTinh")
                                sDVT = Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, sKey).Value, "")
                                sKey = .Item("KLTC")
                                dKLTC = Converts.ToDbl(New MiraLio.WelroVan.Range(1, 1, sKey).Value, 0)
                                ' Maps the grid RowIndex through mRowIndexs.PTVT_TienLuong and
                                ' then TL_xlsTL. The resulting zero-based row is used on the KLQT
                                ' sheet and on "Tiên lượng", and is stored as key part 8.
                                iDonGiaIndex = mRowIndexs.PTVT_TienLuong.Item(iHMIndex & sp_iDataRow & iKLQTIndex, "", True)
                                iDonGiaIndex = mRowIndexs.TL_xlsTL.Item(iHMIndex & sp_iDataRow & iDonGiaIndex, "", True)
                                ' Work item keys use 0 for KLDM and GiaGoc, "C" as the letter and
                                ' the code again as part 10. The trailing separator closes the
                                ' last part, so separator-wrapped searches can match it.
                                sKey = "CV" & sp_iDataRow & iHMIndex & sp_iDataRow & sMSCV & sp_iDataRow & sTenCV & sp_iDataRow & sDVT & sp_iDataRow & MiraLio.EtaMath.mMath.Round(dKLTC, 6) & sp_iDataRow & 0 & sp_iDataRow & "C" & sp_iDataRow & iDonGiaIndex & sp_iDataRow & RowIndex & sp_iDataRow & sMSCV & sp_iDataRow & 0 & sp_iDataRow
                                If Not PTVT_Map.ContainsKey(sKey) Then
                                    PTVT_Map.Add(sKey, RowIndex)
                                End If
                            Else
                                sKey = .Item("MSCV")
                                sTmp_MSCV = Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, sKey).Value, "").Trim.ToUpper
                                sKey = .Item("TenCV")
                                sTmp_TenCV = Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, sKey).Value, "")
                                sKey = .Item("DVTinh")
                                sTmp_DVTinh = Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, sKey).Value, "")
                                sKey = .Item("KLDM")
                                dKLDM = Converts.ToDbl(New MiraLio.WelroVan.Range(1, 1, sKey).Value, 0)
                                sKey = .Item("GiaGoc")
                                dGiaGoc = Converts.ToDbl(New MiraLio.WelroVan.Range(1, 1, sKey).Value, 0)
                                sKey = .Item("GiaHT")
                                dGiaHT = Converts.ToDbl(New MiraLio.WelroVan.Range(1, 1, sKey).Value, 0)

                                ' A component with no code whose name contains "theo đơn giá" is
                                ' keyed with the parent work item's code, name and unit instead of
                                ' its own.
                                If sTmp_MSCV = "" And sTmp_TenCV.ToLower.Contains("theo đơn giá") Then
                                    sKey = "VT" & sp_iDataRow & iHMIndex & sp_iDataRow & sMSCV & sp_iDataRow & sTenCV & sp_iDataRow & sDVT & sp_iDataRow & MiraLio.EtaMath.mMath.Round(dKLTC, 6) & sp_iDataRow & MiraLio.EtaMath.mMath.Round(dKLDM, 6) & sp_iDataRow & scLetter & sp_iDataRow & iDonGiaIndex & sp_iDataRow & RowIndex & sp_iDataRow & sMSCV & sp_iDataRow & MiraLio.EtaMath.mMath.Round(dGiaGoc, 2) & sp_iDataRow
                                Else
                                    sKey = "VT" & sp_iDataRow & iHMIndex & sp_iDataRow & sTmp_MSCV & sp_iDataRow & sTmp_TenCV & sp_iDataRow & sTmp_DVTinh & sp_iDataRow & MiraLio.EtaMath.mMath.Round(dKLTC, 6) & sp_iDataRow & MiraLio.EtaMath.mMath.Round(dKLDM, 6) & sp_iDataRow & scLetter & sp_iDataRow & iDonGiaIndex & sp_iDataRow & RowIndex & sp_iDataRow & sMSCV & sp_iDataRow & MiraLio.EtaMath.mMath.Round(dGiaGoc, 2) & sp_iDataRow
                                End If
                                If Not PTVT_Map.ContainsKey(sKey) Then
                                    PTVT_Map.Add(sKey, RowIndex)
                                End If
                                ' Group header rows link a "Tiên lượng" cell to this header's
                                ' column Q total. This happens only when a TL row is known and at
                                ' least one auto-update flag is set. It is skipped when the next
                                ' row's name ends with "theo đơn giá".
                                If ";VL;VLC;VLP;NC;M;".Contains(";" & sTmp_MSCV & ";") AndAlso iDonGiaIndex > 0 And UpdateGia Then
                                    sKey = Rows(i + 1).Item("TenCV")
                                    sKey = Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, sKey).Value, "")
                                    If Not sKey.EndsWith("theo đơn giá") Then
                                        ' Zero-based columns 13 to 16 are N to Q on "Tiên lượng".
                                        ' For example, header row 10 in group NC with DGNC set
                                        ' gives cell P of the TL row the formula ='PTVT'!Q11. A VL
                                        ' header whose name ends with "phụ" goes to column O
                                        ' instead of N.
                                        Select Case sTmp_MSCV
                                            Case "VL"
                                                If DGToanBo Then
                                                    sKey = Rows(i).Item("TenCV")
                                                    sKey = Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, sKey).Value, "")
                                                    If sKey.EndsWith("phụ") Then
                                                        WSTL.Cells(iDonGiaIndex, 14).Formula = "='PTVT'!Q" & RowIndex + 1
                                                    Else
                                                        WSTL.Cells(iDonGiaIndex, 13).Formula = "='PTVT'!Q" & RowIndex + 1
                                                    End If
                                                End If
                                            Case "VLC" '"C"
                                                If DGToanBo Then
                                                    WSTL.Cells(iDonGiaIndex, 13).Formula = "='PTVT'!Q" & RowIndex + 1
                                                End If
                                            Case "VLP" '"P"
                                                If DGVL Then
                                                    WSTL.Cells(iDonGiaIndex, 14).Formula = "='PTVT'!Q" & RowIndex + 1
                                                End If
                                            Case "NC"
                                                If DGNC Then
                                                    WSTL.Cells(iDonGiaIndex, 15).Formula = "='PTVT'!Q" & RowIndex + 1
                                                End If
                                            Case "M"
                                                If DGM Then
                                                    WSTL.Cells(iDonGiaIndex, 16).Formula = "='PTVT'!Q" & RowIndex + 1
                                                End If
                                        End Select
                                    End If
                                End If
                            End If
                            ' The letter is changed after this row's key was built, so it applies
                            ' to the rows that follow this VL header.
                            If sTmp_MSCV = "VL" Then
                                scLetter = "C" '= (Vật liệu chính) 
                                If sTmp_TenCV.ToLower.Contains("vật liệu phụ") Then
                                    scLetter = "P" '(Vật liệu phụ)
                                End If
                            End If
                            ' A negative Height in the grid data hides the row on the sheet.
                            If .Item("Height") < 0 Then
                                WS.Cells(RowIndex, 1).EntireRow.Hidden = True
                            End If
                            ' A new work item closes the border block of the previous one and the
                            ' open group's sum formulas, then becomes the row that components
                            ' multiply against.
                            If iSTT_ > 0 Then
                                If iRowIndex_HangMucStart > 0 Then
                                    Call SetBorders(WS.Range(iRowIndex_HangMucStart, 0, RowIndex - 1, 16))
                                End If
                                iRowIndex_HangMucStart = RowIndex
                                If iDonGiaIndex > 0 Then
                                    ' Column C was set to text format for the whole column.
                                    ' Switching this cell to General lets the formula be evaluated
                                    ' instead of stored as text.
                                    WS.Cells(RowIndex, 2).NumberFormat = "General"
                                    WS.Cells(RowIndex, 2).Formula = "='" & WSName_KLQT & "'!C" & iDonGiaIndex + 1
                                    WS.Cells(RowIndex, 3).Formula = "='" & WSName_KLQT & "'!D" & iDonGiaIndex + 1
                                    WS.Cells(RowIndex, 4).Formula = "='" & WSName_KLQT & "'!E" & iDonGiaIndex + 1
                                    WS.Cells(RowIndex, 5).Formula = "='" & WSName_KLQT & "'!M" & iDonGiaIndex + 1
                                End If
                                ' Group totals sum the component rows below the header up to the
                                ' row before this one. For example, a header at zero-based 10 and
                                ' this row at 15 gives =SUM(K12:K15) in K11.
                                If iRowIndex_VatLieuStart > 0 Then
                                    WS.Cells(iRowIndex_VatLieuStart, 10).Formula = "=SUM(K" & iRowIndex_VatLieuStart + 2 & ":K" & RowIndex & ")"
                                    WS.Cells(iRowIndex_VatLieuStart, 12).Formula = "=SUM(M" & iRowIndex_VatLieuStart + 2 & ":M" & RowIndex & ")"
                                    WS.Cells(iRowIndex_VatLieuStart, 16).Formula = "=SUM(Q" & iRowIndex_VatLieuStart + 2 & ":Q" & RowIndex & ")"
                                End If
                                iRowIndex_VatLieuStart = -1
                            Else
                                If sTmp_MSCV = "VL" _
                                    Or sTmp_MSCV = "VLC" _
                                    Or sTmp_MSCV = "VLP" _
                                    Or sTmp_MSCV = "NC" _
                                    Or sTmp_MSCV = "M" Then
                                    If iRowIndex_VatLieuStart > 0 Then
                                        WS.Cells(iRowIndex_VatLieuStart, 10).Formula = "=SUM(K" & iRowIndex_VatLieuStart + 2 & ":K" & RowIndex & ")"
                                        WS.Cells(iRowIndex_VatLieuStart, 12).Formula = "=SUM(M" & iRowIndex_VatLieuStart + 2 & ":M" & RowIndex & ")"
                                        WS.Cells(iRowIndex_VatLieuStart, 16).Formula = "=SUM(Q" & iRowIndex_VatLieuStart + 2 & ":Q" & RowIndex & ")"
                                    End If
                                    ' A new group header closes the previous group's totals. It
                                    ' resets sTLNC so percentage formulas only count components of
                                    ' its own group.
                                    WS.Cells(RowIndex, 0, RowIndex, 16).Font.Color = System.Drawing.Color.Blue
                                    WS.Cells(RowIndex, 2).Value = ""
                                    sTLNC = ""
                                    sNhomCV = sTmp_MSCV
                                    iRowIndex_VatLieuStart = RowIndex
                                Else
                                    If iRowIndex_HangMucStart > 0 Then
                                        WS.Cells(RowIndex, 8).Formula = "=PRODUCT(F" & iRowIndex_HangMucStart + 1 & "; G" & RowIndex + 1 & "; H" & RowIndex + 1 & ")"
                                        If iDonGiaIndex > 0 Then
                                            WS.Cells(RowIndex, 7).Formula = "='" & WSName_KLQT & "'!" & IIf(sNhomCV = "M", "X", IIf(sNhomCV = "NC", "W", "V")) & iDonGiaIndex + 1
                                        End If
                                    End If
                                    ' Material components take J, L and P from the row found on
                                    ' "Giá VL". A failed lookup (index 0 or less) leaves the
                                    ' values written earlier.
                                    If sNhomCV = "VL" Or sNhomCV = "VLC" Or sNhomCV = "VLP" Then
                                        iDonGiaIndex_ = mExport_GiaVL.GiaVL_Map_Find(iHMIndex, sTmp_MSCV, sTmp_TenCV, sTmp_DVTinh, dGiaGoc, -1, -1, -1, -1, dGiaHT)
                                        If iDonGiaIndex_ > 0 Then
                                            WS.Cells(RowIndex, 9).Formula = "='Giá VL'!G" & iDonGiaIndex_ + 1
                                            WS.Cells(RowIndex, 11).Formula = "='Giá VL'!J" & iDonGiaIndex_ + 1
                                            WS.Cells(RowIndex, 15).Formula = "='Giá VL'!V" & iDonGiaIndex_ + 1
                                        End If
                                        ' ZV999 replaces J, L and P with a percentage of the
                                        ' earlier components in the group. For example, components
                                        ' at Excel rows 12 and 13 give =(G12*J12+G13*J13)/100 in
                                        ' column J. Every other material component appends its
                                        ' term to sTLNC.
                                        If sTmp_MSCV = "ZV999" Then
                                            If sTLNC <> "" Then
                                                If sTLNC.StartsWith("+") Then
                                                    sTLNC = sTLNC.Substring(1)
                                                End If
                                                WS.Cells(RowIndex, 9).Formula = "=(" & sTLNC.Replace("[Col]", "J") & ")/100"
                                                WS.Cells(RowIndex, 11).Formula = "=(" & sTLNC.Replace("[Col]", "L") & ")/100"
                                                WS.Cells(RowIndex, 15).Formula = "=(" & sTLNC.Replace("[Col]", "P") & ")/100"
                                            End If
                                        Else
                                            sTLNC &= "+G" & RowIndex + 1 & "*[Col]" & RowIndex + 1
                                        End If
                                    End If
                                    ' Labour rows take both J and L from column G of "Giá NC", and
                                    ' P from its column K. Labour rows add nothing to sTLNC.
                                    If sNhomCV = "NC" Then
                                        iDonGiaIndex_ = mExport_GiaNC.GiaNC_Map_Find(iHMIndex, sTmp_MSCV, sTmp_TenCV, sTmp_DVTinh, dGiaGoc, -1, -1, dGiaHT)
                                        If iDonGiaIndex_ > 0 Then
                                            WS.Cells(RowIndex, 9).Formula = "='Giá NC'!G" & iDonGiaIndex_ + 1
                                            WS.Cells(RowIndex, 11).Formula = "='Giá NC'!G" & iDonGiaIndex_ + 1
                                            WS.Cells(RowIndex, 15).Formula = "='Giá NC'!K" & iDonGiaIndex_ + 1
                                        End If
                                    End If
                                    ' Machine rows use "Giá Máy" columns G, H and O. ZM999 builds
                                    ' the same percentage formula from sTLNC as ZV999 does for
                                    ' materials.
                                    If sNhomCV = "M" Then
                                        iDonGiaIndex_ = mExport_GiaM.GiaM_Map_Find(iHMIndex, sTmp_MSCV, sTmp_TenCV, sTmp_DVTinh, dGiaGoc, -1, -1, -1, -1, -1, -1, -1, dGiaHT)
                                        If iDonGiaIndex_ > 0 Then
                                            WS.Cells(RowIndex, 9).Formula = "='Giá Máy'!G" & iDonGiaIndex_ + 1
                                            WS.Cells(RowIndex, 11).Formula = "='Giá Máy'!H" & iDonGiaIndex_ + 1
                                            WS.Cells(RowIndex, 15).Formula = "='Giá Máy'!O" & iDonGiaIndex_ + 1
                                        End If
                                        If sTmp_MSCV = "ZM999" Then
                                            If sTLNC <> "" Then
                                                If sTLNC.StartsWith("+") Then
                                                    sTLNC = sTLNC.Substring(1)
                                                End If
                                                WS.Cells(RowIndex, 9).Formula = "=(" & sTLNC.Replace("[Col]", "J") & ")/100"
                                                WS.Cells(RowIndex, 11).Formula = "=(" & sTLNC.Replace("[Col]", "L") & ")/100"
                                                WS.Cells(RowIndex, 15).Formula = "=(" & sTLNC.Replace("[Col]", "P") & ")/100"
                                            End If
                                        Else
                                            sTLNC &= "+G" & RowIndex + 1 & "*[Col]" & RowIndex + 1
                                        End If
                                    End If
                                    ' iDonGiaIndex_ is reset for every row, so only a price row
                                    ' found for this row relinks its name in D (prefixed " - ")
                                    ' and its unit in E.
                                    If iDonGiaIndex_ > 0 Then
                                        sKey = "Giá VL"
                                        If sNhomCV = "NC" Then
                                            sKey = "Giá NC"
                                        End If
                                        If sNhomCV = "M" Then
                                            sKey = "Giá máy"
                                        End If
                                        WS.Cells(RowIndex, 3).Formula = "="" - "" & '" & sKey & "'!E" & iDonGiaIndex_ + 1
                                        WS.Cells(RowIndex, 4).Formula = "='" & sKey & "'!F" & iDonGiaIndex_ + 1
                                    End If
                                    ' Row amounts in K, M and Q are G × H × the matching price
                                    ' column J, L or P. The group totals above sum these amounts.
                                    WS.Cells(RowIndex, 10).Formula = "=PRODUCT(G" & RowIndex + 1 & "; H" & RowIndex + 1 & "; J" & RowIndex + 1 & ")"
                                    WS.Cells(RowIndex, 12).Formula = "=PRODUCT(G" & RowIndex + 1 & "; H" & RowIndex + 1 & "; L" & RowIndex + 1 & ")"
                                    WS.Cells(RowIndex, 16).Formula = "=PRODUCT(G" & RowIndex + 1 & "; H" & RowIndex + 1 & "; P" & RowIndex + 1 & ")"
                                End If
                                ' Hiding uses the row's Nhom column and the flags set by
                                ' Write_PTVT. It applies to group headers and components alike.
                                Dim sNhom_ As String = Converts.ToStr(.Item("Nhom"), "").Trim.ToUpper
                                Select Case sNhom_
                                    Case "VL", "VLP"
                                        If Not PTVT_HienVL Then
                                            WS.Cells("A" & RowIndex + 1).EntireRow.Hidden = True
                                        End If
                                    Case "NC"
                                        If Not PTVT_HienNC Then
                                            WS.Cells("A" & RowIndex + 1).EntireRow.Hidden = True
                                        End If
                                    Case "M"
                                        If Not PTVT_HienM Then
                                            WS.Cells("A" & RowIndex + 1).EntireRow.Hidden = True
                                        End If
                                End Select
                            End If
                        End With
                        ' A "#" row ends the current work item block. It is bordered and bold
                        ' across A to J, the open block is bordered, and no block is left open
                        ' afterwards.
                        If sTmp_MSCV = "#" Then
                            Call SetBorders(.Range(RowIndex, 0, RowIndex, 9))
                            With .Range(RowIndex, 0, RowIndex, 9).Font
                                .Bold = True
                                .Size = 10
                            End With
                            If iRowIndex_HangMucStart >= 0 And iRowIndex_HangMucStart <= RowIndex - 1 Then
                                Call SetBorders(WS.Range(iRowIndex_HangMucStart, 0, RowIndex - 1, 16))
                            End If
                            iRowIndex_HangMucStart = -1
                        End If
                        RowIndex += 1
                    Next
                    ' The last open group has no later header or work item to close it, so its
                    ' totals are written here, up to the last written row.
                    If iRowIndex_VatLieuStart > 0 Then
                        WS.Cells(iRowIndex_VatLieuStart, 10).Formula = "=SUM(K" & iRowIndex_VatLieuStart + 2 & ":K" & RowIndex & ")"
                        WS.Cells(iRowIndex_VatLieuStart, 12).Formula = "=SUM(M" & iRowIndex_VatLieuStart + 2 & ":M" & RowIndex & ")"
                        WS.Cells(iRowIndex_VatLieuStart, 16).Formula = "=SUM(Q" & iRowIndex_VatLieuStart + 2 & ":Q" & RowIndex & ")"
                    End If
                    If iRowIndex_HangMucStart > 0 Then
                        Call SetBorders(WS.Range(iRowIndex_HangMucStart, 0, RowIndex - 1, 16))
                    End If
                    .Range(iRowIndex_TLToanBo, 0, RowIndex - 1, 11).VerticalAlignment = SpreadsheetGear.VAlign.Top
                    .Range("D" & iRowIndex_TLToanBo + 1 & ":D" & RowIndex).WrapText = True
                    .Range("B" & iRowIndex_TLToanBo + 1 & ":B" & RowIndex).HorizontalAlignment = SpreadsheetGear.HAlign.Center
                    .Range("E" & iRowIndex_TLToanBo + 1 & ":F" & RowIndex).HorizontalAlignment = SpreadsheetGear.HAlign.Center
                    .Range("F" & iRowIndex_TLToanBo + 1 & ":I" & RowIndex).NumberFormat = "###,##0.0000"
                    .Range("J" & iRowIndex_TLToanBo + 1 & ":Q" & RowIndex).NumberFormat = "###,###,###,##0"
                    AnHeSoBang1(WS, "H", iRowIndex_TLToanBo, RowIndex)
                End If
            End With
            ' Leaves one blank row before the next section's title.
            RowIndex += 1
            Return True
        Catch ex As Exception
            Call mEEr.Report(ex, "Write_PTVT_HM")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Exports all sections to the "PTVT" sheet of the active workbook. Returns False if that sheet
    ''' is missing or an exception is reported.
    ''' </summary>
    Friend Function Write_PTVT(ByVal HMDatas() As cHMData, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        Try
            ' The map and both key caches are rebuilt for every export, because PTVT_Map_Find
            ' builds its caches lazily from whatever the map holds.
            PTVT_Map.Clear() : PTVTKeys = Nothing
            PTVTKeysByNhom = New Hashtable
            With WBV.ActiveWorkbook
                Dim WS As SpreadsheetGear.IWorksheet = .Worksheets.Item("PTVT")
                If WS Is Nothing Then
                    Return False
                End If

                Dim RowIndex As Integer = 0
                ' Only the first section's GridPTVT info is read. It is a ';'-separated layout
                ' mode followed by the material, labour and machine visibility flags.
                Dim GridPTVT() As String = Split(HMDatas(0).DatasInfos.Item("GridPTVT"), ";")
                If GridPTVT.Length >= 4 Then
                    PTVT_HienVL = Converts.ToBool(GridPTVT(1), False)
                    PTVT_HienNC = Converts.ToBool(GridPTVT(2), False)
                    PTVT_HienM = Converts.ToBool(GridPTVT(3), False)
                End If
                Dim sTongHop As String = GridPTVT(0)

                ColTitleRows = ""
                For i As Integer = 0 To HMDatas.Length - 1
                    ' Each section's result is ignored. A failing section is reported, and the
                    ' remaining sections continue from the shared RowIndex.
                    Call Write_PTVT_HM(HMDatas(i), WS, RowIndex, i)
                Next
                With WS
                    ' The layout mode hides column groups. For example, BangKLVT hides J to Q,
                    ' leaving quantities only. An unknown mode hides nothing.
                    Select Case sTongHop
                        Case "BangKLVT" : .Range("J6:Q6").EntireColumn.Hidden = True
                        Case "BangDGGoc"
                            .Range("F6:F6").EntireColumn.Hidden = True
                            .Range("I6:I6").EntireColumn.Hidden = True
                            .Range("L6:Q6").EntireColumn.Hidden = True
                        Case "BangDGTB"
                            .Range("F6:F6").EntireColumn.Hidden = True
                            .Range("I6:K6").EntireColumn.Hidden = True
                            .Range("N6:Q6").EntireColumn.Hidden = True
                        Case "BangDGHT"
                            .Range("F6:F6").EntireColumn.Hidden = True
                            .Range("I6:O6").EntireColumn.Hidden = True
                        Case "BangSoSanhDG"
                            .Range("F6:J6").EntireColumn.Hidden = True
                            .Range("L6:L6").EntireColumn.Hidden = True
                            .Range("N6:P6").EntireColumn.Hidden = True
                    End Select
                End With
                WS.UsedRange.Font.Name = AppMain.DefaultFontName
                ' Finds the rightmost column, up to Q, that is still visible. For example, after
                ' BangKLVT that is I (index 8), so the False branch below is taken.
                Dim iIndex As Integer = 8
                For j As Integer = 0 To mMath.ABCHexU("Q")
                    If WS.Range(mMath.ABCHex(j) & "6:" & mMath.ABCHex(j) & "6").EntireColumn.ColumnWidth > 0 Then iIndex = j
                Next
                If iIndex > 8 Then
                    Call PageSetup(WS, mMath.ABCHex(iIndex), True, 100, "Dự toán Eta 2012", "Trang &P", "", "4:5", "", 1, 3, 54, 54)
                Else
                    Call PageSetup(WS, mMath.ABCHex(iIndex), False, 100, "Dự toán Eta 2012", "Trang &P", "", "4:5", "", 1, 3, 54, 54)
                End If

                ' The memo is cleared after the map is rebuilt, so results from an earlier export
                ' are not returned by later finds.
                PTVT_Map_FindLogs.Clear()
            End With
            Return True
        Catch ex As Exception
            Call mEEr.Report(ex, "mExport_PTVT.Write_PTVT")
            Return False
        End Try
    End Function
End Module
End Namespace
