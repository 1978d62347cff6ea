Partial Public Class cHP
    ''' <summary>
    ''' The constructor cVatTu.ToHP calls: the thirteen fields of the other one, plus the other norm
    ''' code and the price book's name, kept in Properties like every other field.
    ''' </summary>
    Public Sub New(ByVal iState As String, ByVal iMSVT As String, ByVal iMSDM As String, ByVal iTenVT As String, ByVal iDVTinh As String, ByVal iKL As Double, ByVal iGiaGoc As Double, ByVal iGiaTB As Double, ByVal iGiaHT As Double, ByVal iLoaiHP As String, ByVal iLVL As String, ByVal iLastTime As String, ByVal iMoreInfo As String, ByVal iDMKhac As String, ByVal iTenDG As String)
        Me.New(iState, iMSVT, iMSDM, iTenVT, iDVTinh, iKL, iGiaGoc, iGiaTB, iGiaHT, iLoaiHP, iLVL, iLastTime, iMoreInfo)
        _Properties.Item("DMKhac") = iDMKhac
        _Properties.Item("TenDG") = iTenDG
    End Sub
End Class
