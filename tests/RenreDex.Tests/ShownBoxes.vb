Imports System.Windows.Forms

''' <summary>
''' Runs a step of a test with the program's message boxes answered: each box that opens is closed (a user's OK), and
''' the text of the boxes is given back. With Reports the errors that the program's handlers catch (mEEr.Report) are
''' shown too, as they are where the root folder holds ShowMSG.txt.
''' </summary>
Friend Module ShownBoxes
  Friend Function BoxesShownBy(ByVal Act As Action, Optional ByVal Reports As Boolean = False) As String
    Dim Flag As String = BrameNix.ZentaLio.PathRoot() & "ShowMSG.txt"
    Dim Shown As String = ""
    Dim Boxes As New Timer With {.Interval = 100}
    AddHandler Boxes.Tick, Sub()
                             For Each b As Form In Application.OpenForms.Cast(Of Form).ToList()
                               If b.Modal AndAlso b.GetType.Name = "MessageBoxForm" Then Shown &= Convert.ToString(b.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(b)) : b.Close()
                             Next
                           End Sub
    Try
      If Reports Then IO.File.WriteAllText(Flag, "")
      Boxes.Start()
      Act()
    Finally
      Boxes.Dispose()
      If Reports Then IO.File.Delete(Flag)
    End Try
    Return Shown
  End Function

  ''' <summary>
  ''' File > export to Excel of the main window (or the file command Menu), the user naming File in the file box and
  ''' keeping every sheet the settings box offers: the boxes shown (BoxesShownBy, with the caught errors).
  ''' </summary>
  Friend Function ExportBoxes(ByVal Main As RenreDex.Form1, ByVal File As String, Optional ByVal Menu As ToolStripMenuItem = Nothing) As String
    Dim answer As New Timer With {.Interval = 100}
    AddHandler answer.Tick,
      Sub()
        For Each b As Form In Application.OpenForms.Cast(Of Form).ToList()
          If b.GetType.Name = "DialogForm" Then b.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = File
          If b.GetType.Name = "DialogForm" OrElse TypeOf b Is RenreDex.ExportExcel_QT.frmExportSettings Then b.AcceptButton.PerformClick()
        Next
      End Sub
    answer.Start()
    Try
      Return BoxesShownBy(Sub() Call If(Menu, Main.mnu_Export2Excel).PerformClick(), True)
    Finally
      answer.Dispose()
    End Try
  End Function
End Module
