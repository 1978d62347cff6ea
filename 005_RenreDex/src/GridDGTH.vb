' Written for the build (the first commit has no GridDGTH): the settlement's unit price summary sheet (UDuThau1.GridDGTH1 of the settlement editor).
' In its plainest working form: the shared sheet GridSheetBase showing the table (Data, ColWidths) that
' cGiaiDoan saves with the phase.
Public Class GridDGTH
    Inherits GridSheetBase
End Class
