Imports Xunit
Imports ElriNia

Public Class ZendariaDataTests
  <Fact>
  Public Sub CHPTotalsItsChildrenAndKeepsThemThroughItsText()
    ' Expected totals come from the two children: GiaGocTH = 2×100 + 0.5×40 = 220. GiaTBxHSTH =
    ' 2×50×1.2 + 0.5×10 = 125, with b's factor counting as 1.
    Dim hp As New cHP("C", "VT1", "", "Vữa", "m3", 1, 0, 0, 0, "VL", "", "", "")
    Dim a As New cHP("C", "A", "", "Cát", "m3", 2, 100, 50, 0, "VL", "", "", "")
    a.HSGiaTB = 1.2
    Dim b As New cHP("C", "B", "", "Xi", "kg", 0.5, 40, 10, 0, "VL", "", "", "")
    hp.HP = {a, b}
    Assert.Equal(220.0, hp.GiaGocTH, 6)
    Assert.Equal(125.0, hp.GiaTBxHSTH, 6)
    Dim back As New cHP(hp.ToStrX)
    Assert.Equal(2, back.HP.Length)
    Assert.Equal("Xi", back.HP(1).TenVT)
    Assert.Equal(220.0, back.GiaGocTH, 6)
    ' 99 is no named GiaEnum value, and the sum must equal a's GiaGoc of 100, so the indexer gives
    ' 0 for it.
    Assert.Equal(100.0, back(CType(99, BrameNix.mEnums.GiaEnum)) + back.HP(0)(BrameNix.mEnums.GiaEnum.GiaGoc))
  End Sub

  <Fact>
  Public Sub VatTuToHPSpreadsGiaGocAndKeepsTheHPsOwnProperties()
    Dim sp As String = BrameNix.ConstDefinition.sp_iDataRow
    Dim infos As New MiraLio.EtaData.StringHash("")
    infos("MSVT") = "khác"
    infos("Nguon") = "Mỏ A"
    ' Fields are joined with sp_iDataRow: the seventh field, 120.5, is the price, and the ninth
    ' carries the infos text.
    Dim vt As New cVatTu(String.Join(sp, {"C", "V01", "", "Cát vàng", "m3", "VL", "120.5", "", infos.ToStrX, "", ""}))
    ' ToHP(3) sets KL to 3, copies 120.5 into both GiaTB and GiaHT, and takes Nguon from the
    ' infos. The infos' own MSVT entry does not replace the code V01.
    Dim hp As cHP = vt.ToHP(3)
    Assert.Equal(3.0, hp.KL)
    Assert.Equal(120.5, hp.GiaTB)
    Assert.Equal(120.5, hp.GiaHT)
    Assert.Equal("V01", hp.MSVT)
    Assert.Equal("Mỏ A", hp.Properties("Nguon"))
    Assert.Null(New cVatTu("").ToHP())
  End Sub

  <Fact>
  Public Sub InfoTableReadsBackItsTextAndRefusesLinesWithoutID()
    Dim t As New Global.Zendaria.Zendaria.ZendariaData.cInfoTable()
    t.Name = "CT"
    ' A line with empty leading fields is refused and not counted, so Count is 2. The fourth
    ' argument is the key that back("DiaDiem") looks up.
    Assert.False(t.Add("", "", "", "", "x", "", "", "", "", ""))
    Assert.True(t.Add("N", "1", "C", "TenCT", "Tên", "Nhà A", "S", "", "", ""))
    Assert.True(t.Add("N", "2", "C", "DiaDiem", "Nơi", "Huế", "S", "", "", ""))
    Dim back As New Global.Zendaria.Zendaria.ZendariaData.cInfoTable(t.ToStrX)
    Assert.Equal("CT", back.Name)
    Assert.Equal(2, back.Count)
    Assert.Equal("Huế", back("DiaDiem").InfoValue)
    ' InfoStr gives Nothing for a key never added, but "" for a key set to Nothing through the
    ' indexer, so that assignment creates the entry.
    Assert.Null(back.InfoStr("Khac"))
    back("Trong") = Nothing
    Assert.Equal("", back.InfoStr("Trong"))
  End Sub
  Private Shared Sub WriteDge(ByVal File As String, ByVal MSVT As String)
    Dim ir As String = BrameNix.ConstDefinition.sp_iDataRow, tb As String = BrameNix.ConstDefinition.sp_oDataTable
    ' sp_oDataTable splits a "DG" header from a work-item row, then a material row with the given
    ' code, then a line tying AA.1111 to that code with 2.
    Dim s As String = "DG" & tb & "C" & ir & "AA.1111" & ir & "Đào đất" & tb & "C" & ir & MSVT & ir & "Cát" & tb & "AA.1111:;" & MSVT & ";2"
    IO.File.WriteAllBytes(File, Global.Zendaria.Zendaria.Compression.CompressFuns.CompressByte(System.Text.Encoding.UTF8.GetBytes(s), "COMPRESSION_KEY_PLACEHOLDER"))
  End Sub

  <Fact>
  Public Sub DonGiaCollectionLoadsTheSiblingFilesAndActivatesTheOneAsked()
    ' The program names price books with "\" (MONO_IOMAP maps it); Load splits the name on it.
    Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "zendaria-dge-" & Guid.NewGuid().ToString("N"))
    IO.Directory.CreateDirectory(dir)
    ' The two files differ only in their middle part. Each holds its own material code, so the
    ' checks can tell which file an item came from.
    WriteDge(dir & "\HaNoi_XD_DG12.dge", "V01")
    WriteDge(dir & "\HaNoi_LD_DG12.dge", "V02")
    Dim c As New RenreDex.Zendaria.EtaData.cDonGiaCollection
    ' Load reports a failure in a message box: run it where a hang fails the test instead of the run.
    Dim ok As Boolean
    ' A background thread with a 30-second Join means a box waiting for input fails this assert
    ' instead of holding the run.
    Dim t As New Threading.Thread(Sub() ok = c.Load(dir & "\HaNoi_XD_DG12.dge")) With {.IsBackground = True}
    t.Start()
    Assert.True(t.Join(30000) AndAlso ok)
    ' Both siblings are loaded and both names start with HaNoi. Only the asked file's materials
    ' are active in VTs, yet GetVTs still finds V02 and gives its file name without folder or
    ' extension.
    Assert.Equal(2, c.Count)
    Assert.Equal("HaNoi", c.TenTinh)
    Assert.True(c.VTs.ContainsKey("V01"))
    Dim ten As String = ""
    Assert.NotEqual("", c.GetVTs("V02", ten))
    Assert.Equal("HaNoi_LD_DG12", ten)
  End Sub

  <Fact>
  Public Sub AMasterTableSavedWithoutMaterialsLoadsBackWithTheTimeInItsNorm()
    Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "tdvt-" & Guid.NewGuid().ToString("N") & ".edb")
    Dim t As New RenreDex.Zendaria.EtaData.cTDVT
    ' The norm text holds a time with colons and a note with non-ASCII letters, and it must load
    ' back unchanged with no materials saved.
    t.DMs("P1") = ";A01;1.5;;VL;12:30:05;ghi chú"
    Assert.True(t.Save(file))
    Dim back As New RenreDex.Zendaria.EtaData.cTDVT
    Dim ok As Boolean
    Dim shown As String = ShownBoxes.BoxesShownBy(Sub() ok = back.Load(file))
    Assert.Equal("", shown)
    Assert.True(ok)
    Assert.Equal(0, back.VTs.Count)
    Assert.Equal(";A01;1.5;;VL;12:30:05;ghi chú", back.DMs("P1"))
  End Sub

  ' A material's info is set, then set again over its ordinary text and over "False".
  <Fact>
  Public Sub AMaterialInfoIsSetAndSetAgain()
    Dim t As New RenreDex.Zendaria.EtaData.cTDVT
    t.VatTu("A01") = New cVatTu("", "A01", "", "Cát", "m3", "VL", "100", "", "", "", "")
    ' Each set overwrites the previous value, including the text "False", which is replaced by
    ' "True" like any other value.
    t("A01", "Nhom") = "vàng"
    t("A01", "Nhom") = "đen"
    t("A01", "Loai") = "False"
    t("A01", "Loai") = "True"
    Assert.Equal("đen", t("A01", "Nhom"))
    Assert.Equal("True", t("A01", "Loai"))
  End Sub

  <Fact>
  Public Sub ShowingTheMergedMaterialsLeavesTheStoredItemsAsTheyWere()
    Dim main As New cHP("", "XM", "", "Xi măng", "kg", 0.5, 100, 100, 100, "VL", "", "", "")
    main.HSGiaTB = 1.2
    Dim extra As New cHP("+", "XM", "", "Xi măng", "kg", 0.2, 100, 100, 100, "VL", "", "", "")
    Dim hpcv As New RenreDex.Zendaria.EtaData.cHPCV("")
    hpcv.VatLieuCs = {main}
    hpcv.VatLieuPs = {extra}
    ' Reading ShowedVatLieus twice checks that merging does not add into the stored items: both
    ' reads give 0.5 + 0.2 = 0.7 with main's factor 1.2, and the items keep 0.5 and "+".
    For i As Integer = 1 To 2
      Dim shown() As cHP = hpcv.ShowedVatLieus
      Assert.Single(shown)
      Assert.Equal(0.7, shown(0).KL, 6)
      Assert.Equal(1.2, shown(0).HSGiaTB, 6)
    Next
    Assert.Equal(0.5, hpcv.VatLieuCs(0).KL, 6)
    Assert.Equal("+", hpcv.VatLieuPs(0).State)
  End Sub

  <Fact>
  Public Sub AWorksItemsWithAListOfNoItemsKeepTheOtherListsInTheirText()
    Dim hpcv As New RenreDex.Zendaria.EtaData.cHPCV("")
    ' A list holding only Nothing reads back as Nothing, while the NhanCongs list keeps its code
    ' and amount 2.
    hpcv.VatLieuCs = New cHP() {Nothing}
    hpcv.NhanCongs = {New cHP("", "N1307", "", "Nhân công 3,5/7", "công", 2, 200, 200, 200, "NC", "", "", "")}
    Dim text As String = ""
    ShownBoxes.BoxesShownBy(Sub() text = hpcv.ToStrX)
    Dim back As New RenreDex.Zendaria.EtaData.cHPCV(text)
    Assert.Null(back.VatLieuCs)
    Assert.Equal("N1307", back.NhanCongs(0).MSVT)
    Assert.Equal(2.0, back.NhanCongs(0).KL, 6)
  End Sub

  <Fact>
  Public Sub InfosSavedWithALineBreakOrTheSeparatorInAValueLoadBackWhole()
    Dim f As String = IO.Path.GetTempFileName()
    Dim t As New Global.Zendaria.Zendaria.Infos.cInfos()
    ' One value holds a line break and the other a non-ASCII character, and both must load back
    ' whole.
    t.Add("GhiChu", "Dòng 1" & vbNewLine & "Dòng 2")
    t.Add("KyHieu", "AÆB")
    Assert.True(t.Save(f))
    Dim back As New Global.Zendaria.Zendaria.Infos.cInfos()
    Assert.True(back.Load(f))
    Assert.Equal("Dòng 1" & vbNewLine & "Dòng 2", back.Item("GhiChu"))
    Assert.Equal("AÆB", back.Item("KyHieu"))
    IO.File.Delete(f)
  End Sub
End Class
