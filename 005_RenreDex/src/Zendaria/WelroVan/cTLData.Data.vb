Imports BrameNix.ConstDefinition

Namespace Zendaria.WelroVan
''' <summary>
''' The table behind the quantities data: one DataRow per sheet row, found by its RowIndex, with the columns of
''' the quantities sheet (as GridTL's DataClear lays them out, the amounts GTVL..GTM and coefficients HSVL..HSM as Double) and RowID. Stored by DataClass as the rows in
''' RowIndex order joined by sp_oDataRow, each row's cells joined by sp_iDataRow; New(Str) reads that back.
''' </summary>
<Serializable()> Partial Public Class cTLData

    Private Shared ReadOnly IntColumns() As String = {"RowIndex", "Height", "RowID"}
    ' The amounts and coefficients are numbers (ClearCell resets them to 0, HSVL/HSNC/HSM to 1; the sheet sums GT*).
    Private Shared ReadOnly DoubleColumns() As String = {"GTVL", "GTVLp", "GTNC", "GTM", "HSVL", "HSNC", "HSM"}
    Private Shared ReadOnly ColumnNames() As String = {"State", "STT", "MSCV", "TenCV", "DVTinh", "TenCK", "SoCK", "Dai", "Rong", "Cao",
        "HSPhu", "KLPhu", "KL", "DGVL", "DGVLp", "DGNC", "DGM", "GTVL", "GTVLp", "GTNC", "GTM", "HSVL", "HSNC", "HSM",
        "RowIndex", "Height", "TenTinh", "TenDG", "DG_Goc", "DG_TB", "DG_HT", "VTs", "TienDo", "DGChietTinh", "Infos",
        "Nhom", "MoreInfo", "RowID"}

    Public Sub New()
        DataClear()
    End Sub

    ''' <summary>A table of iRowCount blank rows (RowIndex 0 .. iRowCount-1).</summary>
    Public Sub New(ByVal iRowCount As Integer)
        DataClear()
        If iRowCount > 0 Then RowAdd(0, iRowCount)
    End Sub

    ''' <summary>The table written by DataClass.</summary>
    Public Sub New(ByVal Str As String)
        DataClear()
        If Str = "" Then Exit Sub
        For Each rowStr As String In Split(Str, sp_oDataRow)
            Dim cells() As String = Split(rowStr, sp_iDataRow)
            Dim dr As DataRow = _Data.NewRow
            For i As Integer = 0 To Math.Min(cells.Length, ColumnNames.Length) - 1
                If Array.IndexOf(IntColumns, ColumnNames(i)) >= 0 Then
                    dr(i) = BrameNix.Converts.ToInt(cells(i), 0)
                ElseIf Array.IndexOf(DoubleColumns, ColumnNames(i)) >= 0 Then
                    dr(i) = BrameNix.Converts.ToDbl(cells(i), If(ColumnNames(i).StartsWith("HS"), 1, 0))
                Else
                    dr(i) = cells(i)
                End If
            Next
            _Data.Rows.Add(dr)
        Next
        _Data.AcceptChanges()
    End Sub

    Friend Sub DataClear()
        _Data = New DataTable()
        For Each c As String In ColumnNames
            If Array.IndexOf(IntColumns, c) >= 0 Then
                _Data.Columns.Add(c, GetType(Int32))
            ElseIf Array.IndexOf(DoubleColumns, c) >= 0 Then
                _Data.Columns.Add(c, GetType(Double))
            Else
                _Data.Columns.Add(c, GetType(String))
            End If
        Next
    End Sub

    Public Property Data() As DataTable
        Get
            Return _Data
        End Get
        Set(ByVal value As DataTable)
            _Data = value
        End Set
    End Property

    Friend Function DataClass() As String
        If _Data Is Nothing Then Return ""
        Dim rows As New List(Of String)
        For Each dr As DataRow In _Data.Select("", "RowIndex")
            Dim cells(ColumnNames.Length - 1) As String
            For i As Integer = 0 To ColumnNames.Length - 1
                cells(i) = BrameNix.Converts.ToStr(dr(ColumnNames(i)), "")
            Next
            rows.Add(String.Join(sp_iDataRow, cells))
        Next
        Return String.Join(sp_oDataRow, rows.ToArray)
    End Function

    Friend ReadOnly Property RowCount() As Integer
        Get
            If _Data Is Nothing Then Return 0
            Return _Data.Rows.Count
        End Get
    End Property

    ''' <summary>The largest RowIndex, -1 for an empty table.</summary>
    Friend ReadOnly Property LastRowIndex() As Integer
        Get
            If _Data Is Nothing OrElse _Data.Rows.Count = 0 Then Return -1
            Dim Rows() As DataRow = _Data.Select("", "RowIndex")
            Return CInt(Rows(Rows.Length - 1)("RowIndex"))
        End Get
    End Property

    ''' <summary>The row whose RowIndex is RowIndex, or Nothing.</summary>
    Default Friend Property Item(ByVal RowIndex As Integer) As DataRow
        Get
            Return DataRow(RowIndex)
        End Get
        Set(ByVal value As DataRow)
            DataRow(RowIndex) = value
        End Set
    End Property

    Friend ReadOnly Property Row(ByVal RowIndex As Integer) As DataRow
        Get
            Return DataRow(RowIndex)
        End Get
    End Property

    Friend Property DataRow(ByVal RowIndex As Integer) As DataRow
        Get
            If _Data Is Nothing Then Return Nothing
            Dim Rows() As DataRow = _Data.Select("RowIndex=" & CStr(RowIndex))
            If Rows.Length = 0 Then Return Nothing
            Return Rows(0)
        End Get
        Set(ByVal value As DataRow)
            Dim r As DataRow = DataRow(RowIndex)
            If r Is Nothing OrElse value Is Nothing Then Exit Property
            r.ItemArray = value.ItemArray
            r("RowIndex") = RowIndex
        End Set
    End Property

    ''' <summary>The stored text of a cell (ColumnIndex counts from 0, as the columns of Data).</summary>
    Friend Property Cell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Object
        Get
            Dim r As DataRow = DataRow(RowIndex)
            If r Is Nothing Then Return Nothing
            Return r(ColumnIndex)
        End Get
        Set(ByVal value As Object)
            Dim r As DataRow = DataRow(RowIndex)
            If r Is Nothing Then Exit Property
            r(ColumnIndex) = value
        End Set
    End Property

    Friend Property Cell(ByVal R As DataRow, ByVal ColumnIndex As Integer) As Object
        Get
            If R Is Nothing Then Return Nothing
            Return R(ColumnIndex)
        End Get
        Set(ByVal value As Object)
            If R Is Nothing Then Exit Property
            R(ColumnIndex) = value
        End Set
    End Property

    ''' <summary>
    ''' Adds rCount blank rows at RowIndex (at the end when RowIndex is -1 or past the end), shifting the rows at
    ''' and after it down with the formulas that name them (by RowID: each row's RowIndex after the insert); a blank row has STT 0 (the sheet's totals filter on STT>=0), the coefficients HSVL, HSNC, HSM at 1 and the amounts GTVL, GTVLp, GTNC, GTM at 0
    ''' (the sheet draws them as numbers). Returns the new rows.
    ''' </summary>
    Friend Function RowAdd(Optional ByVal RowIndex As Integer = -1, Optional ByVal rCount As Integer = 1) As DataRow()
        Dim last As Integer = LastRowIndex
        If RowIndex < 0 OrElse RowIndex > last Then RowIndex = last + 1
        For Each r As DataRow In _Data.Rows
            r("RowID") = If(CInt(r("RowIndex")) >= RowIndex, CInt(r("RowIndex")) + rCount, CInt(r("RowIndex")))
        Next
        IDFormula.mIDFormula.ConvertAllTo_IDFormulas(_Data)
        For Each r As DataRow In _Data.Select("RowIndex>=" & RowIndex)
            r("RowIndex") = CInt(r("RowIndex")) + rCount
        Next
        Dim added As New List(Of DataRow)
        For i As Integer = 0 To rCount - 1
            Dim dr As DataRow = _Data.NewRow
            For Each c As DataColumn In _Data.Columns
                If c.DataType Is GetType(String) Then dr(c) = ""
            Next
            dr("STT") = "0" : dr("HSVL") = 1 : dr("HSNC") = 1 : dr("HSM") = 1
            dr("GTVL") = 0 : dr("GTVLp") = 0 : dr("GTNC") = 0 : dr("GTM") = 0
            dr("RowIndex") = RowIndex + i
            dr("Height") = 0
            dr("RowID") = RowIndex + i
            _Data.Rows.Add(dr)
            added.Add(dr)
        Next
        IDFormula.mIDFormula.ConvertAllTo_NormalFormulas(_Data)
        _Data.AcceptChanges()
        Return added.ToArray
    End Function

    ' Groups: a row whose MSCV is "Ñ" heads a group that runs to the RowIndex kept in its DVTinh; a collapsed
    ' header (and any hidden row) has Height -1, a shown one 0 or more (as MakeScrollMap and the sheet read them).

    ''' <summary>RowIndex of the group header above (or at) RowIndex whose group reaches RowIndex; -1 if none.</summary>
    Friend Function GetParentGroup(ByVal RowIndex As Integer) As Integer
        If _Data Is Nothing Then Return -1
        Dim heads() As DataRow = _Data.Select("(MSCV='Ñ') AND (RowIndex<=" & RowIndex & ")", "RowIndex DESC")
        For Each h As DataRow In heads
            If BrameNix.Converts.ToInt(h("DVTinh"), -1) >= RowIndex Then Return CInt(h("RowIndex"))
        Next
        Return -1
    End Function

    ''' <summary>Collapses the group of RowIndex (the header itself or its parent group); every group for -1.</summary>
    Friend Sub Collapse(ByVal RowIndex As Integer)
        For Each h As DataRow In GroupHeaders(RowIndex)
            h("Height") = -1
        Next
    End Sub

    ''' <summary>Shows the row at RowIndex again (a collapsed header or a hidden row); every group header for -1.</summary>
    Friend Sub Expand(ByVal RowIndex As Integer)
        If RowIndex = -1 Then
            For Each h As DataRow In GroupHeaders(-1)
                h("Height") = 0
            Next
            Exit Sub
        End If
        Dim r As DataRow = DataRow(RowIndex)
        If r IsNot Nothing AndAlso BrameNix.Converts.ToInt(r("Height"), 0) < 0 Then r("Height") = 0
    End Sub

    Private Function GroupHeaders(ByVal RowIndex As Integer) As DataRow()
        If _Data Is Nothing Then Return New DataRow() {}
        If RowIndex = -1 Then Return _Data.Select("MSCV='Ñ'")
        Dim r As DataRow = DataRow(RowIndex)
        If r IsNot Nothing AndAlso BrameNix.Converts.ToStr(r("MSCV"), "") = "Ñ" Then Return New DataRow() {r}
        Dim p As Integer = GetParentGroup(RowIndex)
        If p < 0 Then Return New DataRow() {}
        Return New DataRow() {DataRow(p)}
    End Function

    ''' <summary>Sets each group header's last row (DVTinh) to the row before the next header, or the last row.</summary>
    Friend Sub ResetGroupsLastRow()
        If _Data Is Nothing Then Exit Sub
        Dim heads() As DataRow = _Data.Select("MSCV='Ñ'", "RowIndex")
        Dim last As Integer = LastRowIndex
        For i As Integer = 0 To heads.Length - 1
            Dim endRow As Integer = If(i < heads.Length - 1, CInt(heads(i + 1)("RowIndex")) - 1, last)
            heads(i)("DVTinh") = CStr(endRow)
        Next
    End Sub

    ''' <summary>
    ''' Removes rCount rows from RowIndex on; the rows after them move up (the reverse of RowAdd) and the formulas
    ''' follow the rows they name (by RowID: each row's RowIndex, a removed row's that of the row above, so that a
    ''' range ending on it ends there). The group rows' last rows are set again by ResetGroupsLastRow, as after RowAdd.
    ''' Nothing is removed when the table holds no row at RowIndex (the sheet's title rows come before its first row).
    ''' </summary>
    Friend Sub RowRemove(ByVal RowIndex As Integer, Optional ByVal rCount As Integer = 1)
        If _Data Is Nothing OrElse DataRow(RowIndex) Is Nothing OrElse rCount < 1 Then Exit Sub
        For Each r As DataRow In _Data.Rows
            r("RowID") = If(CInt(r("RowIndex")) >= RowIndex AndAlso CInt(r("RowIndex")) < RowIndex + rCount, RowIndex - 1, CInt(r("RowIndex")))
        Next
        IDFormula.mIDFormula.ConvertAllTo_IDFormulas(_Data)
        For Each r As DataRow In _Data.Select("(RowIndex>=" & RowIndex & ")AND(RowIndex<" & (RowIndex + rCount) & ")")
            _Data.Rows.Remove(r)
        Next
        For Each r As DataRow In _Data.Select("RowIndex>=" & (RowIndex + rCount))
            r("RowIndex") = CInt(r("RowIndex")) - rCount
        Next
        IDFormula.mIDFormula.ConvertAllTo_NormalFormulas(_Data)
        _Data.AcceptChanges()
    End Sub

    ''' <summary>Empties the row at RowIndex: a blank row as RowAdd makes it (STT 0, coefficients 1, amounts 0), its RowIndex and RowID kept.</summary>
    Friend Sub RowClear(ByVal RowIndex As Integer)
        Dim dr As DataRow = DataRow(RowIndex)
        If dr Is Nothing Then Exit Sub
        For Each c As DataColumn In _Data.Columns
            If c.DataType Is GetType(String) Then dr(c) = ""
        Next
        dr("STT") = "0" : dr("HSVL") = 1 : dr("HSNC") = 1 : dr("HSM") = 1
        dr("GTVL") = 0 : dr("GTVLp") = 0 : dr("GTNC") = 0 : dr("GTM") = 0
        dr("Height") = 0
    End Sub

    ''' <summary>
    ''' The formula of a cell (the part after sp_iCell; "" for none). Setting a formula ("=...") stores it with its
    ''' worked-out value before it ("value" &amp; sp_iCell &amp; "=formula"; a cell in the full Range layout keeps
    ''' its font and colours); any other text is stored as the cell's value.
    ''' </summary>
    Friend Property CellFormula(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As String
        Get
            Dim dr As DataRow = DataRow(RowIndex)
            If dr Is Nothing Then Return ""
            Return New MiraLio.WelroVan.Range(RowIndex, ColumnIndex, BrameNix.Converts.ToStr(dr(ColumnIndex), "")).Formula
        End Get
        Set(ByVal value As String)
            Dim dr As DataRow = DataRow(RowIndex)
            If dr Is Nothing Then Exit Property
            If value Is Nothing OrElse Not value.Trim.StartsWith("=") Then
                dr(ColumnIndex) = If(value, "")
                Exit Property
            End If
            value = value.Trim
            Dim v As Double = TinhGiaTriCongThuc(value)
            Dim s As String = BrameNix.Converts.ToStr(dr(ColumnIndex), "")
            If Split(s, sp_iCell).Length >= 8 Then
                Dim rg As New MiraLio.WelroVan.Range(RowIndex, ColumnIndex, s)
                rg.Value = v
                rg.Formula = value
                dr(ColumnIndex) = rg.ToStrX
            Else
                dr(ColumnIndex) = v & sp_iCell & value
            End If
        End Set
    End Property

End Class
End Namespace
