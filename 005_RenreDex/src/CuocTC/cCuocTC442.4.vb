' Builds and maintains a freight-cost sheet in _Data, one row group per material drawn from the
' current work item's material list. _FillData drives it: LuuLaiVTDaTinhCuoc first saves the
' existing material rows into VTDaTinhCuoc, the table is cleared and refilled with title,
' parameter and header rows, and FillDataRow then restores each material's saved lines or creates
' a default row before CalcAll runs. Sheet parameters (labor, VAT, adjustment factor,
' interpolation method) live as strings in _Infos. nsCuoc looks up base freight in _BangCuoc, and
' InitBacHang builds the cargo-class factors from that same table.
Imports System.Drawing
Imports BrameNix
Imports MiraLio.WelroVan
Imports MiraLio.EtaDataTable
Imports MiraLio.EtaUnReDo
Imports BrameNix.ConstDefinition
Imports BrameNix.Converts
Imports BrameNix.mEnums
Imports BrameNix.ZentaLio
Imports System.IO

Namespace CuocTC
Partial Public Class cCuocTC442
	Inherits CuocOto.cCuocOtoSheet
	Implements MiraLio.Interfaces.iSoltaVex
#Region " 0. Class định nghĩa cột vĩnh viễn (có thể sử dụng cả trong Code vb lẫn trong Sheet,giống với 1 Constant) (0-9)"
#End Region

#Region " 10 Declare của các phần khác nhau (10-19) "
#End Region

#Region " 20 Đồng bộ ngoài học "
#End Region

#Region " 30. Các Property Khai báo thông tin chung của Sheet  "
#End Region

#Region " 50 Chức năng Enable Function "
#End Region

#Region " 60 Chức năng Hiệu chỉnh "
#End Region

#Region " 90 Sub Tạo nên đặc tính riêng cho từng đối tượng (90-99)  "
	''' <summary>
	''' Adds one material to the sheet. If LuuLaiVTDaTinhCuoc saved lines under the same
	''' MSVT/TenVT/DVTinh key, those lines are replayed with the new STT and price. Otherwise a
	''' single default row is appended.
	''' </summary>
	Friend Overrides Function FillDataRow(ByVal DR As DataRow, ByVal STT As Integer, ByRef RowIndex As Integer) As Boolean
		Try
			With DR
				Dim MSVT, TenVT, DVTinh As String
				MSVT = Converts.ToStr(.Item("MSVT"))
				TenVT = Converts.ToStr(.Item("TenVT"))
				DVTinh = Converts.ToStr(.Item("DVTinh"))

				Dim GiaTB As Double = Converts.ToDbl(.Item("GiaTB"))
				' The key must be built the same way as in LuuLaiVTDaTinhCuoc, with the code
				' upper-cased and the parts joined by sp_iDataRow, or the saved lines will not be
				' found.
				Dim VTKey As String = MSVT.ToUpper & sp_iDataRow & TenVT & sp_iDataRow & DVTinh
				If (VTDaTinhCuoc.ContainsKey(VTKey) = True) Then
					Return FillDataRow_CuocLines(CStr(VTDaTinhCuoc.Item(VTKey)), STT, RowIndex, GiaTB)
				End If

				Dim HSBac As Double = 1.0#
				Dim BacHang As String = ""
				If (BacHang <> "") Then
					If (BacHangs.Count = 0) Then
						InitBacHang()
					End If
					If (BacHangs.ContainsKey(BacHang) = True) Then
						HSBac = Converts.ToDbl(BacHangs.Item(BacHang), 1.0#)
					ElseIf (BacHang.StartsWith("Bậc ") = True) Then
						If (BacHangs.ContainsKey(BacHang.Replace("Bậc ", "Hàng bậc ")) = True) Then
							HSBac = Converts.ToDbl(BacHangs.Item(BacHang.Replace("Bậc ", "Hàng bậc ")), 1.0#)
						End If
					End If

					If (BacHang.StartsWith("Hàng bậc ") = True) Then
						BacHang = BacHang.Replace("Hàng bậc ", "Bậc ")
					End If
				End If
				' TyTrong converts the material's unit into tonnes. For example, 500 kg gives 500
				' × 0.001 = 0.5 t. Units with no fixed factor take TyTrong from the material
				' catalogue and fall back to 0.
				Dim TyTrong As Double = 1.0#
				If (DVTinh.ToLower = "tấn") Then
					TyTrong = 1.0#
				ElseIf (DVTinh.ToLower = "kg") Then
					TyTrong = 0.001#
				ElseIf (DVTinh.ToLower = "gam") Then
					TyTrong = 0.000001#
				ElseIf (DVTinh.ToLower = "gram") Then
					TyTrong = 0.000001#
				Else
					TyTrong = Converts.ToDbl(DGCollection.DGCollect.VTInfos(MSVT, "TyTrong"), 0.0#)
				End If

				' The new row starts with the vehicle Ô tô at factor 1, road Loại 1, zero
				' distances and costs, the average price GiaTB and group VT. Its position is the
				' running RowIndex, which the caller shares through ByRef.
				_Data.Rows.Add(NewRowArr("", STT, MSVT, TenVT, DVTinh, TyTrong, BacHang, HSBac, "", "Ô tô", 1, "Loại 1", 0, 0, "0", "0", "0", "0", "0", "0", GiaTB, "0", "0", 0, "0", "VT", "", RowIndex, 0))
				RowIndex += 1
			End With
		Catch ex As Exception
			mEEr.Report(ex, "GridCuocVC.FillDataRow")
		End Try
	End Function

	''' <summary>
	''' Replays a cached group of lines. Lines are separated by sp_oDataRow and cells by
	''' sp_iDataRow. Only the first line gets the new STT; every line gets the current GiaTB and the
	''' next RowIndex. An empty string adds nothing and returns False.
	''' </summary>
	Friend Overrides Function FillDataRow_CuocLines(ByVal CuocLines As String, ByVal STT As Integer, ByRef RowIndex As Integer, ByVal GiaTB As Double) As Boolean
		Try
			If (CuocLines = "") Then Return False
			Dim Lines() As String = Split(CuocLines, sp_oDataRow)
			Dim Cells() As String
			For i As Integer = 0 To Lines.Length - 1
				Cells = Split(Lines(i), sp_iDataRow)
				If (i = 0) Then
					Cells(1) = STT
				End If
				Cells(ColIndex_GiaTB) = GiaTB
				Cells(ColIndex_RowIndex) = RowIndex
				_Data.Rows.Add(Cells)
				RowIndex += 1
			Next
			Return True
		Catch ex As Exception
			mEEr.Report(ex, "cCuocTC_CaoBang.FillDataRow_CuocLines")
			Return False
		End Try

	End Function

	''' <summary>
	''' Rebuilds VTDaTinhCuoc from the current sheet before it is cleared, so user edits survive a
	''' refill. Rows are taken in RowIndex order and grouped by material key. Title, parameter and
	''' header rows (TH, LU, CH) are skipped, and so are rows with a blank code.
	''' </summary>
	Friend Overrides Sub LuuLaiVTDaTinhCuoc()
		Try
			Me.VTDaTinhCuoc = New Hashtable()
			If (_Data Is Nothing) Then Exit Sub
			Dim Rows() As DataRow = _Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
			If (Rows.Length = 0) Then Exit Sub

			Dim VTKey As String
			Dim TenVT, DVTinh As String
			Dim LastVTKey As String = ""
			Dim LastVTDaTinhCuoc As String = ""
			For I As Integer = 0 To Rows.Length - 1
				With Rows(I)
					' Cells hold serialized Range strings, so each one is parsed back through
					' Range to get its plain value before the key is built.
					VTKey = Converts.ToStr(New Range(1, 1, Converts.ToStr(.Item("MSVT"))).Value).Trim.ToUpper
					If (VTKey = "") Then Continue For
					TenVT = Converts.ToStr(New Range(1, 1, Converts.ToStr(.Item("TenVT"))).Value)
					DVTinh = Converts.ToStr(New Range(1, 1, Converts.ToStr(.Item("DVTinh"))).Value)
					VTKey = VTKey & sp_iDataRow & TenVT & sp_iDataRow & DVTinh

					' Runs of consecutive rows with the same key are concatenated. For rows A, A,
					' B, key A stores two lines and B stores one. If A appears again after B, the
					' first block is kept and the later one is dropped.
					If (VTKey <> LastVTKey) Then
						'VTKey mới, cần lưu cước phí của VTKey trước đó nếu nó <> ""
						If ((LastVTKey <> "") AndAlso (VTDaTinhCuoc.ContainsKey(LastVTKey) = False)) Then VTDaTinhCuoc.Add(LastVTKey, LastVTDaTinhCuoc)

						'Lưu VTKey Hiện tại
						LastVTDaTinhCuoc = MiraLio.Converts.DataRow2Str(Rows(I))
						LastVTKey = VTKey
					Else
						LastVTDaTinhCuoc &= sp_oDataRow & MiraLio.Converts.DataRow2Str(Rows(I))
					End If
				End With
			Next
			' The last group is never followed by a key change inside the loop, so it is stored
			' here.
			If (LastVTKey <> "") AndAlso (VTDaTinhCuoc.ContainsKey(LastVTKey) = False) Then VTDaTinhCuoc.Add(LastVTKey, LastVTDaTinhCuoc)
		Catch ex As Exception
			mEEr.Report(ex, "cCuocTC442.LuuLaiVTDaTinhCuoc")
		End Try
	End Sub

	''' <summary>
	''' Sheet parameters are kept as strings in _Infos. The getters default to 0 when _Infos is
	''' absent, and the setters create _Infos on first write.
	''' </summary>
	Friend Overrides Property LuongNCBocXep() As Double
		Get
			If (_Infos Is Nothing = True) Then Return 0.0#
			Return Converts.ToDbl(_Infos.Item("LuongNCBocXep", "0", False))
		End Get
		Set(ByVal Value As Double)
			If (_Infos Is Nothing = True) Then _Infos = New MiraLio.EtaData.StringHash()
			_Infos.Item("LuongNCBocXep") = Value
		End Set
	End Property

	Friend Overrides Property HSDieuChinhGiaCuoc() As Double
		Get
			If (_Infos Is Nothing = True) Then Return 1.0#

			' An absent or unparseable adjustment factor reads as 1, so by default prices are left
			' unchanged.
			Return Converts.ToDbl(_Infos.Item("HSDieuChinhGiaCuoc", "1"), 1.0#)
		End Get
		Set(ByVal Value As Double)
			If (_Infos Is Nothing = True) Then _Infos = New MiraLio.EtaData.StringHash()
			_Infos.Item("HSDieuChinhGiaCuoc") = Value
		End Set
	End Property

	Friend Overrides Property ThueVAT() As Double
		Get
			If (_Infos Is Nothing = True) Then Return 0.0#
			Return Converts.ToDbl(_Infos.Item("ThueVAT", "0"))
		End Get
		Set(ByVal value As Double)
			If (_Infos Is Nothing = True) Then _Infos = New MiraLio.EtaData.StringHash()

			_Infos.Item("ThueVAT") = value
		End Set
	End Property
	''' <summary>
	''' Regenerates the whole sheet. Existing rows must be cached by LuuLaiVTDaTinhCuoc before
	''' DataClear, because FillDataRow reads that cache to rebuild them. Title, parameter and header
	''' rows are always added first. If the work item is locked, the method returns False with only
	''' those rows present. The Finally block still commits and refreshes the scroll map on every
	''' path.
	''' </summary>
	Public Overrides Function _FillData() As Boolean
		Try
			'--------------------------------------------------------------
			'Cần kiểm tra xem có dữ liệu trong CT vật tư hay không?
			LuuLaiVTDaTinhCuoc()
			Me.StartRow = 00 : Me.StartColumn = 00
			Me.DataClear()

			'-------------------------------------------------------------------
			Dim RowIndex As Integer = 0

			'---Khai báo chung------------------------------------
			' ----- Tạo Tiêu đề bảng
			Dim ARange As New Range(-1, -1, 0, 0)
			' A title from the shared title store replaces the stored one only when it is
			' non-empty.
			Dim tmpTieuDeBang As String = RenreDex.Zendaria.TelteTro.mTelteTro.TieuDeBang("CuocTC", -1)
			If (tmpTieuDeBang <> "") Then
				txt_TieuDeBang = tmpTieuDeBang
			End If
			' ToStrX serializes the value, font and alignment into one cell string. The number at
			' the end of each row is the row height.
			ARange = New Range(-1, -1, 0, 0) : ARange.Value = txt_TieuDeBang : ARange.Font = MiraLio.mFonts.TieuDeBangFont
			ARange.Alignment = StringAlignment.Center
			_Data.Rows.Add(NewRowArr("", ARange.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", RowIndex, 26))
			RowIndex += 1

			' ----- Tạo Tên công trình (sử dụng chung cho các DataType)
			ARange = New Range(-1, -1, 0, 0) : ARange.Value = AppMain.BeginCTHeader & AppMain.MyCT.TenCT : ARange.Font = MiraLio.mFonts.TenCongTrinhFont
			ARange.Alignment = StringAlignment.Center
			_Data.Rows.Add(NewRowArr("", ARange.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", RowIndex, 20))
			RowIndex += 1

			' ----- Tạo Tên Hạng mục (sử dụng chung cho các DataType)
			ARange = New Range(-1, -1, 0, 0) : ARange.Value = AppMain.BeginHMHeader & AppMain.CurentHM.TenHM : ARange.Font = MiraLio.mFonts.TenHMFont
			ARange.Alignment = StringAlignment.Center
			_Data.Rows.Add(NewRowArr("", ARange.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", "", RowIndex, 20))
			RowIndex += 1

			'----------------------------------------------------------------------------
			'Lương nhân công bốc xếp
			_Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "Lương nhân công bốc dỡ:", LuongNCBocXep, "LU", "", RowIndex, 20))
			RowIndex += 1
			_Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "Thuế VAT:", ThueVAT, "LU", "", RowIndex, 20))
			RowIndex += 1

			_Data.Rows.Add(NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "Hệ số điều chỉnh:", HSDieuChinhGiaCuoc, "LU", "", RowIndex, 20))
			RowIndex += 1

			'------------Tạo tiêu đề Khối lượng vận chuyển ----------------------------
			Dim TieuDeCot(Me.ColIndex_MoreInfo) As Object
			If (Me.txt_TieuDeCot Is Nothing = True) Then InitTieuDeCot()
			For I As Integer = 0 To Me.txt_TieuDeCot.Length - 1
				TieuDeCot(I) = Me.txt_TieuDeCot(I)
			Next
			' This is the upper level of a two-row header. The number after sp_iCell equals the
			' count of columns in the caption's group; for example, Loại đường with 3 covers road
			' type, distance and total distance. The columns marked Hide in this row carry their
			' captions in the second header row.
			TieuDeCot(Me.ColIndex_PhuongTien) = txt_TieuDeCot(Me.ColIndex_PhuongTien) & sp_iCell & "2"
			TieuDeCot(Me.ColIndex_HSPhuongTien) = "Hide"
			TieuDeCot(Me.ColIndex_LoaiDuong) = txt_TieuDeCot(Me.ColIndex_LoaiDuong) & sp_iCell & "3"
			TieuDeCot(Me.ColIndex_CuLy) = "Hide"
			TieuDeCot(Me.ColIndex_TongCuLy) = "Hide"
			TieuDeCot(Me.ColIndex_CuocCoBan) = "Chi phí vận chuyển" & sp_iCell & "3"
			TieuDeCot(Me.ColIndex_CuocSauThue) = "Hide"
			TieuDeCot(Me.ColIndex_CuocTruocThue) = "Hide"
			TieuDeCot(Me.ColIndex_DMNCBocDo) = "Chi phí bốc dỡ" & sp_iCell & "3"
			TieuDeCot(Me.ColIndex_CuocNangHa) = "Hide"
			TieuDeCot(Me.ColIndex_ThanhTienBocDo) = "Hide"
			TieuDeCot(Me.ColIndex_GiaTB) = txt_TieuDeCot(Me.ColIndex_GiaTB)
			TieuDeCot(Me.ColIndex_DMHaoHut) = "Hao hụt" & sp_iCell & "2"
			TieuDeCot(Me.ColIndex_TTHaoHut) = "Hide"
			TieuDeCot(Me.ColIndex_Nhom) = "CH"
			TieuDeCot(Me.ColIndex_RowIndex) = RowIndex
			TieuDeCot(Me.ColIndex_Height) = 38
			TieuDeCot(Me.ColIndex_LastTime) = ""
			TieuDeCot(Me.ColIndex_MoreInfo) = ""
			_Data.Rows.Add(TieuDeCot)
			RowIndex += 1
			' This is the lower header row. The descriptive columns are hidden here, and the
			' sub-captions fill the grouped columns.
			TieuDeCot = NewRowArr("Hide", "Hide", "Hide", "Hide", "Hide", "Hide", "Hide", "Hide", "Hide", "Phương tiện", _
								  "Hệ số P.tiện", "Loại đường", "Cự ly (km)", "Tổng cự ly", "Cước cơ bản", "Sau thuế", "Trước thuế", "Định mức(công/tấn)", "Cước nâng hạ (đ/tấn)", "Thành tiền", "Hide", "Định mức", "Thành tiền", "Hide", "Hide", "CH", "", RowIndex, 00)
			_Data.Rows.Add(TieuDeCot)
			RowIndex += 1
			'-----------------------------------------------------------------------
			' -----Tạo định mức-------------------------------------------------
			'---------------------------------------------------------------

			If AppMain.CurentHM.isLock Then Return False

			' The material list is recreated when it is missing, has no table, or is empty, so the
			' Select below has data to read.
			If AppMain.CurentHM.CTVT Is Nothing Then
				AppMain.TaoCTVT()
			ElseIf AppMain.CurentHM.CTVT.Data Is Nothing Then
				AppMain.TaoCTVT()
			ElseIf AppMain.CurentHM.CTVT.Data.Rows.Count = 0 Then
				AppMain.TaoCTVT()
			End If

			' Only VL-type materials are taken, excluding code ZV999 and group TT, sorted by code.
			' Equal keys that sit next to each other are added once, and STT advances only for a
			' new key.
			Dim RowsX() As DataRow = AppMain.CurentHM.CTVT.Data.Select("(LoaiHP='VL')AND(MSVT<>'ZV999')AND(VTGroup<>'TT')", "MSVT")
			If (RowsX Is Nothing = False) AndAlso (RowsX.Length > 0) Then
				Dim lastVTKey As String = ""
				Dim VTKey As String
				Dim STT As Integer = 1
				For I As Integer = 0 To RowsX.Length - 1
					VTKey = RowsX(I).Item("MSVT") & "<>" & RowsX(I).Item("TenVT") & "<>" & RowsX(I).Item("DVTinh")
					If (VTKey <> lastVTKey) Then
						FillDataRow(RowsX(I), STT, RowIndex)
						STT += 1
						lastVTKey = VTKey
					End If
				Next
			End If
			' CalcAll recomputes every row only after all rows exist.
			CalcAll()

			Return True
		Catch ex As Exception
			mEEr.Report(ex, "GridCuocTC.FillData")
			Return False
		Finally
			_Data.AcceptChanges()
			Me.RefreshScrollMap()
		End Try
	End Function

	Friend Overrides Sub InitTenBangCuoc()
		Dim TenBangCuoc As String = ""
		If (AppMain.CurentHM Is Nothing = False) Then TenBangCuoc = AppMain.CurentHM.VL_TenBangCuocTC
		' With nothing selected, the saved table name is used, or else the first entry if the list has one.
		If (cb_DSBangCuoc.SelectedIndex = -1) Then
			If (TenBangCuoc <> "") Then
				cb_DSBangCuoc.Text = TenBangCuoc
			ElseIf (cb_DSBangCuoc.Items.Count > 0) Then
				cb_DSBangCuoc.SelectedIndex = 0
			End If
			Exit Sub
		End If

		' With an item selected, an empty saved name falls back to the first entry. Otherwise the
		' saved name is applied when it differs from the selection, ignoring case.
		If (TenBangCuoc = "") Then
			cb_DSBangCuoc.SelectedIndex = 0
		Else
			If (CType(cb_DSBangCuoc.Items(cb_DSBangCuoc.SelectedIndex), String).ToLower = TenBangCuoc.ToLower = False) Then
				cb_DSBangCuoc.Text = TenBangCuoc
			End If
		End If
	End Sub

	''' <summary>
	''' Counts only material rows (group VT), so continuation lines of one material each count
	''' separately.
	''' </summary>
	Friend Overrides Function VLCount() As Integer
		If (_Data Is Nothing) Then Return 0
		Dim ARows() As DataRow = _Data.Select("Nhom='VT'")
		If (ARows Is Nothing = True) Then Return 0

		Dim Count As Integer = ARows.Length
		ARows = Nothing
		Return Count

	End Function

	''' <summary>
	''' Each key is kept once and mapped to the RowIndex of its first row. The result is also cached
	''' in _DSVLs. Nothing is returned, rather than an empty table, when there are no material rows.
	''' </summary>
	Friend Overrides Function DSVLs() As Hashtable
		'Tạo Danh sách các vật tư hiện có trong bảng tính cước
		'VTKey: MSVT<>TenVT<>DVTinh
		If (_Data Is Nothing) Then Return Nothing
		Dim ARows() As DataRow = _Data.Select("Nhom='VT'")
		If (ARows Is Nothing = True) Then Return Nothing
		If (ARows.Length = 0) Then Return Nothing

		Dim VTKey As String
		Dim AHash As New Hashtable()
		For I As Integer = 0 To ARows.Length - 1
			With ARows(I)
				VTKey = Converts.ToStr(.Item("MSVT")).Trim.ToUpper & sp_iDataRow _
						& Converts.ToStr(.Item("TenVT")).Trim & sp_iDataRow _
						& Converts.ToStr(.Item("DVTinh")).Trim
				If (AHash.ContainsKey(VTKey) = False) Then AHash.Add(VTKey, .Item("RowIndex"))
			End With
		Next
		ARows = Nothing

		_DSVLs = AHash
		Return AHash
	End Function

	Friend Overrides Function ThemDongCuoc(ByVal RowIndex As Integer, Optional ByVal UnReDo As Boolean = True) As Boolean
		Try
			' The template is the last material row at or before RowIndex, so the inserted line
			' joins the material group it follows. If there is none, no row is added.
			Dim AllRows() As DataRow = _Data.Select("(Nhom='VT')AND(RowIndex<=" & RowIndex & ")", "RowIndex")
			If (AllRows Is Nothing = True) Then Return False
			If (AllRows.Length = 0) Then Return False

			Dim DR As DataRow = AllRows(AllRows.Length - 1)
			Dim cState As cEtaUnReDoItem = Nothing
			If (UnReDo) Then
				' A copy of the table taken before the insert is stored with a copy taken after
				' it, so undo can swap the whole table.
				cState = New cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data), Nothing, Nothing)
			End If

			AllRows = Me.RowAdd(RowIndex + 1)
			If ((AllRows Is Nothing = False) AndAlso (AllRows.Length > 0)) Then
				For I As Integer = 0 To AllRows.Length - 1
					With AllRows(I)
						' Copying the code, name and unit makes the new line share the material
						' key, which LuuLaiVTDaTinhCuoc groups on.
						.Item(ColIndex_MSVT) = DR.Item(ColIndex_MSVT)
						.Item(ColIndex_TenVT) = DR.Item(ColIndex_TenVT)
						.Item(ColIndex_DVTinh) = DR.Item(ColIndex_DVTinh)
					End With
				Next
				CalcRow(RowIndex + 1)
			End If

			Dim GridData As Object = AppMain.CurentHM.GridData_CuocTC(True)
			Me.RefreshScrollMap()
			Draw(Nothing)
			If (UnReDo) Then
				_UnRedo.Store(cState, MiraLio.EtaDataTable.mDataTable.Clone(_Data))
			End If

		Catch ex As Exception
			mEEr.Report(ex, "GridCuocVC.mnu_ChenDong_Click")
		End Try
	End Function
#End Region

#Region " 91 Các hàm tiện dụng (Mượn của các giáo viên dạy nghề) - Tính toán (0-49)  "

	''' <summary>
	''' Returns 0 while the table does not exist yet.
	''' </summary>
	Public Overrides ReadOnly Property ColumnCount() As Integer
		Get
			If (_Data Is Nothing = True) Then Return 0
			Return _Data.Columns.Count
		End Get
	End Property
#End Region

#Region " 92 Các hàm tiện dụng (Mượn của các giáo viên dạy nghề) - Các cột dùng cho dự toán (50-79)  "

#End Region

#Region " 93 Các hàm tiện dụng (Mượn của các giáo viên dạy nghề) - Chức năng hiển thị của bạn (80-89)  "

#End Region

#Region " 94 Các hàm tiện dụng (Mượn của các giáo viên dạy nghề) - Tư liệu (90-99)  "
#End Region

#Region "1 Biến Hệ thống - ngoài vùng Hệ thống "
	Friend Overrides Property PPNoiSuy() As mEnums.PPNoiSuyEnum
		Get
			' TuyenTinh (interpolation) is the default when nothing is stored. The setter writes the enum name, so the
			' stored value is matched by its ending, ignoring case.
			If (_Infos Is Nothing) Then Return mEnums.PPNoiSuyEnum.TuyenTinh
			If (_Infos.Count = 0) Then Return mEnums.PPNoiSuyEnum.TuyenTinh
			If (_Infos.ContainsKey("PPNoiSuy") = False) Then Return mEnums.PPNoiSuyEnum.TuyenTinh
			Dim PPNS As String = _Infos.Item("PPNoiSuy")

			If (PPNS.ToLower.EndsWith("can_duoi")) Then
				Return mEnums.PPNoiSuyEnum.Can_Duoi
			ElseIf (PPNS.ToLower.EndsWith("can_tren")) Then
				Return mEnums.PPNoiSuyEnum.Can_Tren
			End If
			Return mEnums.PPNoiSuyEnum.TuyenTinh
		End Get

		Set(ByVal value As BrameNix.mEnums.PPNoiSuyEnum)
			If (_Infos Is Nothing) Then _Infos = New MiraLio.EtaData.StringHash()
			If (_Infos.ContainsKey("PPNoiSuy") = True) Then
				_Infos.Item("PPNoiSuy") = value.ToString
			Else
				_Infos.Add("PPNoiSuy", value.ToString)
			End If
		End Set
	End Property

	''' <summary>
	''' The active rate table used by nsCuoc and InitBacHang.
	''' </summary>
	Friend Overrides Property BangCuoc() As Zendaria.EtaData.cNoiSuyCuoc89
		Get
			Return _BangCuoc
		End Get
		Set(ByVal value As Zendaria.EtaData.cNoiSuyCuoc89)
			_BangCuoc = value
		End Set
	End Property
#End Region

#Region " 2 Các Hàm đặc biệt "
	''' <summary>
	''' Returns base freight for a road type and total distance, using the current interpolation
	''' method. A blank road type gives 0. Labels are mapped to rate-table keys by the first digit
	''' found after a space, checked from 1 to 6, so Loại 3 becomes DuongLoai3. Other labels are
	''' passed through unchanged.
	''' </summary>
	Friend Overrides Function nsCuoc(ByVal LoaiDuong As String, ByVal TongCuLy As Double) As Double
		Dim XX As Double
		If (Trim(LoaiDuong) = "") Then XX = 0 : Return XX
		If (LoaiDuong.Contains(" 1")) Then
			LoaiDuong = "DuongLoai1"
		ElseIf (LoaiDuong.Contains(" 2")) Then
			LoaiDuong = "DuongLoai2"
		ElseIf (LoaiDuong.Contains(" 3")) Then
			LoaiDuong = "DuongLoai3"
		ElseIf (LoaiDuong.Contains(" 4")) Then
			LoaiDuong = "DuongLoai4"
		ElseIf (LoaiDuong.Contains(" 5")) Then
			LoaiDuong = "DuongLoai5"
		ElseIf (LoaiDuong.Contains(" 6")) Then
			LoaiDuong = "DuongLoai6"
		End If
		Return _BangCuoc.NoiSuy(TongCuLy, LoaiDuong, Me.PPNoiSuy)
	End Function

	''' <summary>
	''' Fills the rate-table list from the .CVC files in the CuocVC data folder, using their names
	''' without extension, and creates the folder if needed. The lock flag keeps the
	''' selection-change handler from reacting while items are cleared and added.
	''' </summary>
	Friend Overrides Sub RefreshDanhMucBangCuoc()
		Try
			Lock_cb_DSBangCuoc_SelectedIndexChanged = True
			cb_DSBangCuoc.Items.Clear()

			If (IO.Directory.Exists(PathData() & "CuocVC") = False) Then MkDir(PathData() & "CuocVC")
			Dim Files() As String = IO.Directory.GetFiles(PathData() & "CuocVC", "*.CVC")
			If (Files Is Nothing = True) Then Exit Sub
			If (Files.Length = 0) Then Exit Sub
			For I As Integer = 0 To Files.Length - 1
				cb_DSBangCuoc.Items.Add(IO.Path.GetFileNameWithoutExtension(Files(I)))
			Next
			Lock_cb_DSBangCuoc_SelectedIndexChanged = False

			If (_Infos Is Nothing = False) Then
				' After the list is rebuilt, the saved rate-table name is reselected.
				If (_Infos.Item("TenBangCuocTC") <> "") Then cb_DSBangCuoc.Text = _Infos.Item("TenBangCuocTC")
			End If
		Catch ex As Exception
			mEEr.Report(ex, "RefreshDanhMucBangCuocTC")
		End Try
	End Sub

	''' <summary>
	''' Rebuilds BacHangs from the rate table's cargo classes. Each value's first sp_iCell part is
	''' the factor, with a decimal comma turned into a dot, so 1,2 parses as 1.2. Keys are renamed
	''' from Hàng bậc to Bậc. BacHangsArr receives the keys sorted.
	''' </summary>
	Friend Overrides Sub InitBacHang()
		With BacHangs
			.Clear()
			Dim Cells() As String
			Dim Keys() As String = _BangCuoc.BacHang.Keys
			If (Keys Is Nothing = False) Then
				If (Keys.Length > 0) Then
					For I As Integer = 0 To Keys.Length - 1
						Cells = Split(_BangCuoc.BacHang.Item(Keys(I)), sp_iCell)
						Cells(0) = Cells(0).Replace(",", ".")
						Keys(I) = Keys(I).Replace("Hàng bậc", "Bậc")

						.Add(Keys(I), Converts.ToDbl(Cells(0)))
					Next
				End If
				Keys = Nothing
			End If

			' When the table has no classes, this gives an empty array rather than Nothing.
			Cells = New String(BacHangs.Count - 1) {}
			BacHangs.Keys.CopyTo(Cells, 0)
			Array.Sort(Cells)
			BacHangsArr = Cells
		End With
	End Sub
#End Region

End Class
End Namespace
