' Declares the disposal logic and the shared state of a Windows Forms user control: a Bitmap and
' Graphics pair with a picture size, header and default row sizes, per-row heights and per-column
' widths, fonts, colors, brushes and pens, column index fields, a DataTable, selection ranges,
' events and scroll and editing state. Apart from Dispose, the members are fields and events with
' no logic of their own, so their meaning comes from the methods that read and write them.
Imports SpreadsheetGear
Imports SpreadsheetGear.Drawing
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Collections.Generic
Imports Zendaria.Zendaria

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class GridTL
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Only the designer's components container is released, and only on an explicit
            ' Dispose call; when disposing is False (the finalizer path) managed objects must not
            ' be touched, and a Nothing container means no components were created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Sits in Finally so the base UserControl cleanup still runs even if disposing the
            ' components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer


#Region "Variables"

    ''' <summary>
    ''' Bitmap and Graphics start as Nothing like every reference field here, so code using them
    ''' must assign them first; Integer fields start at 0 and Boolean fields at False.
    ''' </summary>
    Private bmp As Bitmap
    Private gr As Graphics
    Private PicSize As Size

    Friend RowHeaderWidth As Integer
    Friend ColumnHeaderHeight As Integer
    Friend DefaultRowHeight As Integer
    Private LastColumnRight As Integer

    Friend StartDataRow As Integer

    Private MeLoadOK As Boolean

    ''' <summary>
    ''' Both arrays start as Nothing rather than empty, so they must be created before any index
    ''' into them.
    ''' </summary>
    Friend RowHeights() As Integer
    Friend ColWidths() As Integer

    'font
    Friend HeaderFont As Font
    Friend TieuDeBangFont As Font
    Friend TenCongTrinhFont As Font
    Friend TenHMFont As Font
    Friend TieuDeCotFont As Font
    Friend CellFont As Font
    Friend TongHMFont As Font

    'color
    Friend DefaultGridColor As Color
    Friend HeaderBackColor As Color
    Friend HeaderGridColor As Color
    Friend HeaderActiveBackColor As Color
    Friend HeaderActiveGridColor As Color
    Friend HeaderSelectedColor As Color
    Friend SelectedCloudColor As Color
    Friend ColumnTitleBackColor As Color

    Friend ColumnTitleBGBrush As SolidBrush
    ''' <summary>
    ''' A class-level Dim declares a Private field, as do the other Dim fields in this class.
    ''' </summary>
    Dim GridPen As Pen
    Dim GridDotPen As Pen
    Dim HeaderGridPen As Pen

    Private SheetView As cSheetView

#Region "Column Indexs"
    Friend ColIndex_State As Integer
    Friend ColIndex_STT As Integer
    Friend ColIndex_MSCV As Integer
    Friend ColIndex_TenCV As Integer
    Friend ColIndex_DVTinh As Integer
    Friend ColIndex_TenCK As Integer
    Friend ColIndex_SoCK As Integer
    Friend ColIndex_Dai As Integer
    Friend ColIndex_Rong As Integer
    Friend ColIndex_Cao As Integer
    Friend ColIndex_HSPhu As Integer
    Friend ColIndex_KLPhu As Integer
    Friend ColIndex_KL As Integer
    Friend ColIndex_DGVL As Integer
    Friend ColIndex_DGVLp As Integer
    Friend ColIndex_DGNC As Integer
    Friend ColIndex_DGM As Integer
    Friend ColIndex_GTVL As Integer
    Friend ColIndex_GTVLp As Integer
    Friend ColIndex_GTNC As Integer
    Friend ColIndex_GTM As Integer
    Friend ColIndex_HSVL As Integer
    Friend ColIndex_HSNC As Integer
    Friend ColIndex_HSM As Integer
    Friend ColIndex_RowIndex As Integer
    Friend ColIndex_Height As Integer
    Friend ColIndex_TenTinh As Integer
    Friend ColIndex_TenDG As Integer
    Friend ColIndex_DG_Goc As Integer
    Friend ColIndex_DG_TB As Integer
    Friend ColIndex_DG_HT As Integer
    Friend ColIndex_VTs As Integer
    Friend ColIndex_TienDo As Integer
    Friend ColIndex_DGChietTinh As Integer
    Friend ColIndex_Infos As Integer
    Friend ColIndex_Nhom As Integer
    Friend ColIndex_MoreInfo As Integer
#End Region

    Private _Data As DataTable
#End Region


    ''' <summary>
    ''' Both bitmaps on this line are Private and start as Nothing.
    ''' </summary>
    Private Img_Expand, Img_Collapse As Bitmap

    Dim GridRec As Rectangle

    Friend LastViewColumn As Integer
    Friend LastVisibleColumn As Integer
    Friend ViewDataRowCountMax As Integer

    Private GiaGoc_Brush As SolidBrush
    Private GiaTB_Brush As SolidBrush
    Private GiaHT_Brush As SolidBrush


    'Selection
    Friend RangeSelected As WelroVan.Range
    Friend StartSelectedCell As WelroVan.Range
    Dim MouseDownPoint As Point

    ''' <summary>
    ''' Both events are declared with their delegate types; handlers run only when the class uses
    ''' RaiseEvent for them.
    ''' </summary>
    Event BeforeRangeSelectionChanged As BeforeRangeSelectionChangedEventHandler
    Event RangeSelectionChanged As RangeSelectionChangedEventHandler

    Dim MouseMode As String
    ''' <summary>
    ''' Both StartRow and ViewDataRowCount are Friend Integer fields from this one declaration.
    ''' </summary>
    Friend StartRow, ViewDataRowCount As Integer
    Private LastViewRowIndex As Integer

    Friend StartColumn As Integer
    Friend ScrollMap() As Integer
    Private VScrollMap As Hashtable

    Friend Lock_VScrollBar1_ValueChanged As Boolean
    Friend Lock_HScrollBar1_ValueChanged As Boolean

    Private _IsEditing As Boolean

    Private EditOnF2 As Boolean
    Private FrontX As Integer
    Private MouseDownColumn As Integer
    Private MouseDownColumnLeft As Integer
    Friend frmFindAndReplaceLocation As Point


    Private CMS_Grid_Opening_Cancel As Boolean

End Class
