' Lays out and keeps up a freight cost sheet in a SpreadsheetGear workbook for the current work
' item. FillData writes one row per distinct material with its route rows beneath it, and
' GetCurData reads the sheet back into AppMain.CurentHM.DataCuocTT10, linking route rows to their
' material by a key built from code, name and unit. Saved route rows come back from that list when
' the sheet is refilled, and the two copy methods copy them from this item's list or from another
' item's list. RangeChanged reprices the affected rows through updateGia, using the tiered price
' table that readDonGiaVanChuyen loads from the CauHinh sheet, and updateSum rewrites a material's
' SUM formulas over its route rows. The isFilling flag stays set while FillData runs, so
' GetCurData does not rebuild the list from a half-written sheet.
Imports BrameNix
Imports SpreadsheetGear

Partial Public Class FileCuocQNam38_2021
    Inherits FileCuocOto
    ''' <summary>
    ''' Backing store for isCellEndEdit. GetCurData sets it to False each time it gets past its
    ''' isFilling check.
    ''' </summary>
    Private _isCellEndEdit As Boolean
    Public Overrides Property isCellEndEdit() As Boolean
        Get
            Return _isCellEndEdit
        End Get
        Set(value As Boolean)
            _isCellEndEdit = value
        End Set
    End Property
    ''' <summary>
    ''' True only while FillData runs. While it is set, GetCurData returns at once and RangeChanged
    ''' skips its sum rebuild, so neither reacts to a sheet that is still being written.
    ''' </summary>
    Private isFilling As Boolean
    ''' <summary>
    ''' Column indexes are zero-based, as SpreadsheetGear's Cells(row, column) takes them: 4 is the
    ''' fifth column, and 19 from Col_ThanhTienSauThue is the twentieth, the T that closes the A:T
    ''' ranges FillData clears. Properties that return 0 point at the first column.
    ''' </summary>
    Public Overrides ReadOnly Property Col_KLDonVi As Integer
        Get
            Return 4
        End Get
    End Property
    Public Overrides ReadOnly Property Col_QuyDoi As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Col_NguonMua As Integer
        Get
            Return 5
        End Get
    End Property
    Public Overrides ReadOnly Property Col_NhomHang As Integer
        Get
            Return 6
        End Get
    End Property
    Public Overrides ReadOnly Property Col_HSBacHang As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Col_PhuongTien As Integer
        Get
            Return 7
        End Get
    End Property
    Public Overrides ReadOnly Property Col_TongCuLyTraCuoc As Integer
        Get
            Return 8
        End Get
    End Property
    Public Overrides ReadOnly Property Col_CuLyTraCuoc As Integer
        Get
            Return 9
        End Get
    End Property
    Public Overrides ReadOnly Property Col_VC1_CuLy As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Col_VC1_CuLy1 As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Col_VC1_CuLy2 As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Col_VC1_CuLy3 As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Col_VC1_LoaiDuong As Integer
        Get
            Return 10
        End Get
    End Property
    Public Overrides ReadOnly Property Col_HSPhuongTien As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Col_VC1_DonGiaCuoc As Integer
        Get
            Return 11
        End Get
    End Property
    Public Overrides ReadOnly Property Col_VC1_ThanhTienCuoc As Integer
        Get
            Return 12
        End Get
    End Property
    Public Overrides ReadOnly Property Col_VC2_CuLyTraCuoc As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Col_VC2_CuLy As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Col_VC2_LoaiDuong As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Col_DinhMucCaMay As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Col_DinhMucCaMay1 As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Col_DinhMucCaMay2 As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Col_DinhMucCaMay3 As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Col_DonGiaCaMay As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Col_GiaCuoc As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Col_GiaCuoc1 As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Col_GiaCuoc2 As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Col_GiaCuoc3 As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Col_BocXepLenDM As Integer
        Get
            Return 13
        End Get
    End Property
    Public Overrides ReadOnly Property Col_BocXepLenTT As Integer
        Get
            Return 14
        End Get
    End Property
    Public Overrides ReadOnly Property Col_BocXepXuongDM As Integer
        Get
            Return 15
        End Get
    End Property
    Public Overrides ReadOnly Property Col_BocXepXuongTT As Integer
        Get
            Return 16
        End Get
    End Property
    Public Overrides ReadOnly Property Col_CuocThem As Integer
        Get
            Return 17
        End Get
    End Property
    Public Overrides ReadOnly Property Col_ThanhTienCoThue As Integer
        Get
            Return 18
        End Get
    End Property
    Public Overrides ReadOnly Property Col_HeSoDieuChinh As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Col_ThanhTienDieuChinhCoThue As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Col_ThanhTienSauThue As Integer
        Get
            Return 19
        End Get
    End Property
    Public Overrides Sub FillData(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
        ' Set before any cell is touched and cleared in Finally, so GetCurData works again even
        ' after an exception. Because GetCurData does not run while this is set, the route
        ' restores below read DataCuocTT10 as it was before the refill.
        isFilling = True
        Try
            ' Zero-based index 5 is sheet row 6. FillData writes from here and moves this index
            ' forward as rows go in.
            Dim RowIndex As Integer = 5
            Dim sortString As Object
            ' When the item's SapXepTheoTenVT property is true, materials are ordered by name
            ' first; otherwise they are ordered by code first. Either order keeps rows that share
            ' code, name and unit next to each other, which the duplicate check in the loop
            ' depends on.
            If Converts.ToBool(AppMain.CurentHM.getProperties().Item("SapXepTheoTenVT", False, True), False) Then
                sortString = "TenVT, MSVT, DVTinh, GiaGoc, GiaTB"
            Else
                sortString = "MSVT, TenVT, DVTinh, GiaGoc, GiaTB"
            End If

            ' Takes material rows whose LoaiHP is VL or V, leaving out code ZV999 and group TT.
            Dim VCData() As DataRow = AppMain.CurentHM.CTVT.Data.Select("(LoaiHP='VL' OR LoaiHP='V')AND(MSVT<>'ZV999')AND(VTGroup<>'TT')", sortString)

            With WBV.ActiveWorksheet
                ' UsedRange.Row is zero-based, so Row + RowCount is the 1-based number of the last
                ' used row, and LastRow + 1 in the addresses reaches one row past it.
                Dim LastRow As Integer = .UsedRange.Row + .UsedRange.RowCount
                ' Sheet rows 6 and 7 lose contents, comments and outline but keep their
                ' formatting. Only rows from 8 down are fully cleared, formats included.
                .Range("A" & (RowIndex + 1) & ":T" & (LastRow + 1)).ClearComments()
                .Range("A" & (RowIndex + 1) & ":T" & (LastRow + 1)).ClearContents()
                .Range("A" & (RowIndex + 1) & ":T" & (LastRow + 1)).ClearOutline()
                .Range("A" & (RowIndex + 3) & ":T" & (LastRow + 1)).Clear()
                .Range("A" & (RowIndex + 3) & ":T" & (LastRow + 1)).ClearFormats()

                .Range("A6:T6").Borders(SpreadsheetGear.BordersIndex.EdgeBottom).Color = Drawing.Color.Black

                ' Sheet rows 2 and 3 take the project name and the item name after their header
                ' prefixes.
                .Cells("A2").Value = AppMain.BeginCTHeader & AppMain.MyCT.TenCT
                .Cells("A3").Value = AppMain.BeginHMHeader & AppMain.CurentHM.TenHM

                If (VCData Is Nothing) = False AndAlso VCData.Length > 0 Then
                    Dim s As String
                    Dim sCurrent = ""
                    Dim stt = 1
                    For i As Integer = 0 To VCData.Length - 1
                        ' Joins code (upper-cased), name and unit with sp_iDataRow. This is the
                        ' same shape as the CurrentKey and ParentKey that GetCurData stores, so
                        ' saved routes can be matched back to this material.
                        s = VCData(i)("MSVT").ToString.ToUpper & ConstDefinition.sp_iDataRow & VCData(i)("TenVT").Trim & ConstDefinition.sp_iDataRow & VCData(i)("DVTinh").Trim

                        ' Only the first of several adjacent rows with the same key gets a sheet
                        ' row. Later rows that differ only in GiaGoc or GiaTB are skipped.
                        If s <> sCurrent Then
                            ' Kept because _FillDataRow and the route loop move RowIndex past this
                            ' material's rows, while the SUM formulas below must be written on the
                            ' material row itself.
                            Dim preRowIdx = RowIndex
                            ' Inserts a blank row just below the row about to be written, so the
                            ' rows beneath move down one row ahead of each write.
                            .Range.Rows("A" & (RowIndex + 2)).EntireRow.Insert(SpreadsheetGear.InsertShiftDirection.Down)
                            ' Writes the material row at RowIndex. RowIndex is passed ByRef, so it
                            ' comes back pointing at the next row.
                            _FillDataRow(WBV, VCData(i), stt, RowIndex)
                            stt += 1
                            sCurrent = s

                            ' The saved route rows for this material are the entries whose
                            ' ParentKey contains its key. Contains is a substring test, so a key
                            ' that is part of a longer key also matches.
                            If (AppMain.CurentHM.DataCuocTT10 Is Nothing) = False AndAlso AppMain.CurentHM.DataCuocTT10.Count > 0 Then
                                Dim c = AppMain.CurentHM.DataCuocTT10.FindAll(Function(x) x.ParentKey.Contains(s))
                                If (c Is Nothing = False) AndAlso c.Count > 0 Then
                                    With WBV.ActiveWorksheet
                                        For j As Integer = 0 To c.Count - 1
                                            ' Each saved route gets its own row. Its input cells
                                            ' are whitened as in AfferAddRow, its distance and
                                            ' road class come from the saved entry, and its
                                            ' freight cell multiplies that row's distance by its
                                            ' unit price.
                                            .Range.Rows("A" & (RowIndex + 2)).EntireRow.Insert(SpreadsheetGear.InsertShiftDirection.Down)
                                            .Cells(RowIndex, Col_KLDonVi).Interior.Color = Color.White
                                            .Cells(RowIndex, Col_NguonMua).Interior.Color = Color.White
                                            .Cells(RowIndex, Col_NhomHang).Interior.Color = Color.White
                                            .Cells(RowIndex, Col_PhuongTien).Interior.Color = Color.White
                                            .Cells(RowIndex, Col_BocXepLenDM).Interior.Color = Color.White
                                            .Cells(RowIndex, Col_BocXepXuongDM).Interior.Color = Color.White
                                            .Cells(RowIndex, Col_CuocThem).Interior.Color = Color.White
                                            .Cells(RowIndex, Col_CuLyTraCuoc).Value = c(j).CuLy
                                            With .Cells(RowIndex, Col_VC1_LoaiDuong)
                                                .Validation.Delete()
                                                .Validation.Add(SpreadsheetGear.ValidationType.List, SpreadsheetGear.ValidationAlertStyle.Stop, SpreadsheetGear.ValidationOperator.Between, "=LoaiDuongs", "")
                                                .Value = "1"
                                            End With
                                            .Cells(RowIndex, Col_VC1_LoaiDuong).Value = c(j).LoaiDuong

                                            ' RowIndex + 1 turns the zero-based index into the
                                            ' 1-based sheet row number that formula text needs.
                                            .Cells(RowIndex, Col_VC1_ThanhTienCuoc).Formula = String.Format("=ROUND({1}{0}*{2}{0};0)", RowIndex + 1, ABCHex(Col_CuLyTraCuoc), ABCHex(Col_VC1_DonGiaCuoc))

                                            RowIndex += 1
                                        Next
                                    End With
                                End If
                            End If

                            ' The range starts at the material's own row (preRowIdx + 1 as a sheet
                            ' number) and ends at RowIndex, which after the increments is the
                            ' sheet number of the last route row. Example: a material at index 5
                            ' with routes at 6 and 7 leaves RowIndex at 8, so the sum covers sheet
                            ' rows 6 to 8. With no routes it covers row 6 alone.
                            .Cells(preRowIdx, Col_TongCuLyTraCuoc).Formula = String.Format("=SUM({0}{1}:{0}{2})", ABCHex(Col_CuLyTraCuoc), preRowIdx + 1, RowIndex)
                            ' The pre-tax total adds the freight of those same rows to the
                            ' material row's BocXepLenTT, BocXepXuongTT and CuocThem cells.
                            .Cells(preRowIdx, Col_ThanhTienCoThue).Formula = String.Format("=SUM({2}{0}:{2}{1})+{3}{0}+{4}{0}+{5}{0}", preRowIdx + 1, RowIndex, ABCHex(Col_VC1_ThanhTienCuoc), ABCHex(Col_BocXepLenTT), ABCHex(Col_BocXepXuongTT), ABCHex(Col_CuocThem))
                        End If
                    Next


                End If
            End With
        Finally
            isFilling = False
        End Try

    End Sub

    ''' <summary>
    ''' Writes one material row at RowIndex with default choices. It then overrides them with the
    ''' first saved entry whose CurrentKey contains this material's key, and moves RowIndex on.
    ''' </summary>
    Private Sub _FillDataRow(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal DR As DataRow, ByVal STT As Integer, ByRef RowIndex As Integer)
        Dim IWS As SpreadsheetGear.IWorksheet = WBV.ActiveWorksheet
        ' DX is the value put in Col_KLDonVi: 1 for tấn, 1/1000 for kg, 1/1000000 for gam or gram,
        ' matched without regard to case. Any other unit takes the material's TyTrong, with 0 as
        ' the fallback given to Converts.ToDbl. Example: a unit of "KG" gives 0.001.
        Dim DX As Double = 1
        Dim _MSVT As String = Converts.ToStr(DR("MSVT"), "").Trim.ToUpper
        Dim _TenVT As String = Converts.ToStr(DR("TenVT"), "").Trim
        Dim _DVTinh As String = Converts.ToStr(DR("DVTinh"), "").Trim
        ' Default vehicle for every new material row, kept unless a saved entry replaces it.
        Dim macdinh As String = "Ô tô tự đổ 7 tấn"

        If _DVTinh.ToLower = "tấn" Then
            DX = 1
        ElseIf _DVTinh.ToLower = "kg" Then
            DX = 1 / 1000
        ElseIf _DVTinh.ToLower = "gam" Then
            DX = 1 / 1000 / 1000
        ElseIf _DVTinh.ToLower = "gram" Then
            DX = 1 / 1000 / 1000
        Else
            DX = Converts.ToDbl(DGCollection.DGCollect.VTInfos(_MSVT, "TyTrong"), 0)
        End If


        With IWS
            ' The leading apostrophe stores the code as text, so a code that looks numeric keeps
            ' its exact characters.
            .Cells(RowIndex, Col_STT).Value = STT
            .Cells(RowIndex, Col_MSVT).Value = "'" & _MSVT
            .Cells(RowIndex, Col_TenVT).Value = _TenVT
            .Cells(RowIndex, Col_DVTinh).Value = _DVTinh
            .Cells(RowIndex, Col_KLDonVi).Value = DX

            ' Each choice cell drops its earlier validation before a list rule from a workbook
            ' name is added, so a row refilled in place carries a single rule.
            With .Cells(RowIndex, Col_PhuongTien)
                .Validation.Delete()
                .Validation.Add(SpreadsheetGear.ValidationType.List, SpreadsheetGear.ValidationAlertStyle.Stop, SpreadsheetGear.ValidationOperator.Between, "=PhuongTiens", "")
                .Value = macdinh
            End With

            With .Cells(RowIndex, Col_NhomHang)
                .Validation.Delete()
                .Validation.Add(SpreadsheetGear.ValidationType.List, SpreadsheetGear.ValidationAlertStyle.Stop, SpreadsheetGear.ValidationOperator.Between, "=NhomHang", "")
                .Value = CuocOto.mCuocOto.AutoDetectNhomHang(_TenVT, NhomHang)
            End With

            With .Cells(RowIndex, Col_VC1_LoaiDuong)
                .Validation.Delete()
                .Validation.Add(SpreadsheetGear.ValidationType.List, SpreadsheetGear.ValidationAlertStyle.Stop, SpreadsheetGear.ValidationOperator.Between, "=LoaiDuongs", "")
                .Value = "1"
            End With

            With .Cells(RowIndex, Col_BocXepLenDM)
                .Validation.Delete()
                .Validation.Add(SpreadsheetGear.ValidationType.List, SpreadsheetGear.ValidationAlertStyle.Stop, SpreadsheetGear.ValidationOperator.Between, "=BocLen", "")
                .Value = "0"
            End With

            With .Cells(RowIndex, Col_BocXepXuongDM)
                .Validation.Delete()
                .Validation.Add(SpreadsheetGear.ValidationType.List, SpreadsheetGear.ValidationAlertStyle.Stop, SpreadsheetGear.ValidationOperator.Between, "=BocXuong", "")
                .Value = "0"
            End With

            ' Distance starts at 0, so the material row's freight is 0 until a distance is entered
            ' or restored.
            .Cells(RowIndex, Col_CuLyTraCuoc).Value = 0
            .Cells(RowIndex, Col_VC1_ThanhTienCuoc).Formula = String.Format("=ROUND({1}{0}*{2}{0};0)", RowIndex + 1, ABCHex(Col_CuLyTraCuoc), ABCHex(Col_VC1_DonGiaCuoc))
            ' Both handling amounts multiply this row's norm cell by sheet row 3 of the
            ' Col_BocXepXuongTT column. That is index 2, where LuongNhanCong is written below and
            ' where GetCurData reads it back.
            .Cells(RowIndex, Col_BocXepLenTT).Formula = String.Format("=ROUND({1}{0}*{2}3;0)", RowIndex + 1, ABCHex(Col_BocXepLenDM), ABCHex(Col_BocXepXuongTT))
            .Cells(RowIndex, Col_BocXepXuongTT).Formula = String.Format("=ROUND({1}{0}*{2}3;0)", RowIndex + 1, ABCHex(Col_BocXepXuongDM), ABCHex(Col_BocXepXuongTT))

            ' The after-tax amount is the DX factor times the material's pre-tax total. FillData
            ' writes that total only after this row and its routes are in place.
            .Cells(RowIndex, Col_ThanhTienSauThue).Formula = String.Format("=ROUND({1}{0}*{2}{0};0)", RowIndex + 1, ABCHex(Col_KLDonVi), ABCHex(Col_ThanhTienCoThue))

            Dim sKey As String = _MSVT & ConstDefinition.sp_iDataRow & _TenVT & ConstDefinition.sp_iDataRow & _DVTinh
            ' Restores the material's saved choices, distance and charges. The wage cell is shared
            ' by all rows and is written only when its value differs.
            Dim c = AppMain.CurentHM.DataCuocTT10.Find(Function(x) x.CurrentKey.Contains(sKey))
            If (c Is Nothing) = False Then
                .Cells(RowIndex, Col_KLDonVi).Value = c.KLDonVi
                .Cells(RowIndex, Col_NguonMua).Value = c.NguonMua
                .Cells(RowIndex, Col_NhomHang).Value = c.BacHang
                .Cells(RowIndex, Col_PhuongTien).Value = c.PTVC

                .Cells(RowIndex, Col_CuLyTraCuoc).Value = c.CuLy
                .Cells(RowIndex, Col_VC1_LoaiDuong).Value = c.LoaiDuong
                .Cells(RowIndex, Col_CuocThem).Value = c.CuocCongThem

                .Cells(RowIndex, Col_BocXepLenDM).Value = c.BocXepLenDinhMuc
                .Cells(RowIndex, Col_BocXepXuongDM).Value = c.BocXepXuongDinhMuc
                If .Cells(2, Col_BocXepXuongTT).Value <> c.LuongNhanCong Then
                    .Cells(2, Col_BocXepXuongTT).Value = c.LuongNhanCong
                End If
            End If

            ' RowIndex is ByRef, so the caller carries on from the next row.
            RowIndex += 1
        End With
    End Sub
    ''' <summary>
    ''' Prepares a route row the user or a route copy has inserted: road-class list defaulting to
    ''' "1", white input cells, and the freight formula for that row.
    ''' </summary>
    Public Overrides Sub AfferAddRow(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal rowIndex As Integer)
        With WBV.ActiveWorksheet
            With .Cells(rowIndex, Col_VC1_LoaiDuong)
                .Validation.Delete()
                .Validation.Add(SpreadsheetGear.ValidationType.List, SpreadsheetGear.ValidationAlertStyle.Stop, SpreadsheetGear.ValidationOperator.Between, "=LoaiDuongs", "")
                .Value = "1"
            End With
            ' Route rows get the same white input cells that FillData gives restored route rows.
            .Cells(rowIndex, Col_KLDonVi).Interior.Color = Color.White
            .Cells(rowIndex, Col_NguonMua).Interior.Color = Color.White
            .Cells(rowIndex, Col_NhomHang).Interior.Color = Color.White
            .Cells(rowIndex, Col_PhuongTien).Interior.Color = Color.White
            .Cells(rowIndex, Col_BocXepLenDM).Interior.Color = Color.White
            .Cells(rowIndex, Col_BocXepXuongDM).Interior.Color = Color.White
            .Cells(rowIndex, Col_CuocThem).Interior.Color = Color.White
            ' The freight formula refers to this row's own distance and unit price, with rowIndex
            ' + 1 as its sheet row number.
            .Cells(rowIndex, Col_VC1_ThanhTienCuoc).Formula = String.Format("=ROUND({1}{0}*{2}{0};0)", rowIndex + 1, ABCHex(Col_CuLyTraCuoc), ABCHex(Col_VC1_DonGiaCuoc))
        End With
    End Sub
    Public Overrides Sub CellEndEdit(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal e As SpreadsheetGear.Windows.Forms.CellEndEditEventArgs)

    End Sub

    ''' <summary>
    ''' Copies the routes saved under key onto the selected material row: its own route rows take
    ''' them, one row per further child route is inserted below them, and its route rows past them
    ''' go. The routes are read from DataCuocTT10 before GetCurData replaces that list from the
    ''' sheet, so the refresh must stay last.
    ''' </summary>
    Public Overrides Sub CopyCungDuong(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal SelectedRowIndex As Integer, key As String)
        With WBV.ActiveWorksheet
            ' Route rows have no code, so a copy can only start from a material row.
            If String.IsNullOrEmpty(.Cells(SelectedRowIndex, Col_MSVT).Value) Then
                MsgBox("Xin hãy chọn dòng vật liệu chính.")
                Exit Sub
            End If
            If (AppMain.CurentHM.DataCuocTT10 Is Nothing) = False AndAlso AppMain.CurentHM.DataCuocTT10.Count > 0 Then
                ' The first entry whose CurrentKey contains key supplies the material row's own
                ' distance and road class. Contains is a substring test, so longer keys that hold
                ' key also match.
                Dim cus = AppMain.CurentHM.DataCuocTT10.FindAll(Function(x) x.CurrentKey.Contains(key))
                If (cus Is Nothing) = False AndAlso cus.Count > 0 Then
                    .Cells(SelectedRowIndex, Col_CuLyTraCuoc).Value = cus(0).CuLy
                    .Cells(SelectedRowIndex, Col_VC1_LoaiDuong).Value = cus(0).LoaiDuong
                End If
                cus = AppMain.CurentHM.DataCuocTT10.FindAll(Function(x) x.ParentKey.Contains(key))
                If (cus Is Nothing) = False AndAlso cus.Count > 0 Then
                    ' The selected material's own route rows are overwritten in place, and a row is
                    ' inserted for each saved route past them.
                    Dim sKey = Converts.ToStr(.Cells(SelectedRowIndex, Col_MSVT).Value, "").Trim.ToUpper & ConstDefinition.sp_iDataRow & .Cells(SelectedRowIndex, Col_TenVT).Value.Trim & ConstDefinition.sp_iDataRow & .Cells(SelectedRowIndex, Col_DVTinh).Value.Trim
                    ' Built from the selected row the same way GetCurData builds CurrentKey, so
                    ' ftcus counts the route rows this material had when the list was last
                    ' rebuilt.
                    Dim ftcus = AppMain.CurentHM.DataCuocTT10.FindAll(Function(x) x.ParentKey.Contains(sKey))
                    For i As Integer = 0 To cus.Count - 1
                        ' Example: three saved routes and one existing route row overwrite the row
                        ' just below the material and insert two more under it. One saved route
                        ' and three existing rows overwrite the first row, and the deletion loop
                        ' below removes the other two.
                        If i >= ftcus.Count Then
                            .Range(SelectedRowIndex + i + 1, 0).EntireRow.Insert(SpreadsheetGear.InsertShiftDirection.Down)
                            AfferAddRow(WBV, SelectedRowIndex + i + 1)
                        End If
                        .Cells(SelectedRowIndex + i + 1, Col_CuLyTraCuoc).Value = cus(i).CuLy
                        .Cells(SelectedRowIndex + i + 1, Col_VC1_LoaiDuong).Value = cus(i).LoaiDuong
                    Next
                    ' Its own route rows past the saved count go, and the material's sums take in
                    ' the route rows now under it.
                    For i As Integer = cus.Count To ftcus.Count - 1
                        ' The index stays the same on every pass because each delete pulls the
                        ' next surplus row up into it. Each DeleteRow also rebuilds DataCuocTT10,
                        ' which leaves cus and ftcus intact because FindAll returned separate
                        ' lists.
                        DeleteRow(WBV, SelectedRowIndex + cus.Count + 1)
                    Next
                    ' 4 is only the lower bound of updateSum's upward search. The selected row
                    ' holds a code, so it is found as its own parent at once.
                    updateSum(WBV.ActiveWorksheet, SelectedRowIndex, 4)
                End If
            End If
            Me.GetCurData(WBV)
        End With
    End Sub

    ''' <summary>
    ''' Goes through every material row on the sheet and copies the distance, road class and route
    ''' rows saved in the item at hmIndex, matching materials by their code, name and unit key.
    ''' Materials with no matching entry there keep their current values.
    ''' </summary>
    Public Overrides Sub CopyCungDuongHM(WBV As SpreadsheetGear.Windows.Forms.WorkbookView, hmIndex As Integer)
        With WBV.ActiveWorksheet
            ' LastRow grows and shrinks with each insert and delete below, so the scan still
            ' reaches the sheet's end.
            Dim LastRow As Integer = .UsedRange.Row + .UsedRange.RowCount
            Dim s As String
            If LastRow < 1 Then
                Exit Sub
            End If
            ' Rows whose Col_MSVT cell is empty, route rows included, are passed over by the test
            ' below.
            Dim i As Integer = 1
            Do While i <= LastRow
                s = Converts.ToStr(.Cells(i, Col_MSVT).Value, "").Trim.ToUpper
                If String.IsNullOrEmpty(s) = False _
                    AndAlso AppMain.DA.CongTrinh.HangMucs(hmIndex).DataCuocTT10 IsNot Nothing _
                    AndAlso AppMain.DA.CongTrinh.HangMucs(hmIndex).DataCuocTT10.Count > 0 Then

                    Dim sKey = s & ConstDefinition.sp_iDataRow & .Cells(i, Col_TenVT).Value.Trim & ConstDefinition.sp_iDataRow & .Cells(i, Col_DVTinh).Value.Trim
                    Dim cus = AppMain.DA.CongTrinh.HangMucs(hmIndex).DataCuocTT10.FindAll(Function(x) x.CurrentKey.Contains(sKey))
                    If (cus Is Nothing) = False AndAlso cus.Count > 0 Then
                        .Cells(i, Col_CuLyTraCuoc).Value = cus(0).CuLy
                        .Cells(i, Col_VC1_LoaiDuong).Value = cus(0).LoaiDuong
                        cus = AppMain.DA.CongTrinh.HangMucs(hmIndex).DataCuocTT10.FindAll(Function(x) x.ParentKey.Contains(sKey))
                        If (cus Is Nothing) = False AndAlso cus.Count > 0 Then
                            ' ftcus is read from the current item's list, not the source item's,
                            ' so it counts this material's route rows as last read from the sheet.
                            Dim ftcus = AppMain.CurentHM.DataCuocTT10.FindAll(Function(x) x.ParentKey.Contains(sKey))
                            For ii As Integer = 0 To cus.Count - 1
                                ' ftcus reflects the current item as it was before this loop. Its
                                ' own route rows for the material are overwritten in place, and a
                                ' new row is inserted for each source route past them.
                                If ftcus Is Nothing OrElse ii >= ftcus.Count Then
                                    .Range(i + ii + 1, 0).EntireRow.Insert(SpreadsheetGear.InsertShiftDirection.Down)
                                    AfferAddRow(WBV, i + ii + 1)
                                    LastRow += 1
                                End If
                                .Cells(i + ii + 1, Col_CuLyTraCuoc).Value = cus(ii).CuLy
                                .Cells(i + ii + 1, Col_VC1_LoaiDuong).Value = cus(ii).LoaiDuong
                            Next
                            ' Its own route rows past the source's count go, and the material's
                            ' sums take in the route rows now under it.
                            For ii As Integer = cus.Count To ftcus.Count - 1
                                ' Deleting at the same index each time removes the surplus rows
                                ' one after another. Each DeleteRow also rebuilds the current
                                ' item's list from the sheet, so later materials compute ftcus
                                ' from the updated rows.
                                DeleteRow(WBV, i + cus.Count + 1)
                                LastRow -= 1
                            Next
                            ' 4 is only the lower bound of the upward search. Row i has a code, so
                            ' it is its own parent.
                            updateSum(WBV.ActiveWorksheet, i, 4)
                        End If
                    End If
                End If
                ' Route rows inserted or kept below are visited next, but they have no code and
                ' are skipped.
                i += 1
            Loop
            ' Rebuilds the current item's list from the sheet once every material has been
            ' handled.
            Me.GetCurData(WBV)
        End With
    End Sub
    ''' <summary>
    ''' Removes one sheet row. It first strips references to that row from its material's
    ''' Col_TongCuLyTraCuoc and Col_ThanhTienCoThue formulas, then rebuilds DataCuocTT10 from the
    ''' sheet.
    ''' </summary>
    Public Overrides Sub DeleteRow(WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal SelectedRowIndex As Integer)
        Dim rowParent As Integer = 0
        Dim BeginRow As Integer = 5
        ' Searches upward from the row being deleted, no further than index 5, for the nearest row
        ' with a code. A material row finds itself.
        For X As Integer = SelectedRowIndex To BeginRow Step -1
            If WBV.ActiveWorksheet.Cells(X, Col_MSVT).Value IsNot Nothing _
                AndAlso WBV.ActiveWorksheet.Cells(X, Col_MSVT).Value.ToString <> "" Then

                rowParent = X
                Dim ff As String = WBV.ActiveWorksheet.Cells(rowParent, Col_TongCuLyTraCuoc).Formula
                ' Replace changes a formula only when it contains that exact text, a reference
                ' followed by '+' here and a reference preceded by '+' below. The SUM-range
                ' formulas this class writes contain neither, so they are not changed here.
                ff = ff.Replace(String.Format("{0}{1}+", ABCHex(Col_CuLyTraCuoc), SelectedRowIndex + 1), "")
                WBV.ActiveWorksheet.Cells(rowParent, Col_TongCuLyTraCuoc).Formula = ff

                ff = WBV.ActiveWorksheet.Cells(rowParent, Col_ThanhTienCoThue).Formula
                ff = ff.Replace(String.Format("+{0}{1}", ABCHex(Col_ThanhTienCoThue), SelectedRowIndex + 1), "")
                WBV.ActiveWorksheet.Cells(rowParent, Col_ThanhTienCoThue).Formula = ff

                Exit For
            End If
        Next

        WBV.ActiveWorksheet.Range(SelectedRowIndex, 0).EntireRow.Delete()
        ' Rebuilding after the delete keeps the stored row indexes and parent links in step with
        ' the rows that shifted up.
        Me.GetCurData(WBV)
    End Sub
    ''' <summary>
    ''' Lấy dữ liệu đang có trong bảng cước vận chuyển
    ''' + Fill vào data 
    ''' </summary>
    ''' <param name="WBV"></param>
    ''' <remarks></remarks>
    Public Overrides Sub GetCurData(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
        ' Returns during FillData and leaves the list as it was, because the sheet is only partly
        ' written at that point.
        If isFilling Then Exit Sub
        Me.isCellEndEdit = False

        ' CauHinh holds the price table and group list read by readDonGiaVanChuyen and
        ' InitNhomHang, so it is never read into the list.
        If WBV.ActiveWorksheet.Name = "CauHinh" Then Exit Sub
        ' The list is replaced before the LastRow check, so an empty sheet leaves it empty rather
        ' than stale.
        AppMain.CurentHM.DataCuocTT10 = New List(Of CuocUser)
        With WBV.ActiveWorksheet
            Dim LastRow As Integer = .UsedRange.Row + .UsedRange.RowCount

            If LastRow < 1 Then Exit Sub

            Dim s, _TenVT As String
            Dim _DVTinh As String = ""
            Dim sCurrent As String = ""
            ' Index 5 is sheet row 6, where FillData starts writing.
            For X As Integer = 5 To LastRow
                s = Converts.ToStr(.Cells(X, Col_MSVT).Value, "").Trim.ToUpper
                ' Rows with a blank road class are skipped. Every row FillData or AfferAddRow
                ' prepares starts with "1" there.
                If Converts.ToStr(.Cells(X, Col_VC1_LoaiDuong).Value, "") = "" Then Continue For

                ' LuongNhanCong comes from the single shared cell at index 2 of Col_BocXepXuongTT,
                ' so every entry holds the same wage.
                Dim cc1 As New CuocUser With {
                    .KLDonVi = Converts.ToDbl(WBV.ActiveWorksheet.Cells(X, Col_KLDonVi).Value, 0),
                    .NguonMua = Converts.ToStr(WBV.ActiveWorksheet.Cells(X, Col_NguonMua).Value, "").Trim,
                    .BacHang = Converts.ToStr(WBV.ActiveWorksheet.Cells(X, Col_NhomHang).Value, "").Trim,
                    .PTVC = Converts.ToStr(WBV.ActiveWorksheet.Cells(X, Col_PhuongTien).Value, "").Trim,
                    .CuLy = Converts.ToDbl(WBV.ActiveWorksheet.Cells(X, Col_CuLyTraCuoc).Value, 0),
                    .LoaiDuong = Converts.ToStr(WBV.ActiveWorksheet.Cells(X, Col_VC1_LoaiDuong).Value, "").Trim,
                    .CuocCongThem = Converts.ToDbl(WBV.ActiveWorksheet.Cells(X, Col_CuocThem).Value, 0),
                    .BocXepLenDinhMuc = Converts.ToDbl(WBV.ActiveWorksheet.Cells(X, Col_BocXepLenDM).Value, 0),
                    .BocXepXuongDinhMuc = Converts.ToDbl(WBV.ActiveWorksheet.Cells(X, Col_BocXepXuongDM).Value, 0),
                    .LuongNhanCong = Converts.ToDbl(WBV.ActiveWorksheet.Cells(2, Col_BocXepXuongTT).Value, 0)
                }

                ' A row with a code starts a material: its key becomes CurrentKey and is
                ' remembered in sCurrent. A row without a code belongs to the last material above
                ' it and takes sCurrent as ParentKey and that material's unit. Example: codes at
                ' indexes 5 and 8 with blanks at 6 and 7 make 6 and 7 children of 5. A route row
                ' above every material gets an empty ParentKey.
                If s <> "" Then
                    ' STT holds the zero-based sheet row index of the entry.
                    cc1.STT = X
                    _TenVT = Converts.ToStr(.Cells(X, Col_TenVT).Value, "").Trim
                    _DVTinh = Converts.ToStr(.Cells(X, Col_DVTinh).Value, "").Trim
                    sCurrent = s & ConstDefinition.sp_iDataRow & _TenVT & ConstDefinition.sp_iDataRow & _DVTinh
                    cc1.ParentKey = ""
                    cc1.CurrentKey = sCurrent
                    cc1.DonVi = _DVTinh
                    AppMain.CurentHM.DataCuocTT10.Add(cc1)
                Else
                    cc1.STT = X
                    cc1.ParentKey = sCurrent
                    cc1.CurrentKey = ""
                    cc1.DonVi = _DVTinh
                    AppMain.CurentHM.DataCuocTT10.Add(cc1)
                End If
            Next
        End With
    End Sub


#Region "Đơn Giá Vận Chuyển"
    ''' <summary>
    ''' Loads the price table. readDonGiaVanChuyen returns early when the table is already filled.
    ''' </summary>
    Public Overrides Sub InitDonGiaVanChuyen(WBV As Windows.Forms.WorkbookView)
        readDonGiaVanChuyen(WBV)
    End Sub

    ''' <summary>
    ''' Builds DonGiaVanChuyen from the CauHinh sheet only when it is missing or empty, so later
    ''' calls reuse the table.
    ''' </summary>
    Public Overrides Sub readDonGiaVanChuyen(WBV As Windows.Forms.WorkbookView)

        If (DonGiaVanChuyen Is Nothing) = False AndAlso DonGiaVanChuyen.Count > 0 Then
            Return
        End If

        DonGiaVanChuyen = New Hashtable

        Dim IWS As SpreadsheetGear.IWorksheet
        IWS = WBV.ActiveWorkbook.Worksheets("CauHinh")


        ' Reads sheet rows 2 through UsedRange.RowCount in A1 notation. Rows with an empty column
        ' A are skipped.
        For i As Integer = 2 To IWS.UsedRange.RowCount

            If IWS.Cells("A" & i).Value IsNot Nothing Then
                ' The key joins columns A, B and C with no separator. updateGia looks prices up by
                ' the Col_PhuongTien, Col_NhomHang and Col_VC1_LoaiDuong values joined the same
                ' way, so these columns must hold those values in that order.
                Dim Key As String = IWS.Cells("A" & i).Value & IWS.Cells("B" & i).Value & IWS.Cells("C" & i).Value

                ' Each key maps column D, converted to Integer, to the price in column E, kept in
                ' ascending distance order by SortedDictionary. A second row with the same key and
                ' distance makes Add throw ArgumentException.
                If DonGiaVanChuyen.ContainsKey(Key) Then
                    Dim sorted = CType(DonGiaVanChuyen(Key), Generic.SortedDictionary(Of Integer, Double))
                    Dim sokm As Integer = Convert.ToInt32(IWS.Cells("D" & i).Value)
                    Dim sodong As Double = Convert.ToDouble(IWS.Cells("E" & i).Value)
                    sorted.Add(sokm, sodong)
                Else
                    Dim sorted As New Generic.SortedDictionary(Of Integer, Double)
                    Dim sokm As Integer = Convert.ToInt32(IWS.Cells("D" & i).Value)
                    Dim sodong As Double = Convert.ToDouble(IWS.Cells("E" & i).Value)
                    sorted.Add(sokm, sodong)
                    DonGiaVanChuyen.Add(Key, sorted)
                End If

            End If

        Next
        IWS = Nothing

    End Sub
#End Region

    Public Overrides Sub InitLoaiDuong(WBV As Windows.Forms.WorkbookView)

    End Sub

    Public Overrides Sub InitLoaiHinhVanChuyen(WBV As Windows.Forms.WorkbookView)

    End Sub

    ''' <summary>
    ''' Fills NhomHang only when it has no entries, reading column J of the CauHinh sheet over the
    ''' rows of the workbook name NhomHang.
    ''' </summary>
    Public Overrides Sub InitNhomHang(WBV As Windows.Forms.WorkbookView)
        If NhomHang Is Nothing Or NhomHang.Count = 0 Then
            Dim IWS As SpreadsheetGear.IWorksheet
            IWS = WBV.ActiveWorkbook.Worksheets("CauHinh")
            Dim r = WBV.ActiveWorkbook.Names("NhomHang").RefersToRange

            ' RefersToRange.Row is zero-based, so r.Row + 1 through r.Row + r.RowCount are that
            ' range's 1-based row numbers. Example: a range at indexes 3 to 7 is read from J4 to
            ' J8. Only column J is read, and empty cells are skipped.
            For i As Integer = r.Row + 1 To (r.Row + r.RowCount)
                If IWS.Cells(String.Format("{0}{1}", "J", i)).Value IsNot Nothing Then
                    NhomHang.Add(CStr(IWS.Cells(String.Format("{0}{1}", "J", i)).Value))
                End If
            Next
            IWS = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Handles edits at index 4 or below. An edit in the Col_PhuongTien, Col_NhomHang,
    ''' Col_VC1_LoaiDuong, Col_CuLyTraCuoc or Col_TongCuLyTraCuoc column reprices the material and
    ''' all its routes. An edit in the first column of a row without a code rebuilds that material's
    ''' sums.
    ''' </summary>
    Public Overrides Sub RangeChanged(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal e As SpreadsheetGear.Windows.Forms.RangeChangedEventArgs)
        Dim cpos = e.Range.Text
        Dim BeginRow As Integer = 4

        If e.Range.Row >= BeginRow Then
            If e.Range.Column = Col_PhuongTien _
                OrElse e.Range.Column = Col_NhomHang _
                OrElse e.Range.Column = Col_VC1_LoaiDuong _
                OrElse e.Range.Column = Col_CuLyTraCuoc _
                OrElse e.Range.Column = Col_TongCuLyTraCuoc _
                Then

                Dim rowParent As Integer = 0

                ' Walks up to the nearest row with a code, which is the material the edited row
                ' belongs to. If none is found, rowParent stays 0 and nothing is repriced.
                For X As Integer = e.Range.Row To BeginRow Step -1
                    If e.Range.Worksheet.Cells(X, Col_MSVT).Value IsNot Nothing _
                        AndAlso e.Range.Worksheet.Cells(X, Col_MSVT).Value.ToString <> "" Then

                        rowParent = X
                        Exit For
                    End If
                Next

                If rowParent > 0 Then
                    ' Reprices the material row and each route row under it, stopping before the
                    ' next material. Every row's unit price depends on the material's total
                    ' distance, so one edit can change all of them.
                    For X As Integer = rowParent To e.Range.Worksheet.UsedRange.RowCount
                        updateGia(e.Range.Worksheet, rowParent, X)
                        If e.Range.Worksheet.Cells(X + 1, Col_MSVT).Value IsNot Nothing AndAlso e.Range.Worksheet.Cells(X + 1, Col_MSVT).Value.ToString <> "" Then
                            Exit For
                        End If
                    Next
                End If

            ElseIf Not isFilling AndAlso e.Range.Worksheet.Cells(e.Range.Row, Col_MSVT).Value Is Nothing AndAlso e.Range.Column = 0 Then
                ' Reached only when the edited column is none of those above, the column index is
                ' 0, the row has no code and FillData is not running.
                Me.updateSum(e.Range.Worksheet, e.Range.Row, BeginRow)
                Return
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets one row's Col_VC1_DonGiaCuoc to the tier price for its material's total distance.
    ''' </summary>
    Private Sub updateGia(ByVal ws As SpreadsheetGear.IWorksheet, ByVal parentRowIndex As Integer, ByVal activeRowidx As Integer)

        Dim s As String = ""
        Dim _tongCuLy As Integer = 0
        ' A route row (no code) takes vehicle, group and total distance from its material row and
        ' only the road class from itself, while a material row uses its own cells. A row with
        ' zero or negative distance gets key "", which finds no tier unless the table holds that
        ' key.
        If String.IsNullOrEmpty(ws.Cells(activeRowidx, Col_MSVT).Value & "") Then
            ' CType to Integer rounds the total distance to the nearest whole number, sending
            ' halves to the even one, so 24.5 becomes 24.
            _tongCuLy = CType(ws.Cells(parentRowIndex, Col_TongCuLyTraCuoc).Value, Integer)
            s = ws.Cells(parentRowIndex, Col_PhuongTien).Value & ws.Cells(parentRowIndex, Col_NhomHang).Value & ws.Cells(activeRowidx, Col_VC1_LoaiDuong).Value
            If ws.Cells(activeRowidx, Col_CuLyTraCuoc).Value <= 0 Then
                s = ""
            End If
        Else
            _tongCuLy = CType(ws.Cells(activeRowidx, Col_TongCuLyTraCuoc).Value, Integer)
            s = ws.Cells(activeRowidx, Col_PhuongTien).Value & ws.Cells(activeRowidx, Col_NhomHang).Value & ws.Cells(activeRowidx, Col_VC1_LoaiDuong).Value
            If ws.Cells(activeRowidx, Col_CuLyTraCuoc).Value <= 0 Then
                s = ""
            End If
        End If
        Dim giaCuoc As Double = 0
        If DonGiaVanChuyen.ContainsKey(s) Then
            Dim sorted = CType(DonGiaVanChuyen(s), Generic.SortedDictionary(Of Integer, Double))
            If _tongCuLy > 0 Then
                ' Tiers are visited in ascending distance, so the first bound at or above the
                ' total wins. Example: with tiers 10, 30 and 100, a total of 25 picks the 30 tier,
                ' while a total above 100 matches none and the price stays 0.
                For Each kv In sorted
                    If _tongCuLy <= kv.Key Then
                        giaCuoc = kv.Value
                        Exit For
                    End If
                Next
            End If

        End If
        If ws.Cells(activeRowidx, Col_VC1_DonGiaCuoc).Value <> giaCuoc Then
            ws.Cells(activeRowidx, Col_VC1_DonGiaCuoc).Value = giaCuoc
        End If


    End Sub
    ''' <summary>
    ''' Rewrites a material's Col_TongCuLyTraCuoc and Col_ThanhTienCoThue formulas to span its own
    ''' row and the route rows below it. rowidx first bounds the upward search and is then reused as
    ''' the end row.
    ''' </summary>
    Private Sub updateSum(ByVal ws As SpreadsheetGear.IWorksheet, ByVal activeRowidx As Integer, ByVal rowidx As Integer)
        Dim rowParent As Integer = 0
        For X As Integer = activeRowidx To rowidx Step -1
            If ws.Cells(X, Col_MSVT).Value IsNot Nothing _
                AndAlso ws.Cells(X, Col_MSVT).Value.ToString <> "" Then

                rowParent = X
                Exit For
            End If
        Next

        If rowParent > 0 Then
            ' Stops at the next material row, whose zero-based index equals the 1-based number of
            ' the last route row, which is what the SUM range needs. With no later material, the
            ' loop runs to UsedRange.RowCount and rowidx ends there.
            For X As Integer = rowParent + 1 To ws.UsedRange.RowCount
                rowidx = X

                If ws.Cells(X, Col_MSVT).Value IsNot Nothing _
                    AndAlso ws.Cells(X, Col_MSVT).Value.ToString <> "" Then
                    Exit For
                End If
            Next

            ' Example: a material at index 5 and the next material at index 8 give a sum over
            ' sheet rows 6 to 8, the material row plus its two route rows.
            ws.Cells(rowParent, Col_TongCuLyTraCuoc).Formula = String.Format("=SUM({0}{1}:{0}{2})", ABCHex(Col_CuLyTraCuoc), rowParent + 1, rowidx)

            ws.Cells(rowParent, Col_ThanhTienCoThue).Formula = String.Format("=SUM({2}{0}:{2}{1})+{3}{0}+{4}{0}+{5}{0}", rowParent + 1, rowidx, ABCHex(Col_VC1_ThanhTienCuoc), ABCHex(Col_BocXepLenTT), ABCHex(Col_BocXepXuongTT), ABCHex(Col_CuocThem))
        End If


    End Sub
    ''' <summary>
    ''' Enables the menu only when hidden columns are recorded, adding one item per entry. Each
    ''' item's text is the part between the first and second '$', and its Tag is the whole entry. An
    ''' entry with no '$' makes sss(1) throw.
    ''' </summary>
    Public Overrides Sub BindMenuItem(menuItem As ToolStripMenuItem)
        If AppMain.CurentHM.HiddenColTT10 IsNot Nothing AndAlso AppMain.CurentHM.HiddenColTT10.Count > 0 Then
            menuItem.Enabled = True
            For Each c In AppMain.CurentHM.HiddenColTT10
                Dim ss As String = c
                Dim sss = ss.Split("$"c)
                menuItem.DropDownItems.Add(sss(1)).Tag = c
            Next
        Else
            menuItem.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Records an entry for BindMenuItem to list, without checking for one already present.
    ''' </summary>
    Public Overrides Sub HiddenCol(ByVal address As String)
        AppMain.CurentHM.HiddenColTT10.Add(address)
    End Sub

    ''' <summary>
    ''' Removes an entry that HiddenCol recorded. BindMenuItem stores the whole entry as each item's
    ''' Tag, so passing that Tag here matches the stored text.
    ''' </summary>
    Public Overrides Sub ShowCol(ByVal address As String)
        AppMain.CurentHM.HiddenColTT10.Remove(address)
    End Sub

End Class
