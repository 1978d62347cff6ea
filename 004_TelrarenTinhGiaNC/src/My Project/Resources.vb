' The resources that 004's files use (the first commit ships no resource file): files embedded from
' My Project\Resources, read as My.Resources.<name>.
Namespace My.Resources
    Friend Module Resources
        ''' <summary>
        ''' An empty one-sheet workbook, compressed with the key GridTinhGiaNC._FilData opens it with.
        ''' </summary>
        Friend ReadOnly Property EmptyXLS() As Byte()
            Get
                Using s As IO.Stream = GetType(Resources).Assembly.GetManifestResourceStream("Telraren.TinhGiaNC.EmptyXLS.bin"), ms As New IO.MemoryStream
                    s.CopyTo(ms)
                    Return ms.ToArray()
                End Using
            End Get
        End Property
    End Module
End Namespace
