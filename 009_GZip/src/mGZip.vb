' Compresses and decompresses data with gzip for byte arrays, UTF-8 strings carried as Base64, and
' files. Each public function hands off to a private worker, and the string and file helpers both
' go through _ZIP and _UnZIP. Because of this, every path shares one byte format: gzip data
' followed by one extra zero byte. The byte workers catch exceptions and return Nothing instead.
' The file helpers return False only when their existence checks fail.
Imports System.IO
Imports System.IO.Compression


Public Module mGZip
#Region "Byte()"
    Public Function ZIP(ByVal b As Byte()) As Byte()
        Return _ZIP(b)
    End Function
    Private Function _ZIP(ByVal b As Byte()) As Byte()
        Try
            Dim ms As New MemoryStream
            ' The stream is left open (True), so disposing gzs still leaves ms readable.
            Dim gzs As New GZipStream(ms, CompressionMode.Compress, True)
            gzs.Write(b, 0, b.Length)
            ' Disposing here flushes the last compressed block and the gzip footer into ms, so
            ' ms.Length is final only after this call.
            gzs.Dispose()

            ' Rewinds to the start, because writing left the position at the end.
            ms.Position = 0
            ' Dim res(n) makes n + 1 elements, so the result ends with one zero byte after the
            ' gzip data, which _UnZIP skips.
            Dim res(CInt(ms.Length)) As Byte
            ms.Read(res, 0, res.Length)
            ms.Dispose()
            GC.SuppressFinalize(ms)
            ms = Nothing
            GC.SuppressFinalize(gzs)
            gzs = Nothing

            Return res
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Public Function UnZIP(ByVal b As Byte()) As Byte()
        Return _UnZIP(b)
    End Function
    Private Function _UnZIP(ByVal b As Byte()) As Byte()
        Try
            If b Is Nothing Then Return Nothing
            ' GZipStream writes nothing for an empty input, so ZIP gives only its extra zero byte.
            If b.Length = 1 Then Return New Byte() {}

            Dim ms As New MemoryStream(b)
            ' The stream is left open here too, so ms is disposed on its own below.
            Dim gzs As New GZipStream(ms, CompressionMode.Decompress, True)

            ms.Position = 0
            Dim res() As Byte
            Using outMs As New MemoryStream
                ' Holds 81920 bytes, so decompressed output is copied in chunks of at most that
                ' size.
                Dim buf(81919) As Byte
                ' Reads run to the end of the gzip data, so both a standard gzip file and ZIP's,
                ' with its extra trailing byte, come back whole.
                Do
                    Dim n As Integer = gzs.Read(buf, 0, buf.Length)
                    If n <= 0 Then Exit Do
                    outMs.Write(buf, 0, n)
                Loop
                res = outMs.ToArray()
            End Using
            gzs.Dispose()
            ms.Dispose()
            GC.SuppressFinalize(ms)
            ms = Nothing
            GC.SuppressFinalize(gzs)
            gzs = Nothing

            Return res
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function ZIPStrToBase64(ByVal [str] As String) As String
        If [str] = "" Then Return ""
        Dim b() As Byte = System.Text.Encoding.UTF8.GetBytes([str])
        b = _ZIP(b)
        [str] = Convert.ToBase64String(b)
        GC.SuppressFinalize(b)
        b = Nothing
        Return [str]
    End Function
    Public Function UnZIPStrFromBase64(ByVal [str] As String) As String
        If [str] = "" Then Return ""
        Dim b() As Byte = Convert.FromBase64String([str])
        b = _UnZIP(b)
        [str] = System.Text.Encoding.UTF8.GetString(b)
        GC.SuppressFinalize(b)
        b = Nothing

        Return [str]
    End Function
#End Region

#Region "file"
    Public Function ZIPFile(ByVal file As String, ByVal outFile As String, Optional OverWrite As Boolean = True) As Boolean
        Return _ZIPFile(file, outFile, OverWrite)
    End Function
    Private Function _ZIPFile(ByVal file As String, ByVal outFile As String, Optional OverWrite As Boolean = True) As Boolean
        ' Returns False without writing anything when the source is missing, or when the target
        ' exists and OverWrite is False. Otherwise an existing target is replaced.
        If Not System.IO.File.Exists(file) Then Return False
        If (Not OverWrite) AndAlso (System.IO.File.Exists(outFile)) Then Return False
        System.IO.File.WriteAllBytes(outFile, _ZIP(System.IO.File.ReadAllBytes(file)))

        Return True
    End Function
    Public Function UnZIPFile(ByVal file As String, ByVal outFile As String, Optional OverWrite As Boolean = True) As Boolean
        Return _UnZIPFile(file, outFile, OverWrite)
    End Function
    Private Function _UnZIPFile(ByVal file As String, ByVal outFile As String, Optional OverWrite As Boolean = True) As Boolean
        If Not System.IO.File.Exists(file) Then Return False
        If (Not OverWrite) AndAlso (System.IO.File.Exists(outFile)) Then Return False
        ' Reads the whole file into memory and decompresses it in one call.
        System.IO.File.WriteAllBytes(outFile, _UnZIP(System.IO.File.ReadAllBytes(file)))

        Return True
    End Function
#End Region

End Module
