''' <summary>
''' Holds one row of freight-cost data as a serializable bag of properties. It covers keys that tie
''' a child row to its parent, unit and quantities, source, coefficients, distances and road type,
''' loading and labour amounts, and several price totals. Every property is a plain get/set over a
''' private field, with no validation and no computed values, so callers must work out any derived
''' figures. Because the class is marked Serializable, its private fields are what gets serialized,
''' so renaming or retyping a backing field changes the stored form.
''' </summary>
<Serializable()> _
Public Class CuocUser

    ''' <summary>
    ''' Số thứ tự
    ''' </summary>
    Public Property STT As Integer
        Get
            Return m_STT
        End Get
        Set(value As Integer)
            m_STT = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to 0 until set; nothing here keeps the numbers unique or sequential.
    ''' </summary>
    Private m_STT As Integer

    ''' <summary>
    ''' Для связи детская строка с родительской
    ''' </summary>
    Public Property ParentKey As String
        Get
            Return m_ParentKey
        End Get
        Set(value As String)
            m_ParentKey = value
        End Set
    End Property
    ''' <summary>
    ''' Left Nothing for a row with no parent; the class does not check that it matches any row's
    ''' CurrentKey.
    ''' </summary>
    Private m_ParentKey As String


    ''' <summary>
    ''' Ключ для текущей строки
    ''' </summary>
    Public Property CurrentKey As String
        Get
            Return m_CurrentKey
        End Get
        Set(value As String)
            m_CurrentKey = value
        End Set
    End Property
    ''' <summary>
    ''' Nothing until assigned; uniqueness among rows is not enforced here.
    ''' </summary>
    Private m_CurrentKey As String


    Public Property DonVi As String
        Get
            Return m_DonVi
        End Get
        Set(value As String)
            m_DonVi = value
        End Set
    End Property
    Private m_DonVi As String

    ''' <summary>
    ''' количество
    ''' </summary>
    Public Property KLDonVi As Double
        Get
            Return m_KLDonVi
        End Get
        Set(value As Double)
            m_KLDonVi = value
        End Set
    End Property
    ''' <summary>
    ''' A Double, so fractional quantities are kept; 0 means both unset and an actual zero.
    ''' </summary>
    Private m_KLDonVi As Double

    Public Property KLQuyDoi As Double
        Get
            Return m_KLQuyDoi
        End Get
        Set(value As Double)
            m_KLQuyDoi = value
        End Set
    End Property
    ''' <summary>
    ''' Stored separately from KLDonVi; nothing in this class derives one from the other.
    ''' </summary>
    Private m_KLQuyDoi As Double

    ''' <summary>
    ''' Источник заказа
    ''' </summary>
    Public Property NguonMua As String
        Get
            Return m_NguonMua
        End Get
        Set(value As String)
            m_NguonMua = value
        End Set
    End Property
    Private m_NguonMua As String


    Public Property BacHang As String
        Get
            Return m_BacHang
        End Get
        Set(value As String)
            m_BacHang = value
        End Set
    End Property
    Private m_BacHang As String

    ''' <summary>
    ''' He so bac hang
    ''' </summary>
    Public Property HeSoBH As Double
        Get
            Return m_HeSoBH
        End Get
        Set(value As Double)
            m_HeSoBH = value
        End Set
    End Property
    ''' <summary>
    ''' Stays 0 when never set, so any product that uses it comes out as 0 rather than unchanged.
    ''' </summary>
    Private m_HeSoBH As Double


    Public Property PTVC As String
        Get
            Return m_PTVC
        End Get
        Set(value As String)
            m_PTVC = value
        End Set
    End Property
    Private m_PTVC As String

    ''' <summary>
    ''' Distance Total
    ''' </summary>
    Public Property TongCuly As String
        Get
            Return m_TongCuly
        End Get
        Set(value As String)
            m_TongCuly = value
        End Set
    End Property
    ''' <summary>
    ''' Kept as a String while CuLy is a Double, so callers must parse or format the two distance
    ''' values before comparing them.
    ''' </summary>
    Private m_TongCuly As String

    ''' <summary>
    ''' Kilométrage
    ''' </summary>
    Public Property CuLy As Double
        Get
            Return m_CuLy
        End Get
        Set(value As Double)
            m_CuLy = value
        End Set
    End Property
    Private m_CuLy As Double

    Public Property LoaiDuong As String
        Get
            Return m_LoaiDuong
        End Get
        Set(value As String)
            m_LoaiDuong = value
        End Set
    End Property
    Private m_LoaiDuong As String

    Public Property HSLoaiDuong As Double
        Get
            Return m_HSLoaiDuong
        End Get
        Set(value As Double)
            m_HSLoaiDuong = value
        End Set
    End Property
    ''' <summary>
    ''' Stays 0 if LoaiDuong is assigned without it; the class does not link the two values.
    ''' </summary>
    Private m_HSLoaiDuong As Double

    ''' <summary>
    ''' Стоимость перевозки доплнетельно а тои-километр
    ''' </summary>
    Public Property CuocCongThem As Double
        Get
            Return m_CuocCongThem
        End Get
        Set(value As Double)
            m_CuocCongThem = value
        End Set
    End Property
    Private m_CuocCongThem As Double


    Public Property BocXepXuongDinhMuc As Double
        Get
            Return _BocXepXuongDinhMuc
        End Get
        Set(value As Double)
            _BocXepXuongDinhMuc = value
        End Set
    End Property
    ''' <summary>
    ''' These three fields use an underscore prefix instead of m_, and the serialized field names
    ''' follow whichever prefix is declared.
    ''' </summary>
    Private _BocXepXuongDinhMuc As Double


    Public Property BocXepLenDinhMuc As Double
        Get
            Return _BocXepLenDinhMuc
        End Get
        Set(value As Double)
            _BocXepLenDinhMuc = value
        End Set
    End Property
    Private _BocXepLenDinhMuc As Double

    Public Property LuongNhanCong As Double
        Get
            Return _LuongNhanCong
        End Get
        Set(value As Double)
            _LuongNhanCong = value
        End Set
    End Property
    Private _LuongNhanCong As Double

    ''' <summary>
    ''' Стоимость перевозки
    ''' </summary>
    Public Property GiaCuoc As String
        Get
            Return m_GiaCuoc
        End Get
        Set(value As String)
            m_GiaCuoc = value
        End Set
    End Property
    ''' <summary>
    ''' This and the price totals below are Strings, so the code that fills and reads them handles
    ''' number formatting and parsing.
    ''' </summary>
    Private m_GiaCuoc As String

    ''' <summary>
    ''' Prix avec taxe
    ''' </summary>
    Public Property TTChiPhiCothue As String
        Get
            Return m_TTChiPhiCothue
        End Get
        Set(value As String)
            m_TTChiPhiCothue = value
        End Set
    End Property
    Private m_TTChiPhiCothue As String

    ''' <summary>
    ''' Коэфициент коректировки цены
    ''' </summary>
    Public Property HSDieuChinh As Double
        Get
            Return m_HSDieuChinh
        End Get
        Set(value As Double)
            m_HSDieuChinh = value
        End Set
    End Property
    ''' <summary>
    ''' A Double that defaults to 0, not 1, so an adjustment factor that is never set is 0.
    ''' </summary>
    Private m_HSDieuChinh As Double

    ''' <summary>
    ''' Toàn bộ giá vận chuyển sau khi điều chỉnh
    ''' </summary>
    Public Property GiaVCDieuChinh As String
        Get
            Return m_GiaVCDieuChinh
        End Get
        Set(value As String)
            m_GiaVCDieuChinh = value
        End Set
    End Property
    Private m_GiaVCDieuChinh As String

    ''' <summary>
    ''' Toàn bộ giá vận chuyển trước thuế
    ''' </summary>
    Public Property GiaVCTruocThue As String
        Get
            Return m_GiaVCTruocThue
        End Get
        Set(value As String)
            m_GiaVCTruocThue = value
        End Set
    End Property
    Private m_GiaVCTruocThue As String


End Class
