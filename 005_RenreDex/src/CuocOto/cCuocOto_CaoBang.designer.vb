Imports MiraLio

Namespace CuocOto
Partial Public Class cCuocOto_CaoBang
    Inherits cCuocOtoSheet
    Implements MiraLio.Interfaces.iSoltaVex

End Class
End Namespace
