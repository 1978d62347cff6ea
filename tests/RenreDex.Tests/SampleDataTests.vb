Imports System.Windows.Forms
Imports Xunit

' The master tables the program ships as small samples (Data\TDVT.edb, Data\QD1134.edb), put where the program's Data
' folder holds them, read by the screens that use them.
Public Class SampleDataTests
  Implements IDisposable

  Private ReadOnly Placed As New List(Of String)
  Private ReadOnly OldTDVT As RenreDex.Zendaria.EtaData.cTDVT = AppMain.TDVT
  Private ReadOnly OldBooks As RenreDex.Zendaria.EtaData.cDonGiaCollection = RenreDex.DGCollection.DGCollect

  ''' <summary>The shipped file, as the build copies it beside the program.</summary>
  Private Shared Function Shipped(ByVal ParamArray Path() As String) As String
    Return IO.Path.Combine({IO.Path.GetDirectoryName(GetType(SampleDataTests).Assembly.Location), "..", "Data"}.Concat(Path).ToArray)
  End Function

  ''' <summary>Puts the shipped file into the program's Data folder (taken away after the test).</summary>
  Private Sub Place(ByVal Name As String)
    Dim f As String = BrameNix.ZentaLio.PathData() & Name
    IO.File.Copy(Shipped(Name), f, True)
    Placed.Add(f)
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    For Each f As String In Placed
      IO.File.Delete(f)
    Next
    AppMain.TDVT = OldTDVT
    RenreDex.DGCollection.DGCollect = OldBooks
  End Sub

  ''' <summary>Runs Act while a timer hands the first open window of type T to Answer.</summary>
  Private Shared Sub WithWindow(Of T As Form)(ByVal Act As Action, ByVal Answer As Action(Of T))
    Dim tm As New Timer With {.Interval = 100}
    AddHandler tm.Tick, Sub()
                          Dim f As T = Application.OpenForms.OfType(Of T).FirstOrDefault
                          If f IsNot Nothing AndAlso f.Visible Then tm.Stop() : Answer(f)
                        End Sub
    tm.Start()
    Try
      Act()
    Finally
      tm.Dispose()
    End Try
  End Sub

  <Fact>
  Public Sub TheMaterialDictionaryListsTheShippedMaterials()
    Place("TDVT.edb")
    AppMain.TDVT = New RenreDex.Zendaria.EtaData.cTDVT
    Dim listed As New List(Of String)
    WithWindow(Of RenreDex.frmTDVT)(Sub() AppMain.ShowForms_TDVT(0),
                                    Sub(f)
                                      For Each r As DataGridViewRow In CType(f.TabControl1.TabPages(0).Controls(0), DataGridView).Rows
                                        listed.Add(CStr(r.Cells(0).Value) & " " & CStr(r.Cells(3).Value))
                                      Next
                                      f.Close()
                                    End Sub)
    Assert.Equal({"V0001 1300", "V0002 250000", "V0003 280000", "V0004 10", "V0005 1200", "V0006 150000"}, listed)
  End Sub

  <Fact>
  Public Sub TheFindMaterialBoxListsTheLabourAndHandsBackTheOneChosen()
    Place("TDVT.edb")
    AppMain.TDVT = New RenreDex.Zendaria.EtaData.cTDVT
    Dim picker As New RenreDex.frmTraVT With {.LoaiHP = "NC"}
    Dim n As Integer
    WithWindow(Of RenreDex.frmTraVT)(Sub() picker.ShowDialog(),
                                     Sub(f)
                                       Dim l As ListBox = f.Controls.OfType(Of ListBox).First
                                       n = l.Items.Count
                                       l.SelectedIndex = l.Items.Cast(Of String).ToList.FindIndex(Function(s) s.Contains("N1357"))
                                       f.cmd_Chon_Click(Nothing, Nothing)
                                     End Sub)
    Assert.Equal(2, n)
    Assert.Equal("N1357", picker.ChuoiVTChon.MSVT)
  End Sub

  ' The machine price worked out directly (GridTinhGiaMQT) under QD11342015: the book's norm of the machine, brought
  ' up to the machine table's shifts a year, rates and price.
  <Fact>
  Public Sub TheDirectMachinePriceTakesTheMachineTablesShiftsRatesAndPrice()
    Place("QD1134.edb")
    RenreDex.DGCollection.DGCollect = New RenreDex.Zendaria.EtaData.cDonGiaCollection
    Assert.True(RenreDex.DGCollection.DGCollect.Load(Shipped("TinhTP", "HaNoi", "DonGia", "HaNoi_2024.dge")))
    AppMain.DA = New RenreDex.Zendaria.EtaData.cDuAn
    AppMain.DA.CreateDefault()
    AppMain.HMIndex = 0
    Dim r As DataRow = AppMain.CurentHM.TLData(0)
    r("MSCV") = "AF.11111" : r("KL") = "10"
    r("VTs") = "§¿§¿§¿" & New ElriNia.cHP("", "M1201", "", "Máy trộn bê tông - dung tích 250 lít", "ca", 0.095, 305000, 305000, 305000, "M", "", "", "").ToStrX
    AppMain.CurentHM.CTVT = Nothing
    Dim g As New RenreDex.GridTinhGiaMQT
    Assert.Equal("", BoxesShownBy(Sub() g.FillData(), True))
    Dim m As DataRow = g.Data.Select("MSVT='M1201'")(0)
    Assert.Equal(62000000.0, MiraLio.GetCellDouble(CStr(m("Gia")), 0))
    Assert.Equal(200.0, MiraLio.GetCellDouble(CStr(m("SoCaTrenNam")), 0))
    Assert.Equal(18.0, MiraLio.GetCellDouble(CStr(g.Data.Select("MSVT='CPKhauHao'")(0)("DinhMuc")), 0))
  End Sub
End Class
