''' <summary>
''' Holds one worksheet row as strings: MaHieu is the upper-cased key, DMNhienLieu and DMThoLai the
''' converted records, and MSVTEta the lookup codes.
''' </summary>
Class cMay
    Public Property MaHieu As String
    Public Property Ten As String
    Public Property SoCaNam As String
    Public Property DMKhauHao As String
    Public Property DMSuaChua As String
    Public Property DMChiPhiKhac As String
    Public Property DMNhienLieu As String
    Public Property DMThoLai As String
    Public Property MSVTEta As String
    Public Property NguyenGia As String
End Class
