' Fills the worksheet "Cước TC" with per-item manual-haulage blocks, then indexes the written rows
' so other code can find a material's row. For each item, Write_CuocTC calls Write_CuocTC_HM,
' which stores the item's total column and dispatches on its SheetType. It hands the sheet and the
' running row to a region writer, or copies a sheet from a separate workbook through
' Write_CuocOto_HM2. Afterwards Write_CuocTC scans the sheet and, using the recorded owner of each
' row, fills CuocTC_VTMap. CuocTC_Find searches that map, so it must run after Write_CuocTC.
Imports System.Collections.Generic
Imports EtaGlobalVariable
Imports EtaGlobalVariable.IOKC
Imports MiraLio.EtaData
Imports BrameNix
Imports SpreadsheetGear
Imports FenveVia
Imports FenveVia.Compression.CompressFuns

Namespace ExportExcel_QT
Module mExport_CuocTC
    ''' <summary>
    ''' Filled only by the scan in Write_CuocTC. Each key is the item index, columns 2 to 4 and the
    ''' rounded total, joined by sp_iDataRow; each value is the sheet row.
    ''' </summary>
    Friend CuocTC_VTMap As New Hashtable
    ''' <summary>
    ''' Item index to its total column letters; a later write for the same index replaces the
    ''' earlier one.
    ''' </summary>
    Friend CuocTC_CotTongCuoc As New Hashtable

    ''' <summary>
    ''' Returns the sheet row of the chosen key, or -1. Unlike CuocSong_Find, iHMIndex is input
    ''' only, and prices within 1 can match at first.
    ''' </summary>
    Friend Function CuocTC_Find(ByVal iHMIndex As Integer, _
                            ByVal MSVT As String, ByVal TenVT As String, ByVal DVTinh As String, Optional ByVal GiaCuoc As Double = -1) As Integer
        If CuocTC_VTMap Is Nothing Then Return -1
        If CuocTC_VTMap.Count = 0 Then Return -1

        Dim KeyArr(CuocTC_VTMap.Count - 1) As String


        CuocTC_VTMap.Keys.CopyTo(KeyArr, 0)

        ' Whole-field, case-insensitive tests on the code, name and unit fields.
        If MSVT <> "" Then _
            KeyArr = Filter(KeyArr, ConstDefinition.sp_iDataRow & MSVT & ConstDefinition.sp_iDataRow, True, CompareMethod.Text)
        If TenVT <> "" Then _
            KeyArr = Filter(KeyArr, ConstDefinition.sp_iDataRow & TenVT & ConstDefinition.sp_iDataRow, True, CompareMethod.Text)
        If DVTinh <> "" Then _
            KeyArr = Filter(KeyArr, ConstDefinition.sp_iDataRow & DVTinh & ConstDefinition.sp_iDataRow, True, CompareMethod.Text)

        ' Blanks keys whose price is 1 or more away; for example, GiaCuoc 100.4 keeps 100 and
        ' blanks 101.5. Blanked entries stay in the array until a later Filter, so the length test
        ' below still counts them.
        If GiaCuoc <> -1 Then
            If KeyArr.Length > 0 Then
                Dim KeyArrVals() As String
                Dim i As Integer
                For i = 0 To KeyArr.Length - 1
                    KeyArrVals = Split(KeyArr(i), ConstDefinition.sp_iDataRow)
                    If KeyArrVals.Length >= 5 Then
                        If Math.Abs(Converts.ToDbl(KeyArrVals(4), 0) - GiaCuoc) >= 1 Then
                            KeyArr(i) = ""
                        End If
                    End If
                Next
            End If
        End If

        ' Only reached when the text filters removed every key: it starts again from all keys,
        ' keeps prices within 1 inclusive, and ignores code, name and unit.
        If KeyArr.Length = 0 Then
            ReDim KeyArr(CuocTC_VTMap.Count - 1)
            CuocTC_VTMap.Keys.CopyTo(KeyArr, 0)
            Dim i As Integer
            For i = 0 To KeyArr.Length - 1
                Dim KeyArrVals() As String = Split(KeyArr(i), ConstDefinition.sp_iDataRow)
                If KeyArrVals.Length >= 5 Then
                    If Math.Abs(Converts.ToDbl(KeyArrVals(4), 0) - GiaCuoc) > 1 Then
                        KeyArr(i) = ""
                    End If
                End If
            Next
            KeyArr = Filter(KeyArr, ConstDefinition.sp_iDataRow, True, CompareMethod.Text)
        End If

        If KeyArr.Length = 0 Then
            Return -1
        ElseIf KeyArr.Length = 1 AndAlso KeyArr(0) <> "" Then
            Return CuocTC_VTMap.Item(KeyArr(0))
        Else

            Dim KeyArrVals() As String
            Dim i As Integer
            ' This comparison is exact, so 100.4 now rejects a stored 100.
            For i = 0 To KeyArr.Length - 1
                KeyArrVals = Split(KeyArr(i), ConstDefinition.sp_iDataRow)
                If KeyArrVals.Length >= 5 AndAlso GiaCuoc <> -1 Then
                    If Converts.ToDbl(KeyArrVals(4), 0) <> GiaCuoc Then
                        KeyArr(i) = ""
                    End If
                End If
            Next
            KeyArr = Filter(KeyArr, ConstDefinition.sp_iDataRow, True, CompareMethod.Text)
            If KeyArr.Length = 0 Then
                Return -1
            ElseIf KeyArr.Length = 1 Then
                Return CuocTC_VTMap.Item(KeyArr(0))
            Else
                ' Kept as the answer if the index filter below removes everything.
                Dim tHM As String = KeyArr(0)
                If iHMIndex >= 0 Then _
                    KeyArr = Filter(KeyArr, iHMIndex & ConstDefinition.sp_iDataRow, True, CompareMethod.Text)
                If KeyArr.Length = 0 Then
                    Return CuocTC_VTMap.Item(tHM)
                ElseIf KeyArr.Length = 1 Then
                    Return CuocTC_VTMap.Item(KeyArr(0))

                Else

                    Dim tHM2 As String = ""
                    Dim v As Integer = -1
                    ' The index must start the key and the rounded price must end it. Overwritten
                    ' keys then face the separator Filter that follows.
                    For i = 0 To KeyArr.Length - 1
                        If iHMIndex >= 0 Then
                            If Not KeyArr(i).StartsWith(iHMIndex & ConstDefinition.sp_iDataRow) Then _
                                    KeyArr(i) = "AAAAAAAAAAAAA"
                        End If

                        If GiaCuoc <> -1 Then
                            If Not KeyArr(i).EndsWith(ConstDefinition.sp_iDataRow & MiraLio.EtaMath.mMath.Round(GiaCuoc, 2)) Then _
                                    KeyArr(i) = "AAAAAAAAAAAAA"
                        End If

                    Next
                    KeyArr = Filter(KeyArr, ConstDefinition.sp_iDataRow, True, CompareMethod.Text)
                    If KeyArr.Length = 0 Then
                        Return -1
                    End If
                    '' Hàm bị lỗi (Chỉ lấy đường phía trên nhất)
                    Return CuocTC_VTMap.Item(KeyArr(0))
                End If


            End If
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Returns False for null data, data whose GridGiaVL info lacks "CuocVC", the cCuocTC442 and
    ''' unknown types, and exceptions. The region writers get RowIndex by reference plus the shared
    ''' map.
    ''' </summary>
    Private Function Write_CuocTC_HM(ByVal HMData As cHMData, ByVal WS As IWorksheet, _
                                              ByRef RowIndex As Integer, _
                                              ByVal iHMIndex As Integer) As Boolean
        Try
            If HMData Is Nothing Then Return False
            If Not Converts.ToStr(HMData.DatasInfos("GridGiaVL")).Contains("CuocVC") Then Return False

            Dim rRowHead As Color = Color.FromArgb(238, 238, 238)
            Dim rRowHead2 As Color = Color.FromArgb(200, 200, 200)

            Dim GridGIaVL As DataTable = HMData.Datas("GridCuocBo")
            Dim StrHash As New StringHash(DeCompressString(CStr(HMData.DatasInfos("GridCuocBo")), ""))

            ' Only the text after the last dot counts; for example, "x.cCuocTC_LaoCai" gives
            ' "cCuocTC_LaoCai".
            Dim SheetType As String = StrHash.Item("SheetType")
            Dim SheetTypes() As String = Split(SheetType, ".")
            SheetType = SheetTypes(SheetTypes.Length - 1)

            If iHMIndex = 2 Then
                iHMIndex = iHMIndex

            End If
            ' This is stored before the type dispatch, so 442 and unknown types still leave a
            ' column entry for the scan in Write_CuocTC.
            If Not CuocTC_CotTongCuoc.ContainsKey(iHMIndex) Then
                CuocTC_CotTongCuoc.Add(iHMIndex, StrHash.Item("CotTongCuoc"))
            Else
                CuocTC_CotTongCuoc.Item(iHMIndex) = StrHash.Item("CotTongCuoc")
            End If

            ' A missing type defaults to 588, and comparing lowercased strings makes the match
            ' case-insensitive.
            If String.IsNullOrEmpty(SheetType) Then SheetType = "cCuocTC588"
            Select Case SheetType.ToLower
                Case "cCuocTC442".ToLower
                    Return False
                Case "cCuocTC_DongThap".ToLower
                    Return RenreDex.WeltaFen.exCuocTC.exCuocTC_DongThap.Write_CuocTC_DongThap_HM(HMData, WS, RowIndex, CuocTC_VTMap, iHMIndex)
                Case "cCuocTC_DienBien".ToLower
                    Return RenreDex.WeltaFen.exCuocTC.exCuocTC_DienBien.Write_CuocTC_DienBien_HM(HMData, WS, RowIndex, CuocTC_VTMap, iHMIndex)
                Case "cCuocTC_LaoCai".ToLower
                    Return RenreDex.WeltaFen.exCuocTC.exCuocTC_LaoCai.Write_CuocTC_LaoCai_HM(HMData, WS, RowIndex, CuocTC_VTMap, iHMIndex)
                Case "cCuocTC_1778".ToLower
                    Return RenreDex.WeltaFen.exCuocTC.exCuocTC_1778.Write_CuocTC_1778_HM(HMData, WS, RowIndex, CuocTC_VTMap, iHMIndex)
                Case "cCuocTC588".ToLower
                    ' The 588 layout comes from a workbook held in AppMain.MyCT.ExcelAdditions
                    ' under "HM.<index>.CuocTC588WB". It is copied as a separate sheet, and no
                    ' rows are written to WS. If the workbook is absent, nothing happens.
                    Dim WB As IWorkbook = AppMain.MyCT.ExcelAdditions("HM." & iHMIndex & ".CuocTC588WB")

                    If WB IsNot Nothing Then
                        Dim exWB As IWorkbook = WS.Workbook
                        Write_CuocOto_HM2(exWB, WB, iHMIndex)
                    End If

                Case Else
                    Return False
            End Select


        Catch ex As Exception
            mEEr.Report(ex, "Write_CuocTC_HM")
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Copies sheet "CuocVanChuyenTC" of wbTHKP into exWB as "Cước thủ công 588 (&lt;index&gt;)".
    ''' Returns False only when mExport_CuocOto.CopySheetWB2WB does.
    ''' </summary>
    Friend Function Write_CuocOto_HM2(ByRef exWB As IWorkbook, _
                                              ByVal wbTHKP As IWorkbook, _
                                              ByVal iHMIndex As Integer) As Boolean
        Dim Sheets = exWB.Worksheets
        Dim SheetName As String = "CuocVanChuyenTC"
        Dim TargetSheetName As String = String.Format("Cước thủ công 588 ({0})", iHMIndex)


        Dim exWS As IWorksheet = exWB.Worksheets(TargetSheetName)
        ' Deleting any earlier copy first frees the target name for the copy.
        If exWS IsNot Nothing Then exWS.Delete()


        exWS = wbTHKP.Worksheets(SheetName)
        ' Colours the source tab yellow before the copy.
        exWS.Tab.Color = Color.Yellow
        exWS = Nothing
        If Not mExport_CuocOto.CopySheetWB2WB(SheetName, TargetSheetName, wbTHKP, exWB, True) Then
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Returns False if the sheet is missing or an exception occurs; per-item failures are reported
    ''' inside Write_CuocTC_HM.
    ''' </summary>
    Friend Function Write_CuocTC(ByVal HMDatas() As cHMData, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        Try
            ' Rebuilt from scratch so CuocTC_Find sees only this export.
            CuocTC_VTMap.Clear()
            CuocTC_CotTongCuoc.Clear()
            Dim WS As IWorksheet = WBV.ActiveWorkbook.Worksheets("Cước TC")
            If WS Is Nothing Then Return False

            Dim iRow As Integer = 0

            Dim i As Integer
            ' The item that wrote each row of the sheet (an item with no manual haulage writes none).
            Dim HMOfRow As New List(Of Integer)

            For i = 0 To HMDatas.Length - 1
                Write_CuocTC_HM(HMDatas(i), WS, iRow, i)
                ' Grows the list to iRow entries, filling each new one with i. For example, item 0
                ' ending at row 10, item 1 writing nothing and item 2 ending at 25 give entries 0
                ' to 9 = 0 and 10 to 24 = 2.
                Do While HMOfRow.Count < iRow : HMOfRow.Add(i) : Loop
            Next


            '' Xác định số đơn giá

            Dim ItemName As String = ""

            Dim NumOfCot As Integer = -1
            ' Starts with item 0's total column, converted by mMath.ABCHexU into the number used
            ' as a column index below.
            Dim CotTongCuoc As Integer = mMath.ABCHexU(CType(CuocTC_CotTongCuoc.Item(0), String))

            Dim i2 As Integer
            ' A 1 in column 1 starts a new item block (a text there, a heading or an item's title,
            ' counts as no number). The block takes the index of the item that wrote its row, and
            ' that item's stored column.
            For i2 = 5 To iRow
                Dim wsTemp As IWorksheet = WS
                Dim tID As Integer
                ' A non-numeric cell reads as 0.
                tID = Converts.ToDbl(wsTemp.Cells(i2, 1).Value, 0)

                If tID = 1 Then
                    NumOfCot = HMOfRow(i2)
                    CotTongCuoc = mMath.ABCHexU(CType(CuocTC_CotTongCuoc.Item(NumOfCot), String))
                End If

                ' Rows before the first block use item 0's column and an index field of -1.
                If CotTongCuoc > 0 Then
                    ' If column 2 is blank, the previous row's key is kept, so ContainsKey skips
                    ' that row. The total is rounded to two decimals, so 1250.456 is stored as
                    ' 1250.46, matching the rounded price CuocTC_Find compares.
                    If Converts.ToStr(wsTemp.Cells(i2, 2).Value, "") <> "" Then
                        ItemName = NumOfCot & ConstDefinition.sp_iDataRow & wsTemp.Cells(i2, 2).Value & ConstDefinition.sp_iDataRow & wsTemp.Cells(i2, 3).Value & _
                            ConstDefinition.sp_iDataRow & wsTemp.Cells(i2, 4).Value & ConstDefinition.sp_iDataRow & Converts.ToStr(MiraLio.EtaMath.mMath.Round(Converts.ToDbl(wsTemp.Cells(i2, CotTongCuoc).Value, 0), 2), "")
                    End If
                    ' For duplicate keys, the first row wins; the stored row number is what
                    ' CuocTC_Find returns.
                    If Not CuocTC_VTMap.ContainsKey(ItemName) Then _
                        CuocTC_VTMap.Add(ItemName, i2)
                End If
                wsTemp = Nothing
            Next

            WS.UsedRange.Font.Name = AppMain.DefaultFontName

            Return True

        Catch ex As Exception
            mEEr.Report(ex, "mExport_GiaVL.Write_CuocTC")
            Return False
        End Try
    End Function


End Module
End Namespace
