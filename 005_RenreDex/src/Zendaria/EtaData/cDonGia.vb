Imports Zendaria.Zendaria.Compression
Namespace Zendaria.EtaData
''' <summary>
''' One price-book file (*.dge) of a province, as cDonGiaCollection loads it: unit prices keyed by
''' work code (DGs), materials keyed by material code (VTs) and norms keyed by norm code (DMs).
''' The file has the layout of the master table that cTDVT saves: text compressed with
''' CompressFuns, tables split by sp_oDataTable (a header, then unit prices, materials, norms),
''' rows split by sp_oDataRow; a unit-price or material row is keyed by its field 1, a norm row
''' is "code:detail"; the header is an ElriNia.cInfoTable (Infos). TenDG is the file's name without extension, TenTinh its part before "_".
''' </summary>
Friend Class cDonGia
    Public TenDG As String = ""
    Public TenTinh As String = ""
    Public DGs As New Hashtable
    Public VTs As New Hashtable
    Public DMs As New Hashtable
    Public DGArr() As String
    Public VTArr() As String
    ''' <summary>The book's header table (wage levels, allowances, regulations, rounding), as named info lines.</summary>
    Public Infos As New ElriNia.cInfoTable
    ''' <summary>The file the book was loaded from (Save("") writes it back there).</summary>
    Public FilePath As String = ""

    ''' <summary>Number of unit prices and materials loaded.</summary>
    Public ReadOnly Property Count() As Integer
        Get
            Return DGs.Count + VTs.Count
        End Get
    End Property

    Public Function Load(ByVal DGEFile As String) As Boolean
        Try
            DGs.Clear() : VTs.Clear() : DMs.Clear()
            DGArr = Nothing : VTArr = Nothing
            If System.IO.File.Exists(DGEFile) = False Then Return False
            Dim Bytes() As Byte = CompressFuns.DecompressByte(System.IO.File.ReadAllBytes(DGEFile), "COMPRESSION_KEY_PLACEHOLDER")
            If Bytes Is Nothing Then Return False
            Dim Strs() As String = Split(System.Text.Encoding.UTF8.GetString(Bytes), sp_oDataTable)
            If Strs.Length <> 4 Then Return False
            TenDG = System.IO.Path.GetFileNameWithoutExtension(DGEFile)
            TenTinh = Split(TenDG, "_")(0)
            FilePath = DGEFile
            Infos = New ElriNia.cInfoTable(Strs(0))
            DGArr = LoadRows(Strs(1), DGs)
            VTArr = LoadRows(Strs(2), VTs)
            For Each Row As String In Split(Strs(3), sp_oDataRow)
                Dim Arr() As String = Split(Row, ":", 2)
                If Arr.Length = 2 AndAlso Arr(0) <> "" AndAlso Not DMs.ContainsKey(Arr(0)) Then DMs.Add(Arr(0), Arr(1))
            Next
            Return Count > 0
        Catch ex As Exception
            EEr.EEr.Report(ex, "cDonGia.Load", "")
            Return False
        End Try
    End Function

    Private Function LoadRows(ByVal Table As String, ByVal HT As Hashtable) As String()
        If Table = "" Then Return Nothing
        Dim Rows() As String = Split(Table, sp_oDataRow)
        For Each Row As String In Rows
            Dim Arr() As String = Split(Row, sp_iDataRow)
            If Arr.Length > 1 AndAlso Arr(1) <> "" AndAlso Not HT.ContainsKey(Arr(1)) Then HT.Add(Arr(1), Row)
        Next
        Return Rows
    End Function
End Class
End Namespace
