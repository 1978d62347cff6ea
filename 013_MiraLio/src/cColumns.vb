''' <summary>
''' Wraps an array of cColumn objects and offers index-guarded access to each column's width,
''' visibility flags and name, plus name lookup by ID. Each indexed getter returns a neutral value
''' for an out-of-range index (0, False or ""), and each setter silently does nothing. Every member
''' reads Cols.Length, so Cols must not be Nothing.
''' </summary>
<Serializable()> _
Public Class cColumns

    ''' <summary>
    ''' The constructor stores the caller's array reference, not a copy, so changes made through
    ''' this class are visible through that array.
    ''' </summary>
    Public Cols() As MiraLio.cColumn


    Public Sub New(ByVal Columns() As MiraLio.cColumn)
        Cols = Columns
    End Sub

    Public ReadOnly Property ColWidths() As Integer()
        Get
            ' Builds a new array on each read by calling ColWidth per index. For example, with
            ' three columns of widths 50, 80 and 0, it returns {50, 80, 0}.
            Dim mRet(Cols.Length - 1) As Integer
            Dim I As Integer
            For I = 0 To Cols.Length - 1
                mRet(I) = ColWidth(I)
            Next
            Return mRet
        End Get
    End Property
    ''' <summary>
    ''' As the Default property, cols(i) reads a width directly. With Count = 3, cols(3) and
    ''' cols(-1) return 0, and assigning to them is ignored.
    ''' </summary>
    Default Public Property ColWidth(ByVal columnIndex As Integer) As Integer
        Get
            If columnIndex < 0 OrElse columnIndex > Cols.Length - 1 Then
                Return 0
            End If
            Return Cols(columnIndex).Width
        End Get
        Set(ByVal value As Integer)
            If columnIndex >= 0 AndAlso columnIndex <= Cols.Length - 1 Then
                Cols(columnIndex).Width = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Visible and Hidden are stored as independent flags, and neither is derived from the other
    ''' here.
    ''' </summary>
    Public Property ColVisible(ByVal columnIndex As Integer) As Boolean
        Get
            If columnIndex < 0 OrElse columnIndex > Cols.Length - 1 Then
                Return False
            End If
            Return Cols(columnIndex).Visible
        End Get
        Set(ByVal value As Boolean)
            If columnIndex >= 0 AndAlso columnIndex <= Cols.Length - 1 Then
                Cols(columnIndex).Visible = value
            End If
        End Set
    End Property

    Public Property ColHidden(ByVal columnIndex As Integer) As Boolean
        Get
            If columnIndex < 0 OrElse columnIndex > Cols.Length - 1 Then
                Return False
            End If
            Return Cols(columnIndex).Hidden
        End Get
        Set(ByVal value As Boolean)
            If columnIndex >= 0 AndAlso columnIndex <= Cols.Length - 1 Then
                Cols(columnIndex).Hidden = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Scans linearly and returns the first column whose ID matches, so with duplicate IDs the
    ''' later ones are never reached. It returns "" when nothing matches.
    ''' </summary>
    Public ReadOnly Property GetName(ByVal id As String) As String
        Get
            For Each c As cColumn In Cols
                If c.ID = id Then
                    Return c.Name
                End If
            Next
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Overload resolution picks this version for Integer arguments and the ID version for String
    ''' arguments.
    ''' </summary>
    Public ReadOnly Property GetName(ByVal columnIndex As Integer) As String
        Get
            If columnIndex < 0 OrElse columnIndex > Cols.Length - 1 Then
                Return ""
            End If
            Return Cols(columnIndex).Name
        End Get
    End Property

    ''' <summary>
    ''' Write-only, and paired with the read-only GetName overloads, because a property cannot
    ''' overload both.
    ''' </summary>
    Public WriteOnly Property SetName(ByVal columnIndex As Integer) As String
        Set(ByVal value As String)
            If columnIndex >= 0 AndAlso columnIndex <= Cols.Length - 1 Then
                Cols(columnIndex).Name = value
            End If
        End Set
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return Cols.Length
        End Get
    End Property
End Class
