Imports MiraLio
Imports MiraLio.WelroVan

''' <summary>
''' Written for the build from the rest of GridGiaNCQT (the first commit has no part with these): the set-up of the
''' labour price sheet (column indexes in DataClear's order, widths, heights, pens and brushes, its SheetView) and
''' the few members the other parts use but none declares.
''' </summary>
Partial Public Class GridGiaNCQT

    Private components As System.ComponentModel.IContainer
    Friend WithEvents mnuGiaTBFromEtaCloud As System.Windows.Forms.ToolStripMenuItem
    Friend ColIndex_Nhom, ColIndex_RowIndex, ColIndex_LastTime As Integer
    Friend txt_ColHeaders() As String
    ''' <summary>Set when the user clicks one of the price method buttons, so that their CheckedChanged acts.</summary>
    Private opt_PPTinhGiaNC_OnClick As Boolean

    Public Sub New()
        InitializeComponent()
        ColIndex_State = 0 : ColIndex_STT = 1 : ColIndex_MSVT = 2 : ColIndex_TenVT = 3 : ColIndex_DVTinh = 4
        ColIndex_GiaGoc = 5 : ColIndex_GiaTB = 6 : ColIndex_HSGiaTB = 7 : ColIndex_GiaTBxHS = 8 : ColIndex_GiaHT = 9
        ColIndex_Nhom = 10 : ColIndex_RowIndex = 11 : ColIndex_Height = 12 : ColIndex_LastTime = 13
        ColIndex_MoreInfo = 14 : ColIndex_TLRowIndexes = 15
        ColWidths = New Integer() {0, 35, 70, 280, 50, 90, 80, 0, 0, 0, 0, 0, 0, 0, 0, 0}
        RowHeights = New Integer() {26, 20, 20, 24}
        StartDataRow = 4
        StartRow = StartDataRow
        RowHeaderWidth = 27
        ColumnHeaderHeight = 20
        DefaultRowHeight = 20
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
        txt_TieuDeBang = "BẢNG GIÁ NHÂN CÔNG"
        txt_DVTinhTien = "Đơn vị tính: đồng"
        ReDim txt_ColHeaders(ColIndex_MoreInfo)
        ReDim rTieuDeCot(ColIndex_MoreInfo)
        TaoMangTieuDeCot()
        RangeSelected = New Range(StartDataRow, ColIndex_STT, 1, 1)
        StartSelectedCell = New Range(StartDataRow, ColIndex_STT, 1, 1)
        SheetView = New cSheetView
        SheetView.MyParent = Me
        UnRedo = New MiraLio.EtaUnReDo.cEtaUnReDo
        DataClear()
        AddHandler Me.Load, AddressOf GridGiaNC_Load
        AddHandler Me.SizeChanged, AddressOf GridGiaNC_SizeChanged
        AddHandler Pic_Main.Click, AddressOf Pic_Main_Click
    End Sub

    ''' <summary>Lists the other items of the project under "take average prices from item ...".</summary>
    Private Sub Init_HMKhac()
        Dim CongTrinh As Zendaria.EtaData.cCongTrinh = DA.CongTrinh
        Me.mnu_LayGiaTBTuHMKhac.DropDownItems.Clear()
        Me.mnu_LayGiaTBTuHMKhac.Enabled = CongTrinh.HangMucs.Count > 1
        Me.mnu_TuDongLayGiaTBTuCacHMTren.Checked = DA.QuyetToans.TuDongLayGiaTBTuCacHMTren_NC
        Me.mnu_TuDongLayGiaTBTuCacHMTren.Enabled = GDIndex > 0
        For I As Integer = 0 To CongTrinh.HangMucs.Count - 1
            Dim Item As ToolStripItem = Me.mnu_LayGiaTBTuHMKhac.DropDownItems.Add(CongTrinh.HangMucs(I).TenHM)
            Item.Tag = I
            Item.Enabled = Not I = GDIndex
        Next
    End Sub

    ''' <summary>Name of the labour of code MSNC in the loaded unit price books, "" when none has it.</summary>
    Private Function FindTenNC(ByVal MSNC As String) As String
        Dim VT As ElriNia.cVatTu = DGCollection.DGCollect.GetVT(MSNC)
        If VT Is Nothing Then Return ""
        Return VT.TenVT
    End Function
End Class
