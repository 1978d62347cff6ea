' Written for the build from its callers: the data and drawing halves of iSoltaVex, which the sheets of
' 005 implement as MiraLio.Interfaces.IDataGrid.X / IEtaCanDraw.X or as iSoltaVex.X.
Namespace Interfaces
    Public Interface IDataGrid
        Property Data() As DataTable
        ''' <summary>
        ''' This is a default property, so a sheet instance can be indexed directly by row index.
        ''' </summary>
        Default Property DataRow(ByVal RowIndex As Integer) As System.Data.DataRow
        ReadOnly Property RowCount() As Integer
        ReadOnly Property LastRowIndex() As Integer
        Function FillData() As Boolean
        Function GetColWidths() As Integer()
    End Interface

    Public Interface IEtaCanDraw
        Function Draw(Optional ByRef gr As System.Drawing.Graphics = Nothing) As Boolean
        Function Preview() As Bitmap
    End Interface
End Namespace
