' Runs one calculation sheet behind the host's sheet interface, and most members simply forward to
' helpers inherited from cCuocTCSheet (_FillData, _Draw, _SetControls, _DisposeComponents and
' others). The fields set the grid's column layout, the cell brushes, the header and label text
' and the flags for which cost parts are counted. Events from the formula bar pass typed text on
' to the in-cell editor txt_Focus. Undo and redo take items from the stack held in UnRedo and can
' restore only whole-table snapshots, which they put back into _Data before redrawing.
Option Strict Off
Option Explicit On

Imports MiraLio
Imports Eta.CongThuc
Imports BrameNix
Imports MiraLio.EtaData

Namespace CuocTC
    Partial Public Class cCuocTC_DongThap
        Inherits cCuocTCSheet
        Implements Interfaces.iSoltaVex
        ''' <summary>
        ''' Set only by Initialize, which the host calls with itself.
        ''' </summary>
        Dim objHost As Interfaces.IHost
        Public Sub Initialize(ByVal Host As Interfaces.IHost) Implements Interfaces.iSoltaVex.Initialize
            objHost = Host
        End Sub

#Region "Thuoc tinh"


        Public Event CustomEvent As Interfaces.iSoltaVex.CustomEventEventHandler Implements Interfaces.iSoltaVex.CustomEvent
        Public Event ToolBar_Item_SelectedIndexChanged As Interfaces.iSoltaVex.ToolBar_Item_SelectedIndexChangedEventHandler Implements Interfaces.iSoltaVex.ToolBar_Item_SelectedIndexChanged
        Public Event ToolBar_Item_CheckedChanged As Interfaces.iSoltaVex.ToolBar_Item_CheckedChangedEventHandler Implements Interfaces.iSoltaVex.ToolBar_Item_CheckedChanged
        Public Event ToolBar_Item_Click As Interfaces.iSoltaVex.ToolBar_Item_ClickEventHandler Implements Interfaces.iSoltaVex.ToolBar_Item_Click


        ''' <summary>
        ''' A single auto-property both overrides the base member and satisfies the interface
        ''' member.
        ''' </summary>
        Public Overrides Property RangeSelected() As WelroVan.Range Implements Interfaces.iSoltaVex.RangeSelected
        Public Event BeforeRangeSelectionChanged As Interfaces.iSoltaVex.BeforeRangeSelectionChangedEventHandler Implements Interfaces.iSoltaVex.BeforeRangeSelectionChanged
        ''' <summary>
        ''' Shadows hides the base event of the same name, so a handler attached through the
        ''' interface goes to this declaration.
        ''' </summary>
        Public Shadows Event RangeSelectionChanged As Interfaces.iSoltaVex.RangeSelectionChangedEventHandler Implements Interfaces.iSoltaVex.RangeSelectionChanged


        ''' <summary>
        ''' Field initializers run once per instance, so this captures the reference held in _UnRedo
        ''' at that moment. If _UnRedo is later pointed at a different object, this field keeps the
        ''' old one.
        ''' </summary>
        Private UnRedo As EtaUnReDo.cEtaUnReDo = _UnRedo
        Friend Overrides Property MeLoadOK As Boolean = False
        ''' <summary>
        ''' Column ordinals run from 0 to 20 without gaps. For example, unit rate is 12, other costs
        ''' 13 and total freight 14. ColIndex_DVNhomHang, ColIndex_Nhom and the row bookkeeping
        ''' columns are plain fields rather than overrides, so the base class cannot see them.
        ''' </summary>
        Friend Overrides Property ColIndex_State As Integer = 0
        Friend Overrides Property ColIndex_STT As Integer = 1
        Friend Overrides Property ColIndex_MSVT As Integer = 2
        Friend Overrides Property ColIndex_TenVT As Integer = 3
        Friend Overrides Property ColIndex_DVTinh As Integer = 4
        Friend Overrides Property ColIndex_NhomHang As Integer = 5
        Friend ColIndex_DVNhomHang As Integer = 6
        Friend Overrides Property ColIndex_HSQuyDoiDonVi As Integer = 7
        Friend Overrides Property ColIndex_NguonMua As Integer = 8
        Friend Overrides Property ColIndex_HinhThucVC As Integer = 9
        Friend Overrides Property ColIndex_HSHinhThucVC As Integer = 10
        Friend Overrides Property ColIndex_CuLy As Integer = 11
        Friend Overrides Property ColIndex_GiaCuoc As Integer = 12
        Friend Overrides Property ColIndex_ChiPhiKhac As Integer = 13
        Friend Overrides Property ColIndex_TongCuoc As Integer = 14
        Friend ColIndex_Nhom As Integer = 15
        Friend ColIndex_RowStyle As Integer = 16
        Friend ColIndex_RowIndex As Integer = 17
        Friend ColIndex_Height As Integer = 18
        Friend ColIndex_LastTime As Integer = 19
        Friend Overrides Property ColIndex_MoreInfo As Integer = 20
        ''' <summary>
        ''' Guard flag for the sheet's list of rate tables.
        ''' </summary>
        Private Lock_cb_DSBangCuoc_SelectedIndexChanged As Boolean = False
        Friend Overrides Property VTDaTinhCuoc As New Hashtable
        Private OldHMIndex As Integer = 0
        Private _VLCount As Integer = 0
        Friend Overrides Property _DSVLs As New Hashtable
        Private _BangCuoc As New cBieuCuocTC_DongThap
        Private NhomHangs As Hashtable
        Friend Overrides Property NhomHangsArr() As String()
        Private HinhThucVCs As New Hashtable
        Friend Overrides Property HinhThucVCsArr() As String()
        Public txt_TieuDeBang As String = "BẢNG TÍNH CƯỚC BỐC DỠ THỦ CÔNG VÀ TRUNG CHUYỂN BẰNG PHƯƠNG TIỆN THÔ SƠ"
        Public txt_LuongNCBocXep As String = "Lương nhân công bốc xếp: "
        Public txt_ThueVAT As String = "Thuế VAT:"
        Public txt_HSDieuChinhGiaCuoc As String = "Hệ số điều chỉnh giá cước:"
        Public txt_TieuDeCot() As String
        Public Overrides Property Lock_cb_Focus_SelectedIndexChanged As Boolean = False
        ''' <summary>
        ''' A value of -1 means no column is involved yet.
        ''' </summary>
        Friend Overrides Property FrontX As Integer = -1
        Friend Overrides Property MouseDownColumn As Integer = -1
        Friend Overrides Property MouseDownColumnLeft As Integer
        Friend Overrides Property GridRec As Rectangle

        Friend Overrides Property _ViewDataRowCount As Integer
        Friend Overrides Property LastViewColumn As Integer = -1
        Friend Overrides Property LastVisibleColumn As Integer = -1
        ''' <summary>
        ''' Upper bound of 10 data rows for the view.
        ''' </summary>
        Friend ViewDataRowCountMax As Integer = 10
        Friend ColumnTitleBGBrush As New SolidBrush(AppMain.ColumnTitleBackColor)
        Friend Overrides Property EnableCellBrush As New SolidBrush(AppMain.EnableCellColor)
        Friend Overrides Property ErrorCellBrush As New SolidBrush(AppMain.ErrorCellColor)
        ''' <summary>
        ''' The disabled-cell grey is a fixed RGB value, unlike the enable and error brushes, which
        ''' take their colours from AppMain.
        ''' </summary>
        Friend DisableCellBrush As New SolidBrush(Color.FromArgb(214, 214, 214))


        Friend Overrides Property _IsEditing As Boolean = False


        Friend Overrides Property BeginEditValue As String

        Friend Overrides Property Lock_VScrollBar1_ValueChanged As Boolean = False
        Friend Overrides Property Lock_HScrollBar1_ValueChanged As Boolean = False
        Friend Overrides Property StartSelectedCell As New WelroVan.Range(-1, -1, 1, 1)

        Friend Overrides Property MouseDownPoint As New Point
        Friend Overrides Property MouseMode As String = ""

        ''' <summary>
        ''' All three cost parts start as counted (True) until something clears them.
        ''' </summary>
        Friend CoTinhChiPhiBocDo As Boolean = True
        Friend CoTinhHaoHut As Boolean = True
        Friend CoTinhChiPhiKhac As Boolean = True

#End Region

        ''' <summary>
        ''' All of the setup is done by the base class's MakeNew.
        ''' </summary>
        Public Sub New()
            MakeNew()
        End Sub

        Public Shadows Property Infos() As EtaData.StringHash Implements Interfaces.iSoltaVex.Infos
            Get
                Return _Infos
            End Get
            Set(ByVal Value As EtaData.StringHash)
                _Infos = Value
            End Set
        End Property

        ''' <summary>
        ''' The setter makes sure the table has a key so rows can be looked up by key.
        ''' </summary>
        Public Shadows Property Data() As DataTable Implements Interfaces.iSoltaVex.Data
            Get
                Return _Data
            End Get
            Set(ByVal Value As DataTable)
                _Data = Value
                If _Data IsNot Nothing Then
                    Dim hasKey As Boolean = False
                    ' DataTable.PrimaryKey normally returns an empty array rather than Nothing, so
                    ' the key test really depends on Length.
                    If _Data.PrimaryKey IsNot Nothing Then
                        hasKey = _Data.PrimaryKey.Length > 0
                    End If
                    ' If a table arrives with no key columns, it is keyed on its "RowIndex"
                    ' column. A table that already has a key keeps it unchanged.
                    If Not hasKey Then
                        _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes go straight to the base indexer for the same RowIndex.
        ''' </summary>
        Public Overrides Property DataRow(ByVal RowIndex As Integer) As DataRow Implements Interfaces.iSoltaVex.DataRow
            Get
                Return MyBase._DataRow(RowIndex)
            End Get
            Set(ByVal Value As DataRow)
                MyBase._DataRow(RowIndex) = Value
            End Set
        End Property

        Public Overrides ReadOnly Property RowCount() As Integer Implements Interfaces.iSoltaVex.RowCount
            Get
                Return MyBase._RowCount
            End Get
        End Property

        Public Overrides ReadOnly Property LastRowIndex() As Integer Implements Interfaces.iSoltaVex.LastRowIndex
            Get
                Return MyBase._LastRowIndex
            End Get
        End Property

        Public Overrides Function FillData() As Boolean Implements Interfaces.iSoltaVex.FillData
            Return _FillData()
        End Function

        Public Function GetColWidths() As Integer() Implements Interfaces.iSoltaVex.GetColWidths
            Return ColWidths
        End Function


        ''' <summary>
        ''' Passes False as the second argument, whereas Preview passes True. That flag is the only
        ''' difference between drawing on screen and drawing the page image.
        ''' </summary>
        Public Overrides Function Draw(Optional ByRef gr As Drawing.Graphics = Nothing) As Boolean Implements Interfaces.iSoltaVex.Draw
            Return _Draw(gr, False)
        End Function

        Public Overloads Function Preview() As Bitmap Implements Interfaces.iSoltaVex.Preview
            Dim bm As Bitmap
            Dim gr As Graphics
            ' If the "Landscape" entry converts to True, or falls back to True, the bitmap is
            ' A4Height wide and A4Width tall. Otherwise it has the same dimensions the other way
            ' round.
            If Converts.ToBool(Me.Infos("Landscape", , True), True) Then
                bm = New Bitmap(A4Height, A4Width)
            Else
                bm = New Bitmap(A4Width, A4Height)
            End If
            gr = Graphics.FromImage(bm)
            ' The bitmap is returned after _Draw has drawn onto it in preview mode.
            _Draw(gr, True)
            Return bm
        End Function

        Public Overloads Sub DisposeComponents() Implements Interfaces.iSoltaVex.DisposeComponents
            MyBase._DisposeComponents()
        End Sub

        ''' <summary>
        ''' Builds the toolbar first and then the context menu.
        ''' </summary>
        Public Shadows Sub Initialize_Controls() Implements Interfaces.iSoltaVex.Initialize_Controls
            _Initialize_ToolBar()
            _Initialize_CMS()
        End Sub

        ''' <summary>
        ''' The nine controls are handed to the base class in the same order they are received, and
        ''' the base class wires them up.
        ''' </summary>
        Public Shadows Sub SetControls(ByVal zpic_Main As PictureBox, ByVal ztxt_Focus As TextBox, ByVal zcb_Focus As ComboBox, ByVal zVScrollBar1 As System.Windows.Forms.VScrollBar, ByVal zHScrollBar1 As System.Windows.Forms.HScrollBar, ByVal zCMS_Main As System.Windows.Forms.ContextMenuStrip, ByVal zpn_ToolBar As System.Windows.Forms.Panel, ByVal zpn_Bottom As System.Windows.Forms.Panel, ByVal zuFormulaBar1 As MiraLio.uFormulaBar) Implements Interfaces.iSoltaVex.SetControls
            _SetControls(zpic_Main, ztxt_Focus, zcb_Focus, zVScrollBar1, zHScrollBar1, zCMS_Main, zpn_ToolBar, zpn_Bottom, zuFormulaBar1)
        End Sub

#Region "Private Sub"

        Private Sub uFormulaBar1_FormulaTextBox_GotFocus() Handles uFormulaBar1.FormulaTextBox_GotFocus
        End Sub

        ''' <summary>
        ''' Each keystroke in the formula bar replaces the whole text of txt_Focus, so the two stay
        ''' the same while the user types.
        ''' </summary>
        Private Sub uFormulaBar1_FormulaTextBox_Typing(ByVal txt As String) Handles uFormulaBar1.FormulaTextBox_Typing
            txt_Focus.Text = txt
        End Sub

        ''' <summary>
        ''' Applying moves focus back to the cell editor and does not write any value itself.
        ''' </summary>
        Private Sub uFormulaBar1_FormulaTextBox_Apply() Handles uFormulaBar1.FormulaTextBox_Apply
            txt_Focus.Focus()
        End Sub

        ''' <summary>
        ''' Cancelling rewrites the formula bar before returning focus, so text that was typed but
        ''' not applied is cleared.
        ''' </summary>
        Private Sub uFormulaBar1_FormulaTextBox_Cancel() Handles uFormulaBar1.FormulaTextBox_Cancel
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
        ''' Always sets the formula bar to an empty string. Any exception is passed to mEEr.Report
        ''' with this method's name instead of being raised again.
        ''' </summary>
        Private Sub ShowValueInuFormulaBar()
            Try
                Dim st As String = ""
                uFormulaBar1.Formular = st
            Catch ex As Exception
                mEEr.Report(ex, "ShowValueInuFormulaBar")
            End Try
        End Sub

#End Region

#Region "#1 - UNDO / REDO - WORKING CODE"


        ''' <summary>
        ''' Without an undo manager both queries return False instead of raising an error.
        ''' </summary>
        Public ReadOnly Property CanUndo() As Boolean Implements Interfaces.iSoltaVex.CanUndo
            Get
                If UnRedo Is Nothing Then Return False
                Return UnRedo.CanUndo
            End Get
        End Property
        Public ReadOnly Property CanRedo() As Boolean Implements Interfaces.iSoltaVex.CanRedo
            Get
                If UnRedo Is Nothing Then Return False
                Return UnRedo.CanRedo
            End Get
        End Property
        Public Overrides Function Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean Implements Interfaces.iSoltaVex.Undo
            Return _Undo(DrawWhenOK)
        End Function
        Public Overrides Function Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean Implements Interfaces.iSoltaVex.Redo
            Return _Redo(DrawWhenOK)
        End Function
        ''' <summary>
        ''' Takes the next undo item and restores its "before" state. It redraws only if the caller
        ''' asks for it and the restore worked. A Nothing item means there is nothing to undo, so
        ''' the method returns False right away.
        ''' </summary>
        Private Function _Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
            Dim it As EtaUnReDo.cEtaUnReDoItem = UnRedo.Undo()
            If it Is Nothing Then Return False
            If FillEtaUnReDoItem(it, True) Then
                If DrawWhenOK Then
                    Dim gr As Graphics = Nothing
                    ' Passes a Nothing Graphics, which is the same as Draw's default argument.
                    Draw(gr)
                End If
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Mirror of _Undo: restores the item's "after" state and redraws under the same
        ''' conditions.
        ''' </summary>
        Private Function _Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
            Dim it As EtaUnReDo.cEtaUnReDoItem = UnRedo.Redo()
            If it Is Nothing Then Return False
            If FillEtaUnReDoItem(it, False) Then
                If DrawWhenOK Then
                    Dim gr As Graphics = Nothing
                    Draw(gr)
                End If
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Only items of type "DataTable" with a non-Nothing snapshot return True. Undo uses
        ''' DataBefore and Redo uses DataAfter. Every other type, and a Nothing snapshot, falls
        ''' through to False, so the caller does not redraw.
        ''' </summary>
        Private Function FillEtaUnReDoItem(ByVal Item As EtaUnReDo.cEtaUnReDoItem, ByVal IsUndo As Boolean) As Boolean
            Select Case Item.Type
                Case "DataTable"
                    Dim oDT As DataTable
                    If IsUndo Then
                        oDT = Item.DataBefore
                    Else
                        oDT = Item.DataAfter
                    End If
                    If oDT IsNot Nothing Then
                        ' Writes the result of mDataTable.Clone straight to _Data. This skips the
                        ' Data setter, so the "RowIndex" primary-key step is not applied here.
                        _Data = EtaDataTable.mDataTable.Clone(oDT)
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

#End Region

    End Class
End Namespace
