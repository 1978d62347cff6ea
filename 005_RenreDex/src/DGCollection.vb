''' <summary>
''' Holds one shared price-item collection that is created empty on first read. Assigning Nothing
''' makes the next read create a new empty collection.
''' </summary>
Friend Module DGCollection
    Dim DonGiaCln As Zendaria.EtaData.cDonGiaCollection
    Public Property DGCollect As Zendaria.EtaData.cDonGiaCollection
        Set(value As Zendaria.EtaData.cDonGiaCollection)
            DonGiaCln = value
        End Set
        Get
            If DonGiaCln Is Nothing Then DonGiaCln = New Zendaria.EtaData.cDonGiaCollection
            Return DonGiaCln
        End Get
    End Property
End Module
