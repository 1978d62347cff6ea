''' <summary>
''' Written for the build from GridPTVTQT's own raising of its events (GridPTVTQT.2/.4): the handler types of its
''' selection events; the analysis table passes the selected row and column index.
''' </summary>
Partial Class GridPTVTQT
    Friend Delegate Sub BeforeRangeSelectionChangedEventHandler()
    Friend Delegate Sub RangeSelectionChangedEventHandler(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal ColumnIndex As Integer)
End Class
