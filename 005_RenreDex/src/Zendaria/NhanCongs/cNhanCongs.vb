' Models labour price records and a collection that answers whether any record matches given
' criteria. A cNhanCong holds a code, name, unit, group and four numeric values, which default to
' empty text, zero prices and a coefficient of 1. cNhanCongs wraps a replaceable list of these
' records. ContainsNC narrows that list one criterion at a time, skips any criterion left empty or
' negative, and reports whether anything survives.
Namespace Zendaria.NhanCongs
Friend Class cNhanCong

#Region "Declares"
    Private _MaHieu As String
    Public Property MaHieu() As String
        Get
            Return _MaHieu
        End Get
        Set(ByVal value As String)
            _MaHieu = value
        End Set
    End Property

    Private _Ten As String
    Public Property Ten() As String
        Get
            Return _Ten
        End Get
        Set(ByVal value As String)
            _Ten = value
        End Set
    End Property

    Private _DonVi As String
    Public Property DonVi() As String
        Get
            Return _DonVi
        End Get
        Set(ByVal value As String)
            _DonVi = value
        End Set
    End Property
    Private _GiaGoc As Double
    Public Property GiaGoc() As Double
        Get
            Return _GiaGoc
        End Get
        Set(ByVal value As Double)
            _GiaGoc = value
        End Set
    End Property
    Private _GiaTB As Double
    Public Property GiaTB() As Double
        Get
            Return _GiaTB
        End Get
        Set(ByVal value As Double)
            _GiaTB = value
        End Set
    End Property
    Private _HSGiaTB As Double
    Public Property HSGiaTB() As Double
        Get
            Return _HSGiaTB
        End Get
        Set(ByVal value As Double)
            _HSGiaTB = value
        End Set
    End Property
    Private _GiaHT As Double
    Public Property GiaHT() As Double
        Get
            Return _GiaHT
        End Get
        Set(ByVal value As Double)
            _GiaHT = value
        End Set
    End Property
    Private _Nhom As String
    Public Property Nhom() As String
        Get
            Return _Nhom
        End Get
        Set(ByVal value As String)
            _Nhom = value
        End Set
    End Property
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Goes through Clear so a new record starts from the same defaults used when a record is
    ''' reset.
    ''' </summary>
    Public Sub New()
        Clear()
    End Sub
    ''' <summary>
    ''' Assigns each argument through its property without calling Clear, so the default coefficient
    ''' of 1 does not apply here.
    ''' </summary>
    Public Sub New(ByVal iMaHieu As String, ByVal iTen As String, ByVal iDonVi As String, ByVal iGiaGoc As Double, ByVal iGiaTB As Double, ByVal iHSGiaTB As Double, _
                   ByVal iGiaHT As Double, ByVal iNhom As String)
        MaHieu = iMaHieu
        Ten = iTen
        DonVi = iDonVi
        GiaGoc = iGiaGoc
        GiaTB = iGiaTB
        HSGiaTB = iHSGiaTB
        GiaHT = iGiaHT
        Nhom = iNhom
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Text fields become empty and prices 0, but the coefficient HSGiaTB becomes 1, so a
    ''' ContainsNC search for HSGiaTB = 1 still matches a cleared record.
    ''' </summary>
    Public Sub Clear()
        MaHieu = ""
        Ten = ""
        DonVi = ""
        GiaGoc = 0
        GiaTB = 0
        HSGiaTB = 1
        GiaHT = 0
        Nhom = ""
    End Sub

#End Region

End Class
Friend Class cNhanCongs

#Region "Declares"
    ''' <summary>
    ''' The constructor creates this list empty, but the setter can replace it, even with Nothing,
    ''' which ContainsNC treats as no match.
    ''' </summary>
    Private _NCs As List(Of cNhanCong)
    Friend Property NCs() As List(Of cNhanCong)
        Get
            Return _NCs
        End Get
        Set(ByVal value As List(Of cNhanCong))
            _NCs = value
        End Set
    End Property
#End Region

#Region "Constructors"
    Public Sub New()
        NCs = New List(Of cNhanCong)
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Returns True when at least one record passes every active filter. A text criterion is active
    ''' when non-empty and is compared trimmed and case-insensitively. A numeric criterion is active
    ''' when zero or more, so the default -1 leaves it out. With only empty strings and defaults,
    ''' any non-empty list gives True.
    ''' </summary>
    Friend Function ContainsNC(ByVal MaHieu As String, ByVal Ten As String, ByVal DonVi As String, _
                               Optional ByVal GiaGoc As Double = -1, Optional ByVal GiaTB As Double = -1, _
                               Optional ByVal HSGiaTB As Double = -1, Optional ByVal GiaHT As Double = -1, _
                               Optional ByVal Nhom As String = "")
        If NCs Is Nothing Then Return False
        If NCs.Count = 0 Then Return False

        ' Starts from the stored list, and each FindAll below returns a new list, so the filtering
        ' never alters the collection.
        Dim LstResult As List(Of cNhanCong) = NCs
        If Nhom <> "" Then
            LstResult = LstResult.FindAll(Function(c As cNhanCong) c.Nhom.Trim.ToUpper = Nhom.Trim.ToUpper)
            If LstResult Is Nothing Then Return False
        End If
        If MaHieu <> "" Then
            LstResult = LstResult.FindAll(Function(c As cNhanCong) c.MaHieu.Trim.ToUpper = MaHieu.Trim.ToUpper)
            If LstResult Is Nothing Then Return False
        End If
        If Ten <> "" Then
            LstResult = LstResult.FindAll(Function(c As cNhanCong) c.Ten.Trim.ToUpper = Ten.Trim.ToUpper)
            If LstResult Is Nothing Then Return False
        End If
        If DonVi <> "" Then
            LstResult = LstResult.FindAll(Function(c As cNhanCong) c.DonVi.Trim.ToUpper = DonVi.Trim.ToUpper)
            If LstResult Is Nothing Then Return False
        End If
        If GiaGoc >= 0 Then
            ' Prices match within 0.1 either way: a search for 100.05 keeps a record at 100
            ' (difference 0.05) but drops one at 100.2.
            LstResult = LstResult.FindAll(Function(c As cNhanCong) Math.Abs(c.GiaGoc - GiaGoc) <= 0.1)
            If LstResult Is Nothing Then Return False
        End If
        If GiaTB >= 0 Then
            LstResult = LstResult.FindAll(Function(c As cNhanCong) Math.Abs(c.GiaTB - GiaTB) <= 0.1)
            If LstResult Is Nothing Then Return False
        End If
        If HSGiaTB >= 0 Then
            ' The coefficient uses a tighter tolerance of 0.001, so 1.0005 matches a stored 1
            ' while 1.002 does not.
            LstResult = LstResult.FindAll(Function(c As cNhanCong) Math.Abs(c.HSGiaTB - HSGiaTB) <= 0.001)
            If LstResult Is Nothing Then Return False
        End If
        If GiaHT >= 0 Then
            LstResult = LstResult.FindAll(Function(c As cNhanCong) Math.Abs(c.GiaHT - GiaHT) <= 0.1)
            If LstResult Is Nothing Then Return False
        End If
        Return LstResult.Count > 0

    End Function


#End Region

End Class
End Namespace
