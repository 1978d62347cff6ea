Imports MiraLio.WelroVan
Imports BrameNix.ConstDefinition
Imports BrameNix.mEnums
Imports RenreDex.Zendaria.WelroVan.GridFunctions

' The grid of the river sheet (filling, headings, drawing, editing, clipboard, moving, scroll maps, hiding rows),
' written for it from the manual-transport sheets of the same kind (Dien Bien, Lao Cai) where the river files
' call them.
Namespace CuocSong
Partial Public Class cCuocSong

        ''' <summary>
        ''' Tính toán cước cho tất cả vật tư trong bảng tính, khi nạp bảng tính lên
        ''' </summary>
        ''' <remarks></remarks>
        Public Function _FillData() As Boolean
            If Not AppMain.StartUpOK Then Return False
            Try
                Dim OKBC As Boolean = False
                If _BangCuoc IsNot Nothing Then
                    If _BangCuoc.DataLines IsNot Nothing Then
                        OKBC = _BangCuoc.DataLines.Length > 0
                    End If
                End If
                ' With no rate-table lines loaded, setting SelectedIndex to 0 raises
                ' SelectedIndexChanged unless index 0 is already selected. This call then returns
                ' True without building any rows. With an empty list it carries on with no rate
                ' table.
                If Not OKBC Then
                    If cb_DSBangCuoc.Items.Count > 0 Then
                        cb_DSBangCuoc.SelectedIndex = 0
                        Return True
                    End If
                End If
                ' The cache is taken from the current grid, so it must run before DataClear
                ' empties _Data.
                LuuLaiVTDaTinhCuoc()

                StartRow = 0
                StartColumn = 0
                DataClear()
                'Thêm Tiêu đề bảng và các thông tin hạng mục công trình vào bảng tính
                Dim RowIndex As Integer = 0
                Dim rg As New Range(-1, -1, 0, 0)
                Dim DRS() As DataRow
                Dim TieuDeBang As String = RenreDex.Zendaria.TelteTro.mTelteTro.TieuDeBang("CuocTC", -1)
                If TieuDeBang <> "" Then txt_TieuDeBang = TieuDeBang
                rg = New Range(-1, -1, 0, 0)
                rg.Value = txt_TieuDeBang
                rg.Font = MiraLio.mFonts.TieuDeBangFont
                rg.Alignment = StringAlignment.Center
                _Data.Rows.Add(NewRowArr("", rg.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", RowIndex, 26, "", ""))
                RowIndex += 1

                rg = New Range(-1, -1, 0, 0)
                rg.Value = AppMain.BeginCTHeader & AppMain.MyCT.TenCT
                rg.Font = MiraLio.mFonts.TenCongTrinhFont
                rg.Alignment = StringAlignment.Center
                _Data.Rows.Add(NewRowArr("", rg.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", RowIndex, 20, "", ""))
                RowIndex += 1

                rg = New Range(-1, -1, 0, 0)
                rg.Value = AppMain.BeginHMHeader & AppMain.CurentHM.TenHM
                rg.Font = MiraLio.mFonts.TenHMFont
                rg.Alignment = StringAlignment.Center
                _Data.Rows.Add(NewRowArr("", rg.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", RowIndex, 20, "", ""))
                RowIndex += 1

                ' Any stored wage below 1000 is treated as unset and replaced by the interpolated
                ' base labour wage, so a smaller user value does not survive a refill.
                If LuongNCBocXep < 1000 Then
                    LuongNCBocXep = DGCollection.DGCollect.NoiSuyGiaGocNC("N1257", AppMain.CurentHM.VanBanTinhGiaNC, 0, False)
                End If
                _Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "Lương nhân công bốc dỡ:", LuongNCBocXep, "LU", "", RowIndex, 20, "", ""))
                RowIndex += 1

                'Header
                Dim NewRowData(ColIndex_MoreInfo) As Object 'Chứa dữ liệu row 1
                If txt_TieuDeCot Is Nothing Then InitTieuDeCot()
                For i As Integer = 0 To txt_TieuDeCot.Length - 1
                    NewRowData(i) = txt_TieuDeCot(i)
                Next
                NewRowData(ColIndex_Nhom) = "CH"
                NewRowData(ColIndex_RowIndex) = RowIndex
                NewRowData(ColIndex_Height) = 38
                NewRowData(ColIndex_LastTime) = ""
                NewRowData(ColIndex_MoreInfo) = ""

                _Data.Rows.Add(NewRowData)

                'Tăng RowIndex để FillData cho Row1
                RowIndex += 1

                ' A locked work item gets only the title and header rows, and the call returns
                ' False. Finally still runs.
                If AppMain.CurentHM.isLock Then Return False
                ' The material list is rebuilt when it is missing, has no table or has no rows.
                If AppMain.CurentHM.CTVT Is Nothing Then
                    AppMain.TaoCTVT()
                ElseIf AppMain.CurentHM.CTVT.Data Is Nothing Then
                    AppMain.TaoCTVT()
                ElseIf AppMain.CurentHM.CTVT.Data.Rows.Count = 0 Then
                    AppMain.TaoCTVT()
                End If

                ' Only VL materials are listed, leaving out ZV999 and group TT. Sorting by MSVT
                ' puts repeated entries of one material next to each other.
                DRS = AppMain.CurentHM.CTVT.Data.Select("(LoaiHP='VL')AND(MSVT<>'ZV999')AND(VTGroup<>'TT')", "MSVT")

                'Fill Data
                If DRS IsNot Nothing Then
                    If DRS.Length > 0 Then
                        Dim CurentGroup As String = ""
                        Dim TempGroup As String
                        Dim STT As Integer = 1
                        For i As Integer = 0 To DRS.Length - 1
                            ' Rows with the same code, name and unit add one material and one
                            ' sequence number. Only the first row of each run is filled.
                            TempGroup = DRS(i).Item("MSVT") & "<>" & DRS(i).Item("TenVT") & "<>" & DRS(i).Item("DVTinh")
                            If TempGroup <> CurentGroup Then
                                FillDataRow(DRS(i), STT, RowIndex)
                                STT += 1
                                CurentGroup = TempGroup
                            End If
                        Next
                    End If
                End If

                'Tính toán lại toàn bộ Grid
                CalcAll()

                Dim DR10 As DataRow = Me.DataRow(10)
                If DR10 IsNot Nothing Then
                    If MiraLio.Converts.CellValue(DR10, ColIndex_CuLy, 0, True) = 0 Then
                    End If
                End If
                Return True
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocTC.FillData", "", Nothing)
                Return False
            Finally
                If _Data IsNot Nothing Then
                    _Data.AcceptChanges()
                End If
                RefreshScrollMap()
            End Try
        End Function



        Friend Function DSVLs() As Hashtable
            If _Data Is Nothing Then
                Return Nothing
            End If

            ' With no material rows the result is Nothing, not an empty table.
            Dim DRS() As DataRow = _Data.Select("Nhom='VT'")

            If DRS Is Nothing Then
                Return Nothing
            ElseIf DRS.Length = 0 Then
                Return Nothing
            End If

            Dim DSVT As New Hashtable
            Dim Key As String

            For i As Integer = 0 To DRS.Length - 1

                With DRS(i)
                    ' Each distinct code, name and unit maps to the RowIndex of its first line.
                    ' Later lines of the same material are skipped.
                    Key = Converts.ToStr(.Item("MSVT"), "").Trim.ToUpper & sp_iDataRow & Converts.ToStr(.Item("TenVT"), "").Trim & sp_iDataRow & Converts.ToStr(.Item("DVTinh"), "").Trim
                    If Not DSVT.ContainsKey(Key) Then
                        DSVT.Add(Key, .Item("RowIndex"))
                    End If
                End With
            Next
            DRS = Nothing
            _DSVLs = DSVT
            Return DSVT
        End Function

        Private Function ThemDongCuoc(ByVal RowIndex As Integer, Optional ByVal UnReDo As Boolean = True) As Boolean
            Try
                ' The row to copy is the last material row at or above the clicked row. A click
                ' above all materials adds nothing and returns False.
                Dim DRS() As DataRow = _Data.Select("(Nhom='VT')AND(RowIndex<=" & RowIndex & ")", "RowIndex")

                If DRS Is Nothing Then Return False
                If DRS.Length = 0 Then Return False

                Dim DR As DataRow = DRS(DRS.Length - 1)

                Dim UrAction As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing
                ' The table is cloned before the insert so undo can restore it. The state after
                ' the change is stored as the redo snapshot.
                If UnReDo Then UrAction = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""), Nothing, Nothing)
                DRS = RowAdd(RowIndex + 1, 1)
                If DRS IsNot Nothing Then
                    If DRS.Length > 0 Then
                        For i As Integer = 0 To DRS.Length - 1
                            With DRS(i)
                                ' The new row takes the same code, name and unit, so
                                ' LuuLaiVTDaTinhCuoc groups it with its source material as an
                                ' extra line.
                                .Item(ColIndex_MSVT) = DR.Item(ColIndex_MSVT)
                                .Item(ColIndex_TenVT) = DR.Item(ColIndex_TenVT)
                                .Item(ColIndex_DVTinh) = DR.Item(ColIndex_DVTinh)
                            End With
                        Next
                        CalcRow(RowIndex + 1)
                    End If
                End If
                ' The work item takes the river freight grid's data again.
                Dim sh As StringHash = AppMain.CurentHM.GridData_CuocSong(True)
                RefreshScrollMap()
                Dim g As Graphics = Nothing
                Draw(g)
                If UnReDo Then _UnRedo.Store(UrAction, MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""))
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocVC.mnu_ChenDong_Click", "", Nothing)
            End Try

        End Function

        Friend Sub InitTieuDeCot()

            ' The array stops at ColIndex_Nhom. Columns after it get their header values in
            ' _FillData.
            ReDim txt_TieuDeCot(ColIndex_Nhom)

            txt_TieuDeCot(ColIndex_State) = "State"
            txt_TieuDeCot(ColIndex_STT) = "STT"
            txt_TieuDeCot(ColIndex_MSVT) = "Mã hiệu"
            txt_TieuDeCot(ColIndex_TenVT) = "Tên vật liệu"
            txt_TieuDeCot(ColIndex_DVTinh) = "Đơn vị"

            txt_TieuDeCot(ColIndex_KLDonVi) = "KL đơn vị (tấn)"
            txt_TieuDeCot(ColIndex_BacHang) = "Bậc hàng"
            txt_TieuDeCot(ColIndex_NguonMua) = "Nguồn mua"
            txt_TieuDeCot(ColIndex_LoaiSong) = "Loại sông"
            txt_TieuDeCot(ColIndex_HSLoaiSong) = "HS loại sông"
            txt_TieuDeCot(ColIndex_CuLy) = "Cự ly (km)"
            txt_TieuDeCot(ColIndex_CuLyQuyDoi) = "Cự ly quy đổi"
            txt_TieuDeCot(ColIndex_TongCuLy) = "Tổng cự ly"
            txt_TieuDeCot(ColIndex_GiaCuoc) = "Giá cước"
            txt_TieuDeCot(ColIndex_ChiPhiKhac) = "Chi phí khác (đ)"

            txt_TieuDeCot(ColIndex_TongCuoc) = "Tổng cước"
            txt_TieuDeCot(ColIndex_Nhom) = ""
        End Sub

    Private Sub Draw_TieuDeBang(ByRef gr As System.Drawing.Graphics, ByRef T As Integer)
        If StartRow <= 2 Then
            Dim Hi As Integer
            Dim rw As System.Data.DataRow()
            ' Title rows are those with Nhom='TH' from StartRow on, in RowIndex order. They are
            ' drawn only while StartRow is 2 or less.
            rw = _Data.Select("(RowIndex>=" & StartRow & ")AND(Nhom='TH')", "RowIndex")
            Dim w As Integer
            ' The title text spans the total width of all columns.
            For j As Integer = 0 To (ColWidths.Length - 1)
                w += ColWidth(j)
            Next
            ' L starts left of the row header by the widths of columns 0 through StartColumn, both
            ' included. For example, RowHeaderWidth 40, StartColumn 0 and ColWidth(0) 30 give
            ' L=10.
            Dim L As Integer = (RowHeaderWidth) 'Bo cot
            For j As Integer = 0 To StartColumn
                L -= ColWidth(j)
            Next
            For j As Integer = 0 To rw.Length - 1
                With rw(j)
                    Dim idx As Integer = .Item("RowIndex")
                    Hi = .Item("Height")
                    ' A negative Height skips the title text and does not advance T.
                    If Hi >= 0 Then
                        Dim s As String = BrameNix.Converts.ToStr(.Item("STT"), "")
                        Dim d As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
                        d.FromStr(1, 1, s)
                        s = d.Value
                        If s <> "" Then
                            ' Row height follows the wrapped text, with minimums of 26, 20 and 24
                            ' px for rows 0, 1 and 2.
                            Hi = gr.MeasureString(s, d.Font, New SizeF(w - 3, 100), d.StringFormat).Height
                            If idx = 0 Then
                                If Hi < 26 Then Hi = 26
                            ElseIf idx = 1 Then
                                If Hi < 20 Then Hi = 20
                            ElseIf idx = 2 Then
                                If Hi < 24 Then Hi = 24
                            End If
                            'viet stt
                            Dim r As Rectangle = New Rectangle(L + 3, T + 1, w - 3, Hi - 2)
                            gr.DrawString(s, d.Font, New System.Drawing.SolidBrush(System.Drawing.Color.Black), r, d.StringFormat)
                        End If
                        Dim rh As New Rectangle(L, T, w, Hi)
                    End If
                    'STT Cot
                    Dim r2 As Rectangle = New Rectangle(-2, T, RowHeaderWidth + 4, Hi)
                    gr.DrawString((idx + 1), mFonts.HeaderFont, Brushes.Black, r2, MiraLio.mStringFormats.StrFormatBottomCenter)
                    '----------------------------------------
                    SheetView.RowAdd(idx, New System.Drawing.Rectangle(0, T, RowHeaderWidth, Hi))
                    '--------------------------
                    SheetView.ReDrawRowHeaderCell(gr, idx, T, RowHeaderWidth, Hi)
                    '------------------------
                    If Hi > 0 Then T += Hi
                    gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
                End With
            Next
        End If
    End Sub

        Private Sub Draw_LU(ByRef gr As Graphics, ByRef T As Integer)
            ' This row is near the top, so it is drawn only when the view starts at row 3 or
            ' earlier.
            If StartRow > 3 Then Return
            ' Only the first LU row at or after StartRow is drawn.
            Dim drs() As DataRow = _Data.Select("(RowIndex>=" & StartRow & ")AND(Nhom='LU')", "RowIndex")
            If drs.Length = 0 Then Return
            Dim dr As DataRow
            Dim ID As Integer
            Dim H As Integer, W As Integer
            Dim L As Integer, R As Rectangle

            'LU:
            dr = drs(0)
            ID = CInt(dr("RowIndex"))
            H = dr("Height")
            ' A negative stored height hides the row: nothing is drawn or recorded. Otherwise the
            ' default height is used.
            If H < 0 Then Return
            H = DefaultRowHeight
            Dim s As String = Converts.ToStr(dr("ChiPhiKhac"), "")
            If s <> "" Then
                Dim sz As SizeF = gr.MeasureString(s, mFonts.CellFont, New SizeF(500, 30))
                W = sz.Width + 8
                ' The extra-cost text sits right-aligned, ending at the left edge of the total
                ' column. Its width is the measured width plus 8 px padding.
                L = SheetView.ColLeft(ColIndex_TongCuoc, -1) - W
                R = New Rectangle(L + 3, T + 1, W - 3, H - 2)
                gr.DrawString(s, mFonts.CellFont, Brushes.Black, R, mStringFormats.StrFormatMiddleRight)
                R = New Rectangle(L, T, W, H)
            End If

            'Draw Header Cell:
            R = New Rectangle(-2, T, RowHeaderWidth + 4, H)
            ' The header shows the 1-based row number.
            gr.DrawString((ID + 1), mFonts.HeaderFont, Brushes.Black, R, mStringFormats.StrFormatBottomCenter)
            L = SheetView.ColLeft(ColIndex_TongCuoc, -1)
            R = New Rectangle(L, T + 1, MyBase.ColWidth(ColIndex_TongCuoc), H - 1)
            'Draw Chính:
            Dim Value As String = Converts.ToStr(dr("TongCuoc"), "")

            ' ID picks the display form: 3 and 13 as whole amounts, 4 as a percent, 5 as a plain
            ' factor.
            Select Case ID
                Case 3, 13
                    'Error cell for empty value:
                    If Converts.ToDbl(Value, 0) <= 0 Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, MyBase.ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, MyBase.ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    End If
                    gr.DrawRectangle(Pens.Black, New Rectangle(L, T, MyBase.ColWidth(ColIndex_TongCuoc), H - 3))
                    Value = Converts.FormatDouble(Converts.ToDbl(Value, 0), 0, False, True)
                    If Value <> "" Then gr.DrawString(Value, mFonts.CellFont, Brushes.Black, R, mStringFormats.StrFormatMiddleRight)
                Case 4
                    If Converts.ToDbl(Value, 0) <= 0 Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, MyBase.ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, MyBase.ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    End If
                    gr.DrawRectangle(Pens.Black, New Rectangle(L, T, MyBase.ColWidth(ColIndex_TongCuoc), H - 3))
                    ' A fraction is shown as a percent, e.g. 0.05 becomes "5%". Text already
                    ' ending in "%" is kept as typed.
                    If Value.EndsWith("%") = False Then Value = (100 * Converts.ToDbl(Value, 0)) & "%"
                    If Value <> "" Then gr.DrawString(Value, mFonts.CellFont, Brushes.Black, R, mStringFormats.StrFormatMiddleRight)
                Case 5
                    If Converts.ToDbl(Value, 0) <= 0 Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, MyBase.ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, MyBase.ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    End If
                    gr.DrawRectangle(Pens.Black, New Rectangle(L, T, MyBase.ColWidth(ColIndex_TongCuoc), H - 3))
                    Value = Converts.ToDbl(Value, 0)
                    ' The decimal point is swapped for AppMain.Derchar so the factor uses the
                    ' app's decimal character.
                    Value = Value.Replace(".", AppMain.Derchar)
                    If Value <> "" Then gr.DrawString(Value, mFonts.CellFont, Brushes.Black, R, mStringFormats.StrFormatMiddleRight)
            End Select
            'ADD and DRAW LINE:
            SheetView.RowAdd(ID, New Rectangle(0, T, RowHeaderWidth, H))
            SheetView.ReDrawRowHeaderCell(gr, ID, T, RowHeaderWidth, H)
            ' T advances so the next row is drawn below this one.
            If H > 0 Then T += H
            gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)

        End Sub

        Private Sub Draw_TieuDeCot(ByRef gr As Graphics, ByRef T As Integer)
            If StartRow > 4 Then Return
            Dim s As String
            Dim W As Integer, R As Rectangle
            Dim ID As Integer
            '=============================================================================
            Dim drs() As DataRow = _Data.Select("(Nhom='CH')AND(RowIndex>=" & StartRow & ")", "RowIndex")
            If drs.Length = 0 Then Return
            ID = CInt(drs(0)("RowIndex"))
            Dim H As Integer = 0

            '-----------------------------------------------
            H = DefaultRowHeight

            '------------------------------------------------------------------------
            For j As Integer = ColIndex_State To ColIndex_TongCuoc
                ' Only columns wider than 7 px count toward the title height.
                If ColWidths(j) > 7 Then
                    s = New Range(1, 1, Converts.ToStr(drs(0)(j), "")).Value
                    If s <> "" Then
                        ' The row grows to the tallest wrapped title but never drops below
                        ' DefaultRowHeight.
                        H = Math.Max(H, gr.MeasureString(s, mFonts.BaseFonts_BaseBold, New Size(MyBase.ColWidth(j), 100)).Height)
                    End If
                End If
            Next
            '------------------------------------------------------------------------
            W = RowHeaderWidth
            For j As Integer = StartColumn To ColIndex_TongCuoc
                If ColWidths(j) > 1 Then
                    s = New Range(1, 1, Converts.ToStr(drs(0)(j), "")).Value
                    If s <> "" Then
                        R = New Rectangle(W, T, MyBase.ColWidth(j), H)
                        gr.FillRectangle(AppMain.Brush_ColTitleBG, R)
                        gr.DrawRectangle(Pens.Black, R)
                        gr.DrawString(s, mFonts.BaseFonts_BaseBold, Brushes.Black, R, mStringFormats.StrFormatMiddleCenter)
                    End If
                End If
                ' W advances for every column, drawn or skipped, so later titles stay aligned with
                ' their columns.
                W += MyBase.ColWidth(j)
            Next
            ' The header strip is 5 px taller than the row.
            gr.FillRectangle(HeaderGridBrush, 0, T, RowHeaderWidth, H + 5)
            R = New Rectangle(-2, T, RowHeaderWidth + 4, H)
            gr.DrawString((ID + 1), mFonts.HeaderFont, Brushes.Black, R, mStringFormats.StrFormatBottomCenter)

            SheetView.RowAdd(ID, New Rectangle(0, T, RowHeaderWidth, H))
            SheetView.ReDrawRowHeaderCell(gr, ID, T, RowHeaderWidth, H)
            T += H
            ' The title row height is always stored in slot 4, whatever ID is.
            RowHeights(4) = H

        End Sub

    Public Property ViewDataRowCount As Integer
        Get
            Return _ViewDataRowCount
        End Get
        Set(value As Integer)
            _ViewDataRowCount = value
        End Set
    End Property

        Private Sub Pic_Main_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDoubleClick
            BeginEdit(False)
            ' The editor box takes the alignment of the cell being edited.
            txt_Focus.TextAlign = GetAlignment(RangeSelected.RowIndex, RangeSelected.ColumnIndex)
        End Sub

    Private Sub Pic_Main_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDown
        Try
            Dim selCell As MiraLio.WelroVan.Range
            If e.Button = Windows.Forms.MouseButtons.Right Then
                selCell = GetRange(e.Location, False)
                If (RangeSelected IsNot Nothing) Then
                    ' A right-click inside the current selection leaves it unchanged. A
                    ' right-click outside falls through and selects the clicked cell.
                    If RangeSelected.ContainsCell(selCell) = True Then Exit Sub
                End If
            End If

            ' Editing is ended before the selection moves.
            If _IsEditing = True Then EndEdit()
            ' The old selection outline is erased before RangeSelected is replaced.
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, False)

            If My.Computer.Keyboard.ShiftKeyDown = True Then
                RangeSelected = GetRange(StartSelectedCell, GetRange(e.Location, False))
            Else
                MouseDownPoint = e.Location
                StartSelectedCell = GetRange(e.Location, False)

                ' The cursor is only switched to the sizing cursor by MouseMove, within 3 px of a
                ' column's right edge. Checking it here means a resize starts only from such an
                ' edge.
                If e.Y < ColumnHeaderHeight AndAlso Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_VE_SIZEB Then
                    MouseMode = "Resize Column"
                    MouseDownColumn = MouseInColumnRight(e.Location)
                    MouseDownColumnLeft = Zendaria.WelroVan.GridFunctions.ColumnLeft(MouseDownColumn, ColWidths, RowHeaderWidth, StartColumn)
                    Exit Sub
                Else
                    '---Frist Range--------- 
                    RangeSelected = StartSelectedCell
                End If
            End If
            'Draw-------
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, False)
            ' Focus goes to the hidden text box so that keys reach txt_Focus_KeyDown.
            txt_Focus.Focus()

            Dim rowIDX As Integer = SheetView.GetRowIndexFromY(e.Y, -1)
            ' With no data rows, no selection change is reported.
            If _Data.Rows.Count > 0 Then
                DoRangeSelectionChanged()
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridCuocTC.Pic_Main_MouseDown", "", Nothing)
        End Try
    End Sub

    Private Sub Pic_Main_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseMove
        Try
            If MouseMode = "Resize Column" AndAlso e.Button = System.Windows.Forms.MouseButtons.Left Then
                Dim g As Graphics = Pic_Main.CreateGraphics
                ' FrontX > 0 means a guide line was drawn earlier; Refresh erases it before the
                ' new one.
                If FrontX > 0 Then Pic_Main.Refresh()
                ' The guide line is drawn only right of the dragged column's left edge.
                If e.X > MouseDownColumnLeft Then
                    FrontX = e.X
                    g.DrawLine(GridDotPen, e.X, 0, e.X, Pic_Main.Height - 1)
                End If
            Else
                If e.Y < ColumnHeaderHeight Then
                    If MouseInColumnRight(e.Location) >= 0 Then
                        If Pic_Main.Cursor <> Skins.Cursors.mCursors.Cursor_VE_SIZEB Then Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_VE_SIZEB
                    Else
                        If Pic_Main.Cursor <> Skins.Cursors.mCursors.Cursor_Down Then Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_Down
                    End If
                Else
                    If Pic_Main.Cursor <> Skins.Cursors.mCursors.Cursor_Cross Then Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_Cross
                    If e.Button = System.Windows.Forms.MouseButtons.Left Then
                        Dim RSTMP As MiraLio.WelroVan.Range = GetRange(StartSelectedCell, GetRange(e.Location, True))
                        If Not (RangeSelected Is Nothing) Then
                            ' A 1x1 range (row count + column count = 2) is reported as a column
                            ' letter plus a 1-based row. Larger ranges are reported as "3R x 2C".
                            If RSTMP.ColumnCount + RSTMP.RowCount = 2 Then
                                ' Rows 0 to 4 are never reported as a selection.
                                If RowCount > 0 AndAlso RangeSelected.RowIndex > 4 Then
                                    RaiseEvent RangeSelectionChanged(mMath.ABCHex(RangeSelected.ColumnIndex) & RangeSelected.RowIndex + 1, DataRow(RangeSelected.RowIndex), RangeSelected)
                                End If
                            Else
                                If RowCount > 0 AndAlso RangeSelected.RowIndex > 4 Then
                                    RaiseEvent RangeSelectionChanged(RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C", DataRow(RangeSelected.RowIndex), RangeSelected)
                                End If
                            End If
                        End If
                        If (Not (RangeSelected Is Nothing) AndAlso (RSTMP.RowIndex <> RangeSelected.RowIndex Or RSTMP.RowCount <> RangeSelected.RowCount Or RSTMP.ColumnIndex <> RangeSelected.ColumnIndex Or RSTMP.ColumnCount <> RangeSelected.ColumnCount)) Then
                            ' A range starting between row 5 and StartRow replaces the selection
                            ' without redrawing its outline. The Refresh below still runs.
                            If RSTMP.RowIndex > 4 And RSTMP.RowIndex < StartRow Then
                                RangeSelected = RSTMP
                            Else
                                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                                RangeSelected = RSTMP
                                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
                            End If
                            Pic_Main.Refresh()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridCuocTC.Pic_Main_MouseMove", "", Nothing)
        End Try
    End Sub

    Private Sub Pic_Main_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseUp
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                If MouseMode = "Resize Column" Then
                    ' New width is the old width plus the drag distance. For example, a width of
                    ' 80 with the button pressed at X=200 and released at X=230 gives 110. A drag
                    ' far enough left is held at 10 px, so the column never collapses.
                    Dim w As Integer = ColWidth(MouseDownColumn) + e.X - MouseDownPoint.X
                    If w <= 10 Then w = 10
                    ColWidths(MouseDownColumn) = w
                    SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
                    Draw(Nothing)
                    MouseMode = ""
                Else
                    ' A Shift-click selection is not reported here; MouseDown already reported it.
                    If My.Computer.Keyboard.ShiftKeyDown = False Then
                        If Not (RangeSelected Is Nothing) Then
                            RaiseEvent RangeSelectionChanged(mMath.ABCHex(RangeSelected.ColumnIndex) & RangeSelected.RowIndex + 1, DataRow(RangeSelected.RowIndex), RangeSelected)
                        End If
                    End If
                End If
            End If
            ' The mode is cleared for every button, so a resize never stays active after release.
            MouseMode = ""
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridCuocTC.Pic_Main_MouseUp", "", Nothing)
            ' The mode is also cleared on error, so a failed resize does not stick.
            MouseMode = ""
        End Try
    End Sub

    Private Sub Pic_Main_SizeChanged(sender As Object, e As System.EventArgs) Handles Pic_Main.SizeChanged
        _Draw(Nothing, False)
    End Sub

    Private Sub txt_Focus_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles txt_Focus.KeyDown
        Try

            Select Case e.KeyCode
                ' Each numeric code equals the Keys value beside it.
                Case 13, Keys.Enter
                    GotoCell_Down()
                    Exit Sub
                Case 40, Keys.Down
                    If My.Computer.Keyboard.CtrlKeyDown = True Then GotoCell_LastRow() Else GotoCell_Down()
                    Exit Sub
                Case 38, Keys.Up
                    If My.Computer.Keyboard.CtrlKeyDown = True Then GotoCell_FirstRow() Else GotoCell_Up()
                    Exit Sub
                Case 37, Keys.Left
                    If My.Computer.Keyboard.CtrlKeyDown Then GotoCell_FirstColumn() Else GotoCell_Left()
                    Exit Sub
                Case 39, Keys.Right
                    If My.Computer.Keyboard.CtrlKeyDown Then GotoCell_LastColumn() Else GotoCell_Right()
                    Exit Sub
                Case Keys.PageDown 'Page Down
                    ' VScrollMapIndexes maps a row to its scroll position and VScrollMap maps
                    ' back. This jumps one screen of rows, clamped to the last position. Setting
                    ' Value to its current value raises no ValueChanged, so the grid is redrawn
                    ' directly in that case.
                    Dim idxMax As Integer = Math.Min(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) + ViewDataRowCount, SheetView.VScrollMapLength - 1)
                    RangeSelected.RowIndex = SheetView.VScrollMap(idxMax)
                    If VScrollBar1.Value = idxMax Then
                        Draw(Nothing)
                    Else
                        VScrollBar1.Value = idxMax
                    End If
                    Exit Sub
                Case Keys.PageUp 'Page up
                    ' Same as Page Down, but clamped at scroll position 0.
                    Dim IdxMin As Integer = Math.Max(SheetView.VScrollMapIndexes(RangeSelected.RowIndex) - ViewDataRowCount, 0)
                    RangeSelected.RowIndex = SheetView.VScrollMap(IdxMin)
                    If VScrollBar1.Value = IdxMin Then
                        Draw(Nothing)
                    Else
                        VScrollBar1.Value = IdxMin
                    End If
                    Exit Sub
                Case Keys.Home
                    If My.Computer.Keyboard.CtrlKeyDown Then GotoCell_Home() Else GotoCell_FirstColumn()
                    Exit Sub
                Case Keys.End
                    If My.Computer.Keyboard.CtrlKeyDown Then GotoCell_End() Else GotoCell_LastColumn()
                    Exit Sub
                Case Keys.F2
                    ' SuppressKeyPress stops the key from also reaching txt_Focus as typed text.
                    e.SuppressKeyPress = True
                    BeginEdit(False)
                    Exit Sub
                Case Keys.F5
                    RefreshMe() : Exit Sub
                Case Keys.F9
                    e.SuppressKeyPress = True
                    ' Only Ctrl+F9 acts. Plain F9 is swallowed.
                    If e.Control = True Then
                        CopyCungDuongTuHMKhac(AppMain.HMIndex - 1)
                    End If
                    Exit Sub
                Case Keys.Escape
                    e.SuppressKeyPress = True
                    CancelEdit()
                    Exit Sub
                Case Keys.Delete 'Delete
                    ' While editing, Delete is left to the text box.
                    If _IsEditing = True Then Exit Sub
                    e.SuppressKeyPress = True
                    ClearSelection() : RefreshMe()
                    Exit Sub
                Case Keys.Insert 'Insert
                    e.SuppressKeyPress = True
                    Exit Sub
                Case Keys.F8
                    e.SuppressKeyPress = True
                    Exit Sub
                ' Without Ctrl, X, C, V, Z and Y fall through and start editing with that key
                ' typed.
                Case Keys.X
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        Cut() : RefreshMe()
                        Exit Sub
                    End If
                Case Keys.C
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        Copy()
                        Exit Sub
                    End If
                Case Keys.V
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        Paste() : RefreshMe()
                        Exit Sub
                    End If
                Case Keys.Z
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        If Undo(True) = True Then RefreshMe()
                        Exit Sub
                    End If
                Case Keys.Y
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        If _IsEditing Then Exit Sub
                        e.SuppressKeyPress = True
                        If Redo(True) = True Then RefreshMe()
                        Exit Sub
                    End If
                ' Modifier keys pressed alone never start an edit.
                Case Keys.ShiftKey, Keys.ControlKey, Keys.Shift, Keys.Control, Keys.Alt _
                    , Keys.CapsLock
                    Exit Sub
            End Select
            'BeginEdit
            If IsEditing = False Then
                ' Ctrl or Alt chords not handled above must not start an edit.
                If My.Computer.Keyboard.CtrlKeyDown Then Exit Sub
                If My.Computer.Keyboard.AltKeyDown Then Exit Sub
                ' Typing collapses a multi-cell selection to its first cell before editing begins.
                RangeSelected.RowCount = 1
                RangeSelected.ColumnCount = 1
                RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)
                BeginEdit(True)
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridCuocTC.KeyDown", "", Nothing)
        End Try
    End Sub

    Private Sub txt_Focus_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txt_Focus.KeyPress
        If txt_Focus.Tag = "Number" Then
            ' Control characters such as Backspace pass through unchanged.
            If e.KeyChar < Chr(32) Then Exit Sub
            If "0123456789.,".Contains(e.KeyChar) = False Then
                e.KeyChar = ""
                Exit Sub
            End If
            ' Either separator key enters AppMain.Derchar, so both '.' and ',' type the same
            ' decimal separator.
            If ".,".Contains(e.KeyChar) Then
                e.KeyChar = AppMain.Derchar
            End If
        End If
    End Sub

    Private Sub txt_Focus_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txt_Focus.MouseWheel
        Dim v As Integer = VScrollBar1.Value
        ' One wheel notch (Delta 120) moves 120 \ 40 = 3 positions, upward for a positive delta.
        ' The result is clamped to 0..Maximum.
        v -= e.Delta \ 40
        If v > VScrollBar1.Maximum Then
            v = VScrollBar1.Maximum
        ElseIf v < 0 Then
            v = 0
        End If
        VScrollBar1.Value = v
    End Sub

    Private Sub txt_Focus_TextChanged(sender As Object, e As System.EventArgs) Handles txt_Focus.TextChanged
        Try
            If _IsEditing = False OrElse RangeSelected Is Nothing OrElse RangeSelected.ColumnIndex < 0 Then Exit Sub
            With txt_Focus
                ' The editor width is the larger of the cell width - 1 and the text measured at up
                ' to 500 px plus 16 px of padding. It only grows, never shrinks.
                Dim w As Integer = Math.Max(RangeSelected.Width - 1, CInt(gr.MeasureString(.Text, .Font, New SizeF(500, RangeSelected.Height - 1), RangeSelected.StringFormat).Width + 16))
                If w > .Width Then 'auto size
                    .Width = w
                    ' Right-aligned text keeps the editor's right edge on the cell's right edge.
                    If .TextAlign = HorizontalAlignment.Right Then .Left = RangeSelected.Right - w
                End If
            End With
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cb_Focus_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cb_Focus.SelectedIndexChanged
        ' While this flag is set, selection changes in cb_Focus write nothing to the row.
        If Lock_cb_Focus_SelectedIndexChanged Then Exit Sub
        Try
            If cb_Focus.Visible = False Then Exit Sub
            If RangeSelected Is Nothing Then Exit Sub
            ' Rows 0 to 4 are never edited through the combo.
            If RangeSelected.RowIndex < 5 Then Exit Sub
            If RangeSelected.ColumnIndex <> ColIndex_BacHang AndAlso RangeSelected.ColumnIndex <> ColIndex_LoaiSong Then Exit Sub
            Dim r As System.Data.DataRow = DataRow(RangeSelected.RowIndex)
            If r Is Nothing Then Exit Sub
            Dim s As String = cb_Focus.Text
            ' The chosen text is stored first, so the reads below see the new value.
            r(RangeSelected.ColumnIndex) = s
            Dim mavt As String = MiraLio.Converts.GetCellValue(r, ColIndex_MSVT, "", False)
            Dim tenvt As String = MiraLio.Converts.GetCellValue(r, ColIndex_TenVT, "", False)
            Dim dvT As String = MiraLio.Converts.GetCellValue(r, ColIndex_DVTinh, "", False)
            Select Case RangeSelected.ColumnIndex
                Case ColIndex_BacHang
                    ' The class is priced by the table; nothing else on the row follows it.
                Case ColIndex_LoaiSong
                    If LoaiSongs IsNot Nothing AndAlso LoaiSongs.ContainsKey(s) Then
                        ' Entries are tab-separated and the coefficient is the second field. A
                        ' comma is turned into a dot before conversion, so " 1,15" is read as
                        ' 1.15. With no second field the old coefficient is kept.
                        Dim sp() As String = Split(LoaiSongs(s), vbTab)
                        If sp.Length > 1 Then r(ColIndex_HSLoaiSong) = BrameNix.Converts.ToDbl(sp(1).Trim.Replace(",", "."), 0)
                    End If
            End Select
            ' Recalculation runs after every accepted change, even if no coefficient was updated.
            CalcAll()
            Draw(Nothing)
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridCuocTCQN.cb_Focus_SelectedIndexChanged", "", Nothing)
        End Try
    End Sub

    Private Function MouseInColumnRight(ByVal p As System.Drawing.Point) As Integer
        ' Edges are only detected in the column header band and right of the row header.
        If p.Y > ColumnHeaderHeight Then Return -1 'Excell hidden
        If p.X < RowHeaderWidth Then Return -1 'Excell hidden
        Dim Left As Integer = RowHeaderWidth
        For j As Integer = StartColumn To ColIndex_MoreInfo
            Left += ColWidth(j)
            ' Left is RowHeaderWidth plus the widths of StartColumn..j, i.e. the right edge of
            ' column j. A point within 3 px of that edge counts as being on it.
            If Math.Abs(Left - p.X) < 3 Then
                Return j
            End If
        Next
        Return -1
    End Function

        Public ReadOnly Property IsEditing As Boolean
            Get
                Return _IsEditing
            End Get
        End Property

        ''' <summary>
        ''' With no selection every cell counts as read-only, whatever the arguments. Rows 0 to 2
        ''' and row 4 are editable in every column. Row 3 is editable only in ChiPhiKhac and
        ''' TongCuoc.
        ''' </summary>
        Friend Function IsReadOnlyCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Boolean
            Try
                If Me.RangeSelected Is Nothing Then Return True
                If RowIndex < 0 Then Return True
                If RowIndex <= 2 Then Return False

                If RowIndex = 3 Then
                    If ColumnIndex = ColIndex_ChiPhiKhac Then Return False
                    If ColumnIndex = ColIndex_TongCuoc Then Return False
                    Return True
                End If

                If RowIndex = 4 Then Return False

                Select Case ColumnIndex
                    ' Below row 4, these columns are editable only while the row's STT is empty.
                    ' The columns in the next case are always editable, and all others are
                    ' read-only.
                    Case ColIndex_BacHang, ColIndex_KLDonVi, ColIndex_NguonMua, ColIndex_ChiPhiKhac
                        Return (BrameNix.Converts.ToStr(Me.DataRow(RowIndex).Item("STT"), "") = "")
                    Case ColIndex_LoaiSong, ColIndex_HSLoaiSong, ColIndex_CuLy
                        Return False
                    Case Else
                        Return True
                End Select
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "GridCuocTC.IsReadOnlyCell")
                ' If the check fails, the cell is treated as read-only so no edit starts.
                Return True
            End Try
        End Function

        Private Function BeginEdit(Optional ByVal EmptyCellValue As Boolean = False) As Boolean
            Dim CellValue, Typ As String
            Dim R1 As Range
            Dim DR As DataRow

            Try
                If (RangeSelected Is Nothing) Then Return False
                If (RangeSelected.RowIndex < 0) Then Return False
                If (RangeSelected.ColumnIndex < 0) Then Return False
                If (RangeSelected.Lock) Then Return False
                If Me.IsReadOnlyCell(RangeSelected.RowIndex, RangeSelected.ColumnIndex) Then Return False

                DR = Me.DataRow(RangeSelected.RowIndex)
                If DR Is Nothing Then Return False
                'Lấy TypeRow trên bảng liệt kê
                Typ = BrameNix.Converts.ToStr(DR.Item("Nhom"), "")
                R1 = New Range(-1, -1, 0, 0)

                With txt_Focus
                    .BackColor = Color.White
                    .Font = mFonts.BaseFonts_Base
                    .Text = ""
                    .Tag = ""

                    Select Case RangeSelected.ColumnIndex
                        Case ColIndex_KLDonVi, ColIndex_HSLoaiSong, ColIndex_CuLy, ColIndex_ChiPhiKhac
                            ' Only data rows below row 4 are marked as number input.
                            If RangeSelected.RowIndex > 4 Then .Tag = "Number"
                    End Select

                    If (EmptyCellValue = False) Then
                        ' A TH row keeps its text encoded in STT, and the editor shows the decoded
                        ' value with that cell's own alignment and font.
                        If Typ = "TH" Then
                            CellValue = BrameNix.Converts.ToStr(DR.Item("STT"), "")
                            R1.FromStr(1, 1, CellValue)
                            CellValue = R1.Value
                            .Text = CellValue
                            .TextAlign = R1.Alignment
                            .Font = R1.Font
                        ElseIf Typ = "LU" Then
                            'LU
                            CellValue = BrameNix.Converts.ToStr(DR.Item(RangeSelected.ColumnIndex), "")
                            If (RangeSelected.ColumnIndex = ColIndex_ChiPhiKhac) Then
                                .Text = CellValue
                                .TextAlign = R1.Right
                                .Font = MiraLio.mFonts.CellFont
                            ElseIf (RangeSelected.ColumnIndex = ColIndex_TongCuoc) Then
                                Select Case RangeSelected.RowIndex
                                    Case 3
                                        CellValue = BrameNix.Converts.ToDbl(CellValue)
                                        ' The "." is turned into AppMain.Derchar so the number
                                        ' reads with the decimal character the app uses.
                                        CellValue = CellValue.Replace(".", AppMain.Derchar)
                                        .Text = CellValue
                                    Case 4
                                        ' Row 4 holds a fraction shown as a percent: 0.1 appears
                                        ' as "10%". Text that already ends in "%" is shown as it
                                        ' is.
                                        If Not CellValue.EndsWith("%") Then CellValue = 100 * BrameNix.Converts.ToDbl(CellValue) & "%"
                                        .Text = CellValue
                                    Case 5
                                        CellValue = BrameNix.Converts.ToDbl(CellValue)
                                        CellValue = CellValue.Replace(".", AppMain.Derchar)
                                        .Text = CellValue
                                End Select
                                .TextAlign = R1.Right
                                .Font = MiraLio.mFonts.CellFont
                                .BackColor = AppMain.EnableCellColor
                            End If
                        ElseIf Typ = "CH" Then
                            'tiêu đề cột
                            CellValue = BrameNix.Converts.ToStr(DR.Item(RangeSelected.ColumnIndex), "")
                            R1.FromStr(1, 1, CellValue)
                            CellValue = R1.Value
                            .Text = CellValue
                            .TextAlign = HorizontalAlignment.Center
                            .Font = MiraLio.mFonts.BaseFonts_11Bold
                            .BackColor = AppMain.ColumnTitleBackColor
                        Else
                            ' Các dòng còn lại.
                            .BackColor = RangeSelected.BackColor
                            .ForeColor = Color.Black

                            If (EmptyCellValue = False) Then
                                Dim Value As Object = BrameNix.Converts.ToStr(Me.DataRow(RangeSelected.RowIndex).Item(RangeSelected.ColumnIndex), "")
                                If (Value Is Nothing) Then Value = ""
                                Select Case RangeSelected.ColumnIndex
                                    Case ColIndex_KLDonVi, ColIndex_HSLoaiSong, ColIndex_CuLy, ColIndex_ChiPhiKhac
                                        Value = BrameNix.Converts.ToStr(BrameNix.Converts.ToDbl(Value, 0), "")
                                        Value = Value.ToString.Replace(".", AppMain.Derchar)
                                End Select
                                .Text = Value
                            End If
                        End If
                    End If
                    .Left = Me.RangeSelected.Left + 1
                    .Top = Me.RangeSelected.Top + 1
                    ' The editor for LU ChiPhiKhac spans from the left of TongCuoc across the
                    ' columns from TongCuoc to ChiPhiKhac, not just the selected cell.
                    If Typ = "LU" And RangeSelected.ColumnIndex = ColIndex_ChiPhiKhac Then
                        .Left = SheetView.ColLeft(ColIndex_TongCuoc, -1)
                        .Width = SheetView.ColsWidth(ColIndex_TongCuoc, ColIndex_ChiPhiKhac, 0)
                    Else
                        .Width = Me.RangeSelected.Width - 1
                    End If
                    .Height = Me.RangeSelected.Height - 1
                    If .Text <> "" Then
                        ' The caret goes to the end so typing adds to the value and does not
                        ' replace it.
                        .SelectionStart = .Text.Length
                        .SelectionLength = 0
                    End If
                    ' EndEdit compares against this text to tell whether anything changed.
                    BeginEditValue = .Text
                End With
                _IsEditing = True
                Return True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "GridCuocTC.BeginEdit")
                Return False
            End Try
        End Function

        Private Function CancelEdit() As Boolean
            ' The textbox is moved just left of the grid rather than hidden. The function always
            ' returns False.
            txt_Focus.Left = 0 - txt_Focus.Width - 3
            _IsEditing = False
            txt_Focus.Text = ""
        End Function

        ''' <summary>
        ''' Chuyển dữ liệu nhập từ TextBox sang dữ liệu đưa vào phần tử dữ liệu
        ''' </summary>
        ''' <param name="txt">TextBox</param>
        ''' <param name="Range">Vùng dẽ (Ô hiện hành)</param>
        ''' <returns>Giá trị chuyển đổi</returns>
        ''' <remarks></remarks>
        Private Function GetCellValueFromText(ByVal txt As String, ByVal Range As Range) As Object
            If (Range Is Nothing) Then Return Nothing
            If (Range.RowIndex < 0) Then Return Nothing

            ' Rows 0 to 2 and row 4 store text as typed. Row 3 parses only TongCuoc as a number.
            If Range.RowIndex <= 2 Then
                Return txt
            ElseIf Range.RowIndex = 3 Then
                If Range.ColumnIndex = ColIndex_TongCuoc Then
                    Return BrameNix.Converts.FormatedNumberToDbl(txt, 0)
                Else
                    Return txt
                End If
            ElseIf Range.RowIndex <= 4 Then
                Return txt
            Else
                Select Case Range.ColumnIndex
                    Case ColIndex_KLDonVi, ColIndex_HSLoaiSong, ColIndex_CuLy, ColIndex_CuLyQuyDoi, ColIndex_TongCuLy, ColIndex_GiaCuoc, ColIndex_ChiPhiKhac
                        ' In data rows, empty numeric input is stored as 0, and text that cannot
                        ' be parsed also gives 0.
                        If txt = "" Then
                            Return 0
                        Else
                            Return BrameNix.Converts.FormatedNumberToDbl(txt, 0)
                        End If
                    Case Else
                        Return txt
                End Select
            End If
        End Function

        Private Function EndEdit() As Boolean
            Dim DR As DataRow
            Dim Value As Object
            Dim R1 As Range
            Dim _CellValue As String

            If (_IsEditing = False) Then Return False
            Try
                'Đưa txt ra khỏi lưới và cất đi.
                txt_Focus.Left = 0 - txt_Focus.Width - 3
                _IsEditing = False
                ' Unchanged text writes nothing and adds no undo entry.
                If Me.BeginEditValue = Me.txt_Focus.Text Then
                    Me.CancelEdit()
                    Return False
                End If

                DR = Me.DataRow(RangeSelected.RowIndex)
                If (DR Is Nothing) Then Return False

                'Khai báo 1 range nhỏ hơn giá trị WorkRange 1 chút
                R1 = New Range(-1, -1, 0, 0)
                Value = Me.GetCellValueFromText(Me.txt_Focus.Text, Me.RangeSelected)

                Dim UnReDoItem As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing
                'Lưu dữ liệu chưa đổi để khi undo:
                UnReDoItem = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data), Nothing, Nothing)

                With DR
                    ' Rows 0 to 2 keep their text inside the STT value, which FromStr decodes and
                    ' ToStrX encodes again, so only the value changes and the rest of the cell
                    ' string is kept.
                    If (RangeSelected.RowIndex <= 2) Then
                        _CellValue = BrameNix.Converts.ToStr(.Item("STT"), "")
                        R1.FromStr(1, 1, _CellValue)
                        R1.Value = Value
                        .Item("STT") = R1.ToStrX()
                    Else
                        ' A value typed into a multi-column selection is stored with sp_iCell and
                        ' the column count appended after it. For example, 3 columns give the
                        ' text, then sp_iCell, then 3.
                        If (RangeSelected.ColumnCount > 1) Then Value = BrameNix.Converts.ToStr(Value, "") & BrameNix.ConstDefinition.sp_iCell & RangeSelected.ColumnCount
                        .Item(RangeSelected.ColumnIndex) = Value
                    End If
                End With

                ' The three TongCuoc cells in rows 3, 4 and 5 feed these fields, which are set
                ' before CalcAll so the recalculation uses the new values.
                If RangeSelected.ColumnIndex = ColIndex_TongCuoc Then
                    Select Case RangeSelected.RowIndex
                        Case 3
                            LuongNCBocXep = BrameNix.Converts.ToDbl(Value)
                        Case 4
                            ThueVAT = BrameNix.Converts.ToDbl(Value)
                        Case 5
                            HSDieuChinhGiaCuoc = BrameNix.Converts.ToDbl(Value)
                    End Select
                End If
                Call CalcAll()
                ' AcceptChanges comes after CalcAll so the computed values are committed together
                ' with the edit. The after snapshot is taken only once both are done.
                _Data.AcceptChanges()
                Call Draw()
                'Lưu lại UnReDoItem: 
                Me._UnRedo.Store(UnReDoItem, MiraLio.EtaDataTable.mDataTable.Clone(_Data))
                Return True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "GridCuocTC.EndEdit")
                Return False
            Finally
                AppMain.DA.Changed = True
                txt_Focus.Text = ""
            End Try
        End Function

        Private Function GetAlignment(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As HorizontalAlignment
            ' The fixed rows at the top use row-based alignment, and only data rows below row 4
            ' align by column.
            If RowIndex <= 2 Then Return HorizontalAlignment.Center
            If RowIndex = 3 Then Return HorizontalAlignment.Right
            If RowIndex = 4 Then Return HorizontalAlignment.Center

            Select Case ColumnIndex
                Case Me.ColIndex_State, ColIndex_MSVT, ColIndex_TenVT, ColIndex_BacHang, ColIndex_NguonMua, ColIndex_LoaiSong
                    Return HorizontalAlignment.Left
                Case ColIndex_ChiPhiKhac, ColIndex_TongCuoc
                    Return HorizontalAlignment.Right
                Case Else
                    Return HorizontalAlignment.Center
            End Select
        End Function

        Public Sub Cut()
            Try
                Dim UnReDoItem As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing
                'Lưu dữ liệu chưa đổi để khi undo:
                UnReDoItem = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data), Nothing, Nothing)

                Me.Copy()
                Me.ClearSelection()

                'Lưu lại UnReDoItem: 
                Me._UnRedo.Store(UnReDoItem, MiraLio.EtaDataTable.mDataTable.Clone(_Data))
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocOto_89.Cut")
            End Try
        End Sub

        Public Sub Copy()
            Dim DR As DataRow
            Dim Value As String
            Try
                If Me.RangeSelected Is Nothing Then Exit Sub

                ' Only a single cell in row 1 is copied. Any other selection leaves the clipboard
                ' as it is.
                If Me.RangeSelected.RowIndex <> 1 Then Exit Sub
                If Me.RangeSelected.ColumnCount <> 1 Then Exit Sub

                DR = Me.DataRow(Me.RangeSelected.RowIndex)
                If DR Is Nothing Then Exit Sub

                Value = MiraLio.Converts.GetCellValue(DR, Me.RangeSelected.ColumnIndex)
                ' An empty cell clears the clipboard, so a later paste does not bring back older
                ' text.
                If (Value = "") Then
                    Clipboard.Clear()
                Else
                    Clipboard.SetText(Value)
                End If
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "GridCuocOto.Copy")
            End Try
        End Sub

        Public Sub Paste()
            Dim DR As DataRow
            Dim Value As String
            Try
                If Me.RangeSelected Is Nothing Then Exit Sub

                ' Paste follows the same rule as Copy: a single cell in row 1 only.
                If Me.RangeSelected.RowIndex <> 1 Then Exit Sub
                If Me.RangeSelected.ColumnCount <> 1 Then Exit Sub

                DR = Me.DataRow(Me.RangeSelected.RowIndex)
                If DR Is Nothing Then Exit Sub

                Value = BrameNix.Converts.ToStr(Clipboard.GetText(), "")
                ' Empty clipboard text changes nothing and adds no undo entry.
                If Value = "" Then Exit Sub

                Dim UnReDoItem As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing
                'Lưu dữ liệu chưa đổi để khi undo:
                UnReDoItem = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data), Nothing, Nothing)

                'Set nội dung của ô đầu tiên.
                DR(RangeSelected.ColumnIndex) = Value

                'Lưu lại UnReDoItem: 
                Me._UnRedo.Store(UnReDoItem, MiraLio.EtaDataTable.mDataTable.Clone(_Data))
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocOto_89.Paste")
            End Try
        End Sub

        Public Sub ClearSelection()
            Dim ir, ic As Integer
            Try
                If Me.RangeSelected Is Nothing Then Exit Sub

                Dim UnReDoItem As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing

                'Lưu dữ liệu chưa đổi để khi undo:
                UnReDoItem = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data), Nothing, Nothing)

                For ir = RangeSelected.RowIndex To RangeSelected.RowIndex + RangeSelected.RowCount - 1
                    For ic = RangeSelected.ColumnIndex To RangeSelected.ColumnIndex + RangeSelected.ColumnCount - 1
                        ' Read-only cells in the selection are skipped. The undo entry is stored
                        ' even when nothing was cleared.
                        If Me.IsReadOnlyCell(ir, ic) = False Then ClearCell(ir, ic)
                    Next
                Next

                'Lưu lại UnReDoItem: 
                Me._UnRedo.Store(UnReDoItem, MiraLio.EtaDataTable.mDataTable.Clone(_Data))
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "GridCuocTC.ClearSelection")
            End Try
        End Sub

        Friend Sub ShowHideRows(ByVal RowIndex1 As Integer, ByVal RowIndex2 As Integer, ByVal IsHide As Boolean)

            Dim whereClause As String
            Dim DrArr() As DataRow
            Dim i As Integer
            Dim UnReDoItem As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing

            Try
                ' A negative start is clamped to 0, but a negative end stops the call. The bounds
                ' may come in either order and both are inclusive.
                If RowIndex1 < 0 Then RowIndex1 = 0
                If RowIndex2 < 0 Then Exit Sub

                whereClause = "(RowIndex>=" & RowIndex1 & ")AND(RowIndex<=" & RowIndex2 & ")"
                If RowIndex1 > RowIndex2 Then whereClause = "(RowIndex>=" & RowIndex2 & ")AND(RowIndex<=" & RowIndex1 & ")"

                If _Data Is Nothing Then Exit Sub
                DrArr = _Data.Select(whereClause)
                If DrArr Is Nothing Then Exit Sub
                ' If no rows match, nothing changes and no undo entry is stored.
                If DrArr.Length = 0 Then Exit Sub

                'Lưu dữ liệu chưa đổi để khi undo:
                UnReDoItem = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data), Nothing, Nothing)

                For i = 0 To DrArr.Length - 1
                    ' Height -1 is written for hide and 0 for show.
                    DrArr(i).Item("Height") = IIf(IsHide, -1, 0)
                Next

                DrArr = Nothing
                _Data.AcceptChanges()
                'Lưu lại UnReDoItem: 
                Me._UnRedo.Store(UnReDoItem, MiraLio.EtaDataTable.mDataTable.Clone(_Data))
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "GridCuocTC.ShowHideRows")
            End Try
        End Sub

        Private Function _Draw(Optional ByRef igr As Graphics = Nothing, Optional isPrintPreview As Boolean = False) As Boolean
            Dim i As Integer
            Dim Y As Integer
            Dim T As Integer
            Dim L As Integer
            Dim rec As Rectangle

            If Not AppMain.StartUpOK Then Return False
            Try
                If (Pic_Main Is Nothing) Then Return False
                PicSize = Pic_Main.Size

                ' The picture must be taller than the column header, or there is nowhere to draw
                ' rows.
                If (PicSize.Width < 1) Or (PicSize.Height <= Me.ColumnHeaderHeight) Then Return False

                bmp = New Bitmap(Pic_Main.Width, Pic_Main.Height)
                If (igr Is Nothing) Then
                    gr = Graphics.FromImage(bmp)
                Else
                    gr = igr
                End If

ChuanBi:
                gr.Clear(Color.White)
                Me.SheetView.RowClear()

                gr.TextContrast = 10
                GridRec.Width = Zendaria.WelroVan.GridFunctions.ColumnRight(ColIndex_MoreInfo, Me.ColWidths, Me.RowHeaderWidth, Me.StartColumn) - Me.RowHeaderWidth
                ' L is reset on every pass so the column lines start after the header width in use
                ' on that pass.
                L = Me.RowHeaderWidth
                GridRec = New Rectangle(Me.RowHeaderWidth, Y, Me.GridRec.Width, 333)
                Me.SheetView.SetColumns(Me.ColWidths, Me.RowHeaderWidth, Me.StartColumn)

                DrawHeaders()
                Y = Me.ColumnHeaderHeight
                ' The headers are drawn before this check, so an empty sheet still shows them.
                If (_Data Is Nothing) Then Return False
                Call Draw_TieuDeBang(gr, Y)
                Call Draw_LU(gr, Y)
                Call Draw_TieuDeCot(gr, Y)

                Call DrawData(gr, Y)

                Dim RowIndex As Integer = (Me.StartRow + ViewDataRowCount) - 1
                If RowIndex + 1 < 1000 Then
                    ' After the data is drawn, the header is sized to fit the last shown row
                    ' number. If the width changes, the whole grid is drawn again from ChuanBi so
                    ' columns shift with it. The second pass finds the width already set and goes
                    ' on to ve_luoi, so the loop ends. For example, StartRow 995 with 10 rows
                    ' shown gives 1005, which is below 10000, so the width becomes 34.
                    If RowHeaderWidth = 27 Then GoTo ve_luoi
                    RowHeaderWidth = 27
                    Me.SheetView.RowHeaderWidth = RowHeaderWidth
                ElseIf RowIndex + 1 < 10000 Then
                    If RowHeaderWidth = 34 Then GoTo ve_luoi
                    RowHeaderWidth = 34
                    Me.SheetView.RowHeaderWidth = RowHeaderWidth
                ElseIf RowIndex + 1 < 100000 Then
                    If RowHeaderWidth = 40 Then GoTo ve_luoi
                    RowHeaderWidth = 40
                    Me.SheetView.RowHeaderWidth = RowHeaderWidth
                ElseIf RowIndex + 1 < 1000000 Then
                    If RowHeaderWidth = 47 Then GoTo ve_luoi
                    RowHeaderWidth = 47
                    Me.SheetView.RowHeaderWidth = RowHeaderWidth
                ElseIf RowIndex + 1 < 10000000 Then
                    If RowHeaderWidth = 54 Then GoTo ve_luoi
                    RowHeaderWidth = 54
                    Me.SheetView.RowHeaderWidth = RowHeaderWidth
                Else
                    GoTo ve_luoi
                End If
                GoTo ChuanBi

ve_luoi:
                gr.DrawLine(Me.GridPen, Me.GridRec.Left + 1, Y, Me.GridRec.Right, Y)

                For i = 0 To ColWidths.Length - 1
                    If (i >= Me.StartColumn) AndAlso (Me.ColWidths(i) > 0) Then
                        L += Me.ColWidth(i)
                        gr.DrawLine(Me.HeaderGridPen, L, 1, L, Me.ColumnHeaderHeight - 1)
                        rec = New Rectangle(L - Me.ColWidth(i), 0, Me.ColWidth(i), Me.ColumnHeaderHeight)
                        gr.DrawString(mMath.ABCHex(i), MiraLio.mFonts.HeaderFont, Brushes.Black, rec, MiraLio.mStringFormats.StrFormatMiddleCenter)
                        LastVisibleColumn = i
                        ' LastVisibleColumn is the last column of non-zero width from StartColumn
                        ' on. LastViewColumn is the last one whose right edge falls inside the
                        ' bitmap.
                        If (L < bmp.Width) Then LastViewColumn = i
                    End If
                Next

                Pic_Main.Image = bmp
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "GridGiaVL.Draw")
                Return False
            Finally
                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow)
                If RangeSelected IsNot Nothing Then
                    If _IsEditing AndAlso txt_Focus IsNot Nothing Then
                        txt_Focus.Location = RangeSelected.Location
                        txt_Focus.Size = RangeSelected.Size
                    End If
                    If cb_Focus IsNot Nothing AndAlso cb_Focus.Visible Then
                        cb_Focus.Location = RangeSelected.Location
                        cb_Focus.Size = RangeSelected.Size
                    End If
                End If
                RefreshScrollMap()
            End Try
        End Function

        Private Sub DrawData(ByRef gr As Graphics, ByRef T As Integer)
            Dim i As Integer
            Dim RowCount As Integer
            Dim DrArr() As DataRow
            Dim RowHeaderRect As Rectangle
            Dim DR As DataRow

            If (Me.RowCount <= 0) Then Exit Sub
            ' Rows of groups TH, LU and CH are left out here. The remaining rows are drawn in
            ' RowIndex order starting from StartRow.
            DrArr = _Data.Select("(RowIndex>=" & StartRow & ")AND(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
            If (DrArr Is Nothing) Then Exit Sub
            RowCount = DrArr.Length
            If (RowCount = 0) Then Exit Sub
            RowHeaderRect = New Rectangle(0, 0, Me.RowHeaderWidth, 0)
            For i = 0 To RowCount - 1
                ' T is passed by reference and moves down by each row's height.
                Call Me.DrawDataRow(gr, DrArr(i), T)   'Vẽ Data trong Me.GridRec. Cập nhật vào T
                ' The row that crosses the bottom edge is still counted in ViewDataRowCount, so
                ' the count includes a partly shown last row.
                If (T >= Me.Pic_Main.Height) Then
                    Me.ViewDataRowCount = i + 1
                    Exit For
                Else
                    Me.ViewDataRowCount = i + 1
                End If
            Next

            ' This closes the grid at the final T, just under the last row drawn.
            gr.DrawLine(Pens.Black, Me.RowHeaderWidth, T, Me.GridRec.Right, T)
        End Sub

        Private Sub DrawHeaders()
            Dim rec As Rectangle

            rec = New Rectangle(0, 0, Me.PicSize.Width, Me.ColumnHeaderHeight)
            gr.FillRectangle(New SolidBrush(Me.HeaderBackColor), rec)
            gr.DrawRectangle(Me.HeaderGridPen, rec)

            rec = New Rectangle(0, 0, Me.RowHeaderWidth, Me.PicSize.Height)
            gr.FillRectangle(New SolidBrush(Me.HeaderBackColor), rec)
            gr.DrawRectangle(Me.HeaderGridPen, rec)

            gr.DrawLine(Me.HeaderGridPen, 1, Me.ColumnHeaderHeight, Me.RowHeaderWidth - 1, Me.ColumnHeaderHeight)
        End Sub

        Public ReadOnly Property ColumnCount() As Integer
            Get
                If _Data Is Nothing Then
                    Return 0
                Else
                    Return _Data.Columns.Count
                End If
            End Get
        End Property

    Private Sub chk_AnVTKoTinhCuoc_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chk_AnVTKoTinhCuoc.CheckedChanged
        ' Checkbox changes made before loading and start-up finish are ignored.
        If MeLoadOK = False Then Exit Sub
        If AppMain.StartUpOK = False Then Exit Sub
        If _Data Is Nothing Then Exit Sub
        Try
            ' The setting is saved before applying it. The grid is redrawn only when
            ' ShowHideVatTuKhongTinhCuoc reports a change.
            _Infos.Item("AnVTKoTinhCuoc", "", True) = chk_AnVTKoTinhCuoc.Checked
            If ShowHideVatTuKhongTinhCuoc(chk_AnVTKoTinhCuoc.Checked) Then
                RefreshScrollMap()
                Draw(Nothing)
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridCuocTC.chk_AnVTKoTinhCuoc_CheckedChanged", "", Nothing)
        End Try
    End Sub

        Private Property LuongNCBocXep As Double
            Get
                ' With no _Infos the wage reads 0. Setting it creates _Infos.
                If _Infos Is Nothing Then Return 0
                Return Converts.ToDbl(_Infos.Item("LuongNCBocXep", 0, False), 0)
            End Get
            Set(ByVal value As Double)
                If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
                _Infos.Item("LuongNCBocXep", "", True) = value
            End Set
        End Property

        Private Property HSDieuChinhGiaCuoc As Double
            Get
                'Dựa vào _Infos hơn là gọi từ methods để tăng tứoc độ
                If _Infos Is Nothing Then Return 1
                Return Converts.ToDbl(_Infos.Item("HSDieuChinhGiaCuoc", 1, True), 1)
            End Get
            Set(ByVal value As Double)
                If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
                _Infos.Item("HSDieuChinhGiaCuoc", "", True) = value
            End Set
        End Property

        Private Property ThueVAT As Double
            Get
                'Dựa vào _Infos hơn là gọi từ methods để tăng tứoc độ
                If _Infos Is Nothing Then Return 0
                Return Converts.ToDbl(_Infos.Item("ThueVAT", 0, True), 0)
            End Get
            Set(ByVal value As Double)
                If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
                _Infos.Item("ThueVAT", "", True) = value
            End Set
        End Property

        Friend Property PPNoiSuy() As PPNoiSuyEnum
            Get
                ' A stored value ending in "can_duoi" or "can_tren" selects that method. Anything
                ' else, or no value, gives linear interpolation.
                If _Infos Is Nothing Then Return PPNoiSuyEnum.TuyenTinh
                If _Infos.Count = 0 Then Return PPNoiSuyEnum.TuyenTinh
                If Not _Infos.ContainsKey("PPNoiSuy") Then Return PPNoiSuyEnum.TuyenTinh
                Dim TempStr As String = _Infos.Item("PPNoiSuy", "", True)
                If TempStr.ToLower.EndsWith("can_duoi") Then Return PPNoiSuyEnum.Can_Duoi
                If TempStr.ToLower.EndsWith("can_tren") Then Return PPNoiSuyEnum.Can_Tren
                Return PPNoiSuyEnum.TuyenTinh
            End Get
            Set(ByVal value As PPNoiSuyEnum)
                If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
                If _Infos.ContainsKey("PPNoiSuy") Then
                    _Infos.Item("PPNoiSuy", "", True) = value.ToString
                Else
                    _Infos.Add("PPNoiSuy", value.ToString)
                End If
            End Set
        End Property


    Private Sub GotoCell_Home()
        Try
            If Me._IsEditing Then Me.EndEdit()
            Me.RangeSelected.RowIndex = 0 : Me.RangeSelected.ColumnIndex = Me.ColIndex_State : Me.RangeSelected.RowCount = 1 : Me.RangeSelected.ColumnCount = 1
            Me.StartRow = 0 : Me.StartColumn = Me.ColIndex_State
            Me.Lock_VScrollBar1_ValueChanged = True : Me.VScrollBar1.Value = 0 : Me.Lock_VScrollBar1_ValueChanged = False
            Me.Lock_HScrollBar1_ValueChanged = True : Me.HScrollBar1.Value = 0 : Me.Lock_HScrollBar1_ValueChanged = False
            Me.DoRangeSelectionChanged()
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Home", "", Nothing)
        End Try
    End Sub

    Private Sub GotoCell_End()
        Try
            If Me._IsEditing Then Me.EndEdit()
            Me.RangeSelected.RowIndex = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 1)
            Me.RangeSelected.ColumnIndex = Me.LastVisibleColumn
            Me.RangeSelected.RowCount = 1 : Me.RangeSelected.ColumnCount = 1
            ' This needs at least three entries in each scroll map, so the last rows and columns
            ' are placed in view. With shorter maps the index is negative, and the exception goes
            ' to the Catch.
            Me.StartRow = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 3) : Me.StartColumn = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapLength - 3)
            Me.Lock_VScrollBar1_ValueChanged = True : Me.VScrollBar1.Value = Me.SheetView.VScrollMapLength - 3 : Me.Lock_VScrollBar1_ValueChanged = False
            Me.Lock_HScrollBar1_ValueChanged = True : Me.HScrollBar1.Value = Me.SheetView.HScrollMapIndexes(Me.StartColumn) : Me.Lock_HScrollBar1_ValueChanged = False
            Me.DoRangeSelectionChanged()
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_End", "", Nothing)
        End Try
    End Sub

    Private Sub GotoCell_FirstRow()
        Try
            If Me._IsEditing Then Me.EndEdit()
            Me.RangeSelected.RowIndex = 0 : Me.StartRow = 0
            Me.RangeSelected.RowCount = 1 : Me.RangeSelected.ColumnCount = 1
            Me.Lock_VScrollBar1_ValueChanged = True : Me.VScrollBar1.Value = 0 : Me.Lock_VScrollBar1_ValueChanged = False
            Me.DoRangeSelectionChanged()
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_FirstRow", "", Nothing)
        End Try
    End Sub

    Private Sub GotoCell_LastRow()
        Try
            If Me._IsEditing Then Me.EndEdit()
            Me.RangeSelected.RowIndex = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 1)
            Me.RangeSelected.RowCount = 1 : Me.RangeSelected.ColumnCount = 1
            Me.StartRow = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 3)
            Me.Lock_VScrollBar1_ValueChanged = True : Me.VScrollBar1.Value = Me.SheetView.VScrollMapLength - 3 : Me.Lock_VScrollBar1_ValueChanged = False
            Me.DoRangeSelectionChanged()
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_LastRow", "", Nothing)
        End Try
    End Sub

    Private Sub GotoCell_Left()
        Try
            If Me._IsEditing Then Me.EndEdit()
            If Me.RangeSelected.ColumnIndex = Me.SheetView.HScrollMap(0) Then Exit Sub
            ' HScrollMapIndexes gives a column's position in the scroll map, so position minus 1
            ' is the previous column in that map.
            Me.RangeSelected.ColumnIndex = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapIndexes(Me.RangeSelected.ColumnIndex) - 1)
            If Me.RangeSelected.ColumnIndex < Me.StartColumn Then
                Me.StartColumn = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapIndexes(Me.StartColumn) - 1)
                Me.Lock_HScrollBar1_ValueChanged = True : Me.HScrollBar1.Value -= 1 : Me.Lock_HScrollBar1_ValueChanged = False
            End If
            Me.RangeSelected.RowCount = 1 : Me.RangeSelected.ColumnCount = 1
            Me.DoRangeSelectionChanged()
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Left", "", Nothing)
        End Try
    End Sub

    Private Sub GotoCell_Right()
        Try
            If Me._IsEditing Then Me.EndEdit()
            If Me.RangeSelected.ColumnIndex = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapLength - 1) Then
                ' At the last column only the scroll bar advances. This is unlocked, so the
                ' ValueChanged handler moves StartColumn and redraws.
                If Me.HScrollBar1.Value < Me.HScrollBar1.Maximum Then Me.HScrollBar1.Value += 1
                Exit Sub
            End If
            Me.RangeSelected.ColumnIndex = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapIndexes(Me.RangeSelected.ColumnIndex) + 1)
            If Me.RangeSelected.ColumnIndex > Me.LastViewColumn Then
                Me.Lock_HScrollBar1_ValueChanged = True : Me.HScrollBar1.Value += 1 : Me.StartColumn = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapIndexes(Me.StartColumn) + 1) : Me.Lock_HScrollBar1_ValueChanged = False
            End If
            Me.RangeSelected.RowCount = 1 : Me.RangeSelected.ColumnCount = 1
            Me.Draw()
            ' This is checked again after Draw. If the selection is still past LastViewColumn, it
            ' scrolls one more step through the unlocked handler.
            If Me.LastViewColumn < Me.RangeSelected.ColumnIndex Then Me.HScrollBar1.Value += 1
            Me.DoRangeSelectionChanged()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Right", "", Nothing)
        End Try
    End Sub

    Private Sub GotoCell_Up()
        Try
            If Me._IsEditing Then Me.EndEdit()
            If Me.RangeSelected.RowIndex = 0 Then Exit Sub
            ' The current highlight is erased before RowIndex changes. The new one is drawn only
            ' when no scroll happens, because scrolling redraws everything.
            Me.SheetView.DrawRangeSelected(Me.Pic_Main, gr, Me.RangeSelected, Me.StartRow, False, True)
            Me.RangeSelected.RowCount = 1
            With Me.RangeSelected
                If .RowIndex > 0 Then
                    .RowIndex = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapIndexes(.RowIndex) - 1)
                    ' Rows 0 to 5 are selected across the whole span from STT to TongCuoc instead
                    ' of as a single cell.
                    If .RowIndex < 6 Then
                        .ColumnIndex = Me.ColIndex_STT : .ColumnCount = Me.ColIndex_TongCuoc - Me.ColIndex_STT + 1
                    Else
                        .ColumnCount = 1
                    End If
                Else
                    .RowIndex = 0 : .ColumnCount = Me.ColIndex_TongCuoc - Me.ColIndex_STT + 1
                End If
            End With
            If Me.RangeSelected.RowIndex < Me.StartRow And Me.StartRow > 0 Then
                Me.VScrollBar1.Value -= 1
            Else
                Me.RangeSelected.Rectangle = Me.GetRectangle(Me.RangeSelected)
                Me.SheetView.DrawRangeSelected(Me.Pic_Main, gr, Me.RangeSelected, Me.StartRow, True, True)
            End If
            Me.DoRangeSelectionChanged()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Up", "", Nothing)
        End Try
    End Sub

    Private Sub GotoCell_Down()
        Try
            If Me._IsEditing Then Me.EndEdit()
            If Me.RangeSelected.RowIndex = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 1) Then
                If Me.VScrollBar1.Value < Me.VScrollBar1.Maximum Then Me.VScrollBar1.Value += 1
                Exit Sub
            End If
            Me.SheetView.DrawRangeSelected(Me.Pic_Main, gr, Me.RangeSelected, Me.StartRow, False, True)
            With Me.RangeSelected
                If .RowIndex < Me.LastRowIndex Then
                    .RowIndex = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapIndexes(.RowIndex) + 1)
                    If .RowIndex < 6 Then
                        .ColumnIndex = Me.ColIndex_STT : .ColumnCount = Me.ColIndex_TongCuoc - Me.ColIndex_STT + 1
                    Else
                        .ColumnCount = 1
                    End If
                End If
            End With
            ' When the new selection reaches past the bottom of the picture, it scrolls instead of
            ' drawing, and the scroll handler repaints.
            If Me.RangeSelected.Bottom >= Me.Pic_Main.Height AndAlso Me.VScrollBar1.Value < Me.VScrollBar1.Maximum Then
                Me.VScrollBar1.Value += 1
            Else
                With Me.RangeSelected
                    .Rectangle = Me.GetRectangle(Me.RangeSelected)
                End With
                Me.SheetView.DrawRangeSelected(Me.Pic_Main, gr, Me.RangeSelected, Me.StartRow, True, True)
            End If
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_Down", "", Nothing)
        Finally
            ' Runs from Finally, so the event also fires after the early Exit Sub at the last row
            ' and after a reported exception.
            Me.DoRangeSelectionChanged()
        End Try
    End Sub

    Private Sub GotoCell_FirstColumn()
        Try
            If Me._IsEditing Then Me.EndEdit()
            Me.StartColumn = Me.SheetView.HScrollMap(0)
            Me.RangeSelected.ColumnIndex = Me.StartColumn
            Me.RangeSelected.RowCount = 1
            Me.RangeSelected.ColumnCount = 1
            Me.Lock_HScrollBar1_ValueChanged = True : Me.HScrollBar1.Value = 0 : Me.Lock_HScrollBar1_ValueChanged = False
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_FirstColumn", "", Nothing)
        Finally
            Me.DoRangeSelectionChanged()
        End Try
    End Sub

    Private Sub GotoCell_LastColumn()
        Try
            If Me._IsEditing Then Me.EndEdit()
            Me.StartColumn = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapLength - 3)
            Me.RangeSelected.ColumnIndex = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapLength - 1)
            Me.RangeSelected.RowCount = 1
            Me.RangeSelected.ColumnCount = 1
            Me.Lock_HScrollBar1_ValueChanged = True : Me.HScrollBar1.Value = Me.SheetView.HScrollMapLength - 1 : Me.Lock_HScrollBar1_ValueChanged = False
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHM.GotoCell_LastColumn", "", Nothing)
        Finally
            Me.DoRangeSelectionChanged()
        End Try
    End Sub

    Private Function GetRange(ByVal p As Point, Optional ByVal Moving As Boolean = False) As Range
        Dim rg As New Range(-1, -1, 1, 1)
        rg.RowIndex = Me.SheetView.GetRowIndexFromY(p.Y, Moving)
        Dim Nhom As String = ""
        If rg.RowIndex >= 0 Then Nhom = Me.DataRow(rg.RowIndex)("Nhom")
        ' On TH rows the click X is ignored and the whole span from STT to TongCuoc is selected. A
        ' click above all rows leaves Nhom empty, and the column then comes from X.
        If Nhom = "TH" Then
            'TieuDe
            rg.ColumnIndex = Me.ColIndex_STT : rg.ColumnCount = Me.ColIndex_TongCuoc - Me.ColIndex_STT + 1
        ElseIf Nhom = "CH" Then
            rg.ColumnIndex = Me.SheetView.GetColumnIndexFromX(p.X, Moving)
        Else
            rg.ColumnIndex = Me.SheetView.GetColumnIndexFromX(p.X, Moving)
        End If
        rg.Rectangle = Me.GetRectangle(rg)
        Return rg
    End Function

    ''' <summary>
    ''' Returns the bounding box of both ranges, or the other range when one is not valid. For
    ''' example, rows 3–4 with column 2, plus row 6 with column 5, gives Range(3, 2, 4, 4).
    ''' </summary>
    Private Function GetRange(ByVal R1 As Range, ByVal R2 As Range) As Range
        If Not R1.RangeOK Then
            Return R2
        ElseIf Not R2.RangeOK Then
            Return R1
        Else
            Dim minRow As Integer = System.Math.Min(R1.RowIndex, R2.RowIndex)
            Dim maxRow As Integer = System.Math.Max(R1.BottomRowIndex, R2.BottomRowIndex)
            Dim minCol As Integer = Math.Min(R1.ColumnIndex, R2.ColumnIndex)
            Dim maxCol As Integer = Math.Max(R1.RightColumnIndex, R2.RightColumnIndex)
            Dim rg As New Range(minRow, minCol, maxRow - minRow + 1, maxCol - minCol + 1)
            rg.Rectangle = Me.GetRectangle(rg)
            Return rg
        End If
    End Function

    Private Function GetRectangle(ByVal Range As Range) As Rectangle
        ' Rectangle is a structure, so Nothing here yields an empty Rectangle at 0,0.
        If Range Is Nothing Then Return Nothing
        If Not Range.RangeOK Then Return Nothing
        Dim l As Integer = Me.SheetView.ColLeft(Range.ColumnIndex, -1)
        Dim r As Integer = Me.SheetView.ColRight(Range.ColumnIndex + Range.ColumnCount - 1, -1)
        Dim t As Integer = Me.SheetView.RowTop(Range.RowIndex, -1)
        Dim b As Integer = Me.SheetView.RowBottom(Range.RowIndex + Range.RowCount - 1, -1)
        Return New Rectangle(l, t, r - l, b - t)
    End Function

    Private Sub RefreshScrollMap()
        Try
            If Me.VScrollBar1 Is Nothing Then Exit Sub
            If Me.HScrollBar1 Is Nothing Then Exit Sub
            If Me.RowCount <= 0 Then Exit Sub
            Dim rows() As DataRow = Me._Data.Select("", "RowIndex")
            Me.SheetView.MakeVScrollMap(rows)

            ' The lock stops ValueChanged from redrawing while Value and Maximum are set here.
            ' With fewer than two map entries the bar is disabled at Value 0.
            Me.Lock_VScrollBar1_ValueChanged = True
            If Me.SheetView.VScrollMapLength < 2 Then
                Me.VScrollBar1.Value = 0 : Me.VScrollBar1.Maximum = 1 : Me.VScrollBar1.Enabled = False
            Else
                If Me.VScrollBar1.Maximum <> Me.SheetView.VScrollMapLength - 1 Then Me.VScrollBar1.Maximum = Me.SheetView.VScrollMapLength - 1
                If Not Me.VScrollBar1.Enabled Then Me.VScrollBar1.Enabled = True
            End If
            Me.Lock_VScrollBar1_ValueChanged = False

            Me.SheetView.MakeHScrollMap(Me.ColWidths)
            Me.Lock_HScrollBar1_ValueChanged = True
            If Me.SheetView.HScrollMapLength < 2 Then
                Me.HScrollBar1.Value = 0 : Me.HScrollBar1.Maximum = 1 : Me.HScrollBar1.Enabled = False
            Else
                If Me.HScrollBar1.Maximum <> Me.SheetView.HScrollMapLength - 1 Then Me.HScrollBar1.Maximum = Me.SheetView.HScrollMapLength - 1
                If Not Me.HScrollBar1.Enabled Then Me.HScrollBar1.Enabled = True
            End If
            Me.Lock_HScrollBar1_ValueChanged = False

            Me.SheetView.SetColumns(Me.ColWidths, Me.RowHeaderWidth, Me.StartColumn)
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHNC.RefreshScrollMap", "", Nothing)
        End Try
    End Sub

    Private Sub RefreshMe()
        Me.FillData()
        ' Recalculation and drawing come before the event, so the combo is placed using the new
        ' layout.
        Me.CalcAll() : Me.Draw() : Me.DoRangeSelectionChanged()
    End Sub

    ''' <summary>
    ''' Hide mode sets Height on every row outside TH, LU and CH. Only VT rows compute cuochehe.
    ''' Other rows reuse the value from the nearest earlier VT row, so they follow that material's
    ''' visibility. Before any VT row the value is 0, which hides them. Show mode only resets rows
    ''' at Height -1. Returns False when no row matched, and then STT is not renumbered.
    ''' </summary>
    Private Function ShowHideVatTuKhongTinhCuoc(ByVal IsHide As Boolean) As Boolean
        Try
            If Me._Data Is Nothing Then Return False
            Dim rows As DataRow()
            Dim cuochehe As Double, s As String
            If IsHide Then
                rows = Me._Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
                If rows Is Nothing Then Return False
                If rows.Length = 0 Then Return False
                For Each r As DataRow In rows
                    If BrameNix.Converts.ToStr(r("Nhom"), "") = "VT" Then
                        cuochehe = 0
                        s = BrameNix.Converts.ToStr(r(Me.ColIndex_TongCuoc), "")
                        If s <> "" Then
                            ' Only the text before the first sp_iCell separator is read as the
                            ' freight total. An empty or non-numeric total gives 0, which hides
                            ' the row.
                            s = Split(s, BrameNix.ConstDefinition.sp_iCell)(0)
                            cuochehe = BrameNix.Converts.ToDbl(s, 0)
                        End If
                    End If
                    ' Height 0 shows a row and -1 hides it, the same convention ShowHideRows uses.
                    r("Height") = IIf(cuochehe <> 0, 0, -1)
                Next
            Else
                rows = Me._Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')AND(Height=-1)", "RowIndex")
                If rows Is Nothing Then Return False
                If rows.Length = 0 Then Return False
                For Each r As DataRow In rows
                    r("Height") = 0
                Next
            End If

            rows = Nothing
            Me._Data.AcceptChanges()
            ' Renumbering runs after the Height changes are accepted, because ResetSTT skips rows
            ' whose Height is negative.
            Me.ResetSTT()

            Return True
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridCuocTC.ShowHideVatTuKoTinhCuoc", "", Nothing)
            Return False
        End Try
    End Function

    Private Sub DoRangeSelectionChanged()
        ' The first argument is the selection size as text. For example, a 3-row by 2-column
        ' selection gives "3R x 2C".
        RaiseEvent RangeSelectionChanged(Me.RangeSelected.RowCount & "R x " & Me.RangeSelected.ColumnCount & "C", Me.DataRow(Me.RangeSelected.RowIndex), Me.RangeSelected)
        'Combobox
        Dim vi As Boolean = False
        Try
            ' The combo is offered only on the cargo class and river type columns. It is hidden everywhere else.
            If Not (Me.RangeSelected.ColumnIndex = Me.ColIndex_BacHang) And Not (Me.RangeSelected.ColumnIndex = Me.ColIndex_LoaiSong) Then
                If Me.cb_Focus.Visible Then Me.cb_Focus.Visible = False
                Exit Sub
            End If

            ' vi is still False on these early exits, so Finally hides the combo.
            If Me.RangeSelected.RowIndex < 5 Then Exit Sub
            Dim r As DataRow = Me.DataRow(Me.RangeSelected.RowIndex)
            If r Is Nothing Then Exit Sub

            If Me.RangeSelected.ColumnIndex = Me.ColIndex_BacHang Then
                ' A goods group choice is offered only on rows whose STT is above 0, which
                ' ResetSTT gives only to visible VT rows.
                If MiraLio.Converts.GetCellValue(r, Me.ColIndex_STT, 0, True) <= 0 Then
                    If Me.cb_Focus.Visible Then Me.cb_Focus.Visible = False
                    Exit Sub
                End If
            End If

            vi = True

            ' The lock makes the SelectedIndexChanged handler ignore the item reload and text
            ' assignment below.
            Me.Lock_cb_Focus_SelectedIndexChanged = True
            With Me.cb_Focus
                .Items.Clear()
                Select Case Me.RangeSelected.ColumnIndex
                    Case Me.ColIndex_BacHang : .Items.AddRange(Me.BacHangsArr)
                    Case Me.ColIndex_LoaiSong : .Items.AddRange(Me.LoaiSongsArr)
                End Select
                .Text = MiraLio.Converts.GetCellValue(r, Me.RangeSelected.ColumnIndex, "", False)
                .Location = Me.RangeSelected.Location
                Dim W As Integer = Me.RangeSelected.Width
                ' The width is at least the measured width of "Gánh vác bộ" plus 15, so a transport
                ' choice fits even in a narrow column.
                If Me.gr IsNot Nothing Then W = Math.Max(W, Me.gr.MeasureString("Gánh vác bộ", .Font, 100).Width + 15)
                .Size = New Size(W, Me.RangeSelected.Height)
            End With
            Me.Lock_cb_Focus_SelectedIndexChanged = False
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "cCuocSong.DoRangeSelectionChanged", "", Nothing)
        Finally
            If Me.cb_Focus IsNot Nothing Then Me.cb_Focus.Visible = vi
        End Try
    End Sub

    ''' <summary>
    ''' Numbers only visible VT rows, consecutively from 1 in RowIndex order. For example, if the
    ''' second of three VT rows is hidden, the visible ones get 1 and 2. Rows of other groups keep
    ''' their STT.
    ''' </summary>
    Private Sub ResetSTT()
        If Me._Data Is Nothing Then Exit Sub
        Dim rows() As DataRow = Me._Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')AND(Height>=0)", "RowIndex")
        If rows Is Nothing Then Exit Sub
        If rows.Length = 0 Then Exit Sub

        Dim i As Integer = 1
        For Each r As DataRow In rows
            If BrameNix.Converts.ToStr(r("Nhom"), "") = "VT" Then
                r("STT") = i
                i += 1
            End If
        Next
        rows = Nothing
        Me._Data.AcceptChanges()
    End Sub

    Private Shadows Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VScrollBar1.ValueChanged
        ' The lock flags are set when code assigns Value directly. That assignment has already
        ' positioned the view, so the handler must not remap StartRow.
        If Me.Lock_VScrollBar1_ValueChanged Then Exit Sub
        Try
            If Not Me.MeLoadOK Then Exit Sub
            Me.StartRow = Me.SheetView.VScrollMap(Me.VScrollBar1.Value)
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridCuocTC.VScrollBar1_ValueChanged", "", Nothing)
        End Try
    End Sub

    Private Shadows Sub HScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HScrollBar1.ValueChanged
        If Not Me.MeLoadOK Then Exit Sub
        If Me.Lock_HScrollBar1_ValueChanged Then Exit Sub
        Try
            Me.StartColumn = Me.SheetView.HScrollMap(Me.HScrollBar1.Value)
            Me.Draw()
        Catch ex As System.Exception
            BrameNix.mEEr.Report(ex, "GridTHNC.HScrollBar1_ValueChanged", "", Nothing)
        End Try
    End Sub

End Class
End Namespace
