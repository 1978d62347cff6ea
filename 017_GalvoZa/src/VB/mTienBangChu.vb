''' <summary>
''' An amount in Vietnamese words, as aShare writes under the total ("Bằng chữ: ... chẵn ./."). The first commit
''' calls it and defines it nowhere. Groups of three digits are read with "trăm", "linh", "mươi", "mốt" and "lăm"
''' and the units nghìn, triệu, tỷ; the decimals are dropped. For example 1250000 gives "Một triệu hai trăm năm
''' mươi nghìn đồng".
''' </summary>
Module mTienBangChu
    Private ReadOnly ChuSo() As String = {"không", "một", "hai", "ba", "bốn", "năm", "sáu", "bảy", "tám", "chín"}
    Private ReadOnly DonVi() As String = {"", " nghìn", " triệu", " tỷ", " nghìn tỷ", " triệu tỷ"}

    Friend Function TienBangChu(ByVal SoTien As String) As String
        Dim s As String = SoTien.Trim
        Dim Am As Boolean = s.StartsWith("-")
        s = s.TrimStart("-"c).Split("."c, ","c)(0).TrimStart("0"c)
        If s = "" Then Return "Không đồng"

        Dim Nhoms As New List(Of String)
        Dim i As Integer = 0
        Do While s <> ""
            Dim k As Integer = Math.Max(0, s.Length - 3)
            Dim So As Integer = CInt(s.Substring(k))
            s = s.Substring(0, k)
            If So > 0 Then Nhoms.Insert(0, _DocBaSo(So, s <> "") & DonVi(i))
            i += 1
        Loop

        Dim kq As String = Join(Nhoms.ToArray, " ")
        If Am Then kq = "âm " & kq
        Return Char.ToUpper(kq(0)) & kq.Substring(1) & " đồng"
    End Function

    ''' <summary>
    ''' One group of three digits; DayDu reads the hundreds also when they are 0 ("không trăm"), as a group after a
    ''' higher one is read.
    ''' </summary>
    Private Function _DocBaSo(ByVal So As Integer, ByVal DayDu As Boolean) As String
        Dim Tram As Integer = So \ 100, Chuc As Integer = (So \ 10) Mod 10, DV As Integer = So Mod 10
        Dim kq As New List(Of String)
        If DayDu OrElse Tram > 0 Then kq.Add(ChuSo(Tram) & " trăm")
        If Chuc = 0 Then
            If DV > 0 AndAlso kq.Count > 0 Then kq.Add("linh")
        ElseIf Chuc = 1 Then
            kq.Add("mười")
        Else
            kq.Add(ChuSo(Chuc) & " mươi")
        End If
        If DV = 1 AndAlso Chuc > 1 Then
            kq.Add("mốt")
        ElseIf DV = 5 AndAlso Chuc > 0 Then
            kq.Add("lăm")
        ElseIf DV > 0 Then
            kq.Add(ChuSo(DV))
        End If
        Return Join(kq.ToArray, " ")
    End Function
End Module
