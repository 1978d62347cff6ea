' Shows and prices the machine rows of a price grid, letting the user pick one of five ways to
' work out the current machine price and hide or show price columns. The menu items and option
' buttons only check a button. The shared CheckedChanged handler then calls RefreshCachTinhGiaMay,
' which resets ColWidths, records the method on MyGD and reloads data through the parent and
' FillData. It then pushes prices into MyGD.TLData through UpdateData/Update2TLData and redraws.
' Undo and redo replace _Data with a stored DataTable snapshot, and a one-shot timer runs the
' first method refresh.
Option Explicit On
Option Strict Off

Imports System.Windows.Forms
Imports System.Drawing
Imports BrameNix.mEnums

Imports ElriNia.cIni
Imports mSGCopy = BrameNix.mSGCopy

Imports MiraLio
Imports MiraLio.TelteTro
Imports MiraLio.WelroVan
Imports MiraLio.EtaDataTable

Imports BrameNix
Imports BrameNix.ConstDefinition

Imports SpreadsheetGear
Imports SpreadsheetGear.Shapes
Imports SpreadsheetGear.Advanced.Cells


Imports ElriNia

Imports RenreDex.Zendaria.EtaData
Imports RenreDex.Zendaria
Partial Public Class GridGiaMQT
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Guard read by the checkbox handlers, RefreshMe and RefreshCachTinhGiaMay; while it is False
    ''' they return at once and leave ColWidths and the sheet untouched.
    ''' </summary>
    Private MeLoadOK As Boolean

    ''' <summary>
    ''' Serialized copy of _Data taken while the method is NhapTay, so hand-entered prices can be
    ''' restored when the user switches away and comes back to NhapTay.
    ''' </summary>
    Private BangGiaNhapTay As String


#Region " Chọn Cách Tính Giá Máy "
    ''' <summary>
    ''' Each menu item only checks its option button; the recalculation happens in
    ''' opt_BuGia_CheckedChanged, which handles all five buttons.
    ''' </summary>
    Private Sub mnuPP_BuGia_Click(sender As Object, e As System.EventArgs) Handles mnuPP_BuGia.Click
        opt_BuGia.Checked = True
    End Sub

    Private Sub mnuPP_TrucTiep_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPP_TrucTiep.Click
        opt_TrucTiep.Checked = True
    End Sub

    Private Sub mnuPP_NhanHeSo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPP_NhanHeSo.Click
        opt_NhanHeSo.Checked = True
    End Sub

    Private Sub mnuPP_NhanHeSoVaBuGia_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPP_NhanHeSoVaBuGia.Click
        opt_NhanHeSoVaBuGia.Checked = True
    End Sub

    ''' <summary>
    ''' Makes the option buttons show the method of the item on screen, as the material price sheet does. A button
    ''' checked here works the sheet out by that method (opt_BuGia_CheckedChanged); showing the item's own method changes
    ''' nothing in the project, so DA.Changed stays as it was.
    ''' </summary>
    Private Sub CheckPPTinhGiaMayANDopts()
        ' Saved because checking a button runs RefreshCachTinhGiaMay, whose Finally block always
        ' sets DA.Changed to True.
        Dim Changed As Boolean = DA.Changed
        Select Case MyGD.May_CachTinhGiaMay
            Case CachTinhGiaMayEnum.NhapTay
                ' Checking only when the button is not already checked avoids raising
                ' CheckedChanged, and with it a full recalculation, when the screen already
                ' matches.
                If opt_NhapTay.Checked = False Then opt_NhapTay.Checked = True
            Case CachTinhGiaMayEnum.TinhTheoBuGia
                If opt_BuGia.Checked = False Then opt_BuGia.Checked = True
            Case CachTinhGiaMayEnum.TinhTrucTiepTuNguyenGia
                If opt_TrucTiep.Checked = False Then opt_TrucTiep.Checked = True
            Case CachTinhGiaMayEnum.NhanHeSo
                If opt_NhanHeSo.Checked = False Then opt_NhanHeSo.Checked = True
            Case CachTinhGiaMayEnum.NhanHeSoVaBuGia
                If opt_NhanHeSoVaBuGia.Checked = False Then opt_NhanHeSoVaBuGia.Checked = True
        End Select
        DA.Changed = Changed
    End Sub
#End Region

    Private Sub txt_Focus_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Focus.TextChanged
        ' Grows the in-place editor as text is typed: the new width is the larger of the cell
        ' width minus 1 and the measured text width plus 16, measured in a box 500 wide. The
        ' editor only ever widens here. Errors are swallowed so typing never raises a message.
        Try
            If _IsEditing Then
                txt_Focus.TextAlign = GetAlignment(RangeSelected.RowIndex, RangeSelected.ColumnIndex)
                With txt_Focus
                    Dim W As Integer = Math.Max(RangeSelected.Width - 1, gr.MeasureString(.Text, .Font, New SizeF(500, RangeSelected.Height - 1), RangeSelected.StringFormat).Width + 16)
                    If W > .Width Then .Width = W
                End With
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub chk_HienMSVT_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_HienMSVT.CheckedChanged
        ' Columns are hidden by giving them width 0, so the data in them stays in _Data; both
        ' start-up flags must be set before ColWidths and SheetView are touched.
        If StartUpOK = False Then Exit Sub
        If Not MeLoadOK Then Exit Sub
        Try
            ' IIf returns Object, which Option Strict Off lets convert to the width; 85 shows the
            ' column and 0 hides it.
            ColWidths(ColIndex_MSVT) = IIf(chk_HienMSVT.Checked, 85, 0)
            SheetView.SetColumns(ColWidths, RowHeaderWidth, Me.StartColumn)
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaM.chk_HienMSVT_CheckedChanged")
        End Try
    End Sub

    Private Sub chk_HienGiaGoc_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_HienGiaGoc.CheckedChanged
        If StartUpOK = False Then Exit Sub
        If Not MeLoadOK Then Exit Sub
        Try
            ColWidths(ColIndex_GiaGoc) = IIf(chk_HienGiaGoc.Checked, 90, 0)
            SheetView.SetColumns(ColWidths, RowHeaderWidth, Me.StartColumn)
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaM.chk_HienGiaGoc_CheckedChanged")
        End Try
    End Sub

    Private Sub chk_HienGiaTB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_HienGiaTB.CheckedChanged
        If StartUpOK = False Then Exit Sub
        If Not MeLoadOK Then Exit Sub
        Try
            ' The coefficient and product columns show only when both boxes are checked. For
            ' example, GiaTB checked and GiaTBxHS unchecked gives widths 90, 0 and 0.
            ColWidths(ColIndex_GiaTB) = IIf(chk_HienGiaTB.Checked, 90, 0)
            ColWidths(ColIndex_HSGiaTB) = IIf(chk_HienGiaTB.Checked AndAlso chk_HienGiaTBxHS.Checked, 60, 0)
            ColWidths(ColIndex_GiaTBxHS) = IIf(chk_HienGiaTB.Checked AndAlso chk_HienGiaTBxHS.Checked, 100, 0)
            SheetView.SetColumns(ColWidths, RowHeaderWidth, Me.StartColumn)
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaM.chk_HienGiaGoc_CheckedChanged")
        End Try
    End Sub


    Private Sub chk_HienGiaTBxHS_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_HienGiaTBxHS.CheckedChanged
        If StartUpOK = False Then Exit Sub
        If Not MeLoadOK Then Exit Sub
        Try
            ' While the average-price column is hidden, its dependent columns stay hidden whatever
            ' this box says.
            If chk_HienGiaTB.Checked = False Then
                ColWidths(ColIndex_HSGiaTB) = 0
                ColWidths(ColIndex_GiaTBxHS) = 0
            Else
                ColWidths(ColIndex_HSGiaTB) = IIf(chk_HienGiaTBxHS.Checked, 60, 0)
                ColWidths(ColIndex_GiaTBxHS) = IIf(chk_HienGiaTBxHS.Checked, 100, 0)
            End If
            SheetView.SetColumns(ColWidths, RowHeaderWidth, Me.StartColumn)
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaM.chk_HienGiaTB_CheckedChanged")
        End Try
    End Sub

    Private Sub chk_HienGiaHT_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_HienGiaHT.CheckedChanged
        If StartUpOK = False Then Exit Sub
        If Not MeLoadOK Then Exit Sub
        Try
            ColWidths(ColIndex_GiaHT) = IIf(chk_HienGiaHT.Checked, 90, 0)
            SheetView.SetColumns(ColWidths, RowHeaderWidth, Me.StartColumn)
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaM.chk_HienGiaHT_CheckedChanged")
        End Try
    End Sub
    ''' <summary>
    ''' UpdateData writes the grid's current prices into TLData before FillData rebuilds the grid,
    ''' and Draw shows the result.
    ''' </summary>
    Public Sub RefreshMe()
        If Me.MeLoadOK = False Then Exit Sub
        Try
            UpdateData()
            FillData()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "opt_TrucTiep_CheckedChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the DataRow for a sheet row index and passes it to the DataRow overload.
    ''' </summary>
    Private Sub RefreshRow(ByVal RowIndex As Integer, ByVal CachTinhGiaM As CachTinhGiaMayEnum)
        RefreshRow(DataRow(RowIndex), CachTinhGiaM)
    End Sub
    ''' <summary>
    ''' Reads the GiaTB, HSGiaTB and BuGia cells, each a stored string parsed through Range.FromStr
    ''' to get its value. It then rewrites GiaHT, and GiaTBxHS for the coefficient methods, as value
    ''' plus sp_iCell plus a formula over columns H, I, J and N of the row taken from the RowIndex
    ''' column.
    ''' </summary>
    Private Sub RefreshRow(ByVal DR As DataRow, ByVal CachTinhGiaM As CachTinhGiaMayEnum)
        Try
            ' One scratch Range is reused to parse each of the three cells in turn.
            Dim R As New WelroVan.Range(-1, -1, 0, 0), CL As String, RI As Integer
            Dim GiaTB As Double, HSGiaTB As Double, BuGia As Double

            With DR
                RI = CType(.Item("RowIndex"), Integer)
                CL = Converts.ToStr(.Item("GiaTB"), "")
                R.FromStr(1, 1, CL)
                GiaTB = Converts.ToDbl(R.Value, Nothing)

                CL = Converts.ToStr(.Item("HSGiaTB"), "")
                R.FromStr(1, 1, CL)
                HSGiaTB = Converts.ToDbl(R.Value, Nothing)

                CL = Converts.ToStr(.Item("BuGia"), "")
                R.FromStr(1, 1, CL)
                BuGia = Converts.ToDbl(R.Value, Nothing)

                Select Case CachTinhGiaM
                    Case CachTinhGiaMayEnum.NhapTay
                        ' Each price cell is stored as the computed value, then sp_iCell, then a
                        ' formula whose row is RI + 1 because RowIndex counts from zero. For
                        ' example, with RI = 4, GiaTB = 100 and HSGiaTB = 1.2, GiaTBxHS becomes
                        ' "120" & sp_iCell & "=H5*I5".
                        .Item("GiaHT") = (GiaTB & sp_iCell & "=H" & (RI + 1))

                    Case CachTinhGiaMayEnum.TinhTheoBuGia, _
                         CachTinhGiaMayEnum.TinhTheoBuGia
                        ' VB evaluates + before &, so the sum is formed first. For example, RI =
                        ' 2, GiaTB = 100 and BuGia = 15 give "115" & sp_iCell & "=H3+N3".
                        .Item("GiaHT") = (GiaTB + BuGia & sp_iCell & "=H" & (RI + 1) & "+N" & (RI + 1))

                    Case CachTinhGiaMayEnum.NhanHeSo
                        ' In this method the product column and the current price get the same
                        ' value and the same formula.
                        .Item("GiaTBxHS") = (GiaTB * HSGiaTB & sp_iCell & "=H" & (RI + 1) & "*I" & (RI + 1))
                        .Item("GiaHT") = (GiaTB * HSGiaTB & sp_iCell & "=H" & (RI + 1) & "*I" & (RI + 1))

                    Case CachTinhGiaMayEnum.NhanHeSoVaBuGia
                        .Item("GiaTBxHS") = (GiaTB * HSGiaTB & sp_iCell & "=H" & (RI + 1) & "*I" & (RI + 1))
                        ' For example, RI = 4, GiaTB = 100, HSGiaTB = 1.2 and BuGia = 15 give
                        ' GiaHT "135" & sp_iCell & "=J5+N5": the value is recomputed from the
                        ' inputs while the formula points at column J.
                        .Item("GiaHT") = (GiaTB * HSGiaTB + BuGia & sp_iCell & "=J" & (RI + 1) & "+N" & (RI + 1))

                End Select
            End With
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaM.RefreshRow")
        End Try
    End Sub
    ''' <summary>
    ''' Resets every method-dependent column to the base layout (average and current price at 90,
    ''' the rest hidden), then widens columns for the checked option. It records that method on MyGD
    ''' and reloads the data. An early exit when MyGD is Nothing still runs Finally, so DA.Changed
    ''' is set to True in every case past the MeLoadOK guard.
    ''' </summary>
    Public Sub RefreshCachTinhGiaMay()
        If Me.MeLoadOK = False Then Exit Sub
        Try
            ColWidths(ColIndex_GiaTB) = 90
            ColWidths(ColIndex_HSGiaTB) = 0
            ColWidths(ColIndex_GiaTBxHS) = 0
            ColWidths(ColIndex_BuGiaNG) = 0
            ColWidths(ColIndex_BuGiaNC) = 0
            ColWidths(ColIndex_BuGiaNL) = 0
            ColWidths(ColIndex_BuGia) = 0
            ColWidths(ColIndex_GiaHT) = 90

            If MyGD Is Nothing Then Exit Sub
            ' The snapshot is taken before MyGD's method is overwritten below, so it captures the
            ' hand-entered table of the method being left.
            If MyGD.May_CachTinhGiaMay = CachTinhGiaMayEnum.NhapTay Then
                BangGiaNhapTay = mDataTable.DataTable2Str(_Data)
            End If

            If opt_NhapTay.Checked Then
                ColWidths(ColIndex_GiaHT) = 0

                MyGD.May_CachTinhGiaMay = CachTinhGiaMayEnum.NhapTay
                ' The restored table gets RowIndex as its primary key again so keyed lookups by
                ' row index work on it. If the string cannot be parsed, the grid is rebuilt by
                ' FillData instead.
                If BangGiaNhapTay <> "" Then
                    Dim dt As DataTable
                    dt = mDataTable.DataTableFromStr(BangGiaNhapTay)
                    If dt IsNot Nothing Then
                        dt.PrimaryKey = New System.Data.DataColumn() {dt.Columns.Item("RowIndex")}
                        _Data = dt
                    Else
                        FillData()
                    End If
                End If

                If _Data IsNot Nothing Then
                    ' Rows whose Nhom is TH or CH are left alone. Every other row has its four
                    ' compensation cells cleared and its current price set equal to its average
                    ' price, which is the column left visible in this mode.
                    Dim DRs As DataRow() = _Data.Select("(Nhom<>'TH')AND(Nhom<>'CH')")
                    If (DRs IsNot Nothing) AndAlso DRs.Length > 0 Then
                        For RowIndex As Integer = 0 To DRs.Length - 1
                            With DRs(RowIndex)
                                .Item(ColIndex_BuGiaNG) = ""
                                .Item(ColIndex_BuGiaNC) = ""
                                .Item(ColIndex_BuGiaNL) = ""
                                .Item(ColIndex_BuGia) = ""
                                .Item(ColIndex_GiaHT) = .Item(ColIndex_GiaTB)
                            End With
                        Next
                    End If
                End If

            ElseIf opt_BuGia.Checked Then
                MyGD.May_CachTinhGiaMay = CachTinhGiaMayEnum.TinhTheoBuGia

                'Hiện bù giá chi tiết
                If mnu_HienBuGiaChiTiet.Checked Then
                    With MyGD
                        If .May_CoBuNguyenGia Then ColWidths(ColIndex_BuGiaNG) = 90
                        If .May_CoBuGiaNC Then ColWidths(ColIndex_BuGiaNC) = 90
                        If .May_CoBuGiaNL Then ColWidths(ColIndex_BuGiaNL) = 90
                    End With
                End If
                ColWidths(ColIndex_BuGia) = 90
                ' The parent's compensation sheet is refilled before this grid, so FillData reads
                ' the updated values.
                _MyParent.FillData("Tab_BGCM")
                FillData()

            ElseIf opt_TrucTiep.Checked Then
                ' This method hides the average-price column and refills the parent's
                ' price-calculation sheet before this grid.
                ColWidths(ColIndex_GiaTB) = 0
                MyGD.May_CachTinhGiaMay = CachTinhGiaMayEnum.TinhTrucTiepTuNguyenGia
                _MyParent.FillData("Tab_BangTinhGiaM")
                FillData()

            ElseIf opt_NhanHeSo.Checked Then '"Đơn giá trung bình * Hệ số TB"
                MyGD.May_CachTinhGiaMay = CachTinhGiaMayEnum.NhanHeSo
                ColWidths(ColIndex_HSGiaTB) = 80
                FillData()
            ElseIf opt_NhanHeSoVaBuGia.Checked Then '"(Đơn giá trung bình * Hệ số TB) + bù giá"
                MyGD.May_CachTinhGiaMay = CachTinhGiaMayEnum.NhanHeSoVaBuGia
                ColWidths(ColIndex_HSGiaTB) = 80
                ColWidths(ColIndex_GiaTBxHS) = 95
                If mnu_HienBuGiaChiTiet.Checked Then
                    With MyGD
                        If .May_CoBuNguyenGia Then ColWidths(ColIndex_BuGiaNG) = 90
                        If .May_CoBuGiaNC Then ColWidths(ColIndex_BuGiaNC) = 90
                        If .May_CoBuGiaNL Then ColWidths(ColIndex_BuGiaNL) = 90
                    End With
                End If
                ColWidths(ColIndex_BuGia) = 90

                _MyParent.FillData("Tab_BGCM")
                FillData()
            End If

            ' After any branch, the parent re-evaluates its tabs, the prices are pushed to TLData,
            ' and then the widths are applied and the sheet redrawn.
            If _MyParent IsNot Nothing Then _MyParent.InitShowTabs()
            UpdateData()

            SheetView.SetColumns(ColWidths, RowHeaderWidth, Me.StartColumn)
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "opt_TrucTiep_CheckedChanged")
        Finally
            DA.Changed = True
        End Try
    End Sub
    ''' <summary>
    ''' Unchecking a button also raises CheckedChanged, so only the newly checked button triggers a
    ''' refresh, giving one refresh per switch; a Nothing sender forces one. sender.Checked is
    ''' late-bound under Option Strict Off.
    ''' </summary>
    Private Sub opt_BuGia_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles opt_NhanHeSo.CheckedChanged, opt_TrucTiep.CheckedChanged, opt_BuGia.CheckedChanged, opt_NhapTay.CheckedChanged, opt_NhanHeSoVaBuGia.CheckedChanged
        Try
            If sender Is Nothing Then
                RefreshCachTinhGiaMay()
            ElseIf sender.Checked = True Then
                RefreshCachTinhGiaMay()
            End If
            txt_Focus.Focus()
        Catch ex As Exception
            mEEr.Report(ex, "opt_BuGia_CheckedChanged")
        End Try
    End Sub
    ''' <summary>
    ''' Walks an HP tree recursively and overwrites every price field on each node whose MSVT
    ''' matches, at any depth. It keeps going after a match, so duplicates are all updated. A
    ''' Nothing or empty array returns False, Nothing entries are skipped, and the result is True if
    ''' any node matched.
    ''' </summary>
    Private Function CapNhatGiaHP(ByRef HPs() As cHP, ByVal MSVT As String, ByVal TenVT As String, ByVal DVTinh As String, ByVal GiaGoc As Double, ByVal GiaTB As Double, ByVal HSGiaTB As Double, ByVal GiaHT As Double) As Boolean
        If System.Object.ReferenceEquals(HPs, Nothing) = True Then Return False
        If HPs.Length = 0 Then Return False

        Dim TimThay As Boolean = False
        For I As Integer = 0 To HPs.Length - 1
            If Not (System.Object.ReferenceEquals(HPs(I), Nothing) = True) Then
                With HPs(I)
                    If .MSVT = MSVT Then
                        .TenVT = TenVT
                        .DVTinh = DVTinh
                        .GiaGoc = GiaGoc
                        .GiaTB = GiaTB
                        .HSGiaTB = HSGiaTB
                        .GiaHT = GiaHT
                        TimThay = True
                    End If
                    If Not (.HP Is Nothing) Then
                        TimThay = TimThay Or CapNhatGiaHP(.HP, MSVT, TenVT, DVTinh, GiaGoc, GiaTB, HSGiaTB, GiaHT)
                    End If
                End With
            End If
        Next
        Return TimThay
    End Function

    ''' <summary>
    ''' With RowIndex at or past StartDataRow, only that row is processed; otherwise every row of
    ''' _Data is. Rows with an empty code or "ZM999" are skipped. The function returns False when
    ''' there is no data, when no rows are found, or when an exception occurs; rows already
    ''' processed before an exception keep their changes.
    ''' </summary>
    Friend Function Update2TLData(Optional ByVal RowIndex As Integer = -1) As Boolean
        Try
            Dim DRs As DataRow()
            If (_Data Is Nothing) Then Return False

            If (RowIndex >= StartDataRow) Then
                ReDim DRs(0)
                DRs(0) = Me.DataRow(RowIndex)
                If DRs(0) Is Nothing Then Return False
            Else
                DRs = _Data.Select()
            End If

            If DRs Is Nothing Then Return False
            If DRs.Length = 0 Then Return False

            Dim LLToanBo As String, MaVT As String

            Dim dr As DataRow
            Dim ArrLLToanBo() As String
            Dim HPCV As cHPCV
            Dim ThanhPhanCV As String, GiaGoc As Double, GiaTB As Double, HSGiaTB As Double, GiaHT As Double

            Dim R As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
            For I As Integer = 0 To DRs.Length - 1
                MaVT = Converts.ToStr(DRs(I).Item(ColIndex_MSVT), "")
                If (MaVT = "") OrElse (MaVT = "ZM999") Then Continue For
                LLToanBo = CType(DRs(I)("TLRowIndexes"), String)
                If (LLToanBo = "") Then Continue For

                ' TLRowIndexes is a comma-separated list of TLData row indices; for example, "3,7"
                ' updates TL rows 3 and 7. A non-numeric entry throws and ends the whole update
                ' through the Catch.
                ArrLLToanBo = Split(LLToanBo, ",")

                For K As Integer = 0 To ArrLLToanBo.Length - 1
                    dr = MyGD.TLData(CType(ArrLLToanBo(K), Integer))
                    If System.Object.ReferenceEquals(dr, Nothing) = True Then Continue For
                    HPCV = New cHPCV(CType(dr("VTs"), String))

                    If System.Object.ReferenceEquals(HPCV, Nothing) = True Then Continue For

                    ' Each price cell holds a stored string and is parsed through Range.FromStr to
                    ' get its numeric value before being written into the machine entries.
                    ThanhPhanCV = Converts.ToStr(DRs(I).Item(ColIndex_GiaGoc), "")
                    R.FromStr(1, 1, ThanhPhanCV)
                    GiaGoc = Converts.ToDbl(R.Value, Nothing)

                    ThanhPhanCV = Converts.ToStr(DRs(I).Item(ColIndex_GiaTB), "")
                    R.FromStr(1, 1, ThanhPhanCV)
                    GiaTB = Converts.ToDbl(R.Value, Nothing)

                    ThanhPhanCV = Converts.ToStr(DRs(I).Item(ColIndex_HSGiaTB), "")
                    R.FromStr(1, 1, ThanhPhanCV)
                    HSGiaTB = Converts.ToDbl(R.Value, Nothing)

                    ThanhPhanCV = Converts.ToStr(DRs(I).Item(ColIndex_GiaHT), "")
                    R.FromStr(1, 1, ThanhPhanCV)
                    GiaHT = Converts.ToDbl(R.Value, Nothing)

                    CapNhatGiaHP(HPCV.Mays, _
                            CType(DRs(I).Item(ColIndex_MSVT), String), _
                            CType(DRs(I).Item(ColIndex_TenVT), String), _
                            CType(DRs(I).Item(ColIndex_DVTinh), String), _
                            GiaGoc, GiaTB, HSGiaTB, GiaHT)


                    ' After the matching entries get the new prices, the other machine prices are
                    ' recomputed for average, current and original price in that order. The
                    ' structure is then serialized with ToStrX into the TL row's field at index
                    ' 31.
                    HPCV.TinhGiaMayKhac(GiaEnum.GiaTB)
                    HPCV.TinhGiaMayKhac(GiaEnum.GiaHT)
                    HPCV.TinhGiaMayKhac(GiaEnum.GiaGoc)

                    dr(31) = (HPCV.ToStrX)
                Next
            Next

            dr = Nothing
            DRs = Nothing

            Return True
        Catch Ex As Exception
            mEEr.Report(Ex, "GridGiaM.UpdateData")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Pushes one row, or all rows when RowIndex is left at -1, and then calls AppMain.TaoCTVT
    ''' once.
    ''' </summary>
    Friend Sub UpdateData(Optional ByVal RowIndex As Integer = -1)
        If _Data Is Nothing Then Exit Sub
        Update2TLData(RowIndex)
        AppMain.TaoCTVT()
    End Sub
    ''' <summary>
    ''' The keys are row indices, sorted so rows are pushed in ascending order, with AppMain.TaoCTVT
    ''' called once after all of them. For example, keys {7, 2, 5} are processed as 2, 5, 7.
    ''' </summary>
    Friend Sub UpdateData(ByVal htRowIndexs As Hashtable)
        If (_Data Is Nothing) OrElse (htRowIndexs Is Nothing) OrElse (htRowIndexs.Count = 0) Then Exit Sub
        Dim rIndexs(htRowIndexs.Count - 1) As Integer
        htRowIndexs.Keys.CopyTo(rIndexs, 0)
        System.Array.Sort(rIndexs)

        For I As Integer = 0 To rIndexs.Length - 1
            Update2TLData(rIndexs(I))
        Next
        AppMain.TaoCTVT()
    End Sub

    Friend Property UnRedo As MiraLio.EtaUnReDo.cEtaUnReDo
        Get
            Return _UnRedo
        End Get
        Set(ByVal value As MiraLio.EtaUnReDo.cEtaUnReDo)
            _UnRedo = value
        End Set
    End Property
    ''' <summary>
    ''' Without an attached UnRedo there is nothing to undo, so the answer is False.
    ''' </summary>
    Public ReadOnly Property CanUndo() As Boolean
        Get
            If Me.UnRedo Is Nothing Then Return False
            Return Me.UnRedo.CanUndo
        End Get
    End Property
    Public ReadOnly Property CanRedo() As Boolean
        Get
            If Me.UnRedo Is Nothing Then Return False
            Return Me.UnRedo.CanRedo
        End Get
    End Property
    Public Function Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
        Return _Undo(DrawWhenOK)
    End Function
    Public Function Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
        Return _Redo(DrawWhenOK)
    End Function

    ''' <summary>
    ''' Takes the next undo item and restores _Data from it. If FillEtaUnReDoItem fails, the
    ''' function ends without a Return and yields VB's default, False, and nothing is redrawn.
    ''' </summary>
    Private Function _Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
        Dim Item As EtaUnReDo.cEtaUnReDoItem = Me.UnRedo.Undo
        If Item Is Nothing Then
            Return False
        Else
            If FillEtaUnReDoItem(Item, True) Then
                If DrawWhenOK Then Me.Draw()
                Return True
            End If
        End If
    End Function
    Private Function _Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
        Dim Item As EtaUnReDo.cEtaUnReDoItem = Me.UnRedo.Redo
        If Item Is Nothing Then
            Return False
        Else
            If FillEtaUnReDoItem(Item, False) Then
                If DrawWhenOK Then Me.Draw()
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Only items of type "DataTable" are handled: undo uses DataBefore and redo uses DataAfter,
    ''' and _Data is replaced by mDataTable.Clone of that table. Any other type, or a Nothing table,
    ''' returns False.
    ''' </summary>
    Private Function FillEtaUnReDoItem(ByVal Item As MiraLio.EtaUnReDo.cEtaUnReDoItem, ByVal IsUndo As Boolean) As Boolean
        Select Case Item.Type
            Case "DataTable"
                Dim _DT As DataTable
                If IsUndo Then
                    _DT = CType(Item.DataBefore, DataTable)
                Else
                    _DT = CType(Item.DataAfter, DataTable)
                End If

                If _DT Is Nothing = False Then
                    Me._Data = EtaDataTable.mDataTable.Clone(_DT)
                    Return True
                End If
        End Select
        Return False
    End Function


#Region "  Start Up "
    ''' <summary>
    ''' The timer is disabled before the refresh so it fires only once, however long the first
    ''' method refresh takes.
    ''' </summary>
    Private Sub TimerStartUp_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerStartUp.Tick
        TimerStartUp.Enabled = False
        Try
            RefreshCachTinhGiaMay()
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaM.TimerStartUp_Tick")
        Finally
            TimerStartUp.Enabled = False
        End Try
    End Sub

    Private Sub pn_Bottom_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles pn_Bottom.SizeChanged
        Try
            ' The scrollbar fills the bottom panel from the right edge of chk_HienMKhac to the
            ' right padding, less 4 pixels. For example, a panel width of 800, a checkbox right
            ' edge of 300 and a padding of 5 give 491.
            HScrollBar1.Width = pn_Bottom.Width - chk_HienMKhac.Right - pn_Bottom.Padding.Right - 4
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaM.pn_Bottom_SizeChanged")
        End Try
    End Sub

#End Region

End Class
