Imports System.Windows.Forms
Imports Xunit

' Screens as the program opens them, on screen. The handlers swallow their errors into mEEr.Report, which shows
' them where the root folder holds ShowMSG.txt: a box shown fails the test.
Public Class SmokeTests

  ' The item's machines screen (as the item editor hosts it): its summary tab sums the item's machine from the
  ' item's own machine price sheet, not the settlement window's.
  <Fact>
  Public Sub ItemMachinesSummaryTabFillsWithoutAnError()
    Dim Flag As String = BrameNix.ZentaLio.PathRoot() & "ShowMSG.txt"
    Dim OldDA = AppMain.DA, OldHMIndex As Integer = AppMain.HMIndex, OldTHM As DataTable = RenreDex.Zendaria.SheetLinks.mLinks.DataTHM
    Dim Shown As String = ""
    Dim Boxes As New Timer With {.Interval = 100}
    AddHandler Boxes.Tick, Sub()
                             For Each b As Form In Application.OpenForms.Cast(Of Form).ToList()
                               If b.GetType.Name = "MessageBoxForm" Then Shown &= Convert.ToString(b.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(b)) : b.Close()
                             Next
                           End Sub
    Dim Frm As New Form With {.Width = 1000, .Height = 700}
    Try
      AppMain.DA = New RenreDex.Zendaria.EtaData.cDuAn
      AppMain.HMIndex = 0
      Dim r As DataRow = AppMain.CurentHM.TLData(0)
      r("MSCV") = "AF.11111" : r("TenCV") = "Bê tông" : r("DVTinh") = "m3" : r("KL") = "10"
      r("VTs") = "§¿§¿§¿" & New ElriNia.cHP("", "M01", "", "Máy trộn", "ca", 0.1, 500, 500, 500, "M", "", "", "").ToStrX
      AppMain.CurentHM.CTVT = Nothing
      IO.File.WriteAllText(Flag, "")
      Boxes.Start()
      AppMain.StartUpOK = True
      Dim u As New RenreDex.uMayQT With {.Dock = DockStyle.Fill}
      Frm.Controls.Add(u)
      Frm.Show()
      Application.DoEvents()
      u.InvTabControl1.SelectedIndex = 1
      Application.DoEvents()
      Assert.Equal(1, u.GridTHM1.Data.Select("MSVT='M01'").Length)
      Dim t As Date = Now.AddMilliseconds(300)
      Do While Now < t
        Application.DoEvents()
      Loop
      Assert.Equal("", Shown)
    Finally
      Boxes.Dispose()
      IO.File.Delete(Flag)
      Frm.Close()
      Frm.Dispose()
      AppMain.StartUpOK = False
      AppMain.DA = OldDA : AppMain.HMIndex = OldHMIndex
      RenreDex.Zendaria.SheetLinks.mLinks.DataTHM = OldTHM
    End Try
  End Sub

End Class
