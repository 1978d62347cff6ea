' Writes one item's cost breakdown into a worksheet. Each source row is copied into columns A to
' J, and the row's Nhom tag then decides its formatting and formulas. Most cells become live
' formulas pointing at the 'Tiên lượng', 'Giá VL', 'Giá NC', 'Giá Máy', PTVT and THM sheets, or at
' rows written earlier in the same pass. Local state carries across rows in sorted order: the open
' block and group start rows, the running price and machine-component formula strings, and the
' module-level RowIndex_NhomBuGia. A CV row opens a block, Nhom* rows open cost groups inside it,
' and VT, BuGia and coefficient rows refer back to those rows. The module dictionaries
' ChietTinh_CVMap and PercentageRows are filled here for use by other code.
Imports RenreDex.THVL
Imports SpreadsheetGear
Imports SpreadsheetGear.Charts
Imports RenreDex.SG
Imports SpreadsheetGear.Shapes
Imports SpreadsheetGear.Drawing
Imports BrameNix

Namespace WeltaFen
Partial Module mExport_ChietTinh


    ''' <summary>
    ''' Writes Data from sheet row RowIndex (0-based) onward and leaves RowIndex one past the last
    ''' written row plus one blank row. It returns True on success and False after reporting any
    ''' exception. All A1 formula references add 1 to a 0-based row index; for example, row index 11
    ''' becomes "J12".
    ''' </summary>
    Private Function Write_ChietTinh_HM_ChietTinhDoc(ByVal Data As DataTable, ByVal iHMIndex As Int32, ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal WS As IWorksheet, ByRef RowIndex As Int32) As Boolean
        Dim Stt As Int32
        Try
            With WS
                ' With null or empty data the function only skips one row and exits, which returns
                ' the Boolean default False, the same result as a failure.
                If Data Is Nothing Then RowIndex += 1 : Exit Function
                If Data.Rows.Count = 0 Then RowIndex += 1 : Exit Function
                ' Columns C and D are set to text format so codes written there are not converted
                ' to numbers.
                .Range("C8:D8").EntireColumn.NumberFormat = "@"
                ' R is reused as a parser: FromStr loads a stored cell string and Value or Formula
                ' reads it back. Several cases also replace it with a new instance built from
                ' column 9 to get that column's formula.
                Dim R As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
                Dim sCP As String
                Dim sNhomcp As String = ""
                Dim sNhomPrev As String = ""
                ' The empty filter returns every row, sorted ascending by the RowIndex column. The
                ' group logic below depends on this order, because headers must come before the
                ' detail rows they govern.
                Dim SortedRows() As DataRow = Data.Select("", "RowIndex")
                ' Remembers the first sheet row of this table. Only a TH row on this exact row
                ' gets the large font, and the column formatting at the end is measured from it.
                Dim tbRowAddBegin As Int32 = RowIndex
                Dim NhomBegin As Int32 = -1
                Dim sLuongKey As String
                Dim sMSCV_Key As String = ""
                Dim sCP_ThanhPhan_Loai As String = ""
                Dim sMSCV As String
                Dim sCP_ThanhPhan_Nhom As String = ""
                Dim NhomVTBeginRow As Int32 = -1
                Dim NhomVLBeginRow As Integer = -1
                Dim NhomVLPBeginRow As Integer = -1
                Dim NhomNCBeginRow As Integer = -1
                Dim NhomMBeginRow As Integer = -1
                Dim GridChietTinh_NhomPreviousTPHP As String = "VL"

                Dim iBangGiaRow As Int32 = -1
                Dim iPTVTRow As Int32 = -1

                Dim sTLRows As String = ""
                Dim TienLuongRow As Int32 = -1
                Dim iDGRow As Int32 = -1
                Dim gr As String = ""
                Dim GCTCongThucChoTP_Nguyengia As String = ""
                Dim GCTCongThucChoTP_May As String = ""
                Dim GCTCongThucChoTP_Nhienlieu As String = ""

                ' Module-level row of the current adjustment (bù giá) header; -1 means none is
                ' open. Nearly every case resets it, so only BuGia rows right after a header see
                ' it.
                RowIndex_NhomBuGia = -1
                Dim InvTLRow As Int32 = -1
                Dim C6Inx_BeforeWrite As Boolean = False

                ' The child progress bar counts source rows, and each iteration sets its value to
                ' the number of rows done.
                mExport1File_Eta.ExportProgress_ChildProg_MaxValue = SortedRows.Length

                For RowIndexInTableData As Int32 = 0 To SortedRows.Length - 1
                    ' sNhomPrev is the tag of the previous source row. EndNhomVT and the
                    ' coefficient cases use it to tell how the current row was reached.
                    sNhomPrev = sNhomcp
                    sNhomcp = SortedRows(RowIndexInTableData)("Nhom")
                    Dim iDataRowIndex As Int32 = SortedRows(RowIndexInTableData)("RowIndex")
                    R = New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(SortedRows(RowIndexInTableData)("STT"), ""))
                    Dim iSttRow As Int32 = Converts.ToInt(Val(R.Value), 0)

                    sMSCV = SortedRows(RowIndexInTableData)("MSVT")

                    ' A "#" in MSCV marks a closing row. After its case is handled, it ends the
                    ' current block's borders and is itself drawn as a bordered bold row.
                    C6Inx_BeforeWrite = BrameNix.Converts.ToStr(SortedRows(RowIndexInTableData)("MSCV"), "") = "#"

                    Dim sCotLoai As String = ""
                    ' Columns 0 to 9 of the data row become sheet columns A to J, and later cases
                    ' overwrite some of them with formulas. When HienMSVT is off and column B is
                    ' empty, the D text is made white so it does not show.
                    For ColInx As Int32 = 0 To 9
                        sCP = SortedRows(RowIndexInTableData)(ColInx)
                        R.FromStr(1, 1, sCP)
                        .Cells(RowIndex, ColInx).Value = R.Value
                        If ColInx = 1 Then
                            sCotLoai = R.Value
                        ElseIf ColInx = 2 Then
                            Continue For
                        ElseIf ColInx = 3 Then
                            If Not HienMSVT And sCotLoai = "" Then .Cells(RowIndex, ColInx).Font.Color = System.Drawing.Color.White
                        End If
                    Next ColInx


                    ' Formatting and formulas depend on the row's tag. Each branch may overwrite
                    ' the raw values just copied into A to J.
                    Select Case sNhomcp
                        Case "TH"
                            'Tổng hợp
                            With .Range(RowIndex, 0, RowIndex, 9)
                                .Merge()
                                .HorizontalAlignment = HAlign.Center
                                With .Font
                                    .Bold = True
                                    ' IIf evaluates to 14 for the table's first row and 11 for any
                                    ' later TH row.
                                    .Size = IIf(RowIndex = tbRowAddBegin, 14, 11)
                                End With
                            End With
                        Case "CH"
                            'Chương hạng mục
                            With .Range(RowIndex, 0, RowIndex, 9)
                                .HorizontalAlignment = HAlign.Center
                                .WrapText = True
                                .VerticalAlignment = VAlign.Center
                                .Font.Bold = True
                            End With
                            mSGFunctions.SetBorders(.Range(RowIndex, 0, RowIndex, 9))
                            ' Each CH row rewrites the header cell D5 with the same label.
                            .Cells("D5").Value = "Mã hiệu"
                        Case "CV"
                            'Nhóm chi phí VL, VLP, NC, M, vv
                            sTLRows = SortedRows(RowIndexInTableData)("TLRows")

                            ' FindTLRow gets the previous TienLuongRow as a fallback argument. Its
                            ' result is treated as a 0-based row of the 'Tiên lượng' sheet: for
                            ' example, 10 produces 'Tiên lượng'!C11.
                            TienLuongRow = FindTLRow(SortedRows(RowIndexInTableData), iHMIndex, sTLRows, TienLuongRow, False)

                            ' The inverse conversion stores text of the form "a>b", and only the
                            ' part after ">" is kept. For "3>17", InvTLRow becomes 17. InvTLRow is
                            ' part of the THM lookup key used by BuGia and NhomBuGia1 rows.
                            InvTLRow = -1
                            If mExport_TienLuong.TienLuong_RowIndexConversionInv.ContainsKey(TienLuongRow) Then
                                sCP = mExport_TienLuong.TienLuong_RowIndexConversionInv(TienLuongRow)
                                InvTLRow = Converts.ToInt(Split(sCP, ">")(1), 0)
                            End If

                            ' A new CV row closes the previous block: that block's rows, from its
                            ' start to the row just above, get thin borders and top alignment.
                            If NhomBegin > 0 Then
                                mSGFunctions.SetBorders(.Range(NhomBegin, 0, RowIndex - 1, 9), BorderWeight.Thin)
                                With .Range(NhomBegin, 0, RowIndex - 1, 9)
                                    .VerticalAlignment = VAlign.Top
                                End With
                            End If

                            ' Any cost group still open from the previous block is finished before
                            ' the new block starts.
                            If NhomVTBeginRow > 0 Then
                                Call EndNhomVT(WS, sNhomPrev, NhomVTBeginRow, RowIndex)
                            End If

                            ' The stored column 9 formula was written for the row's original
                            ' position. RelocateFormula shifts it from the source RowIndex to the
                            ' sheet row actually used.
                            R = New MiraLio.WelroVan.Range(BrameNix.Converts.ToStr(SortedRows(RowIndexInTableData)(9), ""))
                            If R.Formula <> "" Then
                                With .Cells(RowIndex, 9)
                                    .Formula = "=" & RelocateFormula(R.Formula, SortedRows(RowIndexInTableData)("RowIndex"), RowIndex)
                                    .Font.Bold = True
                                    .Font.Color = System.Drawing.Color.Blue
                                    .Font.Size = 10
                                End With
                            End If


                            ' NhomBegin marks the start of this block. It is used when the block
                            ' is closed and as the row whose J value goes into the ChietTinh_CVMap
                            ' key.
                            NhomBegin = RowIndex


                            If TienLuongRow > 0 Then
                                With .Range(RowIndex, 2, RowIndex, 9)
                                    .NumberFormat = "General"
                                End With
                                ' Links the block's C, E and F cells to the matching 'Tiên lượng'
                                ' row, so later edits there flow through to this sheet.
                                .Cells(RowIndex, 2).Formula = "='Tiên lượng'!C" & TienLuongRow + 1
                                ' D receives the same formula as C because column C is hidden at
                                ' the end, which leaves D to show the code.
                                .Cells(RowIndex, 3).Formula = .Cells(RowIndex, 2).Formula
                                .Cells(RowIndex, 4).Formula = "='Tiên lượng'!D" & TienLuongRow + 1
                                .Cells(RowIndex, 5).Formula = "='Tiên lượng'!E" & TienLuongRow + 1
                            End If

                            ' Keeps the block's STT, MSCV, ThanhPhanHP and DVTinh values. Later
                            ' group and TongCP rows of the same block use them to build the
                            ' ChietTinh_CVMap key.
                            With SortedRows(RowIndexInTableData)
                                sCP = .Item("STT")
                                R.FromStr(1, 1, sCP)
                                Stt = Converts.ToInt(R.Value, 0)

                                sMSCV_Key = .Item("MSCV")
                                R.FromStr(1, 1, sMSCV_Key)
                                sMSCV_Key = R.Value

                                sCP_ThanhPhan_Loai = .Item("ThanhPhanHP")
                                R.FromStr(1, 1, sCP_ThanhPhan_Loai)
                                sCP_ThanhPhan_Loai = R.Value

                                sCP_ThanhPhan_Nhom = .Item("DVTinh")
                                R.FromStr(1, 1, sCP_ThanhPhan_Nhom)
                                sCP_ThanhPhan_Nhom = R.Value
                            End With


                            ' Group start rows and the adjustment header apply only within one
                            ' block, so they are cleared here. A block that lacks a group keeps -1
                            ' in that slot of the map value.
                            NhomVLBeginRow = -1
                            NhomVLPBeginRow = -1
                            NhomNCBeginRow = -1
                            NhomMBeginRow = -1
                            RowIndex_NhomBuGia = -1
                        Case "NhomVL", "NhomVLC", "NhomVLP", "NhomNC", "NhomM"
                            ' A new group header closes the previous group and becomes the start
                            ' row of the next one.
                            EndNhomVT(WS, sNhomPrev, NhomVTBeginRow, RowIndex)
                            NhomVTBeginRow = RowIndex

                            'Vật liệu, vật liệu chính, vật liệu phụ, nhân công, máy
                            .Range(RowIndex, 0, RowIndex, 9).Font.Color = System.Drawing.Color.Blue

                            ' Each group records its start row and sets the group type that later
                            ' VT rows read. When automatic repricing is on, it also points a 'Tiên
                            ' lượng' column at this header's J cell: column index 13 is N for VL
                            ' and VLC, 14 is O for VLP, 15 is P for NC, and 16 is Q for M.
                            Select Case sNhomcp
                                Case "NhomVL"
                                    NhomVLBeginRow = RowIndex
                                    GridChietTinh_NhomPreviousTPHP = "NhomVL"
                                    If TuDongTinhLaiDonGia_VL AndAlso TienLuongRow > 0 Then
                                        wsTL.Cells(TienLuongRow, 13).Formula = "='Chiết tính'!J" & RowIndex + 1
                                    End If
                                Case "NhomVLC"
                                    NhomVLBeginRow = RowIndex
                                    GridChietTinh_NhomPreviousTPHP = "NhomVLC"
                                    If TuDongTinhLaiDonGia_VL AndAlso TienLuongRow > 0 Then
                                        wsTL.Cells(TienLuongRow, 13).Formula = "='Chiết tính'!J" & RowIndex + 1
                                    End If
                                Case "NhomVLP"
                                    NhomVLPBeginRow = RowIndex
                                    GridChietTinh_NhomPreviousTPHP = "NhomVLP"
                                    If TuDongTinhLaiDonGia_VL AndAlso TienLuongRow > 0 Then
                                        wsTL.Cells(TienLuongRow, 14).Formula = "='Chiết tính'!J" & RowIndex + 1
                                    End If
                                Case "NhomNC"
                                    NhomNCBeginRow = RowIndex
                                    GridChietTinh_NhomPreviousTPHP = "NhomNC"
                                    If TuDongTinhLaiDonGia_VL AndAlso TienLuongRow > 0 Then
                                        wsTL.Cells(TienLuongRow, 15).Formula = "='Chiết tính'!J" & RowIndex + 1
                                    End If
                                Case "NhomM"
                                    NhomMBeginRow = RowIndex
                                    GridChietTinh_NhomPreviousTPHP = "NhomM"
                                    If TuDongTinhLaiDonGia_VL AndAlso TienLuongRow > 0 Then
                                        wsTL.Cells(TienLuongRow, 16).Formula = "='Chiết tính'!J" & RowIndex + 1
                                    End If

                                    ' A machine group starts new running formulas for the
                                    ' original-price, operator and fuel parts, which BuGia and
                                    ' NhomBuGia1 rows read later.
                                    RowIndex_NhomBuGia = -1

                                    GCTCongThucChoTP_Nguyengia = ""
                                    GCTCongThucChoTP_May = ""
                                    GCTCongThucChoTP_Nhienlieu = ""
                            End Select

                            ' gr collects the "+G*H" terms of the current group's priced rows, and
                            ' iDGRow marks its percentage row. Both start empty for each new
                            ' group.
                            gr = ""
                            iDGRow = -1
                            If ChiTinhCPVatTu Then
                                ' The key combines the block's saved identity with the value of J
                                ' on its CV row. The stored value is "VL;VLP;NC;M" start rows, for
                                ' example "12;-1;15;18". Each later group header of the same block
                                ' overwrites it, so the final entry holds every start row reached.
                                sLuongKey = ChietTinh_CVMap_GetKey(iHMIndex, Stt, sMSCV_Key, sCP_ThanhPhan_Loai, sCP_ThanhPhan_Nhom, Converts.ToDbl(.Cells(NhomBegin, 9).Value, 0), -1)
                                If Not ChietTinh_CVMap.ContainsKey(sLuongKey) Then
                                    ChietTinh_CVMap.Add(sLuongKey, NhomVLBeginRow & ";" & NhomVLPBeginRow & ";" & NhomNCBeginRow & ";" & NhomMBeginRow)
                                Else
                                    ChietTinh_CVMap(sLuongKey) = NhomVLBeginRow & ";" & NhomVLPBeginRow & ";" & NhomNCBeginRow & ";" & NhomMBeginRow
                                End If
                            End If

                            RowIndex_NhomBuGia = -1
                        Case "VT"
                            'Vật tư
                            iBangGiaRow = -1

                            ' When the PTVT sheet has a row for this item, quantity column G links
                            ' to its column G.
                            iPTVTRow = FindPTVTRow(SortedRows(RowIndexInTableData), iHMIndex, TienLuongRow)
                            If iPTVTRow > 0 Then
                                .Cells(RowIndex, 6).Formula = "=PTVT!G" & iPTVTRow + 1
                            End If

                            ' G keeps four decimals whether it holds a formula or the copied raw
                            ' value.
                            .Cells(RowIndex, 6).NumberFormat = "###,##0.0000"

                            iBangGiaRow = -1

                            ' A code starting with "Z" and ending in "999" marks a percentage row.
                            ' Its price in H is the sum of the G*H products written so far in this
                            ' group, divided by 100. With gr "+G12*H12+G13*H13", H becomes
                            ' "=(G12*H12+G13*H13)/100".
                            If sMSCV.StartsWith("Z") And sMSCV.EndsWith("999") Then
                                .Cells(RowIndex, 7).Formula = "=(0)/100"
                                If gr.Length >= 2 Then '1 chữ "+" và 1 chữ số
                                    ' Substring(1) drops the leading "+" of the first term. The
                                    ' length check requires at least the sign and one more
                                    ' character.
                                    .Cells(RowIndex, 7).Formula = "=(" & gr.Substring(1) & ")/100"
                                End If
                                iDGRow = RowIndex
                                .Cells(RowIndex, 8).Formula = "='Tiên lượng'!" & IIf(GridChietTinh_NhomPreviousTPHP = "NhomM", "X", IIf(GridChietTinh_NhomPreviousTPHP = "NhomNC", "W", "V")) & TienLuongRow + 1
                            Else

                                'Đơn giá, hệ số điều chỉnh, thành tiền
                                gr = gr & "+Gz*Hz".Replace("z", RowIndex + 1)
                                ' For machines, the name, unit and price come from 'Giá Máy'. The
                                ' price column is J when CoBuGiaCM is set and O otherwise.
                                If GridChietTinh_NhomPreviousTPHP = "NhomM" Then
                                    iBangGiaRow = FindMRow(SortedRows(RowIndexInTableData), iHMIndex)
                                    If iBangGiaRow > 0 Then
                                        ' The formula prefixes the price-sheet name with " - " as
                                        ' text, so E shows a derived label instead of the copied
                                        ' value.
                                        .Cells(RowIndex, 4).Formula = "="" - "" & 'Giá Máy'!E" & iBangGiaRow + 1
                                        .Cells(RowIndex, 5).Formula = "='Giá Máy'!F" & iBangGiaRow + 1
                                        .Cells(RowIndex, 7).Formula = "='Giá Máy'!" & IIf(CoBuGiaCM, "J", "O") & iBangGiaRow + 1
                                    ElseIf sMSCV = "" Then
                                        sCP = SortedRows(RowIndexInTableData)("ThanhPhanHP")
                                        R.FromStr(1, 1, sCP)
                                        ' Mid(…, 4) skips the first three characters of the
                                        ' component text before the "theo đơn giá" test. When no
                                        ' price-sheet row exists and the item code is empty, this
                                        ' text decides whether H takes the item's own unit price
                                        ' from 'Tiên lượng' (Q for machines, P for labour, N for
                                        ' materials).
                                        sCP = Mid(Converts.ToStr(R.Value, ""), 4)
                                        If sCP.ToLower.Contains("theo đơn giá") Then
                                            .Cells(RowIndex, 7).Formula = "='Tiên lượng'!Q" & TienLuongRow + 1
                                        End If
                                    End If
                                ElseIf GridChietTinh_NhomPreviousTPHP = "NhomNC" Then
                                    iBangGiaRow = FindNCRow(SortedRows(RowIndexInTableData), iHMIndex)
                                    If iBangGiaRow > 0 Then
                                        .Cells(RowIndex, 4).Formula = "="" - "" & 'Giá NC'!E" & iBangGiaRow + 1
                                        .Cells(RowIndex, 5).Formula = "='Giá NC'!F" & iBangGiaRow + 1
                                        .Cells(RowIndex, 7).Formula = "='Giá NC'!K" & iBangGiaRow + 1
                                    ElseIf sMSCV = "" Then
                                        sCP = SortedRows(RowIndexInTableData)("ThanhPhanHP")
                                        R.FromStr(1, 1, sCP)
                                        sCP = Mid(Converts.ToStr(R.Value, ""), 4)
                                        If sCP.ToLower.Contains("theo đơn giá") Then
                                            .Cells(RowIndex, 7).Formula = "='Tiên lượng'!P" & TienLuongRow + 1
                                        End If
                                    End If
                                ElseIf GridChietTinh_NhomPreviousTPHP.StartsWith("NhomVL") Then
                                    ' Material groups, meaning any type starting with "NhomVL",
                                    ' take name, unit and price column V from 'Giá VL'.
                                    iBangGiaRow = FindVLRow(SortedRows(RowIndexInTableData), iHMIndex)
                                    'Đơn giá tại Giá VL có sẵn thì lấy đơn giá đó, không thì lấy đơn giá tại Tiên lượng
                                    If iBangGiaRow > 0 Then
                                        .Cells(RowIndex, 4).Formula = "="" - "" & 'Giá VL'!E" & iBangGiaRow + 1
                                        .Cells(RowIndex, 5).Formula = "='Giá VL'!F" & iBangGiaRow + 1
                                        .Cells(RowIndex, 7).Formula = "='Giá VL'!V" & iBangGiaRow + 1
                                    ElseIf sMSCV = "" Then
                                        sCP = SortedRows(RowIndexInTableData)("ThanhPhanHP")
                                        R.FromStr(1, 1, sCP)
                                        sCP = Mid(Converts.ToStr(R.Value, ""), 4)
                                        If sCP.ToLower.Contains("theo đơn giá") Then
                                            .Cells(RowIndex, 7).Formula = "='Tiên lượng'!N" & TienLuongRow + 1
                                        End If
                                    End If
                                End If
                            End If


                            .Cells(RowIndex, 8).Formula = "='Tiên lượng'!" & IIf(GridChietTinh_NhomPreviousTPHP = "NhomM", "X", IIf(GridChietTinh_NhomPreviousTPHP = "NhomNC", "W", "V")) & TienLuongRow + 1
                            .Cells(RowIndex, 9).Formula = "=PRODUCT(Gz;Hz;Iz)".Replace("z", RowIndex + 1)
                            ' For a priced machine row, three running sums grow by quantity ×
                            ' factor × the machine's K, L or M component on 'Giá Máy'. Each term
                            ' starts with "+", which is why the readers strip the first character.
                            If GridChietTinh_NhomPreviousTPHP = "NhomM" AndAlso iBangGiaRow > 0 Then
                                GCTCongThucChoTP_Nguyengia = GCTCongThucChoTP_Nguyengia & ("+PRODUCT(Gz;Iz;'Giá Máy'!K" & iBangGiaRow + 1 & ")").Replace("z", RowIndex + 1)
                                GCTCongThucChoTP_May = GCTCongThucChoTP_May & ("+PRODUCT(Gz;Iz;'Giá Máy'!L" & iBangGiaRow + 1 & ")").Replace("z", RowIndex + 1)
                                GCTCongThucChoTP_Nhienlieu = GCTCongThucChoTP_Nhienlieu & ("+PRODUCT(Gz;Iz;'Giá Máy'!M" & iBangGiaRow + 1 & ")").Replace("z", RowIndex + 1)
                            End If

                            RowIndex_NhomBuGia = -1
                        Case "BuGia"
                            ' A BuGia row is matched on the lower-cased text in E. The first of
                            ' "nguyên giá", "lái" and "nhiên liệu" found picks which machine
                            ' running sum becomes its J. When that sum is empty, the copied J is
                            ' left unchanged.
                            Dim sMSHH As String = Converts.ToStr(.Cells(RowIndex, 4).Value, "")
                            If sMSHH <> "" Then
                                sMSHH = sMSHH.ToLower
                                If sMSHH.Contains("nguyên giá") Then
                                    If GCTCongThucChoTP_Nguyengia <> "" Then
                                        .Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nguyengia.Substring(1)
                                    End If
                                ElseIf sMSHH.Contains("lái") Then
                                    If GCTCongThucChoTP_May <> "" Then
                                        .Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_May.Substring(1)
                                    End If
                                ElseIf sMSHH.Contains("nhiên liệu") Then
                                    If GCTCongThucChoTP_Nhienlieu <> "" Then
                                        .Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nhienlieu.Substring(1)
                                    End If
                                End If
                            End If
                            ' When an adjustment header is open, its J is set again to sum every
                            ' row below it down to this one. For a header at row index 20 and the
                            ' current row 23, the formula is "=SUM(J22:J24)". Rewriting it on each
                            ' BuGia row means the last one covers the whole run.
                            If RowIndex_NhomBuGia > 0 Then
                                Dim sTHM As String = ""

                                If iDGRow > 0 Then
                                    Dim sTHMKey As String = iHMIndex & ">" & sMSCV_Key & ">" & InvTLRow
                                    If mExport_THM.THM_CVMap.ContainsKey(sTHMKey) Then

                                        Dim iTHMRow As Int32 = mExport_THM.THM_CVMap(sTHMKey)
                                        If iTHMRow > 0 Then
                                            sTHM = "+PRODUCT(G" & iDGRow + 1 & ";I" & iDGRow + 1 & ";" & ("THM!Xz-THM!Rz").Replace("z", iTHMRow + 1) & ")"
                                        End If
                                    End If

                                End If
                                .Cells(RowIndex_NhomBuGia, 9).Formula = "=SUM(J" & RowIndex_NhomBuGia + 2 & ":J" & RowIndex + 1 & ")" & sTHM
                            End If

                        ' A NhomBuGia1 header carries its own adjustment formula. RowIndex_NhomBuGia now
                        ' points at it, so a BuGia row that follows replaces its J with the SUM.
                        Case "NhomBuGia1"
                            RowIndex_NhomBuGia = RowIndex
                            ' NhomBuGia1 builds the same THM term as BuGia, but writes the machine
                            ' sum straight into its own J. An empty E cell or an empty matching
                            ' sum leaves the copied J unchanged.
                            Dim sMSHH As String = Converts.ToStr(.Cells(RowIndex, 4).Value, "")
                            If sMSHH = "" Then Exit Select

                            Dim sTHM As String = ""

                            If iDGRow > 0 Then
                                Dim sTHMKey As String = iHMIndex & ">" & sMSCV_Key & ">" & InvTLRow
                                If mExport_THM.THM_CVMap.ContainsKey(sTHMKey) Then

                                    Dim iTHMRow As Int32 = mExport_THM.THM_CVMap(sTHMKey)
                                    If iTHMRow > 0 Then
                                        sTHM = "+PRODUCT(G" & iDGRow + 1 & ";I" & iDGRow + 1 & ";" & ("THM!Xz-THM!Rz").Replace("z", iTHMRow + 1) & ")"
                                    End If
                                End If

                            End If

                            ' As in BuGia, the first matching keyword picks the running sum used.
                            sMSHH = sMSHH.ToLower
                            If sMSHH.Contains("nguyên giá") Then
                                If GCTCongThucChoTP_Nguyengia = "" Then Exit Select
                                .Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nguyengia.Substring(1) & sTHM
                            ElseIf sMSHH.Contains("lái") Then
                                If GCTCongThucChoTP_May = "" Then Exit Select
                                .Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_May.Substring(1) & sTHM
                            ElseIf sMSHH.Contains("nhiên liệu") Then
                                If GCTCongThucChoTP_Nhienlieu = "" Then Exit Select
                                .Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nhienlieu.Substring(1) & sTHM
                            End If

                        Case "NhomBuGia"
                            ' A plain NhomBuGia header only opens the adjustment range. Its J is
                            ' written by the BuGia rows that follow.
                            RowIndex_NhomBuGia = RowIndex

                        Case "HSCP:hsTTPK"
                            ' A hsTTPK row closes the cost groups entirely. Clearing the group
                            ' type and the running sums stops later rows from adding to the
                            ' finished group.
                            EndNhomVT(WS, sNhomPrev, NhomVTBeginRow, RowIndex)
                            NhomVTBeginRow = -1
                            RowIndex_NhomBuGia = -1
                            GridChietTinh_NhomPreviousTPHP = ""

                            GCTCongThucChoTP_Nguyengia = ""
                            GCTCongThucChoTP_May = ""
                            GCTCongThucChoTP_Nhienlieu = ""

                            With .Cells(RowIndex, 6)
                                ' Substring(5) removes the "HSCP:" prefix, so the coefficient name
                                ' is passed to FindHeSoAddress, and G shows that coefficient's
                                ' cell.
                                .Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, sNhomcp.Substring(5), iHMIndex)
                            End With
                            ' The row is recorded once in PercentageRows so other code can treat
                            ' its G as a percentage.
                            If Not PercentageRows.Contains(RowIndex) Then PercentageRows.Add(RowIndex)
                            R = New MiraLio.WelroVan.Range(BrameNix.Converts.ToStr(SortedRows(RowIndexInTableData)(9), ""))
                            .Cells(RowIndex, 9).Formula = "=" & RelocateFormula(R.Formula, SortedRows(RowIndexInTableData)("RowIndex"), RowIndex)
                        Case "HSCP:hsRVL", "HSCP:hsRNC", "HSCP:hsKVNC",
                            "HSCP:hsBGNC",
                            "HSCP:hsRM", "HSCP:hsKVM", "HSCP:hsBGM",
                            "TichCacHeSo:VL", "TichCacHeSo:VLC", "TichCacHeSo:VLp", "TichCacHeSo:VLP", "TichCacHeSo:NC", "TichCacHeSo:M"
                            ' Consecutive coefficient rows chain: H takes the J of the row above,
                            ' which is already multiplied. Otherwise H sums the group's J cells
                            ' from the row after its header, stopping at the adjustment header if
                            ' one is open and at the row above otherwise.
                            If sNhomPrev.StartsWith("HSCP:") Then
                                .Cells(RowIndex, 7).Formula = "=J" & RowIndex
                            ElseIf RowIndex_NhomBuGia > 0 Then
                                ' The end row is the adjustment header itself. Rows below it are
                                ' already summed inside that header's J, so they are left out.
                                .Cells(RowIndex, 7).Formula = "=SUM(J" & NhomVTBeginRow + 2 & ":J" & RowIndex_NhomBuGia + 1 & ")"
                            Else
                                ' "J" & RowIndex is the 1-based address of the row above. With the
                                ' group header at 30 and this row at 36, the result is
                                ' "=SUM(J32:J36)".
                                .Cells(RowIndex, 7).Formula = "=SUM(J" & NhomVTBeginRow + 2 & ":J" & RowIndex & ")"
                            End If

                            With .Cells(RowIndex, 8)

                                ' For a product of coefficients, VLC, VLP and VLp all fold to VL,
                                ' since the comparison uses ToUpper. VL uses only its hsR
                                ' coefficient, while NC and M multiply their hsBG, hsR and hsKV
                                ' coefficients.
                                If sNhomcp.StartsWith("TichCacHeSo:") Then
                                    Dim sTenHeSoTMP As String = sNhomcp.Replace("TichCacHeSo:", "")
                                    If sTenHeSoTMP.ToUpper = "VLC" Or sTenHeSoTMP.ToUpper = "VLP" Then sTenHeSoTMP = "VL"
                                    If sTenHeSoTMP = "VL" Then
                                        .Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsR" & sTenHeSoTMP, iHMIndex)
                                    Else
                                        .Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsBG" & sTenHeSoTMP, iHMIndex) & "*" & FindHeSoAddress(WBV.ActiveWorkbook, "hsR" & sTenHeSoTMP, iHMIndex) & "*" & FindHeSoAddress(WBV.ActiveWorkbook, "hsKV" & sTenHeSoTMP, iHMIndex)
                                    End If
                                Else
                                    .Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, sNhomcp.Substring(5), iHMIndex)
                                End If

                            End With
                            ' J multiplies the base in H by the coefficient in I.
                            .Cells(RowIndex, 9).Formula = "=Hz*Iz".Replace("z", RowIndex + 1)
                        Case "TongCP"
                            .Range(RowIndex, 9).Formula = "=J" & RowIndex - 1 & "+J" & RowIndex
                            With .Range(RowIndex, 0, RowIndex, 9).Font
                                .Bold = True
                                .Color = System.Drawing.Color.Blue
                                .Size = 10
                            End With
                            sCP = SortedRows(RowIndexInTableData)("ThanhTien")
                            R.FromStr(1, 1, sCP)
                            Dim ThanhTien As Double = Converts.ToDbl(R.Value, 0)

                            R = New MiraLio.WelroVan.Range(BrameNix.Converts.ToStr(SortedRows(RowIndexInTableData)(9), ""))
                            ' The relocated stored formula replaces the J formula written at the
                            ' start of this case.
                            .Cells(RowIndex, 9).Formula = "=" & RelocateFormula(R.Formula, SortedRows(RowIndexInTableData)("RowIndex"), RowIndex)

                            ' The key is built like the one in the group header case, but from
                            ' this row's J value, and it is added only when absent. The value is
                            ' this row's J address, such as "J41".
                            sLuongKey = ChietTinh_CVMap_GetKey(iHMIndex, Stt, sMSCV_Key, sCP_ThanhPhan_Loai, sCP_ThanhPhan_Nhom, Converts.ToDbl(.Cells(RowIndex, 9).Value, 0), -1)
                            If Not ChietTinh_CVMap.ContainsKey(sLuongKey) Then ChietTinh_CVMap.Add(sLuongKey, "J" & RowIndex + 1)
                        Case "CPTrucTiep"
                            ' A direct-cost row closes a group only when it directly follows a VT
                            ' row.
                            If sNhomPrev = "VT" Then
                                EndNhomVT(WS, sNhomPrev, NhomVTBeginRow, RowIndex)
                            End If
                            R = New MiraLio.WelroVan.Range(BrameNix.Converts.ToStr(SortedRows(RowIndexInTableData)(9), ""))
                            .Cells(RowIndex, 9).Formula = "=" & RelocateFormula(R.Formula, SortedRows(RowIndexInTableData)("RowIndex"), RowIndex)
                        Case "HSCP:hsCPC"
                            With .Cells(RowIndex, 6)
                                .Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, sNhomcp.Substring(5), iHMIndex)
                            End With
                            If Not PercentageRows.Contains(RowIndex) Then PercentageRows.Add(RowIndex)
                            R = New MiraLio.WelroVan.Range(BrameNix.Converts.ToStr(SortedRows(RowIndexInTableData)(9), ""))
                            .Cells(RowIndex, 9).Formula = "=" & RelocateFormula(R.Formula, SortedRows(RowIndexInTableData)("RowIndex"), RowIndex)

                        Case Else
                            ' Any other HSCP coefficient gets the same treatment as hsTTPK and
                            ' hsCPC in G: a coefficient link plus a PercentageRows entry. Every
                            ' row reaching this branch gets its stored J formula relocated.
                            If sNhomcp.StartsWith("HSCP:") Then
                                With .Cells(RowIndex, 6)
                                    .Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, sNhomcp.Substring(5), iHMIndex)
                                End With
                                If Not PercentageRows.Contains(RowIndex) Then PercentageRows.Add(RowIndex)
                            End If

                            R = New MiraLio.WelroVan.Range(BrameNix.Converts.ToStr(SortedRows(RowIndexInTableData)(9), ""))
                            .Cells(RowIndex, 9).Formula = "=" & RelocateFormula(R.Formula, SortedRows(RowIndexInTableData)("RowIndex"), RowIndex)

                            ' Before-tax and after-tax totals are made bold at size 10.
                            If sNhomcp = "CPTruocThue" Or sNhomcp = "CPSauThue" Then
                                With .Range(RowIndex, 0, RowIndex, 9).Font
                                    .Bold = True
                                    .Size = 10
                                End With
                            End If
                    End Select ' Case sNhomcp

                    ' The "#" closing row draws borders for the block above it, copies C into D
                    ' because C is hidden, and borders itself. NhomBegin is set to -1 so the next
                    ' CV row or the end of the loop does not border the same rows again.
                    If C6Inx_BeforeWrite Then
                        If NhomBegin > 0 Then
                            mSGFunctions.SetBorders(.Range(NhomBegin, 0, RowIndex - 1, 9), BorderWeight.Thin)
                            With .Range(NhomBegin, 0, RowIndex - 1, 9)
                                .VerticalAlignment = VAlign.Top
                            End With
                        End If
                        .Cells(RowIndex, 3).Value = .Cells(RowIndex, 2).Value
                        mSGFunctions.SetBorders(.Range(RowIndex, 0, RowIndex, 9), BorderWeight.Thin)
                        With .Range(RowIndex, 0, RowIndex, 9).Font
                            .Bold = True
                            .Size = 10
                        End With
                        NhomBegin = -1
                        sNhomPrev = ""
                    End If
                    ' A negative Height in the source row hides the sheet row, but the row is
                    ' still written.
                    If SortedRows(RowIndexInTableData)("Height") < 0 Then
                        .Cells(RowIndex, 0).EntireRow.Hidden = True
                    End If
                    ' Exactly one sheet row is used per source row, which keeps relocated formulas
                    ' and recorded row numbers in step.
                    RowIndex += 1

                    mExport1File_Eta.ExportProgress_ChildProg_Value = RowIndexInTableData + 1
                Next RowIndexInTableData
                ' After the last row, any open group and block are closed the same way a following
                ' CV row would close them.
                If NhomVTBeginRow > 0 Then Call EndNhomVT(WS, sNhomPrev, NhomVTBeginRow, RowIndex)
                If NhomBegin > 0 Then
                    mSGFunctions.SetBorders(.Range(NhomBegin, 0, RowIndex - 1, 9), BorderWeight.Thin)
                    With .Range(NhomBegin, 0, RowIndex - 1, 9)
                        .VerticalAlignment = VAlign.Top
                    End With
                End If
                ' "B" & tbRowAddBegin + 6 is the 1-based address of the sixth written row. For
                ' example, starting at row 0 gives B6:B{last}, so the first five rows of the table
                ' keep their own formatting.
                With .Range("B" & tbRowAddBegin + 6 & ":B" & RowIndex)
                    .HorizontalAlignment = HAlign.Center
                End With
                With .Range("E" & tbRowAddBegin + 6 & ":E" & RowIndex)
                    .WrapText = True
                End With
                With .Range("F" & tbRowAddBegin + 6 & ":F" & RowIndex)
                    .HorizontalAlignment = HAlign.Center
                End With
                With .Range("G" & tbRowAddBegin + 6 & ":G" & RowIndex)
                    .HorizontalAlignment = HAlign.Right
                End With
                With .Range("I" & tbRowAddBegin + 6 & ":I" & RowIndex)
                    .NumberFormat = "###,###,##0.0000"
                End With
                With .Range("H" & tbRowAddBegin + 6 & ":H" & RowIndex)
                    .NumberFormat = "###,###,###,###,##0"
                End With
                With .Range("J" & tbRowAddBegin + 6 & ":J" & RowIndex)
                    .NumberFormat = "###,###,###,###,##0"
                End With

                ' Column C is hidden for the whole sheet, and D shows its copy.
                .Range("C5").EntireColumn.Hidden = True

            End With
            ' The extra increment leaves one blank row before whatever the caller writes next.
            RowIndex += 1
            Return True
        Catch ex As Exception
            ' The error is reported under this function's label and the function returns False.
            ' RowIndex keeps whatever value it had when the error was thrown.
            Call mEEr.Report(ex, "mExport_ChietTinh.Write_ChietTinhDoc_HM", "", Nothing)
            Return False

        End Try
    End Function

End Module
End Namespace
