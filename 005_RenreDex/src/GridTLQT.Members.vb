Imports MiraLio.WelroVan
Imports MiraLio.EtaUnReDo

''' <summary>
''' Written for the build: the members of the quantities sheet that its files call but that stand in
''' none of them (event types, the row indexer, EndEdit, the header ranges and their drawing).
''' </summary>
Partial Public Class GridTLQT
    Inherits System.Windows.Forms.UserControl

    Public Delegate Sub BeforeRangeSelectionChangedEventHandler()
    Public Delegate Sub RangeSelectionChangedEventHandler(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal RowIndex As Integer, ByVal ColumnIndex As Integer)

    ''' <summary>Colour of a cell whose material has no price in the price table.</summary>
    Friend ErrorCellColorLight As Color = Color.FromArgb(255, 230, 230)

    ''' <summary>Columns checked before a row is removed (mnu_RowRemove_Click).</summary>
    Private Enum eD
        IDX = 1
        MSHieu = 2
        MaHieuVT = 2
        TenCVVT = 3
        Val0Ex = 5
        Val0s = 12
        DonGia = 13
    End Enum

    ''' <summary>The data row of sheet row RowIndex (Nothing past the data).</summary>
    Default Friend ReadOnly Property Item(ByVal RowIndex As Integer) As DataRow
        Get
            Return TLData(RowIndex)
        End Get
    End Property

    Friend ReadOnly Property Row(ByVal RowIndex As Integer) As DataRow
        Get
            Return TLData(RowIndex)
        End Get
    End Property

    Private Function PointInRectangle(ByVal p As Point, ByVal r As Rectangle) As Boolean
        Return r.Contains(p)
    End Function

    ''' <summary>
    ''' Ends the edit of the selected cell: the typed text goes into the cell (Save_txt_Focus), the
    ''' sheet is recalculated and the change is stored for undo. A text that cannot be stored
    ''' leaves Msg = "Formula Error" and the editor open.
    ''' </summary>
    Friend Function EndEdit(Optional ByRef Msg As String = "") As Boolean
        Msg = ""
        If Not _IsEditing Then Return True
        If RangeSelected Is Nothing OrElse TLData Is Nothing Then
            CancelEdit()
            Return False
        End If
        If txt_Focus.Text = BeginEdit_Value Then
            CancelEdit()
            Return True
        End If

        Dim U As New cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(TLData.Data, "GridTLQT"), Nothing, Nothing)
        If MiraLio.EtaDataTable.mDataTable.OutOfMemory Then
            _UnRedo.Clear(True, True)
            U = New cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(TLData.Data, "GridTLQT"), Nothing, Nothing)
        End If

        Try
            If Not Save_txt_Focus() Then
                CancelEdit()
                Return False
            End If
            If RangeSelected.ColumnIndex >= 6 AndAlso RangeSelected.ColumnIndex <= 10 Then EndEdit_DaiRongCao(RangeSelected.RowIndex)
            ' A quantity description typed into a row's name (column 3) sets its KLPhu and the SUM of the work above.
            If RangeSelected.ColumnIndex = 3 Then TLData.RefreshRow(RangeSelected.RowIndex)
            TLData.CalcSheet(-1)
        Catch ex As Exception
            mEEr.Report(ex, "GridTLQT.EndEdit", txt_Focus.Text)
            Msg = "Formula Error"
            Return False
        End Try

        DanhDauSaiLechDG(False, 0)
        _UnRedo.Store(U, MiraLio.EtaDataTable.mDataTable.Clone(TLData.Data, "GridTLQT"))
        AppMain.DA.Changed = True
        CancelEdit()
        Draw()
        Return True
    End Function

    ''' <summary>
    ''' Lays out the five header rows: table title (row 0), project (1), item (2), the captions of
    ''' the column groups (row 3) and the column titles (row 4; columns outside a group span rows 3
    ''' and 4).
    ''' </summary>
    Friend Sub InitHeaderRanges()
        If RowTops Is Nothing Then GetRowTops()
        TaoMangTieuDeCot()
        Dim w As Integer = Math.Max(ColumnRight(Columns.Length - 1) - RowHeaderWidth, 0)
        rTieuDeBang = New Range(0, 0, 1, Columns.Length, RowHeaderWidth, RowTops(0), w, RowHeights(0), txt_TieuDeBang, "", mFonts.TieuDeBangFont, mStringFormats.StrFormatMiddleCenter)
        Dim TenCT As String = "", TenHM As String = ""
        If AppMain.DA IsNot Nothing Then
            If AppMain.MyCT IsNot Nothing Then TenCT = AppMain.MyCT.TenCT
            If AppMain.MyGD IsNot Nothing Then TenHM = AppMain.MyGD.TenHM
        End If
        rTenCongTrinh = New Range(1, 0, 1, Columns.Length, RowHeaderWidth, RowTops(1), w, RowHeights(1), "Công trình: " & TenCT, "", mFonts.TenCongTrinhFont, mStringFormats.StrFormatMiddleLeft)
        rTenHangMuc = New Range(2, 0, 1, Columns.Length, RowHeaderWidth, RowTops(2), w, RowHeights(2), "Hạng mục: " & TenHM, "", mFonts.TenHMFont, mStringFormats.StrFormatMiddleLeft)
        rDienGiaiKL = HeaderGroup(5, 10, txt_DienGiaiKL)
        rDonGia = HeaderGroup(13, 16, txt_DonGia)
        rThanhTien = HeaderGroup(17, 20, txt_ThanhTien)
        rHeSoDieuChinh = HeaderGroup(21, 23, txt_HSDieuChinh)
        For i As Integer = 0 To Columns.Length - 1
            Dim InGroup As Boolean = (i >= 5 AndAlso i <= 10) OrElse (i >= 13)
            Dim rI As Integer = If(InGroup, 4, 3)
            Dim h As Integer = If(InGroup, RowHeights(4), RowHeights(3) + RowHeights(4))
            Dim L As Integer = ColumnLeft(i)
            Dim cw As Integer = If(L < 0, 0, Columns(i).Width)
            If L < 0 Then L = RowHeaderWidth
            rTieuDeCot(i) = New Range(rI, i, If(InGroup, 1, 2), 1, L, RowTops(rI), cw, h, txt_ColHeaders(i), "", mFonts.TieuDeCotFont, mStringFormats.StrFormatMiddleCenter)
        Next
    End Sub

    Private Function HeaderGroup(ByVal c1 As Integer, ByVal c2 As Integer, ByVal txt As String) As Range
        Dim L As Integer = ColumnLeft(Math.Max(c1, StartColumn))
        If L < 0 Then L = RowHeaderWidth
        Dim R As Integer = ColumnRight(c2)
        If R < L Then R = L
        Return New Range(3, c1, 1, c2 - c1 + 1, L, RowTops(3), R - L, RowHeights(3), txt, "", mFonts.TieuDeCotFont, mStringFormats.StrFormatMiddleCenter)
    End Function

    ''' <summary>Paints the header strips, the row numbers 1 to 5 and the header ranges into gr.</summary>
    Private Sub DrawHeaders()
        Try
            If rTieuDeBang Is Nothing Then InitHeaderRanges()
            Using HeaderBrush As New SolidBrush(HeaderBackColor)
                gr.FillRectangle(HeaderBrush, New Rectangle(0, 0, PicSize.Width, ColumnHeaderHeight))
                gr.DrawRectangle(HeaderGridPen, New Rectangle(0, 0, PicSize.Width, ColumnHeaderHeight))
                gr.FillRectangle(HeaderBrush, New Rectangle(0, 0, RowHeaderWidth, PicSize.Height))
            End Using
            gr.DrawRectangle(HeaderGridPen, New Rectangle(0, 0, RowHeaderWidth, PicSize.Height))
            For i As Integer = 0 To 4
                ReDrawRowHeaderCell(gr, i, RowTops(i), RowHeaderWidth, RowHeights(i))
            Next
            For Each r As Range In New Range() {rTieuDeBang, rTenCongTrinh, rTenHangMuc}
                gr.FillRectangle(Brushes.White, r.Rectangle)
                r.Draw(gr, False)
            Next
            For Each r As Range In New Range() {rDienGiaiKL, rDonGia, rThanhTien, rHeSoDieuChinh}
                If r.Width > 0 Then
                    gr.FillRectangle(ColumnTitleBGBrush, r.Rectangle)
                    r.Draw(gr, False)
                    gr.DrawRectangle(AppMain.GridPen, r.Rectangle)
                End If
            Next
            For i As Integer = 0 To Columns.Length - 1
                If rTieuDeCot(i) IsNot Nothing AndAlso rTieuDeCot(i).Width > 0 Then
                    gr.FillRectangle(ColumnTitleBGBrush, rTieuDeCot(i).Rectangle)
                    rTieuDeCot(i).Draw(gr, False)
                    gr.DrawRectangle(AppMain.GridPen, rTieuDeCot(i).Rectangle)
                End If
            Next
        Catch ex As Exception
            mEEr.Report(ex, "GridTLQT.DrawHeaders", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Shows the note of a changed norm (mDMSuaDoiNote.GetDMNote) beside the code cell under the mouse;
    ''' hides it elsewhere. OldDMNoteInitRowIndex keeps the row the note belongs to.
    ''' </summary>
    Private Sub InitShowDMNote(ByVal MousePoint As Point)
        Try
            Dim RowIndex As Integer = GetRowIndexFromY(MousePoint.Y, False)
            Dim ColIndex As Integer = GetColumnIndexFromX(MousePoint.X, False)
            If Not GhiChuDMSuaDoi OrElse RowIndex < 5 OrElse ColIndex <> 2 Then
                pn_DMNote.Visible = False
                Return
            End If
            If pn_DMNote.Visible AndAlso OldDMNoteInitRowIndex = RowIndex Then Return
            Dim DR As DataRow = TLData(RowIndex)
            If DR Is Nothing OrElse Not NoteDM.mDMSuaDoiNote.DMThayDoi(DR) OrElse Not NoteDM.mDMSuaDoiNote.GetDMNote(DR, rtxt_DMInfo, lk_TaiDM) Then
                pn_DMNote.Visible = False
                Return
            End If
            OldDMNoteInitRowIndex = RowIndex
            Dim Rec As Rectangle = GetRectangle(New MiraLio.WelroVan.Range(RowIndex, ColIndex, ""))
            pn_DMNote.Left = Rec.Right + 8
            pn_DMNote.Top = Math.Max(0, Math.Min(Rec.Top, Pic_Main.Height - pn_DMNote.Height))
            pn_DMNote.Visible = True
        Catch ex As Exception
            mEEr.Report(ex, "GridTLQT.InitShowDMNote", "", Nothing)
        End Try
    End Sub

    ''' <summary>Applies the changed norm of the noted row from the unit-price book that holds it.</summary>
    Private Sub cmd_ApDungDM_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmd_ApDungDM.Click
        Try
            pn_DMNote.Visible = False
            Dim DR As DataRow = TLData(OldDMNoteInitRowIndex)
            If DR Is Nothing Then Return
            Dim ss() As String = Split(BrameNix.Converts.ToStr(rtxt_DMInfo.Tag, ""), ConstDefinition.sp_iDataRow)
            If ss.Length < 2 OrElse ss(1) = "" Then Return
            Dim U As New cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(TLData.Data, "GridTLQT"), Nothing, Nothing)
            For Each dg In DGCollection.DGCollect.getDonGias
                If dg IsNot Nothing AndAlso dg.ContainsCV(ss(1)) Then
                    If NoteDM.mDMSuaDoiNote.CapNhatDM(DR, dg, ss(1), ThayTenCVKhiTraLaiCV) Then
                        TLData.CalcSheet(-1)
                        DanhDauSaiLechDG(False, 0)
                        _UnRedo.Store(U, MiraLio.EtaDataTable.mDataTable.Clone(TLData.Data, "GridTLQT"))
                        AppMain.DA.Changed = True
                        Draw()
                    End If
                    Exit For
                End If
            Next
        Catch ex As Exception
            mEEr.Report(ex, "GridTLQT.cmd_ApDungDM_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>Keeps the row's norm and closes the note.</summary>
    Private Sub cmd_KoApDungDM_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmd_KoApDungDM.Click
        pn_DMNote.Visible = False
    End Sub

    Private Sub pn_DMNote_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles pn_DMNote.Paint, pn_DMNoteBottom.Paint
        Dim c As Control = CType(sender, Control)
        e.Graphics.DrawRectangle(Pens.DimGray, New Rectangle(0, 0, c.Width - 1, c.Height - 1))
    End Sub

    ''' <summary>
    ''' "Lấy công việc từ Dự toán": the works of the item's estimate (AppMain.CurentHM, the works' item whose
    ''' settlement stage the sheet shows), with the estimate's unit prices, in the work search; the picked ones are
    ''' laid in from the selected row as the sheet's own search box lays them (UTraCV1_CVSelected).
    ''' </summary>
    Private Sub mnu_SelectCVDuToan_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_SelectCVDuToan.Click
        Try
            If RangeSelected Is Nothing OrElse RangeSelected.RowIndex < 5 Then Exit Sub
            Dim HM As Zendaria.EtaData.cHangMuc = AppMain.CurentHM
            If HM Is Nothing OrElse HM.TLData Is Nothing Then Exit Sub
            Dim Works As New List(Of ElriNia.CongViec)
            For Each dr As DataRow In HM.TLData.Data.Select("(MSCV<>'')AND(MSCV<>'Ñ')AND(MSCV NOT LIKE '#*')AND(MSCV<>'@')", "RowIndex")
                Dim cv As New ElriNia.CongViec With {.State = "", .LastTime = "", .MoreInfo = ""}
                cv.MSCV = BrameNix.Converts.ToStr(dr("MSCV"), "")
                cv.TenCV = BrameNix.Converts.ToStr(dr("TenCV"), "")
                cv.DVTinh = BrameNix.Converts.ToStr(dr("DVTinh"), "")
                cv.DGVL = CStr(MiraLio.GetCellDouble(BrameNix.Converts.ToStr(dr("DGVL"), ""), 0))
                cv.DGVLp = CStr(MiraLio.GetCellDouble(BrameNix.Converts.ToStr(dr("DGVLp"), ""), 0))
                cv.DGNC = CStr(MiraLio.GetCellDouble(BrameNix.Converts.ToStr(dr("DGNC"), ""), 0))
                cv.DGM = CStr(MiraLio.GetCellDouble(BrameNix.Converts.ToStr(dr("DGM"), ""), 0))
                cv.TenDG = BrameNix.Converts.ToStr(dr("TenDG"), "")
                Works.Add(cv)
            Next
            Using frm As New frmTraCV
                frm.UTraCV1.ShowWorks(Works)
                If frm.ShowDialog() = DialogResult.OK AndAlso frm.CheckedData IsNot Nothing AndAlso frm.CheckedData.Count > 0 Then UTraCV1_CVSelected(frm.CheckedData)
            End Using
        Catch ex As Exception
            mEEr.Report(ex, "GridTLQT.mnu_SelectCVDuToan_Click", "", Nothing)
        End Try
    End Sub
End Class
