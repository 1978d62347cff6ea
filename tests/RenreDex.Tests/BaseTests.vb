Imports System.IO
Imports System.Text
Imports BrameNix
Imports MiraLio
Imports MiraLio.EtaData
Imports MiraLio.EtaUnReDo
Imports Xunit

' The rules of the base parts 012 BrameNix and 013 MiraLio that the other parts rest on.
Public Class BaseTests
  ''' <summary>
  ''' A plain number reads as itself, and a trailing percent sign divides by 100, so 12.5% gives
  ''' 0.125. Text that is not a number gives back the second argument, and so does DBNull.
  ''' </summary>
  <Fact>
  Public Sub ToDblReadsNumbersAndPercentsElseGivesTheDefault()
    Assert.Equal(2.5, BrameNix.Converts.ToDbl("2.5", 0))
    Assert.Equal(0.125, BrameNix.Converts.ToDbl("12.5%", 0))
    Assert.Equal(7.0, BrameNix.Converts.ToDbl("abc", 7))
    Assert.Equal(7.0, BrameNix.Converts.ToDbl(DBNull.Value, 7))
  End Sub

  <Fact>
  Public Sub FormatDoubleGroupsThousandsAndRoundsAwayFromZero()
    ' Dots group the thousands and a comma marks the decimals. 1234567.891 to two places gives
    ' 1.234.567,89, and -2.345 is expected as -2,35.
    Assert.Equal("1.234.567,89", BrameNix.Converts.FormatDouble(1234567.891, 2))
    Assert.Equal("-2,35", BrameNix.Converts.FormatDouble(-2.345, 2))
    ' Zero formats to an empty string, not to a padded 0,00.
    Assert.Equal("", BrameNix.Converts.FormatDouble(0, 2))
    ' FormatedNumberToDbl reads the same format back: dots are group marks and the comma is the
    ' decimal mark.
    Assert.Equal(1234.5, BrameNix.Converts.FormatedNumberToDbl("1.234,5"))
  End Sub

  <Fact>
  Public Sub UnitFactorComesFromTheCountInFrontOfTheUnit()
    ' A count written in front of the first unit scales the factor up: 100kg against KG gives 100,
    ' and letter case plays no part.
    Assert.Equal(100.0, MiraLio.Converts.HSQuyDoiDonVi("100kg", "KG"))
    ' A count on the second unit divides instead: M3 against 1000 m3 gives 1/1000. The third
    ' argument of Equal asks for nine decimal places.
    Assert.Equal(0.001, MiraLio.Converts.HSQuyDoiDonVi("M3", "1000 m3"), 9)
    ' With the two further arguments given, m3 against lít gives 1000.
    Assert.Equal(1000.0, MiraLio.Converts.HSQuyDoiDonVi("m3", "lít", 0, "Nước"))
  End Sub

  ' EtaMath works out the sheets' formulas over their cells: a SUM of a range times a number multiplies the whole sum.
  <Fact>
  Public Sub ASumOfARangeTimesANumberMultipliesTheWholeSum()
    ' The array is indexed (row, column), so it holds three rows of one column: A1..A3 hold 1, 2
    ' and 3, and their SUM is 6.
    Dim cells(2, 0) As WelroVan.Range
    For r As Integer = 0 To 2
      cells(r, 0) = New WelroVan.Range(r, 0)
      cells(r, 0).Value = CDbl(r + 1)
      cells(r, 0).Description = "ValueOK"
    Next
    ' The sum is 6 times 2 = 12 on either side of the multiplier. The 6 passed to Equal compares
    ' to six decimal places.
    Assert.Equal(12.0, CDbl(MiraLio.EtaMath.EtaMath.EvaluateExpression("SUM(A1:A3)*2", cells)), 6)
    Assert.Equal(12.0, CDbl(MiraLio.EtaMath.EtaMath.EvaluateExpression("2*SUM(A1:A3)", cells)), 6)
  End Sub

  <Fact>
  Public Sub UnitFactorReadsAKiloLetterAndACountOfTons()
    ' A leading k on the first unit counts 1000 of the second: kW against W and km against m both
    ' give 1000.
    Assert.Equal(1000.0, MiraLio.Converts.HSQuyDoiDonVi("kW", "W"))
    Assert.Equal(1000.0, MiraLio.Converts.HSQuyDoiDonVi("km", "m"))
    ' A count of tons against kg gives 2 × 1000 = 2000.
    Assert.Equal(2000.0, MiraLio.Converts.HSQuyDoiDonVi("2 tấn", "kg"))
  End Sub

  <Fact>
  Public Sub DatesGoToTextAndBack()
    Dim d As New Date(2024, 3, 5, 14, 7, 9)
    ' FixDateTime writes year, month, day, hour, minute and second as fourteen digits with no
    ' separators. FixDateTime2 reads them back to an equal Date.
    Assert.Equal("20240305140709", DateTime.mDateTime.FixDateTime(d))
    Assert.Equal(d, DateTime.mDateTime.FixDateTime2(DateTime.mDateTime.FixDateTime(d)))
    ' Date2Str writes day/month/year with two-digit day and month.
    Assert.Equal("05/03/2024", DateTime.mDateTime.Date2Str(d))
    Assert.Equal(New Date(2024, 3, 5), DateTime.mDateTime.DateStr2("05/03/2024"))
    ' DateStr2 reads only the padded form and gives MinDate for an unpadded one. FixDateTime2 also
    ' gives MinDate for text not in its fourteen-digit form.
    Assert.Equal(DateTime.mDateTime.MinDate, DateTime.mDateTime.DateStr2("5/3/2024"))
    Assert.Equal(DateTime.mDateTime.MinDate, DateTime.mDateTime.FixDateTime2("2024-03-05"))
  End Sub

  <Fact>
  Public Sub StringHashKeepsItsPairsThroughItsText()
    ' Made from empty text, the hash has no pairs, and its Keys is Nothing rather than an empty
    ' collection (checked at the end).
    Dim sh As New StringHash("")
    sh("TenCT") = "Nhà A"
    sh("Round_KL") = "4"
    Assert.Equal("Nhà A", sh("TenCT"))
    ' The second argument is what a missing key gives back.
    Assert.Equal("x", sh("Thiếu", "x"))
    ' ToStrX writes the pairs as text and the constructor reads them back: both pairs return, the
    ' accented value included.
    Dim back As New StringHash(sh.ToStrX)
    Assert.Equal(2, back.Count)
    Assert.Equal("4", back("Round_KL"))
    Assert.True(back.ContainsKey("TenCT"))
    Assert.Null(New StringHash("").Keys)
  End Sub

  <Fact>
  Public Sub UndoGivesBackTheLastStepAndANewStepDropsTheRedo()
    Dim ur As New cEtaUnReDo
    ' Store takes the item holding the data before and, as its second argument, the data after. A
    ' type passed as text or as the enum reads back alike as "DataTable".
    ur.Store(New cEtaUnReDoItem("", "DataTable", "", "", "A", Nothing, Nothing), "B")
    ur.Store(New cEtaUnReDoItem("", EtaUnReDo.enuType.DataTable, "", "", "B", Nothing, Nothing), "C")
    ' Undo gives back the last stored step and makes a Redo possible.
    Dim it As cEtaUnReDoItem = ur.Undo()
    Assert.Equal("DataTable", it.Type)
    Assert.Equal("B", it.DataBefore)
    Assert.True(ur.CanRedo)
    Assert.Equal("C", ur.Redo().DataAfter)
    ur.Undo()
    ' A Store made after an Undo drops the redo list, so Redo then gives Nothing.
    ur.Store(New cEtaUnReDoItem("", "DataTable", "", "", "B", Nothing, Nothing), "D")
    Assert.False(ur.CanRedo)
    Assert.Null(ur.Redo())
    ' Clearing both lists leaves nothing to undo, and Undo gives Nothing.
    ur.Clear(True, True)
    Assert.False(ur.CanUndo)
    Assert.Null(ur.Undo())
  End Sub

  <Fact>
  Public Sub RangeGivesItsAddressAndTellsWhatItHolds()
    ' The range starts at zero-based row 2, column 1, and spans 3 rows and 2 columns: rows 3..5
    ' and columns B..C, so B3:C5.
    Dim r As New WelroVan.Range(2, 1, 3, 2)
    Assert.Equal("B3:C5", r.Address)
    ' Cell (4, 2) is C5, inside the range. Cell (5, 1) is B6, one row below it.
    Assert.True(r.ContainsCell(New WelroVan.Range(4, 2)))
    Assert.False(r.ContainsCell(New WelroVan.Range(5, 1)))
    ' The cell text splits at sp_iCell: the part before it is the value and the part after it is
    ' the formula.
    Dim c As New WelroVan.Range(0, 0, "12" & ConstDefinition.sp_iCell & "=A1*2")
    Assert.Equal("12", c.Value)
    Assert.Equal("=A1*2", c.Formula)
  End Sub

  <Fact>
  Public Sub AFileWrittenByZendariaFileIOOpensAgain()
    ' ZendariaXEnde looks for ZendariaIO.dll in the program folder (ZentaLio.PathApp): run where the test's own files are.
    Dim setup As New AppDomainSetup With {.ApplicationBase = Path.GetDirectoryName(GetType(BaseTests).Assembly.Location) & Path.DirectorySeparatorChar}
    Dim ad As AppDomain = AppDomain.CreateDomain("ZendariaFileIO", Nothing, setup)
    Try
      ' WriteAndReadAFile is Shared, so the delegate carries no test instance into the other
      ' domain.
      ad.DoCallBack(AddressOf WriteAndReadAFile)
    Finally
      ' Unloading sits in Finally, so the domain goes even when the callback fails an assertion.
      AppDomain.Unload(ad)
    End Try
  End Sub

  Private Shared Sub WriteAndReadAFile()
    ' A fresh folder named by a new GUID keeps each run's file apart from any other run's.
    Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
    Directory.CreateDirectory(dir)
    Dim f As String = Path.Combine(dir, "Gia.gtb")
    ' The test data is 500 text rows joined by the data-row separator, encoded as UTF-8.
    Dim data As Byte() = Encoding.UTF8.GetBytes(String.Join(ConstDefinition.sp_iDataRow, Enumerable.Range(0, 500).Select(Function(i) "Xi măng PC30 " & i)))
    ' The key comes from the file's name alone.
    Dim key As String = ZendariaXEnde.mZendariaXEnde.GetKeys(Path.GetFileName(f))
    Assert.True(ZendariaFileIO.ZendariaFileIO.WriteFile(f, data, key, True))
    ' The first 64 bytes on disk differ from what CompressByte gives with the same key, so the
    ' written file is not that compression alone.
    Assert.NotEqual(FenveVia.Compression.CompressFuns.CompressByte(data, key).Take(64), File.ReadAllBytes(f).Take(64))
    Dim okPass As String = "", usingX As Boolean
    ' ReadFile returns the original bytes. okPass and usingX are filled by the call, as the next
    ' test checks.
    Assert.Equal(data, ZendariaFileIO.ZendariaFileIO.ReadFile(f, okPass, usingX))
  End Sub
  <Fact>
  Public Sub ReadingAFileGivesBackTheKeyThatOpenedIt()
    Dim setup As New AppDomainSetup With {.ApplicationBase = Path.GetDirectoryName(GetType(BaseTests).Assembly.Location) & Path.DirectorySeparatorChar}
    Dim ad As AppDomain = AppDomain.CreateDomain("ZendariaFileIOKey", Nothing, setup)
    Try
      ad.DoCallBack(AddressOf ReadAFileAndItsKey)
    Finally
      AppDomain.Unload(ad)
    End Try
  End Sub

  Private Shared Sub ReadAFileAndItsKey()
    Dim dir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
    Directory.CreateDirectory(dir)
    Dim f As String = Path.Combine(dir, "Gia.gtb")
    Dim data As Byte() = Encoding.UTF8.GetBytes(String.Join(ConstDefinition.sp_iDataRow, Enumerable.Range(0, 500).Select(Function(i) "Cát vàng " & i)))
    Dim key As String = ZendariaXEnde.mZendariaXEnde.GetKeys(Path.GetFileName(f))
    ZendariaFileIO.ZendariaFileIO.WriteFile(f, data, key, True)
    Dim okPass As String = "", usingX As Boolean
    Assert.Equal(data, ZendariaFileIO.ZendariaFileIO.ReadFile(f, okPass, usingX))
    ' The key that opened the file comes back through okPass, and usingX is set.
    Assert.Equal(key, okPass)
    Assert.True(usingX)
  End Sub

  ' A percent that rounds to a whole number keeps its decimal mark before the padding zeros.
  <Fact>
  Public Sub ToPercentStrPadsAWholePercentAfterTheDecimalMark()
    ' 0.12 is a whole 12 percent, yet both padding zeros follow the decimal comma.
    Assert.Equal("12,00%", BrameNix.Converts.ToPercentStr(0.12, 2))
  End Sub
  ' A selection whose last rows lie below the rows laid out on screen is framed down to the last row shown.
  <Fact>
  Public Sub ASelectionReachingBelowTheRowsShownIsFramedDownToTheLastOne()
    ' Ten rows are laid out, rows 0..9, each 18 high from y = 20. Row r's top is at 20 + r × 18.
    Dim v As New cSheetView With {.StartDataRow = 5}
    v.SetColumns({50, 60}, 30, 0)
    For r As Integer = 0 To 9
      v.RowAdd(r, New System.Drawing.Rectangle(0, 20 + r * 18, 30, 18))
    Next
    ' The selection covers rows 8..12, but only rows up to 9 are laid out. Its top is row 8's
    ' (164) and its bottom is row 9's end (20 + 10 × 18 = 200).
    Dim rec As System.Drawing.Rectangle = v.GetRectangle(New MiraLio.WelroVan.Range(8, 0, 5, 2))
    Assert.Equal(20 + 8 * 18, rec.Top)
    Assert.Equal(20 + 10 * 18, rec.Bottom)
  End Sub
End Class
