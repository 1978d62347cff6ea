' Handles mouse, context-menu and option events for a price grid drawn on the Pic_Main picture
' box, as one part of the partial GridBGCMQT control. Mouse down, move and up share fields:
' MouseDown records StartSelectedCell, MouseDownPoint and MouseMode. MouseMove then either drags a
' column-resize guide or grows RangeSelected from StartSelectedCell, and MouseUp commits a new
' column width or raises RangeSelectionChanged for the final range. Rows with index 4 or less
' never raise selection events or open editing. Menu handlers find the machine row above the
' selection with PrevMayRow, edit its norm string through cDMMay, write it back to both mMays
' stores, save, and call FillData and Draw.
Imports MiraLio.WelroVan
Imports RenreDex.Zendaria.WelroVan.GridFunctions
Imports MivaTix
Imports ElriNia

Imports Eta.EtaMath
Imports BrameNix.Converts
Imports BrameNix.ConstDefinition

Imports BrameNix.Windows.Forms

Imports RenreDex.Zendaria
Imports RenreDex.Zendaria.Mays
Imports RenreDex.Zendaria.TelteTro
Imports RenreDex.ToolBar
Imports MiraLio
Imports BrameNix

Partial Public Class GridBGCMQT
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Starts editing on double-click. In the two price columns it first branches on the row's
    ''' LoaiHP: "NL" rows open a separate price editor, "NG" and "NC" rows may switch off automatic
    ''' interpolation, and any other LoaiHP leaves without editing. Other columns skip this
    ''' branching and go straight to BeginEdit.
    ''' </summary>
    Private Sub Pic_Main_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDoubleClick
        Try
            If RangeSelected Is Nothing Then Exit Sub
            If RangeSelected.RowIndex <= 4 Then Exit Sub

            Dim sr As DataRow = DataRow(RangeSelected.RowIndex)
            If sr Is Nothing Then Exit Sub

            Select Case RangeSelected.ColumnIndex
                Case ColIndex_GiaGoc, ColIndex_GiaHT
                    With sr
                        Dim LoaiHP As String = .Item("LoaiHP")
                        Select Case LoaiHP
                            Case "NL"
                                Dim MSNhienLieu As String = .Item("MSVT")
                                Show_SuaGiaNL(sr, MSNhienLieu)
                                Exit Sub
                            Case "NG", "NC"
                                If RangeSelected.ColumnIndex = ColIndex_GiaGoc Then
                                    Dim wa As Boolean = False
                                    ' Yes turns the flag off and refills the grid instead of
                                    ' editing. No or Cancel sets the flag to Not False, which is
                                    ' True, and falls through to BeginEdit. If the flag is already
                                    ' off, no question is asked.
                                    If LoaiHP = "NG" And AppMain.MyGD.TuDongNoiSuyNguyenGiaGoc Then
                                        wa = (MsgBox("Bạn có muốn bỏ chế độ 'Tự động nội suy nguyên giá gốc' hay không?", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question) = MsgBoxResult.Yes)
                                        AppMain.MyGD.TuDongNoiSuyNguyenGiaGoc = Not wa
                                    ElseIf LoaiHP = "NC" And AppMain.MyGD.TuDongNoiSuyGiaGocNC Then
                                        wa = (MsgBox("Bạn có muốn bỏ chế độ 'Tự động nội suy giá gốc nhân công lái máy' hay không?", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question) = MsgBoxResult.Yes)
                                        AppMain.MyGD.TuDongNoiSuyGiaGocNC = Not wa
                                    End If
                                    If wa Then
                                        FillData()
                                        Draw()
                                        Exit Sub
                                    End If

                                ElseIf RangeSelected.ColumnIndex = ColIndex_GiaHT Then
                                    ' For "NC" rows with an empty CachTinhGiaHTNCLaiMay, the user
                                    ' is pointed to another sheet. Yes selects tab 2 in
                                    ' TabControl_Content and tab 2 in UNhanCong1, and editing
                                    ' still begins afterwards.
                                    If LoaiHP = "NC" Then
                                        If AppMain.MyGD.CachTinhGiaHTNCLaiMay = "" Then
                                            If MsgBox("Bạn vui lòng qua sheet 'Bảng tính giá NC' để điều chỉnh giá hiện trường nhân công lái máy.", MsgBoxStyle.Information + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                                                AppMain.MyHMEditor.TabControl_Content.SelectedIndex = 2
                                                AppMain.MyHMEditor.UNhanCong1.Tab_Main.SelectedIndex = 2
                                            End If
                                        End If
                                    End If
                                End If
                            Case Else
                                Exit Sub
                        End Select
                    End With
            End Select


            ' Reached for columns outside the two price columns and for "NG"/"NC" price cells not
            ' returned above. The edit box takes the alignment of the cell being edited.
            BeginEdit(False)
            txt_Focus.TextAlign = GetAlignment(RangeSelected.RowIndex, RangeSelected.ColumnIndex)


        Catch er As Exception
            mEEr.Report(er, "GridBGCM.Pic_Main_MouseDoubleClick", "", Nothing)
        End Try

    End Sub


    ''' <summary>
    ''' Starts a selection or a column resize. A right-click inside the current selection returns at
    ''' once, so the context menu acts on the existing range. Every exit runs the Finally block, so
    ''' Comment_Show runs for the current range on each path, early returns included.
    ''' </summary>
    Private Sub Pic_Main_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDown
        Try
            If e.Button = System.Windows.Forms.MouseButtons.Right Then
                Dim r As Range = GetRange(e.Location, False)
                If RangeSelected IsNot Nothing Then
                    If RangeSelected.ContainsCell(r) Then
                        Exit Sub
                    End If
                End If
            End If

            If _IsEditing Then EndEdit()
            ' The old highlight is erased before RangeSelected changes and the new one is drawn
            ' after, so only one range stays highlighted.
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
            ' With Shift held, the range stretches from the cell anchored by the last plain click,
            ' and StartSelectedCell is not moved.
            If My.Computer.Keyboard.ShiftKeyDown Then
                RangeSelected = GetRange(StartSelectedCell, GetRange(e.Location, False))
            Else
                MouseDownPoint = e.Location
                StartSelectedCell = GetRange(e.Location, False)

                ' Resize starts only in the header while MouseMove has set the sizing cursor, i.e.
                ' MouseInColumnRight found a column edge. The column's left edge is kept so the
                ' drag guide stays to its right.
                If e.Y < ColumnHeaderHeight AndAlso Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_VE_SIZEB Then
                    MouseMode = "Resize Column"
                    MouseDownColumn = MouseInColumnRight(e.Location)
                    MouseDownColumnLeft = ColumnLeft(MouseDownColumn, ColWidths, RowHeaderWidth, StartColumn)
                    Exit Sub
                End If
                RangeSelected = GetRange(e.Location, False)

            End If

            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)

            txt_Focus.Focus()

            SheetView.GetRowIndexFromY(e.Y, -1)
            ' The event text has the form "<rows>R x <columns>C", for example "1R x 1C" for a
            ' single cell.
            If _Data.Rows.Count > 0 Then
                If RangeSelected.RowIndex <= 4 Then Exit Sub
                RaiseEvent RangeSelectionChanged(CStr(RangeSelected.RowCount) + "R x " + CStr(RangeSelected.ColumnCount) + "C", DataRow(RangeSelected.RowIndex), RangeSelected)
            End If
            Exit Sub
        Catch er As Exception
        Finally
            If Not (RangeSelected Is Nothing) Then
                Comment_Show(RangeSelected.Left + 8, RangeSelected.Bottom + 6)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' During a resize drag this draws a vertical guide at the pointer. Otherwise it sets the
    ''' cursor for header or body and, while the left button is held, extends the selection from
    ''' StartSelectedCell.
    ''' </summary>
    Private Sub Pic_Main_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseMove

        Me.OnMouseMove(e)
        Try
            If MouseMode = "Resize Column" AndAlso e.Button = System.Windows.Forms.MouseButtons.Left Then
                Using g As Graphics = Pic_Main.CreateGraphics
                ' A positive FrontX means a guide was drawn earlier. Refresh repaints the picture
                ' box to wipe it before the new line is drawn.
                If FrontX > 0 Then
                    Pic_Main.Refresh()
                End If


                ' The guide is drawn only right of the column's left edge.
                If e.X > MouseDownColumnLeft Then
                    FrontX = e.X
                    g.DrawLine(GridDotPen, e.X, 0, e.X, Pic_Main.Height() - 1)
                End If
                End Using

                Exit Sub
            End If


            ' Over the header, the sizing cursor shows within 3 pixels of a column's right edge
            ' and the down-arrow cursor shows elsewhere.
            If e.Y < ColumnHeaderHeight Then
                Dim Col As Integer = MouseInColumnRight(e.Location)
                If Col >= 0 Then
                    If Pic_Main.Cursor <> MiraLio.Skins.Cursors.mCursors.Cursor_VE_SIZEB Then Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_VE_SIZEB

                Else
                    If Pic_Main.Cursor <> MiraLio.Skins.Cursors.mCursors.Cursor_Down Then Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_Down

                End If
            Else
                If Pic_Main.Cursor <> MiraLio.Skins.Cursors.mCursors.Cursor_Cross Then Pic_Main.Cursor = MiraLio.Skins.Cursors.mCursors.Cursor_Cross
                If e.Button = System.Windows.Forms.MouseButtons.Left Then
                    Dim Rg As MiraLio.WelroVan.Range = GetRange(StartSelectedCell, GetRange(e.Location, True))
                    ' One row plus one column sums to 2, so this branch is a single cell. Its name
                    ' is the column text from mMath.ABCHex followed by the one-based row number.
                    If (Rg.ColumnCount + Rg.RowCount) = 2 Then
                        If RowCount > 0 Then
                            If Rg.RowIndex > 4 Then
                                RaiseEvent RangeSelectionChanged(mMath.ABCHex(Rg.ColumnIndex) & CStr(Rg.RowIndex + 1), DataRow(Rg.RowIndex), Rg)
                            End If
                        End If

                    Else

                        If RowCount > 0 AndAlso Not (RangeSelected Is Nothing) Then
                            If Rg.RowIndex > 4 Then
                                RaiseEvent RangeSelectionChanged(CStr(Rg.RowCount) + "R x " + CStr(Rg.ColumnCount) + "C", DataRow(Rg.RowIndex), Rg)
                            End If
                        End If
                    End If

                    If Not (RangeSelected Is Nothing) Then



                        ' Redraws only when the start row, start column, row count or column count
                        ' differs, so moving inside one cell does no drawing.
                        If Not (Rg.RowIndex = RangeSelected.RowIndex) Or Not (Rg.RowCount = RangeSelected.RowCount) Or Not (Rg.ColumnIndex = RangeSelected.ColumnIndex) Or Not (Rg.ColumnCount = RangeSelected.ColumnCount) Then

                            ' When the range starts past row 4 but above StartRow, the selection
                            ' is swapped without highlight drawing. Otherwise the old highlight is
                            ' erased and the new one drawn.
                            If Rg.RowIndex > 4 And Rg.RowIndex < StartRow Then
                                RangeSelected = Rg
                            Else
                                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                                RangeSelected = Rg
                                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
                            End If
                            Pic_Main.Refresh()


                        End If
                    End If

                End If
            End If

        Catch er As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Ends a column resize, then reports the final selection as a cell name.
    ''' </summary>
    Private Sub Pic_Main_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseUp

        Try
            If e.Button = System.Windows.Forms.MouseButtons.Left Then
                If MouseMode = "Resize Column" Then
                    ' The new width is the old width plus the horizontal drag, with a floor of 10.
                    ' Width 80 dragged from X 200 to 150 gives 30; dragged to 100 it gives -20,
                    ' which is raised to 10.
                    Dim W As Integer = Me(MouseDownColumn) + e.X - MouseDownPoint.X
                    If W <= 10 Then W = 10
                    ColWidths(MouseDownColumn) = W
                    ' Column layout, header ranges and the drawing are rebuilt in that order from
                    ' the updated ColWidths.
                    SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
                    InitHeaderRanges()
                    Draw()


                    MouseMode = ""
                End If
            End If
            ' While Shift is held, releasing the button raises no event.
            If My.Computer.Keyboard.ShiftKeyDown Then Exit Sub

            If RowCount > 0 Then
                If Not (RangeSelected Is Nothing) Then
                    If RangeSelected.RowIndex <= 4 Then Exit Sub
                    RaiseEvent RangeSelectionChanged(mMath.ABCHex(RangeSelected.ColumnIndex) & CStr(RangeSelected.RowIndex + 1), DataRow(RangeSelected.RowIndex), RangeSelected)
                End If

            End If
        Catch er As Exception
        End Try

    End Sub


    ''' <summary>
    ''' Draws a gray top and left border on the bottom panel, but only after the control has loaded.
    ''' </summary>
    Private Sub pn_Bottom_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pn_Bottom.Paint
        If MeLoadOK Then
            Using p As New Pen(Color.FromArgb(172, 168, 153))
                e.Graphics.DrawLine(p, 0, 0, HScrollBar1.Left, 0)
                e.Graphics.DrawLine(p, 0, 0, 0, pn_Bottom.Height - 1)
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Returns the column whose right edge lies within 3 pixels of p in the header, or -1. It adds
    ''' widths from RowHeaderWidth onward, starting at StartColumn and ending at ColIndex_MoreInfo.
    ''' Example: with RowHeaderWidth 40 and a first width of 60, the first edge is at 100. X 98
    ''' (distance 2) then returns StartColumn, while X 96 (distance 4) moves on to the next column.
    ''' Points below the header or inside the row header return -1.
    ''' </summary>
    Private Function MouseInColumnRight(ByVal p As System.Drawing.Point) As Integer
        If p.Y > ColumnHeaderHeight Then Return -1
        If p.X < RowHeaderWidth Then Return -1
        Dim L As Integer = RowHeaderWidth

        Dim i As Integer
        For i = StartColumn To ColIndex_MoreInfo
            If i >= StartColumn Then
                L = L + Me(i)
                Dim d As Integer = L - p.X
                d = Math.Abs(d)
                If d < 3 Then
                    Return i
                End If
            End If
        Next
        Return -1
    End Function


    ''' <summary>
    ''' Shared by two check boxes. It copies three compensation check boxes into AppMain.MyGD,
    ''' counts how many are on, and picks the table title from the count.
    ''' </summary>
    Private Sub chk_CoTinhBGThoLai_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_CoTinhBGThoLai.CheckedChanged, chk_CoTinhBGNL.CheckedChanged
        If Not MeLoadOK Then Exit Sub
        Try
            With AppMain.MyGD
                .May_CoBuNguyenGia = chk_CoTinhBuNguyenGia.Checked
                .May_CoBuGiaNC = chk_CoTinhBGThoLai.Checked
                .May_CoBuGiaNL = chk_CoTinhBGNL.Checked
                Dim soLuongLoaiBu As Integer = 0
                If .May_CoBuNguyenGia Then soLuongLoaiBu += 1
                If .May_CoBuGiaNC Then soLuongLoaiBu += 1
                If .May_CoBuGiaNL Then soLuongLoaiBu += 1
                ' Exactly one flag gives that flag's own title. None, or two or more, gives the
                ' general title; for example, two checked boxes make the count 2 and select the
                ' general one.
                If soLuongLoaiBu = 1 Then
                    If .May_CoBuNguyenGia Then
                        txt_TieuDeBang = "BẢNG TÍNH BÙ NGUYÊN GIÁ"
                    ElseIf .May_CoBuGiaNC Then
                        txt_TieuDeBang = "BẢNG TÍNH BÙ GIÁ THỢ LÁI MÁY"
                    ElseIf .May_CoBuGiaNL Then
                        txt_TieuDeBang = "BẢNG TÍNH BÙ GIÁ NHIÊN LIỆU"
                    End If
                Else
                    txt_TieuDeBang = "BẢNG TÍNH BÙ GIÁ CA MÁY"
                End If
                ' The title is stored under this control's type name. Then this grid and the
                ' parent's GridGiaM1 are refilled, and the save button is enabled.
                mTelteTro.TieuDeBang(Me.GetType().Name, -1) = txt_TieuDeBang
            End With
            FillData()
            Draw()
            With _MyParent.GridGiaM1
                .FillData()
                .mnu_HienBuGiaChiTiet_Click(Nothing, Nothing)
            End With

            mToolBar.EnableSaveButton(True)
        Catch ex As System.Exception
            mEEr.Report(ex, "chk_CoTinhBGThoLai_CheckedChanged", "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Prepares the context menu for the selected row. Items are reset to disabled with default
    ''' labels first, so nothing carries over from an earlier opening. The menu is cancelled for row
    ''' indexes below 5.
    ''' </summary>
    Private Sub CMS_Grid_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CMS_Grid.Opening
        Try
            If RangeSelected Is Nothing Then Exit Sub

            mnu_NCXoa.Enabled = False
            mnu_NLXoa.Enabled = False
            mnu_SuaThongSoBinhOnGia.Enabled = False
            mnu_NCXoa.Text = "Xóa nhân công lái máy"
            mnu_NLXoa.Text = "Xóa nhiên liệu"
            mnu_TuDongNoiSuyNguyenGiaGoc.Checked = AppMain.MyGD.TuDongNoiSuyNguyenGiaGoc
            mnu_TuDongNoiSuyNguyenGiaGoc.Visible = AppMain.MyGD.May_CoBuNguyenGia

            mnu_TuDongNoiSuyGiaGocNC.Checked = AppMain.MyGD.TuDongNoiSuyGiaGocNC
            Dim TENT As String = ToStr(AppMain.cbTinhTP.Text, "")
            mnu_TuDongNoiSuyGiaGocNC.Enabled = TENT <> "Lâm Đồngzzz"
            mnu_TinhGiaGocNCLaiMay.Enabled = TENT <> "Lâm Đồngzzz" And Not mnu_TuDongNoiSuyGiaGocNC.Checked
            If RangeSelected.RowIndex < 5 Then
                e.Cancel = True
                Exit Sub
            End If
            With DataRow(RangeSelected.RowIndex)

                Dim LoaiHP As String = ToStr(DataRow(RangeSelected.RowIndex)("LoaiHP"), "")
                ' "NC" rows enable mnu_NCXoa. "NL" rows enable mnu_NLXoa and
                ' mnu_SuaThongSoBinhOnGia, whose Tag holds MSVT and TenVT joined by sp_iDataRow.
                If LoaiHP = "NC" Then
                    mnu_NCXoa.Text = "Xóa thợ lái: """ & .Item("TenVT") & """"
                    mnu_NCXoa.Enabled = True
                ElseIf LoaiHP = "NL" Then
                    mnu_NLXoa.Text = "Xóa nhiên liệu: """ & .Item("TenVT") & """"
                    mnu_NLXoa.Enabled = True

                    mnu_SuaThongSoBinhOnGia.Text = "Sửa thông số bình ổn giá """ & .Item("TenVT") & """"
                    mnu_SuaThongSoBinhOnGia.Enabled = True
                    mnu_SuaThongSoBinhOnGia.Tag = ToStr(.Item("MSVT"), "") & sp_iDataRow & ToStr(.Item("TenVT"), "")
                End If

            End With
            ' The add items are labelled with the machine row that PrevMayRow finds above the
            ' selection, not with the selected row.
            Dim VT As String = ToStr(PrevMayRow(RangeSelected.RowIndex).Item("TenVT"), "")
            mnu_NCThem.Text = "Thêm nhân công lái cho """ & VT & """"
            mnu_NLThem.Text = "Thêm nhiên liệu cho """ & VT & """"


            mnu_LoadGiaNL.Enabled = False
            mnu_SaveGiaNL.Enabled = False
            ' Load and save items are enabled only in the two price columns, and their label swaps
            ' between 'Giá gốc' and 'Giá HT' to match the column. In other columns both stay
            ' disabled and keep their last label.
            If RangeSelected.ColumnIndex = ColIndex_GiaGoc Then
                mnu_LoadGiaNL.Enabled = True
                mnu_SaveGiaNL.Enabled = True

                mnu_LoadGiaNL.Text = mnu_LoadGiaNL.Text.Replace("'Giá HT'", "'Giá gốc'")
                mnu_SaveGiaNL.Text = mnu_SaveGiaNL.Text.Replace("'Giá HT'", "'Giá gốc'")

            ElseIf RangeSelected.ColumnIndex = ColIndex_GiaHT Then
                mnu_LoadGiaNL.Enabled = True
                mnu_SaveGiaNL.Enabled = True
                mnu_LoadGiaNL.Text = mnu_LoadGiaNL.Text.Replace("'Giá gốc'", "'Giá HT'")
                mnu_SaveGiaNL.Text = mnu_SaveGiaNL.Text.Replace("'Giá gốc'", "'Giá HT'")

            End If


        Catch er As Exception
            mEEr.Report(er, "GridBGCM.CMS_Grid_Opening", "", Nothing)
        End Try
    End Sub



    ''' <summary>
    ''' Adds an operator to the machine row above the selection. It reads that machine's norm string
    ''' for the VanBanTinhGiaCM stage, parses it into cDMMay, lets the user pick an "NC" item in
    ''' frmTraVT, and writes back only if ThoLais_Add returns True.
    ''' </summary>
    Private Sub mnu_NCThem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_NCThem.Click
        Try
            Dim MRow As DataRow = PrevMayRow(RangeSelected.RowIndex)
            If MRow Is Nothing Then Exit Sub
            Dim MSVT As String = MRow.Item("MSVT")

            If MSVT = "" Then Exit Sub


            Dim ctdulieu As String = AppMain.MyGD.VanBanTinhGiaCM
            Dim ctdmmay As String = mMays.GetChuoiDinhMucMay(MSVT, ctdulieu, True, True, True, True, "", "", "")
            Dim DinhMuc As New cDMMay(ctdmmay)

            Using frm As New frmTraVT
            With frm
                .ChuoiTimKiem = ""
                .LoaiHP = "NC"
                ' The picker's insert and replace options are turned off. A Nothing result from
                ' ChuoiVTChon leaves everything unchanged.
                .opt_Insert.Enabled = False
                .opt_ThayThe.Enabled = False

                .ShowDialog()
                Dim VT As cVatTu = .ChuoiVTChon
                If VT Is Nothing Then
                    Exit Sub
                End If
                If DinhMuc.ThoLais_Add(VT.MSVT, 1D) Then

                    ' The same string goes into the store keyed with AppMain.MyCT and into the
                    ' general one. It is then saved through DGCollection, and the grid is refilled
                    ' and redrawn.
                    mMays.ChuoiDinhMucMay(AppMain.MyCT, MSVT, ctdulieu) = DinhMuc.ToChuoiDinhMucMay
                    mMays.ChuoiDinhMucMay(MSVT, ctdulieu) = DinhMuc.ToChuoiDinhMucMay

                    DGCollection.DGCollect.Save("", True)
                    FillData()
                    Draw()
                End If
            End With
            End Using

        Catch er As Exception
            mEEr.Report(er, "GridBGCM.mnu_NCThem_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the selected "NC" or "NL" row from the machine row above it. Any other LoaiHP, or an
    ''' empty MSVT on either row, changes nothing.
    ''' </summary>
    Private Sub mnu_NCNLXoa_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_NCXoa.Click
        Try
            Dim GiaiDoan_CTGoc As String = AppMain.MyGD.VanBanTinhGiaCM
            Dim PrevRow As DataRow = PrevMayRow(RangeSelected.RowIndex)
            If PrevRow Is Nothing Then Exit Sub
            Dim SR As DataRow = DataRow(RangeSelected.RowIndex)

            Dim MSVT_LastMay As String = ToStr(PrevRow.Item("MSVT"), "")
            Dim LoaiHP As String = ToStr(SR.Item("LoaiHP"), "")
            Dim MSVT As String = ToStr(SR.Item("MSVT"), "")

            If MSVT_LastMay = "" Or MSVT = "" Then Exit Sub

            Dim ctdmmay As String = mMays.GetChuoiDinhMucMay(MSVT_LastMay, GiaiDoan_CTGoc, True, True, True, True, "", "", "")
            Dim DinhMuc As New cDMMay(ctdmmay)
            Dim ResultRemove As Boolean = False

            If LoaiHP = "NC" Then
                ' Operators are removed by position, as the offset of the selected row after the
                ' machine row. Example: RowIndex 12 under a machine at 10 gives 12 - 11 = 1, the
                ' second operator. Fuels are removed by their MSVT.
                Dim IdxThoPhu As Integer = SR.Item("RowIndex") - (PrevRow.Item("RowIndex") + 1)
                If IdxThoPhu >= 0 Then
                    ResultRemove = DinhMuc.ThoLais_RemoveAt(IdxThoPhu)
                End If
            ElseIf LoaiHP = "NL" Then
                ResultRemove = DinhMuc.NhienLieus_Remove(MSVT)
            Else
                Exit Sub
            End If

            ' Both stores are rewritten and saved only when cDMMay reports a removal.
            If ResultRemove Then
                mMays.ChuoiDinhMucMay(AppMain.MyCT, MSVT_LastMay, GiaiDoan_CTGoc) = DinhMuc.ToChuoiDinhMucMay
                mMays.ChuoiDinhMucMay(MSVT_LastMay, GiaiDoan_CTGoc) = DinhMuc.ToChuoiDinhMucMay
                DGCollection.DGCollect.Save("", True)
                FillData()
                Draw()
            End If


        Catch er As Exception
            mEEr.Report(er, "GridTinhGiaM.mnu_NCNLXoa_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Works like mnu_NCThem_Click for "NL" items, adding the fuel with quantity 0. Here the norm
    ''' string is written back and saved whatever NhienLieus_Add returns.
    ''' </summary>
    Private Sub mnu_NLThem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim MRow As DataRow = PrevMayRow(RangeSelected.RowIndex)
            If MRow Is Nothing Then Exit Sub
            Dim MSVT As String = MRow.Item("MSVT")

            If MSVT = "" Then Exit Sub


            Dim ctdulieu As String = AppMain.MyGD.VanBanTinhGiaCM
            Dim ctdmmay As String = mMays.GetChuoiDinhMucMay(MSVT, ctdulieu, True, True, True, True, "", "", "")
            Dim DinhMuc As New cDMMay(ctdmmay)

            Using frm As New frmTraVT
            With frm
                .ChuoiTimKiem = ""
                .LoaiHP = "NL"
                .opt_Insert.Enabled = False
                .opt_ThayThe.Enabled = False

                .ShowDialog()
                Dim VT As cVatTu = .ChuoiVTChon
                If VT Is Nothing Then
                    Exit Sub
                End If
                DinhMuc.NhienLieus_Add(VT.MSVT, 0D)

                mMays.ChuoiDinhMucMay(AppMain.MyCT, MSVT, ctdulieu) = DinhMuc.ToChuoiDinhMucMay
                mMays.ChuoiDinhMucMay(MSVT, ctdulieu) = DinhMuc.ToChuoiDinhMucMay
                DGCollection.DGCollect.Save("", True)
                FillData()
                Draw()
            End With
            End Using
        Catch er As Exception
            mEEr.Report(er, "GridBGCM.mnu_NLThem_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the check box into HienMSThanhPhan and redraws so the grid picks up the new setting.
    ''' </summary>
    Private Sub chk_HienMSVT_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.HienMSThanhPhan = chk_HienMSVT.Checked
        Me.Draw()

    End Sub

    ''' <summary>
    ''' Fits the scroll bar between the check box and the panel's right padding. For example, panel
    ''' width 500, check box right edge 120 and padding 4 give 376.
    ''' </summary>
    Private Sub pn_Bottom_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pn_Bottom.SizeChanged
        Me.HScrollBar1.Width = Me.pn_Bottom.Width - chk_HienMSVT.Right - Me.pn_Bottom.Padding.Right
    End Sub

    ''' <summary>
    ''' Calls AppMain.ShowForms_TDVT with 3, then refills and redraws the grid. Any error is
    ''' reported through mEEr.
    ''' </summary>
    Private Sub mnu_TDNL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            AppMain.ShowForms_TDVT(3)
            FillData()
            Draw()

        Catch er As Exception
            mEEr.Report(er, "GridBGCM.mnu_TDNL_Click", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Runs the same action as mnu_TDNL_Click.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        mnu_TDNL_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Starts HomePage through Process.Start. Any exception from starting it is ignored.
    ''' </summary>
    Private Sub mnu_ReportErr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            System.Diagnostics.Process.Start(HomePage)
        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Copies the menu check state into AppMain.MyGD.TuDongNoiSuyGiaGocNC and refreshes the grid.
    ''' It does nothing before loading finishes, in the designer, or when MyGD is Nothing.
    ''' </summary>
    Private Sub mnu_TuDongNoiSuyGiaGocNC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not MeLoadOK Then Exit Sub
        If Me.DesignMode Then Exit Sub
        Try
            If AppMain.MyGD Is Nothing Then Exit Sub
            AppMain.MyGD.TuDongNoiSuyGiaGocNC = mnu_TuDongNoiSuyGiaGocNC.Checked
            FillData()
            Draw()
        Catch ex As System.Exception
            mEEr.Report(ex, "mnu_TuDongNoiSuyGiaGocNC_CheckedChanged", "", Nothing)
        End Try
    End Sub

    Private Sub mnu_TuDongNoiSuyGiaGocNC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

End Class
