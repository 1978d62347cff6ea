Imports SpreadsheetGear
Imports MiraLio
Imports BrameNix.ConstDefinition
Imports BrameNix
Imports RenreDex.SG

Namespace ExportExcel_QT
Module mExport_BGCM
	''' <summary>
	''' Zero-based row of the first NC row whose J cell got the factor formula. It is reset to -1
	''' for each item, and later NC rows of the same code link their J cell to it when factors are
	''' in use.
	''' </summary>
	Private FirstHeSoRowIndex As Integer
	''' <summary>
	''' Maps "item index, row type (M, NG, NC, NL) and machine key", joined by sp_iDataRow, to a
	''' zero-based sheet row. NC and NL entries can become a ";"-joined string of rows. It is
	''' cleared only in Write_BGCM.
	''' </summary>
	Friend BGCM_Map As New Hashtable
	''' <summary>
	''' Zero-based row of the last NC row recorded in BGCM_Map, or -1 when there is none since the
	''' last M row. It is module-level, so it carries over between items.
	''' </summary>
	Private OldAddedNCRowIndex As Integer = -1
	''' <summary>
	''' Same role as the NC tracker but for NL rows. It is not reset by the M case, so its value
	''' carries across machine groups and items.
	''' </summary>
	Private OldAddedNLRowIndex As Integer = -1

	''' <summary>
	''' Gives the cell the error colour when its value converts to 0, which includes the 0 fallback
	''' of Converts.ToDbl, and the enabled colour otherwise. Exceptions are reported, not rethrown.
	''' </summary>
	Private Sub MakeColorNoteForError(ByVal Cell As IRange)
		Try
			With Cell
				If Converts.ToDbl(.Value, 0) = 0 Then
					.Interior.Color = AppMain.ErrorCellColor
				Else
					.Interior.Color = AppMain.EnableCellColor
				End If
			End With
		Catch ex As Exception
			mEEr.Report(ex, "MakeColorNoteForError", "", Nothing)
		End Try
	End Sub

	''' <summary>
	''' Writes one item block starting at zero-based row RowIndex and leaves RowIndex past it plus
	''' one blank row. It returns False without writing cells or moving RowIndex when the info
	''' string is present but lacks "bugia". Sheet rows are zero-based in Cells(row, col) and
	''' Range(row, col) but one-based in A1 strings, hence the many "RowIndex + 1".
	''' </summary>
	Private Function Write_BGCM_HM(ByVal HMData As cHMData, ByVal iHMIndex As Integer, _
	 ByVal WS As IWorksheet, ByRef RowIndex As Integer) As Boolean
		Try
			FirstHeSoRowIndex = -1
			Dim ColB_Info As String = ""
			Dim arrInfo() As String
			WS.WindowInfo.DisplayZeros = False

			Dim GridBGCM_Data As DataTable = HMData.Datas("GridBGCM")
			Dim strColB_Info As Object = HMData.DatasInfos("GridBGCM")
			Dim TenBangBG As String = "BẢNG TÍNH BÙ GIÁ CA MÁY"
			' The info string is ";"-separated: the second field (ColB_Info) chooses how NC prices
			' are built, and the third replaces the default title. Example: "bugia;=GiaGoc x
			' 1,2;X" gives ColB_Info "=GiaGoc x 1,2" and title "X".
			If strColB_Info IsNot Nothing AndAlso strColB_Info.ToString <> "" Then
				If Not strColB_Info.ToString.ToLower.Contains("bugia") Then Return False
				arrInfo = Split(strColB_Info.ToString, ";")
				If arrInfo.Length >= 2 Then
					ColB_Info = arrInfo(1)
					If (Not ColB_Info.Contains("GiaGoc") AndAlso Not ColB_Info.Contains("GiaGoc")) AndAlso _
					 (CachTinhGiaM.ToLower.Contains("bugia") Or CachTinhGiaM.ToLower.Contains("tructiep")) Then

						'Thêm đoạn này vì bảng bù giá cũng cần phần liên kết này để chuyển trực tiếp qua bù giá
						TinhGiaNC_SheetVisible = True
					End If
				End If
				If arrInfo.Length >= 3 Then TenBangBG = arrInfo(2)
			End If

			' A missing grid, or one with at most one row, writes nothing, but with the RowIndex
			' += 1 after the block the counter still moves two rows.
			If GridBGCM_Data Is Nothing Then
				RowIndex += 1
			ElseIf GridBGCM_Data.Rows.Count <= 1 Then
				RowIndex += 1
			Else
				Dim sMSVT, TenChuyenNganh As String
				Dim JRange As New WelroVan.Range(-1, -1, 0, 0)
				' The empty filter keeps every row. Sorting on the RowIndex column fixes the write
				' order, which the grouping depends on, since NG, NC and NL rows attach to the M
				' row written before them.
				Dim arrHMDataRows() As DataRow = GridBGCM_Data.Select("", "RowIndex")

				' From the second item on, a horizontal page break goes above the title row so
				' each later block starts a new printed page.
				If iHMIndex > 0 And RowIndex > 3 Then WS.HPageBreaks.Add(WS.Range("Az:Mz".Replace("z", RowIndex + 1)))

				'TEN HANG MUC
				Dim oRCell As IRange
				' Example: with RowIndex 0 the title goes into A1:M1, the project line into A2:M2
				' and the item line into A3:M3. The header then fills rows 4–5, leaving RowIndex 5
				' (A1 row 6) for the first data row.
				oRCell = WS.Range("A" & RowIndex + 1 & ":M" & RowIndex + 1)

				oRCell.Merge()
				oRCell.HorizontalAlignment = HAlign.Center
				With oRCell.Font
					.Size = 14
					.Bold = True
				End With
				oRCell.Value = TenBangBG
				RowIndex += 1

				oRCell = WS.Range("A" & RowIndex + 1 & ":M" & RowIndex + 1)

				oRCell.Merge()
				oRCell.HorizontalAlignment = HAlign.Center
				With oRCell.Font
					.Size = 11
					.Bold = True
				End With
				oRCell.Value = "CÔNG TRÌNH: " & TenCT

				RowIndex += 1

				oRCell = WS.Range("A" & RowIndex + 1 & ":M" & RowIndex + 1)

				oRCell.Merge()
				oRCell.HorizontalAlignment = HAlign.Center
				With oRCell.Font
					.Size = 11
					.Bold = True
				End With
				oRCell.Value = "HẠNG MỤC: " & HMData.TenHM
				RowIndex += 1

				' Columns A–E and M get merged two-row header cells. F:H and I:L get a merged
				' group caption on the first header row, with sub-captions on the second.
				oRCell = WS.Range("A" & RowIndex + 1 & ":A" & RowIndex + 2)
				oRCell.Merge()
				oRCell.Value = ""

				oRCell = WS.Range("B" & RowIndex + 1 & ":B" & RowIndex + 2)
				oRCell.Merge()
				oRCell.Value = "STT"

				oRCell = WS.Range("C" & RowIndex + 1 & ":C" & RowIndex + 2)
				oRCell.Merge()
				oRCell.Value = "Mã hiệu"

				oRCell = WS.Range("D" & RowIndex + 1 & ":D" & RowIndex + 2)
				oRCell.Merge()
				oRCell.Value = "Tên vật tư"

				oRCell = WS.Range("E" & RowIndex + 1 & ":E" & RowIndex + 2)
				oRCell.Merge()
				oRCell.Value = "Đơn vị"

				oRCell = WS.Range("F" & RowIndex + 1 & ":H" & RowIndex + 1)
				oRCell.Merge()
				oRCell.Value = "Hao phí định mức"

				WS.Range("F" & RowIndex + 2).Value = "Định mức"
				WS.Range("G" & RowIndex + 2).Value = "NL phụ"
				WS.Range("H" & RowIndex + 2).Value = "Tổng"

				oRCell = WS.Range("I" & RowIndex + 1 & ":L" & RowIndex + 1)
				oRCell.Merge()
				oRCell.Value = "Chênh lệch giá"

				WS.Range("I" & RowIndex + 2).Value = "Giá gốc"
				WS.Range("J" & RowIndex + 2).Value = "Hệ số"
				WS.Range("K" & RowIndex + 2).Value = "Giá HT"
				WS.Range("L" & RowIndex + 2).Value = "Chênh lệch"

				oRCell = WS.Range("M" & RowIndex + 1 & ":M" & RowIndex + 2)
				oRCell.Merge()
				oRCell.Value = "Bù giá"

				Dim TongHopMayRow As Integer
				Dim sTenNL, sDVTinhNL, sLoaiHP As String
				Dim GiaGocNL, htNL As Double
				Dim TongHopMayLastIndex As Integer

				'Boc mau dung chung nhu Bảng giá NC
				oRCell = WS.Range("A" & RowIndex + 1 & ":M" & RowIndex + 2)
				SetBorders(oRCell)
				oRCell = WS.Range("A" & RowIndex + 1 & ":M" & RowIndex + 2)
				oRCell.HorizontalAlignment = HAlign.Center
				oRCell.VerticalAlignment = VAlign.Center
				oRCell.Font.Bold = True

				' From here RowIndex is the zero-based first data row, and TongHopMayRow keeps it
				' for the borders and formats applied after the loop.
				RowIndex += 2

				TongHopMayRow = RowIndex

				'Bang gia nhien lieu - nhan cong
				Dim oCell As IRange

				' The side table's caption shares the sheet row of the first header row (A1 row
				' RowIndex - 1) and its labels share the second, so its entries begin on the main
				' table's first data row.
				oRCell = WS.Range("O" & RowIndex - 1 & ":R" & RowIndex + 1)
				SetBorders(oRCell)
				oCell = WS.Range("O" & RowIndex - 1 & ":R" & RowIndex)
				oCell.Interior.Color = Color.Yellow
				oCell.HorizontalAlignment = HAlign.Center
				oCell.VerticalAlignment = VAlign.Center

				oRCell = WS.Range("O" & RowIndex + 1 & ":R" & RowIndex + 4)
				SetBorders(oRCell, BorderWeight.Hairline)

				oRCell = WS.Range("O" & RowIndex - 1 & ":R" & RowIndex - 1)
				oRCell.Merge()
				oRCell.Font.Bold = True
				oRCell.Value = "Bảng giá nhiên liệu - nhân công"

				WS.Cells("O" & RowIndex).Value = "Loại"
				WS.Cells("P" & RowIndex).Value = "Đơn vị"
				WS.Cells("Q" & RowIndex).Value = "Giá gốc"
				WS.Cells("R" & RowIndex).Value = "Giá HT"

				' Equals the zero-based first data row, just below the labels. Side-table entry n
				' is written at A1 row TongHopMayLastIndex + n + 1.
				TongHopMayLastIndex = RowIndex
				Dim TongHopMay_Count As Integer = 0
				' Maps a labour code (NC rows) or a fuel name (NL rows) to its zero-based
				' side-table row, so later rows with the same key link to one price line instead
				' of adding another. Both kinds share this one table.
				Dim TongHopMayTheoVT As New Hashtable
				' Zero-based row of the current M row, used to write its subtotal once the next M
				' row or the end is reached. It is -1 before the first M row.
				Dim TongHopMay_Index As Integer = -1
				Dim sMayKey As String = ""

				Dim DateStr As String

				For iM As Integer = 0 To arrHMDataRows.Length - 1
					With arrHMDataRows(iM)
						sLoaiHP = Converts.ToStr(.Item("LoaiHP"), "")
						sMSVT = Converts.ToStr(.Item("MSVT"), "")
						' MaHieuNCNL holds this row's code from the MSVT column. It is used as the
						' NC side-table key and in the workbook names below.
						JRange = New WelroVan.Range(1, 1, sMSVT)
						Dim MaHieuNCNL As String = CStr(JRange.Value)
						' Data columns 1 to 12 go to sheet columns B to M of the same row; data
						' column 0 is not copied.
						For jCol As Integer = 1 To 12
							JRange = New WelroVan.Range(1, 1, Converts.ToStr(arrHMDataRows(iM).Item(jCol), ""))
							sMSVT = CStr(JRange.Value)
							WS.Cells(RowIndex, jCol).Value = sMSVT
						Next
						' Every row gets H as the product of F and G. The M, NG and NC cases then
						' clear or overwrite parts of this.
						WS.Cells("H" & RowIndex + 1).Formula = "=PRODUCT(F" & RowIndex + 1 & ";G" & RowIndex + 1 & ")"

						Dim ChenhLechFormula As String = "=K[Row]-I[Row]"
						If Co_LamTron_BGCM Then
							If sLoaiHP = "NL" Then 'Hướng giải quyết là tách phần cước và phí quay BO vì không ảnh hương đến định mức, giá gốc 
								ChenhLechFormula = "=K[Row]-I[Row]"
							Else
								ChenhLechFormula = "=K[Row]-I[Row]"
							End If
						End If

						Dim HeSoChia As Double = 1
						Dim LePhiNL As Double = 0
						Dim PhiLapQuyBOGNL As Double = 0

						' For NL rows, a stored default "hsBOG_" plus the code gives a divisor and
						' two fees when it splits into exactly three parts. A zero divisor is
						' taken as 1 with no fees. The formula is replaced only when some value
						' differs from its neutral one.
						If sLoaiHP = "NL" Then
							sMSVT = AppMain.DefaultValue("hsBOG_" & MaHieuNCNL, Nothing)
							If sMSVT <> "" Then
								Dim arrHS_GPLD As String() = Split(sMSVT, sp_iCell)
								If arrHS_GPLD.Length = 3 Then
									HeSoChia = Converts.ToDbl(arrHS_GPLD(0), 0)
									If HeSoChia <> 0 Then
										LePhiNL = Converts.ToDbl(arrHS_GPLD(1), 0)
										PhiLapQuyBOGNL = Converts.ToDbl(arrHS_GPLD(2), 0)
									Else
										HeSoChia = 1
									End If
									If HeSoChia <> 1 Or LePhiNL <> 0 Or PhiLapQuyBOGNL <> 0 Then
										' Worked example with divisor 2 and both fees 0: the three
										' value replacements give "=(K[Row]-0-0)/2+0+0-I[Row]".
										' The four cleanup replacements then reduce it step by
										' step to "=(K[Row])/2-I[Row]".
										ChenhLechFormula = "=(K[Row]-LePhiNL-PhiLapQuyBOGNL)/HeSoChia+LePhiNL+PhiLapQuyBOGNL-I[Row]"
										ChenhLechFormula = ChenhLechFormula.Replace("HeSoChia", HeSoChia.ToString)
										ChenhLechFormula = ChenhLechFormula.Replace("LePhiNL", LePhiNL.ToString)
										ChenhLechFormula = ChenhLechFormula.Replace("PhiLapQuyBOGNL", PhiLapQuyBOGNL.ToString)
										ChenhLechFormula = ChenhLechFormula.Replace("-0-", "-")
										ChenhLechFormula = ChenhLechFormula.Replace("-0)", ")")
										ChenhLechFormula = ChenhLechFormula.Replace("+0+", "+")
										ChenhLechFormula = ChenhLechFormula.Replace("+0-", "-")
									End If
								End If
							End If
						End If
						' L gets the difference formula and M multiplies H by it. For example,
						' zero-based row 6 gets "=K7-I7" and "=H7*L7".
						ChenhLechFormula = ChenhLechFormula.Replace("[Row]", RowIndex + 1)

						WS.Cells("L" & RowIndex + 1).Formula = ChenhLechFormula
						WS.Cells("M" & RowIndex + 1).Formula = "=Hz*Lz".Replace("z", RowIndex + 1)
						If Co_LamTron_BGCM Then
							WS.Cells("M" & RowIndex + 1).Formula = "=Hz*Lz".Replace("z", RowIndex + 1)
						End If
						Select Case sLoaiHP

							' An M row opens a machine group, and reaching one writes the previous
							' machine's subtotal into its M cell. Example: a previous machine at
							' zero-based row 9 and the current one at 14 give "=SUM(M11:M14)", the
							' A1 rows between them. With no child rows the formula is skipped.
							Case "M"
								If TongHopMay_Index > 0 Then
									If TongHopMay_Index + 2 <= RowIndex Then WS.Cells(TongHopMay_Index, 12).Formula = "=SUM(M" & TongHopMay_Index + 2 & ":M" & (RowIndex) & ")"
								End If

								sMSVT = Converts.ToStr(.Item("MSVT"), "")
								JRange = New WelroVan.Range(1, 1, sMSVT)
								MaHieuNCNL = CStr(JRange.Value)
								sTenNL = Converts.ToStr(.Item("TenVT"), "")
								JRange = New WelroVan.Range(1, 1, sTenNL)
								TenChuyenNganh = CStr(JRange.Value)

								sDVTinhNL = Converts.ToStr(.Item("DVTinh"), "")
								JRange = New WelroVan.Range(1, 1, sDVTinhNL)
								sDVTinhNL = CStr(JRange.Value)
								' sMayKey (code, name, unit) stays set after this case, so the NG,
								' NC and NL rows that follow are recorded in BGCM_Map under this
								' machine.
								sMayKey = MaHieuNCNL & sp_iDataRow & TenChuyenNganh & sp_iDataRow & sDVTinhNL
								If Not BGCM_Map.ContainsKey(iHMIndex & sp_iDataRow & "M" & sp_iDataRow & sMayKey) Then
									BGCM_Map.Add(iHMIndex & sp_iDataRow & "M" & sp_iDataRow & sMayKey, RowIndex)
								End If

								TongHopMay_Index = RowIndex

								' The machine row is bolded and its F:L cells cleared, so it shows
								' only its own data and the subtotal in M.
								WS.Cells(RowIndex, 0, RowIndex, 12).Font.Bold = True
								WS.Range("F" & RowIndex + 1 & ":L" & RowIndex + 1).ClearContents()

								OldAddedNCRowIndex = -1

							' NG rows get a " - " prefix on the name in column D and no quantities
							' in F:H. Their M cell gets a fixed value from the BuGia column,
							' replacing the H*L formula.
							Case "NG"
								sTenNL = CStr(WS.Range(RowIndex, 3).Value)
								If Trim(sTenNL) <> "" Then
									If Not sTenNL.Trim.StartsWith("-") Then
										WS.Range(RowIndex, 3).Value = " - " & sTenNL.Trim
									End If
								End If


								WS.Range("F" & RowIndex + 1 & ":H" & RowIndex + 1).ClearContents()


								If Not BGCM_Map.ContainsKey(iHMIndex & sp_iDataRow & "NG" & sp_iDataRow & sMayKey) Then
									BGCM_Map.Add(iHMIndex & sp_iDataRow & "NG" & sp_iDataRow & sMayKey, RowIndex)
								End If

								sDVTinhNL = Converts.ToStr(.Item("BuGia"), "")

								JRange = New WelroVan.Range(1, 1, sDVTinhNL)
								WS.Cells("M" & RowIndex + 1).Value = Converts.ToDbl(JRange.Value, 0)

							' An NC row gets a side-table line the first time its code appears in
							' this item; later rows with the same code link to that line.
							Case "NC"
								sTenNL = CStr(WS.Range(RowIndex, 3).Value)
								If Trim(sTenNL) <> "" Then
									If Not sTenNL.Trim.StartsWith("-") Then
										WS.Range(RowIndex, 3).Value = " - " & sTenNL.Trim
									End If
								End If


								sTenNL = Converts.ToStr(.Item("TenVT"), "")
								JRange = New WelroVan.Range(1, 1, sTenNL)
								TenChuyenNganh = Converts.ToStr(JRange.Value, "")

								If Not TongHopMayTheoVT.ContainsKey(MaHieuNCNL) Then
									TongHopMayTheoVT.Add(MaHieuNCNL, TongHopMayLastIndex + TongHopMay_Count)

									Dim CSDIndex, HSHaoPhi As Integer
									CSDIndex = -1
									HSHaoPhi = -1
									Dim HSHaoPhiFormula As String = ""
									sTenNL = Converts.ToStr(.Item("GiaHT"), "")
									JRange = New WelroVan.Range(1, 1, sTenNL)
									Dim GTriHT As Double = Converts.ToDbl(JRange.Value, 0)
									Dim GiaHTFormula As String = "=" & GTriHT

									If ColB_Info.Contains("GiaGoc x ") Then
										sTenNL = ColB_Info
										sTenNL = sTenNL.Replace("=GiaGoc x ", "")
										sTenNL = sTenNL.Replace(" x ", "*")
										sTenNL = sTenNL.Replace(",", ".")

										FirstHeSoRowIndex = RowIndex
										WS.Cells("J" & RowIndex + 1).Formula = "=" & sTenNL

										GiaHTFormula = "=PRODUCT(Iz;Jz)".Replace("z", RowIndex + 1)

									ElseIf Not ColB_Info.StartsWith("TheoGiaTBNC:") Then
										' Map values are zero-based rows on 'Tính giá NC', hence
										' the + 1. The ">LMGOC" entry feeds Q; the plain key, or
										' else ">LM", feeds R. A found row of 0 or less is
										' ignored.
										If TinhGiaNC_VTMap.ContainsKey(iHMIndex & ">" & MaHieuNCNL & ">LMGOC") Then
											CSDIndex = TinhGiaNC_VTMap(iHMIndex & ">" & MaHieuNCNL & ">LMGOC")
											If CSDIndex > 0 Then HSHaoPhiFormula = "='Tính giá NC'!" & TinhGiaNC_CotGiaNC & CSDIndex + 1
										End If
										If TinhGiaNC_VTMap.ContainsKey(iHMIndex & ">" & MaHieuNCNL) Then
											HSHaoPhi = TinhGiaNC_VTMap(iHMIndex & ">" & MaHieuNCNL)
										ElseIf TinhGiaNC_VTMap.ContainsKey(iHMIndex & ">" & MaHieuNCNL & ">LM") Then
											HSHaoPhi = TinhGiaNC_VTMap(iHMIndex & ">" & MaHieuNCNL & ">LM")
										End If
										If HSHaoPhi > 0 Then GiaHTFormula = "='Tính giá NC'!" & TinhGiaNC_CotGiaNC & HSHaoPhi + 1
									End If

									WS.Cells("O" & TongHopMayLastIndex + TongHopMay_Count + 1).Value = MaHieuNCNL
									sTenNL = Converts.ToStr(.Item("DVTinh"), "")
									JRange = New WelroVan.Range(1, 1, sTenNL)
									DateStr = Converts.ToStr(JRange.Value, "")
									WS.Cells("P" & TongHopMayLastIndex + TongHopMay_Count + 1).Value = DateStr

									sTenNL = Converts.ToStr(.Item("GiaGoc"), "")
									JRange = New WelroVan.Range(1, 1, sTenNL)
									GiaGocNL = Converts.ToDbl(JRange.Value, 0)
									WS.Cells("Q" & TongHopMayLastIndex + TongHopMay_Count + 1).Value = GiaGocNL
									If HSHaoPhiFormula <> "" Then
										WS.Cells("Q" & TongHopMayLastIndex + TongHopMay_Count + 1).Formula = HSHaoPhiFormula
									End If

									' The R formula is written and then read back. If its computed
									' value differs from GiaHT in the data, the plain value
									' replaces it, so a link survives only when it agrees with the
									' data.
									Dim CellGiaHT As IRange = WS.Cells("R" & TongHopMayLastIndex + TongHopMay_Count + 1)
									JRange = New WelroVan.Range(1, 1, Converts.ToStr(arrHMDataRows(iM).Item("GiaHT"), ""))
									Dim GiaBT As Double = Converts.ToDbl(JRange.Value, 0)
									CellGiaHT.Formula = GiaHTFormula
									If Converts.ToDbl(CellGiaHT.Value, 0) <> GiaBT Then CellGiaHT.Value = GiaBT
									CellGiaHT = Nothing

									' These names point at absolute cells on 'Bù giá CM', so they
									' rely on the sheet name used in Write_BGCM.
									WS.Workbook.Names.Add("BGCM_GiaGoc_" & MaHieuNCNL & "_" & iHMIndex + 1, "='Bù giá CM'!$Q$" & TongHopMayLastIndex + TongHopMay_Count + 1, ReferenceStyle.A1)
									WS.Workbook.Names.Add("BGCM_GiaHT_" & MaHieuNCNL & "_" & iHMIndex + 1, "='Bù giá CM'!$R$" & TongHopMayLastIndex + TongHopMay_Count + 1, ReferenceStyle.A1)

									WS.Range(RowIndex, 8).Formula = "=Q" & TongHopMayLastIndex + TongHopMay_Count + 1
									If ColB_Info.StartsWith("=GiaGoc x ") Then
										WS.Range(RowIndex, 10).Formula = "=PRODUCT(Iz;Jz)".Replace("z", RowIndex + 1)
									Else
										WS.Range(RowIndex, 10).Formula = "=R" & TongHopMayLastIndex + TongHopMay_Count + 1
									End If


									TongHopMay_Count += 1
								Else
									' For a repeated code, the base price links to the stored Q
									' only when ZendariaMath.mMath.Round to 0 digits gives the
									' same value for both; otherwise the row keeps its own GiaGoc.
									' J links to the first factor row, so one edit there reaches
									' every row of the item.
									DateStr = CStr(CInt(TongHopMayTheoVT(MaHieuNCNL)))

									Dim CurrGiaGocHT As Double = Converts.ToDbl(arrHMDataRows(iM).Item("GiaGoc"), 0)
									Dim DaDatGia As Double = Converts.ToDbl(WS.Range("Q" & CInt(TongHopMayTheoVT(MaHieuNCNL)) + 1).Value, 0)

									If ZendariaMath.mMath.Round(CurrGiaGocHT, 0) = ZendariaMath.mMath.Round(DaDatGia, 0) Then
										WS.Range(RowIndex, 8).Formula = "=Q" & CInt(TongHopMayTheoVT(MaHieuNCNL)) + 1
									Else
										WS.Range(RowIndex, 8).Value = CurrGiaGocHT
									End If

									If ColB_Info.StartsWith("=GiaGoc x ") Then
										WS.Range(RowIndex, 9).Formula = "=J" & FirstHeSoRowIndex + 1
									End If
									WS.Range(RowIndex, 10).Formula = "=R" & CInt(TongHopMayTheoVT(MaHieuNCNL)) + 1
								End If

								WS.Range("G" & RowIndex + 1 & ":G" & RowIndex + 1).Value = ""
								WS.Range("F" & RowIndex + 1 & ":F" & RowIndex + 1).Interior.Color = AppMain.EnableCellColor

								ReDim arrInfo(BGCM_Map.Count - 1)
								BGCM_Map.Keys.CopyTo(arrInfo, 0)
								arrInfo = Filter(arrInfo, "M0661–ŸMáy đầm cóc–Ÿca", True)
								If sMayKey = "M0661–ŸMáy đầm cóc–Ÿca" Then sMayKey = "M0661–ŸMáy đầm cóc–Ÿca"

								' The first NC row under a machine key is stored as one row
								' number. Further rows are appended only when they lie directly
								' below the last one stored, e.g. rows 12 and 13 give "12;13". A
								' later NC row after a gap is left out.
								If Not BGCM_Map.ContainsKey(iHMIndex & sp_iDataRow & "NC" & sp_iDataRow & sMayKey) Then
									BGCM_Map.Add(iHMIndex & sp_iDataRow & "NC" & sp_iDataRow & sMayKey, RowIndex)
									OldAddedNCRowIndex = RowIndex
								Else 'Có tồn tại rồi
									If OldAddedNCRowIndex > 0 And RowIndex - OldAddedNCRowIndex = 1 Then 'Nếu Row cũ và row mới cách nhau 1 dòng thì mới add thêm chỉ số 
										DateStr = BGCM_Map(iHMIndex & sp_iDataRow & "NC" & sp_iDataRow & sMayKey) & ";" & RowIndex
										BGCM_Map(iHMIndex & sp_iDataRow & "NC" & sp_iDataRow & sMayKey) = DateStr
										OldAddedNCRowIndex = RowIndex
									End If
								End If

							' NL rows key the side table by fuel name, not code, and write Q and R
							' as plain values. The workbook names still use the code from MSVT.
							Case "NL"
								sTenNL = CStr(WS.Range(RowIndex, 3).Value)
								If Trim(sTenNL) <> "" Then
									If Not sTenNL.Trim.StartsWith("-") Then
										WS.Range(RowIndex, 3).Value = " - " & sTenNL.Trim
									End If
								End If
								sTenNL = Converts.ToStr(.Item("TenVT"), "")
								JRange = New WelroVan.Range(1, 1, sTenNL)
								TenChuyenNganh = Converts.ToStr(JRange.Value, "")

								If Not TongHopMayTheoVT.ContainsKey(TenChuyenNganh) Then
									TongHopMayTheoVT.Add(TenChuyenNganh, TongHopMayLastIndex + TongHopMay_Count)

									sTenNL = Converts.ToStr(.Item("GiaGoc"), "")
									JRange = New WelroVan.Range(1, 1, sTenNL)
									GiaGocNL = Converts.ToDbl(JRange.Value, 0)
									sTenNL = Converts.ToStr(.Item("GiaHT"), "")
									JRange = New WelroVan.Range(1, 1, sTenNL)
									htNL = Converts.ToDbl(JRange.Value, 0)

									WS.Cells("O" & TongHopMayLastIndex + TongHopMay_Count + 1).Value = TenChuyenNganh
									sTenNL = Converts.ToStr(.Item("DVTinh"), "")
									JRange = New WelroVan.Range(1, 1, sTenNL)
									DateStr = CStr(JRange.Value)
									WS.Cells("P" & TongHopMayLastIndex + TongHopMay_Count + 1).Value = DateStr
									WS.Cells("Q" & TongHopMayLastIndex + TongHopMay_Count + 1).Value = GiaGocNL
									WS.Cells("R" & TongHopMayLastIndex + TongHopMay_Count + 1).Value = htNL

									WS.Workbook.Names.Add("BGCM_GiaGoc_" & MaHieuNCNL & "_" & iHMIndex + 1, "='Bù giá CM'!$Q$" & TongHopMayLastIndex + TongHopMay_Count + 1, ReferenceStyle.A1)
									WS.Workbook.Names.Add("BGCM_GiaHT_" & MaHieuNCNL & "_" & iHMIndex + 1, "='Bù giá CM'!$R$" & TongHopMayLastIndex + TongHopMay_Count + 1, ReferenceStyle.A1)

									WS.Range(RowIndex, 8).Formula = "=Q" & TongHopMayLastIndex + TongHopMay_Count + 1
									WS.Range(RowIndex, 10).Formula = "=R" & TongHopMayLastIndex + TongHopMay_Count + 1

									TongHopMay_Count += 1

								Else
									DateStr = CStr(CInt(TongHopMayTheoVT(TenChuyenNganh)))

									WS.Range(RowIndex, 8).Formula = "=Q" & CInt(TongHopMayTheoVT(TenChuyenNganh)) + 1
									WS.Range(RowIndex, 10).Formula = "=R" & CInt(TongHopMayTheoVT(TenChuyenNganh)) + 1

								End If

								WS.Range("F" & RowIndex + 1 & ":G" & RowIndex + 1).Interior.Color = AppMain.EnableCellColor
								WS.Range("I" & RowIndex + 1 & ":I" & RowIndex + 1).Interior.Color = AppMain.EnableCellColor
								WS.Range("K" & RowIndex + 1 & ":K" & RowIndex + 1).Interior.Color = AppMain.EnableCellColor

								If Not BGCM_Map.ContainsKey(iHMIndex & sp_iDataRow & "NL" & sp_iDataRow & sMayKey) Then
									BGCM_Map.Add(iHMIndex & sp_iDataRow & "NL" & sp_iDataRow & sMayKey, RowIndex)
									OldAddedNLRowIndex = RowIndex
								Else 'Có tồn tại rồi
									' And binds tighter than Or here. A row is appended when no NL
									' row has been recorded yet (-1) or when it lies directly
									' below the last one recorded.
									If OldAddedNLRowIndex = -1 Or OldAddedNLRowIndex > 0 And RowIndex - OldAddedNLRowIndex = 1 Then 'Nếu Row cũ và row mới cách nhau 1 dòng thì mới add thêm chỉ số 
										DateStr = BGCM_Map(iHMIndex & sp_iDataRow & "NL" & sp_iDataRow & sMayKey) & ";" & RowIndex
										BGCM_Map(iHMIndex & sp_iDataRow & "NL" & sp_iDataRow & sMayKey) = DateStr
										OldAddedNLRowIndex = RowIndex
									End If
								End If

						End Select
					End With
					RowIndex += 1
				Next

				' Closes the last machine group. After the loop RowIndex is the A1 number of the
				' last data row, so the sum runs to it.
				If TongHopMay_Index > 0 Then
					If TongHopMay_Index + 2 <= RowIndex Then WS.Cells(TongHopMay_Index, 12).Formula = "=SUM(M" & TongHopMay_Index + 2 & ":M" & (RowIndex) & ")"
				End If

				Dim LyDoThayDoi As String = AppMain.MyCT.HangMucs(iHMIndex).VanBanTinhGiaNC
				' For these two values of the item's VanBanTinhGiaNC, names starting with "N1" in
				' the first eleven side-table entries are rewritten. For example, "N1307" becomes
				' "Nhân công 3,0/7" through the two replacements in order.
				If LyDoThayDoi = "TT012015" OrElse LyDoThayDoi = "TT052016" Then
					Dim tmpStr As String = ""
					For kk As Integer = TongHopMayLastIndex To TongHopMayLastIndex + 10
						tmpStr = Converts.ToStr(WS.Cells("O" & kk + 1).Value, "")
						If tmpStr.StartsWith("N1") Then
							tmpStr = tmpStr.Replace("N1", "Nhân công ")
							tmpStr = tmpStr.Replace("07", ",0/7")
							WS.Cells("O" & kk + 1).Value = tmpStr
						End If
					Next
				End If

				' The table body spans zero-based rows TongHopMayRow to RowIndex - 1, i.e. A1 rows
				' TongHopMayRow + 1 to RowIndex, which the A1 ranges below use.
				oRCell = WS.Range(TongHopMayRow, 0, RowIndex - 1, 12)
				SetBorders(oRCell, BorderWeight.Hairline)
				WS.Range(TongHopMayRow, 0, RowIndex - 1, 12).VerticalAlignment = VAlign.Top

				WS.Range("D" & TongHopMayRow + 1 & ":D" & RowIndex).WrapText = True
				WS.Range("B" & TongHopMayRow + 1 & ":B" & RowIndex).HorizontalAlignment = HAlign.Center
				WS.Range("E" & TongHopMayRow + 1 & ":F" & RowIndex).HorizontalAlignment = HAlign.Center
				WS.Range("F" & TongHopMayRow + 1 & ":H" & RowIndex).NumberFormat = "###,##0.0000"
				WS.Range("I" & TongHopMayRow + 1 & ":I" & RowIndex).NumberFormat = "###,###,###,##0"
				WS.Range("J" & TongHopMayRow + 1 & ":J" & RowIndex).NumberFormat = "##0.0000"
				WS.Range("K" & TongHopMayRow + 1 & ":M" & RowIndex).NumberFormat = "###,###,###,##0"


				' Only the first factor cell is coloured as editable, since later J cells of the
				' same code link to it.
				If FirstHeSoRowIndex > 0 Then WS.Range("J" & FirstHeSoRowIndex + 1).Interior.Color = AppMain.EnableCellColor

				'Bang gia nhien lieu - nhan cong
				oRCell = WS.Range(TongHopMayLastIndex, 14, TongHopMayLastIndex + Math.Max(TongHopMay_Count - 1, 0), 17)
				SetBorders(oRCell, BorderWeight.Hairline)

				WS.Range("P" & TongHopMayLastIndex + 1 & ":P" & TongHopMayLastIndex + TongHopMay_Count).HorizontalAlignment = HAlign.Center
				oCell = WS.Range("Q" & TongHopMayLastIndex + 1 & ":R" & TongHopMayLastIndex + TongHopMay_Count)
				oCell.HorizontalAlignment = HAlign.Right
				oCell.NumberFormat = "###,###,##0.0"
			End If
			' Every item ends with one extra row, leaving a blank row before the next block.
			RowIndex += 1
			Return True
		Catch ex As Exception
			mEEr.Report(ex, "Write_BGCM_HM", "", Nothing)
			Return False
		End Try
	End Function

	''' <summary>
	''' Fills the sheet named "Bù giá CM", which must already exist in the workbook. It returns
	''' False if the sheet is missing or any step throws.
	''' </summary>
	Friend Function Write_BGCM(ByVal HMDatas() As cHMData, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
		Try
			Dim WS As IWorksheet = WBV.ActiveWorkbook.Worksheets("Bù giá CM")
			If WS Is Nothing Then Return False

			Dim iHM, RowIndex As Integer

			RowIndex = 0
			' Clearing the map keeps rows from an earlier export out of this one. Keys start with
			' the item index, so items within one run stay apart.
			BGCM_Map.Clear()

			For iHM = 0 To HMDatas.Length - 1
				' The result is ignored. An item that returns False leaves RowIndex unchanged, so
				' the next item starts on the same row.
				Write_BGCM_HM(HMDatas(iHM), iHM, WS, RowIndex)
			Next
			With WS
				.Range("B12:M12").EntireColumn.AutoFit()
				.Range("O12:O12").EntireColumn.AutoFit()

				.UsedRange.Font.Name = AppMain.DefaultFontName
				' The print area runs from A1 to the row after the last written one, since
				' RowIndex is zero-based here.
				SG.mSGFunctions.PageSetup _
				 (WS, "M", True, 100, "Dự toán Zendaria 2012", _
				  "Trang &P", "", "", _
				  "A1:M" & RowIndex + 1, 1, 3, _
				  54, 54)
			End With
			Return True

		Catch ex As Exception
			mEEr.Report(ex, "mExport_GiaVL.Write_BGCM", "", Nothing)
			Return False
		End Try
	End Function

End Module
End Namespace
