' Encrypts and decrypts byte arrays and strings with cRijndaelEnhanced. Each Friend overload
' forwards to a Private twin of the same shape, which builds a new cRijndaelEnhanced from the
' password and init vector and calls its matching method. The byte array or string argument type
' picks the overload, and no state is kept between calls.
Imports System.Security.Cryptography


Namespace Zendaria.RijndaelEnhanced

''' <summary>
''' Declared without an access modifier, so the module is Friend and visible only inside this
''' assembly.
''' </summary>
Module mRijndaelEnhanced

    Friend Function EnCrypt(ByVal b() As Byte, ByVal Password As String, ByVal InitVector As String) As Byte()
        Return _EnCrypt(b, Password, InitVector)
    End Function

    Private Function _EnCrypt(ByVal b() As Byte, ByVal Password As String, ByVal InitVector As String) As Byte()
        Dim RE As New cRijndaelEnhanced(Password, InitVector)
        Return RE.EncryptToBytes(b)
    End Function

    Friend Function EnCrypt(ByVal str As String, ByVal Password As String, ByVal InitVector As String) As String
        Return _EnCrypt(str, Password, InitVector)
    End Function

    Private Function _EnCrypt(ByVal str As String, ByVal Password As String, ByVal InitVector As String) As String
        Dim Source As String = str
        Dim RE As New cRijndaelEnhanced(Password, InitVector)
        Return RE.Encrypt(Source)
    End Function

    Friend Function DeCrypt(ByVal b() As Byte, ByVal Password As String, ByVal InitVector As String) As Byte()
        Return _DeCrypt(b, Password, InitVector)
    End Function

    Private Function _DeCrypt(ByVal b() As Byte, ByVal Password As String, ByVal InitVector As String) As Byte()
        Dim RE As New cRijndaelEnhanced(Password, InitVector)
        Return RE.DecryptToBytes(b)
    End Function

    Friend Function DeCrypt(ByVal str As String, ByVal Password As String, ByVal InitVector As String) As String
        Return _DeCrypt(str, Password, InitVector)
    End Function

    Private Function _DeCrypt(ByVal str As String, ByVal Password As String, ByVal InitVector As String) As String
        ' Source refers to the same immutable string as str, so Decrypt receives exactly the
        ' caller's text.
        Dim Source As String = str
        Dim RE As New cRijndaelEnhanced(Password, InitVector)
        Return RE.Decrypt(Source)
    End Function

End Module

End Namespace
