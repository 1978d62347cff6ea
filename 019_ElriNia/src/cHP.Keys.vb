' Written for the build: the keys of a cost item that the program (005) reads (cGiaiDoan, cTLData, the material
' price sheets), fields joined by sp_iDataRow. Key4 is the key of the average prices (cGiaiDoan.GetGiaTBs), which the
' price sheets match on "MSVT,TenVT,DVTinh,GiaGoc" (mGiaTBIO.FillGiaTris: the base price rounded to 1 decimal).
' Key5/Key6 hold IsSame's fields: code, name and unit first (the program splits Key6 into fields and reads code,
' name, unit from 0..2 and the average price from 5), then the kind and the norm code; no price in Key5, so it keeps
' one entry for rows that differ only in price. Clone is a deep copy.
Partial Public Class cHP
    ''' <summary>MSVT, TenVT, DVTinh, GiaGoc rounded to 1 decimal (the key of the average prices, GiaTBs).</summary>
    Public ReadOnly Property Key4() As String
        Get
            Return String.Join(BrameNix.ConstDefinition.sp_iDataRow, New String() {MSVT, TenVT, DVTinh, MiraLio.EtaMath.mMath.Round(GiaGoc, 1).ToString})
        End Get
    End Property

    ''' <summary>MSVT, TenVT, DVTinh, LoaiHP, MSDM: the fields IsSame compares besides prices.</summary>
    Public ReadOnly Property Key5() As String
        Get
            Return String.Join(BrameNix.ConstDefinition.sp_iDataRow, New String() {MSVT, TenVT, DVTinh, LoaiHP, MSDM})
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
