' Keeps named text values in a Hashtable and stores them in a compressed file. Add, Remove and
' Item change the table. Save writes the entries as lines of name, separator and value, encodes
' them as UTF-8 and compresses them with BasePassword and a fixed suffix. Load reverses this with
' the same key and rebuilds the table through FromStr. Names are matched case-sensitively, as the
' Hashtable uses its default comparer.
Option Explicit On


Imports System.IO
Imports Zendaria.Zendaria.Compression

Namespace Zendaria.Infos
Class cInfos
    'key = Info name "Æ" & info value, 

    Private KeyValueSplitChar As String = "Æ"

    Private _Data As New Hashtable

    Public Sub New()
        _Data = New Hashtable
    End Sub

    '***************************************************************************************************************
    'Hàm kiểm tra có tồn tại trường thông tin tên byname hay không?
    '***************************************************************************************************************
    Default Public ReadOnly Property Contains(ByVal Name As String) As Boolean
        Get
            ' Add and FromStr never store a blank or whitespace-only name, so such a name reports
            ' False without a lookup.
            If Trim(Name) = "" Then Return False
            Return _Data.ContainsKey(Name)
        End Get
    End Property

    '***************************************************************************************************************
    'Hàm thêm hoặc thay đổi thông tin
    '***************************************************************************************************************
    Public Function Add(ByVal Name As String, ByVal Value As String) As Boolean
        Try
            If Trim(Name) = "" Then Return False
            ' An existing name is overwritten rather than rejected, so Add also serves as an
            ' update; only a blank name returns False.
            If _Data.ContainsKey(Name) Then
                _Data(Name) = Value
            Else
                _Data.Add(Name, Value)
            End If

            Return True
        Catch ex As Exception : EEr.Report(ex, "cInfos.Add", "") : Return False : End Try
    End Function

    '***************************************************************************************************************
    'Hàm bỏ đi thông tin có tên byname
    '***************************************************************************************************************
    Public Function Remove(ByVal Name As String) As Boolean
        Try
            If Trim(Name) = "" Then Return False
            ' Removing a name that is absent is not an error and still returns True.
            If _Data.ContainsKey(Name) Then _Data.Remove(Name)
            Return True
        Catch ex As Exception : EEr.Report(ex, "cInfos.Remove", "") : Return False : End Try
    End Function

    '***************************************************************************************************************
    'Hàm để lấy giá trị kiểu thông tin của mã thông tin bằng tên
    '***************************************************************************************************************
    Public Property Item(ByVal Name As String) As String
        Get
            ' A missing name gives Nothing, because the Hashtable indexer returns Nothing and CStr
            ' passes it through. The setter adds or replaces without the blank-name check that Add
            ' makes.
            Return CStr(_Data(Name))
        End Get
        Set(ByVal value As String)
            _Data(Name) = value
        End Set
    End Property

    '***************************************************************************************************************
    'Hàm tạo chuỗi nội dung của toàn bộ thông tin
    '***************************************************************************************************************
    Private Function ToStr() As String
        ' Entries come out in Hashtable order, not insertion order, and FromStr does not depend on
        ' order. A value with line breaks spans several lines: A set to 1 and B set to x, break, y
        ' gives the lines A-separator-1, B-separator-x, and y.
        If _Data.Count = 0 Then Return ""

        Dim ArrKey(_Data.Count - 1) As String
        _Data.Keys.CopyTo(ArrKey, 0)

        Dim Rez As String = ArrKey(0) & KeyValueSplitChar & _Data(ArrKey(0))
        If ArrKey.Length > 1 Then
            For i As Integer = 1 To ArrKey.Length - 1
                Rez += vbNewLine & ArrKey(i) & KeyValueSplitChar & _Data(ArrKey(i))
            Next
        End If

        ArrKey = Nothing

        Return Rez
    End Function

    Private Sub FromStr(ByVal str As String)
        ' The table is replaced first, so blank input leaves it empty.
        _Data = New Hashtable

        If Trim(str) <> "" Then
            Dim ArrRows As String() = Split(str, vbNewLine)

            Dim ArrRowFW As String()
            Dim LastName As String = ""
            For i As Integer = 0 To ArrRows.Length - 1
                ' The name ends at the first separator; the value keeps any later one.
                ArrRowFW = Split(ArrRows(i), KeyValueSplitChar, 2)

                If ArrRowFW.Length = 2 Then
                    LastName = ""
                    If Trim(ArrRowFW(0)) <> "" Then
                        ' A repeated name keeps its first value. LastName stays empty in that
                        ' case, so continuation lines after the repeat are dropped, as are lines
                        ' following a blank name.
                        If _Data.ContainsKey(Trim(ArrRowFW(0))) = False Then
                            LastName = Trim(ArrRowFW(0))
                            _Data.Add(LastName, ArrRowFW(1))
                        End If
                    End If
                ElseIf LastName <> "" Then
                    ' ToStr starts every entry with its name and separator, so a line without one
                    ' is the rest of a value that held a line break.
                    _Data(LastName) &= vbNewLine & ArrRows(i)
                End If
            Next

            ArrRows = Nothing
            ArrRowFW = Nothing
        End If
    End Sub

    Public Function Save(ByVal file As String) As Boolean
        Try
            Dim s As String = ToStr()
            ' An empty table is saved as a single space, so the compressed payload always has a
            ' byte. On Load that space trims to blank text in FromStr and gives an empty table.
            Dim bs As Byte() = {Asc(" ")}

            If s <> "" Then
                bs = System.Text.Encoding.UTF8.GetBytes(s)
            End If

            ' Load must decompress with this same key. An exception while compressing or writing
            ' is reported and returns False.
            bs = CompressByte(bs, BasePassword & "ess")
            IO.File.WriteAllBytes(file, bs)

            s = ""
            bs = Nothing
            Return True
        Catch ex As Exception : EEr.Report(ex, "cInfos.Save", "") : Return False : End Try
    End Function


    Public Function Load(ByVal File As String) As Boolean
        Try
            ' The table is cleared before the existence check, so a missing file returns False and
            ' leaves an empty table. If decompression returns Nothing, the result is also an empty
            ' table, yet Load returns True.
            _Data = New Hashtable
            If Not IO.File.Exists(File) Then Return False

            Dim bsi As Byte() = IO.File.ReadAllBytes(File)
            bsi = DecompressByte(bsi, BasePassword & "ess", Nothing)

            Dim _str As String = ""
            If Not bsi Is Nothing Then
                _str = System.Text.Encoding.UTF8.GetString(bsi)
            End If

            FromStr(_str)

            _str = ""
            bsi = Nothing
            Return True
        Catch ex As Exception : EEr.Report(ex, "cInfos.Load", "") : Return False : End Try
    End Function

End Class
End Namespace
