' Builds and drives a cost grid held in the DataTable _Data. _FillData writes five heading rows
' (four of group TH, then a CH column-caption row), adds one row per distinct material from the
' current work item's materials table, and then recalculates everything. Before the grid is
' cleared, LuuLaiVTDaTinhCuoc packs the existing material rows into VTDaTinhCuoc under a
' code/name/unit key, and FillDataRow_CuocLines splits a string with the same row separator back
' into rows. Sheet settings live in the string hash _Infos, which each property setter creates on
' first use, and cb_DSBangCuoc lists the rate tables found as .txt files under the data folder.
' Mouse handlers on Pic_Main manage cell selection and column resizing, and treat row indexes 0 to
' 4 as headings.
Imports MiraLio
Imports MiraLio.WelroVan
Imports BrameNix
Imports RenreDex.Zendaria.TelteTro
Imports BrameNix.mEEr
Imports BrameNix.Converts
Imports BrameNix.ZentaLio
Imports MiraLio.Skins
Imports MiraLio.Skins.Cursors

Namespace CuocTC
	Partial Public Class cCuocTC_LaoCai
		Inherits cCuocTCSheet
		Implements MiraLio.Interfaces.iSoltaVex

#Region "Him member"

#End Region

		''' <summary>
		''' Splits CuocLines on sp_oDataRow into rows and each row on sp_iDataRow into cells. It
		''' puts STT into cell 1 of the first row only, stamps each row's RowIndex cell with the
		''' running counter and appends the row to _Data. RowIndex is ByRef, so the caller's counter
		''' ends one past the last added row: two lines starting at 12 are stored as 12 and 13 and
		''' leave RowIndex at 14. Returns False for an empty string or on any error, and rows added
		''' before an error stay in _Data.
		''' </summary>
		Private Function FillDataRow_CuocLines(ByVal CuocLines As String, ByVal STT As Integer, ByRef RowIndex As Integer) As Boolean
			Try
				If CuocLines = "" Then Return False
				Dim sA() As String = Split(CuocLines, ConstDefinition.sp_oDataRow)
				Dim sDat() As String

				For i As Integer = 0 To sA.Length - 1
					sDat = Split(sA(i), ConstDefinition.sp_iDataRow)
					If i = 0 Then
						sDat(1) = STT
					End If
					If BrameNix.Converts.ToStr(sDat(ColIndex_NhomHang), "").Trim = "" Then Dim nh As String = sDat(ColIndex_TenVT)
					sDat(ColIndex_RowIndex) = RowIndex
					_Data.Rows.Add(sDat)
					RowIndex += 1
				Next
				Return True
			Catch ex As Exception
				mEEr.Report(ex, "cCuocTC_LaoCai_CaoBang.FillDataRow_CuocLines", "", Nothing)
				Return False
			End Try
		End Function

		''' <summary>
		''' Rebuilds VTDaTinhCuoc from the current grid, so it must run before the grid is cleared.
		''' Rows of every group except TH, LU and CH are read in RowIndex order and grouped while
		''' consecutive rows share the key code, name, unit. Each group's rows are serialized with
		''' DataRow2Str and joined by sp_oDataRow.
		''' </summary>
		Friend Overrides Sub LuuLaiVTDaTinhCuoc()
			Try
				VTDaTinhCuoc = New Hashtable
				If _Data Is Nothing Then Return
				Dim drs() As DataRow = _Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
				If drs.Length = 0 Then Return
				Dim MSVT As String
				Dim TenVT As String
				Dim DVT As String
				Dim Key As String = ""
				Dim KeyNext As String
				Dim strLine As String = ""
				For i As Integer = 0 To drs.Length - 1
					Dim r As DataRow = drs(i)
					' Each cell is read through Range.Value rather than as raw text, matching how
					' _FillData writes heading cells with Range.ToStrX. The code is trimmed and
					' uppercased, but name and unit are kept as read, unlike the trimmed keys in
					' DSVLs. Rows with an empty code are skipped without ending the current group.
					MSVT = BrameNix.Converts.ToStr(New Range(1, 1, BrameNix.Converts.ToStr(r.Item("MSVT"), "")).Value, "").Trim.ToUpper
					If MSVT <> "" Then
						TenVT = BrameNix.Converts.ToStr(New Range(1, 1, BrameNix.Converts.ToStr(r.Item("TenVT"), "")).Value, "")
						DVT = BrameNix.Converts.ToStr(New Range(1, 1, BrameNix.Converts.ToStr(r.Item("DVTinh"), "")).Value, "")
						KeyNext = MSVT & ConstDefinition.sp_iDataRow & TenVT & ConstDefinition.sp_iDataRow & DVT
						' A new key closes the previous group. If a key appears again after a
						' different material, the first group is kept and the later one dropped,
						' so rows A, A, B, A store A with two rows and B with one.
						If KeyNext <> Key Then
							If Key <> "" Then
								If Not VTDaTinhCuoc.ContainsKey(Key) Then
									VTDaTinhCuoc.Add(Key, strLine)
								End If
							End If
							strLine = MiraLio.Converts.DataRow2Str(drs(i), -1)
							Key = KeyNext
						Else
							strLine &= ConstDefinition.sp_oDataRow & MiraLio.Converts.DataRow2Str(drs(i), -1)
						End If
					End If
					r = Nothing
				Next
				' The loop only closes a group when the next key starts, so the last group is
				' stored here.
				If Key <> "" Then
					If Not VTDaTinhCuoc.ContainsKey(Key) Then
						VTDaTinhCuoc.Add(Key, strLine)
					End If
				End If
			Catch ex As Exception
				mEEr.Report(ex, "cCuocTC_LaoCai.LuuLaiVTDaTinhCuoc", "", Nothing)
			End Try
		End Sub

#Region "Common properties"

		''' <summary>
		''' Falls back to 0 when there is no settings hash or the stored text is not a number; the
		''' setter creates the hash on first write.
		''' </summary>
		Friend Overrides Property LuongNCBocXep() As Double
			Get
				If _Infos Is Nothing Then Return 0
				Return BrameNix.Converts.ToDbl(_Infos.Item("LuongNCBocXep", CStr(0), False), 0)
			End Get
			Set(ceilValue As Double)
				If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
				_Infos.Item("LuongNCBocXep", "", True) = ceilValue
			End Set
		End Property


		''' <summary>
		''' Defaults to 1, not 0, when the hash is missing or the value does not parse.
		''' </summary>
		Friend Overrides Property HSDieuChinhGiaCuoc() As Double
			Get
				If _Infos Is Nothing Then Return 1
				Return BrameNix.Converts.ToDbl(_Infos.Item("HSDieuChinhGiaCuoc", CStr(1), True), 1)
			End Get
			Set(ceilValue As Double)
				If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
				_Infos.Item("HSDieuChinhGiaCuoc", "", True) = ceilValue
			End Set
		End Property


		Friend Overrides Property ThueVAT() As Double
			Get
				If _Infos Is Nothing Then Return 0
				Return BrameNix.Converts.ToDbl(_Infos.Item("ThueVAT", CStr(0), True), 0)
			End Get
			Set(ceilValue As Double)
				If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
				_Infos.Item("ThueVAT", "", True) = ceilValue
			End Set
		End Property

#End Region


#Region "Function"

#Region "Data control "

		''' <summary>
		''' Redraws the whole grid from the current work item and needs StartUpOK. When no rate
		''' table lines are loaded, it only selects the first table in cb_DSBangCuoc and returns
		''' True without touching the grid. If that list is empty, it goes on and fills the grid
		''' anyway.
		''' </summary>
		Public Function _FillData() As Boolean
			If Not StartUpOK Then Return False
			Try
				Dim ShowEmty As Boolean = False
				If _BangCuoc IsNot Nothing Then
					If _BangCuoc.DataLines IsNot Nothing Then ShowEmty = (_BangCuoc.DataLines.Length > 0)
				End If
				If Not ShowEmty Then
					If Me.cb_DSBangCuoc.Items.Count > 0 Then
						Me.cb_DSBangCuoc.SelectedIndex = 0
						Return True
					End If
				End If

				' Saves the existing material rows before DataClear wipes them.
				Me.LuuLaiVTDaTinhCuoc()

				Dim RowIndex As Integer

				StartRow = 0
				StartColumn = 0

				DataClear()

				RowIndex = 0

				Dim r0 As New Range(-1, -1, 0, 0)
				Dim drs() As DataRow
				Dim sTieuDebang As String = mTelteTro.TieuDeBang("CuocTC", -1)
				If sTieuDebang <> "" Then txt_TieuDeBang = sTieuDebang
				r0 = New Range(-1, -1, 0, 0)
				r0.Value = txt_TieuDeBang
				r0.Font = mFonts.TieuDeBangFont
				r0.Alignment = StringAlignment.Center
				' Heading rows carry group TH and explicit heights, 26 for the title and 20 for
				' the others. The cell text is the Range's ToStrX, taken after its value, font and
				' centering are set.
				_Data.Rows.Add(NewRowArr("", r0.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", RowIndex, 26, "", ""))
				RowIndex += 1
				r0 = New Range(-1, -1, 0, 0)
				r0.Value = BeginCTHeader & MyCT.TenCT
				r0.Font = mFonts.TenCongTrinhFont
				r0.Alignment = StringAlignment.Center
				_Data.Rows.Add(NewRowArr("", r0.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", RowIndex, 20, "", ""))
				RowIndex += 1
				r0 = New Range(-1, -1, 0, 0)
				r0.Value = BeginHMHeader & CurentHM.TenHM
				r0.Font = mFonts.TenHMFont
				r0.Alignment = StringAlignment.Center
				_Data.Rows.Add(NewRowArr("", r0.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", RowIndex, 20, "", ""))
				RowIndex += 1
				_Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", RowIndex, 20, "", ""))
				RowIndex += 1
				' The caption row is sized up to ColIndex_MoreInfo. Captions fill the leading
				' cells, and the bookkeeping columns after Nhom are set below. Group CH makes
				' LuuLaiVTDaTinhCuoc skip this row.
				Dim r1(ColIndex_MoreInfo) As Object
				If txt_TieuDeCot Is Nothing Then InitTieuDeCot()
				For i As Integer = 0 To txt_TieuDeCot.Length - 1
					r1(i) = txt_TieuDeCot(i)
				Next
				r1(ColIndex_Nhom) = "CH"
				r1(ColIndex_RowIndex) = RowIndex
				r1(ColIndex_Height) = 38
				r1(ColIndex_LastTime) = ""
				r1(ColIndex_MoreInfo) = ""
				_Data.Rows.Add(r1)
				RowIndex += 1
				' A locked work item shows only the five heading rows and returns False; the
				' Finally block still commits and refreshes.
				If CurentHM.isLock Then Return False

				' The materials table is built when it is missing, has no data table or has no
				' rows.
				If CurentHM.CTVT Is Nothing Then
					TaoCTVT()
				ElseIf CurentHM.CTVT.Data Is Nothing Then
					TaoCTVT()
				ElseIf CurentHM.CTVT.Data.Rows.Count = 0 Then
					TaoCTVT()
				End If

				' Rows are sorted by code, name and unit, and a material is merged with the row just
				' before it. Two rows with the same code but different names or units therefore
				' each get their own line.
				drs = CurentHM.CTVT.Data.Select("(LoaiHP='VL')AND(MSVT<>'ZV999')AND(VTGroup<>'TT')", "MSVT, TenVT, DVTinh")
				If drs IsNot Nothing Then
					If drs.Length > 0 Then
						Dim LastVT As String = ""
						Dim VT As String
						Dim STTTM As Integer = 1
						For i As Integer = 0 To drs.Length - 1
							VT = drs(i)("MSVT") & "<>" & drs(i)("TenVT") & "<>" & drs(i)("DVTinh")
							If VT <> LastVT Then
								FillDataRow(drs(i), STTTM, RowIndex)
								STTTM += 1
								LastVT = VT
							End If
						Next
					End If
				End If

				CalcAll()

				Dim r As DataRow = Me.DataRow(10)

				If r IsNot Nothing Then
					If MiraLio.Converts.CellValue(r, ColIndex_CuLy, 0, True) = 0 Then
					End If
				End If
				Return True
			Catch ex As Exception
				mEEr.Report(ex, "GridCuocTC.FillData", "", Nothing)
				Return False
			Finally
				' Runs on every exit from the Try, including the early returns, so added rows are
				' committed as unchanged and the scroll map is refreshed.
				If _Data IsNot Nothing Then _Data.AcceptChanges()
				Me.RefreshScrollMap()
			End Try
		End Function

#End Region

		''' <summary>
		''' Aligns the selection in cb_DSBangCuoc with the table name stored on the work item. With
		''' no selection, it sets the stored name as the text or else picks the first entry. With a
		''' selection, it replaces it only when the name differs ignoring case, and with no stored
		''' name it goes back to entry 0.
		''' </summary>
		Private Sub InitTenBangCuoc()
			Dim BangCuoc2 As String = ""
			If CurentHM IsNot Nothing Then BangCuoc2 = CurentHM.VL_TenBangCuocTC

			If (Me.cb_DSBangCuoc.SelectedIndex = -1) Then
				If BangCuoc2 <> "" Then
					Me.cb_DSBangCuoc.Text = BangCuoc2
				ElseIf Me.cb_DSBangCuoc.Items.Count > 0 Then
					Me.cb_DSBangCuoc.SelectedIndex = 0
				End If
			Else
				If BangCuoc2 <> "" Then
					If CStr(Me.cb_DSBangCuoc.Items(Me.cb_DSBangCuoc.SelectedIndex)).ToLower <> BangCuoc2.ToLower Then
						Me.cb_DSBangCuoc.Text = BangCuoc2
					End If
				Else
					Me.cb_DSBangCuoc.SelectedIndex = 0
				End If
			End If
		End Sub

		''' <summary>
		''' Counts material rows, that is, rows whose group is VT.
		''' </summary>
		Friend Function VLCount() As Integer
			If _Data Is Nothing Then Return 0
			Dim drs() As DataRow = _Data.Select("Nhom='VT'")
			If drs Is Nothing Then Return 0
			Dim vcount As Integer = drs.Length
			drs = Nothing
			Return vcount
		End Function

		''' <summary>
		''' Maps code, name and unit to the RowIndex of the first VT row found with that key, with
		''' the code trimmed and uppercased and the name and unit trimmed. The map is cached in
		''' _DSVLs. With no VT rows it returns Nothing and leaves _DSVLs as it was.
		''' </summary>
		Friend Overrides Function DSVLs() As Hashtable
			If _Data Is Nothing Then Return Nothing
			Dim drs() As DataRow = _Data.Select("Nhom='VT'")
			If drs Is Nothing Then Return Nothing
			If drs.Length = 0 Then Return Nothing
			Dim VTKey As String

			Dim vhash As New Hashtable
			For i As Integer = 0 To drs.Length - 1
				With drs(i)
					VTKey = BrameNix.Converts.ToStr(.Item("MSVT"), "").Trim.ToUpper
					VTKey &= ConstDefinition.sp_iDataRow & BrameNix.Converts.ToStr(.Item("TenVT"), "").Trim
					VTKey &= ConstDefinition.sp_iDataRow & BrameNix.Converts.ToStr(.Item("DVTinh"), "").Trim
					If Not vhash.ContainsKey(VTKey) Then vhash.Add(VTKey, .Item("RowIndex"))
				End With
			Next
			drs = Nothing
			_DSVLs = vhash
			Return vhash
		End Function

		''' <summary>
		''' Inserts one row after RowIndex for the material whose VT row is the last one at or above
		''' RowIndex. It copies that row's code, name, unit, slope coefficient and area coefficient,
		''' sets the transport mode to Gánh vác bộ and recalculates the new row. Returns False when
		''' no VT row lies at or above RowIndex, and also after a reported error.
		''' </summary>
		Friend Overrides Function ThemDongCuoc(ByVal RowIndex As Integer, Optional UnReDo As Boolean = True) As Boolean
			Try
				Dim drs() As DataRow = _Data.Select("(Nhom='VT')AND(RowIndex<=" & RowIndex & ")", "RowIndex")
				If drs Is Nothing Then Return False
				If drs.Length = 0 Then Return False
				Dim r As DataRow = drs(drs.Length - 1)
				Dim itm As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing
				' The undo item holds a clone of the table taken before the insert; a clone taken
				' after the change is passed to Store at the end.
				If UnReDo Then itm = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""), Nothing, Nothing)
				drs = RowAdd(RowIndex + 1, 1)
				If drs IsNot Nothing Then
					If drs.Length > 0 Then
						For i As Integer = 0 To drs.Length - 1
							With drs(i)
								.Item(ColIndex_MSVT) = r.Item(ColIndex_MSVT)
								.Item(ColIndex_TenVT) = r.Item(ColIndex_TenVT)
								.Item(ColIndex_DVTinh) = r.Item(ColIndex_DVTinh)
								.Item(ColIndex_HinhThucVC) = "Gánh vác bộ"
								.Item(ColIndex_HSDoDoc) = r.Item(ColIndex_HSDoDoc)
								.Item(ColIndex_HSKhuVuc) = r.Item(ColIndex_HSKhuVuc)
							End With
						Next
						Me.CalcRow(RowIndex + 1)
					End If
				End If

				Dim dtCuoc = CurentHM.GridData_CuocTC(True)
				RefreshScrollMap()
				Dim gr As Graphics = Nothing
				Draw(gr)
				If UnReDo Then _UnRedo.Store(itm, MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""))
				Return True
			Catch ex As Exception
				mEEr.Report(ex, "GridCuocVC.mnu_ChenDong_Click", "", Nothing)
			End Try
		End Function

#Region "Property"

		Public ReadOnly Property ColumnCount() As Integer
			Get
				If _Data Is Nothing Then Return 0
				Return _Data.Columns.Count
			End Get
		End Property

		''' <summary>
		''' Reads as True unless the key exists and parses to False, so a missing hash, an empty
		''' hash or a missing key all mean True. The setter stores the Boolean as text and adds the
		''' key if it is absent.
		''' </summary>
		Friend Property UseROUNDUP() As Boolean
			Get
				If _Infos Is Nothing Then Return True
				If _Infos.Count = 0 Then Return True
				If Not _Infos.ContainsKey("UseROUNDUP") Then Return True
				Return BrameNix.Converts.ToBool(_Infos.Item("UseROUNDUP", "", True), True)
			End Get
			Set(ByVal Value As Boolean)
				If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
				If _Infos.ContainsKey("UseROUNDUP") Then
					_Infos.Item("UseROUNDUP", "", True) = Value.ToString
				Else
					_Infos.Add("UseROUNDUP", Value.ToString)
				End If
			End Set
		End Property


		Friend Property BangCuoc() As cBieuCuocTC_LaoCai
			Get
				Return _BangCuoc
			End Get
			Set(ByVal Value As cBieuCuocTC_LaoCai)
				_BangCuoc = Value
			End Set
		End Property

#End Region

		''' <summary>
		''' Refills cb_DSBangCuoc with the names, without extension, of the .txt files in
		''' CuocVCThuCong\Mau_LaoCai under PathData(), creating both folders if needed. It selects
		''' the entry that exactly matches the stored TenBangCuocTC, case included, or else the last
		''' entry. With no files the index becomes -1.
		''' </summary>
		Friend Sub RefreshDanhMucBangCuoc()
			Try
				' The lock flag stays up while the list is cleared and refilled and comes down
				' before the final SelectedIndex assignment, so that assignment is the only
				' selection change made with the flag down.
				Lock_cb_DSBangCuoc_SelectedIndexChanged = True
				cb_DSBangCuoc.Items.Clear()
				If Not IO.Directory.Exists(PathData() & "CuocVCThuCong") Then MkDir(PathData() & "CuocVCThuCong")
				If Not IO.Directory.Exists(PathData() & "CuocVCThuCong\Mau_LaoCai") Then MkDir(PathData() & "CuocVCThuCong\Mau_LaoCai")
				Dim fls() As String = IO.Directory.GetFiles(PathData() & "CuocVCThuCong\Mau_LaoCai", "*.txt")
				Dim TenBangCuoc As String
				Dim CurentBC As String = ""
				Dim CurentIndex As Integer = -1
				If _Infos IsNot Nothing Then
					If _Infos.Item("TenBangCuocTC", "", True) <> "" Then
						CurentBC = _Infos.Item("TenBangCuocTC", "", True)
					End If
				End If
				If fls IsNot Nothing Then
					If fls.Length > 0 Then
						For i As Integer = 0 To fls.Length - 1
							TenBangCuoc = IO.Path.GetFileNameWithoutExtension(fls(i))
							cb_DSBangCuoc.Items.Add(TenBangCuoc)
							If CurentIndex = -1 Then
								If CurentBC = TenBangCuoc Then CurentIndex = i
							End If
						Next
					End If
				End If
				Lock_cb_DSBangCuoc_SelectedIndexChanged = False
				If CurentIndex < 0 Then CurentIndex = cb_DSBangCuoc.Items.Count - 1
				cb_DSBangCuoc.SelectedIndex = CurentIndex
			Catch ex As Exception
				mEEr.Report(ex, "RefreshDanhMucBangCuocTC", "", Nothing)
			End Try
		End Sub

		''' <summary>
		''' Sizes the caption array to end at ColIndex_Nhom; _FillData copies these captions into
		''' the leading cells of its caption row, and Nhom gets an empty caption.
		''' </summary>
		Friend Sub InitTieuDeCot()
			ReDim txt_TieuDeCot(ColIndex_Nhom)
			txt_TieuDeCot(ColIndex_State) = "State"
			txt_TieuDeCot(ColIndex_STT) = "STT"
			txt_TieuDeCot(ColIndex_MSVT) = "Mã hiệu"
			txt_TieuDeCot(ColIndex_TenVT) = "Tên vật liệu"
			txt_TieuDeCot(ColIndex_DVTinh) = "Đơn vị"
			txt_TieuDeCot(ColIndex_KLDonVi) = "Trọng lượng đơn vị"
			txt_TieuDeCot(ColIndex_NhomHang) = "Nhóm hàng"
			txt_TieuDeCot(ColIndex_HinhThucVC) = "Hình thức vận chuyển"
			txt_TieuDeCot(ColIndex_CuLy) = "Cự ly (m)"
			txt_TieuDeCot(ColIndex_CuocBocXep) = "Cước bốc xếp"
			txt_TieuDeCot(ColIndex_Cuoc10mDau) = "Cước 10m đầu"
			txt_TieuDeCot(ColIndex_Cuoc10mTiepTheo) = "Cước 10m tiếp"
			txt_TieuDeCot(ColIndex_HSDoDoc) = "HS độ dốc"
			txt_TieuDeCot(ColIndex_HSKhuVuc) = "HS khu vực"
			txt_TieuDeCot(ColIndex_ThanhTien) = "Thành tiền"
			txt_TieuDeCot(ColIndex_ChiPhiKhac) = "Chi phí khác (đ)"
			txt_TieuDeCot(ColIndex_TongCuoc) = "Tổng cước"
			txt_TieuDeCot(ColIndex_Nhom) = ""
		End Sub

#End Region

#Region "Events"

		''' <summary>
		''' A right click inside the current selection leaves it untouched and returns at once.
		''' Otherwise any edit is ended, the old highlight is erased and the new selection drawn.
		''' Shift extends the selection from StartSelectedCell, a press on the column captions while
		''' the resize cursor shows enters column-resize mode, and any other press selects a single
		''' cell.
		''' </summary>
		Friend Overrides Sub Pic_Main_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

			Try
				Dim r As Range
				If e.Button = MouseButtons.Right Then
					r = GetRange(e.Location, False)
					If RangeSelected IsNot Nothing Then
						If RangeSelected.ContainsCell(r) Then
							Exit Sub
						End If
					End If

				End If
				If _IsEditing Then EndEdit()
				SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, False)

				If My.Computer.Keyboard.ShiftKeyDown Then
					RangeSelected = GetRange(StartSelectedCell, GetRange(e.Location, False))
				Else
					MouseDownPoint = e.Location
					StartSelectedCell = GetRange(e.Location, False)
					' Resize mode records the column whose right border was hit and that column's
					' left edge, which MouseMove uses as the lower limit for the guide line. It
					' returns before the selection is redrawn.
					If e.Y < ColumnHeaderHeight AndAlso Pic_Main.Cursor = Cursor_VE_SIZEB Then
						MouseMode = "Resize Column"
						MouseDownColumn = MouseInColumnRight(e.Location)
						MouseDownColumnLeft = RenreDex.Zendaria.WelroVan.GridFunctions.ColumnLeft(MouseDownColumn, ColWidths, RowHeaderWidth, StartColumn)
						Exit Sub
					Else
						RangeSelected = StartSelectedCell
					End If
				End If
				SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, False)
				txt_Focus.Focus()
				Dim ri As Integer = SheetView.GetRowIndexFromY(e.Y, -1)
				' Selection change is reported only when the grid has rows.
				If _Data.Rows.Count > 0 Then
					DoRangeSelectionChanged()
				End If
			Catch ex As Exception
				mEEr.Report(ex, "GridCuocTC.Pic_Main_MouseDown", "", Nothing)
			End Try
		End Sub

		''' <summary>
		''' While resizing with the left button held, a refresh erases the previous guide line
		''' (FrontX &gt; 0 means one was drawn). A new dotted line is then drawn at the pointer if
		''' it is right of the column's left edge. Otherwise the pointer shape follows position:
		''' resize over a column border in the caption strip, down arrow elsewhere in that strip,
		''' cross over cells.
		''' </summary>
		Friend Overrides Sub Pic_Main_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

			Try
				If MouseMode = "Resize Column" AndAlso e.Button = MouseButtons.Left Then
					Dim gr As Graphics = Pic_Main.CreateGraphics
					If FrontX > 0 Then Pic_Main.Refresh()
					If e.X > MouseDownColumnLeft Then
						FrontX = e.X
						gr.DrawLine(GridDotPen, e.X, 0, e.X, Pic_Main.Height - 1)
					End If
					gr.Dispose()
				Else
					If e.Y < ColumnHeaderHeight Then
						If MouseInColumnRight(e.Location) >= 0 Then
							If Pic_Main.Cursor <> Cursor_VE_SIZEB Then Pic_Main.Cursor = Cursor_VE_SIZEB
						ElseIf Pic_Main.Cursor <> Cursor_Down Then
							Pic_Main.Cursor = Cursor_Down
						End If
						Exit Sub
					Else
						If Pic_Main.Cursor <> Cursor_Cross Then Pic_Main.Cursor = Cursor_Cross
						If e.Button = MouseButtons.Left Then
							' Dragging with the left button builds the range from
							' StartSelectedCell to the cell under the pointer.
							Dim CR As Range = GetRange(StartSelectedCell, GetRange(e.Location, True))
							If RangeSelected IsNot Nothing Then
								' A sum of 2 means a single cell, reported as the ABCHex column
								' label followed by the 1-based row number; addition binds before
								' &, so row index 7 shows as 8. Larger ranges read like 3R x 2C.
								' Nothing is raised for ranges starting in the five heading rows
								' or when there are no rows.
								If CR.ColumnCount + CR.RowCount = 2 Then
									If RowCount > 0 AndAlso CR.RowIndex > 4 Then
										RaiseEvent RangeSelectionChanged(mMath.ABCHex(CR.ColumnIndex) & CR.RowIndex + 1, Me.DataRow(CR.RowIndex), CR)
									End If
								Else
									If RowCount > 0 AndAlso CR.RowIndex > 4 Then
										RaiseEvent RangeSelectionChanged(CR.RowCount & "R x " & CR.ColumnCount & "C", Me.DataRow(CR.RowIndex), CR)
									End If
								End If
							End If
							If RangeSelected IsNot Nothing Then
								' The highlight is redrawn only when the range actually changed; a
								' range starting below the headings but before StartRow is stored
								' without drawing.
								If CR.RowIndex <> RangeSelected.RowIndex _
									Or CR.RowCount <> RangeSelected.RowCount _
									Or CR.ColumnIndex <> RangeSelected.ColumnIndex _
									Or CR.ColumnCount <> RangeSelected.ColumnCount Then
									If CR.RowIndex > 4 And CR.RowIndex < StartRow Then
										RangeSelected = CR
									Else
										SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
										RangeSelected = CR
										SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
									End If
									Pic_Main.Refresh()
								End If
							End If
						End If

					End If
				End If
			Catch ex As Exception
				mEEr.Report(ex, "GridCuocTC.Pic_Main_MouseMove", "", Nothing)
			End Try
		End Sub

#End Region

	End Class

End Namespace
