Imports RenreDex.Zendaria.EtaData
Imports RenreDex.Zendaria.WelroVan
Imports Xunit

' The unit price breakdown (cChietTinhDoc on cBaseChietTinh).
Public Class ChietTinhTests

  ''' <summary>
  ''' Amount takes the one row of group Nhom, and Assert.Single fails on none or on several. It
  ''' reads the number in front of sp_iCell in that row's ThanhTien cell.
  ''' </summary>
  Private Shared Function Amount(ByVal ct As cChietTinhDoc, ByVal Nhom As String) As Double
    Dim rows() As DataRow = ct.Data.Select("Nhom='" & Nhom & "'")
    Assert.Single(rows)
    Return CDbl(Split(CStr(rows(0)("ThanhTien")), BrameNix.ConstDefinition.sp_iCell)(0))
  End Function

  <Fact>
  Public Sub AWorkAtUnitPricesAddsOverheadIncomeAndVatOnItsDirectCostWithTheLabourCoefficient()
    ' AppMain is shared state: a new default project, with item 0 made the current one.
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    AppMain.HMIndex = 0
    Dim hm As cHangMuc = AppMain.CurentHM
    hm.TLData = New cTLData(1)
    hm.TLData(0)("MSCV") = "AF.11111" : hm.TLData(0)("TenCV") = "Bê tông lót" : hm.TLData(0)("DVTinh") = "m3"
    ' The quantity of 2 does not enter the breakdown, which prices one unit of the work.
    hm.TLData(0)("KL") = "2" : hm.TLData(0)("DGVL") = "1000" : hm.TLData(0)("DGNC") = "500"
    Dim ct As New cChietTinhDoc()
    ' In each rate, the text before Æ is the rate and the text after it is a caption.
    ct.HeSoCP = New Hashtable From {{"hsCPC", "6,5%Æchung"}, {"hsTLTTT", "5,5%Æthuế tính trước"}, {"hsVAT", "10%ÆVAT"},
                                    {"hsRNC", "1,2Æriêng nhân công"}}
    ct.MeLoadOK = True
    Assert.True(ct.FillData())

    ' hsRNC's 1.2 becomes the DinhMuc of its own row and multiplies the labour price.
    Assert.Equal(1.2, CDbl(ct.Data.Select("Nhom='HSCP:hsRNC'")(0)("DinhMuc")), 6)
    ' The direct cost is 1000 + 500 × 1.2 = 1600.
    Assert.Equal(1600.0, Amount(ct, "CPTrucTiep"), 6)
    ' Overhead is 6.5% of 1600, which is 104.
    Assert.Equal(104.0, Amount(ct, "HSCP:hsCPC"), 6)
    ' Pre-tax income is 5.5% of 1600 + 104 = 1704, which is 93.72.
    Assert.Equal(93.72, Amount(ct, "HSCP:hsTLTTT"), 6)
    Assert.Equal(1797.72, Amount(ct, "CPTruocThue"), 6)
    ' VAT is 10% of 1797.72, and the total is 1797.72 + 179.772 = 1977.492.
    Assert.Equal(179.772, Amount(ct, "HSCP:hsVAT"), 6)
    Assert.Equal(1977.492, Amount(ct, "TongCP"), 6)
    ' The work has no machine price, so it gets no machine group row.
    Assert.Equal(0, ct.Data.Select("Nhom='NhomM'").Length)
    Dim total As DataRow = ct.Data.Select("Nhom='TongCP'")(0)
    ' The work keeps its breakdown as three ';'-separated parts: the total row's RowIndex, the
    ' total, and the work row's RowIndex.
    Dim saved() As String = Split(CStr(hm.TLData(0)("DGChietTinh")), ";")
    Assert.Equal(CStr(total("RowIndex")), saved(0))
    Assert.Equal(1977.492, CDbl(saved(1)), 6)
    Assert.Equal(CStr(ct.Data.Select("Nhom='CV'")(0)("RowIndex")), saved(2))
  End Sub

  ' The item editor's unit prices tab, shown, breaks the item's work down on its breakdown page (a table of the
  ' type the item keeps, cChietTinhDoc when none, drawn on the page): the sand, the worker and the mixer priced.
  <Fact>
  Public Sub TheUnitPricesTabShowsTheItemsWorkBrokenDownIntoMaterialLabourAndMachine()
    AppMain.DA = New cDuAn
    AppMain.DA.CreateDefault()
    AppMain.HMIndex = 0
    Dim r As DataRow = AppMain.CurentHM.TLData(0)
    r("MSCV") = "AF.11111" : r("TenCV") = "Bê tông lót" : r("DVTinh") = "m3" : r("KL") = "10"
    ' The work uses sand 0.5 (third price 130), labour 2 at 200 and a mixer 0.1 at 300.
    r("VTs") = New ElriNia.cHP("", "A01", "", "Cát vàng", "m3", 0.5, 100, 120, 130, "VL", "", "", "").ToStrX & "§¿§¿" &
      New ElriNia.cHP("", "N1307", "", "Nhân công 3,5/7", "công", 2, 200, 200, 200, "NC", "", "", "").ToStrX & "§¿" &
      New ElriNia.cHP("", "M101", "", "Máy trộn", "ca", 0.1, 300, 300, 300, "M", "", "", "").ToStrX
    AppMain.CurentHM.CTVT = Nothing
    Dim ed As New RenreDex.uHMEditor With {.Dock = Windows.Forms.DockStyle.Fill}
    Dim Frm As New Windows.Forms.Form
    Try
      Frm.Controls.Add(ed)
      Frm.Show()
      ' Tab 4 is the unit prices tab.
      ed.TabControl_Content.SelectedIndex = 4
      Dim g As RenreDex.GridChietTinh = ed.UDuThau1.GridChietTinh1
      Dim ct As RenreDex.cChietTinhDoc = Assert.IsType(Of RenreDex.cChietTinhDoc)(g.BangChietTinh)
      ' The breakdown draws on a picture whose parent is the grid itself.
      Assert.Same(g, ct.Pic_Main.Parent)
      Assert.Equal("M101", CStr(ct.Data.Select("Nhom='VT'")(2)("MSVT")))
      ' The machine group is 0.1 × 300 = 30.
      Assert.Equal(30.0, Amount(ct, "NhomM"), 6)
      ' The sand takes its third price: 0.5 × 130 + 2 × 200 + 30 = 495. No overhead rates are set,
      ' so the total equals the direct cost.
      Assert.Equal(495.0, Amount(ct, "TongCP"), 6)
      ' Another item shown (the editor goes back to its quantities), the tab shows that item's works: none.
      AppMain.DA.CongTrinh.HangMucs.Add(New cHangMuc(""))
      AppMain.HMIndex = 1
      ed.HM = AppMain.CurentHM
      ed.TabControl_Content.SelectedIndex = 4
      ' Showing another item makes a new breakdown object, not a refilled old one.
      Assert.NotSame(ct, g.BangChietTinh)
      Assert.Empty(g.BangChietTinh.Data.Select("Nhom='CV'"))
    Finally
      Frm.Dispose()
      ' Frm.Dispose takes the editor with it. HMIndex goes back to 0 for the other tests that
      ' share AppMain.
      AppMain.HMIndex = 0
    End Try
  End Sub

  ' A new item takes the default cost template that ships ("Mặc định", as its cost summary tab would take it): its
  ' work's breakdown, shown first, adds overhead 6.5%, pre-tax income 5.5% and VAT 10% on the direct cost of 495,
  ' and its cost summary tab fills without an error.
  <Fact>
  Public Sub ANewItemsBreakdownAddsTheOverheadsOfTheDefaultCostTemplate()
    Dim Mau As String = BrameNix.ZentaLio.PathData() & "MauTHKPHM"
    IO.Directory.CreateDirectory(Mau)
    Mau = IO.Path.Combine(Mau, "Mac dinh.kphm")
    ' The shipped template is copied into the program's data folder, overwriting any file already
    ' there.
    IO.File.Copy(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(ChietTinhTests).Assembly.Location), "..", "Data", "MauTHKPHM", "Mac dinh.kphm"), Mau, True)
    Dim ed As New RenreDex.uHMEditor With {.Dock = Windows.Forms.DockStyle.Fill}
    Dim Frm As New Windows.Forms.Form
    Try
      AppMain.DA = New cDuAn
      AppMain.HMIndex = 0
      Dim r As DataRow = AppMain.CurentHM.TLData(0)
      r("MSCV") = "AF.11111" : r("TenCV") = "Bê tông lót" : r("DVTinh") = "m3" : r("KL") = "10"
      r("VTs") = New ElriNia.cHP("", "A01", "", "Cát vàng", "m3", 0.5, 100, 120, 130, "VL", "", "", "").ToStrX & "§¿§¿" &
        New ElriNia.cHP("", "N1307", "", "Nhân công 3,5/7", "công", 2, 200, 200, 200, "NC", "", "", "").ToStrX & "§¿" &
        New ElriNia.cHP("", "M101", "", "Máy trộn", "ca", 0.1, 300, 300, 300, "M", "", "", "").ToStrX
      AppMain.CurentHM.CTVT = Nothing
      Frm.Controls.Add(ed)
      Frm.Show()
      ' StartUpOK is set here and cleared again in Finally.
      AppMain.StartUpOK = True
      ' BoxesShownBy gives back the text of the message boxes shown, so an empty result means no
      ' box came up. Tab 4 fills the breakdown, then tab 5 fills the cost summary.
      Assert.Equal("", BoxesShownBy(Sub()
                                      ed.TabControl_Content.SelectedIndex = 4
                                      ed.TabControl_Content.SelectedIndex = 5
                                    End Sub, True))
      Dim ct As RenreDex.cChietTinhDoc = Assert.IsType(Of RenreDex.cChietTinhDoc)(ed.UDuThau1.GridChietTinh1.BangChietTinh)
      Assert.Equal(495.0, Amount(ct, "CPTrucTiep"), 6)
      ' Overhead is 6.5% of 495, which is 32.175.
      Assert.Equal(32.175, Amount(ct, "HSCP:hsCPC"), 6)
      ' 5.5% of 527.175 is 28.994625, which compares as 28.99 to two places.
      Assert.Equal(28.99, Amount(ct, "HSCP:hsTLTTT"), 2)
      ' 10% of 556.169625 is 55.6169625, which compares as 55.62.
      Assert.Equal(55.62, Amount(ct, "HSCP:hsVAT"), 2)
    Finally
      AppMain.StartUpOK = False
      Frm.Dispose()
      ' Only the copied template is deleted; the folder it was put in stays.
      IO.File.Delete(Mau)
    End Try
  End Sub

End Class
