Namespace CuocSong
    ''' <summary>
    ''' Written for the build from its caller (cCuocSong): the river rate table (.cse/.csn) is a text file, so
    ''' it is edited as one.
    ''' </summary>
    Friend Class frmCuocSongEditorX
        Inherits frmTextFileEditor
    End Class
End Namespace
