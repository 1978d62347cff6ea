' Shows the machines of the project's cost table as a drawn grid, one row per distinct machine.
' FillData sets the two document combo boxes under lock flags, then _FillData works out the base
' and current document codes, seeds fuel prices once, registers operator labour items and refills
' the rows through FillDataRow. Drawing and hit-testing go through SheetView, whose scroll maps
' turn scroll bar values into StartRow and StartColumn. The Lock_ flags stop change handlers from
' redrawing or reacting while the code sets values itself, and the header Range fields replace
' title cells during hit-testing.
Imports MiraLio.WelroVan
Imports RenreDex.Zendaria
Imports RenreDex.Zendaria.ZendariaData
Imports BrameNix

Partial Public Class GridBGCMQT
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Read by _FillData: while True and the default price collection exists, current fuel prices
    ''' are seeded from it, then the flag is cleared.
    ''' </summary>
    Private IsFirstTime As Boolean

    ''' <summary>
    ''' Grid row where machine rows begin; _FillData starts its row counter here.
    ''' </summary>
    Friend StartDataRow As Integer
    ''' <summary>
    ''' Scroll handlers do nothing while this is False; _FillData also clears it for a moment while
    ''' it syncs the check boxes.
    ''' </summary>
    Friend MeLoadOK As Boolean
    ''' <summary>
    ''' Pixel widths indexed by the ColIndex_ values; a width of 0 hides the column, and the array
    ''' is what MakeHScrollMap builds the horizontal map from.
    ''' </summary>
    Public ColWidths() As Integer
    Private SheetView As MiraLio.cSheetView

    ''' <summary>
    ''' Reset to an empty string at the start of every fill.
    ''' </summary>
    Friend MSVTThieuDM As String
    ''' <summary>
    ''' Copied from the project's May_HeSoDieuChinhNCLaiMay on every fill.
    ''' </summary>
    Private HeSoDieuChinhNCLaiMay As Double

    ''' <summary>
    ''' Emptied at the start of every fill.
    ''' </summary>
    Private ErrorCells As Hashtable

    ''' <summary>
    ''' Column positions shared by ColWidths, txt_ColHeaders and rTieuDeCot; GetRange merges header
    ''' cells by these values, so their order decides which header cells group together.
    ''' </summary>
    Friend ColIndex_State As Integer
    Friend ColIndex_STT As Integer
    Friend ColIndex_MSVT As Integer
    Friend ColIndex_TenVT As Integer
    Friend ColIndex_DVTinh As Integer
    Friend ColIndex_KLDM As Integer
    Friend ColIndex_NLPhu As Integer
    Friend ColIndex_Tong As Integer
    Friend ColIndex_GiaGoc As Integer
    Friend ColIndex_HeSo As Integer
    Friend ColIndex_GiaHT As Integer
    Friend ColIndex_CLGia As Integer
    Friend ColIndex_LoaiHP As Integer
    Friend ColIndex_RowIndex As Integer
    Friend ColIndex_Height As Integer
    Friend ColIndex_LastTime As Integer
    ''' <summary>
    ''' Sized in TaoMangTieuDeCot to ColIndex_MoreInfo + 1 entries, so ColIndex_MoreInfo must be the
    ''' highest column index.
    ''' </summary>
    Friend txt_ColHeaders() As String

    ''' <summary>
    ''' Title ranges that GetRange returns for hits on grid rows 0, 1 and 2; rTieuDeCot is indexed
    ''' by column and used for row 4.
    ''' </summary>
    Private rTieuDeBang As MiraLio.WelroVan.Range
    Private rTenCongTrinh As MiraLio.WelroVan.Range
    Private rTenHangMuc As MiraLio.WelroVan.Range
    Private rTieuDeCot() As MiraLio.WelroVan.Range

    ''' <summary>
    ''' First visible data row and column, taken from the SheetView scroll maps when the bars move.
    ''' </summary>
    Public StartRow As Integer
    Public StartColumn As Integer

    ''' <summary>
    ''' Raised while code sets a bar's Value or Maximum, so the ValueChanged handlers skip their
    ''' redraw.
    ''' </summary>
    Friend Lock_VScrollBar1_ValueChanged As Boolean
    Friend Lock_HScrollBar1_ValueChanged As Boolean

    ''' <summary>
    ''' Current selection; set by GotoCell and read by Comment_Show to pick the tooltip.
    ''' </summary>
    Public RangeSelected As MiraLio.WelroVan.Range


    ''' <summary>
    ''' Raised by FillData while it writes the combo box text itself.
    ''' </summary>
    Private Lock_ucs_LuongNCs_SelectedIndexChanged As Boolean
    Private Lock_ucs_DMHaoPhi_SelectedIndexChanged As Boolean

    Friend WithEvents chk_CoTinhBuNguyenGia As System.Windows.Forms.CheckBox
    Friend WithEvents TT_Comment As System.Windows.Forms.ToolTip
    Friend WithEvents ucs_DMHaoPhi As uComboSelect
    Friend WithEvents ucs_LuongNCs As uComboSelect

#Region "Data, FillData, FillDataRow, ..."
    ''' <summary>
    ''' Returns True straight away when labour price compensation is off. Otherwise a first pass
    ''' checks every NC component of each machine with DaTinhGiaNCLaiMay and returns True if all are
    ''' priced. If one is not, a second pass adds every missing NC code to NCLaiMays with value 0
    ''' and refills the labour grid. Any exception gives False; _FillData ignores the result.
    ''' </summary>
    Private Function KiemTraTinhGiaNCLaiMay() As Boolean
        Try
            With AppMain.MyGD
                If Not .May_CoBuGiaNC Then
                    Return True
                End If

                ' TaoCTVT rebuilds the cost table when it is missing, has no data or has no rows,
                ' so the Select below always has a table to query.
                If AppMain.MyGD.CTVT Is Nothing Then
                    AppMain.TaoCTVT()
                ElseIf AppMain.MyGD.CTVT.Data Is Nothing Then
                    AppMain.TaoCTVT()
                ElseIf AppMain.MyGD.CTVT.Data.Rows.Count = 0 Then
                    AppMain.TaoCTVT()
                End If


                ' The sort puts rows of the same machine next to each other. Only the NC items
                ' found through GetVTThanhPhanMay are checked.
                Dim rows() As DataRow = .CTVT.Data.Select("(LoaiHP='M')AND(MSVT<>'ZM999')AND(VTGroup<>'TT')", "MSVT, TenVT, DVTinh, GiaGoc")
                ' No machines means there is nothing to check.
                If rows Is Nothing Then Return True
                If rows.Length = 0 Then Return True

                'Kiểm tra xem đã tính toán giá nhân công cho DM của tất cả máy hay chưa
                Dim TinhRoi As Boolean = True
                Dim sKeyMay As String
                Dim arrHP() As ElriNia.cHP
                For i = 0 To rows.Length - 1
                    sKeyMay = Converts.ToStr(rows(i).Item("MSVT"), "")
                    If sKeyMay = "" Then Continue For
                    arrHP = DGCollection.DGCollect.GetVTThanhPhanMay(sKeyMay, "")   'Lưu ý sử dụng VTTPZM, phải xét đến trường hợp máy ko có MSVT
                    If arrHP Is Nothing Then Continue For
                    If arrHP.Length = 0 Then Continue For
                    For j = 0 To arrHP.Length - 1
                        If arrHP(j) Is Nothing Then Continue For
                        With arrHP(j)
                            If .LoaiHP = "NC" Then
                                If Not DaTinhGiaNCLaiMay(.MSVT) Then
                                    TinhRoi = False
                                    ' One unpriced labour item is enough, so the scan stops and
                                    ' jumps to the registration pass.
                                    GoTo NextStep
                                End If
                            End If
                        End With
                    Next
                Next
                If TinhRoi Then Return True

NextStep:
                ' Walks the same machines again, this time registering all their NC items and not
                ' only the first unpriced one.
                For i = 0 To rows.Length - 1
                    sKeyMay = Converts.ToStr(rows(i).Item("MSVT"), "")
                    If sKeyMay = "" Then Continue For
                    arrHP = DGCollection.DGCollect.GetVTThanhPhanMay(sKeyMay, "")   'Lưu ý sử dụng VTTPZM, phải xét đến trường hợp máy ko có MSVT
                    If arrHP Is Nothing Then Continue For
                    If arrHP.Length = 0 Then Continue For
                    For j = 0 To arrHP.Length - 1
                        If arrHP(j) Is Nothing Then Continue For
                        With arrHP(j)
                            If .LoaiHP = "NC" Then
                                If Not AppMain.MyGD.NCLaiMays.ContainsKey(.MSVT) Then
                                    AppMain.MyGD.NCLaiMays.Add(.MSVT, 0)
                                End If
                            End If
                        End With
                    Next
                Next
                ' Refreshes the labour price grid so the keys just added show there.
                Form1.UMainContents1.UHMEditor1.UNhanCong1.GridTinhGiaNC_FillData()

            End With
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub FillAndDraw()
        FillData()
        Draw()
    End Sub
    Public Sub FillData()
        ' Lock raised so that setting Text here is not handled as a user's choice of document.
        Lock_ucs_DMHaoPhi_SelectedIndexChanged = True
        If AppMain.MyGD IsNot Nothing Then
            Dim None As String = AppMain.MyGD.VanBanTinhGiaCM
            ' An empty document code gets a fixed default, which is also written back to the
            ' project so later reads see the same code.
            If None = "" Then None = "TT062010" : AppMain.MyGD.VanBanTinhGiaCM = None
            ' Turns the stored code into display text; if that lookup gives an empty string, the
            ' fixed text below is used.
            ucs_DMHaoPhi.Text = RenreDex.Zendaria.Mays.mMays.VanbanGiaCMs_GetValue(None)

            AppMain.MyGD.May_THNLTL_Clear()
        End If
        If ucs_DMHaoPhi.Text = "" Then ucs_DMHaoPhi.Text = "TT 06/2010/TT-BXD"
        Lock_ucs_DMHaoPhi_SelectedIndexChanged = False

        Lock_ucs_LuongNCs_SelectedIndexChanged = True
        If AppMain.MyGD IsNot Nothing Then
            Dim None As String = AppMain.MyGD.VanBanTinhGiaNCLaiMay
            If None = "" Then None = "ND2052004" : AppMain.MyGD.VanBanTinhGiaNCLaiMay = None
            ucs_LuongNCs.Text = RenreDex.Zendaria.NhanCongs.mNhanCongs.VanbanGiaNCs_GetValue(None)
        End If
        If ucs_LuongNCs.Text = "" Then ucs_LuongNCs.Text = "NĐ 205/2004/NĐ-CP"
        Lock_ucs_LuongNCs_SelectedIndexChanged = False

        ' Combo boxes are set before the rows are built.
        _FillData()
    End Sub
    Private Sub _FillData()
        Try
            ' Per-fill state is reset before the project check, so it is also cleared when no
            ' project is open.
            MSVTThieuDM = ""
            NeedSaveDonGia = False
            If AppMain.MyGD Is Nothing Then Exit Sub

            ' Goc codes come from the default price collection, HT codes from the project.
            _VanBanTinhGiaTL_Goc = DGCollection.DGCollect("").VanBanTinhGiaNCLaiMay
            _VanBanTinhGiaTL_HT = AppMain.MyGD.VanBanTinhGiaNCLaiMay
            _VanBanTinhGiaCM_Goc = DGCollection.DGCollect("").VanBanTinhGiaCM
            _VanBanTinhGiaCM_HT = AppMain.MyGD.VanBanTinhGiaCM

            Dim tmpTenDG As String = DGCollection.DGCollect.TenDG
            ' With no stored base code, the collection name decides: the first year from 2006 to
            ' 2030 found as "_yyyy" counts, and a year of 2016 or later picks the later code.
            ' Example: "DG_2017" matches 2017 and gives TT052016; "DG_2010_2018" stops at 2010 and
            ' keeps ND2052004.
            If _VanBanTinhGiaTL_Goc = "" Then
                _VanBanTinhGiaTL_Goc = "ND2052004"
                If tmpTenDG.Contains("_20") Then
                    For y = 2006 To 2030
                        If tmpTenDG.Contains("_" & y) Then
                            If y >= 2016 Then
                                _VanBanTinhGiaTL_Goc = "TT052016"
                            End If
                            Exit For
                        End If
                    Next
                End If
            End If
            ' Same year rule for the machine cost document.
            If _VanBanTinhGiaCM_Goc = "" Then
                _VanBanTinhGiaCM_Goc = "TT062010"
                If tmpTenDG.Contains("_20") Then
                    For y = 2006 To 2030
                        If tmpTenDG.Contains("_" & y) Then
                            If y >= 2016 Then
                                _VanBanTinhGiaCM_Goc = "QD11342015"
                            End If
                            Exit For
                        End If
                    Next
                End If
            End If
            ' Prices are copied only when the current electricity price is still 0, all four from
            ' index 0 of the collection's arrays. The flag is cleared even when nothing is copied.
            If IsFirstTime AndAlso DGCollection.DGCollect("") IsNot Nothing Then
                With DGCollection.DGCollect("")
                    If AppMain.MyGD.GiaNLHT_Dien = 0 Then
                        AppMain.MyGD.GiaNLHT_Dien = .GiaDien(0)
                        AppMain.MyGD.GiaNLHT_Xang = .GiaXang(0)
                        AppMain.MyGD.GiaNLHT_Diezel = .GiaDiezel(0)
                        AppMain.MyGD.GiaNLHT_Mazut = .GiaMazut(0)
                    End If
                    IsFirstTime = False
                End With
            End If

            ' Runs before DataClear and before the per-fill hashtables below are recreated.
            KiemTraTinhGiaNCLaiMay()

            DataClear()


            ErrorCells.Clear()
            Co_LamTron_BGCM = AppMain.LamTron_BGCM
            With AppMain.MyGD
                ' Each fill starts with empty compensation, NC and NC base price tables.
                .May_BuGias = New Hashtable
                .NCLaiMays = New Hashtable
                .NCLaiMays_GiaGoc = New Hashtable
                _TuDongNoiSuyNguyenGiaGoc = .TuDongNoiSuyNguyenGiaGoc
                HeSoDieuChinhNCLaiMay = .May_HeSoDieuChinhNCLaiMay
                CachTinhGiaHTNCLaiMay = .CachTinhGiaHTNCLaiMay
                ' The coefficient column is shown only for formulas that start with "=GiaGoc x ".
                ' It is widened to 70 only if it is narrower than 10, so a width set by the user
                ' is kept; otherwise it is hidden with width 0.
                If CachTinhGiaHTNCLaiMay.StartsWith("=GiaGoc x ") Then
                    If ColWidths(ColIndex_HeSo) < 10 Then
                        ColWidths(ColIndex_HeSo) = 70
                    End If
                Else
                    ColWidths(ColIndex_HeSo) = 0
                End If

                'Chi tiết Máy
                Dim tmpMeLoadOK As Boolean = MeLoadOK : MeLoadOK = False
                If .May_CoBuNguyenGia <> chk_CoTinhBuNguyenGia.Checked Then chk_CoTinhBuNguyenGia.Checked = .May_CoBuNguyenGia
                If .May_CoBuGiaNC <> chk_CoTinhBGThoLai.Checked Then chk_CoTinhBGThoLai.Checked = .May_CoBuGiaNC
                If .May_CoBuGiaNL <> chk_CoTinhBGNL.Checked Then chk_CoTinhBGNL.Checked = .May_CoBuGiaNL

                MeLoadOK = tmpMeLoadOK

                ' A locked project leaves the grid empty: DataClear has already run, and _Data is
                ' neither published nor accepted. The Finally block still runs.
                If .isLock Then Exit Sub
                Dim RowIndex As Integer = StartDataRow + 0
                Dim rStt As Integer = 1

                Dim rows() As DataRow
                If AppMain.MyGD.CTVT Is Nothing Then
                    AppMain.TaoCTVT()
                ElseIf AppMain.MyGD.CTVT.Data Is Nothing Then
                    AppMain.TaoCTVT()
                ElseIf AppMain.MyGD.CTVT.Data.Rows.Count = 0 Then
                    AppMain.TaoCTVT()
                End If
                ' Same filter and sort as in KiemTraTinhGiaNCLaiMay. Sorting by MSVT, TenVT,
                ' DVTinh puts duplicate entries of one machine next to each other.
                rows = .CTVT.Data.Select("(LoaiHP='M')AND(MSVT<>'ZM999')AND(VTGroup<>'TT')", "MSVT, TenVT, DVTinh, GiaGoc")
                If rows IsNot Nothing Then
                    If rows.Length > 0 Then
                        Dim iRecord As Integer
                        Dim PrRecord As String = ""
                        Dim Record As String
                        For iRecord = 0 To rows.Length - 1
                            ' Each row is compared only with the previous one, which works because
                            ' of the sort. Example: rows M1, M1, M2 give two grid rows, numbered 1
                            ' and 2.
                            Record = rows(iRecord)("MSVT") & "<>" & rows(iRecord)("TenVT") & "<>" & rows(iRecord)("DVTinh")
                            If Record <> PrRecord Then '*** Hàng đầu của bảng máy, có thể nằm ở đâu đó trong CTVT
                                '***(Hàng Chi phí máy là hàng đầu tiên đối với Máy ngoài định mức)

                                Dim sKeyMay As String = Converts.ToStr(rows(iRecord)("MSVT"), "").Trim.ToUpper
                                FillDataRow(rows(iRecord), rStt, RowIndex, .May_CoBuNguyenGia, .May_CoBuGiaNC, .May_CoBuGiaNL)

                                rStt += 1
                                PrRecord = Record
                            End If

                        Next


                    End If
                    rows = Nothing

                End If
                ' Publishes the filled table to SheetLinks.
                SheetLinks.mLinks.DataTHM = _Data
            End With
            ' Marks the filled rows unchanged, so loading does not count as an edit.
            _Data.AcceptChanges()

        Catch ex As Exception

        Finally
            ' Saves the price collection when something during the fill set NeedSaveDonGia,
            ' including after an early Exit Sub or a swallowed exception.
            If NeedSaveDonGia Then
                NeedSaveDonGia = False
                DGCollection.DGCollect.Save("", True)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Nearest machine row at or above RowIndex, found with a descending sort. Example: machine
    ''' rows at 5 and 12 give 5 for 9 and 12 for 12.
    ''' </summary>
    Private Function PrevMayRow(RowIndex As Integer) As DataRow
        If _Data Is Nothing Then Return Nothing
        Dim rows() As DataRow = _Data.Select("(RowIndex<=" & CStr(RowIndex) & ")AND(LoaiHP='M')", "RowIndex DESC")
        If rows Is Nothing Then Return Nothing
        If rows.Length = 0 Then Return Nothing
        Return rows(0)
    End Function
    ''' <summary>
    ''' Last row of the machine block that holds RowIndex: the next machine row minus one, or
    ''' LastRowIndex when none follows. Example: machines at 5 and 12 give 11 for 5 and LastRowIndex
    ''' for 12. With no data it returns -1.
    ''' </summary>
    Private Function EndMayRowIndex(RowIndex As Integer) As Integer
        If _Data Is Nothing Then Return -1
        Dim rows() As DataRow = _Data.Select("(RowIndex>" & CStr(RowIndex) & ")AND(LoaiHP='M')", "RowIndex")
        If rows Is Nothing Then Return LastRowIndex
        If rows.Length = 0 Then Return LastRowIndex
        Return rows(0)("RowIndex") - 1
    End Function

#End Region

#Region "Comment"
    Private Sub Comment_Hide()
        TT_Comment.Hide(Pic_Main)
    End Sub
    Private Function Comment_Show(x As Integer, y As Integer) As Boolean
        Return Comment_Show(New Point(x, y))
    End Function
    ''' <summary>
    ''' Hides any current tip first. A 3-second tip is shown only for NG rows, over the base or
    ''' current price column.
    ''' </summary>
    Private Function Comment_Show(p As Point) As Boolean
        Try
            TT_Comment.Hide(Pic_Main)
            If RangeSelected Is Nothing Then Return False
            If RangeSelected.RowIndex < 0 Then Return False
            Dim row As DataRow = Me.DataRow(RangeSelected.RowIndex)
            If row Is Nothing Then Return False

            If CStr(row("LoaiHP")) = "NG" Then
                Select Case RangeSelected.ColumnIndex
                    Case ColIndex_GiaGoc
                        TT_Comment.Show("Nguyên giá (giá tính khấu hao) tại thời điểm gốc.", Pic_Main, p, 3000)
                    Case ColIndex_GiaHT
                        TT_Comment.Show("Nguyên giá (giá tính khấu hao) tại thời điểm hiện tại.", Pic_Main, p, 3000)
                End Select

            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridBGCM.ShowComment", "", Nothing)
        End Try
    End Function
#End Region

#Region "TaoMangTieuDeCot & Scroll"

    'Danh mục tên của các cột. Nhưng cột width=0 thì vẫn là chỉ mục, liên kết với biến ColIndex_... (có thể có hoặc không trong ColWidths)
    Friend Sub TaoMangTieuDeCot()
        ' Sets the header text for every ColIndex_ value, including hidden columns, so all indexes
        ' stay valid.
        ReDim txt_ColHeaders(ColIndex_MoreInfo)
        txt_ColHeaders(ColIndex_State) = ""
        txt_ColHeaders(ColIndex_STT) = "STT"
        txt_ColHeaders(ColIndex_MSVT) = "Mã hiệu"
        txt_ColHeaders(ColIndex_TenVT) = "Tên vật tư"
        txt_ColHeaders(ColIndex_DVTinh) = "Đơn vị"
        txt_ColHeaders(ColIndex_KLDM) = "Định mức"
        txt_ColHeaders(ColIndex_NLPhu) = "NL Phụ"
        txt_ColHeaders(ColIndex_Tong) = "Tổng"
        txt_ColHeaders(ColIndex_GiaGoc) = "Giá gốc"
        txt_ColHeaders(ColIndex_HeSo) = "Hệ số"
        txt_ColHeaders(ColIndex_GiaHT) = "Giá HT"
        txt_ColHeaders(ColIndex_CLGia) = "Chênh lệch"
        txt_ColHeaders(ColIndex_BuGia) = "Bù giá"
        txt_ColHeaders(ColIndex_LoaiHP) = "LoaiHP"
        txt_ColHeaders(ColIndex_RowIndex) = "RowIndex"
        txt_ColHeaders(ColIndex_Height) = "Height"

        txt_ColHeaders(ColIndex_LastTime) = "LastTime"
        txt_ColHeaders(ColIndex_MoreInfo) = "MoreInfo"
    End Sub

    'Giúp nhanh hơn
    Private Sub txt_Focus_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txt_Focus.MouseWheel, Pic_Main.MouseWheel
        ' A wheel notch has a Delta of 120, so each notch moves 3 scroll steps, with a positive
        ' Delta scrolling up. The value is clamped to 0..Maximum, and setting it runs
        ' VScrollBar1_ValueChanged, which redraws.
        Dim tmp As Integer = VScrollBar1.Value
        tmp -= e.Delta \ 40
        If tmp > VScrollBar1.Maximum Then
            tmp = VScrollBar1.Maximum
        ElseIf tmp < 0 Then
            tmp = 0
        End If

        VScrollBar1.Value = tmp
    End Sub

    Private Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VScrollBar1.ValueChanged
        If MeLoadOK = False Then Exit Sub
        If Lock_VScrollBar1_ValueChanged Then Exit Sub

        Comment_Hide()
        Try
            ' The bar value is a position in the scroll map, not a row index; the map turns it
            ' into the first visible row. The tooltip is hidden first because the cells under it
            ' move.
            StartRow = SheetView.VScrollMap(VScrollBar1.Value)
            Draw()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub HScrollBar1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HScrollBar1.ValueChanged
        If MeLoadOK = False Then Exit Sub
        If Lock_HScrollBar1_ValueChanged Then Exit Sub

        Try

            ' The header ranges are rebuilt because their position depends on StartColumn.
            StartColumn = SheetView.HScrollMap(HScrollBar1.Value)
            InitHeaderRanges()

            Draw()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds the vertical map from all rows sorted by RowIndex (empty filter) and the horizontal
    ''' map from ColWidths. With fewer than two map entries a bar is disabled with Value 0 and
    ''' Maximum 1; otherwise Maximum is the last map position. Locks prevent redraws while the bars
    ''' are set.
    ''' </summary>
    Private Sub RefreshScrollMap()
        Try
            If RowCount <= 0 Then Exit Sub

            Dim sWhere As String = ""
            Dim rows() As DataRow = _Data.Select(sWhere, "RowIndex")
            SheetView.MakeVScrollMap(rows)


            Lock_VScrollBar1_ValueChanged = True
            If SheetView.VScrollMapLength < 2 Then
                VScrollBar1.Value = 0
                VScrollBar1.Maximum = 1
                VScrollBar1.Enabled = False
            Else
                If VScrollBar1.Maximum <> SheetView.VScrollMapLength - 1 Then VScrollBar1.Maximum = SheetView.VScrollMapLength - 1
                If Not VScrollBar1.Enabled Then VScrollBar1.Enabled = True
            End If
            Lock_VScrollBar1_ValueChanged = False

            SheetView.MakeHScrollMap(ColWidths)
            Lock_HScrollBar1_ValueChanged = True
            If SheetView.HScrollMapLength < 2 Then
                HScrollBar1.Value = 0
                HScrollBar1.Maximum = 1
                HScrollBar1.Enabled = False
            Else
                If HScrollBar1.Maximum <> SheetView.HScrollMapLength - 1 Then HScrollBar1.Maximum = SheetView.HScrollMapLength - 1
                If Not HScrollBar1.Enabled Then HScrollBar1.Enabled = True
            End If
            Lock_HScrollBar1_ValueChanged = False

        Catch ex As Exception
        End Try
    End Sub


#End Region

#Region "MouseClick"
    ''' <summary>
    ''' Selects one cell and stores its pixel rectangle from SheetView; negative indexes are
    ''' ignored. ReDraw False lets a caller make several changes before one Draw.
    ''' </summary>
    Friend Sub GotoCell(RowIndex As Integer, ColumnIndex As Integer, Optional ReDraw As Boolean = True)
        Try
            If RowIndex < 0 Then Exit Sub
            If ColumnIndex < 0 Then Exit Sub

            RangeSelected = New MiraLio.WelroVan.Range(RowIndex, ColumnIndex, 1, 1)
            RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)
            If ReDraw Then Draw()
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Toạ độ ô"
    ''' <summary>
    ''' Hit test. Rows 0 to 2 return the title ranges and row 4 the column header range. In row 3,
    ''' single-column headers span two rows and grouped headers cover three columns. Example: a
    ''' click on NLPhu in row 3 returns a range starting at KLDM, three columns wide. Other cells
    ''' stay 1x1.
    ''' </summary>
    Private Function GetRange(p As Point, Optional Moving As Boolean = False) As MiraLio.WelroVan.Range
        Dim r As New MiraLio.WelroVan.Range(-1, -1, 1, 1)
        r.RowIndex = SheetView.GetRowIndexFromY(p.Y, If(Moving, -1, 0))
        r.ColumnIndex = SheetView.GetColumnIndexFromX(p.X, If(Moving, -1, 0))
        r.Rectangle = GetRectangle(r)
        Select Case r.RowIndex
            Case 0
                r = rTieuDeBang
            Case 1
                r = rTenCongTrinh
            Case 2
                r = rTenHangMuc
            Case 3, 4
                If r.RowIndex = 3 Then
                    Select Case r.ColumnIndex
                        Case ColIndex_State, ColIndex_STT, ColIndex_MSVT, ColIndex_TenVT, ColIndex_DVTinh, ColIndex_BuGia
                            r.RowCount = 2
                        Case ColIndex_KLDM, ColIndex_NLPhu, ColIndex_Tong
                            r.ColumnIndex = ColIndex_KLDM
                            r.ColumnCount = 3
                        Case ColIndex_GiaGoc, ColIndex_GiaHT, ColIndex_CLGia
                            r.ColumnIndex = ColIndex_GiaGoc
                            r.ColumnCount = 3
                    End Select
                    r.Rectangle = GetRectangle(r)
                Else
                    r = rTieuDeCot(r.ColumnIndex)
                End If
        End Select
        Return r
    End Function

    ''' <summary>
    ''' Smallest range that covers both inputs; if one is invalid, the other is returned unchanged.
    ''' Example: 1x1 cells at (2,3) and (5,1) give row 2, column 1, 4 rows by 3 columns.
    ''' </summary>
    Private Function GetRange(R1 As MiraLio.WelroVan.Range, R2 As MiraLio.WelroVan.Range) As MiraLio.WelroVan.Range
        If Not R1.RangeOK Then Return R2
        If Not R2.RangeOK Then Return R1

        Dim RowIndex As Integer = Math.Min(R1.RowIndex, R2.RowIndex)
        Dim BottomRowIndex As Integer = Math.Max(R1.BottomRowIndex, R2.BottomRowIndex)
        Dim ColumnIndex As Integer = Math.Min(R1.ColumnIndex, R2.ColumnIndex)
        Dim RightColumnIndex As Integer = Math.Max(R1.RightColumnIndex, R2.RightColumnIndex)

        Dim R As New MiraLio.WelroVan.Range(RowIndex, ColumnIndex, BottomRowIndex - RowIndex + 1, RightColumnIndex - ColumnIndex + 1)
        R.Rectangle = GetRectangle(R)
        Return R

    End Function

    ''' <summary>
    ''' Pixel bounds come from SheetView: left and top of the first cell, right and bottom of the
    ''' last. A null or invalid range gives an empty Rectangle.
    ''' </summary>
    Private Function GetRectangle(Range As MiraLio.WelroVan.Range) As Rectangle
        'Ô hoặc dãy ô được chọn (đàng sau bảng, và chỉ bôi xanh các ô ở trong bảng)
        If Range Is Nothing Then Return Nothing
        If Not Range.RangeOK Then Return Nothing

        Dim rowLeft As Integer = SheetView.ColLeft(Range.ColumnIndex, -1)
        Dim rowRight As Integer = SheetView.ColRight(Range.ColumnIndex + Range.ColumnCount - 1, -1)
        Dim colTop As Integer = SheetView.RowTop(Range.RowIndex, -1)
        Dim colBottom As Integer = SheetView.RowBottom(Range.RowIndex + Range.RowCount - 1, -1)

        Return New Rectangle(rowLeft, colTop, rowRight - rowLeft, colBottom - colTop)
    End Function

#End Region

End Class
