Namespace Zendaria.Compression
Module mUnRAR
    ''' <summary>
    ''' Opens frmUnRAR modally with the archive and target folder set on it, and returns True only
    ''' if the dialog closes with OK; a missing archive shows a message box and returns False.
    ''' </summary>
    Friend Function UnRAR(ByVal RARFile As String, ByVal FolderExctractTo As String) As Boolean
        Try
            If System.IO.File.Exists(RARFile) = False Then
                MsgBox("Không tìm thấy file: " & RARFile)
                Return False
            End If
            Dim frm As New frmUnRAR
            frm.RARFile = RARFile
            frm.FolderExtractTo = FolderExctractTo
            Return frm.ShowDialog = System.Windows.Forms.DialogResult.OK
        Catch ex As Exception
            EEr.EEr.Report(ex, "Compression.UnRAR", "")
            Return False
        End Try
    End Function
End Module
End Namespace
