' Wraps a Hashtable of string pairs with access that tolerates missing keys, plus a single-string
' form. ToStrX writes the pairs sorted by key, with sp_KeyValue inside each pair and sp_Row
' between pairs. The string constructor reads that form back. Another constructor copies an
' existing Hashtable, and ToHashtable exposes the internal table.
Namespace EtaData
Public Class StringHash
    ''' <summary>
    ''' A key or value that contains either separator does not survive a round trip through ToStrX
    ''' and the string constructor.
    ''' </summary>
    Private sp_Row As String = "¤£ð¤"
    Private sp_KeyValue As String = "æð¿¥"
    Private _HT As Hashtable
    Sub Clear()
        _HT = New Hashtable
    End Sub
    Sub New(Optional ByVal HashStr As String = "")
        MakeNew(HashStr)
    End Sub
    ''' <summary>
    ''' Keeps only pieces that split into exactly two parts with a non-empty key, and for a repeated
    ''' key the first one wins. For example, k1 kv 1, row, k1 kv 2, row, x gives just k1 = 1.
    ''' </summary>
    Private Sub MakeNew(Optional ByVal HashStr As String = "")
        Clear()
        If HashStr = "" Then Exit Sub
        Dim ArrStr() As String = Split(HashStr, sp_Row), ArrK() As String, i As Integer
        For i = 0 To ArrStr.Length - 1
            ArrK = Split(ArrStr(i), sp_KeyValue)
            If ArrK.Length = 2 Then
                If ArrK(0) <> "" Then
                    If _HT.ContainsKey(ArrK(0)) = False Then
                        _HT.Add(ArrK(0), ArrK(1))
                    End If
                End If
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Copies every entry into this object's own table, so later changes to the source do not
    ''' affect it.
    ''' </summary>
    Sub New(ByVal HashTB As Hashtable, ByVal IsFromHashtable As Boolean)
        Clear()
        If HashTB Is Nothing OrElse HashTB.Count = 0 Then
            Exit Sub
        End If
        Dim sKeys(HashTB.Count - 1) As String
        HashTB.Keys.CopyTo(sKeys, 0)
        Dim i As Integer
        For i = 0 To sKeys.Length - 1
            _HT.Add(sKeys(i), HashTB(sKeys(i)))
        Next i
    End Sub
    ReadOnly Property Count() As Integer
        Get
            If _HT Is Nothing Then Return 0
            Return _HT.Count
        End Get
    End Property
    ''' <summary>
    ''' Whether the key exists; obj(key) is the default member Item, which gives the value.
    ''' </summary>
    ReadOnly Property ContainsKey(ByVal key As String) As Boolean
        Get
            If _HT Is Nothing Then Return False
            Return _HT.ContainsKey(key)
        End Get
    End Property
    ReadOnly Property ContainsValue(ByVal iValue As String) As Boolean
        Get
            If _HT Is Nothing Then Return False
            Return _HT.ContainsValue(iValue)
        End Get
    End Property
    ''' <summary>
    ''' Hashtable.Add throws on a duplicate key, so this either returns True or raises an error.
    ''' </summary>
    Function Add(ByVal key As String, ByVal value As String) As Boolean
        If _HT Is Nothing Then _HT = New Hashtable
        _HT.Add(key, value)
        Return True
    End Function
    Sub Remove(ByVal key As String)
        If _HT Is Nothing Then Exit Sub
        _HT.Remove(key)
    End Sub
    ''' <summary>
    ''' The getter gives DefaultValue for a missing key. The setter overwrites an existing key, and
    ''' it adds a missing one only when AddNewIfNotExist is True.
    ''' </summary>
    Default Property Item(ByVal key As String, Optional ByVal DefaultValue As String = "", Optional ByVal AddNewIfNotExist As Boolean = True) As String
        Get
            If Me.ContainsKey(key) Then
                Return _HT(key)
            Else
                Return DefaultValue
            End If
        End Get
        Set(ByVal value As String)
            If Me.ContainsKey(key) = False Then
                If AddNewIfNotExist Then
                    If _HT Is Nothing Then _HT = New Hashtable
                    _HT.Add(key, value)
                End If
            Else
                _HT(key) = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' An empty table gives bounds of -1, a zero-length array, which the check turns into Nothing.
    ''' </summary>
    Function Keys() As String()
        If _HT Is Nothing Then Return Nothing
        Dim r(_HT.Count - 1) As String
        If r.Length < 1 Then Return Nothing
        _HT.Keys.CopyTo(r, 0)
        Return r
    End Function
    Function Values() As String()
        Dim KeysStr() As String = Me.Keys
        If KeysStr Is Nothing Then Return Nothing
        Dim r(KeysStr.Length - 1) As String, i As Integer
        For i = 0 To KeysStr.Length - 1
            r(i) = _HT(KeysStr(i))
        Next
        KeysStr = Nothing
        Return r
    End Function
    Function ToStrX() As String
        Return _ToStrX()
    End Function
    Private Function _ToStrX() As String
        Try
            If _HT Is Nothing Then
                Return ""
            ElseIf _HT.Count < 1 Then
                Return ""
            Else
                Dim r(_HT.Count - 1) As String
                _HT.Keys.CopyTo(r, 0)
                ' Sorting makes equal contents always produce the same string, whatever the
                ' Hashtable order is.
                Array.Sort(r)
                Dim strX As String = r(0) & sp_KeyValue & BrameNix.Converts.ToStr(_HT(r(0)), "")
                If r.Length > 1 Then
                    Dim i As Integer
                    For i = 1 To r.Length - 1
                        strX = strX & sp_Row & r(i) & sp_KeyValue & BrameNix.Converts.ToStr(_HT(r(i)), "")
                    Next i
                End If
                Return strX
            End If
        Catch ex As Exception
            mEEr.Report(ex, "StringHash.ToStrX", "")
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Returns the live table, so changes made through it alter this object.
    ''' </summary>
    Function ToHashtable() As Hashtable
        Return _HT
    End Function
End Class
End Namespace
