' GZip-compresses byte arrays and strings and reverses the process, optionally passing the
' compressed bytes through EnCryptFunctions with a password; it also reads and writes whole files
' as byte arrays. The string helpers encode the text, compress it, then encrypt it, and carry the
' result as Base64. The reverse path decodes Base64, decrypts and only then decompresses, so the
' order of the two steps must mirror each other. Most failures are reported through EEr.Report and
' turned into Nothing, an empty string or False. DecompressByte instead hands the exception back
' through its Err argument.
Option Strict Off
Option Explicit On
Option Infer On

Imports System.IO

Namespace Zendaria.Compression
Module CompressFuns
    ''' <summary>
    ''' Returns the compressed bytes, encrypted when Password is non-empty, or Nothing after
    ''' reporting any exception.
    ''' </summary>
    Friend Function CompressByte(ByVal byteSource() As Byte, Optional ByVal Password As String = "") As Byte()
        Try
            Dim MS As New MemoryStream
            ' leaveOpen is True so that disposing GZ writes the GZip trailer into MS without
            ' closing it, which lets the bytes be read back afterwards.
            Dim GZ As New System.IO.Compression.GZipStream(MS, System.IO.Compression.CompressionMode.Compress, True)
            GZ.Write(byteSource, 0, byteSource.Length)
            ' Disposing before reading is required; until then the final deflate block and the
            ' trailer are not written to MS.
            GZ.Dispose()
            MS.Position = 0
            ' A VB array bound is the last index, so this allocates MS.Length + 1 bytes and the
            ' result ends with one extra zero byte after the GZip trailer; DecompressByte counts
            ' on that byte when it seeks to Length - 5.
            Dim CompressBytes(CInt(MS.Length)) As Byte
            MS.Read(CompressBytes, 0, CompressBytes.Length)
            MS.Dispose()
            If Password <> "" Then
                CompressBytes = EnCryptFunctions.ZendariaEncrypt(CompressBytes, Password)
            End If
            Return CompressBytes
        Catch Ex As Exception
            Global.Zendaria.EEr.EEr.Report(Ex, "CompressByte", "")
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Decrypts first when Password is non-empty, then inflates; on any exception the exception is
    ''' placed in Err and Nothing is returned, with no report.
    ''' </summary>
    Friend Function DecompressByte(ByVal byteCompressed() As Byte, Optional ByVal Password As String = "", Optional ByRef Err As Exception = Nothing) As Byte()
        Try
            If byteCompressed Is Nothing Then Return Nothing
            Dim CompressedBytes() As Byte = byteCompressed
            If Password <> "" Then
                CompressedBytes = EnCryptFunctions.ZendariaDecrypt(CompressedBytes, Password)
            End If
            Dim MS As New MemoryStream(CompressedBytes)
            Dim GZ As New System.IO.Compression.GZipStream(MS, System.IO.Compression.CompressionMode.Decompress, True)
            Dim LenBytes(3) As Byte
            ' The GZip trailer ends with the 4-byte uncompressed size, and CompressByte leaves one
            ' pad byte after it, so the size is read starting at Length - 5, e.g. positions 95 to
            ' 98 of a 100-byte buffer.
            MS.Position = MS.Length - 5
            MS.Read(LenBytes, 0, 4)
            Dim L As Integer = BitConverter.ToInt32(LenBytes, 0)
            ' Rewinds so GZ starts decoding from the GZip header.
            MS.Position = 0
            If L < 0 Then
                Throw New InvalidDataException()
            End If
            Dim Output As New MemoryStream
            Dim Buffer(4095) As Byte
            Dim Total As Integer = 0
            ' Reads at most L bytes in chunks of up to 4096; a read of zero ends the loop early,
            ' so a stream shorter than its recorded size yields only what was decoded.
            Do While Total < L
                Dim N As Integer = GZ.Read(Buffer, 0, Math.Min(Buffer.Length, L - Total))
                If N <= 0 Then Exit Do
                Output.Write(Buffer, 0, N)
                Total += N
            Loop
            GZ.Dispose()
            MS.Dispose()
            Dim DeCompressBytes() As Byte = Output.ToArray()
            Output.Dispose()
            Return (DeCompressBytes)
        Catch Ex As Exception
            Err = Ex
            Return Nothing
        End Try
    End Function

    Friend Function ReadBinaryFile(ByVal path As String) As Byte()
        Try
            ' FileShare.ReadWrite allows the file to be opened while another process holds it open
            ' for writing.
            Using fs As New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Dim imageFile As New BinaryReader(fs)
                ' The byte count comes from FileLen on the path at the moment of the call.
                Dim abyte() As Byte = imageFile.ReadBytes(CInt(FileLen(path)))
                fs.Close()
                imageFile.Close()
                Return abyte
            End Using
        Catch Ex As Exception
            Global.Zendaria.EEr.EEr.Report(Ex, "ReadBinaryFile", "")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' FileMode.Create replaces any existing file; returns True on success and False after
    ''' reporting an error.
    ''' </summary>
    Friend Function WriteBinaryFile(ByVal Data() As Byte, ByVal Path As String) As Boolean
        Try
            Using FS As New IO.FileStream(Path, IO.FileMode.Create)
                Dim BW As New BinaryWriter(FS)
                BW.Write(Data)
                BW.Close()
                FS.Close()
            End Using
            Return True
        Catch Ex As Exception
            Global.Zendaria.EEr.EEr.Report(Ex, "WriteBinaryFile", "")
            Return False
        End Try
    End Function

    Friend Function CompressString2Bytes(ByVal str As String, ByVal Password As String, ByVal TextEncoding As System.Text.Encoding) As Byte()
        If str = "" Then Return Nothing
        Try
            Dim SourceBytes() As Byte = TextEncoding.GetBytes(str)
            If SourceBytes Is Nothing Then Return Nothing
            ' Compresses without a password and applies the password here instead, which gives the
            ' same bytes as CompressByte(SourceBytes, Password).
            SourceBytes = CompressByte(SourceBytes)
            If Password <> "" Then
                SourceBytes = EnCryptFunctions.ZendariaEncrypt(SourceBytes, Password)
            End If
            Return (SourceBytes)
        Catch Ex As Exception
            Global.Zendaria.EEr.EEr.Report(Ex, "CompressString2Bytes", "")
            Return Nothing
        End Try
    End Function

    Friend Function DeCompressString2Bytes(ByVal compBytes() As Byte, ByVal Password As String, ByVal TextEncoding As System.Text.Encoding) As String
        If compBytes Is Nothing Then Return ""
        Try
            Dim SourceBytes() As Byte = compBytes
            If Password <> "" Then
                SourceBytes = EnCryptFunctions.ZendariaDecrypt(SourceBytes, Password)
            End If
            ' Decompression runs after decryption, mirroring the order in CompressString2Bytes.
            SourceBytes = DecompressByte(SourceBytes)
            Return TextEncoding.GetString(SourceBytes)
        Catch Ex As Exception
            Global.Zendaria.EEr.EEr.Report(Ex, "DeCompressString2Bytes", "")
            Return Nothing
        End Try
    End Function

    Friend Function CompressString(ByVal str As String, ByVal Password As String, ByVal TextEncoding As System.Text.Encoding) As String
        If str = "" Then Return ""
        Try
            Return (System.Convert.ToBase64String(CompressString2Bytes(str, Password, TextEncoding)))
        Catch Ex As Exception
            Global.Zendaria.EEr.EEr.Report(Ex, "CompressString", "")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Exceptions that reach this level, such as text that is not valid Base64, give an empty
    ''' string with no report.
    ''' </summary>
    Friend Function DeCompressString(ByVal str As String, ByVal Password As String, ByVal TextEncoding As System.Text.Encoding) As String
        If str = "" Then Return ""
        Try
            Return (DeCompressString2Bytes(System.Convert.FromBase64String(str), Password, TextEncoding))
        Catch Ex As Exception
            Return ("")
        End Try
    End Function

    ''' <summary>
    ''' Uses UTF-8 as the text encoding; to round-trip, the text must be decoded with the same
    ''' encoding and password.
    ''' </summary>
    Friend Function CompressString(ByVal str As String, Optional ByVal Password As String = "") As String
        Return (CompressString(str, Password, System.Text.Encoding.UTF8))
    End Function

    Friend Function DeCompressString(ByVal str As String, Optional ByVal Password As String = "") As String
        Return (DeCompressString(str, Password, System.Text.Encoding.UTF8))
    End Function
End Module
End Namespace
