' Wraps one OleDb connection to a Jet database file and runs text SQL, schema queries and column
' changes on it. Connect opens or reuses the connection and sets IsConnected. Execute and the
' methods built on it (Column_Add, Column_Remove) are gated on that flag. GetDataSet and the
' readers built on it (GetDataTable, GetDataRows, Column_Exist) check the connection's own State
' instead. Failures are caught and turned into False or Nothing, and may be passed to
' BrameNix.mEEr.Report. The _ShowEEr flag is shared instance state, so the last GetDataTable or
' GetDataRows call decides whether later failures in any method are reported.
Imports System.Data.OleDb

Public Class MyADO
    Private command As OleDbCommand
    Private connection As OleDbConnection
    Private adapter As OleDbDataAdapter
    ''' <summary>
    ''' Becomes True only after Open succeeds in Connect and is reset by Disconnect; Execute relies
    ''' on this flag rather than on the connection's State.
    ''' </summary>
    Public IsConnected As Boolean = False

    Public Function Connect(ByVal FileName As String, Optional ShowMsg As Boolean = False) As Boolean
        Return _Connect(FileName, ShowMsg)
    End Function
    ''' <summary>
    ''' Report switch shared by all methods. It starts True, and each GetDataTable or GetDataRows
    ''' call overwrites it with its ShowEEr argument, so the setting carries into later, unrelated
    ''' calls.
    ''' </summary>
    Private _ShowEEr As Boolean = True
    ''' <summary>
    ''' Never throws. A missing file returns False, with a message box only when ShowMsg is set, and
    ''' a failed open also returns False.
    ''' </summary>
    Private Function _Connect(ByVal FileName As String, Optional ByVal ShowMsg As Boolean = False) As Boolean
        Try
            If IO.File.Exists(FileName) Then
                ' An open connection is reused if its data source equals FileName, ignoring case.
                ' Any other open connection is closed first.
                If IsConnected AndAlso Me.connection IsNot Nothing AndAlso Me.connection.State = ConnectionState.Open Then
                    If String.Equals(Me.connection.DataSource, FileName, StringComparison.OrdinalIgnoreCase) Then
                        Return True
                    Else
                        connection.Close()
                    End If
                End If
                ' Uses the Jet 4.0 provider with FileName appended as the data source; each new
                ' connection object replaces the field.
                Dim ConnectionString As String = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & FileName
                connection = New OleDbConnection(ConnectionString)
                connection.Open()
                IsConnected = True
                Return True
            Else
                If ShowMsg Then MsgBox("Không tìm thấy tệp dữ liệu : " & FileName & ". Hãy kiểm tra lại dữ liệu !       ", MsgBoxStyle.Exclamation)
                Return False
            End If
        Catch ex As Exception
            If Me._ShowEEr Then BrameNix.mEEr.Report(ex, "MyADO.Connect", "", Nothing)
            Return False
        End Try
    End Function
    Public Function Disconnect() As Boolean
        Return _Disconnect()
    End Function
    ''' <summary>
    ''' Closes only when the flag says connected, so a second call still returns True. The
    ''' connection object is kept, so GetDataSet afterwards sees a closed State and returns Nothing.
    ''' </summary>
    Public Function _Disconnect() As Boolean
        Try
            If IsConnected = True Then
                connection.Close()
                IsConnected = False
            End If
            Return True
        Catch ex As Exception
            If Me._ShowEEr Then BrameNix.mEEr.Report(ex, "MyADO.Disconnect", "", Nothing)
            Return False
        End Try
    End Function

    Public Function DropTable(ByVal TableName As String) As Boolean
        Return _DropTable(TableName)
    End Function
    ''' <summary>
    ''' Dropping a table that does not exist returns True, so repeated calls for the same name all
    ''' succeed.
    ''' </summary>
    Private Function _DropTable(ByVal TableName As String) As Boolean
        Try
            If TableExist(TableName) = False Then Return True
            ''execute command
            command = New OleDbCommand("DROP TABLE " & TableName, connection)
            command.CommandType = CommandType.Text
            command.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            If Me._ShowEEr Then BrameNix.mEEr.Report(ex, "MyADO.DropTable", "", Nothing)
            Return False
        End Try
    End Function

    Public Function Execute(ByVal SQLStr As String) As Boolean
        Return _Execute(SQLStr)
    End Function
    ''' <summary>
    ''' Returns True when the statement runs without throwing; the affected-row count from
    ''' ExecuteNonQuery is discarded.
    ''' </summary>
    Private Function _Execute(ByVal SQL As String) As Boolean
        Try
            If IsConnected = False Then
                Return False
            Else
                command = New OleDbCommand(SQL, connection)
                command.CommandType = CommandType.Text
                command.ExecuteNonQuery()
                Return True
            End If
        Catch ex As Exception
            If Me._ShowEEr Then BrameNix.mEEr.Report(ex, "MyADO.Execute", "", Nothing)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Backs all the readers. It returns Nothing when there is no connection object or it is not
    ''' open. Otherwise it fills a new DataSet through a new adapter kept in the adapter field, and
    ''' the failure report includes the SQL text.
    ''' </summary>
    Private Function GetDataSet(ByVal strSelect As String) As DataSet
        Try
            If connection Is Nothing Then Return Nothing
            If connection.State = ConnectionState.Open Then
                Dim ds As New DataSet
                command = New OleDbCommand
                command.Connection = connection
                adapter = New OleDbDataAdapter(strSelect, connection)
                If adapter Is Nothing Then Return Nothing
                adapter.Fill(ds)
                Return ds
            Else
                Return Nothing
            End If
        Catch ex As Exception
            If Me._ShowEEr Then BrameNix.mEEr.Report(ex, "MyADO.GetDataSet: " & strSelect, "", Nothing)
            Return Nothing
        End Try
    End Function
    Public Function GetDataTable(ByVal SQLStr As String, Optional ShowEEr As Boolean = True) As DataTable
        Return _GetDataTable(SQLStr, ShowEEr)
    End Function
    ''' <summary>
    ''' Returns only the first table of the filled DataSet; a failed query or closed connection
    ''' gives Nothing rather than an empty table.
    ''' </summary>
    Private Function _GetDataTable(ByVal SQLStr As String, Optional ShowEEr As Boolean = True) As DataTable
        Try
            Me._ShowEEr = ShowEEr
            Dim DS As DataSet = GetDataSet(SQLStr)
            If DS Is Nothing Then Return Nothing
            If DS.Tables Is Nothing Then Return Nothing
            If DS.Tables.Count < 1 Then Return Nothing
            Return DS.Tables(0)
        Catch ex As Exception
            If Me._ShowEEr Then BrameNix.mEEr.Report(ex, "MyADO.GetDataTable", "", Nothing)
            Return Nothing
        End Try
    End Function
    Public Function GetDataRows(ByVal SQLStr As String, Optional ShowEEr As Boolean = True) As DataRow()
        Return _GetDataRows(SQLStr, ShowEEr)
    End Function
    ''' <summary>
    ''' Select() with no filter returns every row of the first table as an array. A query matching
    ''' nothing gives a zero-length array, while a failure gives Nothing.
    ''' </summary>
    Private Function _GetDataRows(ByVal SQLStr As String, Optional ShowEEr As Boolean = True) As DataRow()
        Try
            Me._ShowEEr = ShowEEr
            Dim DS As DataSet = GetDataSet(SQLStr)
            If DS Is Nothing Then Return Nothing
            If DS.Tables Is Nothing Then Return Nothing
            If DS.Tables.Count < 1 Then Return Nothing
            Return DS.Tables(0).Select()
        Catch ex As Exception
            If Me._ShowEEr Then BrameNix.mEEr.Report(ex, "MyADO.GetDataTable", "", Nothing)
            Return Nothing
        End Try
    End Function
    Public Function TableList() As String()
        Return _TableList()
    End Function

    ''' <summary>
    ''' The schema restrictions are catalog, schema, table name and table type. Only the fourth is
    ''' set, to TABLE, so views and system tables are left out.
    ''' </summary>
    Private Function _TableList() As String()
        Dim i As Integer
        Try
            If connection Is Nothing Then Return Nothing
            Dim userTables As DataTable
            userTables = connection.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New [Object]() {Nothing, Nothing, Nothing, "TABLE"})
            ' With zero rows the upper bound is -1, which yields an empty array rather than
            ' Nothing.
            Dim result(userTables.Rows.Count - 1) As String
            If userTables.Rows.Count > 0 Then
                For i = 0 To userTables.Rows.Count - 1
                    result(i) = userTables.Rows(i)("TABLE_NAME")
                Next
            End If
            Return result
        Catch
            ' Failures here return Nothing without being passed to the error report.
            Return Nothing
        End Try
    End Function
    Public Function TableExist(ByVal TableName As String) As Boolean
        Return _TableExist(TableName)
    End Function
    Private Function _TableExist(ByVal TableName As String) As Boolean
        Dim row As DataRow
        Dim column As DataColumn
        Try
            If connection Is Nothing Then Return True
            Dim DT As DataTable
            ' Uses the same TABLE-type schema query as TableList, so a view with the given name is
            ' not matched.
            DT = connection.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New [Object]() {Nothing, Nothing, Nothing, "TABLE"})
            If DT.Rows.Count > 0 Then
                For Each row In DT.Rows
                    For Each column In DT.Columns
                        ' Only TABLE_NAME of the schema row is compared, case-insensitively.
                        If column.ColumnName = "TABLE_NAME" AndAlso row(column).ToString.ToUpper = TableName.ToUpper Then
                            Return True
                        End If
                    Next
                Next
            End If
            Return False
        Catch ex As Exception
            If Me._ShowEEr Then BrameNix.mEEr.Report(ex, "MyADO.TableExist", "", Nothing)
            Return False
        End Try
    End Function
    Public Function Column_Exist(ByVal TableName As String, ByVal ColumnName As String) As Boolean
        Return _Column_Exist(TableName, ColumnName)
    End Function
    Private Function _Column_Exist(ByVal TableName As String, ByVal ColumnName As String) As Boolean
        Try
            ' TOP 1 keeps the read small. Fill still builds columns from the result schema when
            ' the table has no rows, so an empty table is handled. A missing table makes
            ' GetDataSet return Nothing, and this method then returns False.
            Dim DS As DataSet = GetDataSet("SELECT TOP 1 * FROM " & TableName)
            If DS Is Nothing Then Return False
            If DS.Tables Is Nothing Then Return False
            If DS.Tables.Count < 1 Then Return False
            Dim DT As DataTable = DS.Tables(0)
            If DT Is Nothing Then Return False
            If DT.Columns.Count < 1 Then Return False
            Return (DT.Columns.IndexOf(ColumnName) > -1)
        Catch ex As Exception
            If Me._ShowEEr Then BrameNix.mEEr.Report(ex, "MyADO.Column_Exist", "", Nothing)
            Return False
        End Try
    End Function
    Public Function Column_Add(ByVal TableName As String, ByVal NewColumnName As String, ByVal NewColumnType As String) As Boolean
        Return _Column_Add(TableName, NewColumnName, NewColumnType)
    End Function
    Private Function _Column_Add(ByVal TableName As String, ByVal NewColumnName As String, ByVal NewColumnType As String) As Boolean
        Try
            ' Example: ("Items", "Qty", "INTEGER") runs ALTER TABLE Items ADD COLUMN Qty INTEGER
            ' through Execute, so it also needs IsConnected to be True.
            If Trim(TableName) = "" Then Return False
            If Trim(NewColumnName) = "" Then Return False
            If Trim(NewColumnType) = "" Then Return False
            Return Execute("ALTER TABLE " & TableName & " ADD COLUMN " & NewColumnName & " " & NewColumnType)
        Catch ex As Exception
            If Me._ShowEEr Then BrameNix.mEEr.Report(ex, "MyADO.Column_Add", "", Nothing)
            Return False
        End Try
    End Function
    Public Function Column_Remove(ByVal TableName As String, ByVal ColumnName As String) As Boolean
        Return _Column_Remove(TableName, ColumnName)
    End Function
    Private Function _Column_Remove(ByVal TableName As String, ByVal ColumnName As String) As Boolean
        Try
            ' Only the column name is checked for blanks; TableName is passed on to Execute
            ' unchanged.
            If Trim(ColumnName) = "" Then Return False
            Return Execute("ALTER TABLE " & TableName & " DROP COLUMN " & ColumnName)
        Catch ex As Exception
            If Me._ShowEEr Then BrameNix.mEEr.Report(ex, "MyADO.Column_Remove", "", Nothing)
            Return False
        End Try
    End Function
End Class
