' Written for the build (the first commit has no GridTHCPXD): the settlement's summary of construction costs (UTHCPXD1.GridTHCPXD1).
' In its plainest working form: the shared sheet GridSheetBase showing the table (Data, ColWidths) that cGiaiDoan
' saves with the phase, and its page (MyParent, whose print switches are saved too).
Public Class GridTHCPXD
    Inherits GridSheetBase

    Friend Property MyParent() As uTHCPXD
End Class
