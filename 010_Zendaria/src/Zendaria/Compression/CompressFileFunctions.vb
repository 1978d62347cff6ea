Namespace Zendaria.Compression
Module CompressFileFunctions
    ''' <summary>
    ''' Reads inFile whole, compresses it with BasePassword followed by Password as the password,
    ''' and writes outFile; returns False if inFile is missing, an existing outFile can't be
    ''' deleted, or any step throws.
    ''' </summary>
    Friend Function CompressFile(ByVal inFile As String, ByVal outFile As String, ByVal Password As String) As Boolean
        Try
            If System.IO.File.Exists(inFile) = False Then Return False
            If System.IO.File.Exists(outFile) = True Then
                Try
                    ' A failed delete returns False without a report, unlike the outer catch.
                    Kill(outFile)
                Catch
                    Return False
                End Try
            End If
            Dim b() As Byte = System.IO.File.ReadAllBytes(inFile)
            b = CompressFuns.CompressByte(b, BasePassword & Password)
            System.IO.File.WriteAllBytes(outFile, b)
            b = Nothing
            Return True
        Catch ex As Exception
            EEr.EEr.Report(ex, "CompressFile", "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Undoes CompressFile, prefixing Password with BasePassword the same way.
    ''' </summary>
    Friend Function DeCompressFile(ByVal inFile As String, ByVal outFile As String, ByVal Password As String) As Boolean
        Try
            If System.IO.File.Exists(inFile) = False Then Return False
            Dim b() As Byte = System.IO.File.ReadAllBytes(inFile)
            Dim DecompressErr As Exception = Nothing
            b = CompressFuns.DecompressByte(b, BasePassword & Password, DecompressErr)
            ' DecompressByte hands back failure through DecompressErr instead of throwing, so it
            ' is checked here, before the old outFile is deleted; a failed decompression leaves
            ' any existing outFile in place.
            If DecompressErr IsNot Nothing Then
                EEr.EEr.Report(DecompressErr, "DeCompressFile", "")
                Return False
            End If
            If System.IO.File.Exists(outFile) = True Then
                Try
                    Kill(outFile)
                Catch ex As Exception
                    Return False
                End Try
            End If
            System.IO.File.WriteAllBytes(outFile, b)
            b = Nothing
            Return True
        Catch ex As Exception
            EEr.EEr.Report(ex, "DeCompressFile", "")
            Return False
        End Try
    End Function
End Module
End Namespace
