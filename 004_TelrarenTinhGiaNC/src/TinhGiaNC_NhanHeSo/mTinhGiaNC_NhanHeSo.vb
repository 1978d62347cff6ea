' Builds a wage-calculation worksheet for labour categories and, unless the mode is "ExcelExport",
' reads the computed wages back into a lookup table. The public entry point delegates to the main
' routine. That routine clears the sheet when it starts at the top, then runs the title-block
' helper and the column-header helper in that order; each advances the shared row counter ByRef,
' so data begins right after the headers. It then writes one group of construction rows and two
' groups of machine-operator rows. In each group the first row holds literal wage parameters and
' later rows copy them by cell reference. After formatting, it recalculates the workbook, harvests
' column N and sets up printing.
Imports BrameNix
Imports BrameNix.Converts
Imports MiraLio.EtaData

Namespace TinhGiaNC_NhanHeSo
Module mTinhGiaNC_NhanHeSo

    ''' <summary>
    ''' Thin wrapper: callers outside the module reach the fill routine only through this Friend
    ''' function, which returns its True/False outcome unchanged.
    ''' </summary>
    Friend Function _FillData(ByRef WS As SpreadsheetGear.IWorksheet, ByVal StartRow As Integer, ByVal NCXayLaps As List(Of cNhanCong), ByVal NCLaiMays As List(Of cNhanCong), ByRef Infos As StringHash, ByRef GiaTrucTieps As Hashtable) As Boolean
        Return __FillData(WS, StartRow, NCXayLaps, NCLaiMays, Infos, GiaTrucTieps)
    End Function

    ''' <summary>
    ''' Returns True on success; any exception is reported and turned into False, so the sheet may
    ''' be left partly filled. Infos is both read (parameters, FillMode) and written (column
    ''' letters, LastRow); GiaTrucTieps is cleared and refilled.
    ''' </summary>
    Private Function __FillData(ByRef WS As SpreadsheetGear.IWorksheet, ByVal StartRow As Integer, ByVal NCXayLaps As List(Of cNhanCong), ByVal NCLaiMays As List(Of cNhanCong), ByRef Infos As StringHash, ByRef GiaTrucTieps As Hashtable) As Boolean
        Try
            ' FillMode decides two things below: whether parameter cells get a tinted background
            ' and which number-format pattern is used, and whether wages are harvested into
            ' GiaTrucTieps.
            Dim FillMode As String = Infos("FillMode")

            '1. Data
            Infos("CotMSVT") = "B"
            ' Stores the column letters used on this sheet for the item code (B) and the final
            ' wage (N) back into Infos.
            Infos("CotLuongNC") = "N"

            ' Each parameter is looked up with a fallback and converted with the same fallback, so
            ' a missing or non-numeric entry still yields a number. "Goc" sets feed the original
            ' machine-operator group; "HT" sets feed the construction and current machine-operator
            ' groups.
            Dim LuongXayLapGoc_LuongTT1 As Double = ToDbl(Infos("LuongXayLapGoc_LuongTT1", 730000), 730000)
            Dim LuongXayLapGoc_LuongTT2 As Double = ToDbl(Infos("LuongXayLapGoc_LuongTT2", 1550000), 1550000)
            Dim LuongXayLapGoc_PCKhuVuc As Double = ToDbl(Infos("LuongXayLapGoc_PCKhuVuc", 0), 0)

            Dim LuongXayLapHT_LuongTT1 As Double = ToDbl(Infos("LuongXayLapHT_LuongTT1", 730000), 730000)
            Dim LuongXayLapHT_LuongTT2 As Double = ToDbl(Infos("LuongXayLapHT_LuongTT2", 1550000), 1550000)
            Dim LuongXayLapHT_PCKhuVuc As Double = ToDbl(Infos("LuongXayLapHT_PCKhuVuc", 0.3), 0.3)

            Dim LuongLaiMayGoc_LuongTT1 As Double = ToDbl(Infos("LuongLaiMayGoc_LuongTT1", 730000), 730000)
            Dim LuongLaiMayGoc_LuongTT2 As Double = ToDbl(Infos("LuongLaiMayGoc_LuongTT2", 730000), 730000)
            Dim LuongLaiMayGoc_PCKhuVuc As Double = ToDbl(Infos("LuongLaiMayGoc_PCKhuVuc", 0), 0)

            Dim LuongLaiMayHT_LuongTT1 As Double = ToDbl(Infos("LuongLaiMayHT_LuongTT1", 730000), 730000)
            Dim LuongLaiMayHT_LuongTT2 As Double = ToDbl(Infos("LuongLaiMayHT_LuongTT2", 1550000), 1550000)
            Dim LuongLaiMayHT_PCKhuVuc As Double = ToDbl(Infos("LuongLaiMayHT_PCKhuVuc", 0.3), 0.3)

            '2. Fill
            If StartRow = 0 Then StartRow = 1
            ' A StartRow of 0 is treated as 1; at row 1 or above, the whole used range is wiped
            ' first so no earlier output survives.
            Dim Row As Integer = StartRow
            With WS
                If Row <= 1 Then
                    With .UsedRange
                        .Clear()
                        .ClearFormats()
                        .ClearContents()
                        .ClearComments()
                    End With
                End If

                'Tiêu đề bảng
                __FillData_TieuDeBang(WS, Row, Infos)

                'Cột
                __FillData_TieuDeCot(WS, Row, Infos)

                'Column Width
                .Range("A" & (Row + 2)).EntireColumn.ColumnWidth = 4
                ' Only EntireColumn matters here, so the row in the address does not change which
                ' column is sized.
                .Range("C" & (Row + 2)).EntireColumn.ColumnWidth = 30
                .Range("D" & (Row + 2)).EntireColumn.ColumnWidth = 7

                .Range("F" & (Row + 2)).EntireColumn.ColumnWidth = 11
                .Range("I" & (Row + 2)).EntireColumn.ColumnWidth = 10
                .Range("J" & (Row + 2)).EntireColumn.ColumnWidth = 11

                '   Nhân công xây lắp
                Dim FirstRow As Integer = -1
                ' rowNo is the running number written to column A; it restarts at 1 for
                ' construction and again for machine operators.
                Dim rowNo As Integer = 1
                ' A null or empty list skips the whole group, including its blue caption row.
                If NCXayLaps IsNot Nothing AndAlso NCXayLaps.Count > 0 Then
                    ' Value
                    With .Cells("C" & Row)
                        .Value = "Nhân công xây dựng"
                        .Font.Color = Color.Blue
                    End With
                    Row += 1

                    ' FirstRow marks the row that holds editable parameters for this group; every
                    ' later row of the group points back at it.
                    FirstRow = Row

                    ' Data
                    NCXayLaps.Sort(Function(c1, c2) String.CompareOrdinal(c1.MSVT, c2.MSVT))
                    ' The list was just sorted in place by code with an ordinal comparison, so the
                    ' caller's list order changes and rows appear in code order.
                    For Each NCXayLap As cNhanCong In NCXayLaps
                        .Cells("A" & Row).Value = rowNo
                        .Cells("B" & Row).Value = NCXayLap.MSVT
                        .Cells("C" & Row).Value = NCXayLap.TenVT
                        .Cells("D" & Row).Value = NCXayLap.DVTinh
                        .Cells("E" & Row).Value = NCXayLap.HSLuong
                        ' The first data row gets literal parameters: base wage F, allowance rates
                        ' G = 0.4 and H = 0.26, target minimum wage J and regional rate L.
                        If FirstRow = Row Then
                            .Cells("F" & Row).Value = LuongXayLapHT_LuongTT1
                            .Cells("G" & Row).Value = 0.4
                            .Cells("H" & Row).Value = 0.26
                            .Cells("J" & Row).Value = LuongXayLapHT_LuongTT2
                            .Cells("L" & Row).Value = LuongXayLapHT_PCKhuVuc

                            ' Parameter cells are tinted only outside "ExcelExport" mode; the
                            ' exported sheet gets no highlight.
                            If FillMode <> "ExcelExport" Then
                                .Range("Fz:Hz".Replace("z", Row)).Interior.Color = Color.FromArgb(255, 255, 240)
                                .Cells("J" & Row).Interior.Color = Color.FromArgb(255, 255, 240)
                                .Cells("L" & Row).Interior.Color = Color.FromArgb(255, 255, 240)
                            End If
                        Else
                            ' Later rows reference the parameter row, so editing F, G, H, J or L
                            ' on the first row changes every wage in the group after
                            ' recalculation.
                            .Cells("F" & Row).Formula = "=F" & FirstRow
                            .Cells("G" & Row).Value = "=G" & FirstRow
                            .Cells("H" & Row).Value = "=H" & FirstRow
                            .Cells("J" & Row).Formula = "=J" & FirstRow
                            .Cells("L" & Row).Formula = "=L" & FirstRow
                        End If
                        ' Daily wage at base pay, rounded to units: with F = 730000, E = 2, G =
                        ' 0.4, H = 0.26 it is 730000 × (0.4 + 2 × 1.26) / 26 = 81984.6, stored as
                        ' 81985. The "z" placeholder is replaced with the current row number.
                        .Cells("I" & Row).Formula = "=ROUND(Fz*(Gz+Ez*(1+Hz))/26;0)".Replace("z", Row)
                        ' Adjustment coefficient, to three decimals: 1550000 / 730000 = 2.1233,
                        ' stored as 2.123. F must be non-zero or this cell shows a division error.
                        .Cells("K" & Row).Formula = "=ROUND(Jz/Fz;3)".Replace("z", Row)
                        ' Daily regional allowance: 1550000 × 0.3 / 26 = 17884.6, stored as 17885.
                        ' With the "Goc" default rate of 0 this is 0.
                        .Cells("M" & Row).Formula = "=ROUND(Jz*Lz/26;0)".Replace("z", Row)
                        ' Final wage = I × K + M; continuing the example, 81985 × 2.123 + 17885 =
                        ' 191939.2, stored as 191939. The header caption [14]=[9]*[11]+[13]
                        ' describes this cell.
                        .Cells("N" & Row).Formula = "=ROUND(Iz*Kz+Mz;0)".Replace("z", Row)
                        ' Column Z tags the group. The harvest step uses it as the first part of
                        ' the lookup key, so the same code can appear in several groups without a
                        ' collision.
                        .Cells("Z" & Row).Value = "XL"
                        Row += 1
                        rowNo += 1
                    Next NCXayLap
                End If

                '   Nhân công lái máy
                FirstRow = -1
                rowNo = 1
                If NCLaiMays IsNot Nothing AndAlso NCLaiMays.Count > 0 Then
                    ' The machine-operator list is sorted once here and then written twice: first
                    ' with the "Goc" parameters, then with the "HT" parameters.
                    NCLaiMays.Sort(Function(c1, c2) String.CompareOrdinal(c1.MSVT, c2.MSVT))
                    '   Lái máy gốc
                    With .Cells("C" & Row)
                        .Value = "Nhân công lái máy gốc"
                        .Font.Color = Color.Blue
                    End With
                    Row += 1

                    FirstRow = Row

                    ' Data
                    For Each NCLaiMay As cNhanCong In NCLaiMays
                        .Cells("A" & Row).Value = rowNo
                        .Cells("B" & Row).Value = NCLaiMay.MSVT
                        .Cells("C" & Row).Value = NCLaiMay.TenVT
                        .Cells("D" & Row).Value = NCLaiMay.DVTinh
                        .Cells("E" & Row).Value = NCLaiMay.HSLuong
                        ' Same parameter-row scheme as the construction group, using the original
                        ' machine-operator values.
                        If FirstRow = Row Then
                            .Cells("F" & Row).Value = LuongLaiMayGoc_LuongTT1
                            .Cells("G" & Row).Value = 0.4
                            .Cells("H" & Row).Value = 0.26
                            .Cells("J" & Row).Value = LuongLaiMayGoc_LuongTT2
                            .Cells("L" & Row).Value = LuongLaiMayGoc_PCKhuVuc
                            If FillMode <> "ExcelExport" Then
                                .Range("Fz:Hz".Replace("z", Row)).Interior.Color = Color.FromArgb(255, 255, 240)
                                .Cells("J" & Row).Interior.Color = Color.FromArgb(255, 255, 240)
                                .Cells("L" & Row).Interior.Color = Color.FromArgb(255, 255, 240)
                            End If
                        Else
                            .Cells("F" & Row).Formula = "=F" & FirstRow
                            .Cells("G" & Row).Value = "=G" & FirstRow
                            .Cells("H" & Row).Value = "=H" & FirstRow
                            .Cells("J" & Row).Formula = "=J" & FirstRow
                            .Cells("L" & Row).Formula = "=L" & FirstRow
                        End If
                        .Cells("I" & Row).Formula = "=ROUND(Fz*(Gz+Ez*(1+Hz))/26;0)".Replace("z", Row)
                        .Cells("K" & Row).Formula = "=ROUND(Jz/Fz;3)".Replace("z", Row)
                        .Cells("M" & Row).Formula = "=ROUND(Jz*Lz/26;0)".Replace("z", Row)
                        .Cells("N" & Row).Formula = "=ROUND(Iz*Kz+Mz;0)".Replace("z", Row)
                        ' "LMGoc" separates these rows from the current-parameter rows tagged "LM"
                        ' below.
                        .Cells("Z" & Row).Value = "LMGoc"
                        Row += 1
                        rowNo += 1
                    Next NCLaiMay

                    '   Lái máy hiện tại
                    With .Cells("C" & Row)
                        ' rowNo is not reset here, so the numbering of the second machine-operator
                        ' group continues from the first.
                        .Value = "Nhân công lái máy hiện tại"
                        .Font.Color = Color.Blue
                    End With
                    Row += 1

                    FirstRow = Row

                    ' Data
                    For Each NCLaiMay As cNhanCong In NCLaiMays
                        .Cells("A" & Row).Value = rowNo
                        .Cells("B" & Row).Value = NCLaiMay.MSVT
                        .Cells("C" & Row).Value = NCLaiMay.TenVT
                        .Cells("D" & Row).Value = NCLaiMay.DVTinh
                        .Cells("E" & Row).Value = NCLaiMay.HSLuong
                        If FirstRow = Row Then
                            .Cells("F" & Row).Value = LuongLaiMayHT_LuongTT1
                            .Cells("G" & Row).Value = 0.4
                            .Cells("H" & Row).Value = 0.26
                            .Cells("J" & Row).Value = LuongLaiMayHT_LuongTT2
                            .Cells("L" & Row).Value = LuongLaiMayHT_PCKhuVuc
                            If FillMode <> "ExcelExport" Then
                                .Range("Fz:Hz".Replace("z", Row)).Interior.Color = Color.FromArgb(255, 255, 240)
                                .Cells("J" & Row).Interior.Color = Color.FromArgb(255, 255, 240)
                                .Cells("L" & Row).Interior.Color = Color.FromArgb(255, 255, 240)
                            End If
                        Else
                            .Cells("F" & Row).Formula = "=F" & FirstRow
                            .Cells("G" & Row).Value = "=G" & FirstRow
                            .Cells("H" & Row).Value = "=H" & FirstRow
                            .Cells("J" & Row).Formula = "=J" & FirstRow
                            .Cells("L" & Row).Formula = "=L" & FirstRow
                        End If
                        .Cells("I" & Row).Formula = "=ROUND(Fz*(Gz+Ez*(1+Hz))/26;0)".Replace("z", Row)
                        .Cells("K" & Row).Formula = "=ROUND(Jz/Fz;3)".Replace("z", Row)
                        .Cells("M" & Row).Formula = "=ROUND(Jz*Lz/26;0)".Replace("z", Row)
                        .Cells("N" & Row).Formula = "=ROUND(Iz*Kz+Mz;0)".Replace("z", Row)
                        .Cells("Z" & Row).Value = "LM"
                        Row += 1
                        rowNo += 1
                    Next NCLaiMay
                End If

                ' Row was left one past the last written row; stepping back makes it the last data
                ' row. With both lists empty it ends on the column-number row.
                Row -= 1
                Infos("LastRow") = Row

                ' Edit Common
                With .UsedRange.Font
                    .Name = "Times New Roman"
                    .Size = 11
                End With
                ' The font-size offsets below assume the layout the two helpers produce: title at
                ' StartRow, project and item lines on the next two rows, and the column-number row
                ' at StartRow + 8.
                .Cells("A" & StartRow).Font.Size = 14
                .Cells("Ay:Az".Replace("y", StartRow + 1).Replace("z", StartRow + 2)).Font.Size = 12
                With .Cells("Az:Nz".Replace("z", StartRow + 8))
                    .Font.Size = 8
                    .VerticalAlignment = SpreadsheetGear.VAlign.Center
                End With

                ' Format
                .Range("Ay:Az".Replace("y", StartRow + 9).Replace("z", Row)).HorizontalAlignment = SpreadsheetGear.HAlign.Center
                ' The data body starts at StartRow + 9, right after the three header rows. The
                ' range runs to Row and so also covers the blue caption rows.
                .Range("Dy:Dz".Replace("y", StartRow + 9).Replace("z", Row)).HorizontalAlignment = SpreadsheetGear.HAlign.Center
                ' "ExcelExport" gets comma grouping; other modes get a dot-separated pattern. The
                ' same choice is applied to F, I:J and M:N.
                .Range("Fy:Fz".Replace("y", StartRow + 9).Replace("z", Row)).NumberFormat = IIf(FillMode = "ExcelExport", "###,###,##0", "###.###.##0")
                .Range("Iy:Jz".Replace("y", StartRow + 9).Replace("z", Row)).NumberFormat = IIf(FillMode = "ExcelExport", "###,###,##0", "###.###.##0")
                .Range("My:Nz".Replace("y", StartRow + 9).Replace("z", Row)).NumberFormat = IIf(FillMode = "ExcelExport", "###,###,##0", "###.###.##0")
                .Range("Gy:Hz".Replace("y", StartRow + 9).Replace("z", Row)).NumberFormat = "##0%"
                .Range("Ly:Lz".Replace("y", StartRow + 9).Replace("z", Row)).NumberFormat = "##0%"
                ' The body borders use the same numeric border indices and line style as the
                ' header, except that index 6 gets weight 0 here instead of 1.
                With .Range("Ay:Nz".Replace("y", StartRow + 9).Replace("z", Row))
                    With .Borders(3)
                        .LineStyle = 6
                        .Weight = 1
                    End With
                    With .Borders(4)
                        .LineStyle = 6
                        .Weight = 1
                    End With
                    With .Borders(5)
                        .LineStyle = 6
                        .Weight = 1
                    End With
                    With .Borders(2)
                        .LineStyle = 6
                        .Weight = 1
                    End With
                    With .Borders(6)
                        .LineStyle = 6
                        .Weight = 0
                    End With
                    With .Borders(7)
                        .LineStyle = 6
                        .Weight = 1
                    End With
                End With
                ' The HS coefficient column E and the allowance-rate columns G:H are hidden; they
                ' still feed the formulas. EntireColumn makes the row in the address irrelevant.
                .Range("E12").EntireColumn.Hidden = True
                .Range("G12:H12").EntireColumn.Hidden = True
            End With

            ' Calculate
            WS.WorkbookSet.Calculate()

            ' Lưu lại giá trực tiếp nếu không phải Export Excel
            GiaTrucTieps.Clear()
            ' The workbook was recalculated just above, so column N holds computed numbers when it
            ' is read here; without that step the values read could be stale or empty. In
            ' "ExcelExport" mode the table stays empty after the Clear.
            If FillMode <> "ExcelExport" Then

                Dim sMSNC As String
                Dim sTenNC As String
                Dim sMSVT As String
                Dim sKey As String
                With WS
                    ' The scan starts at absolute row 10, which is the first row below the headers
                    ' when StartRow is 1, and ends at the last data row.
                    For i As Integer = 10 To Row
                        sMSVT = ToStr(.Cells("B" & i).Value, "").Trim.ToUpper
                        ' Caption rows have nothing in column B, so the blank check skips them and
                        ' keeps only item rows.
                        If sMSVT <> "" Then
                            sMSNC = ToStr(.Cells("Z" & i).Value, "").Trim.ToUpper
                            ' The key joins the upper-cased group tag, the upper-cased code, the
                            ' trimmed name and the trimmed unit, separated by AppMain.sp_iDataRow.
                            sKey = sMSNC & AppMain.sp_iDataRow & sMSVT & AppMain.sp_iDataRow & ToStr(.Cells("C" & i).Value, "").Trim & AppMain.sp_iDataRow & ToStr(.Cells("D" & i).Value, "").Trim
                            ' If a key repeats, only the first row's wage is kept.
                            If Not GiaTrucTieps.ContainsKey(sKey) Then
                                ' The value is text: the wage followed by the cell address, e.g.
                                ' "191939;N12".
                                GiaTrucTieps.Add(sKey, ToDbl(.Cells("N" & i).Value, 0) & ";N" & i)
                            End If
                        End If
                    Next
                End With
            End If

            ' PageSetup
            With WS.PageSetup
                .PaperSize = SpreadsheetGear.PaperSize.A4
                .Orientation = SpreadsheetGear.PageOrientation.Portrait

                ' The print area covers columns A to N down to the last data row. The repeated
                ' title rows 7:8 are the two column-header rows when StartRow is 1.
                .PrintArea = "$A$1:$N$" & Row
                .PrintTitleRows = "7:8"
            End With


            Return True
        Catch ex As Exception
            ' Errors are reported under this routine's name and not rethrown; callers only see the
            ' False result.
            BrameNix.mEEr.Report(ex, "mTinhGiaNC_NhanHeSo.__FillData")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the six-row title block at Row and returns with Row advanced by six, e.g. from 1 to
    ''' 7, where the column headers start. It always returns True.
    ''' </summary>
    Private Function __FillData_TieuDeBang(ByRef WS As SpreadsheetGear.IWorksheet, ByRef Row As Integer, ByRef Infos As MiraLio.EtaData.StringHash) As Boolean
        With WS
            ' Clear
            With WS.Range("Ay:Nz".Replace("y", Row).Replace("z", Row + 5))
                .Clear()
                .ClearFormats()
                .ClearContents()
            End With

            ' Data
            .Cells("A" & Row).Value = "BẢNG TÍNH LƯƠNG NHÂN CÔNG"
            ' Each title line is merged across A:N, centred and bold, so it spans the full table
            ' width.
            With WS.Range("Az:Nz".Replace("z", Row))
                .Merge()
                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                .Font.Bold = True
            End With

            ' The next two lines start with the header prefixes from Infos, followed by the
            ' project and item names; missing entries give whatever the lookup returns.
            Row += 1
            .Cells("A" & Row).Value = Infos("BeginCTHeader") & Infos("TenCT")
            With WS.Range("Az:Nz".Replace("z", Row))
                .Merge()
                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                .Font.Bold = True
            End With

            Row += 1
            .Cells("A" & Row).Value = Infos("BeginHMHeader") & Infos("TenHM")
            With WS.Range("Az:Nz".Replace("z", Row))
                .Merge()
                .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                .Font.Bold = True
            End With

            ' The fourth row of the block is left blank as a spacer before the two note rows.
            Row += 1

            Row += 1
            ' The leading apostrophe makes the spreadsheet store the note as text, so the leading
            ' dash is not read as the start of a formula.
            .Cells("A" & Row).Value = "'- CV số 315/SXD-KTXD công bố đính chính giá nhân công, giá ca máy, thiết bị thi công xây dựng phổ biến trên địa bàn tỉnh Lâm Đồng. Bảng lương nhân công xây dựng tại khu vực có mức lương tối thiểu: 730000 đồng/tháng (Nghị định số 97/2009/NĐ-CP ngày 30/10/2009 của Chính phủ)."
            With WS.Range("Az:Nz".Replace("z", Row))
                .Merge()
                .WrapText = True
            End With
            Row += 1
            .Cells("A" & Row).Value = "'- CV số 1291/TB-SXD-KTXD ngày 14/12/2011 hướng dẫn điều chỉnh dự toán xây dựng công trình trên địa bàn tỉnh Lâm Đồng áp dụng từ 01/10/2011. Khu vực có mức lương tối thiểu: 1550000 đồng/tháng (Nghị định số 70/2011/NĐ-CP ngày 22/08/2011 của Chính phủ)."
            With WS.Range("Az:Nz".Replace("z", Row))
                .Merge()
                .WrapText = True
            End With

            ' Moves Row past the last note row, so the caller continues on the row after the
            ' block.
            Row += 1
        End With

        Return True
    End Function

    ''' <summary>
    ''' Writes a two-row column header plus a row of column numbers, then advances Row by three,
    ''' e.g. from 7 to 10, the first row available for data. It always returns True.
    ''' </summary>
    Private Function __FillData_TieuDeCot(ByRef WS As SpreadsheetGear.IWorksheet, ByRef Row As Integer, ByRef Infos As MiraLio.EtaData.StringHash) As Boolean
        With WS
            .Cells("A" & Row).Value = "STT"
            .Cells("B" & Row).Value = "Mã hiệu"
            .Cells("C" & Row).Value = "Tên nhân công"
            .Cells("D" & Row).Value = "ĐVT"
            .Cells("E" & Row).Value = "HS lương"

            .Cells("F" & Row).Value = "Nhân công theo công bố"
            .Cells("F" & Row + 1).Value = "Lương TT"
            .Cells("G" & Row + 1).Value = "PC lưu động"
            .Cells("H" & Row + 1).Value = "PC khác"
            .Cells("I" & Row + 1).Value = "Lương NC"

            .Cells("J" & Row).Value = "Lương tối thiểu"
            .Cells("K" & Row).Value = "Hệ số điều chỉnh"
            .Cells("L" & Row).Value = "Khu vực"
            .Cells("M" & Row).Value = "Phụ cấp ngày công"
            .Cells("N" & Row).Value = "Lương công nhân"

            ' The loop covers column indices 0 up to the index of "N"; every column's number
            ' caption goes on the third header row.
            Dim iMaxCoV As Integer = ZentaLio.ABCHexU("N")
            For iColV As Integer = 0 To iMaxCoV
                ' Indices 5 to 8 are not merged vertically. That block has one group title merged
                ' across its first header row and separate sub-titles on its second.
                If iColV < 5 Or iColV > 8 Then
                    Dim sRangeHead As String = "[col]y:[col]z"
                    sRangeHead = sRangeHead.Replace("[col]", ZentaLio.ABCHex(iColV))
                    sRangeHead = sRangeHead.Replace("y", Row)
                    sRangeHead = sRangeHead.Replace("z", Row + 1)

                    With .Range(sRangeHead)
                        .Merge()
                        .VerticalAlignment = SpreadsheetGear.VAlign.Center
                    End With
                End If

                ' The last column's caption also shows its formula, matching the N cell formula
                ' written in the fill routine.
                If iColV = 13 Then
                    .Cells(ZentaLio.ABCHex(iColV) & (Row + 2)).Value = "[" & iColV + 1 & "]=[9]*[11]+[13]"
                Else
                    .Cells(ZentaLio.ABCHex(iColV) & (Row + 2)).Value = "[" & iColV + 1 & "]"
                End If
            Next

            ' Format
            .Range("Fz:Iz".Replace("z", Row)).Merge()
            ' Sub-titles of the grouped block are vertically centred, since they are not merged
            ' with the row above.
            .Range("Fz:Iz".Replace("z", Row + 1)).VerticalAlignment = SpreadsheetGear.VAlign.Center

            .Range("Az:Nz".Replace("z", Row + 2)).HorizontalAlignment = SpreadsheetGear.HAlign.Center
            ' All three header rows get wrapping, centring and borders, all with weight 1.
            With .Range("Ay:Nz".Replace("y", Row).Replace("z", Row + 2))
                .WrapText = True
                .HorizontalAlignment = SpreadsheetGear.HAlign.Center

                With .Borders(3)
                    .LineStyle = 6
                    .Weight = 1
                End With
                With .Borders(4)
                    .LineStyle = 6
                    .Weight = 1
                End With
                With .Borders(5)
                    .LineStyle = 6
                    .Weight = 1
                End With
                With .Borders(2)
                    .LineStyle = 6
                    .Weight = 1
                End With
                With .Borders(6)
                    .LineStyle = 6
                    .Weight = 1
                End With
                With .Borders(7)
                    .LineStyle = 6
                    .Weight = 1
                End With
            End With
            ' Only the two title rows are bolded; the column-number row keeps normal weight.
            .Range("Ay:Nz".Replace("y", Row).Replace("z", Row + 1)).Font.Bold = True
        End With

        ' Moves past the two header rows and the number row, so the caller's first data row falls
        ' directly below them.
        Row += 3

        Return True
    End Function

End Module
End Namespace
