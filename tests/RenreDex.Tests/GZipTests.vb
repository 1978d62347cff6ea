Imports Xunit

''' <summary>
''' Checks that mGZip's byte and file routines round-trip their data, including an empty file. The
''' last test feeds UnZIP output from the framework's GZipStream, so it must read standard gzip and
''' not only what ZIP writes.
''' </summary>
Public Class GZipTests
  <Fact>
  Public Sub ZipThenUnZipGivesTheBytesBack()
    ' The 5000 repeated x's make the packed form shorter, and the Vietnamese tail checks
    ' multi-byte characters.
    Dim data As Byte() = Text.Encoding.UTF8.GetBytes(New String("x"c, 5000) & "Công trình")
    Dim packed As Byte() = GZip.mGZip.ZIP(data)
    Assert.True(packed.Length < data.Length)
    Assert.Equal(data, GZip.mGZip.UnZIP(packed))
  End Sub

  <Fact>
  Public Sub AnEmptyFileZipsAndUnZipsBackToAnEmptyFile()
    Dim f As String = IO.Path.GetTempFileName()
    IO.File.WriteAllBytes(f, New Byte() {})
    ' An empty input must still return True from both calls and unpack to zero bytes.
    Assert.True(GZip.mGZip.ZIPFile(f, f & ".gz"))
    Assert.True(GZip.mGZip.UnZIPFile(f & ".gz", f & ".out"))
    Assert.Empty(IO.File.ReadAllBytes(f & ".out"))
    IO.File.Delete(f) : IO.File.Delete(f & ".gz") : IO.File.Delete(f & ".out")
  End Sub

  ' A standard gzip file (its size in the last four bytes, no extra byte after them) of some 9 MB unpacks whole.
  <Fact>
  Public Sub AStandardGzipFileUnZipsWhole()
    Dim data As Byte() = Text.Encoding.UTF8.GetBytes(New String("y"c, 9000000) & "Công trình")
    Dim ms As New IO.MemoryStream()
    ' leaveOpen True keeps ms usable after the gzip stream is closed and has written its trailer,
    ' so ToArray still works.
    Using gz As New IO.Compression.GZipStream(ms, IO.Compression.CompressionMode.Compress, True)
      gz.Write(data, 0, data.Length)
    End Using
    Dim f As String = IO.Path.GetTempFileName()
    IO.File.WriteAllBytes(f & ".gz", ms.ToArray())
    ' SequenceEqual compares the 9 MB arrays directly; Assert.Equal would describe every element
    ' on failure.
    Assert.True(data.SequenceEqual(GZip.mGZip.UnZIP(ms.ToArray())))
    Assert.True(GZip.mGZip.UnZIPFile(f & ".gz", f))
    Assert.True(data.SequenceEqual(IO.File.ReadAllBytes(f)))
    IO.File.Delete(f) : IO.File.Delete(f & ".gz")
  End Sub
End Class
