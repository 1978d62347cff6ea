' Wires one transport-cost sheet layout into the host's sheet interface: it maps its own column
' indexes onto a shared base grid, and most interface members hand off to underscore-prefixed
' members that the base class supplies. The constructor assigns every column index first and then
' calls MakeNew. The remaining members pass calls through to those base members. Data, DataRow,
' RowCount, Infos and the undo/redo store all live in base fields, so this class and the base
' class read and write the same state. Undo pulls the latest item from that store, replays it
' through FillEtaUnReDoItem and redraws only on success.
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports MiraLio.EtaData
Imports MiraLio.EtaData.Statics
Imports RenreDex.Zendaria.EtaData
Imports MiraLio
Imports BrameNix
Imports BrameNix.Converts
Imports BrameNix.Dates
Imports MiraLio.EtaUnReDo
Imports MiraLio.ExcelCells
Imports MiraLio.WelroVan
Imports MiraLio.ThuVienVatLieu
Imports RenreDex.UCs
Imports FenveVia
Imports DalleRa.ExcelIO.Consts
Imports DalleRa.ExcelIO.Utils
Imports UnRARNET
Imports MiraLio.EtaWebRequest
Imports MiraLio.Interfaces
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports System.ComponentModel.Design

Namespace CuocOto
Partial Public Class cCuocOto_QuangBinh
    Inherits cCuocOtoSheet
    Implements iSoltaVex
    Private objHost As IHost
    ''' <summary>
    ''' Keeps the host reference passed in by the caller. The shown members never read it back.
    ''' </summary>
    Public Shadows Sub Initialize(Host As IHost) Implements iSoltaVex.Initialize
        objHost = Host
    End Sub
    Public Shadows Event CustomEvent As iSoltaVex.CustomEventEventHandler Implements iSoltaVex.CustomEvent
    Public Shadows Event ToolBar_Item_SelectedIndexChanged As iSoltaVex.ToolBar_Item_SelectedIndexChangedEventHandler Implements iSoltaVex.ToolBar_Item_SelectedIndexChanged
    Public Shadows Event ToolBar_Item_CheckedChanged As iSoltaVex.ToolBar_Item_CheckedChangedEventHandler Implements iSoltaVex.ToolBar_Item_CheckedChanged
    Public Shadows Event ToolBar_Item_Click As iSoltaVex.ToolBar_Item_ClickEventHandler Implements iSoltaVex.ToolBar_Item_Click

    ''' <summary>
    ''' An auto-implemented property that overrides the base one and also satisfies the interface
    ''' member, so selection state lives on this class.
    ''' </summary>
    Public Overrides Property RangeSelected As Range Implements iSoltaVex.RangeSelected
    Public Shadows Event BeforeRangeSelectionChanged As iSoltaVex.BeforeRangeSelectionChangedEventHandler Implements iSoltaVex.BeforeRangeSelectionChanged
    Public Shadows Event RangeSelectionChanged As iSoltaVex.RangeSelectionChangedEventHandler Implements iSoltaVex.RangeSelectionChanged

    Private CachTinhCuocOto As String = "Quảng Bình"
    'Dinh nghia cac cot
    Friend ColIndex_GiaMua As Integer = 9
    Friend ColIndex_TyLeKL As Integer = 10
    Friend ColIndex_CPKhac As Integer = 17
    Friend ColIndex_ThanhTienVC As Integer = 18
    Friend ColIndex_TongChiPhiVC As Integer = 19

    ''' <summary>
    ''' Columns 20–26 form the TC group: loading, loss, its total, and the two prices up to the site
    ''' boundary.
    ''' </summary>
    Friend ColIndex_TC_DMBocXep As Integer = 20
    Friend ColIndex_TC_TTBocXep As Integer = 21
    Friend ColIndex_TC_DMHaoHut As Integer = 22
    Friend ColIndex_TC_TTHaoHut As Integer = 23
    Friend ColIndex_TC_TongCP As Integer = 24
    Friend ColIndex_GiaVLDenChanCT As Integer = 25
    Friend ColIndex_GiaVLBQDenChanCT As Integer = 26

    ''' <summary>
    ''' Columns 27–37 form the HT group: loading, loss, HinhThuc, CuLy, the two 10 m rates, and its
    ''' totals, ending with the price at the site in column 37.
    ''' </summary>
    Friend ColIndex_HT_DMBocXep As Integer = 27
    Friend ColIndex_HT_TTBocXep As Integer = 28
    Friend ColIndex_HT_DMHaoHut As Integer = 29
    Friend ColIndex_HT_TTHaoHut As Integer = 30
    Friend ColIndex_HT_HinhThuc As Integer = 31
    Friend ColIndex_HT_CuLy As Integer = 32
    Friend ColIndex_HT_DM10mDau As Integer = 33
    Friend ColIndex_HT_DM10mTiep As Integer = 34
    Friend ColIndex_HT_ThanhTien As Integer = 35
    Friend ColIndex_HT_CongCP As Integer = 36
    Friend ColIndex_GiaVLDenHT As Integer = 37


#Region "Cac Object tren Form"
    'ComboBoxs

    'Menu chuot phai


    'Cac danh muc

    Private HT_HinhThucsArr() As String = New String() {"Gánh vác bộ", "PT thô sơ"}




    ''' <summary>
    ''' Has one width per column index 0–43. Index 0 (State) and indexes 38–43 (Nhom through
    ''' MoreInfo) are given width 0, while every visible data column has a positive width.
    ''' </summary>
    Private OrgColWidths() As Integer = New Integer() {0, 35, 60, 133, 57, 48, 43, 45, 61, 77, 41, 90, 44, 48, 36, 42, 47, 54, 51, 55, 38, 50, 47, 50, 53, 71, 72, 41, 50, 45, 48, 89, 32, 39, 42, 49, 50, 61, 0, 0, 0, 0, 0, 0}


#End Region
#Region "Constructor"
    Public Sub New()
        ' The shared grid's column indexes and title for this sheet's layout.
        ColIndex_State = 0
        ColIndex_STT = 1
        ColIndex_MSVT = 2
        ColIndex_TenVT = 3
        ColIndex_DVTinh = 4
        ColIndex_KLDonVi = 5
        ColIndex_BacHang = 6
        ColIndex_HSBacHang = 7
        ColIndex_NguonMua = 8
        ColIndex_PhuongTien = 11
        ColIndex_HSPhuongTien = 12
        ColIndex_LoaiDuong = 13
        ColIndex_CuLy = 14
        ColIndex_TongCuLy = 15
        ColIndex_CuocCoBan = 16
        ColIndex_Nhom = 38
        ColIndex_RowStyle = 39
        ColIndex_RowIndex = 40
        ColIndex_Height = 41
        ColIndex_LastTime = 42
        ColIndex_MoreInfo = 43
        txt_TieuDeBang = "BẢNG TÍNH GIÁ VẬT LIỆU ĐẾN HIỆN TRƯỜNG XÂY DỰNG CÔNG TRÌNH"
        ' The last column and the total (CotTongCuoc AL) is the price at the site; the 89 layout's own columns are absent.
        ColIndex_TongCuoc = ColIndex_GiaVLDenHT
        ' A value of -1 marks a base column that this layout does not have.
        ColIndex_CuocSauThue = -1
        ColIndex_CuocTruocThue = -1
        ColIndex_DMNCBocDo = -1
        ColIndex_CuocNangHa = -1
        ColIndex_ThanhTienBocDo = -1
        ColIndex_GiaTB = -1
        ColIndex_DMHaoHut = -1
        ColIndex_TTHaoHut = -1
        ColIndex_ChiPhiKhac = -1
        ' Runs only after every index and the title above are assigned, so it works with this
        ' layout's values rather than the base defaults.
        MakeNew()

    End Sub

#End Region


#Region "Properties"
    Public Shadows Property Infos() As StringHash Implements iSoltaVex.Infos
        Get
            Return _Infos
        End Get
        Set(ByVal value As StringHash)
            _Infos = value
        End Set
    End Property

    Public Shadows Property Data() As DataTable Implements iSoltaVex.Data
        Get
            Return _Data
        End Get
        Set(ByVal value As DataTable)
            _Data = value
            ' A table assigned without a primary key gets RowIndex as its key. A key that is
            ' already set is left alone, and a Nothing table is stored without changes.
            If Not _Data Is Nothing Then
                If (_Data.PrimaryKey Is Nothing) OrElse (_Data.PrimaryKey.Length <= 0) Then
                    _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
                End If
            End If
        End Set
    End Property

    Public Overrides Property DataRow(ByVal RowIndex As Integer) As DataRow Implements iSoltaVex.DataRow
        'Tra ve Dong thu i cua Data
        Get
            Return _DataRow(RowIndex)
        End Get
        Set(ByVal value As DataRow)
            _DataRow(RowIndex) = value
        End Set
    End Property

    Public Overrides ReadOnly Property RowCount() As Integer Implements iSoltaVex.RowCount
        Get
            Return _RowCount
        End Get
    End Property

    Public Overrides ReadOnly Property LastRowIndex() As Integer Implements iSoltaVex.LastRowIndex
        'Cung cap gia tri RowIndex cuoi cung
        Get
            Return _LastRowIndex
        End Get
    End Property

    Public Overrides Function FillData() As Boolean Implements iSoltaVex.FillData
        Return _FillData()
    End Function

    Public Shadows Function GetColWidths() As Integer() Implements iSoltaVex.GetColWidths
        Return ColWidths
    End Function
#End Region

    Public Overrides Function Draw(Optional ByRef gr As Graphics = Nothing) As Boolean Implements iSoltaVex.Draw
        Return _Draw(gr, False)
    End Function

    Public Shadows Function Preview() As System.Drawing.Bitmap Implements iSoltaVex.Preview
        ' Tao bitmap de ve len do
        Dim ImgWidth As Integer
        ' Landscape is the second argument's default, so the page is wide unless Infos says
        ' otherwise. In that case the width is A4Height and the height is A4Width; in portrait the
        ' two are swapped.
        If Converts.ToBool(Infos("Landscape", basePrinter), True) = True Then
            ImgWidth = A4Height
        Else
            ImgWidth = A4Width
        End If

        Dim ImgHeight As Integer
        ' The height is always the A4 dimension that was not used for the width, so the bitmap is
        ' never square.
        If ImgWidth = A4Height Then ImgHeight = A4Width Else ImgHeight = A4Height
        Dim PreviewBm As Bitmap = New System.Drawing.Bitmap(ImgWidth, ImgHeight)

        Dim PreviewGr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(PreviewBm)
        ' Passes True as the second flag, whereas Draw passes False. The same drawing routine
        ' therefore serves both the screen and this page-sized preview image.
        _Draw(PreviewGr, True)
        Return PreviewBm
    End Function

    Public Shadows Sub DisposeComponents() Implements iSoltaVex.DisposeComponents
        _DisposeComponents()
    End Sub

#Region "Menu Ngu canh"

    Public Shadows Sub Initialize_Controls() Implements iSoltaVex.Initialize_Controls
        _Initialize_ToolBar()
        _Initialize_CMS()

    End Sub
    Public Shadows Sub SetControls(ByVal zpic_Main As PictureBox, ByVal ztxt_Focus As TextBox, ByVal zcb_Focus As ComboBox, ByVal zVScrollBar1 As VScrollBar, ByVal zHScrollBar1 As HScrollBar, ByVal zCMS_Main As ContextMenuStrip, ByVal zpn_ToolBar As Panel, ByVal zpn_Bottom As Panel, ByVal zuFormulaBar1 As MiraLio.uFormulaBar) Implements iSoltaVex.SetControls
        _SetControls(zpic_Main, ztxt_Focus, zcb_Focus, zVScrollBar1, zHScrollBar1, zCMS_Main, zpn_ToolBar, zpn_Bottom, zuFormulaBar1)

    End Sub

    Friend Overrides Sub uFormulaBar1_FormulaTextBox_GotFocus()
    End Sub

    ''' <summary>
    ''' Copies each keystroke from the formula bar into the hidden focus text box, so the cell
    ''' editor holds the same text while the user types.
    ''' </summary>
    Friend Overrides Sub uFormulaBar1_FormulaTextBox_Typing(ByVal txt As String)
        txt_Focus.Text = txt
    End Sub

    Friend Overrides Sub uFormulaBar1_FormulaTextBox_Apply()
        txt_Focus.Focus()
    End Sub

    Friend Overrides Sub uFormulaBar1_FormulaTextBox_Cancel()
        ' Cancelling first rewrites the formula bar from the current value, which throws away the
        ' typed text, and then hands focus back to the cell editor.
        Call ShowValueInuFormulaBar()
        txt_Focus.Focus()
    End Sub

    Friend Overrides Sub uFormulaBar1_SearchBox_Typing(ByVal txt As String)

    End Sub

    Friend Overrides Sub uFormulaBar1_FindNext(ByVal keyword As String)

    End Sub

    Friend Overrides Sub uFormulaBar1_FindPrev(ByVal keyword As String)
    End Sub

    Friend Overrides Sub ShowValueInuFormulaBar()
        Try
            Dim txt As String = ""

            ' The formula bar is always set to an empty string here. Any exception is reported
            ' instead of being thrown to the caller.
            uFormulaBar1.Formular = txt

        Catch ex As Exception
            mEEr.Report(ex, "ShowValueInuFormulaBar", "", Nothing)
        End Try
    End Sub
#End Region

#Region "Ghi DB, Hunt, Undo, Redo"

    Private Property UnRedo As MiraLio.EtaUnReDo.cEtaUnReDo
        Get
            Return _UnRedo
        End Get
        Set(ByVal value As MiraLio.EtaUnReDo.cEtaUnReDo)
            _UnRedo = value
        End Set
    End Property

    Public ReadOnly Property CanUndo() As Boolean Implements iSoltaVex.CanUndo
        Get
            ' Before any undo store exists, this reports False instead of reading through Nothing.
            ' CanRedo below works the same way.
            If _UnRedo Is Nothing Then Return False
            Return _UnRedo.CanUndo
        End Get
    End Property

    Public ReadOnly Property CanRedo() As Boolean Implements iSoltaVex.CanRedo
        Get
            If _UnRedo Is Nothing Then Return False
            Return _UnRedo.CanRedo
        End Get
    End Property


    Public Overrides Function Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean Implements iSoltaVex.Undo
        ' Delegates to the private _Undo. The public Redo below instead calls the base _Redo.
        Return _Undo(DrawWhenOK)
    End Function

    Public Overrides Function Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean Implements iSoltaVex.Redo
        Return _Redo(DrawWhenOK)
    End Function

    Private Overloads Function _Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
        'Lay The huy bo hanh dong vua dc thuc hien ra
        Dim zUndoAction As MiraLio.EtaUnReDo.cEtaUnReDoItem = _UnRedo.Undo

        'Roi Fill lai
        If zUndoAction Is Nothing Then Return False

        ' The undo item is replayed with the True flag. The method returns True only if the fill
        ' succeeds, and it redraws only when the fill succeeds and DrawWhenOK is set. A failed
        ' fill returns False and does not redraw.
        If FillEtaUnReDoItem(zUndoAction, True) = True Then
            If DrawWhenOK = True Then Draw()
            Return True
        Else
            Return False
        End If

    End Function
#End Region

End Class
End Namespace
