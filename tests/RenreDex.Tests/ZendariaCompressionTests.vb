Imports Xunit
Imports Zendaria.Zendaria.Compression

Public Class ZendariaCompressionTests
  <Fact>
  Public Sub CompressByteWithPasswordRoundTripsAndWrongPasswordFails()
    ' Seed 7 makes the 2000 random bytes the same on every run, so a failure can be reproduced.
    Dim data(1999) As Byte
    Call New Random(7).NextBytes(data)
    Dim packed As Byte() = CompressFuns.CompressByte(data, "pw1")
    Assert.Equal(data, CompressFuns.DecompressByte(packed, "pw1"))
    ' A wrong password passes the check whether decompression returns Nothing or returns bytes
    ' that differ from the input.
    Dim wrong As Byte() = CompressFuns.DecompressByte(CompressFuns.CompressByte(data, "pw1"), "pw2")
    Assert.True(wrong Is Nothing OrElse Not wrong.SequenceEqual(data))
  End Sub

  <Fact>
  Public Sub EncryptLeavesShortDataAsItIs()
    Dim small As Byte() = {1, 2, 3, 4}
    ' Assert.Same checks identity: for this 4-byte input the call hands back the very array it was
    ' given, not an encrypted copy.
    Assert.Same(small, EnCryptFunctions.ZendariaEncrypt(small, "pw"))
  End Sub

  <Fact>
  Public Sub CompressStringRoundTrips()
    ' The text has 508 characters: Vietnamese letters outside ASCII, then a run of 500 'x'. The
    ' round trip therefore covers both multi-byte characters and highly repetitive input.
    Dim s As String = "Đơn giá " & New String("x"c, 500)
    Assert.Equal(s, CompressFuns.DeCompressString(CompressFuns.CompressString(s, "k"), "k"))
  End Sub

  <Fact>
  Public Sub FrmUnRARExtractsEveryFileOfTheArchive()
    Dim dest As String = IO.Path.Combine(IO.Path.GetTempPath(), "zendaria-unrar-" & Guid.NewGuid().ToString("N"))
    ' The archive holds a.txt at its root and a 220-byte b.txt under sub, so the checks below show
    ' that nested folders are recreated under dest.
    Dim rar As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(ZendariaCompressionTests).Assembly.Location), "data", "zendaria-two.rar")
    Assert.True(mUnRAR.UnRAR(rar, dest))
    Assert.Equal("hello rar" & vbLf, IO.File.ReadAllText(IO.Path.Combine(dest, "a.txt")))
    Assert.Equal(220, New IO.FileInfo(IO.Path.Combine(dest, "sub", "b.txt")).Length)
  End Sub

  ' A price package whose province folder ("sub" here) unpacks is installed in that province's data folder, and the call says so.
  <Fact>
  Public Sub APricePackageThatIsInstalledReportsSuccess()
    Dim rar As String = IO.Path.Combine(IO.Path.GetTempPath(), "temp_sub.rar")
    IO.File.Copy(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(ZendariaCompressionTests).Assembly.Location), "data", "zendaria-two.rar"), rar, True)
    Dim prov As String = IO.Path.Combine(BrameNix.ZentaLio.PathDataTinhTP(), "sub"), temp As String = BrameNix.ZentaLio.PathTemp()
    Try
      Assert.True(RenreDex.Zendaria.ZendariaData.UpdateDonGia.mUpdateDonGia.UpdateDonGia(rar, True))
      ' b.txt is expected directly in the province folder, not in a further sub folder inside it.
      Assert.Equal(220, New IO.FileInfo(IO.Path.Combine(prov, "b.txt")).Length)
    Finally
      ' Besides the province folder, cleanup removes sub and a.txt from the program's temp folder,
      ' which is where the call leaves the unpacked files.
      IO.Directory.Delete(prov, True) : IO.Directory.Delete(IO.Path.Combine(temp, "sub"), True) : IO.File.Delete(IO.Path.Combine(temp, "a.txt"))
    End Try
  End Sub

  ''' <summary>
  ''' Binds the C library's symlink, which returns 0 on success, so this test needs a system that
  ''' provides libc and /dev/full.
  ''' </summary>
  Private Declare Function symlink Lib "libc" (ByVal Target As String, ByVal Link As String) As Integer

  ' A price package with no province folder in it ("flat" here) put on a full disk (its file's place in the province's
  ' price folder leads to /dev/full), so the file does not copy: it stays in the temp folder.
  <Fact>
  Public Sub APricePackageFileThatDoesNotCopyIsKept()
    Dim rar As String = IO.Path.Combine(IO.Path.GetTempPath(), "temp_flat.rar")
    IO.File.Copy(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(ZendariaCompressionTests).Assembly.Location), "data", "zendaria-two.rar"), rar, True)
    Dim prov As String = IO.Path.Combine(BrameNix.ZentaLio.PathDataTinhTP(), "flat"), temp As String = BrameNix.ZentaLio.PathTemp()
    IO.Directory.CreateDirectory(IO.Path.Combine(prov, "DonGia"))
    ' Writes to /dev/full fail for lack of space, so copying a.txt through this link fails.
    ' Backslashes become slashes because libc takes POSIX paths.
    Assert.Equal(0, symlink("/dev/full", IO.Path.Combine(prov, "DonGia", "a.txt").Replace("\", "/")))
    Try
      RenreDex.Zendaria.ZendariaData.UpdateDonGia.mUpdateDonGia.UpdateDonGia(rar, True)
      Assert.Equal("hello rar" & vbLf, IO.File.ReadAllText(IO.Path.Combine(temp, "a.txt")))
    Finally
      IO.Directory.Delete(prov, True) : IO.Directory.Delete(IO.Path.Combine(temp, "sub"), True) : IO.File.Delete(IO.Path.Combine(temp, "a.txt"))
    End Try
  End Sub

  ' An average price or fuel price package that does not unpack is reported as not installed.
  <Fact>
  Public Sub APricePackageThatDoesNotUnpackReportsFailure()
    ' The file has the temp_ prefix and .rar suffix of a package, but its contents are plain text.
    Dim f As String = IO.Path.Combine(IO.Path.GetTempPath(), "temp_" & Guid.NewGuid().ToString("N") & ".rar")
    IO.File.WriteAllText(f, "this is a plain text file, not a packed one")
    ' Both flags start as True, so the asserts below pass only if each call ran and returned
    ' False.
    Dim ok As Boolean = True, okNL As Boolean = True
    Try
      BoxesShownBy(Sub() ok = RenreDex.Zendaria.ZendariaData.UpdateDonGia.mUpdateDonGia.UpdateGiaTB(f, False))
      BoxesShownBy(Sub() okNL = RenreDex.Zendaria.ZendariaData.UpdateDonGia.mUpdateDonGia.UpdateGiaNL(f))
      Assert.False(ok)
      Assert.False(okNL)
    Finally
      IO.File.Delete(f)
    End Try
  End Sub

  ' A file that is no packed file is refused, and the file already at the output path is kept.
  <Fact>
  Public Sub AFileThatDoesNotUnpackLeavesTheOutputFileAsItWas()
    Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "zendaria-unpack-" & Guid.NewGuid().ToString("N"))
    IO.Directory.CreateDirectory(dir)
    Try
      Dim packed As String = IO.Path.Combine(dir, "in.dat")
      Dim output As String = IO.Path.Combine(dir, "out.txt")
      IO.File.WriteAllText(packed, "this is a plain text file, not a packed one")
      ' The output file is given contents first, so the check below shows that a refused input
      ' leaves an existing file as it was rather than emptied.
      IO.File.WriteAllText(output, "earlier contents")
      Dim ok As Boolean = True
      BoxesShownBy(Sub() ok = CompressFileFunctions.DeCompressFile(packed, output, "pw"))
      Assert.False(ok)
      Assert.Equal("earlier contents", IO.File.ReadAllText(output))
    Finally
      IO.Directory.Delete(dir, True)
    End Try
  End Sub
End Class
