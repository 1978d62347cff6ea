''' <summary>
''' When the form loads, opens the workbook at ExcelFile into the WBV view using the app's culture
''' and shows its sheet tabs. An empty path leaves the view blank, and any failure is reported
''' instead of thrown.
''' </summary>
Friend Class frmExcelPreview
    Inherits System.Windows.Forms.Form
    Friend Property ExcelFile As String = ""
    Private Sub frmExcelPreview_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Records whether GetLock succeeded, so Finally releases only a lock that was actually
        ' taken.
        Dim locked As Boolean = False
        Try
            If ExcelFile <> "" Then
                WBV.GetLock()
                locked = True
                WBV.ActiveWorkbook = SpreadsheetGear.Factory.GetWorkbook(ExcelFile, AppMain.MyCultureInfo)
                WBV.ActiveWorkbookWindowInfo.DisplayWorkbookTabs = True
            End If
        Catch ex As Exception
            EEr.EEr.Report(ex, "frmExcelPreview_Load", "")
        Finally
            If locked Then WBV.ReleaseLock()
        End Try
    End Sub
End Class
