' Defines the contract for a grid-style component that is cleared, filled from an object, drawn,
' exported and printed.
Namespace Interfaces.Grid
    Public Interface iCuocOto
        Function Clear() As Boolean
        Function FillData(ByVal obj As Object) As Boolean
        Function Draw() As Boolean
        Function clsExport() As Export.iExport
        Function clsPrint() As Print.iPrintDocument
    End Interface

End Namespace
