' Keeps the shared System.Drawing fonts as public module fields, along with a configurable default
' face and point size. Every field starts from a fixed initializer. BaseFonts_Reset rebuilds most
' of the fields from DefaultFontName and DefaultFontSize, so callers set those two properties
' first and then call the reset. The reset replaces each Font object instead of changing it, so
' code that still holds an earlier reference keeps the old font. BaseFonts_BaseStr holds the
' Font2Str string of BaseFonts_Base and is only correct while it is rebuilt right after
' BaseFonts_Base.
Imports System.Drawing
Imports BrameNix.Converts
Public Module mFonts
    ''' <summary>
    ''' Backing value for DefaultFontName. It matches the face hard-coded in the initializers below,
    ''' so a reset with unchanged defaults keeps the same face.
    ''' </summary>
    Private _DefaultFontName As String = "Times New Roman"
    ''' <summary>
    ''' Backing value for DefaultFontSize in points. 11.25 equals the initial size of
    ''' BaseFonts_Base.
    ''' </summary>
    Private _DefaultFontSize As Single = 11.25
    ''' <summary>
    ''' Setting this leaves the existing Font fields untouched; the new face takes effect only after
    ''' BaseFonts_Reset runs.
    ''' </summary>
    Public Property DefaultFontName() As String
        Get
            Return _DefaultFontName
        End Get
        Set(ByVal value As String)
            _DefaultFontName = value
        End Set
    End Property
    ''' <summary>
    ''' Like DefaultFontName, a new size applies only on the next BaseFonts_Reset.
    ''' </summary>
    Public Property DefaultFontSize() As Single
        Get
            Return _DefaultFontSize
        End Get
        Set(ByVal value As Single)
            _DefaultFontSize = value
        End Set
    End Property
    'Font chung
#Region "Tạo các loại Font"
    ''' <summary>
    ''' Font_CVTongHop_Parent and Font_CVTongHop_Child are not rebuilt by BaseFonts_Reset, so they
    ''' ignore DefaultFontName and DefaultFontSize.
    ''' </summary>
    Public Font_CVTongHop_Parent As New Font("Times New Roman", 11.25, FontStyle.Regular, GraphicsUnit.Point)
    Public Font_CVTongHop_Child As New Font("Times New Roman", 11, FontStyle.Italic, GraphicsUnit.Point)

    ''' <summary>
    ''' Returns True when every font in the reset was rebuilt and False when any construction threw.
    ''' </summary>
    Function BaseFonts_Reset() As Boolean
        Return _BaseFonts_Reset()
    End Function
    Private Function _BaseFonts_Reset() As Boolean
        ' Fields are assigned one at a time, with no rollback. If an exception occurs, the fonts
        ' before the failing line already hold new values, the later ones keep their old values,
        ' and False is returned.
        Try
            BaseFonts_1075 = New Font(DefaultFontName, 10.75, FontStyle.Regular, GraphicsUnit.Point)
            BaseFonts_1075Bold = New Font(DefaultFontName, 10.75, FontStyle.Bold, GraphicsUnit.Point)
            BaseFonts_105 = New Font(DefaultFontName, 10.5, FontStyle.Regular, GraphicsUnit.Point)
            BaseFonts_105Bold = New Font(DefaultFontName, 10.5, FontStyle.Bold, GraphicsUnit.Point)
            BaseFonts_10Bold = New Font(DefaultFontName, 10, FontStyle.Bold, GraphicsUnit.Point)
            BaseFonts_11 = New Font(DefaultFontName, 11, FontStyle.Regular, GraphicsUnit.Point)
            BaseFonts_11Bold = New Font(DefaultFontName, 11, FontStyle.Bold, GraphicsUnit.Point)
            BaseFonts_Base = New Font(DefaultFontName, DefaultFontSize, FontStyle.Regular, GraphicsUnit.Point)
            ' Must come after the line above so the string reflects the freshly built
            ' BaseFonts_Base.
            BaseFonts_BaseStr = Font2Str(BaseFonts_Base)
            BaseFonts_BaseBold = New Font(DefaultFontName, DefaultFontSize, FontStyle.Bold, GraphicsUnit.Point)
            BaseFonts_BaseItalic = New Font(DefaultFontName, DefaultFontSize, FontStyle.Italic, GraphicsUnit.Point)
            BaseFonts_BaseUnderline = New Font(DefaultFontName, DefaultFontSize, FontStyle.Underline, GraphicsUnit.Point)
            BaseFonts_12 = New Font(DefaultFontName, 12, FontStyle.Regular, GraphicsUnit.Point)
            BaseFonts_12Bold = New Font(DefaultFontName, 12, FontStyle.Bold, GraphicsUnit.Point)

            ' HeaderFont keeps a fixed face and size and ignores the defaults.
            HeaderFont = New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Point)
            ' With DefaultFontSize 11.25 this gives 13.25 pt, although the field's initializer
            ' starts it at 13 pt.
            TieuDeBangFont = New Font(DefaultFontName, DefaultFontSize + 2, FontStyle.Bold, GraphicsUnit.Point)
            TenCongTrinhFont = New Font(DefaultFontName, DefaultFontSize, FontStyle.Bold, GraphicsUnit.Point)
            TenHMFont = New Font(DefaultFontName, DefaultFontSize, FontStyle.Bold, GraphicsUnit.Point)
            GhiChuFont = New Font(DefaultFontName, DefaultFontSize, FontStyle.Italic, GraphicsUnit.Point)
            DVTinhTienFont = New Font(DefaultFontName, DefaultFontSize, FontStyle.Italic, GraphicsUnit.Point)
            TieuDeCotFont = New Font(DefaultFontName, DefaultFontSize, FontStyle.Bold, GraphicsUnit.Point)
            CellFont = New Font(DefaultFontName, DefaultFontSize, FontStyle.Regular, GraphicsUnit.Point)
            CellFontChild = New Font(DefaultFontName, DefaultFontSize, FontStyle.Italic, GraphicsUnit.Point)

            ' DefaultFontSize - 1 gives 10.25 pt at the default size. A DefaultFontSize of 1 or
            ' less makes this size zero or negative, which Font rejects, so the reset stops here
            ' and returns False.
            THMFont = New Font(DefaultFontName, DefaultFontSize - 1, FontStyle.Bold, GraphicsUnit.Point)
            ValueTienFont = New Font(DefaultFontName, DefaultFontSize, FontStyle.Italic, GraphicsUnit.Point)
            CVFont = New Font(DefaultFontName, DefaultFontSize - 1, FontStyle.Italic, GraphicsUnit.Point)
            VTFont = New Font(DefaultFontName, DefaultFontSize, FontStyle.Regular, GraphicsUnit.Point)
            HPFont = New Font(DefaultFontName, DefaultFontSize, FontStyle.Regular, GraphicsUnit.Point)
            MayFont = New Font(DefaultFontName, DefaultFontSize - 1, FontStyle.Bold, GraphicsUnit.Point)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' These are the values used until the first reset. Several differ from what the reset builds:
    ''' TenCongTrinhFont starts at 10 pt, but a reset with the default 11.25 makes it 11.25 pt.
    ''' </summary>
    Public BaseFonts_1075 As New Font("Times New Roman", 10.75, FontStyle.Regular, GraphicsUnit.Point)
    Public BaseFonts_1075Bold As New Font("Times New Roman", 10.75, FontStyle.Bold, GraphicsUnit.Point)
    Public BaseFonts_105 As New Font("Times New Roman", 10.5, FontStyle.Regular, GraphicsUnit.Point)
    Public BaseFonts_105Bold As New Font("Times New Roman", 10.5, FontStyle.Bold, GraphicsUnit.Point)

    Public BaseFonts_10Bold As New Font("Times New Roman", 10, FontStyle.Bold, GraphicsUnit.Point)
    Public BaseFonts_11 As New Font("Times New Roman", 11, FontStyle.Regular, GraphicsUnit.Point)
    Public BaseFonts_11Bold As New Font("Times New Roman", 11, FontStyle.Bold, GraphicsUnit.Point)
    Public BaseFonts_Base As New Font("Times New Roman", 11.25, FontStyle.Regular, GraphicsUnit.Point)
    ''' <summary>
    ''' Module fields initialize in declaration order, so this depends on BaseFonts_Base being
    ''' declared above it.
    ''' </summary>
    Public BaseFonts_BaseStr As String = Font2Str(BaseFonts_Base)
    Public BaseFonts_BaseBold As New Font("Times New Roman", 11.25, FontStyle.Bold, GraphicsUnit.Point)
    Public BaseFonts_BaseItalic As New Font("Times New Roman", 11.25, FontStyle.Italic, GraphicsUnit.Point)
    Public BaseFonts_BaseUnderline As New Font("Times New Roman", 11.25, FontStyle.Underline, GraphicsUnit.Point)
    Public BaseFonts_12 As New Font("Times New Roman", 12, FontStyle.Regular, GraphicsUnit.Point)
    Public BaseFonts_12Bold As New Font("Times New Roman", 12, FontStyle.Bold, GraphicsUnit.Point)

    Public HeaderFont As New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Point)
    Public TieuDeBangFont As New Font("Times New Roman", 13, FontStyle.Bold, GraphicsUnit.Point)
    Public TenCongTrinhFont As New Font("Times New Roman", 10, FontStyle.Bold, GraphicsUnit.Point)
    Public TenHMFont As New Font("Times New Roman", 11, FontStyle.Bold, GraphicsUnit.Point)
    Public GhiChuFont As New Font("Times New Roman", 11, FontStyle.Italic, GraphicsUnit.Point)
    Public DVTinhTienFont As New Font("Times New Roman", 11, FontStyle.Italic, GraphicsUnit.Point)
    Public TieuDeCotFont As New Font("Times New Roman", 11, FontStyle.Bold, GraphicsUnit.Point)
    Public CellFont As New Font("Times New Roman", 11, FontStyle.Regular, GraphicsUnit.Point)
    ''' <summary>
    ''' CellFontBold is not rebuilt by BaseFonts_Reset and always keeps this initial font.
    ''' </summary>
    Public CellFontBold As New Font("Times New Roman", 11, FontStyle.Bold, GraphicsUnit.Point)
    Public CellFontChild As New Font("Times New Roman", 11, FontStyle.Italic, GraphicsUnit.Point)

    Public THMFont As New Font("Times New Roman", 10, FontStyle.Bold, GraphicsUnit.Point)
    Public ValueTienFont As New Font("Times New Roman", 11, FontStyle.Italic, GraphicsUnit.Point)
    Public CVFont As New Font("Times New Roman", 10, FontStyle.Italic, GraphicsUnit.Point)
    Public VTFont As New Font("Times New Roman", 11, FontStyle.Regular, GraphicsUnit.Point)
    Public HPFont As New Font("Times New Roman", 11, FontStyle.Regular, GraphicsUnit.Point)
    Public MayFont As New Font("Times New Roman", 10, FontStyle.Bold, GraphicsUnit.Point)
#End Region 'Các loại Font được tạo

End Module
