Imports System.IO

Namespace CuocTC
    ''' <summary>
    ''' Written for the build from its callers (the manual-transport sheets cCuocTC_1778, _DienBien, _DongThap,
    ''' _LaoCai): a rate table kept as a user-editable text file (PathData\CuocVCThuCong\Mau_*\name.txt).
    ''' Sections "[NhomHang]", "[HinhThucVC]" and "[DiaHinh]" hold tab-separated lines whose first field is the
    ''' name; the sheets split the whole line again:
    '''   [NhomHang]    name, unit, loading norm (up+down), first-distance norm, next-distance norm, step
    '''   [HinhThucVC]  name, coefficient, marker
    '''   [DiaHinh]     name, coefficient
    '''   [GiaCuoc]     goods group, distance, price (lines of one group in rising distance)
    ''' </summary>
    Friend MustInherit Class cBieuCuocTCBase
        ''' <summary>The table's lines as read (blank lines and "#" comments left out).</summary>
        Friend DataLines() As String
        Friend NhomHangs As New Hashtable
        Friend NhomHangsArr() As String
        Friend HinhThucVCs As New Hashtable
        Friend HinhThucVCsArr() As String
        Friend DiaHinhs As New Hashtable
        Friend DiaHinhsArr() As String
        Private GiaCuocs As New List(Of String())

        Friend Function Load(ByVal FileName As String) As Boolean
            Dim Lines As New List(Of String)
            Dim Nhom As New List(Of String), HT As New List(Of String), DH As New List(Of String)
            NhomHangs = New Hashtable : HinhThucVCs = New Hashtable : DiaHinhs = New Hashtable
            GiaCuocs = New List(Of String())
            Dim Section As String = ""
            For Each L As String In File.ReadAllLines(FileName, System.Text.Encoding.UTF8)
                If L.Trim = "" OrElse L.TrimStart.StartsWith("#") Then Continue For
                Lines.Add(L)
                If L.Trim.StartsWith("[") Then
                    Section = L.Trim.ToLower
                    Continue For
                End If
                Dim Key As String = L.Split(ControlChars.Tab)(0).Trim
                If Key = "" Then Continue For
                Select Case Section
                    Case "[nhomhang]"
                        If Not NhomHangs.ContainsKey(Key) Then NhomHangs.Add(Key, L) : Nhom.Add(Key)
                    Case "[hinhthucvc]"
                        If Not HinhThucVCs.ContainsKey(Key) Then HinhThucVCs.Add(Key, L) : HT.Add(Key)
                    Case "[diahinh]"
                        If Not DiaHinhs.ContainsKey(Key) Then DiaHinhs.Add(Key, L) : DH.Add(Key)
                    Case "[giacuoc]"
                        If L.Split(ControlChars.Tab).Length >= 3 Then GiaCuocs.Add(L.Split(ControlChars.Tab))
                End Select
            Next
            DataLines = Lines.ToArray
            NhomHangsArr = Nhom.ToArray
            HinhThucVCsArr = HT.ToArray
            DiaHinhsArr = DH.ToArray
            Return True
        End Function

        Friend Sub Save(ByVal FileName As String)
            If DataLines Is Nothing Then Exit Sub
            File.WriteAllLines(FileName, DataLines, System.Text.Encoding.UTF8)
        End Sub

        ''' <summary>The unit of a goods group ("" when the table has no such group).</summary>
        Default Friend ReadOnly Property Item(ByVal NhomHang As String) As String
            Get
                Return Field(NhomHangs, NhomHang, 1)
            End Get
        End Property

        ''' <summary>Field Index (0 = name) of the line Key in Table, "" when missing.</summary>
        Friend Shared Function Field(ByVal Table As Hashtable, ByVal Key As String, ByVal Index As Integer) As String
            If Table Is Nothing OrElse Key Is Nothing OrElse Not Table.ContainsKey(Key) Then Return ""
            Dim Parts() As String = CStr(Table(Key)).Split(ControlChars.Tab)
            If Index >= Parts.Length Then Return ""
            Return Parts(Index).Trim
        End Function

        ''' <summary>Field Index of the line Key in Table as a number (a decimal comma is read too).</summary>
        Friend Shared Function So(ByVal Table As Hashtable, ByVal Key As String, ByVal Index As Integer, ByVal DefaultValue As Double) As Double
            Return BrameNix.Converts.ToDbl(Field(Table, Key, Index).Replace(",", "."), DefaultValue)
        End Function

        ''' <summary>The coefficient of a transport mode (1 when the table has none).</summary>
        Friend Function HeSoHinhThucVC(ByVal HinhThucVC As String) As Double
            Return So(HinhThucVCs, HinhThucVC, 1, 1)
        End Function

        ''' <summary>The coefficient of a terrain (1 when the table has none).</summary>
        Friend Function HeSoDiaHinh(ByVal DiaHinh As String) As Double
            Return So(DiaHinhs, DiaHinh, 1, 1)
        End Function

        ''' <summary>Loading norm (up and down) of one unit of the goods group.</summary>
        Friend Function DMBocXep(ByVal NhomHang As String) As Double
            Return So(NhomHangs, NhomHang, 2, 0)
        End Function

        ''' <summary>Norm of the first distance step of one unit of the goods group.</summary>
        Friend Function DMCuLyDau(ByVal NhomHang As String) As Double
            Return So(NhomHangs, NhomHang, 3, 0)
        End Function

        ''' <summary>Norm of each further distance step of one unit of the goods group.</summary>
        Friend Function DMCuLyTiep(ByVal NhomHang As String) As Double
            Return So(NhomHangs, NhomHang, 4, 0)
        End Function

        ''' <summary>Length of a distance step in m (10 when the table gives none).</summary>
        Friend Function BuocCuLy(ByVal NhomHang As String) As Double
            Dim B As Double = So(NhomHangs, NhomHang, 5, 10)
            If B <= 0 Then B = 10
            Return B
        End Function

        ''' <summary>
        ''' Number of further steps after the first for a distance CuLy (m): every started step counts when
        ''' RoundUp, else the exact fraction.
        ''' </summary>
        Friend Function SoBuocTiep(ByVal NhomHang As String, ByVal CuLy As Double, Optional ByVal RoundUp As Boolean = True) As Double
            Dim B As Double = BuocCuLy(NhomHang)
            Dim n As Double = Math.Max(CuLy - B, 0) / B
            If RoundUp Then n = Math.Ceiling(Math.Round(n, 9))
            Return n
        End Function

        ''' <summary>
        ''' Norm to carry one unit of the group CuLy (m): loading (when CoBocXep), plus the first step when
        ''' CuLy > 0, plus the further steps.
        ''' </summary>
        Friend Function DinhMuc(ByVal NhomHang As String, ByVal CuLy As Double, Optional ByVal CoBocXep As Boolean = True, Optional ByVal RoundUp As Boolean = True) As Double
            If Not NhomHangs.ContainsKey(NhomHang) Then Return 0
            Dim DM As Double = 0
            If CoBocXep Then DM = DMBocXep(NhomHang)
            If CuLy > 0 Then DM += DMCuLyDau(NhomHang) + SoBuocTiep(NhomHang, CuLy, RoundUp) * DMCuLyTiep(NhomHang)
            Return DM
        End Function

        ''' <summary>
        ''' Price of the goods group for the distance CuLy from the [GiaCuoc] lines: the price of the nearest
        ''' distance below (Can_Duoi) or above (Can_Tren), or linear between the two (TuyenTinh); up to the first
        ''' distance the first price, beyond the last the last price; 0 for a group without lines or no distance.
        ''' </summary>
        Friend Function GiaCuoc(ByVal NhomHang As String, ByVal CuLy As Double, ByVal PPNoiSuy As BrameNix.mEnums.PPNoiSuyEnum) As Double
            Dim X As New List(Of Double), Y As New List(Of Double)
            For Each P() As String In GiaCuocs
                If String.Compare(P(0).Trim, NhomHang.Trim, True) <> 0 Then Continue For
                X.Add(BrameNix.Converts.ToDbl(P(1).Trim.Replace(",", "."), 0))
                Y.Add(BrameNix.Converts.ToDbl(P(2).Trim.Replace(",", "."), 0))
            Next
            If X.Count = 0 OrElse CuLy <= 0 Then Return 0
            If CuLy <= X(0) Then Return Y(0)
            If CuLy >= X(X.Count - 1) Then Return Y(X.Count - 1)
            For i As Integer = 1 To X.Count - 1
                If CuLy <= X(i) Then
                    Select Case PPNoiSuy
                        Case BrameNix.mEnums.PPNoiSuyEnum.Can_Duoi
                            Return If(CuLy = X(i), Y(i), Y(i - 1))
                        Case BrameNix.mEnums.PPNoiSuyEnum.Can_Tren
                            Return Y(i)
                        Case Else
                            Return Y(i - 1) + (Y(i) - Y(i - 1)) * (CuLy - X(i - 1)) / (X(i) - X(i - 1))
                    End Select
                End If
            Next
            Return Y(X.Count - 1)
        End Function
    End Class

    Friend Class cBieuCuocTC_1778
        Inherits cBieuCuocTCBase
    End Class

    Friend Class cBieuCuocTC_DienBien
        Inherits cBieuCuocTCBase
    End Class

    Friend Class cBieuCuocTC_DongThap
        Inherits cBieuCuocTCBase
    End Class

    Friend Class cBieuCuocTC_LaoCai
        Inherits cBieuCuocTCBase
    End Class
End Namespace
