Imports System.IO
Imports System.Text
Imports FenveVia
Imports FenveVia.Compression
Imports FenveVia.Zendaria.RijndaelEnhanced
Imports Xunit

''' <summary>
''' Tests the FenveVia library's compression, Rijndael encryption, project save and open,
''' serialization binder, licence checks and SQLite helper. Each test builds its own input, except
''' for the shared Big text. Tests that write files use GUID-named temporary paths and delete them
''' when they finish.
''' </summary>
Public Class FenveViaTests
  ''' <summary>
  ''' Big joins 20000 near-identical pieces such as "Công trình 0" with ";". The repetition means
  ''' any working compressor must make it shorter, and the Vietnamese letters check that non-ASCII
  ''' text comes back intact.
  ''' </summary>
  Private Shared ReadOnly Big As String = String.Join(";", Enumerable.Range(0, 20000).Select(Function(i) "Công trình " & i))

  <Fact>
  Public Sub CompressStringGivesTheTextBack()
    Dim packed As String = CompressFuns.CompressString(Big)
    Assert.True(packed.Length < Big.Length)
    Assert.Equal(Big, CompressFuns.DeCompressString(packed))
  End Sub

  <Fact>
  Public Sub CompressByteWithPasswordGivesTheBytesBackOnlyWithThatPassword()
    Dim data As Byte() = Encoding.UTF8.GetBytes(Big)
    Dim packed As Byte() = CompressFuns.CompressByte(data, "mật khẩu")
    ' Decompressing a clone leaves packed unchanged for the wrong-password check that follows,
    ' whatever DecompressByte does to its argument.
    Assert.Equal(data, CompressFuns.DecompressByte(CType(packed.Clone(), Byte()), "mật khẩu"))
    ' With the wrong password, the test only requires text different from Big; it does not expect
    ' an exception.
    Assert.NotEqual(Big, CompressFuns.DeCompressString(Convert.ToBase64String(packed), "sai"))
  End Sub

  <Fact>
  Public Sub RijndaelDeCryptUndoesEnCryptOnlyWithTheSameKey()
    Dim s As String = "Dự toán công trình 2024"
    Dim enc As String = mRijndaelEnhanced.EnCrypt(s, "pass", "@1B2c3D4e5F6g7H8")
    Assert.NotEqual(s, enc)
    Assert.Equal(s, mRijndaelEnhanced.DeCrypt(enc, "pass", "@1B2c3D4e5F6g7H8"))
    ' Unlike the compression case, decrypting with another password must throw.
    Assert.ThrowsAny(Of Exception)(Function() mRijndaelEnhanced.DeCrypt(enc, "other", "@1B2c3D4e5F6g7H8"))
  End Sub

  <Fact>
  Public Sub SaveObjSavedToAFileOpensAgain()
    Dim f As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".eta")
    Dim so As New SaveObj With {.Infos = "Thông tin", .CongTrinh = New List(Of String) From {"HM1", "HM2"}}
    Assert.True(ISaveObj.save(f, so, False))
    Dim back As SaveObj = CType(ISaveObj.open(f, False), SaveObj)
    Assert.Equal("Thông tin", back.Infos)
    Assert.Equal(New List(Of String) From {"HM1", "HM2"}, back.CongTrinh)
    File.Delete(f)
  End Sub

  <Fact>
  Public Sub SerializationBinderFindsSaveObjUnderTheFenveViaName()
    Dim b As New CustomSerializationBinder()
    ' The assembly name given carries a version, culture and token, and the binder must still
    ' resolve the type to SaveObj.
    Assert.Equal(GetType(SaveObj), b.BindToType("FenveVia, Version=1.0.0.3, Culture=neutral, PublicKeyToken=null", "FenveVia.SaveObj"))
  End Sub

  <Fact>
  Public Sub LicenceCheckRefusesWithoutAKey()
    ' Local mode is set before every check runs, so the refusals asserted here come from the
    ' program's local state.
    aPublic.IOMode = aPublic.IOModeEnum.Local
    Assert.NotEqual("OK", mChecks.stcuuuu())
    Assert.Equal(0, aPublic.HID)
    Assert.False(mThongTinPB.MatchThongTinPB())
    Assert.True(mChecks.CustomerInfo.IsEmpty)
    Assert.NotEqual("OK", mInternet.RegisterKeyOnline("PC-1", "ANY-KEY"))
    Assert.False(mInternet.CheckKeyOnline("PC-1"))
  End Sub

  <Fact>
  Public Sub GetDataTablesOrdersTheRowsBeforeItTakesTheFirstOnes()
    Dim f As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".db")
    ' The SQLite library here has no encryption, so the database opens without the program's password.
    Dim db As New DbExecute(f) With {.conn = New Data.SQLite.SQLiteConnection("Data Source=" & f)}
    db.executeNonQuery("CREATE TABLE t (n INTEGER)")
    db.executeNonQuery("INSERT INTO t VALUES (1), (2), (3)")
    ' The table holds 1, 2 and 3, and the expected result is 3 then 2, so the ordering must be
    ' applied before the limit of 2. Taking two rows first and then sorting would give 2 then 1.
    Dim dt As Data.DataTable = db.GetDataTables("t", 2, "ORDER BY n DESC")
    Assert.NotNull(dt)
    Assert.Equal({3L, 2L}, dt.Rows.Cast(Of Data.DataRow).Select(Function(r) CLng(r("n"))).ToArray())
    db.conn.Dispose()
    File.Delete(f)
  End Sub
End Class
