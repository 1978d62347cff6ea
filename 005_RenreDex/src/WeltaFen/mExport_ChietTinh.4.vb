' Writes one item's unit-price analysis block into a worksheet from the item's "Data14" table, one
' sheet row per data row in RowIndex order. Each row's 19 columns are copied first, and the
' source-to-target address is recorded. Column J is then rebuilt, and each row is styled and given
' formulas according to its Nhom kind. Coefficient cells are linked through FindHeSoAddress, and
' item rows are linked to the 'Tiên lượng', PTVT and price sheets. State carries across rows: the
' current work row, the group row indices, the accumulated formula strings and the module-level
' RowIndex_NhomBuGia. Each CV row calls EndCV_Of_ChietTinhNgang_HSDCDoc for the previous work, and
' a final call after the loop closes the last one.
Imports System.Runtime.InteropServices.Marshal
Imports MiraLio.WelroVan
Imports MiraLio.Checks
Imports EtaDMC
Imports EtaDMC.Menus
Imports MiraLio
Imports MiraLio.mMiraLio
Imports MiraLio.EtaFiles
Imports BrameNix.mEEr
Imports BrameNix
Imports BrameNix.Converts
Imports BrameNix.mRegistry
Imports BrameNix.AppSettings
Imports BrameNix.ConstDefinition
Imports BrameNix.Networks
Imports BrameNix.EtaCellFonts
Imports EtaTinhGia.EtaTinhGia_HLCT
Imports BrameNix.Dims
Imports EtaBaoGia_HoSo
Imports EtaTinhGia.EtaTinhGia_VTu
Imports BrameNix.EtaCellBorders
Imports BrameNix.EtaCellBorders.BorderWeight
Imports BrameNix.EtaCellBorders.LineStyle
Imports RenreDex.SG



Namespace WeltaFen
Partial Module mExport_ChietTinh

    ''' <summary>
    ''' Writes one item's horizontal unit-price analysis rows starting at RowIndex and leaves
    ''' RowIndex one row past the last written row. Row numbers from the data are 0-based source
    ''' rows (OldRowIndex), and every formula taken from the data is rebased onto the target row
    ''' RowIndex.
    ''' </summary>
    Private Function Write_ChietTinh_HM_ChietTinhNgang_HSDCDoc(HMData As cHMData, iHMIndex As Integer, WBV As SpreadsheetGear.Windows.Forms.WorkbookView, WS As SpreadsheetGear.IWorksheet, ByRef RowIndex As Integer) As Boolean
        Dim VTData As DataTable
        Dim RowIndexOff As Integer
        Dim OldRowIndex As Integer
        Dim i As Integer
        Dim WSt As SpreadsheetGear.IWorksheet
        Dim VTRows() As DataRow
        Dim sValue As String
        Dim EtaR As MiraLio.WelroVan.Range
        Dim sArr() As String
        Dim ColIndex As Integer
        Dim CellFont As SpreadsheetGear.IFont
        Dim sNhomcp As String = ""
        Dim sNhomPrev As String = ""
        Dim CVRow As Integer = -1
        Dim iCV As Integer = 0
        Dim CVDataRow As DataRow = Nothing
        Dim sMSCongViec As String = ""
        Dim sThanhPhanHP As String = ""
        Dim sDVTinh As String
        Dim sTCHS As String = ""
        Dim dDonGiaTH As Double
        Dim TLRowIndex As Integer = -1
        Dim sTLRows As String
        Dim SoThuTuTL As Integer
        Dim HSCPRow As Integer
        Dim NhomVTBeginRow As Integer
        Dim DataStartRowIndex As Integer = -1
        Dim iPTVTRow As Integer = -1
        Dim iBangGiaRow As Integer = -1
        Dim MSVT As String = ""
        Dim GridChietTinh_Nguyenlieu_RowIndex As Integer = -1
        Dim CongThucPhanTramCP As String = ""
        Dim GCTCongThucChoTP_Nguyengia As String = ""
        Dim GCTCongThucChoTP_May As String = ""
        Dim GCTCongThucChoTP_Nhienlieu As String = ""
        Dim RowNhomVLC As Integer = -1
        Dim RowNhomVLP As Integer = -1
        Dim RowNhomNC As Integer = -1
        Dim RowNhomM As Integer = -1
        Dim GridChietTinh_NhomPreviousTPHP As String = ""
        Try

            WSt = WS

            ' A missing or empty table still advances RowIndex by one, the same one-row gap a
            ' completed write adds at its end.
            VTData = HMData.Datas("Data14")

            If VTData Is Nothing Then
                RowIndex += 1
                Return False
            End If
            If VTData.Rows.Count = 0 Then
                RowIndex += 1
                Return False
            End If

            ' Columns C and D are reset to General, so copied values are not shown through an
            ' earlier number format.
            WSt.Range("C8:D8").EntireColumn.NumberFormat = "General"

            EtaR = New MiraLio.WelroVan.Range(-1, -1, 0, 0)

            ' An empty filter selects every row, and sorting on the RowIndex column keeps the
            ' written rows in their source order.
            VTRows = VTData.Select("", "RowIndex")
            ' RowIndexOff keeps the block's first target row, so a TH row there gets the larger
            ' 14-point font.
            RowIndexOff = RowIndex
            OldRowIndex = -1
            NhomVTBeginRow = -1

            For i = 0 To VTRows.Length - 1

                ' sNhomPrev keeps the previous row's kind, which lets a coefficient row tell
                ' whether it directly follows another HSCP row.
                sNhomPrev = sNhomcp
                sNhomcp = VTRows(i)("Nhom")
                OldRowIndex = VTRows(i)("RowIndex")

                MSVT = VTRows(i)("MSVT")

                ' Columns 0 to 18 (A to S) are copied as parsed values. The adressMaps key joins
                ' iHMIndex, the separator, the column code from mMath.ABCHex and the 1-based
                ' source row. Its value is the same column code with the 1-based target row. For
                ' example, OldRowIndex 11 written at RowIndex 40 maps source row 12 to target row
                ' 41. Only the first mapping for a key is kept, so a repeated key does not throw.
                For ColIndex = 0 To 18
                    EtaR = New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(VTRows(i)(ColIndex), ""))
                    sValue = EtaR.Value

                    ' Column D gets a leading apostrophe so the sheet keeps the code as text
                    ' instead of converting it to a number.
                    If ColIndex = 3 Then
                        sValue = "'" & sValue
                    End If

                    WSt.Cells(RowIndex, ColIndex).Value = sValue

                    If Not adressMaps.ContainsKey(iHMIndex & BrameNix.ConstDefinition.sp_iDataRow & mMath.ABCHex(ColIndex) & OldRowIndex + 1) Then
                        adressMaps.Add(iHMIndex & BrameNix.ConstDefinition.sp_iDataRow & mMath.ABCHex(ColIndex) & OldRowIndex + 1, mMath.ABCHex(ColIndex) & RowIndex + 1)
                    End If
                Next

                ' On a work row, column D is overwritten with column 2's parsed value, without the
                ' apostrophe.
                If sNhomcp = "CV" Then
                    sValue = VTRows(i)(2)
                    EtaR.FromStr(1, 1, sValue)
                    WSt.Cells(RowIndex, 3).Value = EtaR.Value
                End If

                ' Column J's stored formula decides how the target cell is filled. With no
                ' formula, the value is copied. Patterns that refer to rows are rebuilt relative
                ' to RowIndex.
                sValue = VTRows(i)(9)
                EtaR.FromStr(1, 1, sValue)

                sValue = EtaR.Formula

                If sValue = "" Then

                    WSt.Cells(RowIndex, 9).Value = EtaR.Value

                ElseIf sValue.ToUpper.StartsWith("=PRODUCT(G") Then
                    If sValue.Contains("'Giá ca máy'") Then
                        WSt.Cells(RowIndex, 9).Value = EtaR.Value
                    Else
                        WSt.Cells(RowIndex, 9).Formula = "=PRODUCT(G" & RowIndex + 1 & ";H" & RowIndex + 1 & ";I" & RowIndex + 1 & ")"
                    End If


                ElseIf sValue.ToUpper.StartsWith("=G") And sValue.ToUpper.Contains("*H") Then
                    ' A G*H product is rebuilt to multiply G and H on the target row.
                    WSt.Cells(RowIndex, 9).Formula = "=G" & RowIndex + 1 & "*H" & RowIndex + 1
                ElseIf sValue.ToUpper.StartsWith("=J") And sValue.ToUpper.Contains("*G") Then
                    ' Handles "=J<n>*G…" by keeping the distance to the referenced row. For
                    ' example, "=J10*G12" with OldRowIndex 11 gives an offset of 1, and at RowIndex 40
                    ' it becomes "=J39*G41", still two rows above.
                    sValue = sValue.Substring(2, sValue.IndexOf("*") - 2)
                    sValue = OldRowIndex - BrameNix.Converts.ToInt(sValue, 0)
                    WSt.Cells(RowIndex, 9).Formula = "=J" & RowIndex - sValue & "*G" & RowIndex + 1

                ElseIf sValue.ToUpper.StartsWith("=J") And MiraLio.Checks.IsInt(sValue.Substring(2)) Then
                    ' Handles "=J<n>" as a relative offset. For example, "=J15" with OldRowIndex 11
                    ' gives a delta of 4, and at RowIndex 40 it becomes "=J44", still three rows
                    ' below.
                    sValue = BrameNix.Converts.ToInt(sValue.Substring(2), 0) - OldRowIndex
                    sValue = "=J" & RowIndex + sValue
                    WSt.Cells(RowIndex, 9).Formula = sValue
                ElseIf sValue.ToUpper.StartsWith("=SUM(J") Then
                    ' Both SUM endpoints are shifted by RowIndex − OldRowIndex. For example,
                    ' "=SUM(J13:J15)" with OldRowIndex 11 at RowIndex 40 gives 40+13−11 and
                    ' 40+15−11, so it becomes "=SUM(J42:J44)".
                    sValue = sValue.Substring(6)
                    sValue = sValue.Replace(")", "")
                    sValue = sValue.Replace("J", "")
                    sArr = Split(sValue, ":")
                    sValue = "=SUM(J" & RowIndex + BrameNix.Converts.ToInt(sArr(0), 0) - OldRowIndex & ":J" & RowIndex + BrameNix.Converts.ToInt(sArr(1), 0) - OldRowIndex & ")"
                    WSt.Cells(RowIndex, 9).Formula = sValue
                Else

                    ' Any other content is written back unchanged through the Formula property,
                    ' without rebasing.
                    WSt.Cells(RowIndex, 9).Formula = EtaR.Value

                End If


                Select Case sNhomcp
                    ' A title row is merged across A:S, centered and bolded.
                    Case "TH"
                        With WSt.Range(RowIndex, 0, RowIndex, 18)
                            .Merge()
                            .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                            CellFont = .Font
                            CellFont.Bold = True
                            CellFont.Size = IIf(RowIndex = RowIndexOff, 14, 11)
                        End With
                    Case "CH"

                        ' iCV counts CH rows. Only the first CH row builds the two-row header, and
                        ' later CH rows carry the coefficients.
                        iCV += 1

                        If iCV = 1 Then
                            With WSt.Range(RowIndex, 0, RowIndex, 18)
                                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                                .WrapText = True
                                .VerticalAlignment = SpreadsheetGear.VAlign.Center
                                .Font.Bold = True
                            End With

                            mSGFunctions.SetBorders(WSt.Range(RowIndex, 0, RowIndex, 18), SpreadsheetGear.BorderWeight.Thin, SpreadsheetGear.LineStyle.Double)

                            ' Header columns other than K, M, N, P and R are cleared in the row
                            ' below and merged down over both rows. The row below those five
                            ' columns stays a separate cell filled with the enabled-cell color.
                            For ci = 0 To 18
                                If Not ",10,12,13,15,17,".Contains("," & ci & ",") Then
                                    WSt.Range(RowIndex + 1, ci).ClearContents()
                                    WSt.Range(RowIndex, ci, RowIndex + 1, ci).Merge()
                                Else
                                    WSt.Range(RowIndex + 1, ci).Interior.Color = AppMain.EnableCellColor
                                End If
                            Next

                            Exit Select
                        End If

                        ' HSCPRow records the coefficient row, and EndCV_Of_ChietTinhNgang_HSDCDoc
                        ' receives it for every later work.
                        HSCPRow = RowIndex

                        With WSt.Range(RowIndex, 0, RowIndex, 18)
                            .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                            .WrapText = True
                            .Font.Bold = True
                            .VerticalAlignment = SpreadsheetGear.VAlign.Center
                        End With

                        ' Columns K, M, N, P and R point to the cells that FindHeSoAddress finds
                        ' for hsTTPK, hsCPC, hsTLTTT, hsVAT and hsLTNT, in that order. Each is
                        ' shown as a percentage in the enabled-cell color.
                        WSt.Cells(RowIndex, 10).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsTTPK", iHMIndex)

                        mSGFunctions.AutoPercentageCellFormat(WSt.Cells(RowIndex, 10), AppMain.EnableCellColor)

                        WSt.Cells(RowIndex, 12).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsCPC", iHMIndex)

                        mSGFunctions.AutoPercentageCellFormat(WSt.Cells(RowIndex, 12), AppMain.EnableCellColor)

                        WSt.Cells(RowIndex, 13).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsTLTTT", iHMIndex)

                        mSGFunctions.AutoPercentageCellFormat(WSt.Cells(RowIndex, 13), AppMain.EnableCellColor)


                        WSt.Cells(RowIndex, 15).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsVAT", iHMIndex)

                        mSGFunctions.AutoPercentageCellFormat(WSt.Cells(RowIndex, 15), AppMain.EnableCellColor)

                        WSt.Cells(RowIndex, 17).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsLTNT", iHMIndex)

                        mSGFunctions.AutoPercentageCellFormat(WSt.Cells(RowIndex, 17), AppMain.EnableCellColor)


                        mSGFunctions.SetBorders(WSt.Range(RowIndex, 0, RowIndex, 18), SpreadsheetGear.BorderWeight.Thin, SpreadsheetGear.LineStyle.Double)
                        ' DataStartRowIndex is the row after this CH row, and it marks where the final column
                        ' formatting starts.
                        DataStartRowIndex = RowIndex + 1

                    Case "CV"

                        ' A new work closes the previous one. Its rows are bordered, and EndCV
                        ' runs while CVDataRow, CVRow and the group row indices still describe
                        ' the previous work. On the first work CVRow is still -1.
                        If CVRow > 0 Then
                            mSGFunctions.SetBorders(WSt.Range(CVRow, 0, RowIndex - 1, 18), SpreadsheetGear.BorderWeight.Hairline, SpreadsheetGear.LineStyle.Double)
                        End If

                        EndCV_Of_ChietTinhNgang_HSDCDoc(WS, CVDataRow, CVRow, HSCPRow, RowNhomVLC, RowNhomVLP, RowNhomNC, RowNhomM)

                        ' From here on CVRow and CVDataRow describe this work, until the next CV
                        ' row or the end of the loop closes it.
                        CVRow = RowIndex
                        CVDataRow = VTRows(i)

                        sTLRows = VTRows(i)("TLRows")

                        ' The previous TLRowIndex is passed back in. When no quantity row is found, TLRowIndex
                        ' is 0 or below, and columns D, E and F keep the values written above.
                        TLRowIndex = FindTLRow(VTRows(i), iHMIndex, sTLRows, TLRowIndex, False)
                        If TLRowIndex > 0 Then

                            ' Columns D, E and F of the work row read columns C, D and E of the
                            ' 'Tiên lượng' sheet at the 1-based quantity row.
                            WSt.Cells("D" & RowIndex + 1).Formula = "='Tiên lượng'!C" & TLRowIndex + 1
                            WSt.Cells("E" & RowIndex + 1).Formula = "='Tiên lượng'!D" & TLRowIndex + 1
                            WSt.Cells("F" & RowIndex + 1).Formula = "='Tiên lượng'!E" & TLRowIndex + 1
                        End If

                        SoThuTuTL = -1
                        ' SoThuTuTL is the part after ">" in the converted quantity row. It stays -1
                        ' when TLRowIndex has no entry, so the THM key below is not found.
                        If mExport_TienLuong.TienLuong_RowIndexConversionInv.ContainsKey(TLRowIndex) Then
                            sValue = mExport_TienLuong.TienLuong_RowIndexConversionInv(TLRowIndex)

                            sArr = Split(sValue, ">")
                            SoThuTuTL = BrameNix.Converts.ToInt(sArr(1), 0)

                        End If

                        ' The work's code, component text and unit are parsed through EtaR. Its
                        ' total unit price becomes a Double, or 0 if it does not convert.
                        EtaR = New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(VTRows(i)("MSCV"), ""))

                        sMSCongViec = EtaR.Value

                        EtaR = New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(VTRows(i)("ThanhPhanHP"), ""))

                        sThanhPhanHP = EtaR.Value

                        EtaR = New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(VTRows(i)("DVTinh"), ""))

                        sDVTinh = EtaR.Value

                        EtaR = New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(VTRows(i)("DGTongHop"), ""))

                        dDonGiaTH = BrameNix.Converts.ToDbl(EtaR.Value, 0)


                        ' These values and iHMIndex form the key that points to this row's column
                        ' S cell in ChietTinh_CVMap. The first work with a given key wins.
                        sValue = ChietTinh_CVMap_GetKey(iHMIndex, "", sMSCongViec, sThanhPhanHP, sDVTinh, dDonGiaTH, -1)

                        If Not ChietTinh_CVMap.ContainsKey(sValue) Then
                            ChietTinh_CVMap.Add(sValue, "S" & RowIndex + 1)
                        End If


                        ' The group rows and the percentage formula are reset, so
                        ' EndCV_Of_ChietTinhNgang_HSDCDoc gets -1 for any group this work lacks.
                        RowNhomVLC = -1
                        RowNhomVLP = -1
                        RowNhomNC = -1
                        RowNhomM = -1
                        CongThucPhanTramCP = ""

                    Case "NhomVL", "NhomVLC", "NhomVLP", "NhomNC", "NhomM"

                        WSt.Range(RowIndex, 0, RowIndex, 9).Font.Color = System.Drawing.Color.Blue
                        ' NhomVTBeginRow marks the group header, and the group's SUM in column H
                        ' starts at the row after it.
                        NhomVTBeginRow = RowIndex

                        WSt.Range(RowIndex, 0, RowIndex, 9).Font.Color = System.Drawing.Color.Blue

                        ' GridChietTinh_NhomPreviousTPHP remembers the group kind for the VT rows
                        ' that follow. A plain NhomVL header is stored in RowNhomVLC.
                        Select Case sNhomcp
                            Case "NhomVL"
                                RowNhomVLC = RowIndex
                                GridChietTinh_NhomPreviousTPHP = "NhomVL"
                            Case "NhomVLC"
                                RowNhomVLC = RowIndex
                                GridChietTinh_NhomPreviousTPHP = "NhomVLC"
                            Case "NhomVLP"
                                RowNhomVLP = RowIndex
                                GridChietTinh_NhomPreviousTPHP = "NhomVLP"
                            Case "NhomNC"
                                RowNhomNC = RowIndex
                                GridChietTinh_NhomPreviousTPHP = "NhomNC"
                            Case "NhomM"
                                RowNhomM = RowIndex
                                GridChietTinh_NhomPreviousTPHP = "NhomM"
                                ' A machine group clears the bu-gia marker and the three machine
                                ' formula accumulators, so their sums cover only this group's
                                ' machines.
                                RowIndex_NhomBuGia = -1
                                GCTCongThucChoTP_Nguyengia = ""
                                GCTCongThucChoTP_May = ""
                                GCTCongThucChoTP_Nhienlieu = ""
                        End Select

                        ' The percentage sum and the percentage item row restart at each group
                        ' header, so they include only this group's items.
                        CongThucPhanTramCP = ""
                        GridChietTinh_Nguyenlieu_RowIndex = -1

                    Case "HSCP:hsRVL", "HSCP:hsRNC", "HSCP:hsKVNC", "HSCP:hsBGNC", "HSCP:hsRM", "HSCP:hsKVM", "HSCP:hsBGM",
                            "TichCacHeSo:VL", "TichCacHeSo:VLC", "TichCacHeSo:VLp", "TichCacHeSo:VLP", "TichCacHeSo:NC", "TichCacHeSo:M"
                        ' Column H reads J of the previous row when the previous row is also a
                        ' coefficient row. Otherwise it sums J from the row after the group
                        ' header. For example, with the header at RowIndex 20 and this row at 25,
                        ' the formula is "=SUM(J22:J25)", covering rows 21 to 24. After a
                        ' NhomBuGia row at 23, the sum stops at J24.
                        If sNhomPrev.StartsWith("HSCP:") Then
                            WSt.Cells(RowIndex, 7).Formula = "=J" & RowIndex
                        Else
                            If RowIndex_NhomBuGia > 0 Then
                                WSt.Cells(RowIndex, 7).Formula = "=SUM(J" & NhomVTBeginRow + 2 & ":J" & RowIndex_NhomBuGia + 1 & ")"
                            Else
                                WSt.Cells(RowIndex, 7).Formula = "=SUM(J" & NhomVTBeginRow + 2 & ":J" & RowIndex & ")"
                            End If
                        End If

                        ' VLC and VLP fold into VL, compared case-insensitively, so every material
                        ' variant uses hsRVL alone. Other kinds multiply three coefficients. For
                        ' example, NC gives hsBGNC*hsRNC*hsKVNC.
                        If sNhomcp.StartsWith("TichCacHeSo:") Then
                            sTCHS = sNhomcp.Replace("TichCacHeSo:", "")

                            If sTCHS.ToUpper = "VLC" Or sTCHS.ToUpper = "VLP" Then
                                sTCHS = "VL"
                            End If

                            If sTCHS = "VL" Then
                                WSt.Cells(RowIndex, 6).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsR" & sTCHS, iHMIndex)
                            Else
                                WSt.Cells(RowIndex, 6).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, "hsBG" & sTCHS, iHMIndex) & "*" & FindHeSoAddress(WBV.ActiveWorkbook, "hsR" & sTCHS, iHMIndex) &
                                    "*" & FindHeSoAddress(WBV.ActiveWorkbook, "hsKV" & sTCHS, iHMIndex)
                            End If

                        Else

                            ' An HSCP row uses the name after "HSCP:" directly. For example,
                            ' "HSCP:hsRNC" gives hsRNC.
                            WSt.Cells(RowIndex, 6).Formula = "=" & FindHeSoAddress(WBV.ActiveWorkbook, sNhomcp.Substring(5), iHMIndex)

                        End If

                        WSt.Cells(RowIndex, 6).Interior.Color = AppMain.EnableCellColor
                        ' The "z" placeholder becomes the 1-based row, so J = G×H on this row.
                        WSt.Cells(RowIndex, 9).Formula = "=Gz*Hz".Replace("z", RowIndex + 1)

                    Case "VT"
                        iBangGiaRow = -1
                        ' Column G links to column G of the PTVT sheet only when FindPTVTRow
                        ' returns a row. Otherwise it keeps the copied value.
                        iPTVTRow = FindPTVTRow(VTRows(i), iHMIndex, TLRowIndex)
                        If iPTVTRow > 0 Then
                            WSt.Cells(RowIndex, 6).Formula = "=PTVT!G" & iPTVTRow + 1
                        End If

                        WSt.Cells(RowIndex, 6).NumberFormat = "###,##0.0000"
                        ' An item code starting with Z and ending with 999 is a percentage item.
                        ' Its H is the group's sum of G×H so far, divided by 100. The leading "+"
                        ' is dropped. For example, "+G31*H31+G32*H32" becomes
                        ' "=(G31*H31+G32*H32)/100". With no earlier items the result is
                        ' "=(0)/100".
                        If MSVT.StartsWith("Z") And MSVT.EndsWith("999") Then
                            WSt.Cells(RowIndex, 7).Formula = "=(0)/100"
                            If CongThucPhanTramCP.Length >= 2 Then
                                WSt.Cells(RowIndex, 7).Formula = "=(" & CongThucPhanTramCP.Substring(1) & ")/100"
                            End If

                            ' This row is remembered as the percentage item, and a later bu-gia
                            ' row adds its THM term from here.
                            GridChietTinh_Nguyenlieu_RowIndex = RowIndex

                            WSt.Cells(RowIndex, 8).Formula = "='Tiên lượng'!" & IIf(GridChietTinh_NhomPreviousTPHP = "NhomM", "X", IIf(GridChietTinh_NhomPreviousTPHP = "NhomNC", "W", "V")) & TLRowIndex + 1
                        Else

                            ' Every other item adds its own G×H term, so a later percentage item
                            ' in the same group includes it.
                            CongThucPhanTramCP += "+Gz*Hz".Replace("z", RowIndex + 1)

                            sValue = VTRows(i)("ThanhPhanHP")

                            EtaR.FromStr(1, 1, sValue)

                            If BrameNix.Converts.ToStr(EtaR.Value, "").ToLower.Contains("theo đơn giá") Then
                                If TLRowIndex > 0 Then
                                    If GridChietTinh_NhomPreviousTPHP = "NhomM" Then
                                        WSt.Cells(RowIndex, 7).Formula = "='Tiên lượng'!Q" & TLRowIndex + 1
                                    ElseIf GridChietTinh_NhomPreviousTPHP = "NhomNC" Then
                                        WSt.Cells(RowIndex, 7).Formula = "='Tiên lượng'!P" & TLRowIndex + 1
                                    ElseIf GridChietTinh_NhomPreviousTPHP = "NhomVLP" Then
                                        WSt.Cells(RowIndex, 7).Formula = "='Tiên lượng'!O" & TLRowIndex + 1
                                    ElseIf GridChietTinh_NhomPreviousTPHP = "NhomVL" Or GridChietTinh_NhomPreviousTPHP = "NhomVLC" Then
                                        WSt.Cells(RowIndex, 7).Formula = "='Tiên lượng'!N" & TLRowIndex + 1
                                    End If
                                End If
                            Else
                                If GridChietTinh_NhomPreviousTPHP = "NhomM" Then

                                    iBangGiaRow = FindMRow(VTRows(i), iHMIndex)

                                    If iBangGiaRow > 0 Then
                                        ' Columns E, F and H link to the matching row of the price
                                        ' sheet. E prefixes the name with " - ". For machines, H
                                        ' takes column J when CoBuGiaCM is set and column O
                                        ' otherwise.
                                        WSt.Cells(RowIndex, 4).Formula = "=" & Chr(34) & " - " & Chr(34) & " & 'Giá Máy'!E" & iBangGiaRow + 1
                                        WSt.Cells(RowIndex, 5).Formula = "='Giá Máy'!F" & iBangGiaRow + 1
                                        WSt.Cells(RowIndex, 7).Formula = "='Giá Máy'!" & IIf(CoBuGiaCM, "J", "O") & iBangGiaRow + 1
                                    End If


                                ElseIf GridChietTinh_NhomPreviousTPHP = "NhomNC" Then

                                    iBangGiaRow = FindNCRow(VTRows(i), iHMIndex)

                                    If iBangGiaRow > 0 Then
                                        WSt.Cells(RowIndex, 4).Formula = "=" & Chr(34) & " - " & Chr(34) & " & 'Giá NC'!E" & iBangGiaRow + 1
                                        WSt.Cells(RowIndex, 5).Formula = "='Giá NC'!F" & iBangGiaRow + 1
                                        WSt.Cells(RowIndex, 7).Formula = "='Giá NC'!K" & iBangGiaRow + 1
                                    End If

                                ElseIf GridChietTinh_NhomPreviousTPHP.StartsWith("NhomVL") Then

                                    iBangGiaRow = FindVLRow(VTRows(i), iHMIndex)
                                    If iBangGiaRow > 0 Then
                                        WSt.Cells(RowIndex, 4).Formula = "=" & Chr(34) & " - " & Chr(34) & " & 'Giá VL'!E" & iBangGiaRow + 1
                                        WSt.Cells(RowIndex, 5).Formula = "='Giá VL'!F" & iBangGiaRow + 1
                                        WSt.Cells(RowIndex, 7).Formula = "='Giá VL'!V" & iBangGiaRow + 1
                                    End If
                                End If

                                WSt.Cells(RowIndex, 8).Formula = "='Tiên lượng'!" & IIf(GridChietTinh_NhomPreviousTPHP = "NhomM", "X", IIf(GridChietTinh_NhomPreviousTPHP = "NhomNC", "W", "V")) & TLRowIndex + 1
                            End If
                        End If
                        If GridChietTinh_NhomPreviousTPHP = "NhomM" AndAlso iBangGiaRow > 0 Then
                            GCTCongThucChoTP_Nguyengia += ("+PRODUCT(Gz;Iz;'Giá Máy'!K" & iBangGiaRow + 1 & ")").Replace("z", RowIndex + 1)
                            GCTCongThucChoTP_May += ("+PRODUCT(Gz;Iz;'Giá Máy'!L" & iBangGiaRow + 1 & ")").Replace("z", RowIndex + 1)
                            GCTCongThucChoTP_Nhienlieu += ("+PRODUCT(Gz;Iz;'Giá Máy'!M" & iBangGiaRow + 1 & ")").Replace("z", RowIndex + 1)
                        End If
                        ' Any VT row clears the bu-gia marker, so a coefficient row ends its SUM
                        ' at a NhomBuGia row only when no item row came between them.
                        RowIndex_NhomBuGia = -1

                    Case "BuGia"
                        ' Column E already holds this row's copied text. The first keyword found
                        ' picks the accumulator: "nguyên giá", then "lái", then "nhiên liệu". The
                        ' accumulator's sum is written without its leading "+".
                        Dim sBGText As String = BrameNix.Converts.ToStr(WSt.Cells(RowIndex, 4).Value, "")
                        If sBGText <> "" Then
                            sBGText = sBGText.ToLower
                            If sBGText.Contains("nguyên giá") Then
                                If GCTCongThucChoTP_Nguyengia <> "" Then
                                    WSt.Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nguyengia.Substring(1)
                                End If
                            ElseIf sBGText.Contains("lái") Then
                                If GCTCongThucChoTP_May <> "" Then
                                    WSt.Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_May.Substring(1)
                                End If
                            ElseIf sBGText.Contains("nhiên liệu") Then
                                If GCTCongThucChoTP_Nhienlieu <> "" Then
                                    WSt.Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nhienlieu.Substring(1)
                                End If
                            End If
                        End If

                        ' Inside a NhomBuGia block, each bu-gia row rewrites the header's J to sum
                        ' from the row after the header down to this row. The last bu-gia row
                        ' therefore sets the final range. For example, a header at 60 and this row
                        ' at 63 give "=SUM(J62:J64)".
                        If RowIndex_NhomBuGia > 0 Then
                            Dim sTHM As String = ""
                            Dim iTHMRow As Integer
                            If GridChietTinh_Nguyenlieu_RowIndex > 0 Then
                                If mExport_THM.THM_CVMap.ContainsKey(iHMIndex & ">" & sMSCongViec & ">" & SoThuTuTL) Then
                                    iTHMRow = mExport_THM.THM_CVMap(iHMIndex & ">" & sMSCongViec & ">" & SoThuTuTL)
                                    If iTHMRow > 0 Then
                                        sTHM = "+PRODUCT(" & "G" & (GridChietTinh_Nguyenlieu_RowIndex + 1).ToString & ";" & "I" & (GridChietTinh_Nguyenlieu_RowIndex + 1).ToString & ";" & "THM!Xz-THM!Rz".Replace("z", iTHMRow + 1) & ")"
                                    End If
                                End If
                            End If

                            WSt.Cells(RowIndex_NhomBuGia, 9).Formula = "=SUM(J" & (RowIndex_NhomBuGia + 2).ToString & ":J" & (RowIndex + 1).ToString & ")" & sTHM

                        End If

                    Case "NhomBuGia1"

                        ' The marker is set before the text check, so a header with an empty
                        ' column E still bounds later SUMs.
                        RowIndex_NhomBuGia = RowIndex

                        Dim sBGText As String = BrameNix.Converts.ToStr(WSt.Cells(RowIndex, 4).Value, "")
                        If sBGText = "" Then
                            Exit Select
                        End If

                        Dim sTHM As String = ""
                        If GridChietTinh_Nguyenlieu_RowIndex > 0 Then
                            If mExport_THM.THM_CVMap.ContainsKey(iHMIndex & ">" & sMSCongViec & ">" & SoThuTuTL) Then
                                Dim iTHMRow As Integer = mExport_THM.THM_CVMap(iHMIndex & ">" & sMSCongViec & ">" & SoThuTuTL)
                                If iTHMRow > 0 Then
                                    sTHM = "+PRODUCT(" & "G" & (GridChietTinh_Nguyenlieu_RowIndex + 1).ToString & ";" & "I" & (GridChietTinh_Nguyenlieu_RowIndex + 1).ToString & ";" & "THM!Xz-THM!Rz".Replace("z", iTHMRow + 1) & ")"
                                End If
                            End If
                        End If

                        sBGText = sBGText.ToLower

                        ' The header's J becomes the chosen machine accumulator plus the THM term.
                        ' When that accumulator is empty, J keeps the value written above.
                        If sBGText.Contains("nguyên giá") Then
                            If GCTCongThucChoTP_Nguyengia = "" Then Exit Select
                            WSt.Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nguyengia.Substring(1) & sTHM
                        ElseIf sBGText.Contains("lái") Then
                            If GCTCongThucChoTP_May = "" Then Exit Select
                            WSt.Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_May.Substring(1) & sTHM
                        ElseIf sBGText.Contains("nhiên liệu") Then
                            If GCTCongThucChoTP_Nhienlieu = "" Then Exit Select
                            WSt.Cells(RowIndex, 9).Formula = "=" & GCTCongThucChoTP_Nhienlieu.Substring(1) & sTHM
                        End If


                    Case "NhomBuGia"
                        ' A plain NhomBuGia row only marks where bu-gia sums and coefficient SUMs
                        ' stop.
                        RowIndex_NhomBuGia = RowIndex

                End Select

                ' Every data row moves RowIndex down one, whatever its kind.
                RowIndex += 1
            Next

            ' After the loop, the last work is bordered and closed with the state the loop left.
            ' This is the same step a CV row performs for the work before it.
            If CVRow > 0 Then
                mSGFunctions.SetBorders(WSt.Range(CVRow, 0, RowIndex - 1, 18), SpreadsheetGear.BorderWeight.Hairline, SpreadsheetGear.LineStyle.Double)
            End If
            EndCV_Of_ChietTinhNgang_HSDCDoc(WS, CVDataRow, CVRow, HSCPRow, RowNhomVLC, RowNhomVLP, RowNhomNC, RowNhomM)

            ' Column C is hidden from the finished sheet.
            WSt.Range("C5").EntireColumn.Hidden = True

            ' RowIndex is already one past the last written row here, so each of these 1-based
            ' ranges runs from the row after the coefficient row through one row beyond the data.
            WSt.Range("A" & DataStartRowIndex + 1 & ":S" & RowIndex + 1).VerticalAlignment = SpreadsheetGear.VAlign.Top
            WSt.Range("S" & DataStartRowIndex + 1 & ":S" & RowIndex + 1).Font.Bold = True
            WSt.Range("B" & DataStartRowIndex + 1 & ":B" & RowIndex + 1).HorizontalAlignment = SpreadsheetGear.HAlign.Center

            WSt.Range("E" & DataStartRowIndex + 1 & ":E" & RowIndex + 1).WrapText = True

            WSt.Range("F" & DataStartRowIndex + 1 & ":F" & RowIndex + 1).HorizontalAlignment = SpreadsheetGear.HAlign.Center

            WSt.Range("G" & DataStartRowIndex + 1 & ":G" & RowIndex + 1).HorizontalAlignment = SpreadsheetGear.HAlign.Right
            WSt.Range("G" & DataStartRowIndex + 1 & ":G" & RowIndex + 1).NumberFormat = "###,###,##0.0000"
            WSt.Range("I" & DataStartRowIndex + 1 & ":I" & RowIndex + 1).NumberFormat = "###,###,##0.0000"
            WSt.Range("H" & DataStartRowIndex + 1 & ":H" & RowIndex + 1).NumberFormat = "###,###,###,###,##0"
            WSt.Range("J" & DataStartRowIndex + 1 & ":S" & RowIndex + 1).NumberFormat = "###,###,###,###,##0"

            WSt = Nothing

            ' This adds the one-row gap after the block, matching the advance made on an empty
            ' table.
            RowIndex += 1

        Catch ex As Exception
            ' Exceptions are reported with this context text and are not rethrown. RowIndex stays
            ' wherever the loop had reached.
            BrameNix.mEEr.Report(ex, "mExport_ChietTinh.Write_ChietTinhNganh_HSDCDoc_HM", "", Nothing)
        End Try

    End Function


End Module
End Namespace
