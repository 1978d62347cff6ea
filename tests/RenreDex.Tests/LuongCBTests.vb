Imports Xunit
Imports CyriTix.LuongCB

Public Class LuongCBTests
  <Fact>
  Public Sub SelectorOffersTheCommonThenTheProvinceWagesAndGivesTheChosenOne()
    ' Deleting the stored wage file first leaves the selector only the four lines added below.
    IO.File.Delete(BrameNix.ZentaLio.PathData() & "luongcbs.dat")
    mData.UpdateFile("Hà Nội¦Vùng I¦4.960.000¦")
    mData.UpdateFile("Lâm Đồng¦Vùng III¦3.640.000¦")
    mData.UpdateFile("chung¦Vùng IV¦3.450.000¦")
    mData.UpdateFile("Lâm Đồng¦Vùng II¦4.410.000¦")
    Using f As New Windows.Forms.Form
      Dim sel As New Selector
      f.Controls.Add(sel)
      f.Show()
      ' Lower-case "lâm đồng" still matches the "Lâm Đồng" lines, Hà Nội's line is left out, and
      ' the common "chung" wage comes first.
      sel.TinhTP = "lâm đồng"
      Assert.Equal({"Click để chọn vùng...", "3.450.000đ   Vùng IV", "4.410.000đ   Vùng II", "3.640.000đ   Vùng III", "Thêm mới..."},
                   sel.ComboBox1.Items.Cast(Of String)().ToArray())
      Dim chosen As String = "", wage As Double = 0
      AddHandler sel.SelectedChanged, Sub(t As String, m As Double)
                                        chosen = t : wage = m
                                      End Sub
      ' Index 2 is the Vùng II entry, because index 0 is the prompt line.
      sel.ComboBox1.SelectedIndex = 2
      Assert.Equal("Vùng II", chosen)
      Assert.Equal(4410000, wage)
    End Using
  End Sub
End Class
