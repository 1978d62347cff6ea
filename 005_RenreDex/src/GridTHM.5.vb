' Switches the grid between preset table layouts and saves or restores its column widths. Each
' preset menu handler clears StartUpOK, ticks a fixed set of column-group checkboxes, and records
' the menu name and the table title. It then sets StartUpOK back and rebuilds in a fixed order:
' widths from the checkboxes, columns on SheetView, header ranges, then Draw. Column widths are
' kept as a semicolon-joined string under the "GridTHM.ColWidths" property of CurentHM, and when
' no usable string is stored, a preset is chosen from the estimate method. A separate menu marks
' rows through their Height column, renumbers STT and redraws.
Imports System.Data
Imports MiraLio
Imports BrameNix
Imports BrameNix.Converts
Imports MiraLio.WelroVan
Imports BrameNix.mEnums

Partial Public Class GridTHM
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents chk_HienKLTC As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienKLDM As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienKLHS As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienKLVT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienGHT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienGTB As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienGG As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienKL As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienCLGTB As System.Windows.Forms.CheckBox
    Friend WithEvents mnu_BangDayDu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chk_HienBuGia_BG As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienBuGia_TT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienBuGia As System.Windows.Forms.CheckBox
    Friend WithEvents mnu_BangGiaTB_BuGia As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ChiHienVTCoCL As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Column index read in mnu_ChiHienVTCoCL_Click together with ColIndex_CLGiaHT; a non-zero
    ''' value in either column keeps that row's Height at 0.
    ''' </summary>
    Friend ColIndex_TTCLGiaHT As Integer

    Public Delegate Sub BeforeRangeSelectionChangedEventHandler()
    ''' <summary>
    ''' Carries a description text, the data row and the selected range, while
    ''' BeforeRangeSelectionChangedEventHandler carries no arguments.
    ''' </summary>
    Public Delegate Sub RangeSelectionChangedEventHandler(ByVal RangeDescription As String, ByVal DR As System.Data.DataRow, ByVal RangeSeleted As MiraLio.WelroVan.Range)

    ''' <summary>
    ''' Preset that keeps only the KLVT quantity column, the base price without its amount, the
    ''' current price without its amount and both difference columns; the GTB and BuGia groups are
    ''' turned off.
    ''' </summary>
    Private Sub mnu_BangCLGiaHT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_BangCLGiaHT.Click
        Try
            ' StartUpOK stays False while the checkboxes are set and is restored again in Finally,
            ' so an exception cannot leave it False.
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
            chk_HienGTB.Checked = False
            chk_HienCLGTB.Checked = False
            chk_HienBuGia.Checked = False
            chk_HienGHT.Checked = True
            chk_HienGHT_GiaHT.Checked = True
            chk_HienGHT_TT.Checked = False
            chk_HienCLGHT.Checked = True
            chk_HienCLGHT_CL.Checked = True
            chk_HienCLGHT_TT.Checked = True
            TenMnuBangDangXem = "mnu_BangCLGiaHT"
            txt_TieuDeBang = "BẢNG TỔNG HỢP MÁY VÀ CHÊNH LỆCH GIÁ"
            StartUpOK = True

            ' Widths must come from the checkboxes before SetColumns applies them, and the header
            ' ranges are built on the new columns before Draw.
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()

            Draw()

        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.mnu_BangCLGiaHT_Click", "", Nothing)
        Finally
            StartUpOK = True
        End Try
    End Sub

    ''' <summary>
    ''' Preset showing the average price, its difference and BuGia with their amounts, plus the
    ''' current price with its amount; the current-price difference group is turned off.
    ''' </summary>
    Private Sub mnu_BangGiaTB_BuGia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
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
            chk_HienGTB.Checked = True
            chk_HienGTB_GiaTB.Checked = True
            chk_HienGTB_TT.Checked = False
            chk_HienCLGTB.Checked = True
            chk_HienCLGTB_CL.Checked = True
            chk_HienCLGTB_TT.Checked = True
            chk_HienBuGia.Checked = True
            chk_HienBuGia_BG.Checked = True
            chk_HienBuGia_TT.Checked = True
            chk_HienGHT.Checked = True
            chk_HienGHT_GiaHT.Checked = True
            chk_HienGHT_TT.Checked = True
            chk_HienCLGHT.Checked = False
            chk_HienCLGHT_CL.Checked = False
            chk_HienCLGHT_TT.Checked = False
            TenMnuBangDangXem = "mnu_BangGiaTB_BuGia"
            txt_TieuDeBang = "BẢNG TỔNG HỢP MÁY THI CÔNG"
            StartUpOK = True

            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()

            Draw()

        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.mnu_BangGiaTB_BuGia_Click", "", Nothing)
        Finally
            StartUpOK = True
        End Try
    End Sub

    ''' <summary>
    ''' Full preset with every quantity and work column and both price groups with amounts, while
    ''' the average price and its difference stay off.
    ''' </summary>
    Private Sub mnu_BangDayDu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            StartUpOK = False
            chk_HienKL.Checked = True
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
            chk_HienGTB.Checked = False
            chk_HienCLGTB.Checked = False

            ' BuGia columns appear only when the item's machine pricing method is BuGia; otherwise
            ' only the parent checkbox is cleared, and its sub-boxes keep their previous state.
            If CurentHM.May_CachTinhGiaMay = CachTinhGiaMayEnum.BuGia Then
                chk_HienBuGia.Checked = True
                chk_HienBuGia_BG.Checked = True
                chk_HienBuGia_TT.Checked = True
            Else
                chk_HienBuGia.Checked = False
            End If
            chk_HienGHT.Checked = True
            chk_HienGHT_GiaHT.Checked = True
            chk_HienGHT_TT.Checked = True
            chk_HienCLGHT.Checked = True
            chk_HienCLGHT_CL.Checked = True
            chk_HienCLGHT_TT.Checked = True
            TenMnuBangDangXem = "mnu_BangDayDu"
            txt_TieuDeBang = "BẢNG TỔNG HỢP MÁY"
            StartUpOK = True

            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()

            Draw()

        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.mnu_BangDayDu_Click", "", Nothing)
        Finally
            StartUpOK = True
        End Try
    End Sub

#Region " VI TRI CÁC CUT "
    ''' <summary>
    ''' Returns False without writing when ColWidths is Nothing or empty. It also returns False on
    ''' an exception, because the function then ends without an explicit result.
    ''' </summary>
    Friend Function ColWidths_Save() As Boolean
        Try
            If ColWidths Is Nothing Then Return False
            If ColWidths.Length = 0 Then Return False
            CurentHM.getProperties().Item("GridTHM.ColWidths", "", True) = ArrayInt2Str(ColWidths, ";")
            DA.Changed = True
            Return True
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Returns True when stored widths were loaded or a preset was applied. It returns False when
    ''' nothing stored is usable and AutoPhuongPhapTinhDuToan returns neither "BuGia" nor
    ''' "TrucTiep", or when any exception occurs.
    ''' </summary>
    Friend Function ColWidths_FromMyHM() As Boolean
        Try
            'Priority - 3. L?y l?i vi tri d? luu
            If CurentHM IsNot Nothing AndAlso CurentHM.getProperties IsNot Nothing AndAlso CurentHM.getProperties.ContainsKey("GridTHM.ColWidths") Then
                Dim txtCols As String = CurentHM.getProperties().item("GridTHM.ColWidths", "", True)
                ' A stored string must contain ';', so a single stored value is ignored.
                If txtCols.Contains(";") Then 'Phai la mot chuoi duoc luu
                    Dim ColWidths1() As Integer = Str2IntArray(txtCols, ";")
                    ' Example: a parsed array {5,8,3,12} passes, since it has four entries and 12
                    ' is above 10; {5,8,3} fails the count and {5,8,3,9} fails the value check.
                    If ColWidths1.Length >= 4 Then 'Ít nh?t g?m c? c?t 4 trong 1 cái b?ng
                        'Check giá tr? trong ColWidths1 ph?i l?n hon 10
                        Dim isOK As Boolean = False
                        For I As Integer = 0 To ColWidths1.Length - 1
                            If ColWidths1(I) > 10 Then
                                isOK = True
                                Exit For
                            End If
                        Next
                        If isOK Then
                            ReDim ColWidths(ColWidths1.Length - 1)
                            ' The stored widths replace ColWidths as a copy. Exit Try then skips
                            ' the fallback and the DA.Changed flag below, so loading saved widths
                            ' does not mark the data as changed.
                            ColWidths = ColWidths1.Clone()
                            ColWidths1 = Nothing
                            ColWidths_FromMyHM = True
                            Exit Try
                        End If
                    End If
                End If
            End If

            'N?u chua l?y duoc thì suy ra ra tu settup c?a hm
            Select Case AutoPhuongPhapTinhDuToan()
                ' BuGia applies the layout of mnu_BangCLGiaHT_Click, which also rebuilds the
                ' columns and redraws; TrucTiep calls mnu_BangGiaHT_Click instead.
                Case "BuGia"
                    mnu_BangCLGiaHT_Click(Nothing, Nothing)
                    ColWidths_FromMyHM = True
                Case "TrucTiep"
                    mnu_BangGiaHT_Click(Nothing, Nothing)
                    ColWidths_FromMyHM = True
            End Select
            ' Reached after the fallback whether or not a preset matched, so the data is marked as
            ' changed in either case.
            DA.Changed = True
        Catch ex As Exception
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Menu toggle that writes a Height marker on every row with TLRowIndex at or below zero,
    ''' except SUMVT rows. With the toggle off every such row gets 0; with it on, a row gets 0 where
    ''' either difference column is non-zero and -1 where both are zero.
    ''' </summary>
    Private Sub mnu_ChiHienVTCoCL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ChiHienVTCoCL = mnu_ChiHienVTCoCL.Checked

        ' Rows are taken in RowIndex order, and returning early when none match skips both the
        ' renumbering and the redraw.
        Dim DRs As DataRow() = _Data.Select("(TLRowIndex<=0)AND(MSVT<>'SUMVT')", "RowIndex")
        If DRs Is Nothing OrElse DRs.Length = 0 Then Exit Sub
        For I As Integer = 0 To DRs.Length - 1
            With DRs(I)
                If Not ChiHienVTCoCL Then 'Khong quan tâm Chi Hien VT co Chenh lech
                    .Item("Height") = 0
                Else 'Ch? hi?n nh?ng thanh ph?n có chenh l?ch
                    ' Example: a difference of 0 with an amount of 1500 keeps Height at 0, while
                    ' both values at 0 set Height to -1.
                    Dim TTCL As Double = ToDbl(.Item(ColIndex_CLGiaHT), 0)
                    Dim TTGTT As Double = ToDbl(.Item(ColIndex_TTCLGiaHT), 0)
                    Dim Exists As Boolean = (TTCL <> 0) Or (TTGTT <> 0) 'C? 2 thì c?ng là TRUE, 1 thì c?ng TRUE
                    .Item("Height") = IIf(Exists, 0, -1) 'M?c dích sk nay là dê in Ra EXCEL cho nhanh, vi n?u làm tích  h?p Excel thi?t k? phuc t?p hon thì ph?i c?n thêm nhi?u thì gi?
                End If
            End With
        Next
        DRs = Nothing
        ' Renumbering runs before Draw so that the redraw shows the new STT values.
        AutoSTT()
        Draw()
    End Sub


    ''' <summary>
    ''' Numbers rows whose TLRowIndex is exactly -1 in RowIndex order, stopping at the first SUMVT
    ''' row. Rows with a negative Height get STT 0 and do not advance the counter; for example,
    ''' Heights 0, -1, 0 give STT 1, 0, 2.
    ''' </summary>
    Private Sub AutoSTT()
        Try
            'T? dong E.End(xlDown) ð?n dòng mà có MSVT =SUMVT thì thôi. Các thành ph?n nào mà CL =0 thì cho STT =0, ko tính s? th? t?
            If _Data Is Nothing Then Exit Sub
            Dim rs As DataRow() = _Data.Select("TLRowIndex=-1", "RowIndex")
            If rs.Length = 0 Then Exit Sub
            Dim stt As Integer = 0
            For I As Integer = 0 To rs.Length - 1
                With rs(I)
                    ' Rows after the SUMVT row keep their existing STT.
                    If .Item("MSVT") = "SUMVT" Then Exit For
                    If CInt(.Item("Height")) < 0 Then 'Có chênh l?ch thì Tang s? th? t? lên
                        .Item("STT") = 0
                    Else
                        stt = stt + 1
                        .Item("STT") = stt
                    End If
                End With
            Next
            rs = Nothing
            ' Commits the STT edits, along with the earlier Height edits, so the table holds no
            ' pending row changes; any exception in this method is swallowed.
            _Data.AcceptChanges()
        Catch ex As Exception
        End Try
    End Sub

End Class
