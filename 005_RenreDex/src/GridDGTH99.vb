' Written for the build (the first commit has no GridDGTH99): the settlement's unit price summary sheet in the second layout (UDuThau1.GridDGTH991, which cGiaiDoan saves instead of GridDGTH when the phase has ChiTinhCPVatTu).
' In its plainest working form: the shared sheet GridSheetBase showing the table (Data, ColWidths) that
' cGiaiDoan saves with the phase.
Public Class GridDGTH99
    Inherits GridSheetBase
End Class
