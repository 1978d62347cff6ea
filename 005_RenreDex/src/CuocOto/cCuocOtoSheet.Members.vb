' The road freight sheets' shared grid: navigation, scrolling, selection and showing/hiding rows (the members of
' cCuocOtoSheet.vb, taken from the Khánh Hòa sheet) with the state they use. A sheet inherits it and overrides the
' members below that depend on its own columns and drawing. The state is Overridable: a sheet that declares the
' same member itself (the manual-transport sheet 442) overrides it, so the grid and the sheet share one value.
Imports MiraLio.WelroVan

Namespace CuocOto
Partial Public MustInherit Class cCuocOtoSheet
    Inherits MiraLio.cBaseSheet

    ''' <summary>
    ''' Each sheet supplies the members below, because each depends on its own columns and drawing;
    ''' the shared navigation and selection code calls them without knowing which sheet it is
    ''' working on.
    ''' </summary>
    Friend MustOverride Sub Draw_LU(ByRef gr As Graphics, ByRef T As Integer)
    Friend MustOverride Sub Draw_TieuDeCot(ByRef gr As Graphics, ByRef T As Integer)
    Friend MustOverride Sub DataClear()
    Friend MustOverride Function CopyCungDuongTuHMKhac(ByVal iHMIndex As Integer) As Boolean
    Public MustOverride Function Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
    Public MustOverride Function Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
    ''' <summary>Raises the sheet's RangeSelectionChanged (an event can only be raised by the class that declares it).</summary>
    Friend MustOverride Sub RaiseRangeSelectionChanged(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal Range As MiraLio.WelroVan.Range)
    Public MustOverride Function FillData() As Boolean
    Public MustOverride Property DataRow(ByVal RowIndex As Integer) As DataRow
    Public MustOverride ReadOnly Property RowCount() As Integer
    Public MustOverride ReadOnly Property LastRowIndex() As Integer
    Public MustOverride Property RangeSelected As MiraLio.WelroVan.Range
    Public MustOverride Function Draw(Optional ByRef gr As System.Drawing.Graphics = Nothing) As Boolean

    Friend Overridable Property MeLoadOK As Boolean = False

    ''' <summary>
    ''' The copy-from-work-item handler snapshots _Data before it changes anything, then passes that
    ''' snapshot and a clone taken after recalculating to Store, so one undo step restores the whole
    ''' table.
    ''' </summary>
    Friend Overridable Property _UnRedo As New MiraLio.EtaUnReDo.cEtaUnReDo

    ' Khai bao cot
    Friend Overridable Property ColIndex_State As Integer = 0
    ''' <summary>
    ''' DrawCells draws from the column after ColIndex_State up to ColIndex_TongCuoc, so STT is the
    ''' first column on screen.
    ''' </summary>
    Friend Overridable Property ColIndex_STT As Integer = 1
    Friend Overridable Property ColIndex_MSVT As Integer = 2
    Friend Overridable Property ColIndex_TenVT As Integer = 3
    ''' <summary>
    ''' From the first data row on, DrawCells blanks every column up to this one on rows whose Nhom
    ''' is not "VT". As a result, a route leg shows only its own leg columns under its material.
    ''' </summary>
    Friend Overridable Property ColIndex_DVTinh As Integer = 4
    Friend Overridable Property ColIndex_KLDonVi As Integer = 5

    Friend Overridable Property ColIndex_BacHang As Integer = 6
    Friend Overridable Property ColIndex_HSBacHang As Integer = 7
    Friend Overridable Property ColIndex_NguonMua As Integer = 8
    Friend Overridable Property ColIndex_PhuongTien As Integer = 9
    Friend Overridable Property ColIndex_HSPhuongTien As Integer = 10
    Friend Overridable Property ColIndex_LoaiDuong As Integer = 11
    Friend Overridable Property ColIndex_CuLy As Integer = 12
    Friend Overridable Property ColIndex_TongCuLy As Integer = 13
    Friend Overridable Property ColIndex_CuocCoBan As Integer = 14
    Friend Overridable Property ColIndex_CuocSauThue As Integer = 15
    Friend Overridable Property ColIndex_CuocTruocThue As Integer = 16
    Friend Overridable Property ColIndex_DMNCBocDo As Integer = 17
    Friend Overridable Property ColIndex_CuocNangHa As Integer = 18
    Friend Overridable Property ColIndex_ThanhTienBocDo As Integer = 19
    Friend Overridable Property ColIndex_GiaTB As Integer = 20
    Friend Overridable Property ColIndex_DMHaoHut As Integer = 21
    Friend Overridable Property ColIndex_TTHaoHut As Integer = 22
    Friend Overridable Property ColIndex_ChiPhiKhac As Integer = 23

    ''' <summary>
    ''' TongCuoc is the last column that DrawCells draws, and a column-title caption that spans
    ''' several columns is clipped at it.
    ''' </summary>
    Friend Overridable Property ColIndex_TongCuoc As Integer = 24
    ''' <summary>
    ''' CalcAll_CaoBang prices only rows whose Nhom is not "TH", "LU" or "CH". Each "VT" row starts
    ''' a new material, and the rows after it are that material's legs until the next "VT" row.
    ''' </summary>
    Friend Overridable Property ColIndex_Nhom As Integer = 25
    Friend Overridable Property ColIndex_RowStyle As Integer = 26
    ''' <summary>
    ''' Rows are sorted by RowIndex for both calculating and drawing. A RowIndex at or above
    ''' FirstDataRow makes a row editable and shaded.
    ''' </summary>
    Friend Overridable Property ColIndex_RowIndex As Integer = 27
    ''' <summary>
    ''' DrawCellsRow reads this value: 0 draws the row at DefaultRowHeight, and any negative value
    ''' skips the row entirely.
    ''' </summary>
    Friend Overridable Property ColIndex_Height As Integer = 28
    Friend Overridable Property ColIndex_LastTime As Integer = 29
    Friend Overridable Property ColIndex_MoreInfo As Integer = 30
    Friend Overridable Property LastViewColumn As Integer = -1
    Friend Overridable Property LastVisibleColumn As Integer = -1
    Friend Overridable Property _IsEditing As Boolean = False
    Friend Overridable Property Lock_VScrollBar1_ValueChanged As Boolean = False
    Friend Overridable Property Lock_HScrollBar1_ValueChanged As Boolean = False

    Friend Overridable Property Lock_cb_DSBangCuoc_SelectedIndexChanged As Boolean = False
    ''' <summary>
    ''' This is a field, not an Overridable property, so a sheet that declares its own RowMaps hides
    ''' this one and does not share its value.
    ''' </summary>
    Friend RowMaps As Collections.Hashtable
    Friend Overridable Property VTDaTinhCuoc As New Collections.Hashtable
    Friend Overridable Property OldHMIndex As Integer = 0
    Friend Overridable Property _VLCount As Integer = 0
    Friend Overridable Property _DSVLs As New Collections.Hashtable
    Friend Overridable Property _BangCuoc As New RenreDex.Zendaria.EtaData.cNoiSuyCuoc89
    Friend Overridable Property BacHangs As New Collections.Hashtable
    Friend Overridable Property BacHangsArr() As String()
    ''' <summary>
    ''' The key is a vehicle name. If its value contains "*", a leg's base rate is looked up at that
    ''' leg's own CuLy instead of the route total. For example, with legs of 10 and 20 km, a normal
    ''' leg is priced at the 30 km rate, while such a vehicle's 10 km leg is priced at the 10 km
    ''' rate.
    ''' </summary>
    Friend Overridable Property PhuongTiens As New Collections.Hashtable
    Friend Overridable Property PhuongTiensArr() As String()
    Friend Overridable Property LoaiDuongs As New Collections.Hashtable
    Friend Overridable Property LoaiDuongsArr() As String()
    Public Overridable Property txt_TieuDeBang As String = "BẢNG TÍNH CƯỚC VẬN CHUYỂN VẬT LIỆU BẰNG Ô TÔ"
    Public Overridable Property txt_LuongNCBocXep As String = "Lương nhân công bốc xếp: "
    Public Overridable Property txt_ThueVAT As String = "Thuế VAT:"
    Public Overridable Property txt_HSDieuChinhGiaCuoc As String = "Hệ số điều chỉnh giá cước:"
    Public Overridable Property txt_TieuDeCot() As String()
    Public Overridable Property Lock_cb_Focus_SelectedIndexChanged As Boolean = False
    Friend Overridable Property FrontX As Integer = -1
    Friend Overridable Property MouseDownColumn As Integer = -1
    Friend Overridable Property MouseDownColumnLeft As Integer
    Friend Overridable Property GridRec As Drawing.Rectangle
    Friend Overridable Property _ViewDataRowCount As Integer
    Friend Overridable Property ViewDataRowCountMax As Integer = 10
    Friend Overridable Property ColumnTitleBGBrush As New System.Drawing.SolidBrush(AppMain.ColumnTitleBackColor)
    ''' <summary>
    ''' Fills editable cells from the first data row on, inset by one pixel so the grid lines stay
    ''' visible.
    ''' </summary>
    Friend Overridable Property EnableCellBrush As New System.Drawing.SolidBrush(AppMain.EnableCellColor)
    Friend Overridable Property ErrorCellBrush As New System.Drawing.SolidBrush(AppMain.ErrorCellColor)
    Friend Overridable Property DisableCellBrush As New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(214, 214, 214))
    Friend Overridable Property BeginEditValue As String
    Friend Overridable Property StartSelectedCell As New MiraLio.WelroVan.Range(-1, -1, 1, 1)
    Friend Overridable Property MouseDownPoint As New System.Drawing.Point
    Friend Overridable Property MouseMode As String = ""
    ''' <summary>
    ''' ThanhTienBocDo is always computed, but it is added to TongCuoc only while this is True. For
    ''' example, with ThanhTienVC 1000, loading 200, loss 50 and CuocKhac 0, TongCuoc is 1250, or
    ''' 1050 when loading is off.
    ''' </summary>
    Friend Overridable Property CoTinhChiPhiBocDo As Boolean = True
    ''' <summary>
    ''' This is the value behind the Cao Bằng sheets' CoTinhChiPhiHaoHut, and it decides whether
    ''' ThanhTienHaoHut enters TongCuoc in the same way.
    ''' </summary>
    Friend Overridable Property CoTinhHaoHut As Boolean = True
    Friend Overridable Property CoTinhChiPhiKhac As Boolean = True

End Class
End Namespace
