Namespace Zendaria.EtaData
Partial Friend Class cDonGiaCollection
    ''' <summary>
    ''' cTDVT reaches a price book of the collection as Item(TenDG): the same as the default DonGia.
    ''' </summary>
    Public ReadOnly Property Item(ByVal TenDG As String) As cDonGia
        Get
            Return Me.DonGia(TenDG)
        End Get
    End Property
End Class
End Namespace
