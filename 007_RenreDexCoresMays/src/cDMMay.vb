''' <summary>
''' Holds a machine's cost norm: six numeric cost fields plus two lists of labor and fuel rows, each
''' row a semicolon-delimited string. The constructor parses a serialized string, and
''' ToChuoiDinhMucMay writes the same shape back: the six fields joined by ";", then "///", then the
''' rows joined by "\\\". Parsing sorts rows by their fifth field, with a code-list fallback. The
''' Add methods build seven-field rows with the code at index 1, which the fuel duplicate check and
''' removal depend on.
''' </summary>
Public Class cDMMay
    ''' <summary>
    ''' Internal row separator used only while joining rows; _ToChuoiDinhMucMay replaces it with
    ''' "\\\" before output.
    ''' </summary>
    Private sp_iDataRow As String = Chr(150) & Chr(159)

    Public Property NguyenGia As Double
    Public Property SoCaTrenNam As Integer
    Public Property HSThuHoi As Double
    Public Property CPKhauHao As Double
    Public Property CPSuaChua As Double
    Public Property CPKhac As Double
    Public Property ThoLais As List(Of String)
    Public Property NhienLieus As List(Of String)

    Public Sub Clear()
        NguyenGia = 0
        SoCaTrenNam = 0
        ' Resets to 1 rather than 0, unlike the other numeric fields.
        HSThuHoi = 1
        CPKhauHao = 0
        CPSuaChua = 0
        CPKhac = 0
        If ThoLais IsNot Nothing Then GC.SuppressFinalize(ThoLais) : ThoLais = Nothing
        If NhienLieus IsNot Nothing Then GC.SuppressFinalize(NhienLieus) : NhienLieus = Nothing

        ' Both lists are always recreated, so after Clear, and therefore after construction, they
        ' are empty and non-null.
        ThoLais = New List(Of String)
        NhienLieus = New List(Of String)
    End Sub

    Public Sub New(Optional ChuoiDMMay As String = "")
        _FromChuoiDinhMucMay(ChuoiDMMay)
    End Sub
    Public Function ThoLais_Add(MSTL As String, KL As Double) As Boolean
        Return _ThoLais_Add(MSTL, KL)
    End Function
    Private Function _ThoLais_Add(MSTL As String, KL As Double) As Boolean
        If MSTL.Trim = "" Then Return False

        If ThoLais Is Nothing Then ThoLais = New List(Of String)
        ' Labor codes are not checked for duplicates. Splitting this row on ";" gives seven fields
        ' ("", code, quantity, "C", "NC", "", ""), which passes the length check in parsing.
        ThoLais.Add(";" & MSTL & ";" & KL & ";" & "C;NC;;") 'chuoi bao gom so hieu ma tho lai, khoi luong, va cac thuoc tinh

        Return True
    End Function
    Public Function ThoLais_RemoveAt(index As Integer) As Boolean
        If ThoLais Is Nothing Then Return False
        ' An out-of-range index returns False instead of throwing.
        If index < 0 OrElse ThoLais.Count <= index Then Return False
        ThoLais.RemoveAt(index)

        Return True
    End Function
    Public Function NhienLieus_Add(MSNL As String, KL As Double) As Boolean
        Return _NhienLieus_Add(MSNL, KL)
    End Function
    Private Function _NhienLieus_Add(MSNL As String, KL As Double) As Boolean
        ' Stored fuel codes are upper case, so later comparisons ignore case.
        MSNL = MSNL.Trim.ToUpper
        If MSNL = "" Then Return False

        If NhienLieus Is Nothing Then NhienLieus = New List(Of String)
        Dim b_exists As Boolean = False
        Dim fields As String() = Nothing
        ' This substring test is only a prefilter. Code "C" would match every row containing
        ' ";C;", so the loop below accepts only rows whose field 1 equals the code.
        Dim fnds As List(Of String) = NhienLieus.FindAll(Function(s As String)
                                                             Return s.ToUpper.Contains(";" & MSNL & ";")
                                                         End Function)
        If fnds IsNot Nothing Then
            If fnds.Count > 0 Then
                For i As Integer = 0 To fnds.Count - 1
                    fields = Split(fnds(i), ";")
                    If fields(1).Trim.ToUpper = MSNL Then b_exists = True : Exit For
                Next
            End If
        End If

        If fnds IsNot Nothing Then GC.SuppressFinalize(fnds) : fnds = Nothing
        If fields IsNot Nothing Then GC.SuppressFinalize(fields) : fields = Nothing

        ' A duplicate code leaves the list unchanged and reports False.
        If b_exists Then Return False

        NhienLieus.Add(";" & MSNL & ";" & KL & ";" & "C;NL;;") 'chuoi bao gom so hieu ma nhien lieu, khoi luong, va cac thuoc tinh

        Return True
    End Function
    Public Function NhienLieus_Remove(MSNL As String) As Boolean
        Return _NhienLieus_Remove(MSNL)
    End Function
    Private Function _NhienLieus_Remove(MSNL As String) As Boolean
        MSNL = MSNL.Trim.ToUpper
        If MSNL = "" Then Return False
        If NhienLieus Is Nothing Then Return False
        If NhienLieus.Count = 0 Then Return False

        Dim k As Integer = -1
        Dim fields As String()
        For i As Integer = 0 To NhienLieus.Count - 1
            fields = Split(NhienLieus(i), ";")
            ' Only the first row with a matching code is removed.
            If fields(1).Trim.ToUpper = MSNL Then k = i : Exit For
        Next
        If k < 0 Then Return False

        NhienLieus.RemoveAt(k)
        Return True
    End Function
    Private Function _FromChuoiDinhMucMay(ChuoiDMMay As String) As Boolean
        Clear()
        ' Empty input or input without "///" returns False, leaving the defaults set by Clear.
        If ChuoiDMMay = "" Then Return False
        Dim inps As String() = Split(ChuoiDMMay, "///")
        If inps.Length = 1 Then Return False

        Dim Fields As String() = Split(inps(0), ";")
        ' With fewer than six fields, the numeric properties keep their defaults. CDbl parses
        ' using the current culture.
        If Fields.Length >= 6 Then 'co cac thuoc tinh
            Me.NguyenGia = CDbl(Fields(0))
            ' Going through CDbl accepts "250.0". CInt then rounds half to even, so "2.5" becomes
            ' 2.
            Me.SoCaTrenNam = CInt(CDbl(Fields(1)))
            Me.HSThuHoi = CDbl(Fields(2))
            Me.CPKhauHao = CDbl(Fields(3))
            Me.CPSuaChua = CDbl(Fields(4))
            Me.CPKhac = CDbl(Fields(5))
        End If

        If inps(1) <> "" Then 'Thanh phan dinh muc
            Fields = Split(inps(1), "\\\")

            Dim s_DutoanType As String
            Dim datas As String()
            For i As Integer = 0 To Fields.Length - 1
                datas = Split(Fields(i), ";")
                ' Rows with fewer than seven fields are dropped silently, including the empty
                ' segment produced by a leading "\\\".
                If datas.Length < 7 Then Continue For

                s_DutoanType = datas(4).Trim.ToUpper
                ' If the type field is neither NC nor NL, the code decides: Đ, D, M, X or NLP999
                ' makes the row fuel, and any other code makes it labor.
                If s_DutoanType <> "NC" And s_DutoanType <> "NL" Then
                    'thuc hien su dung cong thuc xac dinh nhien lieu
                    If ";Đ;D;M;X;NLP999;".Contains(";" & datas(1).Trim.ToUpper & ";") Then
                        s_DutoanType = "NL"
                    Else
                        s_DutoanType = "NC"
                    End If
                End If
                If s_DutoanType = "NL" Then
                    ' The original row text is kept unchanged, not rebuilt.
                    Me.NhienLieus.Add(Fields(i)) 'Nhien lieu
                Else
                    Me.ThoLais.Add(Fields(i)) 'Nhan cong
                End If
            Next
        End If
        Return True
    End Function
    Public Function GetDMsStr() As String
        Return _GetDMsStr()
    End Function
    Private Function _GetDMsStr() As String
        Dim strDutoans As String = ""

        If Not ThoLais Is Nothing Then
            If ThoLais.Count > 0 Then
                ' Labor rows come first and fuel rows after them. With no labor rows, the result
                ' begins with a separator.
                strDutoans = Join(ThoLais.ToArray(), sp_iDataRow)
            End If
        End If

        If Not NhienLieus Is Nothing Then
            If NhienLieus.Count > 0 Then
                strDutoans &= sp_iDataRow & Join(NhienLieus.ToArray(), sp_iDataRow)
            End If
        End If

        Return strDutoans
    End Function

    Public Function ToChuoiDinhMucMay() As String
        Return _ToChuoiDinhMucMay()
    End Function
    Private Function _ToChuoiDinhMucMay() As String
        ' Feeding this output back to the constructor yields the same fields and rows.
        Return NguyenGia & ";" & SoCaTrenNam & ";" & HSThuHoi & ";" & CPKhauHao & ";" & CPSuaChua & ";" & CPKhac & "///" & GetDMsStr().Replace(sp_iDataRow, "\\\")
    End Function
End Class
