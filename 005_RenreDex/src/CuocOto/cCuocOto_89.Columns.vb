' Written for the build: the member of the 89 sheet that its parts use and no part declares. The column indexes,
' brushes, rate table and the PPNoiSuy / ThueVAT settings are the shared grid's (cCuocOtoSheet), whose layout the
' 89 sheet has.
Namespace CuocOto
    Partial Public Class cCuocOto_89
        Private CachTinhCuocOto As String = "Theo QĐ 89"
    End Class
End Namespace
