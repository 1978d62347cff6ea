' This sheet fits the shared base sheet to the iSoltaVex interface, mostly by passing each
' interface member straight to the matching underscore-prefixed base member. It also fixes the
' zero-based layout of this table's 24 columns, the brushes and the editing, scrolling and
' selection state the base drawing code works with. The Data setter makes sure the table has a
' primary key. Screen drawing and Preview both go through _Draw, and only the flag passed to it
' differs. Undo and redo take whole-DataTable snapshots from _UnRedo, put a clone of one into
' _Data and then redraw.
Imports BrameNix.Converts
Imports MiraLio
Imports BrameNix
Imports BrameNix.SheetCores
Imports MiraLio.WelroVan
Imports MiraLio.Interfaces
Imports EtaDB
Imports EtaEvent
Imports MiraLio.EtaData
Imports BrameNix.Dates
Imports BrameNix.MathUtils
Imports MiraLio.EtaDataTable
Imports BrameNix.io

Imports SpreadsheetGear


Namespace CuocTC
Partial Public Class cCuocTC_1778
    Inherits cCuocTCSheet
    Implements iSoltaVex

    Private objHost As IHost
    Public Shadows Sub Initialize(ByVal Host As IHost) Implements iSoltaVex.Initialize
        objHost = Host
    End Sub


    ''' <summary>
    ''' All construction is left to MakeNew from the base sheet. Controls are attached later through
    ''' SetControls and Initialize_Controls.
    ''' </summary>
    Public Sub New()
        MakeNew()
    End Sub

    ''' <summary>
    ''' These events are declared Shadows, so handlers attached through iSoltaVex bind to this
    ''' class's events and not to any base events of the same name.
    ''' </summary>
    Public Shadows Event CustomEvent As iSoltaVex.CustomEventEventHandler Implements iSoltaVex.CustomEvent
    Public Shadows Event ToolBar_Item_SelectedIndexChanged As iSoltaVex.ToolBar_Item_SelectedIndexChangedEventHandler Implements iSoltaVex.ToolBar_Item_SelectedIndexChanged
    Public Shadows Event ToolBar_Item_CheckedChanged As iSoltaVex.ToolBar_Item_CheckedChangedEventHandler Implements iSoltaVex.ToolBar_Item_CheckedChanged
    Public Shadows Event ToolBar_Item_Click As iSoltaVex.ToolBar_Item_ClickEventHandler Implements iSoltaVex.ToolBar_Item_Click
    Public Overrides Property RangeSelected As MiraLio.WelroVan.Range Implements iSoltaVex.RangeSelected
    Public Shadows Event BeforeRangeSelectionChanged As iSoltaVex.BeforeRangeSelectionChangedEventHandler Implements iSoltaVex.BeforeRangeSelectionChanged
    Public Shadows Event RangeSelectionChanged As iSoltaVex.RangeSelectionChangedEventHandler Implements iSoltaVex.RangeSelectionChanged
    Friend Overrides Property _UnRedo As MiraLio.EtaUnReDo.cEtaUnReDo = New MiraLio.EtaUnReDo.cEtaUnReDo

    Friend Overrides Property MeLoadOK As Boolean = False
    ''' <summary>
    ''' Column positions run from 0 to 23. The Overrides properties replace base values for every
    ''' caller. The Shadows fields only hide base members when accessed through this type, so base
    ''' code that reads those names still sees its own values.
    ''' </summary>
    Friend Overrides Property ColIndex_State As Integer = 0
    Friend Overrides Property ColIndex_STT As Integer = 1
    Friend Overrides Property ColIndex_MSVT As Integer = 2
    Friend Overrides Property ColIndex_TenVT As Integer = 3
    Friend Overrides Property ColIndex_DVTinh As Integer = 4
    Friend Overrides Property ColIndex_NhomHang As Integer = 5
    Friend Shadows ColIndex_DVNhomHang As Integer = 6
    Friend Overrides Property ColIndex_HSQuyDoiDonVi As Integer = 7
    Friend Overrides Property ColIndex_DiaHinh As Integer = 8
    Friend Shadows ColIndex_HSDiaHinh As Integer = 9
    Friend Overrides Property ColIndex_HinhThucVC As Integer = 10
    Friend Shadows ColIndex_DMBocXep As Integer = 11
    Friend Shadows ColIndex_DM10mDau As Integer = 12
    Friend Shadows ColIndex_DM10mTiep As Integer = 13
    Friend Overrides Property ColIndex_CuLy As Integer = 14
    Friend Shadows ColIndex_TongDM As Integer = 15
    Friend Overrides Property ColIndex_ChiPhiKhac As Integer = 16
    Friend Overrides Property ColIndex_TongCuoc As Integer = 17
    Friend Shadows ColIndex_Nhom As Integer = 18
    Friend Shadows ColIndex_RowStyle As Integer = 19
    Friend Shadows ColIndex_RowIndex As Integer = 20
    Friend Shadows ColIndex_Height As Integer = 21
    Friend Shadows ColIndex_LastTime As Integer = 22
    Friend Overrides Property ColIndex_MoreInfo As Integer = 23

    Private Lock_cb_DSBangCuoc_SelectedIndexChanged As Boolean = False

    'Context Menu

    Friend Overrides Property VTDaTinhCuoc As Hashtable = New Hashtable
    Private OldHMIndex As Integer = 0

    Private _VLCount As Integer = 0
    Friend Overrides Property _DSVLs As Hashtable = New Hashtable
    Private _BangCuoc As cBieuCuocTC_1778 = New cBieuCuocTC_1778

    ''' <summary>
    ''' Unlike DiaHinhs and HinhThucVCs, NhomHangs is declared without New, so it stays Nothing
    ''' until something assigns it.
    ''' </summary>
    Dim NhomHangs As Hashtable
    Friend Overrides Property NhomHangsArr() As String()
    Dim DiaHinhs As Hashtable = New Hashtable
    Friend Overrides Property DiaHinhsArr() As String()
    Dim HinhThucVCs As Hashtable = New Hashtable
    Friend Overrides Property HinhThucVCsArr() As String()

    Public txt_TieuDeBang As String = "BẢNG TÍNH CƯỚC BỐC DỠ THỦ CÔNG VÀ TRUNG CHUYỂN BẰNG PHƯƠNG TIỆN THÔ SƠ"
    Public txt_LuongNCBocXep As String = "Lương nhân công bốc xếp: "
    Public txt_HSDieuChinh As String = "Hệ số điều chỉnh:"
    Public txt_TieuDeCot() As String

#Region "Revision Ratio"
    Public Overrides Property Lock_cb_Focus_SelectedIndexChanged As Boolean = False

#End Region

    'Col widths on view--------------------------------||||||||||||||||||||||||||||||||||||||||||||||||||||||||
    Friend Overrides Property FrontX As Integer = -1
    ''' <summary>
    ''' These column-tracking values start at -1, outside any valid column index from 0 to 23.
    ''' </summary>
    Friend Overrides Property MouseDownColumn As Integer = -1
    Friend Overrides Property MouseDownColumnLeft As Integer
    Friend Overrides Property GridRec As System.Drawing.Rectangle
    Friend Overrides Property _ViewDataRowCount As Integer
    Friend Overrides Property LastViewColumn As Integer = -1
    Friend Overrides Property LastVisibleColumn As Integer = -1
    Friend ViewDataRowCountMax As Integer = 10
    ''' <summary>
    ''' Each brush is created once per sheet instance from AppMain colours. DisableCellBrush instead
    ''' uses a fixed grey of RGB(214, 214, 214).
    ''' </summary>
    Friend ColumnTitleBGBrush As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(AppMain.ColumnTitleBackColor)
    Friend Overrides Property EnableCellBrush As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(AppMain.EnableCellColor)
    Friend Overrides Property ErrorCellBrush As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(AppMain.ErrorCellColor)
    Friend DisableCellBrush As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(214, 214, 214))

    Friend Overrides Property _IsEditing As Boolean = False
    Friend Overrides Property BeginEditValue As String

    Friend Overrides Property Lock_VScrollBar1_ValueChanged As Boolean = False
    Friend Overrides Property Lock_HScrollBar1_ValueChanged As Boolean = False

    'Selection-------------------------------------------------------------------------
    Friend Overrides Property StartSelectedCell As Range = New Range(-1, -1, 1, 1)

    '-----------
    Friend Overrides Property MouseDownPoint As New Point()
    Friend Overrides Property MouseMode As String = ""

    Friend CoTinhChiPhiBocDo As Boolean = True
    Friend CoTinhHaoHut As Boolean = True
    Friend CoTinhChiPhiKhac As Boolean = True

    ''' <summary>
    ''' Screen drawing passes False as the second argument of _Draw. Preview passes True, so the two
    ''' renders differ only in that flag and in the Graphics target.
    ''' </summary>
    Public Overrides Function Draw(Optional ByRef gr As System.Drawing.Graphics = Nothing) As Boolean Implements iSoltaVex.Draw
        Return _Draw(gr, False)
    End Function
    'Properties Redefines-------------------------
#Region "Properties Redefines"
    Public Shadows Property Infos As MiraLio.EtaData.StringHash Implements MiraLio.Interfaces.iSoltaVex.Infos
        Get
            Return _Infos
        End Get
        Set(ByVal value As MiraLio.EtaData.StringHash)
            _Infos = value
        End Set
    End Property
    Public Shadows Property Data As DataTable Implements MiraLio.Interfaces.iSoltaVex.Data
        Get
            Return _Data
        End Get
        Set(ByVal value As DataTable)
            ' The setter only swaps the table reference. Any existing primary key is kept, and a
            ' key is added only when PrimaryKey is Nothing or has length 0.
            _Data = value
            If _Data IsNot Nothing Then
                Dim HasKey As Boolean = False
                If _Data.PrimaryKey IsNot Nothing Then
                    HasKey = _Data.PrimaryKey.Length > 0
                End If
                If Not HasKey Then
                    ' Without a key, DataTable.Rows.Find cannot look rows up. Here the RowIndex
                    ' column becomes the single key column. For example, a table loaded with no
                    ' key can then find the row whose RowIndex is 5.
                    _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Row access, RowCount and LastRowIndex are thin pass-throughs to the base sheet's storage.
    ''' </summary>
    Public Overrides Property DataRow(ByVal RowIndex As Integer) As DataRow Implements MiraLio.Interfaces.iSoltaVex.DataRow
        Get
            Return MyBase._DataRow(RowIndex)
        End Get
        Set(ByVal value As DataRow)
            MyBase._DataRow(RowIndex) = value
        End Set
    End Property
    Public Overrides ReadOnly Property RowCount As Integer Implements MiraLio.Interfaces.iSoltaVex.RowCount
        Get
            Return MyBase._RowCount
        End Get
    End Property
    Public Overrides ReadOnly Property LastRowIndex As Integer Implements MiraLio.Interfaces.iSoltaVex.LastRowIndex
        Get
            Return MyBase._LastRowIndex
        End Get
    End Property
    'fill data from STable
    Public Overrides Function FillData() As Boolean Implements iSoltaVex.FillData
        Return _FillData()
    End Function

#End Region 'Done
    Public Function GetColWidths() As Integer() Implements iSoltaVex.GetColWidths
        Return ColWidths
    End Function
    Public Function Preview() As System.Drawing.Bitmap Implements iSoltaVex.Preview
        Dim bm As System.Drawing.Bitmap
        ' ToBool falls back to True, so a missing or unreadable Landscape setting still gives
        ' landscape. Landscape swaps the A4 dimensions, making the bitmap A4Height wide and
        ' A4Width tall.
        If BrameNix.Converts.ToBool(Infos.Item("Landscape", "", True), True) Then
            bm = New Bitmap(A4Height, A4Width)
        Else
            bm = New Bitmap(A4Width, A4Height)
        End If
        Dim gr As System.Drawing.Graphics = Graphics.FromImage(bm)
        ' The page is rendered with the preview flag set to True, and the caller receives the
        ' bitmap.
        _Draw(gr, True)
        Return bm
    End Function

    Public Shadows Sub DisposeComponents() Implements iSoltaVex.DisposeComponents
        MyBase._DisposeComponents()
    End Sub

    Public Shadows Sub Initialize_Controls() Implements iSoltaVex.Initialize_Controls
        ' The toolbar is built before the context menu strip.
        _Initialize_ToolBar()
        _Initialize_CMS()

    End Sub
    Public Shadows Sub SetControls(ByVal zpic_Main As PictureBox, ByVal ztxt_Focus As TextBox, ByVal zcb_Focus As ComboBox, ByVal zVScrollBar1 As VScrollBar, ByVal zHScrollBar1 As HScrollBar, ByVal zCMS_Main As ContextMenuStrip, ByVal zpn_ToolBar As System.Windows.Forms.Panel, ByVal zpn_Bottom As System.Windows.Forms.Panel, ByVal zuFormulaBar1 As uFormulaBar) Implements iSoltaVex.SetControls
        _SetControls(zpic_Main, ztxt_Focus, zcb_Focus, zVScrollBar1, zHScrollBar1, zCMS_Main, zpn_ToolBar, zpn_Bottom, zuFormulaBar1)
    End Sub

#Region "Undo Redo"
    Private Sub uFormulaBar1_FormulaTextBox_GotFocus() Handles uFormulaBar1.FormulaTextBox_GotFocus
    End Sub
    ''' <summary>
    ''' Text typed in the formula bar is copied into txt_Focus on each keystroke, so the in-cell
    ''' editor always holds the same text.
    ''' </summary>
    Private Sub uFormulaBar1_FormulaTextBox_Typing(ByVal txt As String) Handles uFormulaBar1.FormulaTextBox_Typing
        txt_Focus.Text = txt
    End Sub
    ''' <summary>
    ''' Applying only hands focus back to txt_Focus. The typed value is already there from the
    ''' Typing handler.
    ''' </summary>
    Private Sub uFormulaBar1_FormulaTextBox_Apply() Handles uFormulaBar1.FormulaTextBox_Apply
        txt_Focus.Focus()
    End Sub
    Private Sub uFormulaBar1_FormulaTextBox_Cancel() Handles uFormulaBar1.FormulaTextBox_Cancel
        ' Cancel first resets the formula bar text, then returns focus to the cell editor.
        ShowValueInuFormulaBar()
        txt_Focus.Focus()
    End Sub

    Private Sub uFormulaBar1_SearchBox_Typing(ByVal txt As String) Handles uFormulaBar1.SearchBox_Typing
    End Sub
    Private Sub uFormulaBar1_FindNext(ByVal keyword As String) Handles uFormulaBar1.FindNext
    End Sub
    Private Sub uFormulaBar1_FindPrev(ByVal keyword As String) Handles uFormulaBar1.FindPrev

    End Sub


    Private Sub ShowValueInuFormulaBar()
        ' The formula bar is always set to an empty string here. Any exception is reported through
        ' mEEr.Report and not passed on to the caller.
        Try
            Dim FormulaText As String = ""
            uFormulaBar1.Formular = FormulaText
        Catch ex As Exception
            mEEr.Report(ex, "ShowValueInuFormulaBar", "", Nothing)
        End Try
    End Sub
    Private Property UnRedo() As MiraLio.EtaUnReDo.cEtaUnReDo
        Set(ByVal Value As MiraLio.EtaUnReDo.cEtaUnReDo)
            _UnRedo = Value
        End Set
        Get
            Return _UnRedo
        End Get
    End Property
    Public ReadOnly Property CanUndo() As Boolean Implements iSoltaVex.CanUndo
        Get
            ' With no undo manager, both CanUndo and CanRedo report False and do not throw.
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

    ''' <summary>
    ''' Undo and Redo are the public entry points, and each forwards DrawWhenOK unchanged. Passing
    ''' False lets a caller apply several steps and draw once at the end.
    ''' </summary>
    Public Overrides Function Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean Implements iSoltaVex.Undo
        Return _Undo(DrawWhenOK)
    End Function
    Public Overrides Function Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean Implements iSoltaVex.Redo
        Return _Redo(DrawWhenOK)
    End Function

    Private Function _Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
        ' A Nothing item means there is nothing left to undo. The sheet is redrawn only when the
        ' item was applied and DrawWhenOK is True.
        Dim Item As MiraLio.EtaUnReDo.cEtaUnReDoItem = _UnRedo.Undo()
        If Item Is Nothing Then
            Return False
        Else
            If FillEtaUnReDoItem(Item, True) Then
                If DrawWhenOK Then
                    Draw()
                End If
                Return True
            Else
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' This mirrors _Undo but asks FillEtaUnReDoItem for the "after" snapshot. It sets the result
    ''' through the function name, which returns the same values as Return would.
    ''' </summary>
    Private Function _Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
        Dim Item As MiraLio.EtaUnReDo.cEtaUnReDoItem = _UnRedo.Redo()
        If Item Is Nothing Then
            _Redo = False
        Else
            If FillEtaUnReDoItem(Item, False) Then
                If DrawWhenOK Then
                    Draw()
                End If
                _Redo = True
            Else
                _Redo = False
            End If

        End If
    End Function
    Private Function FillEtaUnReDoItem(ByVal Item As MiraLio.EtaUnReDo.cEtaUnReDoItem, ByVal IsUndo As Boolean) As Boolean
        ' Only the "DataTable" item type changes the sheet. Every other listed type falls out of
        ' the Select to the final Return False, exactly like Case Else, so such items report
        ' failure and no redraw happens.
        Select Case Item.Type
            Case "DataTable"
                Dim dt As DataTable
                ' Undo restores DataBefore and redo restores DataAfter. For example, after an
                ' edit, Undo puts back the table as it was before the edit, and a following Redo
                ' puts back the edited table.
                If IsUndo Then
                    dt = Item.DataBefore
                Else
                    dt = Item.DataAfter
                End If
                If dt IsNot Nothing Then
                    ' A clone of the snapshot is stored, not the snapshot object held by the item.
                    ' _Data is set directly, so the primary-key step in the Data setter does not
                    ' run here.
                    _Data = MiraLio.EtaDataTable.mDataTable.Clone(dt, "")
                    Return True
                Else
                    ' An item with no snapshot on the needed side counts as a failure, and the
                    ' sheet is left unchanged.
                    Return False
                End If
            Case "CellChanged"
            Case "RangeChanged"
            Case "DiscreteColumnsRangeChanged"
            Case "Sheet"
            Case "RowInsert"
            Case "RowRemove"
            Case "ColumnInsert"
            Case "ColumnRemove"
            Case Else
                Return False
        End Select
        Return False
    End Function
#End Region

End Class


End Namespace
