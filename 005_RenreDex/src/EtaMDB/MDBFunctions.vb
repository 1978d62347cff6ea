' Converts a DataTable to and from one delimited string, and copies a DataRow into an object
' array. DataTable2Str writes a header of "name;type" fields joined by iDataRow, then each row
' prefixed by oDataRow with its cells joined by iDataRow. Str2DataTable parses that same layout
' back into a typed table, and DataTableStrToRowArray only splits it into header and row strings.
' Each function reports any exception through BrameNix.mEEr.Report and returns "" or Nothing
' instead of throwing.
Option Strict Off
Option Explicit On

Imports RenreDex.MiraLio
Imports RenreDex.EtaDao

Imports System.IO
Imports System.Data
Imports System.Text
Imports ZenriRen
Imports SpreadsheetGear

Namespace EtaMDB


Module MDBFunctions
    ''' <summary>
    ''' Separates the fields of the header and the cells of each row.
    ''' </summary>
    Private iDataRow As String = "¶¿"
    ''' <summary>
    ''' Starts each data row, so splitting on it gives the header first and then one string per row.
    ''' </summary>
    Private oDataRow As String = "¶º"

    Friend Function DataTable2Str(ByVal tb As DataTable) As String
        Try

            If tb Is Nothing Then Return ""
            Dim NRows As Integer = tb.Rows.Count
            If NRows <= 0 Then Return ""
            Dim NCols As Integer = tb.Columns.Count
            If NCols <= 0 Then Return ""

            ' Tables of 20 rows or fewer are built in memory; larger ones are written to a temp
            ' file and read back, since each &= in the in-memory path copies the whole string so
            ' far.
            If NRows <= 20 Then GoTo Phuong_Phap_Ve_Cong

            Dim stWriter As StreamWriter = Nothing
            Dim fName As String = BrameNix.ZentaLio.PathData & "Temp\" & BrameNix.DateTime.mDateTime.FixDateTime_hMsm(Now) & ".etmp"
            Try
                stWriter = New StreamWriter(fName, False, System.Text.Encoding.UTF8)
            Catch ex As System.Exception
                ' If the file cannot be created under PathData, PathRoot is tried next; if that
                ' also fails, the in-memory path is used.
                fName = BrameNix.ZentaLio.PathRoot & "Temp\" & BrameNix.DateTime.mDateTime.FixDateTime_hMsm(Now) & ".etmp"
                Try
                    stWriter = New StreamWriter(fName, False, System.Text.Encoding.UTF8)
                Catch ex1 As System.Exception
                    GoTo Phuong_Phap_Ve_Cong    'Sang phuong phap dom tung o
                End Try
            End Try

            Try
                With stWriter
                    .Write(tb.Columns(0).ColumnName & ";" & tb.Columns(0).DataType.ToString)
                    For iCol As Integer = 1 To NCols - 1
                        .Write(iDataRow & tb.Columns(iCol).ColumnName & ";" & tb.Columns(iCol).DataType.ToString)
                    Next
                    For iRow As Integer = 0 To NRows - 1
                        .Write(oDataRow & BrameNix.Converts.ToStr(tb.Rows(iRow)(0)))
                        For iCol As Integer = 1 To NCols - 1
                            .Write(iDataRow & BrameNix.Converts.ToStr(tb.Rows(iRow)(iCol)))
                        Next
                    Next
                End With
            Catch ex As System.Exception
                ' The Finally block runs before the jump, so the writer is always closed even when
                ' writing fails.
                GoTo Phuong_Phap_Ve_Cong    'Sang phuong phap dom tung o
            Finally
                stWriter.Close()
                stWriter.Dispose()
                GC.SuppressFinalize(stWriter)
                stWriter = Nothing
            End Try
            ' The whole file is the result; a failed delete below is only reported, and the string
            ' is still returned.
            Dim tbStr As String = MiraLio.mSystem.ReadStrFile(fName, False)

            Try
                Kill(fName)
            Catch ex As System.Exception
                BrameNix.mEEr.Report(ex, "DataTable2Str Kill Temp file")
            End Try
            Return tbStr


' Example: columns A (Int32) and B (String) with one row 1,"x" give
' "A;System.Int32¶¿B;System.String¶º1¶¿x".
Phuong_Phap_Ve_Cong:
            Dim str As String = tb.Columns(0).ColumnName & ";" & tb.Columns(0).DataType.ToString
            For iCol As Integer = 1 To NCols - 1
                str &= iDataRow & tb.Columns(iCol).ColumnName & ";" & tb.Columns(iCol).DataType.ToString
            Next
            For iRow As Integer = 0 To NRows - 1
                str &= oDataRow & BrameNix.Converts.ToStr(tb.Rows(iRow)(0))
                For iCol As Integer = 1 To NCols - 1
                    str &= iDataRow & BrameNix.Converts.ToStr(tb.Rows(iRow)(iCol))
                Next
            Next
            Return str

        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "MDBFunctions.Table2Str")
            Return ""
        End Try
    End Function

    Friend Function Str2DataTable(ByVal tbStr As String) As DataTable
        Try

            ' A header with no oDataRow gives a table with columns but no rows (see the check
            ' after the column loop).
            If tbStr = "" Then Return Nothing
            Dim _aRows As String() = Split(tbStr, oDataRow)
            Dim _aCols As String() = Split(_aRows(0), iDataRow)
            ' A header with a single field that is no "name;type" column returns Nothing.
            If _aCols.Length = 1 AndAlso Split(_aCols(0), ";").Length <> 2 Then Return Nothing
            Dim _aAtt() As String
            Dim tb As New DataTable, cCol As DataColumnCollection = tb.Columns
            For iCol As Integer = 0 To _aCols.Length - 1
                _aAtt = Split(_aCols(iCol), ";")
                ' Fields that do not split into exactly name and type are skipped, so later cells
                ' may shift onto the wrong columns.
                If _aAtt.Length = 2 Then
                    ' Type.GetType resolves the full names written by DataTable2Str, such as
                    ' "System.Int32".
                    cCol.Add(_aAtt(0), Type.GetType(_aAtt(1)))
                End If
            Next
            cCol = Nothing

            If _aRows.Length = 1 Then Return tb
            Dim cRow As DataRowCollection = tb.Rows
            For iRow As Integer = 1 To _aRows.Length - 1
                _aCols = Split(_aRows(iRow), iDataRow)
                ' Cells are added as strings and converted by the DataTable to each column's type; an empty cell of a
                ' column of another type (a DBNull, which DataTable2Str writes as "") is read back as DBNull.
                Dim v(_aCols.Length - 1) As Object
                For iCol As Integer = 0 To _aCols.Length - 1
                    v(iCol) = If(_aCols(iCol) = "" AndAlso iCol < tb.Columns.Count AndAlso tb.Columns(iCol).DataType IsNot GetType(String), DBNull.Value, CObj(_aCols(iCol)))
                Next
                ' A row with more cells than columns makes Add throw, and the whole call then
                ' returns Nothing.
                cRow.Add(v)
            Next
            cRow = Nothing

            Return tb

        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "DataTableFuncs.Str2DataTable")
            Return Nothing
        End Try
    End Function

    Friend Function DataTableStrToRowArray(ByVal tbStr As String) As String()
        Try
            If tbStr = "" Then Return Nothing
            ' Element 0 is the header of column names and types; each later element is one row's
            ' cells joined by iDataRow.
            Return Split(tbStr, oDataRow)
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "DataTableStrToRowArray")
            Return Nothing
        End Try
    End Function

    Friend Function DataRow2ObjArr(ByVal DR As DataRow, ByVal RowIndex As Integer) As Object()
        Try
            If DR Is Nothing Then Return Nothing
            Dim POS_RowIndex As Integer = -1
            With DR.Table.Columns
                ' IndexOf gives -1 when the table has no "RowIndex" column, and the row values are
                ' then copied unchanged.
                POS_RowIndex = .IndexOf("RowIndex")
                Dim NCols As Integer = .Count
                Dim _arr(NCols - 1) As Object
                With DR
                    For iCol As Integer = 0 To NCols - 1
                        _arr(iCol) = .Item(iCol)
                    Next
                End With
                ' The caller's index replaces the stored value, so the array carries the row's
                ' position as the caller sees it.
                If POS_RowIndex >= 0 Then _arr(POS_RowIndex) = RowIndex
                Return _arr
            End With
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "MDBFunctions.DataRow2ObjArr")
            Return Nothing
        End Try
    End Function

End Module

End Namespace
