Imports BrameNix.mEnums
Imports FenveVia

Namespace Eta3ExcelIO
Class cEta3ExcelIO

    Public Sub New()

    End Sub
    ''' <summary>
    ''' The progress form does the writing of Data to FileName using the chosen template and visible
    ''' sheets. The result is True only when that dialog, owned by Form1, closes with OK.
    ''' </summary>
    Public Function WriteExport(Data() As Byte, FileName As String, MauExcel As BrameNix.mEnums.MauExcelExportEnum, Optional VisibleSheets As List(Of String) = Nothing) As Boolean
        Using frm As New frmExportExcelProgress With {.MauExcel = MauExcel, .VisibleSheets = VisibleSheets, .Data = Data, .Filename = FileName}
            Return frm.ShowDialog(Form1) = System.Windows.Forms.DialogResult.OK
        End Using
    End Function


End Class

End Namespace
