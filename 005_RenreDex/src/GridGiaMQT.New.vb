Imports MiraLio
Imports MiraLio.WelroVan

''' <summary>
''' Written for the build from the rest of GridGiaMQT (the first commit has no part with these): the set-up of the
''' machine price sheet (column indexes in DataClear's order, widths, heights, pens and brushes, its SheetView) and
''' the few members the other parts use but none declares.
''' </summary>
Partial Public Class GridGiaMQT

    Private components As System.ComponentModel.IContainer
    Friend ColIndex_Nhom, ColIndex_RowIndex, ColIndex_LastTime As Integer
    ''' <summary>First visible column of each horizontal scroll position.</summary>
    Private HScrollBarValues As New List(Of Integer)

    Public Sub New()
        InitializeComponent()
        ColIndex_State = 0 : ColIndex_STT = 1 : ColIndex_MSVT = 2 : ColIndex_MSDM = 3 : ColIndex_TenVT = 4 : ColIndex_DVTinh = 5
        ColIndex_GiaGoc = 6 : ColIndex_GiaTB = 7 : ColIndex_HSGiaTB = 8 : ColIndex_GiaTBxHS = 9
        ColIndex_BuGiaNG = 10 : ColIndex_BuGiaNC = 11 : ColIndex_BuGiaNL = 12 : ColIndex_BuGia = 13 : ColIndex_GiaHT = 14
        ColIndex_LoaiHP = 15 : ColIndex_LVL = 16 : ColIndex_Nhom = 17 : ColIndex_RowIndex = 18 : ColIndex_Height = 19
        ColIndex_LastTime = 20 : ColIndex_MoreInfo = 21 : ColIndex_TLRowIndexes = 22
        ' The column titles the fill writes, before the sheet is first shown (another sheet may fill it first).
        TaoMangTieuDeCot()
        ColWidths = New Integer() {0, 35, 70, 0, 280, 50, 90, 90, 0, 0, 0, 0, 0, 0, 90, 0, 0, 0, 0, 0, 0, 0, 0}
        RowHeights = New Integer() {26, 20, 20, 24}
        StartRow = StartDataRow
        RowHeaderWidth = 27
        ColumnHeaderHeight = 20
        DefaultRowHeight = 20
        Round_LamTronGia = 0
        HeaderBackColor = AppMain.ColumnTitleBackColor
        ColumnTitleBGBrush = New SolidBrush(HeaderBackColor)
        GridDotPen = New Pen(Color.Gray)
        HeaderGridPen = New Pen(Color.FromArgb(172, 168, 153))
        GridPen = New Pen(Color.Silver)
        EnableCellBrush = New SolidBrush(Color.White)
        ErrorCellBrush = New SolidBrush(Color.FromArgb(255, 200, 200))
        GiaGoc_Brush = CType(Brushes.Black, SolidBrush)
        GiaTB_Brush = CType(Brushes.Blue, SolidBrush)
        GiaHT_Brush = CType(Brushes.Green, SolidBrush)
        txt_TieuDeBang = "BẢNG GIÁ CA MÁY VÀ THIẾT BỊ THI CÔNG"
        txt_DVTinhTien = "Đơn vị tính: đồng"
        RangeSelected = New Range(StartDataRow, ColIndex_STT, 1, 1)
        StartSelectedCell = New Range(StartDataRow, ColIndex_STT, 1, 1)
        SheetView = New cSheetView
        SheetView.MyParent = Me
        UnRedo = New MiraLio.EtaUnReDo.cEtaUnReDo
        DataClear()
        AddHandler Me.Load, AddressOf GridGiaM_Load
        AddHandler Me.SizeChanged, AddressOf GridGiaM_SizeChanged
    End Sub
End Class
