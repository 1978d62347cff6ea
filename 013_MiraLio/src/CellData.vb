''' <summary>
''' Holds the content and formatting of a single cell, with the four edge borders kept as separate
''' CellBorder objects, so that both can be serialized together. Every property simply reads or
''' writes its backing field, with no validation, conversion or change notification. Nothing sets
''' defaults, so a new CellData has Nothing in its strings, value and borders, and zero in its
''' numbers until the caller fills them in. CellBorder is marked Serializable as well, because
''' runtime serialization of a CellData walks into the border objects it references.
''' </summary>
<Serializable()> Public Class CellData
    Private _ValType As String
    ''' <summary>
    ''' Typed as Object so any value can be stored, but serializing the cell requires the stored
    ''' object's runtime type to be serializable too.
    ''' </summary>
    Private _Value As Object
    Private _Formula As String

    Private _FontName As String
    ''' <summary>
    ''' Decimal with no initializer, so it reads 0 until assigned.
    ''' </summary>
    Private _FontSize As Decimal
    Private _FontStype As Integer
    Private _FColor As String
    Private _BColor As String
    Private _HAlignment As Integer
    Private _VAlignment As Integer
    ''' <summary>
    ''' Both span fields start at 0 rather than 1, because no constructor sets them.
    ''' </summary>
    Private _ColSpan As Integer
    Private _RowSpan As Integer

    ''' <summary>
    ''' These stay Nothing until assigned, so callers must test for Nothing before reading BdrColor,
    ''' BdrStyle or BdrWidth through them.
    ''' </summary>
    Private _BdrTop As MiraLio.CellBorder
    Private _BdrLeft As MiraLio.CellBorder
    Private _BdrBottom As MiraLio.CellBorder
    Private _BdrRight As MiraLio.CellBorder

    Public Property ValType() As String
        Get
            Return Me._ValType
        End Get
        Set(ByVal value As String)
            Me._ValType = value
        End Set
    End Property
    Public Property Value() As Object
        Get
            Return Me._Value
        End Get
        Set(ByVal value As Object)
            Me._Value = value
        End Set
    End Property
    Public Property Formula() As String
        Get
            Return Me._Formula
        End Get
        Set(ByVal value As String)
            Me._Formula = value
        End Set
    End Property


    Public Property FontName() As String
        Get
            Return Me._FontName
        End Get
        Set(ByVal value As String)
            Me._FontName = value
        End Set
    End Property
    Public Property FontSize() As Decimal
        Get
            Return Me._FontSize
        End Get
        Set(ByVal value As Decimal)
            Me._FontSize = value
        End Set
    End Property
    Public Property FontStype() As Integer
        Get
            Return Me._FontStype
        End Get
        Set(ByVal value As Integer)
            Me._FontStype = value
        End Set
    End Property

    Public Property FColor() As String
        Get
            Return Me._FColor
        End Get
        Set(ByVal value As String)
            Me._FColor = value
        End Set
    End Property
    Public Property BColor() As String
        Get
            Return Me._BColor
        End Get
        Set(ByVal value As String)
            Me._BColor = value
        End Set
    End Property
    Public Property HAlignment() As Integer
        Get
            Return Me._HAlignment
        End Get
        Set(ByVal value As Integer)
            Me._HAlignment = value
        End Set
    End Property
    Public Property VAlignment() As Integer
        Get
            Return Me._VAlignment
        End Get
        Set(ByVal value As Integer)
            Me._VAlignment = value
        End Set
    End Property
    Public Property ColSpan() As Integer
        Get
            Return Me._ColSpan
        End Get
        Set(ByVal value As Integer)
            Me._ColSpan = value
        End Set
    End Property
    Public Property RowSpan() As Integer
        Get
            Return Me._RowSpan
        End Get
        Set(ByVal value As Integer)
            Me._RowSpan = value
        End Set
    End Property
    
    ''' <summary>
    ''' The setter stores the reference it is given, so assigning one CellBorder instance to several
    ''' edges or cells makes later edits to that instance show on all of them.
    ''' </summary>
    Public Property BdrTop() As MiraLio.CellBorder
        Get
            Return Me._BdrTop
        End Get
        Set(ByVal value As MiraLio.CellBorder)
            Me._BdrTop = value
        End Set
    End Property
    Public Property BdrLeft() As MiraLio.CellBorder
        Get
            Return Me._BdrLeft
        End Get
        Set(ByVal value As MiraLio.CellBorder)
            Me._BdrLeft = value
        End Set
    End Property

    Public Property BdrBottom() As MiraLio.CellBorder
        Get
            Return Me._BdrBottom
        End Get
        Set(ByVal value As MiraLio.CellBorder)
            Me._BdrBottom = value
        End Set
    End Property

    Public Property BdrRight() As MiraLio.CellBorder
        Get
            Return Me._BdrRight
        End Get
        Set(ByVal value As MiraLio.CellBorder)
            Me._BdrRight = value
        End Set
    End Property


End Class

''' <summary>
''' CellData holds references to this class, so it must be Serializable for a CellData with borders
''' to serialize.
''' </summary>
<Serializable()> Public Class CellBorder
    ''' <summary>
    ''' These fields have no defaults: the color reads Nothing, and the style and width read 0 until
    ''' set.
    ''' </summary>
    Private _BdrColor As String
    Private _BdrStyle As Integer
    Private _BdrWidth As Integer

    Public Property BdrColor() As String
        Get
            Return Me._BdrColor
        End Get
        Set(ByVal value As String)
            Me._BdrColor = value
        End Set
    End Property
    Public Property BdrStyle() As Integer
        Get
            Return Me._BdrStyle
        End Get
        Set(ByVal value As Integer)
            Me._BdrStyle = value
        End Set
    End Property
    Public Property BdrWidth() As Integer
        Get
            Return Me._BdrWidth
        End Get
        Set(ByVal value As Integer)
            Me._BdrWidth = value
        End Set
    End Property
End Class
