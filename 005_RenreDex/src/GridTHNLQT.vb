' Written for the build (the first commit has no GridTHNLQT): the settlement's fuel summary sheet (UMay1.GridTHNL1 of the settlement editor).
' In its plainest working form: the shared sheet GridSheetBase showing the table (Data, ColWidths) that
' cGiaiDoan saves with the phase.
Public Class GridTHNLQT
    Inherits GridSheetBase
End Class
