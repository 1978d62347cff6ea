' Writes one item's GridChietTinh rows into a worksheet and turns the stored cell text into live
' formulas. Those formulas point at other sheets (the one named by WSName_KLQT, PTVT, 'Giá VL',
' 'Giá NC', 'Giá Máy', THM) and at earlier J cells on the same sheet. The single function takes
' the rows sorted by their RowIndex column and writes the first ten fields of each to A:J at the
' caller's ByRef RowIndex. It then dispatches on Nhom: a CV row opens a block, an Nhom* row opens
' a group, VT rows are lines inside a group, and coefficient and cost rows sum or multiply J cells
' above them. Local trackers and running formula strings carry state from row to row, so rows have
' to arrive in sheet order. Results also go into module-level maps and, optionally, into wsTL,
' while maps such as TienLuong_RowIndexConversionInv and THM_CVMap are only read, so they must be
' filled beforehand.
Imports RenreDex.SG.mSGFunctions
Imports RenreDex.THVL
Imports MiraLio.WelroVan
Imports BrameNix
Imports BrameNix.Converts
Imports SpreadsheetGear

Namespace ExportExcel_QT
    Partial Module mExport_ChietTinh

        ''' <summary>
        ''' Returns False on every path. RowIndex is zero-based, as SpreadsheetGear Cells and Range
        ''' indexes are, so every A1 reference built here adds 1. For example, zero-based row 9 is
        ''' written as "J10". On success RowIndex moves past one sheet row per data row plus one
        ''' trailing row.
        ''' </summary>
        Private Function Write_ChietTinh_HM_ChietTinhDoc_TachTieuDe(HMData As cHMData, iHMIndex As Integer, ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, WS As IWorksheet, ByRef RowIndex As Integer) As Boolean
            Try
                With WS
                    Dim GridChietTinh As DataTable = HMData.Datas.Item("GridChietTinh")
                    ' When the table is missing or has no rows, one sheet row is still consumed
                    ' before returning.
                    If GridChietTinh Is Nothing Then
                        RowIndex += 1
                        Return False
                    End If
                    If GridChietTinh.Rows.Count = 0 Then
                        RowIndex += 1
                        Return False
                    End If
                    ' The "@" text format makes columns C and D keep written strings as text
                    ' instead of letting Excel reinterpret them as numbers or dates.
                    .Range("C8:D8").EntireColumn.NumberFormat = "@"
                    ' kX is a scratch parser reused for every stored cell string. After the column
                    ' loop it holds column J's content, and the NhomBuGia branch reads that back
                    ' through kX.Formula.
                    Dim kX As Range = New Range(-1, -1, 0, 0)
                    Dim MoTaCV_KVL As String
                    Dim Nhom As String = "", Nhom_H As String = ""
                    Dim mStr() As String
                    ' The empty filter keeps every row, and sorting on the RowIndex column fixes
                    ' the output order that all the row-to-row trackers rely on.
                    Dim rowsF() As DataRow = GridChietTinh.Select("", "RowIndex")
                    ' Remembers the first output row so that only a TH heading written there gets
                    ' the larger font.
                    Dim RowIndex_THnn As Integer = RowIndex
                    Dim RowIndex_HM_TH As Integer = -1
                    Dim RowIndexKLQT As Integer = -1
                    Dim MoTaCV As String = ""
                    Dim RowIndex_HM As Integer = -1
                    Dim KLQTstrRowIndex As String = "", KLQTMoTaCV As String = ""
                    Dim STT_NhomVT As String
                    Dim ThanhTien_NhomVT As String = ""
                    Dim PriceF As Double
                    ' Each tracker holds the zero-based row of the last header of its kind in the
                    ' current block, with -1 meaning none yet. CV resets all of them, and the
                    ' hsTTPK and CPTrucTiep rows add up the J cells of whichever are set.
                    Dim RowIndex_NhomVL As Integer = -1, RowIndex_NhomVLP As Integer = -1, RowIndex_NhomNC As Integer = -1, RowIndex_NhomM As Integer = -1, HSCP_hsTTPK_RI As Integer = -1
                    Dim cVTh_NhomVTMode As String = "VL"
                    Dim iBangGiaRow As Integer = -1, iPTVTRow As Integer = -1, GridChietTinh_Nguyenlieu_RowIndex As Integer = -1
                    ' FormulaVT collects "+G*H" for each ordinary VT line of the current group.
                    ' The three FormulaGia strings collect machine-line products and are consumed
                    ' by later BuGia or NhomBuGia rows. Each string starts with "+", which its
                    ' consumer strips.
                    Dim FormulaVT As String = "", FormulaGia0 As String = "", FormulaGiaNC As String = "", FormulaGiaM As String = ""
                    ' RowIndex_HM_NhomVT is the current group's header row and the start of its
                    ' SUM ranges. RowIndex_BT4 is the group's NhomBuGia row, or -1 if there is
                    ' none, and when set it becomes the end of those ranges.
                    Dim RowIndex_HM_NhomVT As Integer = -1, RowIndex_BT4 As Integer = -1
                    ' Counts CV blocks written in this call and supplies the "n) " prefix of each
                    ' block caption.
                    Dim RowIndexF As Integer = 0
                    Dim RowIndex_TL As Integer = -1
                    Dim Formula As String
                    For Each r0 In rowsF
                        ' Nhom_H keeps the previous row's Nhom. It is used to close the previous
                        ' group and to detect that the row above was an HSCP row.
                        Nhom_H = Nhom
                        Nhom = r0("Nhom")
                        RowIndexKLQT = r0("RowIndex")
                        STT_NhomVT = r0("MSVT")
                        kX = New Range(1, 1, Converts.ToStr(r0("MSCV"), ""))
                        ' The MSCV field is parsed, and if its value starts with "#" the row
                        ' becomes a heading built from ThanhPhanHP.
                        MoTaCV_KVL = Converts.ToStr(kX.Value, "").Trim
                        If MoTaCV_KVL.Trim.StartsWith("#") Then
                            kX = New Range(1, 1, Converts.ToStr(r0("ThanhPhanHP"), ""))
                            MoTaCV_KVL = kX.Value
                            ' A heading merges B:J on its row and jumps straight to the row
                            ' advance, so it changes none of the block or group trackers.
                            With .Range(RowIndex, 1, RowIndex, 9)
                                .Merge()
                                .HorizontalAlignment = HAlign.Left
                                .Value = MoTaCV_KVL
                                .Font.Bold = True
                            End With
                            GoTo Lap_Next
                        End If
                        '-------------------------------------------------------------------------------------
                        Dim TenDV_ChuyenDoi As String = ""
                        Dim Nhom_1i As Integer = 0
                        ' Copies the first ten DataRow fields, by position, to columns A through
                        ' J. Each field is parsed through kX first, and the parsed value is what
                        ' gets written.
                        While Nhom_1i <= 9
                            MoTaCV_KVL = r0(Nhom_1i)
                            kX.FromStr(1, 1, MoTaCV_KVL)
                            .Cells(RowIndex, Nhom_1i).Value = kX.Value
                            If Nhom_1i = 1 Then
                                ' Column B's value is kept so the column D step can decide whether
                                ' to hide its text.
                                TenDV_ChuyenDoi = kX.Value
                            ElseIf Nhom_1i = 3 Then
                                ' When column B is empty and GridChietTinh_HienMSVT is off, column D is written
                                ' in white so it does not show.
                                If GridChietTinh_HienMSVT = False And TenDV_ChuyenDoi = "" Then
                                    .Cells(RowIndex, Nhom_1i).Font.Color = System.Drawing.Color.White
                                End If
                            ElseIf Nhom_1i = 9 Then
                                ' Builds a key from the item index, "J" and the stored row plus
                                ' one, and maps it to this row's J address. For example, iHMIndex
                                ' 2 with RowIndexKLQT 14 gives "2J15". The first writer of a key
                                ' keeps it.
                                Dim tdMa As String = iHMIndex & "J" & (RowIndexKLQT + 1)
                                Dim tdMa_VALUE As String = .Cells(RowIndex, Nhom_1i).Address
                                If ChietTAdressMap.ContainsKey(tdMa) = False Then
                                    ChietTAdressMap.Add(tdMa, tdMa_VALUE)
                                End If
                            End If
                            Nhom_1i += 1
                        End While
                        ' Dispatches on the Nhom field. Every branch except SP and the heading
                        ' case falls through to the HSCP and "#" post-processing at Lap_k.
                        Select Case Nhom
                            Case "TH"
                                With .Range(RowIndex, 0, RowIndex, 9)
                                    .Merge()
                                    .HorizontalAlignment = HAlign.Center
                                    With .Font
                                        .Bold = True
                                        ' A TH row written at this call's first output row gets 14
                                        ' pt and any later one gets 11 pt, and both are merged
                                        ' across A:J.
                                        .Size = IIf(RowIndex = RowIndex_THnn, 14, 11)
                                    End With
                                End With
                            Case "CH"
                                With .Range(RowIndex, 0, RowIndex, 9)
                                    .HorizontalAlignment = HAlign.Center
                                    .WrapText = True
                                    .VerticalAlignment = VAlign.Center
                                    .Font.Bold = True
                                End With
                                ' A CH row is centred, wrapped and bold, with thin borders across
                                ' A:J.
                                SetBorders(.Range(RowIndex, 0, RowIndex, 9), BorderWeight.Thin)
                            Case "SP"
                                ' SP closes the open group through EndNhomVT and clears the group
                                ' start and previous Nhom. It then skips Lap_k, so no HSCP or "#"
                                ' post-processing runs for it.
                                EndNhomVT(WS, Nhom_H, RowIndex_HM_NhomVT, RowIndex)
                                Nhom_H = ""
                                RowIndex_HM_NhomVT = -1
                                GoTo Lap_Next
                            Case "CV"
                                ' A CV row starts a new block: it clears KyHieu_RowIndexMap and
                                ' resolves the block's row on the sheet named by WSName_KLQT. A
                                ' positive RowIndex_HM makes the caption and the later quantities
                                ' links to that sheet; otherwise stored values are written
                                ' instead.
                                KyHieu_RowIndexMap.Clear()
                                MoTaCV = r0("TLRows")
                                RowIndex_HM = FindTLRow(r0, iHMIndex, MoTaCV, RowIndex_HM, True)
                                RowIndex_TL = -1
                                ' The conversion value has the form "a>b", and its second part
                                ' becomes RowIndex_TL. For example, "3>27" gives 27. An unparsable
                                ' part gives 0, and a missing key leaves -1. RowIndex_TL is used
                                ' only in the THM_CVMap key.
                                If TienLuong_RowIndexConversionInv.ContainsKey(RowIndex_HM) Then
                                    MoTaCV_KVL = TienLuong_RowIndexConversionInv(RowIndex_HM)
                                    mStr = Split(MoTaCV_KVL, ">")
                                    RowIndex_TL = Converts.ToInt(mStr(1), 0)
                                End If
                                ' Finishes formatting the previous block before this one begins.
                                ' For a previous CV at zero-based row 10 and the current CV at 30,
                                ' borders cover zero-based rows 12 to 28 and the column formats
                                ' cover A1 rows 13 to 30.
                                If RowIndex_HM_TH > 0 Then
                                    SetBorders(.Range(RowIndex_HM_TH + 2, 0, RowIndex - 2, 9))
                                    .Range(RowIndex_HM_TH, 0, RowIndex - 1, 9).VerticalAlignment = VAlign.Top
                                    .Range("B" & (RowIndex_HM_TH + 3) & ":B" & RowIndex).HorizontalAlignment = HAlign.Center
                                    .Range("E" & (RowIndex_HM_TH + 3) & ":E" & RowIndex).WrapText = True
                                    .Range("F" & (RowIndex_HM_TH + 3) & ":F" & RowIndex).HorizontalAlignment = HAlign.Center
                                    .Range("G" & (RowIndex_HM_TH + 3) & ":G" & RowIndex).HorizontalAlignment = HAlign.Right
                                    .Range("G" & (RowIndex_HM_TH + 3) & ":G" & RowIndex).NumberFormat = "###,###,##0.0000"
                                    .Range("I" & (RowIndex_HM_TH + 3) & ":I" & RowIndex).NumberFormat = "###,###,##0.0000"
                                    .Range("H" & (RowIndex_HM_TH + 3) & ":H" & RowIndex).NumberFormat = "###,###,###,###,##0"
                                    .Range("J" & (RowIndex_HM_TH + 3) & ":J" & RowIndex).NumberFormat = "###,###,###,###,##0"
                                End If
                                '----
                                GridChietTinh_Nguyenlieu_RowIndex = -1
                                ' Group-total trackers belong to one block, so they are cleared
                                ' here. Otherwise hsTTPK and CPTrucTiep would add up totals from
                                ' the block before.
                                RowIndex_NhomVL = -1
                                RowIndex_NhomVLP = -1
                                RowIndex_NhomNC = -1
                                RowIndex_NhomM = -1
                                HSCP_hsTTPK_RI = -1
                                ' From here on RowIndex_HM_TH marks this block, and the row after
                                ' it receives the caption and unit.
                                RowIndex_HM_TH = RowIndex
                                ' The caption goes in the row below the CV row, merged across B:I.
                                With .Range("B" & RowIndex + 1 & ":I" & RowIndex + 1)
                                    .Merge()
                                    .HorizontalAlignment = HAlign.Left
                                    .Font.Bold = True
                                    RowIndexF += 1
                                    If RowIndex_HM > 0 Then
                                        Dim Quote As String = Chr(34)
                                        ' With RowIndexF 2, RowIndex_HM 40 and sheet name S, the
                                        ' caption becomes ="2) " & 'S'!C41 & " - " & 'S'!D41, so
                                        ' it follows edits on that sheet.
                                        .Formula = "=" & Quote & RowIndexF & ") " & Quote & " & '" & WSName_KLQT & "'!C" & RowIndex_HM + 1 & " & " & Quote & " - " & Quote & " & '" & WSName_KLQT & "'!D" & RowIndex_HM + 1
                                    Else
                                        MoTaCV_KVL = r0("STT")
                                        kX.FromStr(1, 1, MoTaCV_KVL)
                                        .Value = kX.Value
                                    End If
                                End With
                                ' Column J of the caption row links to column E of the same linked
                                ' row, or shows the stored DVTinh value when there is no linked
                                ' row.
                                With .Cells("J" & RowIndex + 1)
                                    If RowIndex_HM > 0 Then
                                        .Formula = "='" & WSName_KLQT & "'!E" & RowIndex_HM + 1
                                    Else
                                        MoTaCV_KVL = r0("DVTinh")
                                        kX.FromStr(1, 1, MoTaCV_KVL)
                                        .Value = kX.Value
                                    End If
                                    .Font.Bold = True
                                    .HorizontalAlignment = HAlign.Right
                                End With
                                '------------------------------------------------------------------------------
                                Dim mStri As String
                                '-------------------------------------------------------------------------------------
                                mStri = r0("STT")
                                ' STT is split on spaces. For example, "A 12 - text here" gives
                                ' KLQTstrRowIndex "12" and KLQTMoTaCV "text here", the rest after
                                ' "A 12 - ".
                                mStr = Split(mStri, " ")
                                If mStr.Length > 2 Then
                                    KLQTstrRowIndex = mStr(1)
                                    KLQTMoTaCV = mStri.Substring((mStr(0) & " " & mStr(1) & " - ").Length)
                                Else
                                    ' With fewer than three tokens, the current tick count is used
                                    ' as the index text instead of a parsed value.
                                    KLQTstrRowIndex = Now.Ticks
                                End If
                                ThanhTien_NhomVT = r0("ThanhTien")
                                kX.FromStr(1, 1, ThanhTien_NhomVT)
                                ThanhTien_NhomVT = kX.Value
                                ' The parsed index, description and stored total go to the
                                ' four-argument FindTLRow overload. The same three values later
                                ' form this block's TongCP key.
                                FindTLRow(iHMIndex, KLQTstrRowIndex, KLQTMoTaCV, ThanhTien_NhomVT)
                            Case "NhomVL", "NhomVLC", "NhomVLP", "NhomNC", "NhomM"
                                ' A group header closes the previous group, becomes the new group
                                ' start, switches the line mode read by VT rows, and empties all
                                ' running formulas.
                                EndNhomVT(WS, Nhom_H, RowIndex_HM_NhomVT, RowIndex)
                                RowIndex_HM_NhomVT = RowIndex
                                With .Range(RowIndex, 0, RowIndex, 9).Font
                                    .Color = System.Drawing.Color.Blue
                                End With
                                cVTh_NhomVTMode = Nhom
                                FormulaVT = ""
                                FormulaGia0 = ""
                                FormulaGiaNC = ""
                                FormulaGiaM = ""
                                .Range(RowIndex, 0, RowIndex, 9).Font.Color = System.Drawing.Color.Blue
                                Select Case Nhom
                                    Case "NhomVL"
                                        RowIndex_HM_NhomVT = RowIndex
                                        RowIndex_NhomVL = RowIndex
                                        ' With TuDongTinhLaiDonGia_VL on, wsTL row RowIndex_HM
                                        ' gets a link back to this group's J total. NhomVL and
                                        ' NhomVLC share column 13 and the RowIndex_NhomVL slot;
                                        ' NhomVLP uses column 14, NhomNC 15 and NhomM 16.
                                        If TuDongTinhLaiDonGia_VL AndAlso RowIndex_HM > 0 Then
                                            wsTL.Cells(RowIndex_HM, 13).Formula = "='Chiết tính'!J" & RowIndex + 1
                                        End If
                                    Case "NhomVLC"
                                        RowIndex_HM_NhomVT = RowIndex
                                        RowIndex_NhomVL = RowIndex
                                        If TuDongTinhLaiDonGia_VL AndAlso RowIndex_HM > 0 Then
                                            wsTL.Cells(RowIndex_HM, 13).Formula = "='Chiết tính'!J" & RowIndex + 1
                                        End If
                                    Case "NhomVLP"
                                        RowIndex_HM_NhomVT = RowIndex
                                        RowIndex_NhomVLP = RowIndex
                                        If TuDongTinhLaiDonGia_VL AndAlso RowIndex_HM > 0 Then
                                            wsTL.Cells(RowIndex_HM, 14).Formula = "='Chiết tính'!J" & RowIndex + 1
                                        End If
                                    Case "NhomNC"
                                        RowIndex_HM_NhomVT = RowIndex
                                        RowIndex_NhomNC = RowIndex
                                        If TuDongTinhLaiDonGia_VL AndAlso RowIndex_HM > 0 Then
                                            wsTL.Cells(RowIndex_HM, 15).Formula = "='Chiết tính'!J" & RowIndex + 1
                                        End If
                                    Case "NhomM"
                                        RowIndex_NhomM = RowIndex
                                        If TuDongTinhLaiDonGia_VL AndAlso RowIndex_HM > 0 Then
                                            wsTL.Cells(RowIndex_HM, 16).Formula = "='Chiết tính'!J" & RowIndex + 1
                                        End If
                                End Select
                                FormulaGia0 = ""
                                FormulaGiaNC = ""
                                FormulaGiaM = ""
                                RowIndex_BT4 = -1
                                ' Every group header, NhomM included, ends up as the group start
                                ' here, and this group's NhomBuGia marker is reset.
                                RowIndex_HM_NhomVT = RowIndex
                                GridChietTinh_Nguyenlieu_RowIndex = -1
                            Case "VT"
                                iBangGiaRow = -1
                                ' For a VT line, column G links to PTVT column G when a PTVT row
                                ' is found; otherwise it keeps the imported value.
                                iPTVTRow = FindPTVTRow(r0, iHMIndex, RowIndex_HM)
                                If iPTVTRow > 0 Then
                                    .Cells(RowIndex, 6).Formula = "=PTVT!G" & iPTVTRow + 1
                                End If
                                With .Cells(RowIndex, 6)
                                    .NumberFormat = "###,##0.0000"
                                End With

                                iBangGiaRow = -1
                                ' An MSVT of the form Z…999 is a percentage line on the lines
                                ' above it. For example, after lines at A1 rows 20 and 21, its H
                                ' becomes =(G20*H20+G21*H21)/100. The row is also remembered for
                                ' the THM adjustment.
                                If STT_NhomVT.StartsWith("Z") And STT_NhomVT.EndsWith("999") Then
                                    .Cells(RowIndex, 7).Formula = "=(0)/100"
                                    If FormulaVT.Length >= 2 Then
                                        .Cells(RowIndex, 7).Formula = "=(" & FormulaVT.Substring(1) & ")/100"
                                    End If
                                    ''----
                                    GridChietTinh_Nguyenlieu_RowIndex = RowIndex
                                    .Cells(RowIndex, 8).Formula = "='" & WSName_KLQT & "'!" & IIf(cVTh_NhomVTMode = "NhomM", "X", IIf(cVTh_NhomVTMode = "NhomNC", "W", "V")) & (RowIndex_HM + 1)
                                Else
                                    '------------------------------------------------------------------------
                                    FormulaVT &= "+Gz*Hz".Replace("z", RowIndex + 1)
                                    ' Ordinary lines add their own G*H term and then take name,
                                    ' unit and price from the price sheet for the current mode.
                                    ' CoBuGiaCM chooses column J or O on 'Giá Máy'. When no price
                                    ' row is found, the imported values stay.
                                    If cVTh_NhomVTMode = "NhomM" Then
                                        iBangGiaRow = FindMRow(r0, iHMIndex)
                                        If iBangGiaRow > 0 Then
                                            .Cells(RowIndex, 4).Formula = "=" & Chr(34) & " - " & Chr(34) & " & 'Giá Máy'!E" & iBangGiaRow + 1
                                            .Cells(RowIndex, 5).Formula = "='Giá Máy'!F" & iBangGiaRow + 1
                                            .Cells(RowIndex, 7).Formula = "='Giá Máy'!" & IIf(CoBuGiaCM, "J", "O") & iBangGiaRow + 1
                                        End If
                                    ElseIf cVTh_NhomVTMode = "NhomNC" Then
                                        iBangGiaRow = FindNCRow(r0, iHMIndex)
                                        If iBangGiaRow > 0 Then
                                            .Cells(RowIndex, 4).Formula = "=" & Chr(34) & " - " & Chr(34) & " & 'Giá NC'!E" & iBangGiaRow + 1
                                            .Cells(RowIndex, 5).Formula = "='Giá NC'!F" & iBangGiaRow + 1
                                            .Cells(RowIndex, 7).Formula = "='Giá NC'!K" & iBangGiaRow + 1
                                        End If
                                    ElseIf cVTh_NhomVTMode.StartsWith("NhomVL") Then
                                        iBangGiaRow = FindVLRow(r0, iHMIndex)
                                        If iBangGiaRow > 0 Then
                                            .Cells(RowIndex, 4).Formula = "=" & Chr(34) & " - " & Chr(34) & " & 'Giá VL'!E" & iBangGiaRow + 1
                                            .Cells(RowIndex, 5).Formula = "='Giá VL'!F" & iBangGiaRow + 1
                                            .Cells(RowIndex, 7).Formula = "='Giá VL'!V" & iBangGiaRow + 1
                                        End If
                                    End If
                                End If
                                If RowIndex_HM > 0 Then
                                    .Cells(RowIndex, 8).Formula = "='" & WSName_KLQT & "'!" & IIf(cVTh_NhomVTMode = "NhomM", "X", IIf(cVTh_NhomVTMode = "NhomNC", "W", "V")) & (RowIndex_HM + 1)
                                Else
                                    .Cells(RowIndex, 8).Value = ""
                                End If
                                ' Column J is the line total. The formula uses ";" as the argument
                                ' separator, as is the formula text elsewhere in this function.
                                .Cells(RowIndex, 9).Formula = "=PRODUCT(Gz;Hz;Iz)".Replace("z", RowIndex + 1)
                                ' Only NhomM lines with a price row feed the three machine
                                ' accumulators. For example, line row 25 with price row 7 appends
                                ' "+PRODUCT(G26;I26;'Giá Máy'!K8)".
                                If (cVTh_NhomVTMode = "NhomM" AndAlso iBangGiaRow > 0) = False Then
                                    GoTo Lap_k
                                End If
                                FormulaGia0 &= ("+PRODUCT(Gz;Iz;'Giá Máy'!K" & iBangGiaRow + 1 & ")").Replace("z", RowIndex + 1)
                                FormulaGiaNC &= ("+PRODUCT(Gz;Iz;'Giá Máy'!L" & iBangGiaRow + 1 & ")").Replace("z", RowIndex + 1)
                                FormulaGiaM &= ("+PRODUCT(Gz;Iz;'Giá Máy'!M" & iBangGiaRow + 1 & ")").Replace("z", RowIndex + 1)
                            Case "BuGia"
                                ' BuGia rows act only when CoBuGiaCM is set and column E has text.
                                If CoBuGiaCM = False Then
                                    GoTo Lap_k
                                End If
                                MoTaCV_KVL = .Cells(RowIndex, 4).Value
                                If MoTaCV_KVL = "" Then
                                    GoTo Lap_k
                                End If
                                MoTaCV_KVL = MoTaCV_KVL.ToLower()
                                ' Matching is on lowercased E text. Each accumulator is written
                                ' into J at most once and then emptied. If the text has several
                                ' phrases, the last match to write decides J.
                                If MoTaCV_KVL.Contains("nguyên giá") Then
                                    If FormulaGia0 <> "" Then
                                        FormulaGia0 = "=" & FormulaGia0.Substring(1)
                                        .Cells(RowIndex, 9).Formula = FormulaGia0
                                        FormulaGia0 = ""
                                    End If
                                End If
                                If MoTaCV_KVL.Contains("nhân công") Then
                                    If FormulaGiaNC <> "" Then
                                        FormulaGiaNC = "=" & FormulaGiaNC.Substring(1)
                                        .Cells(RowIndex, 9).Formula = FormulaGiaNC
                                        FormulaGiaNC = ""
                                    End If
                                End If
                                If MoTaCV_KVL.Contains("nhiên liệu") Then
                                    If FormulaGiaM <> "" Then
                                        FormulaGiaM = "=" & FormulaGiaM.Substring(1)
                                        .Cells(RowIndex, 9).Formula = FormulaGiaM
                                        FormulaGiaM = ""
                                    End If
                                End If
                            Case "NhomBuGia"
                                ' Marks this row as the end of the group's SUM range for the
                                ' coefficient rows that follow.
                                RowIndex_BT4 = RowIndex
                                ' kX still holds the column J text parsed in the column loop, so
                                ' Formula is the imported formula.
                                Formula = kX.Formula
                                If Formula = "" Then
                                    GoTo Lap_k
                                End If
                                ' An imported formula that mentions THM gets an extra term for the
                                ' Z…999 row. The term is added only when THM_CVMap has the key
                                ' "item>index>RowIndex_TL" with a positive row.
                                If Formula.Contains("THM") Then
                                    Dim ChenhLechTHMFormula As String = ""
                                    If GridChietTinh_Nguyenlieu_RowIndex > 0 Then
                                        If THM_CVMap.ContainsKey(iHMIndex & ">" & KLQTstrRowIndex & ">" & RowIndex_TL) Then
                                            Dim THMRowIndex As Integer = THM_CVMap(iHMIndex & ">" & KLQTstrRowIndex & ">" & RowIndex_TL)
                                            If THMRowIndex > 0 Then
                                                ' With the Z…999 row at zero-based 22 and THM row 5,
                                                ' the term is "+PRODUCT(G23;I23;THM!X6-THM!R6)".
                                                ChenhLechTHMFormula = "+PRODUCT(G" & (GridChietTinh_Nguyenlieu_RowIndex + 1) & ";I" & (GridChietTinh_Nguyenlieu_RowIndex + 1) & ";THM!Xz-THM!Rz".Replace("z", THMRowIndex + 1) & ")"
                                            End If
                                        End If
                                    End If
                                    ' The imported reference to column K, L or M on 'Giá ca máy'
                                    ' picks which machine accumulator replaces it. If none is
                                    ' referenced, the imported formula is kept and only the THM
                                    ' term is appended.
                                    If Formula.Contains("'Giá ca máy'!K") Then
                                        Formula = FormulaGia0
                                        If Formula.StartsWith("+") Then Formula = Formula.Substring(1)
                                        Formula = "=" & Formula
                                    ElseIf Formula.Contains("'Giá ca máy'!L") Then
                                        Formula = FormulaGiaNC
                                        If Formula.StartsWith("+") Then Formula = Formula.Substring(1)
                                        Formula = "=" & Formula
                                    ElseIf Formula.Contains("'Giá ca máy'!M") Then
                                        Formula = FormulaGiaM
                                        If Formula.StartsWith("+") Then Formula = Formula.Substring(1)
                                        Formula = "=" & Formula
                                    End If
                                    Formula &= ChenhLechTHMFormula
                                ElseIf Formula.Contains("'Giá ca máy'!K") Then
                                    Formula = FormulaGia0
                                    If Formula.StartsWith("+") Then Formula = Formula.Substring(1)
                                    Formula = "=" & Formula
                                ElseIf Formula.Contains("'Giá ca máy'!L") Then
                                    Formula = FormulaGiaNC
                                    If Formula.StartsWith("+") Then Formula = Formula.Substring(1)
                                    Formula = "=" & Formula
                                ElseIf Formula.Contains("'Giá ca máy'!M") Then
                                    Formula = FormulaGiaM
                                    If Formula.StartsWith("+") Then Formula = Formula.Substring(1)
                                    Formula = "=" & Formula
                                Else
                                    ' Otherwise the imported formula is read as "=SUM(Jn:Jm)", and
                                    ' only its length is kept and re-anchored below this row. For
                                    ' example, "=SUM(J31:J34)" gives 34 − 31 = 3, so at RowIndex
                                    ' 50 the result is "=SUM(J52:J55)".
                                    Formula = Formula.Substring(6)
                                    Formula = Formula.Replace(")", "")
                                    mStr = Split(Formula, ":")
                                    Try
                                        mStr(1) = mStr(1).Substring(1)
                                    Catch ex As Exception
                                    End Try
                                    Formula = Converts.ToInt(mStr(1), 0) - Converts.ToInt(mStr(0), 0)
                                    Formula = "=SUM(J" & (RowIndex + 2) & ":J" & (RowIndex + 2 + Formula) & ")"
                                End If
                                .Cells(RowIndex, 9).Formula = Formula
                            Case "HSCP:hsRVL", "HSCP:hsRNC", "HSCP:hsKVNC", "HSCP:hsBGNC", "HSCP:hsRM", "HSCP:hsKVM", "HSCP:hsBGM", "TichCacHeSo:VL", "TichCacHeSo:VLC", "TichCacHeSo:VLp", "TichCacHeSo:VLP", "TichCacHeSo:NC", "TichCacHeSo:M"
                                ' Column H is the value this factor applies to. If the row above
                                ' was also an HSCP row, H chains to that row's J. Otherwise H is
                                ' the group's SUM from the row after the header down to the
                                ' NhomBuGia row, or to the row just above when there is no
                                ' NhomBuGia row.
                                If Nhom_H.StartsWith("HSCP:") Then
                                    .Cells(RowIndex, 7).Formula = "=J" & RowIndex
                                ElseIf RowIndex_BT4 > 0 Then
                                    ' With the header at zero-based 20 and NhomBuGia at 30, column
                                    ' H becomes =SUM(J22:J31).
                                    .Cells(RowIndex, 7).Formula = "=SUM(J" & (RowIndex_HM_NhomVT + 2) & ":J" & RowIndex_BT4 + 1 & ")"
                                Else
                                    .Cells(RowIndex, 7).Formula = "=SUM(J" & (RowIndex_HM_NhomVT + 2) & ":J" & (RowIndex) & ")"
                                End If
                                '=============================
                                If Nhom.StartsWith("TichCacHeSo:") Then
                                    ' VLC and VLP, in any case, use the VL coefficient. VL uses
                                    ' hsR alone; other groups multiply the hsBG, hsR and hsKV
                                    ' addresses from FindHeSoAddress.
                                    Dim NhomHS As String = Nhom.Replace("TichCacHeSo:", "")
                                    If NhomHS.ToUpper = "VLC" Or NhomHS.ToUpper = "VLP" Then
                                        NhomHS = "VL"
                                    End If
                                    If NhomHS = "VL" Then
                                        .Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsR" & NhomHS, iHMIndex)
                                    Else
                                        .Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsBG" & NhomHS, iHMIndex) & "*" & FindHeSoAddress(WBV.ActiveWorkbook, "hsR" & NhomHS, iHMIndex) & "*" & FindHeSoAddress(WBV.ActiveWorkbook, "hsKV" & NhomHS, iHMIndex)
                                    End If
                                Else
                                    ' Substring(5) drops "HSCP:", leaving the coefficient name,
                                    ' for example hsRVL.
                                    .Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, Nhom.Substring(5), iHMIndex)
                                End If
                                .Cells(RowIndex, 9).Formula = "=Hz*Iz".Replace("z", RowIndex + 1)
                            Case "HSCP:hsTTPK"

                                ' hsTTPK closes the last group and applies its G to the sum of the
                                ' group totals recorded in this block. For example, VL at
                                ' zero-based 10 and NC at 20 give =(J11+J21)*G{row}. With no
                                ' totals, the base is 0.
                                If PercentageRows.Contains(RowIndex) = False Then
                                    PercentageRows.Add(RowIndex)
                                End If

                                EndNhomVT(WS, Nhom_H, RowIndex_HM_NhomVT, RowIndex)
                                With .Range(RowIndex, 0, RowIndex, 9).Font
                                    .Color = System.Drawing.Color.Blue
                                End With
                                Formula = ""
                                If RowIndex_NhomVL > 0 Then
                                    Formula = "J" & (RowIndex_NhomVL + 1)
                                End If
                                If RowIndex_NhomVLP > 0 Then
                                    Formula = Formula & "+J" & (RowIndex_NhomVLP + 1)
                                End If
                                If RowIndex_NhomNC > 0 Then
                                    Formula = Formula & "+J" & (RowIndex_NhomNC + 1)
                                End If
                                If RowIndex_NhomM > 0 Then
                                    Formula = Formula & "+J" & (RowIndex_NhomM + 1)
                                End If
                                If Formula = "" Then
                                    Formula = "0"
                                End If
                                If Formula.StartsWith("+") Then
                                    Formula = Formula.Substring(1)
                                End If
                                Formula = "=(" & Formula & ")*G" & RowIndex + 1
                                .Range(RowIndex, 9).Formula = Formula
                                ' Remembered so that CPTrucTiep includes this row's result.
                                HSCP_hsTTPK_RI = RowIndex
                            Case "HSCP:hsTLTTT"

                                If PercentageRows.Contains(RowIndex) = False Then
                                    PercentageRows.Add(RowIndex)
                                End If
                                .Range(RowIndex, 0, RowIndex, 9).Font.Size = 10
                                ' Applies G to the sum of the two rows above.
                                .Range(RowIndex, 9).Formula = "=(J" & (RowIndex - 1) & "+J" & RowIndex & ")*G" & RowIndex + 1
                            Case "CPTruocThue"
                                .Range(RowIndex, 0, RowIndex, 9).Font.Bold = True
                                ' Sums J of the three rows directly above.
                                .Range(RowIndex, 9).Formula = "=J" & (RowIndex - 2) & "+J" & (RowIndex - 1) & "+J" & (RowIndex)
                            Case "CPSauThue"
                                .Range(RowIndex, 0, RowIndex, 9).Font.Bold = True
                                ' Sums J of the two rows directly above.
                                .Range(RowIndex, 9).Formula = "=J" & (RowIndex - 1) & "+J" & (RowIndex)
                            Case "CPTrucTiep"
                                ' Adds the recorded group totals and the hsTTPK row. The first
                                ' present term drops its leading "+", and "0" is used when nothing
                                ' was recorded.
                                Formula = ""
                                If RowIndex_NhomVL > 0 Then
                                    Formula = "J" & (RowIndex_NhomVL + 1)
                                End If
                                If RowIndex_NhomVLP > 0 Then
                                    Formula = Formula & "+J" & (RowIndex_NhomVLP + 1)
                                End If
                                If RowIndex_NhomNC > 0 Then
                                    Formula = Formula & "+J" & (RowIndex_NhomNC + 1)
                                End If
                                If RowIndex_NhomM > 0 Then
                                    Formula = Formula & "+J" & (RowIndex_NhomM + 1)
                                End If
                                If HSCP_hsTTPK_RI > 0 Then
                                    Formula = Formula & "+J" & (HSCP_hsTTPK_RI + 1)
                                End If
                                If Formula = "" Then
                                    Formula = "0"
                                End If
                                If Formula.StartsWith("+") Then
                                    Formula = Formula.Substring(1)
                                End If
                                .Range(RowIndex, 9).Formula = "=" & Formula
                            Case "HSCP:hsLTNT"
                                If PercentageRows.Contains(RowIndex) = False Then
                                    PercentageRows.Add(RowIndex)
                                End If
                                ' Applies this row's G to the row above.
                                .Range(RowIndex, 9).Formula = "=J" & (RowIndex) & "*G" & RowIndex + 1
                            Case "TongCP"
                                ' Adds the two rows above and then registers this row's J address
                                ' in ChietTinh_CVMap. The key comes from the block's index,
                                ' description, stored total and this row's stored value, and the
                                ' first registration of a key wins.
                                .Range(RowIndex, 9).Formula = "=J" & (RowIndex - 1) & "+J" & (RowIndex)
                                With .Range(RowIndex, 0, RowIndex, 9).Font
                                    .Bold = True
                                    .Color = System.Drawing.Color.Blue
                                    .Size = 10
                                End With
                                MoTaCV_KVL = r0("ThanhTien")
                                kX.FromStr(1, 1, MoTaCV_KVL)
                                PriceF = Converts.ToDbl(kX.Value, 0)
                                MoTaCV_KVL = ChietTinh_CVMap_GetKey(iHMIndex, "", KLQTstrRowIndex, KLQTMoTaCV, ThanhTien_NhomVT, PriceF, -1)
                                If ChietTinh_CVMap.ContainsKey(MoTaCV_KVL) Then
                                    GoTo Lap_k
                                End If
                                ChietTinh_CVMap.Add(MoTaCV_KVL, "J" & (RowIndex + 1))
                            Case Else
                                ' Rows of other kinds keep their imported formula, shifted from
                                ' the stored RowIndex to the output row. HSCP rows also have a "%"
                                ' value in G rewritten with a dot and are listed in
                                ' PercentageRows.
                                If Nhom.StartsWith("HSCP:") Then
                                    With .Cells(RowIndex, 6)
                                        MoTaCV_KVL = .Value
                                        If MoTaCV_KVL IsNot Nothing Then
                                            If MoTaCV_KVL.Contains("%") Then
                                                .Value = MoTaCV_KVL.Replace(",", ".")
                                            End If
                                        End If
                                        If PercentageRows.Contains(RowIndex) = False Then
                                            PercentageRows.Add(RowIndex)
                                        End If
                                    End With

                                End If
                                kX = New Range(Converts.ToStr(r0(9), ""))
                                Try
                                    Formula = "=" & RelocateFormula(kX.Formula, CInt(r0("RowIndex")), RowIndex)
                                    .Cells(RowIndex, 9).Formula = Formula
                                Catch ex As Exception
                                    ' If relocation fails, the error is reported and J keeps the
                                    ' value written by the column loop.
                                    mEEr.Report(ex, "RelocateFormula ZZZ", "", Nothing)
                                End Try

                                If Nhom = "CPTruocThue" Or Nhom = "CPSauThue" Then
                                    With .Range(RowIndex, 0, RowIndex, 9).Font
                                        .Bold = True
                                        .Size = 10
                                    End With
                                End If
                        End Select
Lap_k:
                        '------------------------------------------------------------------------------------
                        If Nhom.StartsWith("HSCP:") Then
                            If Nhom.StartsWith("HSCP:hsR") Or Nhom.StartsWith("HSCP:hsBG") Or Nhom.StartsWith("HSCP:hsKV") Then
                                .Cells(RowIndex, 6).Value = ""
                                .Cells(RowIndex, 8).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, Nhom.Substring(5), iHMIndex)
                            Else
                                MoTaCV_KVL = .Cells(RowIndex, 6).Value
                                If MoTaCV_KVL IsNot Nothing Then
                                    If MoTaCV_KVL.Contains("%") Then
                                        .Cells(RowIndex, 6).Value = MoTaCV_KVL.Replace(",", ".")
                                    End If
                                End If
                            End If
                        End If
                        '-------------------------------------------------------------------------------------
                        If Converts.ToStr(r0("MSCV"), "") = "#" Then
                            ' A raw MSCV of exactly "#" copies C into D, styles the row, and
                            ' resets the previous Nhom and the block start, so no block formatting
                            ' is pending when the next CV or the loop end is reached.
                            .Cells(RowIndex, 3).Value = .Cells(RowIndex, 2).Value
                            With .Range(RowIndex, 0, RowIndex, 9).Font
                                .Bold = True
                                .Size = 10
                            End With
                            Nhom_H = ""
                            RowIndex_HM_TH = -1
                        End If
Lap_Next:
                        ' Each data row occupies exactly one output row, so the stored row order
                        ' maps one-to-one onto sheet rows.
                        RowIndex += 1
                    Next
                    ' The last block has no following CV to format it, so the same formatting is
                    ' applied here up to the final row.
                    If RowIndex_HM_TH > 0 Then
                        SetBorders(.Range(RowIndex_HM_TH + 2, 0, RowIndex - 2, 9))
                        .Range(RowIndex_HM_TH, 0, RowIndex - 1, 9).VerticalAlignment = VAlign.Top
                        .Range("B" & (RowIndex_HM_TH + 3) & ":B" & RowIndex).HorizontalAlignment = HAlign.Center
                        .Range("E" & (RowIndex_HM_TH + 3) & ":E" & RowIndex).WrapText = True
                        .Range("F" & (RowIndex_HM_TH + 3) & ":F" & RowIndex).HorizontalAlignment = HAlign.Center
                        .Range("G" & (RowIndex_HM_TH + 3) & ":G" & RowIndex).HorizontalAlignment = HAlign.Right
                        .Range("G" & (RowIndex_HM_TH + 3) & ":G" & RowIndex).NumberFormat = "###,###,##0.0000"
                        .Range("I" & (RowIndex_HM_TH + 3) & ":I" & RowIndex).NumberFormat = "###,###,##0.0000"
                        .Range("H" & (RowIndex_HM_TH + 3) & ":H" & RowIndex).NumberFormat = "###,###,###,###,##0"
                        .Range("J" & (RowIndex_HM_TH + 3) & ":J" & RowIndex).NumberFormat = "###,###,###,###,##0"
                    End If
                    ' Column C is hidden for the whole sheet.
                    .Range("C5").EntireColumn.Hidden = True
                End With
                ' Leaves one blank row after the item.
                RowIndex += 1
            Catch ex As Exception
                ' An error anywhere is reported and the function returns False, leaving RowIndex
                ' at the point the failure was reached.
                BrameNix.mEEr.Report(ex, "mExport_ChietTinh.Write_ChietTinh_TachTieuDe_HM", "", Nothing)
            End Try
            Return False
        End Function

    End Module
End Namespace
