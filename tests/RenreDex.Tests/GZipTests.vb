Imports Xunit

Public Class GZipTests
  <Fact>
  Public Sub ZipThenUnZipGivesTheBytesBack()
    Dim data As Byte() = Text.Encoding.UTF8.GetBytes(New String("x"c, 5000) & "Công trình")
    Dim packed As Byte() = GZip.mGZip.ZIP(data)
    Assert.True(packed.Length < data.Length)
    Assert.Equal(data, GZip.mGZip.UnZIP(packed))
  End Sub

  <Fact>
  Public Sub AnEmptyFileZipsAndUnZipsBackToAnEmptyFile()
    Dim f As String = IO.Path.GetTempFileName()
    IO.File.WriteAllBytes(f, New Byte() {})
    Assert.True(GZip.mGZip.ZIPFile(f, f & ".gz"))
    Assert.True(GZip.mGZip.UnZIPFile(f & ".gz", f & ".out"))
    Assert.Empty(IO.File.ReadAllBytes(f & ".out"))
    IO.File.Delete(f) : IO.File.Delete(f & ".gz") : IO.File.Delete(f & ".out")
  End Sub
End Class
