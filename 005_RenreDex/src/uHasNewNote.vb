' Written for the build (the first commit names uHasNewNote and declares it nowhere): what Form1's real-time timer
' asks of it, in its plainest working form. A newer version is known when mUpdate has left its note
' (PathApp\Update\notifyUpdate.txt, written when the user put the update off); the note on Form1 then shows and
' flashes.
Friend Class uHasNewNote
    Private _Has As Boolean = False
    Private _Note As uHasNewVersionNote

    Friend Shared ReadOnly Property innit() As uHasNewNote
        Get
            Return New uHasNewNote
        End Get
    End Property

    Public Sub HasUpdate(ByVal f As Form1)
        _Note = f.UHasNewVersionNote1
        _Has = IO.File.Exists(ZentaLio.PathApp & "Update\notifyUpdate.txt")
        _Note.Visible = _Has
    End Sub

    Public Sub Flash()
        If Not _Has OrElse _Note Is Nothing Then Exit Sub
        If _Note.BackColor = Drawing.SystemColors.Control Then
            _Note.BackColor = Drawing.Color.Gold
        Else
            _Note.BackColor = Drawing.SystemColors.Control
        End If
    End Sub
End Class
