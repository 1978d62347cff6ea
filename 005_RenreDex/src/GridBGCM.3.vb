' Handles the mouse, context-menu and option events of a grid that is drawn onto Pic_Main.
' RangeSelected, StartSelectedCell, MouseMode and MouseDownColumn are shared between the
' mouse-down, mouse-move and mouse-up handlers. Mouse-down either starts a column resize or sets
' the selection. Mouse-move then draws a dotted guide line or extends the selection, and mouse-up
' commits the new width. The menu handlers load a machine's norm string into cDMMay, change it,
' and write it back through both set_ChuoiDinhMucMay overloads. They then save and call FillData
' before Draw. Row indexes 0 to 4 are skipped by the selection events, double-click editing and
' the context menu.
Imports System.ComponentModel
Imports RenreDex.Zendaria.Mays
Imports RenreDex.Zendaria.EtaData
Imports BrameNix
Imports MiraLio
Imports ElriNia
Imports MivaTix
Imports RenreDex.Zendaria.WelroVan

Partial Public Class GridBGCM
    Inherits UserControl

    Private Sub GridTHM_Load(sender As Object, e As EventArgs)
        Try
            ' The setup up to the StartUpOK check runs on every load. The column layout and
            ' MeLoadOK are set only after it.
            Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_Cross
            CMS_Grid.Renderer = New clsMenuRenderer
            GridDotPen.DashStyle = Drawing2D.DashStyle.Dot
            SheetView.RowHeaderWidth = RowHeaderWidth
            SheetView.ColumnHeaderHeight = ColumnHeaderHeight
            SheetView.StartDataRow = StartDataRow
            txt_Focus.BorderStyle = BorderStyle.None
            txt_Focus.Multiline = True
            ' Places the focus textbox fully left of the visible area, so it can take keystrokes
            ' for the grid without being seen.
            txt_Focus.Left = -txt_Focus.Width - 3
            ucs_LuongNCs.ComboBox1.Items.AddRange(Zendaria.NhanCongs.mNhanCongs.VanbanGiaNCs_Values)
            ucs_DMHaoPhi.ComboBox1.Items.AddRange(Zendaria.Mays.mMays.VanbanGiaCMs_Values)

            ' Leaving here keeps MeLoadOK False, so GridPTVT_SizeChanged and pn_Bottom_Paint will
            ' not draw.
            If Not StartUpOK Then Exit Sub
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            MeLoadOK = True

        Catch ex As Exception
        End Try
    End Sub

    Private Sub GridPTVT_SizeChanged(sender As Object, e As EventArgs)
        ' Stacks the two combo controls at the bottom left, just right of the row header. With a
        ' Pic_Main height of 400 and both controls 24 high, ucs_LuongNCs sits at Y 348 and
        ' ucs_DMHaoPhi at Y 374, leaving a 2 pixel gap between them.
        ucs_LuongNCs.Location = New Point(RowHeaderWidth + 2, Pic_Main.Height - 2 * ucs_LuongNCs.Height - 4)
        ucs_DMHaoPhi.Location = New Point(RowHeaderWidth + 2, Pic_Main.Height - ucs_DMHaoPhi.Height - 2)
        If MeLoadOK Then Draw()
    End Sub

    Private Sub Pic_Main_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseDoubleClick
        Try
            If RangeSelected Is Nothing Then Exit Sub
            If RangeSelected.RowIndex <= 4 Then Exit Sub
            Dim MyRow As DataRow = get_DataRow(RangeSelected.RowIndex)
            If MyRow Is Nothing Then Exit Sub
            ' Only the GiaGoc and GiaHT columns get special handling. Every other column goes
            ' straight to the inline edit below.
            Select Case RangeSelected.ColumnIndex
                Case ColIndex_GiaGoc, ColIndex_GiaHT
                    Dim LoaiHP As String = MyRow.Item("LoaiHP")
                    Select Case LoaiHP
                        ' Fuel rows open the price dialog and never use the inline edit.
                        Case "NL"
                            Dim MSNL As String = MyRow.Item("MSVT")
                            Show_SuaGiaNL(MyRow, MSNL)
                            Exit Sub
                        Case "NG", "NC"
                            If RangeSelected.ColumnIndex = ColIndex_GiaGoc Then
                                ' Yes stays False when the matching auto-interpolation flag is
                                ' already off, so the cell falls through to the inline edit.
                                Dim Yes As Boolean = False
                                If LoaiHP = "NG" And CurentHM.TuDongNoiSuyNguyenGiaGoc Then
                                    Yes = (MsgBox("Bạn có muốn bỏ chế độ 'Tự động nội suy nguyên giá gốc' hay không?", MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.OkCancel + MsgBoxStyle.Question) = MsgBoxResult.Yes)
                                    ' The flag becomes Not Yes, so only a Yes answer turns
                                    ' auto-interpolation off. That answer then rebuilds and
                                    ' redraws instead of editing.
                                    CurentHM.TuDongNoiSuyNguyenGiaGoc = Not Yes
                                ElseIf LoaiHP = "NC" And CurentHM.TuDongNoiSuyGiaGocNC Then
                                    Yes = (MsgBox("Bạn có muốn bỏ chế độ 'Tự động nội suy giá gốc nhân công lái máy' hay không?", MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.OkCancel + MsgBoxStyle.Question) = MsgBoxResult.Yes)
                                    CurentHM.TuDongNoiSuyGiaGocNC = Not Yes
                                End If
                                If Yes Then
                                    FillData()
                                    Draw()
                                    Exit Sub
                                End If
                            ElseIf RangeSelected.ColumnIndex = ColIndex_GiaHT Then
                                If LoaiHP = "NC" Then
                                    ' After this prompt, whatever the answer, control still
                                    ' reaches BeginEdit below.
                                    If _VanBanTinhGiaTL_HT <> "TT152019" AndAlso _VanBanTinhGiaTL_HT <> "TT132021" Then
                                        If CurentHM.CachTinhGiaHTNCLaiMay = "" Then
                                            If MsgBox("Bạn vui lòng qua sheet 'Bảng tính giá NC' để điều chỉnh giá hiện trường nhân công lái máy.", MsgBoxStyle.YesNo + MsgBoxStyle.Information) = MsgBoxResult.Yes Then
                                                MyHMEditor.TabControl_Content.SelectedIndex = 2
                                                MyHMEditor.UNhanCong1.Tab_Main.SelectedIndex = 2
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        ' In the two price columns, row types other than NL, NG and NC are not
                        ' editable.
                        Case Else
                            Exit Sub
                    End Select
            End Select
            ' Starts the inline edit in the hidden textbox and aligns its text the way the cell is
            ' drawn.
            BeginEdit(False)
            txt_Focus.TextAlign = GetAlignment(RangeSelected.RowIndex, RangeSelected.ColumnIndex)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Pic_Main_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseDown
        Try
            ' A right-click inside the current selection keeps it, so the context menu acts on the
            ' whole range. The Finally block still shows the comment.
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim rOver As MiraLio.WelroVan.Range = GetRange(e.Location, False)
                If RangeSelected IsNot Nothing Then
                    If RangeSelected.ContainsCell(rOver) Then Exit Sub
                End If
            End If
            ' A pending edit is closed before the selection moves away from its cell.
            If _IsEditing = True Then EndEdit()
            ' Erases the old highlight (False) before the new range is drawn with True further
            ' down.
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
            ' With Shift held, the range stretches from the anchor cell kept by the last plain
            ' click.
            If My.Computer.Keyboard.ShiftKeyDown Then
                RangeSelected = GetRange(StartSelectedCell, GetRange(e.Location, False))
            Else
                MouseDownPoint = e.Location
                StartSelectedCell = GetRange(e.Location, False)
                ' The resize cursor is set by MouseMove only near a header column edge. Here the
                ' column and its left x are recorded for MouseMove and MouseUp, and the selection
                ' is left unchanged.
                If e.Y < ColumnHeaderHeight AndAlso Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_VE_SIZEB Then
                    MouseMode = "Resize Column"
                    MouseDownColumn = MouseInColumnRight(e.Location)
                    MouseDownColumnLeft = GridFunctions.ColumnLeft(MouseDownColumn, ColWidths, RowHeaderWidth, StartColumn)
                    Exit Sub
                Else
                    RangeSelected = GetRange(e.Location, False)
                End If
            End If
            SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
            ' Gives keyboard focus to the hidden textbox so keys reach the grid.
            txt_Focus.Focus()
            SheetView.GetRowIndexFromY(e.Y, -1)

            If _Data.Rows.Count > 0 Then
                If RangeSelected.RowIndex > 4 Then
                    ' The label counts the range size, for example "3R x 2C".
                    RaiseEvent RangeSelectionChanged(RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C", get_DataRow(RangeSelected.RowIndex), RangeSelected)
                End If
            End If
        Catch ex As Exception
        Finally
            ' Finally also runs after the Exit Sub paths above, so the comment popup follows the
            ' selection after a right-click or a resize start.
            If RangeSelected IsNot Nothing Then Comment_Show(RangeSelected.Left + 8, RangeSelected.Bottom + 6)
        End Try
    End Sub

    Private Sub Pic_Main_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseMove
        ' Forwards the move to the control's own MouseMove handling before the grid logic runs.
        Me.OnMouseMove(e)
        Try
            If MouseMode = "Resize Column" AndAlso e.Button = Windows.Forms.MouseButtons.Left Then
                Dim g2 As Graphics
                g2 = Pic_Main.CreateGraphics
                ' Refresh wipes the guide line drawn on the previous move before the new one is
                ' drawn. FrontX keeps the x of the last line drawn.
                If FrontX > 0 Then Pic_Main.Refresh()
                ' The line is drawn only right of the column's left edge, so the width it previews
                ' stays positive.
                If e.X > MouseDownColumnLeft Then
                    FrontX = e.X
                    g2.DrawLine(GridDotPen, e.X, 0, e.X, Pic_Main.Height - 1)
                End If
                g2.Dispose()
                Exit Sub
            ElseIf e.Y < ColumnHeaderHeight Then
                ' Over the header, the cursor shows the resize shape near a column's right edge
                ' and the down shape elsewhere.
                If MouseInColumnRight(e.Location) >= 0 Then
                    If Pic_Main.Cursor <> Skins.Cursors.mCursors.Cursor_VE_SIZEB Then Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_VE_SIZEB
                Else
                    If Pic_Main.Cursor <> Skins.Cursors.mCursors.Cursor_Down Then Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_Down
                End If
            Else
                If Pic_Main.Cursor <> Skins.Cursors.mCursors.Cursor_Cross Then Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_Cross
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    ' Dragging builds the range from the anchor cell to the cell under the mouse.
                    Dim rDau As MiraLio.WelroVan.Range = GetRange(StartSelectedCell, GetRange(e.Location, True))
                    ' A range of one row and one column counts as a single cell. Its label joins
                    ' mMath.ABCHex of the column with the row index plus 1; + binds before &, so
                    ' row index 9 gives a label ending in "10".
                    If (rDau.ColumnCount + rDau.RowCount = 2) Then
                        If RowCount > 0 Then
                            If rDau.RowIndex > 4 Then RaiseEvent RangeSelectionChanged(mMath.ABCHex(rDau.ColumnIndex) & rDau.RowIndex + 1, get_DataRow(rDau.RowIndex), rDau)
                        End If
                    Else
                        If RowCount > 0 AndAlso RangeSelected IsNot Nothing Then
                            If rDau.RowIndex > 4 Then RaiseEvent RangeSelectionChanged(rDau.RowCount & "R x " & rDau.ColumnCount & "C", get_DataRow(rDau.RowIndex), rDau)
                        End If
                    End If
                    If RangeSelected IsNot Nothing Then
                        ' Highlight and repaint happen only when the dragged range differs from
                        ' the current one.
                        If (rDau.RowIndex <> RangeSelected.RowIndex) Or (rDau.RowCount <> RangeSelected.RowCount) Or (rDau.ColumnIndex <> RangeSelected.ColumnIndex) Or (rDau.ColumnCount <> RangeSelected.ColumnCount) Then
                            ' When the new range starts between row 5 and StartRow, the highlight
                            ' drawing is skipped and only the Refresh below repaints.
                            If rDau.RowIndex > 4 And rDau.RowIndex < StartRow Then
                                RangeSelected = rDau
                            Else
                                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                                RangeSelected = rDau
                                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
                            End If
                            Pic_Main.Refresh()
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub Pic_Main_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseUp
        Try
            If e.Button = Windows.Forms.MouseButtons.Left AndAlso MouseMode = "Resize Column" Then
                ' The new width is the old width plus the horizontal drag distance. A width of 80
                ' pressed at X 200 and released at X 150 gives 30; released at X 125 it gives 5,
                ' which is raised to 10.
                Dim W As Integer = Me.Item(MouseDownColumn) + e.X - MouseDownPoint.X
                If W <= 10 Then W = 10
                ColWidths(MouseDownColumn) = W
                ' Column positions and header ranges depend on ColWidths, so both are rebuilt
                ' before redrawing. Clearing MouseMode stops later moves from resizing.
                SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
                InitHeaderRanges()
                Draw()
                MouseMode = ""

            End If

            ' A release with Shift held raises no event. Otherwise the anchor cell's label, such
            ' as the ABCHex column plus row number, is reported.
            If Not My.Computer.Keyboard.ShiftKeyDown Then
                If RowCount > 0 AndAlso RangeSelected IsNot Nothing AndAlso RangeSelected.RowIndex > 4 Then
                    RaiseEvent RangeSelectionChanged(mMath.ABCHex(RangeSelected.ColumnIndex) & RangeSelected.RowIndex + 1, get_DataRow(RangeSelected.RowIndex), RangeSelected)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub pn_Bottom_Paint(sender As Object, e As PaintEventArgs) Handles pn_Bottom.Paint
        If MeLoadOK Then
            ' Draws the panel's top border, stopping at the scroll bar's left edge, and its left
            ' border.
            Using BorderPen As New Pen(Color.FromArgb(CType(CType(172, Integer), Byte), CType(CType(168, Integer), Byte), CType(CType(153, Integer), Byte)))
                e.Graphics.DrawLine(BorderPen, 0, 0, Me.HScrollBar1.Left, 0)
                e.Graphics.DrawLine(BorderPen, 0, 0, 0, pn_Bottom.Height - 1)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Walks right edges from RowHeaderWidth by adding each column width from StartColumn through
    ''' ColIndex_MoreInfo. It returns the first column whose edge is within 2 pixels of x, or -1.
    ''' With a row header of 40 and widths 60 and 80, the edges are at 100 and 180. An x of 101
    ''' returns StartColumn, while 103 returns -1.
    ''' </summary>
    Private Function MouseInColumnRight(ByVal p As Point) As Integer
        If p.Y > ColumnHeaderHeight Then Return -1
        If p.X < RowHeaderWidth Then Return -1
        Dim Left As Integer = RowHeaderWidth
        For C As Integer = StartColumn To ColIndex_MoreInfo
            If C >= StartColumn Then
                Left += Me.Item(C)
                If Math.Abs(Left - p.X) < 3 Then
                    Return C
                End If
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Handles two of the checkboxes but reads all three into CurentHM.
    ''' </summary>
    Private Sub chk_CoTinhBGThoLai_CheckedChanged(sender As Object, e As EventArgs) Handles chk_CoTinhBGThoLai.CheckedChanged, chk_CoTinhBGNL.CheckedChanged
        If MeLoadOK = False Then Exit Sub
        Try
            With CurentHM
                .May_CoBuNguyenGia = chk_CoTinhBuNguyenGia.Checked
                .May_CoBuGiaNC = chk_CoTinhBGThoLai.Checked
                .May_CoBuGiaNL = chk_CoTinhBGNL.Checked
                ' Counts the enabled compensation kinds. Exactly one picks that kind's specific
                ' title; zero or more than one picks the general title.
                Dim n As Integer = 0
                If .May_CoBuNguyenGia Then n += 1
                If .May_CoBuGiaNC Then n += 1
                If .May_CoBuGiaNL Then n += 1
                If n = 1 Then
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
                ' The title is stored under this control's type name.
                Zendaria.TelteTro.mTelteTro.set_TieuDeBang(Me.GetType.Name, -1, txt_TieuDeBang)
            End With
            FillData()
            Draw()
            ' The parent's GridGiaM1 is refilled, and its detail menu handler is called with
            ' Nothing arguments so it reflects the new flags.
            With Me._MyParent.GridGiaM1
                .FillData()
                .mnu_HienBuGiaChiTiet_Click(Nothing, Nothing)
            End With
            ToolBar.mToolBar.EnableSaveButton(True)
        Catch ex As Exception
            mEEr.Report(ex, "chk_CoTinhBGThoLai_CheckedChanged", "", Nothing)
        End Try

    End Sub


    Private Sub CMS_Grid_Opening(sender As Object, e As CancelEventArgs) Handles CMS_Grid.Opening
        Try
            If RangeSelected Is Nothing Then Exit Sub
            ' Each opening first resets the delete and price-parameter items to disabled with
            ' default texts. They are re-enabled below from the clicked row's type.
            mnu_NCXoa.Enabled = False
            mnu_NLXoa.Enabled = False
            mnu_SuaThongSoBinhOnGia.Enabled = False
            mnu_NCXoa.Text = "Xóa nhân công lái máy"
            mnu_NLXoa.Text = "Xóa nhiên liệu"
            mnu_TuDongNoiSuyNguyenGiaGoc.Checked = CurentHM.TuDongNoiSuyNguyenGiaGoc
            mnu_TuDongNoiSuyNguyenGiaGoc.Visible = CurentHM.May_CoBuNguyenGia
            mnu_TuDongNoiSuyGiaGocNC.Checked = CurentHM.TuDongNoiSuyGiaGocNC
            Dim tinhTpLamDong As String = Converts.ToStr(cbTinhTP.Text, "")
            mnu_TuDongNoiSuyGiaGocNC.Enabled = tinhTpLamDong <> "Lâm Đồngzzz"
            mnu_TinhGiaGocNCLaiMay.Enabled = tinhTpLamDong <> "Lâm Đồngzzz" And Not mnu_TuDongNoiSuyGiaGocNC.Checked
            ' Lower rows cancel the menu, but only after the interpolation items above have been
            ' updated.
            If RangeSelected.RowIndex < 5 Then
                e.Cancel = True : Exit Sub
            End If
            Dim MyRow As DataRow = get_DataRow(RangeSelected.RowIndex)
            Dim LoaiHP As String = Converts.ToStr(get_DataRow(RangeSelected.RowIndex).Item("LoaiHP"), "")
            If LoaiHP = "NC" Then
                mnu_NCXoa.Text = "Xóa thợ lái: """ & MyRow.Item("TenVT") & """"
                mnu_NCXoa.Enabled = True
            ElseIf LoaiHP = "NL" Then
                mnu_NLXoa.Text = "Xóa nhiên liệu: """ & MyRow.Item("TenVT") & """"
                mnu_NLXoa.Enabled = True
                mnu_SuaThongSoBinhOnGia.Text = "Sửa thông số bình ổn giá """ & MyRow.Item("TenVT") & """"
                mnu_SuaThongSoBinhOnGia.Enabled = True
                ' The Tag carries MSVT and TenVT joined by ConstDefinition.sp_iDataRow for the
                ' parameter dialog.
                mnu_SuaThongSoBinhOnGia.Tag = Converts.ToStr(MyRow.Item("MSVT"), "") & ConstDefinition.sp_iDataRow & Converts.ToStr(MyRow.Item("TenVT"), "")
            End If

            MyRow = PrevMayRow(RangeSelected.RowIndex)
            ' LoaiHP is reused here to hold the TenVT of the row that PrevMayRow returns, which
            ' names the machine in the add items.
            LoaiHP = Converts.ToStr(MyRow.Item("TenVT"), "")
            mnu_NCThem.Text = "Thêm nhân công lái cho """ & LoaiHP & """"
            mnu_NLThem.Text = "Thêm nhiên liệu cho """ & LoaiHP & """"
            mnu_LoadGiaNL.Enabled = False
            mnu_SaveGiaNL.Enabled = False

            ' Load and save items are enabled only in the two price columns. Their text swaps the
            ' quoted column name, so they name the column that was clicked.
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

        Catch ex As Exception
            mEEr.Report(ex, "GridBGCM.CMS_Grid_Opening", "", Nothing)
        End Try
    End Sub

    Private Sub mnu_NCThem_Click(sender As Object, e As EventArgs) Handles mnu_NCThem.Click
        Try
            Dim MyRow As DataRow = PrevMayRow(RangeSelected.RowIndex)
            If MyRow Is Nothing Then Exit Sub
            Dim MSVTCM As String = MyRow.Item("MSVT")
            If MSVTCM = "" Then Exit Sub
            Dim VB As String = CurentHM.VanBanTinhGiaCM
            ' Loads the machine's norm string under the current VanBanTinhGiaCM and parses it into
            ' cDMMay.
            Dim CDMMAY As String = Zendaria.Mays.mMays.GetChuoiDinhMucMay(MSVTCM, VB, True, True, True, True, "", "", "")
            Dim MyMay As New cDMMay(CDMMAY)
            Dim f As New frmTraVT With {.ChuoiTimKiem = "", .LoaiHP = "NC"}
            ' The picker allows only plain selection; its insert and replace options are disabled.
            f.opt_Insert.Enabled = False : f.opt_ThayThe.Enabled = False
            f.ShowDialog()
            Dim MyVatTu As cVatTu = f.ChuoiVTChon : If MyVatTu Is Nothing Then Exit Sub
            ' The new entry gets coefficient 1.0. Nothing is written or saved unless ThoLais_Add
            ' returns True.
            If MyMay.ThoLais_Add(MyVatTu.MSVT, 1.0) Then
                ' The norm is written to MyCT and to the general store, then saved, and the grid
                ' is rebuilt.
                Zendaria.Mays.mMays.set_ChuoiDinhMucMay(MyCT, MSVTCM, VB, MyMay.ToChuoiDinhMucMay)
                Zendaria.Mays.mMays.set_ChuoiDinhMucMay(MSVTCM, VB, MyMay.ToChuoiDinhMucMay)
                DGCollection.DGCollect.Save("", True)
                FillData()
                Draw()
            End If

        Catch ex As Exception
            mEEr.Report(ex, "GridBGCM.mnu_NCThem_Click", "", Nothing)
        End Try
    End Sub

    Private Sub mnu_NCNLXoa_Click(sender As Object, e As EventArgs) Handles mnu_NCXoa.Click
        Try
            Dim VB As String = CurentHM.VanBanTinhGiaCM
            Dim myRow_CaMay = PrevMayRow(RangeSelected.RowIndex)
            If myRow_CaMay Is Nothing Then Exit Sub
            Dim myRow_ctCaMay = Me.get_DataRow(RangeSelected.RowIndex)
            Dim MSVTCM As String = Converts.ToStr(myRow_CaMay.Item("MSVT"), "")
            Dim LoaiHP_ctCaMay As String = Converts.ToStr(myRow_ctCaMay.Item("LoaiHP"), "")
            Dim MS_ctCaMay As String = Converts.ToStr(myRow_ctCaMay.Item("MSVT"), "")
            If MSVTCM = "" Or MS_ctCaMay = "" Then Exit Sub

            Dim CdmCaMay As String = Zendaria.Mays.mMays.GetChuoiDinhMucMay(MSVTCM, VB, True, True, True, True, "", "", "")
            Dim MyCaMay As New cDMMay(CdmCaMay)
            Dim bIsRemove As Boolean = False
            If LoaiHP_ctCaMay = "NC" Then
                ' The position among the machine's entries is the distance from the row just after
                ' the machine row. A machine at RowIndex 10 with the detail at 12 gives 1, and a
                ' negative result removes nothing.
                Dim Index As Integer = myRow_ctCaMay.Item("RowIndex") - (myRow_CaMay.Item("RowIndex") + 1)
                If Index >= 0 Then bIsRemove = MyCaMay.ThoLais_RemoveAt(Index)
            ElseIf LoaiHP_ctCaMay = "NL" Then
                ' Fuel entries are removed by their code rather than by position.
                bIsRemove = MyCaMay.NhienLieus_Remove(MS_ctCaMay)
            End If
            ' Writing and saving happen only when the removal reports success.
            If bIsRemove = True Then
                Zendaria.Mays.mMays.set_ChuoiDinhMucMay(MyCT, MSVTCM, VB, MyCaMay.ToChuoiDinhMucMay)
                Zendaria.Mays.mMays.set_ChuoiDinhMucMay(MSVTCM, VB, MyCaMay.ToChuoiDinhMucMay)
                DGCollection.DGCollect.Save("", True)
                FillData()
                Draw()
            End If

        Catch ex As Exception
            mEEr.Report(ex, "GridTinhGiaM.mnu_NCNLXoa_Click", "", Nothing)
        End Try
    End Sub

    Private Sub mnu_NLThem_Click(sender As Object, e As EventArgs)
        Try
            Dim MyRow As DataRow = PrevMayRow(RangeSelected.RowIndex)
            If MyRow Is Nothing Then Exit Sub
            Dim MSVTCM As String = MyRow.Item("MSVT")
            If MSVTCM = "" Then Exit Sub
            Dim VB As String = CurentHM.VanBanTinhGiaCM
            Dim CDMMAY As String = Zendaria.Mays.mMays.GetChuoiDinhMucMay(MSVTCM, VB, True, True, True, True, "", "", "")
            Dim MyMay As New cDMMay(CDMMAY)
            Dim f As New frmTraVT With {.ChuoiTimKiem = "", .LoaiHP = "NL"}
            f.opt_Insert.Enabled = False : f.opt_ThayThe.Enabled = False
            f.ShowDialog()
            Dim MyVatTu As cVatTu = f.ChuoiVTChon : If MyVatTu Is Nothing Then Exit Sub
            ' Fuel is added with a quantity of 0.0 and written without checking a result from the
            ' add.
            MyMay.NhienLieus_Add(MyVatTu.MSVT, 0.0)
            Zendaria.Mays.mMays.set_ChuoiDinhMucMay(MyCT, MSVTCM, VB, MyMay.ToChuoiDinhMucMay)
            Zendaria.Mays.mMays.set_ChuoiDinhMucMay(MSVTCM, VB, MyMay.ToChuoiDinhMucMay)
            DGCollection.DGCollect.Save("", True)
            FillData()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridBGCM.mnu_NLThem_Click", "", Nothing)
        End Try
    End Sub

    Private Sub chk_HienMSVT_CheckedChanged(sender As Object, e As EventArgs)
        ' Only redraws; showing component codes needs no FillData.
        HienMSThanhPhan = chk_HienMSVT.Checked
        Draw()
    End Sub


    Private Sub pn_Bottom_SizeChanged(sender As Object, e As EventArgs) Handles pn_Bottom.SizeChanged
        ' The scroll bar fills the width to the right of the checkbox, less the panel's right
        ' padding.
        Me.HScrollBar1.Width = pn_Bottom.Width - chk_HienMSVT.Right - pn_Bottom.Padding.Right
    End Sub
End Class
