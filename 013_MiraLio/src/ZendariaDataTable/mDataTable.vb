' Helpers for DataTables: an emptiness test, a single-value lookup through a DefaultView row
' filter, a copy that records out-of-memory failures, and a text format. In that format, a header
' of "name;type" pairs is joined by sp_iDataRow, and then each row is prefixed with sp_oDataRow
' and its fields are joined by sp_iDataRow. DataTable2Str, DataRows2Str and WriteTempForSave
' produce this format, and DataTableFromStr parses it back into a table. Each public function only
' calls its private twin of the same name with an underscore. Most of them report exceptions
' through BrameNix.mEEr.Report and return a fallback value instead of throwing.
Namespace EtaDataTable
Public Module mDataTable

#Region "Constants zone"
    ''' <summary>
    ''' Shared module state: _Clone resets it to False on every call and sets it True only when the
    ''' exception message contains "OutOfMemory", so read it right after Clone and before the next
    ''' call.
    ''' </summary>
    Public OutOfMemory As Boolean = False
#End Region
#Region "MiraLio public tables function."

    Public Function IsEmpty(ByVal tb As DataTable) As Boolean
        Return _IsEmpty(tb)
    End Function
    ''' <summary>
    ''' A null table, a null Rows collection and a table with columns but no rows all count as
    ''' empty.
    ''' </summary>
    Private Function _IsEmpty(ByVal tb As DataTable) As Boolean
        If tb Is Nothing Then Return True
        If tb.Rows Is Nothing Then Return True
        Return tb.Rows.Count <= 0
    End Function

    Public Function GetValue(ByVal TB As DataTable,
                             ByVal FindColumn As String, ByVal FindValue As String,
                             ByVal ValueColumn As String,
                             Optional ByVal DefaultValue As Object = Nothing,
                             Optional ByVal CheckColumnExists As Boolean = False) As Object
        Return _GetValue(TB, FindColumn, FindValue, ValueColumn, DefaultValue, CheckColumnExists)
    End Function
    Private Function _GetValue(ByVal TB As DataTable,
                               ByVal FindColumn As String, ByVal FindValue As String,
                               ByVal ValueColumn As String,
                               Optional ByVal DefaultValue As Object = Nothing,
                               Optional ByVal CheckColumnExists As Boolean = False) As Object
        ' Any failure, such as bad filter syntax or a missing ValueColumn, is reported and turned
        ' into DefaultValue.
        Try
            If IsEmpty(TB) Then Return DefaultValue
            If Trim(FindColumn) = "" Then Return DefaultValue
            If Trim(ValueColumn) = "" Then Return DefaultValue

            ' Counts the columns whose name equals either name, ignoring case, and stops at two.
            ' For example, FindColumn "ID" and ValueColumn "Name" against columns id, name, age
            ' reach 2 at "name". If both arguments name the same column, the count stays 1, so
            ' DefaultValue is returned.
            If CheckColumnExists Then
                Dim sCol As String
                Dim Cnt As Integer = 0
                For i As Integer = 0 To TB.Columns.Count - 1
                    sCol = TB.Columns(i).ColumnName.ToLower
                    If sCol = FindColumn.ToLower Or sCol = ValueColumn.ToLower Then
                        Cnt += 1
                        If Cnt >= 2 Then Exit For
                    End If
                Next

                If Cnt < 2 Then Return DefaultValue
            End If

            ' The filter is built by plain concatenation, so FindValue must already be a valid
            ' RowFilter literal: "ID" and "5" give "ID=5", while a text value needs its own
            ' quotes, as in 'abc'. The filter stays set on the caller's DefaultView after return.
            TB.DefaultView.RowFilter = FindColumn & "=" & FindValue
            ' ToTable copies only the rows that pass the filter; TB now refers to that copy, so
            ' the caller's table is not changed further.
            TB = TB.DefaultView.ToTable

            If IsEmpty(TB) Then Return DefaultValue

            ' When several rows match, the first row of the filtered view wins.
            Return TB.Rows(0).Item(ValueColumn)

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "DataTableFuncs.GetValue", "", Nothing)
            Return DefaultValue
        End Try
    End Function

    Public Function DataTable2Str(ByVal tb As DataTable) As String
        Return _DataTable2Str(tb)
    End Function
    Private Function _DataTable2Str(ByVal tb As DataTable) As String
        Try
            ' A null table or one without columns gives "", while a table with columns but no rows
            ' gives the header alone.
            If tb Is Nothing Then Return ""

            Dim iColumnCount As Integer = tb.Columns.Count
            If iColumnCount <= 0 Then Return ""

            Dim Result As String

            ' DataType.ToString gives the full type name. For example, columns A (Int32) and B
            ' (String) give "A;System.Int32" & sp_iDataRow & "B;System.String".
            Result = tb.Columns(0).ColumnName & ";" & tb.Columns(0).DataType.ToString
            For i As Integer = 1 To iColumnCount - 1
                Result &= BrameNix.ConstDefinition.sp_iDataRow & tb.Columns(i).ColumnName & ";" & tb.Columns(i).DataType.ToString
            Next

            Dim iRowCount As Integer = tb.Rows.Count

            If iColumnCount <= 0 Then Return Result

            ' Under 200 rows the text is concatenated in memory. Larger tables are written to a
            ' temp file named by the current ticks, then read back and appended, which yields the
            ' same text.
            If iRowCount < 200 Then
' GoTo target used when neither temp file can be opened, so large tables fall back to in-memory
' concatenation.
NormalWrite:
                For i As Integer = 0 To iRowCount - 1
                    Result &= BrameNix.ConstDefinition.sp_oDataRow & BrameNix.Converts.ToStr(tb.Rows(i).Item(0), "")
                    For j As Integer = 1 To iColumnCount - 1
                        Result &= BrameNix.ConstDefinition.sp_iDataRow & BrameNix.Converts.ToStr(tb.Rows(i).Item(j), "")
                    Next
                Next
            Else
                Dim sFile As String = BrameNix.ZentaLio.PathDataTemp & "\tmp_" & Now.Ticks & ".tmp"
                ' On a name clash, "_1" is inserted before the extension.
                If System.IO.File.Exists(sFile) Then sFile = sFile.Replace(".tmp", "_1.tmp")

                Dim sw As System.IO.StreamWriter
                Try
                    sw = New System.IO.StreamWriter(sFile, False, System.Text.Encoding.UTF8)
                Catch ex As Exception
                    Try
                        ' Second attempt, under the Temp folder of PathRoot.
                        sFile = BrameNix.ZentaLio.PathRoot & "Temp\tmp_" & Now.Ticks & ".tmp"
                        sw = New System.IO.StreamWriter(sFile, False, System.Text.Encoding.UTF8)
                    Catch ex2 As Exception
                        GoTo NormalWrite
                    End Try
                End Try
                With sw
                    For i As Integer = 0 To iRowCount - 1
                        .Write(BrameNix.ConstDefinition.sp_oDataRow & BrameNix.Converts.ToStr(tb.Rows(i).Item(0), ""))
                        For j As Integer = 1 To iColumnCount - 1
                            .Write(BrameNix.ConstDefinition.sp_iDataRow & BrameNix.Converts.ToStr(tb.Rows(i).Item(j), ""))
                        Next
                    Next
                End With
                sw.Close()
                sw.Dispose()
                GC.SuppressFinalize(sw)
                sw = Nothing

                ' The file is written and read back as UTF-8, and its contents follow the header
                ' exactly as the in-memory branch would have produced them.
                Result &= System.IO.File.ReadAllText(sFile)

                Try
                    ' A failed delete is ignored, so the temp file can be left behind.
                    Kill(sFile)
                Catch ex As Exception
                End Try
            End If

            Return Result

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "DataTableFuncs.Table2Str", "", Nothing)
            Return ""
        End Try
    End Function

    Public Function DataRows2Str(ByVal DRs() As DataRow) As String
        Return _DataRows2Str(DRs)
    End Function
    Private Function _DataRows2Str(ByVal DRs() As DataRow) As String
        Try
            ' The sentinel strings "Nothing", "Length=0" and "Error: ..." are not in the table
            ' format, so this output is for display and is not reliably read back by
            ' DataTableFromStr.
            If DRs Is Nothing Then Return "Nothing"
            If DRs.Length = 0 Then Return "Length=0"

            ' The header and the column count come from the first row's table, so a later row with
            ' fewer columns throws and the result becomes the error text.
            Dim tb As DataTable = DRs(0).Table

            Dim iColumnCount As Integer = tb.Columns.Count
            If iColumnCount <= 0 Then Return ""

            Dim Result As String

            Result = tb.Columns(0).ColumnName & ";" & tb.Columns(0).DataType.ToString
            For i As Integer = 1 To iColumnCount - 1
                Result &= BrameNix.ConstDefinition.sp_iDataRow & tb.Columns(i).ColumnName & ";" & tb.Columns(i).DataType.ToString
            Next

            Dim iRowCount As Integer = DRs.Length

            If iColumnCount <= 0 Then Return Result

            For i As Integer = 0 To iRowCount - 1
                Result &= BrameNix.ConstDefinition.sp_oDataRow & BrameNix.Converts.ToStr(DRs(i).Item(0), "")
                For j As Integer = 1 To iColumnCount - 1
                    Result &= BrameNix.ConstDefinition.sp_iDataRow & BrameNix.Converts.ToStr(DRs(i).Item(j), "")
                Next
            Next

            Return Result

        Catch ex As Exception
            Return "Error: " & ex.Message
        End Try
    End Function

    Public Function DataTableFromStr(ByVal tbStr As String) As DataTable
        Return _DataTableFromStr(tbStr)
    End Function
    Private Function _DataTableFromStr(ByVal tbStr As String) As DataTable
        Try
            If tbStr = "" Then Return Nothing

            ' Element 0 is the header and every later element is one row.
            Dim sRows() As String = Split(tbStr, BrameNix.ConstDefinition.sp_oDataRow)
            Dim sCols(), Col() As String
            Dim Tb As New DataTable

            ' Each header field must contain a ";". Without it, Col(1) is out of range and the
            ' whole call returns Nothing through the Catch.
            If sRows(0) = "" Then Return Nothing

            sCols = Split(sRows(0), BrameNix.ConstDefinition.sp_iDataRow)

            With Tb.Columns
                For i As Integer = 0 To sCols.Length - 1
                    Col = Split(sCols(i), ";")

                    If Col(1) = "" Then Col(1) = Col(1)
                    ' Type.GetType resolves full names such as "System.Int32", which DataTable2Str
                    ' writes for built-in types.
                    .Add(Col(0), System.Type.GetType(Col(1)))
                Next
            End With

            With Tb.Rows
                ' A header-only string gives an empty table that already has its columns.
                If sRows.Length > 1 Then
                    'Sao lại phải cần giá trị trắng, nếu chỉ cần Tên và kiểu dữ liệu thì sao @@.
                    For i As Integer = 1 To sRows.Length - 1
                        sCols = Split(sRows(i), BrameNix.ConstDefinition.sp_iDataRow)
                        ' Fields are added as strings and converted to each column's type; an empty
                        ' field in a non-string column (a DBNull, which DataTable2Str writes as "") is
                        ' read back as DBNull. More fields than columns fail the whole call.
                        Dim v(sCols.Length - 1) As Object
                        For c As Integer = 0 To sCols.Length - 1
                            v(c) = If(sCols(c) = "" AndAlso c < Tb.Columns.Count AndAlso Tb.Columns(c).DataType IsNot GetType(String), DBNull.Value, CObj(sCols(c)))
                        Next
                        .Add(v)
                    Next
                End If
            End With

            Return Tb
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "DataTableFuncs.DataTableFromStr", "", Nothing)
            Return Nothing
        End Try
    End Function

    Public Function Clone(ByVal TB As DataTable, Optional ByVal CallFrom As String = "") As DataTable
        Return _Clone(TB, CallFrom)
    End Function
    Private Function _Clone(ByVal TB As DataTable, Optional ByVal CallFrom As String = "") As DataTable
        OutOfMemory = False
        Try
            ' AcceptChanges commits pending edits on the source table itself, so its row states
            ' are cleared before Copy and the copy's rows are all Unchanged.
            TB.AcceptChanges()
            Return TB.Copy

        Catch ex As Exception
            ' The out-of-memory case is recognised only by the text of the message. A null TB
            ' fails with a different message, so it returns Nothing and leaves the flag False.
            If ex.Message.Contains("OutOfMemory") Then OutOfMemory = True

            BrameNix.mEEr.Report(ex, "DataTableFuncs._Clone  CallFrom: " & CallFrom, "", Nothing)
            Return Nothing
        End Try
    End Function

    Public Function WriteTempForSave(ByRef sw As IO.StreamWriter, ByVal TB As DataTable) As Boolean
        Return _WriteTempForSave(sw, TB)
    End Function
    ''' <summary>
    ''' Writes the same format as DataTable2Str straight to the caller's stream; the caller keeps
    ''' ownership and must flush and close it.
    ''' </summary>
    Private Function _WriteTempForSave(ByRef sw As IO.StreamWriter, ByVal TB As DataTable) As Boolean
        Try
            ' A null or rowless table writes nothing at all, not even the header, and still
            ' returns True. A table with rows but no columns returns False.
            If TB Is Nothing Then Return True
            If TB.Rows.Count = 0 Then Return True

            Dim iColumnCount As Integer = TB.Columns.Count
            If iColumnCount <= 0 Then Return False

            sw.Write(TB.Columns(0).ColumnName & ";" & TB.Columns(0).DataType.ToString)
            For i As Integer = 1 To iColumnCount - 1
                sw.Write(BrameNix.ConstDefinition.sp_iDataRow & TB.Columns(i).ColumnName & ";" & TB.Columns(i).DataType.ToString)
            Next

            Dim iRowCount As Integer = TB.Rows.Count
            If iColumnCount <= 0 Then Return True

            For i As Integer = 0 To iRowCount - 1
                sw.Write(BrameNix.ConstDefinition.sp_oDataRow & BrameNix.Converts.ToStr(TB.Rows(i).Item(0), ""))
                For j As Integer = 1 To iColumnCount - 1
                    sw.Write(BrameNix.ConstDefinition.sp_iDataRow & BrameNix.Converts.ToStr(TB.Rows(i).Item(j), ""))
                Next
            Next

            Return True

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "DataTableFuncs.WriteTempForSave", "", Nothing)
            Return False
        End Try
    End Function

#End Region

End Module
End Namespace
