Imports System.Windows.Forms
Imports Xunit

' The small data files shipped under 005_RenreDex/src/Data (copied beside the program), each through the job that reads it.
Public Class DataFilesTests

  ''' <summary>Puts the shipped file into the program's data folder (ZentaLio.PathData), as the build puts it beside the program.</summary>
  Private Shared Function Shipped(ByVal Name As String) As String
    Dim f As String = BrameNix.ZentaLio.PathData() & Name
    IO.File.Copy(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(DataFilesTests).Assembly.Location), "..", "Data", Name), f, True)
    Return f
  End Function

  ' luongcbs.dat: the region selector offers the shipped regions (common to all provinces) and its last item opens the
  ' add-region dialog.
  <Fact>
  Public Sub TheRegionSelectorOffersTheShippedRegionsAndOpensTheAddRegionDialog()
    Dim f As String = Shipped("luongcbs.dat")
    Dim Unload As Reflection.MethodInfo = GetType(CyriTix.LuongCB.Selector).Assembly.GetType("CyriTix.LuongCB.mData").GetMethod("_StartInits", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
    Unload.Invoke(Nothing, Nothing)
    Dim Title As String = ""
    Dim Dialog As New Timer With {.Interval = 100}
    AddHandler Dialog.Tick, Sub()
                              For Each d As CyriTix.LuongCB.frmThemVungMoi In Application.OpenForms.OfType(Of CyriTix.LuongCB.frmThemVungMoi).ToList()
                                Title = d.lbTitle.Text
                                d.cmdCancel.PerformClick()
                              Next
                            End Sub
    Try
      Using Frm As New Form
        Dim sel As New CyriTix.LuongCB.Selector
        Frm.Controls.Add(sel)
        Frm.Show()
        sel.TinhTP = "Hà Nội"
        Assert.Equal({"Click để chọn vùng...", "4.680.000đ   Vùng I", "4.160.000đ   Vùng II", "3.640.000đ   Vùng III", "3.250.000đ   Vùng IV", "Thêm mới..."},
                     sel.ComboBox1.Items.Cast(Of String)().ToArray())
        Dialog.Start()
        sel.ComboBox1.SelectedIndex = sel.ComboBox1.Items.Count - 1
        Assert.Equal("Thêm mức lương đầu vào của Hà Nội", Title)
      End Using
    Finally
      Dialog.Dispose()
      IO.File.Delete(f)
      Unload.Invoke(Nothing, Nothing)
    End Try
  End Sub

End Class
