''' <summary>
''' Looks up a row of the given table by primary key value through Rows.Find, so the table needs a
''' primary key and RowIndex must be a key value.
''' </summary>
Public Module mData

    Public Property GetDataRow(ByVal Data As DataTable, ByVal RowIndex As Integer) As DataRow
        Get
            Return Data.Rows.Find(RowIndex)
        End Get
        Set(ByVal value As DataRow)
            Data.Rows.Find(RowIndex)
        End Set
    End Property

End Module
