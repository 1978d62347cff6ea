Imports BrameNix
Imports RenreDex.SG

''' <summary>
''' The quantities sheet ("Tiên lượng") of the Excel exports, from each item's quantities table (GridTL, the columns
''' of cTLData: State, STT, MSCV, TenCV, DVTinh, ... KL (M), DGVL..DGM (N..Q), GTVL..GTM (R..U), HSVL..HSM (V..X)),
''' and the maps the later sheets link their works by. Items from row 6, each closed by its total row.
''' </summary>
Partial Friend Module mExport_TienLuong

    Private Const TienLuong_LastCol As Integer = 23
    ''' <summary>The sheet Write_TienLuong wrote last (TienLuong_CVMap_Find compares its cells).</summary>
    Private TienLuong_WS As SpreadsheetGear.IWorksheet

    ''' <summary>
    ''' The zero-based row of the work on the quantities sheet, or -1: the works of item iHMIndex with that code,
    ''' name and unit (an empty text is not compared); among several, the first whose STT (when given), quantity
    ''' and unit prices / amounts DGVL..GTM (columns N..U, those not negative) equal the given ones.
    ''' </summary>
    Friend Function TienLuong_CVMap_Find(ByVal iHMIndex As Integer, ByVal STT As String, ByVal MSCV As String, ByVal TenCV As String, ByVal DVTinh As String, ByVal KL As Double, ByVal ParamArray DGs() As Double) As Integer
        Try
            Dim sp As String = ConstDefinition.sp_iDataRow
            Dim Found As New List(Of Integer)
            For Each k As String In TienLuong_CVMap.Keys
                Dim f() As String = Split(k, sp)
                If f(0) <> iHMIndex.ToString Then Continue For
                If MSCV <> "" AndAlso String.Compare(f(1), MSCV, True) <> 0 Then Continue For
                If TenCV <> "" AndAlso String.Compare(f(2), TenCV, True) <> 0 Then Continue For
                If DVTinh <> "" AndAlso String.Compare(f(3), DVTinh, True) <> 0 Then Continue For
                Found.Add(CInt(TienLuong_CVMap(k)))
            Next
            If Found.Count = 0 Then Return -1
            Found.Sort()
            If Found.Count = 1 OrElse TienLuong_WS Is Nothing Then Return Found(0)
            For Each r As Integer In Found
                If STT <> "" AndAlso Converts.ToStr(TienLuong_WS.Cells(r, 1).Value, "") <> STT Then Continue For
                If KL >= 0 AndAlso Math.Abs(Converts.ToDbl(TienLuong_WS.Cells(r, 12).Value, 0) - KL) > 0.000001 Then Continue For
                Dim ok As Boolean = True
                For i As Integer = 0 To Math.Min(DGs.Length, 8) - 1
                    If DGs(i) >= 0 AndAlso Math.Abs(Converts.ToDbl(TienLuong_WS.Cells(r, 13 + i).Value, 0) - DGs(i)) > 0.01 Then ok = False : Exit For
                Next
                If ok Then Return r
            Next
            Return Found(0)
        Catch ex As Exception
            mEEr.Report(ex, "TienLuong_CVMap_Find", "", Nothing)
            Return -1
        End Try
    End Function

    Friend Function Write_TienLuong(ByVal HMDatas() As cHMData, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        Return Write_TienLuong(HMDatas, WBV.ActiveWorkbook.Worksheets("Tiên lượng"))
    End Function

    Friend Function Write_TienLuong(ByVal HMDatas() As cHMData, ByVal WS As SpreadsheetGear.IWorksheet) As Boolean
        Try
            If WS Is Nothing Then Return False
            TienLuong_WS = WS
            TienLuong_CVMap.Clear() : TienLuong_RowIndexConversion.Clear() : TienLuong_RowIndexConversionInv.Clear() : TienLuong_THMMap.Clear()
            mRowIndexs.TL_xlsTL.Clear()
            WS.WindowInfo.DisplayZeros = False
            WS.Range("C1:C1").EntireColumn.NumberFormat = "@"
            Dim RowIndex As Integer = 5
            For iHM As Integer = 0 To HMDatas.Length - 1
                Dim FirstRow As Integer = RowIndex
                With WS.Cells(RowIndex, 3)
                    .Value = "HẠNG MỤC: " & HMDatas(iHM).TenHM
                    .Font.Bold = True
                End With
                RowIndex += 1
                Dim dt As DataTable = HMDatas(iHM).Datas("GridTL")
                If dt IsNot Nothing Then
                    For Each DR As DataRow In dt.Select("", "RowIndex")
                        Dim TLRow As Integer = Converts.ToInt(DR.Item("RowIndex"), 0)
                        Dim v(TienLuong_LastCol) As String
                        Dim Empty As Boolean = True
                        For c As Integer = 0 To TienLuong_LastCol
                            v(c) = Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(DR.Item(c), "")).Value, "").Trim
                            If c > 0 AndAlso v(c) <> "" Then Empty = False
                        Next
                        If Empty Then Continue For
                        Dim r As String = CStr(RowIndex + 1)
                        For c As Integer = 0 To TienLuong_LastCol
                            If v(c) = "" Then Continue For
                            If c >= 6 AndAlso IsNumeric(v(c)) Then
                                WS.Cells(RowIndex, c).Value = Converts.ToDbl(v(c), 0)
                            Else
                                WS.Cells(RowIndex, c).Value = v(c)
                            End If
                        Next
                        If v(2) <> "" Then
                            ' A work: amounts = quantity x unit prices, and the maps of its row.
                            For c As Integer = 0 To 3
                                WS.Cells(RowIndex, 17 + c).Formula = "=M" & r & "*" & Global.RenreDex.mMath.ABCHex(13 + c) & r
                            Next
                            Dim Key As String = iHM & ConstDefinition.sp_iDataRow & v(2) & ConstDefinition.sp_iDataRow & v(3) & ConstDefinition.sp_iDataRow & v(4) & ConstDefinition.sp_iDataRow & TLRow
                            If Not TienLuong_CVMap.ContainsKey(Key) Then TienLuong_CVMap.Add(Key, RowIndex)
                            TienLuong_RowIndexConversion(iHM & ">" & TLRow) = RowIndex
                            TienLuong_RowIndexConversionInv(RowIndex) = iHM & ">" & TLRow
                            mRowIndexs.TL_xlsTL.Item(iHM & ConstDefinition.sp_iDataRow & TLRow) = CStr(RowIndex)
                        End If
                        RowIndex += 1
                    Next
                End If
                ' The item total: the sums of the works' amounts.
                WS.Cells(RowIndex, 3).Value = "CỘNG HẠNG MỤC"
                For c As Integer = 17 To 20
                    Dim col As String = Global.RenreDex.mMath.ABCHex(c)
                    WS.Range(col & (RowIndex + 1)).Formula = "=SUMIF(C" & (FirstRow + 1) & ":C" & RowIndex & ";""<>"";" & col & (FirstRow + 1) & ":" & col & RowIndex & ")"
                Next
                WS.Range("A" & (RowIndex + 1) & ":X" & (RowIndex + 1)).Font.Bold = True
                TienLuong_THMMap(iHM) = RowIndex
                mSGFunctions.SetBorders(WS.Range("A" & (FirstRow + 1) & ":X" & (RowIndex + 1)), SpreadsheetGear.BorderWeight.Hairline, SpreadsheetGear.LineStyle.Continuous)
                RowIndex += 2
            Next
            WS.Range("G6:X" & RowIndex).NumberFormat = "###,###,###,##0.###"
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "Write_TienLuong", "", Nothing)
            Return False
        End Try
    End Function
End Module
