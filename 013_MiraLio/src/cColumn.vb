''' <summary>
''' Describes one grid column: its width, its name, ID and type strings, and two visibility flags.
''' Width reads 0 whenever the column is not Visible or is Hidden, and setting Width to 0 or less
''' marks the column Hidden. The constructor adds the shared hightScreen offset to the stored width,
''' and toListWidth turns an array of columns into their effective widths.
''' </summary>
<Serializable()>
Public Class cColumn

    ''' <summary>
    ''' Shared by every column and also read by cBaseSheet.ColWidth. The constructor adds it once,
    ''' so later changes do not alter the stored widths of existing columns.
    ''' </summary>
    Public Shared hightScreen As Integer = 0

    Private _Visible As Boolean = True
    Private _Hidden As Boolean = False

    Public Property Visible() As Boolean
        Get
            Return _Visible
        End Get
        Set(ByVal value As Boolean)
            _Visible = value
        End Set
    End Property

    Public Property Hidden() As Boolean
        Get
            Return _Hidden
        End Get
        Set(ByVal value As Boolean)
            _Hidden = value
        End Set
    End Property

    Private _Width As Integer = 70
    Public Property Width() As Integer
        Get
            ' Both flags gate the width, but the stored _Width is kept, so the width returns once
            ' the column is shown again.
            If Not _Visible OrElse _Hidden Then Return 0
            Return _Width
        End Get
        Set(ByVal value As Integer)
            ' Setting 0 marks the column Hidden and makes Width read 0. Setting 80 clears Hidden,
            ' yet Width still reads 0 while Visible is False.
            _Hidden = value <= 0
            _Width = value
        End Set
    End Property

    Private _Name As String
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Private _ID As String
    Public Property ID() As String
        Get
            Return _ID
        End Get
        Set(ByVal value As String)
            _ID = value
        End Set
    End Property

    Private _Type As String
    Public Property Type() As String
        Get
            Return _Type
        End Get
        Set(ByVal value As String)
            _Type = value
        End Set
    End Property

    Public Sub New(Optional ByVal iWidth As Integer = 64, Optional ByVal sName As String = "", Optional ByVal sID As String = "", Optional ByVal sType As String = "", Optional ByVal iHidden As Boolean = False)
        ' The stored width is iWidth plus the offset; the default 64 with an offset of 0 stores
        ' 64.
        _Width = iWidth + hightScreen
        _Name = sName
        _ID = sID
        _Type = sType
        ' Boolean And: the column is Hidden only when asked and iWidth is positive. A width of 0
        ' or less leaves Hidden False here, unlike the Width setter.
        _Hidden = iHidden And 0 < iWidth
    End Sub

    ''' <summary>
    ''' Returns an Integer array typed as Object, one entry per input column, each from the Width
    ''' getter, so hidden or invisible columns give 0. A null array throws.
    ''' </summary>
    Public Shared Function toListWidth(ByVal GridColWidths() As cColumn)
        Dim retWidth(GridColWidths.Length - 1) As Integer

        For Number As Integer = 0 To retWidth.Length - 1
            retWidth(Number) = GridColWidths(Number).Width
        Next

        Return retWidth
    End Function

End Class
