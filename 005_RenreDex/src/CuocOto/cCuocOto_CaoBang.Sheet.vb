' Written for the build: the Cao Bằng sheet's part of the shared grid cCuocOtoSheet that no part of it holds, from its own
' files: its layout (the 29 values its rows are filled with: Nhom 23, RowIndex 25, Height 26, total column W = 22), its
' column titles, rows drawn and input cells, its rule (cCuocOtoSheet.CaoBang.vb) and the handlers of its toolbar, bottom
' ticks and context menu.
Imports BrameNix.Converts
Imports BrameNix.ConstDefinition

Namespace CuocOto
    Partial Public Class cCuocOto_CaoBang

        Private CachTinhCuocOto As String = "Cao Bằng"

        ''' <summary>
        ''' Column order of the layout: a name's position is its column index, so the ColIndex_
        ''' values set in the constructor must match it, from NguonMua at 6 to MoreInfo at 28.
        ''' DataClear builds the table from these names, and NewRowArr sizes its rows by their
        ''' count.
        ''' </summary>
        Private Shared ReadOnly ColumnNames() As String = {"State", "STT", "MSVT", "TenVT", "DVTinh", "KLDonVi", "NguonMua", "GiaTB", _
            "BacHang", "HSBacHang", "PhuongTien", "HSPhuongTien", "LoaiDuong", "CuLy", "TongCuLy", "CuocCoBan", "ThanhTienVC", _
            "DMBocDo", "ThanhTienBocDo", "DMHaoHut", "ThanhTienHaoHut", "CuocKhac", "TongCuoc", "Nhom", "RowStyle", "RowIndex", _
            "Height", "LastTime", "MoreInfo"}

#Region "Rows"
        ''' <summary>
        ''' Starts an empty table of this layout, and any rows held before go with the old table.
        ''' </summary>
        Friend Overrides Sub DataClear()
            _Data = New DataTable
            For Each Name As String In ColumnNames
                ' RowIndex and Height are Int32, so the Select filters and sorts on RowIndex
                ' compare numbers and row 10 comes after row 9, not after row 1. Every other
                ' column is text and is matched with quoted values such as Nhom='VT'.
                _Data.Columns.Add(Name, If(Name = "RowIndex" OrElse Name = "Height", GetType(Int32), GetType(String)))
            Next
            ' RowIndex is the key, so no two rows can share an index. The Data setter gives the
            ' same key to a table that comes without one.
            _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
        End Sub

        ''' <summary>A row of its layout, its values in the order of its columns.</summary>
        Friend Overloads Function NewRowArr(ByVal ParamArray Values() As Object) As Object()
            ' The caller must give the values in ColumnNames order. The array is returned as
            ' given, with no padding to the 29 columns.
            Return Values
        End Function

        ''' <summary>The grid's blank row (RowAdd) in this layout: only its RowIndex and Height.</summary>
        Friend Overrides Function NewRowArr(ByVal iState As String, ByVal iSTT As String, ByVal iMSVT As String, ByVal iTenVT As String, ByVal iDVTinh As String, ByVal iKLDonVi As String, ByVal iBacHang As String, ByVal iHSBacHang As String _
                                            , ByVal iNguonMua As String, ByVal iPhuongTien As String, ByVal iHSPhuongTien As String, ByVal iLoaiDuong As String _
                                            , ByVal iCuLy As String, ByVal iTongCuLy As String _
                                            , ByVal iCuocCoBan As String, ByVal iCuocSauThue As String, ByVal iCuocTruocThue As String _
                                            , ByVal iDMNCBocDo As String, ByVal iCuocNangHa As String, ByVal iThanhTienBocDo As String, ByVal iGiaTB As String, ByVal iDMHaoHut As String, ByVal iTTHaoHut As String, ByVal iChiPhiKhac As String, ByVal iTongCuoc As String _
                                            , ByVal iNhom As String, ByVal iRowStyle As String, ByVal iRowIndex As String, ByVal iHeight As String _
                                            , ByVal iLastTime As String, ByVal iMoreInfo As String) As Object()
            ' An upper bound of 28 gives one cell per column. Each cell starts as an empty string,
            ' so the text columns hold "" rather than DBNull, and of the arguments only iRowIndex
            ' and iHeight are written.
            Dim Arr(ColumnNames.Length - 1) As Object
            For i As Integer = 0 To Arr.Length - 1
                Arr(i) = ""
            Next
            Arr(ColIndex_RowIndex) = iRowIndex
            Arr(ColIndex_Height) = iHeight
            Return Arr
        End Function

        Friend Overrides Sub InitTieuDeCot()
            ' Titles run from State to Nhom only. With Nhom at 23 the array has 24 slots, so
            ' RowStyle, RowIndex, Height, LastTime and MoreInfo get no title.
            ReDim txt_TieuDeCot(ColIndex_Nhom)
            txt_TieuDeCot(ColIndex_State) = ""
            txt_TieuDeCot(ColIndex_STT) = "STT"
            txt_TieuDeCot(ColIndex_MSVT) = "Mã hiệu"
            txt_TieuDeCot(ColIndex_TenVT) = "Tên vật liệu"
            txt_TieuDeCot(ColIndex_DVTinh) = "Đơn vị"
            txt_TieuDeCot(ColIndex_KLDonVi) = "Khối lượng đơn vị"
            txt_TieuDeCot(ColIndex_NguonMua) = "Nguồn mua"
            txt_TieuDeCot(ColIndex_GiaTB) = "Giá mua"
            txt_TieuDeCot(ColIndex_BacHang) = "Bậc hàng"
            txt_TieuDeCot(ColIndex_HSBacHang) = "Hệ số bậc hàng"
            txt_TieuDeCot(ColIndex_PhuongTien) = "Phương tiện"
            txt_TieuDeCot(ColIndex_HSPhuongTien) = "Hệ số P.tiện"
            txt_TieuDeCot(ColIndex_LoaiDuong) = "Loại đường"
            txt_TieuDeCot(ColIndex_CuLy) = "Cự ly"
            txt_TieuDeCot(ColIndex_TongCuLy) = "Tổng cự ly"
            txt_TieuDeCot(ColIndex_CuocCoBan) = "Cước cơ bản"
            txt_TieuDeCot(ColIndex_ThanhTienVC) = "Thành tiền"
            txt_TieuDeCot(ColIndex_DMBocDo) = "Định mức"
            txt_TieuDeCot(ColIndex_ThanhTienBocDo) = "Thành tiền"
            txt_TieuDeCot(ColIndex_DMHaoHut) = "Định mức"
            txt_TieuDeCot(ColIndex_ThanhTienHaoHut) = "Thành tiền"
            txt_TieuDeCot(ColIndex_CuocKhac) = "Chi phí khác (đ)"
            txt_TieuDeCot(ColIndex_TongCuoc) = "Tổng cước"
            txt_TieuDeCot(ColIndex_Nhom) = ""
        End Sub

        ''' <summary>
        ''' Pricing goes to CalcAll_CaoBang. CopyRoutes calls this after a copy, so the copied rows
        ''' are priced before the closing undo snapshot is taken.
        ''' </summary>
        Friend Overrides Function CalcAll() As Boolean
            Return CalcAll_CaoBang()
        End Function

        ''' <summary>
        ''' The event is declared in this class, and Visual Basic lets only the declaring class
        ''' raise it, so the shared grid raises it through this override.
        ''' </summary>
        Friend Overrides Sub RaiseRangeSelectionChanged(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal Range As MiraLio.WelroVan.Range)
            RaiseEvent RangeSelectionChanged(RangeDescription, DR, Range)
        End Sub
#End Region

#Region "Draw"
        Friend Overrides Sub Draw_LU(ByRef gr As Graphics, ByRef T As Integer)
            ' Rows drawn are the frozen ones (RowIndex below FreezeRowCount) plus those from
            ' StartRow on, in RowIndex order. With FreezeRowCount 8 and StartRow 20, rows 0–7 and
            ' 20 onward are drawn, and rows 8–19 are scrolled away. T goes by reference to
            ' DrawCellsRow for each row.
            For Each DR As DataRow In _Data.Select("((RowIndex>=" & StartRow & ")OR(RowIndex<" & FreezeRowCount & "))AND(Nhom='LU')", "RowIndex")
                DrawCellsRow(gr, DR, T)
            Next
        End Sub

        Friend Overrides Sub Draw_TieuDeCot(ByRef gr As Graphics, ByRef T As Integer)
            ' This uses the same visible-row filter for the column-title rows (Nhom 'CH'). Each
            ' row first gets a background band two default rows tall, starting right of the row
            ' headers, and then its cells are drawn in the title font at that height.
            For Each DR As DataRow In _Data.Select("((RowIndex>=" & StartRow & ")OR(RowIndex<" & FreezeRowCount & "))AND(Nhom='CH')", "RowIndex")
                gr.FillRectangle(ColumnTitleBGBrush, RowHeaderWidth, T, Pic_Main.Width, 2 * DefaultRowHeight)
                DrawCells(gr, DR, T, mFonts.TieuDeCotFont, 2 * DefaultRowHeight, 8)
            Next
        End Sub

        Friend Overrides Sub DrawDataRow(ByRef gr As Graphics, ByVal DR As DataRow, ByRef T As Integer)
            DrawCellsRow(gr, DR, T)
        End Sub

        ''' <summary>Besides the grid's input cells, a material's goods class, loading norm and other costs, and a leg's road class.</summary>
        Friend Overrides Function IsReadOnlyCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Boolean
            ' Rows 0–7 are the titles, and without a selection nothing here applies. Below the
            ' titles, for example, BacHang on row 12 gives False (editable) when that row's Nhom
            ' is 'VT', and gives True on a row of another group or an index with no row. The road
            ' class is editable on every row below the titles, and all other cases go to the base
            ' rule.
            If RowIndex > 7 AndAlso RangeSelected IsNot Nothing Then
                Select Case ColumnIndex
                    Case ColIndex_BacHang, ColIndex_DMBocDo, ColIndex_CuocKhac
                        Return DataRow(RowIndex) Is Nothing OrElse ToStr(DataRow(RowIndex)("Nhom"), "") <> "VT"
                    Case ColIndex_LoaiDuong
                        Return False
                End Select
            End If
            Return MyBase.IsReadOnlyCell(RowIndex, ColumnIndex)
        End Function
#End Region

#Region "Ticks below the sheet"
        Private Sub chk_AnVTKoTinhCuoc_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_AnVTKoTinhCuoc.CheckedChanged
            ' This skips while the sheet loads, before start-up ends, or with no table, so setting
            ' the tick while stored values are restored neither writes back nor redraws. The
            ' scroll map and drawing are refreshed only when ShowHideVatTuKhongTinhCuoc returns
            ' True.
            If Not MeLoadOK OrElse Not AppMain.StartUpOK OrElse _Data Is Nothing Then Exit Sub
            _Infos.Item("AnVTKoTinhCuoc", "", True) = chk_AnVTKoTinhCuoc.Checked
            If ShowHideVatTuKhongTinhCuoc(chk_AnVTKoTinhCuoc.Checked) Then
                RefreshScrollMap()
                Draw()
            End If
        End Sub

        Private Sub chk_CoDinhTieuDe_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_CoDinhTieuDe.CheckedChanged
            ' The scroll map is rebuilt before drawing, so Draw places the rows by the new
            ' frozen-title setting.
            CoDinhTieuDe = chk_CoDinhTieuDe.Checked
            RefreshScrollMap()
            Draw()
        End Sub

        ''' <summary>The loading costs (Định mức, Thành tiền) are shown and counted, or hidden and left out, with the wage row.</summary>
        Private Sub chk_TinhCPBocDo_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_TinhCPBocDo.CheckedChanged
            If Not MeLoadOK OrElse Not AppMain.StartUpOK OrElse _Data Is Nothing Then Exit Sub
            ' The field, the stored info, the two column widths and row 3's Height all follow the
            ' tick. A width of 0 hides a column, and 45 and 50 are the widths when it is shown.
            ' The scroll map is rebuilt only after all of these have changed, so the refresh sees
            ' the final layout.
            CoTinhChiPhiBocDo = chk_TinhCPBocDo.Checked
            _Infos.Item("CoTinhChiPhiBocDo", "", True) = CoTinhChiPhiBocDo
            ColWidths(ColIndex_DMBocDo) = If(CoTinhChiPhiBocDo, 45, 0)
            ColWidths(ColIndex_ThanhTienBocDo) = If(CoTinhChiPhiBocDo, 50, 0)
            DataRow(3).Item("Height") = If(CoTinhChiPhiBocDo, 0, -1)
            RefreshScrollMap()
            RefreshMe()
        End Sub

        Private Sub chk_TinhCPHaoHut_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_TinhCPHaoHut.CheckedChanged
            If Not MeLoadOK OrElse Not AppMain.StartUpOK OrElse _Data Is Nothing Then Exit Sub
            ' This works like the loading tick, but for the two waste columns, and no row's height
            ' changes.
            CoTinhChiPhiHaoHut = chk_TinhCPHaoHut.Checked
            _Infos.Item("CoTinhChiPhiHaoHut", "", True) = CoTinhChiPhiHaoHut
            ColWidths(ColIndex_DMHaoHut) = If(CoTinhChiPhiHaoHut, 45, 0)
            ColWidths(ColIndex_ThanhTienHaoHut) = If(CoTinhChiPhiHaoHut, 50, 0)
            RefreshScrollMap()
            RefreshMe()
        End Sub
#End Region

#Region "Toolbar and context menu"
        ''' <summary>"Tải bảng cước": brings rate tables into the table folder, then lists them again.</summary>
        Private Sub cmd_TaiBangCuoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_TaiBangCuoc.Click
            ' The dialog is modal, and the table list is reloaded only when the dialog reports a
            ' change.
            Dim vF As New frm_DownloadCVC
            vF.ShowDialog()
            If vF.HasChanged Then RefreshDanhMucBangCuoc()
        End Sub

        Private Sub mnu_AnDong_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Hides every row from the selection's top to its bottom (True hides, False shows).
            ' Nothing happens without a selection.
            If RangeSelected Is Nothing Then Exit Sub
            ShowHideRows(RangeSelected.RowIndex, RangeSelected.BottomRowIndex, True)
            RefreshScrollMap()
            Draw()
        End Sub

        ''' <summary>The hidden rows of the selection come back; a selection within the titles shows them all.</summary>
        Private Sub mnu_HienDong_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            If RangeSelected Is Nothing Then Exit Sub
            ' A selection of rows 2–5 shows rows 2 to LastRowIndex, while rows 10–15 shows only
            ' 10–15. Either way the range starts at the selection's top, not at row 0.
            ShowHideRows(RangeSelected.RowIndex, If(RangeSelected.BottomRowIndex < 8, LastRowIndex, RangeSelected.BottomRowIndex), False)
            RefreshScrollMap()
            Draw()
        End Sub

        ''' <summary>The rows of a material (code, name and unit) in a table, in RowIndex order.</summary>
        Private Shared Function VTRows(ByVal DT As DataTable, ByVal MSVT As Object, ByVal TenVT As Object, ByVal DVTinh As Object) As DataRow()
            ' Single quotes are doubled so an apostrophe in a name keeps the filter valid, and a
            ' null code, name or unit is matched as an empty string. All three must be equal, so a
            ' difference in any one makes a different material.
            Return DT.Select("(MSVT='" & ToStr(MSVT, "").Replace("'", "''") & "')AND(TenVT='" & ToStr(TenVT, "").Replace("'", "''") & _
                             "')AND(DVTinh='" & ToStr(DVTinh, "").Replace("'", "''") & "')", "RowIndex")
        End Function

        ''' <summary>
        ''' Gives a material (VTDRs) the route of another (NguonDRs): as many rows, each with the source's purchase
        ''' place, vehicle, road class, distance and other costs.
        ''' </summary>
        Private Sub GanCungDuong(ByVal NguonDRs() As DataRow, ByVal VTDRs() As DataRow)
            ' Nothing happens when either side has no rows.
            If VTDRs Is Nothing OrElse VTDRs.Length = 0 OrElse NguonDRs.Length = 0 Then Exit Sub
            Dim VT As DataRow = VTDRs(0)
            ' Surplus rows go first. With 4 rows against a source's 2, RowRemove starts at the
            ' third row's RowIndex and removes 2 rows.
            If VTDRs.Length > NguonDRs.Length Then RowRemove(CInt(VTDRs(NguonDRs.Length)("RowIndex")), VTDRs.Length - NguonDRs.Length)
            ' Missing rows are then added at the material's first row. With 1 row against 3, the
            ' loop runs for i = 2 and 3 and adds 2 rows.
            For i As Integer = VTDRs.Length + 1 To NguonDRs.Length
                ThemDongCuoc(CInt(VT("RowIndex")), False)
            Next
            ' Removal and insertion move row indexes, so the rows are looked up again, and if the
            ' count still differs nothing is copied. Only the route columns are copied, pairing
            ' rows in order, and the prices are left for CalcAll.
            VTDRs = VTRows(_Data, VT("MSVT"), VT("TenVT"), VT("DVTinh"))
            If VTDRs.Length <> NguonDRs.Length Then Exit Sub
            For i As Integer = 0 To NguonDRs.Length - 1
                For Each Col As String In New String() {"NguonMua", "PhuongTien", "HSPhuongTien", "LoaiDuong", "CuLy", "CuocKhac"}
                    VTDRs(i)(Col) = NguonDRs(i)(Col)
                Next
            Next
        End Sub

        ''' <summary>The materials (code, name, unit) of the rows from r1 to r2.</summary>
        Private Function SelectedVTs(ByVal r1 As Integer, ByVal r2 As Integer) As List(Of DataRow)
            ' Keeps one entry per material: its first material row (Nhom 'VT') with r1 ≤ RowIndex
            ' ≤ r2. Rows are read in RowIndex order, and a repeated key is skipped.
            Dim VTs As New List(Of DataRow)
            Dim Keys As New List(Of String)
            For Each dr As DataRow In _Data.Select("(Nhom='VT')AND(RowIndex>=" & r1 & ")AND(RowIndex<=" & r2 & ")", "RowIndex")
                ' sp_iDataRow between the parts keeps code 'AB' with name 'C' apart from code 'A'
                ' with name 'BC'.
                Dim Key As String = ToStr(dr("MSVT"), "") & sp_iDataRow & ToStr(dr("TenVT"), "") & sp_iDataRow & ToStr(dr("DVTinh"), "")
                If Keys.Contains(Key) Then Continue For
                Keys.Add(Key)
                VTs.Add(dr)
            Next
            Return VTs
        End Function

        ''' <summary>Copies the routes of the materials VTs from the table Nguon (this sheet's or another item's), priced again; False when none was found.</summary>
        Private Function CopyRoutes(ByVal Nguon As DataTable, ByVal VTs As List(Of DataRow), Optional ByVal NguonVT As DataRow = Nothing) As Boolean
            If Nguon Is Nothing OrElse VTs.Count = 0 Then Return False
            ' The undo item holds a copy of the table before any change. The after-copy is stored
            ' with it at the end, so one Undo takes back the whole copy.
            Dim ut As New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""), Nothing, Nothing)
            Dim Num As Integer = 0
            For Each VT As DataRow In VTs
                ' With NguonVT, every material takes that one material's route. Without it, each
                ' material is looked up in Nguon by its own code, name and unit.
                Dim Src As DataRow = If(NguonVT, VT)
                Dim NguonDRs() As DataRow = VTRows(Nguon, Src("MSVT"), Src("TenVT"), Src("DVTinh"))
                ' Materials not found in Nguon are left unchanged, and Num counts the ones found.
                If NguonDRs.Length = 0 Then Continue For
                GanCungDuong(NguonDRs, VTRows(_Data, VT("MSVT"), VT("TenVT"), VT("DVTinh")))
                Num += 1
            Next
            ' With no match nothing has changed, so there is no pricing, no redraw and no undo
            ' step.
            If Num = 0 Then Return False
            ' Pricing comes before AcceptChanges and the closing snapshot, so the stored
            ' after-state holds the new prices.
            CalcAll()
            _Data.AcceptChanges()
            RefreshScrollMap()
            Draw()
            _UnRedo.Store(ut, MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""))
            Return True
        End Function

        ''' <summary>The freight table of another work item, as it keeps it.</summary>
        Private Shared Function DataHM(ByVal iHMIndex As Integer) As DataTable
            ' Returns Nothing for a negative index, an index past the last item, or the current
            ' item, whose table is this sheet's _Data.
            If iHMIndex < 0 OrElse iHMIndex = AppMain.HMIndex OrElse iHMIndex > AppMain.MyCT.HangMucs.Count - 1 Then Return Nothing
            Dim GridData As MiraLio.EtaData.StringHash = AppMain.MyCT.HangMucs(iHMIndex).GridData_CuocOto(False)
            ' A missing grid store, or a store with no "Data" entry, also gives Nothing. Otherwise
            ' the stored string is decompressed and read back into a table.
            If GridData Is Nothing OrElse Not GridData.ContainsKey("Data") Then Return Nothing
            Return RenreDex.EtaMDB.MDBFunctions.Str2DataTable(Global.FenveVia.Compression.CompressFuns.DeCompressString(GridData.Item("Data", "", True), ""))
        End Function

        ''' <summary>The routes of the selected materials from the same materials of another work item.</summary>
        Friend Overrides Function CopyCungDuongTuHMKhac(ByVal iHMIndex As Integer) As Boolean
            ' A selection is needed, and only the selected materials are copied. A Nothing table
            ' from DataHM makes CopyRoutes return False.
            If RangeSelected Is Nothing Then Return False
            Return CopyRoutes(DataHM(iHMIndex), SelectedVTs(RangeSelected.RowIndex, RangeSelected.BottomRowIndex))
        End Function

        ''' <summary>Lists the other work items; each entry's Tag holds the item's index.</summary>
        Private Sub mnu_CopyCuoctuHM_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_CopyCuoctuHM.DropDownOpening
            ' The list is cleared first so each opening lists every item once. The current item is
            ' left out because its routes are this sheet's own.
            mnu_CopyCuoctuHM.DropDownItems.Clear()
            For i As Integer = 0 To AppMain.MyCT.HangMucs.Count - 1
                If i <> AppMain.HMIndex Then mnu_CopyCuoctuHM.DropDownItems.Add(AppMain.MyCT.HangMucs(i).TenHM).Tag = i
            Next
        End Sub

        ''' <summary>Every material of this sheet that the chosen work item also holds takes its route there.</summary>
        Private Sub mnu_CopyCuoctuHM_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnu_CopyCuoctuHM.DropDownItemClicked
            ' All materials of the sheet, from row 0 to LastRowIndex, are matched. A Tag that
            ' isn't a number becomes -1, for which DataHM gives Nothing, so nothing is copied.
            CMS_Main.Close()
            If _Data Is Nothing Then Exit Sub
            CopyRoutes(DataHM(ToInt(e.ClickedItem.Tag, -1)), SelectedVTs(0, LastRowIndex))
        End Sub

        ''' <summary>Lists the other materials of this sheet; each entry's Tag holds its first row.</summary>
        Private Sub mnu_CopyCungDuong_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_CopyCungDuong.DropDownOpening
            mnu_CopyCungDuong.DropDownItems.Clear()
            If RangeSelected Is Nothing OrElse _Data Is Nothing Then Exit Sub
            ' The row PrevVLRow returns for the selection's top is left out when it is the same
            ' DataRow object as a material's first row. Entries show only the name, and the Tag
            ' keeps the first row's RowIndex for the click.
            Dim Cur As DataRow = PrevVLRow(RangeSelected.RowIndex)
            For Each VT As DataRow In SelectedVTs(0, LastRowIndex)
                If Cur IsNot Nothing AndAlso VT Is Cur Then Continue For
                mnu_CopyCungDuong.DropDownItems.Add(ToStr(VT("TenVT"), "")).Tag = VT("RowIndex")
            Next
        End Sub

        ''' <summary>The selected materials take the route of the chosen one.</summary>
        Private Sub mnu_CopyCungDuong_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnu_CopyCungDuong.DropDownItemClicked
            CMS_Main.Close()
            If RangeSelected Is Nothing OrElse _Data Is Nothing Then Exit Sub
            ' The Tag's RowIndex is looked up again, and nothing is done if no row holds it.
            Dim NguonVT As DataRow = DataRow(ToInt(e.ClickedItem.Tag, -1))
            If NguonVT Is Nothing Then Exit Sub
            ' The source is a copy of the table, so the chosen material's rows keep their values
            ' and indexes while rows of _Data are removed or added during the copy.
            CopyRoutes(_Data.Copy, SelectedVTs(RangeSelected.RowIndex, RangeSelected.BottomRowIndex), NguonVT)
        End Sub
#End Region

    End Class
End Namespace
