''' <summary>
''' Lays out and maintains a per-material freight worksheet. Each material of the current work item
''' gets a main row, which may be followed by leg rows that add further distances. Each row prices
''' its distance in three tiers (up to 1, from 1 to 10, and beyond 10) using per-vehicle norms, a
''' unit price and a road-type coefficient. FillData writes the sheet from the item's material table
''' and the saved CuocUser list, GetCurData reads the sheet back into that list, and the copy and
''' delete methods change rows and then call GetCurData. Main rows are matched by CurrentKey and leg
''' rows by ParentKey, both made of MSVT, TenVT and DVTinh joined by
''' BrameNix.ConstDefinition.sp_iDataRow. RangeChanged keeps norms, unit prices, coefficients and
''' formulas current as cells are edited, using lookup tables that the Init methods load from the
''' CauHinh sheet, while the isFilling flag keeps GetCurData and the inserted-row handling idle
''' during FillData.
''' </summary>
Public Class FileCuocTT10
    Inherits FileCuocOto

#Region "Find Col"

    ''' <summary>
    ''' Set to False by GetCurData each time it rebuilds the saved list; no other member of this
    ''' class reads or sets it.
    ''' </summary>
    Public Overrides Property isCellEndEdit As Boolean

    ''' <summary>
    ''' Column indexes here are zero-based, as SpreadsheetGear's Cells(row, column) takes them. The
    ''' formulas below name a cell by the text mMath.ABCHex gives for the column, followed by the
    ''' zero-based row index plus 1.
    ''' </summary>
    Public Overrides ReadOnly Property Col_KLDonVi As Integer
        Get
            Return 4
        End Get
    End Property

    ''' <summary>
    ''' Conversion count that the per-unit result is divided by. _FillDataRow derives it from the
    ''' unit or the material's density.
    ''' </summary>
    Public Overrides ReadOnly Property Col_QuyDoi As Integer
        Get
            Return 5
        End Get
    End Property

    Public Overrides ReadOnly Property Col_NguonMua As Integer
        Get
            Return 6
        End Get
    End Property

    Public Overrides ReadOnly Property Col_NhomHang As Integer
        Get
            Return 7
        End Get
    End Property

    Public Overrides ReadOnly Property Col_HSBacHang As Integer
        Get
            Return 8
        End Get
    End Property

    Public Overrides ReadOnly Property Col_PhuongTien As Integer
        Get
            Return 9
        End Get
    End Property

    ''' <summary>
    ''' On a main row this holds a formula over the distance column. _FillDataRow sets it to the
    ''' row's own distance, RangeChanged widens it to the main row plus all its legs, and DeleteRow
    ''' removes a deleted leg's reference from it.
    ''' </summary>
    Public Overrides ReadOnly Property Col_TongCuLyTraCuoc As Integer
        Get
            Return 10
        End Get
    End Property

    ''' <summary>
    ''' Distance typed for the row. The three tier columns that follow split it, and editing it
    ''' makes RangeChanged redo the norm and unit-price lookups.
    ''' </summary>
    Public Overrides ReadOnly Property Col_CuLyTraCuoc As Integer
        Get
            Return 11
        End Get
    End Property

    ''' <summary>
    ''' First distance tier: together, a main row and its legs take at most 1 here. The next two
    ''' columns hold the following 9 and whatever is left.
    ''' </summary>
    Public Overrides ReadOnly Property Col_VC1_CuLy As Integer
        Get
            Return 12
        End Get
    End Property

    Public Overrides ReadOnly Property Col_VC1_CuLy1 As Integer
        Get
            Return 13
        End Get
    End Property

    Public Overrides ReadOnly Property Col_VC1_CuLy2 As Integer
        Get
            Return 14
        End Get
    End Property

    Public Overrides ReadOnly Property Col_VC1_CuLy3 As Integer
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Road type chosen from the LoaiDuongs list. RangeChanged maps it through LoaiDuong2s to the
    ''' coefficient in Col_HSPhuongTien.
    ''' </summary>
    Public Overrides ReadOnly Property Col_VC1_LoaiDuong As Integer
        Get
            Return 15
        End Get
    End Property

    ''' <summary>
    ''' Road-type coefficient. It multiplies the price of all three tiers.
    ''' </summary>
    Public Overrides ReadOnly Property Col_HSPhuongTien As Integer
        Get
            Return 16
        End Get
    End Property

    Public Overrides ReadOnly Property Col_VC1_DonGiaCuoc As Integer
        Get
            Return 17
        End Get
    End Property

    Public Overrides ReadOnly Property Col_VC1_ThanhTienCuoc As Integer
        Get
            Return 18
        End Get
    End Property

    Public Overrides ReadOnly Property Col_VC2_CuLyTraCuoc As Integer
        Get
            Return 19
        End Get
    End Property

    Public Overrides ReadOnly Property Col_VC2_CuLy As Integer
        Get
            Return 20
        End Get
    End Property

    Public Overrides ReadOnly Property Col_VC2_LoaiDuong As Integer
        Get
            Return 21
        End Get
    End Property

    ''' <summary>
    ''' Per-tier norms, written by GetDinhMucMay on main rows only. The price formulas of leg rows
    ''' read these cells from their main row.
    ''' </summary>
    Public Overrides ReadOnly Property Col_DinhMucCaMay As Integer
        Get
            Return 22
        End Get
    End Property

    Public Overrides ReadOnly Property Col_DinhMucCaMay1 As Integer
        Get
            Return 23
        End Get
    End Property

    Public Overrides ReadOnly Property Col_DinhMucCaMay2 As Integer
        Get
            Return 24
        End Get
    End Property

    Public Overrides ReadOnly Property Col_DinhMucCaMay3 As Integer
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Unit price for the row's vehicle, copied from DonGiaVanChuyen when RangeChanged finds the
    ''' vehicle there.
    ''' </summary>
    Public Overrides ReadOnly Property Col_DonGiaCaMay As Integer
        Get
            Return 25
        End Get
    End Property

    ''' <summary>
    ''' Tier price: coefficient × tier norm × unit price, one column per tier.
    ''' </summary>
    Public Overrides ReadOnly Property Col_GiaCuoc As Integer
        Get
            Return 26
        End Get
    End Property

    Public Overrides ReadOnly Property Col_GiaCuoc1 As Integer
        Get
            Return 27
        End Get
    End Property

    Public Overrides ReadOnly Property Col_GiaCuoc2 As Integer
        Get
            Return 28
        End Get
    End Property

    Public Overrides ReadOnly Property Col_GiaCuoc3 As Integer
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Each loading pair has a norm column picked from a list and a cost column. The cost column
    ''' rounds norm × the rate held at sheet row 3 of Col_BocXepXuongTT.
    ''' </summary>
    Public Overrides ReadOnly Property Col_BocXepLenDM As Integer
        Get
            Return 29
        End Get
    End Property

    Public Overrides ReadOnly Property Col_BocXepLenTT As Integer
        Get
            Return 30
        End Get
    End Property

    Public Overrides ReadOnly Property Col_BocXepXuongDM As Integer
        Get
            Return 31
        End Get
    End Property

    Public Overrides ReadOnly Property Col_BocXepXuongTT As Integer
        Get
            Return 32
        End Get
    End Property

    Public Overrides ReadOnly Property Col_CuocThem As Integer
        Get
            Return 33
        End Get
    End Property

    ''' <summary>
    ''' Cost before adjustment: each tier distance times its tier price, plus Col_CuocThem. A main
    ''' row also adds the cost cells of its legs.
    ''' </summary>
    Public Overrides ReadOnly Property Col_ThanhTienCoThue As Integer
        Get
            Return 34
        End Get
    End Property

    Public Overrides ReadOnly Property Col_HeSoDieuChinh As Integer
        Get
            Return 35
        End Get
    End Property

    ''' <summary>
    ''' Cost before adjustment multiplied by Col_HeSoDieuChinh.
    ''' </summary>
    Public Overrides ReadOnly Property Col_ThanhTienDieuChinhCoThue As Integer
        Get
            Return 36
        End Get
    End Property

    ''' <summary>
    ''' Per-unit result: adjusted cost divided by Col_QuyDoi, plus both loading costs.
    ''' </summary>
    Public Overrides ReadOnly Property Col_ThanhTienSauThue As Integer
        Get
            Return 37
        End Get
    End Property

#End Region

    ''' <summary>
    ''' True while FillData runs. GetCurData returns at once while it is set, and the inserted-row
    ''' branch of RangeChanged is skipped, so the inserts FillData makes neither rebuild the saved
    ''' list nor rewrite formulas.
    ''' </summary>
    Dim isFilling As Boolean
    ''' <summary>
    ''' Rebuilds the data area from the current item's materials. Each distinct material gets a main
    ''' row from _FillDataRow, and then one leg row for each saved CuocUser whose ParentKey contains
    ''' the material's key. The Finally block clears isFilling even if writing fails.
    ''' </summary>
    Public Overrides Sub FillData(WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
        isFilling = True
        Try
            ' Columns the user hid through HiddenCol are hidden again. Each stored address is a
            ' range whose entire columns are hidden.
            If (AppMain.CurentHM.HiddenColTT10 IsNot Nothing AndAlso AppMain.CurentHM.HiddenColTT10.Count > 0) Then
                For Each addr In AppMain.CurentHM.HiddenColTT10
                    WBV.ActiveWorksheet.Range(addr).EntireColumn.Hidden = True
                Next
            End If

            ' Zero-based index of the first material row, which is sheet row 6. It advances as
            ' rows are written and always points at the next row to fill.
            Dim dataRowIndex As Integer = 5
            Dim sort As Object
            ' SapXepTheoTenVT picks name-first or code-first order. Both orders begin with the
            ' three key fields, so rows sharing a key sit next to each other, and the duplicate
            ' check below only compares with the previous key.
            If BrameNix.Converts.ToBool(AppMain.CurentHM.getProperties().Item("SapXepTheoTenVT", False, True), False) Then
                sort = "TenVT, MSVT, DVTinh, GiaGoc, GiaTB"
            Else
                sort = "MSVT, TenVT, DVTinh, GiaGoc, GiaTB"
            End If

            ' Keeps only rows whose LoaiHP is VL or V, leaving out code ZV999 and group TT.
            Dim rows = AppMain.CurentHM.CTVT.Data.Select("(LoaiHP='VL' OR LoaiHP='V')AND(MSVT<>'ZV999')AND(VTGroup<>'TT')", sort)

            With WBV.ActiveWorksheet
                ' UsedRange.Row + RowCount is the zero-based index just past the last used row.
                ' Adding 1 and using it as a one-based A1 row makes the clear below reach one row
                ' past the used area.
                Dim Lr As Integer = .UsedRange.Row + .UsedRange.RowCount + 1
                Dim dgRange As SpreadsheetGear.IRange
                ' From sheet row 6 down, contents, comments and outline go but formats stay. From
                ' sheet row 8 down, formats go too, so only rows 6 and 7 keep their formatting for
                ' the rows inserted later.
                With .Range("A" & (dataRowIndex + 1) & ":" & "AQ" & Lr)
                    .ClearComments()
                    .ClearContents()
                    .ClearOutline()
                End With

                dgRange = .Range("A" & (dataRowIndex + 3) & ":" & "AQ" & Lr)
                dgRange.Clear()
                dgRange.ClearFormats()

                .Range("A6:AL6").Borders(SpreadsheetGear.BordersIndex.EdgeBottom).Color = System.Drawing.Color.Black

                ' The title rows receive the project and item names after their fixed prefixes.
                .Cells("A2").Value = AppMain.BeginCTHeader & AppMain.MyCT.TenCT
                .Cells("A3").Value = AppMain.BeginHMHeader & AppMain.CurentHM.TenHM
                If (rows IsNot Nothing AndAlso rows.Length > 0) Then
                    Dim km As String = ""
                    Dim STT As Integer = 1
                    For i = 0 To rows.Length - 1
                        ' Key that links this main row to saved data: upper-cased code, trimmed
                        ' name and trimmed unit.
                        Dim curkey As String = rows(i)("MSVT").ToString.ToUpper & BrameNix.ConstDefinition.sp_iDataRow & rows(i)("TenVT").Trim & BrameNix.ConstDefinition.sp_iDataRow & rows(i)("DVTinh").Trim
                        ' A repeated key adds no row. Only the first table row of each material is
                        ' written.
                        If curkey <> km Then
                            ' Remembers the main row so that its legs can refer to its norms and
                            ' its cost cell.
                            Dim topRowIndex As Integer = dataRowIndex
                            ' The one-based A1 row dataRowIndex + 2 is zero-based dataRowIndex +
                            ' 1. The insert shifts everything below the row about to be written
                            ' down by one.
                            .Range.Rows("A" & (dataRowIndex + 2)).EntireRow.Insert(SpreadsheetGear.InsertShiftDirection.Down)
                            ' _FillDataRow writes the main row and advances dataRowIndex by one
                            ' through its ByRef argument.
                            _FillDataRow(WBV, rows(i), STT, dataRowIndex)
                            STT = STT + 1
                            km = curkey
                            If AppMain.CurentHM.DataCuocTT10 IsNot Nothing AndAlso AppMain.CurentHM.DataCuocTT10.Count > 0 Then
                                ' Contains is a substring test, so any saved leg whose ParentKey
                                ' includes this key counts as one of its legs.
                                Dim listAll = AppMain.CurentHM.DataCuocTT10.FindAll(Function(x As CuocUser) x.ParentKey.Contains(curkey))

                                If listAll IsNot Nothing AndAlso listAll.Count > 0 Then
                                    With WBV.ActiveWorksheet
                                        ' Starts from the main row's own cost formula. Each leg
                                        ' appends a reference to its cost cell, and the result is
                                        ' written back once all legs are done.
                                        Dim frml0 = .Cells(topRowIndex, Col_ThanhTienCoThue).Formula
                                        For idx = 0 To listAll.Count - 1
                                            .Range.Rows("A" & (dataRowIndex + 2)).EntireRow.Insert(SpreadsheetGear.InsertShiftDirection.Down)

                                            ' A leg uses its own coefficient and unit price, but
                                            ' {4} is the main row's one-based row, so the tier
                                            ' norms come from the main row. Legs never get norms
                                            ' of their own.
                                            .Cells(dataRowIndex, Col_GiaCuoc).Formula = String.Format("={1}{0}*{2}{4}*{3}{0}", dataRowIndex + 1, mMath.ABCHex(Col_HSPhuongTien), mMath.ABCHex(Col_DinhMucCaMay), mMath.ABCHex(Col_DonGiaCaMay), topRowIndex + 1)
                                            .Cells(dataRowIndex, Col_GiaCuoc1).Formula = String.Format("={1}{0}*{2}{4}*{3}{0}", dataRowIndex + 1, mMath.ABCHex(Col_HSPhuongTien), mMath.ABCHex(Col_DinhMucCaMay1), mMath.ABCHex(Col_DonGiaCaMay), topRowIndex + 1)
                                            .Cells(dataRowIndex, Col_GiaCuoc2).Formula = String.Format("={1}{0}*{2}{4}*{3}{0}", dataRowIndex + 1, mMath.ABCHex(Col_HSPhuongTien), mMath.ABCHex(Col_DinhMucCaMay2), mMath.ABCHex(Col_DonGiaCaMay), topRowIndex + 1)

                                            .Cells(dataRowIndex, Col_ThanhTienCoThue).Formula = String.Format("=({1}{0}*{2}{0})+({3}{0}*{4}{0})+({5}{0}*{6}{0})+{7}{0}",
                                                                                                              dataRowIndex + 1,
                                                                                                            mMath.ABCHex(Col_VC1_CuLy), mMath.ABCHex(Col_GiaCuoc),
                                                                                                            mMath.ABCHex(Col_VC1_CuLy1), mMath.ABCHex(Col_GiaCuoc1),
                                                                                                            mMath.ABCHex(Col_VC1_CuLy2), mMath.ABCHex(Col_GiaCuoc2),
                                                                                                            mMath.ABCHex(Col_CuocThem))

                                            ' Restores the saved values a user can change on a leg
                                            ' row. The formulas above recompute the rest.
                                            .Cells(dataRowIndex, Col_HeSoDieuChinh).Value = listAll(idx).HSDieuChinh
                                            .Cells(dataRowIndex, Col_KLDonVi).Value = listAll(idx).KLDonVi
                                            .Cells(dataRowIndex, Col_QuyDoi).Value = listAll(idx).KLQuyDoi

                                            .Cells(dataRowIndex, Col_NguonMua).Value = listAll(idx).NguonMua
                                            .Cells(dataRowIndex, Col_NhomHang).Value = listAll(idx).BacHang
                                            ' The vehicle cell is limited to the PhuongTiens list
                                            ' before the saved vehicle is written.
                                            With .Cells(dataRowIndex, Col_PhuongTien)
                                                .Validation.Delete()
                                                .Validation.Add(SpreadsheetGear.ValidationType.List, SpreadsheetGear.ValidationAlertStyle.Stop, SpreadsheetGear.ValidationOperator.Between,
                                                                "=PhuongTiens",
                                                                "")
                                                .Value = listAll(idx).PTVC
                                            End With

                                            .Cells(dataRowIndex, Col_CuLyTraCuoc).Value = listAll(idx).CuLy
                                            ' Tier 1 of a leg looks at the running distance from
                                            ' the main row to this leg. Example: main 0.6 and leg
                                            ' 0.8 give a sum of 1.4 > 1, so the leg gets 1 − 0.6 =
                                            ' 0.4, the 0.6 being the tier 1 already taken by the
                                            ' rows above.
                                            .Cells(dataRowIndex, Col_VC1_CuLy).Formula = String.Format("=IF(SUM({2}{1}:{2}{0})<=1;{2}{0};1-SUM({3}{1}:{3}{4}))", dataRowIndex + 1, topRowIndex + 1, mMath.ABCHex(Col_CuLyTraCuoc), mMath.ABCHex(Col_VC1_CuLy), dataRowIndex)
                                            ' Tier 2 of a leg: when the running sum is at most 10,
                                            ' it is the leg distance minus its tier 1. Otherwise
                                            ' it is 9 minus the tier 2 the rows above took. In the
                                            ' example above, 1.4 ≤ 10 gives 0.8 − 0.4 = 0.4.
                                            .Cells(dataRowIndex, Col_VC1_CuLy1).Formula = String.Format("=IF(SUM({2}{1}:{2}{0})<=10;{2}{0}-{5}{0};9-SUM({3}{1}:{3}{4}))", dataRowIndex + 1, topRowIndex + 1, mMath.ABCHex(Col_CuLyTraCuoc), mMath.ABCHex(Col_VC1_CuLy1), dataRowIndex, mMath.ABCHex(Col_VC1_CuLy))
                                            ' Tier 3 is whatever is left of the leg's distance
                                            ' after tiers 1 and 2, which is 0 in the example
                                            ' above.
                                            .Cells(dataRowIndex, Col_VC1_CuLy2).Formula = String.Format("={0}{1}-{2}{1}-{3}{1}", mMath.ABCHex(Col_CuLyTraCuoc), dataRowIndex + 1, mMath.ABCHex(Col_VC1_CuLy), mMath.ABCHex(Col_VC1_CuLy1))
                                            With .Cells(dataRowIndex, Col_VC1_LoaiDuong)
                                                .Validation.Delete()
                                                .Validation.Add(SpreadsheetGear.ValidationType.List, SpreadsheetGear.ValidationAlertStyle.Stop, SpreadsheetGear.ValidationOperator.Between,
                                                                "=LoaiDuongs",
                                                                "")
                                                ' The default set with the list validation is
                                                ' replaced at once by the saved road type on the
                                                ' next line.
                                                .Value = "Loại 1"
                                            End With

                                            .Cells(dataRowIndex, Col_VC1_LoaiDuong).Value = listAll(idx).LoaiDuong
                                            .Cells(dataRowIndex, Col_HSPhuongTien).Value = listAll(idx).HSLoaiDuong

                                            .Cells(dataRowIndex, Col_CuocThem).Value = listAll(idx).CuocCongThem
                                            ' After the increment, dataRowIndex is the one-based
                                            ' row number of the leg just written, so the reference
                                            ' appended below points at that leg's cost cell.
                                            dataRowIndex = dataRowIndex + 1
                                            frml0 = frml0 & String.Format("+{1}{0}", dataRowIndex, mMath.ABCHex(Col_ThanhTienCoThue))

                                        Next
                                        .Cells(topRowIndex, Col_ThanhTienCoThue).Formula = frml0
                                    End With
                                End If
                            End If
                        End If
                    Next
                End If
                ' Column J is zero-based index 9, which is Col_PhuongTien, so the vehicle cells of
                ' sheet rows 6 to 200 are marked locked.
                .Range("J6:J200").Locked = True
            End With
        Finally
            isFilling = False
        End Try
    End Sub
    ''' <summary>
    ''' Writes one main row at RowIndex: identity cells, unit conversion, list validations with
    ''' defaults, and the tier, cost and loading formulas. A saved CuocUser whose CurrentKey
    ''' contains the row's key then overrides the editable values. RowIndex is ByRef and leaves one
    ''' row further down.
    ''' </summary>
    Private Sub _FillDataRow(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal DR As DataRow, ByVal STT As Integer, ByRef RowIndex As Integer)
        With WBV.ActiveWorksheet
            Dim MSVT, TenVT, DVTinh As String
            Dim TrongLuong As Double
            ' Stays 1 when the unit is not listed below and the material has no positive density.
            Dim SoLuong As Double = 1

            MSVT = BrameNix.Converts.ToStr(DR("MSVT"), "").Trim.ToUpper
            TenVT = BrameNix.Converts.ToStr(DR("TenVT"), "").Trim
            DVTinh = BrameNix.Converts.ToStr(DR("DVTinh"), "").Trim

            Dim PhuongTien As String
            Dim HSPhuongTien As Double

            ' Default vehicle and a coefficient of 1. Both may be replaced by saved data further
            ' down.
            PhuongTien = "Ô tô tự đổ 7T"
            HSPhuongTien = 1

            ' Weight per unit and unit count are paired so that for tấn, kg and gam or gram they
            ' multiply to 10: 10 × 1, 10000 × 0.001 and 10000000 × 0.000001.
            If DVTinh.ToLower = "tấn" Then
                TrongLuong = 1
                SoLuong = 10
            ElseIf DVTinh.ToLower = "kg" Then
                TrongLuong = 0.001
                SoLuong = 10000
            ElseIf DVTinh.ToLower = "gam" Then
                TrongLuong = 0.000001
                SoLuong = 10000000
            ElseIf DVTinh.ToLower = "gram" Then
                TrongLuong = 0.000001
                SoLuong = 10000000
            ElseIf DVTinh.ToLower = "m3" Then
                ' For m3 only the count is set, and TrongLuong keeps the Double default of 0.
                SoLuong = 10
            Else
                ' Any other unit uses the material's density. For example, a density of 2.5 gives
                ' 10 / 2.5 = 4 units. A zero or missing density leaves the count at 1.
                TrongLuong = BrameNix.Converts.ToDbl(DGCollection.DGCollect.VTInfos(MSVT, "TyTrong"), 0)
                If (0 < TrongLuong) Then
                    SoLuong = 10 / TrongLuong
                End If
            End If

            .Cells(RowIndex, Col_STT).Value = STT
            ' The leading apostrophe makes the sheet store the code as text, so codes that look
            ' numeric keep their exact form.
            .Cells(RowIndex, Col_MSVT).Value = "'" & MSVT
            .Cells(RowIndex, Col_TenVT).Value = TenVT
            .Cells(RowIndex, Col_DVTinh).Value = DVTinh

            .Cells(RowIndex, Col_KLDonVi).Value = TrongLuong
            .Cells(RowIndex, Col_QuyDoi).Value = SoLuong

            With .Cells(RowIndex, Col_PhuongTien)
                .Validation.Delete()
                .Validation.Add(SpreadsheetGear.ValidationType.List, SpreadsheetGear.ValidationAlertStyle.Stop, SpreadsheetGear.ValidationOperator.Between,
                                "=PhuongTiens",
                                "")
                .Value = PhuongTien
            End With
            .Cells(RowIndex, Col_HSPhuongTien).Value = HSPhuongTien

            With .Cells(RowIndex, Col_NhomHang)
                .Validation.Delete()
                .Validation.Add(SpreadsheetGear.ValidationType.List, SpreadsheetGear.ValidationAlertStyle.Stop, SpreadsheetGear.ValidationOperator.Between,
                                "=nhomHang",
                                "")
                ' The group is guessed from the material name against the NhomHang list that
                ' InitNhomHang loads.
                .Value = CuocOto.mCuocOto.AutoDetectNhomHang(TenVT, NhomHang)
            End With

            With .Cells(RowIndex, Col_VC1_LoaiDuong)
                .Validation.Delete()
                .Validation.Add(SpreadsheetGear.ValidationType.List, SpreadsheetGear.ValidationAlertStyle.Stop, SpreadsheetGear.ValidationOperator.Between,
                                "=LoaiDuongs",
                                "")
                .Value = "Loại 1"
            End With

            With .Cells(RowIndex, Col_BocXepLenDM)
                .Validation.Delete()
                .Validation.Add(SpreadsheetGear.ValidationType.List, SpreadsheetGear.ValidationAlertStyle.Stop, SpreadsheetGear.ValidationOperator.Between,
                                "=BocLen",
                                "")
                ' Loading norms start at "0", one of the choices in the BocLen and BocXuong lists.
                .Value = "0"
            End With

            With .Cells(RowIndex, Col_BocXepXuongDM)
                .Validation.Delete()
                .Validation.Add(SpreadsheetGear.ValidationType.List, SpreadsheetGear.ValidationAlertStyle.Stop, SpreadsheetGear.ValidationOperator.Between,
                                "=BocXuong",
                                "")
                .Value = "0"
            End With

            ' At fill time the total distance is only this row's own distance. RangeChanged
            ' rewrites it once legs are edited.
            .Cells(RowIndex, Col_TongCuLyTraCuoc).Formula = String.Format("={0}{1}", mMath.ABCHex(Col_CuLyTraCuoc), RowIndex + 1)
            .Cells(RowIndex, Col_CuLyTraCuoc).Value = 0

            ' Main-row tiers for a distance d: tier 1 = MIN(d; 1), tier 2 = d − tier 1 below 10
            ' and otherwise 9, and tier 3 is the rest. For d = 15 this gives 1, 9 and 5; for d = 4
            ' it gives 1, 3 and 0.
            .Cells(RowIndex, Col_VC1_CuLy).Formula = String.Format("=MIN({0}{1};1)", mMath.ABCHex(Col_CuLyTraCuoc), RowIndex + 1)
            .Cells(RowIndex, Col_VC1_CuLy1).Formula = String.Format("=IF({0}{1}<10;{0}{1}-{2}{1};9)", mMath.ABCHex(Col_CuLyTraCuoc), RowIndex + 1, mMath.ABCHex(Col_VC1_CuLy))
            .Cells(RowIndex, Col_VC1_CuLy2).Formula = String.Format("={0}{1}-{2}{1}-{3}{1}", mMath.ABCHex(Col_CuLyTraCuoc), RowIndex + 1, mMath.ABCHex(Col_VC1_CuLy), mMath.ABCHex(Col_VC1_CuLy1))

            ' Each tier price is coefficient × that tier's norm × unit price, all from this row.
            .Cells(RowIndex, Col_GiaCuoc).Formula = String.Format("={1}{0}*{2}{0}*{3}{0}", RowIndex + 1, mMath.ABCHex(Col_HSPhuongTien), mMath.ABCHex(Col_DinhMucCaMay), mMath.ABCHex(Col_DonGiaCaMay))
            .Cells(RowIndex, Col_GiaCuoc1).Formula = String.Format("={1}{0}*{2}{0}*{3}{0}", RowIndex + 1, mMath.ABCHex(Col_HSPhuongTien), mMath.ABCHex(Col_DinhMucCaMay1), mMath.ABCHex(Col_DonGiaCaMay))
            .Cells(RowIndex, Col_GiaCuoc2).Formula = String.Format("={1}{0}*{2}{0}*{3}{0}", RowIndex + 1, mMath.ABCHex(Col_HSPhuongTien), mMath.ABCHex(Col_DinhMucCaMay2), mMath.ABCHex(Col_DonGiaCaMay))

            ' Both loading costs multiply their norm by the cell at sheet row 3 of
            ' Col_BocXepXuongTT and round to whole numbers. That cell is the zero-based row 2 that
            ' receives LuongNhanCong further down.
            .Cells(RowIndex, Col_BocXepLenTT).Formula = String.Format("=ROUND({1}{0}*{2}3;0)", RowIndex + 1, mMath.ABCHex(Col_BocXepLenDM), mMath.ABCHex(Col_BocXepXuongTT))
            .Cells(RowIndex, Col_BocXepXuongTT).Formula = String.Format("=ROUND({1}{0}*{2}3;0)", RowIndex + 1, mMath.ABCHex(Col_BocXepXuongDM), mMath.ABCHex(Col_BocXepXuongTT))

            ' Example: tiers 1, 9 and 5 with prices p1, p2 and p3 give 1·p1 + 9·p2 + 5·p3 plus the
            ' surcharge.
            .Cells(RowIndex, Col_ThanhTienCoThue).Formula = String.Format("=({1}{0}*{2}{0})+({3}{0}*{4}{0})+({5}{0}*{6}{0})+{7}{0}",
                                                                          RowIndex + 1,
                                                                          mMath.ABCHex(Col_VC1_CuLy), mMath.ABCHex(Col_GiaCuoc),
                                                                          mMath.ABCHex(Col_VC1_CuLy1), mMath.ABCHex(Col_GiaCuoc1),
                                                                          mMath.ABCHex(Col_VC1_CuLy2), mMath.ABCHex(Col_GiaCuoc2),
                                                                          mMath.ABCHex(Col_CuocThem))

            .Cells(RowIndex, Col_HeSoDieuChinh).Value = 1
            ' The adjustment coefficient starts at 1, so the adjusted cost equals the cost until
            ' the user changes it.
            .Cells(RowIndex, Col_ThanhTienDieuChinhCoThue).Formula = String.Format("={1}{0}*{2}{0}", RowIndex + 1, mMath.ABCHex(Col_ThanhTienCoThue), mMath.ABCHex(Col_HeSoDieuChinh))

            ' Per-unit result. For example, an adjusted cost of 1000000 with a count of 10 gives
            ' 100000, plus both loading costs.
            .Cells(RowIndex, Col_ThanhTienSauThue).Formula = String.Format("=({1}{0}/{2}{0})+{3}{0}+{4}{0}",
                                                                           RowIndex + 1, mMath.ABCHex(Col_ThanhTienDieuChinhCoThue), mMath.ABCHex(Col_QuyDoi), mMath.ABCHex(Col_BocXepLenTT), mMath.ABCHex(Col_BocXepXuongTT))

            ' Built from the trimmed, upper-cased values, the same form GetCurData saves as
            ' CurrentKey.
            Dim curkey As String = MSVT & BrameNix.ConstDefinition.sp_iDataRow & TenVT & BrameNix.ConstDefinition.sp_iDataRow & DVTinh
            Dim oj As CuocUser = AppMain.CurentHM.DataCuocTT10.Find(Function(x As CuocUser) x.CurrentKey.Contains(curkey))
            If (oj IsNot Nothing) Then
                WBV.ActiveWorksheet.Cells(RowIndex, Col_KLDonVi).Value = oj.KLDonVi
                WBV.ActiveWorksheet.Cells(RowIndex, Col_QuyDoi).Value = oj.KLQuyDoi
                WBV.ActiveWorksheet.Cells(RowIndex, Col_NguonMua).Value = oj.NguonMua
                WBV.ActiveWorksheet.Cells(RowIndex, Col_NhomHang).Value = oj.BacHang
                WBV.ActiveWorksheet.Cells(RowIndex, Col_PhuongTien).Value = oj.PTVC

                WBV.ActiveWorksheet.Cells(RowIndex, Col_CuLyTraCuoc).Value = oj.CuLy
                WBV.ActiveWorksheet.Cells(RowIndex, Col_VC1_LoaiDuong).Value = oj.LoaiDuong
                WBV.ActiveWorksheet.Cells(RowIndex, Col_HSPhuongTien).Value = oj.HSLoaiDuong

                WBV.ActiveWorksheet.Cells(RowIndex, Col_HeSoDieuChinh).Value = oj.HSDieuChinh
                WBV.ActiveWorksheet.Cells(RowIndex, Col_CuocThem).Value = oj.CuocCongThem

                WBV.ActiveWorksheet.Cells(RowIndex, Col_BocXepLenDM).Value = oj.BocXepLenDinhMuc
                WBV.ActiveWorksheet.Cells(RowIndex, Col_BocXepXuongDM).Value = oj.BocXepXuongDinhMuc

                ' The labour rate lives in one header cell shared by every row, so it is written
                ' only when the saved value differs.
                If (WBV.ActiveWorksheet.Cells(2, Col_BocXepXuongTT).Value <> oj.LuongNhanCong) Then
                    WBV.ActiveWorksheet.Cells(2, Col_BocXepXuongTT).Value = oj.LuongNhanCong
                End If

            End If

        End With

        ' Moves the caller's row index past the row just written.
        RowIndex = RowIndex + 1

    End Sub

    ''' <summary>
    ''' A newly added row gets the road-type list and the default "Loại 1".
    ''' </summary>
    Public Overrides Sub AfferAddRow(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, rowIndex As Integer)
        With WBV.ActiveWorksheet.Cells(rowIndex, Col_VC1_LoaiDuong)
            .Validation.Delete()
            .Validation.Add(SpreadsheetGear.ValidationType.List, SpreadsheetGear.ValidationAlertStyle.Stop, SpreadsheetGear.ValidationOperator.Between,
                            "=LoaiDuongs",
                            "")
            .Value = "Loại 1"
        End With
    End Sub

#Region "Event"
    Public Overrides Sub CellEndEdit(WBV As SpreadsheetGear.Windows.Forms.WorkbookView, e As SpreadsheetGear.Windows.Forms.CellEndEditEventArgs)
        Dim curVal As String = e.RangeSelection.Text
        Dim rowIndex As Integer = e.RangeSelection.Row
    End Sub
    ''' <summary>
    ''' Handles edits in both sheets. On CauHinh, edits to the price and rate cells are stored by
    ''' address and the price table is reloaded. On the data sheet, edits to the vehicle, group,
    ''' road type or distance refresh norms, unit prices, coefficients and tier formulas, and a
    ''' whole-row change under a main row sets up a new leg row.
    ''' </summary>
    Public Overrides Sub RangeChanged(WBV As SpreadsheetGear.Windows.Forms.WorkbookView, e As SpreadsheetGear.Windows.Forms.RangeChangedEventArgs)
        Dim newVal As String = e.Range.Text
        ' Text of the edited range, with Nothing turned into an empty string for the comparisons
        ' below.
        If (newVal Is Nothing) Then newVal = ""
        If (WBV.ActiveSheet.Name = "CauHinh") Then
            ' Zero-based rows 6 to 12 are sheet rows 7 to 13, and columns 3 and 6 are D and G. The
            ' text is saved by address so that InitDonGiaVanChuyen can write it back to the same
            ' cell.
            If (6 <= e.Range.Row And e.Range.Row <= 12) And (e.Range.Column = 3 OrElse e.Range.Column = 6) Then
                Dim addr As String = e.Range.Address

                If (AppMain.CurentHM.DonGiaVanChuyenTT10.ContainsKey(addr)) Then
                    AppMain.CurentHM.DonGiaVanChuyenTT10(addr) = newVal
                Else
                    AppMain.CurentHM.DonGiaVanChuyenTT10.Add(addr, newVal)
                End If

                isDonGiaChanged = True
                ' readDonGiaVanChuyen reloads only when the table is Nothing or empty, so clearing
                ' it here forces the new prices to be read.
                DonGiaVanChuyen = Nothing
                readDonGiaVanChuyen(WBV)
            End If

            ' Sheet cell H7 is stored in GiaNhanCongLaiXeTT10 by address and forces the same
            ' reload.
            If (e.Range.Row = 6 And e.Range.Column = 7) Then
                Dim addr As String = e.Range.Address
                If (AppMain.CurentHM.GiaNhanCongLaiXeTT10.ContainsKey(addr)) Then
                    AppMain.CurentHM.GiaNhanCongLaiXeTT10(addr) = newVal
                Else
                    AppMain.CurentHM.GiaNhanCongLaiXeTT10.Add(addr, newVal)
                End If
                isDonGiaChanged = True
                DonGiaVanChuyen = Nothing
                readDonGiaVanChuyen(WBV)

            End If

            ' Sheet cell H9 is stored in GiaNhienLieuLaiXeTT10 by address and forces the same
            ' reload.
            If (e.Range.Row = 8 And e.Range.Column = 7) Then
                Dim addr As String = e.Range.Address
                If (AppMain.CurentHM.GiaNhienLieuLaiXeTT10.ContainsKey(addr)) Then
                    AppMain.CurentHM.GiaNhienLieuLaiXeTT10(addr) = newVal
                Else
                    AppMain.CurentHM.GiaNhienLieuLaiXeTT10.Add(addr, newVal)
                End If
                isDonGiaChanged = True
                DonGiaVanChuyen = Nothing
                readDonGiaVanChuyen(WBV)
            End If

            ' Edits made while CauHinh is active never reach the data-row handling below.
            Exit Sub
        End If
        ' Also covers a CauHinh range that changes while a different sheet is active.
        If (e.Range.Worksheet.Name = "CauHinh") Then Exit Sub
        ' Here the data area is taken to start at zero-based row 4, which is sheet row 5.
        Dim dataRowIndex As Integer = 4
        If (e.Range.Row >= dataRowIndex) Then
            ' Changing the vehicle or the group redoes the norm lookup and the unit price.
            If e.Range.Column = Col_PhuongTien Or e.Range.Column = Col_NhomHang Then
                Dim clyVC As Object = e.Range.Worksheet.Cells(e.Range.Row, Col_CuLyTraCuoc).Value
                Dim PTVC As Object = e.Range.Worksheet.Cells(e.Range.Row, Col_PhuongTien).Value & ""

                ' Norms are written only when the row has a distance, a name and a unit. Leg rows
                ' have no name, so they never get norms here.
                If (clyVC IsNot Nothing) Then
                    If (e.Range.Worksheet.Cells(e.Range.Row, Col_TenVT).Value IsNot Nothing) Then
                        If (e.Range.Worksheet.Cells(e.Range.Row, Col_DVTinh).Value IsNot Nothing) Then
                            Dim dm1 As Double = 0
                            Dim dm2 As Double = 0
                            Dim dm3 As Double = 0
                            GetDinhMucMay(dm1, dm2, dm3, PTVC, e.Range.Worksheet.Cells(e.Range.Row, Col_NhomHang).Value & "")
                            e.Range.Worksheet.Cells(e.Range.Row, Col_DinhMucCaMay).Value = dm1
                            e.Range.Worksheet.Cells(e.Range.Row, Col_DinhMucCaMay1).Value = dm2
                            e.Range.Worksheet.Cells(e.Range.Row, Col_DinhMucCaMay2).Value = dm3
                        End If
                    End If
                End If
                ' The unit price is replaced only when the vehicle is in DonGiaVanChuyen, the cell
                ' differs, and the cell is empty or positive. A price of 0 or below that was typed
                ' in is kept; for example, an entered −1 stays.
                If (DonGiaVanChuyen.ContainsKey(PTVC) And
                    (e.Range.Worksheet.Cells(e.Range.Row, Col_DonGiaCaMay).Value <> DonGiaVanChuyen.Item(PTVC)) And
                    (e.Range.Worksheet.Cells(e.Range.Row, Col_DonGiaCaMay).Value Is Nothing OrElse 0 < e.Range.Worksheet.Cells(e.Range.Row, Col_DonGiaCaMay).Value)) Then

                    e.Range.Worksheet.Cells(e.Range.Row, Col_DonGiaCaMay).Value = DonGiaVanChuyen.Item(PTVC)

                End If
            Else
                ' A road type missing from LoaiDuong2s, or one whose coefficient does not convert,
                ' gives a coefficient of 1.
                If e.Range.Column = Col_VC1_LoaiDuong Then
                    Dim HSPhuongTien As Double = 1
                    If (LoaiDuong2s.ContainsKey(newVal)) Then
                        HSPhuongTien = BrameNix.Converts.ToDbl(LoaiDuong2s.Item(newVal), 1)
                    End If
                    e.Range.Worksheet.Cells(e.Range.Row, Col_HSPhuongTien).Value = HSPhuongTien
                ElseIf (e.Range.Column = Col_CuLyTraCuoc) Then
                    ' Distance edited on a leg row, which has no code: the main row's total
                    ' distance and the tier formulas of its legs are rebuilt.
                    If (e.Range.Worksheet.Cells(e.Range.Row, Col_MSVT).Value Is Nothing) Then
                        Dim topRowIndex = 0
                        Dim topFormula As String
                        ' Scans down from the edited row while rows have no code and do have a
                        ' road type. topRowIndex ends on the lowest leg of the block, or stays 0
                        ' when VL_CuocOto588_HasLoaded is False.
                        If (AppMain.CurentHM.VL_CuocOto588_HasLoaded) Then
                            For trowIndex = e.Range.Row To WBV.ActiveWorksheet.UsedRange.RowCount

                                If Not e.Range.Worksheet.Cells(trowIndex, Col_MSVT).Value Is Nothing AndAlso e.Range.Worksheet.Cells(trowIndex, Col_MSVT).Value.ToString <> "" Then
                                    Exit For
                                End If
                                If (e.Range.Worksheet.Cells(trowIndex, Col_VC1_LoaiDuong).Value Is Nothing OrElse e.Range.Worksheet.Cells(trowIndex, Col_VC1_LoaiDuong).Value = "") Then
                                    Exit For
                                End If
                                topRowIndex = trowIndex
                            Next
                        End If

                        Dim bottomRowIndex = 0
                        ' topRowIndex is never above the edited row, so a scan that was skipped or
                        ' stopped early falls back to the edited row.
                        If (topRowIndex < e.Range.Row) Then topRowIndex = e.Range.Row
                        ' Walks up from the lowest leg, adding the one-based row of the row above
                        ' at each step, until the row with a code is found. Example: main at index
                        ' 10 and legs at 11 and 12 give the distance cells of one-based rows 13,
                        ' 12 and 11.
                        topFormula = System.String.Format("{0}{1}", mMath.ABCHex(Col_CuLyTraCuoc), topRowIndex + 1)
                        For rowIndex = topRowIndex To dataRowIndex Step -1
                            If (Not e.Range.Worksheet.Cells(rowIndex, Col_MSVT).Value Is Nothing AndAlso e.Range.Worksheet.Cells(rowIndex, Col_MSVT).Value.ToString <> "") Then
                                bottomRowIndex = rowIndex
                                Exit For
                            End If
                            topFormula = topFormula & String.Format("+{0}{1}", mMath.ABCHex(Col_CuLyTraCuoc), rowIndex)
                        Next
                        ' If no row with a code is found up to index 4, bottomRowIndex stays 0 and
                        ' the sum is written to row 0.
                        e.Range.Worksheet.Cells(bottomRowIndex, Col_TongCuLyTraCuoc).Formula = "=" & topFormula

                        ' With at least two legs, every leg except the first gets its tier 1 and
                        ' tier 2 formulas anchored at the main row again, as in FillData.
                        If (bottomRowIndex + 1 < topRowIndex) Then
                            For rowIndex = topRowIndex To bottomRowIndex + 2 Step -1
                                e.Range.Worksheet.Cells(rowIndex, Col_VC1_CuLy).Formula = String.Format("=IF(SUM({2}{1}:{2}{0})<=1;{2}{0};1-SUM({3}{1}:{3}{4}))", rowIndex + 1, bottomRowIndex + 1, mMath.ABCHex(Col_CuLyTraCuoc), mMath.ABCHex(Col_VC1_CuLy), rowIndex)
                                e.Range.Worksheet.Cells(rowIndex, Col_VC1_CuLy1).Formula = String.Format("=IF(SUM({2}{1}:{2}{0})<=10;{2}{0}-{5}{0};9-SUM({3}{1}:{3}{4}))", rowIndex + 1, bottomRowIndex + 1, mMath.ABCHex(Col_CuLyTraCuoc), mMath.ABCHex(Col_VC1_CuLy1), rowIndex, mMath.ABCHex(Col_VC1_CuLy))
                            Next
                        End If
                    Else
                        ' Distance edited on a main row: norms are looked up again when a vehicle
                        ' is set, and then the same unit-price rule applies.
                        Dim clyVC As Object = e.Range.Worksheet.Cells(e.Range.Row, Col_CuLyTraCuoc).Value
                        Dim PTVC As Object = e.Range.Worksheet.Cells(e.Range.Row, Col_PhuongTien).Value & ""
                        If (clyVC IsNot Nothing AndAlso PTVC <> "") Then
                            If (e.Range.Worksheet.Cells(e.Range.Row, Col_TenVT).Value IsNot Nothing) Then
                                If (e.Range.Worksheet.Cells(e.Range.Row, Col_DVTinh).Value IsNot Nothing) Then
                                    Dim dm1 As Double = 0
                                    Dim dm2 As Double = 0
                                    Dim dm3 As Double = 0
                                    GetDinhMucMay(dm1, dm2, dm3, PTVC, e.Range.Worksheet.Cells(e.Range.Row, Col_NhomHang).Value & "")
                                    e.Range.Worksheet.Cells(e.Range.Row, Col_DinhMucCaMay).Value = dm1
                                    e.Range.Worksheet.Cells(e.Range.Row, Col_DinhMucCaMay1).Value = dm2
                                    e.Range.Worksheet.Cells(e.Range.Row, Col_DinhMucCaMay2).Value = dm3
                                End If
                            End If
                        End If
                        If (DonGiaVanChuyen.ContainsKey(PTVC) And
                            (e.Range.Worksheet.Cells(e.Range.Row, Col_DonGiaCaMay).Value <> DonGiaVanChuyen.Item(PTVC)) And
                    (e.Range.Worksheet.Cells(e.Range.Row, Col_DonGiaCaMay).Value Is Nothing OrElse 0 < e.Range.Worksheet.Cells(e.Range.Row, Col_DonGiaCaMay).Value)) Then
                            e.Range.Worksheet.Cells(e.Range.Row, Col_DonGiaCaMay).Value = DonGiaVanChuyen.Item(PTVC)
                        End If
                    End If
                Else
                    ' A change that starts at column 0 and spans more than 1000 columns covers
                    ' whole rows. A row like that without a code, outside of FillData, is set up
                    ' as a new leg under the nearest main row above.
                    If Not isFilling AndAlso e.Range.Worksheet.Cells(e.Range.Row, Col_MSVT).Value Is Nothing AndAlso e.Range.Column = 0 AndAlso e.Range.ColumnCount > 1000 Then
                        Dim upperRowIndex = 0
                        ' upperRowIndex stays 0 if no row with a code exists between here and
                        ' index 4.
                        For rowIndex = e.Range.Row To dataRowIndex Step -1
                            If Not e.Range.Worksheet.Cells(rowIndex, Col_MSVT).Value Is Nothing AndAlso e.Range.Worksheet.Cells(rowIndex, Col_MSVT).Value.ToString <> "" Then
                                upperRowIndex = rowIndex
                                Exit For
                            End If
                        Next

                        ' The weights, vehicle and group are copied from the row directly above,
                        ' which is either the main row or the previous leg.
                        e.Range.Worksheet.Cells(e.Range.Row, Col_KLDonVi).Value = e.Range.Worksheet.Cells(e.Range.Row - 1, Col_KLDonVi).Value
                        e.Range.Worksheet.Cells(e.Range.Row, Col_QuyDoi).Value = e.Range.Worksheet.Cells(e.Range.Row - 1, Col_QuyDoi).Value
                        e.Range.Worksheet.Cells(e.Range.Row, Col_PhuongTien).Value = e.Range.Worksheet.Cells(e.Range.Row - 1, Col_PhuongTien).Value
                        e.Range.Worksheet.Cells(e.Range.Row, Col_NhomHang).Value = e.Range.Worksheet.Cells(e.Range.Row - 1, Col_NhomHang).Value

                        ' The same running tier formulas as FillData, anchored at the main row
                        ' found above.
                        e.Range.Worksheet.Cells(e.Range.Row, Col_VC1_CuLy).Formula = String.Format("=IF(SUM({2}{1}:{2}{0})<=1;{2}{0};1-SUM({3}{1}:{3}{4}))", e.Range.Row + 1, upperRowIndex + 1, mMath.ABCHex(Col_CuLyTraCuoc), mMath.ABCHex(Col_VC1_CuLy), e.Range.Row)
                        e.Range.Worksheet.Cells(e.Range.Row, Col_VC1_CuLy1).Formula = String.Format("=IF(SUM({2}{1}:{2}{0})<=10;{2}{0}-{5}{0};9-SUM({3}{1}:{3}{4}))", e.Range.Row + 1, upperRowIndex + 1, mMath.ABCHex(Col_CuLyTraCuoc), mMath.ABCHex(Col_VC1_CuLy1), e.Range.Row, mMath.ABCHex(Col_VC1_CuLy))
                        e.Range.Worksheet.Cells(e.Range.Row, Col_VC1_CuLy2).Formula = String.Format("={0}{1}-{2}{1}-{3}{1}", mMath.ABCHex(Col_CuLyTraCuoc), e.Range.Row + 1, mMath.ABCHex(Col_VC1_CuLy), mMath.ABCHex(Col_VC1_CuLy1))

                        e.Range.Worksheet.Cells(e.Range.Row, Col_VC1_LoaiDuong).Value = e.Range.Worksheet.Cells(e.Range.Row - 1, Col_VC1_LoaiDuong).Value
                        e.Range.Worksheet.Cells(e.Range.Row, Col_HSPhuongTien).Value = e.Range.Worksheet.Cells(e.Range.Row - 1, Col_HSPhuongTien).Value

                        ' Leg prices take the norms from the main row through its one-based row,
                        ' upperRowIndex + 1.
                        e.Range.Worksheet.Cells(e.Range.Row, Col_GiaCuoc).Formula = String.Format("={1}{0}*{2}{4}*{3}{0}", e.Range.Row + 1, mMath.ABCHex(Col_HSPhuongTien), mMath.ABCHex(Col_DinhMucCaMay), mMath.ABCHex(Col_DonGiaCaMay), upperRowIndex + 1)
                        e.Range.Worksheet.Cells(e.Range.Row, Col_GiaCuoc1).Formula = String.Format("={1}{0}*{2}{4}*{3}{0}", e.Range.Row + 1, mMath.ABCHex(Col_HSPhuongTien), mMath.ABCHex(Col_DinhMucCaMay1), mMath.ABCHex(Col_DonGiaCaMay), upperRowIndex + 1)
                        e.Range.Worksheet.Cells(e.Range.Row, Col_GiaCuoc2).Formula = String.Format("={1}{0}*{2}{4}*{3}{0}", e.Range.Row + 1, mMath.ABCHex(Col_HSPhuongTien), mMath.ABCHex(Col_DinhMucCaMay2), mMath.ABCHex(Col_DonGiaCaMay), upperRowIndex + 1)

                        If upperRowIndex > 0 Then   '' tính lại
                            If e.Range.Worksheet.Cells(e.Range.Row, Col_MSVT).Value Is Nothing OrElse e.Range.Worksheet.Cells(e.Range.Row, Col_MSVT).Value.ToString = "" Then
                                e.Range.Worksheet.Cells(e.Range.Row, Col_ThanhTienCoThue).Formula = String.Format("=({1}{0}*{2}{0})+({3}{0}*{4}{0})+({5}{0}*{6}{0})+{7}{0}",
                                                                              e.Range.Row + 1,
                                                                            mMath.ABCHex(Col_VC1_CuLy), mMath.ABCHex(Col_GiaCuoc),
                                                                            mMath.ABCHex(Col_VC1_CuLy1), mMath.ABCHex(Col_GiaCuoc1),
                                                                            mMath.ABCHex(Col_VC1_CuLy2), mMath.ABCHex(Col_GiaCuoc2),
                                                                            mMath.ABCHex(Col_CuocThem))

                                ' Appends this leg's cost cell to the main row's cost formula, in
                                ' the same form FillData uses.
                                Dim frml = e.Range.Worksheet.Cells(upperRowIndex, Col_ThanhTienCoThue).Formula
                                frml = frml & String.Format("+{1}{0}", e.Range.Row + 1, mMath.ABCHex(Col_ThanhTienCoThue))
                                e.Range.Worksheet.Cells(upperRowIndex, Col_ThanhTienCoThue).Formula = frml

                            End If
                        End If
                    End If
                End If

            End If
        End If
    End Sub

#End Region

#Region "Find Va"
    ''' <summary>
    ''' Leaves dm1 to dm3 unchanged unless a match is found. Entries whose TenLoaiHinh contains the
    ''' vehicle name are taken first, then the first of those whose CongTac contains the group name.
    ''' Both tests are substring matches, so a short name can match longer entries.
    ''' </summary>
    Private Sub GetDinhMucMay(ByRef dm1 As Double, ByRef dm2 As Double, ByRef dm3 As Double, ByVal tenPhuongTien As String, ByVal tenVatLieu As String)
        If (Not String.IsNullOrEmpty(tenVatLieu) AndAlso Not LoaiHinhVanChuyens Is Nothing AndAlso LoaiHinhVanChuyens.Count > 0 AndAlso tenPhuongTien IsNot Nothing) Then
            Dim obj = LoaiHinhVanChuyens.FindAll(Function(x As LoaiHinhVanChuyen) x.TenLoaiHinh.Contains(tenPhuongTien))
            If (obj IsNot Nothing) Then
                Dim item As LoaiHinhVanChuyen = obj.Find(Function(x As LoaiHinhVanChuyen) x.CongTac.Contains(tenVatLieu))
                If (item IsNot Nothing) Then
                    dm1 = item.CuLy1
                    dm2 = item.CuLy2
                    dm3 = item.CuLy3
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Only when the province combo text is part of "Hà Tĩnh" are distances banded. Because an
    ''' empty text is contained in any string, an empty combo is banded too. Example: 35 falls in
    ''' (30, 40] and gives 0.9, while 80 gives 0.85.
    ''' </summary>
    Private Function GetHeSoDieuChinh(culyVC As Double) As Double
        If (Not "Hà Tĩnh".Contains(AppMain.cbTinhTP.Text)) Then
            Return 1
        ElseIf (culyVC <= 21) Then
            Return 1
        ElseIf (21 < culyVC AndAlso culyVC <= 30) Then
            Return 0.95
        ElseIf (30 < culyVC AndAlso culyVC <= 40) Then
            Return 0.9
        ElseIf (40 < culyVC AndAlso culyVC <= 70) Then
            Return 0.88
        ElseIf (70 < culyVC) Then
            Return 0.85
        End If

    End Function
#End Region
#Region "Find Vo"
    ''' <summary>
    ''' Replaces DataCuocTT10 with one CuocUser per data-sheet row that has a vehicle. A row with a
    ''' code is saved under its key with its formulas as text, and a row without one is saved as a
    ''' leg of the nearest main row above. FillData and the copy methods look these records up
    ''' later.
    ''' </summary>
    Public Overrides Sub GetCurData(WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
        If (Not isFilling) Then
            isCellEndEdit = False
            If (WBV.ActiveWorksheet.Name <> "CauHinh") Then

                AppMain.CurentHM.DataCuocTT10 = New List(Of CuocUser)

                With WBV.ActiveWorksheet
                    ' Zero-based index just past the last used row. The loop below runs through
                    ' it.
                    Dim Lr As Integer = .UsedRange.Row + .UsedRange.RowCount

                    Dim MSVT, TenVT As String
                    Dim DVTinh As String = ""

                    If (Lr < 1) Then Exit Sub

                    Dim curkey As String = ""
                    For rIdx = 1 To Lr
                        MSVT = BrameNix.Converts.ToStr(.Cells(rIdx, Col_MSVT).Value, "").Trim.ToUpper
                        ' Rows with an empty vehicle cell are not saved at all.
                        If (BrameNix.Converts.ToStr(.Cells(rIdx, Col_PhuongTien).Value, "").Trim <> "") Then
                            Dim cuocoj As New CuocUser
                            cuocoj.KLDonVi = BrameNix.Converts.ToDbl(.Cells(rIdx, Col_KLDonVi).Value, 0)
                            cuocoj.KLQuyDoi = BrameNix.Converts.ToDbl(.Cells(rIdx, Col_QuyDoi).Value, 0)
                            cuocoj.NguonMua = BrameNix.Converts.ToStr(.Cells(rIdx, Col_NguonMua).Value, "").Trim
                            cuocoj.BacHang = BrameNix.Converts.ToStr(.Cells(rIdx, Col_NhomHang).Value, "").Trim
                            cuocoj.PTVC = BrameNix.Converts.ToStr(.Cells(rIdx, Col_PhuongTien).Value, "").Trim

                            cuocoj.CuLy = BrameNix.Converts.ToDbl(.Cells(rIdx, Col_CuLyTraCuoc).Value, 0)
                            cuocoj.LoaiDuong = BrameNix.Converts.ToStr(.Cells(rIdx, Col_VC1_LoaiDuong).Value, "").Trim
                            cuocoj.HSLoaiDuong = BrameNix.Converts.ToDbl(.Cells(rIdx, Col_HSPhuongTien).Value, 0)

                            cuocoj.HSDieuChinh = BrameNix.Converts.ToDbl(.Cells(rIdx, Col_HeSoDieuChinh).Value, 0)
                            cuocoj.CuocCongThem = BrameNix.Converts.ToDbl(.Cells(rIdx, Col_CuocThem).Value, 0)
                            cuocoj.BocXepLenDinhMuc = BrameNix.Converts.ToDbl(.Cells(rIdx, Col_BocXepLenDM).Value, 0)
                            cuocoj.BocXepXuongDinhMuc = BrameNix.Converts.ToDbl(.Cells(rIdx, Col_BocXepXuongDM).Value, 0)

                            ' Every record carries the shared labour rate from the header cell,
                            ' and _FillDataRow writes it back from the main row's record.
                            cuocoj.LuongNhanCong = BrameNix.Converts.ToDbl(.Cells(2, Col_BocXepXuongTT).Value, 0)


                            If "" <> MSVT Then
                                ' STT saves the sheet row index here, not the running number shown
                                ' in the sheet.
                                cuocoj.STT = rIdx
                                TenVT = BrameNix.Converts.ToStr(.Cells(rIdx, Col_TenVT).Value, "").Trim
                                DVTinh = BrameNix.Converts.ToStr(.Cells(rIdx, Col_DVTinh).Value, "").Trim
                                ' curkey stays set after a main row, so every following row
                                ' without a code becomes its leg until the next main row. A leg
                                ' above all main rows gets an empty ParentKey.
                                curkey = MSVT & BrameNix.ConstDefinition.sp_iDataRow & TenVT & BrameNix.ConstDefinition.sp_iDataRow & DVTinh
                                cuocoj.ParentKey = ""
                                cuocoj.CurrentKey = curkey
                                cuocoj.DonVi = DVTinh
                                ' The formula texts are saved as they stand, with their row
                                ' references.
                                cuocoj.GiaCuoc = BrameNix.Converts.ToStr(.Cells(rIdx, Col_GiaCuoc).Formula, "").Trim
                                cuocoj.TTChiPhiCothue = BrameNix.Converts.ToStr(.Cells(rIdx, Col_ThanhTienCoThue).Formula, "").Trim
                                cuocoj.GiaVCDieuChinh = BrameNix.Converts.ToStr(.Cells(rIdx, Col_ThanhTienDieuChinhCoThue).Formula, "").Trim
                                cuocoj.GiaVCTruocThue = BrameNix.Converts.ToStr(.Cells(rIdx, Col_ThanhTienSauThue).Formula, "").Trim

                                AppMain.CurentHM.DataCuocTT10.Add(cuocoj)
                            Else

                                cuocoj.STT = rIdx
                                cuocoj.ParentKey = curkey
                                cuocoj.CurrentKey = ""

                                cuocoj.DonVi = DVTinh
                                AppMain.CurentHM.DataCuocTT10.Add(cuocoj)

                            End If
                        End If

                    Next

                End With

            End If
        End If
    End Sub
    ''' <summary>
    ''' Fills NhomHang once from column G of CauHinh over the rows of the named range nhomHang,
    ''' leaving out empty cells.
    ''' </summary>
    Public Overrides Sub InitNhomHang(WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
        If (NhomHang Is Nothing Or NhomHang.Count = 0) Then
            With WBV.ActiveWorkbook
                Dim wsheet = .Worksheets("CauHinh")
                Dim nhomHangsRange = .Names("nhomHang").RefersToRange
                Dim topIndex As Integer = nhomHangsRange.Row
                Dim RowCount As Integer = nhomHangsRange.RowCount
                Dim bottomIndex As Integer = topIndex + RowCount
                ' The loop runs over zero-based top + 1 to top + RowCount, but the one-based A1
                ' address turns that into zero-based top to top + RowCount − 1, which is exactly
                ' the rows of the named range.
                For RowIndex As Integer = topIndex + 1 To bottomIndex
                    If (wsheet.Cells(String.Format("{0}{1}", "G", RowIndex)).Value IsNot Nothing) Then
                        NhomHang.Add(wsheet.Cells(String.Format("{0}{1}", "G", RowIndex)).Value)
                    End If

                Next
                wsheet = Nothing
            End With
        End If
    End Sub

    ''' <summary>
    ''' Fills LoaiDuong2s once from ten columns of CauHinh, starting at the column ABCHex gives for
    ''' 1. Sheet row 1 holds the road-type names used as keys, and row 2 holds their coefficients.
    ''' </summary>
    Public Overrides Sub InitLoaiDuong(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
        If (LoaiDuong2s Is Nothing Or LoaiDuong2s.Count = 0) Then
            With WBV.ActiveWorkbook
                Dim wsheet = .Worksheets("CauHinh")
                For i = 0 To 9
                    If (wsheet.Cells(String.Format("{0}{1}", mMath.ABCHex(i + 1), 1)).Value IsNot Nothing) Then
                        LoaiDuong2s.Add(wsheet.Cells(String.Format("{0}{1}", mMath.ABCHex(i + 1), 1)).Value, wsheet.Cells(String.Format("{0}{1}", mMath.ABCHex(i + 1), 2)).Value)
                    End If
                Next
                wsheet = Nothing
            End With
        End If
    End Sub
    ''' <summary>
    ''' Writes every value stored by RangeChanged back to its CauHinh address, first the prices and
    ''' then both rate tables. It then builds DonGiaVanChuyen from the restored cells.
    ''' </summary>
    Public Overrides Sub InitDonGiaVanChuyen(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
        With WBV.ActiveWorkbook
            Dim wsheet = .Worksheets("CauHinh")

            Dim enu As IDictionaryEnumerator = AppMain.CurentHM.DonGiaVanChuyenTT10.GetEnumerator
            Dim jObj As Object
            While enu.MoveNext
                jObj = enu.Current
                wsheet.Cells(jObj.key).Value = jObj.value

            End While
            Dim enu_1 As IDictionaryEnumerator = AppMain.CurentHM.GiaNhanCongLaiXeTT10.GetEnumerator
            While enu_1.MoveNext
                jObj = enu_1.Current
                wsheet.Cells(jObj.key).Value = jObj.value

            End While
            Dim enu_2 As IDictionaryEnumerator = AppMain.CurentHM.GiaNhienLieuLaiXeTT10.GetEnumerator
            While enu_2.MoveNext
                jObj = enu_2.Current
                wsheet.Cells(jObj.key).Value = jObj.value

            End While
            wsheet = Nothing
        End With
        readDonGiaVanChuyen(WBV)
    End Sub
    ''' <summary>
    ''' Builds the vehicle-to-price table only when it is Nothing or empty. RangeChanged clears it
    ''' so that an edit takes effect. Sheet rows 7 to 19 are read, column C as the vehicle and
    ''' column D as its price, and rows with an empty C are left out.
    ''' </summary>
    Public Overrides Sub readDonGiaVanChuyen(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
        If (DonGiaVanChuyen Is Nothing OrElse DonGiaVanChuyen.Count = 0) Then
            DonGiaVanChuyen = New Hashtable
            With WBV.ActiveWorkbook
                Dim wsheet = .Worksheets("CauHinh")
                For RowIndex As Integer = 7 To 19
                    If (wsheet.Cells(String.Format("{0}{1}", "C", RowIndex)).Value IsNot Nothing) Then
                        DonGiaVanChuyen.Add(wsheet.Cells(String.Format("C{0}", RowIndex)).Value, wsheet.Cells(String.Format("D{0}", RowIndex)).Value)
                    End If
                Next
                wsheet = Nothing
            End With
        End If

    End Sub

    ''' <summary>
    ''' Copies a saved route onto the selected main row; a row without a code is rejected. The
    ''' row's own legs take the saved legs, each further leg is inserted below the one before it,
    ''' which keeps the saved order, and its legs past the saved ones go. GetCurData then saves the
    ''' result.
    ''' </summary>
    Public Overrides Sub CopyCungDuong(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, SelectedRowIndex As Integer, key As String)
        With WBV.ActiveWorksheet
            If (String.IsNullOrEmpty(.Cells(SelectedRowIndex, Col_MSVT).Value)) Then
                MsgBox("Xin hãy chọn dòng vật liệu chính.")
                Exit Sub
            End If
            If (AppMain.CurentHM.DataCuocTT10 IsNot Nothing AndAlso AppMain.CurentHM.DataCuocTT10.Count > 0) Then
                ' Contains is a substring test, so a key that is part of a longer key also
                ' matches. Only the first match supplies the main row's values.
                Dim lst = AppMain.CurentHM.DataCuocTT10.FindAll(Function(x As CuocUser) x.CurrentKey.Contains(key))
                If lst IsNot Nothing AndAlso lst.Count > 0 Then

                    .Cells(SelectedRowIndex, Col_CuLyTraCuoc).Value = lst(0).CuLy
                    .Cells(SelectedRowIndex, Col_VC1_LoaiDuong).Value = lst(0).LoaiDuong
                End If

                lst = AppMain.CurentHM.DataCuocTT10.FindAll(Function(x As CuocUser) x.ParentKey.Contains(key))
                If lst IsNot Nothing AndAlso lst.Count > 0 Then
                    ' The selected row's own legs are overwritten in place, and a leg row is inserted
                    ' for each saved leg past them.
                    Dim curkey = BrameNix.Converts.ToStr(.Cells(SelectedRowIndex, Col_MSVT).Value, "").Trim.ToUpper & BrameNix.ConstDefinition.sp_iDataRow & .Cells(SelectedRowIndex, Col_TenVT).Value.Trim & BrameNix.ConstDefinition.sp_iDataRow & .Cells(SelectedRowIndex, Col_DVTinh).Value.Trim
                    ' The selected row's legs as last saved by GetCurData. Their count decides how
                    ' many rows are reused, inserted or deleted.
                    Dim lstChange = AppMain.CurentHM.DataCuocTT10.FindAll(Function(x As CuocUser) x.ParentKey.Contains(curkey))
                    For idx = 0 To lst.Count - 1
                        ' Saved legs beyond the selected row's own get a new row directly under
                        ' the previous leg.
                        If (idx >= lstChange.Count) Then .Range(SelectedRowIndex + idx + 1, 0).EntireRow.Insert(SpreadsheetGear.InsertShiftDirection.Down)
                        ' When the main row's bottom border has color index 0, the leg rows are
                        ' drawn with dash-dot borders: a hairline under the leg, a thin line under
                        ' the next row, and thin inside verticals on columns 0 to 38.
                        If (.Cells(SelectedRowIndex, 0).Borders(SpreadsheetGear.BordersIndex.EdgeBottom).ColorIndex = 0) Then
                            With .Range(String.Format("A{0}:AM{0}", SelectedRowIndex + idx + 1)).Borders(SpreadsheetGear.BordersIndex.EdgeBottom)
                                .LineStyle = SpreadsheetGear.LineStyle.DashDot
                                .Color = System.Drawing.Color.Black
                                .Weight = SpreadsheetGear.BorderWeight.Hairline
                            End With
                            With .Range(String.Format("A{0}:AM{0}", SelectedRowIndex + idx + 2)).Borders(SpreadsheetGear.BordersIndex.EdgeBottom)
                                .LineStyle = SpreadsheetGear.LineStyle.DashDot
                                .Color = System.Drawing.Color.Black
                                .Weight = SpreadsheetGear.BorderWeight.Thin
                            End With

                            For j = 0 To 38
                                With .Range(SelectedRowIndex + idx + 1, j).Borders(SpreadsheetGear.BordersIndex.InsideVertical)
                                    .LineStyle = SpreadsheetGear.LineStyle.DashDot
                                    .Color = System.Drawing.Color.Black
                                    .Weight = SpreadsheetGear.BorderWeight.Thin
                                End With
                            Next
                        End If

                        .Cells(SelectedRowIndex + idx + 1, Col_CuLyTraCuoc).Value = lst(idx).CuLy
                        .Cells(SelectedRowIndex + idx + 1, Col_VC1_LoaiDuong).Value = lst(idx).LoaiDuong
                    Next
                    ' Its own legs past the saved route's count go.
                    For idx = lst.Count To lstChange.Count - 1
                        ' Each delete shifts the next leg up into the same index. Example: 3 own
                        ' legs and 1 saved leg delete the row at SelectedRowIndex + 2 twice.
                        DeleteRow(WBV, SelectedRowIndex + lst.Count + 1)
                    Next
                End If
            End If

            ' Saves the copied route back into DataCuocTT10.
            GetCurData(WBV)
        End With
    End Sub
    ''' <summary>
    ''' Copies routes from work item hmIndex onto matching main rows. This item's own leg rows are
    ''' overwritten in place; a leg row is inserted for each source leg past them, and those past
    ''' the source's count are deleted.
    ''' </summary>
    Public Overrides Sub CopyCungDuongHM(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, hmIndex As Integer)
        With WBV.ActiveWorksheet
            Dim Lr As Integer = .UsedRange.Row + .UsedRange.RowCount
            Dim MSVT As String
            If Lr < 1 Then Exit Sub
            Dim rIdx As Integer = 1
            ' Do While rather than For, because inserts and deletes change Lr during the loop. Leg
            ' rows reached afterwards have no code and are passed over.
            Do While rIdx <= Lr
                MSVT = BrameNix.Converts.ToStr(.Cells(rIdx, Col_MSVT).Value, "").Trim.ToUpper
                If Not String.IsNullOrEmpty(MSVT) Then
                    If AppMain.DA.CongTrinh.HangMucs(hmIndex).DataCuocTT10 IsNot Nothing AndAlso AppMain.DA.CongTrinh.HangMucs(hmIndex).DataCuocTT10.Count > 0 Then
                        Dim key = MSVT & BrameNix.ConstDefinition.sp_iDataRow & .Cells(rIdx, Col_TenVT).Value.Trim & BrameNix.ConstDefinition.sp_iDataRow & .Cells(rIdx, Col_DVTinh).Value.Trim
                        ' The source item's main record for the same key supplies the main row's
                        ' distance and road type.
                        Dim lst = AppMain.DA.CongTrinh.HangMucs(hmIndex).DataCuocTT10.FindAll(Function(x As CuocUser) x.CurrentKey.Contains(key))
                        If lst IsNot Nothing AndAlso lst.Count > 0 Then
                            .Cells(rIdx, Col_CuLyTraCuoc).Value = lst(0).CuLy
                            .Cells(rIdx, Col_VC1_LoaiDuong).Value = lst(0).LoaiDuong
                            lst = AppMain.DA.CongTrinh.HangMucs(hmIndex).DataCuocTT10.FindAll(Function(x As CuocUser) x.ParentKey.Contains(key))
                            If lst IsNot Nothing AndAlso lst.Count > 0 Then
                                ' Legs of this row as this item last saved them. Their count
                                ' decides how many rows are reused, inserted or deleted.
                                Dim lstChange = AppMain.CurentHM.DataCuocTT10.FindAll(Function(x As CuocUser) x.ParentKey.Contains(key))
                                For idx = 0 To lst.Count - 1
                                    If (lstChange Is Nothing OrElse idx >= lstChange.Count) Then
                                        .Range(rIdx + idx + 1, 0).EntireRow.Insert(SpreadsheetGear.InsertShiftDirection.Down)
                                        ' Each inserted row moves the end of the used area down by
                                        ' one.
                                        Lr += 1
                                    End If
                                    If (.Cells(rIdx, 0).Borders(SpreadsheetGear.BordersIndex.EdgeBottom).ColorIndex = 0) Then
                                        With .Range(String.Format("A{0}:AM{0}", rIdx + idx + 1)).Borders(SpreadsheetGear.BordersIndex.EdgeBottom)
                                            .LineStyle = SpreadsheetGear.LineStyle.DashDot
                                            .Color = System.Drawing.Color.Black
                                            .Weight = SpreadsheetGear.BorderWeight.Hairline
                                        End With
                                        With .Range(String.Format("A{0}:AM{0}", rIdx + idx + 2)).Borders(SpreadsheetGear.BordersIndex.EdgeBottom)
                                            .LineStyle = SpreadsheetGear.LineStyle.DashDot
                                            .Color = System.Drawing.Color.Black
                                            .Weight = SpreadsheetGear.BorderWeight.Thin
                                        End With

                                        For j = 0 To 38
                                            With .Range(rIdx + idx + 1, j).Borders(SpreadsheetGear.BordersIndex.InsideVertical)
                                                .LineStyle = SpreadsheetGear.LineStyle.DashDot
                                                .Color = System.Drawing.Color.Black
                                                .Weight = SpreadsheetGear.BorderWeight.Thin
                                            End With
                                        Next
                                    End If

                                    .Cells(rIdx + idx + 1, Col_CuLyTraCuoc).Value = lst(idx).CuLy
                                    .Cells(rIdx + idx + 1, Col_VC1_LoaiDuong).Value = lst(idx).LoaiDuong
                                Next
                                ' This item's own leg rows past the source's count go.
                                For idx = lst.Count To lstChange.Count - 1
                                    ' Each delete moves the next surplus leg up into the same
                                    ' index and shortens the used area by one.
                                    DeleteRow(WBV, rIdx + lst.Count + 1)
                                    Lr -= 1
                                Next
                            End If
                        End If

                    End If
                End If
                rIdx += 1
            Loop

            ' Saves the updated rows back into DataCuocTT10.
            GetCurData(WBV)
        End With
    End Sub

    ''' <summary>
    ''' Removes a row. Before that, its references are taken out of the distance-sum and cost
    ''' formulas of the nearest main row at or above it, searching up to zero-based row 5. A bottom
    ''' border is then drawn again where needed, and the saved list is rebuilt.
    ''' </summary>
    Public Overrides Sub DeleteRow(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, SelectedRowIndex As Integer)
        Dim dgRowindex As Integer = 0
        Dim dataRowIndex As Integer = 5
        For rowIndex = SelectedRowIndex To dataRowIndex Step -1
            If Not WBV.ActiveWorksheet.Cells(rowIndex, Col_MSVT).Value Is Nothing AndAlso WBV.ActiveWorksheet.Cells(rowIndex, Col_MSVT).Value.ToString <> "" Then
                dgRowindex = rowIndex
                Dim frml = WBV.ActiveWorksheet.Cells(dgRowindex, Col_TongCuLyTraCuoc).Formula
                ' Only the reference form the formulas use is removed. Example: deleting
                ' zero-based row 11 turns "=L13+L12+L11" into "=L13+L11" by removing "L12+",
                ' taking the column letter as an example only. For the cost formula, "+" followed
                ' by the cell is removed.
                frml = frml.Replace(String.Format("{0}{1}+", mMath.ABCHex(Col_CuLyTraCuoc), SelectedRowIndex + 1), "")
                WBV.ActiveWorksheet.Cells(dgRowindex, Col_TongCuLyTraCuoc).Formula = frml
                frml = WBV.ActiveWorksheet.Cells(dgRowindex, Col_ThanhTienCoThue).Formula
                frml = frml.Replace(String.Format("+{0}{1}", mMath.ABCHex(Col_ThanhTienCoThue), SelectedRowIndex + 1), "")
                WBV.ActiveWorksheet.Cells(dgRowindex, Col_ThanhTienCoThue).Formula = frml
                Exit For
            End If
        Next
        ' The row is deleted only after both formulas have been edited, while the reference text
        ' still matches the old row number.
        WBV.ActiveWorksheet.Range(SelectedRowIndex, 0).EntireRow.Delete()
        ' If the row now above has a bottom border with color index 0, the row that moved up into
        ' the deleted index gets a thin dash-dot bottom border.
        If (WBV.ActiveWorksheet.Cells(SelectedRowIndex - 1, 0).Borders(SpreadsheetGear.BordersIndex.EdgeBottom).ColorIndex = 0) Then
            With WBV.ActiveWorksheet.Range(String.Format("A{0}:AM{0}", SelectedRowIndex)).Borders(SpreadsheetGear.BordersIndex.EdgeBottom)
                .LineStyle = SpreadsheetGear.LineStyle.DashDot
                .Color = System.Drawing.Color.Black
                .Weight = SpreadsheetGear.BorderWeight.Thin
            End With
        End If

        ' Rebuilds DataCuocTT10 from the sheet without the deleted row.
        GetCurData(WBV)
    End Sub

    ''' <summary>
    ''' Fills LoaiHinhVanChuyens once from the rows of the named range LoaiHinhVC, using the same
    ''' one-based row arithmetic as InitNhomHang. Column B holds the vehicle type, C to E the three
    ''' tier norms, and F the work groups matched by GetDinhMucMay.
    ''' </summary>
    Public Overrides Sub InitLoaiHinhVanChuyen(WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
        If (LoaiHinhVanChuyens Is Nothing Or LoaiHinhVanChuyens.Count = 0) Then
            Dim Culture = WBV.ActiveWorkbookSet.Culture
            With WBV.ActiveWorkbook
                Dim wsheet = .Worksheets("CauHinh")

                Dim nhomHangsRange = .Names("LoaiHinhVC").RefersToRange
                Dim topIndex = nhomHangsRange.Row
                Dim RowCount As Integer = nhomHangsRange.RowCount
                Dim bottomIndex As Integer = topIndex + RowCount
                For RowIndex As Integer = topIndex + 1 To bottomIndex
                    If (wsheet.Cells(String.Format("{0}{1}", "B", RowIndex)).Value IsNot Nothing) Then
                        Dim lh As New LoaiHinhVanChuyen
                        lh.TenLoaiHinh = wsheet.Cells(String.Format("{0}{1}", "B", RowIndex)).Value
                        Dim oj As Object = wsheet.Cells(String.Format("{0}{1}", "C", RowIndex)).Value
                        ' A norm stored as text in comma-decimal form is turned into dot-decimal
                        ' form before conversion. For example, "1.234,5" becomes "1234.5". Numeric
                        ' cells pass through unchanged.
                        If (TypeOf oj Is String) Then
                            oj = Replace(oj, ".", "")
                            oj = Replace(oj, ",", ".")
                        End If

                        lh.CuLy1 = BrameNix.Converts.ToDbl(oj, 0)

                        oj = wsheet.Cells(String.Format("{0}{1}", "D", RowIndex)).Value
                        If (TypeOf oj Is String) Then
                            oj = Replace(oj, ".", "")
                            oj = Replace(oj, ",", ".")
                        End If
                        lh.CuLy2 = BrameNix.Converts.ToDbl(oj, 0)
                        oj = wsheet.Cells(String.Format("{0}{1}", "E", RowIndex)).Value
                        If (TypeOf oj Is String) Then
                            oj = Replace(oj, ".", "")
                            oj = Replace(oj, ",", ".")
                        End If
                        lh.CuLy3 = BrameNix.Converts.ToDbl(oj, 0)
                        lh.CongTac = wsheet.Cells(String.Format("{0}{1}", "F", RowIndex)).Value
                        LoaiHinhVanChuyens.Add(lh)
                    End If
                Next
                wsheet = Nothing
            End With
        End If
    End Sub
    Public Overrides Sub HiddenCol(address As String)
        ' Remembers the address so that FillData hides the column again and BindMenuItem lists it.
        AppMain.CurentHM.HiddenColTT10.Add(address)

    End Sub
    Public Overrides Sub ShowCol(address As String)
        ' Removes the address so the column is no longer hidden by the next FillData.
        AppMain.CurentHM.HiddenColTT10.Remove(address)
    End Sub

    ''' <summary>
    ''' Enables the menu only when columns are hidden, and adds one item per hidden address. Items
    ''' are added without clearing those already present.
    ''' </summary>
    Public Overrides Sub BindMenuItem(menuItem As System.Windows.Forms.ToolStripMenuItem)
        If (AppMain.CurentHM.HiddenColTT10 IsNot Nothing AndAlso AppMain.CurentHM.HiddenColTT10.Count > 0) Then
            menuItem.Enabled = True

            For Each addr In AppMain.CurentHM.HiddenColTT10
                ' The item shows the text between the first and second "$" of the address, and its
                ' Tag keeps the full address.
                Dim t = addr.Split("$"c)
                Dim subItem = menuItem.DropDownItems.Add(t(1))
                subItem.Tag = addr
            Next
        Else
            menuItem.Enabled = False
        End If
    End Sub

#End Region
End Class
