Imports MiraLio
Imports MiraLio.Defines
Imports MiraLio.Interfaces
Imports MiraLio.Events

Imports His_OTo = GalvoZa.userHistory
Namespace CuocOto
Partial Public Class cCuocOto_CaoBangThem
    Inherits cCuocOtoSheet
    Implements iSoltaVex

End Class


''' <summary>
''' Declares no members, base class or interfaces, so instances carry only what Object provides.
''' </summary>
Public Class cCuocOto_HaTinh


End Class
End Namespace
