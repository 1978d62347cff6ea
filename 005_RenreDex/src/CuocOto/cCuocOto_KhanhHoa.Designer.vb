Imports MiraLio.Deletgate
Namespace CuocOto
Partial Public Class cCuocOto_KhanhHoa
    Inherits cCuocOtoSheet
    Implements MiraLio.Interfaces.iSoltaVex

End Class
End Namespace
