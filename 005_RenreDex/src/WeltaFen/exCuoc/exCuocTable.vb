Imports BrameNix
Imports SpreadsheetGear

Namespace WeltaFen
''' <summary>
''' Writes an item's freight table (road, river or hand haulage sheet of the regions that have no writer of their
''' own layout) onto the export's freight sheet: the item's name, then the table's rows with each grid column in
''' the sheet column of the same position (so the total column the item's settings name, e.g. "W", is the same),
''' and the map of each material's row: item, code, name, unit, total freight (2 decimals) -> sheet row.
''' </summary>
Friend Module exCuocTable
    Private ReadOnly MetaCols() As String = {"State", "Nhom", "RowStyle", "RowIndex", "Height", "LastTime", "MoreInfo"}

    Friend Function Write_CuocTable_HM(ByVal HMData As cHMData, ByVal Tb As DataTable, ByVal WS As IWorksheet, ByRef RowIndex As Integer, ByVal VTMap As Hashtable, ByVal iHMIndex As Integer) As Boolean
        Try
            If HMData Is Nothing OrElse WS Is Nothing Then Return False
            WS.WindowInfo.DisplayZeros = False
            With WS.Cells(RowIndex, 1)
                .Value = "HẠNG MỤC: " & HMData.TenHM
                .Font.Bold = True
            End With
            RowIndex += 1
            If Tb Is Nothing OrElse Tb.Rows.Count <= 1 Then RowIndex += 1 : Return True
            Dim ColTong As Integer = Tb.Columns.IndexOf("TongCuoc")
            Dim FirstRow As Integer = RowIndex
            Dim Rows() As DataRow = If(Tb.Columns.Contains("RowIndex"), Tb.Select("", "RowIndex"), Tb.Select())
            For Each DR As DataRow In Rows
                Dim Any As Boolean = False
                For c As Integer = 0 To Tb.Columns.Count - 1
                    If Array.IndexOf(MetaCols, Tb.Columns(c).ColumnName) >= 0 Then Continue For
                    Dim R As New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(DR.Item(c), ""))
                    Dim v As String = Converts.ToStr(R.Value, "")
                    If v = "" Then Continue For
                    Any = True
                    If c > 4 AndAlso IsNumeric(v) Then
                        WS.Cells(RowIndex, c).Value = Converts.ToDbl(v, 0)
                    Else
                        WS.Cells(RowIndex, c).Value = v
                    End If
                    If R.FontBold Then WS.Cells(RowIndex, c).Font.Bold = True
                Next
                If Not Any Then Continue For
                Dim MSVT As String = Converts.ToStr(WS.Cells(RowIndex, 2).Value, "").Trim
                If MSVT <> "" Then
                    Dim Tong As Double = If(ColTong >= 0, Converts.ToDbl(WS.Cells(RowIndex, ColTong).Value, 0), 0)
                    Dim Key As String = iHMIndex & ConstDefinition.sp_iDataRow & MSVT & ConstDefinition.sp_iDataRow _
                        & Converts.ToStr(WS.Cells(RowIndex, 3).Value, "").Trim & ConstDefinition.sp_iDataRow _
                        & Converts.ToStr(WS.Cells(RowIndex, 4).Value, "").Trim & ConstDefinition.sp_iDataRow & MiraLio.EtaMath.mMath.Round(Tong, 2)
                    If Not VTMap.ContainsKey(Key) Then VTMap.Add(Key, RowIndex)
                End If
                RowIndex += 1
            Next
            If RowIndex > FirstRow Then
                SG.mSGFunctions.SetBorders(WS.Range(FirstRow, 0, RowIndex - 1, Tb.Columns.Count - 1), BorderWeight.Hairline, LineStyle.Continuous)
                WS.Range(FirstRow, 5, RowIndex - 1, Tb.Columns.Count - 1).NumberFormat = "###,###,###,##0.###"
            End If
            RowIndex += 1
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "Write_CuocTable_HM", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>The item's table by its name in the export data, or by its name in the older export data.</summary>
    Friend Function CuocTable(ByVal HMData As cHMData, ByVal Name As String, ByVal OldName As String) As DataTable
        If HMData Is Nothing Then Return Nothing
        Dim t As DataTable = TryCast(HMData.Datas(Name), DataTable)
        If t Is Nothing Then t = TryCast(HMData.Datas(OldName), DataTable)
        Return t
    End Function
End Module
End Namespace
