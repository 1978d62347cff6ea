' Builds a sheet with one line per material used by the current item and keeps it in step with the
' item's data. _FillData first calls LuuLaiVTDaTinhCuoc to save the sheet's existing material
' lines into VTDaTinhCuoc, then clears the sheet and writes eight header rows. It then calls
' FillDataRow once for each distinct material, which replays the saved lines for that material or
' else builds a fresh row. Settings such as the handling wage, the two fuel prices and the
' adjustment factor live in the shared _Infos hash. nsCuoc interpolates a base rate by road type
' and distance, and nsCuocThem raises or lowers that rate by the fuel-price gap.
Imports MiraLio
Imports MiraLio.Converts
Imports MiraLio.WelroVan
Imports MiraLio.EtaData
Imports MiraLio.EtaDataTable
Imports MiraLio.EtaUnReDo
Imports MiraLio.mFonts
Imports MiraLio.mResource
Imports BrameNix
Imports BrameNix.ConstDefinition
Imports BrameNix.Converts
Imports BrameNix.mEEr
Imports BrameNix.mEnums
Imports BrameNix.VO

Imports RenreDex.Zendaria.EtaData
Imports RenreDex.Zendaria.TelteTro
Imports RenreDex.Zendaria.DanhGiaNhaThau

Imports RenreDex.ToolBar

Imports System.Runtime.InteropServices

Imports SpreadsheetGear


Namespace CuocOto
Partial Public Class cCuocOto_CaoBangThem
	Inherits cCuocOtoSheet
	Implements Interfaces.iSoltaVex

#Region "Fill VT"


	''' <summary>
	''' Adds the rows for one material and advances RowIndex past them. A material already cached
	''' under the key code+name+unit is rebuilt from its saved lines, keeping only the fresh average
	''' price. Otherwise one new "VT" row is built with its grade, coefficient, weight factor and
	''' default vehicle and road values.
	''' </summary>
	Friend Overrides Function FillDataRow(ByVal DR As DataRow, ByVal STT As Integer, ByRef RowIndex As Integer) As Boolean
		Try
			With DR
				Dim MSVT As String = BrameNix.Converts.ToStr(.Item("MSVT"), "").Trim.ToUpper
				Dim TenVT As String = BrameNix.Converts.ToStr(.Item("TenVT"), "")
				Dim DVTinh As String = BrameNix.Converts.ToStr(.Item("DVTinh"), "")
				Dim ThanhTien As Double
				Dim _VTKey As String = MSVT.ToUpper & sp_iDataRow & TenVT & sp_iDataRow & DVTinh
				Dim TyTrong As Double = 1
				Dim BacHang As String
				Dim HeSo As Double = 1

				' The stored GiaTB text is passed through a Range and its Value is taken, so a
				' formatted cell string yields its plain number. Text that cannot be read gives 0.
				ThanhTien = BrameNix.Converts.ToDbl((New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr((DR.Item("GiaTB")), ""))).Value, 0)
				If VTDaTinhCuoc.ContainsKey(_VTKey) = True Then
					Return FillDataRow_CuocLines(CStr(VTDaTinhCuoc(_VTKey)), STT, RowIndex, ThanhTien)
				End If

				' The grade comes from the collection by code first. Only when that is empty is it
				' detected from the name and a coefficient looked up, so a grade found by code
				' keeps HeSo = 1.
				BacHang = DGCollection.DGCollect.GetBacHang(MSVT)
				If BacHang = "" Then
					BacHang = mCuocOto.AutoDetectBacHang(TenVT)

					If BacHang <> "" Then

						' The grade table is loaded on first use.
						If BacHangs.Count = 0 Then InitBacHang()

						If BacHangs.ContainsKey(BacHang) Then
							HeSo = BrameNix.Converts.ToDbl(BacHangs(BacHang), 1)
						ElseIf BacHang.StartsWith("Bậc ") Then
							If BacHangs.ContainsKey(BacHang.Replace("Bậc ", "Hàng bậc ")) Then
								HeSo = BrameNix.Converts.ToDbl(BacHangs(BacHang.Replace("Bậc ", "Hàng bậc ")), 1)
							End If
						End If
						' The displayed grade is always written in the short "Bậc " form,
						' whichever key supplied the coefficient.
						If BacHang.StartsWith("Hàng bậc ") Then BacHang = BacHang.Replace("Hàng bậc ", "Bậc ")
					End If
				End If

				' Converts the unit to a weight in the table's unit, ignoring case: tấn gives 1,
				' kg gives 0.001, and gam or gram give 0.000001. Any other unit takes the
				' material's own TyTrong, or 0 if it has none.
				If (DVTinh.ToLower = "tấn") Then
					TyTrong = 1
				ElseIf (DVTinh.ToLower = "kg") Then
					TyTrong = 1.0# / 1000
				ElseIf (DVTinh.ToLower = "gam") Then
					TyTrong = 1.0# / 1000000
				ElseIf (DVTinh.ToLower = "gram") Then
					TyTrong = 1.0# / 1000000
				Else
					TyTrong = BrameNix.Converts.ToDbl(DGCollection.DGCollect.VTInfos(MSVT, "TyTrong"), 0)
				End If

				' The handling norm times GetLuongNC fills the handling amount column. The loss
				' norm is kept as text.
				Dim DMBocXep As Double = mCuocOto.AutoDetect_DMBocXep_CaoBangThem(TenVT)
				Dim DMHaoHut As String = mCuocOto.AutoDetect_DMhaoHut_CaoBangThem(TenVT)

				' New rows start with vehicle "Ô tô", coefficient 1 and road "Loại 1", group "VT"
				' and height 0.
				_Data.Rows.Add(Me.NewRowArr("",
							  STT,
							  MSVT,
							  TenVT,
							  DVTinh,
							  TyTrong,
							  "",
							  ThanhTien,
							  BacHang,
							  HeSo,
							  "Ô tô", 1, "Loại 1", 0, 0, "0", "0", "0",
							  DMBocXep,
							  DMBocXep * GetLuongNC,
							  DMHaoHut,
							  "0",
							  "0",
							  0,
							  "VT", "", RowIndex, 0, "", ""))
				' RowIndex is ByRef, so the caller's counter stays in sequence for the next
				' material.
				RowIndex += 1
			End With

		Catch ex As Exception
			Report(ex, "GridCuocVC.FillDataRow")
		End Try
	End Function


	''' <summary>
	''' Rebuilds the saved rows for one material. The text is split on sp_oDataRow into rows and on
	''' sp_iDataRow into cells. Only the first row gets the new STT (cell 1) and average price.
	''' Every row gets a fresh RowIndex, so the block lands at the current position. An empty cache
	''' string adds nothing and returns False.
	''' </summary>
	Friend Overrides Function FillDataRow_CuocLines(ByVal CuocLines As String, ByVal STT As Integer, ByRef RowIndex As Integer, ByVal GiaTB As Double) As Boolean
		Try
			If CuocLines = "" Then Return False

			Dim _Lines() As String = Split(CuocLines, sp_oDataRow)
			Dim _Items() As String
			Dim _Index As Integer

			For _Index = 0 To _Lines.Length - 1
				_Items = Split(_Lines(_Index), sp_iDataRow)
				If _Index = 0 Then
					_Items(1) = CStr(STT)
					_Items(ColIndex_GiaTB) = CStr(GiaTB)

				End If

				_Items(ColIndex_RowIndex) = CStr(RowIndex)
				_Data.Rows.Add(_Items)
				RowIndex += 1

			Next _Index

			Return True
		Catch ex As Exception
			Report(ex, "cCuocOto_CaoBang.FillDataRow_CuocLines")
			Return False
		End Try
	End Function

#End Region


	''' <summary>
	''' Rebuilds VTDaTinhCuoc from the current sheet so a later refill can restore user edits.
	''' Material rows (headers TH, LU and CH excluded) are walked in RowIndex order. Consecutive
	''' rows with the same key are joined with sp_oDataRow. For example, rows A, A, B give {A:
	''' "A1·A2", B: "B1"}. If a key appears again later, its first block is kept.
	''' </summary>
	Friend Overrides Sub LuuLaiVTDaTinhCuoc()
		Try
			' The cache is replaced on every call, so lines from an earlier fill never survive.
			' With no data it stays empty.
			VTDaTinhCuoc = New Hashtable
			If _Data Is Nothing Then Exit Sub

			Dim _DRs() As DataRow = _Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
			If _DRs.Length = 0 Then Exit Sub

			Dim _MSVT As String
			Dim _TenVT As String
			Dim _DVTinh As String
			Dim _VTKey As String
			Dim _PrvKey As String = ""
			Dim _CuocLines As String = ""

			For _CurRow As Integer = 0 To _DRs.Length - 1
				With _DRs(_CurRow)
					_MSVT = BrameNix.Converts.ToStr((New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(.Item("MSVT"), ""))).Value, "").Trim.ToUpper
					' Rows with no code are skipped without closing the current block, so the same
					' material's lines after them still join it.
					If _MSVT = "" Then Continue For

					_TenVT = BrameNix.Converts.ToStr((New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(.Item("TenVT"), ""))).Value, "")
					_DVTinh = BrameNix.Converts.ToStr((New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(.Item("DVTinh"), ""))).Value, "")

					_VTKey = _MSVT & sp_iDataRow & _TenVT & sp_iDataRow & _DVTinh
					If _VTKey <> _PrvKey Then
						If _PrvKey <> "" Then
							If VTDaTinhCuoc.ContainsKey(_PrvKey) = False Then
								VTDaTinhCuoc.Add(_PrvKey, _CuocLines)
							End If
						End If
						_CuocLines = DataRow2Str(_DRs(_CurRow))
						_PrvKey = _VTKey
					Else
						_CuocLines = _CuocLines & sp_oDataRow & DataRow2Str(_DRs(_CurRow))
					End If
				End With
			Next
			' The last block is never followed by a key change, so it is saved here.
			If _PrvKey <> "" Then
				If VTDaTinhCuoc.ContainsKey(_PrvKey) = False Then
					VTDaTinhCuoc.Add(_PrvKey, _CuocLines)
				End If
			End If
		Catch ex As Exception
			Report(ex, "cCuocOto_CaoBang.LuuLaiVTDaTinhCuoc")
		End Try
	End Sub


#Region "Infos"
	''' <summary>
	''' Stored in _Infos under its own key. Reads give 0 when the hash or the key is absent. The
	''' first write creates the hash.
	''' </summary>
	Friend Overrides Property LuongNCBocXep() As Double
		Get
			If _Infos Is Nothing Then
				Return 0
			Else
				Return BrameNix.Converts.ToDbl(_Infos.Item("LuongNCBocXep", 0, False), 0)
			End If
		End Get
		Set(value As Double)
			If _Infos Is Nothing Then
				_Infos = New StringHash("")
			End If
			_Infos.Item("LuongNCBocXep", "", True) = value
		End Set
	End Property

	''' <summary>
	''' Same storage as LuongNCBocXep, but defaults to 1 so a missing value leaves rates unchanged.
	''' </summary>
	Friend Overrides Property HSDieuChinhGiaCuoc() As Double
		Get
			If _Infos Is Nothing Then
				Return 1
			Else
				Return BrameNix.Converts.ToDbl(_Infos.Item("HSDieuChinhGiaCuoc", 1, False), 1)
			End If
		End Get
		Set(value As Double)
			If _Infos Is Nothing Then
				_Infos = New StringHash("")
			End If
			_Infos.Item("HSDieuChinhGiaCuoc", "", True) = value
		End Set
	End Property

	''' <summary>
	''' Base fuel price. nsCuocThem subtracts it from GiaNLHienTai.
	''' </summary>
	Private Property GiaNLGoc() As Double
		Get

			If _Infos Is Nothing Then
				Return 0
			Else
				Return BrameNix.Converts.ToDbl(_Infos.Item("GiaNLGoc", 0, False), 0)
			End If
		End Get
		Set(value As Double)
			If _Infos Is Nothing Then
				_Infos = New StringHash("")
			End If
			_Infos.Item("GiaNLGoc", "", True) = value
		End Set
	End Property

	''' <summary>
	''' Current fuel price, compared with GiaNLGoc to pick the surcharge band.
	''' </summary>
	Private Property GiaNLHienTai() As Double
		Get
			If _Infos Is Nothing Then
				Return 0
			Else
				Return BrameNix.Converts.ToDbl(_Infos.Item("GiaNLHienTai", 0, False), 0)
			End If
		End Get
		Set(value As Double)
			If _Infos Is Nothing Then
				_Infos = New StringHash("")
			End If
			_Infos.Item("GiaNLHienTai", "", True) = value
		End Set
	End Property

#End Region


#Region "Fill VT"

	''' <summary>
	''' Rebuilds the whole sheet. The order matters: LuuLaiVTDaTinhCuoc must run before DataClear,
	''' or the saved material lines would be lost. The header is 3 title rows (TH), 3 setting rows
	''' (LU) and 2 column-header rows (CH), which is why FreezeRowCount is 8.
	''' </summary>
	Public Overrides Function _FillData() As Boolean
		If Not StartUpOK Then
			Return False
		End If

		Try
			mToolBar.EnableSaveButton(True)

			FreezeRowCount = 8
			LuuLaiVTDaTinhCuoc()

			StartRow = 0
			StartColumn = 0
			DataClear()

			Dim _RowIndex As Integer = 0
			Dim Rng As New Range(-1, -1, 0, 0)
			Dim _DRs() As DataRow
			Dim TieuDeBang As String = mTelteTro.TieuDeBang("CuocOto", -1)

			If TieuDeBang <> "" Then
				txt_TieuDeBang = TieuDeBang
			End If
			Rng = New Range(-1, -1, 0, 0)
			Rng.Value = txt_TieuDeBang
			Rng.Font = TieuDeBangFont
			Rng.Alignment = StringAlignment.Center
			' ToStrX packs the text together with its font and alignment into one cell value. The
			' row height is 26.
			_Data.Rows.Add(Me.NewRowArr("", Rng.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", _RowIndex, 26, "", ""))
			_RowIndex += 1

			Rng = New Range(-1, -1, 0, 0)
			Rng.Value = BeginCTHeader & MyCT.TenCT
			Rng.Font = TenCongTrinhFont
			Rng.Alignment = StringAlignment.Center
			_Data.Rows.Add(Me.NewRowArr("", Rng.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", _RowIndex, 20, "", ""))
			_RowIndex += 1

			Rng = New Range(-1, -1, 0, 0)
			Rng.Value = BeginHMHeader & CurentHM.TenHM
			Rng.Font = TenHMFont
			Rng.Alignment = StringAlignment.Center
			_Data.Rows.Add(Me.NewRowArr("", Rng.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", _RowIndex, 20, "", ""))
			_RowIndex += 1

			' The handling wage is taken from the item for code N1307 and then from the default
			' collection. It is stored only when it is still 0, so a saved or user-entered value
			' is kept.
			If Me.LuongNCBocXep = 0 Then
				Me.LuongNCBocXep = CurentHM.TinhGiaNC("N1307", CurentHM.VanBanTinhGiaNC)
			End If

			If Me.LuongNCBocXep = 0 Then
				Me.LuongNCBocXep = DGCollection.DGCollect("").TinhGiaNC("N1307", CurentHM.VanBanTinhGiaNC)
			End If
			_Data.Rows.Add(Me.NewRowArr("", "", "Giá NL gốc", Me.GiaNLGoc, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "Lương nhân công bốc dỡ:", Me.LuongNCBocXep, "LU", "", _RowIndex, 20, "", ""))
			_RowIndex += 1
			' The VAT row always shows the fixed text "0%".
			Dim ThueVAT = "0%"
			_Data.Rows.Add(Me.NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "Thuế VAT:", ThueVAT, "LU", "", _RowIndex, 20, "", ""))
			_RowIndex += 1
			_Data.Rows.Add(Me.NewRowArr("", "", "Giá NL hiện tại", Me.GiaNLHienTai, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "Hệ số điều chỉnh:", Me.HSDieuChinhGiaCuoc, "LU", "", _RowIndex, 20, "", ""))
			_RowIndex += 1

			' The array holds one entry per column, up to ColIndex_MoreInfo.
			Dim _Vals(ColIndex_MoreInfo) As Object

			If txt_TieuDeCot Is Nothing Then InitTieuDeCot()

			For _Index As Integer = 0 To txt_TieuDeCot.Length - 1
				_Vals(_Index) = txt_TieuDeCot(_Index)
			Next

			' In each spanning header the number after sp_iCell equals the count of columns it
			' covers, and the columns after it are set to "Hide". For example, LoaiDuong with "3"
			' covers LoaiDuong, CuLy and TongCuLy.
			_Vals(ColIndex_PhuongTien) = txt_TieuDeCot(ColIndex_PhuongTien) & sp_iCell & "2"
			_Vals(ColIndex_HSPhuongTien) = "Hide"
			_Vals(ColIndex_LoaiDuong) = txt_TieuDeCot(ColIndex_LoaiDuong) & sp_iCell & "3"
			_Vals(ColIndex_CuLy) = "Hide"
			_Vals(ColIndex_TongCuLy) = "Hide"
			_Vals(ColIndex_CuocCoBan) = "Chi phí vận chuyển" & sp_iCell & "3"
			_Vals(ColIndex_CuocThem) = "Hide"
			_Vals(ColIndex_ThanhTienVC) = "Hide"
			_Vals(ColIndex_DMBocDo) = "Chi phí bốc dỡ" & sp_iCell & "2"
			_Vals(ColIndex_ThanhTienBocDo) = "Hide"
			_Vals(ColIndex_DMHaoHut) = "Hao hụt" & sp_iCell & "2"
			_Vals(ColIndex_ThanhTienHaoHut) = "Hide"
			_Vals(ColIndex_Nhom) = "CH"
			_Vals(ColIndex_RowIndex) = _RowIndex
			_Vals(ColIndex_Height) = 38
			_Vals(ColIndex_LastTime) = ""
			_Vals(ColIndex_MoreInfo) = ""
			_Data.Rows.Add(_Vals)
			_RowIndex += 1

			' The second header row names the sub-columns under the spans above. The columns the
			' first row already titles are left as "Hide".
			_Vals = NewRowArr("Hide", "Hide", "Hide", "Hide", "Hide", "Hide", "Hide", "Hide", "Hide", "Hide",
							  "Phương tiện",
							  "Hệ số",
							  "Loại đường",
							  "Cự ly (km)",
							  "Tổng cự ly",
							  "Cước cơ bản",
							  "Cước tăng/giảm thêm",
							  "Thành tiền",
							  "Định mức",
							  "Thành tiền",
							  "Định mức",
							  "Thành tiền",
							  "Hide", "Hide", "CH", "", _RowIndex, 0, "", "")
			_Data.Rows.Add(_Vals)
			_RowIndex += 1

			' For a locked item no materials are added. The Finally block still runs, and the
			' function returns False.
			If CurentHM.isLock Then GoTo MyExit

			' Material data is created whenever it is missing or empty.
			If CurentHM.CTVT Is Nothing Then
				TaoCTVT()
			ElseIf CurentHM.CTVT.Data Is Nothing Then
				TaoCTVT()
			ElseIf CurentHM.CTVT.Data.Rows.Count = 0 Then
				TaoCTVT()
			End If

			' Takes material rows except code ZV999 and group TT, sorted by code. Adjacent rows
			' with the same code, name and unit are skipped, so each such material gets one STT.
			_DRs = CurentHM.CTVT.Data.Select("(LoaiHP='VL')AND(MSVT<>'ZV999')AND(VTGroup<>'TT')", "MSVT")

			If _DRs IsNot Nothing Then
				If _DRs.Length > 0 Then
					Dim _PrvVTKey As String = ""
					Dim _CurVTKey As String
					Dim VTSTT As Integer = 1

					For _CurRow As Integer = 0 To _DRs.Length - 1
						_CurVTKey = _DRs(_CurRow).Item("MSVT") & "<>" & _DRs(_CurRow).Item("TenVT") & "<>" & _DRs(_CurRow).Item("DVTinh") 'Đưa VT vào
						If _CurVTKey <> _PrvVTKey Then
							FillDataRow(_DRs(_CurRow), VTSTT, _RowIndex)
							VTSTT = VTSTT + 1
							_PrvVTKey = _CurVTKey
						End If
					Next

				End If
			End If

			' Totals are computed before ResetSTT renumbers the visible lines.
			CalcAll()
			ResetSTT()

			' Copying from another item only makes sense when the project has more than one item.
			mnu_CopyCuoctuHM.Enabled = (MyCT.HangMucs.Count > 1)
			Return True

		Catch ex As Exception
			Report(ex, "cCuocOto_CaoBang.FillData")
			Return False
		Finally
			' Runs on every exit, including the locked exit and exceptions, so the table is never
			' left with pending changes.
			_Data.AcceptChanges()
			RefreshScrollMap()
		End Try
MyExit:
	End Function

#End Region


	''' <summary>
	''' Matches the rate-table combo box to the item's saved table name.
	''' </summary>
	Friend Overrides Sub InitTenBangCuoc()
		Dim TenBangCuoc As String = ""
		If CurentHM IsNot Nothing Then TenBangCuoc = CurentHM.VL_TenBangCuocOto


		' With nothing selected, the item's saved table name is used, or else the first table, if the list holds one.
		If cb_DSBangCuoc.SelectedIndex = -1 Then
			If TenBangCuoc <> "" Then
				cb_DSBangCuoc.Text = TenBangCuoc
			ElseIf cb_DSBangCuoc.Items.Count > 0 Then
				cb_DSBangCuoc.SelectedIndex = 0
			End If
			Exit Sub
		End If

		' The saved name wins when the current choice differs from it, ignoring case. With no
		' saved name, the first entry is selected.
		If TenBangCuoc <> "" Then
			If CStr(cb_DSBangCuoc.Items.Item(cb_DSBangCuoc.SelectedIndex)).ToLower <> TenBangCuoc.ToLower Then
				cb_DSBangCuoc.Text = TenBangCuoc
			End If
		Else
			cb_DSBangCuoc.SelectedIndex = 0
		End If

	End Sub


	''' <summary>
	''' Counts every "VT" row, so a material spread over several lines counts once per line.
	''' </summary>
	Friend Overrides Function VLCount() As Integer
		If _Data Is Nothing Then Return 0

		Dim _DRs() As DataRow = _Data.Select("Nhom='VT'")
		If _DRs Is Nothing Then Return 0

		Dim _Count As Integer = _DRs.Length
		_DRs = Nothing
		Return _Count
	End Function


	''' <summary>
	''' Maps each code+name+unit key (code upper-cased, parts trimmed) to the RowIndex of the first
	''' row met for it, and keeps the map in _DSVLs. Returns Nothing rather than an empty map when
	''' there are no "VT" rows.
	''' </summary>
	Friend Overrides Function DSVLs() As Hashtable
		If _Data Is Nothing Then Return Nothing

		Dim _DRs() As DataRow = _Data.Select("Nhom='VT'")
		If _DRs Is Nothing Then Return Nothing
		If _DRs.Length = 0 Then Return Nothing

		Dim _VTKey As String
		Dim _Hash As New Hashtable

		For _Index As Integer = 0 To _DRs.Length - 1
			With _DRs(_Index)
				_VTKey = BrameNix.Converts.ToStr(.Item("MSVT"), "").Trim.ToUpper & sp_iDataRow & BrameNix.Converts.ToStr(.Item("TenVT"), "").Trim & sp_iDataRow & BrameNix.Converts.ToStr(.Item("DVTinh"), "").Trim
				If Not _Hash.ContainsKey(_VTKey) Then
					_Hash.Add(_VTKey, .Item("RowIndex"))
				End If
			End With
		Next

		_DRs = Nothing
		_DSVLs = _Hash
		Return _Hash
	End Function


	''' <summary>
	''' Inserts a line just below RowIndex for the nearest material at or above it. It copies that
	''' material's code, name and unit, then recalculates the new line. For example, with "VT" rows
	''' at 10 and 12 and RowIndex 12, the new row 13 copies row 12. When UnReDo is set, table
	''' snapshots from before and after are stored as one undo step.
	''' </summary>
	Friend Overrides Function ThemDongCuoc(ByVal RowIndex As Integer, Optional ByVal UnReDo As Boolean = True) As Boolean
		Try

			Dim _DRs() As DataRow = _Data.Select("(Nhom='VT')AND(RowIndex<=" & RowIndex & ")", "RowIndex")

			If _DRs Is Nothing Then Return False
			' No material lies at or above RowIndex, so nothing is inserted.
			If _DRs.Length = 0 Then Return False

			Dim DRCopy As DataRow = _DRs(_DRs.Length - 1)

			Dim _UnRedoItem As cEtaUnReDoItem = Nothing
			If UnReDo Then
				_UnRedoItem = New cEtaUnReDoItem("", "DataTable", "", "",
												 mDataTable.Clone(_Data, ""),
												 Nothing,
												 Nothing)
			End If


			_DRs = RowAdd(RowIndex + 1, 1)

			If _DRs IsNot Nothing Then

				If _DRs.Length > 0 Then

					For _Index As Integer = 0 To _DRs.Length - 1
						With _DRs(_Index)
							.Item(ColIndex_MSVT) = DRCopy(ColIndex_MSVT)
							.Item(ColIndex_TenVT) = DRCopy(ColIndex_TenVT)
							.Item(ColIndex_DVTinh) = DRCopy(ColIndex_DVTinh)
						End With
					Next

					CalcRow(RowIndex + 1)
				End If
			End If

			Dim _GridData = CurentHM.GridData_CuocOto(True)
			RefreshScrollMap()
			Draw()

			If UnReDo Then
				_UnRedo.Store(_UnRedoItem, mDataTable.Clone(_Data, ""))
			End If

			Return True

		Catch ex As Exception
			Report(ex, "GridCuocVC.mnu_ChenDong_Click")
		End Try
	End Function

	''' <summary>
	''' Numbers "VT" rows 1, 2, 3… in RowIndex order. Rows with a negative Height are skipped and
	''' keep their old STT.
	''' </summary>
	Private Function AutoSTT() As Boolean
		Try

			If _Data Is Nothing Then Return False

			Dim STTCol As Integer = 0

			Dim _DRs() As DataRow = _Data.Select("Nhom='VT'", "RowIndex")
			If _DRs Is Nothing Then Return False
			If _DRs.Length = 0 Then Return False

			For _Index As Integer = 0 To _DRs.Length - 1
				With _DRs(_Index)
					If .Item("Height") >= 0 Then
						STTCol = STTCol + 1
						.Item("STT") = STTCol
					End If
				End With
			Next

		Catch ex As Exception
			Report(ex, "cCuocOto_CaoBang_AutoSTT")
			Return False
		End Try
	End Function


	''' <summary>
	''' The rate table that nsCuoc interpolates from.
	''' </summary>
	Friend Overrides Property BangCuoc() As cNoiSuyCuoc89
		Get
			Return _BangCuoc
		End Get
		Set(value As cNoiSuyCuoc89)
			_BangCuoc = value
		End Set
	End Property

	''' <summary>
	''' Turns a road label into a table column: the first of " 1"… " 6" found in the label picks
	''' DuongLoai1… DuongLoai6, so "Loại 1" gives DuongLoai1. Other labels are passed on unchanged,
	''' and a blank label gives 0.
	''' </summary>
	Friend Overrides Function nsCuoc(ByVal LoaiDuong As String, ByVal TongCuLy As Double) As Double
		If Trim(LoaiDuong) = "" Then Return 0
		If LoaiDuong.Contains(" 1") Then
			LoaiDuong = "DuongLoai1"
		ElseIf LoaiDuong.Contains(" 2") Then
			LoaiDuong = "DuongLoai2"
		ElseIf LoaiDuong.Contains(" 3") Then
			LoaiDuong = "DuongLoai3"
		ElseIf LoaiDuong.Contains(" 4") Then
			LoaiDuong = "DuongLoai4"
		ElseIf LoaiDuong.Contains(" 5") Then
			LoaiDuong = "DuongLoai5"
		ElseIf LoaiDuong.Contains(" 6") Then
			LoaiDuong = "DuongLoai6"
		End If
		' The shared PPNoiSuy is forced to linear each call before interpolating on total
		' distance.
		PPNoiSuy = PPNoiSuyEnum.TuyenTinh
		Return _BangCuoc.NoiSuy(TongCuLy, LoaiDuong, PPNoiSuy)

	End Function

	''' <summary>
	''' Gives the extra amount from the fuel-price gap GiaNLHienTai − GiaNLGoc. Each started step of
	''' 1000 adds 1.92% of the base rate, up to 19.2% at 10000. Gaps above 10000 either way, and a
	''' gap of 0, give 0.
	''' </summary>
	Private Function nsCuocThem(ByVal CuocCoBan As Double) As Double
		Dim ThanhTienThem As Double = 0
		Dim SaiLechGia As Double = GiaNLHienTai - GiaNLGoc
		' For example, a gap of −500 gives 1.92%, so a base rate of 100000 yields −1920.
		If SaiLechGia < 0 Then
			Dim PhanTramGiamThem As Double = 0
			If SaiLechGia >= -1000 Then
				PhanTramGiamThem = 1.92
			ElseIf SaiLechGia >= -2000 Then
				PhanTramGiamThem = 3.84
			ElseIf SaiLechGia >= -3000 Then
				PhanTramGiamThem = 5.76
			ElseIf SaiLechGia >= -4000 Then
				PhanTramGiamThem = 7.68
			ElseIf SaiLechGia >= -5000 Then
				PhanTramGiamThem = 9.6
			ElseIf SaiLechGia >= -6000 Then
				PhanTramGiamThem = 11.52
			ElseIf SaiLechGia >= -7000 Then
				PhanTramGiamThem = 13.44
			ElseIf SaiLechGia >= -8000 Then
				PhanTramGiamThem = 15.36
			ElseIf SaiLechGia >= -9000 Then
				PhanTramGiamThem = 17.28
			ElseIf SaiLechGia >= -10000 Then
				PhanTramGiamThem = 19.2
			End If
			ThanhTienThem = PhanTramGiamThem * CuocCoBan / 100 * -1
		ElseIf SaiLechGia > 0 Then
			Dim PhanTramTangThem As Double = 0
			If SaiLechGia <= 1000 Then
				PhanTramTangThem = 1.92
			ElseIf SaiLechGia <= 2000 Then
				PhanTramTangThem = 3.84
			ElseIf SaiLechGia <= 3000 Then
				PhanTramTangThem = 5.76
			ElseIf SaiLechGia <= 4000 Then
				PhanTramTangThem = 7.68
			ElseIf SaiLechGia <= 5000 Then
				PhanTramTangThem = 9.6
			ElseIf SaiLechGia <= 6000 Then
				PhanTramTangThem = 11.52
			ElseIf SaiLechGia <= 7000 Then
				PhanTramTangThem = 13.44
			ElseIf SaiLechGia <= 8000 Then
				PhanTramTangThem = 15.36
			ElseIf SaiLechGia <= 9000 Then
				PhanTramTangThem = 17.28
			ElseIf SaiLechGia <= 10000 Then
				PhanTramTangThem = 19.2
			End If
			ThanhTienThem = PhanTramTangThem * CuocCoBan / 100
		End If
		Return ThanhTienThem
	End Function

End Class
End Namespace
