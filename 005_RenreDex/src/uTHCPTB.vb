' Written for the build (the first commit has no uTHCPTB): the equipment cost summary page of the main window
' (UMainContents1.UTHCPTB1) and the settlement's (UMainContentsQT1.UTHCPTB1): its sheet GridTHCPTB1 under the print switches of uTHSheetPanel.
Imports System.Windows.Forms

Public Class uTHCPTB
    Inherits uTHSheetPanel
    Friend WithEvents GridTHCPTB1 As GridTHCPTB

    Public Sub New()
        MyBase.New()
        GridTHCPTB1 = New GridTHCPTB With {.MyParent = Me}
        AddSheet(GridTHCPTB1)
    End Sub
End Class
