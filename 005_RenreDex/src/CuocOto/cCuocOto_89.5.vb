Imports MiraLio
Imports MiraLio.Interfaces

Namespace CuocOto
    Partial Public Class cCuocOto_89 : Inherits cCuocOtoSheet : Implements iSoltaVex

    End Class
End Namespace
