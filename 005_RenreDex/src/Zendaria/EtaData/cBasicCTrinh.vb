Imports MiraLio.EtaData

Namespace Zendaria

    ''' <summary>
    ''' What a works record (cCongTrinh) and a settlement record (cQuyetToan) share: the rounding of quantities,
    ''' prices, amounts and coefficients that the quantities data (cTLData) applies. Kept in CTInfos, which
    ''' cCongTrinh points at its own Infos so that they are saved with the works.
    ''' </summary>
    <Serializable()> Public Class cBasicCTrinh
        ''' <summary>
        ''' Default store for the rounding settings, used unless a derived class overrides CTInfos.
        ''' </summary>
        Private _CTInfos As New StringHash("")
        ''' <summary>
        ''' Every property below reads and writes through this property, so an override redirects
        ''' all of them to the derived class's store.
        ''' </summary>
        Protected Overridable ReadOnly Property CTInfos() As StringHash
            Get
                Return _CTInfos
            End Get
        End Property

        Friend Property IsRound() As Boolean
            Get
                ' A missing or unreadable value falls back to True, so rounding is on unless
                ' "False" was stored.
                Return BrameNix.Converts.ToBool(CTInfos("IsRound", "True", False), True)
            End Get
            Set(ByVal value As Boolean)
                ' The setter stores value.ToString, "True" or "False", which the getter reads
                ' back.
                CTInfos("IsRound") = value.ToString
            End Set
        End Property
        Friend Property Round_KL() As Integer
            Get
                ' Stored as text; a value that is missing or not a number reads as 3.
                Return BrameNix.Converts.ToInt(CTInfos("Round_KL", "3", False), 3)
            End Get
            Set(ByVal value As Integer)
                ' Setting 2 stores "2", and the getter then returns 2.
                CTInfos("Round_KL") = value.ToString
            End Set
        End Property
        Friend Property Round_KLDM() As Integer
            Get
                ' Falls back to 4.
                Return BrameNix.Converts.ToInt(CTInfos("Round_KLDM", "4", False), 4)
            End Get
            Set(ByVal value As Integer)
                CTInfos("Round_KLDM") = value.ToString
            End Set
        End Property
        Friend Property Round_DonGia() As Integer
            Get
                ' Falls back to 0.
                Return BrameNix.Converts.ToInt(CTInfos("Round_DonGia", "0", False), 0)
            End Get
            Set(ByVal value As Integer)
                CTInfos("Round_DonGia") = value.ToString
            End Set
        End Property
        Friend Property Round_DGKL() As Integer
            Get
                ' Falls back to 4.
                Return BrameNix.Converts.ToInt(CTInfos("Round_DGKL", "4", False), 4)
            End Get
            Set(ByVal value As Integer)
                CTInfos("Round_DGKL") = value.ToString
            End Set
        End Property
        Friend Property Round_ThanhTien() As Integer
            Get
                ' Falls back to 0, the same as Round_DonGia.
                Return BrameNix.Converts.ToInt(CTInfos("Round_ThanhTien", "0", False), 0)
            End Get
            Set(ByVal value As Integer)
                CTInfos("Round_ThanhTien") = value.ToString
            End Set
        End Property
        Friend Property Round_HeSo() As Integer
            Get
                ' Falls back to 3, the same as Round_KL.
                Return BrameNix.Converts.ToInt(CTInfos("Round_HeSo", "3", False), 3)
            End Get
            Set(ByVal value As Integer)
                CTInfos("Round_HeSo") = value.ToString
            End Set
        End Property
    End Class

End Namespace
