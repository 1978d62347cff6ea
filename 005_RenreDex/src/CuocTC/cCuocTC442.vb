' Adapts the inherited truck-freight sheet base class to the iSoltaVex plugin interface. Nearly
' every interface member forwards to an underscore-prefixed member of the base class, so state
' lives in shared base fields. This class also fixes the grid's column layout, default captions,
' brushes and calculation switches. The host hands over its reference through Initialize and its
' form controls through SetControls. Drawing goes through _Draw, either to screen or to an
' off-screen page bitmap for Preview. Undo and redo take an item from the history object, apply
' it, and then redraw.
Imports MiraLio.EtaExcelIO
Imports MiraLio.WelroVan
Imports MiraLio

Namespace CuocTC
    Partial Public Class cCuocTC442
        Inherits CuocOto.cCuocOtoSheet
        Implements Interfaces.iSoltaVex

        ''' <summary>
        ''' Stores the host reference. The constructor does not set objHost, so it stays Nothing
        ''' until the host calls this.
        ''' </summary>
        Public Sub Initialize(Host As Interfaces.IHost) Implements Interfaces.iSoltaVex.Initialize
            objHost = Host
        End Sub


        ''' <summary>
        ''' Under VB rules, the field and auto-property initializers below run before this body.
        ''' MakeNew therefore already sees the column indexes, hashtables and brushes set.
        ''' </summary>
        Public Sub New()
            MakeNew()
        End Sub

        Public Event CustomEvent As Interfaces.iSoltaVex.CustomEventEventHandler Implements Interfaces.iSoltaVex.CustomEvent
        Public Event ToolBar_Item_SelectedIndexChanged As Interfaces.iSoltaVex.ToolBar_Item_SelectedIndexChangedEventHandler Implements Interfaces.iSoltaVex.ToolBar_Item_SelectedIndexChanged
        Public Event ToolBar_Item_CheckedChanged As Interfaces.iSoltaVex.ToolBar_Item_CheckedChangedEventHandler Implements Interfaces.iSoltaVex.ToolBar_Item_CheckedChanged
        Public Event ToolBar_Item_Click As Interfaces.iSoltaVex.ToolBar_Item_ClickEventHandler Implements Interfaces.iSoltaVex.ToolBar_Item_Click
        Public Overrides Property RangeSelected As Range Implements Interfaces.iSoltaVex.RangeSelected
        Public Event BeforeRangeSelectionChanged As Interfaces.iSoltaVex.BeforeRangeSelectionChangedEventHandler Implements Interfaces.iSoltaVex.BeforeRangeSelectionChanged
        Public Event RangeSelectionChanged As Interfaces.iSoltaVex.RangeSelectionChangedEventHandler Implements Interfaces.iSoltaVex.RangeSelectionChanged

        ''' <summary>
        ''' Starts False for each new instance.
        ''' </summary>
        Friend Overrides Property MeLoadOK As Boolean = False
        ''' <summary>
        ''' Grid column positions run from 0 to 30 with no gaps or repeats. For example, TongCuoc is
        ''' column 24 and MoreInfo is the last, column 30. Any change must keep every index unique,
        ''' because each property names one physical column.
        ''' </summary>
        Friend Overrides Property ColIndex_State As Integer = 0
        Friend Overrides Property ColIndex_STT As Integer = 1
        Friend Overrides Property ColIndex_MSVT As Integer = 2
        Friend Overrides Property ColIndex_TenVT As Integer = 3
        Friend Overrides Property ColIndex_DVTinh As Integer = 4
        Friend Overrides Property ColIndex_KLDonVi As Integer = 5
        Friend Overrides Property ColIndex_BacHang As Integer = 6
        Friend Overrides Property ColIndex_HSBacHang As Integer = 7
        Friend Overrides Property ColIndex_NguonMua As Integer = 8
        Friend Overrides Property ColIndex_PhuongTien As Integer = 9
        Friend Overrides Property ColIndex_HSPhuongTien As Integer = 10
        Friend Overrides Property ColIndex_LoaiDuong As Integer = 11
        Friend Overrides Property ColIndex_CuLy As Integer = 12
        Friend Overrides Property ColIndex_TongCuLy As Integer = 13
        Friend Overrides Property ColIndex_CuocCoBan As Integer = 14
        Friend Overrides Property ColIndex_CuocSauThue As Integer = 15
        Friend Overrides Property ColIndex_CuocTruocThue As Integer = 16
        Friend Overrides Property ColIndex_DMNCBocDo As Integer = 17
        Friend Overrides Property ColIndex_CuocNangHa As Integer = 18
        Friend Overrides Property ColIndex_ThanhTienBocDo As Integer = 19
        Friend Overrides Property ColIndex_GiaTB As Integer = 20
        Friend Overrides Property ColIndex_DMHaoHut As Integer = 21
        Friend Overrides Property ColIndex_TTHaoHut As Integer = 22
        Friend Overrides Property ColIndex_ChiPhiKhac As Integer = 23
        Friend Overrides Property ColIndex_TongCuoc As Integer = 24
        Friend Overrides Property ColIndex_Nhom As Integer = 25
        Friend Overrides Property ColIndex_RowStyle As Integer = 26
        Friend Overrides Property ColIndex_RowIndex As Integer = 27
        Friend Overrides Property ColIndex_Height As Integer = 28
        Friend Overrides Property ColIndex_LastTime As Integer = 29
        Friend Overrides Property ColIndex_MoreInfo As Integer = 30

        Friend Overrides Property Lock_cb_DSBangCuoc_SelectedIndexChanged As Boolean = False
        ''' <summary>
        ''' Each instance gets its own empty tables here, so sheets never share lookup or tracking
        ''' data.
        ''' </summary>
        Friend Overrides Property VTDaTinhCuoc As New Hashtable
        Friend Overrides Property OldHMIndex As Integer = 0
        Friend Overrides Property _VLCount As Integer = 0
        Friend Overrides Property _DSVLs As New Hashtable
        Friend Overrides Property _BangCuoc As New RenreDex.Zendaria.EtaData.cNoiSuyCuoc89
        Friend Overrides Property BacHangs As New Hashtable
        ''' <summary>
        ''' These arrays stay Nothing until assigned. Code reading them must cope with that before
        ''' the first fill.
        ''' </summary>
        Friend Overrides Property BacHangsArr() As String()
        Friend Overrides Property PhuongTiens As New Hashtable
        Friend Overrides Property PhuongTiensArr() As String()
        Friend Overrides Property LoaiDuongs As New Hashtable
        Friend Overrides Property LoaiDuongsArr() As String()

#Region "Properties"
        ''' <summary>
        ''' Overloads hides the base member of the same name. Both accessors read and write the
        ''' shared _Infos field directly.
        ''' </summary>
        Public Overloads Property Infos As EtaData.StringHash Implements Interfaces.iSoltaVex.Infos
            Get
                Return _Infos
            End Get
            Set(value As EtaData.StringHash)
                _Infos = value
            End Set
        End Property

        Public Overloads Property Data As DataTable Implements Interfaces.iSoltaVex.Data
            Get
                Return _Data
            End Get
            Set(value As DataTable)
                ' The table is stored first, and a primary key is added only if it lacks one. For
                ' example, a table with no key gets the RowIndex column as its key, while a table
                ' already keyed by another column keeps that key. Setting a DataTable primary key
                ' enforces uniqueness and disallows nulls, so RowIndex values must already satisfy
                ' that.
                _Data = value
                If _Data IsNot Nothing Then
                    ' Treats both a Nothing key array and a zero-length key array as "no key".
                    If Not (_Data.PrimaryKey IsNot Nothing AndAlso _Data.PrimaryKey.Length > 0) Then
                        _Data.PrimaryKey = {_Data.Columns("RowIndex")}
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' The indexer passes RowIndex straight to _DataRow in both directions. Range handling is
        ''' left to that member.
        ''' </summary>
        Public Overloads Overrides Property DataRow(RowIndex As Integer) As DataRow Implements Interfaces.iSoltaVex.DataRow
            Get
                Return _DataRow(RowIndex)
            End Get
            Set(value As DataRow)
                _DataRow(RowIndex) = value
            End Set
        End Property

        ''' <summary>
        ''' Both counters are read-only here and mirror base fields that only the base class
        ''' updates.
        ''' </summary>
        Public Overloads Overrides ReadOnly Property RowCount As Integer Implements Interfaces.iSoltaVex.RowCount
            Get
                Return _RowCount
            End Get
        End Property

        Public Overloads Overrides ReadOnly Property LastRowIndex As Integer Implements Interfaces.iSoltaVex.LastRowIndex
            Get
                Return _LastRowIndex
            End Get
        End Property
#End Region

        Private objHost As Interfaces.IHost

#Region "Code Vẽ Minh họa Giao Diện của từng Sheet File"
        ''' <summary>
        ''' The public fill is a thin pass-through, so the result reports _FillData's own success
        ''' flag.
        ''' </summary>
        Public Overloads Overrides Function FillData() As Boolean Implements Interfaces.iSoltaVex.FillData
            Return _FillData()
        End Function
        Public Function GetColWidths() As Integer() Implements Interfaces.iSoltaVex.GetColWidths
            Return ColWidths
        End Function
#End Region

#Region "Bien Thanh vien Rieng"
        ''' <summary>
        ''' These are the default texts drawn on the sheet: the table title and the labels for
        ''' loading labour, VAT and the freight adjustment factor. They are overridable properties,
        ''' so an instance can replace them.
        ''' </summary>
        Public Overrides Property txt_TieuDeBang As String = "BẢNG TÍNH CƯỚC VẬN CHUYỂN VẬT LIỆU BẰNG Ô TÔ"
        Public Overrides Property txt_LuongNCBocXep As String = "Lương nhân công bốc xếp: "
        Public Overrides Property txt_ThueVAT As String = "Thuế VAT:"
        Public Overrides Property txt_HSDieuChinhGiaCuoc As String = "Hệ số điều chỉnh giá cước:"
        ''' <summary>
        ''' Column header texts have no default and remain Nothing until assigned.
        ''' </summary>
        Public Overrides Property txt_TieuDeCot() As String()
#End Region

#Region "Code Lien Ket Vẽ lại Đoạn code Minh Họa Giao Diện của File"
#Region "Code Xử lý trên Form"

        Public Overrides Property Lock_cb_Focus_SelectedIndexChanged As Boolean = False

#End Region
#End Region

        ''' <summary>
        ''' The -1 start values mean no column has been pressed or viewed yet. Mouse and scroll code
        ''' compare against them.
        ''' </summary>
        Friend Overrides Property FrontX As Integer = -1
        Friend Overrides Property MouseDownColumn As Integer = -1
        Friend Overrides Property MouseDownColumnLeft As Integer
        Friend Overrides Property GridRec As Rectangle
        Friend Overrides Property _ViewDataRowCount As Integer
        Friend Overrides Property LastViewColumn As Integer = -1
        Friend Overrides Property LastVisibleColumn As Integer = -1
        ''' <summary>
        ''' Starts at 10 visible data rows.
        ''' </summary>
        Friend Overrides Property ViewDataRowCountMax As Integer = 10
        ''' <summary>
        ''' Each instance creates its own GDI brushes. Three take their colors from AppMain, and the
        ''' disabled-cell brush uses a fixed grey of 214, 214, 214.
        ''' </summary>
        Friend Overrides Property ColumnTitleBGBrush As New SolidBrush(AppMain.ColumnTitleBackColor)
        Friend Overrides Property EnableCellBrush As New SolidBrush(AppMain.EnableCellColor)
        Friend Overrides Property ErrorCellBrush As New SolidBrush(AppMain.ErrorCellColor)
        Friend Overrides Property DisableCellBrush As New SolidBrush(Color.FromArgb(214, 214, 214))
        Friend Overrides Property _IsEditing As Boolean = False
        Friend Overrides Property BeginEditValue As String
        Friend Overrides Property Lock_VScrollBar1_ValueChanged As Boolean = False
        Friend Overrides Property Lock_HScrollBar1_ValueChanged As Boolean = False
        ''' <summary>
        ''' The selection anchor starts at row and column -1, outside the grid, with a 1 by 1 size.
        ''' </summary>
        Friend Overrides Property StartSelectedCell As New Range(-1, -1, 1, 1)
        Friend Overrides Property MouseDownPoint As Point = Nothing
        Friend Overrides Property MouseMode As String = ""
        ''' <summary>
        ''' All three cost components (loading and unloading, wastage, other costs) are switched on
        ''' by default.
        ''' </summary>
        Friend Overrides Property CoTinhChiPhiBocDo As Boolean = True
        Friend Overrides Property CoTinhHaoHut As Boolean = True
        Friend Overrides Property CoTinhChiPhiKhac As Boolean = True

#Region "Code Mới bắt đầu"
        ''' <summary>
        ''' On-screen drawing passes False to _Draw, and Preview passes True. A Nothing gr leaves
        ''' the choice of Graphics to _Draw.
        ''' </summary>
        Public Overrides Function Draw(Optional ByRef gr As Graphics = Nothing) As Boolean Implements Interfaces.iSoltaVex.Draw
            Return _Draw(gr, False)
        End Function
        ''' <summary>
        ''' The page bitmap is 1169 by 827 in landscape and 827 by 1169 otherwise. The orientation
        ''' comes from the Landscape entry in Infos, converted to Boolean. The caller receives the
        ''' new Bitmap and is responsible for disposing it.
        ''' </summary>
        Public Function Preview() As Drawing.Bitmap Implements Interfaces.iSoltaVex.Preview
            Dim R As Bitmap
            If BrameNix.Converts.ToBool(Infos("Landscape", "", True)) Then
                R = New Bitmap(1169, 827)
            Else
                R = New Bitmap(827, 1169)
            End If
            Dim gr As Graphics = Graphics.FromImage(R)
            _Draw(gr, True)
            Return R
        End Function
        Public Sub DisposeComponents() Implements Interfaces.iSoltaVex.DisposeComponents
            _DisposeComponents()
        End Sub
        ''' <summary>
        ''' Builds the toolbar first, then the context menu.
        ''' </summary>
        Public Sub Initialize_Controls() Implements Interfaces.iSoltaVex.Initialize_Controls
            _Initialize_ToolBar()
            _Initialize_CMS()
        End Sub
        ''' <summary>
        ''' Passes all nine host controls through unchanged, in the same order, to _SetControls.
        ''' </summary>
        Public Sub SetControls(zpic_Main As PictureBox, ztxt_Focus As TextBox, zcb_Focus As ComboBox, zVScrollBar1 As VScrollBar, zHScrollBar1 As HScrollBar, zCMS_Main As ContextMenuStrip, zpn_ToolBar As Panel, zpn_Bottom As Panel, zuFormulaBar1 As uFormulaBar) Implements Interfaces.iSoltaVex.SetControls
            _SetControls(zpic_Main, ztxt_Focus, zcb_Focus, zVScrollBar1, zHScrollBar1, zCMS_Main, zpn_ToolBar, zpn_Bottom, zuFormulaBar1)
        End Sub

        Friend Overrides Sub uFormulaBar1_FormulaTextBox_GotFocus()
        End Sub
        ''' <summary>
        ''' Text typed in the formula bar is copied live into the hidden focus textbox, which holds
        ''' the value being edited.
        ''' </summary>
        Friend Overrides Sub uFormulaBar1_FormulaTextBox_Typing(txt As String)
            txt_Focus.Text = txt
        End Sub
        ''' <summary>
        ''' Returning focus to the focus textbox hands the applied text back to the grid's editing
        ''' path.
        ''' </summary>
        Friend Overrides Sub uFormulaBar1_FormulaTextBox_Apply()
            txt_Focus.Focus()
        End Sub
        ''' <summary>
        ''' Cancel rewrites the formula bar before refocusing, so the typed text is replaced.
        ''' </summary>
        Friend Overrides Sub uFormulaBar1_FormulaTextBox_Cancel()
            ShowValueInuFormulaBar()
            txt_Focus.Focus()
        End Sub
        Friend Overrides Sub uFormulaBar1_SearchBox_Typing(txt As String)
        End Sub
        Friend Overrides Sub uFormulaBar1_FindNext(keyword As String)
        End Sub
        Friend Overrides Sub uFormulaBar1_FindPrev(keyword As String)
        End Sub
        ''' <summary>
        ''' Writes a fixed empty text to the formula bar, whatever the current cell holds. Any
        ''' exception is passed to mEEr.Report instead of propagating to the caller.
        ''' </summary>
        Friend Overrides Sub ShowValueInuFormulaBar()
            Try
                Dim s As String = ""
                uFormulaBar1.Formular = s
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "ShowValueInuFormulaBar", "", Nothing)
            End Try
        End Sub
#End Region

#Region "Undo & Redo"
        ''' <summary>
        ''' Each sheet owns its own undo history, created with the instance.
        ''' </summary>
        Friend Overrides Property _UnRedo As New MiraLio.EtaUnReDo.cEtaUnReDo

        Private Property UnRedo As MiraLio.EtaUnReDo.cEtaUnReDo
            Get
                Return _UnRedo
            End Get
            Set(value As MiraLio.EtaUnReDo.cEtaUnReDo)
                _UnRedo = value
            End Set
        End Property
        ''' <summary>
        ''' Both checks return False when the history object has been set to Nothing, instead of
        ''' failing.
        ''' </summary>
        Public ReadOnly Property CanUndo As Boolean Implements Interfaces.iSoltaVex.CanUndo
            Get
                If _UnRedo Is Nothing Then Return False
                Return _UnRedo.CanUndo
            End Get
        End Property
        Public ReadOnly Property CanRedo As Boolean Implements Interfaces.iSoltaVex.CanRedo
            Get
                If _UnRedo Is Nothing Then Return False
                Return _UnRedo.CanRedo
            End Get
        End Property

        ''' <summary>
        ''' Both public entry points default to redrawing after a successful step.
        ''' </summary>
        Public Overrides Function Undo(Optional DrawWhenOK As Boolean = True) As Boolean Implements Interfaces.iSoltaVex.Undo
            Return _Undo(DrawWhenOK)
        End Function
        Public Overrides Function Redo(Optional DrawWhenOK As Boolean = True) As Boolean Implements Interfaces.iSoltaVex.Redo
            Return _Redo(DrawWhenOK)
        End Function

        ''' <summary>
        ''' Takes the next item from the history. Nothing means there is nothing to undo, so the
        ''' method returns False. The True flag asks FillEtaUnReDoItem to apply the item in the undo
        ''' direction. The sheet redraws only when that apply succeeds and DrawWhenOK is set, so a
        ''' caller can pass False for several steps and draw once at the end.
        ''' </summary>
        Private Function _Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
            Dim it As MiraLio.EtaUnReDo.cEtaUnReDoItem = _UnRedo.Undo
            If it Is Nothing Then Return False
            If FillEtaUnReDoItem(it, True) Then
                If DrawWhenOK Then
                    Dim gr As Graphics = Nothing
                    Draw(gr)
                End If
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Mirrors _Undo but passes False, so FillEtaUnReDoItem replays the item in the redo
        ''' direction. A failed apply returns False without redrawing.
        ''' </summary>
        Private Function _Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
            Dim it As MiraLio.EtaUnReDo.cEtaUnReDoItem = _UnRedo.Redo
            If it Is Nothing Then Return False
            If FillEtaUnReDoItem(it, False) Then
                If DrawWhenOK Then
                    Dim gr As Graphics = Nothing
                    Draw(gr)
                End If
                Return True
            Else
                Return False
            End If
        End Function

#End Region


    End Class

End Namespace
