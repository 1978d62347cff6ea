Namespace CuocOto
    ''' <summary>
    ''' Brings rate tables (.CVC) into the program's table folder (PathData\CuocVC), from files
    ''' the user picks. HasChanged tells the sheet to reload its list of tables.
    ''' </summary>
    Friend Class frm_DownloadCVC
        Inherits Form

        Friend HasChanged As Boolean = False

        Private Sub frm_DownloadCVC_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
            Try
                Using dlg As New OpenFileDialog
                    dlg.Filter = "Tệp cước vận chuyển (*.CVC)|*.CVC"
                    dlg.Multiselect = True
                    If dlg.ShowDialog(Me) = DialogResult.OK Then
                        Dim Folder As String = BrameNix.ZentaLio.PathData & "CuocVC\"
                        If Not System.IO.Directory.Exists(Folder) Then System.IO.Directory.CreateDirectory(Folder)
                        For Each f As String In dlg.FileNames
                            System.IO.File.Copy(f, Folder & System.IO.Path.GetFileName(f), True)
                            HasChanged = True
                        Next
                    End If
                End Using
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "frm_DownloadCVC")
            End Try
            Me.Close()
        End Sub
    End Class
End Namespace
