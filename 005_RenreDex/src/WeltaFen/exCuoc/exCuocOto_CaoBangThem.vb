Namespace WeltaFen.exCuocOto_CaoBangThem
''' <summary>The road freight table of an item on the "Cao Bằng thêm" sheet (cCuocOto_CaoBangThem).</summary>
Friend Module exCuocOto_CaoBangThem
    Friend Function Write_CuocOto_HM(ByVal HMData As cHMData, ByRef WS As SpreadsheetGear.IWorksheet, ByRef RowIndex As Integer, ByRef CuocOto_VTMap As Hashtable, ByVal iHMIndex As Integer, ByRef ReSH As MiraLio.EtaData.StringHash) As Boolean
        Return exCuocTable.Write_CuocTable_HM(HMData, exCuocTable.CuocTable(HMData, "GridCuocOto", "Data4"), WS, RowIndex, CuocOto_VTMap, iHMIndex)
    End Function
End Module
End Namespace
