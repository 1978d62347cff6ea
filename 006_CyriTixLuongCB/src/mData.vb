Imports System.IO
Imports System.Net
Imports System.ComponentModel
Imports System.Text
Imports FenveVia
Imports BrameNix.ConstDefinition
Imports BrameNix.ZentaLio
Imports CyriTix.LuongCB.EEr

''' <summary>
''' Keeps the regional wage rows in memory as the list all, backed by an encoded local file and
''' refreshed from an online service.
''' </summary>
Module mData
    Private dataFile As String
    Private _UpdateFromCloud_Count As Integer
    Private all As List(Of String) ' các dòng phân tách bằng ¦

    ''' <summary>
    ''' Zero until the file has been loaded, and zero when it held no rows.
    ''' </summary>
    Friend ReadOnly Property Count As Integer
        Get
            If all Is Nothing Then Return 0
            Return all.Count
        End Get
    End Property

    Friend Function UpdateFromCloud(Optional ByVal IfNotYet As Boolean = False) As Boolean
        Return _UpdateFromCloud(IfNotYet)
    End Function
    Friend Function UpdateFile(ByVal s As String) As Boolean
        Return _UpdateFile(s)
    End Function
    Friend Function GetList(ByVal xTinhTPUni As String) As List(Of String)
        Return _GetList(xTinhTPUni)
    End Function


#Region "Load file"
    Private Sub _StartInits()
        dataFile = PathData() & "luongcbs.dat"
        all = New List(Of String)
    End Sub
    ''' <summary>
    ''' Adds the file's records to all without clearing it first. Callers only load when Count is 0
    ''' and after _StartInits, so rows are not doubled.
    ''' </summary>
    Private Function _Load() As Boolean
        Try
            If dataFile = "" Then _StartInits()

            If Not File.Exists(dataFile) Then Return False

            Dim b() As Byte = File.ReadAllBytes(dataFile)
            b = _DeCrypt(b)
            Dim str As String = System.Text.Encoding.UTF8.GetString(b)
            ' In the file, records are separated by ¥. Filter drops pieces without ¦, such as an
            ' empty piece when the file ends with a separator.
            Dim arr() As String = Split(str, "¥")
            arr = Filter(arr, "¦", True, CompareMethod.Text) ' để chắc chắn
            If arr IsNot Nothing AndAlso arr.Length > 0 Then all.AddRange(arr)

            SuppressFinalize(arr)
            SuppressFinalize(b)
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "")
            Return False
        End Try
    End Function
#End Region

#Region "UpdateFromCloud"
    ''' <summary>
    ''' Returns True as soon as the download has started. The rows are merged later, in
    ''' WC_DownloadStringCompleted.
    ''' </summary>
    Private Function _UpdateFromCloud(Optional ByVal IfNotYet As Boolean = False) As Boolean
        Try
            ' With IfNotYet set, nothing is requested once any download has completed in this
            ' session.
            If IfNotYet AndAlso _UpdateFromCloud_Count > 0 Then Return False
            Dim c As Integer = Count
            If c = 0 Then
                _StartInits()
                _Load()
            End If

            _Start_UpdateFromCloud()

            Return True
        Catch ex As Exception
            mEEr.Report(ex, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unlike cloud rows, this line is appended as given, with no match on province and name, and
    ''' the whole list is then saved.
    ''' </summary>
    Private Function _UpdateFile(ByVal line As String) As Boolean
        Try
            Dim c As Integer = Count
            If c = 0 Then
                _StartInits()
                _Load()
            End If
            all.Add(line)

            _Save()

            Return True
        Catch ex As Exception
            mEEr.Report(ex, "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The payload is Base64 of gzip-compressed UTF-8 text with one record per line. This differs
    ''' from the ¥ separator used in the file.
    ''' </summary>
    Private Function _UpdateFromCloudStr(ByVal s As String) As Boolean
        Try
            If s = "" Then Return False ' không có dữ liệu
            Dim b() As Byte = Convert.FromBase64String(s)
            b = GZip.mGZip.UnZIP(b)
            s = Encoding.UTF8.GetString(b)
            SuppressFinalize(b)

            Dim lines() As String = Split(s, vbNewLine)
            lines = Filter(lines, "¦", True, CompareMethod.Text)
            If lines Is Nothing OrElse lines.Length = 0 Then Return False

            Dim newLine As Integer = 0
            For i As Integer = 0 To lines.Length - 1
                If _UpdateCloudStrLine(lines(i)) Then newLine += 1
            Next
            ' newLine counts accepted lines, not real changes, so any valid line triggers a save.
            If newLine > 0 Then _Save()
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "")
            Return False
        End Try
    End Function

    Private Function _UpdateCloudStrLine(ByVal line As String) As Boolean
        ' có thể 1 dòng hoặc nhiều dòng, lưu vào list
        ' data lưu mỗi dòng là xTinh¦xTen¦dtSoTien¦dtUpdate (? lưu thế này cho fast)
        ' so sánh line mới đến và line trong file, nếu cùng đặc tính thì ghi đè, không lại cứ add tiếp record.
        ' Return True nếu có update (1 dòng mới/ghi đè 1 dòng là True)
        Dim arr() As String ' KH ở đây
        If line = "" Then Return False ' line trống

        arr = Split(line, "¦")
        If arr.Length < 4 Then Return False ' ít hơn 4 trg không phải 1 line

        Dim iTinh As String = arr(0).Trim
        Dim iTen As String = arr(1).Trim

        Dim i As Integer = -1

        If Count > 0 Then
            ' The key is the first two fields, compared without regard to case. Only the first
            ' matching row is replaced.
            i = all.FindIndex(Function(X As String) X.ToLower.StartsWith((iTinh & "¦" & iTen & "¦").ToLower))
        End If

        If i >= 0 Then
            all(i) = line ' replace
        Else
            all.Add(line)
        End If

        ' True for every line with at least four fields, whether it was added or replaced an
        ' existing row.
        Return True ' update 1 dòng thành công
    End Function

    Private Function LastUpdateTime() As String
        '  Restore lần cuối update vào lúc nào. Nếu file rỗng => return 20001231235959
        Dim tRet As String = "20001231235959"
        If Count = 0 Then Return tRet

        Dim arr() As String
        For Each line As String In all
            If line <> "" Then
                arr = Split(line, "¦")
                ' Timestamps are 14 digits, so comparing them as strings gives the same order as
                ' comparing them as times. Fields of any other length are ignored.
                If arr.Length > 3 AndAlso arr(arr.Length - 1).Length = 14 AndAlso arr(arr.Length - 1) > tRet Then
                    tRet = arr(arr.Length - 1)
                End If
            End If
        Next

        Return tRet
    End Function

    Private Function _Save() As Boolean
        Try
            If dataFile = "" Then _StartInits()
            ' An empty list returns here, so an empty list never overwrites the file.
            If Count = 0 Then Return False

            Dim b() As Byte = Encoding.UTF8.GetBytes(Join(all.ToArray, "¥"))
            b = _EnCrypt(b)

            File.WriteAllBytes(dataFile, b)
            SuppressFinalize(b)
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "")
            Return False
        End Try
    End Function

    Private Function _EnCrypt(ByVal b() As Byte) As Byte()
        ' ghi chú: khi có mã mã hoá (trong quá trình dev file liên tục thay đổi cấu trúc), thì mã hoá lại 
        ' mã mã hoá: đổi chỗ byte đầu tiên với byte ở vị trí (độ dài - 1) mod 19
        Dim inx As Integer = (b.Length - 1) Mod 19
        ' Swapping twice restores the data, which is why _DeCrypt just calls this. For 40 bytes,
        ' inx = 39 Mod 19 = 1, so bytes 0 and 1 swap. For 1 byte, inx = 0 and nothing changes.
        Dim f As Byte = b(0)
        Dim l As Byte = b(inx)
        b(0) = l
        b(inx) = f

        Return b
    End Function

    Private Function _DeCrypt(ByVal b() As Byte) As Byte()
        ' chỉ đơn giản là đổi chỗ cho nhau, mã mã hoá tương tự
        Return _EnCrypt(b)
    End Function

    ''' <summary>
    ''' Rows starting with "chung¦" come first, sorted, followed by the sorted rows for the given
    ''' province. Both prefixes are matched without regard to case.
    ''' </summary>
    Private Function _GetList(ByVal xTinhTPUni As String) As List(Of String)
        Dim xTinh As String = xTinhTPUni

        Dim ret As New List(Of String)
        ' tách tỉnh ra, sau đó add vào ret đầu tiên là "chung¦....", tiếp đến ret là tỉnh/TP thuộc xTinh
        Dim c As Integer = Count
        If c = 0 Then
            _StartInits()
            _Load()

            c = Count
            If c = 0 Then Return ret
        End If

        Dim tmp As List(Of String) = all.FindAll(Function(X As String) X.ToLower.StartsWith("chung¦"))
        ' có thể sau lần đầu mà file bị rỗng ==> thôi khỏi mất công, trả về rỗng luôn
        If tmp IsNot Nothing AndAlso tmp.Count > 0 Then
            tmp.Sort()
            ret.AddRange(tmp)
        End If

        tmp = all.FindAll(Function(X As String) X.ToLower.StartsWith(xTinh.ToLower & "¦"))
        If tmp IsNot Nothing AndAlso tmp.Count > 0 Then
            tmp.Sort()
            ret.AddRange(tmp)
        End If

        Return ret
    End Function

#Region "WC"
    Private WithEvents WC As WebClient
    Private Sub _Start_UpdateFromCloud()
        If WC Is Nothing Then WC = New WebClient
        ' Only one request is in flight at a time. A call made while one is busy is dropped.
        If WC.IsBusy Then Return

        Dim iFrom As String = LastUpdateTime()

        ' arg carries the newest timestamp held locally, or the default value when there are no
        ' rows.
        Dim URL As String = DataETAvn & "getData/luongcbs?arg=" & iFrom
        WC.DownloadStringAsync(New Uri(URL))
    End Sub

    Private Sub WC_DownloadStringCompleted(ByVal sender As Object, ByVal e As System.Net.DownloadStringCompletedEventArgs) Handles WC.DownloadStringCompleted
        Try
            If e.Cancelled Then Return
            If e.Error IsNot Nothing Then Return ' Có lỗi

            Dim s As String = e.Result
            If s = "" Then Return
            ' If the body is wrapped in double quotes, they are stripped before Base64 decoding.
            If s.Length > 2 AndAlso s(0) = """" AndAlso s(s.Length - 1) = """" Then
                s = s.Substring(1, s.Length - 2)
            End If

            _UpdateFromCloudStr(s)

            ' This counts only downloads that completed without error or cancel, even if the
            ' payload held no usable rows.
            _UpdateFromCloud_Count += 1

        Catch ex As Exception
            mEEr.Report(ex, "")
        End Try
    End Sub
#End Region

#End Region

End Module
