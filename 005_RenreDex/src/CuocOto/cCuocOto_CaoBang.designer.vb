Imports MiraLio

Namespace CuocOto
Partial Public Class cCuocOto_CaoBang
    Inherits MiraLio.cBaseSheet
    Implements MiraLio.Interfaces.iSoltaVex

End Class
End Namespace
