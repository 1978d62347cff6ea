''' <summary>
''' Writes the export workbook (Filename, a copy of the template) from the compressed project Data while showing
''' the progress, by the export of the template kind MauExcel; closes with OK when the workbook was written. Sheets
''' of the export left out of VisibleSheets are hidden.
''' </summary>
Friend Class frmExportExcelProgress
    Inherits System.Windows.Forms.Form

    Friend MauExcel As BrameNix.mEnums.MauExcelExportEnum
    Friend VisibleSheets As List(Of String)
    Friend Data() As Byte
    Friend Filename As String = ""
    Friend Prog As New ProgressBar
    Friend lb_Status As New Label

    Friend Sub New()
        Text = "Xuất Excel"
        ClientSize = New Size(420, 80)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ControlBox = False
        lb_Status.SetBounds(10, 10, 400, 20)
        Prog.SetBounds(10, 40, 400, 22)
        Controls.AddRange(New Control() {lb_Status, Prog})
    End Sub

    Private Sub frmExportExcelProgress_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Refresh()
        Dim HidenSheets As List(Of String) = Nothing
        If VisibleSheets IsNot Nothing Then
            HidenSheets = New List(Of String)
            For Each s As String In ExportExcel_QT.frmExportSettings.SheetNames
                If Not VisibleSheets.Contains(s) Then HidenSheets.Add(s)
            Next
        End If
        ' The settlement template (QuyetToan) is the settlement export's; the program's own (Eta) is the estimate export's.
        Dim ok As Boolean = If(MauExcel = BrameNix.mEnums.MauExcelExportEnum.QuyetToan, ExportExcel_QT.mExportExcFile.Export1File_Eta(Data, Filename, Prog, lb_Status, HidenSheets),
                               mExport1File_Eta.Export1File_Zendaria(Data, Filename, Prog, lb_Status, VisibleSheets))
        DialogResult = If(ok, DialogResult.OK, DialogResult.Abort)
    End Sub
End Class
