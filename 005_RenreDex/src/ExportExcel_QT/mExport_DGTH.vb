' Fills the "ĐGTH" worksheet of a SpreadsheetGear workbook with one summary table per item in a
' cHMData array, stacking the tables down the sheet through one shared row counter. For each item,
' Write_DGTH picks the eight-column layout of Export_HM or the sixteen-column layout of
' Export_HM99, depending on whether the item's GridDGTH table has at least 20 columns. Both
' exports copy the table's rows in RowIndex order. Then, by each row's Nhom group (TH, CH, CV,
' SUM), they apply formatting or replace values with formulas that link to the sheet named by
' WSName_KLQT and to the "Chiết tính" sheet, at rows found by Find_TLRow and Find_ChietTinhInfo.
' The address of each table's total cell is recorded in DGTH_VTMap, and Export_HM also records
' totals in SUM_DGTH.
Imports RenreDex.SG.mSGFunctions
Imports RenreDex.SG
Imports SpreadsheetGear
Imports BrameNix

Namespace ExportExcel_QT
Module mExport_DGTH
    ''' <summary>
    ''' Maps "DGTH" plus the item index to the A1 address of that item's last-row total cell: "H…"
    ''' for the eight-column layout, "P…" for the sixteen-column one. Write_DGTH clears it at the
    ''' start of each run, and Hashtable.Add throws if one index is added twice.
    ''' </summary>
    Friend DGTH_VTMap As New Collections.Hashtable
    ''' <summary>
    ''' Set by Export_HM from the first cell of each CH header row, so the last header written
    ''' decides. It keeps its value between calls to Write_DGTH, which reads it after all items to
    ''' decide on showing column A.
    ''' </summary>
    Dim Show_State_Column As Boolean = False


    ''' <summary>
    ''' Finds a work item's row on the quantity sheet by passing its STT, MSCV, TenCV, DVTinh and KL
    ''' fields to mExport_TienLuong.TienLuong_CVMap_Find. Callers treat the result as a 0-based row,
    ''' add 1 for A1 references and use only a positive result. Returns -1 for a Nothing row, or
    ''' after reporting any exception.
    ''' </summary>
    Private Function Find_TLRow(ByVal DR As DataRow, ByVal iHMIndex As Integer) As Integer
        Try
            If DR Is Nothing Then Return -1
            With DR
                Dim r As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
                ' Each field is read as text and loaded into a MiraLio.WelroVan.Range, and the
                ' Range's Value is what gets matched. The same r object is refilled through
                ' FromStr for the later fields.
                Dim STT As String = Converts.ToStr(.Item("STT"), "")
                r = New MiraLio.WelroVan.Range(1, 1, STT)
                STT = Converts.ToStr(r.Value, "")
                Dim MSCV As String = Converts.ToStr(.Item("MSCV"), "")
                r.FromStr(1, 1, MSCV)
                ' MSCV is trimmed and upper-cased before the lookup, so codes that differ only in
                ' case or surrounding spaces match the same row.
                MSCV = Converts.ToStr(r.Value, "").Trim().ToUpper()
                Dim TenCV As String = Converts.ToStr(.Item("TenCV"), "")
                r.FromStr(1, 1, TenCV)
                TenCV = CStr(r.Value)
                Dim DVTinh As String = Converts.ToStr(.Item("DVTinh"), "")
                r.FromStr(1, 1, DVTinh)
                DVTinh = CStr(r.Value)
                Dim KL As String = Converts.ToStr(.Item("KL"), "")
                r.FromStr(1, 1, KL)
                ' A KL that does not convert to a number becomes 0. It goes through a string and
                ' back to Double for the call.
                KL = CStr(Converts.ToDbl(r.Value, 0))

                ' The trailing -1 arguments are the same for every lookup made from this module.
                Return mExport_TienLuong.TienLuong_CVMap_Find(iHMIndex, STT, MSCV, TenCV, DVTinh, CDbl(KL), -1, -1, -1, -1, -1, -1, -1, -1)
            End With
        Catch ex As Exception
            mEEr.Report(ex, "mExport_DGTH.Find_TLRow", "", Nothing)
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Same pattern as Find_TLRow, but it matches on DonGia instead of KL and queries
    ''' mExport_ChietTinh.ChietTinh_CVMap_Find. Export_HM uses the returned string as a cell address
    ''' on "Chiết tính"; Export_HM99 splits it into ";"-separated row numbers. A Nothing row yields
    ''' "", which both callers treat as not found.
    ''' </summary>
    Private Function Find_ChietTinhInfo(ByVal DR As DataRow, ByVal iHMIndex As Integer) As String
        If DR Is Nothing Then
            Return ""
        Else
            Dim sValue As String = CStr(DR("STT"))
            Dim STT As String = Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, sValue).Value, "")
            sValue = CStr(DR("MSCV"))
            Dim MSCV As String = Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, sValue).Value, "")
            sValue = CStr(DR("TenCV"))
            Dim TenCV As String = Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, sValue).Value, "")
            sValue = CStr(DR("DVTinh"))
            Dim DVTinh As String = Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, sValue).Value, "")
            sValue = CStr(DR("DonGia"))
            ' A DonGia that is not numeric is matched as 0.
            Dim DonGia As Double = Converts.ToDbl(New MiraLio.WelroVan.Range(1, 1, sValue).Value, 0)
            Return mExport_ChietTinh.ChietTinh_CVMap_Find(iHMIndex, STT, MSCV, TenCV, DVTinh, DonGia, -1)
        End If
    End Function

    ''' <summary>
    ''' Writes one item's eight-column table (A:H) starting at RowIndex and leaves RowIndex past one
    ''' blank row, so the next item starts below a gap. Returns False only after reporting an
    ''' exception; RowIndex then keeps the rows already consumed.
    ''' </summary>
    Private Function Export_HM(ByVal HMData As cHMData, ByVal iHMIndex As Integer, ByVal WS As IWorksheet, ByRef RowIndex As Int32) As Boolean
        Try
            With WS
                ' Hides zero values on the whole sheet, so formulas that evaluate to 0 show as
                ' blank.
                .WindowInfo.DisplayZeros = False

                Dim TaiSanCore As DataTable = HMData.Datas("GridDGTH")
                ' An item with no GridDGTH table, or with at most one row, writes nothing but
                ' still consumes two rows: this one plus the increment at the end.
                If TaiSanCore Is Nothing Then
                    RowIndex += 1
                ElseIf TaiSanCore.Rows.Count <= 1 Then
                    RowIndex += 1
                Else
                    Dim r As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
                    ' Row where this item's block starts. The first TH row here gets the 14-point
                    ' font, and the column formats after the loop are anchored on it.
                    Dim rTitleIndex As Integer = RowIndex
                    ' Sheet rows of group lines (MSCV "#" or "Ñ"), formatted again after the
                    ' block-wide alignment is set.
                    Dim aCTiet As New System.Collections.Generic.List(Of Integer)
                    Dim Row_Thanh_tien As Integer
                    Dim Row_FirstCV As Integer = -1
                    Dim GroupName As String = ""
                    Dim strTemp As String

                    ' Rows are written in the order of their RowIndex column. Each one takes
                    ' exactly one sheet row, which the "Ñ" offset arithmetic below relies on.
                    Dim DGTHrows() As DataRow = TaiSanCore.Select("", "RowIndex")
                    For Each DR As DataRow In DGTHrows
                        GroupName = Converts.ToStr(DR("Nhom"), "")

                        ' The eight columns are first copied as plain values; CV and SUM rows then
                        ' overwrite some of them with formulas.
                        For iCol As Integer = 0 To 7
                            strTemp = DR(iCol)
                            r = New MiraLio.WelroVan.Range(1, 1, strTemp)
                            strTemp = r.Value

                            ' In title rows a literal "0" is blanked, so merged titles don't show
                            ' a stray zero.
                            If GroupName = "TH" And strTemp = "0" Then strTemp = ""
                            .Cells(RowIndex, iCol).Value = strTemp
                        Next

                        Select Case GroupName
                            Case "TH"
                                With .Range(RowIndex, 0, RowIndex, 7)
                                    .Merge()
                                    .HorizontalAlignment = HAlign.Center
                                    With .Font
                                        .Bold = True
                                        .Name = AppMain.DefaultFontName
                                        .Size = IIf(rTitleIndex = RowIndex, 14, 11)
                                    End With
                                End With
                            Case "CH"
                                SetBorders(.Range(RowIndex, 0, RowIndex, 7), BorderWeight.Thin, LineStyle.Continous)
                                With .Range(RowIndex, 0, RowIndex, 7) ' --- TIÊU ĐỀ
                                    .HorizontalAlignment = HAlign.Center
                                    .Interior.Color = AppMain.Color_ColTitleBG
                                    With .Font
                                        .Bold = True
                                        .Name = AppMain.DefaultFontName
                                        .Size = IIf(rTitleIndex = RowIndex, 14, 11)
                                    End With
                                End With
                                .Cells(RowIndex, 7).Value = "Thành tiền"
                                Show_State_Column = (Converts.ToStr(.Cells(RowIndex, 0).Value, "") = "CT")
                            Case "CV"
                                ' Row_FirstCV marks the top of the range the SUM row adds up. The
                                ' first CV row sets it, even a "#" row that is skipped just below.
                                If Row_FirstCV = -1 Then Row_FirstCV = RowIndex
                                ' Codes starting with "#" get no links or formulas, but Exit
                                ' Select still lets the group formatting after the Select run.
                                If Converts.ToStr(DR("MSCV"), "").StartsWith("#") Then Exit Select

                                Row_Thanh_tien = Find_TLRow(DR, iHMIndex)

                                ' Only a positive row is linked; otherwise the copied values stay.
                                If Row_Thanh_tien > 0 Then

                                    ' Column B is rewritten with the converted second field, the
                                    ' same value the copy loop wrote.
                                    strTemp = DR(1)
                                    r = New MiraLio.WelroVan.Range(1, 1, strTemp)
                                    strTemp = r.Value
                                    .Cells(RowIndex, 1).Value = strTemp

                                    ' Row_Thanh_tien is 0-based, so a result of 9 links C to C10
                                    ' of the quantity sheet; D, E and F link to D10, E10 and M10.
                                    .Cells(RowIndex, 2).Formula = "='" & WSName_KLQT & "'!C" & Row_Thanh_tien + 1
                                    .Cells(RowIndex, 3).Formula = "='" & WSName_KLQT & "'!D" & Row_Thanh_tien + 1
                                    .Cells(RowIndex, 4).Formula = "='" & WSName_KLQT & "'!E" & Row_Thanh_tien + 1

                                    If AppMain.CurentHM.ColumnRound("GridDGTH1", 5, 6) >= 6 Then
                                        .Cells(RowIndex, 5).Formula = "='" & WSName_KLQT & "'!M" & Row_Thanh_tien + 1
                                    Else
                                        .Cells(RowIndex, 5).Formula = "='" & WSName_KLQT & "'!M" & Row_Thanh_tien + 1
                                    End If

                                End If

                                ' Đơn giá:  Ra link chiết tính

                                Dim pos As String = Find_ChietTinhInfo(DR, iHMIndex)
                                ' When the "Chiết tính" lookup finds nothing, the unit price cell
                                ' is flagged with the error color instead of linked. The H formula
                                ' then multiplies by whatever the copy loop put in G.
                                If pos <> "" Then
                                    If AppMain.CurentHM.ColumnRound("GridDGTH1", 6, 6) >= 6 Then
                                        .Cells(RowIndex, 6).Formula = "='Chiết tính'!" & pos
                                    Else
                                        .Cells(RowIndex, 6).Formula = "='Chiết tính'!" & pos
                                    End If
                                Else
                                    .Cells(RowIndex, 6).Interior.Color = AppMain.ErrorCellColor
                                End If

                                If AppMain.CurentHM.ColumnRound("GridDGTH1", 7, 6) >= 6 Then
                                    ' Formulas use 1-based rows, hence +1: on sheet index 12 this
                                    ' writes "=F13*G13".
                                    .Cells(RowIndex, 7).Formula = "=F" & RowIndex + 1 & "*G" & RowIndex + 1
                                Else
                                    .Cells(RowIndex, 7).Formula = "=F" & RowIndex + 1 & "*G" & RowIndex + 1
                                End If

                            Case "SUM"
                                With .Range(RowIndex, 0, RowIndex, 7)
                                    .Interior.Color = AppMain.Color_ColTitleBG
                                    .VerticalAlignment = VAlign.Center
                                End With
                                ' Sums H over the CV rows whose B is above zero, from the first CV
                                ' row to the row above. With Row_FirstCV 10 and RowIndex 30 this
                                ' gives =SUMIF(B11:B30;">0";H11:H30), after the single quotes are
                                ' swapped for double quotes.
                                .Cells(RowIndex, 7).Formula = "=SUMIF(Bz1:Bz2;'>0';Hz1:Hz2)".Replace("z1", Row_FirstCV + 1).Replace("z2", RowIndex).Replace("'", ControlChars.Quote)
                                ' Stores "value;first CV row;SUM row" with the workbook-computed
                                ' total, once per item; a later SUM row in the same item does not
                                ' overwrite it.
                                If Not SUM_DGTH.ContainsKey("InExcel_" & iHMIndex) Then
                                    SUM_DGTH.Add("InExcel_" & iHMIndex, Converts.ToDbl(.Cells(RowIndex, 7).Value, 0) & ";" & Row_FirstCV & ";" & RowIndex)
                                End If

                                ' The SUM row's own eighth field (0 if not numeric) is stored
                                ' under "InSoft_", next to the "InExcel_" entry.
                                strTemp = DR(7)
                                r = New MiraLio.WelroVan.Range(1, 1, strTemp)
                                strTemp = Converts.ToDbl(r.Value, 0)
                                If Not SUM_DGTH.ContainsKey("InSoft_" & iHMIndex) Then
                                    SUM_DGTH.Add("InSoft_" & iHMIndex, strTemp)
                                End If


                        End Select
                        ' Group formatting applies to any row whose MSCV is exactly "#" or "Ñ",
                        ' whatever its Nhom.
                        Dim Flag As String = MiraLio.Converts.GetCellValue(DR, "MSCV", "", False)
                        If Flag = "#" Or Flag = "Ñ" Then

                            'Insert_Format_ROW
                            aCTiet.Add(RowIndex)
                            With .Range(RowIndex, 0, RowIndex, 7)
                                .Font.Bold = True
                                .Font.Size = 10
                                .Interior.Color = AppMain.Color_GroupBG
                                .VerticalAlignment = VAlign.Center
                                .Borders(BordersIndex.DiagonalDown).LineStyle = LineStyle.Continous
                                .Borders(BordersIndex.DiagonalUp).LineStyle = LineStyle.Continous

                                ' For "Ñ" rows, MoreInfo is the source RowIndex of the group's
                                ' last row. It is shifted by this row's offset to get a sheet row,
                                ' and H sums the rows below. Example: sheet row 20, source
                                ' RowIndex 15 and MoreInfo 18 give nR 23 and "=SUM(H22:H24)".
                                If Flag = "Ñ" Then
                                    WS.Cells(RowIndex, 2).Value = "" 'Mã hiệu
                                    Dim nR As Integer = Converts.ToDbl(DR("MoreInfo"), 0)
                                    ' A MoreInfo not above this row's own RowIndex leaves H as
                                    ' copied.
                                    If nR > DR("RowIndex") Then
                                        nR = RowIndex + nR - DR("RowIndex")
                                        WS.Cells(RowIndex, 7).Formula = "=SUM(Hz1:Hz2)".Replace("z1", RowIndex + 2).Replace("z2", nR + 1)
                                    End If
                                End If


                            End With
                        End If

                        RowIndex += 1
                    Next

                    Dim ARange As IRange
                    ' Hairline borders run from five rows below the title through the row before
                    ' last. The last row, the total, gets thin borders and bold blue text.
                    ARange = .Range(rTitleIndex + 5, 0, RowIndex - 2, 7)
                    SetBorders(ARange, BorderWeight.Hairline, LineStyle.Continous)

                    ARange = .Range(RowIndex - 1, 0, RowIndex - 1, 7)
                    SetBorders(ARange, BorderWeight.Thin, LineStyle.Continous)
                    With .Range(RowIndex - 1, 0, RowIndex - 1, 7).Font : .Bold = True : .Color = System.Drawing.Color.Blue : .Size = 10 : End With
                    ' RowIndex is now one past the last written row, so "H" & RowIndex is that
                    ' row's A1 address: a last row at index 40 gives "H41".
                    DGTH_VTMap.Add("DGTH" & iHMIndex, "H" & RowIndex)

                    ' The A1 ranges below run from rTitleIndex+1 to RowIndex, exactly the rows
                    ' this block wrote.
                    .Range(rTitleIndex, 0, RowIndex - 1, 11).VerticalAlignment = VAlign.Top
                    .Range("D" & rTitleIndex + 1 & ":D" & RowIndex).WrapText = True
                    .Range("B" & rTitleIndex + 1 & ":B" & RowIndex).HorizontalAlignment = HAlign.Center
                    .Range("E" & rTitleIndex + 1 & ":E" & RowIndex).HorizontalAlignment = HAlign.Center
                    .Range("F" & rTitleIndex + 1 & ":F" & RowIndex).NumberFormat = "###,##0.0000"
                    .Range("G" & rTitleIndex + 1 & ":H" & RowIndex).NumberFormat = "###,###,###,##0"

                    ' Runs after the block-wide top alignment, so group rows end up vertically
                    ' centered with all borders.
                    For Each iTL As Integer In aCTiet
                        .Range(iTL, 0, iTL, 7).VerticalAlignment = VAlign.Center
                        ARange = .Range(iTL, 0, iTL, 7)
                        SetBorders_All(ARange)
                    Next
                End If

            End With
            RowIndex += 1
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "Export_HM", "", Nothing)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Sixteen-column (A:P) variant. G:J hold up to four price parts linked to column J of "Chiết
    ''' tính", K sums them, L:O hold quantity times each part and P is the row total. Row
    ''' bookkeeping and return rules match Export_HM, but it leaves zero display, Show_State_Column
    ''' and SUM_DGTH untouched.
    ''' </summary>
    Private Function Export_HM99(ByVal HMData As cHMData, ByVal iHMIndex As Integer, ByVal WS As IWorksheet, ByRef RowIndex As Int32) As Boolean
        Try
            With WS
                Dim TaiSanCore As DataTable = HMData.Datas("GridDGTH")
                If TaiSanCore Is Nothing Then
                    RowIndex += 1
                ElseIf TaiSanCore.Rows.Count <= 1 Then
                    RowIndex += 1
                Else
                    Dim r As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
                    Dim rTitleIndex As Integer = RowIndex
                    Dim Row_Thanh_tien As Integer
                    Dim Row_FirstCV As Integer = -1
                    ' Counts the CH rows seen; only the first one triggers the header merges.
                    Dim Sum_ColIndex As Integer = 0
                    Dim GroupName As String = ""
                    Dim strTemp As String

                    Dim DGTHrows() As DataRow = TaiSanCore.Select("", "RowIndex")
                    For Each DR As DataRow In DGTHrows
                        GroupName = Converts.ToStr(DR("Nhom"), "")

                        For iCol As Integer = 0 To 15
                            strTemp = DR(iCol)
                            r = New MiraLio.WelroVan.Range(1, 1, strTemp)
                            strTemp = r.Value

                            If GroupName = "TH" And strTemp = "0" Then strTemp = ""
                            .Cells(RowIndex, iCol).Value = strTemp
                        Next

                        Select Case GroupName
                            Case "TH"
                                With .Range(RowIndex, 0, RowIndex, 15)
                                    .Merge()
                                    .HorizontalAlignment = HAlign.Center
                                    With .Font
                                        .Bold = True
                                        .Name = AppMain.DefaultFontName
                                        .Size = IIf(rTitleIndex = RowIndex, 14, 11)
                                    End With
                                End With
                            Case "CH" 'Tiêu đề bảng
                                SetBorders(.Range(RowIndex, 0, RowIndex, 15), BorderWeight.Thin, LineStyle.Continous)
                                With .Range(RowIndex, 0, RowIndex, 15) ' TIÊU ĐỀ
                                    .HorizontalAlignment = HAlign.Center
                                    With .Font
                                        .Bold = True
                                        .Name = AppMain.DefaultFontName
                                        .Size = IIf(rTitleIndex = RowIndex, 14, 11)
                                    End With
                                End With
                                'Merge Title
                                If Sum_ColIndex = 0 Then
                                    ' The first header row and the row after it form a two-row
                                    ' heading. B–F and P merge downward over both rows, while G:J
                                    ' and L:O merge across the first row only.
                                    .Range("B" & RowIndex + 1 & ":B" & RowIndex + 2).Merge()
                                    .Range("C" & RowIndex + 1 & ":C" & RowIndex + 2).Merge()
                                    .Range("D" & RowIndex + 1 & ":D" & RowIndex + 2).Merge()
                                    .Range("E" & RowIndex + 1 & ":E" & RowIndex + 2).Merge()
                                    .Range("F" & RowIndex + 1 & ":F" & RowIndex + 2).Merge()
                                    .Range("G" & RowIndex + 1 & ":J" & RowIndex + 1).Merge()
                                    .Range("L" & RowIndex + 1 & ":O" & RowIndex + 1).Merge()
                                    .Range("P" & RowIndex + 1 & ":P" & RowIndex + 2).Merge()

                                End If
                                Sum_ColIndex += 1
                            Case "CV"
                                If Row_FirstCV = -1 Then Row_FirstCV = RowIndex
                                ' Unlike Export_HM, "#" codes are not skipped here.
                                Row_Thanh_tien = Find_TLRow(DR, iHMIndex)

                                If Row_Thanh_tien > 0 Then
                                    strTemp = DR(1)
                                    r = New MiraLio.WelroVan.Range(1, 1, strTemp)
                                    .Cells(RowIndex, 1).Value = r.Value
                                    .Cells(RowIndex, 2).Formula = "='" & WSName_KLQT & "'!C" & Row_Thanh_tien + 1
                                    .Cells(RowIndex, 3).Formula = "='" & WSName_KLQT & "'!D" & Row_Thanh_tien + 1
                                    .Cells(RowIndex, 4).Formula = "='" & WSName_KLQT & "'!E" & Row_Thanh_tien + 1
                                    .Cells(RowIndex, 5).Formula = "='" & WSName_KLQT & "'!M" & Row_Thanh_tien + 1
                                End If

                                Dim str As String = Find_ChietTinhInfo(DR, iHMIndex)
                                If str = "" Then Exit Select
                                ' The lookup result must hold at least four ";"-separated row
                                ' numbers, 0-based on "Chiết tính". Each positive one links column
                                ' J of that row, shifted +1 for A1.
                                Dim outVals As String() = Split(str, ";")

                                If outVals.Length < 4 Then Exit Select
                                If Converts.ToInt(outVals(0), 0) > 0 Then .Cells(RowIndex, 6).Formula = "='Chiết tính'!J" & Converts.ToInt(outVals(0), 0) + 1

                                If Converts.ToInt(outVals(1), 0) > 0 Then
                                    If AppMain.DGTH99_GopVLCVoiVLP Then
                                        If Converts.ToInt(outVals(0), 0) > 0 Then
                                            .Cells(RowIndex, 6).Formula = "='Chiết tính'!J" & Converts.ToInt(outVals(0), 0) + 1 & "+" & "'Chiết tính'!J" & Converts.ToInt(outVals(1), 0) + 1
                                        Else
                                            .Cells(RowIndex, 6).Formula = "='Chiết tính'!J" & Converts.ToInt(outVals(1), 0) + 1
                                        End If
                                    Else
                                        .Cells(RowIndex, 7).Formula = "='Chiết tính'!J" & Converts.ToInt(outVals(1), 0) + 1
                                    End If
                                End If

                                If Converts.ToInt(outVals(2), 0) > 0 Then .Cells(RowIndex, 8).Formula = "='Chiết tính'!J" & Converts.ToInt(outVals(2), 0) + 1
                                If Converts.ToInt(outVals(3), 0) > 0 Then .Cells(RowIndex, 9).Formula = "='Chiết tính'!J" & Converts.ToInt(outVals(3), 0) + 1

                                ' K totals G:J and P totals L:O on the same row; on sheet index
                                ' 12, K13 is =SUM(G13:J13).
                                .Cells(RowIndex, 10).Formula = "=SUM(G" & RowIndex + 1 & ":J" & RowIndex + 1 & ")"

                                .Cells(RowIndex, 11).Formula = "=F" & RowIndex + 1 & "*G" & RowIndex + 1
                                .Cells(RowIndex, 12).Formula = "=F" & RowIndex + 1 & "*H" & RowIndex + 1
                                .Cells(RowIndex, 13).Formula = "=F" & RowIndex + 1 & "*I" & RowIndex + 1
                                .Cells(RowIndex, 14).Formula = "=F" & RowIndex + 1 & "*J" & RowIndex + 1

                                .Cells(RowIndex, 15).Formula = "=SUM(L" & RowIndex + 1 & ":O" & RowIndex + 1 & ")"

                            Case "SUM"
                                ' Each money column L:P is summed from the first CV row down to
                                ' the row above; Row_FirstCV 10 and RowIndex 30 put =SUM(L11:L30)
                                ' into L31.
                                .Cells("L" & RowIndex + 1).Formula = "=SUM(L" & Row_FirstCV + 1 & ":L" & RowIndex & ")"
                                .Cells("M" & RowIndex + 1).Formula = "=SUM(M" & Row_FirstCV + 1 & ":M" & RowIndex & ")"
                                .Cells("N" & RowIndex + 1).Formula = "=SUM(N" & Row_FirstCV + 1 & ":N" & RowIndex & ")"
                                .Cells("O" & RowIndex + 1).Formula = "=SUM(O" & Row_FirstCV + 1 & ":O" & RowIndex & ")"
                                .Cells("P" & RowIndex + 1).Formula = "=SUM(P" & Row_FirstCV + 1 & ":P" & RowIndex & ")"
                        End Select
                        ' Only exact "#" codes are bolded here, across A:J; "Ñ" gets no special
                        ' handling in this layout.
                        If Converts.ToStr(DR("MSCV"), "") = "#" Then
                            With .Range(RowIndex, 0, RowIndex, 9).Font
                                .Bold = True
                                .Size = 10
                            End With
                        End If

                        RowIndex += 1
                    Next

                    SetBorders(.Range(rTitleIndex + 5, 0, RowIndex - 2, 15), BorderWeight.Hairline, LineStyle.Continous)
                    SetBorders(.Range(RowIndex - 1, 0, RowIndex - 1, 15), BorderWeight.Thin, LineStyle.Continous)
                    With .Range(RowIndex - 1, 0, RowIndex - 1, 15).Font : .Bold = True : .Color = System.Drawing.Color.Blue : .Size = 10 : End With
                    ' Same addressing as Export_HM, but pointing at column P.
                    DGTH_VTMap.Add("DGTH" & iHMIndex, "P" & RowIndex)

                    .Range(rTitleIndex, 0, RowIndex - 1, 15).VerticalAlignment = VAlign.Top
                    .Range("D" & rTitleIndex + 1 & ":D" & RowIndex).WrapText = True
                    .Range("B" & rTitleIndex + 1 & ":B" & RowIndex).HorizontalAlignment = HAlign.Center
                    .Range("E" & rTitleIndex + 1 & ":E" & RowIndex).HorizontalAlignment = HAlign.Center
                    .Range("F" & rTitleIndex + 1 & ":F" & RowIndex).NumberFormat = "###,##0.0000"
                    .Range("G" & rTitleIndex + 1 & ":P" & RowIndex).NumberFormat = "###,###,###,##0"
                End If

            End With
            RowIndex += 1
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "Export_HM99", "", Nothing)
        End Try
        Return False
    End Function


    ''' <summary>
    ''' Fills the "ĐGTH" sheet of the view's active workbook for all items in order, then applies
    ''' sheet-wide column visibility, header formatting and page setup. Returns False if the sheet
    ''' lookup yields Nothing or an exception escapes. A failure inside one item is only reported
    ''' there, and the loop goes on.
    ''' </summary>
    Friend Function Write_DGTH(ByVal HMDatas() As cHMData, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        Try
            DGTH_VTMap.Clear()
            Dim WS As IWorksheet = WBV.ActiveWorkbook.Worksheets("ĐGTH")
            If WS Is Nothing Then Return False

            ' One row counter is shared by all items and passed ByRef, so each table starts where
            ' the previous one stopped.
            Dim RowIndex As Int32 = 0
            Dim DGTHData As DataTable
            For iHM As Integer = 0 To HMDatas.Length - 1

                DGTHData = HMDatas(iHM).Datas("GridDGTH")
                If DGTHData IsNot Nothing Then
                    ' The layout is chosen per item: 20 or more columns selects the sixteen-column
                    ' export. An item without a GridDGTH table keeps the previous item's choice,
                    ' and the value left after the loop decides the final page layout.
                    ChiTinhCPVatTu = (DGTHData.Columns.Count >= 20)
                End If

                If ChiTinhCPVatTu Then
                    Export_HM99(HMDatas(iHM), iHM, WS, RowIndex)
                Else
                    Export_HM(HMDatas(iHM), iHM, WS, RowIndex)
                End If
            Next

            ' Only the last CH header written by Export_HM decides this, and the flag may carry
            ' over from an earlier run.
            If Show_State_Column Then
                With WS.Range("A7").EntireColumn
                    .Hidden = False
                    .HorizontalAlignment = HAlign.Center
                    .AutoFit()
                End With
            End If

            ' In the wide layout, H (second price part), K (part sum) and M (quantity times H) are
            ' hidden, and the fixed rows 5–6 are styled as the two-row header.
            If ChiTinhCPVatTu Then
                WS.Range("H7").EntireColumn.Hidden = True
                WS.Range("M7").EntireColumn.Hidden = True
                WS.Range("K7").EntireColumn.Hidden = True

                With WS.Range("A5:P6") : .HorizontalAlignment = HAlign.Center : .VerticalAlignment = VAlign.Center : .Font.Bold = True : End With
                SetBorders(WS.Range("A5:P6"), BorderWeight.Thin, LineStyle.Continous)

                WS.Cells("I7").EntireColumn.AutoFit()
                WS.Cells("L7").EntireColumn.AutoFit()
                WS.Cells("N7").EntireColumn.AutoFit()
                WS.Cells("I7").EntireColumn.AutoFit()
                WS.Cells("P7").EntireColumn.AutoFit()

                ' PageSetup gets "P" as the last column here; the narrow branch passes "H" and
                ' "5:5".
                PageSetup(WS, "P", True, 100, "Dự toán Eta 2012", "Trang &P", "", "", "", 1, 3, 54, 54)
            Else
                PageSetup(WS, "H", True, 100, "Dự toán Eta 2012", "Trang &P", "", "5:5", "", 1, 3, 54, 54)
            End If

            ' Applied last across the whole used range, so rows the exports never gave a font name
            ' also get the default font.
            WS.UsedRange.Font.Name = AppMain.DefaultFontName
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "mExport_DGTH.Write_DGTH", "", Nothing)
            Return False
        End Try
    End Function

End Module
End Namespace
