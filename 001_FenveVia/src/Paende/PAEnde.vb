' Encrypts and decrypts byte arrays and strings through cPaende, creating a new cPaende from the
' given password and init vector on every call, so no cipher object is shared between calls. GS
' decrypts a string with the module-wide GSPass and GSInitVector; nothing here assigns them, so
' they must be set before GS is first used.
Imports FenveVia.Zendaria.RijndaelEnhanced

Namespace Paende

Public Module PAEnde

    ''' <summary>
    ''' Shared by every GS call; Friend, so code elsewhere in the assembly can assign it and
    ''' GSInitVector.
    ''' </summary>
    Friend GSPass As String
    Friend GSInitVector As String


#Region " --- Paende "

    Friend Function EnCrypt(ByVal b() As Byte, ByVal Password As String, ByVal InitVector As String) As Byte()
        Dim QL As New cPaende(Password, InitVector)
        Return QL.EncryptToBytes(b)
    End Function

    Friend Function EnCrypt(ByVal str As String, ByVal Password As String, ByVal InitVector As String) As String
        Dim QL As cPaende
        Dim Source As String = str
        QL = New cPaende(Password, InitVector)
        Return QL.Encrypt(Source)
    End Function

    Friend Function DeCrypt(ByVal b() As Byte, ByVal Password As String, ByVal InitVector As String) As Byte()
        Dim QL As New cPaende(Password, InitVector)
        Return QL.DecryptToBytes(b)
    End Function

    Friend Function DeCrypt(ByVal str As String, ByVal Password As String, ByVal InitVector As String) As String
        Dim Source As String = str
        Dim QL As New cPaende(Password, InitVector)
        Return QL.Decrypt(Source)
    End Function

#End Region

#Region " --- RijndaelEnhanced "

    Public Function GS(ByVal EncryptedStr As String) As String
        Return _GetString(EncryptedStr)
    End Function

    Private Function _GetString(ByVal EncryptedStr As String) As String
        Return DeCrypt(EncryptedStr, GSPass, GSInitVector)
    End Function

#End Region

End Module

End Namespace
