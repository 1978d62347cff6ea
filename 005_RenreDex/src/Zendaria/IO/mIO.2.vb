' Written for the build (the first commit names mIO.iiiomm and declares it nowhere): the rest of mIO that Form1
' calls, in its plainest working form.
Namespace Zendaria.IO
    Partial Friend Module mIO
        ''' <summary>
        ''' Looks for the licence key again (at start, and when a device is plugged in or out): with a key found
        ''' the program runs on it (Local) and FenveVia's check reads the edition from it; with none it runs as
        ''' the free edition.
        ''' </summary>
        Friend Sub iiiomm()
            If FenveVia.mChecks.ghuikX() Then
                IOMode = FenveVia.aPublic.IOModeEnum.Local
                FenveVia.mChecks.stcuuuu()
            Else
                IOMode = FenveVia.aPublic.IOModeEnum.Free
            End If
        End Sub
    End Module
End Namespace
