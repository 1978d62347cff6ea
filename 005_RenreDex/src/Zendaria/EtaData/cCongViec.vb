' Holds one table row as a string-keyed bag, with typed properties that read and write named
' entries in it. The constructor copies a DataRow into the bag, reading RowIndex first because
' every Range value it builds takes that number as its row. Range-typed properties keep only the
' text produced by ToStrX and build a new Range from that text on every read, so a returned Range
' is a copy and changes reach the bag only through a setter. String and Integer properties store
' their values as they are. HPCV derives a cHPCV from the VTs entry each time it is read.
Imports MiraLio.WelroVan
Imports MiraLio.EtaData
Imports BrameNix

Namespace Zendaria.EtaData
''' <summary>
''' _Properties is the only field, so replacing that bag through Properties or Clear changes what
''' every property below returns at once.
''' </summary>
Friend Class cCongViec
    ''' <summary>
    ''' Keys are the property names used below; the constructor swaps in a fresh instance through
    ''' Clear before filling it.
    ''' </summary>
    Dim _Properties As New StringHash
    ''' <summary>
    ''' The setter swaps the entire bag, so later reads of every typed property come from the new
    ''' one, and any key it lacks is looked up as a missing key.
    ''' </summary>
    Public Property Properties() As StringHash
        Get
            Return _Properties
        End Get
        Set(ByVal value As StringHash)
            _Properties = value
        End Set
    End Property

#Region "Thuoc tinh - Property"
    ''' <summary>
    ''' Each read builds a new Range by parsing the stored text with FromStr, passing row 0 and the
    ''' column fixed for this property; the row number used at construction does not enter this
    ''' call.
    ''' </summary>
    Public Property State() As Range
        Get
            Dim R As New Range
            R.FromStr(0, 0, _Properties("State"))
            Return R
        End Get
        Set(ByVal value As Range)
            ' Only the ToStrX text is kept, so any part of the Range that ToStrX does not write
            ' out is gone on the next read.
            _Properties("State") = (value.ToStrX)
        End Set
    End Property

    ''' <summary>
    ''' Same store-as-text pattern as State; the key string in the getter and the setter must match,
    ''' or reads will not see what was written.
    ''' </summary>
    Public Property STT() As Range
        Get
            Dim R As New Range
            R.FromStr(0, 1, _Properties("STT"))
            Return R
        End Get
        Set(ByVal value As Range)
            _Properties("STT") = (value.ToStrX)
        End Set
    End Property

    Public Property MSCV() As Range
        Get
            Dim R As New Range
            R.FromStr(0, 2, _Properties("MSCV"))
            Return R
        End Get
        Set(ByVal value As Range)
            _Properties("MSCV") = (value.ToStrX)
        End Set
    End Property

    Public Property TenCV() As Range
        Get
            Dim R As New Range
            R.FromStr(0, 3, _Properties("TenCV"))
            Return R
        End Get
        Set(ByVal value As Range)
            _Properties("TenCV") = (value.ToStrX)
        End Set
    End Property

    Public Property DVTinh() As Range
        Get
            Dim R As New Range
            R.FromStr(0, 4, _Properties("DVTinh"))
            Return R
        End Get
        Set(ByVal value As Range)
            _Properties("DVTinh") = (value.ToStrX)
        End Set
    End Property

    Public Property TenCK() As Range
        Get
            Dim R As New Range
            R.FromStr(0, 5, _Properties("TenCK"))
            Return R
        End Get
        Set(ByVal value As Range)
            _Properties("TenCK") = (value.ToStrX)
        End Set
    End Property

    Public Property SoCK() As Range
        Get
            Dim R As New Range
            R.FromStr(0, 6, _Properties("SoCK"))
            Return R
        End Get
        Set(ByVal value As Range)
            _Properties("SoCK") = (value.ToStrX)
        End Set
    End Property

    Public Property Dai() As Range
        Get
            Dim R As New Range
            R.FromStr(0, 7, _Properties("Dai"))
            Return R
        End Get
        Set(ByVal value As Range)
            _Properties("Dai") = (value.ToStrX)
        End Set
    End Property

    Public Property Rong() As Range
        Get
            Dim R As New Range
            R.FromStr(0, 8, _Properties("Rong"))
            Return R
        End Get
        Set(ByVal value As Range)
            _Properties("Rong") = (value.ToStrX)
        End Set
    End Property

    Public Property Cao() As Range
        Get
            Dim R As New Range
            R.FromStr(0, 9, _Properties("Cao"))
            Return R
        End Get
        Set(ByVal value As Range)
            _Properties("Cao") = (value.ToStrX)
        End Set
    End Property

    Public Property HSPhu() As Range
        Get
            Dim R As New Range
            R.FromStr(0, 10, _Properties("HSPhu"))
            Return R
        End Get
        Set(ByVal value As Range)
            _Properties("HSPhu") = (value.ToStrX)
        End Set
    End Property

    Public Property KLPhu() As Range
        Get
            Dim R As New Range
            R.FromStr(0, 11, _Properties("KLPhu"))
            Return R
        End Get
        Set(ByVal value As Range)
            _Properties("KLPhu") = (value.ToStrX)
        End Set
    End Property

    Public Property KL() As Range
        Get
            Dim R As New Range
            R.FromStr(0, 12, _Properties("KL"))
            Return R
        End Get
        Set(ByVal value As Range)
            _Properties("KL") = (value.ToStrX)
        End Set
    End Property

    Public Property DGVL() As Range
        Get
            Dim R As New Range
            R.FromStr(0, 13, _Properties("DGVL"))
            Return R
        End Get
        Set(ByVal value As Range)
            _Properties("DGVL") = (value.ToStrX)
        End Set
    End Property

    Public Property DGVLp() As Range
        Get
            Dim R As New Range
            R.FromStr(0, 14, _Properties("DGVLp"))
            Return R
        End Get
        Set(ByVal value As Range)
            _Properties("DGVLp") = (value.ToStrX)
        End Set
    End Property

    Public Property DGNC() As Range
        Get
            Dim R As New Range
            R.FromStr(0, 15, _Properties("DGNC"))
            Return R
        End Get
        Set(ByVal value As Range)
            _Properties("DGNC") = (value.ToStrX)
        End Set
    End Property

    Public Property DGM() As Range
        Get
            Dim R As New Range
            R.FromStr(0, 15, _Properties("DGM"))
            Return R
        End Get
        Set(ByVal value As Range)
            _Properties("DGM") = (value.ToStrX)
        End Set
    End Property

    Public Property GTVL() As Range
        Get
            Dim R As New Range
            R.FromStr(0, 17, _Properties("GTVL"))
            Return R
        End Get
        Set(ByVal value As Range)
            _Properties("GTVL") = (value.ToStrX)
        End Set
    End Property

    Public Property GTVLp() As Range
        Get
            Dim R As New Range
            R.FromStr(0, 18, _Properties("GTVLp"))
            Return R
        End Get
        Set(ByVal value As Range)
            _Properties("GTVLp") = (value.ToStrX)
        End Set
    End Property

    Public Property GTNC() As Range
        Get
            Dim R As New Range
            R.FromStr(0, 19, _Properties("GTNC"))
            Return R
        End Get
        Set(ByVal value As Range)
            _Properties("GTNC") = (value.ToStrX)
        End Set
    End Property

    Public Property GTM() As Range
        Get
            Dim R As New Range
            R.FromStr(0, 20, _Properties("GTM"))
            Return R
        End Get
        Set(ByVal value As Range)
            _Properties("GTM") = (value.ToStrX)
        End Set
    End Property

    Public Property HSVL() As Range
        Get
            Dim R As New Range
            R.FromStr(0, 21, _Properties("HSVL"))
            Return R
        End Get
        Set(ByVal value As Range)
            _Properties("HSVL") = (value.ToStrX)
        End Set
    End Property

    Public Property HSNC() As Range
        Get
            Dim R As New Range
            R.FromStr(0, 22, _Properties("HSNC"))
            Return R
        End Get
        Set(ByVal value As Range)
            _Properties("HSNC") = (value.ToStrX)
        End Set
    End Property

    Public Property HSM() As Range
        Get
            Dim R As New Range
            R.FromStr(0, 23, _Properties("HSM"))
            Return R
        End Get
        Set(ByVal value As Range)
            _Properties("HSM") = (value.ToStrX)
        End Set
    End Property

    ''' <summary>
    ''' Kept as the Integer itself rather than as text; the getter relies on the bag returning a
    ''' value that converts implicitly to Integer.
    ''' </summary>
    Public Property RowIndex() As Integer
        Get
            Return _Properties("RowIndex")
        End Get
        Set(ByVal value As Integer)
            _Properties("RowIndex") = value
        End Set
    End Property

    ''' <summary>
    ''' Filled through Converts.ToInt in the constructor, unlike RowIndex, which is assigned from
    ''' the row directly.
    ''' </summary>
    Public Property Height() As Integer
        Get
            Return _Properties("Height")
        End Get
        Set(ByVal value As Integer)
            _Properties("Height") = value
        End Set
    End Property

    ''' <summary>
    ''' String properties like this one store and return the bag entry directly, with no parsing
    ''' step.
    ''' </summary>
    Public Property TenTinh() As String
        Get
            Return _Properties("TenTinh")
        End Get
        Set(ByVal Value As String)
            _Properties("TenTinh") = Value
        End Set
    End Property

    Public Property TenDG() As String
        Get
            Return _Properties("TenDG")
        End Get
        Set(ByVal Value As String)
            _Properties("TenDG") = Value
        End Set
    End Property

    Public Property DG_Goc() As String
        Get
            Return _Properties("DG_Goc")
        End Get
        Set(ByVal Value As String)
            _Properties("DG_Goc") = Value
        End Set
    End Property

    Public Property DG_TB() As String
        Get
            Return _Properties("DG_TB")
        End Get
        Set(ByVal Value As String)
            _Properties("DG_TB") = Value
        End Set
    End Property

    Public Property DG_HT() As String
        Get
            Return _Properties("DG_HT")
        End Get
        Set(ByVal Value As String)
            _Properties("DG_HT") = Value
        End Set
    End Property

    ''' <summary>
    ''' This text is the only input HPCV uses, so assigning it changes what HPCV returns on its next
    ''' read.
    ''' </summary>
    Public Property VTs() As String
        Get
            Return _Properties("VTs")
        End Get
        Set(ByVal Value As String)
            _Properties("VTs") = Value
        End Set
    End Property

    Public Property TienDo() As String
        Get
            Return _Properties("TienDo")
        End Get
        Set(ByVal Value As String)
            _Properties("TienDo") = Value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same Range pattern; the constructor builds it from column 33, outside the 0 to 23
    ''' run used by the other Range properties.
    ''' </summary>
    Public Property DGChietTinh() As Range
        Get
            Dim R As New Range
            R.FromStr(0, 17, _Properties("DGChietTinh"))
            Return R
        End Get
        Set(ByVal value As Range)
            _Properties("DGChietTinh") = (value.ToStrX)
        End Set
    End Property

    Public Property Infos() As String
        Get
            Return _Properties("Infos")
        End Get
        Set(ByVal Value As String)
            _Properties("Infos") = Value
        End Set
    End Property

    Public Property Field3() As String
        Get
            Return _Properties("Field3")
        End Get
        Set(ByVal Value As String)
            _Properties("Field3") = Value
        End Set
    End Property

    Public Property MoreInfo() As String
        Get
            Return _Properties("MoreInfo")
        End Get
        Set(ByVal Value As String)
            _Properties("MoreInfo") = Value
        End Set
    End Property

    ''' <summary>
    ''' A new cHPCV is built from the current VTs text on every access and nothing is cached, so two
    ''' reads give two distinct objects and a change to VTs shows up on the next read.
    ''' </summary>
    ReadOnly Property HPCV() As cHPCV
        Get
            Dim VatTu As String = Me.VTs
            Return (New cHPCV(VatTu))
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Assigning a new bag rather than emptying the old one leaves any StringHash earlier handed
    ''' out through Properties unchanged.
    ''' </summary>
    Private Sub Clear()
        _Properties = New StringHash
    End Sub

    ''' <summary>
    ''' TLRow must carry a RowIndex column plus every named column read below; DataRow.Item throws
    ''' ArgumentException for a column name the table lacks.
    ''' </summary>
    Sub New(ByVal TLRow As DataRow)
        Clear()
        ' A Nothing row yields an object whose bag is empty; no property has been assigned, so
        ' reads get whatever StringHash gives for a missing key.
        If TLRow Is Nothing Then Exit Sub
        With TLRow
            ' RowIndex must be assigned first, since r is read back from it and passed as the row
            ' to every Range below. The value goes in without Converts, so a DBNull in this column
            ' throws InvalidCastException.
            RowIndex = .Item("RowIndex")
            Dim r As Integer = RowIndex
            ' Worked example: with RowIndex 5 this builds New Range(5, 0, TLRow) and stores its
            ' ToStrX text under State; a later read of State calls FromStr(0, 0, that text).
            ' Columns 0 to 23 then follow, one per property, in this order.
            State = New Range(r, 0, TLRow)
            STT = New Range(r, 1, TLRow)
            MSCV = New Range(r, 2, TLRow)
            TenCV = New Range(r, 3, TLRow)
            DVTinh = New Range(r, 4, TLRow)
            TenCK = New Range(r, 5, TLRow)
            SoCK = New Range(r, 6, TLRow)
            Dai = New Range(r, 7, TLRow)
            Rong = New Range(r, 8, TLRow)
            Cao = New Range(r, 9, TLRow)
            HSPhu = New Range(r, 10, TLRow)
            KLPhu = New Range(r, 11, TLRow)
            KL = New Range(r, 12, TLRow)
            DGVL = New Range(r, 13, TLRow)
            DGVLp = New Range(r, 14, TLRow)
            DGNC = New Range(r, 15, TLRow)
            DGM = New Range(r, 16, TLRow)
            GTVL = New Range(r, 17, TLRow)
            GTVLp = New Range(r, 18, TLRow)
            GTNC = New Range(r, 19, TLRow)
            GTM = New Range(r, 20, TLRow)
            HSVL = New Range(r, 21, TLRow)
            HSNC = New Range(r, 22, TLRow)
            HSM = New Range(r, 23, TLRow)

            ' Height and the string fields are read by column name through Converts, not by
            ' position like the Range properties.
            Height = Converts.ToInt(.Item("Height"))
            TenTinh = Converts.ToStr(.Item("TenTinh"))
            TenDG = Converts.ToStr(.Item("TenDG"))
            DG_Goc = Converts.ToStr(.Item("DG_Goc"))
            DG_TB = Converts.ToStr(.Item("DG_TB"))
            DG_HT = Converts.ToStr(.Item("DG_HT"))
            VTs = Converts.ToStr(.Item("VTs"))
            TienDo = Converts.ToStr(.Item("TienDo"))
            ' Built from column 33 with the same row number r as the Range properties above.
            DGChietTinh = New Range(r, 33, TLRow)
            Me.Infos = Converts.ToStr(.Item("Infos"))
            Field3 = Converts.ToStr(.Item("Field3"))
            ' After this line every key read by a property in the region has been written, so no
            ' later read hits a missing key unless the bag is replaced.
            MoreInfo = Converts.ToStr(.Item("MoreInfo"))
        End With
    End Sub

End Class

End Namespace
