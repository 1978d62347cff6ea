' Writes the breakdown table of one HM entry into a SpreadSheetGear worksheet from the DataTable
' stored under "Data14", turning stored cell strings into live formulas as it goes. Each data row
' is sorted into a case by its "Nhom" field, and that case decides which references to 'Tiên
' lượng', 'PTVT', 'Giá VL', 'Giá NC', 'Giá Máy' and 'THM' go into columns E to J. Locals carried
' across the loop track the open CV job, the open resource group, the open NhomBuGia block and the
' accumulated machine-price fragments, and the cases reset them in a set order. Shared maps
' (ChietTinh_CVMap, adressMaps, KyHieu_RowIndexMap, PercentageRows) and wsTL are filled or
' rewritten here. RowIndex is the caller's write cursor.
Imports ZenriRen
Imports BrameNix
Imports ElriNia.mdFiles

Imports SpreadSheetGear.Windows.Forms
Imports System.Data.OleDb

Imports MiraLio
Imports MiraLio.WelroVan

Imports RenreDex.Bang_Gia
Imports RenreDex.THKP
Imports RenreDex.SG.mSGFunctions

Namespace WeltaFen
    Partial Module mExport_ChietTinh
#Region "Chiết tính thuần hợp mức"

        ''' <summary>
        ''' RowIndex is passed ByRef and serves as the 0-based output row cursor. On success it ends
        ''' one row past the last written row plus one spacer row, so the caller can continue
        ''' writing directly below. WBV is used only to pass its ActiveWorkbook to FindHeSoAddress.
        ''' WS and WSfr refer to the same sheet.
        ''' </summary>
        Private Function Write_ChietTinh_HM_ChietTinhTheoTHKPHM(ByVal HMData As cHMData, ByVal iHMIndex As Integer, ByVal WBV As WorkbookView, ByVal WS As SpreadsheetGear.IWorksheet, ByRef RowIndex As Integer) As Boolean
            Try
                Dim WSfr As SpreadsheetGear.IWorksheet = WS
                'Dữ liệu cho chiết tính
                Dim Data As Data.DataTable = HMData.Datas("Data14")
                ' DatasInfos("Data14") is a ';'-separated option string. Index 0 is not read.
                ' Indexes 1 to 4 are boolean flags, index 5 is the price mode and index 6 is a
                ' boolean. For example "a;1;0;0;1;GiaTB;0" turns HienMSVT on, sets
                ' GridChietTinh_GiaVTTheo to "GiaTB" and turns GopCacCongTacGiongNhau off.
                Dim pDataInfos() As String = Split(CStr(HMData.DatasInfos("Data14")), ";")
                ' With fewer than five parts, none of the shared flags are touched, so they keep
                ' whatever values an earlier call left. The sixth and seventh parts are optional
                ' and are read only when present.
                If pDataInfos.Length >= 5 Then
                    CoPhanTichBuGia = Converts.ToBool(pDataInfos(1), True)
                    NhanHeSoTruocBuGiaCM = Converts.ToBool(pDataInfos(2), False)
                    ChiTinhCPVatTu = Converts.ToBool(pDataInfos(3), False)
                    HienMSVT = Converts.ToBool(pDataInfos(4), True)
                    If pDataInfos.Length >= 6 Then
                        GridChietTinh_GiaVTTheo = pDataInfos(5)
                    End If
                    If pDataInfos.Length >= 7 Then
                        GopCacCongTacGiongNhau = Converts.ToBool(pDataInfos(6), True)
                    End If
                End If
                '-Nếu không có dữ liệu thì thoát
                If Data Is Nothing Then
                    RowIndex += 1
                    Return False
                Else
                    If Data.Rows.Count = 0 Then
                        RowIndex += 1
                        Return False
                    End If
                End If

                ' Columns C and D are switched to text format before any value is written, so the
                ' codes copied into them are stored as text rather than parsed as numbers.
                WSfr.Range("C8:D8").EntireColumn.NumberFormat = "@"

                ' eRange is reused as a parser throughout. FromStr loads a stored cell string into
                ' it, and Value, Formula, font and alignment are then read back from it.
                Dim eRange As New WelroVan.Range(-1, -1, 0, 0)
                Dim value As String = ""
                Dim pHangMuc_ThanhPhanHP() As String
                Dim ThanhPhanHP As String = ""
                Dim PreviousThanhPhanHP As String = ""
                ' An empty filter with the sort "RowIndex" returns every row ordered by its stored
                ' source row. The case logic depends on that order, because group headers must
                ' come before their items and BuGia rows before the next group.
                Dim arrRows() As Data.DataRow = Data.Select("", "RowIndex")
                ' This is the first output row of this table. It is used for the larger title font
                ' and as the base of the final formatting and highlighting ranges.
                Dim NhomStartRowIndex As Integer = RowIndex
                ' This is the first row of the current CV job block, used to draw its borders when
                ' the block closes. -1 means no block is open. The checks use "> 0", so row 0 also
                ' counts as closed.
                Dim BMStartRowIndex As Integer = -1
                Dim x As Integer = -1
                Dim MaCongViec As String = ""
                Dim TenCongViec As String = ""
                Dim DonViTinh As String = ""
                Dim KL As Double
                ' This is the output row of the currently open resource group header (NhomVL,
                ' NhomNC, NhomM…). Item sums run from the row after it, which is the 1-based row
                ' ThhpStartRowIndex + 2.
                Dim GridChietTinh_ThhpStartRowIndex As Integer = -1
                ' This holds the kind of the most recent group header. VT rows use it to pick the
                ' price sheet and the 'Tiên lượng' coefficient column (V, W or X).
                Dim GridChietTinh_NhomPreviousTPHP As String = "VL"
                Dim iBangGiaRow As Integer = -1
                Dim iPTVTRow As Integer = -1
                Dim TLRows As String = ""
                ' This is the 0-based row in wsTL ('Tiên lượng') of the job now being written, as
                ' returned by FindTLRow. Values of 0 or below disable every cross-sheet link to
                ' that sheet.
                Dim GridChietTinh_CVTongHop_Parent_RowIndex As Integer = -1
                ' This is the output row of the last MSVT "Z…999" row in the current group. BuGia
                ' rows use it to add the THM term. It is reset at each group header.
                Dim GridChietTinh_Nguyenlieu_RowIndex As Integer = -1
                ' This collects "+G{r}*H{r}" for each ordinary VT row of the group. A later
                ' "Z…999" row uses it as its fallback percentage base.
                Dim CongThucPhanTramCP As String = ""
                ' These three strings collect "+PRODUCT(G;I;'Giá Máy'!K|L|M)" terms, one for each
                ' priced machine row. BuGia rows consume them with the leading '+' dropped. They
                ' are cleared at each NhomM header and at HSCP:hsTTPK.
                Dim GCTCongThucChoTP_Nguyengia As String = ""
                Dim GCTCongThucChoTP_May As String = ""
                Dim GCTCongThucChoTP_Nhienlieu As String = ""
                ' RowIndex_NhomBuGia is shared state. It holds the header row of the open
                ' NhomBuGia block, or -1 when no block is open, and every case that ends such a
                ' block resets it.
                RowIndex_NhomBuGia = -1
                Dim TienLuong_TLinhRowIndex As Integer = -1
                Dim GridChietTinh_CategoryType As Integer = 1
                Dim TLSTT As String = ""
                Dim CVLaTongHop As Boolean = False
                ' Symbols from column F are mapped to their first output row. The map is cleared
                ' here and again at every CV row, so a lookup only sees symbols from the current
                ' job.
                KyHieu_RowIndexMap.Clear()
                For iRowIndex As Integer = 0 To arrRows.Length - 1
                    PreviousThanhPhanHP = ThanhPhanHP
                    ThanhPhanHP = arrRows(iRowIndex)("Nhom")
                    ' A CV row or an "MSCV = #" row ends the previous job. Before anything new is
                    ' written, the previous job's total cell is registered under its key.
                    If ThanhPhanHP = "CV" OrElse Converts.ToStr(arrRows(iRowIndex)("MSCV"), "") = "#" Then
                        If iRowIndex > 0 AndAlso MaCongViec <> "" Then
                            ' Column 9 of the previous data row holds the finished job's quantity.
                            ' Together with code, name, unit and, unless merging is on, the
                            ' category type, it makes the ChietTinh_CVMap key.
                            eRange = New WelroVan.Range(Converts.ToStr(arrRows(iRowIndex - 1).Item(9), ""))
                            KL = Converts.ToDbl(eRange.Value, 0)
                            ' When GopCacCongTacGiongNhau is set, the key leaves out the category type.
                            ' Otherwise the last positive STT seen goes into the key.
                            If GopCacCongTacGiongNhau Then
                                value = ChietTinh_CVMap_GetKey(iHMIndex, "", MaCongViec, TenCongViec, DonViTinh, KL, -1)
                            Else
                                value = ChietTinh_CVMap_GetKey(iHMIndex, CStr(GridChietTinh_CategoryType), MaCongViec, TenCongViec, DonViTinh, KL, -1)
                            End If
                            If Not ChietTinh_CVMap.ContainsKey(value) Then
                                ' RowIndex is 0-based, so "J" & RowIndex is the 1-based address of
                                ' the row just above, which is the previous job's last row. For
                                ' example, a new CV at row 50 registers "J50". The first key wins,
                                ' so a duplicate job keeps its first address.
                                ChietTinh_CVMap.Add(value, "J" & RowIndex)
                            End If
                        End If
                    End If
                    ' x is the row the data came from. Relocated formulas and the adressMaps keys
                    ' use it, and every formula shift below adds the offset RowIndex - x.
                    x = arrRows(iRowIndex).Item("RowIndex")
                    Dim MSVT As String = arrRows(iRowIndex)("MSVT")
                    Dim Cot As Integer = 0

                    ' All ten columns A to J (Cot 0–9) are copied from the data row. Order
                    ' matters, because column B sets TLSTT before column D reads it and column F
                    ' is written before column J checks it.
                    Do
                        ' adressMaps translates a source cell address (HM index, separator,
                        ' column, source row x+1) to the output address, for example column J at
                        ' source row 12 to "J31" when RowIndex is 30. The first mapping recorded
                        ' for a key is kept.
                        Dim adressKey As String = iHMIndex & ConstDefinition.sp_iDataRow & ABCHex(Cot) & (x + 1)
                        If Not adressMaps.ContainsKey(adressKey) Then
                            adressMaps.Add(iHMIndex & ConstDefinition.sp_iDataRow & ABCHex(Cot) & (x + 1), ABCHex(Cot) & (RowIndex + 1))
                        End If
                        value = arrRows(iRowIndex).Item(Cot)
                        eRange.FromStr(1, 1, value)
                        With WSfr.Cells(RowIndex, Cot)
                            ' A formula in column J is kept, after relocation, only on rows whose
                            ' column F, written earlier in this same loop, reads "NC". Every other
                            ' cell gets just the computed value.
                            If Cot = 9 AndAlso Not String.IsNullOrEmpty(eRange.Formula) AndAlso (WSfr.Cells(RowIndex, 5).Value & "" = "NC") Then
                                value = RelocateFormula(eRange.Formula, x, RowIndex)
                                If Not value.StartsWith("=") Then value = "=" & value
                                .Formula = value
                            Else
                                .Value = eRange.Value
                            End If
                            ' A positive integer in column B becomes the category type used in the
                            ' map key when merging is off. Blank or non-numeric STT leaves the
                            ' previous type in place.
                            If Cot = 1 Then
                                TLSTT = Converts.ToStr(eRange.Value, "").Trim()
                                If Converts.ToInt(TLSTT, 0) > 0 Then GridChietTinh_CategoryType = Converts.ToInt(TLSTT, 0)
                            End If
                            With .Font
                                .Name = eRange.Font.Name
                                .Size = eRange.Font.Size

                                .Bold = eRange.FontBold
                                .Italic = eRange.FontItalic
                                .Underline = eRange.FontUnderline
                                .Color = eRange.ForeColor

                                ' Column D text is hidden in white on rows with no STT when
                                ' HienMSVT is off.
                                If Cot = 3 Then
                                    If Not HienMSVT And TLSTT = "" Then
                                        .Color = System.Drawing.Color.White
                                    End If
                                End If
                            End With
                            ' Horizontal alignment is copied only for column E, mapping the
                            ' WinForms enum onto SpreadSheetGear's HAlign. Other alignment values
                            ' are left unchanged.
                            If Cot = 4 Then
                                Select Case eRange.HorizontalAlignment
                                    Case System.Windows.Forms.HorizontalAlignment.Left
                                        .HorizontalAlignment = SpreadsheetGear.HAlign.Left
                                    Case System.Windows.Forms.HorizontalAlignment.Center
                                        .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                                    Case System.Windows.Forms.HorizontalAlignment.Right
                                        .HorizontalAlignment = SpreadsheetGear.HAlign.Right
                                End Select
                            End If
                        End With
                        Cot += 1
                    Loop While Cot <= 9

                    Select Case ThanhPhanHP
                        Case "TH"
                            With WS.Range(RowIndex, 0, RowIndex, 9)
                                .Merge()
                                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                                With .Font
                                    .Bold = True
                                    ' The first row of the table gets a 14-point title, and any
                                    ' later TH row gets 11 points.
                                    .Size = IIf(RowIndex = NhomStartRowIndex, 14, 11)
                                End With
                            End With
                        Case "CH"
                            With WS.Range(RowIndex, 0, RowIndex, 9)
                                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                                .WrapText = True
                                .VerticalAlignment = SpreadsheetGear.VAlign.Center
                                .Font.Bold = True
                            End With
                            SetBorders(WS.Range(RowIndex, 0, RowIndex, 9), SpreadsheetGear.BorderWeight.Thin, SpreadsheetGear.LineStyle.None)
                            ' The fixed cell D5 is relabelled whenever a CH row appears,
                            ' regardless of where the table starts.
                            WS.Cells("D5").Value = "Mã hiệu"
                        Case "CV"
                            'Lưu adress công việc
                            KyHieu_RowIndexMap.Clear()
                            CVLaTongHop = False
                            TLRows = arrRows(iRowIndex)("TLRows")
                            ' FindTLRow receives the previous parent row as a fallback argument.
                            ' The result then drives every 'Tiên lượng' link for this job's rows.
                            GridChietTinh_CVTongHop_Parent_RowIndex = FindTLRow(arrRows(iRowIndex), iHMIndex, TLRows, GridChietTinh_CVTongHop_Parent_RowIndex, False)
                            TienLuong_TLinhRowIndex = -1
                            ' The inverse conversion map holds strings shaped "a>b". The part
                            ' after '>' becomes TienLuong_TLinhRowIndex, for example "3>17" gives
                            ' 17. That value is part of the THM_CVMap key used by the BuGia cases.
                            If mExport_TienLuong.TienLuong_RowIndexConversionInv.ContainsKey(GridChietTinh_CVTongHop_Parent_RowIndex) Then
                                value = mExport_TienLuong.TienLuong_RowIndexConversionInv(GridChietTinh_CVTongHop_Parent_RowIndex)
                                pHangMuc_ThanhPhanHP = Split(value, ">")
                                TienLuong_TLinhRowIndex = Converts.ToInt(pHangMuc_ThanhPhanHP(1), 0)
                            End If
                            ' Before the new job starts, the previous job's rows get hairline
                            ' borders and top alignment, and any still-open resource group is
                            ' closed by EndNhomVT.
                            If BMStartRowIndex > 0 Then
                                SetBorders(WSfr.Range(BMStartRowIndex, 0, RowIndex - 1, 9), SpreadsheetGear.BorderWeight.Hairline, SpreadsheetGear.LineStyle.None)
                                WSfr.Range(BMStartRowIndex, 0, RowIndex - 1, 9).VerticalAlignment = SpreadsheetGear.VAlign.Top
                            End If

                            If GridChietTinh_ThhpStartRowIndex > 0 Then
                                EndNhomVT(WS, PreviousThanhPhanHP, GridChietTinh_ThhpStartRowIndex, RowIndex)
                            End If
                            BMStartRowIndex = RowIndex

                            ' With a parent row found, columns C to F of the job row become live
                            ' links to 'Tiên lượng' C, C, D and E at the 1-based row parent+1.
                            ' CVLaTongHop is set when that sheet's column A reads "TH".
                            If GridChietTinh_CVTongHop_Parent_RowIndex > 0 Then
                                WSfr.Range(RowIndex, 2, RowIndex, 9).NumberFormat = "General"
                                WSfr.Cells(RowIndex, 2).Formula = "='Tiên lượng'!C" & (GridChietTinh_CVTongHop_Parent_RowIndex + 1)
                                WSfr.Cells(RowIndex, 3).Formula = WSfr.Cells(RowIndex, 2).Formula
                                WSfr.Cells(RowIndex, 4).Formula = "='Tiên lượng'!D" & (GridChietTinh_CVTongHop_Parent_RowIndex + 1)
                                WSfr.Cells(RowIndex, 5).Formula = "='Tiên lượng'!E" & (GridChietTinh_CVTongHop_Parent_RowIndex + 1)
                                value = Converts.ToStr(wsTL.Cells(GridChietTinh_CVTongHop_Parent_RowIndex, 0).Value, "").Trim().ToUpper()
                                CVLaTongHop = value = "TH"
                            End If
                            ' The job code, name and unit are parsed through eRange so that the
                            ' plain values go into the ChietTinh_CVMap key instead of stored cell
                            ' strings.
                            Dim arrRowData As Data.DataRow = arrRows(iRowIndex)
                            MaCongViec = arrRowData("MSCV")
                            eRange.FromStr(1, 1, MaCongViec)
                            MaCongViec = eRange.Value

                            TenCongViec = arrRowData("ThanhPhanHP")
                            eRange.FromStr(1, 1, TenCongViec)
                            TenCongViec = eRange.Value

                            DonViTinh = arrRowData("DVTinh")
                            eRange.FromStr(1, 1, DonViTinh)
                            DonViTinh = eRange.Value
                            RowIndex_NhomBuGia = -1
                        Case "CVChild"
                            ' This uses the parent row that is still current, which is the job
                            ' above this child, to link the previous row's column G to 'Tiên
                            ' lượng' M. Only after that is the parent re-resolved for the child.
                            ' If the previous row has an STT, the linked figure is shown in white.
                            If GridChietTinh_CVTongHop_Parent_RowIndex > 0 Then
                                WSfr.Cells(RowIndex - 1, 6).Formula = "='Tiên lượng'!M" & (GridChietTinh_CVTongHop_Parent_RowIndex + 1)
                                If WSfr.Cells(RowIndex - 1, 1).Value IsNot Nothing AndAlso WSfr.Cells(RowIndex - 1, 1).Value.ToString() <> "" Then
                                    WSfr.Cells(RowIndex - 1, 6).Font.Color = System.Drawing.Color.White
                                End If
                            End If
                            'Lưu adress công việc
                            TLRows = arrRows(iRowIndex)("TLRows")
                            ' The child row gets its own parent row in 'Tiên lượng'. Later rows of
                            ' this job then refer to the child's row instead of the CV row.
                            GridChietTinh_CVTongHop_Parent_RowIndex = FindTLRow(arrRows(iRowIndex), iHMIndex, TLRows, GridChietTinh_CVTongHop_Parent_RowIndex, False)
                            TienLuong_TLinhRowIndex = -1
                            If mExport_TienLuong.TienLuong_RowIndexConversionInv.ContainsKey(GridChietTinh_CVTongHop_Parent_RowIndex) Then
                                value = mExport_TienLuong.TienLuong_RowIndexConversionInv(GridChietTinh_CVTongHop_Parent_RowIndex)
                                pHangMuc_ThanhPhanHP = Split(value, ">")
                                TienLuong_TLinhRowIndex = Converts.ToInt(pHangMuc_ThanhPhanHP(1), 0)
                            End If

                            If GridChietTinh_CVTongHop_Parent_RowIndex > 0 Then
                                WSfr.Range(RowIndex, 2, RowIndex, 9).NumberFormat = "General"
                                WSfr.Cells(RowIndex, 2).Formula = "='Tiên lượng'!C" & (GridChietTinh_CVTongHop_Parent_RowIndex + 1)
                                WSfr.Cells(RowIndex, 3).Formula = WSfr.Cells(RowIndex, 2).Formula
                                WSfr.Cells(RowIndex, 4).Formula = "='Tiên lượng'!D" & (GridChietTinh_CVTongHop_Parent_RowIndex + 1)
                                WSfr.Cells(RowIndex, 5).Formula = "='Tiên lượng'!E" & (GridChietTinh_CVTongHop_Parent_RowIndex + 1)
                                WSfr.Cells(RowIndex, 6).Formula = "='Tiên lượng'!M" & (GridChietTinh_CVTongHop_Parent_RowIndex + 1)
                                WSfr.Cells(RowIndex, 6).NumberFormat = "###,##0.0000"
                            End If
                            ' The stored DonGia cell gives column H. A formula is relocated by
                            ' source row x to the output row, and otherwise the plain value is
                            ' used.
                            eRange = New WelroVan.Range(1, 1, Converts.ToStr(arrRows(iRowIndex).Item("DonGia"), ""))

                            Dim ppHangMuc_ThanhPhanHP As String
                            ppHangMuc_ThanhPhanHP = eRange.Formula
                            If ppHangMuc_ThanhPhanHP <> "" Then
                                ppHangMuc_ThanhPhanHP = RelocateFormula(ppHangMuc_ThanhPhanHP, x, RowIndex)
                            Else
                                ppHangMuc_ThanhPhanHP = Converts.ToStr(eRange.Value, "")
                            End If

                            If ppHangMuc_ThanhPhanHP = "" Then ppHangMuc_ThanhPhanHP = "0"
                            If Not ppHangMuc_ThanhPhanHP.StartsWith("=") Then ppHangMuc_ThanhPhanHP = "=" & ppHangMuc_ThanhPhanHP
                            WSfr.Cells(RowIndex, 7).Formula = ppHangMuc_ThanhPhanHP
                            WSfr.Cells(RowIndex, 9).Formula = "=PRODUCT(Gz;Hz;Iz)".Replace("z", RowIndex + 1)
                            With WSfr.Range(RowIndex, 0, RowIndex, 9).Font
                                .Color = AppMain.Color_CVTongHop_Child
                                .Name = mFonts.Font_CVTongHop_Child.Name
                                .Size = mFonts.Font_CVTongHop_Child.Size
                                .Bold = mFonts.Font_CVTongHop_Child.Bold
                                .Italic = mFonts.Font_CVTongHop_Child.Italic
                                .Underline = mFonts.Font_CVTongHop_Child.Underline
                            End With
                        ' A group header closes the previous group with EndNhomVT before recording
                        ' itself as the new group start. Items written later sum from the row just
                        ' below it.
                        Case "NhomVL", "NhomVLC", "NhomVLP", "NhomNC", "NhomM"
                            EndNhomVT(WS, PreviousThanhPhanHP, GridChietTinh_ThhpStartRowIndex, RowIndex)
                            GridChietTinh_ThhpStartRowIndex = RowIndex
                            WSfr.Range(RowIndex, 0, RowIndex, 9).Font.Color = System.Drawing.Color.Blue
                            Select Case ThanhPhanHP
                                Case "NhomVL"
                                    GridChietTinh_NhomPreviousTPHP = "NhomVL"
                                    'Công thức gán khối lượng cho nhóm vật liệu
                                    eRange = New WelroVan.Range(1, 1, Converts.ToStr(arrRows(iRowIndex).Item("ThanhTien"), ""))
                                    Dim ppHangMuc_ThanhPhanHP1 As String
                                    ppHangMuc_ThanhPhanHP1 = eRange.Formula
                                    ' A stored "=SUM(Ja:Jb)" is taken apart into a and b. It is
                                    ' rebuilt only when a equals x+2, the row right after the
                                    ' header at the source, both parts are numbers and b ≥ a.
                                    ' Example: x=10, RowIndex=30, "=SUM(J12:J15)" becomes
                                    ' "=SUM(J32:J35)". Any other shape keeps the copied value.
                                    If ppHangMuc_ThanhPhanHP1.StartsWith("=SUM(J") Then
                                        ppHangMuc_ThanhPhanHP1 = ppHangMuc_ThanhPhanHP1.Replace("=SUM(J", "")
                                        ppHangMuc_ThanhPhanHP1 = ppHangMuc_ThanhPhanHP1.Replace(":J", ":")
                                        ppHangMuc_ThanhPhanHP1 = ppHangMuc_ThanhPhanHP1.Replace(")", "")
                                        pHangMuc_ThanhPhanHP = Split(ppHangMuc_ThanhPhanHP1, ":")
                                        If pHangMuc_ThanhPhanHP.Length = 2 Then
                                            If Converts.ToDbl(pHangMuc_ThanhPhanHP(0), 0) = (x + 2) AndAlso Checks.IsNumber(pHangMuc_ThanhPhanHP(0)) AndAlso Checks.IsNumber(pHangMuc_ThanhPhanHP(1)) AndAlso Converts.ToDbl(pHangMuc_ThanhPhanHP(1), 0) >= Converts.ToDbl(pHangMuc_ThanhPhanHP(0), 0) Then
                                                ppHangMuc_ThanhPhanHP1 = String.Format("=SUM(J{0}:J{1})", Converts.ToDbl(pHangMuc_ThanhPhanHP(0), 0) + RowIndex - x, Converts.ToDbl(pHangMuc_ThanhPhanHP(1), 0) + RowIndex - x)
                                                WS.Cells("J" & (RowIndex + 1)).Formula = ppHangMuc_ThanhPhanHP1
                                            End If
                                        End If
                                    End If
                                    ' When automatic recalculation is on, the group total is
                                    ' linked into 'Tiên lượng' column N (index 13) of the parent
                                    ' row. If the next row is a "theo đơn giá" row, no link is
                                    ' written: that row reads the same N column, and the link
                                    ' would make its own total a circular reference.
                                    If TuDongTinhLaiDonGia_VL Then
                                        Dim sTPHP1 As String = arrRows(iRowIndex + 1).Item("ThanhPhanHP")
                                        eRange = New WelroVan.Range(1, 1, sTPHP1)
                                        sTPHP1 = Converts.ToStr(eRange.Value, "")
                                        If GridChietTinh_CVTongHop_Parent_RowIndex > 0 AndAlso Not sTPHP1.EndsWith("theo đơn giá") Then
                                            wsTL.Cells(GridChietTinh_CVTongHop_Parent_RowIndex, 13).Formula = "='Chiết tính'!J" & (RowIndex + 1)
                                        End If
                                    End If
                                Case "NhomVLC"
                                    GridChietTinh_NhomPreviousTPHP = "NhomVLC"
                                    'Công thức gán khối lượng cho nhóm vật liệu
                                    eRange = New WelroVan.Range(1, 1, Converts.ToStr(arrRows(iRowIndex).Item("ThanhTien"), ""))
                                    Dim ppHangMuc_ThanhPhanHP1 As String
                                    ppHangMuc_ThanhPhanHP1 = eRange.Formula
                                    If ppHangMuc_ThanhPhanHP1.StartsWith("=SUM(J") Then
                                        ppHangMuc_ThanhPhanHP1 = ppHangMuc_ThanhPhanHP1.Replace("=SUM(J", "")
                                        ppHangMuc_ThanhPhanHP1 = ppHangMuc_ThanhPhanHP1.Replace(":J", ":")
                                        ppHangMuc_ThanhPhanHP1 = ppHangMuc_ThanhPhanHP1.Replace(")", "")
                                        pHangMuc_ThanhPhanHP = Split(ppHangMuc_ThanhPhanHP1, ":")
                                        If pHangMuc_ThanhPhanHP.Length = 2 Then
                                            If Converts.ToDbl(pHangMuc_ThanhPhanHP(0), 0) = (x + 2) AndAlso Checks.IsNumber(pHangMuc_ThanhPhanHP(0)) AndAlso Checks.IsNumber(pHangMuc_ThanhPhanHP(1)) AndAlso Converts.ToDbl(pHangMuc_ThanhPhanHP(1), 0) >= Converts.ToDbl(pHangMuc_ThanhPhanHP(0), 0) Then
                                                ppHangMuc_ThanhPhanHP1 = String.Format("=SUM(J{0}:J{1})", Converts.ToDbl(pHangMuc_ThanhPhanHP(0), 0) + RowIndex - x, Converts.ToDbl(pHangMuc_ThanhPhanHP(1), 0) + RowIndex - x)
                                                WS.Cells("J" & (RowIndex + 1)).Formula = ppHangMuc_ThanhPhanHP1
                                            End If
                                        End If
                                    End If
                                    If TuDongTinhLaiDonGia_VL Then
                                        Dim sTPHP1 As String = arrRows(iRowIndex + 1).Item("ThanhPhanHP")
                                        eRange = New WelroVan.Range(1, 1, sTPHP1)
                                        sTPHP1 = Converts.ToStr(eRange.Value, "")
                                        If GridChietTinh_CVTongHop_Parent_RowIndex > 0 AndAlso Not sTPHP1.EndsWith("theo đơn giá") Then
                                            wsTL.Cells(GridChietTinh_CVTongHop_Parent_RowIndex, 13).Formula = "='Chiết tính'!J" & (RowIndex + 1)
                                        End If
                                    End If
                                Case "NhomVLP"
                                    GridChietTinh_NhomPreviousTPHP = "NhomVLP"
                                    ' NhomVLP has no stored SUM to shift. Only its link to 'Tiên
                                    ' lượng' column O (index 14) is written, under the same "theo
                                    ' đơn giá" exclusion as NhomVL.
                                    If TuDongTinhLaiDonGia_VLp Then
                                        Dim sTPHP1 As String = arrRows(iRowIndex + 1).Item("ThanhPhanHP")
                                        eRange = New WelroVan.Range(1, 1, sTPHP1)
                                        sTPHP1 = Converts.ToStr(eRange.Value, "")
                                        If GridChietTinh_CVTongHop_Parent_RowIndex > 0 AndAlso Not sTPHP1.EndsWith("theo đơn giá") Then
                                            wsTL.Cells(GridChietTinh_CVTongHop_Parent_RowIndex, 14).Formula = "='Chiết tính'!J" & (RowIndex + 1)
                                        End If
                                    End If
                                Case "NhomNC"
                                    GridChietTinh_NhomPreviousTPHP = "NhomNC"
                                    'Công thức gán khối lượng cho nhóm Nhân công
                                    eRange = New WelroVan.Range(1, 1, Converts.ToStr(arrRows(iRowIndex).Item("ThanhTien"), ""))
                                    Dim ppHangMuc_ThanhPhanHP1 As String
                                    ppHangMuc_ThanhPhanHP1 = eRange.Formula
                                    If ppHangMuc_ThanhPhanHP1.StartsWith("=SUM(J") Then
                                        ppHangMuc_ThanhPhanHP1 = ppHangMuc_ThanhPhanHP1.Replace("=SUM(J", "")
                                        ppHangMuc_ThanhPhanHP1 = ppHangMuc_ThanhPhanHP1.Replace(":J", ":")
                                        ppHangMuc_ThanhPhanHP1 = ppHangMuc_ThanhPhanHP1.Replace(")", "")
                                        pHangMuc_ThanhPhanHP = Split(ppHangMuc_ThanhPhanHP1, ":")
                                        If pHangMuc_ThanhPhanHP.Length = 2 Then
                                            If Converts.ToDbl(pHangMuc_ThanhPhanHP(0), 0) = (x + 2) AndAlso Checks.IsNumber(pHangMuc_ThanhPhanHP(0)) AndAlso Checks.IsNumber(pHangMuc_ThanhPhanHP(1)) AndAlso Converts.ToDbl(pHangMuc_ThanhPhanHP(1), 0) >= Converts.ToDbl(pHangMuc_ThanhPhanHP(0), 0) Then
                                                ppHangMuc_ThanhPhanHP1 = String.Format("=SUM(J{0}:J{1})", Converts.ToDbl(pHangMuc_ThanhPhanHP(0), 0) + RowIndex - x, Converts.ToDbl(pHangMuc_ThanhPhanHP(1), 0) + RowIndex - x)
                                                WS.Cells("J" & (RowIndex + 1)).Formula = ppHangMuc_ThanhPhanHP1
                                            End If
                                        End If
                                    End If
                                    If TuDongTinhLaiDonGia_NC Then
                                        Dim sTPHP1 As String = arrRows(iRowIndex + 1).Item("ThanhPhanHP")
                                        eRange = New WelroVan.Range(1, 1, sTPHP1)
                                        sTPHP1 = Converts.ToStr(eRange.Value, "")
                                        If GridChietTinh_CVTongHop_Parent_RowIndex > 0 AndAlso Not sTPHP1.EndsWith("theo đơn giá") Then
                                            ' Labour groups link to column P (index 15) and
                                            ' machine groups to Q (index 16). These are the same
                                            ' columns that "theo đơn giá" VT rows read back
                                            ' further down.
                                            wsTL.Cells(GridChietTinh_CVTongHop_Parent_RowIndex, 15).Formula = "='Chiết tính'!J" & (RowIndex + 1)
                                        End If
                                    End If
                                Case "NhomM"
                                    GridChietTinh_NhomPreviousTPHP = "NhomM"
                                    ' A machine group starts new accumulated price fragments and
                                    ' closes any open NhomBuGia block. Otherwise BuGia rows would
                                    ' mix terms from an earlier machine group.
                                    RowIndex_NhomBuGia = -1
                                    GCTCongThucChoTP_Nguyengia = ""
                                    GCTCongThucChoTP_May = ""
                                    GCTCongThucChoTP_Nhienlieu = ""
                                    'Công thức gán khối lượng cho nhóm máy thi công
                                    eRange = New WelroVan.Range(1, 1, Converts.ToStr(arrRows(iRowIndex).Item("ThanhTien"), ""))
                                    Dim ppHangMuc_ThanhPhanHP1 As String
                                    ppHangMuc_ThanhPhanHP1 = eRange.Formula
                                    If ppHangMuc_ThanhPhanHP1.StartsWith("=SUM(J") Then
                                        ppHangMuc_ThanhPhanHP1 = ppHangMuc_ThanhPhanHP1.Replace("=SUM(J", "")
                                        ppHangMuc_ThanhPhanHP1 = ppHangMuc_ThanhPhanHP1.Replace(":J", ":")
                                        ppHangMuc_ThanhPhanHP1 = ppHangMuc_ThanhPhanHP1.Replace(")", "")
                                        pHangMuc_ThanhPhanHP = Split(ppHangMuc_ThanhPhanHP1, ":")
                                        If pHangMuc_ThanhPhanHP.Length = 2 Then
                                            If Converts.ToDbl(pHangMuc_ThanhPhanHP(0), 0) = (x + 2) AndAlso Checks.IsNumber(pHangMuc_ThanhPhanHP(0)) AndAlso Checks.IsNumber(pHangMuc_ThanhPhanHP(1)) AndAlso Converts.ToDbl(pHangMuc_ThanhPhanHP(1), 0) >= Converts.ToDbl(pHangMuc_ThanhPhanHP(0), 0) Then
                                                ppHangMuc_ThanhPhanHP1 = String.Format("=SUM(J{0}:J{1})", Converts.ToDbl(pHangMuc_ThanhPhanHP(0), 0) + RowIndex - x, Converts.ToDbl(pHangMuc_ThanhPhanHP(1), 0) + RowIndex - x)
                                                WS.Cells("J" & (RowIndex + 1)).Formula = ppHangMuc_ThanhPhanHP1
                                            End If
                                        End If
                                    ElseIf ppHangMuc_ThanhPhanHP1.StartsWith("=J") And Not ppHangMuc_ThanhPhanHP1.Contains("+") And Not ppHangMuc_ThanhPhanHP1.Contains("-") _
                                    And Not ppHangMuc_ThanhPhanHP1.Contains("*") And Not ppHangMuc_ThanhPhanHP1.Contains("/") Then
                                        ' NhomM also accepts a bare single reference "=Jn" with no
                                        ' operators. Example: x=10, RowIndex=30, "=J12" becomes
                                        ' "=J32". A non-integer remainder leaves the copied value.
                                        ppHangMuc_ThanhPhanHP1 = ppHangMuc_ThanhPhanHP1.Substring(2)
                                        If Checks.IsInt(ppHangMuc_ThanhPhanHP1) Then
                                            ppHangMuc_ThanhPhanHP1 = "=J" & (Converts.ToDbl(ppHangMuc_ThanhPhanHP1, 0) + RowIndex - x)
                                            WS.Cells("J" & (RowIndex + 1)).Formula = ppHangMuc_ThanhPhanHP1
                                        End If
                                    End If
                                    If TuDongTinhLaiDonGia_May Then
                                        Dim sTPHP1 As String = arrRows(iRowIndex + 1).Item("ThanhPhanHP")
                                        eRange = New WelroVan.Range(1, 1, sTPHP1)
                                        sTPHP1 = Converts.ToStr(eRange.Value, "")
                                        If GridChietTinh_CVTongHop_Parent_RowIndex > 0 AndAlso Not sTPHP1.EndsWith("theo đơn giá") Then
                                            wsTL.Cells(GridChietTinh_CVTongHop_Parent_RowIndex, 16).Formula = "='Chiết tính'!J" & (RowIndex + 1)
                                        End If
                                    End If
                            End Select
                            ' Every group header starts a new percentage base and clears the
                            ' "Z…999" row marker. The row's symbol is recorded first-wins in
                            ' KyHieu_RowIndexMap.
                            CongThucPhanTramCP = ""
                            GridChietTinh_Nguyenlieu_RowIndex = -1
                            Dim sKyHieu As String = Converts.ToStr(WSfr.Cells(RowIndex, 5).Value, "")
                            If sKyHieu <> "" AndAlso Not KyHieu_RowIndexMap.ContainsKey(sKyHieu) Then KyHieu_RowIndexMap.Add(sKyHieu, RowIndex)
                            RowIndex_NhomBuGia = -1
                        Case "VT"
                            iBangGiaRow = -1
                            ' Each item row takes its quantity (column G) from the matching PTVT
                            ' row when one is found. A missing match is shown in the error colour,
                            ' except in "TH" jobs and on "theo đơn giá" rows.
                            iPTVTRow = FindPTVTRow(arrRows(iRowIndex), iHMIndex, GridChietTinh_CVTongHop_Parent_RowIndex)
                            If iPTVTRow > 0 Then
                                WSfr.Cells(RowIndex, 6).Formula = "=PTVT!G" & (iPTVTRow + 1)
                            ElseIf Not CVLaTongHop AndAlso Not Converts.ToStr(arrRows(iRowIndex).Item("ThanhPhanHP"), "").Contains("theo đơn giá") Then
                                WSfr.Cells(RowIndex, 6).Interior.Color = AppMain.ErrorCellColor
                            End If

                            WSfr.Cells(RowIndex, 6).NumberFormat = "###,##0.0000"

                            Dim vt_hsdm_theoHangMuc As String = ""
                            Dim HeSoKhacTienLuong As Boolean = False
                            If WSfr.Cells(RowIndex, 8).Value <> 1 Then
                                Try
                                    If Converts.ToDbl(wsTL.Cells(GridChietTinh_CVTongHop_Parent_RowIndex, 21).Value, 0) <> Converts.ToDbl(WSfr.Cells(RowIndex, 8).Value, 0) Then
                                        HeSoKhacTienLuong = True
                                    End If
                                Catch ex As Exception
                                End Try
                            End If
                            HeSoKhacTienLuong = False
                            If MSVT.StartsWith("Z") And MSVT.EndsWith("999") Then
                                WSfr.Cells(RowIndex, 8).Formula = "='Tiên lượng'!" & IIf(GridChietTinh_NhomPreviousTPHP = "NhomM", "X", IIf(GridChietTinh_NhomPreviousTPHP = "NhomNC", "W", "V")) & (GridChietTinh_CVTongHop_Parent_RowIndex + 1)
                                WSfr.Cells(RowIndex, 7).Formula = "=(0)/100"
                                If CongThucPhanTramCP.Length >= 2 Then
                                    WSfr.Cells(RowIndex, 7).Formula = "=(" & CongThucPhanTramCP.Substring(1) & ")/100"
                                End If
                                GridChietTinh_Nguyenlieu_RowIndex = RowIndex
                                ' Dropping the '=' from column I's formula leaves the bare
                                ' reference, which is then embedded twice. Example with parent 50,
                                ' ThhpStart 40 and RowIndex 45: "=IF('Tiên
                                ' lượng'!V51<>0;SUM(J42:J45)/100/'Tiên lượng'!V51;0)".
                                vt_hsdm_theoHangMuc = WSfr.Cells(RowIndex, 8).Formula.Substring(1)
                                vt_hsdm_theoHangMuc = "=IF(" & vt_hsdm_theoHangMuc & "<>0;SUM(Jz1:Jz2)/100/" & vt_hsdm_theoHangMuc & ";0)"
                                ' The IF form is used only when at least one item row lies between
                                ' the group header and this row. Otherwise column H keeps
                                ' "=(0)/100", or the accumulated "(G*H+…)/100" base.
                                If GridChietTinh_ThhpStartRowIndex + 2 <= RowIndex Then
                                    vt_hsdm_theoHangMuc = vt_hsdm_theoHangMuc.Replace("z1", GridChietTinh_ThhpStartRowIndex + 2)
                                    vt_hsdm_theoHangMuc = vt_hsdm_theoHangMuc.Replace("z2", RowIndex)
                                    WSfr.Cells(RowIndex, 7).Formula = vt_hsdm_theoHangMuc
                                End If
                            Else
                                ' Every ordinary item adds its G×H product to the group's
                                ' percentage base, for example "+G46*H46" at RowIndex 45.
                                CongThucPhanTramCP &= "+Gz*Hz".Replace("z", RowIndex + 1)
                                value = arrRows(iRowIndex)("ThanhPhanHP")
                                eRange.FromStr(1, 1, value)
                                ' A "theo đơn giá" row reads its price back from the 'Tiên lượng'
                                ' column that its group header fills: Q for machines, P for
                                ' labour, O for NhomVLP, and N for NhomVL or NhomVLC.
                                If CStr(eRange.Value).ToLower().Contains("theo đơn giá") Then
                                    If GridChietTinh_CVTongHop_Parent_RowIndex > 0 Then
                                        If GridChietTinh_NhomPreviousTPHP = "NhomM" Then
                                            WSfr.Cells(RowIndex, 7).Formula = "='Tiên lượng'!Q" & (GridChietTinh_CVTongHop_Parent_RowIndex + 1)
                                        ElseIf GridChietTinh_NhomPreviousTPHP = "NhomNC" Then
                                            WSfr.Cells(RowIndex, 7).Formula = "='Tiên lượng'!P" & (GridChietTinh_CVTongHop_Parent_RowIndex + 1)
                                        ElseIf GridChietTinh_NhomPreviousTPHP = "NhomVLP" Then
                                            WSfr.Cells(RowIndex, 7).Formula = "='Tiên lượng'!O" & (GridChietTinh_CVTongHop_Parent_RowIndex + 1)
                                        ElseIf GridChietTinh_NhomPreviousTPHP = "NhomVL" Or GridChietTinh_NhomPreviousTPHP = "NhomVLC" Then
                                            WSfr.Cells(RowIndex, 7).Formula = "='Tiên lượng'!N" & (GridChietTinh_CVTongHop_Parent_RowIndex + 1)
                                        End If
                                    End If
                                Else
                                    ' Other rows find their price-table row by group kind. Column
                                    ' E then shows " - " followed by the table's E text, column F
                                    ' links to the table's F, and column H links according to
                                    ' GridChietTinh_GiaVTTheo. A row that cannot be found gets the
                                    ' error colour in H.
                                    If GridChietTinh_NhomPreviousTPHP = "NhomM" Then
                                        iBangGiaRow = FindMRow(arrRows(iRowIndex), iHMIndex)
                                        If iBangGiaRow > 0 Then
                                            WSfr.Cells(RowIndex, 4).Formula = "="" - "" & 'Giá Máy'!E" & (iBangGiaRow + 1)
                                            WSfr.Cells(RowIndex, 5).Formula = "='Giá Máy'!F" & (iBangGiaRow + 1)
                                            ' The GiaGoc and GiaTB modes take the price column
                                            ' named by CotGiaM. The CL… modes write differences,
                                            ' for example CotGia minus G, CotGia minus H, or H
                                            ' minus G. An unknown mode uses J or O, chosen by
                                            ' CoBuGiaCM.
                                            Select Case GridChietTinh_GiaVTTheo
                                                Case "GiaGoc", "GiaTB"
                                                    WSfr.Cells(RowIndex, 7).Formula = "='Giá Máy'!" & CotGiaM & (iBangGiaRow + 1)
                                                Case "CLGiaHT_GiaGoc"
                                                    WSfr.Cells(RowIndex, 7).Formula = "='Giá Máy'!" & CotGiaM & (iBangGiaRow + 1) & "-'Giá Máy'!G" & (iBangGiaRow + 1)
                                                Case "CLGiaHT_GiaTB"
                                                    WSfr.Cells(RowIndex, 7).Formula = "='Giá Máy'!" & CotGiaM & (iBangGiaRow + 1) & "-'Giá Máy'!H" & (iBangGiaRow + 1)
                                                Case "CLGiaTB_GiaGoc"
                                                    WSfr.Cells(RowIndex, 7).Formula = "='Giá Máy'!H" & (iBangGiaRow + 1) & "-'Giá Máy'!G" & (iBangGiaRow + 1)
                                                Case Else
                                                    WSfr.Cells(RowIndex, 7).Formula = "='Giá Máy'!" & IIf(CoBuGiaCM, "J", "O") & (iBangGiaRow + 1)
                                            End Select
                                        Else
                                            WSfr.Cells(RowIndex, 7).Interior.Color = AppMain.ErrorCellColor
                                        End If
                                    ElseIf GridChietTinh_NhomPreviousTPHP = "NhomNC" Then
                                        iBangGiaRow = FindNCRow(arrRows(iRowIndex), iHMIndex)
                                        If iBangGiaRow > 0 Then
                                            WSfr.Cells(RowIndex, 4).Formula = "="" - "" & 'Giá NC'!E" & (iBangGiaRow + 1)
                                            WSfr.Cells(RowIndex, 5).Formula = "='Giá NC'!F" & (iBangGiaRow + 1)
                                            Select Case GridChietTinh_GiaVTTheo
                                                Case "GiaGoc", "GiaTB"
                                                    WSfr.Cells(RowIndex, 7).Formula = "='Giá NC'!" & CotGiaNC & (iBangGiaRow + 1)
                                                Case "CLGiaHT_GiaGoc"
                                                    WSfr.Cells(RowIndex, 7).Formula = "='Giá NC'!" & CotGiaNC & (iBangGiaRow + 1) & "-'Giá NC'!G" & (iBangGiaRow + 1)
                                                Case "CLGiaHT_GiaTB"
                                                    WSfr.Cells(RowIndex, 7).Formula = "='Giá NC'!" & CotGiaNC & (iBangGiaRow + 1) & "-'Giá NC'!H" & (iBangGiaRow + 1)
                                                Case "CLGiaTB_GiaGoc"
                                                    WSfr.Cells(RowIndex, 7).Formula = "='Giá NC'!H" & (iBangGiaRow + 1) & "-'Giá NC'!G" & (iBangGiaRow + 1)
                                                Case Else
                                                    WSfr.Cells(RowIndex, 7).Formula = "='Giá NC'!" & CotGiaNC & (iBangGiaRow + 1)
                                            End Select
                                        Else
                                            WSfr.Cells(RowIndex, 7).Interior.Color = AppMain.ErrorCellColor
                                        End If
                                    ElseIf GridChietTinh_NhomPreviousTPHP.StartsWith("NhomVL") Then
                                        iBangGiaRow = FindVLRow(arrRows(iRowIndex), iHMIndex)
                                        If iBangGiaRow > 0 Then
                                            WSfr.Cells(RowIndex, 4).Formula = "="" - "" & 'Giá VL'!E" & (iBangGiaRow + 1)
                                            WSfr.Cells(RowIndex, 5).Formula = "='Giá VL'!F" & (iBangGiaRow + 1)
                                            Select Case GridChietTinh_GiaVTTheo
                                                Case "GiaGoc", "GiaTB"
                                                    ' For materials the averaged-price column is J, not
                                                    ' H. With HeSoKhacTienLuong set, the direct modes
                                                    ' also link to J.
                                                    If HeSoKhacTienLuong Then
                                                        WSfr.Cells(RowIndex, 7).Formula = "='Giá VL'!J" & (iBangGiaRow + 1)
                                                    Else
                                                        WSfr.Cells(RowIndex, 7).Formula = "='Giá VL'!" & CotGiaVL & (iBangGiaRow + 1)
                                                    End If
                                                Case "CLGiaHT_GiaGoc"
                                                    WSfr.Cells(RowIndex, 7).Formula = "='Giá VL'!" & CotGiaVL & (iBangGiaRow + 1) & "-'Giá VL'!G" & (iBangGiaRow + 1)
                                                Case "CLGiaHT_GiaTB"
                                                    WSfr.Cells(RowIndex, 7).Formula = "='Giá VL'!" & CotGiaVL & (iBangGiaRow + 1) & "-'Giá VL'!J" & (iBangGiaRow + 1)
                                                Case "CLGiaTB_GiaGoc"
                                                    WSfr.Cells(RowIndex, 7).Formula = "='Giá VL'!J" & (iBangGiaRow + 1) & "-'Giá VL'!G" & (iBangGiaRow + 1)
                                                Case Else
                                                    If HeSoKhacTienLuong Then
                                                        WSfr.Cells(RowIndex, 7).Formula = "='Giá VL'!J" & (iBangGiaRow + 1)
                                                    Else
                                                        WSfr.Cells(RowIndex, 7).Formula = "='Giá VL'!" & CotGiaVL & (iBangGiaRow + 1)
                                                    End If
                                            End Select
                                        Else
                                            WSfr.Cells(RowIndex, 7).Interior.Color = AppMain.ErrorCellColor
                                        End If
                                    End If
                                    If GridChietTinh_NhomPreviousTPHP.StartsWith("NhomVL") And HeSoKhacTienLuong Then
                                        If HeSoKhacTienLuong Then
                                            vt_hsdm_theoHangMuc = "='Tiên lượng'!" & IIf(GridChietTinh_NhomPreviousTPHP = "NhomM", "X", IIf(GridChietTinh_NhomPreviousTPHP = "NhomNC", "W", "V")) & (GridChietTinh_CVTongHop_Parent_RowIndex + 1)
                                            vt_hsdm_theoHangMuc &= "*'Giá VL'!K" & (iBangGiaRow + 1)
                                        End If
                                        WSfr.Cells(RowIndex, 8).Formula = vt_hsdm_theoHangMuc
                                    Else
                                        WSfr.Cells(RowIndex, 8).Formula = "='Tiên lượng'!" & IIf(GridChietTinh_NhomPreviousTPHP = "NhomM", "X", IIf(GridChietTinh_NhomPreviousTPHP = "NhomNC", "W", "V")) & (GridChietTinh_CVTongHop_Parent_RowIndex + 1)
                                    End If
                                End If
                            End If

                            If HeSoKhacTienLuong Then
                                WSfr.Cells(RowIndex, 9).Formula = "=Gz*Hz*Iz".Replace("z", RowIndex + 1)
                            Else
                                WSfr.Cells(RowIndex, 9).Formula = "=PRODUCT(Gz;Hz;Iz)".Replace("z", RowIndex + 1)
                            End If

                            If GridChietTinh_NhomPreviousTPHP = "NhomM" AndAlso iBangGiaRow > 0 Then
                                GCTCongThucChoTP_Nguyengia &= ("+PRODUCT(Gz;Iz;'Giá Máy'!K" & (iBangGiaRow + 1) & ")").Replace("z", RowIndex + 1)
                                GCTCongThucChoTP_May &= ("+PRODUCT(Gz;Iz;'Giá Máy'!L" & (iBangGiaRow + 1) & ")").Replace("z", RowIndex + 1)
                                GCTCongThucChoTP_Nhienlieu &= ("+PRODUCT(Gz;Iz;'Giá Máy'!M" & (iBangGiaRow + 1) & ")").Replace("z", RowIndex + 1)
                            End If
                            RowIndex_NhomBuGia = -1
                        Case "BuGia"
                            ' A BuGia row picks a fragment by the text already written in column
                            ' E: "nguyên giá", "lái" or "nhiên liệu". The leading '+' is dropped
                            ' to form its J formula. When nothing matches, or the fragment is
                            ' empty, the copied value stays.
                            Dim vt_sHgia_Khi_Vc As String = Converts.ToStr(WSfr.Cells(RowIndex, 4).Value, "")
                            If vt_sHgia_Khi_Vc <> "" Then
                                vt_sHgia_Khi_Vc = vt_sHgia_Khi_Vc.ToLower()
                                If vt_sHgia_Khi_Vc.Contains("nguyên giá") Then
                                    If GCTCongThucChoTP_Nguyengia <> "" Then
                                        WSfr.Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nguyengia.Substring(1)
                                    End If
                                ElseIf vt_sHgia_Khi_Vc.Contains("lái") Then
                                    If GCTCongThucChoTP_May <> "" Then
                                        WSfr.Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_May.Substring(1)
                                    End If
                                ElseIf vt_sHgia_Khi_Vc.Contains("nhiên liệu") Then
                                    If GCTCongThucChoTP_Nhienlieu <> "" Then
                                        WSfr.Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nhienlieu.Substring(1)
                                    End If
                                End If
                            End If
                            ' The header of the open NhomBuGia block is rewritten on every BuGia
                            ' row, so the last one leaves it summing the whole block. Example:
                            ' RowIndex_NhomBuGia=40, RowIndex=43 gives "=SUM(J42:J44)".
                            If RowIndex_NhomBuGia > 0 Then
                                Dim sTHM As String = ""
                                Dim THMRowIndex As Integer

                                ' The THM term is added only after a "Z…999" row in this group and
                                ' when THM_CVMap has the key "HM>job code>TL row", for example
                                ' "3>X1>17".
                                If GridChietTinh_Nguyenlieu_RowIndex > 0 AndAlso mExport_THM.THM_CVMap.ContainsKey(iHMIndex & ">" & MaCongViec & ">" & TienLuong_TLinhRowIndex) Then
                                    THMRowIndex = mExport_THM.THM_CVMap(iHMIndex & ">" & MaCongViec & ">" & TienLuong_TLinhRowIndex)
                                    If THMRowIndex > 0 Then
                                        ' Example: Nguyenlieu row 45 and THM row 80 give
                                        ' "+PRODUCT(G46;I46;THM!X81-THM!R81)". Only the THM
                                        ' literal has its z replaced.
                                        sTHM = "+PRODUCT(G" & (GridChietTinh_Nguyenlieu_RowIndex + 1) & ";I" & (GridChietTinh_Nguyenlieu_RowIndex + 1) & ";THM!Xz-THM!Rz".Replace("z", THMRowIndex + 1) & ")"
                                    End If
                                End If

                                WSfr.Cells(RowIndex_NhomBuGia, 9).Formula = "=SUM(J" & (RowIndex_NhomBuGia + 2) & ":J" & (RowIndex + 1) & ")" & sTHM
                            End If
                        Case "NhomBuGia1"
                            ' NhomBuGia1 opens a block like NhomBuGia does, but also computes its
                            ' own J from the matching fragment, with the THM term when one
                            ' applies.
                            RowIndex_NhomBuGia = RowIndex
                            Dim sHgia As String = Converts.ToStr(WSfr.Cells(RowIndex, 4).Value, "")
                            If sHgia <> "" Then
                                Dim sTHM As String = ""
                                Dim THMRowIndex As Integer
                                If GridChietTinh_Nguyenlieu_RowIndex > 0 AndAlso mExport_THM.THM_CVMap.ContainsKey(iHMIndex & ">" & MaCongViec & ">" & TienLuong_TLinhRowIndex) Then
                                    THMRowIndex = mExport_THM.THM_CVMap(iHMIndex & ">" & MaCongViec & ">" & TienLuong_TLinhRowIndex)
                                    If THMRowIndex > 0 Then
                                        sTHM = "+PRODUCT(G" & (GridChietTinh_Nguyenlieu_RowIndex + 1) & ";I" & (GridChietTinh_Nguyenlieu_RowIndex + 1) & ";THM!Xz-THM!Rz".Replace("z", THMRowIndex + 1) & ")"
                                    End If
                                End If
                                ' The match is made after lower-casing, so a label in capitals
                                ' still selects the right fragment.
                                sHgia = sHgia.ToLower()
                                If sHgia.Contains("nguyên giá") Then
                                    If GCTCongThucChoTP_Nguyengia <> "" Then
                                        WSfr.Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nguyengia.Substring(1) & sTHM
                                    End If
                                ElseIf sHgia.Contains("lái") Then
                                    If GCTCongThucChoTP_May <> "" Then
                                        WSfr.Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_May.Substring(1) & sTHM
                                    End If
                                ElseIf sHgia.Contains("nhiên liệu") AndAlso GCTCongThucChoTP_Nhienlieu <> "" Then
                                    WSfr.Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nhienlieu.Substring(1) & sTHM
                                End If
                            End If
                        Case "NhomBuGia"
                            ' A plain NhomBuGia header only opens the block. Its J is filled by
                            ' the BuGia rows that follow.
                            RowIndex_NhomBuGia = RowIndex
                        Case "HSCP:hsTTPK"
                            ' The item group is closed only when the row before is a VT row or an
                            ' hsBG or hsPCKV coefficient row. After that, every group and block
                            ' tracker is cleared so that nothing carries into the percentage
                            ' section.
                            If PreviousThanhPhanHP = "VT" Or PreviousThanhPhanHP.StartsWith("HSCP:hsBG") Or PreviousThanhPhanHP.StartsWith("HSCP:hsPCKV") Then
                                EndNhomVT(WS, PreviousThanhPhanHP, GridChietTinh_ThhpStartRowIndex, RowIndex)
                            End If
                            GridChietTinh_ThhpStartRowIndex = -1
                            RowIndex_NhomBuGia = -1
                            GridChietTinh_NhomPreviousTPHP = ""
                            GCTCongThucChoTP_Nguyengia = ""
                            GCTCongThucChoTP_May = ""
                            GCTCongThucChoTP_Nhienlieu = ""
                            ' Substring(5) strips the "HSCP:" prefix, so "HSCP:hsTTPK" looks up
                            ' "hsTTPK". The row is also added once to PercentageRows.
                            WSfr.Cells(RowIndex, 6).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, ThanhPhanHP.Substring(5), iHMIndex)
                            If Not PercentageRows.Contains(RowIndex) Then
                                PercentageRows.Add(RowIndex)
                            End If
                            ' The stored J formula is relocated and given an '='. A formula that
                            ' already had one comes back with "==", so one '=' is removed.
                            eRange = New WelroVan.Range(Converts.ToStr(arrRows(iRowIndex).Item(9), ""))
                            value = "=" & RelocateFormula(eRange.Formula, x, RowIndex)
                            If Not value.StartsWith("=") Then
                                value = "=" & value
                            ElseIf value.StartsWith("==") Then
                                value = value.Substring(1)
                            End If
                            WSfr.Cells(RowIndex, 9).Formula = value
                            Dim sKyHieu As String = Converts.ToStr(WSfr.Cells(RowIndex, 5).Value, "")
                            If sKyHieu <> "" AndAlso Not KyHieu_RowIndexMap.ContainsKey(sKyHieu) Then KyHieu_RowIndexMap.Add(sKyHieu, RowIndex)
                        Case "HSCP:hsRVL", "HSCP:hsRNC", "HSCP:hsKVNC", "HSCP:hsBGNC", "HSCP:hsRM", "HSCP:hsKVM", "HSCP:hsBGM",
                             "TichCacHeSo:VL", "TichCacHeSo:VLC", "TichCacHeSo:VLp", "TichCacHeSo:VLP", "TichCacHeSo:NC", "TichCacHeSo:M"
                            ' A coefficient row placed right after another HSCP row takes column H
                            ' from the J of the row above. With RowIndex 60 this writes "=J60".
                            ' Otherwise it sums the group's items, and the sum stops at the
                            ' NhomBuGia header while that block is open.
                            If PreviousThanhPhanHP.StartsWith("HSCP:") Then
                                WSfr.Cells(RowIndex, 7).Formula = "=J" & RowIndex
                            ElseIf RowIndex_NhomBuGia > 0 Then
                                WSfr.Cells(RowIndex, 7).Formula = "=SUM(J" & (GridChietTinh_ThhpStartRowIndex + 2) & ":J" & (RowIndex_NhomBuGia + 1) & ")"
                            Else
                                WSfr.Cells(RowIndex, 7).Formula = "=SUM(J" & (GridChietTinh_ThhpStartRowIndex + 2) & ":J" & RowIndex & ")"
                            End If
                            ' TichCacHeSo rows multiply coefficients. VLC, VLP and VLp fold into
                            ' VL, which uses only hsRVL. NC and M use hsBG×hsR×hsKV of their own
                            ' kind.
                            If ThanhPhanHP.StartsWith("TichCacHeSo:") Then
                                Dim sNhom As String = ThanhPhanHP.Replace("TichCacHeSo:", "")
                                If sNhom.ToUpper() = "VLC" Or sNhom.ToUpper() = "VLP" Then
                                    sNhom = "VL"
                                End If
                                If sNhom = "VL" Then
                                    WSfr.Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsR" & sNhom, iHMIndex)
                                Else
                                    WSfr.Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsBG" & sNhom, iHMIndex) & "*" & FindHeSoAddress(WBV.ActiveWorkbook, "hsR" & sNhom, iHMIndex) & "*" & FindHeSoAddress(WBV.ActiveWorkbook, "hsKV" & sNhom, iHMIndex)
                                End If
                            Else
                                WSfr.Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, ThanhPhanHP.Substring(5), iHMIndex)
                            End If
                            ' Column J is the group base times the coefficient, for example
                            ' "=H61*I61" at RowIndex 60.
                            WSfr.Cells(RowIndex, 9).Formula = "=Hz*Iz".Replace("z", RowIndex + 1)
                        Case "TongCP"
                            ' This sums the two rows above, 1-based RowIndex-1 and RowIndex. The
                            ' relocated stored formula written a few steps later goes to the same
                            ' cell.
                            WSfr.Range(RowIndex, 9).Formula = "=J" & (RowIndex - 1) & "+J" & RowIndex
                            value = arrRows(iRowIndex)("ThanhTien")
                            eRange.FromStr(1, 1, value)
                            KL = Converts.ToDbl(eRange.Value, 0)
                            eRange = New WelroVan.Range(Converts.ToStr(arrRows(iRowIndex).Item(9), ""))
                            value = RelocateFormula(eRange.Formula, x, RowIndex)
                            If Not value.StartsWith("=") Then
                                value = "=" & value
                            ElseIf value.StartsWith("==") Then
                                value = value.Substring(1)
                            End If
                            WSfr.Cells(RowIndex, 9).Formula = value
                            Dim sKyHieu As String = Converts.ToStr(WSfr.Cells(RowIndex, 5).Value, "")
                            If sKyHieu <> "" AndAlso Not KyHieu_RowIndexMap.ContainsKey(sKyHieu) Then KyHieu_RowIndexMap.Add(sKyHieu, RowIndex)
                        Case "CPTrucTiep"
                            ' A direct-cost row that follows item rows first closes the open
                            ' group.
                            If PreviousThanhPhanHP = "VT" Then
                                EndNhomVT(WS, PreviousThanhPhanHP, GridChietTinh_ThhpStartRowIndex, RowIndex)
                            End If
                            eRange = New WelroVan.Range(Converts.ToStr(arrRows(iRowIndex).Item(9), ""))
                            Try
                                value = RelocateFormula(eRange.Formula, x, RowIndex)
                                If Not value.StartsWith("=") Then
                                    value = "=" & value
                                End If
                                ' An empty relocated formula becomes "=0". A formula that fails to
                                ' write is shown to the user and then skipped, and the export
                                ' carries on.
                                If value = "=" Then
                                    value = "=0"
                                End If
                                WSfr.Cells(RowIndex, 9).Formula = value
                            Catch ex As Exception
                                MsgBox("Lỗi công thức CPTrucTiep: " & value)
                            End Try
                            Dim sKyHieu As String = Converts.ToStr(WSfr.Cells(RowIndex, 5).Value, "")
                            If sKyHieu <> "" AndAlso Not KyHieu_RowIndexMap.ContainsKey(sKyHieu) Then KyHieu_RowIndexMap.Add(sKyHieu, RowIndex)
                        Case "HSCP:hsCPC"
                            WSfr.Cells(RowIndex, 6).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, ThanhPhanHP.Substring(5), iHMIndex)
                            If Not PercentageRows.Contains(RowIndex) Then
                                PercentageRows.Add(RowIndex)
                            End If
                            eRange = New WelroVan.Range(Converts.ToStr(arrRows(iRowIndex).Item(9), ""))
                            value = RelocateFormula(eRange.Formula, x, RowIndex)
                            If Not value.StartsWith("=") Then
                                value = "=" & value
                            End If
                            WSfr.Cells(RowIndex, 9).Formula = value
                            Dim sKyHieu As String = Converts.ToStr(WSfr.Cells(RowIndex, 5).Value, "")
                            If sKyHieu <> "" AndAlso Not KyHieu_RowIndexMap.ContainsKey(sKyHieu) Then KyHieu_RowIndexMap.Add(sKyHieu, RowIndex)
                        Case Else
                            ' Any other HSCP row gets its coefficient link in column G and is
                            ' recorded in PercentageRows.
                            If ThanhPhanHP.StartsWith("HSCP:") Then
                                WSfr.Cells(RowIndex, 6).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, ThanhPhanHP.Substring(5), iHMIndex)
                                If Not PercentageRows.Contains(RowIndex) Then
                                    PercentageRows.Add(RowIndex)
                                End If
                            End If
                            Dim sKyHieu As String = Converts.ToStr(WSfr.Cells(RowIndex, 5).Value, "")
                            If sKyHieu <> "" AndAlso Not KyHieu_RowIndexMap.ContainsKey(sKyHieu) Then KyHieu_RowIndexMap.Add(sKyHieu, RowIndex)
                            eRange = New WelroVan.Range(Converts.ToStr(arrRows(iRowIndex).Item(9), ""))
                            Try
                                value = "=" & RelocateFormula(eRange.Formula, x, RowIndex)
                                ' If a "ghmc" row relocates to "=0+0", it is rewritten to add the
                                ' next two rows. With RowIndex 70 this gives "=J72+J73". Write
                                ' errors on these rows are swallowed.
                                If sKyHieu.ToLower() = "ghmc" AndAlso value = "=0+0" Then
                                    value = String.Format("=J{0}+J{1}", RowIndex + 2, RowIndex + 3)
                                End If
                                WSfr.Cells(RowIndex, 9).Formula = value
                            Catch ex As Exception
                            End Try
                            ' A SUMCVTH row registers its own cell, "J" & RowIndex+1, under a key
                            ' without a category type, so it does not depend on
                            ' GopCacCongTacGiongNhau.
                            If ThanhPhanHP = "SUMCVTH" Then
                                value = arrRows(iRowIndex)("ThanhTien")
                                eRange.FromStr(1, 1, value)
                                KL = Converts.ToDbl(eRange.Value, 0)
                                value = ChietTinh_CVMap_GetKey(iHMIndex, "", MaCongViec, TenCongViec, DonViTinh, KL, -1)
                                If Not ChietTinh_CVMap.ContainsKey(value) Then
                                    ChietTinh_CVMap.Add(value, "J" & (RowIndex + 1))
                                End If
                            End If
                    End Select

                    ' A "#" row ends the current job block. The block gets its borders, column C
                    ' is copied into D, and the row itself is bordered and made bold at 10 points.
                    If Converts.ToStr(arrRows(iRowIndex)("MSCV"), "") = "#" Then
                        If BMStartRowIndex > 0 Then
                            SetBorders(WSfr.Range(BMStartRowIndex, 0, RowIndex - 1, 9), SpreadsheetGear.BorderWeight.Hairline, SpreadsheetGear.LineStyle.None)
                            WSfr.Range(BMStartRowIndex, 0, RowIndex - 1, 9).VerticalAlignment = SpreadsheetGear.VAlign.Top
                        End If
                        WSfr.Cells(RowIndex, 3).Value = WSfr.Cells(RowIndex, 2).Value
                        SetBorders(WSfr.Range(RowIndex, 0, RowIndex, 9), SpreadsheetGear.BorderWeight.Hairline, SpreadsheetGear.LineStyle.None)
                        With WSfr.Range(RowIndex, 0, RowIndex, 9).Font
                            .Bold = True
                            .Size = 10
                        End With
                        BMStartRowIndex = -1
                        ' Clearing the previous kind stops the next row from treating this summary
                        ' row as a VT or HSCP neighbour.
                        PreviousThanhPhanHP = ""
                    End If
                    RowIndex += 1
                Next

                ' The loop registers a job only when the next job starts, so the last job is
                ' registered here. RowIndex is already one past the last written row, so "J" &
                ' RowIndex names that last row.
                If MaCongViec <> "" Then
                    eRange = New WelroVan.Range(Converts.ToStr(arrRows(arrRows.Length - 1).Item(9), ""))
                    KL = Converts.ToDbl(eRange.Value, 0)
                    If GopCacCongTacGiongNhau Then
                        value = ChietTinh_CVMap_GetKey(iHMIndex, "", MaCongViec, TenCongViec, DonViTinh, KL, -1)
                    Else
                        value = ChietTinh_CVMap_GetKey(iHMIndex, CStr(GridChietTinh_CategoryType), MaCongViec, TenCongViec, DonViTinh, KL, -1)
                    End If
                    If Not ChietTinh_CVMap.ContainsKey(value) Then
                        ChietTinh_CVMap.Add(value, "J" & RowIndex)
                    End If
                End If
                ' The last open job block has not been closed by a CV or "#" row, so its borders
                ' are drawn here.
                If BMStartRowIndex > 0 Then
                    SetBorders(WSfr.Range(BMStartRowIndex, 0, RowIndex - 1, 9), SpreadsheetGear.BorderWeight.Hairline, SpreadsheetGear.LineStyle.None)
                    WSfr.Range(BMStartRowIndex, 0, RowIndex - 1, 9).VerticalAlignment = SpreadsheetGear.VAlign.Top
                End If

                ' Column formats start six rows below the table start and run through RowIndex,
                ' the row after the last one written.
                WSfr.Range("B" & (NhomStartRowIndex + 6) & ":B" & RowIndex).HorizontalAlignment = SpreadsheetGear.HAlign.Center
                WSfr.Range("E" & (NhomStartRowIndex + 6) & ":E" & RowIndex).WrapText = True
                WSfr.Range("F" & (NhomStartRowIndex + 6) & ":F" & RowIndex).HorizontalAlignment = SpreadsheetGear.HAlign.Center
                WSfr.Range("G" & (NhomStartRowIndex + 6) & ":G" & RowIndex).HorizontalAlignment = SpreadsheetGear.HAlign.Right
                WSfr.Range("I" & (NhomStartRowIndex + 6) & ":I" & RowIndex).NumberFormat = "###,###,##0.0000"
                WSfr.Range("H" & (NhomStartRowIndex + 6) & ":H" & RowIndex).NumberFormat = "###,###,###,###,##0"
                WSfr.Range("J" & (NhomStartRowIndex + 6) & ":J" & RowIndex).NumberFormat = "###,###,###,###,##0"
                ' Column C, which holds the code text, is hidden. Column D keeps a copy of it.
                WSfr.Range("C5").EntireColumn.Hidden = True
                ' Every H or J cell with a positive value that is not computed by a formula,
                ' whether an empty formula or a plain constant, is shaded OrangeRed.
                For iRow As Integer = NhomStartRowIndex To RowIndex
                    With WSfr.Cells("H" & (iRow + 1))
                        If Converts.ToDbl(.Value, 0) > 0 Then
                            value = Converts.ToStr(.Formula, "")
                            If value = "" Then
                                .Interior.Color = System.Drawing.Color.OrangeRed
                            Else
                                If Not value.StartsWith("=") Then
                                    .Interior.Color = System.Drawing.Color.OrangeRed
                                End If
                            End If
                        End If
                    End With
                    With WSfr.Cells("J" & (iRow + 1))
                        If Converts.ToDbl(.Value, 0) > 0 Then
                            value = Converts.ToStr(.Formula, "")
                            If value = "" Then
                                .Interior.Color = System.Drawing.Color.OrangeRed
                            Else
                                If Not value.StartsWith("=") Then
                                    .Interior.Color = System.Drawing.Color.OrangeRed
                                End If
                            End If
                        End If
                    End With
                Next
                WSfr = Nothing
                ' This adds one spacer row after the table before the cursor goes back to the
                ' caller.
                RowIndex += 1
            Catch ex As Exception
                ' An exception is reported through mEEr.Report and is not rethrown. RowIndex keeps
                ' the value it had reached when the exception occurred.
                BrameNix.mEEr.Report(ex, "mExport_ChietTinh.Write_ChietTinhTheoTHKPHM_HM", "", Nothing)
            End Try
        End Function
#End Region
    End Module
End Namespace
