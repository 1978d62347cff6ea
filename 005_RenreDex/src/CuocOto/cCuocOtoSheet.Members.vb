' The road freight sheets' shared grid: navigation, scrolling, selection and showing/hiding rows (the members of
' cCuocOtoSheet.vb, taken from the Khánh Hòa sheet) with the state they use. A sheet inherits it and overrides the
' members below that depend on its own columns and drawing.
Imports MiraLio.WelroVan

Namespace CuocOto
Partial Public MustInherit Class cCuocOtoSheet
    Inherits MiraLio.cBaseSheet

    Public MustOverride Property DataRow(ByVal RowIndex As Integer) As DataRow
    Public MustOverride ReadOnly Property RowCount() As Integer
    Public MustOverride ReadOnly Property LastRowIndex() As Integer
    Public MustOverride Property RangeSelected As MiraLio.WelroVan.Range
    Public MustOverride Function Draw(Optional ByRef gr As System.Drawing.Graphics = Nothing) As Boolean
    Friend MustOverride Function IsReadOnlyCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Boolean
    Friend MustOverride Function EndEdit() As Boolean
    Friend MustOverride Sub ClearCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer)
    Friend MustOverride Sub DoRangeSelectionChanged()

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

End Class
End Namespace
