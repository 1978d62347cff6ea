' Exposes a grid-style worksheet to a host program through the iSoltaVex interface. Most interface
' members forward to underscore-prefixed helpers such as _FillData, _Draw, _Undo and _SetControls.
' The host passes itself to Initialize, hands over the UI controls through SetControls, and builds
' the toolbar and context menu with Initialize_Controls. Data assigned through the Data property
' gets a RowIndex primary key if it has none. Undo and Redo take an item from the shared _UnRedo
' store, replay it through FillEtaUnReDoItem, and redraw only when that succeeds.
Option Explicit On
Option Strict On
Imports System.Drawing
Imports System.Windows.Forms
Imports RenreDex.WelroVan
Imports RenreDex.EtaCommand

Namespace CuocTC
Partial Public Class cCuocTC_DienBien
    Inherits cCuocTCSheet
    Implements MiraLio.Interfaces.iSoltaVex

#Region "Host and Events Handler"

    ''' <summary>
    ''' Host reference supplied by Initialize; it stays Nothing until the host calls Initialize.
    ''' </summary>
    Dim objHost As MiraLio.Interfaces.IHost


    Public Sub Initialize(ByVal Host As MiraLio.Interfaces.IHost) Implements MiraLio.Interfaces.iSoltaVex.Initialize
        objHost = Host
    End Sub

    Public Event CustomEvent As MiraLio.Interfaces.iSoltaVex.CustomEventEventHandler Implements MiraLio.Interfaces.iSoltaVex.CustomEvent

    ''' <summary>
    ''' These toolbar events are declared to satisfy the iSoltaVex contract so that the host can
    ''' attach handlers to them.
    ''' </summary>
    Public Event ToolBar_Item_SelectedIndexChanged As MiraLio.Interfaces.iSoltaVex.ToolBar_Item_SelectedIndexChangedEventHandler Implements MiraLio.Interfaces.iSoltaVex.ToolBar_Item_SelectedIndexChanged
    Public Event ToolBar_Item_CheckedChanged As MiraLio.Interfaces.iSoltaVex.ToolBar_Item_CheckedChangedEventHandler Implements MiraLio.Interfaces.iSoltaVex.ToolBar_Item_CheckedChanged
    Public Event ToolBar_Item_Click As MiraLio.Interfaces.iSoltaVex.ToolBar_Item_ClickEventHandler Implements MiraLio.Interfaces.iSoltaVex.ToolBar_Item_Click
#End Region

#Region "Public Properties and function"

    ''' <summary>
    ''' Toàn bộ Infor của sheet
    ''' </summary>
    Public Property Infos() As MiraLio.EtaData.StringHash Implements MiraLio.Interfaces.iSoltaVex.Infos
        Get
            Return _Infos
        End Get
        Set(ByVal value As MiraLio.EtaData.StringHash)
            _Infos = value
        End Set
    End Property

    ''' <summary>
    ''' Dữ liệu cần hiển thị
    ''' </summary>
    Public Property Data() As DataTable Implements MiraLio.Interfaces.iSoltaVex.Data
        Get
            Return _Data
        End Get
        Set(ByVal value As DataTable)
            ' The table is stored first, so a Nothing value clears the sheet's data and skips the
            ' key setup.
            _Data = value
            If _Data IsNot Nothing Then
                ' A key that already exists is kept. Otherwise RowIndex becomes the key, so the
                ' table is expected to contain a RowIndex column whose values are unique, or
                ' ADO.NET rejects the key.
                If Not (_Data.PrimaryKey IsNot Nothing AndAlso _Data.PrimaryKey.Length > 0) Then
                    _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Lấy dòng Dữ liệu muon sửa
    ''' </summary>
    Public Overrides Property DataRow(ByVal RowIndex As Integer) As System.Data.DataRow Implements MiraLio.Interfaces.iSoltaVex.DataRow
        Get
            Return _DataRow(RowIndex)
        End Get
        Set(ByVal value As System.Data.DataRow)
            _DataRow(RowIndex) = value
        End Set
    End Property

    ''' <summary>
    ''' Số dòng chứa dữ liệu của sheet
    ''' </summary>
    Public Overrides ReadOnly Property RowCount() As Integer Implements MiraLio.Interfaces.iSoltaVex.RowCount
        Get
            Return _RowCount
        End Get
    End Property
    ''' <summary>
    ''' Chỉ số phần tử cuối cùng được chứa trong dataTable
    ''' </summary>
    Public Overrides ReadOnly Property LastRowIndex() As Integer Implements MiraLio.Interfaces.iSoltaVex.LastRowIndex
        Get
            Return _LastRowIndex
        End Get
    End Property

    ''' <summary>
    ''' Hàm nạp dữ liệu vào sheet này
    ''' </summary>
    Public Overrides Function FillData() As Boolean Implements MiraLio.Interfaces.iSoltaVex.FillData
        Return _FillData()
    End Function
    Public Function GetColWidths() As Integer() Implements MiraLio.Interfaces.iSoltaVex.GetColWidths
        Return ColWidths
    End Function

    Public Overrides Property RangeSelected() As MiraLio.WelroVan.Range Implements MiraLio.Interfaces.iSoltaVex.RangeSelected

    Public Event BeforeRangeSelectionChanged As MiraLio.Interfaces.iSoltaVex.BeforeRangeSelectionChangedEventHandler Implements MiraLio.Interfaces.iSoltaVex.BeforeRangeSelectionChanged
    Public Event RangeSelectionChanged As MiraLio.Interfaces.iSoltaVex.RangeSelectionChangedEventHandler Implements MiraLio.Interfaces.iSoltaVex.RangeSelectionChanged

    ''' <summary>
    ''' Screen drawing passes False as the second argument; Preview passes True for the same helper.
    ''' </summary>
    Public Overrides Function Draw(Optional ByRef gr As Graphics = Nothing) As Boolean Implements MiraLio.Interfaces.iSoltaVex.Draw
        Return _Draw(gr, False)
    End Function

    Public Function Preview() As Bitmap Implements MiraLio.Interfaces.iSoltaVex.Preview
        Dim bmp As Bitmap
        ' Orientation comes from the "Landscape" entry in Infos and defaults to True when the
        ' entry cannot be converted. In landscape the width and height are swapped, so the bitmap
        ' is A4Height wide and A4Width tall.
        If BrameNix.Converts.ToBool(Infos.Item("Landscape", "", True), True) Then
            bmp = New Bitmap(A4Height, A4Width)
        Else
            bmp = New Bitmap(A4Width, A4Height)
        End If
        Dim gr As Graphics = Graphics.FromImage(bmp)
        ' The whole sheet is rendered into the bitmap, and the bitmap is returned to the caller,
        ' who owns it from then on.
        _Draw(gr, True)
        Return bmp
    End Function

#End Region



#Region "UnRedo"
    ''' <summary>
    ''' Chứa giá trị giúp Undo giá trị như vật liệu, giá
    ''' </summary>
    Friend Overrides Property _UnRedo As New MiraLio.EtaUnReDo.cEtaUnReDo

    Private Property UnRedo() As MiraLio.EtaUnReDo.cEtaUnReDo
        Get
            Return _UnRedo
        End Get
        Set(ByVal value As MiraLio.EtaUnReDo.cEtaUnReDo)
            _UnRedo = value
        End Set
    End Property
    Public ReadOnly Property CanUndo() As Boolean Implements MiraLio.Interfaces.iSoltaVex.CanUndo
        Get
            ' A missing undo store reports False instead of throwing.
            If _UnRedo Is Nothing Then Return False
            Return _UnRedo.CanUndo
        End Get
    End Property
    Public ReadOnly Property CanRedo() As Boolean Implements MiraLio.Interfaces.iSoltaVex.CanRedo
        Get
            If _UnRedo Is Nothing Then Return False
            Return _UnRedo.CanRedo
        End Get
    End Property
    Public Overrides Function Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean Implements MiraLio.Interfaces.iSoltaVex.Undo
        Return _Undo(DrawWhenOK)
    End Function
    Public Overrides Function Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean Implements MiraLio.Interfaces.iSoltaVex.Redo
        Return _Redo(DrawWhenOK)
    End Function

    ''' <summary>
    ''' Callers can pass DrawWhenOK = False to apply several steps and then draw once at the end.
    ''' </summary>
    Private Function _Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
        ' A Nothing result means there is nothing to undo, so the method returns False and the
        ' sheet is left as it was.
        Dim UnReDoItem = _UnRedo.Undo
        If UnReDoItem Is Nothing Then Return False
        ' True tells FillEtaUnReDoItem to apply the item as an undo; _Redo passes False for the
        ' same item type. The sheet is redrawn only when the replay succeeds.
        If FillEtaUnReDoItem(UnReDoItem, True) Then
            If DrawWhenOK Then Draw()
            Return True
        Else
            Return False
        End If
    End Function
    Private Function _Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
        ' Redo takes its item from the same store as Undo, so an undone step can be redone until a
        ' new change is recorded.
        Dim UnReDoItem = _UnRedo.Redo
        If UnReDoItem Is Nothing Then Return False
        If FillEtaUnReDoItem(UnReDoItem, False) Then
            If DrawWhenOK Then Draw()
            Return True
        Else
            Return False
        End If
    End Function

#End Region


#Region "check chieu rong man hinh"
    Friend Overrides Property MeLoadOK As Boolean = False
#End Region

#Region "Properties"


    ''' <summary>
    ''' Bảng cuoc
    ''' </summary>
    Friend Overrides Property ColIndex_State As Integer = 0
    ''' <summary>
    ''' Column positions run from 0 to 24 with no gaps, with State first and MoreInfo last. Each
    ''' number identifies exactly one column, so two columns must never share a value. The plain
    ''' fields are columns declared only by this sheet; the others override base-class properties.
    ''' </summary>
    Friend Overrides Property ColIndex_STT As Integer = 1
    Friend Overrides Property ColIndex_MSVT As Integer = 2
    Friend Overrides Property ColIndex_TenVT As Integer = 3
    Friend Overrides Property ColIndex_DVTinh As Integer = 4
    Friend Overrides Property ColIndex_NhomHang As Integer = 5
    Friend ColIndex_DVNhomHang As Integer = 6
    Friend ColIndex_HSQuyDoiDV As Integer = 7
    Friend Overrides Property ColIndex_NguonMua As Integer = 8
    Friend Overrides Property ColIndex_HinhThucVC As Integer = 9
    Friend Overrides Property ColIndex_HSHinhThucVC As Integer = 10
    Friend Overrides Property ColIndex_DiaHinh As Integer = 11
    Friend ColIndex_HSDiaHinh As Integer = 12
    Friend Overrides Property ColIndex_CuLy As Integer = 13
    Friend Overrides Property ColIndex_CuLyQuyDoi As Integer = 14
    Friend ColIndex_DMBocDo As Integer = 15
    Friend ColIndex_DMVanChuyen As Integer = 16
    Friend Overrides Property ColIndex_ChiPhiKhac As Integer = 17
    Friend Overrides Property ColIndex_TongCuoc As Integer = 18

    Friend ColIndex_Nhom As Integer = 19

    Friend ColIndex_RowStyle As Integer = 20 'Dinh dang dòng, ví dụ: B: Bold, C: Center 
    Friend ColIndex_RowIndex As Integer = 21
    Friend ColIndex_Height As Integer = 22
    Friend ColIndex_LastTime As Integer = 23
    Friend Overrides Property ColIndex_MoreInfo As Integer = 24

    Dim Lock_cb_DSBangCuoc_SelectedIndexChanged As Boolean = False

    ''' <summary>
    ''' Các vật liệu đã tính cước thì đánh dấu vào đây, tránh lặp
    ''' </summary>
    Friend Overrides Property VTDaTinhCuoc As New System.Collections.Hashtable

    ''' <summary>
    ''' Hình mẫu đang hiển thị
    ''' </summary>
    Dim OldHMIndex As Integer = 0
    ''' <summary>
    ''' Starts at zero for each new sheet instance.
    ''' </summary>
    Dim _VLCount As Integer = 0
    Friend Overrides Property _DSVLs As New System.Collections.Hashtable

    ''' <summary>
    ''' Each sheet gets its own cBieuCuocTC_DienBien instance, created together with the sheet.
    ''' </summary>
    Dim _BangCuoc As New cBieuCuocTC_DienBien

    ''' <summary>
    ''' Each Hashtable here sits next to an array property with a matching name.
    ''' </summary>
    Dim NhomHangs As New Hashtable
    Friend Overrides Property NhomHangsArr() As String()
    Dim HinhThucVCs As New Hashtable
    Friend Overrides Property HinhThucVCsArr() As String()
    Dim DiaHinhs As New Hashtable
    Friend Overrides Property DiaHinhsArr() As String()

    ''' <summary>
    ''' These are public fields, so the caller can replace the default header and label texts before
    ''' the sheet is drawn.
    ''' </summary>
    Public txt_TieuDeBang As String = "BẢNG TÍNH CƯỚC BỐC DỠ VÀ VẬN CHUYỂN BỘ"
    Public txt_LuongNCBocXep As String = "Lương nhân công bốc xếp: "
    Public txt_ThueVAT As String = "Thuế VAT:"
    Public txt_HSDieuChinhGiaCuoc As String = "Hệ số điều chỉnh giá cước:"

#End Region


#Region "khai bao cac bien danh sach"


    ''' <summary>
    ''' Stays Nothing until it is assigned.
    ''' </summary>
    Public txt_TieuDeCot() As String

#End Region


#Region "Thuoc tinh"

    Public Overrides Property Lock_cb_Focus_SelectedIndexChanged As Boolean = False
#End Region

#Region "Selected range"
    ''' <summary>
    ''' Minus one is the starting value, meaning no position or column has been captured yet.
    ''' </summary>
    Friend Overrides Property FrontX As Integer = -1
    Friend Overrides Property MouseDownColumn As Integer = -1
    Friend Overrides Property MouseDownColumnLeft As Integer
    Friend Overrides Property GridRec As Rectangle

    Friend Overrides Property _ViewDataRowCount As Integer
    Friend Overrides Property LastViewColumn As Integer = -1
    Friend Overrides Property LastVisibleColumn As Integer = -1 'Cot nhin thay sau cung phia ben phai Len Man hinh
    Friend ViewDataRowCountMax As Integer = 10

    ''' <summary>
    ''' The brushes are created once per sheet. Three take their colours from AppMain settings; the
    ''' disabled-cell brush uses a fixed grey (214, 214, 214).
    ''' </summary>
    Friend ColumnTitleBGBrush As New SolidBrush(AppMain.ColumnTitleBackColor)

    Friend Overrides Property EnableCellBrush As New SolidBrush(AppMain.EnableCellColor)
    Friend Overrides Property ErrorCellBrush As New SolidBrush(AppMain.ErrorCellColor)
    Friend DisableCellBrush As New SolidBrush(Color.FromArgb(214, 214, 214))

#End Region


#Region "Edit Mode"


    Friend Overrides Property _IsEditing As Boolean = False


    Friend Overrides Property BeginEditValue As String

#End Region


#Region "Vertical Scroll Bar"


    Friend Overrides Property Lock_VScrollBar1_ValueChanged As Boolean = False

    Friend Overrides Property Lock_HScrollBar1_ValueChanged As Boolean = False

#End Region

#Region "Make New"

    ''' <summary>
    ''' The base constructor runs first, so any base state already exists when MakeNew runs.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        MakeNew()
    End Sub

#End Region

#Region "Controls"

    Public Sub DisposeComponents() Implements MiraLio.Interfaces.iSoltaVex.DisposeComponents
        Call _DisposeComponents()
    End Sub
    ''' <summary>
    ''' The toolbar is built before the context menu.
    ''' </summary>
    Public Sub Initialize_Controls() Implements MiraLio.Interfaces.iSoltaVex.Initialize_Controls
        Call _Initialize_ToolBar()
        Call _Initialize_CMS()

    End Sub

    ''' <summary>
    ''' Row and column -1 mark that no anchor cell has been chosen yet, with a span of one cell.
    ''' </summary>
    Friend Overrides Property StartSelectedCell As New MiraLio.WelroVan.Range(-1, -1, 1, 1)
    Friend Overrides Property MouseDownPoint As New Point
    Friend Overrides Property MouseMode As String = "" ' "Rowheader" "ColumnHeader" ""
    ''' <summary>
    ''' These three flags all default to True.
    ''' </summary>
    Friend CoTinhChiPhiBocDo As Boolean = True
    Friend CoTinhHaoHut As Boolean = True
    Friend CoTinhChiPhiKhac As Boolean = True
    ''' <summary>
    ''' All nine controls are forwarded in one call. The formula bar handlers below depend on
    ''' uFormulaBar1 and txt_Focus, so this call must happen before those controls are used.
    ''' </summary>
    Public Sub SetControls(ByVal zpic_Main As PictureBox, ByVal ztxt_Focus As TextBox, ByVal zcb_Focus As ComboBox, ByVal zVScrollBar1 As VScrollBar, ByVal zHScrollBar1 As HScrollBar, ByVal zCMS_Main As ContextMenuStrip, ByVal zpn_ToolBar As Panel, ByVal zpn_Bottom As Panel, ByVal zuFormulaBar1 As MiraLio.uFormulaBar) Implements MiraLio.Interfaces.iSoltaVex.SetControls
        Call _SetControls(zpic_Main, ztxt_Focus, zcb_Focus, zVScrollBar1, zHScrollBar1, zCMS_Main, zpn_ToolBar, zpn_Bottom, zuFormulaBar1)
    End Sub

    Private Sub uFormulaBar1_FormulaTextBox_GotFocus() Handles uFormulaBar1.FormulaTextBox_GotFocus
    End Sub
    ''' <summary>
    ''' Mirrors each keystroke from the formula bar into txt_Focus, so the focus text box holds the
    ''' same text as the bar.
    ''' </summary>
    Private Sub uFormulaBar1_FormulaTextBox_Typing(ByVal txt As String) Handles uFormulaBar1.FormulaTextBox_Typing
        txt_Focus.Text = txt
    End Sub
    Private Sub uFormulaBar1_FormulaTextBox_Apply() Handles uFormulaBar1.FormulaTextBox_Apply
        ' Applying moves keyboard focus back to txt_Focus rather than changing any data itself.
        txt_Focus.Focus()
    End Sub
    Private Sub uFormulaBar1_FormulaTextBox_Cancel() Handles uFormulaBar1.FormulaTextBox_Cancel
        ' Cancelling resets the bar's text first and then moves focus back to txt_Focus.
        ShowValueInuFormulaBar()
        txt_Focus.Focus()
    End Sub


    Private Sub uFormulaBar1_SearchBox_Typing(ByVal txt As String) Handles uFormulaBar1.SearchBox_Typing
    End Sub
    Private Sub uFormulaBar1_FindNext(ByVal keyword As String) Handles uFormulaBar1.FindNext
    End Sub
    Private Sub uFormulaBar1_FindPrev(ByVal keyword As String) Handles uFormulaBar1.FindPrev
    End Sub


    ''' <summary>
    ''' Clears the formula bar's text. Any exception is passed to mEEr.Report together with the
    ''' method name and is not rethrown to the caller.
    ''' </summary>
    Private Sub ShowValueInuFormulaBar()

        Try
            Dim Str As String = ""
            uFormulaBar1.Formular = Str
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "ShowValueInuFormulaBar")
        End Try

    End Sub

#End Region

End Class
End Namespace
