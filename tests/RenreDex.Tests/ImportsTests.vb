Imports Xunit

' The readers of other programs' estimate files (005 DCR) and the rules of places and formula ids.
Public Class ImportsTests

  ' A reader's packed rows, as the program's import unpacks them: rows split by sp_oDataRow, fields by sp_iDataRow.
  Private Shared Function Rows(ByVal b() As Byte) As String()()
    Assert.NotNull(b)
    Dim s As String = System.Text.Encoding.UTF8.GetString(FenveVia.Compression.CompressFuns.DecompressByte(b, FenveVia.Paende.PAEnde.GS("")))
    Return Split(s, BrameNix.ConstDefinition.sp_oDataRow).Select(Function(r) Split(r, BrameNix.ConstDefinition.sp_iDataRow)).ToArray()
  End Function

  Private Shared Function TempFile(ByVal ext As String, ByVal b() As Byte) As String
    Dim f As String = IO.Path.Combine(IO.Path.GetTempPath(), "imp" & Guid.NewGuid().ToString("N") & ext)
    IO.File.WriteAllBytes(f, b)
    Return f
  End Function

  ' A G8 row: 29 fields split by "Œ", each after the first three led by its kind (T text, N number).
  Private Shared Function G8Row(ByVal ma As String, ByVal ten As String, ByVal dvt As String, ByVal kl As String, ByVal dgvl As String, ByVal dgnc As String) As String
    Dim f(28) As String
    For i As Integer = 0 To 28 : f(i) = "" : Next
    f(3) = "T" & ma : f(4) = "T" & ten : f(5) = "T" & dvt
    f(6) = "N2" : f(7) = "N3"
    f(12) = "N" & kl : f(13) = "N" & dgvl : f(15) = "N" & dgnc
    Return String.Join("Œ", f)
  End Function

  <Fact>
  Public Sub G8FileGivesItsWorksAndQuantities()
    Dim txt As String = "Ten cong trinh : Nhà A" & vbCrLf &
      "Dong tien luong dau tien :10" & vbCrLf & "Dong tien luong cuoi cung :11" & vbCrLf &
      "Cot tien luong cuoi cung :30" & vbCrLf &
      G8Row("AB.11111", "Đào đất", "m3", "12.5", "1000", "250") & vbCrLf &
      "ŒŒshort row" & vbCrLf &
      G8Row("AF.22222", "Bê tông", "m3", "3", "900000", "80000") & vbCrLf &
      "Dong He thong cuoi cung :5" & vbCrLf
    Dim f As String = TempFile(".hce", System.Text.Encoding.UTF8.GetBytes(txt))
    Try
      Dim r = Rows(RenreDex.DCR.GetStandard_HCE(f))
      Assert.Equal(2, r.Length)
      Assert.Equal({"AB.11111", "Đào đất", "m3", "2", "3", "0", "0", "0", "12.5", "1000", "0", "250", "0", "1", "1", "1", ""}, r(0))
      Assert.Equal("AF.22222", r(1)(0))
      Assert.Equal("3", r(1)(8))
      Assert.Equal("900000", r(1)(9))
    Finally
      IO.File.Delete(f)
    End Try
    Assert.Null(RenreDex.DCR.GetStandard_HCE("/nonexistent.hce"))
  End Sub

  <Fact>
  Public Sub PlaceGivesItsRegion()
    ' The prefix "Thành phố"/"Thị xã" becomes tp/tx, "Huyện" goes: the names are then looked up in the province.
    Assert.Equal(1, RenreDex.DiaDiem.GetVung("Bà Rịa - Vũng Tàu", "Thành phố Vũng Tàu"))
    Assert.Equal(2, RenreDex.DiaDiem.GetVung("Bà Rịa - Vũng Tàu", "Huyện Tân Thành"))
    Assert.Equal(4, RenreDex.DiaDiem.GetVung("Bà Rịa - Vũng Tàu", "Huyện Long Sơn"))
    Assert.Equal(3, RenreDex.DiaDiem.GetVung("Bình Định", "Thành phố Qui Nhơn"))
    Assert.Equal(1, RenreDex.DiaDiem.GetVung("Hà Nội", "Quận Hoàn Kiếm"))
    Assert.Equal(1, RenreDex.DiaDiem.GetVung("Hà Nội", "Huyện Gia Lâm"))
    Assert.Equal(2, RenreDex.DiaDiem.GetVung("Hà Nội", "Huyện Ba Vì"))
    Assert.Equal(3, RenreDex.DiaDiem.GetVung("Yên Bái", "Thành phố Yên Bái"))
    Assert.Equal(3, RenreDex.DiaDiem.GetVung("Tỉnh lạ", "Huyện X"))
  End Sub

  ' Khánh Hòa's district Cam Lâm is in region III, as Diên Khánh and Vạn Ninh.
  <Fact>
  Public Sub CamLamInKhanhHoaGivesRegionIII()
    Assert.Equal(3, RenreDex.DiaDiem.GetVung("Khánh Hòa", "Huyện Cam Lâm"))
  End Sub

  <Fact>
  Public Sub ExcelFileGivesItsWorksAndQuantities()
    Dim wb As New NPOI.HSSF.UserModel.HSSFWorkbook()
    Dim ws = wb.CreateSheet("Tiên lượng")
    wb.CreateSheet("Khác")
    ws.CreateRow(0).CreateCell(1).SetCellValue("Mã hiệu")
    Dim data As Object()() = {New Object() {"AB.11111", "Đào đất", "m3", 12.5, 1000.0, 250.0}, Nothing, New Object() {"", "Ghi chú", "", 0.0, 0.0, 0.0}}
    For r As Integer = 0 To data.Length - 1
      If data(r) Is Nothing Then Continue For
      Dim row = ws.CreateRow(r + 1)
      For c As Integer = 0 To 2 : row.CreateCell(c + 1).SetCellValue(CStr(data(r)(c))) : Next
      For c As Integer = 3 To 5 : row.CreateCell(c + 3).SetCellValue(CDbl(data(r)(c))) : Next
    Next
    Dim ms As New IO.MemoryStream()
    wb.Write(ms)
    Dim f As String = TempFile(".xls", ms.ToArray())
    Try
      ' Code B, name C, unit D, quantity G, material price H, labour price I; data from the second row.
      Dim Mau As New RenreDex.DCR.MauExcelStructure("", "", "", 1, "B", "C", "D", "H", "0", "I", "0", "0", "0", "0", "0", "0", "0", "G", "0", "0", "0", "Tiên lượng", False, 0)
      Dim r = Rows(New RenreDex.DCR.cGetStandard With {.Filename = f}.Read(Mau))
      Assert.Equal(2, r.Length)
      Assert.Equal({"AB.11111", "Đào đất", "m3", "", "", "", "", "", "12.5", "1000", "", "250", "", "1", "1", "1"}, r(0))
      Assert.Equal("Ghi chú", r(1)(1))
    Finally
      IO.File.Delete(f)
    End Try
  End Sub

  <Fact>
  Public Sub TableToTextAndBack()
    ' Tables of more than 20 rows go through a temporary file; columns keep their types.
    Dim t As New DataTable
    t.Columns.Add("MSCV", GetType(String))
    t.Columns.Add("KL", GetType(Double))
    For i As Integer = 1 To 25 : t.Rows.Add("AB." & i, i * 1.5) : Next
    t.Rows.Add("", DBNull.Value)
    Dim back As DataTable = RenreDex.EtaMDB.MDBFunctions.Str2DataTable(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(t))
    Assert.Equal(26, back.Rows.Count)
    ' An empty number (written as an empty cell) comes back empty, also through the base part's pair (the exports' tables).
    Assert.True(IsDBNull(back.Rows(25)("KL")))
    Assert.True(IsDBNull(MiraLio.EtaDataTable.mDataTable.DataTableFromStr(MiraLio.EtaDataTable.mDataTable.DataTable2Str(t)).Rows(25)("KL")))
    Assert.Equal(GetType(Double), back.Columns("KL").DataType)
    Assert.Equal("AB.25", back.Rows(24)("MSCV"))
    Assert.Equal(37.5, back.Rows(24)("KL"))
    ' A table of one column comes back too.
    t.Columns.Remove("KL")
    Assert.Equal("AB.25", RenreDex.EtaMDB.MDBFunctions.Str2DataTable(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(t)).Rows(24)("MSCV"))
  End Sub

  <Fact>
  Public Sub EtaxFileThatGivesNoRowsOpensNothing()
    ' A .etax: fields split by sp_iCab under the reader's own key, the fifth holding the sheets; a sheet of a name
    ' alone gives no row, a file of four fields has no sheets.
    Dim f As String = TempFile(".etax", {})
    Try
      For Each n As Integer In {5, 4}
        Dim cab As String = String.Join(Global.Zendaria.DCR.mGetStandard_ETAX.sp_iCab, Enumerable.Repeat("Dự toán", n))
        IO.File.WriteAllBytes(f, Global.Zendaria.Zendaria.Compression.CompressFuns.CompressByte(System.Text.Encoding.UTF8.GetBytes(cab), "ZendariaCab891i724617823"))
        Assert.Null(Global.Zendaria.DCR.GetStandard_ETAX(f))
      Next
    Finally
      IO.File.Delete(f)
    End Try
  End Sub

  ' A DBF record: 286 characters, the last two fields (factors) "1.000" "1.000" mark where the records run.
  Private Shared Function DbfRecord(ByVal stt As String, ByVal ten As String, ByVal dvt As String, ByVal kl As String, ByVal dgvl As String, ByVal dgnc As String) As String
    Return stt.PadRight(10) & ten.PadRight(200) & dvt.PadRight(10) & kl.PadLeft(11) & dgvl.PadLeft(15) & dgnc.PadLeft(15) & "0".PadLeft(15) & "1.0001.000"
  End Function

  <Fact>
  Public Sub DbfFileGivesItsWorksAndQuantities()
    ' The third, a machine whose price fills its field (15) from its fourth character.
    Dim txt As String = "HSMAY".PadRight(32) & DbfRecord("1", "Dao dat", "m3", "12.5", "1000", "250") & DbfRecord("2", "Be tong", "m3", "3", "900000", "80000") &
      DbfRecord("3", "Tram tron", "bo", "2", "150000000.000", "0") & Chr(26)
    Dim f As String = TempFile(".dbf", System.Text.Encoding.ASCII.GetBytes(txt))
    Try
      Dim r = Rows(RenreDex.DCR.GetStandard_DBF(f))
      Assert.Equal(3, r.Length)
      Assert.Equal({"1", "Dao dat", "m3", "", "", "", "", "", "12.5", "1000", "0", "250", "0", "1", "1", "1", ""}, r(0))
      Assert.Equal({"2", "Be tong", "3", "900000", "80000"}, {r(1)(0), r(1)(1), r(1)(8), r(1)(9), r(1)(11)})
      Assert.Equal({"3", "2", "150000000"}, {r(2)(0), r(2)(8), r(2)(9)})
      ' No record of those factors: nothing is read.
      IO.File.WriteAllText(f, "HSMAY".PadRight(400))
      Assert.Null(RenreDex.DCR.GetStandard_DBF(f))
    Finally
      IO.File.Delete(f)
    End Try
  End Sub

  ' A saved project with a work, from the README's start (book HaNoi_2024), opened from the recent list as File > Open
  ' opens it: it opens unchanged, so opening it again asks nothing (the item's sheets, filled for the item the tree
  ' shows, marked it changed as they laid their columns out: "Dữ liệu công trình đã có sự thay đổi…").
  <Fact>
  Public Sub AnOpenedProjectOpensAgainWithoutAskingToSave()
    Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "imp" & Guid.NewGuid().ToString("N") & ".eta")
    Try
      Using t As New ToolBarBookTests
        t.ChooseBook()
        t.TypeWork(5, "AF.11111", "2")
        AppMain.DA.FullName = file
        t.Main.mnu_Save.PerformClick()
        ToolBar.mToolBar.RecentProjects_Add(file)
        For i As Integer = 1 To 2
          Assert.Equal("", BoxesShownBy(Sub() t.Main.mnu_Recent1.PerformClick(), True))
        Next
        Assert.False(AppMain.DA.Changed)
      End Using
    Finally
      IO.File.Delete(file)
    End Try
  End Sub

  <Fact>
  Public Sub EachUpdateCheckFetchesTheDataFilesTheServerHas()
    ' The update stand-in (stubs/UpdateServer) on a free port of this machine serves one data file and no newer
    ' program; the program asks it at the address of its setting DataETAvn (set here to that port), with the network
    ' taken as there (as before the main window's first ping of the maker's host, which fails here).
    Dim bin As String = IO.Path.GetDirectoryName(GetType(ImportsTests).Assembly.Location)
    Dim root As String = IO.Path.Combine(IO.Path.GetTempPath(), "upd" & Guid.NewGuid().ToString("N"))
    Dim name As String = "upd" & Guid.NewGuid().ToString("N")
    IO.Directory.CreateDirectory(IO.Path.Combine(root, "data"))
    IO.File.WriteAllText(IO.Path.Combine(root, "data", name & ".txt"), "v2")
    Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
    l.Start() : Dim port As Integer = CType(l.LocalEndpoint, Net.IPEndPoint).Port : l.Stop()
    Dim py As Process = Process.Start(New ProcessStartInfo("python3", String.Format("""{0}"" --port {1} --root ""{2}""",
      IO.Path.Combine(bin, "..", "..", "..", "..", "stubs", "UpdateServer", "update_server.py"), port, root)) With {.UseShellExecute = False, .RedirectStandardError = True})
    py.BeginErrorReadLine()
    Dim url As Reflection.FieldInfo = GetType(BrameNix.ConstDefinition).GetField("DataETAvn")
    Dim keepUrl As Object = url.GetValue(Nothing), keepNet As Boolean = BrameNix.ZentaLio.IsNetworkAvailable
    Dim upd As String = BrameNix.ZentaLio.PathApp() & "Update"
    Dim hadUpdate As Boolean = IO.Directory.Exists(upd)
    Dim got As String = BrameNix.ZentaLio.PathData() & name & ".txt", got2 As String = BrameNix.ZentaLio.PathData() & name & "b.txt"
    Try
      ' A ping that a main window started (each of its messages starts one) ends first, so it cannot clear the flag.
      Dim ping As Threading.Thread = CType(GetType(BrameNix.ZentaLio).GetField("thread", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), Threading.Thread)
      If ping.IsAlive Then ping.Join()
      url.SetValue(Nothing, "http://127.0.0.1:" & port & "/") : BrameNix.ZentaLio.IsNetworkAvailable = True
      For i As Integer = 1 To 50
        Try
          Using c As New Net.Sockets.TcpClient("127.0.0.1", port) : End Using
          Exit For
        Catch ex As Net.Sockets.SocketException
          Threading.Thread.Sleep(100)
        End Try
      Next
      Assert.Equal("Bạn đang sử dụng phiên bản dự toán ETA mới nhất", RenreDex.quadeVia.mUpdate.checkUpdate())
      Assert.Equal("v2", IO.File.ReadAllText(got))
      ' Each check closes the module's one progress window; the next check still fetches what the server offers since.
      IO.File.WriteAllText(IO.Path.Combine(root, "data", name & "b.txt"), "v3")
      RenreDex.quadeVia.mUpdate.checkUpdate()
      Assert.Equal("v3", IO.File.ReadAllText(got2))
    Finally
      url.SetValue(Nothing, keepUrl) : BrameNix.ZentaLio.IsNetworkAvailable = keepNet
      py.Kill() : py.WaitForExit()
      IO.File.Delete(got) : IO.File.Delete(got2)
      IO.Directory.Delete(root, True)
      If Not hadUpdate AndAlso IO.Directory.Exists(upd) Then IO.Directory.Delete(upd, True)
    End Try
  End Sub

End Class
