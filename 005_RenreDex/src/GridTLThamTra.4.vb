' Audits the rows of the control's data table. ThamTra first clears earlier marks. It then
' compares each item's unit and its material, labor and machine prices with the catalog in
' AppMain.DonGia, and compares its quantity with a sum over the rows below it. Finally it copies
' each item's State onto the rows under it. A mismatching cell is rewritten as two lines, the
' row's own value then the expected one, and ThamTra_Clear later keeps only the first line; the
' three checkboxes show or hide rows by State through the Height column, and the GotoCell helpers
' move RangeSelected and the scroll bars before redrawing.
Imports BrameNix
Imports BrameNix.Converts
Partial Friend Class GridTLThamTra
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Last column of the block that ThamTra_Clear walks from ColIndex_KL when it cuts two-line
    ''' cells back to their first line.
    ''' </summary>
    Friend ColIndex_DGM As Integer

    ''' <summary>
    ''' Set to True around programmatic assignments to HScrollBar1.Value in the GotoCell helpers, in
    ''' the same way as Lock_VScrollBar1_ValueChanged.
    ''' </summary>
    Friend Lock_HScrollBar1_ValueChanged As Boolean

    ''' <summary>
    ''' Each checkbox controls the Height of one State group: chkHienCV_Dung for 'OK',
    ''' chkHienCV_ChuaTD for 'Warnning' and chkHienCV_Sai for 'Error'.
    ''' </summary>
    Friend WithEvents chkHienCV_Dung As System.Windows.Forms.CheckBox
    Friend WithEvents chkHienCV_ChuaTD As System.Windows.Forms.CheckBox
    Friend WithEvents chkHienCV_Sai As System.Windows.Forms.CheckBox

#Region "Kiểm tra dữ liệu"
    ''' <summary>
    ''' Price and unit check. It visits only rows from RowIndex 5 on, in RowIndex order, and leaves
    ''' out blank, HM, THM, * and T* codes. Filter, when given, is ANDed into the select expression
    ''' as raw DataTable syntax.
    ''' </summary>
    Private Sub ThamTraDonGia_DonVi(Optional ByVal Filter As String = "")
        Try
            ' Without a loaded catalog, nothing is checked and existing States are left as they
            ' are.
            If AppMain.DonGia Is Nothing Then Exit Sub
            If AppMain.DonGia.Count = 0 Then Exit Sub
            '1/ Đối chiếu Lại đơn giá
            '------------- Vật tu -------------
            'Kiểm tra đơn giá
            If _Data Is Nothing Then Exit Sub
            If _Data.Rows.Count = 0 Then Exit Sub
            Dim DRS() As DataRow = _Data.Select("(MSCV<>'')AND(MSCV<>'HM')AND(MSCV<>'THM')AND(MSCV<>'*')AND(MSCV<>'T*')AND(RowIndex>=5)" & IIf(Filter = "", "", "AND(" & Filter & ")"), "RowIndex")
            If DRS Is Nothing Then Exit Sub
            If DRS.Length = 0 Then Exit Sub
            Dim State As String
            Dim MSCV As String
            Dim RC As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
            '------------- Vật tu -------------
            MyForm.ProgressBar1.Value = 0
            MyForm.ProgressBar1.Maximum = DRS.Length
            MyForm.ProgressBar1.Visible = True

            For K As Integer = 0 To DRS.Length - 1
                With DRS(K)
                    ' Every cell is read by loading its text into RC with FromStr and taking
                    ' RC.Value; the same pattern repeats for each column below.
                    MSCV = ToStr(.Item("MSCV"), "")
                    RC.FromStr(1, 1, MSCV)
                    State = ToStr(RC.Value, "").Trim.ToUpper
                    ' A 'TT' code is never looked up and always ends as 'Warnning'. Every row is
                    ' cleared before anything else is read, so two-line values from an earlier run
                    ' are cut back to the row's own value first.
                    If State = "TT" Then
                        ThamTra_Clear(DRS(K))
                        .Item("State") = "Warnning"
                        GoTo Cont
                    Else
                        ThamTra_Clear(DRS(K))
                        .Item("State") = ""
                    End If
                    'Xóa trong kiểm tra- Kiêm tra lại

                    If State <> "" And State <> "TT" Then
                        'Tìm kiếm đơn giá ở viTri tương ứng
                        MSCV = AppMain.DonGia.GetDGs(State)
                        ' An unknown code, or a catalog entry with fewer than 8 fields, marks the
                        ' row 'Warnning' and skips all comparisons for it.
                        If MSCV = "" Then
                            ThamTra_Clear(DRS(K))
                            .Item("State") = "Warnning"
                            GoTo Cont
                        End If
                        Dim Strs() As String = Split(MSCV, AppMain.sp_iDataRow)
                        If Strs.Length < 8 Then
                            ThamTra_Clear(DRS(K))
                            .Item("State") = "Warnning"
                            GoTo Cont
                        End If

                        'dVT, Cũ,Cũ+
                        Dim dVT As String = Strs(3)
                        ' Catalog fields by position: 3 is the unit, and 4 to 7 are the material,
                        ' extra material, labor and machine prices; fields 0 to 2 are not used
                        ' here.
                        Dim GiaCu As Double = ToDbl(Strs(4), 0)
                        Dim GiaCu_p As Double = ToDbl(Strs(5), 0)
                        Dim GiaNC As Double = ToDbl(Strs(6), 0)
                        Dim GiaM As Double = ToDbl(Strs(7), 0)

                        ' Only the first line of each coefficient cell is read, so a cell still
                        ' holding two lines yields the row's own value; text that does not convert
                        ' falls back to ToDbl's default of 0.
                        MSCV = ToStr(.Item("HSVL"), "")
                        RC.FromStr(1, 1, MSCV)
                        MSCV = ToStr(RC.Value, "")
                        Strs = Split(MSCV, vbCrLf)
                        Dim HSVL As Double = ToDbl(Strs(0), 0)
                        '----------NC-----------
                        MSCV = ToStr(.Item("HSNC"), "")
                        RC.FromStr(1, 1, MSCV)
                        MSCV = ToStr(RC.Value, "")
                        Strs = Split(MSCV, vbCrLf)
                        Dim HSNC As Double = ToDbl(Strs(0), 0)
                        MSCV = ToStr(.Item("HSM"), "")
                        RC.FromStr(1, 1, MSCV)
                        MSCV = ToStr(RC.Value, "")
                        Strs = Split(MSCV, vbCrLf)
                        Dim HSM As Double = ToDbl(Strs(0), 0)

                        'dVT, Cũ,Cũ+
                        MSCV = ToStr(.Item("DVTinh"), "")
                        RC.FromStr(1, 1, MSCV)
                        MSCV = ToStr(RC.Value, "")
                        Strs = Split(MSCV, vbCrLf)
                        Dim dVT_CV As String = Strs(0)

                        MSCV = ToStr(.Item("DGVL"), "")
                        RC.FromStr(1, 1, MSCV)
                        MSCV = ToStr(RC.Value, "")
                        Strs = Split(MSCV, vbCrLf)
                        ' The cell holds the unit price times HSVL, as the write-back below shows,
                        ' so it is divided back before comparing; a zero coefficient gives 0.
                        ' Example: HSVL 2 and DGVL 200 give GiaCu_CV 100.
                        Dim GiaCu_CV As Double = CDbl(IIf(HSVL = 0, 0, ToDbl(Strs(0), 0) / HSVL))

                        MSCV = ToStr(.Item("DGVLp"), "")
                        RC.FromStr(1, 1, MSCV)
                        MSCV = ToStr(RC.Value, "")
                        Strs = Split(MSCV, vbCrLf)
                        Dim GiaCu_p_CV As Double = CDbl(IIf(HSVL = 0, 0, ToDbl(Strs(0), 0) / HSVL))

                        'Giá NC
                        MSCV = ToStr(.Item("DGNC"), "")
                        RC.FromStr(1, 1, MSCV)
                        MSCV = ToStr(RC.Value, "")
                        Strs = Split(MSCV, vbCrLf)
                        Dim GiaNC_CV As Double = CDbl(IIf(HSNC = 0, 0, ToDbl(Strs(0), 0) / HSNC))
                        'Giá M
                        MSCV = ToStr(.Item("DGM"), "")
                        RC.FromStr(1, 1, MSCV)
                        MSCV = ToStr(RC.Value, "")
                        Strs = Split(MSCV, vbCrLf)
                        Dim GiaM_CV As Double = CDbl(IIf(HSM = 0, 0, ToDbl(Strs(0), 0) / HSM))

                        'Đơn giá
                        .Item("State") = "OK"
                        ' Units are compared trimmed and case-insensitively. On a mismatch, the
                        ' cell gets the row's unit, a line break, then the catalog unit.
                        If dVT.Trim.ToLower <> dVT_CV.Trim.ToLower Then
                            .Item("DVTinh") = dVT_CV & vbCrLf & dVT
                            .Item("State") = "Error"
                        Else
                            .Item("DVTinh") = dVT_CV
                        End If

                        ' Prices must match exactly, with no tolerance. Continuing the example, a
                        ' catalog price of 120 differs from 100, so DGVL becomes 200, a line
                        ' break, then 240, and the row turns 'Error'.
                        If Math.Abs(GiaCu - GiaCu_CV) > 0 Then
                            .Item("DGVL") = GiaCu_CV * HSVL & vbCrLf & GiaCu * HSVL
                            .Item("State") = "Error"
                        Else
                            .Item("DGVL") = GiaCu_CV * HSVL
                        End If

                        'Giá phụ
                        If Math.Abs(GiaCu_p - GiaCu_p_CV) > 0 Then
                            .Item("DGVLp") = GiaCu_p_CV * HSVL & vbCrLf & GiaCu_p * HSVL
                            .Item("State") = "Error"
                        Else
                            .Item("DGVLp") = GiaCu_p_CV * HSVL
                        End If

                        'GiaNC
                        If Math.Abs(GiaNC - GiaNC_CV) > 0 Then
                            .Item("DGNC") = GiaNC_CV * HSNC & vbCrLf & GiaNC * HSNC
                            .Item("State") = "Error"
                        Else
                            .Item("DGNC") = GiaNC_CV * HSNC
                        End If
                        '-----------------GM-----------
                        If Math.Abs(GiaM - GiaM_CV) > 0 Then
                            .Item("DGM") = GiaM_CV * HSM & vbCrLf & GiaM * HSM
                            .Item("State") = "Error"
                        Else
                            .Item("DGM") = GiaM_CV * HSM
                        End If

                    End If
                End With
' Every path, including the GoTo skips, reaches this label, so the progress bar advances once per
' selected row.
Cont:
                MyForm.ProgressBar1.Value = K + 1
            Next

            MyForm.ProgressBar1.Visible = False
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "ThamTraDonGia", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Quantity check for one row. It compares the row's quantity cell with SUM_KL over the rows
    ''' beneath it, up to the next row that has a code. Group and marker codes (HM, THM, T, T*, or
    ''' any code starting with * or #) are skipped.
    ''' </summary>
    Private Sub ThamTraKhoiLuong(ByVal DR As DataRow)
        If DR Is Nothing Then Exit Sub
        Dim CV As String = ToStr(DR.Item("MSCV"), "").Trim
        If CV = "HM" OrElse CV = "THM" OrElse CV = "T" OrElse CV = "T*" OrElse CV.StartsWith("*") OrElse CV.StartsWith("#") Then Exit Sub
        Dim Index As Integer = CInt(DR.Item("RowIndex"))
        ' If no row follows this one, the method exits here and the item is not compared.
        Dim DRS() As DataRow = _Data.Select("(RowIndex>" & Index & ")", "RowIndex")
        If DRS Is Nothing OrElse DRS.Length = 0 Then Exit Sub
        '1.Tìm dòng cơ sở
        Dim CSkl As String
        Dim RowBegin As Integer = -1
        For I As Integer = 0 To DRS.Length - 1
            CSkl = Trim(ToStr(DRS(I).Item("MSCV"), ""))
            If CSkl = "" Then Continue For
            ' RowBegin is the row just above the next coded row, so the summed block ends at the
            ' last child row. Example: an item at RowIndex 10 whose next code is at 14 gives
            ' SUM_KL(10, 13).
            RowBegin = CInt(DRS(I).Item("RowIndex") - 1)
            Exit For
        Next
        ' When no later row has a code, the block runs to the last row of the table.
        If RowBegin = -1 Then RowBegin = CInt(DRS(DRS.Length - 1).Item("RowIndex"))
        '2.Tính tổng khối lượng
        Dim TinhKL As Double = SUM_KL(Index, RowBegin)
        '3. Tìm khối lượng gốc
        Dim RC As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
        ' The stored quantity is read from column ColIndex_KL, but any mismatch is written to the
        ' 'KL' column by name.
        CSkl = ToStr(DR.Item(ColIndex_KL), "")
        RC.FromStr(1, 1, CSkl)
        Dim KL As Double = ToDbl(RC.Value, 0)
        'So sánh KL có giá trị và KL tính được <>
        If TinhKL <> 0 And Math.Abs(TinhKL - KL) >= 0.0001 Then
            DR.Item("KL") = KL & vbCrLf & TinhKL
            DR.Item("State") = "Error"

        End If
    End Sub
    ''' <summary>
    ''' Runs TinhLaiCongThucDGKL with the same Filter before comparing, then checks every coded row
    ''' from RowIndex 5. The per-row overload drops the group codes that this selection still
    ''' includes.
    ''' </summary>
    Private Sub ThamTraKhoiLuong(Optional ByVal Filter As String = "")
        Try
            If _Data Is Nothing Then Exit Sub
            If _Data.Columns.Count = 0 Then Exit Sub
            If _Data.Columns.Contains("RowIndex") = False Then Exit Sub
            TinhLaiCongThucDGKL(Filter)
            Dim DRS() As DataRow = _Data.Select("(MSCV<>'')AND(RowIndex>=5)" & IIf(Filter = "", "", "AND(" & Filter & ")"), "RowIndex")
            If DRS Is Nothing Then Exit Sub
            If DRS.Length = 0 Then Exit Sub
            For I As Integer = 0 To DRS.Length - 1
                ThamTraKhoiLuong(DRS(I))
            Next
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "ThamTraKhoiLuong", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Propagates status downward. In RowIndex order, each row with a code remembers its State, and
    ''' each row without one takes the last remembered State. Example: an item marked 'Error' at row
    ''' 8 passes 'Error' to blank rows 9 and 10, up to the next coded row. Rows before the first
    ''' coded row get ''.
    ''' </summary>
    Private Sub DanhDauLai()
        Try
            If _Data Is Nothing Then Exit Sub
            If _Data.Rows.Count = 0 Then Exit Sub
            'Reading data from data table
            '------------------------------------

            Dim DRS() As DataRow = _Data.Select("(MSCV<>'HM')AND(MSCV<>'THM')AND(MSCV<>'*')AND(MSCV<>'T*')AND(RowIndex>=5)", "RowIndex")
            If DRS Is Nothing Then Exit Sub
            If DRS.Length = 0 Then Exit Sub
            Dim State1 As String = ""
            Dim State2 As String
            Dim MSCV As String
            Dim RC As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
            MyForm.ProgressBar1.Value = 0
            MyForm.ProgressBar1.Maximum = DRS.Length
            MyForm.ProgressBar1.Visible = True
            For I As Integer = 0 To DRS.Length - 1
                With DRS(I)
                    MSCV = ToStr(.Item("MSCV"), "")
                    RC.FromStr(1, 1, MSCV)
                    State2 = Trim(ToStr(RC.Value, "")).ToUpper
                    'Nếu CV(MSCV) có tồn tại--> Đánh dấu sai
                    If State2 <> "" Then
                        State1 = ToStr(.Item("State"), "")
                    Else
                        .Item("State") = State1
                    End If
                End With
                MyForm.ProgressBar1.Value = I + 1
            Next
            MyForm.ProgressBar1.Visible = False
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "DanhDauLai", "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Full audit, where order matters. The price check resets and sets State, and the quantity
    ''' check can then only raise rows to 'Error'. DanhDauLai must run last so that child rows copy
    ''' the final States.
    ''' </summary>
    Friend Sub ThamTra(Optional ByVal Filter As String = "")
        Try
            If _Data Is Nothing Then Exit Sub
            If _Data.Columns.Count = 0 Then Exit Sub
            If _Data.Columns.Contains("RowIndex") = False Then Exit Sub
            ThamTraDonGia_DonVi(Filter)
            ThamTraKhoiLuong(Filter)
            DanhDauLai()
            '--------------------
            If chkHienCV_ChuaTD.Checked = False Then chkHienCV_ChuaTD_CheckedChanged(Nothing, Nothing)
            If chkHienCV_Dung.Checked = False Then chkHienCV_Dung_CheckedChanged(Nothing, Nothing)
            If chkHienCV_Sai.Checked = False Then chkHienCV_Sai_CheckedChanged(Nothing, Nothing)
            AnHMRong()
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "ThamTra", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Given a row, it clears only that row; otherwise it clears every non-group row from RowIndex
    ''' 5. State becomes '' and Height becomes 0 for each row. For rows with a code, any cell
    ''' holding two or more lines is reset to its first line, which removes the expected value that
    ''' the checks appended.
    ''' </summary>
    Friend Sub ThamTra_Clear(Optional ByVal DR As DataRow = Nothing)
        Try
            If _Data Is Nothing Then Exit Sub
            If _Data.Rows.Count = 0 Then Exit Sub
            Dim DRS() As DataRow
            If DR IsNot Nothing Then
                ReDim DRS(0)
                DRS(0) = DR
                If DRS(0) Is Nothing Then Exit Sub
            Else
                DRS = _Data.Select("(MSCV<>'HM')AND(MSCV<>'THM')AND(MSCV<>'*')AND(MSCV<>'T*')AND(RowIndex>=5)", "RowIndex")
                If DRS Is Nothing Then Exit Sub
            End If

            If DRS.Length = 0 Then Exit Sub
            Dim MSCV As String
            Dim RC As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
            Dim Strs() As String
            For I As Integer = 0 To DRS.Length - 1
                With DRS(I)
                    .Item("State") = ""
                    .Item("Height") = 0

                    MSCV = ToStr(.Item("MSCV"), "")
                    RC.FromStr(1, 1, MSCV)
                    MSCV = ToStr(RC.Value, "").Trim.ToUpper
                    If MSCV = "" Then GoTo Cont
                    ' Relies on the quantity and price columns lying contiguously between
                    ' ColIndex_KL and ColIndex_DGM.
                    For K As Integer = ColIndex_KL To ColIndex_DGM
                        MSCV = ToStr(.Item(K), "")
                        RC.FromStr(1, 1, MSCV)
                        MSCV = ToStr(RC.Value, "")
                        Strs = Split(MSCV, vbCrLf)
                        If Strs.Length >= 2 Then
                            .Item(K) = Strs(0)
                        End If
                    Next
Cont:
                End With
            Next
            DRS = Nothing
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "ThamTra_Clear", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Checked gives 'OK' rows a Height of 0, and unchecked gives -1. After that, AnHMRong runs,
    ''' the scroll bar is set up again from 0 and the grid is redrawn. The two handlers below do the
    ''' same for 'Error' and 'Warnning'.
    ''' </summary>
    Private Sub chkHienCV_Dung_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHienCV_Dung.CheckedChanged
        Try
            If _Data Is Nothing Then Exit Sub
            If _Data.Rows.Count = 0 Then Exit Sub
            Dim DRS() As DataRow = _Data.Select("State='OK'", "RowIndex")
            If DRS Is Nothing Then Exit Sub
            If DRS.Length = 0 Then Exit Sub
            For I As Integer = 0 To DRS.Length - 1
                DRS(I).Item("Height") = IIf(chkHienCV_Dung.Checked, 0, -1)
            Next
            DRS = Nothing
            AnHMRong()
            InitScrollBar(0)
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "chkHienCV_Dung_CheckedChanged", "", Nothing)
        End Try
    End Sub
    Private Sub chkHienCV_Sai_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHienCV_Sai.CheckedChanged
        Try
            If _Data Is Nothing Then Exit Sub
            If _Data.Rows.Count = 0 Then Exit Sub
            Dim DRS() As DataRow = _Data.Select("State='Error'", "RowIndex")
            If DRS Is Nothing Then Exit Sub
            If DRS.Length = 0 Then Exit Sub
            For I As Integer = 0 To DRS.Length - 1
                DRS(I).Item("Height") = IIf(chkHienCV_Sai.Checked, 0, -1)
            Next
            DRS = Nothing
            AnHMRong()

            InitScrollBar(0)
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "chkHienCV_Sai_CheckedChanged", "", Nothing)
        End Try
    End Sub
    Private Sub chkHienCV_ChuaTD_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHienCV_ChuaTD.CheckedChanged
        Try
            If _Data Is Nothing Then Exit Sub
            If _Data.Rows.Count = 0 Then Exit Sub
            ' The State value is spelled 'Warnning' to match what the price check writes; any
            ' other spelling would select no rows.
            Dim DRS() As DataRow = _Data.Select("State='Warnning'", "RowIndex")
            If DRS Is Nothing Then Exit Sub
            If DRS.Length = 0 Then Exit Sub
            For I As Integer = 0 To DRS.Length - 1
                DRS(I).Item("Height") = IIf(chkHienCV_ChuaTD.Checked, 0, -1)
            Next
            DRS = Nothing
            AnHMRong()

            InitScrollBar(0)
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "chkHienCV_ChuaTD_CheckedChanged", "", Nothing)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Selects the first data row in the State column and scrolls both bars back to the start.
    ''' </summary>
    Private Sub GotoCell_Home()
        Try
            'Thay đổi vị trí trong lưới
            RangeSelected.RowIndex = StartDataRow
            RangeSelected.ColumnIndex = ColIndex_State
            StartRow = StartDataRow
            StartColumn = ColIndex_State
            ' The lock flag is raised while the value is assigned and lowered right after.
            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = 0
            Lock_VScrollBar1_ValueChanged = False
            HScrollBar1.Value = 0
            Lock_HScrollBar1_ValueChanged = False
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Home", "", Nothing)
        End Try
    End Sub
    Private Sub GotoCell_End()
        Try
            ' Selects the last entry of VScrollMap and places the top row three entries before the
            ' end, so the map needs at least 3 entries; a shorter map raises an exception, which
            ' is reported. Example: a length of 50 selects VScrollMap(49) and shows rows from
            ' VScrollMap(47).
            RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1)
            RangeSelected.ColumnIndex = LastVisibleColumn
            StartRow = SheetView.VScrollMap(SheetView.VScrollMapLength - 3)
            StartColumn = SheetView.HScrollMap(SheetView.HScrollMapLength - 3)
            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = SheetView.VScrollMapLength - 3
            Lock_VScrollBar1_ValueChanged = False
            Lock_HScrollBar1_ValueChanged = True
            ' HScrollMapIndexes converts the start column back into its scroll bar position.
            HScrollBar1.Value = SheetView.HScrollMapIndexes(StartColumn)
            Lock_HScrollBar1_ValueChanged = False
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_End", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Moves only the row to the first data row and resets the vertical bar; the column and
    ''' horizontal position stay as they are.
    ''' </summary>
    Private Sub GotoCell_FirstRow()
        Try
            RangeSelected.RowIndex = StartDataRow
            StartRow = StartDataRow
            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = 0
            Lock_VScrollBar1_ValueChanged = False
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_FirstRow", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Same row arithmetic as GotoCell_End, without touching the column or the horizontal bar.
    ''' </summary>
    Private Sub GotoCell_LastRow()
        Try
            RangeSelected.RowIndex = SheetView.VScrollMap(SheetView.VScrollMapLength - 1)
            StartRow = SheetView.VScrollMap(SheetView.VScrollMapLength - 3)
            Lock_VScrollBar1_ValueChanged = True
            VScrollBar1.Value = SheetView.VScrollMapLength - 3
            Lock_VScrollBar1_ValueChanged = False
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_LastRow", "", Nothing)
        End Try
    End Sub
    Private Sub GotoCell_Left()
        Try
            If RangeSelected Is Nothing Then Exit Sub
            If RangeSelected.ColumnIndex = 0 Then Exit Sub
            ' Searches for the nearest column to the left with a positive width, which skips
            ' hidden columns; if none is found, the selection stays where it is.
            For C As Integer = RangeSelected.ColumnIndex - 1 To 0 Step -1
                If ColWidths(C) > 0 Then
                    RangeSelected.ColumnIndex = C
                    Exit For
                End If
            Next
            RangeSelected.Rectangle = GetRectangle(RangeSelected)
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Left", "", Nothing)
        End Try
    End Sub
    Private Sub GotoCell_Right()
        Try
            If RangeSelected Is Nothing Then Exit Sub

            ' ColIndex_HSM is the rightmost column reachable with this move, whatever columns lie
            ' beyond it.
            If RangeSelected.ColumnIndex = ColIndex_HSM Then Exit Sub
            For C As Integer = RangeSelected.ColumnIndex + 1 To ColIndex_HSM
                If ColWidths(C) > 0 Then
                    RangeSelected.ColumnIndex = C
                    Exit For
                End If
            Next
            RangeSelected.Rectangle = GetRectangle(RangeSelected)
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Right", "", Nothing)
        End Try
    End Sub
    Private Sub GotoCell_Up()
        Try
            If RangeSelected Is Nothing Then Exit Sub
            ' Steps one row index at a time, bounded by 0 here and by LastRowIndex in
            ' GotoCell_Down. Neither row Heights nor the scroll position are consulted.
            If RangeSelected.RowIndex = 0 Then Exit Sub
            RangeSelected.RowIndex -= 1
            RangeSelected.Rectangle = GetRectangle(RangeSelected)
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Up", "", Nothing)
        End Try
    End Sub
    Private Sub GotoCell_Down()
        Try
            If RangeSelected Is Nothing Then Exit Sub
            If RangeSelected.RowIndex = LastRowIndex Then Exit Sub
            RangeSelected.RowIndex += 1
            RangeSelected.Rectangle = GetRectangle(RangeSelected)
            Draw()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Down", "", Nothing)
        End Try
    End Sub

End Class
