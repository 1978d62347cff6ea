' Writes one work item's cost-breakdown block into the 'Chiết tính' worksheet from the item's
' Data14 table, turning each source row into cell values, formatting and live formulas. Rows are
' processed in RowIndex order and dispatched on their Nhom code. Work headers (CV) open a block
' linked to a 'Tiên lượng' quantity row, and group headers (NhomVL, NhomNC, NhomM and others) open
' resource groups. VT rows pull prices from the 'Giá VL', 'Giá NC', 'Giá Máy' and PTVT sheets,
' while coefficient and total rows chain formulas onto the rows above them. Local trackers carry
' the current group's rows and running sums from one iteration to the next, so row order in Data14
' shapes every formula; module-level maps and flags are read or filled along the way, and the
' caller's RowIndex advances as rows are written.
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports SpreadsheetGear.Data
Imports SpreadsheetGear.Shapes
Imports SpreadsheetGear.Windows.Forms
Imports SpreadsheetGear.Charting

Imports System.Drawing
Imports System.Linq

Imports MiraLio
Imports MiraLio.CacTinhToan
Imports MiraLio.mDatas
Imports MiraLio.WelroVan
Imports MiraLio.WelroVan.mdvtwb


Imports BrameNix.mEEr
Imports BrameNix.Strings
Imports BrameNix.Converts

Imports BrameNix.DTable.Select
Imports EtaImport.mFindRow1

Imports BrameNix.DTable.Constants
Imports BrameNix.DTable.Convert

Imports RenreDex.SG.mSGFunctions

Imports BrameNix.Strings.Convert
Imports RenreDex.ImportExcel.mImportFunctions
Imports RenreDex.mVariables

Imports RenreDex.TVDT.QLVB.mImportAllKeHoachChung
Imports RenreDex.TVDT.KhoTaiLieu

Namespace WeltaFen
Partial Module mExport_ChietTinh


#Region "Functions"

#Region "Write"

    ''' <summary>
    ''' Worksheet cells are addressed with zero-based row and column indexes, while formula text
    ''' uses one-based A1 addresses, which is why RowIndex + 1 appears in most formulas: zero-based
    ''' row 14 is A1 row 15. RowIndex is ByRef and carries the result back to the caller, ending
    ''' past the written block plus one spare row, or one past its start when Data14 is missing or
    ''' empty. The Boolean result is False on every path shown.
    ''' </summary>
    Private Function Write_ChietTinh_HM_ChietTinhDoc_TachTieuDe(ByVal HMData As cHMData, ByVal iHMIndex As Integer, ByVal WBV As WorkbookView, ByVal WS As IWorksheet, ByRef RowIndex As Integer) As Boolean

        Try
            Dim arrNhom() As String = New String() {"", "STT", "Mã hiệu", "Thành phần hao phí", "Đơn vị", "Định mức", "Đơn giá", "Hệ số", "Thành tiền"}

            With WS
                ' A missing Data14 and an empty one are treated alike: one row is skipped so the
                ' caller's layout still moves on.
                Dim Data14 As DataTable = HMData.Datas("Data14")
                If Data14 Is Nothing Then
                    RowIndex += 1
                    Return False
                ElseIf Data14.Rows.Count = 0 Then
                    RowIndex += 1
                    Return False
                End If

                ' Columns C and D get text format before any value is written, so codes with
                ' leading zeros are kept as text rather than turned into numbers.
                With .Range("C8:D8")
                    .EntireColumn.NumberFormat = "@"
                End With

                ' cell serves as a parser, turning stored strings into a value or formula. After
                ' the column loop it still holds column 9 (J) of the current source row, which the
                ' NhomBuGia case reads.
                Dim cell As New MiraLio.WelroVan.Range(-1, -1)
                Dim sItemCode As String
                Dim NhomVT As String = ""
                Dim NhomVTPrev As String = ""

                Dim arrStr() As String

                ' Select with an empty filter returns every row ordered by the RowIndex column, so
                ' output follows source row order whatever the table's physical order.
                Dim SortedRows() As DataRow = Data14.Select("", "RowIndex")
                ' STTopRow is the first output row; a TH title written on it gets the larger font.
                Dim STTopRow As Integer = RowIndex
                ' CVTopRow is the header row of the open CV block, -1 when none is open; block
                ' formatting is applied only when the next CV starts or after the loop.
                Dim CVTopRow As Integer = -1
                Dim tlTT_TLRows As String = ""
                ' Zero-based row on 'Tiên lượng' matched to the current CV; 0 or less means no
                ' match, and the formulas that depend on it fall back to copied values.
                Dim tlTT_StartChietTinhRow As Integer = -1
                ' Row of the current group's Z…999 percentage line, used as the base of the THM
                ' adjustment term.
                Dim GridChietTinh_Nguyenlieu_RowIndex As Integer = -1
                Dim tlTT_MSVT As String

                Dim NhomVTBeginRow As Integer = -1
                ' tlTT_VL, tlTT_VLp, tlTT_NC and tlTT_M hold the header rows of the current CV's
                ' material, auxiliary material, labour and machine groups. Their J cells are the
                ' group totals summed by the hsTTPK and CPTrucTiep rows, and tlTT_VLC is reused
                ' for the hsTTPK row.
                Dim tlTT_VL As Integer = -1
                Dim tlTT_VLp As Integer = -1
                Dim tlTT_VLC As Integer = -1
                ' Group code of the current group, which decides the price sheet and the 'Tiên
                ' lượng' column (V, W or X) that a VT row references.
                Dim tlTT_Nhom As String = "VL"
                Dim tlTT_NC As Integer = -1
                Dim tlTT_M As Integer = -1
                ' Row of the NhomBuGia line in the current group; once it is set, coefficient rows
                ' sum the group only down to it.
                Dim tlTT_NhomBuGia As Integer = -1

                Dim TenHeader As String = ""

                ' Accumulates '+G{n}*H{n}' terms for the ordinary resources of the current group,
                ' consumed by the Z…999 percentage line.
                Dim TLTT_DinhMucVT As String = ""
                Dim CheckData As String = ""

                ' DataSum, DataSumVLP and DataSumVLC collect per-machine PRODUCT terms against
                ' 'Giá Máy' columns K, L and M. Each starts with '+', which is stripped when the
                ' sum becomes a formula.
                Dim DataSum As String = ""
                Dim DataSumVLP As String = ""
                Dim DataSumVLC As String = ""

                ' Counts the CV headers written by this call, giving the '1) ', '2) ' numbering in
                ' linked headers.
                Dim TLTTHeader As Integer = 0
                Dim SortedHeader As String = ""

                ' Sequence number of the current CV on the quantity sheet, used as part of the
                ' THM_CVMap key; -1 when unknown.
                Dim SoThuTuTL As Integer = -1

                For i As Integer = 0 To SortedRows.Length - 1

                    ' NhomVTPrev keeps the previous row's group, which EndNhomVT closes and the
                    ' coefficient chaining checks.
                    NhomVTPrev = NhomVT
                    NhomVT = SortedRows(i).Item("Nhom")
                    Dim RowIndexi As Integer = SortedRows(i).Item("RowIndex")

                    tlTT_MSVT = SortedRows(i).Item("MSVT")


                    ' MSCV is parsed like the other stored cells; a value starting with '#' marks
                    ' a section title spanning columns B to J.
                    cell = New MiraLio.WelroVan.Range(1, 1, ToStr(SortedRows(i).Item("MSCV")))
                    sItemCode = ToStr(cell.Value).Trim
                    If sItemCode.Trim.StartsWith("#") Then
                        ' The title text comes from ThanhPhanHP, not from the code column.
                        cell = New MiraLio.WelroVan.Range(1, 1, ToStr(SortedRows(i).Item("ThanhPhanHP")))
                        sItemCode = cell.Value
                        With .Range(RowIndex, 1, RowIndex, 9)
                            .Merge()
                            .HorizontalAlignment = HAlign.Left
                            .Value = sItemCode
                            .Font.Bold = True
                        End With
                    Else
                        Dim TenH As String = ""
                        ' Columns 0 to 9 of the source row are copied position by position into A
                        ' to J, so Data14's first ten columns must follow the sheet layout.
                        For ic As Integer = 0 To 9
                            sItemCode = CType(SortedRows(i).Item(ic), String)
                            cell.FromStr(1, 1, sItemCode)
                            .Cells(RowIndex, ic).Value = cell.Value

                            Select Case ic
                                Case 1
                                    ' TenH keeps the column B value for the visibility check on
                                    ' column D.
                                    TenH = CStr(cell.Value)
                                Case 2
                                Case 3
                                    ' Column D text is painted white when column B is empty and
                                    ' HienMSVT is off.
                                    If HienMSVT = False And TenH = "" Then
                                        .Cells(RowIndex, ic).Font.Color = System.Drawing.Color.White
                                    End If
                                Case Else
                            End Select
                        Next


                        ' Dispatch on the group code; each case may overwrite the cells just
                        ' copied from the source row with formulas.
                        Select Case NhomVT
                            Case "TH"
                                With .Range(RowIndex, 0, RowIndex, 9)
                                    .Merge()
                                    .HorizontalAlignment = HAlign.Center
                                    With .Font
                                        .Bold = True
                                        ' Only a TH title on the first output row gets size 14;
                                        ' later ones get 11.
                                        .Size = IIf(RowIndex = STTopRow, 14, 11)
                                    End With
                                End With

                            Case "CH"
                                With .Range(RowIndex, 0, RowIndex, 9)
                                    .HorizontalAlignment = HAlign.Center
                                    .WrapText = True
                                    .VerticalAlignment = VAlign.Center
                                    .Font.Bold = True

                                End With

                                SetBorders(.Range(RowIndex, 0, RowIndex, 9), BorderWeight.Thin, LineStyle.Continous)

                            Case "SP"
                                ' SP is a separator that closes the open group and resets group
                                ' tracking. It advances RowIndex itself because Continue For skips
                                ' the shared tail (HSCP and '#' handling) and the increment at the
                                ' loop end.
                                EndNhomVT(WS, NhomVTPrev, NhomVTBeginRow, RowIndex)
                                NhomVTPrev = ""
                                NhomVTBeginRow = -1
                                RowIndex += 1
                                Continue For

                            Case "CV"
                                ' KyHieu_RowIndexMap is cleared at each work item, so its entries
                                ' are scoped to one CV.
                                KyHieu_RowIndexMap.Clear()

                                tlTT_TLRows = SortedRows(i).Item("TLRows")
                                ' FindTLRow uses the row's TLRows text and the previous match to
                                ' locate the quantity row; the result drives every 'Tiên lượng'
                                ' reference in this block.
                                tlTT_StartChietTinhRow = FindTLRow(SortedRows(i), iHMIndex, tlTT_TLRows, tlTT_StartChietTinhRow, True)
                                SoThuTuTL = -1

                                ' The inverse conversion map holds strings shaped like 'x>n', and
                                ' the part after the first '>' becomes SoThuTuTL; for example,
                                ' 'abc>7' gives 7.
                                If TienLuong_RowIndexConversionInv.ContainsKey(tlTT_StartChietTinhRow) Then
                                    sItemCode = TienLuong_RowIndexConversionInv(tlTT_StartChietTinhRow)
                                    arrStr = Split(sItemCode, ">")
                                    SoThuTuTL = ToInt(arrStr(1))
                                End If


                                ' The previous CV block is formatted here, now that its last row
                                ' (RowIndex - 1) is known. A1 row CVTopRow + 3 is zero-based
                                ' CVTopRow + 2, which skips the header row and the row after it,
                                ' and A1 row RowIndex is the row just before this CV. The hairline
                                ' border stops one row earlier, at zero-based RowIndex - 2.
                                If CVTopRow > 0 Then
                                    SetBorders(.Range(CVTopRow + 2, 0, RowIndex - 2, 9), BorderWeight.Hairline, LineStyle.Continous)

                                    With .Range(CVTopRow, 0, RowIndex - 1, 9)
                                        .VerticalAlignment = VAlign.Top
                                    End With

                                    With .Range("B" & CVTopRow + 3 & ":B" & RowIndex)
                                        .HorizontalAlignment = HAlign.Center
                                    End With

                                    With .Range("E" & CVTopRow + 3 & ":E" & RowIndex)
                                        .WrapText = True
                                    End With


                                    With .Range("F" & CVTopRow + 3 & ":F" & RowIndex)

                                        .HorizontalAlignment = HAlign.Center
                                    End With

                                    With .Range("G" & CVTopRow + 3 & ":G" & RowIndex)
                                        .HorizontalAlignment = HAlign.Right
                                        .NumberFormat = "###,###,##0.0000"
                                    End With

                                    With .Range("I" & CVTopRow + 3 & ":I" & RowIndex)
                                        .NumberFormat = "###,###,##0.0000"
                                    End With

                                    With .Range("H" & CVTopRow + 3 & ":H" & RowIndex)
                                        .NumberFormat = "###,###,###,###,##0"
                                    End With

                                    With .Range("J" & CVTopRow + 3 & ":J" & RowIndex)
                                        .NumberFormat = "###,###,###,###,##0"
                                    End With
                                End If

                                ' The group rows belong to the previous CV; clearing them keeps
                                ' hsTTPK and CPTrucTiep from summing rows of another block.
                                GridChietTinh_Nguyenlieu_RowIndex = -1
                                tlTT_VL = -1
                                tlTT_VLp = -1
                                tlTT_NC = -1
                                tlTT_M = -1
                                CVTopRow = RowIndex

                                Dim cvMaHieuPattern As String = ""
                                With .Range("B" & RowIndex + 1 & ":I" & RowIndex + 1)
                                    .Merge()
                                    .HorizontalAlignment = HAlign.Left
                                    .Font.Bold = True

                                    TLTTHeader += 1
                                    If tlTT_StartChietTinhRow > 0 Then


                                        ' cvMaHieuPattern is a single double-quote character used
                                        ' to build string literals inside the formula. With
                                        ' TLTTHeader = 2 and match row 9, the result is ="2) " &
                                        ' 'Tiên lượng'!C10 & " - " & 'Tiên lượng'!D10.
                                        cvMaHieuPattern = """"
                                        .Formula = "=" & cvMaHieuPattern & TLTTHeader & ") " & cvMaHieuPattern & _
                                                   " & 'Tiên lượng'!C" & tlTT_StartChietTinhRow + 1 & " & " & cvMaHieuPattern & " - " & cvMaHieuPattern & _
                                                   " & 'Tiên lượng'!D" & tlTT_StartChietTinhRow + 1

                                    Else
                                        ' Without a quantity-sheet match, the header falls back to
                                        ' the stored STT text.
                                        sItemCode = SortedRows(i).Item("STT")
                                        cell.FromStr(1, 1, sItemCode)
                                        .Value = cell.Value
                                    End If
                                End With

                                ' Column J of the CV line shows the quantity, linked to column E
                                ' of the matched 'Tiên lượng' row or, without a match, copied from
                                ' DVTinh.
                                With .Cells("J" & RowIndex + 1)
                                    If tlTT_StartChietTinhRow > 0 Then
                                        .Formula = "='Tiên lượng'!E" & (tlTT_StartChietTinhRow + 1)

                                    Else
                                        sItemCode = SortedRows(i).Item("DVTinh")
                                        cell.FromStr(1, 1, sItemCode)
                                        .Value = cell.Value
                                    End If
                                    .Font.Bold = True
                                    .HorizontalAlignment = HAlign.Right
                                End With

                                With SortedRows(i)
                                    sItemCode = .Item("STT")
                                    ' STT is split on spaces. With more than two tokens, the
                                    ' second is the item code and the text after 'token0 token1 -
                                    ' ' is the name; for example, '1 AB.123 - Đào đất' gives
                                    ' SortedHeader 'AB.123' and TenHeader 'Đào đất'.
                                    arrStr = Split(sItemCode, " ")
                                    If arrStr.Length > 2 Then
                                        SortedHeader = arrStr(1)
                                        TenHeader = sItemCode.Substring((arrStr(0) & " " & arrStr(1) & " - ").Length)
                                    Else
                                        ' Otherwise the current tick count becomes SortedHeader,
                                        ' so the map keys later built for this item carry a
                                        ' time-based value rather than an item code.
                                        Dim dt = Now : SortedHeader = dt.Ticks
                                    End If

                                    ' CheckData is the parsed ThanhTien value, later part of the
                                    ' ChietTinh_CVMap key written at TongCP.
                                    CheckData = .Item("ThanhTien")
                                    cell.FromStr(1, 1, CheckData)
                                    CheckData = cell.Value

                                    Dim tlTT_KhoiLuongQ As String = FindTLRow(iHMIndex, SortedHeader, TenHeader, CheckData)

                                End With

                            Case "NhomVL", "NhomVLC", "NhomVLP", "NhomNC", "NhomM"
                                ' A new group header first closes the previous group with
                                ' EndNhomVT, then starts its own range from this row.
                                EndNhomVT(WS, NhomVTPrev, NhomVTBeginRow, RowIndex)
                                NhomVTBeginRow = RowIndex
                                .Range(RowIndex, 0, RowIndex, 9).Font.Color = System.Drawing.Color.Blue
                                tlTT_Nhom = NhomVT
                                TLTT_DinhMucVT = ""
                                DataSum = ""
                                DataSumVLP = ""
                                DataSumVLC = ""

                                .Range(RowIndex, 0, RowIndex, 9).Font.Color = System.Drawing.Color.Blue
                                ' Each group records its header row for later totals. With
                                ' TuDongTinhLaiDonGia_VL on and a matched quantity row, the 'Tiên
                                ' lượng' sheet gets a link back to this row's J total in
                                ' zero-based column 13 (VL and VLC), 14 (VLP), 15 (NC) or 16 (M).
                                ' NhomVLC shares tlTT_VL and column 13 with NhomVL.
                                Select Case NhomVT

                                    Case "NhomVL"
                                        NhomVTBeginRow = RowIndex
                                        tlTT_VL = RowIndex
                                        If TuDongTinhLaiDonGia_VL AndAlso tlTT_StartChietTinhRow > 0 Then
                                            wsTL.Cells(tlTT_StartChietTinhRow, 13).Formula = "='Chiết tính'!J" & RowIndex + 1
                                        End If
                                    Case "NhomVLC"
                                        NhomVTBeginRow = RowIndex
                                        tlTT_VL = RowIndex
                                        If TuDongTinhLaiDonGia_VL AndAlso tlTT_StartChietTinhRow > 0 Then
                                            wsTL.Cells(tlTT_StartChietTinhRow, 13).Formula = "='Chiết tính'!J" & RowIndex + 1
                                        End If
                                    Case "NhomVLP"
                                        NhomVTBeginRow = RowIndex
                                        tlTT_VLp = RowIndex
                                        If TuDongTinhLaiDonGia_VL AndAlso tlTT_StartChietTinhRow > 0 Then
                                            wsTL.Cells(tlTT_StartChietTinhRow, 14).Formula = "='Chiết tính'!J" & RowIndex + 1
                                        End If


                                    Case "NhomNC"
                                        NhomVTBeginRow = RowIndex
                                        tlTT_NC = RowIndex
                                        If TuDongTinhLaiDonGia_VL AndAlso tlTT_StartChietTinhRow > 0 Then
                                            wsTL.Cells(tlTT_StartChietTinhRow, 15).Formula = "='Chiết tính'!J" & RowIndex + 1
                                        End If

                                    Case "NhomM"
                                        tlTT_M = RowIndex
                                        If TuDongTinhLaiDonGia_VL AndAlso tlTT_StartChietTinhRow > 0 Then
                                            wsTL.Cells(tlTT_StartChietTinhRow, 16).Formula = "='Chiết tính'!J" & RowIndex + 1
                                        End If
                                End Select
                                ' The accumulators and the NhomBuGia and Z…999 markers are reset
                                ' for every group, and NhomVTBeginRow ends at the header row
                                ' whichever branch ran.
                                DataSum = ""
                                DataSumVLP = ""
                                DataSumVLC = ""
                                tlTT_NhomBuGia = -1
                                NhomVTBeginRow = RowIndex
                                GridChietTinh_Nguyenlieu_RowIndex = -1

                            Case "VT"
                                Dim fVTRowIndex As Integer = -1
                                ' Column G (consumption norm) links to PTVT when the resource has
                                ' an analysis row there; otherwise the copied value stays.
                                Dim PTVTRowIndex As Integer = FindPTVTRow(SortedRows(i), iHMIndex, tlTT_StartChietTinhRow)
                                If PTVTRowIndex > 0 Then
                                    .Cells(RowIndex, 6).Formula = "=PTVT!G" & (PTVTRowIndex + 1)
                                End If
                                .Cells(RowIndex, 6).NumberFormat = "###,##0.0000"

                                fVTRowIndex = -1

                                ' A code starting with 'Z' and ending in '999' is a percentage
                                ' line over the group's other resources. Column H becomes the sum
                                ' of G*H over the earlier rows divided by 100: '+G12*H12+G13*H13'
                                ' yields =(G12*H12+G13*H13)/100, and with no earlier rows the
                                ' formula stays =(0)/100. This row adds nothing to TLTT_DinhMucVT.
                                If tlTT_MSVT.StartsWith("Z") And tlTT_MSVT.EndsWith("999") Then
                                    .Cells(RowIndex, 7).Formula = "=(0)/100"
                                    If TLTT_DinhMucVT.Length >= 2 Then
                                        .Cells(RowIndex, 7).Formula = ("=(" & TLTT_DinhMucVT.Substring(1) & ")/100")
                                    End If
                                    GridChietTinh_Nguyenlieu_RowIndex = RowIndex
                                    .Cells(RowIndex, 8).Formula = "='Tiên lượng'!" & IIf(tlTT_Nhom = "NhomM", "X", IIf(tlTT_Nhom = "NhomNC", "W", "V")) & tlTT_StartChietTinhRow + 1
                                Else

                                    ' Each ordinary resource adds its G*H term for a later Z…999
                                    ' line in the same group.
                                    TLTT_DinhMucVT += "+G" & RowIndex + 1 & "*H" & RowIndex + 1

                                    If tlTT_Nhom = "NhomM" Then
                                        ' Machine rows link the name (prefixed ' - '), unit and
                                        ' unit price to 'Giá Máy'; the price comes from column J
                                        ' when CoBuGiaCM is set and from column O otherwise.
                                        fVTRowIndex = FindMRow(SortedRows(i), iHMIndex)
                                        If fVTRowIndex > 0 Then

                                            .Cells(RowIndex, 4).Formula = "="" - "" & 'Giá Máy'!E" & (fVTRowIndex + 1)
                                            .Cells(RowIndex, 5).Formula = "='Giá Máy'!F" & (fVTRowIndex + 1)
                                            .Cells(RowIndex, 7).Formula = "='Giá Máy'!" & IIf(CoBuGiaCM, "J", "O") & (fVTRowIndex + 1)
                                        End If

                                    ElseIf tlTT_Nhom = "NhomNC" Then
                                        ' Labour rows take their price from column K of 'Giá NC'.
                                        fVTRowIndex = FindNCRow(SortedRows(i), iHMIndex)
                                        If fVTRowIndex > 0 Then

                                            .Cells(RowIndex, 4).Formula = "="" - "" & 'Giá NC'!E" & (fVTRowIndex + 1)
                                            .Cells(RowIndex, 5).Formula = "='Giá NC'!F" & (fVTRowIndex + 1)
                                            .Cells(RowIndex, 7).Formula = "='Giá NC'!K" & (fVTRowIndex + 1)
                                        End If

                                    ElseIf tlTT_Nhom.StartsWith("NhomVL") Then
                                        ' Any NhomVL* group (VL, VLC, VLP) reads 'Giá VL', with
                                        ' the price in column V.
                                        fVTRowIndex = FindVLRow(SortedRows(i), iHMIndex)

                                        If fVTRowIndex > 0 Then

                                            .Cells(RowIndex, 4).Formula = "="" - "" & 'Giá VL'!E" & (fVTRowIndex + 1)
                                            .Cells(RowIndex, 5).Formula = "='Giá VL'!F" & (fVTRowIndex + 1)
                                            .Cells(RowIndex, 7).Formula = "='Giá VL'!V" & (fVTRowIndex + 1)
                                        End If

                                    End If

                                End If


                                If tlTT_StartChietTinhRow > 0 Then
                                    .Cells(RowIndex, 8).Formula = "='Tiên lượng'!" & IIf(tlTT_Nhom = "NhomM", "X", IIf(tlTT_Nhom = "NhomNC", "W", "V")) & tlTT_StartChietTinhRow + 1
                                Else
                                    .Cells(RowIndex, 8).Value = ""
                                End If

                                .Cells(RowIndex, 9).Formula = "=PRODUCT(G" & RowIndex + 1 & ";H" & RowIndex + 1 & ";I" & RowIndex + 1 & ")"


                                ' Machine rows with a price row add three PRODUCT terms, G × I ×
                                ' 'Giá Máy' K, L or M, which later BuGia or NhomBuGia rows
                                ' consume. For example, output row 14 with price row 8 adds
                                ' '+PRODUCT(G15;I15;'Giá Máy'!K9)'.
                                If tlTT_Nhom = "NhomM" Then
                                    If fVTRowIndex > 0 Then
                                        DataSum = DataSum & ("+PRODUCT(G" & RowIndex + 1 & ";I" & RowIndex + 1 & ";'Giá Máy'!K" & (fVTRowIndex + 1) & ")")
                                        DataSumVLP = DataSumVLP & ("+PRODUCT(G" & RowIndex + 1 & ";I" & RowIndex + 1 & ";'Giá Máy'!L" & (fVTRowIndex + 1) & ")")
                                        DataSumVLC = DataSumVLC & ("+PRODUCT(G" & RowIndex + 1 & ";I" & RowIndex + 1 & ";'Giá Máy'!M" & (fVTRowIndex + 1) & ")")
                                    End If
                                End If


                            Case "BuGia"

                                ' Price-difference lines are filled only when CoBuGiaCM is on. The
                                ' label in column E, copied from the source row, picks the sum:
                                ' 'nguyên giá' uses the K terms, 'nhân công' the L terms and
                                ' 'nhiên liệu' the M terms. Each accumulator is emptied once
                                ' written, so a second matching line in the group keeps its copied
                                ' J.
                                If CoBuGiaCM Then


                                    sItemCode = .Cells(RowIndex, 4).Value
                                    If sItemCode <> "" Then

                                        sItemCode = sItemCode.ToLower
                                        If sItemCode.Contains("nguyên giá") Then
                                            If Not DataSum = "" Then
                                                DataSum = "=" & DataSum.Substring(1)
                                                .Cells(RowIndex, 9).Formula = DataSum
                                                DataSum = ""
                                            End If
                                        End If
                                        If sItemCode.Contains("nhân công") Then
                                            If Not DataSumVLP = "" Then
                                                DataSumVLP = "=" & DataSumVLP.Substring(1)
                                                .Cells(RowIndex, 9).Formula = DataSumVLP
                                                DataSumVLP = ""
                                            End If
                                        End If
                                        If sItemCode.Contains("nhiên liệu") Then
                                            If Not DataSumVLC = "" Then
                                                DataSumVLC = "=" & DataSumVLC.Substring(1)
                                                .Cells(RowIndex, 9).Formula = DataSumVLC
                                                DataSumVLC = ""
                                            End If
                                        End If
                                    End If
                                End If

                            Case "NhomBuGia"
                                ' Marks where the coefficient rows of this group stop summing.
                                tlTT_NhomBuGia = RowIndex

                                ' cell still holds column J of this source row from the column
                                ' loop, so that formula's text decides how J is rebuilt here.
                                sItemCode = cell.Formula


                                If sItemCode <> "" Then


                                    If sItemCode.Contains("THM") Then

                                        Dim DataSumThuMay As String = ""


                                        If GridChietTinh_Nguyenlieu_RowIndex > 0 Then
                                            Dim THMRowIndex As Integer = 0

                                            If THM_CVMap.ContainsKey(iHMIndex & ">" & SortedHeader & ">" & SoThuTuTL) Then
                                                THMRowIndex = THM_CVMap(iHMIndex & ">" & SortedHeader & ">" & SoThuTuTL)
                                                If THMRowIndex > 0 Then
                                                    DataSumThuMay = "+PRODUCT(" & "G" & GridChietTinh_Nguyenlieu_RowIndex + 1 & ";I" & GridChietTinh_Nguyenlieu_RowIndex + 1 & ";" & "THM!X" & THMRowIndex + 1 & "-THM!R" & THMRowIndex + 1 & ")"
                                                End If
                                            End If
                                        End If



                                        ' References to 'Giá ca máy' K, L or M are replaced by the
                                        ' matching accumulator, with its leading '+' removed and
                                        ' '=' put in front.
                                        If sItemCode.Contains("'Giá ca máy'!K") Then
                                            sItemCode = DataSum

                                            If sItemCode.StartsWith("+") Then
                                                sItemCode = sItemCode.Substring(1)
                                            End If

                                            sItemCode = "=" & sItemCode


                                        ElseIf sItemCode.Contains("'Giá ca máy'!L") Then

                                            sItemCode = DataSumVLP

                                            If sItemCode.StartsWith("+") Then
                                                sItemCode = sItemCode.Substring(1)
                                            End If

                                            sItemCode = "=" & sItemCode


                                        ElseIf sItemCode.Contains("'Giá ca máy'!M") Then

                                            sItemCode = DataSumVLC

                                            If sItemCode.StartsWith("+") Then
                                                sItemCode = sItemCode.Substring(1)
                                            End If

                                            sItemCode = "=" & sItemCode

                                        End If

                                        ' The THM term is appended after the substitution; when no
                                        ' K, L or M reference matched, it is appended to the
                                        ' source formula as it stands.
                                        sItemCode = sItemCode & DataSumThuMay

                                    Else

                                        If sItemCode.Contains("'Giá ca máy'!K") Then
                                            sItemCode = DataSum

                                            If sItemCode.StartsWith("+") Then
                                                sItemCode = sItemCode.Substring(1)
                                            End If

                                            sItemCode = "=" & sItemCode


                                        ElseIf sItemCode.Contains("'Giá ca máy'!L") Then

                                            sItemCode = DataSumVLP

                                            If sItemCode.StartsWith("+") Then
                                                sItemCode = sItemCode.Substring(1)
                                            End If

                                            sItemCode = "=" & sItemCode


                                        ElseIf sItemCode.Contains("'Giá ca máy'!M") Then

                                            sItemCode = DataSumVLC

                                            If sItemCode.StartsWith("+") Then
                                                sItemCode = sItemCode.Substring(1)
                                            End If

                                            sItemCode = "=" & sItemCode

                                        Else
                                            ' Any other formula is read as a one-column range sum
                                            ' and re-anchored below this row. Dropping six
                                            ' characters removes a prefix like '=SUM(J', and the
                                            ' span is end − start. For example, '=SUM(J15:J18)'
                                            ' gives 15 and 18, a span of 3, and with RowIndex 40
                                            ' it writes =SUM(J42:J45), the four rows after this
                                            ' line.
                                            sItemCode = sItemCode.Substring(6)
                                            sItemCode = sItemCode.Replace(")", "")

                                            arrStr = Split(sItemCode, ":")

                                            Try
                                                ' Strips the column letter in front of the end row
                                                ' number.
                                                arrStr(1) = arrStr(1).Substring(1)
                                            Catch ex As Exception

                                            End Try


                                            ' The difference is held as text and concatenated into
                                            ' the end row of the SUM.
                                            sItemCode = ToInt(arrStr(1)) - ToInt(arrStr(0))
                                            sItemCode = "=SUM(J" & RowIndex + 2 & ":J" & RowIndex + 2 + sItemCode & ")"

                                        End If
                                    End If
                                    .Cells(RowIndex, 9).Formula = sItemCode
                                End If


                            Case "HSCP:hsRVL", "HSCP:hsRNC", "HSCP:hsKVNC", "HSCP:hsBGNC", "HSCP:hsRM", "HSCP:hsKVM", "HSCP:hsBGM", "TichCacHeSo:VL", "TichCacHeSo:VLC", "TichCacHeSo:VLp", "TichCacHeSo:VLP", "TichCacHeSo:NC", "TichCacHeSo:M"


                                Dim HeSoCode As String

                                ' Column H is the base. Right after another HSCP line it chains on
                                ' that line's J, since A1 row RowIndex is the previous row.
                                ' Otherwise it sums J from the row after the group header down to
                                ' the NhomBuGia row if one was seen, or else to the previous row;
                                ' with the header at zero-based 20, this row at 26 and no
                                ' NhomBuGia, it gives =SUM(J22:J26).
                                If NhomVTPrev.StartsWith("HSCP:") Then

                                    .Cells(RowIndex, 7).Formula = "=J" & RowIndex
                                Else
                                    If tlTT_NhomBuGia > 0 Then
                                        .Cells(RowIndex, 7).Formula = "=SUM(J" & NhomVTBeginRow + 2 & ":J" & tlTT_NhomBuGia + 1 & ")"
                                    Else
                                        .Cells(RowIndex, 7).Formula = "=SUM(J" & NhomVTBeginRow + 2 & ":J" & RowIndex & ")"
                                    End If
                                End If


                                If NhomVT.StartsWith("TichCacHeSo:") Then
                                    HeSoCode = NhomVT.Replace("TichCacHeSo:", "")

                                    If HeSoCode.ToUpper = "VLC" Or HeSoCode.ToUpper = "VLP" Then
                                        HeSoCode = "VL"
                                    End If

                                    If HeSoCode = "VL" Then
                                        .Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsR" & HeSoCode, iHMIndex)
                                    Else
                                        .Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsBG" & HeSoCode, iHMIndex) & "*" & _
                                                     FindHeSoAddress(WBV.ActiveWorkbook, "hsR" & HeSoCode, iHMIndex) & "*" & _
                                                     FindHeSoAddress(WBV.ActiveWorkbook, "hsKV" & HeSoCode, iHMIndex)
                                    End If
                                Else
                                    ' Plain HSCP codes use the name after 'HSCP:' as the
                                    ' coefficient name.
                                    .Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, NhomVT.Substring(5), iHMIndex)
                                End If
                                ' J = H × I.
                                .Cells(RowIndex, 9).Formula = "=H" & RowIndex + 1 & "*I" & RowIndex + 1

                            Case "HSCP:hsTTPK"
                                ' PercentageRows collects rows whose column G holds a rate; a row
                                ' already listed is not added again.
                                If Not PercentageRows.Contains(RowIndex) Then PercentageRows.Add(RowIndex)

                                ' hsTTPK closes the current group and applies its rate to the sum
                                ' of the group totals seen in this CV. The rate reaches column G
                                ' in the shared HSCP step after the Select.
                                EndNhomVT(WS, NhomVTPrev, NhomVTBeginRow, RowIndex)
                                .Range(RowIndex, 0, RowIndex, 9).Font.Color = System.Drawing.Color.Blue
                                sItemCode = ""

                                If tlTT_VL > 0 Then sItemCode = "J" & tlTT_VL + 1
                                If tlTT_VLp > 0 Then sItemCode &= "+J" & tlTT_VLp + 1
                                If tlTT_NC > 0 Then sItemCode &= "+J" & tlTT_NC + 1
                                If tlTT_M > 0 Then sItemCode &= "+J" & tlTT_M + 1

                                If sItemCode = "" Then sItemCode = "0"
                                ' A leading '+' appears when tlTT_VL is unset but a later group is
                                ' recorded; for example, tlTT_VL -1 and tlTT_NC 30 give 'J31'.
                                ' With no group recorded the base is 0.
                                If sItemCode.StartsWith("+") Then sItemCode = sItemCode.Substring(1)

                                sItemCode = "=(" & sItemCode & ")*G" & RowIndex + 1
                                .Range(RowIndex, 9).Formula = sItemCode

                                ' The row is stored in tlTT_VLC so CPTrucTiep includes it.
                                tlTT_VLC = RowIndex

                            Case "HSCP:hsTLTTT"

                                If Not PercentageRows.Contains(RowIndex) Then PercentageRows.Add(RowIndex)
                                .Range(RowIndex, 0, RowIndex, 9).Font.Size = 10
                                ' The base is the J values of the two rows above: A1 rows RowIndex
                                ' - 1 and RowIndex are zero-based rows RowIndex - 2 and RowIndex -
                                ' 1.
                                .Range(RowIndex, 9).Formula = "=(J" & RowIndex - 1 & "+J" & RowIndex & ")*G" & RowIndex + 1


                            Case "CPTruocThue"

                                .Range(RowIndex, 0, RowIndex, 9).Font.Bold = True
                                ' The pre-tax total adds J of the three rows directly above.
                                .Range(RowIndex, 9).Formula = "=J" & RowIndex - 2 & "+J" & RowIndex - 1 & "+J" & RowIndex

                            Case "CPSauThue"

                                .Range(RowIndex, 0, RowIndex, 9).Font.Bold = True
                                ' The after-tax total adds J of the two rows directly above.
                                .Range(RowIndex, 9).Formula = "=J" & RowIndex - 1 & "+J" & RowIndex


                            Case "CPTrucTiep"

                                ' The direct cost sums the recorded group totals and the hsTTPK
                                ' row, skipping unset ones and trimming a leading '+'; with
                                ' nothing recorded it writes =0.
                                sItemCode = ""

                                If tlTT_VL > 0 Then sItemCode = "J" & tlTT_VL + 1
                                If tlTT_VLp > 0 Then sItemCode &= "+J" & tlTT_VLp + 1
                                If tlTT_NC > 0 Then sItemCode &= "+J" & tlTT_NC + 1
                                If tlTT_M > 0 Then sItemCode &= "+J" & tlTT_M + 1
                                If tlTT_VLC > 0 Then sItemCode &= "+J" & tlTT_VLC + 1

                                If sItemCode = "" Then sItemCode = "0"
                                If sItemCode.StartsWith("+") Then sItemCode = sItemCode.Substring(1)

                                .Range(RowIndex, 9).Formula = "=" & sItemCode


                            Case "HSCP:hsLTNT"


                                If Not PercentageRows.Contains(RowIndex) Then PercentageRows.Add(RowIndex)
                                ' J of the row above times this row's rate in G.
                                .Range(RowIndex, 9).Formula = "=J" & RowIndex & "*G" & RowIndex + 1

                            Case "TongCP"


                                ' The grand total adds J of the two rows above.
                                .Range(RowIndex, 9).Formula = "=J" & RowIndex - 1 & "+J" & RowIndex
                                With .Range(RowIndex, 0, RowIndex, 9).Font
                                    .Bold = True
                                    .Color = System.Drawing.Color.Blue
                                    .Size = 10
                                End With


                                ' The item's J total is registered in ChietTinh_CVMap under a key
                                ' built from the item index, code, name, CheckData and the parsed
                                ' ThanhTien; the first registration for a key is kept.
                                sItemCode = SortedRows(i).Item("ThanhTien")
                                cell.FromStr(1, 1, sItemCode)
                                Dim tlTT_ThanhTienQ As Double = ToDbl(cell.Value)

                                sItemCode = ChietTinh_CVMap_GetKey(iHMIndex, "", SortedHeader, TenHeader, CheckData, tlTT_ThanhTienQ, -1)
                                If ChietTinh_CVMap.ContainsKey(sItemCode) = False Then
                                    ChietTinh_CVMap.Add(sItemCode, "J" & RowIndex + 1)
                                End If
                            Case Else
                                ' Other HSCP codes get their rate in G and are marked as
                                ' percentage rows.
                                If NhomVT.StartsWith("HSCP:") Then
                                    .Cells(RowIndex, 6).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, NhomVT.Substring(5), iHMIndex)
                                    If PercentageRows.Contains(RowIndex) = False Then
                                        PercentageRows.Add(RowIndex)
                                    End If
                                End If

                                ' Any remaining row keeps its source J formula, shifted by
                                ' RelocateFormula from its source RowIndex to the output row; a
                                ' failure is reported and the loop goes on with the copied value.
                                cell = New MiraLio.WelroVan.Range(ToStr(SortedRows(i).Item(9)))

                                Try
                                    sItemCode = "=" & RelocateFormula(cell.Formula, SortedRows(i).Item("RowIndex"), RowIndex)
                                    .Cells(RowIndex, 9).Formula = sItemCode
                                Catch ex As Exception
                                    Report(ex, "RelocateFormula ZZZ", "", Nothing)
                                End Try

                                If NhomVT = "CPTruocThue" Or NhomVT = "CPSauThue" Then
                                    With .Range(RowIndex, 0, RowIndex, 9).Font
                                        .Bold = True
                                        .Size = 10
                                    End With
                                End If
                        End Select

                        If NhomVT.StartsWith("HSCP:") Then
                            If NhomVT.StartsWith("HSCP:hsR") Or NhomVT.StartsWith("HSCP:hsBG") Or NhomVT.StartsWith("HSCP:hsKV") Then
                                .Cells(RowIndex, 6).Value = ""
                                .Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, NhomVT.Substring(5), iHMIndex)
                            Else
                                .Cells(RowIndex, 6).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, NhomVT.Substring(5), iHMIndex)
                            End If
                        End If

                        ' A code of exactly '#' ends the work block: C is copied to D and the line
                        ' is bolded. CVTopRow is cleared so that neither the next CV nor the end
                        ' of the loop formats a block over it.
                        If ToStr(SortedRows(i).Item("MSCV"), "") = "#" Then
                            .Cells(RowIndex, 3).Value = .Cells(RowIndex, 2).Value
                            With .Range(RowIndex, 0, RowIndex, 9).Font
                                .Bold = True
                                .Size = 10
                            End With

                            NhomVTPrev = ""
                            CVTopRow = -1
                        End If
                    End If

                    ' Every row except SP advances here, giving one output row per source row.
                    RowIndex += 1
                Next

                ' The last CV block has no following CV, so it is formatted here with the same
                ' ranges.
                If CVTopRow > 0 Then
                    SetBorders(.Range(CVTopRow + 2, 0, RowIndex - 2, 9), BorderWeight.Hairline, LineStyle.Continous)

                    With .Range(CVTopRow, 0, RowIndex - 1, 9)
                        .VerticalAlignment = VAlign.Top
                    End With

                    With .Range("B" & CVTopRow + 3 & ":B" & RowIndex)
                        .HorizontalAlignment = HAlign.Center
                    End With

                    With .Range("E" & CVTopRow + 3 & ":E" & RowIndex)
                        .WrapText = True
                    End With

                    With .Range("F" & CVTopRow + 3 & ":F" & RowIndex)

                        .HorizontalAlignment = HAlign.Center
                    End With

                    With .Range("G" & CVTopRow + 3 & ":G" & RowIndex)
                        .HorizontalAlignment = HAlign.Right
                        .NumberFormat = "###,###,##0.0000"
                    End With

                    With .Range("I" & CVTopRow + 3 & ":I" & RowIndex)
                        .NumberFormat = "###,###,##0.0000"
                    End With

                    With .Range("H" & CVTopRow + 3 & ":H" & RowIndex)
                        .NumberFormat = "###,###,###,###,##0"
                    End With

                    With .Range("J" & CVTopRow + 3 & ":J" & RowIndex)

                        .NumberFormat = "###,###,###,###,##0"
                    End With
                End If

                ' Column C is hidden once everything is written; its values stay in place for
                ' formulas.
                .Range("C5").EntireColumn.Hidden = True
                ' One blank row is left after the block.
                RowIndex += 1

            End With

            Return False
        Catch ex As Exception
            ' Errors are reported under a fixed tag, and RowIndex keeps whatever value it had
            ' reached.
            Report(ex, "mExport_ChietTinh.Write_ChietTinh_TachTieuDe_HM", "", Nothing)
        End Try

    End Function

#End Region ' Write

#End Region ' Functions

End Module
End Namespace
