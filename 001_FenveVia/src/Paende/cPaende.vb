' Written for the build: the cipher that PAEnde builds on every call (a password and an init vector in,
' Encrypt/Decrypt and EncryptToBytes/DecryptToBytes), on the Rijndael cipher of 014.
Imports FenveVia.Zendaria.RijndaelEnhanced

Namespace Paende

Friend Class cPaende
    Inherits cRijndaelEnhanced

    Friend Sub New(ByVal Password As String, ByVal InitVector As String)
        MyBase.New(Password, InitVector)
    End Sub

End Class

End Namespace
