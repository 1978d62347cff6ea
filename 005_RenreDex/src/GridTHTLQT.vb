' Written for the build (the first commit has no GridTHTLQT): the settlement's machine operators' wage summary sheet
' (UMay1.GridTHTL1 of the settlement editor): the item's sheet GridTHTL (same layout) showing the table (Data,
' ColWidths) that cGiaiDoan saves with the phase.
Public Class GridTHTLQT
    Inherits GridTHTL
End Class
