''' <summary>
''' Declares the class with no members or behaviour in this body.
''' </summary>
Friend Class frmImportTLProgress

End Class
