''' <summary>
''' The print dialog that frmPrintPreview and mZendariaPrint open as frmPrintDialog: the Windows
''' Forms PrintDialog on prSetting (printer, copies, collate, page range).
''' </summary>
Friend Class frmPrintDialog
    Public prSetting As New Printing.PrinterSettings

    Public Function ShowDialog() As DialogResult
        Using D As New PrintDialog
            D.PrinterSettings = prSetting
            D.AllowSomePages = True
            D.UseEXDialog = True
            Return D.ShowDialog()
        End Using
    End Function
End Class
