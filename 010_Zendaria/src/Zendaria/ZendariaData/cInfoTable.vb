' Keeps a named set of cInfoLine records in a Hashtable keyed by InfoID, and turns the whole set
' to and from one delimited string. ToStrX writes the name and then each line's text, joined with
' sp_oDataRow. FromStrX splits such a string back into lines, and the constructor runs it. Reads
' and removals return Nothing, False or 0 when the table or key is missing. Each add path creates
' the table on demand and replaces an entry whose key already exists.
Namespace Zendaria.ZendariaData
Friend Class cInfoTable
    Private _Name As String
    ''' <summary>
    ''' Can be replaced whole through Infos, even with Nothing, which is why members check it before
    ''' use.
    ''' </summary>
    Private _Infos As Hashtable
    Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property
    Property Infos() As Hashtable
        Get
            Return _Infos
        End Get
        Set(ByVal Value As Hashtable)
            _Infos = Value
        End Set
    End Property
    ''' <summary>
    ''' Default member: a missing id reads as Nothing, and the setter files the object under the id
    ''' argument, whatever that object's own InfoID is.
    ''' </summary>
    Default Property Info(ByVal InfoID As String) As cInfoLine
        Get
            If _Infos Is Nothing Then Return Nothing
            If _Infos.ContainsKey(InfoID) = False Then Return Nothing
            Return _Infos(InfoID)
        End Get
        Set(ByVal value As cInfoLine)
            If _Infos Is Nothing Then _Infos = New Hashtable
            If _Infos.ContainsKey(InfoID) Then
                _Infos(InfoID) = value
            Else
                _Infos.Add(InfoID, value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' The getter separates two empty cases: an absent key gives Nothing, while a key stored with
    ''' Nothing gives an empty string. The setter wraps the text in a new cInfoLine stored under the
    ''' argument key.
    ''' </summary>
    Property InfoStr(ByVal InfoID As String) As String
        Get
            If _Infos Is Nothing Then Return Nothing
            If _Infos.ContainsKey(InfoID) = False Then Return Nothing
            Dim tmpInfo As cInfoLine = _Infos(InfoID)
            If tmpInfo Is Nothing Then Return ""
            Return tmpInfo.ToStrX
        End Get
        Set(ByVal value As String)
            If _Infos Is Nothing Then _Infos = New Hashtable
            Dim tmpInfo As New cInfoLine(value)
            If _Infos.ContainsKey(InfoID) Then
                _Infos(InfoID) = tmpInfo
            Else
                _Infos.Add(InfoID, tmpInfo)
            End If
        End Set
    End Property
    Public ReadOnly Property Count() As Integer
        Get
            If _Infos Is Nothing Then Return 0
            Return _Infos.Count
        End Get
    End Property
    ''' <summary>
    ''' Gives Nothing, not an empty array, when there are no entries. Hashtable lists Keys and
    ''' Values in matching order, so index i here pairs with index i of Values and ValuesStr.
    ''' </summary>
    Public ReadOnly Property Keys() As String()
        Get
            If Count = 0 Then Return Nothing
            Dim Infos(Count - 1) As String
            _Infos.Keys.CopyTo(Infos, 0)
            Return Infos
        End Get
    End Property
    Public ReadOnly Property Values() As cInfoLine()
        Get
            If Count = 0 Then Return Nothing
            Dim Infos(Count - 1) As cInfoLine
            _Infos.Values.CopyTo(Infos, 0)
            Return Infos
        End Get
    End Property
    ''' <summary>
    ''' Each line is turned to text; a stored Nothing entry gives an empty string.
    ''' </summary>
    Public ReadOnly Property ValuesStr() As String()
        Get
            If Count = 0 Then Return Nothing
            Dim tmpLS(Count - 1) As cInfoLine
            _Infos.Values.CopyTo(tmpLS, 0)
            Dim r(tmpLS.Length - 1) As String, i As Integer
            For i = 0 To tmpLS.Length - 1
                If tmpLS(i) Is Nothing Then r(i) = "" Else r(i) = tmpLS(i).ToStrX
            Next i
            tmpLS = Nothing
            Return r
        End Get
    End Property
    Private Sub Clear()
        _Name = ""
        _Infos = New Hashtable
    End Sub
    Sub New(Optional ByVal str As String = "")
        Clear()
        FromStrX(str)
    End Sub
    ''' <summary>
    ''' Returns False for Nothing or an empty InfoID. Otherwise it stores or overwrites the line and
    ''' returns True.
    ''' </summary>
    Function Add(ByVal InfLine As cInfoLine) As Boolean
        If InfLine Is Nothing Then Return False
        If InfLine.InfoID = "" Then Return False
        If _Infos Is Nothing Then _Infos = New Hashtable
        If _Infos.ContainsKey(InfLine.InfoID) Then
            _Infos(InfLine.InfoID) = InfLine
        Else
            _Infos.Add(InfLine.InfoID, InfLine)
        End If
        Return True
    End Function
    ''' <summary>
    ''' Builds a line from the ten parts and delegates, so the result is False only when the built
    ''' line has an empty InfoID.
    ''' </summary>
    Function Add(ByVal iNhom As String, ByVal iSTT As String, ByVal iState As String,
        ByVal iInfoID As String, ByVal iInfoText As String, ByVal iInfoValue As String,
        ByVal iInfoValueType As String, ByVal iGhiChu As String, ByVal iLastTime As String,
        ByVal iMoreInfo As String)
        Dim tmpInfo As New cInfoLine(iNhom, iSTT, iState, iInfoID,
            iInfoText, iInfoValue, iInfoValueType, iGhiChu, iLastTime, iMoreInfo)
        Return Add(tmpInfo)
    End Function
    Function Remove(ByVal InfoID As String) As Boolean
        If _Infos Is Nothing Then Return False
        If _Infos.ContainsKey(InfoID) = False Then Return False
        _Infos.Remove(InfoID)
        Return True
    End Function
    ReadOnly Property ContainsKey(ByVal InfoID As String) As Boolean
        Get
            If _Infos Is Nothing Then Return False
            Return _Infos.ContainsKey(InfoID)
        End Get
    End Property
    ''' <summary>
    ''' Worked example: name N with lines A and B gives N, sep, sep, A, sep, B. Line order follows
    ''' the Hashtable, not the order of insertion.
    ''' </summary>
    Function ToStrX() As String
        Dim r As String = _Name & sp_oDataRow
        Dim tmpLS() As String = ValuesStr
        If tmpLS Is Nothing Then Return r
        If tmpLS.Length = 0 Then Return r
        Dim i As Integer
        For i = 0 To tmpLS.Length - 1
            r &= sp_oDataRow & tmpLS(i)
        Next i
        Return r
    End Function
    ''' <summary>
    ''' Clears first, so even an empty input leaves no old data. An empty string returns False, and
    ''' a name alone returns True with no lines.
    ''' </summary>
    Function FromStrX(ByVal strX As String) As Boolean
        Clear()
        If strX = "" Then Return False
        Dim ArrStr() As String = Split(strX, sp_oDataRow)
        _Name = ArrStr(0)
        If ArrStr.Length <= 1 Then Return True
        Dim i As Integer, tmpInfL As cInfoLine
        ' Fields that give an empty InfoID are skipped, which drops the empty field written after
        ' the name. A later field with a repeated InfoID replaces the earlier one.
        For i = 1 To ArrStr.Length - 1
            tmpInfL = New cInfoLine(ArrStr(i))
            If tmpInfL.InfoID <> "" Then
                _Infos(tmpInfL.InfoID) = tmpInfL
            End If
        Next i
        Return True
    End Function
    ''' <summary>
    ''' Copies the entries into a StringHash with its own table, so later adds or removals here do
    ''' not show there.
    ''' </summary>
    Function ToStringHash() As StringHash
        If _Infos Is Nothing Then Return New StringHash("")
        Return New StringHash(_Infos, True)
    End Function
End Class
End Namespace
