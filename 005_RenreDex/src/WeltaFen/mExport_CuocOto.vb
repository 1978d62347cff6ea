' Writes transport-cost tables for a list of items onto the "Cước ô tô" sheet of a SpreadsheetGear
' workbook and keeps lookup tables that other code can query afterwards. Write_CuocOto clears the
' sheet and the shared maps, then calls Write_CuocOto_HM for each item in array order.
' Write_CuocOto_HM picks a sheet-specific writer from the item's decompressed SheetType parameter
' and hands it CuocOto_VTMap. When the editor holds a second workbook for that item,
' Write_CuocOto_HM2 appends its CuocVanChuyen sheet and passes CuocOto588_VTMap along. Row
' counters go ByRef through the chain, so each item continues where the previous one stopped.
Option Strict Off
Option Explicit On

Imports BrameNix
Imports BrameNix.ConstDefinition
Imports SpreadsheetGear
Imports ZendariaB = MiraLio
Imports ZenriRen
Imports RenreDex.SG.mSGFunctions

Namespace WeltaFen
    Module mExport_CuocOto

        ''' <summary>
        ''' Maps a composite key to an integer that CuocOto_Find returns. The key is a
        ''' separator-joined string whose first field is the item index and whose fifth field is
        ''' compared with a price.
        ''' </summary>
        Friend CuocOto_VTMap As New Hashtable
        ''' <summary>
        ''' Lookup read by CuocOto588_Find. Its keys are fields concatenated without separators, and
        ''' the map is handed to SGFuncs.AppendSheet2WB588.
        ''' </summary>
        Friend CuocOto588_VTMap As New Hashtable
        ''' <summary>
        ''' Item index to the column letter of that item's total, used to pick the print width of
        ''' the output sheet.
        ''' </summary>
        Friend CuocOto_CotTongCuoc As New Hashtable
        ''' <summary>
        ''' Keyed by item index and sheet type, holding each item's CoTinhChiPhiBocDo flag.
        ''' Write_CuocOto recreates it before every export.
        ''' </summary>
        Private CoTinhChiPhiBocDos As New Hashtable


        ''' <summary>
        ''' Narrows the map keys step by step and returns the mapped value, or -1 when nothing or
        ''' nothing consistent remains. On success iHMIndex is overwritten with the index parsed
        ''' from the chosen key. Passing "" for a text field or -1 for GiaCuoc skips that filter.
        ''' </summary>
        Friend Function CuocOto_Find(ByRef iHMIndex As Integer, _
                                    ByVal MSVT As String, _
                                    ByVal TenVT As String, _
                                    ByVal DVTinh As String, _
                                    Optional ByVal GiaCuoc As Double = -1) As Integer
            If CuocOto_VTMap Is Nothing Then Return -1
            If CuocOto_VTMap.Count = 0 Then Return -1
            ' Works on a copy of the keys, so filtering never changes the map itself.
            Dim Keys(CuocOto_VTMap.Count - 1) As String
            CuocOto_VTMap.Keys.CopyTo(Keys, 0)

            If MSVT <> "" Then
                ' Filter with CompareMethod.Text is a case-insensitive substring match. Wrapping
                ' the value in separators makes it match a whole field: "Cat" matches the field
                ' "cat" but not "Cat vang".
                Keys = Filter(Keys, sp_iDataRow & MSVT & sp_iDataRow, True, CompareMethod.Text)
            End If
            If TenVT <> "" Then
                Keys = Filter(Keys, sp_iDataRow & TenVT & sp_iDataRow, True, CompareMethod.Text)
            End If
            If DVTinh <> "" Then
                Keys = Filter(Keys, sp_iDataRow & DVTinh & sp_iDataRow, True, CompareMethod.Text)
            End If
            If Keys.Length = 0 Then Return -1

            Dim Temp() As String
            If Keys.Length = 1 Then
                ' One candidate is accepted without checking GiaCuoc or the caller's iHMIndex.
                Temp = Split(Keys(0), sp_iDataRow)
                iHMIndex = Converts.ToInt(Temp(0))
                Return CInt(CuocOto_VTMap(Keys(0)))
            Else
                If GiaCuoc <> -1 AndAlso Keys.Length > 0 Then
                    Keys = Filter(Keys, sp_iDataRow & GiaCuoc, True, CompareMethod.Text)
                End If
                If Keys.Length = 0 Then Return -1

                If Keys.Length = 1 Then
                    Temp = Split(Keys(0), sp_iDataRow)
                    If GiaCuoc <> -1 AndAlso Converts.ToDbl(Temp(4)) <> GiaCuoc Then Return -1
                    iHMIndex = Converts.ToInt(Temp(0))
                    Return CInt(CuocOto_VTMap(Keys(0)))
                Else
                    If GiaCuoc <> -1 Then
                        For i = 0 To Keys.Length - 1
                            Temp = Split(Keys(i), sp_iDataRow)
                            If Converts.ToDbl(Temp(4)) <> GiaCuoc Then
                                Keys(i) = ""
                            End If
                        Next
                    End If
                    ' Keeps only entries that still contain the separator, which removes the ones
                    ' blanked above.
                    Keys = Filter(Keys, sp_iDataRow, True, CompareMethod.Text)
                    If Keys.Length = 0 Then Return -1
                    If Keys.Length = 1 Then
                        Temp = Split(Keys(0), sp_iDataRow)
                        iHMIndex = Converts.ToInt(Temp(0))
                        Return CInt(CuocOto_VTMap(Keys(0)))
                    Else
                        ' A non-negative incoming iHMIndex is used as a tie-breaker to prefer keys
                        ' from that item.
                        If iHMIndex >= 0 Then
                            Keys = Filter(Keys, iHMIndex & sp_iDataRow, True, CompareMethod.Text)
                        End If
                        If Keys.Length = 0 Then Return -1

                        If Keys.Length = 1 Then
                            Temp = Split(Keys(0), sp_iDataRow)
                            If iHMIndex >= 0 AndAlso Keys(0).StartsWith(iHMIndex & sp_iDataRow) = False Then Return -1
                            iHMIndex = Converts.ToInt(Temp(0))
                            Return CInt(CuocOto_VTMap(Keys(0)))
                        Else
                            ' Several candidates remain. Each one whose leading index or price
                            ' field disagrees is overwritten with a marker, and the Filter that
                            ' follows discards it.
                            For i = 0 To Keys.Length - 1
                                If iHMIndex >= 0 Then
                                    If Keys(i).StartsWith(iHMIndex & sp_iDataRow) = False Then
                                        Keys(i) = "AAAAAAAAAAAAA"
                                    End If
                                End If

                                ' The price check applies only when the price text is longer than
                                ' three characters. -1 ("-1") and 500 skip it, while 1500 applies
                                ' it.
                                If GiaCuoc.ToString.Length > 3 Then
                                    If Keys(i).Contains(sp_iDataRow & GiaCuoc) = False Then
                                        Keys(i) = "AAAAAAAAAAAAA"
                                    End If
                                End If
                            Next
                            Keys = Filter(Keys, sp_iDataRow, True, CompareMethod.Text)
                            If Keys.Length = 0 Then Return -1
                            ' Any ties left are resolved by taking the first surviving key.
                            ' Hashtable key order is not defined, so the choice among ties is
                            ' arbitrary.
                            Temp = Split(Keys(0), sp_iDataRow)
                            iHMIndex = Converts.ToInt(Temp(0))
                            Return CInt(CuocOto_VTMap(Keys(0)))
                        End If
                    End If
                End If
            End If
        End Function

        ''' <summary>
        ''' Exact-key lookup on MSVT, TenVT, DVTinh and the index joined with no separator. A miss
        ''' returns 0, not the -1 that CuocOto_Find uses.
        ''' </summary>
        Friend Function CuocOto588_Find(ByRef iHMIndex As Integer, _
                                 ByVal MSVT As String, _
                                 ByVal TenVT As String, _
                                 ByVal DVTinh As String) As Integer
            If CuocOto588_VTMap.ContainsKey(MSVT & TenVT & DVTinh & iHMIndex) Then
                Return CInt(CuocOto588_VTMap.Item(MSVT & TenVT & DVTinh & iHMIndex))
            Else
                Return 0
            End If
        End Function


        ''' <summary>
        ''' Writes one item. It returns False without writing when the item is Nothing or its Data2
        ''' info lacks "CuocVC". Exceptions are reported and also give False.
        ''' </summary>
        Private Function Write_CuocOto_HM(ByVal HMData As cHMData, _
                                        ByVal WS As IWorksheet, _
                                        ByRef RowIndex As Integer, _
                                        ByRef RowIndex588 As Integer, _
                                        ByVal iHMIndex As Integer) As Boolean
            Try
                If HMData Is Nothing Then Exit Function
                Dim CuocOtoTypeStr As String = Converts.ToStr(HMData.DatasInfos.Item("Data2"), "")
                If CuocOtoTypeStr.Contains("CuocVC") = False Then Exit Function

                Dim ParaValues As New StringHash("")
                Dim Temp As DataTable = HMData.Datas.Item("Data4")

                ' Sheet parameters are stored compressed in the Data4 info entry and decompressed
                ' into a key/value hash here.
                Dim SheetParas As New StringHash(FenveVia.Compression.CompressFuns.DeCompressString(CStr(HMData.DatasInfos.Item("Data4")), ""))

                Dim SheetType As String = SheetParas.Item("SheetType", "", True)
                Dim SheetTypes() As String = Split(SheetType, ".")
                ' Keeps only the last dot-separated segment: "a.b.cCuocOto_QuangBinh" becomes
                ' "cCuocOto_QuangBinh".
                SheetType = SheetTypes(SheetTypes.Length - 1)

                ' Hashtable.Add throws on a duplicate key. This works because Write_CuocOto clears
                ' the table and passes each index once.
                CuocOto_CotTongCuoc.Add(iHMIndex, _
                                        SheetParas.Item("CotTongCuoc", _
                                                        "", _
                                                        True))
                Dim VLTenBanCuoc As String = AppMain.MyCT.HangMucs(iHMIndex).VL_TenBangCuocOto

                Dim RS As Boolean = False
                ' Matching is case-insensitive because both sides are lowercased. CaoBang,
                ' CaoBangThem and QuangBinh override the stored total column with fixed letters,
                ' and the other types keep the value from the sheet parameters.
                Select Case SheetType.ToLower
                    Case "cCuocOto_CaoBang".ToLower
                        CuocOto_CotTongCuoc(iHMIndex) = "W"
                        RS = exCuocOto_CaoBang.exCuocOto_CaoBang.Write_CuocOto_HM(HMData, _
                                                                            WS, _
                                                                            RowIndex, _
                                                                            CuocOto_VTMap, _
                                                                            iHMIndex, _
                                                                            ParaValues)
                    Case "cCuocOto_CaoBangThem".ToLower
                        CuocOto_CotTongCuoc(iHMIndex) = "X"
                        RS = exCuocOto_CaoBangThem.exCuocOto_CaoBangThem.Write_CuocOto_HM(HMData, _
                                                                        WS, _
                                                                        RowIndex, _
                                                                        CuocOto_VTMap, _
                                                                        iHMIndex, _
                                                                        ParaValues)
                    Case "cCuocOto_KhanhHoa".ToLower
                        RS = exCuocOto_KhanhHoa.exCuocOto_KhanhHoa.Write_CuocOto_HM(HMData, _
                                                                                WS, _
                                                                                RowIndex, _
                                                                                CuocOto_VTMap, _
                                                                                iHMIndex, _
                                                                                ParaValues)
                    Case "cCuocOto_QuangBinh".ToLower
                        CuocOto_CotTongCuoc(iHMIndex) = "AL"
                        RS = exCuocOto_QuangBinh.exCuocOto_QuangBinh.Write_CuocOto_HM(HMData, _
                                                                                WS, _
                                                                                RowIndex, _
                                                                                CuocOto_VTMap, _
                                                                                iHMIndex, _
                                                                                ParaValues)
                    Case "cCuocOto_QuangNinh".ToLower
                        RS = exCuocOto_QuangNinh.exCuocOto_QuangNinh.Write_CuocOto_HM(HMData, _
                                                                                WS, _
                                                                                RowIndex, _
                                                                                CuocOto_VTMap, _
                                                                                iHMIndex, _
                                                                                ParaValues)
                    Case "cCuocOto_89".ToLower
                        RS = exCuocOto_89.exCuocOto_89.Write_CuocOto_HM(HMData, _
                                                                        WS, _
                                                                        RowIndex, _
                                                                        CuocOto_VTMap, _
                                                                        iHMIndex, _
                                                                        ParaValues)
                    ' Any unrecognised sheet type is written with the same writer as cCuocOto_89.
                    Case Else
                        RS = exCuocOto_89.exCuocOto_89.Write_CuocOto_HM(HMData, _
                                                                        WS, _
                                                                        RowIndex, _
                                                                        CuocOto_VTMap, _
                                                                        iHMIndex, _
                                                                        ParaValues)
                End Select

                ' When the editor has a workbook for this item, its result replaces RS, so the
                ' first writer's result is lost in that case.
                Dim ucC As IWorkbook = Form1.UMainContents1.UHMEditor1.UVatLieu1.UcCuocOtoNew_5881.GetWB(iHMIndex)
                If ucC Is Nothing = False Then
                    Try
                        ' The workbook set stays locked for the whole append. Finally releases the
                        ' lock even if the append throws.
                        ucC.WorkbookSet.GetLock()
                        RS = Write_CuocOto_HM2(WS.Workbook, _
                                          ucC, _
                                          iHMIndex, _
                                          RowIndex588)
                    Finally
                        ucC.WorkbookSet.ReleaseLock()
                    End Try
                End If


                ' Records whether this item's writer set CoTinhChiPhiBocDo in ParaValues,
                ' defaulting to False when the key is absent.
                CoTinhChiPhiBocDos.Add(iHMIndex & sp_iDataRow & SheetType, _
                                        Converts.ToBool(ParaValues.Item("CoTinhChiPhiBocDo", False, False)))

                Return RS

            Catch ex As Exception
                mEEr.Report(ex, "Write_CuocOto_HM")
            End Try
        End Function


        ''' <summary>
        ''' Appends the CuocVanChuyen sheet of the item's workbook into exWB under the region title
        ''' "Cước ô tô mới" and advances rowIndex. It returns False when AppendSheet2WB588 fails.
        ''' </summary>
        Friend Function Write_CuocOto_HM2(ByRef exWB As IWorkbook, ByVal wbTHKP As IWorkbook, _
                                    ByVal iHMIndex As Integer, ByRef rowIndex As Integer) As Boolean
            ' The culture-converted workbook returned here replaces the one passed in, and every
            ' later step reads from it.
            wbTHKP = Zendaria.ExportData.Export2Excel1FileFuncs.changeCultureInfo(wbTHKP)
            Dim exWorksheets As IWorksheets = exWB.Worksheets
            Dim RegionName As String = "Cước ô tô mới"
            Dim exWS As IWorksheet = wbTHKP.Worksheets.Item("CuocVanChuyen")
            If SGFuncs.AppendSheet2WB588(iHMIndex, CuocOto588_VTMap, exWS, RegionName, exWB, rowIndex) = False Then

                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Rebuilds the whole sheet from HMDatas. It returns True even when individual items write
        ''' nothing, and False only when the sheet is missing or an exception is reported.
        ''' </summary>
        Friend Function Write_CuocOto(ByVal HMDatas() As cHMData, _
                                            ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
            Try
                Dim i As Integer

                CuocOto_VTMap.Clear()
                CuocOto_CotTongCuoc.Clear()
                Dim RowIndex As Integer = 0
                ' The appended tables start at 1 while the main tables start at 0, and each
                ' counter advances separately through the ByRef calls.
                Dim RowIndex588 As Integer = 1
                Dim exWS As IWorksheet = WBV.ActiveWorkbook.Worksheets.Item("Cước ô tô")
                If exWS Is Nothing Then Return False

                ' The sheet is cleared of comments, formats and contents before writing, so
                ' nothing remains from a previous export.
                Dim UR As IRange = exWS.UsedRange
                UR.ClearComments()
                UR.ClearFormats()
                UR.ClearContents()
                UR.Clear()

                CoTinhChiPhiBocDos = New Hashtable
                For i = 0 To HMDatas.Length - 1
                    ' The array position becomes the item index, which Write_CuocOto_HM also uses
                    ' to look up AppMain.MyCT.HangMucs. Each item's return value is ignored.
                    Write_CuocOto_HM(HMDatas(i), exWS, RowIndex, RowIndex588, i)
                Next

                ' "Y" is used when no item recorded a total column.
                Dim cTongCuoc As String = "Y"
                If CuocOto_CotTongCuoc.Count > 0 Then
                    Dim Cots(CuocOto_CotTongCuoc.Count - 1) As String
                    CuocOto_CotTongCuoc.Values.CopyTo(Cots, 0)
                    ' Column letters are ordered by length and then as text, so the last one is the
                    ' rightmost column: {"W", "AL"} sorts to {"W", "AL"} and gives "AL".
                    System.Array.Sort(Cots, Function(a As String, b As String) If(Len(a) <> Len(b), Len(a).CompareTo(Len(b)), String.CompareOrdinal(a, b)))

                    cTongCuoc = Cots(Cots.Length - 1)
                End If

                ' The per-item flags are combined with Or, so one True item makes the result True.
                Dim CoTinhChiPhiBocDo As Boolean = False
                If CoTinhChiPhiBocDos.Count > 0 Then
                    For Each Key In CoTinhChiPhiBocDos.Keys
                        CoTinhChiPhiBocDo = CoTinhChiPhiBocDo Or Converts.ToBool(CoTinhChiPhiBocDos.Item(Key))
                    Next
                End If

                exWS.UsedRange.Font.Name = AppMain.DefaultFontName
                ' A total column of "U" gets one page setup, "AL" gets none, and any other letter,
                ' including the default "Y", gets the second.
                If cTongCuoc = "U" Then
                    PageSetup(exWS, _
                            cTongCuoc, _
                            True, _
                            90, _
                            "Dự toán Zendaria 2012", _
                            "Trang &P", _
                            "", _
                            "5:6", _
                            "", _
                            1, _
                            3, _
                            54, _
                            54)
                ElseIf cTongCuoc <> "AL" Then
                    PageSetup(exWS, _
                            cTongCuoc, _
                            True, _
                            80, _
                            "Dự toán Zendaria 2012", _
                            "Trang &P", _
                            "", _
                            "7:8", _
                            "", _
                            1, _
                            3, _
                            54, _
                            54)
                End If
                Return True
            Catch ex As Exception
                ' Errors are reported and the function falls through to the default return of
                ' False.
                mEEr.Report(ex, "mExport_GiaVL.Write_CuocOto")
            End Try
        End Function

    End Module
End Namespace
