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

        Friend Function Load(ByVal FileName As String) As Boolean
            Dim Lines As New List(Of String)
            Dim Nhom As New List(Of String), HT As New List(Of String), DH As New List(Of String)
            NhomHangs = New Hashtable : HinhThucVCs = New Hashtable : DiaHinhs = New Hashtable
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

        ''' <summary>
        ''' Labour norm to carry one unit of the group CuLy (m): loading, plus the first step, plus each started
        ''' further step (Step m, 10 when the table gives none).
        ''' </summary>
        Friend Function DinhMuc(ByVal NhomHang As String, ByVal CuLy As Double) As Double
            If Not NhomHangs.ContainsKey(NhomHang) Then Return 0
            Dim BocXep As Double = BrameNix.Converts.ToDbl(Field(NhomHangs, NhomHang, 2).Replace(",", "."), 0)
            Dim Dau As Double = BrameNix.Converts.ToDbl(Field(NhomHangs, NhomHang, 3).Replace(",", "."), 0)
            Dim Tiep As Double = BrameNix.Converts.ToDbl(Field(NhomHangs, NhomHang, 4).Replace(",", "."), 0)
            Dim BuocCuLy As Double = BrameNix.Converts.ToDbl(Field(NhomHangs, NhomHang, 5).Replace(",", "."), 10)
            If BuocCuLy <= 0 Then BuocCuLy = 10
            If CuLy <= 0 Then Return BocXep
            Return BocXep + Dau + Math.Ceiling(Math.Max(CuLy - BuocCuLy, 0) / BuocCuLy) * Tiep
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
