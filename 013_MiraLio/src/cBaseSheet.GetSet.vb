' Holds the sheet's backing DataTable _Data and simple row accessors over it. Each accessor treats
' a null _Data as no data, giving Nothing, 0 or -1.
Imports System.ComponentModel

Partial Public Class cBaseSheet

#Region "GETSET"

    Public Sub _DisposeComponents()
        __DisposeComponents()
    End Sub
    Private Sub __DisposeComponents()

    End Sub

    Public _Data As DataTable

    Public Property _DataRow(ByVal RowIndex As Integer) As DataRow
        Get
            If _Data Is Nothing Then Return Nothing

            ' Rows.Find looks a row up by primary key value, not by position, so RowIndex must
            ' match a key value. A table without a primary key throws.
            Return _Data.Rows.Find(RowIndex)
        End Get
        Set(ByVal value As DataRow)
            If _Data Is Nothing Then Exit Property

            _Data.Rows.Find(RowIndex)
        End Set
    End Property

    Public ReadOnly Property _RowCount() As Integer
        Get
            If _Data Is Nothing Then Return 0
            Return _Data.Rows.Count
        End Get
    End Property

    Public ReadOnly Property _LastRowIndex() As Integer
        Get
            ' -1 means there is no row, either because the table is missing or because it is
            ' empty; otherwise the result is Count - 1.
            If _Data Is Nothing Then Return -1
            If _Data.Rows.Count = 0 Then Return -1

            Return _Data.Rows.Count - 1
        End Get
    End Property
#End Region

End Class
