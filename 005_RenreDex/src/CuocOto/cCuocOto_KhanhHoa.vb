' Exposes the sheet behaviour inherited from cCuocOtoSheet through the iSoltaVex interface, so a
' host can drive this sheet through that interface alone. Nearly every interface member forwards
' to an underscore-prefixed member such as _Draw, _FillData, _DataRow or _UnRedo, so the data,
' drawing and undo state all live there and are shared by these wrappers. SetControls hands over
' the WinForms controls the sheet draws into and edits through, and Initialize_Controls builds its
' toolbar and context menu. Assigning Data gives the table a RowIndex primary key when it lacks
' one. Undo and Redo apply a stored item to the sheet and redraw it only when that succeeds.
Imports System
Imports System.Drawing
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Windows.Forms
Imports MiraLio
Imports RenreDex.Zendaria
Imports MivaTix


Namespace CuocOto


Partial Public Class cCuocOto_KhanhHoa
    Inherits cCuocOtoSheet
    Implements Interfaces.iSoltaVex

    ''' <summary>
    ''' Host handed in through Initialize; it is assigned nowhere else in this class.
    ''' </summary>
    Private objHost As Interfaces.IHost
    Public Sub Initialize(ByVal Host As Interfaces.IHost) Implements Interfaces.iSoltaVex.Initialize
        objHost = Host
    End Sub

    ''' <summary>
    ''' MakeNew runs before any property can be read, so the wrapped state is already set up when a
    ''' host first touches the sheet.
    ''' </summary>
    Public Sub New()
        MakeNew()
    End Sub

    Public Overloads Property Infos() As MiraLio.EtaData.StringHash Implements Interfaces.iSoltaVex.Infos
        Get
            Return _Infos
        End Get
        Set(ByVal value As MiraLio.EtaData.StringHash)
            _Infos = value
        End Set
    End Property

    Public Overloads Property Data() As DataTable Implements Interfaces.iSoltaVex.Data
        Get
            Return _Data
        End Get
        Set(ByVal value As DataTable)
            _Data = value
            'đặt khóa chính cho Data
            If Not _Data Is Nothing Then
                ' An existing key is kept; the RowIndex key is added only when the table has no
                ' key or an empty one.
                If (_Data.PrimaryKey Is Nothing OrElse _Data.PrimaryKey.Length <= 0) Then
                    ' The table must have a RowIndex column. For example, a table with RowIndex
                    ' values 0, 1 and 2 and no key gets RowIndex as its key, so Rows.Find(2)
                    ' returns the third row. Setting the key fails if RowIndex values repeat.
                    _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes go straight to _DataRow with the same RowIndex, so whatever index rules
    ''' _DataRow has apply here too.
    ''' </summary>
    Public Overrides Property DataRow(ByVal RowIndex As Integer) As DataRow Implements Interfaces.iSoltaVex.DataRow
        Get
            Return Me._DataRow(RowIndex)
        End Get
        Set(ByVal value As DataRow)
            Me._DataRow(RowIndex) = value
        End Set
    End Property
    Public Overrides ReadOnly Property RowCount() As Integer Implements Interfaces.iSoltaVex.RowCount
        Get
            Return Me._RowCount
        End Get
    End Property

    Public Overrides ReadOnly Property LastRowIndex() As Integer Implements Interfaces.iSoltaVex.LastRowIndex
        Get
            Return Me._LastRowIndex
        End Get
    End Property

    ''' <summary>
    ''' The Boolean from _FillData is passed back unchanged.
    ''' </summary>
    Public Overrides Function FillData() As Boolean Implements Interfaces.iSoltaVex.FillData
        Return Me._FillData()
    End Function

    Public Function GetColWidths() As Integer() Implements Interfaces.iSoltaVex.GetColWidths
        Return Me.ColWidths
    End Function

#Region "Bảng tính EventArgs của bảng tính"

    Public Shadows Event CustomEvent As Interfaces.iSoltaVex.CustomEventEventHandler Implements Interfaces.iSoltaVex.CustomEvent
    Public Event ToolBar_Item_SelectedIndexChanged As Interfaces.iSoltaVex.ToolBar_Item_SelectedIndexChangedEventHandler Implements Interfaces.iSoltaVex.ToolBar_Item_SelectedIndexChanged
    Public Event ToolBar_Item_CheckedChanged As Interfaces.iSoltaVex.ToolBar_Item_CheckedChangedEventHandler Implements Interfaces.iSoltaVex.ToolBar_Item_CheckedChanged
    Public Event ToolBar_Item_Click As Interfaces.iSoltaVex.ToolBar_Item_ClickEventHandler Implements Interfaces.iSoltaVex.ToolBar_Item_Click

    Public Overrides Property RangeSelected As MiraLio.WelroVan.Range Implements Interfaces.iSoltaVex.RangeSelected

    Public Shadows Event BeforeRangeSelectionChanged As Interfaces.iSoltaVex.BeforeRangeSelectionChangedEventHandler Implements Interfaces.iSoltaVex.BeforeRangeSelectionChanged
    Public Shadows Event RangeSelectionChanged As Interfaces.iSoltaVex.RangeSelectionChangedEventHandler Implements Interfaces.iSoltaVex.RangeSelectionChanged
#End Region


#Region "hàm chung cho đối tượng"

#Region "ROW HEIGHT"

    ''' <summary>
    ''' Forwards to _Draw with False, while Preview passes True and a Graphics built on its own
    ''' bitmap.
    ''' </summary>
    Public Overrides Function Draw(Optional ByRef gr As System.Drawing.Graphics = Nothing) As Boolean Implements Interfaces.iSoltaVex.Draw
        Return Me._Draw(gr, False)
    End Function

    Public Function Preview() As Bitmap Implements Interfaces.iSoltaVex.Preview
        Dim bm As Bitmap
        ' Landscape counts as True when the Infos entry cannot be read as a Boolean. The bitmap
        ' then swaps the A4 sides, making width A4Height and height A4Width.
        If BrameNix.ToBool(Me.Infos("Landscape"), True) Then
            bm = New Bitmap(A4Height, A4Width)
        Else
            bm = New Bitmap(A4Width, A4Height)
        End If
        Dim gr As Graphics = Graphics.FromImage(bm)
        ' The picture is drawn straight onto the bitmap, so the caller receives the finished page
        ' image.
        Me._Draw(gr, True)
        Return bm
    End Function

    Public Sub DisposeComponents() Implements Interfaces.iSoltaVex.DisposeComponents
        Me._DisposeComponents()
    End Sub

    ''' <summary>
    ''' The toolbar is built first, then the context menu.
    ''' </summary>
    Public Sub Initialize_Controls() Implements Interfaces.iSoltaVex.Initialize_Controls
        Me._Initialize_ToolBar()
        Me._Initialize_CMS()
    End Sub


    ''' <summary>
    ''' All nine controls are passed on in the same order; this class keeps none of them itself.
    ''' </summary>
    Public Sub SetControls(ByVal zpic_Main As System.Windows.Forms.PictureBox, ByVal ztxt_Focus As System.Windows.Forms.TextBox, ByVal zcb_Focus As System.Windows.Forms.ComboBox, ByVal zVScrollBar1 As System.Windows.Forms.VScrollBar, ByVal zHScrollBar1 As System.Windows.Forms.HScrollBar, ByVal zCMS_Main As System.Windows.Forms.ContextMenuStrip, ByVal zpn_ToolBar As System.Windows.Forms.Panel, ByVal zpn_Bottom As System.Windows.Forms.Panel, ByVal zuFormulaBar1 As MiraLio.uFormulaBar) Implements Interfaces.iSoltaVex.SetControls
        Me._SetControls(zpic_Main, ztxt_Focus, zcb_Focus, zVScrollBar1, zHScrollBar1, zCMS_Main, zpn_ToolBar, zpn_Bottom, zuFormulaBar1)
    End Sub

#Region "FormulaBar"








#End Region

#Region "UNDOREDO"
    ''' <summary>
    ''' Being Private, this is reachable only through an iSoltaVex reference, not through the class
    ''' itself.
    ''' </summary>
    Private Property UnRedo() As MiraLio.EtaUnReDo.cEtaUnReDo
        Get
            Return Me._UnRedo
        End Get
        Set(ByVal value As MiraLio.EtaUnReDo.cEtaUnReDo)
            Me._UnRedo = value
        End Set
    End Property

    Public ReadOnly Property CanUndo() As Boolean Implements Interfaces.iSoltaVex.CanUndo
        Get
            ' When no undo store exists yet, nothing can be undone and the store is not queried.
            If (Me._UnRedo Is Nothing) Then Return False

            Return Me._UnRedo.CanUndo
        End Get
    End Property
    Public ReadOnly Property CanRedo() As Boolean Implements Interfaces.iSoltaVex.CanRedo
        Get
            ' Same guard as CanUndo: with no store, nothing can be redone.
            If (Me._UnRedo Is Nothing) Then Return False

            Return Me._UnRedo.CanRedo
        End Get
    End Property
    Public Overrides Function Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean Implements Interfaces.iSoltaVex.Undo
        Return _Undo(DrawWhenOK)
    End Function
    Public Overrides Function Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean Implements Interfaces.iSoltaVex.Redo
        Return _Redo(DrawWhenOK)
    End Function

    Private Function _Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
        ' Gets the item to undo from the store; Nothing means there is nothing left to undo, and
        ' False is returned without drawing.
        Dim Item As MiraLio.EtaUnReDo.cEtaUnReDoItem = _UnRedo.Undo
        If Item Is Nothing Then Return False

        ' True tells FillEtaUnReDoItem to apply the item in the undo direction. If applying fails,
        ' no redraw happens and False is returned.
        If Me.FillEtaUnReDoItem(Item, True) Then
            If DrawWhenOK = True Then
                ' Draw is passed an empty Graphics, which leaves the choice of drawing surface to
                ' Draw.
                Dim gr As Drawing.Graphics = Nothing
                Me.Draw(gr)
            End If
            Return True
        End If
        Return False
    End Function
    Private Function _Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
        ' Mirrors _Undo, except that the item comes from the store's Redo.
        Dim Item As MiraLio.EtaUnReDo.cEtaUnReDoItem = _UnRedo.Redo
        If Item Is Nothing Then Return False

        ' False selects the redo direction when the same item type is applied.
        If Me.FillEtaUnReDoItem(Item, False) Then
            If DrawWhenOK = True Then
                Dim gr As Drawing.Graphics = Nothing
                Me.Draw(gr)
            End If
            Return True
        End If
        Return False
    End Function
#End Region

#End Region

#Region "Khai bao trong bao gia"
    ''' <summary>
    ''' Fixed when the object is created; this class never assigns it again.
    ''' </summary>
    Private CachTinhCuocOto As String = "Khánh Hòa"

#End Region

#Region "Khai bao trong bang tinh chuoc oto"





#End Region

#Region "Khai bao trong bang tinh"





    'Các Brush thường dùng




#End Region

#End Region


End Class


End Namespace
