''' <summary>
''' Written for the build from its callers (cCuocTC_TT10, cCuocTC_TT12): what the item keeps of one material's
''' manual-transport line (CurentHM.VL_CuocTCTT10, keyed by MSVT/TenVT/DVTinh) between two fills of the sheet, and
''' with the item in its file (its fields as JSON, cHangMuc.DataClass).
''' </summary>
<Serializable(), Newtonsoft.Json.JsonObject(Newtonsoft.Json.MemberSerialization.Fields)> Friend Class CuocTC588
    Friend Key As String = ""
    Friend NhomHang As String = ""
    Friend CuLy As Double = 0
    Friend DoDoc As String = ""
    Friend DiaHinh As String = ""
    Friend HSQuyDoiDV As Double = 0
    ''' <summary>The loading norm cell's value as the sheet held it (Nothing for an empty cell).</summary>
    Friend BocXepLen As Object
End Class
