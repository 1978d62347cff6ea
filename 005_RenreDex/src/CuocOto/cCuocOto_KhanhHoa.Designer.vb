Imports MiraLio.Deletgate
Namespace CuocOto
Partial Public Class cCuocOto_KhanhHoa
    Inherits MiraLio.cBaseSheet
    Implements MiraLio.Interfaces.iSoltaVex

End Class
End Namespace
