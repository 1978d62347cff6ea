' Implements a sheet for one freight-cost layout on top of the shared cCuocOtoSheet grid, and
' exposes it through the iSoltaVex interface. Almost every interface member only forwards to an
' underscored base-class member or field, so the host and the base sheet work on the same state.
' The constructor first maps this layout's column numbers onto the grid's ColIndex_* slots and
' then calls MakeNew. Undo and redo take an item from the _UnRedo history, apply it through
' FillEtaUnReDoItem, and redraw only when that succeeds. The formula-bar handlers keep txt_Focus
' and the bar in step and hand focus back to txt_Focus.
Imports MiraLio.Interfaces
Imports MiraLio.WelroVan
Imports BrameNix

Namespace CuocOto
Partial Public Class cCuocOto_CaoBangThem
    Inherits cCuocOtoSheet
    Implements MiraLio.Interfaces.iSoltaVex
    ''' <summary>
    ''' Assigned only by Initialize.
    ''' </summary>
    Dim objHost As MiraLio.Interfaces.IHost
    Public Sub Initialize(ByVal Host As MiraLio.Interfaces.IHost) Implements MiraLio.Interfaces.iSoltaVex.Initialize
        objHost = Host
    End Sub

    ''' <summary>
    ''' MakeNew runs after every index is assigned, so anything it builds sees this layout's
    ''' mapping. Grid columns 6–15, 19, 20 and 23–29 are set here. Columns 16, 17, 18, 21 and 22
    ''' belong to this class's own ColIndex fields, declared further down.
    ''' </summary>
    Public Sub New()
        ' The shared grid's column indexes of this sheet's layout; the 89 layout's columns it lacks are -1.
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
        ColIndex_DMHaoHut = 20
        ColIndex_TongCuoc = 23
        ColIndex_Nhom = 24
        ColIndex_RowStyle = 25
        ColIndex_RowIndex = 26
        ColIndex_Height = 27
        ColIndex_LastTime = 28
        ColIndex_MoreInfo = 29
        ' Column 19 is assigned out of order. It sits between this class's column 18 and
        ' ColIndex_DMHaoHut at 20.
        ColIndex_ThanhTienBocDo = 19
        ' A value of -1 marks a shared-grid column that this layout does not have.
        ColIndex_CuocSauThue = -1
        ColIndex_CuocTruocThue = -1
        ColIndex_DMNCBocDo = -1
        ColIndex_CuocNangHa = -1
        ColIndex_TTHaoHut = -1
        ColIndex_ChiPhiKhac = -1
        Call MakeNew()
    End Sub
    ''' <summary>
    ''' The Shadows members below only forward to the base-class fields, so the iSoltaVex interface
    ''' reaches the same state the base sheet uses.
    ''' </summary>
    Public Shadows Property Infos() As MiraLio.EtaData.StringHash Implements MiraLio.Interfaces.iSoltaVex.Infos
        Get
            Return _Infos
        End Get
        Set(ByVal value As MiraLio.EtaData.StringHash)
            _Infos = value
        End Set
    End Property
    Public Shadows Property Data() As System.Data.DataTable Implements MiraLio.Interfaces.iSoltaVex.Data
        Get
            Return _Data
        End Get
        Set(ByVal value As System.Data.DataTable)
            ' If the assigned table has no primary key (PrimaryKey is Nothing or empty), its
            ' RowIndex column becomes the key. A table that already has a key keeps it unchanged.
            _Data = value
            If _Data IsNot Nothing Then
                Dim Bool As Boolean = False
                If _Data.PrimaryKey IsNot Nothing Then
                    Bool = _Data.PrimaryKey.Length > 0
                End If
                If Bool = False Then
                    _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes go straight to the base indexed _DataRow, with RowIndex passed through as
    ''' given.
    ''' </summary>
    Public Overrides Property DataRow(ByVal RowIndex As Integer) As System.Data.DataRow Implements MiraLio.Interfaces.iSoltaVex.DataRow
        Get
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

    ''' <summary>
    ''' Returns the base ColWidths as it is, so the values are whatever the base sheet currently
    ''' holds.
    ''' </summary>
    Public Function GetColWidths() As Integer() Implements MiraLio.Interfaces.iSoltaVex.GetColWidths
        Return ColWidths
    End Function
    Public Event CustomEvent As MiraLio.Interfaces.iSoltaVex.CustomEventEventHandler Implements MiraLio.Interfaces.iSoltaVex.CustomEvent
    Public Event ToolBar_Item_SelectedIndexChanged As MiraLio.Interfaces.iSoltaVex.ToolBar_Item_SelectedIndexChangedEventHandler Implements MiraLio.Interfaces.iSoltaVex.ToolBar_Item_SelectedIndexChanged
    Public Event ToolBar_Item_CheckedChanged As MiraLio.Interfaces.iSoltaVex.ToolBar_Item_CheckedChangedEventHandler Implements MiraLio.Interfaces.iSoltaVex.ToolBar_Item_CheckedChanged
    Public Event ToolBar_Item_Click As MiraLio.Interfaces.iSoltaVex.ToolBar_Item_ClickEventHandler Implements MiraLio.Interfaces.iSoltaVex.ToolBar_Item_Click
    Public Overrides Property RangeSelected() As MiraLio.WelroVan.Range Implements MiraLio.Interfaces.iSoltaVex.RangeSelected
    Public Event BeforeRangeSelectionChanged As MiraLio.Interfaces.iSoltaVex.BeforeRangeSelectionChangedEventHandler Implements MiraLio.Interfaces.iSoltaVex.BeforeRangeSelectionChanged
    Public Event RangeSelectionChanged As MiraLio.Interfaces.iSoltaVex.RangeSelectionChangedEventHandler Implements MiraLio.Interfaces.iSoltaVex.RangeSelectionChanged

    ''' <summary>
    ''' gr defaults to Nothing. The choice of drawing target is left to the base _Draw.
    ''' </summary>
    Public Overrides Function Draw(Optional ByRef gr As System.Drawing.Graphics = Nothing) As Boolean Implements MiraLio.Interfaces.iSoltaVex.Draw
        Return _Draw(gr)
    End Function

    ''' <summary>
    ''' Renders the sheet onto a bitmap the size of an A4 page. When the Landscape entry in Infos
    ''' converts to True, width and height swap, so the bitmap is A4Height wide and A4Width tall.
    ''' </summary>
    Public Function Preview() As System.Drawing.Bitmap Implements MiraLio.Interfaces.iSoltaVex.Preview
        Dim bm As System.Drawing.Bitmap
        If BrameNix.Converts.ToBool(Infos.Item("Landscape", False, True)) = True Then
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

    ''' <summary>
    ''' Sets up the toolbar before the context menu.
    ''' </summary>
    Public Sub Initialize_Controls() Implements MiraLio.Interfaces.iSoltaVex.Initialize_Controls
        _Initialize_ToolBar()
        _Initialize_CMS()
    End Sub
    ''' <summary>
    ''' Passes the host form's controls to the base sheet. The formula-bar handlers below use
    ''' txt_Focus and uFormulaBar1, so this call has to come before any of them run.
    ''' </summary>
    Public Sub SetControls( _
        ByVal zpic_Main As System.Windows.Forms.PictureBox, _
        ByVal ztxt_Focus As System.Windows.Forms.TextBox, _
        ByVal zcb_Focus As System.Windows.Forms.ComboBox, _
        ByVal zVScrollBar1 As System.Windows.Forms.VScrollBar, _
        ByVal zHScrollBar1 As System.Windows.Forms.HScrollBar, _
        ByVal zCMS_Main As System.Windows.Forms.ContextMenuStrip, _
        ByVal zpn_ToolBar As System.Windows.Forms.Panel, _
        ByVal zpn_Bottom As System.Windows.Forms.Panel, _
        ByVal zuFormulaBar1 As MiraLio.uFormulaBar) Implements MiraLio.Interfaces.iSoltaVex.SetControls
        _SetControls(zpic_Main, ztxt_Focus, zcb_Focus, zVScrollBar1, zHScrollBar1, zCMS_Main, zpn_ToolBar, zpn_Bottom, zuFormulaBar1)
    End Sub

#Region "Xử lý UnRedo"
#Region "uFormulaBar"

    Friend Overrides Sub uFormulaBar1_FormulaTextBox_GotFocus()
    End Sub
    ''' <summary>
    ''' Copies every keystroke typed in the formula bar into txt_Focus, so the in-cell editor always
    ''' shows the same text.
    ''' </summary>
    Friend Overrides Sub uFormulaBar1_FormulaTextBox_Typing(ByVal txt As String)
        txt_Focus.Text = txt
    End Sub
    ''' <summary>
    ''' Applying the edit only returns focus to txt_Focus. Whatever commits the value happens from
    ''' there.
    ''' </summary>
    Friend Overrides Sub uFormulaBar1_FormulaTextBox_Apply()
        txt_Focus.Focus()
    End Sub

    ''' <summary>
    ''' Cancel resets the bar's text through ShowValueInuFormulaBar before refocusing, so the
    ''' abandoned typing does not stay on screen.
    ''' </summary>
    Friend Overrides Sub uFormulaBar1_FormulaTextBox_Cancel()
        ShowValueInuFormulaBar()
        txt_Focus.Focus()
    End Sub

    Friend Overrides Sub uFormulaBar1_SearchBox_Typing(ByVal txt As String)
    End Sub

    Friend Overrides Sub uFormulaBar1_FindNext(ByVal keyword As String)
    End Sub
    Friend Overrides Sub uFormulaBar1_FindPrev(ByVal keyword As String)
    End Sub


    ''' <summary>
    ''' Sets the same fixed text in the bar whatever cell is selected. Any exception is passed to
    ''' mEEr.Report and is not rethrown.
    ''' </summary>
    Friend Overrides Sub ShowValueInuFormulaBar()
        Try
            Dim sFormula As String = ""
            uFormulaBar1.Formular = sFormula
        Catch ex As Exception
            Call BrameNix.mEEr.Report(ex, "ShowValueInuFormulaBar", "", Nothing)
        End Try
    End Sub


#End Region

    Private Property UnRedo() As MiraLio.EtaUnReDo.cEtaUnReDo
        Get
            Return _UnRedo
        End Get
        Set(ByVal value As MiraLio.EtaUnReDo.cEtaUnReDo)
            _UnRedo = value
        End Set
    End Property
    ''' <summary>
    ''' Returns False when no history object has been attached, and otherwise asks the history.
    ''' </summary>
    Public ReadOnly Property CanUndo() As Boolean Implements MiraLio.Interfaces.iSoltaVex.CanUndo
        Get
            If _UnRedo Is Nothing Then
                Return False
            Else
                Return _UnRedo.CanUndo
            End If
        End Get
    End Property
    Public ReadOnly Property CanRedo() As Boolean Implements MiraLio.Interfaces.iSoltaVex.CanRedo
        Get
            If _UnRedo Is Nothing Then
                Return False
            Else
                Return _UnRedo.CanRedo
            End If
        End Get
    End Property
    Public Overrides Function Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean Implements MiraLio.Interfaces.iSoltaVex.Undo
        Return _Undo(DrawWhenOK)
    End Function
    Public Overrides Function Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean Implements MiraLio.Interfaces.iSoltaVex.Redo
        Return _Redo(DrawWhenOK)
    End Function
    ''' <summary>
    ''' The second argument to FillEtaUnReDoItem is True for undo and False for redo. The result is
    ''' False when the history has no item or when applying the item fails. A caller that undoes
    ''' several steps can pass DrawWhenOK = False and draw once at the end.
    ''' </summary>
    Private Function _Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
        Dim UnRedoItem As MiraLio.EtaUnReDo.cEtaUnReDoItem = _UnRedo.Undo()
        If UnRedoItem Is Nothing Then
            Return False
        Else
            If FillEtaUnReDoItem(UnRedoItem, True) = True Then
                If DrawWhenOK Then Call Draw()
                Return True
            Else
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Mirrors _Undo, but takes the item from _UnRedo.Redo and applies it in the forward direction.
    ''' </summary>
    Private Function _Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
        Dim UnRedoItem As MiraLio.EtaUnReDo.cEtaUnReDoItem = _UnRedo.Redo()
        If UnRedoItem Is Nothing Then
            Return False
        Else
            If FillEtaUnReDoItem(UnRedoItem, False) = True Then
                If DrawWhenOK Then Call Draw()
                Return True
            Else
                Return False
            End If
        End If
    End Function
#End Region

    ''' <summary>
    ''' Holds this layout's calculation-method label; nothing in this class changes it. In the
    ''' column fields below, the formula notes refer to grid columns. For example, with GiaTB
    ''' (column 7) at 50,000 and DMHaoHut (column 20) at 0.5, column 21 gives 25,000. Column 17 adds
    ''' CuocCoBan (column 15) and column 16.
    ''' </summary>
    Dim CachTinhCuocOto As String = "Cao Bằng Thêm"
#Region "Khai báo cột"
    ' The columns of this layout that the shared grid (cCuocOtoSheet) lacks; the others are its ColIndex_*, set in New.
    'Cước thêm (Số nguyên, Nhập, 10d) 
    Friend ColIndex_CuocThem As Integer = 16
    'Thành tiền VỐN (Số nguyên, = +15 + 16, 10d)
    Friend ColIndex_ThanhTienVC As Integer = 17
    'Định mức bốc dỡ (Nhập, 10d)
    Friend ColIndex_DMBocDo As Integer = 18
    'Thành tiền hao hụt (Số nguyên, = +7*20, 10d) 
    Friend ColIndex_ThanhTienHaoHut As Integer = 21
    'Cước hệ số K (Số nguyên, Nhập =ThanhTien*%, 10d) 
    Friend ColIndex_CuocKhac As Integer = 22
#End Region

End Class
End Namespace
