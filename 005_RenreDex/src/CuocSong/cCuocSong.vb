' Exposes a spreadsheet-style sheet through the iSoltaVex interface, so a host can give it data,
' draw it, render a page preview and undo or redo changes. Most interface members forward to an
' underscore-prefixed member such as _FillData, _Draw, _SetControls or _DisposeComponents, and
' they share state such as _Data, _Infos and _UnRedo with those members. SetControls passes in the
' host's Windows Forms controls. Initialize_Controls then builds the toolbar and the context menu.
' Formula-bar events keep txt_Focus in step with the bar. Undo and redo restore whole DataTable
' snapshots. A block of column-index properties maps each column of the table to a position from 0
' to 21.
Imports MiraLio
Imports MiraLio.WelroVan
Imports MiraLio.EtaStringFormat
Imports MiraLio.EtaFonts
Imports MiraLio.EtaPrinters
Imports MiraLio.EtaData
Imports MiraLio.EtaTools

Namespace CuocSong
    Partial Public Class cCuocSong
        Inherits CuocTC.cCuocTCSheet
        Implements MiraLio.Interfaces.iSoltaVex

        ''' <summary>
        ''' Set by Initialize and stays Nothing until the host calls it.
        ''' </summary>
        Dim objHost As MiraLio.Interfaces.IHost

        Public Sub Initialize(ByVal Host As MiraLio.Interfaces.IHost) Implements MiraLio.Interfaces.iSoltaVex.Initialize
            objHost = Host
        End Sub
        ''' <summary>
        ''' Runs MakeNew as soon as the instance is created, before any interface member can be
        ''' called.
        ''' </summary>
        Public Sub New()
            MakeNew()
        End Sub
        ''' <summary>
        ''' Shadows hides the base member, so the interface reads and writes _Infos directly.
        ''' Preview reads the "Landscape" entry from it.
        ''' </summary>
        Public Shadows Property Infos() As StringHash Implements MiraLio.Interfaces.iSoltaVex.Infos
            Get
                Return _Infos
            End Get
            Set(ByVal value As StringHash)
                _Infos = value
            End Set
        End Property
        ''' <summary>
        ''' Assigning a table also makes sure it has a primary key. If PrimaryKey is Nothing or
        ''' empty, the "RowIndex" column becomes the key. A table that already has a key, for
        ''' example one on an ID column, keeps that key. Assigning Nothing just clears _Data.
        ''' </summary>
        Public Shadows Property Data() As DataTable Implements MiraLio.Interfaces.iSoltaVex.Data
            Get
                Return _Data
            End Get
            Set(ByVal value As DataTable)
                _Data = value

                If _Data IsNot Nothing Then
                    Dim Added As Boolean = False
                    ' PrimaryKey is tested for Nothing first, so reading Length cannot throw.
                    If _Data.PrimaryKey IsNot Nothing Then
                        Added = _Data.PrimaryKey.Length > 0
                    End If
                    If Added = False Then
                        _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
                    End If
                End If
            End Set
        End Property
        ''' <summary>
        ''' Both get and set go to the indexed _DataRow, and RowIndex is passed unchanged.
        ''' </summary>
        Public Overrides Property DataRow(ByVal RowIndex As Integer) As DataRow Implements MiraLio.Interfaces.iSoltaVex.DataRow
            Get
                Return Me._DataRow(RowIndex)
            End Get
            Set(ByVal value As DataRow)
                Me._DataRow(RowIndex) = value
            End Set
        End Property
        Public Overrides ReadOnly Property RowCount() As Integer Implements MiraLio.Interfaces.iSoltaVex.RowCount
            Get
                Return Me._RowCount
            End Get
        End Property
        Public Overrides ReadOnly Property LastRowIndex() As Integer Implements MiraLio.Interfaces.iSoltaVex.LastRowIndex
            Get
                Return Me._LastRowIndex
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
        Public Overrides Property RangeSelected As MiraLio.WelroVan.Range Implements MiraLio.Interfaces.iSoltaVex.RangeSelected
        Public Event BeforeRangeSelectionChanged As MiraLio.Interfaces.iSoltaVex.BeforeRangeSelectionChangedEventHandler Implements MiraLio.Interfaces.iSoltaVex.BeforeRangeSelectionChanged
        Public Event RangeSelectionChanged As MiraLio.Interfaces.iSoltaVex.RangeSelectionChangedEventHandler Implements MiraLio.Interfaces.iSoltaVex.RangeSelectionChanged

        Public Overrides Function Draw(Optional ByRef gr As Graphics = Nothing) As Boolean Implements MiraLio.Interfaces.iSoltaVex.Draw
            Return _Draw(gr)
        End Function
        ''' <summary>
        ''' Renders the sheet off-screen into a new bitmap. When Infos("Landscape") converts to True
        ''' the bitmap is 1169 by 827 pixels, otherwise it is 827 by 1169, so orientation only swaps
        ''' width and height. Unlike Draw, it passes True as the second argument to _Draw.
        ''' </summary>
        Public Function Preview() As System.Drawing.Bitmap Implements MiraLio.Interfaces.iSoltaVex.Preview
            Dim zImg As Bitmap
            If BrameNix.Converts.ToBool(Infos.Item("Landscape"), True) = True Then
                zImg = New Bitmap(1169, 827)
            Else
                zImg = New Bitmap(827, 1169)
            End If
            Dim g As Graphics = Graphics.FromImage(zImg)
            _Draw(g, True)
            Return zImg
        End Function
        Public Sub DisposeComponents() Implements MiraLio.Interfaces.iSoltaVex.DisposeComponents
            Call _DisposeComponents()
        End Sub
        ''' <summary>
        ''' Builds the toolbar first, then the context menu.
        ''' </summary>
        Public Sub Initialize_Controls() Implements MiraLio.Interfaces.iSoltaVex.Initialize_Controls
            _Initialize_ToolBar()
            _Initialize_CMS()
        End Sub
        Public Sub SetControls( _
            ByVal zpic_Main As PictureBox, _
            ByVal ztxt_Focus As TextBox, _
            ByVal zcb_Focus As ComboBox, _
            ByVal zVScrollBar1 As VScrollBar, _
            ByVal zHScrollBar1 As HScrollBar, _
            ByVal zCMS_Main As ContextMenuStrip, _
            ByVal zpn_ToolBar As Panel, _
            ByVal zpn_Bottom As Panel, _
            ByVal zuFormulaBar1 As MiraLio.uFormulaBar) _
            Implements MiraLio.Interfaces.iSoltaVex.SetControls

            _SetControls(zpic_Main, ztxt_Focus, zcb_Focus, zVScrollBar1, zHScrollBar1, zCMS_Main, _
                              zpn_ToolBar, zpn_Bottom, zuFormulaBar1)
        End Sub
        Private Sub uFormulaBar1_FormulaTextBox_GotFocus() Handles uFormulaBar1.FormulaTextBox_GotFocus
        End Sub

        ''' <summary>
        ''' Copies each keystroke typed in the formula bar into txt_Focus, so both hold the same
        ''' text while editing.
        ''' </summary>
        Private Sub uFormulaBar1_FormulaTextBox_Typing(ByVal txt As String) Handles uFormulaBar1.FormulaTextBox_Typing
            txt_Focus.Text = txt

        End Sub
        ''' <summary>
        ''' Applying hands focus back to txt_Focus, which already holds the typed text.
        ''' </summary>
        Private Sub uFormulaBar1_FormulaTextBox_Apply() Handles uFormulaBar1.FormulaTextBox_Apply
            txt_Focus.Focus()
        End Sub
        Private Sub uFormulaBar1_FormulaTextBox_Cancel() Handles uFormulaBar1.FormulaTextBox_Cancel
            ' The formula bar is reset before focus moves, so the cancelled text is discarded
            ' rather than left on display.
            Call ShowValueInuFormulaBar()
            txt_Focus.Focus()
        End Sub
        Private Sub uFormulaBar1_SearchBox_Typing(ByVal txt As String) Handles uFormulaBar1.SearchBox_Typing
        End Sub
        Private Sub uFormulaBar1_FindNext(ByVal keyword As String) Handles uFormulaBar1.FindNext
        End Sub
        Private Sub uFormulaBar1_FindPrev(ByVal keyword As String) Handles uFormulaBar1.FindPrev
        End Sub
        ''' <summary>
        ''' Always writes an empty string to the bar's Formular. Any exception is reported through
        ''' BrameNix.mEEr.Report with this method's name and is not rethrown.
        ''' </summary>
        Private Sub ShowValueInuFormulaBar()
            Try
                Dim str As String = ""
                uFormulaBar1.Formular = str
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "ShowValueInuFormulaBar", "")
            End Try
        End Sub

#Region "UnRedo"
        ''' <summary>
        ''' Undo/redo history, created with the instance. CanUndo and CanRedo still return False if
        ''' it is later set to Nothing.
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
                If _UnRedo Is Nothing Then
                    Return False
                End If
                Return _UnRedo.CanUndo
            End Get
        End Property

        Public ReadOnly Property CanRedo() As Boolean Implements MiraLio.Interfaces.iSoltaVex.CanRedo
            Get

                If _UnRedo Is Nothing Then
                    Return False
                End If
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
        ''' Takes the next undo item from _UnRedo and applies its before-state. Returns False when
        ''' there is no item or when FillEtaUnReDoItem cannot apply it. Redraws only after a
        ''' successful apply, and only when DrawWhenOK is True.
        ''' </summary>
        Private Function _Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
            Dim it As MiraLio.EtaUnReDo.cEtaUnReDoItem = _UnRedo.Undo()
            If it Is Nothing Then
                Return False
            Else
                If FillEtaUnReDoItem(it, True) = True Then
                    If DrawWhenOK Then
                        ' Draw takes its Graphics ByRef, so a local variable holding Nothing is
                        ' passed in.
                        Dim gr As Graphics = Nothing
                        Call Draw(gr)
                    End If
                    Return True
                Else
                    Return False
                End If
            End If
        End Function
        ''' <summary>
        ''' Mirrors _Undo: it takes the redo item and applies its after-state by passing False to
        ''' FillEtaUnReDoItem.
        ''' </summary>
        Private Function _Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
            Dim it As MiraLio.EtaUnReDo.cEtaUnReDoItem = _UnRedo.Redo()
            If it Is Nothing Then
                Return False
            Else
                If FillEtaUnReDoItem(it, False) = True Then
                    If DrawWhenOK Then
                        Dim gr As Graphics = Nothing
                        Call Draw(gr)
                    End If
                    Return True
                Else
                    Return False
                End If
            End If
        End Function
        ''' <summary>
        ''' Applies one history item to the sheet, and only the "DataTable" type changes anything.
        ''' For that type it picks DataBefore on undo or DataAfter on redo, and if that snapshot is
        ''' not Nothing it replaces _Data and returns True. Every other type, and a DataTable item
        ''' whose snapshot is Nothing, reaches the final Return False, so the caller reports failure
        ''' and skips the redraw.
        ''' </summary>
        Private Function FillEtaUnReDoItem(ByVal Item As MiraLio.EtaUnReDo.cEtaUnReDoItem, ByVal IsUndo As Boolean) As Boolean
            Select Case Item.Type
                Case "DataTable"
                    Dim dta As DataTable
                    If IsUndo Then
                        dta = CType(Item.DataBefore, DataTable)
                    Else
                        dta = CType(Item.DataAfter, DataTable)
                    End If
                    If dta IsNot Nothing Then
                        ' Writes _Data directly instead of going through the Data property, so the
                        ' setter's RowIndex primary-key step does not run for restored tables.
                        _Data = MiraLio.EtaDataTable.mDataTable.Clone(dta)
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
                Case Else
            End Select
            Return False
        End Function
#End Region

        Friend Overrides Property MeLoadOK As Boolean = False

        ''' <summary>
        ''' Position of each column in the sheet's table, numbered 0 to 21. The Overrides properties
        ''' are declared in cCuocTCSheet, so base-class code that reads them gets these positions.
        ''' For example, ColIndex_TongCuoc resolves to 15 and ColIndex_MoreInfo to 21.
        ''' </summary>
        Friend Overrides Property ColIndex_State As Integer = 0
        Friend Overrides Property ColIndex_STT As Integer = 1
        Friend Overrides Property ColIndex_MSVT As Integer = 2
        Friend Overrides Property ColIndex_TenVT As Integer = 3
        Friend Overrides Property ColIndex_DVTinh As Integer = 4
        Friend Overrides Property ColIndex_KLDonVi As Integer = 5
        Friend Overrides Property ColIndex_BacHang As Integer = 6
        Friend Overrides Property ColIndex_NguonMua As Integer = 7
        Friend Overrides Property ColIndex_LoaiSong As Integer = 8
        Friend Overrides Property ColIndex_HSLoaiSong As Integer = 9
        Friend Overrides Property ColIndex_CuLy As Integer = 10
        Friend Overrides Property ColIndex_CuLyQuyDoi As Integer = 11
        Friend Overrides Property ColIndex_TongCuLy As Integer = 12
        Friend Overrides Property ColIndex_GiaCuoc As Integer = 13
        Friend Overrides Property ColIndex_ChiPhiKhac As Integer = 14
        Friend Overrides Property ColIndex_TongCuoc As Integer = 15

        ''' <summary>
        ''' These five are plain Friend fields, not overrides, so base-class code cannot see them.
        ''' Only code that reaches cCuocSong directly reads them.
        ''' </summary>
        Friend ColIndex_Nhom As Integer = 16
        Friend ColIndex_RowStyle As Integer = 17
        Friend ColIndex_RowIndex As Integer = 18
        Friend ColIndex_Height As Integer = 19
        Friend ColIndex_LastTime As Integer = 20
        Friend Overrides Property ColIndex_MoreInfo As Integer = 21

        Private Lock_cb_DSBangCuoc_SelectedIndexChanged As Boolean = False

        Friend Overrides Property VTDaTinhCuoc As New Hashtable

        Private OldHMIndex As Integer = 0

        Private _VLCount As Integer = 0

        Friend Overrides Property _DSVLs As New Hashtable
        Private _BangCuoc As New cBieuCuocSong

        Friend Overrides Property BacHangsArr() As String()
        Private LoaiSongs As New Hashtable
        Friend Overrides Property LoaiSongsArr() As String()

        ''' <summary>
        ''' Default caption texts kept in public fields, so callers can replace them before drawing.
        ''' txt_TieuDeCot has no initializer and stays Nothing until it is assigned.
        ''' </summary>
        Public txt_TieuDeBang As String = "BẢNG TÍNH CƯỚC VẬN CHUYỂN VẬT LIỆU BẰNG ĐƯỜNG SÔNG"
        Public txt_LuongNCBocXep As String = "Lương nhân công bốc xếp: "
        Public txt_ThueVAT As String = "Thuế VAT:"
        Public txt_HSDieuChinhGiaCuoc As String = "Hệ số điều chỉnh giá cước:"
        Public txt_TieuDeCot() As String

        Public Overrides Property Lock_cb_Focus_SelectedIndexChanged As Boolean = False

        ''' <summary>
        ''' FrontX and MouseDownColumn start at -1, below the first column position 0.
        ''' </summary>
        Friend Overrides Property FrontX As Integer = -1
        Friend Overrides Property MouseDownColumn As Integer = -1
        Friend Overrides Property MouseDownColumnLeft As Integer

        Friend Overrides Property GridRec As System.Drawing.Rectangle

        Friend Overrides Property _ViewDataRowCount As Integer
        Friend Overrides Property LastViewColumn As Integer = -1
        Friend Overrides Property LastVisibleColumn As Integer = -1
        Friend ViewDataRowCountMax As Integer = 10

        'cac bien dung de ve
        Friend ColumnTitleBGBrush As New SolidBrush(AppMain.ColumnTitleBackColor)
        ''' <summary>
        ''' These brushes take their colours from AppMain at construction time.
        ''' </summary>
        Friend Overrides Property EnableCellBrush As New SolidBrush(AppMain.EnableCellColor)
        Friend Overrides Property ErrorCellBrush As New SolidBrush(AppMain.ErrorCellColor)
        ''' <summary>
        ''' Uses a fixed colour, unlike the other brushes, which read their colours from AppMain.
        ''' </summary>
        Friend DisableCellBrush As New SolidBrush(Color.FromArgb(214, 214, 214))

        Friend Overrides Property _IsEditing As Boolean = False

        Friend Overrides Property BeginEditValue As String

        Friend Overrides Property Lock_VScrollBar1_ValueChanged As Boolean = False
        Friend Overrides Property Lock_HScrollBar1_ValueChanged As Boolean = False

        Friend Overrides Property StartSelectedCell As New Range(-1, -1, 1, 1)
        Friend Overrides Property MouseDownPoint As New Point()
        Friend Overrides Property MouseMode As String = ""
        ''' <summary>
        ''' All three flags start as True.
        ''' </summary>
        Friend CoTinhChiPhiBocDo As Boolean = True
        Friend CoTinhHaoHut As Boolean = True
        Friend CoTinhChiPhiKhac As Boolean = True
    End Class

End Namespace
