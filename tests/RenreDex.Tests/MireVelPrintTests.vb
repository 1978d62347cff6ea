Imports Xunit
Imports SpreadsheetGear
Imports System.Drawing

Public Class MireVelPrintTests
  Private Shared Function Sheet(ByVal Rows As Integer) As IWorksheet
    Dim ws As IWorksheet = Factory.GetWorkbook().Worksheets(0)
    For r As Integer = 0 To Rows - 1
      ws.Cells(r, 0).Value = r + 1
      ws.Cells(r, 1).Value = "Đào móng công trình " & r
      ws.Cells(r, 2).Value = 12.5 * r
    Next
    Return ws
  End Function

  ' No printer here: the page gets the printable area a printer without hard margins reports.
  Private Shared Function Paged(ByVal Rows As Integer) As MireVel.prSGWorkSheet
    Dim pr As New MireVel.prSGWorkSheet(Sheet(Rows))
    MireVel.mZendariaPrint.PrintSettings.PrintableArea = New RectangleF(0, 0, 827, 1169)
    Return pr
  End Function

  <Fact>
  Public Sub PagesBreakSplitsLongSheetsAndKeepsShortOnesOnOnePage()
    Assert.Equal(1, Paged(3).PagesBreak())
    Dim pages As Integer = Paged(300).PagesBreak()
    Assert.True(pages > 1)
    Assert.True(Paged(600).PagesBreak() > pages)
  End Sub

  ''' <summary>The print preview that Show opens (modal), closed as soon as it shows (after Act on it, if given).</summary>
  Private Shared Function Preview(ByVal Show As Action, Optional ByVal Act As Action(Of MireVel.frmPrintPreview) = Nothing) As MireVel.frmPrintPreview
    Dim shown As MireVel.frmPrintPreview = Nothing
    Dim tm As New System.Windows.Forms.Timer With {.Interval = 300}
    AddHandler tm.Tick,
      Sub()
        For Each f As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms
          If TypeOf f Is MireVel.frmPrintPreview AndAlso f.Visible AndAlso f.Modal Then shown = f : Act?.Invoke(shown) : f.Close() : Exit For
        Next
      End Sub
    tm.Start()
    Show()
    tm.Dispose()
    Assert.NotNull(shown)
    Return shown
  End Function

  <Fact>
  Public Sub PrintPreviewOpensOnASheet()
    Assert.True(Preview(Sub() Assert.True(MireVel.mZendariaPrint.ShowPreview(Sheet(120)))).prPage.PageCount > 1)
  End Sub

  ' File > Print of the main window over an item of three works, two with their quantities described (no printer
  ' here): one page that holds, over the works, the title, project and item lines and column heads as the sheet shows
  ' them, and the columns the sheet shows (the amounts among them) across the page's width; the landscape button
  ' lays the pages out upright and back, with nothing the handlers catch.
  <Fact>
  Public Sub FilePrintLaysTheItemsWorksOnAPageUnderTheSheetsTitleAndColumnHeads()
    Using s As New QuantitiesSheetTests.SheetOnScreen
      Dim page As MireVel.cPrintBase = Nothing
      Dim wide(), upright() As Integer, uprightWidth As Integer
      Dim boxes As String = BoxesShownBy(Sub()
                                           For Each r As Integer In {5, 7, 9}
                                             s.Type(r, 2, "AB.11111")
                                             If r < 9 Then s.Type(r + 1, 3, "2*3+" & r)
                                           Next
                                           page = Preview(Sub() RenreDex.My.MyProject.Forms.Form1.mnu_Print.PerformClick(),
                                                          Sub(f)
                                                            Dim p As MireVel.cPrintBase = f.prPage
                                                            wide = p.ColWidths.ToArray()
                                                            f.cmd_Landscape.PerformClick()
                                                            upright = p.ColWidths.ToArray()
                                                            uprightWidth = f.ZendariaPrintPreview1.pic_Main.Image.Width
                                                            f.cmd_Landscape.PerformClick()
                                                          End Sub).prPage
                                         End Sub, True)
      Assert.Equal("", boxes)
      Assert.Equal(1, page.PageCount)
      Assert.Equal({"BẢNG DỰ TOÁN HẠNG MỤC CÔNG TRÌNH", "Công trình: " & AppMain.MyCT.TenCT, "Hạng mục: " & AppMain.MyGD.TenHM},
                   page.Data.Select("Nhom='TH'", "RowIndex").Select(Function(r) CStr(New MiraLio.WelroVan.Range(CStr(r("STT"))).Value)))
      Dim heads() As DataRow = page.Data.Select("Nhom='CH'", "RowIndex")
      Assert.Equal({"Tên công việc", "Đơn giá", "Nhân công"}, {heads(0)("TenCV"), heads(0)("DGVL"), heads(1)("DGNC")})
      Assert.Equal(s.Sheet.ColWidths.Skip(1).Select(Function(w) w > 0), wide.Skip(1).Select(Function(w) w > 0))
      Assert.True(wide(page.Data.Columns("GTVL").Ordinal) > 0)
      Assert.InRange(wide.Sum() - MireVel.mZendariaPrint.PrintSettings.PrintArea.Width, -6, 6)
      Assert.Equal(MireVel.mZendariaPrint.PrintPaperSize.Width, uprightWidth)
      Assert.True(upright(3) < wide(3))
      Assert.Equal(wide, page.ColWidths)
    End Using
  End Sub

  ' File > Print of an item of 50 rows (two landscape pages), its page break again and again while garbage is collected
  ' (forced from another thread): the page it measures on, which takes the second page's column heads, stays its own,
  ' so each break gives the same two pages and the program lives.
  <Fact>
  Public Sub FilePrintOfATwoPageItemBreaksItsPagesWhileGarbageIsCollected()
    Using s As New QuantitiesSheetTests.SheetOnScreen
      AppMain.DA.CongTrinh.HangMucs(0).TLData = New RenreDex.Zendaria.WelroVan.cTLData(55)
      AppMain.MyHMEditor.HM = AppMain.CurentHM
      Dim pages As New List(Of Integer)
      Preview(Sub() RenreDex.My.MyProject.Forms.Form1.mnu_Print.PerformClick(),
              Sub(f)
                Dim collecting As Boolean = True
                Dim collector As New Threading.Thread(Sub()
                                                        While collecting : GC.Collect() : GC.WaitForPendingFinalizers() : End While
                                                      End Sub)
                collector.Start()
                For i As Integer = 1 To 100 : pages.Add(f.prPage.PagesBreak()) : Next
                collecting = False : collector.Join()
              End Sub)
      Assert.Equal(Enumerable.Repeat(2, 100), pages)
    End Using
  End Sub

  ''' <summary>
  ''' A printer, as there is none here: it asks the document for its pages, as the print loop does, counts them and
  ''' then ends the job (the loop itself reads the installed printer's paper).
  ''' </summary>
  Private NotInheritable Class PagesPrinted
    Inherits Printing.PrintController
    Friend Pages As Integer
    Public Overrides Sub OnStartPrint(ByVal document As Printing.PrintDocument, ByVal e As Printing.PrintEventArgs)
      Dim page As Printing.PrintPageEventArgs
      Do
        Dim area As New Rectangle(0, 0, 827, 1169)
        page = New Printing.PrintPageEventArgs(Graphics.FromImage(New Bitmap(area.Width, area.Height)), area, area, New Printing.PageSettings)
        GetType(Printing.PrintDocument).GetMethod("OnPrintPage", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(document, {page})
        Pages += 1
      Loop While page.HasMorePages
      e.Cancel = True
    End Sub
  End Class

  ' File > Print of an item of two pages, the print dialog's pages 1 to 2 (its page numbers count from 1): both pages
  ' go to the printer.
  <Fact>
  Public Sub FilePrintOfPagesOneToTwoPrintsBothPages()
    Using s As New QuantitiesSheetTests.SheetOnScreen
      AppMain.DA.CongTrinh.HangMucs(0).TLData = New RenreDex.Zendaria.WelroVan.cTLData(55)
      AppMain.MyHMEditor.HM = AppMain.CurentHM
      Dim printed As Integer = -1
      With MireVel.mZendariaPrint.PrintSettings
        Dim range As Printing.PrintRange = .PrintRange, fromPage As Integer = .FromPage, toPage As Integer = .ToPage
        Try
          Preview(Sub() RenreDex.My.MyProject.Forms.Form1.mnu_Print.PerformClick(),
                  Sub(f)
                    Dim p As MireVel.cPrintBase = f.prPage
                    Assert.Equal(2, p.PageCount)
                    .PrintRange = Printing.PrintRange.SomePages : .FromPage = 1 : .ToPage = 2
                    Dim pc As New PagesPrinted
                    p.PrintDoc.PrintController = pc
                    Assert.True(p.Print())
                    printed = pc.Pages
                  End Sub)
        Finally
          .PrintRange = range : .FromPage = fromPage : .ToPage = toPage
        End Try
      End With
      Assert.Equal(2, printed)
    End Using
  End Sub

  ''' <summary>The lowest rule of the preview's first page at the print area's left edge: the table's closing rule.</summary>
  Private Shared Function TableBottom(ByVal f As MireVel.frmPrintPreview) As Integer
    Dim p As MireVel.cPrintBase = f.prPage
    Using page As Bitmap = p.PreView(0)
      Dim x As Integer = MireVel.mZendariaPrint.PrintSettings.PrintArea.Left + 2
      Return Enumerable.Range(0, page.Height).Last(Function(y) page.GetPixel(x, y).B < 128)
    End Using
  End Function

  ' File > Print of an item whose first row is a heading (code * typed in the code column): its name, longer than the
  ' name column but not than the span a heading is drawn across, takes one line there, as the page break measured it,
  ' so the table's closing rule stands where it stands under a short heading.
  <Fact>
  Public Sub FilePrintKeepsALongStarHeadingOnOneLine()
    Using s As New QuantitiesSheetTests.SheetOnScreen
      Dim bottoms As New List(Of Integer)
      s.Type(6, 2, "AB.11111")
      s.Sheet.GotoCell(5, 2) : s.Press(System.Windows.Forms.Keys.A) : s.Sheet.txt_Focus.Text = "*" : s.Press(System.Windows.Forms.Keys.Down)
      For Each name As String In {"Phần móng", "Phần móng, tầng hầm, bể nước ngầm, hố ga thoát nước và các công trình ngầm khác của khối nhà chính"}
        Assert.Equal("", BoxesShownBy(Sub()
                                        s.Type(5, 3, name)
                                        Preview(Sub() RenreDex.My.MyProject.Forms.Form1.mnu_Print.PerformClick(),
                                                Sub(f) bottoms.Add(TableBottom(f)))
                                      End Sub, True))
      Next
      Assert.Equal(bottoms(0), bottoms(1))
    End Using
  End Sub

  ' File > Print of an item before and after Quantities > make groups and a name typed for the group: the group's
  ' heading row, which prints its name alone, is one line tall, as the page break measures it, and not as tall as the
  ' sums (formulas) that the name's Enter puts under its unit prices.
  <Fact>
  Public Sub FilePrintOfAGroupedItemGivesTheGroupsHeadingOneLine()
    Using s As New QuantitiesSheetTests.SheetOnScreen
      Dim bottoms As New List(Of Integer), rowHeight As Integer
      s.Type(5, 2, "AB.11111")
      For Each grouped As Boolean In {False, True}
        If grouped Then AppMain.CurentHM.TLData.TaoNhomTheoDauMucCV(AppMain.CurentHM, 2) : s.Sheet.Draw() : s.Type(5, 3, "Phần móng")
        Assert.Equal("", BoxesShownBy(Sub()
                                        Preview(Sub() RenreDex.My.MyProject.Forms.Form1.mnu_Print.PerformClick(),
                                                Sub(f)
                                                  rowHeight = CType(f.prPage, MireVel.cPrintBase).DefaultRowHeight
                                                  bottoms.Add(TableBottom(f))
                                                End Sub)
                                      End Sub, True))
      Next
      Assert.Equal("Ñ", AppMain.MyGD.TLData(5)("MSCV"))
      Assert.Equal(rowHeight, bottoms(1) - bottoms(0))
    End Using
  End Sub

  ''' <summary>The sheet's table t with empty rows FromRow to ToRow (group VT, 20 high) added.</summary>
  Private Shared Function WithRows(ByVal t As DataTable, ByVal FromRow As Integer, ByVal ToRow As Integer) As DataTable
    For i As Integer = FromRow To ToRow
      Dim r As DataRow = t.NewRow()
      For Each c As DataColumn In t.Columns.Cast(Of DataColumn).Where(Function(k) k.DataType Is GetType(String)) : r(c) = "" : Next
      r("RowIndex") = i : r("Height") = 20 : r("Nhom") = "VT"
      t.Rows.Add(r)
    Next
    Return t
  End Function

  ''' <summary>Black ink, not the blue of the print area's margin lines.</summary>
  Private Shared Function Ink(ByVal c As Color) As Boolean
    Return c.R < 128 AndAlso c.B < 128
  End Function

  ' The haulage prints of a sheet of one material at half size: the page header stands at its margin, and (Khánh Hòa's,
  ' with the signatures, on its last page) the signatures 12 dots under the table's closing rule, as at full size.
  <Fact>
  Public Sub HaulagePrintsAtHalfSizeKeepTheirHeaderAndSignaturesInPlace()
    Dim kh As New RenreDex.CuocOto.cCuocOto_KhanhHoa, qb As New RenreDex.CuocOto.cCuocOto_QuangBinh, t As DataTable = Nothing
    kh.DataClear(t) : kh.Data = WithRows(t, 8, 8)
    qb.DataClear(t) : qb.Data = WithRows(t, 9, 9)
    With MireVel.mZendariaPrint.PrintSettings
      Dim margin As Single = .cmHeaderTopMargin
      .PrintableArea = New RectangleF(0, 0, 827, 1169) : .cmHeaderTopMargin = 1
      Try
        Dim pr As New RenreDex.Zendaria.EtaPrint.prVatLieu_cCuocOto_KhanhHoa(kh) With {.ScaleFactor = 0.5, .CoInChuKy = True}
        pr.PagesBreak()
        Using page As Bitmap = pr.PreView(0)
          Dim left As Integer = .PrintArea.Left
          Dim rule As Integer = Enumerable.Range(0, page.Height).Last(Function(y) Enumerable.Range(left + 2, 30).All(Function(x) Ink(page.GetPixel(x, y))))
          Assert.InRange(pr.ReportFooter.Top / 2 - rule, 11, 13)
        End Using
        Dim pq As New RenreDex.Zendaria.EtaPrint.prVatLieu_cCuocOto_QuangBinh(qb) With {.ScaleFactor = 0.5}
        pq.PagesBreak() : pq.PreView(0).Dispose()
        Assert.Equal({CInt(.HeaderTopMargin), CInt(.HeaderTopMargin)}, {pr.PageHeader.Top \ 2, pq.PageHeader.Top \ 2})
      Finally
        .cmHeaderTopMargin = margin
      End Try
    End With
  End Sub

  ' The unit price breakdown print of 150 rows at half size: page one's rows (their left rule) end above the print
  ' area's bottom, as the page break measured them under the title and column heads.
  <Fact>
  Public Sub ABreakdownPrintAtHalfSizeEndsPageOneInsideThePrintArea()
    Using s As New QuantitiesSheetTests.SheetOnScreen
      Dim g As RenreDex.GridChietTinh = RenreDex.My.MyProject.Forms.Form1.UMainContents1.UHMEditor1.UDuThau1.GridChietTinh1
      g.FillData()
      Dim pr As New RenreDex.Zendaria.ZendariaPrint.prChietTinhDoc_Chuan() With {.Data = WithRows(g.BangChietTinh.Data.Copy(), 5, 154), .ScaleFactor = 0.5}
      MireVel.mZendariaPrint.PrintSettings.PrintableArea = New RectangleF(0, 0, 827, 1169)
      Assert.True(pr.PagesBreak() > 1)
      Dim area As Rectangle = MireVel.mZendariaPrint.PrintSettings.PrintArea
      Using page As Bitmap = pr.PreView(0)
        Assert.InRange(Enumerable.Range(0, page.Height).Last(Function(y) Enumerable.Range(area.Left - 1, 3).Any(Function(x) Ink(page.GetPixel(x, y)))), area.Top, area.Bottom - 1)
      End Using
    End Using
  End Sub

  ' The hand transport print (1778, drawn at its own 0.92) of a sheet showing three columns and the three norm columns
  ' under their band "Định mức": each side the band's row draws stands on a column's side in the norms' row below it.
  <Fact>
  Public Sub TheNormBandOfAHandTransportPrintStandsOnItsColumns()
    Dim s As New RenreDex.CuocTC.cCuocTC_1778, t As DataTable = Nothing
    s.DataClear(t) : s.InitTieuDeCot()
    Dim ch(s.ColIndex_MoreInfo) As Object
    Array.Copy(s.txt_TieuDeCot, ch, s.txt_TieuDeCot.Length)
    ch(s.ColIndex_Nhom) = "CH" : ch(s.ColIndex_RowIndex) = 0 : ch(s.ColIndex_Height) = 38
    t.Rows.Add(ch)
    s.Data = WithRows(t, 1, 1)
    s.ColWidths = Enumerable.Range(0, s.ColWidths.Length).Select(Function(c) If(c >= 1 AndAlso c <= 3 OrElse c >= s.ColIndex_DMBocXep AndAlso c <= s.ColIndex_DM10mTiep, 80, 0)).ToArray()
    MireVel.mZendariaPrint.PrintSettings.PrintableArea = New RectangleF(0, 0, 827, 1169)
    Dim pr As New RenreDex.Zendaria.ZendariaPrint.prCuocTC_1778(s)
    pr.PagesBreak(False)
    Using page As Bitmap = pr.PreView(0)
      Dim top As Integer = MireVel.mZendariaPrint.PrintSettings.PrintArea.Top
      Dim sides As Func(Of Integer, ISet(Of Integer)) = Function(y0) Enumerable.Range(0, page.Width).Where(Function(x) Enumerable.Range(y0, 13).All(Function(y) Ink(page.GetPixel(x, y)))).ToHashSet()
      Assert.Subset(sides(top + 22), sides(top + 3))
    End Using
  End Sub

  ' A sheet whose print area ends above rows that still hold data: the page takes the print area's rows and not the
  ' row below it.
  <Fact>
  Public Sub APrintAreaAboveMoreDataPagesItsOwnRowsAlone()
    Dim ws As IWorksheet = Sheet(6)
    ws.PageSetup.PrintArea = "$A$1:$C$3"
    Dim pr As New MireVel.prSGWorkSheet(ws)
    Assert.Equal("$A$1:$C$3", MireVel.mZendariaPrint.PrintSettings.PrintRangeAddr)
  End Sub
End Class
