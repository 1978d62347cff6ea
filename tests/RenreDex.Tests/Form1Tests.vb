Imports System.Windows.Forms
Imports RenreDex
Imports Xunit

' The main window's menus, run through Form1's own handlers on the project the program starts with.
Public Class Form1Tests

  ' Shows the main window (the program's own instance, which the menus' code reaches as Form1) and lets its
  ' start-up timer open the new project, as the program's start does.
  Private Shared Function Started() As Form1
    AppMain.StartUpOK = False
    Dim f As Form1 = RenreDex.My.MyProject.Forms.Form1
    f.Show()
    Dim t As Date = Now.AddSeconds(30)
    Do Until AppMain.StartUpOK OrElse Now > t
      Application.DoEvents()
    Loop
    Assert.True(AppMain.StartUpOK)
    Return f
  End Function

  Private Shared Function Rows() As DataTable
    Return AppMain.CurentHM.TLData.Data
  End Function

  <Fact>
  Public Sub TheProgramStartsOnANewProjectWithItsItemInTheTree()
    Dim f = Started()
    Assert.Equal(1, AppMain.MyCT.HangMucs.Count)
    Assert.Equal("", AppMain.DA.FullName)
    Assert.NotEmpty(f.ULeftPanel1.TreeView1.Nodes.Find("n_hm0", True))
    Assert.Equal(1, f.UMainContents1.TabControl1.SelectedIndex)
    f.Dispose()
  End Sub

  <Fact>
  Public Sub SaveWritesTheProjectThatOpenReadsBackAndListsAsRecent()
    Dim f = Started()
    Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "form1_" & Now.Ticks & ".eta")
    AppMain.MyCT.TenCT = "Nhà A"
    AppMain.DA.FullName = file
    f.mnu_Save.PerformClick()
    Assert.True(IO.File.Exists(file))
    Assert.False(AppMain.DA.Changed)
    AppMain.MyCT.TenCT = "khác"
    AppMain.DA.Changed = False
    Assert.True(Zendaria.ImportData.ImportData.Import(file, Zendaria.ImportData.ImportData.FileFilterEnum.DuToan_All))
    Assert.Equal("Nhà A", AppMain.MyCT.TenCT)
    Assert.Contains(file, f.Text)
    Assert.Equal(file, f.mnu_Recent1.Text)
    f.Dispose()
  End Sub

  <Fact>
  Public Sub InsertAndDeleteRowThenUndoAndRedoGoThroughTheQuantitiesSheet()
    Dim f = Started()
    Dim n As Integer = Rows().Rows.Count
    f.Mnu_ChenDong.PerformClick()
    Assert.Equal(n + 1, Rows().Rows.Count)
    f.mnu_XoaDong.PerformClick()
    Assert.Equal(n, Rows().Rows.Count)
    f.mnu_Undo.PerformClick()
    Assert.Equal(n + 1, Rows().Rows.Count)
    f.mnu_Redo.PerformClick()
    Assert.Equal(n, Rows().Rows.Count)
    f.Dispose()
  End Sub

  <Fact>
  Public Sub DeleteEmptyRowsKeepsEveryRowWithACodeNameOrQuantityAndUndoesInOneStep()
    Dim f = Started()
    Dim n As Integer = Rows().Rows.Count
    Dim dr = Rows().NewRow : dr("TenCV") = "Đào đất" : dr("KL") = "12" : Rows().Rows.Add(dr)
    Rows().Rows.Add(Rows().NewRow)
    Rows().Rows.Add(Rows().NewRow)
    f.mnu_XoaCacDongTLTrong.PerformClick()
    Assert.Equal(n + 1, Rows().Rows.Count)
    Assert.Equal(1, Rows().Select("TenCV='Đào đất'").Length)
    f.mnu_Undo.PerformClick()
    Assert.Equal(n + 3, Rows().Rows.Count)
    f.Dispose()
  End Sub

End Class
