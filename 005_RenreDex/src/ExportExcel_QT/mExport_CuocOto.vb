' Writes the vehicle freight ("Cước ô tô") part of a spreadsheet export, one block or sheet per
' work item, and keeps lookup tables that the item writers fill as they go. Write_CuocOto clears
' the target sheet and the shared tables, then passes each item with its array index to
' Write_CuocOto_HM. That method picks a writer from the item's stored sheet type, or copies a
' prepared workbook sheet through Write_CuocOto_HM2 and CopySheetWB2WB. After all items, the
' rightmost total column the writers recorded decides the page setup. CuocOto_Find later searches
' the material map by code, name, unit, price and item index.
Imports MiraLio.ZendariaGlobVars
Imports MiraLio
Imports MiraLio.ZendariaMath
Imports MiraLio.ZendariaData
Imports BrameNix
Imports FenveVia
Imports System.Web
Imports System.Drawing
Imports RenreDex.SG
Imports SpreadsheetGear

Namespace ExportExcel_QT
Module mExport_CuocOto

    ''' <summary>
    ''' Keys are fields joined by sp_iDataRow, with the item index in field 0 and the price in field
    ''' 4; the writers receive this table, and CuocOto_Find returns the stored value.
    ''' </summary>
    Friend CuocOto_VTMap As New Hashtable ' -> Dung de doc gia VC 
    ''' <summary>
    ''' Item index to the column letter of that item's total; Write_CuocOto compares these letters
    ''' to choose the page setup.
    ''' </summary>
    Friend CuocOto_CotTongCuoc As New Hashtable ' Dung de set in theo khuon kho ngang hoac dung
    ''' <summary>
    ''' Key is item index, sp_iDataRow and sheet type; the value is the Boolean flag read back from
    ''' the writer's sBCVC.
    ''' </summary>
    Private CoTinhChiPhiBocDos As New Hashtable
     
    ''' <summary>
    ''' Narrows the map keys step by step and returns as soon as one key is left, writing that key's
    ''' item index into iHMIndex; it returns -1 when nothing matches, and when several keys still
    ''' match at the end it takes the first.
    ''' </summary>
    Friend Function CuocOto_Find(ByRef iHMIndex As Integer, ByVal MSVT As String, ByVal TenVT As String, ByVal DVTinh As String, _
    Optional ByVal GiaCuoc As Double = -1) As Integer
        If CuocOto_VTMap Is Nothing Then Return -1
        If CuocOto_VTMap.Count = 0 Then Return -1

        Dim keys(CuocOto_VTMap.Count - 1) As String
        CuocOto_VTMap.Keys.CopyTo(keys, 0)

        If MSVT = "04513" Then
            MSVT = MSVT
        End If
        ' Each non-empty field is wrapped in separators so that only a whole field matches; Filter
        ' matches substrings without regard to case.
        If MSVT <> "" Then keys = Filter(keys, sp_iDataRow & MSVT & sp_iDataRow, True, CompareMethod.Text)
        If TenVT <> "" Then keys = Filter(keys, sp_iDataRow & TenVT & sp_iDataRow, True, CompareMethod.Text)
        If DVTinh <> "" Then keys = Filter(keys, sp_iDataRow & DVTinh & sp_iDataRow, True, CompareMethod.Text)

        If keys.Length = 0 Then
            Return -1
        ElseIf keys.Length = 1 Then
            Dim ss() As String
            ss = Split(keys(0), sp_iDataRow)
            iHMIndex = ToInt(ss(0))
            Return CuocOto_VTMap(keys(0))
        End If

        ' The price is matched as text right after a separator but without one after it, so 1500
        ' could also match a field of 15000 or 1500.4; the whole-number checks below catch this.
        If GiaCuoc <> -1 AndAlso keys.Length > 0 Then
            keys = Filter(keys, sp_iDataRow & mMath.Round(GiaCuoc, 2), True, CompareMethod.Text)
        End If
        If keys.Length = 0 Then
            Return -1
        ElseIf keys.Length = 1 Then
            Dim ss() As String
            ss = Split(keys(0), sp_iDataRow)
            ' With one key left, a price that rounds differently from field 4 is still treated as
            ' no match.
            If GiaCuoc <> -1 AndAlso mMath.Round(ToDbl(ss(4)), 0) <> mMath.Round(GiaCuoc, 0) Then Return -1
            iHMIndex = ToInt(ss(0))
            Return CuocOto_VTMap(keys(0))
        End If


        ' De phong for GiaCuoc la so nguyen
        If GiaCuoc <> -1 Then
            Dim ss() As String

            ' Keys whose price rounds differently are blanked, and the Filter below keeps only
            ' keys that still contain sp_iDataRow.
            For i As Integer = 0 To keys.Length - 1
                ss = Split(keys(i), sp_iDataRow)
                If mMath.Round(ToDbl(ss(4)), 0) <> mMath.Round(GiaCuoc, 0) Then
                    keys(i) = ""
                End If
            Next
        End If
        keys = Filter(keys, sp_iDataRow, True, CompareMethod.Text)
        If keys.Length = 0 Then
            Return -1
        ElseIf keys.Length = 1 Then
            Dim ss() As String
            ss = Split(keys(0), sp_iDataRow)
            iHMIndex = ToInt(ss(0))
            Return CuocOto_VTMap(keys(0))
        End If

        If iHMIndex >= 0 Then
            ' This is a substring match, so index 1 also keeps keys that start with 11 and a
            ' separator; the StartsWith check below rejects them.
            keys = Filter(keys, iHMIndex & sp_iDataRow, True, CompareMethod.Text)
        End If
        If keys.Length = 0 Then
            Return -1
        ElseIf keys.Length = 1 Then
            Dim ss() As String
            ss = Split(keys(0), sp_iDataRow)
            If iHMIndex >= 0 AndAlso Not keys(0).StartsWith(iHMIndex & sp_iDataRow) Then Return -1
            iHMIndex = ToInt(ss(0))
            Return CuocOto_VTMap(keys(0))
        End If

        ' Keys that do not start with the item index, or that lack the rounded price after a
        ' separator, are overwritten so that the separator Filter below removes them. The price
        ' test runs only when GiaCuoc has more than three characters, so the default -1, shown as
        ' "-1", never triggers it.
        For i As Integer = 0 To keys.Length - 1
            If iHMIndex >= 0 AndAlso Not keys(i).StartsWith(iHMIndex & sp_iDataRow) Then
                keys(i) = "AAAAAAAAAAAAA"
            End If
            If GiaCuoc.ToString.Length > 3 AndAlso Not keys(i).Contains(sp_iDataRow & mMath.Round(GiaCuoc, 0)) Then
                keys(i) = "AAAAAAAAAAAAA"
            End If
        Next

        keys = Filter(keys, sp_iDataRow, True, CompareMethod.Text)
        If keys.Length = 0 Then
            Return -1
        Else
            Dim ss() As String
            ss = Split(keys(0), sp_iDataRow)
            iHMIndex = ToInt(ss(0))
            Return CuocOto_VTMap(keys(0))
        End If
    End Function

    ''' <summary>
    ''' Writes one item's freight data and returns False when the item is Nothing, its GridGiaVL
    ''' info does not mention CuocVC, or an exception is reported.
    ''' </summary>
    Private Function Write_CuocOto_HM(ByVal HMData As cHMData, ByVal WS As IWorksheet, ByRef RowIndex As Integer, ByVal iHMIndex As Integer) As Boolean
        Try
            If HMData Is Nothing Then Return False
            If Not ToStr(HMData.DatasInfos("GridGiaVL"), "").Contains("CuocVC") Then
                Return False
            End If

            Dim DataRowBackColor As Color = Color.FromArgb(238, 238, 238)
            Dim CoMauColor As Color = Color.FromArgb(200, 200, 200)

            Dim sBCVC As New StringHash("")
            Dim dt As DataTable = CType(HMData.Datas("GridCuocOto"), DataTable)
            Dim sVL As New StringHash(Compression.CompressFuns.DeCompressString(HMData.DatasInfos("GridCuocOto"), ""))

            Dim sheetType As String = sVL.Item("SheetType", "", True)

            ' Only the text after the last dot of SheetType is used, so a dotted type name ends in
            ' its bare class name.
            Dim ss() As String = Split(sheetType, ".")
            sheetType = ss(ss.Length - 1)
            ' Hashtable.Add throws on a repeated index, which is why Write_CuocOto clears this
            ' table before the loop.
            CuocOto_CotTongCuoc.Add(iHMIndex, sVL.Item("CotTongCuoc", "", True))

            ' An item's table name containing "588" replaces the sheet type, which then falls to
            ' Case Else.
            Dim sBCHMMau As String = AppMain.MyCT.HangMucs(iHMIndex).VL_TenBangCuocOto
            If Not String.IsNullOrEmpty(sBCHMMau) AndAlso sBCHMMau.Contains("588") Then
                sheetType = sBCHMMau
            End If

            Dim bOK As Boolean = False
            Select Case sheetType.ToLower
                ' CaoBang and QuangBinh override the stored total column with their own letters, W
                ' and AL.
                Case "cCuocOto_CaoBang".ToLower
                    CuocOto_CotTongCuoc.Item(iHMIndex) = "W"
                    bOK = WeltaFen.exCuocOto_CaoBang.exCuocOto_CaoBang.Write_CuocOto_HM(HMData, WS, RowIndex, CuocOto_VTMap, iHMIndex, sBCVC)

                Case "cCuocOto_KhanhHoa".ToLower
                    bOK = WeltaFen.exCuocOto_KhanhHoa.exCuocOto_KhanhHoa.Write_CuocOto_HM(HMData, WS, RowIndex, CuocOto_VTMap, iHMIndex, sBCVC)

                Case "cCuocOto_QuangBinh".ToLower
                    CuocOto_CotTongCuoc.Item(iHMIndex) = "AL"
                    bOK = WeltaFen.exCuocOto_QuangBinh.exCuocOto_QuangBinh.Write_CuocOto_HM(HMData, WS, RowIndex, CuocOto_VTMap, iHMIndex, sBCVC)

                Case "cCuocOto_QuangNinh".ToLower
                    bOK = WeltaFen.exCuocOto_QuangNinh.exCuocOto_QuangNinh.Write_CuocOto_HM(HMData, WS, RowIndex, CuocOto_VTMap, iHMIndex, sBCVC)

                Case "cCuocOto_89".ToLower
                    bOK = WeltaFen.exCuocOto_89.exCuocOto_89.Write_CuocOto_HM(HMData, WS, RowIndex, CuocOto_VTMap, iHMIndex, sBCVC)
                Case Else
                    ' The item's workbook comes from the editor; while the sheet is copied, its
                    ' workbook set stays locked, and the Finally releases the lock even if the
                    ' copy throws.
                    Dim wbTHKP As IWorkbook = Form1.UMainContents1.UHMEditor1.UVatLieu1.UcCuocOtoNew_5881.GetWB(iHMIndex)
                    If wbTHKP IsNot Nothing Then
                        Try
                            wbTHKP.WorkbookSet.GetLock()
                            Dim exWB As IWorkbook = WS.Workbook
                            bOK = Write_CuocOto_HM2(exWB, wbTHKP, iHMIndex)
                        Finally
                            wbTHKP.WorkbookSet.ReleaseLock()
                        End Try
                    Else
                        ' With no editor workbook, the same writer as cCuocOto_89 is used.
                        bOK = WeltaFen.exCuocOto_89.exCuocOto_89.Write_CuocOto_HM(HMData, WS, RowIndex, CuocOto_VTMap, iHMIndex, sBCVC)
                    End If
            End Select
            ' On the workbook-copy path sBCVC is not passed on, so the flag comes from its
            ' starting content and the default False.
            CoTinhChiPhiBocDos.Add(iHMIndex & sp_iDataRow & sheetType, ToBool(sBCVC.Item("CoTinhChiPhiBocDo", False, False), False))
            Return bOK
        Catch ex As Exception
            mEEr.Report(ex, "Write_CuocOto_HM", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the sheet "Cước ô tô 588 (index)" in the export workbook from the source sheet
    ''' "CuocVanChuyen". Any earlier copy is deleted first, and a missing source sheet throws, which
    ''' the caller reports.
    ''' </summary>
    Friend Function Write_CuocOto_HM2(ByRef exWB As IWorkbook, ByVal wbTHKP As IWorkbook, ByVal iHMIndex As Integer) As Boolean
        Dim wsMauBC As IWorksheet
        Dim shs As IWorksheets = exWB.Worksheets
        Dim shtName As String = "CuocVanChuyen"
        Dim exSheetName As String = String.Format("Cước ô tô 588 ({0})", iHMIndex)

        wsMauBC = exWB.Worksheets.Item(exSheetName)
        If wsMauBC IsNot Nothing Then wsMauBC.Delete()

        wsMauBC = wbTHKP.Worksheets.Item(shtName)
        ' The yellow tab is set on the source sheet before copying, so CopySheetWB2WB carries it
        ' to the new sheet. The editor's own sheet keeps the yellow too.
        wsMauBC.Tab.Color = Color.Yellow
        wsMauBC = Nothing

        Dim ok As Boolean
        ok = CopySheetWB2WB(shtName, exSheetName, wbTHKP, exWB)
        If ok Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Copies a sheet's used range, tab colour, window settings, column widths and row heights, and
    ''' hidden rows and columns, into a new sheet of another workbook; it returns False if the
    ''' source sheet is missing or any step throws.
    ''' </summary>
    Friend Function CopySheetWB2WB(ByVal fromSheetName As String, ByVal toSheetName As String, ByVal fromWB As IWorkbook, ByRef ToWB As IWorkbook _
                            , Optional ByVal OverWriteSheet As Boolean = True) As Boolean
        Try
            Dim FromSheet As IWorksheet = fromWB.Worksheets.Item(fromSheetName)
            If FromSheet Is Nothing Then Return False

            Dim shtName As String = toSheetName
            ' Without overwrite, suffixes (1) to (99) are tried; if all are taken, the loop ends
            ' on (99), which the next step then deletes.
            If Not OverWriteSheet Then
                If ToWB.Worksheets.Item(shtName) IsNot Nothing Then
                    For i As Integer = 1 To 99
                        shtName = toSheetName & "(" & i & ")"
                        If ToWB.Worksheets.Item(shtName) Is Nothing Then
                            Exit For
                        End If
                    Next i
                End If
            End If

            If ToWB.Worksheets.Item(shtName) IsNot Nothing Then
                ToWB.Worksheets.Item(shtName).Delete()
            End If
            Dim wsSource As IWorksheet

            wsSource = ToWB.Worksheets.Add()

            With wsSource
                .Name = shtName
                .Tab.Color = FromSheet.Tab.Color
                .Tab.ColorIndex = FromSheet.Tab.ColorIndex

                .WindowInfo.DisplayGridlines = FromSheet.WindowInfo.DisplayGridlines
                .WindowInfo.DisplayZeros = FromSheet.WindowInfo.DisplayZeros
                .WindowInfo.FreezePanes = FromSheet.WindowInfo.FreezePanes
                .WindowInfo.RangeSelection = FromSheet.WindowInfo.RangeSelection
                .WindowInfo.ScrollColumn = FromSheet.WindowInfo.ScrollColumn
                .WindowInfo.ScrollRow = FromSheet.WindowInfo.ScrollRow
                .WindowInfo.Zoom = FromSheet.WindowInfo.Zoom

                ' The used range is pasted at the same row and column, so cell addresses match the
                ' source.
                FromSheet.UsedRange.Copy(.Cells(FromSheet.UsedRange.Row, FromSheet.UsedRange.Column))
                Dim iEndCol As Integer = FromSheet.UsedRange.Column + FromSheet.UsedRange.ColumnCount - 1
                Dim iEndRow As Integer = FromSheet.UsedRange.Row + FromSheet.UsedRange.RowCount - 1
                ' Cells are zero-based here, so the loops also cover the columns and rows before
                ' the used range, up to its last column and row.
                For i As Integer = 0 To iEndCol
                    With .Cells(0, i).EntireColumn
                        .Hidden = FromSheet.Range(.Address).EntireColumn.Hidden
                        .ColumnWidth = FromSheet.Range(.Address).EntireColumn.ColumnWidth
                    End With
                Next
                For i As Integer = 0 To iEndRow
                    With .Cells(i, 0).EntireRow
                        .Hidden = FromSheet.Range(.Address).EntireRow.Hidden
                        .RowHeight = FromSheet.Range(.Address).EntireRow.RowHeight
                    End With
                Next
            End With
            wsSource = Nothing

            Return True
        Catch ex As Exception
            mEEr.Report(ex, "CopySheetWB2WB", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the "Cước ô tô" sheet for all items and returns False only if that sheet is missing
    ''' or an exception is reported; the results of the individual items are ignored.
    ''' </summary>
    Friend Function Write_CuocOto(ByVal HMDatas() As cHMData, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        Try
            CuocOto_VTMap.Clear()
            CuocOto_CotTongCuoc.Clear()
            Dim ws As IWorksheet = WBV.ActiveWorkbook.Worksheets.Item("Cước ô tô")
            If ws Is Nothing Then Return False
            Dim rg As IRange = ws.UsedRange
            rg.ClearComments()
            rg.ClearFormats()
            rg.ClearContents()
            rg.Clear()

            ' RowIndex is passed by reference into each item, so a writer can leave it where the
            ' next item begins; the array position i is the item index used in every table key.
            CoTinhChiPhiBocDos = New Hashtable ' Key: iHMIndex$BangTinhCuoc$CoChiPhi+BocDo
            Dim RowIndex As Integer = 0
            For i As Integer = 0 To HMDatas.Length - 1
                Write_CuocOto_HM(HMDatas(i), ws, RowIndex, i)
            Next

            Dim CotTongCuoc As String = "Y"
            If CuocOto_CotTongCuoc.Count > 0 Then
                Dim keys(CuocOto_CotTongCuoc.Count - 1) As String
                CuocOto_CotTongCuoc.Values.CopyTo(keys, 0)
                ' Column letters are ordered by length and then as text, so the last key is the
                ' rightmost column: with "W" and "AL" it is "AL". "Y" is used when no item set a
                ' column (an item that kept no sheet gives "").
                Array.Sort(keys, Function(a As String, b As String) If(Len(a) <> Len(b), Len(a).CompareTo(Len(b)), String.CompareOrdinal(a, b)))
                If keys(keys.Length - 1) <> "" Then CotTongCuoc = keys(keys.Length - 1)
            End If

            Dim CoTinhChiPhiBocDo As Boolean = False
            If CoTinhChiPhiBocDos.Count > 0 Then
                For Each k As Object In CoTinhChiPhiBocDos.Keys
                    CoTinhChiPhiBocDo = CoTinhChiPhiBocDo Or ToBool(CoTinhChiPhiBocDos.Item(k), False)
                Next
            End If

            ws.UsedRange.Font.Name = AppMain.DefaultFontName
            ' Total column U gets the arguments 90 and "5:6"; any other column except AL gets 80
            ' and "7:8"; when the rightmost column is AL, this method sets no page setup.
            If CotTongCuoc = "U" Then
                PageSetup(ws, CotTongCuoc, True, 90, "Dự toán Zendaria 2012", "Trang &P", "", "5:6", "", 1, 3, 54, 54)
            ElseIf CotTongCuoc <> "AL" Then
                PageSetup(ws, CotTongCuoc, True, 80, "Dự toán Zendaria 2012", "Trang &P", "", "7:8", "", 1, 3, 54, 54)
            End If
            Return True

        Catch ex As Exception
            mEEr.Report(ex, "mExport_GiaVL.Write_CuocOto", "", Nothing)
            Return False
        End Try
    End Function

End Module
End Namespace
