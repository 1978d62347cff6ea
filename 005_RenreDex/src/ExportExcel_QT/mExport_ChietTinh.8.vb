' Writes the unit price breakdown of one work group into a worksheet, turning each grid row, taken
' in RowIndex order, into one sheet row with its stored value, font and alignment, then replacing
' key cells with formulas chosen by the row's Nhom key. Prices, quantities and coefficients are
' linked to the WSName_KLQT sheet, PTVT, 'Giá VL', 'Giá NC', 'Giá Máy' and THM, and group totals
' are linked back into wsTL. Work item, material group and BuGia state is carried from row to row
' in local variables, so the row order of the grid decides which range each SUM covers. Addresses
' are recorded in the module-level maps ChietTinh_CVMap, ChietTAdressMap, KyHieu_RowIndexMap and
' PercentageRows. Lookups from mExport_TienLuong and mExport_THM only produce links when they
' already hold an entry for the row.
Imports MiraLio
Imports SpreadsheetGear
Imports RenreDex.SG

Namespace ExportExcel_QT
Partial Module mExport_ChietTinh

    ''' <summary>
    ''' This writes one work item's unit price breakdown, starting at RowIndex. On return, RowIndex
    ''' is past the block plus one spare row. It also fills ChietTinh_CVMap, ChietTAdressMap,
    ''' PercentageRows and KyHieu_RowIndexMap, and writes group totals into wsTL.
    ''' </summary>
    Private Function Write_ChietTinh_HM_ChietTinhTheoTHKPHM(ByVal HMData As cHMData, ByVal iHMIndex As Integer, ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, _
                                             ByVal WS As IWorksheet, ByRef RowIndex As Integer) As Boolean
        ' The Try covers the whole body. On any exception the error goes to BrameNix.mEEr.Report,
        ' and because no Return follows, the function yields the Boolean default False. RowIndex
        ' is then left wherever the loop had reached, so a caller cannot count on the spare-row
        ' layout after a failure.
        Try
            Dim sSheet As SpreadsheetGear.IWorksheet = WS
            ' The grid rows and their settings string both come from the "GridChietTinh" entries
            ' of HMData. The settings are parsed before the empty-table check, so the module-level
            ' flags are updated even when no row is written.
            Dim DataTable As DataTable = HMData.Datas("GridChietTinh")
            Dim strInfos As String = HMData.DatasInfos("GridChietTinh")
            ' The settings string is split on ";". Field 0 is not read here, fields 1 to 4 are
            ' flags, field 5 is the price mode tested on item rows, and field 6 is the merge flag.
            ' With fewer than five fields none of these module-level settings is touched, and the
            ' values from an earlier call stay in effect. With exactly six fields the merge flag
            ' keeps its earlier value.
            Dim Arr = Split(strInfos, ";")
            If Arr.Length >= 5 Then
                GridChietTinh_CoPhanTichBuGia = BrameNix.Converts.ToBool(Arr(1), True)
                NhanHeSoTruocBuGiaCM = BrameNix.Converts.ToBool(Arr(2), False)
                ChiTinhCPVatTu = BrameNix.Converts.ToBool(Arr(3), False)
                GridChietTinh_HienMSVT = BrameNix.Converts.ToBool(Arr(4), True)
                If Arr.Length >= 6 Then
                    GridChietTinh_GiaVTTheo = Arr(5)
                End If
                If Arr.Length >= 7 Then
                    GopCacCongTacGiongNhau = BrameNix.Converts.ToBool(Arr(6), True)
                End If
            End If
            ' Both empty cases still move RowIndex on by one, so the caller's next block does not
            ' start on the same row. They return False so the caller can tell that nothing was
            ' written.
            If DataTable Is Nothing Then
                RowIndex += 1
                Return False
            End If
            If DataTable.Rows.Count = 0 Then
                RowIndex += 1
                Return False
            End If
            ' The "@" text format on the whole of columns C and D keeps codes written there as
            ' text, so the sheet does not turn them into numbers.
            sSheet.Range("C8:D8").EntireColumn.NumberFormat = "@"

            ' eC is one reusable parser. Each stored grid cell is a string that FromStr or the
            ' constructor turns into a value, a formula, font settings and alignment. The same
            ' object is reloaded for every column and every lookup below, so it never holds data
            ' from an earlier row for long.
            Dim eC As New WelroVan.Range(-1, -1, 0, 0)
            Dim sKey As String = ""
            Dim sNhomKey As String = "", sNhomKey_Pre As String = ""
            ' Select with an empty filter returns every row, ordered by its RowIndex column. Each
            ' data row becomes exactly one sheet row, because RowIndex is incremented once at the
            ' end of each loop pass.
            Dim SortedRows As DataRow() = DataTable.Select("", "RowIndex")
            ' Holds the zero-based first row of the block. It picks the larger font for the first
            ' title row, and it is where the closing formatting and the H/J check begin.
            Dim TH_BeginROwIndex As Integer = RowIndex
            ' LineK_CVInx is the sheet row of the open work item header, or -1 when none is open.
            ' Borders are drawn from it down to the row just before the next header or "#" row.
            Dim LineK_CVInx As Integer = -1
            Dim CurrentVT_INXLR_M As Integer = -1
            Dim sCVKey As String = "", sCVKey_Pre As String = ""
            Dim sKey2 As String
            Dim sDVT As String = ""
            Dim dThanhTien As Double
            Dim CurrentNhomVTBeginRow As Integer = -1 '---Dòng bắt đầu của nhóm VT ở đó. Bao gồm cả dòng tiêu đề
            Dim CurrentNhomKey As String = "VL"
            Dim GiaRowInx As Integer = -1
            Dim iPTVTRow As Integer = -1
            Dim CurrentTLRows As String = ""
            Dim INXLR_VT As Integer = -1
            Dim GridChietTinh_Nguyenlieu_RowIndex As Integer = -1
            ' Collects "+Gr*Hr" terms for the ordinary items of the current group. A percentage
            ' row (MSVT "Z…999") divides their sum by 100, and the string is cleared at every
            ' group header.
            Dim CongThucPhanTramCP As String = ""
            Dim ChiTietNguyenGia As String = "", ChiTietGiaNC As String = "", ChiTietNhienLieu As String = ""
            ' RowIndex_NhomBuGia marks the sheet row of an open BuGia group total. Work item rows,
            ' group headers and item rows reset it to -1, so only BuGia rows that follow the
            ' marker directly keep it alive.
            RowIndex_NhomBuGia = -1
            Dim CurrentTLInx As Integer = -1
            Dim iCL_STT As Integer = 1
            Dim sL As String = ""
            Dim _lUseDMNV As Boolean
            Dim lIsTH As Boolean = False

            ' The symbol map is cleared here and again at each CV row, so a symbol only resolves
            ' to rows of the current work item. Every add is guarded, so the first row written for
            ' a given text wins.
            KyHieu_RowIndexMap.Clear()
            For sI = 0 To SortedRows.Length - 1
                sNhomKey_Pre = sNhomKey
                sNhomKey = SortedRows(sI)("Nhom")
                ' A work item boundary is either a "CV" row or any row whose MSCV is "#". At such
                ' a row the item that just ended is registered in ChietTinh_CVMap before anything
                ' of the new row is written.
                _lUseDMNV = (sNhomKey = "CV")
                If Not _lUseDMNV Then
                    _lUseDMNV = (BrameNix.Converts.ToStr(SortedRows(sI)("MSCV"), "") = "#")
                End If
                If _lUseDMNV Then
                    ' Registration needs a previous row and a known work code. The amount comes
                    ' from column 9 of the previous data row. The address "J" & RowIndex is the
                    ' previous sheet row in A1 form, because RowIndex is zero-based: a new header
                    ' at zero-based row 40 registers "J40", the last row of the item above.
                    If sI > 0 AndAlso sCVKey <> "" Then
                        eC = New WelroVan.Range(BrameNix.Converts.ToStr(SortedRows(sI - 1)(9), ""))
                        dThanhTien = BrameNix.Converts.ToDbl(eC.Value, 0)
                        ' With GopCacCongTacGiongNhau set, the ordinal is left out of the key, so items with
                        ' the same code, description, unit and amount share one entry. Only the
                        ' first address added is kept.
                        If GopCacCongTacGiongNhau Then
                            sKey = ChietTinh_CVMap_GetKey(iHMIndex, "", sCVKey, sCVKey_Pre, sDVT, dThanhTien, -1)
                        Else
                            sKey = ChietTinh_CVMap_GetKey(iHMIndex, iCL_STT, sCVKey, sCVKey_Pre, sDVT, dThanhTien, -1)
                        End If
                        If Not ChietTinh_CVMap.ContainsKey(sKey) Then
                            ChietTinh_CVMap.Add(sKey, "J" & RowIndex)
                        End If
                    End If
                End If
                ' The grid row of this data row is kept for rebasing group SUM formulas further
                ' down in this pass. The MSVT is kept in sKey2 for the "Z…999" test on item rows.
                CurrentVT_INXLR_M = SortedRows(sI)("RowIndex")
                sKey2 = SortedRows(sI)("MSVT")
                ' Columns A to J receive grid columns 0 to 9 of the row. F (index 5) is written
                ' before J (index 9), so the read of column F in this same pass already sees this
                ' row's new F text when J is handled.
                For ColIndex = 0 To 9
                    sKey = SortedRows(sI)(ColIndex)
                    eC.FromStr(1, 1, sKey)
                    Dim _tichthongso As Object = sSheet.Cells(RowIndex, 5).Value
                    With sSheet.Cells(RowIndex, ColIndex)
                        ' Only a J cell that holds a formula, on a row whose F reads "NC", keeps
                        ' its formula, rebased through RelocateFormula from the grid row to the
                        ' sheet row. Every other cell gets the plain value. The map key uses the
                        ' grid row in A1 form: iHMIndex 2 with grid row 14 gives "2J15". Only the
                        ' first address stored for a key is kept.
                        If ColIndex = 9 AndAlso (Not String.IsNullOrEmpty(eC.Formula) AndAlso _tichthongso = "NC") Then
                            sKey = RelocateFormula(eC.Formula, SortedRows(sI)("RowIndex"), RowIndex)
                            If Not sKey.StartsWith("=") Then sKey = "=" & sKey
                            .Formula = sKey
                            Dim sAddrKey As String = iHMIndex & "J" & (CurrentVT_INXLR_M + 1)
                            Dim sAddr As String = .Address '---2009-02-24 Sửa lỗi chênh thành tiền giữa chi tiết và tổng hợp chỉ số VL
                            If Not ChietTAdressMap.ContainsKey(sAddrKey) Then ChietTAdressMap.Add(sAddrKey, sAddr)
                        Else
                            .Value = eC.Value
                        End If
                        ' A positive integer in column B becomes iCL_STT, the ordinal used in
                        ' CVMap keys when merging is off. A blank or non-numeric B keeps the
                        ' earlier ordinal. sL keeps the trimmed text for the column D test in the
                        ' same pass.
                        If ColIndex = 1 Then
                            sL = BrameNix.Converts.ToStr(eC.Value, "").Trim
                            If BrameNix.Converts.ToInt(sL, 0) > 0 Then
                                iCL_STT = BrameNix.Converts.ToInt(sL, 0)
                            End If
                        End If
                        With .Font
                            .Name = eC.Font.Name
                            .Size = eC.Font.Size
                            .Bold = eC.FontBold
                            .Italic = eC.FontItalic
                            .Underline = eC.FontUnderline
                            .Color = eC.ForeColor

                            ' When GridChietTinh_HienMSVT is off, the code in column D is hidden by a white font
                            ' on rows that have no ordinal. Column B is processed before D, so sL
                            ' holds this row's ordinal.
                            If ColIndex = 3 AndAlso (GridChietTinh_HienMSVT = False And sL = "") Then
                                .Color = System.Drawing.Color.White
                            End If
                        End With
                        ' Alignment is copied only for column E, by mapping the Windows Forms
                        ' value to the SpreadsheetGear one. Other columns keep the sheet's
                        ' alignment until the closing formatting.
                        If ColIndex = 4 Then
                            Select Case eC.HorizontalAlignment
                                Case System.Windows.Forms.HorizontalAlignment.Left
                                    .HorizontalAlignment = SpreadsheetGear.HAlign.Left

                                Case System.Windows.Forms.HorizontalAlignment.Center
                                    .HorizontalAlignment = SpreadsheetGear.HAlign.Center

                                Case System.Windows.Forms.HorizontalAlignment.Right
                                    .HorizontalAlignment = SpreadsheetGear.HAlign.Right

                            End Select
                        End If
                    End With
                Next
                ' The row's Nhom key decides which cells are overwritten with formulas and which
                ' running state is opened, closed or reset.
                Select Case sNhomKey
                    Case "TH" '---Dòng chi phí tổng hợp
                        ' Title rows are merged across A:J. Only the title on the block's first
                        ' row gets size 14; any later TH row gets 11.
                        With sSheet.Range(RowIndex, 0, RowIndex, 9) ' Đặt những dòng tiêu đề và tiêu đề phụ vào hàng tổng hợp
                            .Merge()
                            .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                            With .Font
                                .Bold = True
                                .Size = IIf(RowIndex = TH_BeginROwIndex, 14, 11)
                            End With
                        End With

                    ' Column header row. D5 is a fixed address, not tied to RowIndex, so each CH
                    ' row rewrites that same cell.
                    Case "CH"
                        With sSheet.Range(RowIndex, 0, RowIndex, 9) ' Đặt những dòng tiêu đề và tiêu đề phụ vào hàng tổng hợp
                            .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                            .WrapText = True
                            .VerticalAlignment = SpreadsheetGear.VAlign.Center
                            .Font.Bold = True
                        End With
                        SetBorders(sSheet.Range(RowIndex, 0, RowIndex, 9), SpreadsheetGear.BorderWeight.Thin, SpreadsheetGear.LineStyle.Continuous)
                        sSheet.Cells("D5").Value = "Mã hiệu"

                    Case "CV"
                        KyHieu_RowIndexMap.Clear()
                        ' lIsTH is recalculated for every work item. When it is True, item rows
                        ' without a PTVT row are not coloured as errors.
                        lIsTH = False
                        CurrentTLRows = SortedRows(sI)("TLRows")
                        ' FindTLRow receives the previous INXLR_VT along with this row's TLRows
                        ' text. Its result is the zero-based wsTL row used for every link of this
                        ' work item; a value of 0 or less means no links are made.
                        INXLR_VT = FindTLRow(SortedRows(sI), iHMIndex, CurrentTLRows, INXLR_VT, False)
                        CurrentTLInx = -1 '---Reset trường hiện thời vào lưới tiền lương
                        ' The conversion map value is split on ">" and its second part becomes
                        ' CurrentTLInx, for example "3>7" gives 7. Together with iHMIndex and
                        ' sCVKey it forms the THM_CVMap key used on BuGia rows. It stays -1 when
                        ' INXLR_VT has no entry.
                        If mExport_TienLuong.TienLuong_RowIndexConversionInv.ContainsKey(INXLR_VT) Then
                            sKey = mExport_TienLuong.TienLuong_RowIndexConversionInv(INXLR_VT)
                            Arr = Split(sKey, ">")
                            CurrentTLInx = BrameNix.Converts.ToInt(Arr(1), 0)
                        End If
                        ' Before the new item starts, the previous item's rows, from its header
                        ' down to the row above, get hairline borders and top alignment. An open
                        ' material group is closed by EndNhomVT with the previous row's key.
                        If LineK_CVInx > 0 Then
                            SetBorders(sSheet.Range(LineK_CVInx, 0, RowIndex - 1, 9), SpreadsheetGear.BorderWeight.Hairline, SpreadsheetGear.LineStyle.Continuous)
                            sSheet.Range(LineK_CVInx, 0, RowIndex - 1, 9).VerticalAlignment = SpreadsheetGear.VAlign.Top
                        End If
                        If CurrentNhomVTBeginRow > 0 Then
                            EndNhomVT(WS, sNhomKey_Pre, CurrentNhomVTBeginRow, RowIndex)
                        End If
                        LineK_CVInx = RowIndex
                        ' With a wsTL row found, columns C, D, E and F become links to columns C,
                        ' C, D and E of the WSName_KLQT sheet at A1 row INXLR_VT + 1. The work
                        ' description therefore follows that sheet. Column A of wsTL reading "TH"
                        ' sets lIsTH.
                        If INXLR_VT > 0 Then
                            With sSheet.Range(RowIndex, 2, RowIndex, 9)
                                .NumberFormat = "General"
                                sSheet.Cells(RowIndex, 2).Formula = "='" & WSName_KLQT & "'!C" & INXLR_VT + 1
                                sSheet.Cells(RowIndex, 3).Formula = sSheet.Cells(RowIndex, 2).Formula
                                sSheet.Cells(RowIndex, 4).Formula = "='" & WSName_KLQT & "'!D" & INXLR_VT + 1
                                sSheet.Cells(RowIndex, 5).Formula = "='" & WSName_KLQT & "'!E" & INXLR_VT + 1
                            End With

                            sKey = BrameNix.Converts.ToStr(wsTL.Cells(INXLR_VT, 0).Value, "").Trim.ToUpper
                            lIsTH = (sKey = "TH")
                        End If

                        ' The work code, component text and unit are parsed out of their stored
                        ' cell strings and kept. They form this item's ChietTinh_CVMap key, which
                        ' is built at the next boundary or after the loop.
                        sCVKey = SortedRows(sI)("MSCV")
                        eC.FromStr(1, 1, sCVKey)
                        sCVKey = eC.Value
                        sCVKey_Pre = SortedRows(sI)("ThanhPhanHP")
                        eC.FromStr(1, 1, sCVKey_Pre)
                        sCVKey_Pre = eC.Value
                        sDVT = SortedRows(sI)("DVTinh")
                        eC.FromStr(1, 1, sDVT)
                        sDVT = eC.Value
                        RowIndex_NhomBuGia = -1

                    Case "CVChild"
                        ' The previous sheet row's G gets a white-font link to column M of the old
                        ' wsTL row. This is done before INXLR_VT is replaced, so the value is in
                        ' the cell but not visible.
                        If INXLR_VT > 0 Then
                            With sSheet.Cells(RowIndex - 1, 6)
                                .Formula = "='" & WSName_KLQT & "'!M" & (INXLR_VT + 1)
                                .Font.Color = System.Drawing.Color.White
                            End With
                        End If
                        CurrentTLRows = SortedRows(sI)("TLRows")
                        ' The child row looks up its own wsTL row and CurrentTLInx just as a CV
                        ' row does. It also links G to column M, with four decimals.
                        INXLR_VT = FindTLRow(SortedRows(sI), iHMIndex, CurrentTLRows, INXLR_VT, False)
                        CurrentTLInx = -1
                        If mExport_TienLuong.TienLuong_RowIndexConversionInv.ContainsKey(INXLR_VT) Then
                            sKey = mExport_TienLuong.TienLuong_RowIndexConversionInv(INXLR_VT)
                            Arr = Split(sKey, ">")
                            CurrentTLInx = BrameNix.Converts.ToInt(Arr(1), 0)
                        End If
                        If INXLR_VT > 0 Then
                            With sSheet.Range(RowIndex, 2, RowIndex, 9)
                                .NumberFormat = "General"
                                sSheet.Cells(RowIndex, 2).Formula = "='" & WSName_KLQT & "'!C" & INXLR_VT + 1
                                sSheet.Cells(RowIndex, 3).Formula = sSheet.Cells(RowIndex, 2).Formula
                                sSheet.Cells(RowIndex, 4).Formula = "='" & WSName_KLQT & "'!D" & INXLR_VT + 1
                                sSheet.Cells(RowIndex, 5).Formula = "='" & WSName_KLQT & "'!E" & INXLR_VT + 1
                                sSheet.Cells(RowIndex, 6).Formula = "='" & WSName_KLQT & "'!M" & INXLR_VT + 1
                                sSheet.Cells(RowIndex, 6).NumberFormat = "###,##0.0000"
                            End With
                        End If

                        ' The price in H comes from DonGia. A stored formula is rebased to the
                        ' sheet row; otherwise the stored value is written behind "=". An empty
                        ' result becomes "0", and a missing "=" is added before the formula is
                        ' set.
                        eC = New WelroVan.Range(1, 1, BrameNix.Converts.ToStr(SortedRows(sI)("DonGia"), ""))
                        sKey = eC.Formula
                        If sKey <> "" Then
                            sKey = RelocateFormula(sKey, SortedRows(sI)("RowIndex"), RowIndex)
                        Else
                            sKey = "=" & eC.Value
                        End If
                        If sKey = "" Then sKey = "0"

                        If Not sKey.StartsWith("=") Then sKey = "=" & sKey
                        sSheet.Cells(RowIndex, 7).Formula = sKey
                        ' "z" becomes the one-based row, so zero-based row 50 gives
                        ' "=PRODUCT(G51;H51;I51)". The argument separator ";" is used the same way
                        ' in every formula built here.
                        sSheet.Cells(RowIndex, 9).Formula = ("=PRODUCT(Gz;Hz;Iz)").Replace("z", RowIndex + 1)

                        With sSheet.Range(RowIndex, 0, RowIndex, 9).Font
                            .Color = AppMain.Color_CVTongHop_Child
                            .Name = MiraLio.mFonts.Font_CVTongHop_Child.Name
                            .Size = MiraLio.mFonts.Font_CVTongHop_Child.Size
                            .Bold = MiraLio.mFonts.Font_CVTongHop_Child.Bold
                            .Italic = MiraLio.mFonts.Font_CVTongHop_Child.Italic
                            .Underline = MiraLio.mFonts.Font_CVTongHop_Child.Underline
                        End With

                    Case "NhomVL", "NhomVLC", "NhomVLP", "NhomNC", "NhomM"
                        ' Each group header closes the group before it, using the previous row's
                        ' key, and opens a new group starting at this row. CurrentNhomVTBeginRow +
                        ' 2 is later the A1 row of the group's first item.
                        EndNhomVT(WS, sNhomKey_Pre, CurrentNhomVTBeginRow, RowIndex)
                        CurrentNhomVTBeginRow = RowIndex

                        sSheet.Range(RowIndex, 0, RowIndex, 9).Font.Color = System.Drawing.Color.Blue

                        Select Case sNhomKey
                            Case "NhomVL"
                                CurrentNhomKey = "NhomVL"
                                ' A grid total of the form "=SUM(Ja:Jb)" is rebased only when a is
                                ' the A1 row right after the header in the grid (CurrentVT_INXLR_M
                                ' + 2) and b is not smaller. With the header at grid row 10 and
                                ' sheet row 50, "=SUM(J12:J15)" is reduced to "12:15" and written
                                ' to the header's own J as "=SUM(J52:J55)". Any other formula
                                ' shape keeps the copied value.
                                eC = New WelroVan.Range(1, 1, BrameNix.Converts.ToStr(SortedRows(sI)("ThanhTien"), ""))
                                sKey = eC.Formula
                                If sKey.StartsWith("=SUM(J") Then
                                    sKey = sKey.Replace("=SUM(J", "")
                                    sKey = sKey.Replace(":J", ":")
                                    sKey = sKey.Replace(")", "")
                                    Arr = Split(sKey, ":")
                                    If Arr.Length = 2 Then
                                        If BrameNix.Converts.ToDbl(Arr(0), 0) = CurrentVT_INXLR_M + 2 Then
                                            If MiraLio.Checks.IsNumber(Arr(0)) Then
                                                If MiraLio.Checks.IsNumber(Arr(1)) Then
                                                    If BrameNix.Converts.ToDbl(Arr(1), 0) >= BrameNix.Converts.ToDbl(Arr(0), 0) Then
                                                        sKey = String.Format("=SUM(J{0}:J{1})", BrameNix.Converts.ToDbl(Arr(0), 0) + RowIndex - CurrentVT_INXLR_M, BrameNix.Converts.ToDbl(Arr(1), 0) + RowIndex - CurrentVT_INXLR_M)
                                                        WS.Cells("J" & (RowIndex + 1).ToString).Formula = sKey
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                ' The group total is linked into wsTL column N, with O, P and Q
                                ' used for the other groups. This is skipped when the work has no
                                ' row there or the next row's component text ends with "theo đơn
                                ' giá". The lookup of sI + 1
                                ' expects a row after every group header.
                                If TuDongTinhLaiDonGia_VL AndAlso INXLR_VT > 0 Then
                                    sKey = SortedRows(sI + 1)("ThanhPhanHP")
                                    eC = New WelroVan.Range(1, 1, sKey)
                                    sKey = BrameNix.Converts.ToStr(eC.Value, "")
                                    If Not sKey.EndsWith("theo đơn giá") Then
                                        wsTL.Cells(INXLR_VT, 13).Formula = "='Chiết tính'!J" & (RowIndex + 1).ToString
                                    End If
                                End If

                            ' Same rebasing as NhomVL, and the same wsTL column 13 link under
                            ' TuDongTinhLaiDonGia_VL.
                            Case "NhomVLC"
                                CurrentNhomKey = "NhomVLC"
                                eC = New WelroVan.Range(1, 1, BrameNix.Converts.ToStr(SortedRows(sI)("ThanhTien"), ""))
                                sKey = eC.Formula
                                If sKey.StartsWith("=SUM(J") Then
                                    sKey = sKey.Replace("=SUM(J", "")
                                    sKey = sKey.Replace(":J", ":")
                                    sKey = sKey.Replace(")", "")
                                    Arr = Split(sKey, ":")
                                    If Arr.Length = 2 Then
                                        If BrameNix.Converts.ToDbl(Arr(0), 0) = CurrentVT_INXLR_M + 2 Then
                                            If MiraLio.Checks.IsNumber(Arr(0)) Then
                                                If MiraLio.Checks.IsNumber(Arr(1)) Then
                                                    If BrameNix.Converts.ToDbl(Arr(1), 0) >= BrameNix.Converts.ToDbl(Arr(0), 0) Then
                                                        sKey = String.Format("=SUM(J{0}:J{1})", BrameNix.Converts.ToDbl(Arr(0), 0) + RowIndex - CurrentVT_INXLR_M, BrameNix.Converts.ToDbl(Arr(1), 0) + RowIndex - CurrentVT_INXLR_M)
                                                        WS.Cells("J" & (RowIndex + 1).ToString).Formula = sKey
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                If TuDongTinhLaiDonGia_VL AndAlso INXLR_VT > 0 Then
                                    sKey = SortedRows(sI + 1)("ThanhPhanHP")
                                    eC = New WelroVan.Range(1, 1, sKey)
                                    sKey = BrameNix.Converts.ToStr(eC.Value, "")
                                    If Not sKey.EndsWith("theo đơn giá") Then
                                        wsTL.Cells(INXLR_VT, 13).Formula = "='Chiết tính'!J" & (RowIndex + 1).ToString
                                    End If
                                End If

                            ' No SUM rebasing is done for this group. Only the wsTL link is
                            ' written, into column 14 under TuDongTinhLaiDonGia_VLp, with the same
                            ' "theo đơn giá" exception.
                            Case "NhomVLP"
                                CurrentNhomKey = "NhomVLP"
                                If TuDongTinhLaiDonGia_VLp AndAlso INXLR_VT > 0 Then
                                    sKey = SortedRows(sI + 1)("ThanhPhanHP")
                                    eC = New WelroVan.Range(1, 1, sKey)
                                    sKey = BrameNix.Converts.ToStr(eC.Value, "")
                                    If Not sKey.EndsWith("theo đơn giá") Then
                                        wsTL.Cells(INXLR_VT, 14).Formula = "='Chiết tính'!J" & (RowIndex + 1).ToString
                                    End If
                                End If

                            ' Same rebasing. The wsTL link goes into column 15 under
                            ' TuDongTinhLaiDonGia_NC.
                            Case "NhomNC"
                                CurrentNhomKey = "NhomNC"
                                eC = New WelroVan.Range(1, 1, BrameNix.Converts.ToStr(SortedRows(sI)("ThanhTien"), ""))
                                sKey = eC.Formula
                                If sKey.StartsWith("=SUM(J") Then
                                    sKey = sKey.Replace("=SUM(J", "")
                                    sKey = sKey.Replace(":J", ":")
                                    sKey = sKey.Replace(")", "")
                                    Arr = Split(sKey, ":")
                                    If Arr.Length = 2 Then
                                        If BrameNix.Converts.ToDbl(Arr(0), 0) = CurrentVT_INXLR_M + 2 Then
                                            If MiraLio.Checks.IsNumber(Arr(0)) Then
                                                If MiraLio.Checks.IsNumber(Arr(1)) Then
                                                    If BrameNix.Converts.ToDbl(Arr(1), 0) >= BrameNix.Converts.ToDbl(Arr(0), 0) Then
                                                        sKey = String.Format("=SUM(J{0}:J{1})", BrameNix.Converts.ToDbl(Arr(0), 0) + RowIndex - CurrentVT_INXLR_M, BrameNix.Converts.ToDbl(Arr(1), 0) + RowIndex - CurrentVT_INXLR_M)
                                                        WS.Cells("J" & (RowIndex + 1).ToString).Formula = sKey
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                If TuDongTinhLaiDonGia_NC AndAlso INXLR_VT > 0 Then
                                    sKey = SortedRows(sI + 1)("ThanhPhanHP")
                                    eC = New WelroVan.Range(1, 1, sKey)
                                    sKey = BrameNix.Converts.ToStr(eC.Value, "")
                                    If Not sKey.EndsWith("theo đơn giá") Then
                                        wsTL.Cells(INXLR_VT, 15).Formula = "='Chiết tính'!J" & (RowIndex + 1).ToString
                                    End If
                                End If

                            Case "NhomM"
                                CurrentNhomKey = "NhomM"
                                ' The three machine price part strings are emptied here, so BuGia
                                ' rows only sum the machine items of this group.
                                RowIndex_NhomBuGia = -1
                                ChiTietNguyenGia = ""
                                ChiTietGiaNC = ""
                                ChiTietNhienLieu = ""
                                eC = New WelroVan.Range(1, 1, BrameNix.Converts.ToStr(SortedRows(sI)("ThanhTien"), ""))
                                sKey = eC.Formula
                                If sKey.StartsWith("=SUM(J") Then
                                    sKey = sKey.Replace("=SUM(J", "")
                                    sKey = sKey.Replace(":J", ":")
                                    sKey = sKey.Replace(")", "")
                                    Arr = Split(sKey, ":")
                                    If Arr.Length = 2 Then
                                        If BrameNix.Converts.ToDbl(Arr(0), 0) = CurrentVT_INXLR_M + 2 Then
                                            If MiraLio.Checks.IsNumber(Arr(0)) Then
                                                If MiraLio.Checks.IsNumber(Arr(1)) Then
                                                    If BrameNix.Converts.ToDbl(Arr(1), 0) >= BrameNix.Converts.ToDbl(Arr(0), 0) Then
                                                        sKey = String.Format("=SUM(J{0}:J{1})", BrameNix.Converts.ToDbl(Arr(0), 0) + RowIndex - CurrentVT_INXLR_M, BrameNix.Converts.ToDbl(Arr(1), 0) + RowIndex - CurrentVT_INXLR_M)
                                                        WS.Cells("J" & (RowIndex + 1).ToString).Formula = sKey
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                ElseIf sKey.StartsWith("=J") And (Not sKey.Contains("+")) And (Not sKey.Contains("-")) _
                                    And (Not sKey.Contains("*")) And (Not sKey.Contains("/")) Then
                                    '20130408_Phân tích đơn giá trên máy
                                    sKey = sKey.Substring(2)
                                    ' Besides a SUM, a lone reference with no arithmetic sign is
                                    ' rebased. With the header at grid row 10 and sheet row 50,
                                    ' "=J12" becomes "=J52". The rest after "=J" must be an
                                    ' integer, or the copied value stays.
                                    If MiraLio.Checks.IsInt(sKey) Then
                                        sKey = "=J" & BrameNix.Converts.ToDbl(sKey, 0) + RowIndex - CurrentVT_INXLR_M
                                        WS.Cells("J" & (RowIndex + 1).ToString).Formula = sKey
                                    End If
                                End If
                                ' The machine group total is linked into wsTL column 16 under
                                ' TuDongTinhLaiDonGia_May, unless the next row ends with "theo đơn
                                ' giá".
                                If TuDongTinhLaiDonGia_May AndAlso INXLR_VT > 0 Then
                                    sKey = SortedRows(sI + 1)("ThanhPhanHP")
                                    eC = New WelroVan.Range(1, 1, sKey)
                                    sKey = BrameNix.Converts.ToStr(eC.Value, "")
                                    If Not sKey.EndsWith("theo đơn giá") Then
                                        wsTL.Cells(INXLR_VT, 16).Formula = "='Chiết tính'!J" & (RowIndex + 1).ToString
                                    End If
                                End If
                        End Select
                        ' After every group header the percentage builder and the percentage-row
                        ' marker start empty. The header's column F text is registered as a symbol
                        ' for its row.
                        CongThucPhanTramCP = ""
                        GridChietTinh_Nguyenlieu_RowIndex = -1
                        Dim sNhomTen As String = BrameNix.Converts.ToStr(sSheet.Cells(RowIndex, 5).Value, "")
                        If sNhomTen <> "" AndAlso Not KyHieu_RowIndexMap.ContainsKey(sNhomTen) Then KyHieu_RowIndexMap.Add(sNhomTen, RowIndex)
                        RowIndex_NhomBuGia = -1

                    Case "VT"
                        GiaRowInx = -1
                        ' G links to column G of the PTVT row that FindPTVTRow finds. When there
                        ' is none, G is coloured as an error unless the work item is "TH" or the
                        ' raw stored ThanhPhanHP string contains "theo đơn giá".
                        iPTVTRow = FindPTVTRow(SortedRows(sI), iHMIndex, INXLR_VT)
                        If iPTVTRow > 0 Then
                            sSheet.Cells(RowIndex, 6).Formula = "=PTVT!G" & (iPTVTRow + 1).ToString
                        ElseIf Not lIsTH AndAlso Not BrameNix.Converts.ToStr(SortedRows(sI)("ThanhPhanHP"), "").Contains("theo đơn giá") Then
                            sSheet.Cells(RowIndex, 6).Interior.Color = AppMain.ErrorCellColor
                        End If
                        sSheet.Cells(RowIndex, 6).NumberFormat = "###,##0.0000"
                        Dim sKeyHS As String = ""
                        Dim bDoiGia As Boolean = False
                        'Nếu tỷ lệ công nhân mà <> 1 thì dùng đơn giá = lấy bên ngoài
                        If sSheet.Cells(RowIndex, 8).Value <> 1 Then
                            Try
                                If BrameNix.Converts.ToDbl(wsTL.Cells(INXLR_VT, 21).Value, 0) <> BrameNix.Converts.ToDbl(sSheet.Cells(RowIndex, 8).Value, 0) Then bDoiGia = True
                            Catch ex As Exception
                            End Try
                        End If
                        bDoiGia = False
                        If sKey2.StartsWith("Z") And sKey2.EndsWith("999") Then
                            sSheet.Cells(RowIndex, 8).Formula = "='" & WSName_KLQT & "'!" & IIf(CurrentNhomKey = "NhomM", "X", IIf(CurrentNhomKey = "NhomNC", "W", "V")) & (INXLR_VT + 1).ToString
                            sSheet.Cells(RowIndex, 7).Formula = "=(0)/100"
                            If CongThucPhanTramCP.Length >= 2 Then
                                sSheet.Cells(RowIndex, 7).Formula = "=(" & CongThucPhanTramCP.Substring(1) & ")/100"
                            End If
                            GridChietTinh_Nguyenlieu_RowIndex = RowIndex
                            sKeyHS = sSheet.Cells(RowIndex, 8).Formula
                            sKeyHS = sKeyHS.Substring(1)
                            sKeyHS = "=IF(" & sKeyHS & "<>0;SUM(Jz1:Jz2)/100/" & sKeyHS & ";0)"
                            ' The sum is written only when at least one item row lies between the
                            ' group header and this row. Otherwise the percentage built from
                            ' CongThucPhanTramCP stays in place.
                            If CurrentNhomVTBeginRow + 2 <= RowIndex Then
                                sKeyHS = sKeyHS.Replace("z1", CurrentNhomVTBeginRow + 2)
                                sKeyHS = sKeyHS.Replace("z2", RowIndex)
                                sSheet.Cells(RowIndex, 7).Formula = sKeyHS
                            End If
                        Else
                            ' Every ordinary item adds its own term, even when its price is linked
                            ' below: zero-based row 52 adds "+G53*H53".
                            CongThucPhanTramCP += ("+Gz*Hz".Replace("z", RowIndex + 1))
                            sKey = SortedRows(sI)("ThanhPhanHP")
                            eC.FromStr(1, 1, sKey)
                            ' Items priced "theo đơn giá" take H from the WSName_KLQT sheet: Q for
                            ' machine, P for labour, O for NhomVLP, and N for NhomVL and NhomVLC.
                            ' These are the same column letters that the group headers fill in
                            ' wsTL. Nothing is linked without a wsTL row or when the group key
                            ' matches none of these.
                            If CStr(eC.Value).ToLower.Contains("theo đơn giá") Then

                                If INXLR_VT > 0 Then
                                    If CurrentNhomKey = "NhomM" Then
                                        sSheet.Cells(RowIndex, 7).Formula = "='" & WSName_KLQT & "'!Q" & (INXLR_VT + 1).ToString
                                    ElseIf CurrentNhomKey = "NhomNC" Then
                                        sSheet.Cells(RowIndex, 7).Formula = "='" & WSName_KLQT & "'!P" & (INXLR_VT + 1).ToString

                                    ElseIf CurrentNhomKey = "NhomVLP" Then
                                        sSheet.Cells(RowIndex, 7).Formula = "='" & WSName_KLQT & "'!O" & (INXLR_VT + 1).ToString
                                    ElseIf CurrentNhomKey = "NhomVL" Or CurrentNhomKey = "NhomVLC" Then
                                        sSheet.Cells(RowIndex, 7).Formula = "='" & WSName_KLQT & "'!N" & (INXLR_VT + 1).ToString
                                    End If
                                End If
                            Else
                                If CurrentNhomKey = "NhomM" Then
                                    GiaRowInx = FindMRow(SortedRows(sI), iHMIndex)
                                    If GiaRowInx > 0 Then
                                        ' E shows " - " followed by the name in column E of the
                                        ' price row, and F takes the unit from column F.
                                        sSheet.Cells(RowIndex, 4).Formula = "="" - "" & 'Giá Máy'!E" & (GiaRowInx + 1).ToString
                                        sSheet.Cells(RowIndex, 5).Formula = "='Giá Máy'!F" & (GiaRowInx + 1).ToString
                                        ' The price mode picks the column. "GiaGoc" and "GiaTB"
                                        ' read CotGiaM. The "CLGiaHT_…" modes subtract G or H from
                                        ' it. "CLGiaTB_GiaGoc" is H minus G. Any other mode reads
                                        ' J or O, depending on CoBuGiaCM.
                                        Select Case GridChietTinh_GiaVTTheo
                                            Case "GiaGoc", "GiaTB"
                                                sSheet.Cells(RowIndex, 7).Formula = "='Giá Máy'!" & CotGiaM & (GiaRowInx + 1).ToString

                                            Case "CLGiaHT_GiaGoc"
                                                sSheet.Cells(RowIndex, 7).Formula = "='Giá Máy'!" & CotGiaM & (GiaRowInx + 1).ToString & "-'Giá Máy'!G" & (GiaRowInx + 1).ToString

                                            Case "CLGiaHT_GiaTB"
                                                sSheet.Cells(RowIndex, 7).Formula = "='Giá Máy'!" & CotGiaM & (GiaRowInx + 1).ToString & "-'Giá Máy'!H" & (GiaRowInx + 1).ToString
                                            Case "CLGiaTB_GiaGoc"
                                                sSheet.Cells(RowIndex, 7).Formula = "='Giá Máy'!H" & (GiaRowInx + 1).ToString & "-'Giá Máy'!G" & (GiaRowInx + 1).ToString
                                            Case Else
                                                sSheet.Cells(RowIndex, 7).Formula = "='Giá Máy'!" & IIf(CoBuGiaCM, "J", "O") & (GiaRowInx + 1).ToString
                                        End Select

                                    Else
                                        ' Without a price row only H is coloured as an error. E
                                        ' and F keep the values copied from the grid.
                                        sSheet.Cells(RowIndex, 7).Interior.Color = AppMain.ErrorCellColor
                                    End If
                                ElseIf CurrentNhomKey = "NhomNC" Then
                                    GiaRowInx = FindNCRow(SortedRows(sI), iHMIndex)
                                    If GiaRowInx > 0 Then
                                        sSheet.Cells(RowIndex, 4).Formula = "="" - "" & 'Giá NC'!E" & (GiaRowInx + 1).ToString
                                        sSheet.Cells(RowIndex, 5).Formula = "='Giá NC'!F" & (GiaRowInx + 1).ToString
                                        ' Same choice for labour, except that the default mode
                                        ' reads CotGiaNC.
                                        Select Case GridChietTinh_GiaVTTheo
                                            Case "GiaGoc", "GiaTB"
                                                sSheet.Cells(RowIndex, 7).Formula = "='Giá NC'!" & CotGiaNC & (GiaRowInx + 1).ToString

                                            Case "CLGiaHT_GiaGoc"
                                                sSheet.Cells(RowIndex, 7).Formula = "='Giá NC'!" & CotGiaNC & (GiaRowInx + 1).ToString & "-'Giá NC'!G" & (GiaRowInx + 1).ToString

                                            Case "CLGiaHT_GiaTB"
                                                sSheet.Cells(RowIndex, 7).Formula = "='Giá NC'!" & CotGiaNC & (GiaRowInx + 1).ToString & "-'Giá NC'!H" & (GiaRowInx + 1).ToString
                                            Case "CLGiaTB_GiaGoc"
                                                sSheet.Cells(RowIndex, 7).Formula = "='Giá NC'!H" & (GiaRowInx + 1).ToString & "-'Giá NC'!G" & (GiaRowInx + 1).ToString
                                            Case Else
                                                sSheet.Cells(RowIndex, 7).Formula = "='Giá NC'!" & CotGiaNC & (GiaRowInx + 1).ToString
                                        End Select

                                    Else
                                        sSheet.Cells(RowIndex, 7).Interior.Color = AppMain.ErrorCellColor
                                    End If
                                ElseIf CurrentNhomKey.StartsWith("NhomVL") Then

                                    ' "StartsWith" takes in NhomVL, NhomVLC and NhomVLP. For
                                    ' materials the average-price column is J rather than H in the
                                    ' "CLGiaHT_GiaTB" and "CLGiaTB_GiaGoc" differences.
                                    GiaRowInx = FindVLRow(SortedRows(sI), iHMIndex)
                                    If GiaRowInx > 0 Then
                                        sSheet.Cells(RowIndex, 4).Formula = "="" - "" & 'Giá VL'!E" & (GiaRowInx + 1).ToString
                                        sSheet.Cells(RowIndex, 5).Formula = "='Giá VL'!F" & (GiaRowInx + 1).ToString

                                        Select Case GridChietTinh_GiaVTTheo
                                            Case "GiaGoc", "GiaTB"
                                                If bDoiGia Then
                                                    sSheet.Cells(RowIndex, 7).Formula = "='Giá VL'!J" & (GiaRowInx + 1).ToString
                                                Else
                                                    sSheet.Cells(RowIndex, 7).Formula = "='Giá VL'!" & CotGiaVL & (GiaRowInx + 1).ToString
                                                End If

                                            Case "CLGiaHT_GiaGoc"
                                                sSheet.Cells(RowIndex, 7).Formula = "='Giá VL'!" & CotGiaVL & (GiaRowInx + 1).ToString & "-'Giá VL'!G" & (GiaRowInx + 1).ToString

                                            Case "CLGiaHT_GiaTB"
                                                sSheet.Cells(RowIndex, 7).Formula = "='Giá VL'!" & CotGiaVL & (GiaRowInx + 1).ToString & "-'Giá VL'!J" & (GiaRowInx + 1).ToString
                                            Case "CLGiaTB_GiaGoc"
                                                sSheet.Cells(RowIndex, 7).Formula = "='Giá VL'!J" & (GiaRowInx + 1).ToString & "-'Giá VL'!G" & (GiaRowInx + 1).ToString
                                            Case Else
                                                If bDoiGia Then
                                                    sSheet.Cells(RowIndex, 7).Formula = "='Giá VL'!J" & (GiaRowInx + 1).ToString
                                                Else
                                                    sSheet.Cells(RowIndex, 7).Formula = "='Giá VL'!" & CotGiaVL & (GiaRowInx + 1).ToString
                                                End If

                                        End Select

                                    Else
                                        sSheet.Cells(RowIndex, 7).Interior.Color = AppMain.ErrorCellColor
                                    End If

                                End If
                                If CurrentNhomKey.StartsWith("NhomVL") And bDoiGia Then
                                    If bDoiGia Then
                                        sKeyHS = "='" & WSName_KLQT & "'!" & IIf(CurrentNhomKey = "NhomM", "X", IIf(CurrentNhomKey = "NhomNC", "W", "V")) & (INXLR_VT + 1).ToString
                                        sKeyHS = sKeyHS & "*'Giá VL'!K" & (GiaRowInx + 1).ToString
                                    End If
                                    sSheet.Cells(RowIndex, 8).Formula = sKeyHS
                                Else
                                    sSheet.Cells(RowIndex, 8).Formula = "='" & WSName_KLQT & "'!" & IIf(CurrentNhomKey = "NhomM", "X", IIf(CurrentNhomKey = "NhomNC", "W", "V")) & (INXLR_VT + 1).ToString
                                End If
                            End If

                        End If
                        If bDoiGia Then
                            sSheet.Cells(RowIndex, 9).Formula = ("=Gz*Hz*Iz").Replace("z", RowIndex + 1)
                        Else
                            sSheet.Cells(RowIndex, 9).Formula = ("=PRODUCT(Gz;Hz;Iz)").Replace("z", RowIndex + 1)
                        End If

                        If CurrentNhomKey = "NhomM" AndAlso GiaRowInx > 0 Then
                            ChiTietNguyenGia += ("+PRODUCT(Gz;Iz;'Giá Máy'!K" & (GiaRowInx + 1).ToString & ")").Replace("z", RowIndex + 1)
                            ChiTietGiaNC += ("+PRODUCT(Gz;Iz;'Giá Máy'!L" & (GiaRowInx + 1).ToString & ")").Replace("z", RowIndex + 1)
                            ChiTietNhienLieu += ("+PRODUCT(Gz;Iz;'Giá Máy'!M" & (GiaRowInx + 1).ToString & ")").Replace("z", RowIndex + 1)
                        End If
                        RowIndex_NhomBuGia = -1

                    ' The lower-cased E text picks one running sum. "nguyên giá" is tested first,
                    ' then "lái", then "nhiên liệu". Substring(1) drops the leading "+" of the
                    ' sum, and an empty sum leaves J as copied.
                    Case "BuGia"
                        sKey = BrameNix.Converts.ToStr(sSheet.Cells(RowIndex, 4).Value, "")
                        If sKey <> "" Then
                            sKey = sKey.ToLower
                            If sKey.Contains("nguyên giá") Then
                                If ChiTietNguyenGia <> "" Then
                                    sSheet.Cells(RowIndex, 9).Formula = "=" & ChiTietNguyenGia.Substring(1)
                                End If
                            ElseIf sKey.Contains("lái") Then
                                If ChiTietGiaNC <> "" Then
                                    sSheet.Cells(RowIndex, 9).Formula = "=" & ChiTietGiaNC.Substring(1)
                                End If
                            ElseIf sKey.Contains("nhiên liệu") AndAlso ChiTietNhienLieu <> "" Then
                                sSheet.Cells(RowIndex, 9).Formula = "=" & ChiTietNhienLieu.Substring(1)
                            End If
                        End If

                        ' While a marker is open, each BuGia row rewrites the marker's J as a SUM
                        ' from the row after the marker through itself, so the last BuGia row
                        ' settles the range. With the marker at zero-based row 60 and BuGia rows
                        ' at 61 and 62, it ends as "=SUM(J62:J63)".
                        If RowIndex_NhomBuGia > 0 Then
                            Dim ChenhLechTHMFormula As String = ""
                            Dim NC14 As Integer

                            If GridChietTinh_Nguyenlieu_RowIndex > 0 Then
                                If mExport_THM.THM_CVMap.ContainsKey(iHMIndex & ">" & sCVKey & ">" & CurrentTLInx) Then
                                    NC14 = mExport_THM.THM_CVMap(iHMIndex & ">" & sCVKey & ">" & CurrentTLInx)
                                    If NC14 > 0 Then
                                        ChenhLechTHMFormula = "+PRODUCT(G" & (GridChietTinh_Nguyenlieu_RowIndex + 1).ToString & ";I" & (GridChietTinh_Nguyenlieu_RowIndex + 1).ToString & ";THM!Xz-THM!Rz".Replace("z", NC14 + 1) & ")"
                                    End If
                                End If
                            End If
                            sSheet.Cells(RowIndex_NhomBuGia, 9).Formula = "=SUM(J" & (RowIndex_NhomBuGia + 2).ToString & ":J" & (RowIndex + 1).ToString & ")" & ChenhLechTHMFormula
                        End If

                    Case "NhomBuGia1"
                        ' Opens the marker and fills its own J from the E text with the THM term
                        ' appended. Any BuGia rows that follow overwrite this J with their SUM.
                        RowIndex_NhomBuGia = RowIndex
                        sKey = BrameNix.Converts.ToStr(sSheet.Cells(RowIndex, 4).Value, "")
                        If sKey <> "" Then
                            Dim ChenhLechTHMFormula As String = ""
                            Dim NC14 As Integer

                            If GridChietTinh_Nguyenlieu_RowIndex > 0 Then
                                If mExport_THM.THM_CVMap.ContainsKey(iHMIndex & ">" & sCVKey & ">" & CurrentTLInx) Then
                                    NC14 = mExport_THM.THM_CVMap(iHMIndex & ">" & sCVKey & ">" & CurrentTLInx)
                                    If NC14 > 0 Then
                                        ChenhLechTHMFormula = "+PRODUCT(G" & (GridChietTinh_Nguyenlieu_RowIndex + 1).ToString & ";I" & (GridChietTinh_Nguyenlieu_RowIndex + 1).ToString & ";THM!Xz-THM!Rz".Replace("z", NC14 + 1) & ")"
                                    End If
                                End If
                            End If
                            sKey = sKey.ToLower
                            If sKey.Contains("nguyên giá") Then
                                If ChiTietNguyenGia <> "" Then
                                    sSheet.Cells(RowIndex, 9).Formula = "=" & ChiTietNguyenGia.Substring(1) & ChenhLechTHMFormula
                                End If
                            ElseIf sKey.Contains("lái") Then
                                If ChiTietGiaNC <> "" Then
                                    sSheet.Cells(RowIndex, 9).Formula = "=" & ChiTietGiaNC.Substring(1) & ChenhLechTHMFormula
                                End If
                            ElseIf sKey.Contains("nhiên liệu") AndAlso ChiTietNhienLieu <> "" Then
                                sSheet.Cells(RowIndex, 9).Formula = "=" & ChiTietNhienLieu.Substring(1) & ChenhLechTHMFormula
                            End If
                        End If

                    Case "NhomBuGia"
                        ' Only opens the marker; its J keeps the copied value until a BuGia row
                        ' writes the SUM.
                        RowIndex_NhomBuGia = RowIndex

                    Case "HSCP:hsTTPK"
                        ' Ends the item section. An open group is closed only when the previous
                        ' row was an item or an hsBG/hsPCKV row, and the empty CurrentNhomKey
                        ' means later item rows match no price sheet branch.
                        If sNhomKey_Pre = "VT" Or sNhomKey_Pre.StartsWith("HSCP:hsBG") Or sNhomKey_Pre.StartsWith("HSCP:hsPCKV") Then
                            EndNhomVT(WS, sNhomKey_Pre, CurrentNhomVTBeginRow, RowIndex)
                        End If
                        CurrentNhomVTBeginRow = -1
                        RowIndex_NhomBuGia = -1
                        CurrentNhomKey = ""
                        ChiTietNguyenGia = "" : ChiTietGiaNC = "" : ChiTietNhienLieu = ""
                        ' Percent text in G gets its commas turned into dots, and the row is
                        ' listed once in PercentageRows.
                        sKey = sSheet.Cells(RowIndex, 6).Value
                        If sKey IsNot Nothing AndAlso (sKey.Contains("%")) Then
                            sSheet.Cells(RowIndex, 6).Value = sKey.Replace(",", ".")
                        End If
                        If Not PercentageRows.Contains(RowIndex) Then PercentageRows.Add(RowIndex)
                        eC = New WelroVan.Range(BrameNix.Converts.ToStr(SortedRows(sI)(9), ""))
                        ' "=" is prepended and a doubled "==" is collapsed, so a rebased formula
                        ' with or without a leading "=" ends up with exactly one.
                        sKey = "=" & RelocateFormula(eC.Formula, SortedRows(sI)("RowIndex"), RowIndex)
                        If Not sKey.StartsWith("=") Then
                            sKey = "=" & sKey
                        ElseIf sKey.StartsWith("==") Then
                            sKey = sKey.Substring(1)
                        End If
                        sSheet.Cells(RowIndex, 9).Formula = sKey

                        sKey = BrameNix.Converts.ToStr(sSheet.Cells(RowIndex, 5).Value, "")
                        If sKey <> "" AndAlso Not KyHieu_RowIndexMap.ContainsKey(sKey) Then KyHieu_RowIndexMap.Add(sKey, RowIndex)

                    Case "HSCP:hsRVL", "HSCP:hsRNC", "HSCP:hsKVNC", "HSCP:hsBGNC", "HSCP:hsRM", "HSCP:hsKVM", "HSCP:hsBGM", _
                         "TichCacHeSo:VL", "TichCacHeSo:VLC", "TichCacHeSo:VLp", "TichCacHeSo:VLP", "TichCacHeSo:NC", "TichCacHeSo:M"
                        ' H takes one of three sources. If the previous row is also a coefficient
                        ' row, H is that row's J ("=J" & RowIndex is the previous row in A1 form).
                        ' With an open BuGia marker, H sums from the group's first item through
                        ' the marker row itself. Otherwise it sums from the group's first item
                        ' down to the previous row.
                        If sNhomKey_Pre.StartsWith("HSCP:") Then
                            sSheet.Cells(RowIndex, 7).Formula = "=J" & RowIndex.ToString
                        ElseIf RowIndex_NhomBuGia > 0 Then
                            sSheet.Cells(RowIndex, 7).Formula = "=SUM(J" & (CurrentNhomVTBeginRow + 2).ToString & ":J" & (RowIndex_NhomBuGia + 1).ToString & ")"
                        Else
                            sSheet.Cells(RowIndex, 7).Formula = "=SUM(J" & (CurrentNhomVTBeginRow + 2).ToString & ":J" & RowIndex.ToString & ")"
                        End If
                        If sNhomKey.StartsWith("TichCacHeSo:") Then
                            Dim sHeSoKey As String = sNhomKey.Replace("TichCacHeSo:", "")
                            ' VLC and VLP, in any case, share the VL coefficient. For VL the only
                            ' factor is hsRVL, while other keys multiply their hsBG, hsR and hsKV
                            ' addresses from FindHeSoAddress.
                            If sHeSoKey.ToUpper = "VLC" Or sHeSoKey.ToUpper = "VLP" Then
                                sHeSoKey = "VL"
                            End If
                            If sHeSoKey = "VL" Then
                                sSheet.Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsR" & sHeSoKey, iHMIndex)
                            Else
                                sSheet.Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsBG" & sHeSoKey, iHMIndex) & "*" & FindHeSoAddress(WBV.ActiveWorkbook, "hsR" & sHeSoKey, iHMIndex) & "*" & FindHeSoAddress(WBV.ActiveWorkbook, "hsKV" & sHeSoKey, iHMIndex)
                            End If
                        Else
                            ' Substring(5) removes "HSCP:", so "HSCP:hsRNC" looks up "hsRNC".
                            sSheet.Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, sNhomKey.Substring(5), iHMIndex)
                        End If
                        sSheet.Cells(RowIndex, 9).Formula = ("=Hz*Iz").Replace("z", RowIndex + 1)

                    Case "TongCP"
                        sSheet.Range(RowIndex, 9).Formula = "=J" & (RowIndex - 1).ToString & "+J" & RowIndex.ToString
                        sKey = SortedRows(sI)("ThanhTien")
                        eC.FromStr(1, 1, sKey)
                        dThanhTien = BrameNix.Converts.ToDbl(eC.Value, 0)
                        ' The J formula that stays is the rebased grid formula, normalised to
                        ' exactly one leading "=" just as on hsTTPK rows.
                        eC = New WelroVan.Range(BrameNix.Converts.ToStr(SortedRows(sI)(9), ""))
                        sKey = RelocateFormula(eC.Formula, SortedRows(sI)("RowIndex"), RowIndex)
                        If Not sKey.StartsWith("=") Then
                            sKey = "=" & sKey
                        ElseIf sKey.StartsWith("==") Then
                            sKey = sKey.Substring(1)
                        End If
                        sSheet.Cells(RowIndex, 9).Formula = sKey

                        sKey = BrameNix.Converts.ToStr(sSheet.Cells(RowIndex, 5).Value, "")
                        If sKey <> "" AndAlso Not KyHieu_RowIndexMap.ContainsKey(sKey) Then KyHieu_RowIndexMap.Add(sKey, RowIndex)

                    Case "CPTrucTiep"
                        ' An open group is closed only when the previous row was an item row.
                        If sNhomKey_Pre = "VT" Then
                            EndNhomVT(WS, sNhomKey_Pre, CurrentNhomVTBeginRow, RowIndex)
                        End If
                        eC = New WelroVan.Range(BrameNix.Converts.ToStr(SortedRows(sI)(9), ""))
                        Try
                            sKey = RelocateFormula(eC.Formula, SortedRows(sI)("RowIndex"), RowIndex)
                            If Not sKey.StartsWith("=") Then
                                sKey = "=" & sKey
                            End If
                            ' A bare "=" becomes "=0". When the formula cannot be set, a message
                            ' box shows its text and the loop goes on with the next step of this
                            ' row.
                            If sKey = "=" Then
                                sKey = "=0"
                            End If
                            sSheet.Cells(RowIndex, 9).Formula = sKey
                        Catch ex As Exception
                            MsgBox("Lỗi công thức CPTrucTiep: " & sKey)
                        End Try
                        sKey = BrameNix.Converts.ToStr(sSheet.Cells(RowIndex, 5).Value, "")
                        If sKey <> "" AndAlso Not KyHieu_RowIndexMap.ContainsKey(sKey) Then KyHieu_RowIndexMap.Add(sKey, RowIndex)

                    Case "HSCP:hsCPC"
                        ' Same percent-text and PercentageRows handling as hsTTPK, but the formula
                        ' only gets "=" added when it lacks one.
                        sKey = sSheet.Cells(RowIndex, 6).Value
                        If sKey IsNot Nothing AndAlso (sKey.Contains("%")) Then
                            sSheet.Cells(RowIndex, 6).Value = sKey.Replace(",", ".")
                        End If
                        If Not PercentageRows.Contains(RowIndex) Then PercentageRows.Add(RowIndex)

                        eC = New WelroVan.Range(BrameNix.Converts.ToStr(SortedRows(sI)(9), ""))
                        sKey = RelocateFormula(eC.Formula, SortedRows(sI)("RowIndex"), RowIndex)
                        If Not sKey.StartsWith("=") Then
                            sKey = "=" & sKey
                        End If
                        sSheet.Cells(RowIndex, 9).Formula = sKey

                        sKey = BrameNix.Converts.ToStr(sSheet.Cells(RowIndex, 5).Value, "")
                        If sKey <> "" AndAlso Not KyHieu_RowIndexMap.ContainsKey(sKey) Then KyHieu_RowIndexMap.Add(sKey, RowIndex)

                    Case Else
                        ' Any other "HSCP:" key gets the same percent handling. Here the symbol is
                        ' registered before J is written, and a failure while writing J is
                        ' ignored, leaving the copied value.
                        If sNhomKey.StartsWith("HSCP:") Then
                            sKey = sSheet.Cells(RowIndex, 6).Value
                            If sKey IsNot Nothing AndAlso (sKey.Contains("%")) Then
                                sSheet.Cells(RowIndex, 6).Value = sKey.Replace(",", ".")
                            End If
                            If Not PercentageRows.Contains(RowIndex) Then PercentageRows.Add(RowIndex)
                        End If
                        Dim sTen As String = BrameNix.Converts.ToStr(sSheet.Cells(RowIndex, 5).Value, "")
                        If sTen <> "" AndAlso Not KyHieu_RowIndexMap.ContainsKey(sTen) Then KyHieu_RowIndexMap.Add(sTen, RowIndex)

                        eC = New WelroVan.Range(BrameNix.Converts.ToStr(SortedRows(sI)(9), ""))
                        Try
                            sKey = "=" & RelocateFormula(eC.Formula, SortedRows(sI)("RowIndex"), RowIndex)
                            ' A "ghmc" row whose formula came out as "=0+0" instead adds the next
                            ' two rows: zero-based row 70 gets "=J72+J73".
                            If sTen.ToLower = "ghmc" AndAlso sKey = "=0+0" Then
                                sKey = String.Format("=J{0}+J{1}", RowIndex + 1 + 1, RowIndex + 2 + 1)
                            End If
                            sSheet.Cells(RowIndex, 9).Formula = sKey
                        Catch ex As Exception
                        End Try

                        ' The SUMCVTH key never includes the ordinal, whatever GopCacCongTacGiongNhau holds.
                        ' It points at this row's own J cell (RowIndex + 1), not at the previous
                        ' row.
                        If sNhomKey = "SUMCVTH" Then
                            sKey = SortedRows(sI)("ThanhTien")
                            eC.FromStr(1, 1, sKey)
                            dThanhTien = BrameNix.Converts.ToDbl(eC.Value, 0)
                            sKey = ChietTinh_CVMap_GetKey(iHMIndex, "", sCVKey, sCVKey_Pre, sDVT, dThanhTien, -1)
                            If Not ChietTinh_CVMap.ContainsKey(sKey) Then
                                ChietTinh_CVMap.Add(sKey, "J" & RowIndex + 1)
                            End If
                        End If
                End Select
                ' A "#" row ends the open work item: its range gets borders, D repeats C, and the
                ' row is bold at size 10. Clearing sNhomKey_Pre means the next row sees no
                ' previous group key.
                If BrameNix.Converts.ToStr(SortedRows(sI)("MSCV"), "") = "#" Then
                    If LineK_CVInx > 0 Then
                        SetBorders(sSheet.Range(LineK_CVInx, 0, RowIndex - 1, 9), SpreadsheetGear.BorderWeight.Hairline, SpreadsheetGear.LineStyle.Continuous)
                        sSheet.Range(LineK_CVInx, 0, RowIndex - 1, 9).VerticalAlignment = SpreadsheetGear.VAlign.Top
                    End If
                    sSheet.Cells(RowIndex, 3).Value = sSheet.Cells(RowIndex, 2).Value
                    SetBorders(sSheet.Range(RowIndex, 0, RowIndex, 9), SpreadsheetGear.BorderWeight.Hairline, SpreadsheetGear.LineStyle.Continuous)
                    With sSheet.Range(RowIndex, 0, RowIndex, 9).Font
                        .Bold = True
                        .Size = 10
                    End With
                    LineK_CVInx = -1 : sNhomKey_Pre = ""
                End If
                ' The single advance per data row keeps sheet rows aligned with the sorted grid
                ' rows.
                RowIndex += 1
            Next
            ' The last work item is registered with the last data row's column 9 amount. RowIndex
            ' is now one past the last written row, so "J" & RowIndex names that row: a last row
            ' at zero-based 80 gives "J81".
            If sCVKey <> "" Then

                eC = New WelroVan.Range(BrameNix.Converts.ToStr(SortedRows(SortedRows.Length - 1)(9), ""))
                dThanhTien = BrameNix.Converts.ToDbl(eC.Value, 0)
                If GopCacCongTacGiongNhau Then
                    sKey = ChietTinh_CVMap_GetKey(iHMIndex, "", sCVKey, sCVKey_Pre, sDVT, dThanhTien, -1)
                Else
                    sKey = ChietTinh_CVMap_GetKey(iHMIndex, iCL_STT, sCVKey, sCVKey_Pre, sDVT, dThanhTien, -1)
                End If
                If Not ChietTinh_CVMap.ContainsKey(sKey) Then
                    ChietTinh_CVMap.Add(sKey, "J" & RowIndex)
                End If
            End If
            If LineK_CVInx > 0 Then
                SetBorders(sSheet.Range(LineK_CVInx, 0, RowIndex - 1, 9), SpreadsheetGear.BorderWeight.Hairline, SpreadsheetGear.LineStyle.Continuous)
                sSheet.Range(LineK_CVInx, 0, RowIndex - 1, 9).VerticalAlignment = SpreadsheetGear.VAlign.Top
            End If
            ' The formatting covers A1 rows TH_BeginROwIndex + 6 to RowIndex, which is the block
            ' minus its first five rows, down to the last written row.
            sSheet.Range("B" & (TH_BeginROwIndex + 6).ToString & ":B" & RowIndex.ToString).HorizontalAlignment = SpreadsheetGear.HAlign.Center
            sSheet.Range("E" & (TH_BeginROwIndex + 6).ToString & ":E" & RowIndex.ToString).WrapText = True
            sSheet.Range("F" & (TH_BeginROwIndex + 6).ToString & ":F" & RowIndex.ToString).HorizontalAlignment = SpreadsheetGear.HAlign.Center

            sSheet.Range("G" & (TH_BeginROwIndex + 6).ToString & ":G" & RowIndex.ToString).HorizontalAlignment = SpreadsheetGear.HAlign.Right
            sSheet.Range("I" & (TH_BeginROwIndex + 6).ToString & ":I" & RowIndex.ToString).NumberFormat = "###,###,##0.0000"
            sSheet.Range("H" & (TH_BeginROwIndex + 6).ToString & ":H" & RowIndex.ToString).NumberFormat = "###,###,###,###,##0"
            sSheet.Range("J" & (TH_BeginROwIndex + 6).ToString & ":J" & RowIndex.ToString).NumberFormat = "###,###,###,###,##0"
            ' Column C is hidden. On linked work rows D holds the same formula as C, so the code
            ' still shows.
            sSheet.Range("C5").EntireColumn.Hidden = True

            '---Tìm những ô trống ở cột hệ số
            For iRow As Integer = TH_BeginROwIndex To RowIndex
                With sSheet.Cells("H" & (iRow + 1).ToString)
                    If BrameNix.Converts.ToDbl(.Value, 0) > 0 Then
                        sKey = BrameNix.Converts.ToStr(.Formula, "")
                        If sKey = "" Then
                            .Interior.Color = System.Drawing.Color.OrangeRed
                        ElseIf Not sKey.StartsWith("=") Then
                            .Interior.Color = System.Drawing.Color.OrangeRed
                        End If
                    End If
                End With
                With sSheet.Cells("J" & (iRow + 1).ToString)
                    If BrameNix.Converts.ToDbl(.Value, 0) > 0 Then
                        sKey = BrameNix.Converts.ToStr(.Formula, "")
                        If sKey = "" Then
                            .Interior.Color = System.Drawing.Color.OrangeRed
                        ElseIf Not sKey.StartsWith("=") Then
                            .Interior.Color = System.Drawing.Color.OrangeRed
                        End If
                    End If
                End With
            Next
            sSheet = Nothing
            ' The extra advance leaves one spare row after the block before returning True.
            RowIndex += 1
            Return True

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "mExport_ChietTinh.Write_ChietTinhTheoTHKPHM_HM", "", Nothing)
        End Try
    End Function

End Module
End Namespace
