''' <summary>
''' Holds one name string, six independent Double values (CuLy1 through CuLy6) and a CongTac string,
''' each behind a read/write property over a private field. Setters store values unchanged, with no
''' validation or derived values.
''' </summary>
Public Class LoaiHinhVanChuyen
    ''' <summary>
    ''' Starts as Nothing until TenLoaiHinh is assigned, so readers should allow for a null name.
    ''' </summary>
    Private m_TenLoaiHinh As String
    Public Property TenLoaiHinh() As String
        Get
            Return Me.m_TenLoaiHinh
        End Get
        Set(ByVal value As String)
            Me.m_TenLoaiHinh = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to 0. This and the other five CuLy fields are separate slots: the class keeps no
    ''' ordering between them, and negative or NaN values pass straight through.
    ''' </summary>
    Private m_CuLy1 As Double
    Public Property CuLy1() As Double
        Get
            Return Me.m_CuLy1
        End Get
        Set(ByVal value As Double)
            Me.m_CuLy1 = value
        End Set
    End Property
    Private m_CuLy2 As Double
    Public Property CuLy2() As Double
        Get
            Return Me.m_CuLy2
        End Get
        Set(ByVal value As Double)
            Me.m_CuLy2 = value
        End Set
    End Property
    Private m_CuLy3 As Double
    Public Property CuLy3() As Double
        Get
            Return Me.m_CuLy3
        End Get
        Set(ByVal value As Double)
            Me.m_CuLy3 = value
        End Set
    End Property
    Private m_CuLy4 As Double
    Public Property CuLy4() As Double
        Get
            Return Me.m_CuLy4
        End Get
        Set(ByVal value As Double)
            Me.m_CuLy4 = value
        End Set
    End Property
    Private m_CuLy5 As Double
    Public Property CuLy5() As Double
        Get
            Return Me.m_CuLy5
        End Get
        Set(ByVal value As Double)
            Me.m_CuLy5 = value
        End Set
    End Property
    Private m_CuLy6 As Double
    Public Property CuLy6() As Double
        Get
            Return Me.m_CuLy6
        End Get
        Set(ByVal value As Double)
            Me.m_CuLy6 = value
        End Set
    End Property
    ''' <summary>
    ''' Like TenLoaiHinh, stays Nothing until set, and any string, including an empty one, is kept
    ''' as given.
    ''' </summary>
    Private m_CongTac As String
    Public Property CongTac() As String
        Get
            Return Me.m_CongTac
        End Get
        Set(ByVal value As String)
            Me.m_CongTac = value
        End Set
    End Property

End Class
