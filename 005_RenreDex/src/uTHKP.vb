' Written for the build (the first commit has no uTHKP): the project's cost summary page of uMainContents, in its
' plainest working form: the summary sheet GridTHKP1, or, for a summary template kept as a workbook (IsExcelMode),
' that workbook in SGView1.
Imports System.Windows.Forms

Public Class uTHKP
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents GridTHKP1 As GridTHKP
    Friend WithEvents SGView1 As SGView
    Friend IsExcelMode As Boolean = False

    Public Sub New()
        GridTHKP1 = New GridTHKP With {.Dock = DockStyle.Fill}
        SGView1 = New SGView With {.Dock = DockStyle.Fill, .Visible = False}
        Controls.Add(GridTHKP1)
        Controls.Add(SGView1)
    End Sub
End Class
