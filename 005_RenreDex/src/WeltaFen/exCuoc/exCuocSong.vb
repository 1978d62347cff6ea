Namespace WeltaFen.exCuocSong
''' <summary>The river freight table of an item on the "Cước sông" sheet.</summary>
Friend Module exCuocSong
    Friend Function Write_CuocSong_HM(ByVal HMData As cHMData, ByVal WS As SpreadsheetGear.IWorksheet, ByRef RowIndex As Integer, ByVal CuocSong_VTMap As Hashtable, ByVal iHMIndex As Integer) As Boolean
        Return exCuocTable.Write_CuocTable_HM(HMData, exCuocTable.CuocTable(HMData, "GridCuocSong", "Data5"), WS, RowIndex, CuocSong_VTMap, iHMIndex)
    End Function
End Module
End Namespace
