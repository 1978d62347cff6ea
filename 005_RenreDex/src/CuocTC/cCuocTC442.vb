Imports MiraLio.EtaExcelIO
Imports MiraLio.WelroVan
Imports MiraLio

Namespace CuocTC
    Partial Public Class cCuocTC442
        Inherits cBaseSheet
        Implements Interfaces.iSoltaVex

        Public Sub Initialize(Host As Interfaces.IHost) Implements Interfaces.iSoltaVex.Initialize
            ' The constructor never sets objHost, so it stays Nothing until the host calls
            ' Initialize. Code that uses the host must not run before that call.
            objHost = Host
        End Sub


        Public Sub New()
            MakeNew()
        End Sub

        Public Event CustomEvent As Interfaces.iSoltaVex.CustomEventEventHandler Implements Interfaces.iSoltaVex.CustomEvent
        Public Event ToolBar_Item_SelectedIndexChanged As Interfaces.iSoltaVex.ToolBar_Item_SelectedIndexChangedEventHandler Implements Interfaces.iSoltaVex.ToolBar_Item_SelectedIndexChanged
        Public Event ToolBar_Item_CheckedChanged As Interfaces.iSoltaVex.ToolBar_Item_CheckedChangedEventHandler Implements Interfaces.iSoltaVex.ToolBar_Item_CheckedChanged
        Public Event ToolBar_Item_Click As Interfaces.iSoltaVex.ToolBar_Item_ClickEventHandler Implements Interfaces.iSoltaVex.ToolBar_Item_Click
        Public Property RangeSelected As Range Implements Interfaces.iSoltaVex.RangeSelected
        Public Event BeforeRangeSelectionChanged As Interfaces.iSoltaVex.BeforeRangeSelectionChangedEventHandler Implements Interfaces.iSoltaVex.BeforeRangeSelectionChanged
        Public Event RangeSelectionChanged As Interfaces.iSoltaVex.RangeSelectionChangedEventHandler Implements Interfaces.iSoltaVex.RangeSelectionChanged

        Private MeLoadOK As Boolean = False
        ''' <summary>
        ''' Column positions run from 0 to 30 with no gaps. Each field holds the fixed position of
        ''' one column, so changing a value moves that column everywhere the field is used.
        ''' </summary>
        Friend ColIndex_State As Integer = 0
        Friend ColIndex_STT As Integer = 1
        Friend ColIndex_MSVT As Integer = 2
        Friend ColIndex_TenVT As Integer = 3
        Friend ColIndex_DVTinh As Integer = 4
        Friend ColIndex_KLDonVi As Integer = 5
        Friend ColIndex_BacHang As Integer = 6
        Friend ColIndex_HSBacHang As Integer = 7
        Friend ColIndex_NguonMua As Integer = 8
        Friend ColIndex_PhuongTien As Integer = 9
        Friend ColIndex_HSPhuongTien As Integer = 10
        Friend ColIndex_LoaiDuong As Integer = 11
        Friend ColIndex_CuLy As Integer = 12
        Friend ColIndex_TongCuLy As Integer = 13
        Friend ColIndex_CuocCoBan As Integer = 14
        Friend ColIndex_CuocSauThue As Integer = 15
        Friend ColIndex_CuocTruocThue As Integer = 16
        Friend ColIndex_DMNCBocDo As Integer = 17
        Friend ColIndex_CuocNangHa As Integer = 18
        Friend ColIndex_ThanhTienBocDo As Integer = 19
        Friend ColIndex_GiaTB As Integer = 20
        Friend ColIndex_DMHaoHut As Integer = 21
        Friend ColIndex_TTHaoHut As Integer = 22
        Friend ColIndex_ChiPhiKhac As Integer = 23
        Friend ColIndex_TongCuoc As Integer = 24
        Friend ColIndex_Nhom As Integer = 25
        Friend ColIndex_RowStyle As Integer = 26
        Friend ColIndex_RowIndex As Integer = 27
        Friend ColIndex_Height As Integer = 28
        Friend ColIndex_LastTime As Integer = 29
        Friend ColIndex_MoreInfo As Integer = 30

        Private Lock_cb_DSBangCuoc_SelectedIndexChanged As Boolean = False
        Private VTDaTinhCuoc As New Hashtable
        Private OldHMIndex As Integer = 0
        Private _VLCount As Integer = 0
        Private _DSVLs As New Hashtable
        Private _BangCuoc As New RenreDex.Zendaria.EtaData.cNoiSuyCuoc89
        Private BacHangs As New Hashtable
        Private BacHangsArr() As String
        Private PhuongTiens As New Hashtable
        Private PhuongTiensArr() As String
        Private LoaiDuongs As New Hashtable
        Private LoaiDuongsArr() As String

#Region "Properties"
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
                _Data = value
                If _Data IsNot Nothing Then
                    If Not (_Data.PrimaryKey IsNot Nothing AndAlso _Data.PrimaryKey.Length > 0) Then
                        ' A table that already has a primary key keeps it. Otherwise "RowIndex"
                        ' becomes the key, so any table assigned here without a key must have that
                        ' column. The key is what lets rows be found by their RowIndex value
                        ' rather than by their position in the table.
                        _Data.PrimaryKey = {_Data.Columns("RowIndex")}
                    End If
                End If
            End Set
        End Property

        Public Overloads Property DataRow(RowIndex As Integer) As DataRow Implements Interfaces.iSoltaVex.DataRow
            Get
                Return _DataRow(RowIndex)
            End Get
            Set(value As DataRow)
                _DataRow(RowIndex) = value
            End Set
        End Property

        Public Overloads ReadOnly Property RowCount As Integer Implements Interfaces.iSoltaVex.RowCount
            Get
                Return _RowCount
            End Get
        End Property

        Public Overloads ReadOnly Property LastRowIndex As Integer Implements Interfaces.iSoltaVex.LastRowIndex
            Get
                Return _LastRowIndex
            End Get
        End Property
#End Region

        Private objHost As Interfaces.IHost

#Region "Code Vẽ Minh họa Giao Diện của từng Sheet File"
        Public Overloads Function FillData() As Boolean Implements Interfaces.iSoltaVex.FillData
            Return _FillData()
        End Function
        Public Function GetColWidths() As Integer() Implements Interfaces.iSoltaVex.GetColWidths
            Return ColWidths
        End Function
#End Region

#Region "Bien Thanh vien Rieng"
        Public txt_TieuDeBang As String = "BẢNG TÍNH CƯỚC VẬN CHUYỂN VẬT LIỆU BẰNG Ô TÔ"
        Public txt_LuongNCBocXep As String = "Lương nhân công bốc xếp: "
        Public txt_ThueVAT As String = "Thuế VAT:"
        Public txt_HSDieuChinhGiaCuoc As String = "Hệ số điều chỉnh giá cước:"
        Public txt_TieuDeCot() As String
#End Region

#Region "Code Lien Ket Vẽ lại Đoạn code Minh Họa Giao Diện của File"
#Region "Code Xử lý trên Form"

        Public Lock_cb_Focus_SelectedIndexChanged As Boolean = False

#End Region
#End Region

        Private FrontX As Integer = -1
        Private MouseDownColumn As Integer = -1
        Private MouseDownColumnLeft As Integer
        Private GridRec As Rectangle
        Private _ViewDataRowCount As Integer
        Friend LastViewColumn As Integer = -1
        Friend LastVisibleColumn As Integer = -1
        Friend ViewDataRowCountMax As Integer = 10
        Friend ColumnTitleBGBrush As New SolidBrush(AppMain.ColumnTitleBackColor)
        Friend EnableCellBrush As New SolidBrush(AppMain.EnableCellColor)
        Friend ErrorCellBrush As New SolidBrush(AppMain.ErrorCellColor)
        Friend DisableCellBrush As New SolidBrush(Color.FromArgb(214, 214, 214))
        Private _IsEditing As Boolean = False
        Private BeginEditValue As String
        Private Lock_VScrollBar1_ValueChanged As Boolean = False
        Private Lock_HScrollBar1_ValueChanged As Boolean = False
        Friend StartSelectedCell As New Range(-1, -1, 1, 1)
        Private MouseDownPoint As Point = Nothing
        Private MouseMode As String = ""
        ''' <summary>
        ''' Loading and unloading, losses and other costs all start switched on. A new sheet
        ''' includes all three in the total until one is turned off.
        ''' </summary>
        Friend CoTinhChiPhiBocDo As Boolean = True
        Friend CoTinhHaoHut As Boolean = True
        Friend CoTinhChiPhiKhac As Boolean = True

#Region "Code Mới bắt đầu"
        Public Function Draw(Optional ByRef gr As Graphics = Nothing) As Boolean Implements Interfaces.iSoltaVex.Draw
            Return _Draw(gr, False)
        End Function
        Public Function Preview() As Drawing.Bitmap Implements Interfaces.iSoltaVex.Preview
            Dim R As Bitmap
            ' "Landscape" defaults to True when Infos has no such entry, so the preview comes out
            ' landscape unless the setting says otherwise. The portrait size is the landscape size
            ' with width and height swapped, which keeps the page area the same in both
            ' orientations.
            If BrameNix.Converts.ToBool(Infos("Landscape", "", True)) Then
                R = New Bitmap(1169, 827)
            Else
                R = New Bitmap(827, 1169)
            End If
            Dim gr As Graphics = Graphics.FromImage(R)
            _Draw(gr, True)
            ' The caller receives the bitmap and is responsible for disposing of it.
            Return R
        End Function
        Public Sub DisposeComponents() Implements Interfaces.iSoltaVex.DisposeComponents
            _DisposeComponents()
        End Sub
        Public Sub Initialize_Controls() Implements Interfaces.iSoltaVex.Initialize_Controls
            _Initialize_ToolBar()
            _Initialize_CMS()
        End Sub
        Public Sub SetControls(zpic_Main As PictureBox, ztxt_Focus As TextBox, zcb_Focus As ComboBox, zVScrollBar1 As VScrollBar, zHScrollBar1 As HScrollBar, zCMS_Main As ContextMenuStrip, zpn_ToolBar As Panel, zpn_Bottom As Panel, zuFormulaBar1 As uFormulaBar) Implements Interfaces.iSoltaVex.SetControls
            _SetControls(zpic_Main, ztxt_Focus, zcb_Focus, zVScrollBar1, zHScrollBar1, zCMS_Main, zpn_ToolBar, zpn_Bottom, zuFormulaBar1)
        End Sub

        Private Sub uFormulaBar1_FormulaTextBox_GotFocus() Handles uFormulaBar1.FormulaTextBox_GotFocus
        End Sub
        Private Sub uFormulaBar1_FormulaTextBox_Typing(txt As String) Handles uFormulaBar1.FormulaTextBox_Typing
            ' Whatever is typed in the formula bar is copied into txt_Focus on each keystroke, so
            ' the cell editor always holds the same text as the bar.
            txt_Focus.Text = txt
        End Sub
        Private Sub uFormulaBar1_FormulaTextBox_Apply() Handles uFormulaBar1.FormulaTextBox_Apply
            ' Apply only moves focus back to the cell editor. It writes no value itself; the text
            ' is already in txt_Focus.
            txt_Focus.Focus()
        End Sub
        Private Sub uFormulaBar1_FormulaTextBox_Cancel() Handles uFormulaBar1.FormulaTextBox_Cancel
            ' Cancel refreshes the formula bar before returning focus, so the typed text is
            ' replaced there.
            ShowValueInuFormulaBar()
            txt_Focus.Focus()
        End Sub
        Private Sub uFormulaBar1_SearchBox_Typing(txt As String) Handles uFormulaBar1.SearchBox_Typing
        End Sub
        Private Sub uFormulaBar1_FindNext(keyword As String) Handles uFormulaBar1.FindNext
        End Sub
        Private Sub uFormulaBar1_FindPrev(keyword As String) Handles uFormulaBar1.FindPrev
        End Sub
        Private Sub ShowValueInuFormulaBar()
            ' Any exception here is passed to mEEr.Report and not rethrown, so callers such as the
            ' Cancel handler carry on.
            Try
                Dim s As String = ""
                uFormulaBar1.Formular = s
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "ShowValueInuFormulaBar", "", Nothing)
            End Try
        End Sub
#End Region

#Region "Undo & Redo"
        Private _UnRedo As New MiraLio.EtaUnReDo.cEtaUnReDo

        Private Property UnRedo As MiraLio.EtaUnReDo.cEtaUnReDo
            Get
                Return _UnRedo
            End Get
            Set(value As MiraLio.EtaUnReDo.cEtaUnReDo)
                _UnRedo = value
            End Set
        End Property
        Public ReadOnly Property CanUndo As Boolean Implements Interfaces.iSoltaVex.CanUndo
            Get
                ' The UnRedo setter can store Nothing, so both CanUndo and CanRedo report False in
                ' that case instead of throwing.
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

        Public Function Undo(Optional DrawWhenOK As Boolean = True) As Boolean Implements Interfaces.iSoltaVex.Undo
            Return _Undo(DrawWhenOK)
        End Function
        Public Function Redo(Optional DrawWhenOK As Boolean = True) As Boolean Implements Interfaces.iSoltaVex.Redo
            Return _Redo(DrawWhenOK)
        End Function

        Private Function _Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
            ' This returns False without touching the sheet when there is nothing to undo.
            Dim it As MiraLio.EtaUnReDo.cEtaUnReDoItem = _UnRedo.Undo
            If it Is Nothing Then Return False
            ' The second argument picks the direction: True here applies the item as an undo, and
            ' _Redo passes False. The sheet is redrawn only when the item was applied. If applying
            ' fails, False is returned and the screen is left as it was.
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
        Private Function _Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
            ' This returns False without touching the sheet when there is nothing to redo.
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
