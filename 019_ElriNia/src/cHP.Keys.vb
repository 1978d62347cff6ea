' Written for the build (the first commit names these members of cHP and declares them nowhere): the keys by which
' the item's sheets tell norm items apart, and Clone.
Partial Public Class cHP
    ''' <summary>
    ''' Code, name, unit and base price (rounded to 1 decimal) joined by sp_iDataRow: the key of the average-price
    ''' tables (cGiaiDoan.gtxgbsfmn), matched as mGiaTBIO.FillGiaTris builds the key of "MSVT,TenVT,DVTinh,GiaGoc".
    ''' </summary>
    Public ReadOnly Property Key4() As String
        Get
            Return MSVT.Trim & ConstDefinition.sp_iDataRow & TenVT.Trim & ConstDefinition.sp_iDataRow & DVTinh.Trim &
                ConstDefinition.sp_iDataRow & MiraLio.EtaMath.mMath.Round(GiaGoc, 1).ToString
        End Get
    End Property

    ''' <summary>Key4 and the kind (LoaiHP): one item of the item's list, whose quantities add up (cTLData.CongHaoPhi).</summary>
    Public ReadOnly Property Key5() As String
        Get
            Return Key4 & ConstDefinition.sp_iDataRow & LoaiHP
        End Get
    End Property

    ''' <summary>Key5 and the average price (field 5), the line cGiaiDoan._VTs_FromTLData lists.</summary>
    Public ReadOnly Property Key6() As String
        Get
            Return Key5 & ConstDefinition.sp_iDataRow & GiaTB.ToString
        End Get
    End Property

    ''' <summary>A copy with its own properties and components (through ToStrX).</summary>
    Public Function Clone() As cHP
        Return New cHP(ToStrX)
    End Function
End Class
