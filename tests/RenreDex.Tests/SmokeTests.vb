Imports System.Windows.Forms
Imports Xunit

' Screens as the program opens them, on screen. The handlers swallow their errors into mEEr.Report, which shows
' them where the root folder holds ShowMSG.txt: a box shown fails the test.
Public Class SmokeTests

  ' The item's machines screen (as the item editor hosts it): its summary tab sums the item's machine from the
  ' item's own machine price sheet, not the settlement window's.
  <Fact>
  Public Sub ItemMachinesSummaryTabFillsWithoutAnError()
    Dim OldDA = AppMain.DA, OldHMIndex As Integer = AppMain.HMIndex, OldTHM As DataTable = RenreDex.Zendaria.SheetLinks.mLinks.DataTHM
    Dim Frm As New Form With {.Width = 1000, .Height = 700}
    Try
      AppMain.DA = New RenreDex.Zendaria.EtaData.cDuAn
      AppMain.HMIndex = 0
      Dim r As DataRow = AppMain.CurentHM.TLData(0)
      r("MSCV") = "AF.11111" : r("TenCV") = "Bê tông" : r("DVTinh") = "m3" : r("KL") = "10"
      r("VTs") = "§¿§¿§¿" & New ElriNia.cHP("", "M01", "", "Máy trộn", "ca", 0.1, 500, 500, 500, "M", "", "", "").ToStrX
      AppMain.CurentHM.CTVT = Nothing
      Assert.Equal("", BoxesShownBy(Sub()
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
                                    End Sub, True))
    Finally
      Frm.Close()
      Frm.Dispose()
      AppMain.StartUpOK = False
      AppMain.DA = OldDA : AppMain.HMIndex = OldHMIndex
      RenreDex.Zendaria.SheetLinks.mLinks.DataTHM = OldTHM
    End Try
  End Sub

End Class
