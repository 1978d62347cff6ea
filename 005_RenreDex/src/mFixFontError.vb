' Written for the build (the first commit names mFixFontError and declares it nowhere): what Form1's Load asks of
' it, in its plainest working form: a sheet font that is not installed gives way to the system's default font.
Imports System.Windows.Forms

Friend Module mFixFontError
    Friend Sub AutoFixFontError(ByVal f As Form)
        Using ff As New Drawing.Font(DefaultFontName, 10)
            If ff.Name <> DefaultFontName Then
                DefaultFontName = Control.DefaultFont.Name
                BaseFonts_Reset()
            End If
        End Using
    End Sub
End Module
