Imports MiraLio
Imports BrameNix
Imports RenreDex.SG

Namespace ExportExcel_QT
''' <summary>
''' The machine price sheet ("Giá Máy") of the Excel exports, from each item's machine price table (GridGiaM), and
''' the map the later sheets (unit price analyses, material analysis, totals) find a machine's row in.
''' Columns as the grid's: B STT, C MSVT, D MSDM, E name, F unit, G GiaGoc, H GiaTB, I HSGiaTB, J GiaTBxHS,
''' K..M price additions (NG, NC, NL), N BuGia, O GiaHT; data from sheet row 5.
''' </summary>
Module mExport_GiaM
    ''' <summary>Key (item indexes ";"-joined, MSVT, name, unit, the nine prices) -> zero-based sheet row.</summary>
    Friend GiaM_Map As New Hashtable
    ''' <summary>The pricing method of the item written last (the GridGiaM info: a CachTinhGiaMayEnum name).</summary>
    Friend CachTinhGiaM As String = ""

    Private ReadOnly GiaM_PriceCols() As String = {"GiaGoc", "GiaTB", "HSGiaTB", "GiaTBxHS", "BuGiaNG", "BuGiaNC", "BuGiaNL", "BuGia", "GiaHT"}

    ''' <summary>
    ''' The zero-based row of the machine on the "Giá Máy" sheet, or -1. Empty texts and negative prices (HSGiaTB
    ''' also 0) are not compared; among several rows the first of item iHMIndex is taken.
    ''' </summary>
    Friend Function GiaM_Map_Find(ByVal iHMIndex As Integer, ByVal MSVT As String, ByVal TenVT As String, ByVal DVTinh As String,
                                  ByVal GiaGoc As Double, ByVal GiaTB As Double, ByVal HSGiaTB As Double, ByVal GiaTBxHS As Double,
                                  ByVal BuGiaNG As Double, ByVal BuGiaNC As Double, ByVal BuGiaNL As Double, ByVal BuGia As Double, ByVal GiaHT As Double) As Integer
        Try
            If GiaM_Map Is Nothing OrElse GiaM_Map.Count = 0 Then Return -1
            Dim Keys(GiaM_Map.Count - 1) As String
            GiaM_Map.Keys.CopyTo(Keys, 0)
            If MSVT <> "" Then Keys = Filter(Keys, ConstDefinition.sp_iDataRow & MSVT & ConstDefinition.sp_iDataRow, True, CompareMethod.Text)
            If TenVT <> "" Then Keys = Filter(Keys, ConstDefinition.sp_iDataRow & TenVT & ConstDefinition.sp_iDataRow, True, CompareMethod.Text)
            If DVTinh <> "" Then Keys = Filter(Keys, ConstDefinition.sp_iDataRow & DVTinh & ConstDefinition.sp_iDataRow, True, CompareMethod.Text)
            If Keys.Length = 0 Then Return -1
            If Keys.Length = 1 Then Return CInt(GiaM_Map(Keys(0)))
            Dim Prices() As Double = {GiaGoc, GiaTB, HSGiaTB, GiaTBxHS, BuGiaNG, BuGiaNC, BuGiaNL, BuGia, GiaHT}
            For i As Integer = 0 To Prices.Length - 1
                If Prices(i) < 0 OrElse (i = 2 AndAlso Prices(i) = 0) Then Continue For
                mExport_GiaVL.GiaVT_FilterNUM(Keys, Prices(i), CByte(If(i = 2, 6, 2)), 4 + i, i = Prices.Length - 1)
            Next
            If Keys.Length = 0 Then Return -1
            For Each k As String In Keys
                If Array.IndexOf(Split(Split(k, ConstDefinition.sp_iDataRow)(0), ";"), iHMIndex.ToString) >= 0 Then Return CInt(GiaM_Map(k))
            Next
            Return CInt(GiaM_Map(Keys(0)))
        Catch ex As Exception
            mEEr.Report(ex, "GiaM_Map_Find", "", Nothing)
            Return -1
        End Try
    End Function

    ''' <summary>Writes the machines of all items, one row per machine and price (rows of several items shared).</summary>
    Friend Function Write_GiaM(ByVal HMDatas() As cHMData, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        Try
            GiaM_Map.Clear()
            Dim WS As SpreadsheetGear.IWorksheet = WBV.ActiveWorkbook.Worksheets("Giá Máy")
            If WS Is Nothing Then Return False
            ' Key (MSVT, MSDM, name, unit, prices, method) -> ";"-joined indexes of the items that have it.
            Dim Keys As New Hashtable
            Dim Ordered As New List(Of String)
            Dim Cell As New WelroVan.Range(-1, -1, 0, 0)
            For iHM As Integer = 0 To HMDatas.Length - 1
                Dim dt As DataTable = HMDatas(iHM).Datas("GridGiaM")
                If dt Is Nothing Then Continue For
                Dim Method As String = Converts.ToStr(HMDatas(iHM).DatasInfos("GridGiaM"), "")
                For Each DR As DataRow In dt.Select("Nhom='VT'", "MSVT")
                    Dim F As New List(Of String)
                    For Each c As String In New String() {"MSVT", "MSDM", "TenVT", "DVTinh"}
                        Cell = New WelroVan.Range(1, 1, Converts.ToStr(DR.Item(c), ""))
                        F.Add(Converts.ToStr(Cell.Value, "").Trim)
                    Next
                    If F(0) = "" Then Continue For
                    For Each c As String In GiaM_PriceCols
                        Cell = New WelroVan.Range(1, 1, Converts.ToStr(DR.Item(c), ""))
                        F.Add(CStr(Converts.ToDbl(Cell.Value, 0)))
                    Next
                    F.Add(Method)
                    Dim Key As String = String.Join(ConstDefinition.sp_iDataRow, F.ToArray)
                    If Keys.ContainsKey(Key) Then
                        Keys(Key) &= ";" & iHM
                    Else
                        Keys.Add(Key, iHM.ToString)
                        Ordered.Add(Key)
                    End If
                Next
            Next
            WS.WindowInfo.DisplayZeros = False
            Dim Row_Begin As Integer = 4
            Dim RowIndex As Integer = Row_Begin
            Ordered.Sort()
            For Each Key As String In Ordered
                Dim F() As String = Split(Key, ConstDefinition.sp_iDataRow)
                Dim P(GiaM_PriceCols.Length - 1) As Double
                For i As Integer = 0 To P.Length - 1
                    P(i) = Converts.ToDbl(F(4 + i), 0)
                Next
                CachTinhGiaM = F(F.Length - 1)
                Dim MapKey As String = Keys(Key) & ConstDefinition.sp_iDataRow & F(0) & ConstDefinition.sp_iDataRow & F(2) & ConstDefinition.sp_iDataRow & F(3)
                For i As Integer = 0 To P.Length - 1
                    MapKey &= ConstDefinition.sp_iDataRow & EtaMath.mMath.Round(P(i), If(i = 2, 6, 2))
                Next
                If Not GiaM_Map.ContainsKey(MapKey) Then GiaM_Map.Add(MapKey, RowIndex)
                Dim r As String = CStr(RowIndex + 1)
                With WS
                    .Cells(RowIndex, 1).Value = RowIndex - Row_Begin + 1
                    .Cells(RowIndex, 2).NumberFormat = "@"
                    For c As Integer = 0 To 3
                        .Cells(RowIndex, 2 + c).Value = F(c)
                    Next
                    .Cells(RowIndex, 6).Value = P(0)
                    .Cells(RowIndex, 7).Value = P(1)
                    .Cells(RowIndex, 8).Value = If(P(2) = 0, 1, P(2))
                    .Cells(RowIndex, 9).Formula = "=H" & r & "*I" & r
                    .Cells(RowIndex, 10).Value = P(4)
                    .Cells(RowIndex, 11).Value = P(5)
                    .Cells(RowIndex, 12).Value = P(6)
                    .Cells(RowIndex, 13).Formula = "=K" & r & "+L" & r & "+M" & r
                    Select Case CachTinhGiaM
                        Case BrameNix.mEnums.CachTinhGiaMayEnum.NhapTay.ToString
                            .Cells(RowIndex, 14).Formula = "=H" & r
                        Case BrameNix.mEnums.CachTinhGiaMayEnum.TinhTheoBuGia.ToString
                            .Cells(RowIndex, 14).Formula = "=H" & r & "+N" & r
                        Case BrameNix.mEnums.CachTinhGiaMayEnum.NhanHeSo.ToString
                            .Cells(RowIndex, 14).Formula = "=J" & r
                        Case BrameNix.mEnums.CachTinhGiaMayEnum.NhanHeSoVaBuGia.ToString
                            .Cells(RowIndex, 14).Formula = "=J" & r & "+N" & r
                        Case Else ' computed from the machine's original price (sheet "Tính giá máy"), or no method: the price
                            .Cells(RowIndex, 14).Value = P(8)
                    End Select
                End With
                RowIndex += 1
            Next
            If RowIndex > Row_Begin Then
                mSGFunctions.SetBorders(WS.Range("A5:O" & RowIndex), SpreadsheetGear.BorderWeight.Hairline, SpreadsheetGear.LineStyle.Continuous)
                mSGFunctions.SetNumberFormat(WS.Range("G5:H" & RowIndex), "###,###,###,##0")
                mSGFunctions.SetNumberFormat(WS.Range("J5:O" & RowIndex), "###,###,###,##0")
                mSGFunctions.SetNumberFormat(WS.Range("I5:I" & RowIndex), "###,###,###.000")
                WS.Range("B5:B" & RowIndex).HorizontalAlignment = SpreadsheetGear.HAlign.Center
                WS.Range("F5:F" & RowIndex).HorizontalAlignment = SpreadsheetGear.HAlign.Center
                WS.Range("G5:M" & RowIndex).Interior.Color = AppMain.EnableCellColor
                mSGFunctions.AnHeSoBang1(WS, "I", Row_Begin, RowIndex - 1)
                mSGFunctions.FormatGiaVTColor(WS, 4, 6, 14, Row_Begin, RowIndex - 1)
            End If
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "mExport_GiaM.Write_GiaM", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>The same sheet as Write_GiaM: machine rows are shared by the items that have them.</summary>
    Friend Function Write_GiaM_TachHM(ByVal HMDatas() As cHMData, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        Return Write_GiaM(HMDatas, WBV)
    End Function
End Module
End Namespace
