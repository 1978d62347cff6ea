' Holds the drawing and layout state of a sheet: its bitmap and Graphics with their size, header
' and row sizes, per-column widths, colours and pens, the hosted controls, and scroll and freeze
' positions. Most members are public fields with defaults set at construction. The only handler
' shown, for mouse down on Pic_Main, has an empty body.
Imports System.ComponentModel
Imports MiraLio.ZendariaData
Imports BrameNix

Partial Public Class cBaseSheet

    Public bmp As Bitmap
    Public gr As Graphics
    Public PicSize As Size

    Public Const A4Width As Integer = 827
    Public Const A4Height As Integer = 1169

    Public RowHeaderWidth As Integer = 27
    Public ColumnHeaderHeight As Integer = 18
    Public DefaultRowHeight As Integer = 20
    ''' <summary>
    ''' Neither array is allocated here, and ColWidth indexes ColWidths directly, so it throws until
    ''' an array is assigned.
    ''' </summary>
    Public RowHeights() As Integer
    Public ColWidths() As Integer

    Public DefaultGridColor As Color = Color.Black
    Public HeaderBackColor As Color = Color.FromArgb(239, 235, 222)
    Public HeaderGridColor As Color = Color.FromArgb(126, 125, 104)
    Public HeaderActiveBackColor As Color = Color.FromArgb(255, 192, 111)
    Public HeaderActiveGridColor As Color = Color.FromArgb(0, 0, 128)
    Public HeaderSelectedColor As Color = Color.FromArgb(0, 63, 144)

    ''' <summary>
    ''' Each pen takes the colour value once when it is built, so assigning DefaultGridColor or
    ''' HeaderGridColor later does not recolour these pens.
    ''' </summary>
    Public GridPen As Pen = New Pen(DefaultGridColor)
    Public GridDotPen As Pen = New Pen(DefaultGridColor)
    Public HeaderGridPen As Pen = New Pen(HeaderGridColor)

    ' Column Auto Hight
    Default Public ReadOnly Property ColWidth(ByVal index As Integer) As Integer
        Get
            ' A width of 0 stays 0, while any other width gets the shared cColumn.hightScreen
            ' added. For example, 70 with an offset of 5 reads as 75. As the default property,
            ' sheet(i) reads it.
            If ColWidths(index) = 0 Then Return ColWidths(index)
            Return ColWidths(index) + cColumn.hightScreen
        End Get
    End Property

    Public WithEvents Pic_Main As PictureBox
    Public WithEvents txt_Focus As TextBox
    Public WithEvents cb_Focus As ComboBox
    Public WithEvents VScrollBar1 As VScrollBar
    Public WithEvents HScrollBar1 As HScrollBar
    Public WithEvents CMS_Main As ContextMenuStrip
    Public WithEvents pn_ToolBar As Panel
    Public WithEvents pn_Bottom As Panel
    Public WithEvents uFormulaBar1 As uFormulaBar

    Public SheetView As cSheetView = New cSheetView()

    Public StartRow As Integer = 0
    Public StartColumn As Integer = 0

    Public FreezeRowCount As Integer = 0
    Public _Infos As StringHash

#Region "Event Handlers"

    Private Sub Pic_Main_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDown


    End Sub

#End Region

End Class
