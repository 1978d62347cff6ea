Namespace Zendaria.ZendariaPrint
''' <summary>
''' The rounding digits of the open project and the print fonts and format that prTienLuong reads by
''' bare name.
''' </summary>
Partial Class prTienLuong
    ''' <summary>
    ''' Each of the four rounding getters reads AppMain.MyCT at the moment of the call, so printing
    ''' uses the digits of the project open then, not values captured earlier.
    ''' </summary>
    Private ReadOnly Property Round_KL() As Integer
        Get
            Return AppMain.MyCT.Round_KL
        End Get
    End Property
    Private ReadOnly Property Round_DonGia() As Integer
        Get
            Return AppMain.MyCT.Round_DonGia
        End Get
    End Property
    Private ReadOnly Property Round_ThanhTien() As Integer
        Get
            Return AppMain.MyCT.Round_ThanhTien
        End Get
    End Property
    Private ReadOnly Property Round_HeSo() As Integer
        Get
            Return AppMain.MyCT.Round_HeSo
        End Get
    End Property
    ''' <summary>
    ''' The fonts are whatever mFonts holds when read; prTienLuong reaches them only through these
    ''' bare names.
    ''' </summary>
    Private ReadOnly Property FontTimesBase() As Font
        Get
            Return mFonts.BaseFonts_Base
        End Get
    End Property
    Private ReadOnly Property FontTimes11Bold() As Font
        Get
            Return mFonts.BaseFonts_11Bold
        End Get
    End Property
    ''' <summary>
    ''' Text placed with this format is centred both across and down.
    ''' </summary>
    Private ReadOnly Property StrFormatMiddleCenter() As StringFormat
        Get
            Return mStringFormats.StrFormatMiddleCenter
        End Get
    End Property
End Class
End Namespace
