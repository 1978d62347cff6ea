Imports MiraLio
Imports MiraLio.WelroVan

''' <summary>
''' Written for the build from the rest of GridTinhGiaMQT (the first commit has no part with these): the set-up of the
''' machine price calculation sheet (column indexes in DataClear's order, widths, heights, pens, its SheetView), the
''' filling of its rows (one machine of the item after another, as GridBGCMQT fills its own), and the few names the
''' parts of another version use (the fuel price keys, error report).
''' </summary>
Partial Public Class GridTinhGiaMQT

    Friend ColIndex_LastTime As Integer
    ''' <summary>Widths of the part-code column by level (the "Group" rows shift the hit test by level 1's width).</summary>
    Friend MaBoPhanWidth() As Integer = {0, 20, 40}
    Friend DefaultRowHeight As Integer = 20
    Friend EnableCellBrush As SolidBrush
    Friend ErrorCellBrush As SolidBrush

    Public Sub New()
        InitializeComponent()
        ColIndex_State = 0 : ColIndex_STT = 1 : ColIndex_MSVT = 2 : ColIndex_TenVT = 3 : ColIndex_DVTinh = 4
        ColIndex_DinhMuc = 5 : ColIndex_Gia = 6 : ColIndex_SoCaTrenNam = 7 : ColIndex_HSPhu = 8 : ColIndex_ThanhTien = 9
        ColIndex_Nhom = 10 : ColIndex_RowIndex = 11 : ColIndex_Height = 12 : ColIndex_LastTime = 13 : ColIndex_MoreInfo = 14
        ColWidths = New Integer() {0, 35, 70, 280, 50, 80, 90, 70, 60, 100, 0, 0, 0, 0, 0}
        RowHeights = New Integer() {30, 20, 20, 24}
        StartRow = 0
        RowHeaderWidth = 27
        ColumnHeaderHeight = 20
        HeaderBackColor = AppMain.ColumnTitleBackColor
        EnableCellColor = Color.White
        EnableCellBrush = New SolidBrush(EnableCellColor)
        ErrorCellBrush = New SolidBrush(Color.FromArgb(255, 200, 200))
        GridPen = New Pen(Color.Silver)
        GridDotPen = New Pen(Color.Gray)
        HeaderGridPen = New Pen(Color.FromArgb(172, 168, 153))
        RangeSelected = New Range(StartRow, ColIndex_MSVT, 1, 1)
        StartSelectedCell = New Range(StartRow, ColIndex_MSVT, 1, 1)
        SheetView = New cSheetView
        SheetView.MyParent = Me
        DataClear()
        AddHandler Me.Load, AddressOf GridTinhGiaM_Load
        AddHandler Me.SizeChanged, AddressOf GridTinhGiaM_SizeChanged
        AddHandler pn_Bottom.Paint, AddressOf pn_Bottom_Paint
    End Sub

    ''' <summary>
    ''' Fills the sheet from the item: for each machine of the item's works (once per code, name and unit) the rows
    ''' of its price calculation (FillDataRow). A locked item keeps an empty sheet.
    ''' </summary>
    Private Function _FillData() As Boolean
        Try
            DataClear()
            If AppMain.MyGD Is Nothing Then Return False
            With AppMain.MyGD
                _VanBanTinhGiaCM = .VanBanTinhGiaCM
                _VanBanTinhGiaNCLaiMay = .VanBanTinhGiaNCLaiMay
                _CachTinhGiaHTNCLaiMay = .CachTinhGiaHTNCLaiMay
                If .isLock Then Return False
                If .CTVT Is Nothing OrElse .CTVT.Data Is Nothing OrElse .CTVT.Data.Rows.Count = 0 Then AppMain.TaoCTVT()
                Dim rows() As DataRow = .CTVT.Data.Select("(LoaiHP='M')AND(MSVT<>'ZM999')AND(VTGroup<>'TT')", "MSVT, TenVT, DVTinh, GiaGoc")
                Dim RowIndex As Integer = 0
                Dim STT As Integer = 1
                Dim PrRecord As String = ""
                For Each r As DataRow In rows
                    Dim Record As String = r("MSVT") & "<>" & r("TenVT") & "<>" & r("DVTinh")
                    If Record = PrRecord Then Continue For
                    PrRecord = Record
                    If FillDataRow(r, STT, RowIndex) Then STT += 1
                Next
            End With
            _Data.AcceptChanges()
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridTinhGiaM._FillData")
            Return False
        End Try
    End Function

    Private Sub ReportError(ByVal ex As Exception, ByVal Name As String)
        mEEr.Report(ex, Name)
    End Sub
End Class

''' <summary>The fuel price keys of the item's special prices (GiaNLGoc_X / GiaNLHT_X ...): petrol X, diesel D, electricity Đ.</summary>
Friend Module Dic_VatTu
    Friend Class cNhienLieu
        Friend ReadOnly KeyGia As String
        Friend Sub New(ByVal KeyGia As String)
            Me.KeyGia = KeyGia
        End Sub
    End Class
    Friend ReadOnly DuongBo_Xang As New cNhienLieu("X")
    Friend ReadOnly DuongBo_Dau As New cNhienLieu("D")
    Friend ReadOnly DuongBo_Dien As New cNhienLieu("Đ")
End Module

''' <summary>Names the sheets of another version compare with (their values as GridTinhGiaM.3 writes them).</summary>
Friend Module EtaConst
    Friend Const BacNinh As String = "BacNinh"
    Friend Const MaTT62010 As String = "TT062010"
    Friend Const ChuoiDinhMucMay_Cleared As String = "ChuoiDinhMucMay_Cleared"
End Module
