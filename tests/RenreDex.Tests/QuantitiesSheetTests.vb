Imports Xunit
Imports BrameNix.ConstDefinition
Imports System.Windows.Forms

' The quantities sheets of 005 (GridTLQT, the review sheet GridTLThamTra) through their own methods.
Public Class QuantitiesSheetTests

  <Fact>
  Public Sub InsertedRowsPushTheRowsBelowDownAndRemovedRowsCloseTheGap()
    Dim g As New RenreDex.GridTLThamTra
    For i As Integer = 0 To 7
      g.RowAdd()
    Next
    g(5)("MSCV") = "AB.11312"
    g(6)("MSCV") = "AF.11111"
    g.RowAdd(6, 2)
    Assert.Equal(10, g.RowCount)
    Assert.Equal("AB.11312", g(5)("MSCV"))
    Assert.Equal("", g(6)("MSCV"))
    Assert.Equal("AF.11111", g(8)("MSCV"))
    g.RowRemove(6, 2)
    Assert.Equal(8, g.RowCount)
    Assert.Equal("AF.11111", g(6)("MSCV"))
    Assert.Equal(7, g.LastRowIndex)
  End Sub

  ''' <summary>
  ''' The item's quantities sheet as Form1 shows it (uMainContents, item editor, quantities tab) on a form on screen,
  ''' after the program's start, with a one-work unit-price book loaded as the program loads one (DGCollect.Load of a
  ''' .dge file) and the work limit of an edition that has works (the free edition has none). Dispose puts all back.
  ''' </summary>
  Friend NotInheritable Class SheetOnScreen
    Implements IDisposable
    Friend ReadOnly Sheet As RenreDex.GridTLQT
    Private ReadOnly Frm As New Form With {.Width = 1200, .Height = 800}
    Private ReadOnly Dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "tl" & Guid.NewGuid().ToString("N"))
    Private ReadOnly OldBooks As RenreDex.Zendaria.EtaData.cDonGiaCollection = RenreDex.DGCollection.DGCollect
    Private ReadOnly OldEditor As Object = AppMain.MyHMEditor
    Private ReadOnly OldSoCVMax As Integer = FenveVia.mThongTinPB.SoCVMax
    Private ReadOnly HadMain As Boolean = RenreDex.My.MyProject.Forms.m_Form1 IsNot Nothing

    Friend Sub New()
      ' The main window is made first, as the program's start makes it (the sheets reach it as Form1).
      If Not HadMain Then RenreDex.My.MyProject.Forms.Form1.ToString()
      AppMain.DA = New RenreDex.Zendaria.EtaData.cDuAn
      AppMain.DA.CreateDefault()
      AppMain.HMIndex = 0
      ' The book's tables (header, unit prices, materials, norms) as cDonGia.Load reads them.
      IO.Directory.CreateDirectory(Dir)
      Dim cv As String = String.Join(sp_iDataRow, {"", "AB.11111", "Đào móng", "m3", "1000", "0", "20000", "5000", "", ""})
      Dim vt As String = String.Join(sp_iDataRow, {"", "V001", "", "Cát", "m3", "VL", "100000", "", "", "", ""})
      Dim book As String = sp_oDataTable & cv & sp_oDataTable & vt & sp_oDataTable & "AB.11111:;V001;0.01;C;VL"
      Dim file As String = IO.Path.Combine(Dir, "HaNoi_DG2024.dge")
      IO.File.WriteAllBytes(file, Global.Zendaria.Zendaria.Compression.CompressFuns.CompressByte(Text.Encoding.UTF8.GetBytes(book), "COMPRESSION_KEY_PLACEHOLDER"))
      RenreDex.DGCollection.DGCollect = New RenreDex.Zendaria.EtaData.cDonGiaCollection
      Assert.True(RenreDex.DGCollection.DGCollect.Load(file))
      FenveVia.mThongTinPB.SoCVMax = 200
      Dim host As New RenreDex.uMainContents With {.Dock = DockStyle.Fill}
      host.TabControl1.SelectedIndex = 1
      Frm.Controls.Add(host)
      AppMain.StartUpOK = True
      Frm.Show()
      Application.DoEvents()
      Sheet = host.UHMEditor1.UTienLuong1.GridTL1
    End Sub

    ''' <summary>Types Text into the cell as a user does (a key starts the edit) and presses Enter.</summary>
    Friend Sub Type(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer, ByVal Text As String)
      Sheet.GotoCell(RowIndex, ColumnIndex)
      Press(Keys.A)
      Sheet.txt_Focus.Text = Text
      Press(Keys.Enter)
    End Sub

    Friend Sub Press(ByVal k As Keys)
      GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Sheet.txt_Focus, {New KeyEventArgs(k)})
    End Sub

    Friend Function Value(ByVal RowIndex As Integer, ByVal Column As String) As Double
      Return MiraLio.GetCellDouble(CStr(AppMain.MyGD.TLData(RowIndex)(Column)), 0)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
      Frm.Close()
      Frm.Dispose()
      AppMain.StartUpOK = False
      If Not HadMain Then RenreDex.My.MyProject.Forms.Form1 = Nothing
      AppMain.MyHMEditor = OldEditor
      FenveVia.mThongTinPB.SoCVMax = OldSoCVMax
      RenreDex.DGCollection.DGCollect = OldBooks
      IO.Directory.Delete(Dir, True)
    End Sub
  End Class

  <Fact>
  Public Sub ATypedWorkCodeLaysInTheBooksWorkAndItsDescribedQuantityGivesTheAmounts()
    Using s As New SheetOnScreen
      s.Type(5, 2, "AB.11111")
      Dim dr As DataRow = AppMain.MyGD.TLData(5)
      Assert.Equal("Đào móng", dr("TenCV"))
      Assert.Equal(20000.0, s.Value(5, "DGNC"))
      Assert.Contains("V001", CStr(dr("VTs")))
      ' The quantity cell is left as it is (Enter), the row below describes the quantity.
      s.Press(Keys.Enter)
      s.Type(6, 3, "2*3+1")
      Assert.Equal("2*3+1 = 7", AppMain.MyGD.TLData(6)("TenCV"))
      Assert.Equal(7.0, s.Value(5, "KL"))
      Assert.Equal(7000.0, s.Value(5, "GTVL"))
      Assert.Equal(140000.0, s.Value(5, "GTNC"))
      ' A new labour price recomputes the labour amount.
      s.Type(5, 15, "30000")
      Assert.Equal(210000.0, s.Value(5, "GTNC"))
    End Using
  End Sub

  <Fact>
  Public Sub CutRowsPasteElsewhereWithTheirFormulasMovedAndUndoPutsThemBack()
    Using s As New SheetOnScreen
      s.Type(5, 2, "AB.11111")
      s.Type(6, 3, "2*3+1")
      ' A row inserted above moves the work to row 6 (its table position stays 5).
      s.Sheet.GotoCell(5, 0)
      s.Sheet.RowInsert()
      ' Rows 6-7 as a click on the row header selects them.
      s.Sheet.RangeSelected = New MiraLio.WelroVan.Range(6, 0, 2, 37)
      s.Sheet.Cut()
      Assert.Equal("", AppMain.MyGD.TLData(6)("MSCV"))
      s.Sheet.GotoCell(9, 0)
      s.Sheet.Paste()
      Dim dr As DataRow = AppMain.MyGD.TLData(9)
      Assert.Equal("AB.11111", dr("MSCV"))
      Assert.Equal("=20000*W10", New MiraLio.WelroVan.Range(CStr(dr("DGNC"))).Formula)
      ' Its quantity sums its own description row (L11), not the rows it was cut from.
      Assert.Contains("SUM(L11:", CStr(dr("KL")))
      Assert.Equal("2*3+1 = 7", AppMain.MyGD.TLData(10)("TenCV"))
      Assert.True(s.Sheet.Undo())
      Assert.Equal("", AppMain.MyGD.TLData(9)("MSCV"))
      Assert.True(s.Sheet.Undo())
      Assert.Equal("AB.11111", AppMain.MyGD.TLData(6)("MSCV"))
      Assert.Equal(7.0, s.Value(6, "KL"))
    End Using
  End Sub

  ' Drawn to the end of its data, the sheet sums its works' amounts (GTVL..GTM) and draws the totals row, also
  ' after a work was cut (its whole row, as a click on the row header selects it) and pasted lower down: the row it
  ' leaves is emptied as a blank row is (no prices, number 0), so the totals' filter on the number reads it.
  <Fact>
  Public Sub TheSheetDrawnToItsEndShowsTheTotalsOfItsWorksAlsoAfterACutAndPaste()
    Using s As New SheetOnScreen
      s.Type(5, 2, "AB.11111")
      s.Type(5, 12, "2")
      s.Type(6, 2, "AB.11111")
      s.Type(6, 12, "3")
      Dim boxes As String = BoxesShownBy(Sub()
                                           s.Sheet.RangeSelected = New MiraLio.WelroVan.Range(6, 0, 1, 37)
                                           s.Sheet.Cut()
                                           s.Sheet.GotoCell(9, 0)
                                           s.Sheet.Paste()
                                           s.Sheet.SUM_RowCount = 0
                                           s.Sheet.Draw()
                                         End Sub, True)
      Assert.Equal("", boxes)
      Assert.Equal(1, s.Sheet.SUM_RowCount)
      Assert.Equal("", AppMain.MyGD.TLData(6)("DGNC"))
      Assert.Equal("AB.11111", AppMain.MyGD.TLData(9)("MSCV"))
      Assert.Equal(100000.0, AppMain.MyGD.TLData.Data.Compute("Sum(GTNC)", ""))
    End Using
  End Sub

  ' Edit > Paste of a work and its quantity description (code to unit prices, as copied from the sheet) works them
  ' out as the sheet's other edits do: the described quantity and the amounts at the book's prices, with nothing
  ' that the handlers catch (the drawing of a work whose book names no applied norm among them).
  <Fact>
  Public Sub APastedWorkAndItsDescriptionAreWorkedOutIntoItsQuantityAndAmounts()
    Using s As New SheetOnScreen
      Dim boxes As String = BoxesShownBy(Sub()
                                           s.Type(5, 2, "AB.11111")
                                           s.Press(Keys.Enter)
                                           s.Type(6, 3, "2*3+1")
                                           s.Sheet.RangeSelected = New MiraLio.WelroVan.Range(5, 2, 2, 15)
                                           s.Sheet.Copy()
                                           s.Sheet.GotoCell(9, 2)
                                           s.Sheet.Paste()
                                         End Sub, True)
      Assert.Equal("", boxes)
      Assert.Equal("2*3+1 = 7", AppMain.MyGD.TLData(10)("TenCV"))
      Assert.Equal(7.0, s.Value(9, "KL"))
      Assert.Equal(7000.0, s.Value(9, "GTVL"))
      Assert.Equal(140000.0, s.Value(9, "GTNC"))
    End Using
  End Sub

  ' The sheet's edges, with what the handlers catch shown: in a window that shows few rows, Enter down past the
  ' scroll bar's end moves the rows up as a step down does; a key on the totals row, past the data, edits nothing.
  <Fact>
  Public Sub EnterPastTheScrollBarsEndStillScrollsAndTheTotalsRowTakesNoTyping()
    Using s As New SheetOnScreen
      s.Sheet.FindForm().ClientSize = New Drawing.Size(1332, 300)
      Application.DoEvents()
      Dim boxes As String = BoxesShownBy(Sub()
                                           s.Sheet.GotoCell(5, 4)
                                           For i As Integer = 1 To 4
                                             s.Press(Keys.Enter)
                                           Next
                                           s.Type(10, 3, "Đào")
                                         End Sub, True)
      Assert.Equal("", boxes)
      Assert.True(s.Sheet.StartRow > s.Sheet.TLData.ScrollMap(s.Sheet.VScrollBar1.Maximum))
      Assert.Equal(9, s.Sheet.TLData.LastRowIndex)
      Assert.Empty(AppMain.MyGD.TLData.Data.Select("TenCV<>''"))
    End Using
  End Sub

  ' A quantity described with decimals counts as described (the project keeps no rounding of its descriptions: 4
  ' decimals, as the settlement reads it), not rounded to whole units.
  <Fact>
  Public Sub ADecimalDescriptionCountsWithItsDecimals()
    Using s As New SheetOnScreen
      s.Type(5, 2, "AB.11111")
      s.Press(Keys.Enter)
      s.Type(6, 3, "2*3.5*0.22")
      s.Type(7, 3, "1.5*0.22*2")
      Assert.Equal(2.2, s.Value(5, "KL"), 6)
      Assert.Equal(44000.0, s.Value(5, "GTNC"), 6)
    End Using
  End Sub

  ' A work copied (its whole row) and pasted lower down is numbered as the sheet's works are, not by its copy's number.
  <Fact>
  Public Sub APastedWorkTakesTheNextNumber()
    Using s As New SheetOnScreen
      s.Type(5, 2, "AB.11111")
      s.Sheet.RangeSelected = New MiraLio.WelroVan.Range(5, 0, 1, 37)
      s.Sheet.Copy()
      s.Sheet.GotoCell(8, 0)
      s.Sheet.Paste()
      Assert.Equal("2", CStr(AppMain.MyGD.TLData(8)("STT")))
    End Using
  End Sub

  ' Quantities > delete the empty rows: the works that move up keep their formulas on their own rows (unit prices
  ' by their coefficients, the described quantity by its description, which had run to the sheet's last row), so
  ' the next recalculation (a quantity typed) gives each work its amounts.
  <Fact>
  Public Sub TheWorksMovedUpByDeletingTheEmptyRowsKeepTheirAmounts()
    Using s As New SheetOnScreen
      s.Type(5, 2, "AB.11111")
      s.Type(5, 12, "2")
      s.Type(9, 2, "AB.11111")
      s.Press(Keys.Enter)
      s.Type(10, 3, "2*3+1")
      Assert.Equal("", BoxesShownBy(Sub() RenreDex.My.MyProject.Forms.Form1.mnu_XoaCacDongTLTrong.PerformClick(), True))
      Assert.Equal(7, AppMain.MyGD.TLData.LastRowIndex)
      s.Type(5, 12, "3")
      Assert.Equal(7.0, s.Value(6, "KL"))
      Assert.Equal(140000.0, s.Value(6, "GTNC"))
      Assert.Equal(60000.0, s.Value(5, "GTNC"))
    End Using
  End Sub

  ' Rows inserted above a work (the sheet's Insert) take its formulas down with it: its unit prices keep naming its own
  ' coefficients, so "recalculate all quantity formulas" leaves its labour amount at its coefficient.
  <Fact>
  Public Sub AWorkPushedDownByInsertedRowsKeepsItsCoefficient()
    Using s As New SheetOnScreen
      s.Type(5, 2, "AB.11111")
      s.Type(5, 12, "2")
      s.Type(5, 22, "1.2")
      Assert.Equal(48000.0, s.Value(5, "GTNC"), 6)
      Dim boxes As String = BoxesShownBy(Sub()
                                           s.Sheet.GotoCell(5, 0)
                                           s.Press(Keys.Insert)
                                           s.Sheet.mnu_TinhLaiDGKL.PerformClick()
                                         End Sub, True)
      Assert.Equal("", boxes)
      Assert.Equal("AB.11111", AppMain.MyGD.TLData(6)("MSCV"))
      Assert.Equal(48000.0, s.Value(6, "GTNC"), 6)
    End Using
  End Sub

  ' A long item that is not the first, chosen (the item editor's switch): the sheet names it, and PageDown moves its
  ' rows up a page at a time with the scroll bar until its totals row shows, with no error box. A new short item
  ' chosen next shows from its top, and PageDown over its own rows (not its table's head rows 0-4) leaves it there.
  <Fact>
  Public Sub PageDownOnALongItemChosenAfterTheFirstReachesItsTotals()
    Using s As New SheetOnScreen
      AppMain.DA.CongTrinh.HangMucs.Add(New RenreDex.Zendaria.EtaData.cHangMuc("") With {.TenHM = "Hạng mục 2", .TLData = New RenreDex.Zendaria.WelroVan.cTLData(55)})
      AppMain.DA.CongTrinh.HangMucs.Add(New RenreDex.Zendaria.EtaData.cHangMuc("") With {.TLData = New RenreDex.Zendaria.WelroVan.cTLData(10)})
      AppMain.HMIndex = 1
      Dim boxes As String = BoxesShownBy(Sub()
                                           AppMain.MyHMEditor.HM = AppMain.CurentHM
                                           s.Sheet.GotoCell(5, 2)
                                           s.Sheet.SUM_RowCount = 0
                                           For i As Integer = 1 To 3
                                             s.Press(Keys.PageDown)
                                           Next
                                         End Sub, True)
      Assert.Equal("", boxes)
      Assert.Equal("Hạng mục: Hạng mục 2", s.Sheet.rTenHangMuc.Value)
      Assert.True(s.Sheet.VScrollBar1.Value > 0)
      Assert.Equal(1, s.Sheet.SUM_RowCount)
      AppMain.HMIndex = 2
      AppMain.MyHMEditor.HM = AppMain.CurentHM
      Assert.Equal(5, s.Sheet.StartRow)
      Assert.Equal("", BoxesShownBy(Sub() s.Press(Keys.PageDown), True))
      Assert.Equal(5, s.Sheet.StartRow)
    End Using
  End Sub

  ' PageDown on a short item (a new project's item, its five rows fewer than a page) leaves it at its top, with no
  ' error box.
  <Fact>
  Public Sub PageDownOnAShortItemStaysAtItsTop()
    Using s As New SheetOnScreen
      Assert.Equal("", BoxesShownBy(Sub() s.Press(Keys.PageDown), True))
      Assert.Equal(5, s.Sheet.StartRow)
    End Using
  End Sub

  ' A one-column block pasted with its closing line break (as text copied from a sheet ends) fills its cells and
  ' leaves the cell below it as it was.
  <Fact>
  Public Sub AOneColumnPasteEndingInALineBreakLeavesTheCellBelow()
    Dim g As New RenreDex.GridTLThamTra
    For i As Integer = 0 To 7
      g.RowAdd()
    Next
    g(6)("MSCV") = "AF.11111"
    g.RangeSelected = New MiraLio.WelroVan.Range(5, g(5).Table.Columns("MSCV").Ordinal, 1, 1)
    Clipboard.SetText("AB.11312" & vbCrLf)
    g.Paste()
    Assert.Equal("AB.11312", g(5)("MSCV"))
    Assert.Equal("AF.11111", g(6)("MSCV"))
  End Sub

  ' Two works chosen in the work list for a row just above a filled one take the row and one inserted below it:
  ' the filled row moves down, none is written over.
  <Fact>
  Public Sub WorksChosenAboveAFilledRowPushItDown()
    Using s As New SheetOnScreen
      s.Type(6, 2, "AB.11111")
      s.Sheet.GotoCell(5, 2)
      Dim cv As ElriNia.CongViec = RenreDex.DGCollection.DGCollect.getDonGias("AB.11111")
      GetType(RenreDex.GridTLQT).GetMethod("UTraCV1_CVSelected", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(s.Sheet, {New List(Of ElriNia.CongViec) From {cv, cv}})
      Assert.Equal(3, AppMain.MyGD.TLData.Data.Select("MSCV='AB.11111'").Length)
      Assert.Equal("AB.11111", AppMain.MyGD.TLData(7)("MSCV"))
    End Using
  End Sub

  ' A unit price typed as a formula whose number has one thousands dot and one decimal comma keeps its number (and
  ' its "="), so the amount is worked out from it.
  <Fact>
  Public Sub AUnitPriceFormulaWithAThousandsDotAndADecimalCommaKeepsItsNumber()
    Using s As New SheetOnScreen
      s.Type(5, 2, "AB.11111")
      s.Type(5, 12, "2")
      s.Type(5, 15, "=1.234,5")
      Assert.Equal(1234.5, s.Value(5, "DGNC"), 6)
      Assert.Equal(2469.0, s.Value(5, "GTNC"), 6)
    End Using
  End Sub

  ' The review (Thẩm tra) also compares the sheet's last work: its quantity 5 against the 6 that the description
  ' below it gives marks it as an error.
  <Fact>
  Public Sub TheReviewComparesTheLastWorksQuantityWithItsDescription()
    Using frm As New RenreDex.frmThamTra
      Dim g As RenreDex.GridTLThamTra = frm.UTienLuongThamTra1.GridTL1
      For i As Integer = 0 To 6
        g.RowAdd()
      Next
      g(5)("MSCV") = "AB.11111"
      g(5)("KL") = "5"
      g(6)("TenCV") = "2*3"
      g.ThamTra()
      Assert.Equal("Error", g(5)("State"))
    End Using
  End Sub

  ' Find Next from the sheet's last row wraps to the top and finds the work in row 5, the first row of works, with
  ' no "not found" box.
  <Fact>
  Public Sub FindNextFromTheLastRowWrapsToTheWorkInTheFirstRow()
    Using s As New SheetOnScreen
      s.Type(5, 2, "AB.11111")
      s.Type(6, 3, "2*3+1")
      Dim last As Integer = AppMain.MyGD.TLData.LastRowIndex
      Assert.True(last > 5)
      s.Sheet.GotoCell(last, 2)
      Assert.Equal("", BoxesShownBy(Sub() s.Sheet.FindNext("AB.11111")))
      Assert.Equal(5, s.Sheet.RangeSelected.RowIndex)
    End Using
  End Sub

  ' The quantities sheet on screen draws and says so.
  <Fact>
  Public Sub TheSheetOnScreenReportsItsDrawingDone()
    Using s As New SheetOnScreen
      Assert.True(s.Sheet.Draw())
    End Using
  End Sub
End Class
