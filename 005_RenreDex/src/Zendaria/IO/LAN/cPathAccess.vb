' Holds a public user name plus a private integer ID and folder list.
Namespace Zendaria.IO.LAN
    Friend Class cPathAccess
        Public Property Username As String
        Private UserID As Integer
        Private Property BaseFolders As List(Of String)
    End Class
End Namespace
