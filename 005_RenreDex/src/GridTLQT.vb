' Declares the designer-managed state of a grid user control that ToolboxItem(False) keeps out of
' the toolbox. It holds context menu items, including matching fore-color and back-color palettes
' that each have a default entry, separators and an other-color entry. It also holds a comment
' panel with a text box, a note panel with a rich text box, two buttons and a link label, a
' tooltip, a timer and a quick toolbar. Beside these controls it keeps the selected range,
' mouse-down position data, several Friend ranges, layout arrays and values saved when editing
' begins. Two events let other code react before and after the range selection changes.
Imports MiraLio.WelroVan
Imports MiraLio
Imports System.Threading
Imports System.Drawing

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.ComponentModel.ToolboxItem(False)> _
Partial Public Class GridTLQT
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these fields are WithEvents, assigning a new object to one detaches any
    ''' Handles-clause handlers from the old object and attaches them to the new one. Friend access
    ''' lets other code in the same assembly reach the controls directly.
    ''' </summary>
    Friend WithEvents mnu_ResetHeSo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents TimerAutoScroll As System.Windows.Forms.Timer
    Friend WithEvents mnu_PhanTichVuaAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_VuaThuongPhamAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_DoiDonVi As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' This is the one WithEvents field here whose type is not a System.Windows.Forms type, so its
    ''' events come from TLQuickToolBar itself.
    ''' </summary>
    Friend WithEvents TlQuickToolBar1 As TLQuickToolBar
    Friend WithEvents mnu_FormatCells As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ForeColor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BackColor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Comment As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ForeColor_Default As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator16 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_ForeColor_Black As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ForeColor_White As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ForeColor_DarkRed As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ForeColor_Red As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ForeColor_Orange As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ForeColor_Yellow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ForeColor_LightGreen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ForeColor_Green As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ForeColor_LightBlue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ForeColor_Blue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ForeColor_DarkBlue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ForeColor_Purple As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_ForeColor_OtherColor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BackColor_Default As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator18 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_BackColor_Black As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BackColor_White As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BackColor_DarkRed As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BackColor_Red As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BackColor_Orange As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BackColor_Yellow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BackColor_LightGreen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BackColor_Green As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BackColor_LightBlue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BackColor_Blue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BackColor_DarkBlue As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BackColor_Purple As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator19 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_BackColor_OtherColor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pn_Comment As System.Windows.Forms.Panel
    Friend WithEvents txt_Comment As System.Windows.Forms.TextBox
    Friend WithEvents mnu_Font As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pn_DMNote As System.Windows.Forms.Panel
    Friend WithEvents rtxt_DMInfo As System.Windows.Forms.RichTextBox
    Friend WithEvents pn_DMNoteBottom As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents cmd_ApDungDM As System.Windows.Forms.Button
    Friend WithEvents cmd_KoApDungDM As System.Windows.Forms.Button
    Friend WithEvents lk_TaiDM As System.Windows.Forms.LinkLabel
    Friend WithEvents mnu_DoiPCVua As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator20 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_DoiPCVua222 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_SelectCVDuToan As System.Windows.Forms.ToolStripMenuItem

    '========[KHAI BÁO 1 DÒNG:   BẮT ĐẦU]========

#Region " KHAI BÁO 1 DÒNG "

    ''' <summary>
    ''' Rectangle is a value type, so this holds an empty rectangle at the origin until code assigns
    ''' it.
    ''' </summary>
    Dim TLArea As Rectangle



    '-----------------------------------------------------------------------------------------------

    Public RangeSelected As MiraLio.WelroVan.Range
    ''' <summary>
    ''' A Dim at class level is Private, so only this class can read or set the stored mouse-down
    ''' point.
    ''' </summary>
    Dim MouseDownPoint As Point


    ''' <summary>
    ''' In Visual Basic, RaiseEvent with no handler attached does nothing, so code raising these
    ''' events needs no Nothing check. The Before event is declared first, but only the order of
    ''' RaiseEvent calls decides which one runs first.
    ''' </summary>
    Public Event BeforeRangeSelectionChanged As BeforeRangeSelectionChangedEventHandler
    Public Event RangeSelectionChanged As RangeSelectionChangedEventHandler

    '-----------------------------------------------------------------------------------------------

    Friend rTieuDeBang As MiraLio.WelroVan.Range
    Friend rTenCongTrinh As MiraLio.WelroVan.Range
    Friend rTenHangMuc As MiraLio.WelroVan.Range

    ''' <summary>
    ''' One As clause covering several names gives all four fields the Range type, and each starts
    ''' as Nothing.
    ''' </summary>
    Friend rDienGiaiKL, rDonGia, rThanhTien, rHeSoDieuChinh As MiraLio.WelroVan.Range

#End Region

    '========[KHAI BÁO 1 DÒNG:   KẾT THÚC]========

#Region " words "

    Dim Img_Expand As Bitmap
    Dim Img_Collapse As Bitmap
    ''' <summary>
    ''' Array fields stay Nothing until assigned or ReDim'd, so code that reads them before then
    ''' must allow for Nothing.
    ''' </summary>
    Dim ExpandRecs() As Rectangle
    Dim gr As Graphics
    Dim PicSize As Size

    Dim GridRec As Rectangle

#End Region

    ''' <summary>
    ''' Integer fields start at 0 and BeginEdit_Value starts as Nothing, so a zero or Nothing value
    ''' can also mean the field was never set.
    ''' </summary>
    Dim LastViewRowIndex As Integer
    Dim MouseDownColumnLeft As Integer
    Dim OldRowFormats() As MiraLio.WelroVan.Range
    Dim BeginEdit_Value As String
    Dim BeginEdit_VScrollBarValue As Integer
    ''' <summary>
    ''' RowTops and ColumnRights are arrays that start as Nothing until something fills them.
    ''' </summary>
    Dim RowTops() As Integer
    Dim ColumnRights() As Integer
    ''' <summary>
    ''' CopyingRange is a reference-type field, so it stays Nothing until a Range is assigned to it.
    ''' </summary>
    Dim CopyingRange As MiraLio.WelroVan.Range
    Dim StepMod As Integer
    Dim _OldDMNoteInitRowIndex As Integer

End Class
