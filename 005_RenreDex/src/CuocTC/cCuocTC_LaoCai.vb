' Declares one part of a sheet class that plugs into a host through the iSoltaVex interface. It
' holds the host reference, fixed column positions, toolbar and menu controls, drawing brushes and
' editing state, and hands most interface members straight to underscore-prefixed routines such as
' _FillData, _Draw, _SetControls and _DisposeComponents. Initialize must run before anything
' relies on objHost, and SetControls supplies the picture box, scroll bars, menus and formula bar
' the sheet draws into. Undo and Redo take an item from the shared _UnRedo history, restore a
' DataTable snapshot through FillEtaUnReDoItem, and redraw only when that restore reports success.
Option Explicit On

Imports MiraLio
Imports MiraLio.WelroVan
Imports MiraLio.EtaData
Imports MiraLio.EtaUnReDo
Imports BrameNix

Namespace CuocTC
    Partial Public Class cCuocTC_LaoCai : Inherits cCuocTCSheet
        Implements MiraLio.Interfaces.iSoltaVex

        ''' <summary>
        ''' Set only by Initialize, so it stays Nothing until the host calls that method.
        ''' </summary>
        Private objHost As MiraLio.Interfaces.IHost
        Public Sub Initialize(Host As MiraLio.Interfaces.IHost) Implements MiraLio.Interfaces.iSoltaVex.Initialize
            objHost = Host
        End Sub

        Public Event CustomEvent As MiraLio.Interfaces.iSoltaVex.CustomEventEventHandler Implements MiraLio.Interfaces.iSoltaVex.CustomEvent
        Public Event ToolBar_Item_SelectedIndexChanged As MiraLio.Interfaces.iSoltaVex.ToolBar_Item_SelectedIndexChangedEventHandler Implements MiraLio.Interfaces.iSoltaVex.ToolBar_Item_SelectedIndexChanged
        Public Event ToolBar_Item_CheckedChanged As MiraLio.Interfaces.iSoltaVex.ToolBar_Item_CheckedChangedEventHandler Implements MiraLio.Interfaces.iSoltaVex.ToolBar_Item_CheckedChanged
        Public Event ToolBar_Item_Click As MiraLio.Interfaces.iSoltaVex.ToolBar_Item_ClickEventHandler Implements MiraLio.Interfaces.iSoltaVex.ToolBar_Item_Click

        ''' <summary>
        ''' Auto-implemented property that overrides the base member and also serves as the
        ''' interface's RangeSelected, so both views read the same value.
        ''' </summary>
        Public Overrides Property RangeSelected As MiraLio.WelroVan.Range Implements MiraLio.Interfaces.iSoltaVex.RangeSelected

        Public Event BeforeRangeSelectionChanged As MiraLio.Interfaces.iSoltaVex.BeforeRangeSelectionChangedEventHandler Implements MiraLio.Interfaces.iSoltaVex.BeforeRangeSelectionChanged

        Public Event RangeSelectionChanged As MiraLio.Interfaces.iSoltaVex.RangeSelectionChangedEventHandler Implements MiraLio.Interfaces.iSoltaVex.RangeSelectionChanged

        ''' <summary>
        ''' Created by its initializer, so it already exists before the constructor body runs;
        ''' CanUndo and CanRedo treat Nothing here as having no history.
        ''' </summary>
        Friend Overrides Property _UnRedo As New MiraLio.EtaUnReDo.cEtaUnReDo
        Friend Overrides Property MeLoadOK As Boolean = False
        ''' <summary>
        ''' Column positions run consecutively from 0 through 22. The Overrides properties are
        ''' declared in the base class, while the plain Friend fields (9 to 14 and 17 to 21) are
        ''' visible only to this class and its partial parts.
        ''' </summary>
        Friend Overrides Property ColIndex_State As Integer = 0

#Region " Column Index "
        Friend Overrides Property ColIndex_STT As Integer = 1
        Friend Overrides Property ColIndex_MSVT As Integer = 2
        Friend Overrides Property ColIndex_TenVT As Integer = 3
        Friend Overrides Property ColIndex_DVTinh As Integer = 4
        Friend Overrides Property ColIndex_KLDonVi As Integer = 5
        Friend Overrides Property ColIndex_NhomHang As Integer = 6
        Friend Overrides Property ColIndex_HinhThucVC As Integer = 7
        Friend Overrides Property ColIndex_CuLy As Integer = 8
        Friend ColIndex_CuocBocXep As Integer = 9
        Friend ColIndex_Cuoc10mDau As Integer = 10
        Friend ColIndex_Cuoc10mTiepTheo As Integer = 11
        Friend ColIndex_HSDoDoc As Integer = 12
        Friend ColIndex_HSKhuVuc As Integer = 13
        Friend ColIndex_ThanhTien As Integer = 14
        Friend Overrides Property ColIndex_ChiPhiKhac As Integer = 15
        Friend Overrides Property ColIndex_TongCuoc As Integer = 16
        Friend ColIndex_Nhom As Integer = 17
        Friend ColIndex_RowStyle As Integer = 18
        Friend ColIndex_RowIndex As Integer = 19
        Friend ColIndex_Height As Integer = 20
        Friend ColIndex_LastTime As Integer = 21
        Friend Overrides Property ColIndex_MoreInfo As Integer = 22
#End Region

        Private WithEvents cb_CachTinhCuoc As ComboBox
        Private WithEvents cb_DSBangCuoc As ComboBox
        Private WithEvents cmd_ThemBangCuoc As Button
        Private WithEvents cmd_SuaBangCuoc As Button
        Private WithEvents cmd_TaiBangCuoc As Button
        Private WithEvents chk_AnVTKoTinhCuoc As CheckBox
        Private WithEvents chk_TinhCPBocDo As CheckBox
        Private Lock_cb_DSBangCuoc_SelectedIndexChanged As Boolean = False

        Private WithEvents mnu_CopyCungDuong As ToolStripMenuItem
        Private WithEvents mnu_UseROUNDUP As ToolStripMenuItem

        Friend Overrides Property VTDaTinhCuoc As New Hashtable
        Private OldHMIndex As Integer = 0
        Dim _VLCount As Integer = 0
        Friend Overrides Property _DSVLs As New Hashtable
        Private _BangCuoc As New cBieuCuocTC_LaoCai
        ''' <summary>
        ''' New String(1) gives an upper bound of 1, so this array and the two after it each hold
        ''' exactly two entries, at indices 0 and 1.
        ''' </summary>
        Friend Overrides Property NhomHangsArr() As String() = New String(1) {"Nhóm 1", "Nhóm 2"}
        Friend Overrides Property HinhThucVCsArr() As String() = New String(1) {"Gánh vác bộ", "P.tiện thô sơ"}
        Private CoTinhCuocBocXepArr() As String = New String(1) {"Có tính", "Không tính"}

        Public txt_TieuDeBang As String = "BẢNG TÍNH CƯỚC BỐC DỠ VÀ VẬN CHUYỂN BỘ"
        Public txt_LuongNCBocXep As String = "Lương nhân công bốc xếp: "
        Public txt_ThueVAT As String = "Thuế VAT:"
        Public txt_HSDieuChinhGiaCuoc As String = "Hệ số điều chỉnh giá cước:"
        ''' <summary>
        ''' Declared without a size, so it is Nothing until some other code assigns an array.
        ''' </summary>
        Public txt_TieuDeCot() As String

        Public Overrides Property Lock_cb_Focus_SelectedIndexChanged As Boolean = False

        Friend Overrides Property FrontX As Integer = -1
        Friend Overrides Property MouseDownColumn As Integer = -1
        Friend Overrides Property MouseDownColumnLeft As Integer
        Friend Overrides Property GridRec As Rectangle

        Friend Overrides Property _ViewDataRowCount As Integer

        Friend Overrides Property LastViewColumn As Integer = -1
        Friend Overrides Property LastVisibleColumn As Integer = -1
        Friend ViewDataRowCountMax As Integer = 10

        Friend ColumnTitleBGBrush As New SolidBrush(AppMain.ColumnTitleBackColor)
        Friend Overrides Property EnableCellBrush As New SolidBrush(AppMain.EnableCellColor)
        Friend Overrides Property ErrorCellBrush As New SolidBrush(AppMain.ErrorCellColor)
        Friend DisableCellBrush As New SolidBrush(Color.FromArgb(214, 214, 214))

        Friend Overrides Property _IsEditing As Boolean = False
        Friend Overrides Property BeginEditValue As String

        Friend Overrides Property Lock_VScrollBar1_ValueChanged As Boolean = False
        Friend Overrides Property Lock_HScrollBar1_ValueChanged As Boolean = False

        Friend Overrides Property StartSelectedCell As New MiraLio.WelroVan.Range(-1, -1, 1, 1)

        Friend Overrides Property MouseDownPoint As Point = Nothing
        Friend Overrides Property MouseMode As String = ""

        Friend CoTinhChiPhiBocDo As Boolean = True
        Friend CoTinhHaoHut As Boolean = True
        Friend CoTinhChiPhiKhac As Boolean = True

        ''' <summary>
        ''' VB runs the field initializers above after the base constructor and before this body.
        ''' This means the hashtables, brushes, _UnRedo and _BangCuoc already exist when MakeNew is
        ''' called.
        ''' </summary>
        Public Sub New()
            MakeNew()
        End Sub

        Public Property Infos() As StringHash Implements MiraLio.Interfaces.iSoltaVex.Infos
            Get
                Return _Infos
            End Get
            Set(value As StringHash)
                _Infos = value
            End Set
        End Property
        Public Property Data() As DataTable Implements MiraLio.Interfaces.IDataGrid.Data
            Get
                Return _Data
            End Get
            Set(value As DataTable)
                _Data = value
                ' Only a non-Nothing table is touched. If it has no primary key, the key is set to
                ' its RowIndex column, so rows can be looked up by that value.
                If _Data IsNot Nothing Then
                    If _Data.PrimaryKey Is Nothing OrElse _Data.PrimaryKey.Length <= 0 Then
                        _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Passes the row index straight to _DataRow in both directions, with no range check here.
        ''' </summary>
        Public Overrides Property DataRow(RowIndex As Integer) As System.Data.DataRow Implements MiraLio.Interfaces.IDataGrid.DataRow
            Get
                Return _DataRow(RowIndex)
            End Get
            Set(value As System.Data.DataRow)
                _DataRow(RowIndex) = value
            End Set
        End Property

        Public Overrides ReadOnly Property RowCount As Integer Implements MiraLio.Interfaces.IDataGrid.RowCount
            Get
                Return _RowCount
            End Get
        End Property

        Public Overrides ReadOnly Property LastRowIndex As Integer Implements MiraLio.Interfaces.IDataGrid.LastRowIndex
            Get
                Return _LastRowIndex
            End Get
        End Property

        ''' <summary>
        ''' FillData, GetColWidths, Draw, DisposeComponents and SetControls are thin forwarders, so
        ''' behaviour changes belong in the underscore routines they call.
        ''' </summary>
        Public Overrides Function FillData() As Boolean Implements MiraLio.Interfaces.IDataGrid.FillData
            Return _FillData()
        End Function

        Public Function GetColWidths() As Integer() Implements MiraLio.Interfaces.IDataGrid.GetColWidths
            Return ColWidths
        End Function

        ''' <summary>
        ''' Draws on the given Graphics, or on Nothing when omitted, and passes False as the second
        ''' argument, where Preview passes True.
        ''' </summary>
        Public Overrides Function Draw(Optional ByRef gr As Graphics = Nothing) As Boolean Implements MiraLio.Interfaces.IEtaCanDraw.Draw
            Return _Draw(gr, False)
        End Function

        Public Function Preview() As System.Drawing.Bitmap Implements MiraLio.Interfaces.IEtaCanDraw.Preview
            Dim bmap As Bitmap
            ' Reads "Landscape" from Infos, with ToBool falling back to True. Landscape gives a
            ' 1169 × 827 bitmap; otherwise width and height are swapped to 827 × 1169.
            If ToBool(Infos.Item("Landscape", "", True), True) Then
                bmap = New Bitmap(1169, 827)
            Else
                bmap = New Bitmap(827, 1169)
            End If
            ' The bitmap's own Graphics is handed to _Draw, so the preview is painted off-screen
            ' and returned as an image.
            Dim gr As Graphics = Graphics.FromImage(bmap)
            _Draw(gr, True)
            Return bmap
        End Function

        Public Sub DisposeComponents() Implements MiraLio.Interfaces.iSoltaVex.DisposeComponents
            _DisposeComponents()
        End Sub

        ''' <summary>
        ''' The toolbar is set up before the context menu strip.
        ''' </summary>
        Public Sub Initialize_Controls() Implements MiraLio.Interfaces.iSoltaVex.Initialize_Controls
            _Initialize_ToolBar()
            _Initialize_CMS()
        End Sub

        ''' <summary>
        ''' All nine controls are forwarded unchanged and in the same order to _SetControls.
        ''' </summary>
        Public Sub SetControls(ByVal zpic_Main As PictureBox, ByVal ztxt_Focus As TextBox, ByVal zcb_Focus As System.Windows.Forms.ComboBox, ByVal zVScrollBar1 As VScrollBar, ByVal zHScrollBar1 As HScrollBar, ByVal zCMS_Main As ContextMenuStrip, ByVal zpn_ToolBar As Panel, ByVal zpn_Bottom As Panel, ByVal zuFormulaBar1 As uFormulaBar) Implements MiraLio.Interfaces.iSoltaVex.SetControls
            _SetControls(zpic_Main, ztxt_Focus, zcb_Focus, zVScrollBar1, zHScrollBar1, zCMS_Main, zpn_ToolBar, zpn_Bottom, zuFormulaBar1)
        End Sub

        Private Sub uFormulaBar1_FormulaTextBox_GotFocus()
        End Sub

        ''' <summary>
        ''' Copies the formula bar text into txt_Focus so the focused editor holds the same value as
        ''' the bar.
        ''' </summary>
        Private Sub uFormulaBar1_FormulaTextBox_Typing(ByVal txt As String)
            txt_Focus.Text = txt
        End Sub

        Private Sub uFormulaBar1_FormulaTextBox_Apply()
            txt_Focus.Focus()
        End Sub

        ''' <summary>
        ''' Rewrites the bar through ShowValueInuFormulaBar first, then returns focus to txt_Focus.
        ''' </summary>
        Private Sub uFormulaBar1_FormulaTextBox_Cancel()
            ShowValueInuFormulaBar()
            txt_Focus.Focus()
        End Sub

        Private Sub uFormulaBar1_SearchBox_Typing(ByVal txt As String)
        End Sub

        Private Sub uFormulaBar1_FindNext(ByVal keyword As String) Handles uFormulaBar1.FindNext
        End Sub

        Private Sub uFormulaBar1_FindPrev(ByVal keyword As String) Handles uFormulaBar1.FindPrev
        End Sub

        Private Sub ShowValueInuFormulaBar()
            Try
                ' Writes VL into the formula bar. Any exception is passed to mEEr.Report with this
                ' routine's name instead of propagating to the caller.
                Dim VL As String = ""
                uFormulaBar1.Formular = VL
            Catch ex As Exception
                mEEr.Report(ex, "ShowValueInuFormulaBar", "", Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Private wrapper over _UnRedo; reading and writing it reaches the same object the Undo
        ''' and Redo paths use.
        ''' </summary>
        Private Property UnRedo As cEtaUnReDo
            Get
                Return _UnRedo
            End Get
            Set(value As cEtaUnReDo)
                _UnRedo = value
            End Set
        End Property

        ''' <summary>
        ''' Returns False when _UnRedo is Nothing; otherwise it reports whatever the history object
        ''' says.
        ''' </summary>
        Public ReadOnly Property CanUndo As Boolean Implements MiraLio.Interfaces.iSoltaVex.CanUndo
            Get
                If _UnRedo Is Nothing Then Return False
                Return _UnRedo.CanUndo
            End Get
        End Property

        Public ReadOnly Property CanRedo As Boolean Implements MiraLio.Interfaces.iSoltaVex.CanRedo
            Get
                If _UnRedo Is Nothing Then Return False
                Return _UnRedo.CanRedo
            End Get
        End Property

        ''' <summary>
        ''' Undo and Redo only forward the DrawWhenOK flag; the work happens in _Undo and _Redo.
        ''' </summary>
        Public Overrides Function Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean Implements MiraLio.Interfaces.iSoltaVex.Undo
            Return _Undo(DrawWhenOK)
        End Function

        Public Overrides Function Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean Implements MiraLio.Interfaces.iSoltaVex.Redo
            Return _Redo(DrawWhenOK)
        End Function

        ''' <summary>
        ''' Takes the next item from _UnRedo.Undo. A Nothing item returns False without drawing.
        ''' Otherwise the item is applied with IsUndo = True, and Draw runs only if that succeeds
        ''' and DrawWhenOK is set.
        ''' </summary>
        Private Function _Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
            Dim Item As cEtaUnReDoItem
            Item = _UnRedo.Undo()
            If Item Is Nothing Then Return False
            If FillEtaUnReDoItem(Item, True) Then
                If DrawWhenOK Then Draw()
                Return True
            Else
                Return False
            End If
        End Function

        Private Function _Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
            Dim Item As cEtaUnReDoItem
            Item = _UnRedo.Redo()
            If Item Is Nothing Then Return False
            ' Mirrors _Undo but passes IsUndo = False, so FillEtaUnReDoItem restores the DataAfter
            ' snapshot instead of DataBefore.
            Dim ok As Boolean = FillEtaUnReDoItem(Item, False)
            If ok Then
                If DrawWhenOK Then Draw()
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Chooses the action from the Item.Type string. Only "DataTable" with a non-Nothing
        ''' snapshot returns True. Every other listed type, any unlisted type, and a Nothing
        ''' snapshot all reach the final Return False. For example, a "CellChanged" item makes Undo
        ''' return False and skip Draw, even though _UnRedo.Undo has already been called.
        ''' </summary>
        Private Function FillEtaUnReDoItem(ByVal Item As cEtaUnReDoItem, ByVal IsUndo As Boolean) As Boolean
            Select Case Item.Type
                Case "DataTable"
                    Dim dt As DataTable
                    ' Undo restores the state before the change and Redo the state after it.
                    If IsUndo Then
                        dt = Item.DataBefore
                    Else
                        dt = Item.DataAfter
                    End If
                    If dt IsNot Nothing Then
                        ' Assigns _Data directly rather than through the Data property, so the
                        ' primary-key step in the Data setter is not run for the restored table.
                        Me._Data = MiraLio.EtaDataTable.mDataTable.Clone(dt, "")
                        Return True
                    End If
                Case "CellChanged"
                Case "RangeChanged"
                Case "DiscreteColumnsRangeChanged"
                Case "Sheet"
                Case "RowInsert"
                Case "RowRemove"
                Case "ColumnInsert"
                Case "ColumnRemove"
            End Select
            Return False
        End Function
    End Class
End Namespace
