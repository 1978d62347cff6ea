' The road freight sheets' shared grid: navigation, scrolling, selection and showing/hiding rows (the members of
' cCuocOtoSheet.vb, taken from the Khánh Hòa sheet) with the state they use. A sheet inherits it and overrides the
' members below that depend on its own columns and drawing.
Imports MiraLio.WelroVan

Namespace CuocOto
Partial Public MustInherit Class cCuocOtoSheet
    Inherits MiraLio.cBaseSheet

    Friend MustOverride Sub Draw_LU(ByRef gr As Graphics, ByRef T As Integer)
    Friend MustOverride Sub Draw_TieuDeCot(ByRef gr As Graphics, ByRef T As Integer)
    Friend MustOverride Sub DrawDataRow(ByRef gr As Graphics, ByVal DR As DataRow, ByRef T As Integer)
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

    Friend MeLoadOK As Boolean = False

    Friend _UnRedo As New MiraLio.EtaUnReDo.cEtaUnReDo

    ' Khai bao cot
    Friend ColIndex_State As Integer = 0
    ''' <summary>
    ''' Column indexes run 0 to 30 in order, with no gaps or repeats. Inserting a column means
    ''' shifting every index after it.
    ''' </summary>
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

    ''' <summary>
    ''' TongCuoc is the last cost column. Everything from Nhom on holds row bookkeeping, not freight
    ''' figures.
    ''' </summary>
    Friend ColIndex_TongCuoc As Integer = 24
    Friend ColIndex_Nhom As Integer = 25
    Friend ColIndex_RowStyle As Integer = 26
    Friend ColIndex_RowIndex As Integer = 27
    Friend ColIndex_Height As Integer = 28
    Friend ColIndex_LastTime As Integer = 29
    Friend ColIndex_MoreInfo As Integer = 30
    Friend LastViewColumn As Integer = -1
    Friend LastVisibleColumn As Integer = -1
    Friend _IsEditing As Boolean = False
    Friend Lock_VScrollBar1_ValueChanged As Boolean = False
    Friend Lock_HScrollBar1_ValueChanged As Boolean = False

    Friend Lock_cb_DSBangCuoc_SelectedIndexChanged As Boolean = False
    Friend RowMaps As Collections.Hashtable
    Friend VTDaTinhCuoc As New Collections.Hashtable
    Friend OldHMIndex As Integer = 0
    Friend _VLCount As Integer = 0
    Friend _DSVLs As New Collections.Hashtable
    Friend _BangCuoc As New RenreDex.Zendaria.EtaData.cNoiSuyCuoc89
    Friend BacHangs As New Collections.Hashtable
    Friend BacHangsArr() As String
    Friend PhuongTiens As New Collections.Hashtable
    Friend PhuongTiensArr() As String
    Friend LoaiDuongs As New Collections.Hashtable
    Friend LoaiDuongsArr() As String
    Public txt_TieuDeBang As String = "BẢNG TÍNH CƯỚC VẬN CHUYỂN VẬT LIỆU BẰNG Ô TÔ"
    Public txt_LuongNCBocXep As String = "Lương nhân công bốc xếp: "
    Public txt_ThueVAT As String = "Thuế VAT:"
    Public txt_HSDieuChinhGiaCuoc As String = "Hệ số điều chỉnh giá cước:"
    Public txt_TieuDeCot() As String
    Public Lock_cb_Focus_SelectedIndexChanged As Boolean = False
    Friend FrontX As Integer = -1
    Friend MouseDownColumn As Integer = -1
    Friend MouseDownColumnLeft As Integer
    Friend GridRec As Drawing.Rectangle
    Friend _ViewDataRowCount As Integer
    Friend ViewDataRowCountMax As Integer = 10
    Friend ColumnTitleBGBrush As New System.Drawing.SolidBrush(AppMain.ColumnTitleBackColor)
    Friend EnableCellBrush As New System.Drawing.SolidBrush(AppMain.EnableCellColor)
    Friend ErrorCellBrush As New System.Drawing.SolidBrush(AppMain.ErrorCellColor)
    ''' <summary>
    ''' Unlike the other brushes, this grey is fixed and does not follow the AppMain colour
    ''' settings.
    ''' </summary>
    Friend DisableCellBrush As New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(214, 214, 214))
    Friend BeginEditValue As String
    Friend StartSelectedCell As New MiraLio.WelroVan.Range(-1, -1, 1, 1)
    Friend MouseDownPoint As New System.Drawing.Point
    Friend MouseMode As String = ""
    ''' <summary>
    ''' All three charge groups default to included, so loading and unloading, losses and other
    ''' charges are counted unless switched off.
    ''' </summary>
    Friend CoTinhChiPhiBocDo As Boolean = True
    Friend CoTinhHaoHut As Boolean = True
    Friend CoTinhChiPhiKhac As Boolean = True

End Class
End Namespace
