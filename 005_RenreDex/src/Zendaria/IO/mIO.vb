' Written for the build (the first commit names mIO and declares it nowhere): the program's edition mode and the
' saving of the open project, in their plainest working form, from the callers (Form1, mInternetMode).
Imports System.Windows.Forms

Namespace Zendaria.IO
    Friend Module mIO

        ''' <summary>The edition mode, kept in FenveVia.aPublic (one copy for the whole program).</summary>
        Friend Property IOMode() As FenveVia.aPublic.IOModeEnum
            Get
                Return FenveVia.aPublic.IOMode
            End Get
            Set(ByVal value As FenveVia.aPublic.IOModeEnum)
                FenveVia.aPublic.IOMode = value
            End Set
        End Property

        ''' <summary>
        ''' Looks for the licence key again (at start, and when a device is plugged in or out): with a key found
        ''' the program runs on it (Local) and FenveVia's check reads the edition from it; with none it runs as
        ''' the free edition.
        ''' </summary>
        Friend Sub iiiomm()
            If FenveVia.mChecks.ghuikX() Then
                IOMode = FenveVia.aPublic.IOModeEnum.Local
                FenveVia.mChecks.stcuuuu()
            Else
                IOMode = FenveVia.aPublic.IOModeEnum.Free
            End If
        End Sub

        ''' <summary>Saves the open project (SaveAs: under a name the user picks), then shows its name in the title.</summary>
        Friend Sub SaveDA(ByVal SaveAs As Boolean)
            If SaveAs Then
                Using dlg As New SaveFileDialog
                    dlg.Filter = "Dự toán (*.eta)|*.eta"
                    If dlg.ShowDialog() <> DialogResult.OK Then Exit Sub
                    AppMain.DA.SaveAs(dlg.FileName, False, True, False)
                End Using
            Else
                AppMain.DA.Save()
            End If
            Form1.RefreshTitle()
        End Sub
    End Module
End Namespace
