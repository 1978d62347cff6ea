Namespace WeltaFen.exCuocTC
''' <summary>The hand haulage table of an item on the "Cước TC" sheet (cCuocTC_LaoCai).</summary>
Friend Module exCuocTC_LaoCai
    Friend Function Write_CuocTC_LaoCai_HM(ByVal HMData As cHMData, ByVal WS As SpreadsheetGear.IWorksheet, ByRef RowIndex As Integer, ByVal CuocTC_VTMap As Hashtable, ByVal iHMIndex As Integer) As Boolean
        Return exCuocTable.Write_CuocTable_HM(HMData, exCuocTable.CuocTable(HMData, "GridCuocBo", "Data6"), WS, RowIndex, CuocTC_VTMap, iHMIndex)
    End Function
End Module
End Namespace
