Namespace CuocOto
''' <summary>
''' iSoltaVex of the Cao Bằng sheet: each interface member hands on to the sheet's own state and
''' routines (_Infos, _Data, _FillData, _Draw, _Initialize_ToolBar, ...), as cCuocOto_CaoBangThem does.
''' </summary>
Partial Public Class cCuocOto_CaoBang
    Dim objHost As MiraLio.Interfaces.IHost

    ''' <summary>
    ''' The undo store is made here, and CopyRoutes, Undo and Redo all use it. The column indexes
    ''' below follow the positions in ColumnNames, for example Nhom 23, RowIndex 25 and Height 26.
    ''' </summary>
    Public Sub New()
        _UnRedo = New MiraLio.EtaUnReDo.cEtaUnReDo
        ' The shared grid's column indexes of this sheet's layout (as its rows are filled); the 89 layout's columns
        ' it lacks are -1.
        ColIndex_NguonMua = 6
        ColIndex_GiaTB = 7
        ColIndex_BacHang = 8
        ColIndex_HSBacHang = 9
        ColIndex_PhuongTien = 10
        ColIndex_HSPhuongTien = 11
        ColIndex_LoaiDuong = 12
        ColIndex_CuLy = 13
        ColIndex_TongCuLy = 14
        ColIndex_CuocCoBan = 15
        ColIndex_ThanhTienBocDo = 18
        ColIndex_DMHaoHut = 19
        ColIndex_TongCuoc = 22
        ColIndex_Nhom = 23
        ColIndex_RowStyle = 24
        ColIndex_RowIndex = 25
        ColIndex_Height = 26
        ColIndex_LastTime = 27
        ColIndex_MoreInfo = 28
        ColIndex_CuocSauThue = -1
        ColIndex_CuocTruocThue = -1
        ColIndex_DMNCBocDo = -1
        ColIndex_CuocNangHa = -1
        ColIndex_TTHaoHut = -1
        ColIndex_ChiPhiKhac = -1
        ' MakeNew comes after every column index is set, so anything it does with them sees this
        ' layout's values.
        Call MakeNew()
    End Sub

    Public Sub Initialize(ByVal Host As MiraLio.Interfaces.IHost) Implements MiraLio.Interfaces.iSoltaVex.Initialize
        objHost = Host
    End Sub

    Public Property Infos() As MiraLio.EtaData.StringHash Implements MiraLio.Interfaces.iSoltaVex.Infos
        Get
            Return _Infos
        End Get
        Set(ByVal value As MiraLio.EtaData.StringHash)
            _Infos = value
        End Set
    End Property

    Public Property Data() As System.Data.DataTable Implements MiraLio.Interfaces.iSoltaVex.Data
        Get
            Return _Data
        End Get
        Set(ByVal value As System.Data.DataTable)
            _Data = value
            ' A table set from outside without a key gets RowIndex as its key, the same key
            ' DataClear gives.
            If _Data IsNot Nothing AndAlso (_Data.PrimaryKey Is Nothing OrElse _Data.PrimaryKey.Length = 0) Then
                _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
            End If
        End Set
    End Property

    Public Overrides Property DataRow(ByVal RowIndex As Integer) As System.Data.DataRow Implements MiraLio.Interfaces.iSoltaVex.DataRow
        Get
            ' Rows are found by RowIndex through _DataRow. IsReadOnlyCell and the menu handlers
            ' treat a Nothing result as no row.
            Return _DataRow(RowIndex)
        End Get
        Set(ByVal value As System.Data.DataRow)
            _DataRow(RowIndex) = value
        End Set
    End Property

    Public Overrides ReadOnly Property RowCount() As Integer Implements MiraLio.Interfaces.iSoltaVex.RowCount
        Get
            Return _RowCount
        End Get
    End Property

    Public Overrides ReadOnly Property LastRowIndex() As Integer Implements MiraLio.Interfaces.iSoltaVex.LastRowIndex
        Get
            Return _LastRowIndex
        End Get
    End Property

    Public Overrides Function FillData() As Boolean Implements MiraLio.Interfaces.iSoltaVex.FillData
        Return _FillData()
    End Function

    Public Function GetColWidths() As Integer() Implements MiraLio.Interfaces.iSoltaVex.GetColWidths
        Return ColWidths
    End Function

    Public Event CustomEvent As MiraLio.Interfaces.iSoltaVex.CustomEventEventHandler Implements MiraLio.Interfaces.iSoltaVex.CustomEvent
    Public Event ToolBar_Item_SelectedIndexChanged As MiraLio.Interfaces.iSoltaVex.ToolBar_Item_SelectedIndexChangedEventHandler Implements MiraLio.Interfaces.iSoltaVex.ToolBar_Item_SelectedIndexChanged
    Public Event ToolBar_Item_CheckedChanged As MiraLio.Interfaces.iSoltaVex.ToolBar_Item_CheckedChangedEventHandler Implements MiraLio.Interfaces.iSoltaVex.ToolBar_Item_CheckedChanged
    Public Event ToolBar_Item_Click As MiraLio.Interfaces.iSoltaVex.ToolBar_Item_ClickEventHandler Implements MiraLio.Interfaces.iSoltaVex.ToolBar_Item_Click
    ''' <summary>
    ''' Nothing when no cells are selected. IsReadOnlyCell and the context-menu handlers check this
    ''' before using the range.
    ''' </summary>
    Public Overrides Property RangeSelected() As MiraLio.WelroVan.Range Implements MiraLio.Interfaces.iSoltaVex.RangeSelected
    Public Event BeforeRangeSelectionChanged As MiraLio.Interfaces.iSoltaVex.BeforeRangeSelectionChangedEventHandler Implements MiraLio.Interfaces.iSoltaVex.BeforeRangeSelectionChanged
    Public Event RangeSelectionChanged As MiraLio.Interfaces.iSoltaVex.RangeSelectionChangedEventHandler Implements MiraLio.Interfaces.iSoltaVex.RangeSelectionChanged
    Public Overrides Function Draw(Optional ByRef gr As System.Drawing.Graphics = Nothing) As Boolean Implements MiraLio.Interfaces.iSoltaVex.Draw
        Return _Draw(gr)
    End Function

    ''' <summary>
    ''' The sheet drawn on an A4 page (turned when the sheet's Landscape info is set).
    ''' </summary>
    Public Function Preview() As System.Drawing.Bitmap Implements MiraLio.Interfaces.iSoltaVex.Preview
        Dim bm As System.Drawing.Bitmap
        ' The Landscape info, read as False when absent, swaps the bitmap's width and height.
        If BrameNix.Converts.ToBool(Infos.Item("Landscape", False, True)) Then
            bm = New System.Drawing.Bitmap(A4Height, A4Width)
        Else
            bm = New System.Drawing.Bitmap(A4Width, A4Height)
        End If
        Dim gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bm)
        _Draw(gr, True)
        Return bm
    End Function

    Public Sub DisposeComponents() Implements MiraLio.Interfaces.iSoltaVex.DisposeComponents
        _DisposeComponents()
    End Sub

    Public Sub Initialize_Controls() Implements MiraLio.Interfaces.iSoltaVex.Initialize_Controls
        ' The toolbar is set up first, then the context menu.
        _Initialize_ToolBar()
        _Initialize_CMS()
    End Sub

    Public Sub SetControls(ByVal zpic_Main As System.Windows.Forms.PictureBox, ByVal ztxt_Focus As System.Windows.Forms.TextBox, _
                           ByVal zcb_Focus As System.Windows.Forms.ComboBox, ByVal zVScrollBar1 As System.Windows.Forms.VScrollBar, _
                           ByVal zHScrollBar1 As System.Windows.Forms.HScrollBar, ByVal zCMS_Main As System.Windows.Forms.ContextMenuStrip, _
                           ByVal zpn_ToolBar As System.Windows.Forms.Panel, ByVal zpn_Bottom As System.Windows.Forms.Panel, _
                           ByVal zuFormulaBar1 As MiraLio.uFormulaBar) Implements MiraLio.Interfaces.iSoltaVex.SetControls
        _SetControls(zpic_Main, ztxt_Focus, zcb_Focus, zVScrollBar1, zHScrollBar1, zCMS_Main, zpn_ToolBar, zpn_Bottom, zuFormulaBar1)
    End Sub

    Public ReadOnly Property CanUndo() As Boolean Implements MiraLio.Interfaces.iSoltaVex.CanUndo
        Get
            ' False while there is no undo store.
            Return _UnRedo IsNot Nothing AndAlso _UnRedo.CanUndo
        End Get
    End Property

    Public ReadOnly Property CanRedo() As Boolean Implements MiraLio.Interfaces.iSoltaVex.CanRedo
        Get
            Return _UnRedo IsNot Nothing AndAlso _UnRedo.CanRedo
        End Get
    End Property

    ''' <summary>
    ''' Replays the last stored step backwards (Undo) or forwards (Redo); False when there is none
    ''' or it could not be applied.
    ''' </summary>
    Public Overrides Function Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean Implements MiraLio.Interfaces.iSoltaVex.Undo
        ' The item is taken from the store, and FillEtaUnReDoItem applies it, with True for undo
        ' and False in Redo. A missing item or a failed apply returns False and skips the redraw.
        ' Passing DrawWhenOK as False lets a caller run several steps and draw once.
        Dim Item As MiraLio.EtaUnReDo.cEtaUnReDoItem = _UnRedo.Undo()
        If Item Is Nothing OrElse Not FillEtaUnReDoItem(Item, True) Then Return False
        If DrawWhenOK Then Draw()
        Return True
    End Function

    Public Overrides Function Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean Implements MiraLio.Interfaces.iSoltaVex.Redo
        ' This mirrors Undo, taking the next item forward and applying it with False.
        Dim Item As MiraLio.EtaUnReDo.cEtaUnReDoItem = _UnRedo.Redo()
        If Item Is Nothing OrElse Not FillEtaUnReDoItem(Item, False) Then Return False
        If DrawWhenOK Then Draw()
        Return True
    End Function
End Class
End Namespace
