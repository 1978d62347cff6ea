' Fills the worksheet "Cước sông" with one block per item of a cHMData array, and lets other code
' look up a material's entry in it. Write_CuocSong clears both shared Hashtables. It then passes
' each item, with its array index, to Write_CuocSong_HM. That method records the item's total
' column in CuocSong_CotTongCuoc and hands the sheet, the running row and CuocSong_VTMap to the
' exCuocSong writer. CuocSong_Find reads each map key as fields joined by
' ConstDefinition.sp_iDataRow, with the item index first and the price fifth. It therefore only
' sees what the last Write_CuocSong call stored.
Imports System.Collections.Generic
Imports EtaGlobalVariable
Imports EtaGlobalVariable.IOKC
Imports MiraLio.EtaData
Imports BrameNix
Imports SpreadsheetGear
Imports FenveVia
Imports FenveVia.Compression.CompressFuns

Namespace ExportExcel_QT
Module mExport_CuocSong
    ''' <summary>
    ''' Keys are searched by CuocSong_Find and filled only through the exCuocSong writer call; the
    ''' value of the single surviving key is what CuocSong_Find returns.
    ''' </summary>
    Friend CuocSong_VTMap As New Hashtable
    ''' <summary>
    ''' Maps an item index to that item's total column text; Write_CuocSong picks the largest one as
    ''' the last print column.
    ''' </summary>
    Friend CuocSong_CotTongCuoc As New Hashtable

    ''' <summary>
    ''' Returns the map value of the one key that survives the filters, or -1. On success iHMIndex
    ''' is overwritten with the index from that key. A non-negative iHMIndex passed in only matters
    ''' when several keys remain after the price check.
    ''' </summary>
    Friend Function CuocSong_Find(ByRef iHMIndex As Integer, _
                            ByVal MSVT As String, ByVal TenVT As String, ByVal DVTinh As String, Optional ByVal GiaCuoc As Double = -1) As Integer
        If CuocSong_VTMap Is Nothing Then Return -1
        If CuocSong_VTMap.Count = 0 Then Return -1

        Dim KeyArr(CuocSong_VTMap.Count - 1) As String
        Dim HMIndexVal As Integer = -1
        Dim iVTGridRowIdx As Integer = -1
        Dim IdxKey As String

        CuocSong_VTMap.Keys.CopyTo(KeyArr, 0)
        If MSVT = "04513" Then
            MSVT = MSVT
        End If
        ' Each non-empty text must appear as a whole field between two separators,
        ' case-insensitively. It can therefore match the code, name or unit field, but not the
        ' leading index or the trailing price.
        If MSVT <> "" Then _
            KeyArr = Filter(KeyArr, ConstDefinition.sp_iDataRow & MSVT & ConstDefinition.sp_iDataRow, True, CompareMethod.Text)
        If TenVT <> "" Then _
            KeyArr = Filter(KeyArr, ConstDefinition.sp_iDataRow & TenVT & ConstDefinition.sp_iDataRow, True, CompareMethod.Text)
        If DVTinh <> "" Then _
            KeyArr = Filter(KeyArr, ConstDefinition.sp_iDataRow & DVTinh & ConstDefinition.sp_iDataRow, True, CompareMethod.Text)


        If KeyArr.Length = 0 Then
            Return -1
        ElseIf KeyArr.Length = 1 Then
            ' With one candidate left, the price is not checked, even when GiaCuoc is given.
            Dim KeyArrVals() As String
            KeyArrVals = Split(KeyArr(0), ConstDefinition.sp_iDataRow)
            iHMIndex = Converts.ToInt(KeyArrVals(0))
            Return CuocSong_VTMap.Item(KeyArr(0))
        ElseIf KeyArr.Length > 1 Then
            If GiaCuoc <> -1 Then
                If KeyArr.Length > 0 Then _
                    KeyArr = Filter(KeyArr, ConstDefinition.sp_iDataRow & MiraLio.EtaMath.mMath.Round(GiaCuoc, 2), True, CompareMethod.Text)
            End If
            If KeyArr.Length = 0 Then
                Return -1
            ElseIf KeyArr.Length = 1 Then
                Dim KeyArrVals() As String
                KeyArrVals = Split(KeyArr(0), ConstDefinition.sp_iDataRow)
                ' Example: GiaCuoc 12.5 against a stored 12.55 compares 12.5 with 12.55 and
                ' returns -1.
                If GiaCuoc <> -1 AndAlso MiraLio.EtaMath.mMath.Round(Converts.ToDbl(KeyArrVals(4), 0), 2) <> MiraLio.EtaMath.mMath.Round(GiaCuoc, 2) Then Return -1
                iHMIndex = Converts.ToInt(KeyArrVals(0))
                Return CuocSong_VTMap.Item(KeyArr(0))
            ElseIf KeyArr.Length > 1 Then

                Dim i As Integer
                Dim KeyArrVals() As String

                ' Blanks every key whose rounded price differs; with GiaCuoc left at -1 no key is
                ' touched.
                For i = 0 To KeyArr.Length - 1
                    If GiaCuoc <> -1 Then
                        KeyArrVals = Split(KeyArr(i), ConstDefinition.sp_iDataRow)
                        If MiraLio.EtaMath.mMath.Round(Converts.ToDbl(KeyArrVals(4), 0), 2) <> MiraLio.EtaMath.mMath.Round(GiaCuoc, 2) Then _
                            KeyArr(i) = ""
                    End If
                Next
                ' Drops the blanked entries before counting again.
                KeyArr = Filter(KeyArr, ConstDefinition.sp_iDataRow, True, CompareMethod.Text)

                If KeyArr.Length = 0 Then
                    Return -1
                ElseIf KeyArr.Length = 1 Then
                    KeyArrVals = Split(KeyArr(0), ConstDefinition.sp_iDataRow)
                    iHMIndex = Converts.ToInt(KeyArrVals(0))
                    Return CuocSong_VTMap.Item(KeyArr(0))
                ElseIf KeyArr.Length > 1 Then

                    ' This is also a substring test, so index 1 keeps keys beginning with 11; a
                    ' single survivor is rechecked with StartsWith.
                    If iHMIndex >= 0 Then _
                        KeyArr = Filter(KeyArr, iHMIndex & ConstDefinition.sp_iDataRow, True, CompareMethod.Text)
                    If KeyArr.Length = 0 Then
                        Return -1
                    ElseIf KeyArr.Length = 1 Then
                        If iHMIndex >= 0 AndAlso Not KeyArr(0).StartsWith(iHMIndex & ConstDefinition.sp_iDataRow) Then Return -1
                        KeyArrVals = Split(KeyArr(0), ConstDefinition.sp_iDataRow)
                        iHMIndex = Converts.ToInt(KeyArrVals(0))
                        Return CuocSong_VTMap.Item(KeyArr(0))
                    Else
                        Dim tHM As String = ""
                        Dim v As Integer = -1
                        ' Stricter pass: the index must start the key and the rounded price must
                        ' end it. Overwritten keys then face the separator Filter after the loop,
                        ' which keeps only keys containing the separator.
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

                        KeyArrVals = Split(KeyArr(0), ConstDefinition.sp_iDataRow)
                        iHMIndex = Converts.ToInt(KeyArrVals(0))
                        Return CuocSong_VTMap.Item(KeyArr(0))
                    End If
                End If
            End If
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Items that are null, or whose GridGiaVL info lacks "CuocVC", write nothing and leave
    ''' RowIndex as it was.
    ''' </summary>
    Private Function Write_CuocSong_HM(ByVal HMData As cHMData, ByVal WS As IWorksheet, _
                                              ByRef RowIndex As Integer, _
                                              ByVal iHMIndex As Integer) As Boolean
        Try
            If HMData Is Nothing Then Return False
            If Not Converts.ToStr(HMData.DatasInfos("GridGiaVL")).Contains("CuocVC") Then Return False

            Dim rRowHead As Color = Color.FromArgb(238, 238, 238)
            Dim rRowHead2 As Color = Color.FromArgb(200, 200, 200)

            Dim GridGIaVL As DataTable = HMData.Datas("GridCuocSong")
            ' The item's settings arrive as a compressed string, which is parsed into a
            ' StringHash.
            Dim StrHash As New StringHash(DeCompressString(CStr(HMData.DatasInfos("GridCuocSong")), ""))
            Dim SheetTypes() As String = Split(StrHash.Item("SheetType"), ".")
            Dim SheetType As String = SheetTypes(SheetTypes.Length - 1)
            ' Add throws on a repeated index. Write_CuocSong clears the table first and passes
            ' distinct indexes. If an exception occurs here, it is reported and the writer call is
            ' skipped.
            CuocSong_CotTongCuoc.Add(iHMIndex, StrHash.Item("CotTongCuoc"))

            ' The writer receives RowIndex by reference along with the shared map; this is the
            ' only place where CuocSong_VTMap gets filled.
            RenreDex.WeltaFen.exCuocSong.exCuocSong.Write_CuocSong_HM(HMData, WS, RowIndex, CuocSong_VTMap, iHMIndex)

        Catch ex As Exception
            mEEr.Report(ex, "Write_CuocSong_HM")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns False if the sheet is missing or a step throws. A failure in one item is reported
    ''' inside Write_CuocSong_HM, and the loop moves on.
    ''' </summary>
    Friend Function Write_CuocSong(ByVal HMDatas() As cHMData, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        Try
            ' Clearing first makes both maps describe only this export, which CuocSong_Find relies
            ' on.
            CuocSong_VTMap.Clear()
            CuocSong_CotTongCuoc.Clear()
            Dim WS As IWorksheet = WBV.ActiveWorkbook.Worksheets("Cước sông")
            If WS Is Nothing Then Return False


            ' Running row shared by all items through ByRef; it is read afterwards to bound the
            ' wrapped range.
            Dim iRow As Integer = 0

            Dim i As Integer

            For i = 0 To HMDatas.Length - 1
                ' The array index is passed as the item index.
                Write_CuocSong_HM(HMDatas(i), WS, iRow, i)
            Next

            Dim CotIdx As String = "P"

            If CuocSong_CotTongCuoc.Count > 0 Then
                Dim strVs(CuocSong_CotTongCuoc.Count - 1) As String
                CuocSong_CotTongCuoc.Values.CopyTo(strVs, 0)
                ' The largest by string order becomes the last print column, e.g. "P" beats "N" ("" of
                ' an item that kept no sheet leaves "P").
                Array.Sort(strVs)
                If strVs(strVs.Length - 1) <> "" Then CotIdx = strVs(strVs.Length - 1)
            End If

            ' Hides column A and applies the default font to everything written.
            WS.Range("A4:A5").EntireColumn.Hidden = True
            WS.UsedRange.Font.Name = AppMain.DefaultFontName
            WS.Range("B7:B7").EntireColumn.AutoFit()
            WS.Range("C7:C7").EntireColumn.AutoFit()
            ' Column C is autofitted, then widened to at least 7 if narrower.
            If WS.Range("C7:C7").EntireColumn.ColumnWidth < 7 Then _
                    WS.Range("C7:C7").EntireColumn.ColumnWidth = 7
            WS.Range("D7:D7").EntireColumn.AutoFit()
            WS.Range("E7:E7").EntireColumn.AutoFit()
            WS.Range("G7:G7").EntireColumn.AutoFit()
            WS.Range("F7:F7").EntireColumn.ColumnWidth = 6.1
            WS.Range("J7:J7").EntireColumn.ColumnWidth = 6.1
            WS.Range("K7:K7").EntireColumn.ColumnWidth = 6.1
            WS.Range("M7:M7").EntireColumn.ColumnWidth = 6.1

            WS.Range("P7:P7").EntireColumn.AutoFit()
            ' Column P gets a floor width of 10 after autofit.
            If WS.Range("P7:P7").EntireColumn.ColumnWidth < 10 Then _
                    WS.Range("P7:P7").EntireColumn.ColumnWidth = 10

            ' Wraps column D from row 9 down to one row past the final iRow.
            WS.Range("D9:D" & iRow + 1).WrapText = True

            ' CotIdx is passed as the column bound of the page setup.
            SG.mSGFunctions.PageSetup(WS, CotIdx, True, 90, "Dự toán Eta 2012", "Trang &P", "", "5:6", "", 1, 3, _
                                      54, 54)
            Return True

        Catch ex As Exception
            mEEr.Report(ex, "mExport_GiaVL.Write_CuocSong")
            Return False
        End Try
    End Function
End Module
End Namespace
