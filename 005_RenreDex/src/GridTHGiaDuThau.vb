' Written for the build (the first commit has no GridTHGiaDuThau): the settlement's summary of the tender price (UTHGiaDuThau1.GridTHGiaDuThau1).
' In its plainest working form: the shared sheet GridSheetBase showing the table (Data, ColWidths) that cGiaiDoan
' saves with the phase, and its page (MyParent, whose print switches are saved too).
Public Class GridTHGiaDuThau
    Inherits GridSheetBase

    Friend Property MyParent() As uTHGiaDuThau
End Class
