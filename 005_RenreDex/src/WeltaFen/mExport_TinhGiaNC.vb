' Fills the "Tính giá NC" worksheet of a SpreadsheetGear workbook with one labor-price block per
' work item, then sets column visibility and page orientation for the sheet. Write_TinhGiaNC is
' the entry point. It clears TinhGiaNC_VTMap, walks the items in order and passes a single
' RowIndex by reference to a per-item writer, so each block starts where the previous one ended.
' For items marked "TT152019" it calls a writer that copies plain values; otherwise it calls a
' writer that builds price formulas and reports whether the "lương đầu vào" rules apply, and that
' writer may hand the block to a GridTinhGiaNC-based writer instead. Every writer records in
' TinhGiaNC_VTMap the sheet row of each material code it writes.
Imports ExcelChart = MiraLio.EtaCharts.EtaChart
Imports ExcelCell = MiraLio.WelroVan.Range
Imports SGWorkBook = SpreadsheetGear.Windows.Forms.WorkbookView
Imports BrameNix
Imports MiraLio
Imports MiraLio.WelroVan
Imports EtaExcels

Namespace WeltaFen
Module mExport_TinhGiaNC
    Friend TinhGiaNC_SheetVisible As Boolean
    ''' <summary>
    ''' Maps "itemIndex&gt;code", or "itemIndex&gt;code&gt;symbol" from the coefficient writer, to
    ''' the zero-based sheet row of the first row written for that key. It is cleared at the start
    ''' of each export, so it only holds rows from the current export.
    ''' </summary>
    Friend TinhGiaNC_VTMap As New Hashtable
    ''' <summary>
    ''' Column letter of the labor price in the current layout: the standard writers set it to "Q"
    ''' and the coefficient writer sets it to "N".
    ''' </summary>
    Friend TinhGiaNC_CotGiaNC As String = "Q"
    ''' <summary>
    ''' Writes one item's block from the DataTable in HMData.Datas("Data9"), starting at zero-based
    ''' row RowIndex, and leaves RowIndex on the row after the block. Table rows 0-2 are titles,
    ''' rows 3-4 hold two prices written into column Q, row 7 holds the coefficients for H:O, and
    ''' rows from 8 on are detail lines whose prices are formulas pointing back at those cells.
    ''' _ApDungTT012015 is assigned only when the Height check runs; otherwise it keeps the value
    ''' passed in. Returns False after reporting an exception.
    ''' </summary>
    Private Function Write_TinhGiaNC_HM(ByVal HMData As cHMData, ByVal WS As SpreadsheetGear.IWorksheet, ByVal iHMIndex As Integer, ByRef RowIndex As Integer _
            , ByRef _ApDungTT012015 As Boolean _
            ) As Boolean
        ' When cbTinhTPText equals this exact literal, the whole block goes to the coefficient
        ' writer instead. This call sits outside the Try and leaves _ApDungTT012015 untouched.
        If cbTinhTPText = "Lâm Đồngzzz" Then Return Write_TinhGiaNC_HM_NhanHeSo(HMData, WS, iHMIndex, RowIndex)
        Dim PCKhuVuc As Boolean = 0
        Try
            TinhGiaNC_CotGiaNC = "Q"
            Dim _CellColor As Color = Color.FromArgb(238, 238, 238)
            Dim _HeaderCellColor As Color = Color.FromArgb(200, 200, 200)
            ' Zero-based row where the block starts, and the base of every formula address below.
            ' For example, with oRowIdxGiaNC = 0 the prices land in Q4 and Q5 and the coefficients
            ' in row 8.
            Dim oRowIdxGiaNC As Integer = RowIndex
            Dim _R As ExcelCell = New ExcelCell(-1, -1)

            With WS
                Dim _StrValue As String
                With CType(HMData.Datas("Data9"), DataTable)
                    ' A missing table, or one with a single row, still advances RowIndex by one so
                    ' the next block starts after an empty row.
                    If IsNothing(HMData.Datas("Data9")) = True Then
                        RowIndex += 1
                    ElseIf .Rows.Count <= 1 Then
                        RowIndex += 1
                    Else
                        ' Column C is set to text format across as many rows as the table has,
                        ' before any values are written there.
                        WS.Range("C" & oRowIdxGiaNC + 1 & ":C" & oRowIdxGiaNC + .Rows.Count).NumberFormat = "@"
                        ' Table rows 0-2 become title lines merged across A:Q, the first at 14 pt
                        ' and the others at 11 pt. Cells(RowIndex, col) is zero-based, while the
                        ' A1 strings use RowIndex + 1.
                        For i As Integer = 0 To 2
                            _StrValue = BrameNix.Converts.ToStr(.Rows(i)("STT"), "")
                            _StrValue = CType(New ExcelCell(1, 1, _StrValue).Value, String)
                            With WS.Range("A" & RowIndex + 1 & ":Q" & RowIndex + 1)
                                .Merge()
                                .Value = _StrValue
                                .HorizontalAlignment = 2
                                With .Font
                                    .Bold = True
                                    .Size = IIf(i = 0, 14, 11)
                                End With
                            End With
                            RowIndex += 1
                        Next

                        ' Thực hiện ghi giá NHÂN CÔNG
                        For i As Integer = 3 To 4
                            ' Table rows 3 and 4 each give a label in column P and a price in Q.
                            ' The price converts with 0 as the fallback and is shaded as an input,
                            ' because the detail formulas read Q(oRowIdxGiaNC+4) and
                            ' Q(oRowIdxGiaNC+5).
                            _StrValue = BrameNix.Converts.ToStr(.Rows(i)(15), "")
                            _StrValue = CType(New ExcelCell(1, 1, _StrValue).Value, String)
                            With WS.Cells(RowIndex, 15)
                                .Value = _StrValue
                                .HorizontalAlignment = 3
                            End With

                            _StrValue = BrameNix.Converts.ToStr(.Rows(i)(16), "")
                            _StrValue = CType(New ExcelCell(1, 1, _StrValue).Value, String)
                            With WS.Cells(RowIndex, 16)
                                .Value = BrameNix.Converts.ToDbl(_StrValue, 0)
                                .Interior.Color = EnableCellColor
                                .NumberFormat = "###,###,##0"
                                SG.mSGFunctions.SetBorders(WS.Cells(RowIndex, 16), 1, 6)
                            End With

                            RowIndex += 1
                        Next

                        ' A negative Height in row 3 triggers a check of row 4's label. If the
                        ' label contains "lương đầu vào", the alternative price rules below apply,
                        ' and PCKhuVuc then follows the item's PCKhuVuc_TT012015 > 0.
                        If .Rows(3)("Height") < 0 Then
                            _StrValue = BrameNix.Converts.ToStr(.Rows(4)(15), "")
                            _ApDungTT012015 = (_StrValue.ToLower.Contains("lương đầu vào"))
                            If _ApDungTT012015 Then
                                PCKhuVuc = (MyCT.HangMucs(iHMIndex).PCKhuVuc_TT012015 > 0)
                            End If
                        End If

                        ' Blocks after the first copy the template heading rows A6:Q8 below their
                        ' prices. With oRowIdxGiaNC = 0, RowIndex is 5 here, so the first block
                        ' uses the template rows where they already are.
                        If RowIndex > 9 Then
                            WS.Range("A6:Q" & 8).Copy(WS.Range("A" & RowIndex + 1 & ":Q" & RowIndex + 3))
                        End If
                        RowIndex += 2

                        ' Table row 7 fills H:O of the coefficient row, sheet row oRowIdxGiaNC +
                        ' 8, which the HE SO and CP formulas reference.
                        For i As Integer = 7 To 14
                            _StrValue = BrameNix.Converts.ToStr(.Rows(7)(i), "")
                            _StrValue = CType(New ExcelCell(1, 1, _StrValue).Value, String)
                            With WS.Cells(RowIndex, i)
                                .Value = _StrValue
                            End With
                        Next

                        RowIndex += 1
                        Dim oPRowIdx As Integer = RowIndex
                        ' A table with no detail rows ends the block here, which skips both the
                        ' trailing blank row and the allowance header changes at the end.
                        If .Rows.Count <= 8 Then
                            Return True
                        End If

                        Dim oBlankRowsNum As Integer = 0
                        ' oBlankRowsNum moves the coefficient formulas from the first price Q(o+4)
                        ' to the second price Q(o+5). It is 1 when the first "|" field of
                        ' DatasInfos("Data9") converts to True, or when the alternative rules
                        ' apply.
                        If BrameNix.Converts.ToBool(Split(HMData.DatasInfos("Data9"), "|")(0)) Or _ApDungTT012015 Then oBlankRowsNum = 1
                        For i As Integer = 8 To .Rows.Count - 1
                            ' Rows with a positive value in column 1 are material lines and get
                            ' formulas. Other rows only put column 3 into D as a formula, in blue.
                            If BrameNix.Converts.ToInt(.Rows(i)(1)) > 0 Then
                                Dim sCodeVT As String = BrameNix.Converts.ToStr(.Rows(i)(2))
                                Dim oKey As String = iHMIndex & ">" & sCodeVT
                                ' A repeated code keeps the row of its first occurrence.
                                If Not TinhGiaNC_VTMap.ContainsKey(oKey) Then
                                    TinhGiaNC_VTMap.Add(oKey, RowIndex)
                                End If

                                ' Example with oRowIdxGiaNC = 0, oBlankRowsNum = 0 and RowIndex =
                                ' 8 (sheet row 9): G9 = F9*Q5, and each HE SO cell is the row 8
                                ' cell of the column given by ABCHex(t) times Q4. Each CP cell is
                                ' G9 times that row 8 cell, P9 = SUM(G9:O9) and Q9 =
                                ' ROUND(P9/B5;0). Columns 0-5 take the table text.
                                For t As Integer = 0 To 16
                                    Select Case t
                                        Case 6 'DON GIA
                                            _StrValue = "=F" & RowIndex + 1 & "*Q" & oRowIdxGiaNC + 5
                                            WS.Cells(RowIndex, t).Formula = _StrValue
                                        Case 7 To 10 ' HE SO
                                            _StrValue = "=" & EtaExcels.mMath.ABCHex(t) & oRowIdxGiaNC + 8 & "*Q" & oRowIdxGiaNC + 4 + oBlankRowsNum
                                            WS.Cells(RowIndex, t).Formula = _StrValue
                                        Case 11 To 14 ' CP
                                            _StrValue = "=" & "G" & RowIndex + 1 & "*" & EtaExcels.mMath.ABCHex(t) & oRowIdxGiaNC + 8
                                            WS.Cells(RowIndex, t).Formula = _StrValue
                                        Case 15 ' DON GIA AP DUNG
                                            ' Under the alternative rules, P becomes G+H when
                                            ' regional allowance applies, and otherwise F times
                                            ' the second price Q(o+5).
                                            If _ApDungTT012015 Then
                                                If PCKhuVuc Then
                                                    'Hệ số PCKV nhân vào VL và MTC ?
                                                    _StrValue = "=Gz+Hz".Replace("z", RowIndex + 1)
                                                Else
                                                    _StrValue = "=F" & RowIndex + 1 & "*Q" & oRowIdxGiaNC + 5
                                                End If
                                            Else
                                                _StrValue = "=SUM(G" & RowIndex + 1 & ":O" & RowIndex + 1 & ")"
                                            End If
                                            WS.Cells(RowIndex, t).Formula = _StrValue
                                        Case 16 ' DON GIA LAM TRON
                                            ' For the CurentHM setting "TheoGiaTBNC: TT262015",
                                            ' codes containing "CI" keep the table's value in Q.
                                            ' Every other code divides P by B5 and rounds to zero
                                            ' decimals.
                                            If CurentHM.CachTinhGiaHTNCLaiMay = "TheoGiaTBNC: TT262015" AndAlso sCodeVT.Contains("CI") Then
                                                _StrValue = BrameNix.Converts.ToStr(.Rows(i)(t), "")
                                                WS.Cells(RowIndex, t).Value = _StrValue
                                            Else
                                                _StrValue = "=ROUND(P" & RowIndex + 1 & "/B5;0)"
                                                WS.Cells(RowIndex, t).Formula = _StrValue
                                            End If
                                        Case Else
                                            _StrValue = BrameNix.Converts.ToStr(.Rows(i)(t), "")
                                            _StrValue = CType(New ExcelCell(1, 1, _StrValue).Value, String)
                                            WS.Cells(RowIndex, t).Value = _StrValue
                                    End Select
                                Next

                                ' Under the alternative rules, cost cells are cleared after being
                                ' written. With allowance, I:O is cleared, leaving G and H for P =
                                ' G+H; without it, G:O is cleared, since P then uses only F and Q.
                                If _ApDungTT012015 Then
                                    If PCKhuVuc Then
                                        WS.Range("Iz:Oz".Replace("z", RowIndex + 1)).Clear()
                                    Else
                                        WS.Range("Gz:Oz".Replace("z", RowIndex + 1)).Clear()
                                    End If
                                End If
                            Else
                                WS.Cells(RowIndex, 3).Formula = BrameNix.Converts.ToStr(.Rows(i)(3), "")
                                WS.Cells(RowIndex, 3).Font.Color = Color.Blue
                            End If
                            RowIndex += 1
                        Next

                        ' Under the alternative rules the first price row, sheet row oRowIdxGiaNC
                        ' + 4, is hidden, because oBlankRowsNum is then 1 and the coefficient
                        ' formulas read the second price.
                        If _ApDungTT012015 Then WS.Cells("A" & oRowIdxGiaNC + 4).EntireRow.Hidden = True
                        ' Formatting runs from the first detail row to the row before RowIndex. F
                        ' shows four decimals and is shaded as an input, and G:Q shows whole
                        ' numbers.
                        SG.mSGFunctions.SetBorders(WS.Range("A" & oPRowIdx + 1 & ":Q" & RowIndex), 0, 6)

                        WS.Range("B" & oPRowIdx + 1 & ":B" & RowIndex).HorizontalAlignment = 2

                        WS.Range("F" & oPRowIdx + 1 & ":F" & RowIndex).NumberFormat = "###,##0.0000"
                        WS.Range("G" & oPRowIdx + 1 & ":Q" & RowIndex).NumberFormat = "###,###,###,##0"
                        WS.Range("F" & oPRowIdx + 1 & ":F" & RowIndex).Interior.Color = EnableCellColor
                    End If
                End With

                ' With allowance, the heading over H becomes a two-row merged "Hệ số phụ cấp"
                ' label. The coefficient in H(o+8) gets as many decimals as its current text
                ' shows: "1.125" gives "###,##0.000", and text without "." gives two decimals.
                If _ApDungTT012015 Then
                    If PCKhuVuc Then
                        WS.Range("H" & oRowIdxGiaNC + 6).MergeArea.UnMerge()
                        With WS.Range("H" & oRowIdxGiaNC + 6 & ":H" & oRowIdxGiaNC + 7)
                            .ClearContents()
                            .Merge()
                            .HorizontalAlignment = 2
                            .VerticalAlignment = 1
                            .Value = "Hệ số phụ cấp"
                            .Font.Bold = True
                        End With
                        _StrValue = WS.Cells("H" & oRowIdxGiaNC + 8).Value
                        If _StrValue.Contains(".") Then
                            _StrValue = _StrValue.Substring(_StrValue.IndexOf(".") + 1)
                            _StrValue = "###,##0." & New String("0", _StrValue.Length)
                        Else : _StrValue = "###,##0.00"
                        End If
                        WS.Cells("H" & oRowIdxGiaNC + 8).NumberFormat = _StrValue
                    End If
                End If
            End With
            ' One blank row separates this block from the next.
            RowIndex += 1
            Return True

        Catch ex As Exception
            ' Errors are reported and turned into False, and RowIndex keeps whatever value it had
            ' reached.
            mEEr.Report(ex, "Write_TinhGiaNC_HM")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Writer for items marked "TT152019". It writes the same title rows and VTMap entries as the
    ''' formula writer, but detail rows from table row 4 on are copied as plain values in all 17
    ''' columns, so these blocks hold no price formulas.
    ''' </summary>
    Private Function Write_TinhGiaNC_HM(ByVal HMData As cHMData, ByVal WS As SpreadsheetGear.IWorksheet, ByVal iHMIndex As Integer, ByRef RowIndex As Integer) As Boolean
        Try
            TinhGiaNC_CotGiaNC = "Q"
            Dim _CellColor As Color = Color.FromArgb(238, 238, 238)
            Dim _HeaderCellColor As Color = Color.FromArgb(200, 200, 200)
            Dim oRowIdxGiaNC As Integer = RowIndex
            Dim _R As ExcelCell = New ExcelCell(-1, -1)

            With WS
                Dim _StrValue As String
                With CType(HMData.Datas("Data9"), DataTable)
                    If IsNothing(HMData.Datas("Data9")) = True Then
                        RowIndex += 1
                    ElseIf .Rows.Count <= 1 Then
                        RowIndex += 1
                    Else
                        WS.Range("C" & oRowIdxGiaNC + 1 & ":C" & oRowIdxGiaNC + .Rows.Count).NumberFormat = "@"
                        For i As Integer = 0 To 2
                            _StrValue = BrameNix.Converts.ToStr(.Rows(i)("STT"), "")
                            _StrValue = CType(New ExcelCell(1, 1, _StrValue).Value, String)
                            With WS.Range("A" & RowIndex + 1 & ":Q" & RowIndex + 1)
                                .Merge()
                                .Value = _StrValue
                                .HorizontalAlignment = 2
                                With .Font
                                    .Bold = True
                                    .Size = IIf(i = 0, 14, 11)
                                End With
                            End With
                            RowIndex += 1
                        Next
                        ' For the first item only, sheet rows 4 and 5 are deleted, which shifts
                        ' the rest of the template up by two rows.
                        If iHMIndex = 0 Then
                            WS.Range("A4:A5").EntireRow.Delete()
                        End If

                        ' Three rows are left between the titles and the detail rows. A table of
                        ' four rows or fewer has no detail lines and returns without the trailing
                        ' blank row.
                        RowIndex += 3
                        Dim oPRowIdx As Integer = RowIndex
                        If .Rows.Count <= 4 Then
                            Return True
                        End If

                        Dim oBlankRowsNum As Integer = 0
                        Dim csvHeightRows() As String = Split(HMData.DatasInfos("Data9"), "|")

                        For i As Integer = 4 To .Rows.Count - 1
                            If BrameNix.Converts.ToInt(.Rows(i)(1)) > 0 Then
                                Dim sCodeVT As String = BrameNix.Converts.ToStr(.Rows(i)(2))
                                Dim oKey As String = iHMIndex & ">" & sCodeVT
                                If Not TinhGiaNC_VTMap.ContainsKey(oKey) Then
                                    TinhGiaNC_VTMap.Add(oKey, RowIndex)
                                End If
                                ' Every column gets the table text after conversion through
                                ' ExcelCell, whereas the formula writer builds formulas for
                                ' columns 6-16.
                                For t As Integer = 0 To 16
                                    _StrValue = BrameNix.Converts.ToStr(.Rows(i)(t), "")
                                    _StrValue = CType(New ExcelCell(1, 1, _StrValue).Value, String)
                                    WS.Cells(RowIndex, t).Value = _StrValue
                                Next
                            Else
                                WS.Cells(RowIndex, 3).Formula = BrameNix.Converts.ToStr(.Rows(i)(3), "")
                                WS.Cells(RowIndex, 3).Font.Color = Color.Blue
                            End If
                            RowIndex += 1
                        Next

                        SG.mSGFunctions.SetBorders(WS.Range("A" & oPRowIdx + 1 & ":Q" & RowIndex), 0, 6)

                        WS.Range("B" & oPRowIdx + 1 & ":B" & RowIndex).HorizontalAlignment = 2

                        WS.Range("F" & oPRowIdx + 1 & ":F" & RowIndex).NumberFormat = "###,##0.0000"
                        WS.Range("G" & oPRowIdx + 1 & ":Q" & RowIndex).NumberFormat = "###,###,###,##0"
                        WS.Range("F" & oPRowIdx + 1 & ":F" & RowIndex).Interior.Color = EnableCellColor
                    End If
                End With
            End With

            RowIndex += 1
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "Write_TinhGiaNC_HM")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Needs a "Tính giá NC" sheet in the active workbook, and item data in the same order as
    ''' MyCT.HangMucs, because both are indexed by i_HM. Returns False if the sheet is missing or an
    ''' exception is reported.
    ''' </summary>
    Friend Function Write_TinhGiaNC(ByVal HMDatas As cHMData(), ByRef WBV As SGWorkBook) As Boolean
        Try
            TinhGiaNC_VTMap.Clear()
            Dim WS As SpreadsheetGear.IWorksheet
            ' Write Tinh Gia NC
            WS = WBV.ActiveWorkbook.Worksheets("Tính giá NC")
            If IsNothing(WS) Then Return False
            Dim RowIndex As Integer = 0
            WS.UsedRange.Font.Name = AppMain.DefaultFontName
            With WS
                ' B5 is the divisor in the rounded price formulas, and H8:O8 are the coefficient
                ' inputs of the first block.
                .Cells("B5").Value = 26
                .Range("H8:O8").Interior.Color = EnableCellColor

            End With
            Dim DonGia() As String
            Dim iDonGia() As Integer
            Dim Temp_iDonGia() As Integer = Nothing
            Dim oDangAPDUNG As Boolean = False
            Dim oCSVDangAPDUNG As String = ""
            Dim PCKhuVuc As Boolean = False

            Dim LoadTT152019 As Boolean = False
            ' Items marked "TT152019" go to the value writer. All others go to the formula writer,
            ' whose flag is appended to oCSVDangAPDUNG as ";True" or ";False"; the same flag
            ' variable is passed to every call.
            For i_HM As Integer = 0 To HMDatas.Length - 1
                If MyCT.HangMucs(i_HM).VanBanTinhGiaNC = "TT152019" Then
                    Write_TinhGiaNC_HM(HMDatas(i_HM), WS, i_HM, RowIndex)
                    LoadTT152019 = True
                Else
                    If Write_TinhGiaNC_HM(HMDatas(i_HM), WS, i_HM, RowIndex, oDangAPDUNG) Then
                    End If
                    oCSVDangAPDUNG &= ";" & oDangAPDUNG.ToString
                    PCKhuVuc = PCKhuVuc Or (MyCT.HangMucs(i_HM).PCKhuVuc_TT012015 > 0)

                    ' The second "|" field of DatasInfos("Data9") lists column widths separated by
                    ' commas. The first list is kept, and each later list overwrites only positive
                    ' widths within the first list's length. For example, 100,0,50 followed by
                    ' 0,80 gives 100,80,50.
                    DonGia = Split(HMDatas(i_HM).DatasInfos("Data9"), "|")
                    If DonGia.Length >= 2 Then
                        iDonGia = BrameNix.Converts.Str2IntArray(DonGia(1), ",")
                        If Temp_iDonGia Is Nothing Then
                            Temp_iDonGia = iDonGia
                        Else
                            If iDonGia Is Nothing Then Continue For
                            For i As Integer = 0 To Temp_iDonGia.Length - 1
                                If i < iDonGia.Length AndAlso iDonGia(i) > 0 Then Temp_iDonGia(i) = iDonGia(i)
                            Next
                        End If
                    End If
                End If
            Next
            ' If any item used the value writer, only the first item's width list decides which
            ' columns are hidden (width 0 or less). The visibility and orientation steps below are
            ' then skipped.
            If LoadTT152019 Then
                DonGia = Split(HMDatas(0).DatasInfos("Data9"), "|")
                If DonGia.Length >= 2 Then
                    Temp_iDonGia = BrameNix.Converts.Str2IntArray(DonGia(1), ",")
                    If IsNothing(Temp_iDonGia) = False Then
                        With WS
                            For i As Integer = 0 To Temp_iDonGia.Length - 1
                                If Temp_iDonGia(i) <= 0 Then
                                    .Cells(6, i).EntireColumn.Hidden = True
                                End If
                            Next
                        End With
                    End If
                End If
                Return True
            End If

            ' If at least one formula-written item reported False, columns with a positive merged
            ' width are shown. Those that were hidden or had zero width get width / 7.06, so 353
            ' gives 50; columns without a positive width are hidden.
            If oCSVDangAPDUNG.Contains("False") Then
                If Not IsNothing(Temp_iDonGia) Then
                    With WS
                        For i As Integer = 0 To Temp_iDonGia.Length - 1
                            If Temp_iDonGia(i) > 0 Then

                                If .Cells(6, i).EntireColumn.ColumnWidth <= 0 Or .Cells(6, i).EntireColumn.Hidden Then
                                    .Cells(6, i).EntireColumn.Hidden = False
                                    .Cells(6, i).EntireColumn.ColumnWidth = Temp_iDonGia(i) / 7.06
                                End If
                            Else
                                .Cells(6, i).EntireColumn.Hidden = True
                            End If
                        Next
                    End With
                End If
            Else
                ' Otherwise G:O is hidden. G:H are shown again and autofitted when any item has
                ' regional allowance, matching the G and H cells those items keep.
                With WS
                    .Range("G12:O12").EntireColumn.Hidden = True
                    If PCKhuVuc Then
                        With .Range("G12:H12").EntireColumn
                            .Hidden = False
                            .AutoFit()
                        End With
                    End If
                End With
            End If

            ' Landscape only when no formula-written item reported False and none has allowance;
            ' otherwise portrait.
            If oCSVDangAPDUNG.Contains("False") Then
                WS.PageSetup.Orientation = SpreadsheetGear.PageOrientation.Portrait
            ElseIf PCKhuVuc Then
                WS.PageSetup.Orientation = SpreadsheetGear.PageOrientation.Portrait
            Else : WS.PageSetup.Orientation = SpreadsheetGear.PageOrientation.Landscape
            End If

            Return True
        Catch ex As Exception
            mEEr.Report(ex, "mExport_GiaVL.Write_TinhGiaNC")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Coefficient writer. Data9 here is a string split by ConstDefinition.sp_oDataRow, and it must
    ''' give exactly two parts, a StringHash of settings and the labor list; any other count exits
    ''' at once with the default False. GridTinhGiaNC lays out the block itself in "ExcelExport"
    ''' mode and reports its last row under "LastRow".
    ''' </summary>
    Private Function Write_TinhGiaNC_HM_NhanHeSo(ByVal HMData As cHMData, ByVal WS As SpreadsheetGear.IWorksheet, ByVal iHMIndex As Integer, ByRef RowIndex As Integer) As Boolean
        TinhGiaNC_CotGiaNC = "N"

        Dim csvTemp() = Split(HMData.Datas("Data9"), ConstDefinition.sp_oDataRow)
        csvTemp = csvTemp
        If csvTemp.Length <> 2 Then Exit Function


        Dim oPInfos As New MiraLio.EtaData.StringHash(csvTemp(0))
        Dim oTenVTs As New Hashtable
        With New Telraren.TinhGiaNC.GridTinhGiaNC
            Dim oRowIdxGiaNC As Integer = RowIndex
            .Infos = oPInfos : .NCs_FromString(csvTemp(1))
            .Infos.Item("FillMode", , True) = "ExcelExport"
            .FilData(WS, oRowIdxGiaNC, .NCXayLaps, .NCLaiMays, .Infos, oTenVTs)
            Dim iLastRowDG As Integer = CInt(.Infos.Item("LastRow", , True))
            ' From sheet row oRowIdxGiaNC + 8 to LastRow, each row with both a symbol in Z and a
            ' code in B, trimmed and upper-cased, is recorded as "itemIndex>code>symbol". i - 1
            ' turns the one-based sheet row into the zero-based index the other writers store.
            For i As Integer = oRowIdxGiaNC + 8 To iLastRowDG
                Dim sKyHieuHE As String = BrameNix.Converts.ToStr(WS.Cells("Z" & CStr(i)).Value).Trim.ToUpper
                If sKyHieuHE = "" Then Continue For
                Dim iCodeVT As String = BrameNix.Converts.ToStr(WS.Cells("B" & CStr(i)).Value).Trim.ToUpper
                If iCodeVT = "" Then Continue For

                Dim oKey As String = iHMIndex & ">" & iCodeVT & ">" & sKyHieuHE
                If Not TinhGiaNC_VTMap.ContainsKey(oKey) Then
                    TinhGiaNC_VTMap.Add(oKey, i - 1)
                End If
            Next
        End With
    End Function
End Module
End Namespace
