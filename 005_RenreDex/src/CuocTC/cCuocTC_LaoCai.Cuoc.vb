Namespace CuocTC
    ''' <summary>
    ''' The calculation and the drawing of a material line of the Lao Cai manual-transport sheet, and its
    ''' "load rate table" button, written from their callers. A line's rates follow the rate table
    ''' (cBieuCuocTC_LaoCai): loading (when CuocBocXep is 1), the first step and each further step of its goods
    ''' group, times the coefficient of its transport mode.
    ''' </summary>
    Partial Public Class cCuocTC_LaoCai

        ''' <summary>
        ''' For each material line: Cuoc10mDau and Cuoc10mTiepTheo take the table's norms (times the transport
        ''' mode's coefficient); ThanhTien = (loading + first step + further steps x next-step norm) x HSDoDoc x
        ''' HSKhuVuc x loading labour price x adjustment factor (a unit of the goods group); TongCuoc =
        ''' ThanhTien x KLDonVi x (1 + VAT) + ChiPhiKhac.
        ''' </summary>
        Friend Overrides Function CalcAll() As Boolean
            Try
                If _Data Is Nothing Then Return False
                Dim drs() As DataRow = _Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
                Dim LuongNC As Double = Me.LuongNCBocXep
                Dim HSDC As Double = Me.HSDieuChinhGiaCuoc
                Dim VAT As Double = Me.ThueVAT
                For Each r As DataRow In drs
                    Dim NhomHang As String = BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(r, ColIndex_NhomHang, "", False), "").Trim
                    Dim HinhThucVC As String = BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(r, ColIndex_HinhThucVC, "", False), "").Trim
                    Dim CuLy As Double = BrameNix.Converts.ToDbl(MiraLio.Converts.GetCellValue(r, ColIndex_CuLy, 0, True), 0)
                    Dim CoBocXep As Boolean = BrameNix.Converts.ToDbl(MiraLio.Converts.GetCellValue(r, ColIndex_CuocBocXep, 0, True), 0) <> 0
                    Dim HSDoDoc As Double = BrameNix.Converts.ToDbl(MiraLio.Converts.GetCellValue(r, ColIndex_HSDoDoc, 1, True), 1)
                    Dim HSKhuVuc As Double = BrameNix.Converts.ToDbl(MiraLio.Converts.GetCellValue(r, ColIndex_HSKhuVuc, 1, True), 1)
                    Dim KLDonVi As Double = BrameNix.Converts.ToDbl(MiraLio.Converts.GetCellValue(r, ColIndex_KLDonVi, 0, True), 0)
                    Dim ChiPhiKhac As Double = BrameNix.Converts.ToDbl(MiraLio.Converts.GetCellValue(r, ColIndex_ChiPhiKhac, 0, True), 0)
                    Dim HS As Double = _BangCuoc.HeSoHinhThucVC(HinhThucVC)
                    Dim Dau As Double = _BangCuoc.DMCuLyDau(NhomHang) * HS
                    Dim Tiep As Double = _BangCuoc.DMCuLyTiep(NhomHang) * HS
                    r(ColIndex_Cuoc10mDau) = Dau
                    r(ColIndex_Cuoc10mTiepTheo) = Tiep
                    Dim ThanhTien As Double = _BangCuoc.DinhMuc(NhomHang, CuLy, CoBocXep, UseROUNDUP) * HS * HSDoDoc * HSKhuVuc * LuongNC * HSDC
                    r(ColIndex_ThanhTien) = ThanhTien
                    r(ColIndex_TongCuoc) = ThanhTien * KLDonVi * (1 + VAT) + ChiPhiKhac
                Next
                Return True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocTC_LaoCai.CalcAll", "", Nothing)
                Return False
            Finally
                ' As the other manual sheets, the item keeps the sheet (GridData_CuocTC, which File > Save writes) and each
                ' material's total goes to the material price sheet (VL_CuocTC, "price<>row").
                If AppMain.CurentHM IsNot Nothing Then AppMain.CurentHM.SetGiaCollections(AppMain.CurentHM.VL_CuocTC, _Data, "Nhom='VT'", "MSVT", "TenVT", "DVTinh", "TongCuoc") : LayLaiGridDataHM()
            End Try
        End Function

        ''' <summary>
        ''' Draws one data row at top edge T (its stored Height, the default when 0; a negative Height hides it)
        ''' and moves T below it. Numbers are right-aligned; CuocBocXep shows "Có tính"/"Không tính".
        ''' </summary>
        Friend Overrides Sub DrawDataRow(ByRef gr As Graphics, ByVal DR As DataRow, ByRef T As Integer)
            Dim vH As Integer = BrameNix.Converts.ToInt(DR("Height"), 0)
            If vH < 0 Then Exit Sub
            If vH = 0 Then vH = DefaultRowHeight
            Dim vRowIndex As Integer = BrameNix.Converts.ToInt(DR("RowIndex"), 0)
            gr.DrawString(CStr(vRowIndex + 1), MiraLio.mFonts.HeaderFont, Brushes.Black, New Rectangle(-2, T, RowHeaderWidth + 4, vH), MiraLio.mStringFormats.StrFormatBottomCenter)
            SheetView.RowAdd(vRowIndex, New Rectangle(0, T, RowHeaderWidth, vH))
            Dim L As Integer = RowHeaderWidth
            For c As Integer = StartColumn To ColIndex_TongCuoc
                If ColWidths(c) <= 1 Then Continue For
                Dim RC As New Rectangle(L, T, ColWidth(c), vH)
                Dim ST As String = BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(DR, c, "", False), "")
                Dim SF As StringFormat = MiraLio.mStringFormats.StrFormatMiddleLeft
                Select Case c
                    Case ColIndex_CuocBocXep
                        ST = CoTinhCuocBocXepArr(If(BrameNix.Converts.ToDbl(ST, 0) <> 0, 0, 1))
                    Case ColIndex_KLDonVi, ColIndex_CuLy, ColIndex_Cuoc10mDau, ColIndex_Cuoc10mTiepTheo, ColIndex_HSDoDoc, ColIndex_HSKhuVuc
                        If ST <> "" Then ST = BrameNix.Converts.FormatDouble(BrameNix.Converts.ToDbl(ST, 0), 4)
                        SF = MiraLio.mStringFormats.StrFormatMiddleRight
                    Case ColIndex_ThanhTien, ColIndex_ChiPhiKhac, ColIndex_TongCuoc
                        If ST <> "" Then ST = BrameNix.Converts.FormatDouble(BrameNix.Converts.ToDbl(ST, 0), 0)
                        SF = MiraLio.mStringFormats.StrFormatMiddleRight
                End Select
                If ST <> "" Then gr.DrawString(ST, MiraLio.mFonts.CellFont, Brushes.Black, RC, SF)
                gr.DrawLine(Pens.Black, RC.Right, RC.Top, RC.Right, RC.Bottom)
                L = RC.Right
            Next
            T += vH
            gr.DrawLine(GridDotPen, RowHeaderWidth, T, L, T)
        End Sub

        ''' <summary>Brings rate tables (.txt) into PathData\CuocVCThuCong\Mau_LaoCai and refreshes the list.</summary>
        Private Sub cmd_TaiBangCuoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_TaiBangCuoc.Click
            If mCuocTC.TaiBangCuoc("Mau_LaoCai") Then RefreshDanhMucBangCuoc()
        End Sub

        ''' <summary>Raises the sheet's RangeSelectionChanged for the shared grid cCuocTCSheet.</summary>
        Friend Overrides Sub RaiseRangeSelectionChanged(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal Range As MiraLio.WelroVan.Range)
            RaiseEvent RangeSelectionChanged(RangeDescription, DR, Range)
        End Sub
    End Class
End Namespace
