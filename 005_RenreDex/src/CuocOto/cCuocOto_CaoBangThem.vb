Imports MiraLio.Interfaces
Imports MiraLio.WelroVan
Imports BrameNix

Namespace CuocOto
Partial Public Class cCuocOto_CaoBangThem
    Inherits MiraLio.cBaseSheet
    Implements MiraLio.Interfaces.iSoltaVex
    ''' <summary>
    ''' This stays Nothing until Initialize is called. The constructor runs MakeNew before any host
    ''' is set.
    ''' </summary>
    Dim objHost As MiraLio.Interfaces.IHost
    Public Sub Initialize(ByVal Host As MiraLio.Interfaces.IHost) Implements MiraLio.Interfaces.iSoltaVex.Initialize
        objHost = Host
    End Sub

    Public Sub New()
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
            _Data = value
            ' A table with no primary key gets the RowIndex column as its key. An existing key,
            ' even on other columns, is kept as it is.
            If _Data IsNot Nothing Then
                Dim Bool As Boolean = False
                ' The key is only added when PrimaryKey is missing or empty. Assigning a table
                ' that already has a key never replaces that key.
                If _Data.PrimaryKey IsNot Nothing Then
                    Bool = _Data.PrimaryKey.Length > 0
                End If
                If Bool = False Then
                    _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
                End If
            End If
        End Set
    End Property
    Public Shadows Property DataRow(ByVal RowIndex As Integer) As System.Data.DataRow Implements MiraLio.Interfaces.iSoltaVex.DataRow
        Get
            Return _DataRow(RowIndex)
        End Get
        Set(ByVal value As System.Data.DataRow)
            _DataRow(RowIndex) = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only through the interface. The row count and last row index change only inside the
    ''' sheet.
    ''' </summary>
    Public Shadows ReadOnly Property RowCount() As Integer Implements MiraLio.Interfaces.iSoltaVex.RowCount
        Get
            Return _RowCount
        End Get
    End Property
    Public Shadows ReadOnly Property LastRowIndex() As Integer Implements MiraLio.Interfaces.iSoltaVex.LastRowIndex
        Get
            Return _LastRowIndex
        End Get
    End Property
    Public Function FillData() As Boolean Implements MiraLio.Interfaces.iSoltaVex.FillData
        Return _FillData()
    End Function

    Public Function GetColWidths() As Integer() Implements MiraLio.Interfaces.iSoltaVex.GetColWidths
        Return ColWidths
    End Function
    Public Event CustomEvent As MiraLio.Interfaces.iSoltaVex.CustomEventEventHandler Implements MiraLio.Interfaces.iSoltaVex.CustomEvent
    Public Event ToolBar_Item_SelectedIndexChanged As MiraLio.Interfaces.iSoltaVex.ToolBar_Item_SelectedIndexChangedEventHandler Implements MiraLio.Interfaces.iSoltaVex.ToolBar_Item_SelectedIndexChanged
    Public Event ToolBar_Item_CheckedChanged As MiraLio.Interfaces.iSoltaVex.ToolBar_Item_CheckedChangedEventHandler Implements MiraLio.Interfaces.iSoltaVex.ToolBar_Item_CheckedChanged
    Public Event ToolBar_Item_Click As MiraLio.Interfaces.iSoltaVex.ToolBar_Item_ClickEventHandler Implements MiraLio.Interfaces.iSoltaVex.ToolBar_Item_Click
    Public Property RangeSelected() As MiraLio.WelroVan.Range Implements MiraLio.Interfaces.iSoltaVex.RangeSelected
    Public Event BeforeRangeSelectionChanged As MiraLio.Interfaces.iSoltaVex.BeforeRangeSelectionChangedEventHandler Implements MiraLio.Interfaces.iSoltaVex.BeforeRangeSelectionChanged
    Public Event RangeSelectionChanged As MiraLio.Interfaces.iSoltaVex.RangeSelectionChangedEventHandler Implements MiraLio.Interfaces.iSoltaVex.RangeSelectionChanged

    Public Function Draw(Optional ByRef gr As System.Drawing.Graphics = Nothing) As Boolean Implements MiraLio.Interfaces.iSoltaVex.Draw
        Return _Draw(gr)
    End Function

    ''' <summary>
    ''' The caller receives the bitmap and owns it. Its size is the A4 page, turned to landscape
    ''' when the sheet's Landscape info is true.
    ''' </summary>
    Public Function Preview() As System.Drawing.Bitmap Implements MiraLio.Interfaces.iSoltaVex.Preview
        Dim bm As System.Drawing.Bitmap
        If Infos.Item("Landscape", , True).ToBool = True Then
            bm = New System.Drawing.Bitmap(PageWidth_A4_Landscape, PageHeight_A4_Landscape)
        Else
            bm = New System.Drawing.Bitmap(PageWidth_A4, PageHeight_A4)
        End If
        Dim gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bm)
        ' Draws onto the bitmap's Graphics rather than onto the sheet control.
        _Draw(gr, True)
        Return bm
    End Function

    Public Sub DisposeComponents() Implements MiraLio.Interfaces.iSoltaVex.DisposeComponents
        _DisposeComponents()
    End Sub

    Public Sub Initialize_Controls() Implements MiraLio.Interfaces.iSoltaVex.Initialize_Controls
        _Initialize_ToolBar()
        _Initialize_CMS()
    End Sub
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

    Private Sub uFormulaBar1_FormulaTextBox_GotFocus() Handles _
        uFormulaBar1.FormulaTextBox_GotFocus
    End Sub
    ''' <summary>
    ''' Text typed in the formula bar is copied into the hidden focus textbox. Cell editing then
    ''' reads the same control whichever box the user types in.
    ''' </summary>
    Private Sub uFormulaBar1_FormulaTextBox_Typing(ByVal txt As String) Handles _
        uFormulaBar1.FormulaTextBox_Typing
        txt_Focus.Text = txt
    End Sub
    ''' <summary>
    ''' Returning focus to the focus textbox after Apply lets the normal cell-editing path take the
    ''' value.
    ''' </summary>
    Private Sub uFormulaBar1_FormulaTextBox_Apply() Handles _
        uFormulaBar1.FormulaTextBox_Apply
        txt_Focus.Focus()
    End Sub

    ''' <summary>
    ''' The formula bar is reset before focus moves back, so the cancelled text is not left on
    ''' screen.
    ''' </summary>
    Private Sub uFormulaBar1_FormulaTextBox_Cancel() Handles _
        uFormulaBar1.FormulaTextBox_Cancel
        ShowValueInuFormulaBar()
        txt_Focus.Focus()
    End Sub

    Private Sub uFormulaBar1_SearchBox_Typing(ByVal txt As String) Handles _
        uFormulaBar1.SearchBox_Typing
    End Sub

    Private Sub uFormulaBar1_FindNext(ByVal keyword As String) Handles _
        uFormulaBar1.FindNext
    End Sub
    Private Sub uFormulaBar1_FindPrev(ByVal keyword As String) Handles _
        uFormulaBar1.FindPrev
    End Sub


    ''' <summary>
    ''' Any error here is reported through mEEr.Report and swallowed. A failure to refresh the
    ''' formula bar therefore never stops the cancel handler from returning focus to the cell.
    ''' </summary>
    Private Sub ShowValueInuFormulaBar()
        Try
            Dim sFormula As String = ""
            uFormulaBar1.Formular = sFormula
        Catch ex As Exception
            Call BrameNix.mEEr.Report(ex, "ShowValueInuFormulaBar", "", Nothing)
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' A new sheet starts with its own empty undo history, so CanUndo and CanRedo are False until
    ''' changes are recorded.
    ''' </summary>
    Dim _UnRedo As New MiraLio.EtaUnReDo.cEtaUnReDo
    Private Property UnRedo() As MiraLio.EtaUnReDo.cEtaUnReDo
        Get
            Return _UnRedo
        End Get
        Set(ByVal value As MiraLio.EtaUnReDo.cEtaUnReDo)
            _UnRedo = value
        End Set
    End Property
    ''' <summary>
    ''' Reports False when the undo manager has been set to Nothing, instead of failing.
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
    ''' <summary>
    ''' DrawWhenOK = False skips the redraw. A caller can then apply several steps and call Draw
    ''' once at the end.
    ''' </summary>
    Public Function Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean Implements MiraLio.Interfaces.iSoltaVex.Undo
        Return _Undo(DrawWhenOK)
    End Function
    Public Function Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean Implements MiraLio.Interfaces.iSoltaVex.Redo
        Return _Redo(DrawWhenOK)
    End Function
    ''' <summary>
    ''' Returns False in two cases: when there is nothing to undo, and when the item could not be
    ''' applied. The sheet is redrawn only after the item is applied successfully.
    ''' </summary>
    Private Function _Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
        Dim UnRedoItem As MiraLio.EtaUnReDo.cEtaUnReDoItem = _UnRedo.Undo()
        If UnRedoItem Is Nothing Then
            Return False
        Else
            ' The second argument is True here and False in _Redo. It tells FillEtaUnReDoItem
            ' which direction the item is being replayed.
            If FillEtaUnReDoItem(UnRedoItem, True) = True Then
                If DrawWhenOK Then Call Draw()
                Return True
            Else
                Return False
            End If
        End If
    End Function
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

    Dim CachTinhCuocOto As String = "Cao Bằng Thêm"
    Dim MeLoadOK As Boolean = False
#Region "Khai báo cột"
    'Các cột số này sẽ không lưu chung với dữ liệu
    Friend ColIndex_State As Integer = 0
    'Các cột Dữ liệu gồm
    'STT (Nhập, 8d) và RowIndex (Number, 3d)
    Friend ColIndex_STT As Integer = 1
    'Mã vật tư (Nhập, 8d)
    Friend ColIndex_MSVT As Integer = 2
    'Tên vật tư (Nhập, 40d)
    Friend ColIndex_TenVT As Integer = 3
    'ĐVT (Nhập, 6d)
    Friend ColIndex_DVTinh As Integer = 4
    'Khối lượng Đơn vị (Nhập, 8d)
    Friend ColIndex_KLDonVi As Integer = 5
    'Nguồn mua (Nhập, 8d)
    Friend ColIndex_NguonMua As Integer = 6
    'Giá thanh thanh (Nhập, 10d)
    Friend ColIndex_GiaTB As Integer = 7
    'Bậc hàng (ComboBox, 20d)
    Friend ColIndex_BacHang As Integer = 8
    'Hệ số Bậc hàng (Nhập, % 10d)
    Friend ColIndex_HSBacHang As Integer = 9
    'Phương tiện (Nhập, 20d)
    Friend ColIndex_PhuongTien As Integer = 10
    'Hệ số Phương tiện (Nhập, 10d)
    Friend ColIndex_HSPhuongTien As Integer = 11
    'Loại đường (Nhập+LostFocus, 10d)
    Friend ColIndex_LoaiDuong As Integer = 12
    'Cự ly (Nhập, 8d)
    Friend ColIndex_CuLy As Integer = 13
    'Tổng cước ly (Công thức, 10d)
    Friend ColIndex_TongCuLy As Integer = 14
    'Cước cơ bản (Số nguyên, Nhập, 10d)
    Friend ColIndex_CuocCoBan As Integer = 15
    'Cước thêm (Số nguyên, Nhập, 10d) 
    Friend ColIndex_CuocThem As Integer = 16
    'Thành tiền VỐN (Số nguyên, = +15 + 16, 10d)
    Friend ColIndex_ThanhTienVC As Integer = 17
    'Định mức bốc dỡ (Nhập, 10d)
    Friend ColIndex_DMBocDo As Integer = 18
    'Thành tiền bốc dỡ (Số nguyên, = +7*18, 10d) 
    Friend ColIndex_ThanhTienBocDo As Integer = 19
    'Định mức hao hụt (Nhập, 10d) 
    Friend ColIndex_DMHaoHut As Integer = 20
    'Thành tiền hao hụt (Số nguyên, = +7*20, 10d) 
    Friend ColIndex_ThanhTienHaoHut As Integer = 21
    'Cước hệ số K (Số nguyên, Nhập =ThanhTien*%, 10d) 
    Friend ColIndex_CuocKhac As Integer = 22
    'Tổng cước (Số nguyên, = +17+19+21+22, 10d) 
    Friend ColIndex_TongCuoc As Integer = 23
    'Nhóm (Int, 3d)
    Friend ColIndex_Nhom As Integer = 24
    'RowStyle (Int, 1d)
    Friend ColIndex_RowStyle As Integer = 25
    'RowIndex (Int, 3d)
    Friend ColIndex_RowIndex As Integer = 26
    'Height (Int)
    Friend ColIndex_Height As Integer = 27
    ''' <summary>
    ''' Column indexes run from 0 to 29 without gaps. Renumbering one column shifts every index
    ''' after it.
    ''' </summary>
    Friend ColIndex_LastTime As Integer = 28
    Friend ColIndex_MoreInfo As Integer = 29

#End Region

#Region "Xử lý ComboBoxes ở Tiêu đề"
    Private Lock_cb_DSBangCuoc_SelectedIndexChanged As Boolean = False
#End Region

    ''' <summary>
    ''' This starts empty for every new sheet.
    ''' </summary>
    Dim VTDaTinhCuoc As New Hashtable
    Dim OldHMIndex As Integer = 0
    Private _VLCount As Integer = 0
    Private _DSVLs As New Hashtable
    Friend PPNoiSuy As BrameNix.mEnums.PPNoiSuyEnum = BrameNix.mEnums.PPNoiSuyEnum.TuyenTinh
    Private _BangCuoc As New Zendaria.EtaData.cNoiSuyCuoc89
    Dim BacHangs As New Hashtable
    Dim BacHangsArr() As String
    Dim PhuongTiens As New Hashtable
    Dim PhuongTiensArr() As String
    Dim LoaiDuongs As New Hashtable
    Dim LoaiDuongsArr() As String

#Region "txt"
    Public txt_TieuDeBang As String = "BẢNG TÍNH CƯỚC VẬN CHUYỂN VẬT LIỆU BẰNG Ô TÔ"
    Public txt_LuongNCBocXep As String = "Lương nhân công bốc xếp: "
    Public txt_ThueVAT As String = "Thuế VAT:"
    Public txt_HSDieuChinhGiaCuoc As String = "Hệ số điều chỉnh giá cước:"
    Public txt_TieuDeCot() As String
#End Region

#Region "Xử lý Header"
    Public Lock_cb_Focus_SelectedIndexChanged As Boolean = False

#End Region

#Region "Xử lý DataGridView"
    Dim FrontX As Integer = -1
    Dim MouseDownColumn As Integer = -1
    Dim MouseDownColumnLeft As Integer
    Dim GridRec As System.Drawing.Rectangle
    Dim _ViewDataRowCount As Integer

    Friend LastViewColumn As Integer = -1
    Friend LastVisibleColumn As Integer = -1
    Friend ViewDataRowCountMax As Integer = 10
    ''' <summary>
    ''' These brushes are created once per sheet and kept for its whole lifetime. Only the
    ''' disabled-cell colour is fixed here; the others come from AppMain.
    ''' </summary>
    Friend ColumnTitleBGBrush As New System.Drawing.SolidBrush(AppMain.ColumnTitleBackColor)
    Friend EnableCellBrush As New System.Drawing.SolidBrush(AppMain.EnableCellColor)
    Friend ErrorCellBrush As New System.Drawing.SolidBrush(AppMain.ErrorCellColor)
    Friend DisableCellBrush As New System.Drawing.SolidBrush(Color.FromArgb(214, 214, 214))
#End Region

#Region "mnu_CopyCuoctuHM"


#End Region

#Region "Xử lý nhập liệu"
    Dim _IsEditing As Boolean = False
    Dim BeginEditValue As String
#End Region

#Region "Xử lý VScrollBar"
    Dim Lock_VScrollBar1_ValueChanged As Boolean = False

#End Region

#Region "Xử lý HScrollBar"
    Dim Lock_HScrollBar1_ValueChanged As Boolean = False
#End Region

#Region "Xử lý Select Cell"
    ''' <summary>
    ''' The selection start begins at row and column -1 with a 1 by 1 size.
    ''' </summary>
    Friend StartSelectedCell As New MiraLio.WelroVan.Range(-1, -1, 1, 1)
#End Region

#Region "Xử lý DataRowHeight"
    Dim MouseDownPoint As System.Drawing.Point = Nothing
    Dim MouseMode As String = ""
#End Region

End Class
End Namespace
