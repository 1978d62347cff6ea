' Holds small record types that travel as delimited text. A cInfoLine packs ten string fields
' joined by sp_iDataRow, and a cInfoTable keeps such lines in a Hashtable keyed by InfoID and
' writes itself as its Name followed by the serialized lines joined by sp_oDataRow. A cVatTu
' likewise round-trips eleven fields through sp_iDataRow text or loads them from a DataRow, and
' can turn itself into a cHP, folding its packed Infos text in as extra properties. The line
' parsers accept a record only when the split gives the exact field count, so a value that
' contains the separator in use makes its whole record load blank or unset.
Imports BrameNix
Public Class cInfoLine
    '-- Mã Loại Thông tin: Chi tiết, Trên bảng, ...
    Public Property Nhom As String
    Public Property STT As String
    '-- Không có ý nghĩa, C (Chọn) hay B (Bỏ)
    Public Property State As String
    '-- Mã để mình dựa vào để xác định tên của Info
    Public Property InfoID As String
    '-- Tên Field trong bảng Thông tin
    Public Property InfoText As String
    '-- Giá trị Thông tin
    Public Property InfoValue As String
    '-- Kiểu giá trị thông tin: Chữ , số, ngày tháng, Logic (True, False)
    Public Property InfoValueType As String
    '-- Ghi Chú nếu có, thêm thông tin để dùng sau này
    Public Property GhiChu As String
    '-- Thời gian Cập nhật
    Public Property LastTime As String
    'For More Info
    Public Property MoreInfo As String
    ''' <summary>
    ''' Resets every field to an empty string, so a line built from bad text reads as blank rather
    ''' than Nothing; the text constructor calls it before any early exit.
    ''' </summary>
    Private Sub Clear()
        Nhom = ""
        STT = ""
        State = ""
        InfoID = ""
        InfoText = ""
        InfoValue = ""
        InfoValueType = ""
        GhiChu = ""
        LastTime = ""
        MoreInfo = ""
    End Sub
    Sub New(Optional ByVal Str As String = "")
        Clear()
        If Str = "" Then Exit Sub
        Dim tmp As String() = Split(Str, sp_iDataRow)
        ' Text that does not split into exactly ten pieces is rejected as a whole and leaves the
        ' blank line from Clear. For example, a value holding sp_iDataRow gives eleven pieces, so
        ' the line, including its InfoID, stays empty.
        If tmp.Length <> 10 Then Exit Sub
        ' Piece order must match ToStrX, which writes the same ten fields in the same sequence, so
        ' cInfoLine(x.ToStrX) rebuilds x when no field contains the separator.
        Nhom = tmp(0)
        STT = tmp(1)
        State = tmp(2)
        InfoID = tmp(3)
        InfoText = tmp(4)
        InfoValue = tmp(5)
        InfoValueType = tmp(6)
        GhiChu = tmp(7)
        LastTime = tmp(8)
        MoreInfo = tmp(9)
    End Sub
    ''' <summary>
    ''' Takes the values as given, without Clear, so a Nothing argument stays Nothing; ToStrX then
    ''' concatenates it as an empty piece.
    ''' </summary>
    Sub New(ByVal iNhom As String, ByVal iSTT As String, ByVal iState As String, ByVal iInfoID As String, ByVal iInfoText As String, _
            ByVal iInfoValue As String, ByVal iInfoValueType As String, ByVal iGhiChu As String, ByVal iLastTime As String, _
            ByVal iMoreInfo As String)
        Nhom = iNhom
        STT = iSTT
        State = iState
        InfoID = iInfoID
        InfoText = iInfoText
        InfoValue = iInfoValue
        InfoValueType = iInfoValueType
        GhiChu = iGhiChu
        LastTime = iLastTime
        MoreInfo = iMoreInfo
    End Sub
    Public Function ToStrX() As String
        Return Nhom & sp_iDataRow & STT & sp_iDataRow & State & sp_iDataRow & InfoID & sp_iDataRow & InfoText & sp_iDataRow & InfoValue & sp_iDataRow & InfoValueType & sp_iDataRow & GhiChu & sp_iDataRow & LastTime & sp_iDataRow & MoreInfo
    End Function
    ''' <summary>
    ''' Returns eight values. It leaves out Nhom, STT and InfoValueType and puts the caller's
    ''' iRowIndex in the sixth slot, between GhiChu and LastTime.
    ''' </summary>
    Public Function ToArr(Optional ByVal iRowIndex As Integer = 0) As Object()
        Return {State, InfoID, InfoText, InfoValue, GhiChu, iRowIndex, LastTime, MoreInfo}
    End Function
End Class
''' <summary>
''' Keeps cInfoLine objects in a Hashtable under their InfoID; the indexers and Add replace an
''' existing key rather than failing.
''' </summary>
Public Class cInfoTable
    Public Property Name As String
    Public Property Infos As Hashtable


    'Get Info
    Default Public Property Info(ByVal InfoID As String) As cInfoLine
        Get
            If Me._Infos Is Nothing Then Return Nothing
            If Me._Infos.ContainsKey(InfoID) = False Then Return Nothing
            Return Me._Infos(InfoID)
        End Get
        Set(ByVal value As cInfoLine)
            ' The key comes from the argument, not from value.InfoID, and Nothing may be stored.
            ' After a ToStrX/FromStrX round trip, such an entry is re-keyed by its own InfoID or,
            ' if it was Nothing, dropped.
            If Me._Infos Is Nothing Then Me._Infos = New Hashtable
            If Me._Infos.ContainsKey(InfoID) = True Then
                Me._Infos(InfoID) = value
            Else
                Me._Infos.Add(InfoID, value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Text view of one entry. The getter tells a missing key (Nothing) apart from a stored Nothing
    ''' line (empty string). The setter parses the text, so malformed text stores a blank cInfoLine
    ''' under the key instead of failing.
    ''' </summary>
    Public Property InfoStr(ByVal InfoID As String) As String
        Get
            If Me._Infos Is Nothing Then Return Nothing
            If Me._Infos.ContainsKey(InfoID) = False Then Return Nothing
            Dim tmp As cInfoLine = Me._Infos(InfoID)
            If tmp Is Nothing Then Return ""
            Return tmp.ToStrX
        End Get
        Set(ByVal value As String)
            If Me._Infos Is Nothing Then Me._Infos = New Hashtable
            Dim it As New cInfoLine(value)
            If Me._Infos.ContainsKey(InfoID) = True Then
                Me._Infos(InfoID) = it
            Else
                Me._Infos.Add(InfoID, it)
            End If
        End Set
    End Property
    Public ReadOnly Property Count As Integer
        Get
            If Me._Infos Is Nothing Then
                Return 0
            Else
                Return Me._Infos.Count
            End If
        End Get
    End Property
    Public ReadOnly Property Keys As String()
        Get
            ' Returns Nothing, not an empty array, when the table is empty, so callers must test
            ' for Nothing before iterating; Values and ValuesStr behave the same way.
            If Me.Count = 0 Then Return Nothing
            Dim tmp(Me.Count - 1) As String
            Me._Infos.Keys.CopyTo(tmp, 0)
            Return tmp
        End Get
    End Property
    Public ReadOnly Property Values As cInfoLine()
        Get
            If Me.Count = 0 Then Return Nothing
            Dim tmp(Me.Count - 1) As cInfoLine
            ' Order follows the Hashtable's enumeration, not the order in which lines were added.
            Me._Infos.Values.CopyTo(tmp, 0)
            Return tmp
        End Get
    End Property
    Public ReadOnly Property ValuesStr As String()
        Get
            If Me.Count = 0 Then Return Nothing
            Dim tmpIt(Me.Count - 1) As cInfoLine
            Me._Infos.Values.CopyTo(tmpIt, 0)
            Dim tmp(tmpIt.Length - 1) As String
            For i As Integer = 0 To tmpIt.Length - 1
                ' A stored Nothing line becomes an empty string so the array keeps one slot per
                ' entry; ToStrX then writes an empty piece that FromStrX skips.
                If tmpIt(i) Is Nothing Then tmp(i) = "" Else tmp(i) = tmpIt(i).ToStrX
            Next
            tmpIt = Nothing
            Return tmp
        End Get
    End Property
    ''' <summary>
    ''' Leaves an empty name and an empty, non-null Hashtable. FromStrX calls it first, so loading
    ''' always discards the previous content, even when the text is empty.
    ''' </summary>
    Private Sub Clear()
        Me._Name = ""
        Me._Infos = New Hashtable
    End Sub
    ''' <summary>
    ''' Empty text yields an empty table; the False that FromStrX returns for that case is ignored
    ''' here.
    ''' </summary>
    Sub New(Optional ByVal str As String = "")
        Clear()
        FromStrX(str)
    End Sub
    ''' <summary>
    ''' Rejects a Nothing line or one with an empty InfoID by returning False; otherwise it stores
    ''' the line under its InfoID, replacing any line already there.
    ''' </summary>
    Public Function Add(ByVal InfLine As cInfoLine) As Boolean
        If InfLine Is Nothing Then Return False
        If InfLine.InfoID = "" Then Return False
        If Me._Infos Is Nothing Then Me._Infos = New Hashtable
        If Me._Infos.ContainsKey(InfLine.InfoID) Then
            Me._Infos(InfLine.InfoID) = InfLine
        Else
            Me._Infos.Add(InfLine.InfoID, InfLine)
        End If
        Return True
    End Function
    Public Function Add(ByVal iNhom As String, ByVal iSTT As String, ByVal iState As String, ByVal iInfoID As String, ByVal iInfoText As String, _
            ByVal iInfoValue As String, ByVal iInfoValueType As String, ByVal iGhiChu As String, ByVal iLastTime As String, _
            ByVal iMoreInfo As String)
        Dim it As New cInfoLine(iNhom, iSTT, iState, iInfoID, iInfoText, iInfoValue, iInfoValueType, iGhiChu, iLastTime, iMoreInfo)
        Return Me.Add(it)
    End Function
    ''' <summary>
    ''' Returns False when the key is absent, so callers can tell whether anything was removed.
    ''' </summary>
    Public Function Remove(ByVal InfoID As String) As Boolean
        If Me._Infos Is Nothing Then Return False
        If Me._Infos.ContainsKey(InfoID) = False Then Return False
        Me._Infos.Remove(InfoID)
        Return True
    End Function
    Public ReadOnly Property ContainsKey(ByVal InfoID As String) As Boolean
        Get
            If Me._Infos Is Nothing Then Return False
            Return Me._Infos.ContainsKey(InfoID)
        End Get
    End Property
    ''' <summary>
    ''' Writes the name, then sp_oDataRow, then each line prefixed by another sp_oDataRow. With name
    ''' T, lines A and B, and | as the separator, the result is T||A|B, and an empty table gives T|.
    ''' Line text must not contain sp_oDataRow, or FromStrX will split it into wrong pieces.
    ''' </summary>
    Public Function ToStrX() As String
        Dim tmp As String = Me._Name & sp_oDataRow
        Dim tmp1() As String = Me.ValuesStr
        If tmp1 Is Nothing Then
            Return tmp
        Else
            If tmp1.Length = 0 Then Return tmp
            For i As Integer = 0 To tmp1.Length - 1
                tmp = tmp & sp_oDataRow & tmp1(i)
            Next
            Return tmp
        End If
    End Function
    ''' <summary>
    ''' Returns False only for empty text, and only after clearing; otherwise it returns True even
    ''' when no line parsed. The first piece is always taken as the name.
    ''' </summary>
    Public Function FromStrX(ByVal strX As String) As Boolean
        Me.Clear()
        If strX = "" Then Return False
        Dim t() As String = Split(strX, sp_oDataRow)
        Me._Name = t(0)
        If t.Length > 1 Then
            Dim it As cInfoLine
            ' The empty piece produced by the double separator after the name parses to an InfoID
            ' of "" and is skipped here, as is any malformed line. A later line with the same InfoID
            ' replaces the earlier one.
            For i As Integer = 1 To t.Length - 1
                it = New cInfoLine(t(i))
                If it.InfoID <> "" Then
                    Me._Infos(it.InfoID) = it
                End If
            Next
        End If
        Return True
    End Function

End Class
''' <summary>
''' Plain holder whose fields are all strings, prices included, with no parsing, checking or
''' serialization of its own.
''' </summary>
Public Class CongViec
    Public State As String
    Public MSCV As String
    Public TenCV As String
    Public DVTinh As String
    Public DGVL As String
    Public DGVLp As String 'Lương phụ vật liệu
    Public DGNC As String
    Public DGM As String
    Public LastTime As String
    Public MoreInfo As String
    Public TenDG As String
    Public Sub New()

    End Sub
End Class
''' <summary>
''' Eleven fields travel in the sp_iDataRow text. _DMKhac and _TenDonGia are not part of ToStrX
''' output and are lost on a text round trip; ToHP passes both on.
''' </summary>
Public Class cVatTu
    Private _State As String
    Private _MSVT As String
    Private _MSDM As String
    Private _TenVT As String
    Private _DVTinh As String
    Private _LoaiHP As String
    Private _GiaGoc As String
    Private _VTGroup As String '     -- Nhóm vật tư
    Private _Infos As String '         -- Thông tin phụ, thuộc tính bên trong
    Private _LastTime As String
    Private _MoreInfo As String
    Private _DMKhac As String
    Private _TenDonGia As String
    Public Property State As String
        Get
            Return Me._State
        End Get
        Set(ByVal Value As String)
            Me._State = Value
        End Set
    End Property
    Public Property MSVT As String
        Get
            Return Me._MSVT
        End Get
        Set(ByVal Value As String)
            Me._MSVT = Value
        End Set
    End Property
    Public Property MSDM As String
        Get
            Return Me._MSDM
        End Get
        Set(ByVal Value As String)
            Me._MSDM = Value
        End Set
    End Property
    Public Property TenVT As String
        Get
            Return Me._TenVT
        End Get
        Set(ByVal Value As String)
            Me._TenVT = Value
        End Set
    End Property
    Public Property DVTinh As String
        Get
            Return Me._DVTinh
        End Get
        Set(ByVal Value As String)
            Me._DVTinh = Value
        End Set
    End Property
    Public Property LoaiHP As String
        Get
            Return Me._LoaiHP
        End Get
        Set(ByVal Value As String)
            Me._LoaiHP = Value
        End Set
    End Property
    Public Property GiaGoc As String
        Get
            Return Me._GiaGoc
        End Get
        Set(ByVal Value As String)
            Me._GiaGoc = Value
        End Set
    End Property
    Public Property VTGroup As String
        Get
            Return Me._VTGroup
        End Get
        Set(ByVal Value As String)
            Me._VTGroup = Value
        End Set
    End Property
    Public Property Infos As String 'Property Info an additional Info here
        Get
            Return Me._Infos
        End Get
        Set(ByVal Value As String)
            Me._Infos = Value
        End Set
    End Property
    Public Property LastTime As String
        Get
            Return Me._LastTime
        End Get
        Set(ByVal Value As String)
            Me._LastTime = Value
        End Set
    End Property
    Public Property MoreInfo As String
        Get
            Return Me._MoreInfo
        End Get
        Set(ByVal Value As String)
            Me._MoreInfo = Value
        End Set
    End Property
    Public Property TenDG As String
        Get
            Return Me._TenDonGia
        End Get
        Set(ByVal Value As String)
            Me._TenDonGia = Value
        End Set
    End Property
    ''' <summary>
    ''' Return Info as A StringHash Object
    ''' </summary>
    Public Property InfosStringHash As MiraLio.EtaData.StringHash
        Get
            ' Builds a fresh StringHash from the text on every get, so edits to the returned
            ' object are kept only if it is assigned back through the setter.
            Return New MiraLio.EtaData.StringHash(Me._Infos)
        End Get
        Set(ByVal Value As MiraLio.EtaData.StringHash)
            ' Stores the hash's text form; assigning Nothing fails here because ToStrX is called
            ' on the value.
            Me._Infos = Value.ToStrX
        End Set
    End Property
    ''' <summary>
    ''' Reads the eleven columns by name, so each must exist in the row's table; appending "" turns
    ''' DBNull cells into empty strings. A Nothing row leaves every field Nothing.
    ''' </summary>
    Sub New(ByVal r As DataRow, ByVal tenDG As String)
        If r Is Nothing Then Exit Sub
        Me._State = (r("State") & "")
        Me._MSVT = (r("MSVT") & "")
        Me._MSDM = (r("MSDM") & "")
        Me._TenVT = (r("TenVT") & "")
        Me._DVTinh = (r("DVTinh") & "")
        Me._LoaiHP = (r("LoaiHP") & "")
        Me._GiaGoc = (r("GiaGoc") & "")
        Me._VTGroup = (r("VTGroup") & "")
        Me._Infos = (r("Infos") & "")
        Me._LastTime = (r("LastTime") & "")
        Me._MoreInfo = (r("MoreInfo") & "")
        Me._TenDonGia = tenDG
    End Sub
    Sub New(Optional ByVal VTStr As String = "")
        ' Text that is empty or does not split into exactly eleven pieces leaves every field
        ' Nothing rather than empty.
        If VTStr = "" Then Exit Sub
        Dim tmp() As String = Split(VTStr, sp_iDataRow)
        If tmp.Length = 11 Then
            Me._State = tmp(0)
            Me._MSVT = tmp(1)
            Me._MSDM = tmp(2)
            Me._TenVT = tmp(3)
            Me._DVTinh = tmp(4)
            Me._LoaiHP = tmp(5)
            Me._GiaGoc = tmp(6)
            Me._VTGroup = tmp(7)
            Me._Infos = tmp(8)
            Me._LastTime = tmp(9)
            Me._MoreInfo = tmp(10)
            ' Only for the code ZM999, and only on this text path, the parsed unit is replaced by
            ' a fixed one-character value, so that item's stored unit is not kept.
            If Me._MSVT = "ZM999" Then Me._DVTinh = Convert.ToChar(37)
        End If
    End Sub
    ''' <summary>
    ''' Assigns the eleven serialized fields as given; TenDonGia stays unset here.
    ''' </summary>
    Sub New(ByVal zState As String, ByVal zMSVT As String, ByVal zMSDM As String, ByVal zTenVT As String, ByVal zDVTinh As String, ByVal zLoaiHP As String, ByVal zGiaGoc As String, ByVal zVTGroup As String, ByVal zInfos As String, ByVal zLastTime As String, ByVal zMoreInfo As String)
        Me._State = zState
        Me._MSVT = zMSVT
        Me._MSDM = zMSDM
        Me._TenVT = zTenVT
        Me._DVTinh = zDVTinh
        Me._LoaiHP = zLoaiHP
        Me._GiaGoc = zGiaGoc
        Me._VTGroup = zVTGroup
        Me._Infos = zInfos
        Me._LastTime = zLastTime
        Me._MoreInfo = zMoreInfo
    End Sub
    Public Function ToStrX() As String
        ' In Visual Basic a Nothing string compares equal to "", so an item with no code (for
        ' example one from rejected text) serializes to empty text instead of eleven pieces.
        If Me.MSVT = "" Then Return ""
        Return Me._State & sp_iDataRow & Me._MSVT & sp_iDataRow & Me._MSDM & sp_iDataRow & Me._TenVT & sp_iDataRow & Me._DVTinh & sp_iDataRow & Me._LoaiHP & _
            sp_iDataRow & Me._GiaGoc & sp_iDataRow & Me._VTGroup & sp_iDataRow & _
            Me._Infos & sp_iDataRow & Me._LastTime & sp_iDataRow & Me._MoreInfo
    End Function
    ''' <summary>
    ''' Builds a cHP from this item's fields, passing KL through, the GiaGoc text converted by
    ''' Converts.ToDbl in three argument positions, and a fixed "C" argument. Returns Nothing when
    ''' the item has no code.
    ''' </summary>
    Public Function ToHP(Optional ByVal KL As Double = 0) As cHP
        If Me._MSVT = "" Then Return Nothing
        Dim tmp As New cHP(Me._State, Me._MSVT, Me._MSDM, Me._TenVT, Me._DVTinh, KL, Converts.ToDbl(Me._GiaGoc), _
                           Converts.ToDbl(Me._GiaGoc), Converts.ToDbl(Me._GiaGoc), Me._LoaiHP, "C", Me._LastTime, _
                           Me._MoreInfo, Me._DMKhac, Me._TenDonGia)
        ' Merges Infos keys into the new cHP's Properties only where a key is absent, so existing
        ' properties win. Example: Properties {A=1} and Infos {A=2, B=3} give {A=1, B=3}.
        If Not Me._Infos Is Nothing Then
            Dim SH_Info As MiraLio.EtaData.StringHash = Me.InfosStringHash
            If SH_Info.Count > 0 Then
                Dim SH_Properties As MiraLio.EtaData.StringHash = tmp.Properties
                ' A Nothing Properties is replaced by a new hash so the merge has a target; it is
                ' assigned back after the loop so the cHP holds the merged result.
                If SH_Properties Is Nothing Then SH_Properties = New MiraLio.EtaData.StringHash
                For Each k As String In SH_Info.Keys
                    If SH_Properties.ContainsKey(k) = False Then SH_Properties.Add(k, SH_Info.Item(k))
                Next
                tmp.Properties = SH_Properties
            End If
        End If
        Return tmp
    End Function
End Class
