' Written for the build: the export and print helpers that iCuocOto returns; its callers call no member.
Namespace Interfaces.Grid.Export
    Public Interface iExport
    End Interface
End Namespace
Namespace Interfaces.Grid.Print
    Public Interface iPrintDocument
    End Interface
End Namespace
