' Written for the build (the first commit has no uCPHMChung): the shared item costs page of uMainContents, in its
' plainest working form: a workbook kept with the project (MyCT.ExcelAdditions("CPHMChung")), shown in SGView1
' once the page is first shown, and given back to the project by SaveExcelAdditions.
Imports System.Windows.Forms

Public Class uCPHMChung
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents SGView1 As SGView
    Friend InitDataOK As Boolean = False
    Private Const ExcelAdditionsKey As String = "CPHMChung"

    Public Sub New()
        SGView1 = New SGView With {.Dock = DockStyle.Fill}
        Controls.Add(SGView1)
    End Sub

    Private Sub uCPHMChung_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        If Not Visible OrElse InitDataOK OrElse AppMain.MyCT Is Nothing Then Exit Sub
        Dim WB As SpreadsheetGear.IWorkbook = AppMain.MyCT.ExcelAdditions(ExcelAdditionsKey)
        If WB IsNot Nothing Then SGView1.WBV.ActiveWorkbook = WB
        InitDataOK = True
    End Sub

    Friend Sub SaveExcelAdditions()
        AppMain.MyCT.ExcelAdditions(ExcelAdditionsKey) = SGView1.WBV.ActiveWorkbook
    End Sub
End Class
