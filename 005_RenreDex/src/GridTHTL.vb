' Written for the build (the first commit has no GridTHTL): the machine operators' wage summary sheet of an item
' (UMay1.GridTHTL1 of the item editor), which the print prMay_THTL follows (title, title row heights, column
' widths and column indexes). In its plainest working form: the shared sheet GridSheetBase with the sheet's
' column layout, in the order prMay_THTL prints it.
Public Class GridTHTL
    Inherits GridSheetBase

    Friend ColIndex_State As Integer = 0
    Friend ColIndex_STT As Integer = 1
    Friend ColIndex_MSVT As Integer = 2
    Friend ColIndex_TenVT As Integer = 3
    Friend ColIndex_DVTinh As Integer = 4
    Friend ColIndex_KLTC As Integer = 5
    Friend ColIndex_DinhMuc As Integer = 6
    Friend ColIndex_HeSo As Integer = 7
    Friend ColIndex_HaoPhi As Integer = 8
    Friend ColIndex_GiaGoc As Integer = 9
    Friend ColIndex_TTGiaGoc As Integer = 10
    Friend ColIndex_GiaHT As Integer = 11
    Friend ColIndex_TTGiaHT As Integer = 12
    Friend ColIndex_CLGiaHT As Integer = 13
    Friend ColIndex_TTCLGiaHT As Integer = 14

    ''' <summary>Height of the title rows (table title, project, item) above the column headers.</summary>
    Friend ReadOnly Property ReportHeaderHeight() As Integer
        Get
            Return RowHeights(0) + RowHeights(1) + RowHeights(2)
        End Get
    End Property
End Class
