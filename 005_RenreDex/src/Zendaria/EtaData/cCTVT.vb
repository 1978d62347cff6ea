Imports BrameNix.ConstDefinition

Namespace Zendaria.EtaData
''' <summary>
''' The item's materials, labour and machines (CTVT) as its quantities sheet (cTLData) gives them: one Data row for
''' each norm item (cHP) of each work row, with the work's row (DongTL), its quantity and the item's quantity
''' KL = work quantity x norm x the work's coefficient (HSVL for VL/V, HSNC for NC, HSM for M). The price sheets
''' select from Data by LoaiHP / MSVT / VTGroup and merge rows of one item (same MSVT, name, unit, prices), adding
''' up their DongTL; the summary sheets add up KL per item. Works priced directly (MSCV "TT") are kept with
''' VTGroup "TT", every other row has VTGroup "" (the callers leave "TT" out).
''' A composite work (a work row followed by sub-item rows with STT -7) counts through its sub-items: each
''' sub-item's quantity is taken per unit of the parent (parent KL x sub-item KL), the parent row itself adds
''' nothing, and CVTongHopParentRowIndex maps the sub-item's RowIndex to "parent RowIndex;sub-item RowIndex".
''' </summary>
Friend Class cCTVT

    ''' <summary>Columns of Data; GridGiaVLQT reads Properties (the item's own settings) by position 26.</summary>
    Private Shared ReadOnly ColumnNames() As String = {"LoaiHP", "MSVT", "MSDM", "TenVT", "DVTinh", "DinhMuc",
        "GiaGoc", "GiaTB", "HSGiaTB", "GiaHT", "LVL", "LastTime", "MoreInfo", "State", "VTGroup", "DongTL",
        "MSCV", "TenCV", "DVTinhCV", "KLCV", "HeSo", "KL", "TenDG", "TTGiaGoc", "TTGiaTB", "TTGiaHT", "Properties"}
    Private Shared ReadOnly DoubleColumns() As String = {"DinhMuc", "GiaGoc", "GiaTB", "HSGiaTB", "GiaHT", "KLCV",
        "HeSo", "KL", "TTGiaGoc", "TTGiaTB", "TTGiaHT"}

    Private _Data As DataTable
    Private _CVTongHopParentRowIndex As New Hashtable
    Private _HasCVCongIchDoThi As Boolean

    ''' <summary>An empty list.</summary>
    Friend Sub New()
        _Data = NewTable()
    End Sub

    ''' <summary>The list of the quantities TLData (empty for Nothing).</summary>
    Friend Sub New(ByVal TLData As RenreDex.Zendaria.WelroVan.cTLData)
        _Data = NewTable()
        If TLData Is Nothing OrElse TLData.Data Is Nothing Then Exit Sub
        Dim drs() As DataRow = TLData.Data.Select("(MSCV<>'')AND(MSCV<>'Ñ')AND(MSCV NOT LIKE '#*')AND(MSCV<>'@')", "RowIndex")
        Dim parent As DataRow = Nothing
        For i As Integer = 0 To drs.Length - 1
            Dim dr As DataRow = drs(i)
            Dim isChild As Boolean = (BrameNix.Converts.ToDbl(dr("STT"), 0) = -7)
            If isChild Then
                If parent Is Nothing Then Continue For
                Dim iParent As Integer = CInt(parent("RowIndex"))
                Dim iRow As Integer = CInt(dr("RowIndex"))
                _CVTongHopParentRowIndex(iRow) = iParent & ";" & iRow
                AddWork(dr, MiraLio.GetCellDouble(BrameNix.Converts.ToStr(parent("KL"), ""), 0))
            Else
                parent = dr
                ' A work whose next row is a sub-item is a composite work: its sub-items count instead.
                Dim hasChildren As Boolean = (i + 1 < drs.Length) AndAlso (BrameNix.Converts.ToDbl(drs(i + 1)("STT"), 0) = -7)
                If Not hasChildren Then AddWork(dr, 1)
            End If
            If BrameNix.Converts.ToStr(dr("TenDG"), "").ToLower.Contains("công ích") Then _HasCVCongIchDoThi = True
        Next
        _Data.AcceptChanges()
    End Sub

    Private Shared Function NewTable() As DataTable
        Dim t As New DataTable("CTVT")
        For Each c As String In ColumnNames
            If Array.IndexOf(DoubleColumns, c) >= 0 Then
                t.Columns.Add(c, GetType(Double))
            Else
                t.Columns.Add(c, GetType(String))
            End If
        Next
        Return t
    End Function

    ''' <summary>Adds one row per norm item of the work row dr, its quantity multiplied by KLFactor.</summary>
    Private Sub AddWork(ByVal dr As DataRow, ByVal KLFactor As Double)
        Dim vts As String = BrameNix.Converts.ToStr(dr("VTs"), "")
        If vts = "" Then Exit Sub
        Dim hpcv As New cHPCV(vts)
        Dim mscv As String = BrameNix.Converts.ToStr(dr("MSCV"), "")
        Dim klcv As Double = MiraLio.GetCellDouble(BrameNix.Converts.ToStr(dr("KL"), ""), 0) * KLFactor
        Dim group As String = If(mscv.Trim.ToUpper = "TT", "TT", "")
        If hpcv.ShowedVatLieus IsNot Nothing Then
            For Each hp As ElriNia.cHP In hpcv.ShowedVatLieus
                AddItem(dr, hp, mscv, klcv, CellDouble(dr("HSVL"), 1), group)
            Next
        End If
        If hpcv.NhanCongs IsNot Nothing Then
            For Each hp As ElriNia.cHP In hpcv.NhanCongs
                AddItem(dr, hp, mscv, klcv, CellDouble(dr("HSNC"), 1), group)
            Next
        End If
        If hpcv.Mays IsNot Nothing Then
            For Each hp As ElriNia.cHP In hpcv.Mays
                AddItem(dr, hp, mscv, klcv, CellDouble(dr("HSM"), 1), group)
            Next
        End If
    End Sub

    Private Shared Function CellDouble(ByVal o As Object, ByVal DefaultValue As Double) As Double
        Dim s As String = BrameNix.Converts.ToStr(o, "")
        If s.Trim = "" Then Return DefaultValue
        Return MiraLio.GetCellDouble(s, DefaultValue)
    End Function

    Private Sub AddItem(ByVal dr As DataRow, ByVal hp As ElriNia.cHP, ByVal MSCV As String, ByVal KLCV As Double, ByVal HeSo As Double, ByVal VTGroup As String)
        If hp Is Nothing Then Exit Sub
        Dim r As DataRow = _Data.NewRow
        Dim kl As Double = KLCV * hp.KL * HeSo
        r("LoaiHP") = hp.LoaiHP : r("MSVT") = hp.MSVT : r("MSDM") = hp.MSDM : r("TenVT") = hp.TenVT
        r("DVTinh") = hp.DVTinh : r("DinhMuc") = hp.KL : r("GiaGoc") = hp.GiaGoc : r("GiaTB") = hp.GiaTB
        r("HSGiaTB") = hp.HSGiaTB : r("GiaHT") = hp.GiaHT : r("LVL") = hp.LVL : r("LastTime") = hp.LastTime
        r("MoreInfo") = hp.MoreInfo : r("State") = hp.State : r("VTGroup") = VTGroup
        r("DongTL") = CStr(dr("RowIndex")) : r("MSCV") = MSCV : r("TenCV") = BrameNix.Converts.ToStr(dr("TenCV"), "")
        r("DVTinhCV") = BrameNix.Converts.ToStr(dr("DVTinh"), "") : r("KLCV") = KLCV : r("HeSo") = HeSo : r("KL") = kl
        r("TenDG") = BrameNix.Converts.ToStr(dr("TenDG"), "")
        r("TTGiaGoc") = kl * hp.GiaGoc : r("TTGiaTB") = kl * hp.GiaTB * hp.HSGiaTB : r("TTGiaHT") = kl * hp.GiaHT
        r("Properties") = hp.Properties.ToStrX
        _Data.Rows.Add(r)
    End Sub

    Friend Property Data() As DataTable
        Get
            Return _Data
        End Get
        Set(ByVal value As DataTable)
            _Data = value
        End Set
    End Property

    ''' <summary>Sub-item RowIndex (Integer) -> "parent RowIndex;sub-item RowIndex" for each sub-item of a composite work.</summary>
    Friend ReadOnly Property CVTongHopParentRowIndex() As Hashtable
        Get
            Return _CVTongHopParentRowIndex
        End Get
    End Property

    ''' <summary>True when a work comes from an urban public-service price book (its TenDG names "công ích").</summary>
    Friend ReadOnly Property HasCVCongIchDoThi() As Boolean
        Get
            Return _HasCVCongIchDoThi
        End Get
    End Property

    ''' <summary>Sets column ColumnName of every row of item MSVT to Value (e.g. a machine's worked-out GiaHT).</summary>
    Friend Sub UpdateColumnByMSVT(ByVal MSVT As String, ByVal ColumnName As String, ByVal Value As Object)
        If _Data Is Nothing OrElse Not _Data.Columns.Contains(ColumnName) Then Exit Sub
        For Each r As DataRow In _Data.Select("MSVT='" & MSVT.Replace("'", "''") & "'")
            r(ColumnName) = Value
        Next
    End Sub

End Class
End Namespace
