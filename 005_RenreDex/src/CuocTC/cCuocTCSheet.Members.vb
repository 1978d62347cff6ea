' The manual-transport and river sheets' shared grid (cCuocTCSheet.Grid.vb): the members a sheet supplies and the
' state the grid uses. The state is Overridable: a sheet declares its own (its columns, its lists) as Overrides, so
' the grid and the sheet share one value; a column a sheet lacks stays at NoColumn.
Imports MiraLio.WelroVan

Namespace CuocTC
Partial Public MustInherit Class cCuocTCSheet
    Inherits MiraLio.cBaseSheet

    ''' <summary>Raises the sheet's RangeSelectionChanged (an event can only be raised by the class that declares it).</summary>
    Friend MustOverride Sub RaiseRangeSelectionChanged(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal Range As MiraLio.WelroVan.Range)
    Public MustOverride Function FillData() As Boolean
    Public MustOverride Property DataRow(ByVal RowIndex As Integer) As DataRow
    Public MustOverride ReadOnly Property RowCount() As Integer
    Public MustOverride ReadOnly Property LastRowIndex() As Integer
    Public MustOverride Property RangeSelected As MiraLio.WelroVan.Range
    Public MustOverride Function Draw(Optional ByRef gr As System.Drawing.Graphics = Nothing) As Boolean
    Friend MustOverride Sub DrawDataRow(ByRef gr As Graphics, ByVal DR As DataRow, ByRef T As Integer)
    Friend MustOverride Function CalcAll() As Boolean
    Friend MustOverride Function CopyCungDuongTuHMKhac(ByVal iHMIndex As Integer) As Boolean
    Public MustOverride Function Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
    Public MustOverride Function Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
    Public MustOverride Overloads Function RowAdd() As Integer
    Public MustOverride Overloads Function RowAdd(ByVal RowIndex As Integer, Optional ByVal rCount As Integer = 1) As DataRow()

    Friend Overridable Function CalcRow(ByVal RowIndex As Integer) As Boolean
        Return CalcAll()
    End Function

    ''' <summary>Brush of the row header band.</summary>
    Friend HeaderGridBrush As New SolidBrush(HeaderBackColor)

    Friend Overridable Property MeLoadOK As Boolean = False
    Friend Overridable Property _UnRedo As New MiraLio.EtaUnReDo.cEtaUnReDo

    ''' <summary>The index of a column a sheet lacks: no selection or cell has it (-1 is "no column selected").</summary>
    Friend Const NoColumn As Integer = -2

    ' The columns: a sheet overrides those it has.
    Friend Overridable Property ColIndex_State As Integer = 0
    Friend Overridable Property ColIndex_STT As Integer = 1
    Friend Overridable Property ColIndex_MSVT As Integer = 2
    Friend Overridable Property ColIndex_TenVT As Integer = 3
    Friend Overridable Property ColIndex_DVTinh As Integer = 4
    Friend Overridable Property ColIndex_NhomHang As Integer = NoColumn
    Friend Overridable Property ColIndex_HSQuyDoiDonVi As Integer = NoColumn
    Friend Overridable Property ColIndex_NguonMua As Integer = NoColumn
    Friend Overridable Property ColIndex_HinhThucVC As Integer = NoColumn
    Friend Overridable Property ColIndex_HSHinhThucVC As Integer = NoColumn
    Friend Overridable Property ColIndex_DiaHinh As Integer = NoColumn
    Friend Overridable Property ColIndex_CuLy As Integer = NoColumn
    Friend Overridable Property ColIndex_GiaCuoc As Integer = NoColumn
    Friend Overridable Property ColIndex_ChiPhiKhac As Integer = NoColumn
    Friend Overridable Property ColIndex_TongCuoc As Integer = NoColumn
    Friend Overridable Property ColIndex_MoreInfo As Integer = NoColumn
    Friend Overridable Property ColIndex_KLDonVi As Integer = NoColumn
    Friend Overridable Property ColIndex_BacHang As Integer = NoColumn
    Friend Overridable Property ColIndex_LoaiSong As Integer = NoColumn
    Friend Overridable Property ColIndex_HSLoaiSong As Integer = NoColumn
    Friend Overridable Property ColIndex_CuLyQuyDoi As Integer = NoColumn
    Friend Overridable Property ColIndex_TongCuLy As Integer = NoColumn

    ' The choices of the drop-down columns.
    Friend Overridable Property NhomHangsArr() As String()
    Friend Overridable Property HinhThucVCsArr() As String()
    Friend Overridable Property DiaHinhsArr() As String()
    Friend Overridable Property BacHangsArr() As String()
    Friend Overridable Property LoaiSongsArr() As String()

    Public Overridable Property Lock_cb_Focus_SelectedIndexChanged As Boolean = False
    Friend Overridable Property GridRec As Rectangle
    Friend Overridable Property LastViewColumn As Integer = -1
    Friend Overridable Property LastVisibleColumn As Integer = -1
    Friend Overridable Property _IsEditing As Boolean = False
    Friend Overridable Property BeginEditValue As String
    Friend Overridable Property Lock_VScrollBar1_ValueChanged As Boolean = False
    Friend Overridable Property Lock_HScrollBar1_ValueChanged As Boolean = False
    Friend Overridable Property FrontX As Integer = -1
    Friend Overridable Property MouseDownColumn As Integer = -1
    Friend Overridable Property MouseDownColumnLeft As Integer
    Friend Overridable Property MouseDownPoint As New Point
    Friend Overridable Property MouseMode As String = ""
    Friend Overridable Property StartSelectedCell As New Range(-1, -1, 1, 1)
    Friend Overridable Property EnableCellBrush As New SolidBrush(AppMain.EnableCellColor)
    Friend Overridable Property ErrorCellBrush As New SolidBrush(AppMain.ErrorCellColor)
    Friend Overridable Property VTDaTinhCuoc As New Hashtable
    Friend Overridable Property _DSVLs As New Hashtable

End Class
End Namespace
