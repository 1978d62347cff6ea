' Switches the materials summary grid between preset table layouts and keeps its row visibility,
' numbering, sort order and column widths in step. Each table menu handler clears StartUpOK and
' sets a fixed pattern of column checkboxes. It then records the menu name and title, restores
' StartUpOK and rebuilds the sheet in a fixed order: widths from the checkboxes,
' SheetView.SetColumns, header ranges, then Draw. The difference filter writes each row's Height
' into _Data, and AutoSTT then renumbers the visible rows. Column widths are kept in
' AppMain.mygd.properties under one key; when no usable widths are found there,
' AutoPhuongPhapTinhDuToan picks a table preset instead.
Imports RenreDex.CParamTinhQT
Imports MiraLio
Imports BrameNix

Partial Public Class GridTHVLQT
    Inherits System.Windows.Forms.UserControl

#Region " Header and Footer Ranges"
    ' VL Giá thông báo
    ' Vl giá gốc
    ' VL Khối lượng
    ' Giá Hiện trường
    ' Khối lượng
#End Region

#Region " Header and Footer Ranges for Chênh lệch "
    ' Giá thông báo x hệ số
#End Region

#Region " --- PHẦN TIÊU ĐỀ "

    ''' <summary>
    ''' Row header width, passed with ColWidths and StartColumn to SheetView.SetColumns each time a
    ''' table preset is applied.
    ''' </summary>
    Friend RowHeaderWidth As Integer

    ''' <summary>
    ''' Table title; each table menu handler sets it before InitHeaderRanges and Draw run.
    ''' </summary>
    Friend txt_TieuDeBang As String


#End Region

    Public Delegate Sub BeforeRangeSelectionChangedEventHandler()
    ''' <summary>
    ''' Carries a text description of the selected range, the DataRow that goes with it, and the
    ''' MiraLio.WelroVan.Range itself.
    ''' </summary>
    Public Delegate Sub RangeSelectionChangedEventHandler(RangeDescription As String, DR As DataRow, RangeSeleted As MiraLio.WelroVan.Range)

#Region " --- MENU CÁC BẢNG "
    Private Sub mnu_BangGiaTB_Click(sender As System.Object, e As System.EventArgs) Handles mnu_BangGiaTB.Click
        Try
            ' StartUpOK stays False while the checkboxes are set, so handlers that test it, such
            ' as mnu_TachVLChinhPhu_Click, return at once instead of refilling data midway.
            ' Finally sets it back to True even when the rebuild throws.
            StartUpOK = False

            chk_HienKL.Checked = True
            chk_HienKLTC.Checked = False
            chk_HienKLDM.Checked = False
            chk_HienKLHS.Checked = False
            chk_HienKLVT.Checked = True
            chk_HienCV.Checked = False
            chk_HienGG.Checked = False
            chk_HienGTB.Checked = True
            chk_HienGTB_GiaTB.Checked = True
            chk_HienGTB_TT.Checked = True
            chk_HienCLGTB.Checked = False

            chk_HienGTBxHS.Checked = False
            chk_HienCLGTBxHS.Checked = False

            chk_HienCuocVC.Checked = False
            chk_HienGHT.Checked = False
            chk_HienCLGHT.Checked = False

            Me.TenMnuBangDangXem = "mnu_BangGiaTB"

            txt_TieuDeBang = "BẢNG TỔNG HỢP VẬT LIỆU THEO GIÁ THÔNG BÁO"

            StartUpOK = True

            ' Order matters: widths come from the checkbox states just set, the sheet columns take
            ' those widths, and only then are header ranges rebuilt and the grid drawn.
            GetColWidthsFromChks()
            SheetView.SetColumns(Me.ColWidths, Me.RowHeaderWidth, Me.StartColumn)

            InitHeaderRanges()
            Draw()

        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.mnu_BangGiaTB_Click", "", Nothing)
        Finally
            StartUpOK = True
        End Try
    End Sub

    Private Sub mnu_BangGiaTBxHS_Click(sender As Object, e As EventArgs) Handles mnu_BangGiaTBxHS.Click
        Try
            StartUpOK = False

            chk_HienKL.Checked = True
            chk_HienKLTC.Checked = False
            chk_HienKLDM.Checked = False
            chk_HienKLHS.Checked = False
            chk_HienKLVT.Checked = True
            chk_HienCV.Checked = False
            chk_HienGG.Checked = False
            chk_HienGTB.Checked = True
            chk_HienGTB_GiaTB.Checked = True
            chk_HienGTB_TT.Checked = False
            chk_HienCLGTB.Checked = False

            ' Unlike the plain notice-price table, this preset shows the coefficient, the price
            ' times coefficient and its total, while the plain notice-price total is turned off.
            chk_HienGTBxHS.Checked = True
            chk_HienGTBxHS_HS.Checked = True
            chk_HienGTBxHS_Gia.Checked = True
            chk_HienGTBxHS_TT.Checked = True
            chk_HienCLGTBxHS.Checked = False


            chk_HienCuocVC.Checked = False
            chk_HienGHT.Checked = False
            chk_HienCLGHT.Checked = False

            Me.TenMnuBangDangXem = "mnu_BangGiaTBxHS"

            txt_TieuDeBang = "BẢNG TỔNG HỢP VẬT LIỆU THEO GIÁ THÔNG BÁO X HỆ SỐ"


            StartUpOK = True

            GetColWidthsFromChks()
            SheetView.SetColumns(Me.ColWidths, Me.RowHeaderWidth, Me.StartColumn)

            InitHeaderRanges()
            Draw()

        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.mnu_BangGiaTB_Click", "", Nothing)
        Finally
            StartUpOK = True
        End Try
    End Sub

    Private Sub mnu_BangCLGiaTB_Click(sender As System.Object, e As System.EventArgs) Handles mnu_BangCLGiaTB.Click
        Try
            StartUpOK = False

            chk_HienKL.Checked = True
            chk_HienKLTC.Checked = False
            chk_HienKLDM.Checked = False
            chk_HienKLHS.Checked = False
            chk_HienKLVT.Checked = True
            chk_HienCV.Checked = False
            chk_HienGG.Checked = True
            chk_HienGG_GiaGoc.Checked = True
            chk_HienGG_TT.Checked = False

            'Kiểm tra xem có VT nào có Hệ số giá TB<>1 ko
            Dim drs As DataRow()
            ' Looks for material rows (TLRowIndex=-1, excluding the ZV999 and SUMVT rows) whose
            ' notice-price coefficient HSGiaTB is not 1. If even one exists, for example a row
            ' with HSGiaTB 1.1, the difference is shown against price times coefficient instead of
            ' the plain notice price.
            drs = _Data.Select("(HSGiaTB<>1) AND (MSVT<>'ZV999') AND (MSVT<>'SUMVT') AND (TLRowIndex=-1)")
            Dim Co_VT_HSGiaTBkhac1 As Boolean = False
            If Not drs Is Nothing Then
                Co_VT_HSGiaTBkhac1 = drs.Length > 0
                drs = Nothing
            End If

            ' With every coefficient equal to 1, price times coefficient equals the plain price.
            ' So the plain notice price and its difference columns are shown, and both
            ' times-coefficient groups are hidden.
            If Not Co_VT_HSGiaTBkhac1 Then
                chk_HienGTB.Checked = True
                chk_HienGTB_GiaTB.Checked = True
                chk_HienGTB_TT.Checked = False
                chk_HienCLGTB.Checked = True
                chk_HienCLGTB_CL.Checked = True
                chk_HienCLGTB_TT.Checked = True

                chk_HienGTBxHS.Checked = False
                chk_HienCLGTBxHS.Checked = False
            Else
                chk_HienGTB.Checked = False
                chk_HienCLGTB.Checked = False

                chk_HienGTBxHS.Checked = True
                chk_HienGTBxHS_HS.Checked = False
                chk_HienGTBxHS_Gia.Checked = True
                chk_HienGTBxHS_TT.Checked = False
                chk_HienCLGTBxHS.Checked = True
                chk_HienCLGTBxHS_CL.Checked = True
                chk_HienCLGTBxHS_TT.Checked = True
            End If

            chk_HienCuocVC.Checked = False
            chk_HienGHT.Checked = False
            chk_HienCLGHT.Checked = False

            Me.TenMnuBangDangXem = "mnu_BangCLGiaTB"

            txt_TieuDeBang = "BẢNG TỔNG HỢP VẬT LIỆU VÀ CHÊNH LỆCH GIÁ"


            StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(Me.ColWidths, Me.RowHeaderWidth, Me.StartColumn)

            InitHeaderRanges()
            Draw()

        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.mnu_BangCLGiaTB_Click", "", Nothing)
        Finally
            StartUpOK = True
        End Try
    End Sub

    Private Sub mnu_BangCuocVC_Click(sender As System.Object, e As System.EventArgs) Handles mnu_BangCuocVC.Click
        Try
            StartUpOK = False
            chk_HienKL.Checked = True
            chk_HienKLTC.Checked = False
            chk_HienKLDM.Checked = False
            chk_HienKLHS.Checked = False
            chk_HienKLVT.Checked = True
            chk_HienCV.Checked = False
            chk_HienGG.Checked = False
            ' Only quantities and the transport cost with its total are shown; every price group
            ' is off.
            chk_HienGTB.Checked = False
            chk_HienCLGTB.Checked = False

            chk_HienGTBxHS.Checked = False
            chk_HienCLGTBxHS.Checked = False


            chk_HienCuocVC.Checked = True
            chk_HienCuocVC_Cuoc.Checked = True
            chk_HienCuocVC_TT.Checked = True
            chk_HienGHT.Checked = False
            chk_HienCLGHT.Checked = False

            Me.TenMnuBangDangXem = "mnu_BangCuocVC"

            txt_TieuDeBang = "BẢNG TỔNG HỢP VẬT LIỆU VÀ CƯỚC VẬN CHUYỂN"


            StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(Me.ColWidths, Me.RowHeaderWidth, Me.StartColumn)

            InitHeaderRanges()
            Draw()

        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.mnu_BangCuocVC_Click", "", Nothing)
        Finally
            StartUpOK = True
        End Try
    End Sub

    Private Sub mnu_BangGiaHT_Click(sender As System.Object, e As System.EventArgs) Handles mnu_BangGiaHT.Click
        Try
            StartUpOK = False
            chk_HienKL.Checked = True
            chk_HienKLTC.Checked = False
            chk_HienKLDM.Checked = False
            chk_HienKLHS.Checked = False
            chk_HienKLVT.Checked = True
            chk_HienCV.Checked = False
            chk_HienGG.Checked = False
            chk_HienGTB.Checked = False
            chk_HienCLGTB.Checked = False

            chk_HienGTBxHS.Checked = False
            chk_HienCLGTBxHS.Checked = False


            chk_HienCuocVC.Checked = False
            ' Only quantities and the site price with its total are shown; base, notice and
            ' transport groups are off.
            chk_HienGHT.Checked = True
            chk_HienGHT_GiaHT.Checked = True
            chk_HienGHT_TT.Checked = True
            chk_HienCLGHT.Checked = False

            Me.TenMnuBangDangXem = "mnu_BangGiaHT"

            txt_TieuDeBang = "BẢNG TỔNG HỢP VẬT LIỆU THEO GIÁ HIỆN TRƯỜNG"


            StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(Me.ColWidths, Me.RowHeaderWidth, Me.StartColumn)

            InitHeaderRanges()
            Draw()

        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.mnu_BangGiaHT_Click", "", Nothing)
        Finally
            StartUpOK = True
        End Try
    End Sub

    Private Sub mnu_BangGiaHTChiTiet_Click(sender As Object, e As EventArgs) Handles mnu_BangGiaHTChiTiet.Click
        Try
            StartUpOK = False
            chk_HienKL.Checked = True
            chk_HienKLTC.Checked = False
            chk_HienKLDM.Checked = False
            chk_HienKLHS.Checked = False
            chk_HienKLVT.Checked = True
            chk_HienCV.Checked = False
            chk_HienGG.Checked = False

            ' Same coefficient test as in mnu_BangCLGiaTB_Click. Here a coefficient other than 1
            ' adds the coefficient and price-times-coefficient columns beside the plain notice
            ' price rather than replacing it.
            Dim drs As DataRow() = _Data.Select("(HSGiaTB<>1) AND (MSVT<>'ZV999') AND (MSVT<>'SUMVT') AND (TLRowIndex=-1)")
            Dim Co_VT_HSGiaTBkhac1 As Boolean = False
            If Not drs Is Nothing Then
                Co_VT_HSGiaTBkhac1 = drs.Length > 0
                drs = Nothing
            End If

            If Co_VT_HSGiaTBkhac1 Then
                chk_HienGTB.Checked = True
                chk_HienGTB_GiaTB.Checked = True
                chk_HienGTB_TT.Checked = False
                chk_HienGTBxHS.Checked = True
                chk_HienGTBxHS_HS.Checked = True
                chk_HienGTBxHS_Gia.Checked = True
                chk_HienGTBxHS_TT.Checked = False
            Else
                chk_HienGTB.Checked = True
                chk_HienGTB_GiaTB.Checked = True
                chk_HienGTB_TT.Checked = False
                chk_HienGTBxHS.Checked = False
            End If
            chk_HienCLGTB.Checked = False
            chk_HienCLGTBxHS.Checked = False


            ' Transport cost is shown as a unit price only, while the site price keeps both its
            ' price and its total.
            chk_HienCuocVC.Checked = True
            chk_HienCuocVC_Cuoc.Checked = True
            chk_HienCuocVC_TT.Checked = False
            chk_HienGHT.Checked = True
            chk_HienGHT_GiaHT.Checked = True
            chk_HienGHT_TT.Checked = True
            chk_HienCLGHT.Checked = False

            Me.TenMnuBangDangXem = "mnu_BangGiaHTChiTiet"

            txt_TieuDeBang = "BẢNG TỔNG HỢP VẬT LIỆU THEO GIÁ HIỆN TRƯỜNG"


            StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(Me.ColWidths, Me.RowHeaderWidth, Me.StartColumn)

            InitHeaderRanges()
            Draw()

        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.mnu_BangGiaHT_Click", "", Nothing)
        Finally
            StartUpOK = True
        End Try
    End Sub

    Private Sub mnu_BangCLGiaHT_Click(sender As System.Object, e As System.EventArgs) Handles mnu_BangCLGiaHT.Click
        Try
            StartUpOK = False
            chk_HienKL.Checked = True
            chk_HienKLTC.Checked = False
            chk_HienKLDM.Checked = False
            chk_HienKLHS.Checked = False
            chk_HienKLVT.Checked = True
            chk_HienCV.Checked = False
            ' Base price and site price are shown without totals, so the site-price difference
            ' group carries the only total in this preset.
            chk_HienGG.Checked = True
            chk_HienGG_GiaGoc.Checked = True
            chk_HienGG_TT.Checked = False
            chk_HienGTB.Checked = False
            chk_HienCLGTB.Checked = False

            chk_HienGTBxHS.Checked = False
            chk_HienCLGTBxHS.Checked = False


            chk_HienCuocVC.Checked = False
            chk_HienGHT.Checked = True
            chk_HienGHT_GiaHT.Checked = True
            chk_HienGHT_TT.Checked = False
            chk_HienCLGHT.Checked = True
            chk_HienCLGHT_CL.Checked = True
            chk_HienCLGHT_TT.Checked = True

            Me.TenMnuBangDangXem = "mnu_BangCLGiaHT"

            txt_TieuDeBang = "BẢNG TỔNG HỢP VẬT LIỆU VÀ CHÊNH LỆCH GIÁ"


            StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(Me.ColWidths, Me.RowHeaderWidth, Me.StartColumn)

            InitHeaderRanges()
            Draw()

        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.mnu_BangCLGiaHT_Click", "", Nothing)
        Finally
            StartUpOK = True
        End Try
    End Sub

    Private Sub mnu_BangDayDu_Click(sender As System.Object, e As System.EventArgs) Handles mnu_BangDayDu.Click
        Try
            StartUpOK = False
            chk_HienKL.Checked = True
            ' Turns on every group and every sub-column, including the work item number, code and
            ' unit columns that no other preset turns on.
            chk_HienKLTC.Checked = True
            chk_HienKLDM.Checked = True
            chk_HienKLHS.Checked = True
            chk_HienKLVT.Checked = True
            chk_HienCV.Checked = True
            chk_HienSTTCV.Checked = True
            chk_HienMSCV.Checked = True
            chk_HienDVCV.Checked = True
            chk_HienGG.Checked = True
            chk_HienGG_GiaGoc.Checked = True
            chk_HienGG_TT.Checked = True
            chk_HienGTB.Checked = True
            chk_HienGTB_GiaTB.Checked = True
            chk_HienGTB_TT.Checked = True
            chk_HienCLGTB.Checked = True
            chk_HienCLGTB_CL.Checked = True
            chk_HienCLGTB_TT.Checked = True

            chk_HienGTBxHS.Checked = True
            chk_HienGTBxHS_HS.Checked = True
            chk_HienGTBxHS_Gia.Checked = True
            chk_HienGTBxHS_TT.Checked = True
            chk_HienCLGTBxHS.Checked = True
            chk_HienCLGTBxHS_CL.Checked = True
            chk_HienCLGTBxHS_TT.Checked = True

            chk_HienCuocVC.Checked = True
            chk_HienCuocVC_Cuoc.Checked = True
            chk_HienCuocVC_TT.Checked = True
            chk_HienGHT.Checked = True
            chk_HienGHT_GiaHT.Checked = True
            chk_HienGHT_TT.Checked = True
            chk_HienCLGHT.Checked = True
            chk_HienCLGHT_CL.Checked = True
            chk_HienCLGHT_TT.Checked = True


            Me.TenMnuBangDangXem = "mnu_BangDayDu"

            txt_TieuDeBang = "BẢNG TỔNG HỢP VẬT LIỆU ĐẦY ĐỦ"


            StartUpOK = True

            GetColWidthsFromChks()
            SheetView.SetColumns(Me.ColWidths, Me.RowHeaderWidth, Me.StartColumn)

            InitHeaderRanges()
            Draw()

        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.mnu_BangDayDu_Click", "", Nothing)
        Finally
            StartUpOK = True
        End Try

    End Sub

    Private Sub mnu_TachVLChinhPhu_Click(sender As System.Object, e As System.EventArgs) Handles mnu_TachVLChinhPhu.Click
        ' Ignored while a table preset is being applied.
        If Not StartUpOK Then Return
        Try
            TachVLChinhPhu = mnu_TachVLChinhPhu.Checked
            ' The data is refilled using the new split flag, then redrawn.
            FillData(TachVLChinhPhu)
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "mnu_TachVLChinhPhu_Click", "", Nothing)
        End Try
    End Sub
#End Region

#Region " --- CÁC SỰ KIỆN CHỌN CỘT "


    Private Sub mnu_ChiHienVTCoCL_Click(sender As Object, e As EventArgs) Handles mnu_ChiHienVTCoCL.Click
        Try
            ' While the lock is set, the handler returns before reading the menu state or touching
            ' any row.
            If Lock_mnu_ChiHienVTCoCL_Click Then Return
            Me.ChiHienVTCoCL = mnu_ChiHienVTCoCL.Checked
            ' Takes every row with TLRowIndex 0 or below except the SUMVT total, in RowIndex
            ' order. An empty result leaves heights and numbering unchanged.
            Dim drs As DataRow() = _Data.Select("(TLRowIndex<=0)AND(MSVT<>'SUMVT')", sort:="RowIndex")
            If (drs Is Nothing) OrElse (drs.Length = 0) Then Return
            Dim I As Integer
            Dim CLGHT As Double
            Dim TTCLGHT As Double
            Dim B As Boolean


            For I = 0 To drs.Length - 1
                With drs(I)
                    If Not Me.ChiHienVTCoCL Then

                        ' Filter off: every row gets Height 0.
                        .Item("Height") = 0
                    Else
                        ' Filter on: a row keeps Height 0 when its site-price difference or its
                        ' total difference is nonzero; otherwise it gets -1. For example, CLGHT 0
                        ' with TTCLGHT 2500 keeps the row at 0, while both 0 give -1, which
                        ' AutoSTT leaves unnumbered.
                        CLGHT = Converts.ToDbl(.Item(Me.ColIndex_CLGiaHT), 0)
                        TTCLGHT = Converts.ToDbl(.Item(Me.ColIndex_TTCLGiaHT), 0)

                        B = (CLGHT <> 0) Or (TTCLGHT <> 0)
                        .Item("Height") = IIf(B, 0, -1)
                    End If
                End With
            Next

            drs = Nothing
            ' Numbering is redone after the heights change, so the STT column skips rows just
            ' marked -1.
            AutoSTT()
            Draw()

        Catch ex As Exception
            mEEr.Report(ex, "mnu_ChiHienVTCoCL_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Renumbers STT over material rows (TLRowIndex=-1) in RowIndex order, stopping at the first
    ''' SUMVT row. Rows with negative Height get 0 and the rest get 1, 2, 3 in turn, so heights 0,
    ''' -1, 0 give STT 1, 0, 2. AcceptChanges then commits the edits, and any exception is
    ''' swallowed.
    ''' </summary>
    Private Sub AutoSTT()
        Try
            If _Data Is Nothing Then Return
            Dim drs As DataRow() = _Data.Select("TLRowIndex=-1", sort:="RowIndex")
            If (drs.Length = 0) Then Return
            Dim iNum As Integer = 0

            For I As Integer = 0 To drs.Length - 1
                With drs(I)
                    ' Rows from the SUMVT total onward keep whatever STT they had.
                    If .Item("MSVT") = "SUMVT" Then Exit For
                    If CInt(.Item("Height")) < 0 Then
                        .Item("STT") = 0
                    Else
                        iNum += 1
                        .Item("STT") = iNum
                    End If
                End With
            Next

            drs = Nothing
            _Data.AcceptChanges()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Set to True to make mnu_ChiHienVTCoCL_Click do nothing.
    ''' </summary>
    Private Lock_mnu_ChiHienVTCoCL_Click As Boolean

    ''' <summary>
    ''' Sorts by material code: clears the name-sort flag, refills the data and redraws, silently
    ''' dropping any error.
    ''' </summary>
    Private Sub mnu_SapXepTheoMSVT_Click(sender As Object, e As EventArgs) Handles mnu_SapXepTheoMSVT.Click
        Try
            SapXepTheoTenVT = False
            FillData(False)
            Draw()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Sorts by material name, using the same steps as the code sort but with the flag set.
    ''' </summary>
    Private Sub mnu_SapXepTheoTenVT_Click(sender As Object, e As EventArgs) Handles mnu_SapXepTheoTenVT.Click
        SapXepTheoTenVT = True
        FillData(False)
        Draw()
    End Sub

#End Region

#Region " --- LƯU CỘT và bảng đang hiển"

    ''' <summary>
    ''' Stores the current widths in AppMain.mygd.properties under "GridTHVL.ColWidths" as one
    ''' string built with ";" as separator, then sets DA.Changed. Returns False and stores nothing
    ''' when there are no widths.
    ''' </summary>
    Friend Function ColWidths_Save() As Boolean
        If ColWidths Is Nothing Then Return False
        If ColWidths.Length = 0 Then Return False
        AppMain.mygd.properties("GridTHVL.ColWidths") = Converts.ArrayInt2Str(Me.ColWidths, ";")
        DA.Changed = True
        Return True
    End Function

    ''' <summary>
    ''' Loads saved widths and returns True only when the key exists, the value contains ";", it
    ''' splits into at least 4 numbers, and at least one of them is above 10. For example,
    ''' "40;250;60;90" passes, "30;200" fails on count, and "5;8;9;10" fails because no entry
    ''' exceeds 10.
    ''' </summary>
    Friend Function ColWidths_FromMyGD() As Boolean
        If (AppMain.mygd IsNot Nothing) AndAlso (AppMain.mygd.getProperties IsNot Nothing) Then
            If AppMain.mygd.getProperties.ContainsKey("GridTHVL.ColWidths") Then
                Dim sRet As String = AppMain.mygd.properties("GridTHVL.ColWidths")
                If sRet.Contains(";") Then
                    Dim arr() As Integer = Converts.Str2IntArray(sRet, ";")
                    If (arr.Length >= 4) Then
                        Dim OKAll As Boolean = False
                        For i As Integer = 0 To arr.Length - 1
                            ' One width over 10 is enough to accept the whole array; the loop
                            ' stops at the first such entry.
                            If arr(i) > 10 Then
                                OKAll = True
                                Exit For
                            End If
                        Next
                        If OKAll Then
                            ' A copy of the parsed array becomes ColWidths.
                            Me.ColWidths = arr.Clone
                            arr = Nothing
                            Return True
                        End If
                    End If
                End If
            End If
        End If


        ' Fallback when no usable widths were loaded: PPTD_BuGia and PPTD_GianTiep get the
        ' site-price difference table, PPTD_TrucTiep gets the site-price table, and any other
        ' value applies no preset. The function then reaches no Return, so it returns False.
        Select Case AutoPhuongPhapTinhDuToan()
            Case PPTD_BuGia, PPTD_GianTiep
                mnu_BangCLGiaHT_Click(Nothing, Nothing)
            Case PPTD_TrucTiep
                mnu_BangGiaHT_Click(Nothing, Nothing)
        End Select

        DA.Changed = True
    End Function

#End Region

End Class
