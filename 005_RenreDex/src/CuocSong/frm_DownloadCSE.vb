Namespace CuocSong
    ''' <summary>
    ''' Written for the build from its caller (cCuocSong "load rate table"): brings river rate tables
    ''' (.cse, .csn) into the program's table folder (PathData\CuocVCSong) from files the user picks.
    ''' HasChanged tells the sheet to reload its list of tables.
    ''' </summary>
    Friend Class frm_DownloadCSE
        Inherits Form

        Friend HasChanged As Boolean = False

        Private Sub frm_DownloadCSE_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
            Try
                Using dlg As New OpenFileDialog
                    dlg.Filter = "Bảng cước sông (*.cse;*.csn)|*.cse;*.csn"
                    dlg.Multiselect = True
                    If dlg.ShowDialog(Me) = DialogResult.OK Then
                        Dim Folder As String = BrameNix.ZentaLio.PathData & "CuocVCSong\"
                        If Not IO.Directory.Exists(Folder) Then IO.Directory.CreateDirectory(Folder)
                        For Each f As String In dlg.FileNames
                            IO.File.Copy(f, Folder & IO.Path.GetFileName(f), True)
                            HasChanged = True
                        Next
                    End If
                End Using
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "frm_DownloadCSE")
            End Try
            Me.Close()
        End Sub
    End Class
End Namespace
