' On load, the form opens ThuyetMinhCV.xls from the data folder and scans Sheet1 column A for the
' row whose code equals MSCV. It shows that row's columns B, C and D as HTML in three browser
' controls through bindData. MSCV must be set before the form loads.
Imports BrameNix.ZentaLio
Public Class frmThuyetMinhCongTac
    Public MSCV As String
    Private Sub frmThuyetMinhCongTac_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim v As New SpreadsheetGear.Windows.Forms.WorkbookView
        ' Every workbook access happens under this lock, and Finally releases it even on early
        ' return or error.
        v.GetLock()
        Try
            If Not IO.File.Exists(BrameNix.ZentaLio.PathData() & "ThuyetMinhCV.xls") Then
                MsgBox("Không tìm thấy file '" & BrameNix.ZentaLio.PathData() & "ThuyetMinhCV.xls'.", MsgBoxStyle.Critical)
                Return
            End If
            v.ActiveWorkbook = SpreadsheetGear.Factory.GetWorkbook(BrameNix.ZentaLio.PathData() & "ThuyetMinhCV.xls", AppMain.OpenExcelCultureInfo)
            Dim maxR As Integer = v.ActiveWorksheet.UsedRange.RowCount
            For i = 2 To maxR
                Dim maCV = v.ActiveWorkbook.Worksheets("Sheet1").Cells("A" & i).Value
                If maCV IsNot Nothing AndAlso maCV.ToString() <> "" Then
                    ' If several rows match, each match rebinds the browsers, so the last matching
                    ' row wins.
                    If MSCV = maCV Then
                        ' bind html content for all browser
                        bindData(wbrDisplay, v, "B" & i)
                        bindData(wbrDisplay1, v, "C" & i)
                        bindData(wbrDisplay2, v, "D" & i)
                    End If
                End If
            Next
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "frmThuyetMinhCongTac", "", Nothing)
        Finally
            v.ReleaseLock()
        End Try

    End Sub
    Private Sub bindData(ByVal wbr As System.Windows.Forms.WebBrowser, wbv As SpreadsheetGear.Windows.Forms.WorkbookView, celAdress As String)
        ' get content from excel
        Dim htmlContent As String = wbv.ActiveWorkbook.Worksheets("Sheet1").Cells(celAdress).Value
        If (Not String.IsNullOrEmpty(htmlContent)) Then
            ' For example, with "<table" at index 20, only characters 0 to 19 get "<br/>" and the
            ' table markup is kept as is. With the tag at index 10 or less, or absent (-1), every
            ' line feed is replaced.
            If (10 < htmlContent.IndexOf("<table")) Then
                htmlContent = htmlContent.Substring(0, htmlContent.IndexOf("<table")).Replace(vbLf, "<br/>") & htmlContent.Substring(htmlContent.IndexOf("<table"))
            Else
                htmlContent = htmlContent.Replace(vbLf, "<br/>")
            End If
            wbr.DocumentText = htmlContent
        End If
    End Sub

End Class
