Imports Xunit

Public Class GZipTests
  <Fact>
  Public Sub ZipThenUnZipGivesTheBytesBack()
    Dim data As Byte() = Text.Encoding.UTF8.GetBytes(New String("x"c, 5000) & "Công trình")
    Dim packed As Byte() = GZip.mGZip.ZIP(data)
    Assert.True(packed.Length < data.Length)
    Assert.Equal(data, GZip.mGZip.UnZIP(packed))
  End Sub
End Class
