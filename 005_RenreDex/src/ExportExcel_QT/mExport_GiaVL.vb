' Writes the material price sheet "Giá VL" of a SpreadsheetGear workbook from each work item's
' GridGiaVL table, and records where each material row landed so other code can look it up.
' Write_GiaVL merges identical material rows from all items into one sorted list.
' Write_GiaVL_TachHM instead writes one titled block per item through Write_GiaVL_TachHM_HM. Both
' writers clear and refill GiaVL_Map, so GiaVL_Map_Find only reflects the most recent writer call.
' Row and column numbers passed to Cells are 0-based, which is why every A1 formula uses RowIndex
' + 1.
Imports MiraLio
Imports MiraLio.Checks
Imports MivaTix
Imports BrameNix
Imports BrameNix.mEnums
Imports BrameNix.Converts
Imports BrameNix.ConstDefinition
Imports BrameNix.mText
Imports MiraLio.WelroVan
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports RenreDex.SG.mSGFunctions

Namespace ExportExcel_QT
Module mExport_GiaVL

    ''' <summary>
    ''' Maps a key of fields joined by sp_iDataRow to the 0-based row on "Giá VL". The fields are:
    ''' item indices (';'-joined in Write_GiaVL, a single index in the per-item writer), MSVT,
    ''' TenVT, DVTinh, GiaGoc, GiaTB, HSGiaTB (6 digits), two freight values, then GiaHT. Prices are
    ''' rounded to 2 digits. GiaVL_Map_Find depends on these positions, 4 through 9.
    ''' </summary>
    Friend GiaVL_Map As New Hashtable

    ''' <summary>
    ''' Module-level, so they keep their value across items and calls. CachTinhGiaVL is reset from
    ''' every item's info string. SapXepTheoTenVT only changes when that string has a third '|'
    ''' part; otherwise the previous item's or previous call's value stays.
    ''' </summary>
    Private CachTinhGiaVL As String = ""
    Private SapXepTheoTenVT As Boolean = False

    ''' <summary>
    ''' Narrows Keys in place to those holding value in field Index. The first Filter is a
    ''' case-insensitive substring match on the rounded value wrapped in separators, e.g. value 12.5
    ''' with 2 digits looks for sep &amp; "12.5" &amp; sep. The trailing separator is left off for
    ''' the last field, since nothing follows it. An empty or Nothing array is left as is.
    ''' </summary>
    Friend Sub GiaVT_FilterNUM(ByRef Keys() As String, value As Double, RoundDigits As Byte, Index As Integer, Optional AtTheEndOfString As Boolean = False)
        If Keys Is Nothing OrElse Keys.Length = 0 Then Exit Sub
        Keys = Filter(Keys, sp_iDataRow & EtaMath.mMath.Round(value, RoundDigits) & IIf(AtTheEndOfString, "", sp_iDataRow), True, CompareMethod.Text)
        ' A substring hit can come from another field holding the same number (GiaGoc 500 also
        ' matching a GiaTB search for 500), or from a prefix of the last field. So when several
        ' keys remain, each one is rechecked numerically at Index. A single hit is kept without
        ' this check.
        If Keys.Length > 1 Then
            For I = 0 To Keys.Length - 1
                If EtaMath.mMath.Round(Converts.ToDbl(Split(Keys(I), sp_iDataRow)(Index), 0), 2) <> EtaMath.mMath.Round(value, RoundDigits) Then
                    ' Mismatches are overwritten with a placeholder so that the Filter below,
                    ' which keeps only entries containing the separator, drops them.
                    Keys(I) = "AAAAAAAAAAAAAAA"
                End If
            Next
            Keys = Filter(Keys, sp_iDataRow, True, CompareMethod.Text)
        End If
    End Sub

    ''' <summary>
    ''' Returns the sheet row stored in GiaVL_Map for the material matching the given fields, or -1.
    ''' An empty string skips a text criterion and a negative number skips a numeric one; HSGiaTB is
    ''' only used when above zero. Text criteria match a whole field between separators, ignoring
    ''' case.
    ''' </summary>
    Friend Function GiaVL_Map_Find(iHMIndex As Integer, MSVT As String, TenVT As String,
                                   DVTinh As String, GiaGoc As Double, GiaTB As Double, HSGiaTB As Double,
                                   CuocOto As Double, CuocBo As Double, GiaHT As Double) As Integer
        If GiaVL_Map Is Nothing Then
            Return -1
        End If
        If GiaVL_Map.Count = 0 Then
            Return -1
        End If
        ' Works on a copy of the keys. Hashtable key order is not defined, so the "first" key
        ' picked below is not tied to sheet order.
        Dim iKeys(GiaVL_Map.Count - 1) As String
        GiaVL_Map.Keys.CopyTo(iKeys, 0)
        If MSVT <> "" Then iKeys = Filter(iKeys, sp_iDataRow & MSVT & sp_iDataRow, True, CompareMethod.Text)
        If TenVT <> "" Then iKeys = Filter(iKeys, sp_iDataRow & TenVT & sp_iDataRow, True, CompareMethod.Text)
        If DVTinh <> "" Then iKeys = Filter(iKeys, sp_iDataRow & DVTinh & sp_iDataRow, True, CompareMethod.Text)
        If GiaGoc >= 0 Then GiaVT_FilterNUM(iKeys, GiaGoc, 2, 4)
        If GiaTB >= 0 Then GiaVT_FilterNUM(iKeys, GiaTB, 2, 5)
        If HSGiaTB > 0 Then GiaVT_FilterNUM(iKeys, HSGiaTB, 6, 6)
        If CuocOto >= 0 Then GiaVT_FilterNUM(iKeys, CuocOto, 2, 7)
        If CuocBo >= 0 Then GiaVT_FilterNUM(iKeys, CuocBo, 2, 8)
        If GiaHT >= 0 Then GiaVT_FilterNUM(iKeys, GiaHT, 2, 9, True)
        If iKeys.Length = 0 Then
            Return -1
        ElseIf iKeys.Length = 1 Then
            Return GiaVL_Map(iKeys(0))
        Else
            Dim sHM() As String
            Dim TempKeys() As String = iKeys.Clone
            ' Several materials match. Keep only keys whose first field, a ';'-joined list of item
            ' indices such as "0;2", contains iHMIndex exactly; a negative iHMIndex skips this
            ' step. Non-matches are blanked, and the Filter removes them because blanks hold no
            ' separator.
            If iHMIndex >= 0 AndAlso TempKeys.Length > 0 Then
                Dim bFound As Boolean
                For I = 0 To TempKeys.Length - 1
                    bFound = False
                    sHM = Split(Split(TempKeys(I), sp_iDataRow)(0), ";")
                    For J = 0 To sHM.Length - 1
                        If sHM(J) = iHMIndex.ToString Then
                            bFound = True
                            Exit For
                        End If
                    Next
                    If Not bFound Then
                        TempKeys(I) = ""
                    End If
                Next
                TempKeys = Filter(TempKeys, sp_iDataRow)
                iKeys = TempKeys
            End If
            If iKeys.Length = 0 Then
                Return -1
            ElseIf iKeys.Length = 1 Then
                Return GiaVL_Map(iKeys(0))
            Else
                ' Still ambiguous: when the caller asked for GiaGoc 0, prefer keys whose GiaGoc
                ' field parses to exactly 0. In every case the first key still remaining wins.
                If GiaGoc = 0 Then
                    TempKeys = iKeys.Clone
                    For I = 0 To TempKeys.Length - 1
                        If ToDbl(Split(TempKeys(I), sp_iDataRow)(4), 0) <> GiaGoc Then
                            TempKeys(I) = ""
                        End If
                    Next
                    TempKeys = Filter(TempKeys, sp_iDataRow)
                    iKeys = TempKeys
                End If
                If iKeys.Length = 0 Then
                    Return -1
                Else
                    Return GiaVL_Map(iKeys(0))
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Turns a stored cell string into the content for 0-based column ColIndex of row RowIndex, and
    ''' reports through IsFormula whether to assign it as a formula. Column 1 becomes an integer and
    ''' 2–5 stay text. Columns 11 and 20 get fixed formulas rebuilt for this row, and 12–19 become
    ''' numbers (0 when empty). Any other column keeps its formula or its number.
    ''' </summary>
    Private Function GetValueOrFormula(str As String, RowIndex As Integer, ColIndex As Integer, ByRef IsFormula As Boolean) As Object
        Dim r As New Range(-1, -1, 0, 0)
        Dim f As String
        Select Case ColIndex
            Case 1
                IsFormula = False
                Return ToInt(str, 0)
            Case 2, 3, 4, 5 'string
                IsFormula = False
                Return str
            Case 11
                IsFormula = True
                ' Example: RowIndex 4 is sheet row 5, giving "=J5*K5".
                Return "=J" & RowIndex + 1 & "*" & "K" & RowIndex + 1
            Case 12 'Cước ô tô
                IsFormula = False
                If str = "" Then Return 0
                r = New Range(1, 1, str)
                Return Converts.ToDbl(r.Value, 0)
            Case 13, 14, 15, 16, 17, 18, 19 'other numbers
                IsFormula = False
                If str = "" Then Return 0
                r = New Range(1, 1, str)
                Return Converts.ToDbl(r.Value, 0)
            Case 20
                IsFormula = True
                Return "=SUM(" & "M" & RowIndex + 1 & ":T" & RowIndex + 1 & ")"
            Case 21
                IsFormula = False
                If str = "" Then
                    Return 0
                End If
                'Giá HT -> Check lại công thức
                r = New Range(1, 1, str)
                ' Giá HT keeps the shape of its formula but is re-pointed at this row. The
                ' recognised shapes are "=J<n>", "=J..*K..", "=J..+U.." and "=L..+U.."; any other
                ' formula is replaced by its value.
                f = r.Formula
                If f = "" Then
                    IsFormula = False
                    Return Converts.ToDbl(f, 0)
                End If

                If f.StartsWith("=J") AndAlso IsInt(f.Substring(2)) Then
                    IsFormula = True
                    Return "=J" & RowIndex + 1
                ElseIf f.StartsWith("=J") AndAlso f.Contains("*K") Then
                    IsFormula = True
                    Return "=J" & RowIndex + 1 & "*" & "K" & RowIndex + 1
                ElseIf f.StartsWith("=J") And f.Contains("+U") Then
                    IsFormula = True
                    Return "=J" & RowIndex + 1 & "+U" & RowIndex + 1
                ElseIf f.StartsWith("=L") And f.Contains("+U") Then
                    IsFormula = True
                    Return "=L" & RowIndex + 1 & "+U" & RowIndex + 1
                End If
                Return Converts.ToDbl(r.Value, 0)
            Case Else
                r = New Range(1, 1, str)
                If r.Formula <> "" Then
                    IsFormula = True
                    Return r.Formula
                End If
                IsFormula = False
                Return ToDbl(r.Value, 0)
        End Select
    End Function

    ''' <summary>
    ''' Joins items 2 through 21 of the row with sp_iDataRow, writing empty text for null items. On
    ''' any error, for example a row with fewer than 22 columns, it reports the error and returns an
    ''' empty string.
    ''' </summary>
    Private Function DataRow2VLStr(DR As DataRow) As String
        Try
            With DR
                Dim S As String = ToStr(.Item(2), "")
                For I = 3 To 21
                    S &= sp_iDataRow & ToStr(.Item(I), "")
                Next
                Return S
            End With
        Catch ex As Exception
            mEEr.Report(ex, "DataRow2VLStr", "", Nothing)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Writes the merged material list onto "Giá VL" from sheet row 5, with formulas for the
    ''' coefficient price, freight total and final price. It then shows or hides columns and freight
    ''' sheets depending on how the items calculate prices. Returns False if the sheet is missing or
    ''' an error is reported through mEEr. Returns True otherwise, including when there are no
    ''' material rows.
    ''' </summary>
    Friend Function Write_GiaVL(HMDatas() As cHMData, ByRef WBV As WorkbookView) As Boolean
        Try
            GiaVL_Map.Clear()
            Dim WS As IWorksheet = WBV.ActiveWorkbook.Worksheets("Giá VL")
            If WS Is Nothing Then Return False
            ' 0-based row 4 is sheet row 5, the first data row.
            Dim RowIndex As Integer = 4
            Dim Tbl As DataTable
            Dim CotHienThi() As Integer = Nothing
            Dim DRL() As DataRow

            Dim iStr As String
            Dim KeyStr As String

            Dim MSVT, TenVT, DVTinh As String
            Dim GiaGoc, GiaTB, HSGiaTB, CuocOto, CuocSong, CuocPur, CuocNoiBo, GiaHT As Double

            Dim VLDatas() As String

            ' 0-based column 12 is M, the truck freight column.
            Const CotCuoc As Integer = 12
            WS.Cells("N4").Value = "Cước sông"
            WS.Cells("P4").Value = "Cước TC"
            WS.Cells("Q4").Value = "Cước nội bộ"

            Dim TempKeys() As String

            ' Collects one entry per distinct material. The key joins the twelve fields below,
            ' including the calculation method, and the value lists every item index with that
            ' exact row, e.g. "0;2" when items 0 and 2 share it.
            Dim Map_TempKeys As New Hashtable
            For I = 0 To HMDatas.Length - 1
                Tbl = HMDatas(I).Datas("GridGiaVL")
                ' DatasInfos holds "method|visible columns|sort by name"; the last two parts are
                ' optional.
                VLDatas = Split(HMDatas(I).DatasInfos("GridGiaVL"), "|")
                CachTinhGiaVL = VLDatas(0).Trim
                If VLDatas.Length > 1 Then
                    ' CotHienThi keeps the last value any item set, and it is read later for
                    ' NhapTay rows.
                    CotHienThi = Str2IntArray(VLDatas(1), ",")
                End If

                If VLDatas.Length > 2 Then
                    SapXepTheoTenVT = ToBool(VLDatas(2), False)
                End If

                If Tbl Is Nothing Then Continue For
                If SapXepTheoTenVT Then
                    DRL = Tbl.Select("Nhom='VL'", "TenVT")
                Else
                    DRL = Tbl.Select("Nhom='VL'", "MSVT")
                End If
                If DRL Is Nothing Then Continue For
                If DRL.Length = 0 Then Continue For
                For J = 0 To DRL.Length - 1
                    KeyStr = DRL(J).Item("MSVT") & sp_iDataRow &
                        DRL(J).Item("TenVT") & sp_iDataRow &
                        DRL(J).Item("DVTinh") & sp_iDataRow &
                        GetCellDouble(CStr(DRL(J).Item("GiaGoc")), 0) & sp_iDataRow &
                        GetCellDouble(CStr(DRL(J).Item("GiaTB")), 0) & sp_iDataRow &
                        GetCellDouble(CStr(DRL(J).Item("HSGiaTB")), 0) & sp_iDataRow &
                        GetCellDouble(CStr(DRL(J).Item("CuocOto")), 0) & sp_iDataRow &
                        GetCellDouble(CStr(DRL(J).Item("CuocDuongSong")), 0) & sp_iDataRow &
                        GetCellDouble(CStr(DRL(J).Item("CuocSucNguoi")), 0) & sp_iDataRow &
                        GetCellDouble(CStr(DRL(J).Item("CuocVCNoiBo")), 0) & sp_iDataRow &
                        GetCellDouble(CStr(DRL(J).Item("GiaHT")), 0) & sp_iDataRow &
                        CachTinhGiaVL

                    If Map_TempKeys.ContainsKey(KeyStr) Then
                        Map_TempKeys(KeyStr) &= ";" & I.ToString
                    Else
                        Map_TempKeys.Add(KeyStr, I.ToString)
                    End If

                Next
            Next

            With WS
                .WindowInfo.DisplayZeros = False

                ' With no material rows the sheet keeps only its headers, and this still counts as
                ' success.
                If Map_TempKeys.Keys.Count = 0 Then Return True
                ReDim TempKeys(Map_TempKeys.Keys.Count - 1)
                Map_TempKeys.Keys.CopyTo(TempKeys, 0)

                ' Sheet order follows this sort of the whole key string, which starts with MSVT,
                ' so the Select order above does not carry through.
                Array.Sort(TempKeys)

                ' Formats column C as text from row 5 down to the last data row (row 4 plus the
                ' key count).
                .Range("C5:C" & RowIndex + TempKeys.Length).NumberFormat = "@"
                ' Visibility flag per 0-based column 0–21, where 1 means shown. Rows set these
                ' flags cumulatively, and they are applied after the loop.
                Dim GiaVT_CotTongCuoc(21) As Integer
                Dim GiaVT_RowIndexCuocChuyen As String = ""
                Dim iHMIndex As Integer = -1
                Dim L As Integer

                For J = 0 To TempKeys.Length - 1
                    Dim VLItems() As String = Split(TempKeys(J), sp_iDataRow)
                    ' Lookups into other sheets use the first item listed for this material.
                    iHMIndex = ToInt(Split(Map_TempKeys(TempKeys(J)), ";")(0), 0)

                    MSVT = VLItems(0)
                    TenVT = VLItems(1)
                    DVTinh = VLItems(2)
                    GiaGoc = ToDbl(VLItems(3), 0)
                    GiaTB = ToDbl(VLItems(4), 0)
                    HSGiaTB = ToDbl(VLItems(5), 0)
                    CuocOto = ToDbl(VLItems(6), 0)
                    CuocSong = ToDbl(VLItems(7), 0)
                    CuocPur = ToDbl(VLItems(8), 0)
                    CuocNoiBo = ToDbl(VLItems(9), 0)
                    GiaHT = ToDbl(VLItems(10), 0)
                    CachTinhGiaVL = VLItems(11)

                    ' GiaVL_Map key, in the field layout GiaVL_Map_Find reads. Materials that
                    ' differ only in fields left out here (CuocSong, CuocNoiBo, method) share one
                    ' key, and the first row written keeps the entry.
                    iStr = Map_TempKeys(TempKeys(J)) & sp_iDataRow & MSVT & sp_iDataRow & TenVT & sp_iDataRow & DVTinh & sp_iDataRow & EtaMath.mMath.Round(GiaGoc, 2) & sp_iDataRow & EtaMath.mMath.Round(GiaTB, 2) & sp_iDataRow & EtaMath.mMath.Round(HSGiaTB, 6) & sp_iDataRow & EtaMath.mMath.Round(CuocOto, 2) & sp_iDataRow & EtaMath.mMath.Round(CuocPur, 2) & sp_iDataRow & EtaMath.mMath.Round(GiaHT, 2)
                    If Not GiaVL_Map.ContainsKey(iStr) Then
                        GiaVL_Map.Add(iStr, RowIndex)
                    End If

                    .Cells(RowIndex, 1).Value = J + 1
                    .Cells(RowIndex, 2).Value = MSVT
                    .Cells(RowIndex, 4).Value = TenVT
                    .Cells(RowIndex, 5).Value = DVTinh
                    .Cells(RowIndex, 6).Value = GiaGoc
                    .Cells(RowIndex, 9).Value = GiaTB
                    .Cells(RowIndex, 10).Value = HSGiaTB
                    ' L holds Giá TB × Hệ số, e.g. "=J5*K5" on sheet row 5.
                    .Cells(RowIndex, 11).Formula = "=Jz*Kz".Replace("z", RowIndex + 1)

                    ' When CuocOto_CotTongCuoc returns "AL", the freight cells are skipped, and
                    ' column V later links straight to that column of 'Cước ô tô'.
                    GiaVT_RowIndexCuocChuyen = CuocOto_CotTongCuoc(iHMIndex)

                    '-----------------------------------------
                    If GiaVT_RowIndexCuocChuyen <> "AL" Then
                        ' CuocVC writes the stored freight value first, then replaces it with a
                        ' link when the lookup finds a row (L > 0). The link column comes from the
                        ' matching *_CotTongCuoc, and the formula row is L + 1.
                        If CachTinhGiaVL.Contains("CuocVC") Then
                            .Cells(RowIndex, CotCuoc).Value = CuocOto
                            L = CuocOto_Find(iHMIndex, MSVT, TenVT, DVTinh, CuocOto)
                            ' GiaVT_RowIndexCuocChuyen is overwritten in this block, so the "AL"
                            ' test further down sees the value from CuocTC_CotTongCuoc, not the
                            ' first one.
                            GiaVT_RowIndexCuocChuyen = CuocOto_CotTongCuoc(iHMIndex)
                            If L > 0 Then .Cells(RowIndex, CotCuoc).Formula = "='Cước ô tô'!" & GiaVT_RowIndexCuocChuyen & L + 1

                            .Cells(RowIndex, 13).Value = CuocSong
                            L = CuocSong_Find(iHMIndex, MSVT, TenVT, DVTinh, CuocSong)
                            GiaVT_RowIndexCuocChuyen = CuocSong_CotTongCuoc(iHMIndex)
                            If L > 0 Then .Cells(RowIndex, 13).Formula = "='Cước sông'!" & GiaVT_RowIndexCuocChuyen & L + 1

                            .Cells(RowIndex, 15).Value = CuocPur
                            L = CuocTC_Find(iHMIndex, MSVT, TenVT, DVTinh, CuocPur)
                            GiaVT_RowIndexCuocChuyen = CuocTC_CotTongCuoc(iHMIndex)
                            If L > 0 Then .Cells(RowIndex, 15).Formula = "='Cước TC'!" & GiaVT_RowIndexCuocChuyen & L + 1

                        ElseIf CachTinhGiaVL.Contains("NhapTay") Then
                            '-----------------------------------------
                            .Cells(RowIndex, CotCuoc).Value = CuocOto
                            .Cells(RowIndex, 13).Value = CuocSong
                            .Cells(RowIndex, 15).Value = CuocPur
                            .Cells(RowIndex, 16).Value = CuocNoiBo

                        End If
                    End If

                    ' U holds the freight total, M through T of this row.
                    .Cells(RowIndex, 20).Formula = "=SUM(Mz:Tz)".Replace("z", RowIndex + 1)

                    ' Builds the Giá HT formula for column V. J+U adds freight to the base price,
                    ' L alone uses the coefficient price, and L+U does both; unknown methods fall
                    ' back to L+U.
                    If GiaVT_RowIndexCuocChuyen = "AL" Then
                        If CachTinhGiaVL.Contains("CuocVC") Then
                            L = CuocOto_Find(iHMIndex, MSVT, TenVT, DVTinh, CuocOto)
                            iStr = "='Cước ô tô'!" & GiaVT_RowIndexCuocChuyen & L + 1
                        End If
                    Else
                        Select Case CachTinhGiaVL
                            Case CachTinhGiaVLEnum.CongCuocVC.ToString
                                iStr = "=Jz+Uz".Replace("z", RowIndex + 1)
                            Case CachTinhGiaVLEnum.NhanHeSo.ToString
                                iStr = "=L" & RowIndex + 1
                            Case CachTinhGiaVLEnum.NhanHeSoVaCongCuocVC.ToString
                                iStr = "=Lz+Uz".Replace("z", RowIndex + 1)
                            Case CachTinhGiaVLEnum.NhapTay.ToString
                                iStr = "=Jz+Uz".Replace("z", RowIndex + 1)
                            Case Else
                                iStr = "=Lz+Uz".Replace("z", RowIndex + 1)
                        End Select
                    End If

                    ' Counts the decimal places of GiaHT from the string of its fractional part,
                    ' minus the "0." prefix. For example 2.5 gives "0.5", so 1 digit; a whole
                    ' number gives "0", so -1, clamped to 0. The count is capped at 6 because
                    ' binary fractions can print long. It only matters when the chosen formula
                    ' contains the ROUNDDIGITS token.
                    Dim sTmp As String = (GiaHT - System.Math.Floor(GiaHT)).ToString
                    Dim Round_Digits As Integer = sTmp.Length - 2
                    If Round_Digits < 0 Then Round_Digits = 0
                    If Round_Digits > 6 Then Round_Digits = 6
                    If Round_Digits > 0 Then
                        iStr = iStr.Replace("ROUNDDIGITS", Round_Digits)
                    Else
                        ' With no decimals, the token becomes a formula choosing 1 digit when J is
                        ' below 1000 and 0 otherwise.
                        iStr = iStr.Replace("ROUNDDIGITS", "IF(J" & RowIndex + 1 & "<1000;1;0)")
                    End If

                    .Cells(RowIndex, 21).Formula = iStr

                    ' NhapTay shows the freight, total and final price columns as CotHienThi marks
                    ' them, and it can reset flags an earlier row set. CuocVC always shows M, P, U
                    ' and V. NhanHeSo also shows K, L and V.
                    If CachTinhGiaVL.Contains("NhapTay") Then
                        GiaVT_CotTongCuoc(12) = IIf(CotHienThi(12) > 0, 1, 0)
                        GiaVT_CotTongCuoc(13) = IIf(CotHienThi(13) > 0, 1, 0)
                        GiaVT_CotTongCuoc(15) = IIf(CotHienThi(15) > 0, 1, 0)
                        GiaVT_CotTongCuoc(16) = IIf(CotHienThi(16) > 0, 1, 0)
                        GiaVT_CotTongCuoc(20) = IIf(CotHienThi(20) > 0, 1, 0)
                        GiaVT_CotTongCuoc(21) = IIf(CotHienThi(21) > 0, 1, 0)
                    ElseIf CachTinhGiaVL.Contains("CuocVC") Then
                        GiaVT_CotTongCuoc(12) = 1
                        GiaVT_CotTongCuoc(15) = 1
                        GiaVT_CotTongCuoc(20) = 1
                        GiaVT_CotTongCuoc(21) = 1
                    End If

                    If CachTinhGiaVL.Contains("NhanHeSo") Then
                        GiaVT_CotTongCuoc(10) = 1
                        GiaVT_CotTongCuoc(11) = 1
                        GiaVT_CotTongCuoc(21) = 1
                    End If
                    RowIndex += 1
                Next

                ' RowIndex is now one past the last data row in 0-based terms, which equals that
                ' row's A1 number, so these ranges end on it.
                Call SetBorders(.Range("A5:V" & RowIndex), BorderWeight.Hairline, LineStyle.[Double])
                .Range("B5:B" & RowIndex).HorizontalAlignment = HAlign.Center
                .Range("F5:F" & RowIndex).HorizontalAlignment = HAlign.Center
                Call SetNumberFormat(.Range("G5:V" & RowIndex), "###,###,###,##0.0")
                Call SetNumberFormat(.Range("K5:K" & RowIndex), "###,###,###.000")
                Call AnHeSoBang1(WS, "K", 4, RowIndex)

                If GiaVT_CotTongCuoc(12) = 1 Then
                    WS.Range("J6:J6").EntireColumn.AutoFit()
                End If
                If GiaVT_CotTongCuoc(15) = 1 Then
                    WS.Range("M6:M6").EntireColumn.AutoFit()
                End If
                If GiaVT_CotTongCuoc(20) = 1 Then
                    WS.Range("P6:P6").EntireColumn.AutoFit()
                End If

                ' B to G and J are always shown, and C is always hidden. Indices 7, 8, 14, 17, 18
                ' and 19 are never set to 1, so those columns always end hidden. Column 0 is not
                ' touched by the loop.
                For I = 1 To 6
                    GiaVT_CotTongCuoc(I) = 1
                Next
                GiaVT_CotTongCuoc(3) = 0
                GiaVT_CotTongCuoc(9) = 1

                For I = 1 To GiaVT_CotTongCuoc.Length - 1
                    If GiaVT_CotTongCuoc(I) = 0 Then
                        .Range("[col]5:[col]5".Replace("[col]", mMath.ABCHex(I))).EntireColumn.Hidden = True
                    Else
                        .Range("[col]5:[col]5".Replace("[col]", mMath.ABCHex(I))).EntireColumn.Hidden = False
                    End If
                Next
                ' If the freight total is not shown, no row links to the freight sheets, so each
                ' of those sheets that exists is hidden. Otherwise column N is revealed and
                ' autofitted.
                If GiaVT_CotTongCuoc(20) = 0 Then
                    '==> Don't use any data in "Cước thủy", "Cước ô tô" and "Cước bộ" sheets
                    If WBV.ActiveWorkbook.Worksheets("Cước ô tô") IsNot Nothing Then
                        DirectCast(WBV.ActiveWorkbook.Worksheets("Cước ô tô"), ISheet).Visible = SheetVisibility.Hidden
                    End If
                    If WBV.ActiveWorkbook.Worksheets("Cước sông") IsNot Nothing Then
                        DirectCast(WBV.ActiveWorkbook.Worksheets("Cước sông"), ISheet).Visible = SheetVisibility.Hidden
                    End If
                    If WBV.ActiveWorkbook.Worksheets("Cước bộ") IsNot Nothing Then
                        DirectCast(WBV.ActiveWorkbook.Worksheets("Cước bộ"), ISheet).Visible = SheetVisibility.Hidden
                    End If
                Else
                    WS.Range("N8:N9").EntireColumn.Hidden = False
                    WS.Range("N8:N9").EntireColumn.AutoFit()
                End If

                ' LastColumn is the highest flagged index, and it is at least 9 because index 9 is
                ' always flagged. PageSetup gets that column as the print width, plus whether more
                ' than nine columns are visible once the width passes J.
                Dim LastColumn As Integer = 9
                Dim TotalVisibleColumn As Integer = 0
                For I = 0 To GiaVT_CotTongCuoc.Length - 1
                    If GiaVT_CotTongCuoc(I) = 1 Then
                        TotalVisibleColumn += 1
                        LastColumn = I
                    End If
                Next

                If LastColumn > 9 Then
                    Call PageSetup(WS, mMath.ABCHex(LastColumn), TotalVisibleColumn > 9, 100, "Dự toán Eta 2012", "Trang &P", "", "4:4", "", 1, 4, 54, 54)
                Else
                    Call PageSetup(WS, mMath.ABCHex(LastColumn), False, 100, "Dự toán Eta 2012", "Trang &P", "", "4:4", "", 1, 4, 54, 54)
                End If

                Call FormatGiaVTColor(WS, 2, 6, 9, 4, RowIndex - 1)
            End With
            WS.UsedRange.Font.Name = AppMain.DefaultFontName
            Return True

        Catch ex As Exception
            mEEr.Report(ex, "mExport_GiaVL.Write_GiaVL", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds "Giá VL" from scratch with one titled block per item, in item order. RowIndex is
    ''' shared by reference, so each block starts where the previous one ended. A block that returns
    ''' False (no table or no VL rows) still leaves its title and header rows, and the loop goes on
    ''' regardless.
    ''' </summary>
    Friend Function Write_GiaVL_TachHM(HMDatas() As cHMData, ByRef WBV As WorkbookView) As Boolean
        Try
            GiaVL_Map.Clear()
            Dim WS As IWorksheet = WBV.ActiveWorkbook.Worksheets("Giá VL")
            If WS Is Nothing Then Return False
            With WS.UsedRange
                .Clear()
                .ClearFormats()
                .ClearContents()
            End With

            Dim RowIndex As Integer = 0
            For I = 0 To HMDatas.Length - 1
                Call Write_GiaVL_TachHM_HM(HMDatas(I), I, WS, RowIndex)
            Next

            WS.PageSetup.Zoom = 100

            Return True
        Catch ex As Exception
            mEEr.Report(ex, "mExport_GiaVL.Write_GiaVL_TachHM", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes one item's block at 0-based RowIndex and advances RowIndex past it. The block has
    ''' four merged title rows from A to EndColumn, a header row, then one row per VL material
    ''' sorted by MSVT. Every block but the first is preceded by a page break. Each material is
    ''' added to GiaVL_Map with the single item index as its first key field.
    ''' </summary>
    Friend Function Write_GiaVL_TachHM_HM(HMData As cHMData, iHMIndex As Integer, WS As IWorksheet, ByRef RowIndex As Integer) As Boolean
        Try
            Dim EndColumn As String = "V"
            mMath.ABCHexU(EndColumn)

            ' Leaves one blank row, then breaks the page so this block prints on a new page. The
            ' break sits at A1 row RowIndex + 1, the next row written.
            If iHMIndex > 0 And RowIndex > 3 Then
                'Thêm PageBreak
                RowIndex += 1
                WS.HPageBreaks.Add(WS.Range("A" & RowIndex + 1))
            End If

            'Thêm công trình, hạng mục
            With WS
                With .Range("A" & RowIndex + 1 & ":" & EndColumn & RowIndex + 1)
                    .Merge()
                    .HorizontalAlignment = HAlign.Center
                    With .Font
                        .Size = 14
                        .Bold = True
                    End With
                    .Value = "BẢNG GIÁ VẬT LIỆU"
                End With

                RowIndex += 1
                With .Range("A" & RowIndex + 1 & ":" & EndColumn & RowIndex + 1)
                    .Merge()
                    .HorizontalAlignment = HAlign.Center
                    With .Font
                        .Size = 11
                        .Bold = True
                    End With
                    .Value = "CÔNG TRÌNH: " & TenCT
                End With

                RowIndex += 1
                With .Range("A" & RowIndex + 1 & ":" & EndColumn & RowIndex + 1)
                    .Merge()
                    .HorizontalAlignment = HAlign.Center
                    With .Font
                        .Size = 11
                        .Bold = True
                    End With
                    .Value = "HẠNG MỤC: " & HMData.TenHM
                End With

                RowIndex += 1
                With .Range("A" & RowIndex + 1 & ":" & EndColumn & RowIndex + 1)
                    .Merge()
                    .HorizontalAlignment = HAlign.Right
                    With .Font
                        .Size = 11
                        .Italic = True
                    End With
                    .Value = "Đơn vị tính: đồng"
                End With

                RowIndex += 1
                With .Range("A" & RowIndex + 1 & ":" & EndColumn & RowIndex + 1)
                    .Font.Bold = True
                    .HorizontalAlignment = HAlign.Center
                    .VerticalAlignment = VAlign.Center
                End With

                ' Header labels go to 0-based columns with the same roles Write_GiaVL uses: J Giá
                ' TB, K Hệ số, L Giá TB×HS, M/N/P freight, U total, V Giá HT.
                Call SetBorders_All(.Range("A" & RowIndex + 1 & ":" & EndColumn & RowIndex + 1))

                .Cells(RowIndex, 0).Value = "State"
                .Cells(RowIndex, 1).Value = "STT"
                .Cells(RowIndex, 2).Value = "Mã hiệu"
                .Cells(RowIndex, 3).Value = ""
                .Cells(RowIndex, 4).Value = "Tên vật liệu"
                .Cells(RowIndex, 5).Value = "Đơn vị"
                .Cells(RowIndex, 6).Value = "Giá gốc"
                .Cells(RowIndex, 7).Value = ""
                .Cells(RowIndex, 8).Value = ""
                .Cells(RowIndex, 9).Value = "Giá TB"
                .Cells(RowIndex, 10).Value = "Hệ số"
                .Cells(RowIndex, 11).Value = "Giá TBxHS"
                .Cells(RowIndex, 12).Value = "Cước ôtô"
                .Cells(RowIndex, 13).Value = "Cước thủy"
                .Cells(RowIndex, 14).Value = ""
                .Cells(RowIndex, 15).Value = "Cước bộ"
                .Cells(RowIndex, 16).Value = ""
                .Cells(RowIndex, 17).Value = ""
                .Cells(RowIndex, 18).Value = ""
                .Cells(RowIndex, 19).Value = ""
                .Cells(RowIndex, 20).Value = "Tổng cước"
                .Cells(RowIndex, 21).Value = "Giá HT"
                RowIndex += 1

                Dim StartRowIndex As Integer = RowIndex

                'Thêm giá VT
                Dim Tbl As DataTable = HMData.Datas("GridGiaVL")
                ' The whole info string is used here. So the exact comparisons with "NhapTay" and
                ' "NhanHeSo" below only match when the string has no '|' parts.
                Dim VLDatas As String = HMData.DatasInfos("GridGiaVL")
                If Tbl Is Nothing Then Return False
                Dim DRL() As DataRow = Tbl.Select("Nhom='VL'", "MSVT")
                If DRL Is Nothing Then Return False
                If DRL.Length = 0 Then Return False

                Dim MSVT, TenVT, DVT As String
                Dim GiaGoc, GiaTB, HSGiaTB, CuocOto, CuocTC As Double
                Dim iStr As String
                Dim RowIndexCuocChuyen As Integer
                Dim iRange As Range

                iRange = Nothing

                Dim iKey As String
                For I = 0 To DRL.Length - 1
                    With DRL(I)
                        ' Each stored text is read through a one-cell Range, and its Value is what
                        ' gets written and keyed.
                        iRange = New Range(1, 1, ToStr(.Item("MSVT"), ""))
                        MSVT = iRange.Value
                        ' The leading apostrophe stores the code as text, so all-digit codes or
                        ' codes with leading zeros keep their form.
                        WS.Cells(RowIndex, 2).Value = "'" & MSVT

                        iRange = New Range(1, 1, ToStr(.Item("TenVT"), ""))
                        TenVT = iRange.Value
                        WS.Cells(RowIndex, 4).Value = TenVT

                        iRange = New Range(1, 1, ToStr(.Item("DVTinh"), ""))
                        DVT = iRange.Value
                        WS.Cells(RowIndex, 5).Value = DVT

                        iRange = New Range(1, 1, ToStr(.Item("GiaGoc"), ""))
                        GiaGoc = ToDbl(iRange.Value, 0)
                        WS.Cells(RowIndex, 6).Value = GiaGoc

                        iRange = New Range(1, 1, ToStr(.Item("GiaTB"), ""))
                        GiaTB = ToDbl(iRange.Value, 0)
                        WS.Cells(RowIndex, 9).Value = GiaTB

                        iRange = New Range(1, 1, ToStr(.Item("HSGiaTB"), ""))
                        HSGiaTB = ToDbl(iRange.Value, 0)
                        WS.Cells(RowIndex, 10).Value = HSGiaTB

                        WS.Cells(RowIndex, 11).Formula = "=Jz*Kz".Replace("z", RowIndex + 1)

                        ' Freight stays 0 unless the method includes CuocVC, and these zeros go
                        ' into the GiaVL_Map key.
                        CuocOto = 0
                        CuocTC = 0

                        If VLDatas.Contains("CuocVC") Then
                            'Nếu tính giá có chi phí VC thì tách CuocOto, CuocBo...
                            iRange = New Range(1, 1, ToStr(.Item("CuocOto"), ""))
                            CuocOto = ToDbl(iRange.Value, 0)

                            ' If a matching row exists on 'Cước ô tô', link to its column V at row
                            ' found + 1; otherwise write the stored value. 'Cước TC' is linked the
                            ' same way through column R.
                            RowIndexCuocChuyen = CuocOto_Find(iHMIndex, MSVT, TenVT, DVT, CuocOto)
                            If RowIndexCuocChuyen > 0 Then
                                iStr = "='Cước ô tô'!" & "V" & RowIndexCuocChuyen + 1
                                WS.Cells(RowIndex, 12).Formula = iStr
                            Else
                                WS.Cells(RowIndex, 12).Value = ToDbl(iRange.Value, 0)
                            End If

                            iRange = New Range(1, 1, ToStr(.Item("CuocThoSo"), ""))
                            CuocTC = ToDbl(iRange.Value, 0)
                            RowIndexCuocChuyen = CuocTC_Find(iHMIndex, MSVT, TenVT, DVT, CuocTC)
                            If RowIndexCuocChuyen > 0 Then
                                iStr = "='Cước TC'!" & "R" & RowIndexCuocChuyen + 1
                                WS.Cells(RowIndex, 15).Formula = iStr
                            Else
                                WS.Cells(RowIndex, 15).Value = ToDbl(iRange.Value, 0)
                            End If
                            WS.Cells(RowIndex, 20).Formula = "=SUM(Mz:Tz)".Replace("z", RowIndex + 1)
                        End If

                        ' Giá HT formula: NhapTay takes J. CuocVC adds U to L when the info
                        ' mentions HeSo, and to J otherwise. NhanHeSo takes L. Any other string
                        ' leaves V empty.
                        If VLDatas = "NhapTay" Then
                            'Cột Giá HT
                            WS.Cells(RowIndex, 21).Formula = "=J" & RowIndex + 1
                        ElseIf VLDatas.Contains("CuocVC") Then
                            'Công thức cho cột Giá HT
                            If VLDatas.Contains("HeSo") Then
                                WS.Cells(RowIndex, 21).Formula = "=Lz+Uz".Replace("z", RowIndex + 1)
                            Else
                                WS.Cells(RowIndex, 21).Formula = "=Jz+Uz".Replace("z", RowIndex + 1)
                            End If
                        ElseIf VLDatas = "NhanHeSo" Then
                            'Cột Giá HT
                            WS.Cells(RowIndex, 21).Formula = "=L" & RowIndex + 1
                        End If

                        iRange = New Range(1, 1, ToStr(.Item("GiaHT"), ""))
                        Dim GiaHT As Double = ToDbl(iRange.Value, 0)
                        ' Same field layout as the merged sheet's keys, so GiaVL_Map_Find works
                        ' after either writer. If two rows share a key, the first keeps the entry.
                        iKey = iHMIndex & sp_iDataRow & MSVT & sp_iDataRow & TenVT & sp_iDataRow & DVT & sp_iDataRow & EtaMath.mMath.Round(GiaGoc, 2) & sp_iDataRow & EtaMath.mMath.Round(GiaTB, 2) & sp_iDataRow & EtaMath.mMath.Round(HSGiaTB, 6) & sp_iDataRow & EtaMath.mMath.Round(CuocOto, 2) & sp_iDataRow & EtaMath.mMath.Round(CuocTC, 2) & sp_iDataRow & EtaMath.mMath.Round(GiaHT, 2)
                        If Not GiaVL_Map.ContainsKey(iKey) Then
                            GiaVL_Map.Add(iKey, RowIndex)
                        End If
                    End With
                    RowIndex += 1
                Next

                ' StartRowIndex + 1 is the first data row in A1 terms, and RowIndex is the last.
                Call SetBorders_Common(.Range("A" & StartRowIndex + 1 & ":" & EndColumn & RowIndex))
                .Range("F" & StartRowIndex + 1 & ":F" & RowIndex).HorizontalAlignment = HAlign.Center
                With .Range("G" & StartRowIndex + 1 & ":" & EndColumn & RowIndex)
                    .NumberFormat = "###,###,###,##0"
                    .HorizontalAlignment = HAlign.Right
                End With
                .Range("K" & StartRowIndex + 1 & ":K" & RowIndex).NumberFormat = "###,##0.0000"
                .UsedRange.VerticalAlignment = VAlign.Top
            End With

            Return True
        Catch ex As Exception
            mEEr.Report(ex, "mExport_GiaVL.Write_GiaVL_TachHM_HM", "", Nothing)
            Return False
        End Try
    End Function

End Module
End Namespace
