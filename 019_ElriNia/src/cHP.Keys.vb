' Written for the build: the keys of a cost item that the program (005) reads (cGiaiDoan, cTLData, the material
' price sheets), with the fields of IsSame joined by sp_iDataRow: code, name and unit first (the program splits
' Key6 into fields and reads code, name, unit from 0..2 and the average price from 5), then the kind and the norm
' code; prices come last, so Key5 keeps one entry for rows that differ only in price. Clone is a deep copy.
Partial Public Class cHP
    ''' <summary>MSVT, TenVT, DVTinh, LoaiHP (the key of the average prices, GiaTBs).</summary>
    Public ReadOnly Property Key4() As String
        Get
            Return String.Join(BrameNix.ConstDefinition.sp_iDataRow, New String() {MSVT, TenVT, DVTinh, LoaiHP})
        End Get
    End Property

    ''' <summary>Key4 and MSDM: the fields IsSame compares besides prices.</summary>
    Public ReadOnly Property Key5() As String
        Get
            Return Key4 & BrameNix.ConstDefinition.sp_iDataRow & MSDM
        End Get
    End Property

    ''' <summary>Key5 and the average price (field 5).</summary>
    Public ReadOnly Property Key6() As String
        Get
            Return Key5 & BrameNix.ConstDefinition.sp_iDataRow & GiaTB
        End Get
    End Property

    ''' <summary>A copy with its own properties and children (through ToStrX).</summary>
    Public Function Clone() As cHP
        Return New cHP(ToStrX())
    End Function
End Class
