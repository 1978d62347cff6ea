Namespace Zendaria.EtaData
Partial Friend Class cHPCV
    ''' <summary>Norm of the "other materials" item (ZV999, a percentage) among the main materials; 0 without one.</summary>
    Friend ReadOnly Property DinhMuc_VLC_Khac() As Double
        Get
            Return DinhMucCua(VatLieuCs, "ZV999")
        End Get
    End Property

    ''' <summary>Norm of the "other machines" item (ZM999, a percentage) among the machines; 0 without one.</summary>
    Friend ReadOnly Property DinhMuc_May_Khac() As Double
        Get
            Return DinhMucCua(Mays, "ZM999")
        End Get
    End Property

    Private Shared Function DinhMucCua(ByVal HPs() As cHP, ByVal MSVT As String) As Double
        If HPs Is Nothing Then Return 0
        For Each hp As cHP In HPs
            If hp IsNot Nothing AndAlso hp.MSVT.ToUpper = MSVT Then Return hp.KL
        Next
        Return 0
    End Function
End Class
End Namespace
