Imports BrameNix

' The manual-transport and river sheets' shared grid: the settings kept in the sheet's Infos (wage, freight
' adjustment, VAT) and the number of rows in view.
Namespace CuocTC
Partial Public MustInherit Class cCuocTCSheet

        Friend Overridable Property LuongNCBocXep As Double
            Get
                ' With no _Infos the wage reads 0. Setting it creates _Infos.
                If _Infos Is Nothing Then Return 0
                Return Converts.ToDbl(_Infos.Item("LuongNCBocXep", 0, False), 0)
            End Get
            Set(ByVal value As Double)
                If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
                _Infos.Item("LuongNCBocXep", "", True) = value
            End Set
        End Property

        Friend Overridable Property HSDieuChinhGiaCuoc As Double
            Get
                'Dựa vào _Infos hơn là gọi từ methods để tăng tứoc độ
                If _Infos Is Nothing Then Return 1
                Return Converts.ToDbl(_Infos.Item("HSDieuChinhGiaCuoc", 1, True), 1)
            End Get
            Set(ByVal value As Double)
                If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
                _Infos.Item("HSDieuChinhGiaCuoc", "", True) = value
            End Set
        End Property

        Friend Overridable Property ThueVAT As Double
            Get
                'Dựa vào _Infos hơn là gọi từ methods để tăng tứoc độ
                If _Infos Is Nothing Then Return 0
                Return Converts.ToDbl(_Infos.Item("ThueVAT", 0, True), 0)
            End Get
            Set(ByVal value As Double)
                If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
                _Infos.Item("ThueVAT", "", True) = value
            End Set
        End Property

        Friend Overridable Property _ViewDataRowCount As Integer
        Public Overridable Property ViewDataRowCount As Integer
            Get
                Return _ViewDataRowCount
            End Get
            Set(value As Integer)
                _ViewDataRowCount = value
            End Set
        End Property

End Class
End Namespace
