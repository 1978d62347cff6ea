Namespace Zendaria.IO

    ''' <summary>Saving the open project from the File menu, and the program's input/output mode.</summary>
    Friend Module mIO
        ''' <summary>The input/output mode (FenveVia.aPublic.IOMode).</summary>
        Friend Property IOMode As FenveVia.aPublic.IOModeEnum
            Get
                Return FenveVia.aPublic.IOMode
            End Get
            Set(value As FenveVia.aPublic.IOModeEnum)
                FenveVia.aPublic.IOMode = value
            End Set
        End Property

        ''' <summary>
        ''' Saves AppMain.DA: in place, or under a name the user picks when SaveAs is True or the project has
        ''' no file yet. Returns False when the user cancels or the file can't be written.
        ''' </summary>
        Friend Function SaveDA(ByVal SaveAs As Boolean) As Boolean
            Try
                If Not SaveAs Then Return AppMain.DA.Save() = DialogResult.OK
                Using dlg As New SaveFileDialog
                    dlg.Filter = "Dự toán (*.eta)|*.eta"
                    dlg.FileName = System.IO.Path.GetFileName(AppMain.DA.FullName)
                    If dlg.ShowDialog() <> DialogResult.OK Then Return False
                    Return AppMain.DA.SaveAs(dlg.FileName, False, True, False)
                End Using
            Finally
                Form1.RefreshTitle()
            End Try
        End Function
    End Module

    ''' <summary>System.IO.StreamWriter under the name the files inside namespace Zendaria write (IO.StreamWriter).</summary>
    Friend Class StreamWriter
        Inherits System.IO.StreamWriter
        Friend Sub New(ByVal path As String)
            MyBase.New(path)
        End Sub
    End Class

    ''' <summary>System.IO.MemoryStream under the name the files inside namespace Zendaria write (IO.MemoryStream).</summary>
    Friend Class MemoryStream
        Inherits System.IO.MemoryStream
    End Class

    ''' <summary>System.IO.File's Exists under the name the files inside namespace Zendaria write (IO.File.Exists).</summary>
    Friend NotInheritable Class File
        Friend Shared Function Exists(ByVal path As String) As Boolean
            Return System.IO.File.Exists(path)
        End Function
    End Class

End Namespace
