Namespace Zendaria.ZendariaData

    Partial Friend Class cGiaiDoan
        ''' <summary>A setting of the item's property bag (getProperties): Properties(key, default, AddIfMissing).</summary>
        Friend Property Properties(ByVal key As String, Optional ByVal DefaultValue As String = "", Optional ByVal AddNewIfNotExist As Boolean = True) As String
            Get
                ' Each read calls getProperties() again and passes the key, DefaultValue and
                ' AddNewIfNotExist through unchanged, so the bag decides what a missing key gives.
                Return getProperties().Item(key, DefaultValue, AddNewIfNotExist)
            End Get
            Set(ByVal value As String)
                ' Writes go through the same indexed Item, with the same default and add flag as
                ' the getter.
                getProperties().Item(key, DefaultValue, AddNewIfNotExist) = value
            End Set
        End Property
    End Class

End Namespace
