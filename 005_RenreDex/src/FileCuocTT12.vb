' Builds and maintains a freight-cost worksheet in a SpreadsheetGear workbook view, subclassing
' FileCuocOto with its own zero-based column layout. FillData clears the sheet and writes one row
' per distinct material from CurentHM.CTVT, each followed by any saved transport legs from
' CurentHM.DataCuocTT10. Every row gets formulas that split its distance into four bands, price
' each band and total the cost. GetCurData reads the rows back into DataCuocTT10, keying material
' rows by code, name and unit and leg rows by their material's key, and FillData, CopyCungDuong
' and CopyCungDuongHM search for those same keys. RangeChanged reacts to edits by refreshing
' norms, prices, road coefficients and leg formulas, while the isFilling flag makes GetCurData and
' part of RangeChanged stand aside during FillData.
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports System.Drawing
Imports BrameNix

''' <summary>
''' State that must survive a rebuild of the sheet lives on CurentHM: DataCuocTT10 holds the row
''' data, HiddenColTT10 the hidden column addresses, and DonGiaVanChuyenTT10, GiaNhanCongLaiXeTT10
''' and GiaNhienLieuLaiXeTT10 the CauHinh cell edits that InitDonGiaVanChuyen writes back.
''' </summary>
Public Class FileCuocTT12
    Inherits FileCuocOto


    ''' <summary>
    ''' Backing store for isCellEndEdit. Within this class it is only ever set, to False, at the
    ''' start of GetCurData.
    ''' </summary>
    Private _isCellEndEdit As Boolean
    ''' <summary>
    ''' True only while FillData runs, and cleared in its Finally block. While it is set, GetCurData
    ''' returns at once so the half-built sheet is never read into DataCuocTT10. RangeChanged also
    ''' skips its last branch, the whole-row handler, so the leg formulas FillData writes are not
    ''' rewritten.
    ''' </summary>
    Private isFilling As Boolean

    ''' <summary>
    ''' Plain read/write over _isCellEndEdit; because it overrides the base property, base-class
    ''' calls reach this field.
    ''' </summary>
    Public Overloads Overrides Property isCellEndEdit() As Boolean
        Get
            Return _isCellEndEdit
        End Get
        Set(ByVal value As Boolean)
            _isCellEndEdit = value
        End Set
    End Property

#Region "Col Index"

    ''' <summary>
    ''' Every Col_ property returns a fixed zero-based column index used with Cells(row, col), and
    ''' formulas turn the same indexes into column letters through ABCHex. Changing a number here
    ''' therefore moves both written values and formula references together. Fixed addresses written
    ''' as text elsewhere, such as A6:AL6, J6:J200, A:AM or the 0 to 38 border loops, do not follow.
    ''' </summary>
    Public Overrides ReadOnly Property Col_KLDonVi As Integer
        Get
            Return 4
        End Get
    End Property

    Public Overrides ReadOnly Property Col_QuyDoi() As Integer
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

    Public Overrides ReadOnly Property Col_PhuongTien() As Integer
        Get
            Return 9
        End Get
    End Property

    ''' <summary>
    ''' On a material row this column holds a formula that sums the distance cells of that row and
    ''' its legs. _FillDataRow starts it as a reference to the row's own distance, RangeChanged
    ''' widens it when a leg distance is edited, and DeleteRow cuts terms out of it.
    ''' </summary>
    Public Overrides ReadOnly Property Col_TongCuLyTraCuoc() As Integer
        Get
            Return 10
        End Get
    End Property

    Public Overrides ReadOnly Property Col_CuLyTraCuoc() As Integer
        Get
            Return 11
        End Get
    End Property

    ''' <summary>
    ''' The four band columns VC1_CuLy to VC1_CuLy3 pair by position with DinhMucCaMay to
    ''' DinhMucCaMay3 and GiaCuoc to GiaCuoc3. The length in band k is multiplied by price k, and
    ''' price k is built from norm k.
    ''' </summary>
    Public Overrides ReadOnly Property Col_VC1_CuLy() As Integer
        Get
            Return 12
        End Get
    End Property


    Public Overrides ReadOnly Property Col_VC1_CuLy1() As Integer
        Get
            Return 13
        End Get
    End Property
    Public Overrides ReadOnly Property Col_VC1_CuLy2() As Integer
        Get
            Return 14
        End Get
    End Property

    Public Overrides ReadOnly Property Col_VC1_CuLy3() As Integer
        Get
            Return 15
        End Get
    End Property

    Public Overrides ReadOnly Property Col_VC1_LoaiDuong() As Integer
        Get
            Return 16
        End Get
    End Property

    ''' <summary>
    ''' Holds the coefficient that RangeChanged looks up in LoaiDuong2s for the row's road type, or
    ''' 1 when the type is not found. Every GiaCuoc formula multiplies by it.
    ''' </summary>
    Public Overrides ReadOnly Property Col_HSPhuongTien() As Integer
        Get
            Return 17
        End Get
    End Property

    Public Overrides ReadOnly Property Col_VC1_DonGiaCuoc() As Integer
        Get
            Return 18
        End Get
    End Property
    Public Overrides ReadOnly Property Col_VC1_ThanhTienCuoc() As Integer
        Get
            Return 19
        End Get
    End Property

    Public Overrides ReadOnly Property Col_VC2_CuLyTraCuoc() As Integer
        Get
            Return 20
        End Get
    End Property
    Public Overrides ReadOnly Property Col_VC2_CuLy() As Integer
        Get
            Return 21
        End Get
    End Property

    Public Overrides ReadOnly Property Col_VC2_LoaiDuong() As Integer
        Get
            Return 22
        End Get
    End Property
    ''' <summary>
    ''' These four columns receive the numbers GetDinhMucMay finds for the row's vehicle and goods
    ''' group, and the price formulas read them.
    ''' </summary>
    Public Overrides ReadOnly Property Col_DinhMucCaMay() As Integer
        Get
            Return 23
        End Get
    End Property
    Public Overrides ReadOnly Property Col_DinhMucCaMay1() As Integer
        Get
            Return 24
        End Get
    End Property
    Public Overrides ReadOnly Property Col_DinhMucCaMay2() As Integer
        Get
            Return 25
        End Get
    End Property
    Public Overrides ReadOnly Property Col_DinhMucCaMay3() As Integer
        Get
            Return 26
        End Get
    End Property

    ''' <summary>
    ''' RangeChanged fills this column from the DonGiaVanChuyen table by vehicle name, and each
    ''' GiaCuoc formula on the row multiplies by it.
    ''' </summary>
    Public Overrides ReadOnly Property Col_DonGiaCaMay() As Integer
        Get
            Return 27
        End Get
    End Property
    Public Overrides ReadOnly Property Col_GiaCuoc() As Integer
        Get
            Return 28
        End Get
    End Property

    Public Overrides ReadOnly Property Col_GiaCuoc1() As Integer
        Get
            Return 29
        End Get
    End Property

    Public Overrides ReadOnly Property Col_GiaCuoc2() As Integer
        Get
            Return 30
        End Get
    End Property

    Public Overrides ReadOnly Property Col_GiaCuoc3() As Integer
        Get
            Return 31
        End Get
    End Property

    ''' <summary>
    ''' The DM columns hold list choices from the BocLen and BocXuong lists. The TT columns hold
    ''' ROUND formulas that multiply those choices by the cell in A1 row 3 of the BocXepXuongTT
    ''' column, where _FillDataRow stores the saved LuongNhanCong.
    ''' </summary>
    Public Overrides ReadOnly Property Col_BocXepLenDM() As Integer
        Get
            Return 32
        End Get
    End Property
    Public Overrides ReadOnly Property Col_BocXepLenTT() As Integer
        Get
            Return 33
        End Get
    End Property
    Public Overrides ReadOnly Property Col_BocXepXuongDM() As Integer
        Get
            Return 34
        End Get
    End Property
    Public Overrides ReadOnly Property Col_BocXepXuongTT() As Integer
        Get
            Return 35
        End Get
    End Property
    Public Overrides ReadOnly Property Col_CuocThem() As Integer
        Get
            Return 36
        End Get
    End Property
    ''' <summary>
    ''' On a material row this formula is the row's own band total followed by one "+reference" per
    ''' leg row. FillData and RangeChanged append those references, and DeleteRow removes them by
    ''' text replacement.
    ''' </summary>
    Public Overrides ReadOnly Property Col_ThanhTienCoThue() As Integer
        Get
            Return 37
        End Get
    End Property
    Public Overrides ReadOnly Property Col_HeSoDieuChinh() As Integer
        Get
            Return 38
        End Get
    End Property
    Public Overrides ReadOnly Property Col_ThanhTienDieuChinhCoThue() As Integer
        Get
            Return 39
        End Get
    End Property
    ''' <summary>
    ''' On material rows this holds the adjusted amount divided by the QuyDoi divisor plus both
    ''' handling amounts. Leg rows never get this formula.
    ''' </summary>
    Public Overrides ReadOnly Property Col_ThanhTienSauThue() As Integer
        Get
            Return 40
        End Get
    End Property
#End Region


#Region "Overrideable Methods"
    ''' <summary>
    ''' Rebuilds the sheet from scratch. It hides the saved columns, clears old rows and writes the
    ''' headers. Then, for each distinct material, it writes a material row through _FillDataRow and
    ''' one row per saved leg. Leg formulas reference their material row, and the material row's
    ''' ThanhTienCoThue is extended to add every leg's amount.
    ''' </summary>
    Public Overrides Sub FillData(ByVal WBV As WorkbookView)

        ' Set before the first sheet write so that events raised by these writes are ignored by
        ' GetCurData and by RangeChanged's whole-row branch. The Finally block clears it even when
        ' a write throws.
        Me.isFilling = True
        Try

            ' Each saved entry is an address string that Range() accepts, and hiding its entire
            ' column restores the layout the user chose through HiddenCol.
            If Not CurentHM.HiddenColTT10 Is Nothing _
                AndAlso Not CurentHM.HiddenColTT10.Count = 0 Then
                For Each colName As String In CurentHM.HiddenColTT10
                    WBV.ActiveWorksheet.Range(colName).EntireColumn.Hidden = True
                Next
            End If

            ' Zero-based row 5 is A1 row 6, the first data row. FromRowIndex always names the next
            ' row to write: _FillDataRow advances it by one through its ByRef parameter, and the
            ' leg loop advances it once per leg.
            Dim FromRowIndex As Integer = 5
            Dim sParam As Object

            ' The work item's SapXepTheoTenVT property, read as a boolean with False as fallback,
            ' decides whether the sort starts with the name or with the code. Either way code,
            ' name and unit lead the sort, so rows sharing one key come out next to each other.
            If Converts.ToBool(CurentHM.getProperties.Item("SapXepTheoTenVT", False.ToString, True), False) = True Then
                sParam = "TenVT, MSVT, DVTinh, GiaGoc, GiaTB"
            Else
                sParam = "MSVT, TenVT, DVTinh, GiaGoc, GiaTB"
            End If

            ' Keeps only rows whose LoaiHP is VL or V, whose MSVT is not ZV999 and whose VTGroup
            ' is not TT, ordered by sParam.
            Dim drsVT() As DataRow = CurentHM.CTVT.Data.Select("(LoaiHP='VL' OR LoaiHP='V')AND(MSVT<>'ZV999')AND(VTGroup<>'TT')", sParam)
            Dim ws As IWorksheet = WBV.ActiveWorksheet

            Dim LastRow As Integer

            ' UsedRange.Row is zero-based, so Row + RowCount is one past the last used zero-based
            ' row. With the +1 below, it becomes an A1 row number one beyond the old data, so the
            ' clear ranges reach every old row.
            LastRow = ws.UsedRange.Row + ws.UsedRange.RowCount

            ' From A1 row 6 down, comments, contents and outline are removed but formatting stays.
            With ws.Range("A" & FromRowIndex + 1 & ":AQ" & LastRow + 1)
                .ClearComments()
                .ClearContents()
                .ClearOutline()
            End With
            ' From A1 row 8 down, everything is cleared, formats included, so A1 rows 6 and 7 are
            ' the only data rows that keep their formatting.
            With ws.Range("A" & FromRowIndex + 3 & ":AQ" & LastRow + 1)
                .Clear()
                .ClearFormats()
            End With

            ' Restores the black bottom edge under the first data row, A6 to AL6, which the
            ' clearing may have removed.
            ws.Range("A6:AL6").Borders(BordersIndex.EdgeBottom).Color = Color.Black

            ' The header prefixes are joined with the project name and the work item name.
            ws.Cells("A2").Value = BeginCTHeader & MyCT.TenCT
            ws.Cells("A3").Value = BeginHMHeader & CurentHM.TenHM


            ' When no material rows match, the sheet stays cleared and only the headers are
            ' written.
            If drsVT IsNot Nothing AndAlso drsVT.Length > 0 Then
                Dim tempMSVTTenVT As String = ""
                Dim CurSTT As Integer = 1
                For i As Integer = 0 To drsVT.Length - 1


                    ' Uses the same layout as GetCurData's CurrentKey and _FillDataRow's
                    ' HienTrangKey: upper-cased code, trimmed name and trimmed unit joined by
                    ' ConstDefinition.sp_iDataRow. A change to one of these builders has to be
                    ' made in all of them, or saved legs stop matching their materials.
                    Dim MSVTTenVT As String = drsVT(i)("MSVT").ToString.ToUpper & ConstDefinition.sp_iDataRow & _
                                            drsVT(i)("TenVT").Trim & ConstDefinition.sp_iDataRow & _
                                            drsVT(i)("DVTinh").Trim

                    ' Only a new key writes a material row. A data row whose key equals the
                    ' previous one is skipped together with its legs, which were already written
                    ' for the first occurrence.
                    If Not MSVTTenVT = tempMSVTTenVT Then
                        Dim prevRowIndex As Integer = FromRowIndex
                        ' An empty row is inserted just below the row about to be written, so each
                        ' written row pushes the content below it down instead of overwriting it.
                        ws.Range.Rows("A" & FromRowIndex + 2).EntireRow.Insert(InsertShiftDirection.Down)
                        ' Writes the material row at FromRowIndex and returns with FromRowIndex
                        ' one higher. prevRowIndex keeps the material row for the leg formulas.
                        _FillDataRow(WBV, drsVT(i), CurSTT, FromRowIndex)
                        CurSTT = CurSTT + 1
                        tempMSVTTenVT = MSVTTenVT

                        'Add chi tiết;
                        If CurentHM.DataCuocTT10 IsNot Nothing AndAlso _
                            CurentHM.DataCuocTT10.Count > 0 Then

                            ' Legs belong to this material when their ParentKey contains the key
                            ' as a substring. FindAll keeps list order, and GetCurData builds the
                            ' list top to bottom, so legs come back in their sheet order.
                            Dim lstCT As List(Of CuocUser) = CurentHM.DataCuocTT10.FindAll(Function(x) x.ParentKey.Contains(MSVTTenVT))
                            If lstCT IsNot Nothing AndAlso lstCT.Count > 0 Then
                                Dim ws1 As IWorksheet = WBV.ActiveWorksheet
                                ' Starts from the material row's own amount formula, which
                                ' _FillDataRow has just written; each leg then appends a reference
                                ' to its own amount.
                                Dim ThanhTienSauThueKeyString As String = ws1.Cells(prevRowIndex, Col_ThanhTienCoThue).Formula


                                For j As Integer = 0 To lstCT.Count - 1
                                    ' Same insert-below step as for the material row, once per
                                    ' leg.
                                    ws1.Range.Rows("A" & FromRowIndex + 2).EntireRow.Insert(InsertShiftDirection.Down)


                                    ' Leg price k multiplies the leg's own coefficient and unit
                                    ' price by norm k taken from the material row (prevRowIndex +
                                    ' 1 as A1), so legs share the norms of their material.
                                    ws1.Cells(FromRowIndex, Col_GiaCuoc).Formula = String.Format("={1}{0}*{2}{4}*{3}{0}", _
                                        FromRowIndex + 1, _
                                        ABCHex(Col_HSPhuongTien), ABCHex(Col_DinhMucCaMay), ABCHex(Col_DonGiaCaMay), prevRowIndex + 1)

                                    ws1.Cells(FromRowIndex, Col_GiaCuoc1).Formula = String.Format("={1}{0}*{2}{4}*{3}{0}", _
                                        FromRowIndex + 1, _
                                        ABCHex(Col_HSPhuongTien), ABCHex(Col_DinhMucCaMay1), ABCHex(Col_DonGiaCaMay), prevRowIndex + 1)

                                    ws1.Cells(FromRowIndex, Col_GiaCuoc2).Formula = String.Format("={1}{0}*{2}{4}*{3}{0}", _
                                        FromRowIndex + 1, _
                                        ABCHex(Col_HSPhuongTien), ABCHex(Col_DinhMucCaMay2), ABCHex(Col_DonGiaCaMay), prevRowIndex + 1)


                                    ws1.Cells(FromRowIndex, Col_GiaCuoc3).Formula = String.Format("={1}{0}*{2}{4}*{3}{0}", _
                                        FromRowIndex + 1, _
                                        ABCHex(Col_HSPhuongTien), ABCHex(Col_DinhMucCaMay3), ABCHex(Col_DonGiaCaMay), prevRowIndex + 1)



                                    ' Leg amount: each of the four band lengths times its band
                                    ' price, plus the leg's CuocThem.
                                    ws1.Cells(FromRowIndex, Col_ThanhTienCoThue).Formula = _
                                         String.Format("=({1}{0}*{2}{0})+({3}{0}*{4}{0})+({5}{0}*{6}{0})+({7}{0}*{8}{0})+{9}{0}", _
                                                  FromRowIndex + 1, _
                                                  ABCHex(Col_VC1_CuLy), ABCHex(Col_GiaCuoc), _
                                                  ABCHex(Col_VC1_CuLy1), ABCHex(Col_GiaCuoc1), _
                                                  ABCHex(Col_VC1_CuLy2), ABCHex(Col_GiaCuoc2), _
                                                  ABCHex(Col_VC1_CuLy3), ABCHex(Col_GiaCuoc3), _
                                                  ABCHex(Col_CuocThem))


                                    ' The adjustment factor and the quantity fields come straight
                                    ' from the saved leg.
                                    ws1.Cells(FromRowIndex, Col_HeSoDieuChinh).Value = lstCT(j).HSDieuChinh
                                    ws1.Cells(FromRowIndex, Col_KLDonVi).Value = lstCT(j).KLDonVi
                                    ws1.Cells(FromRowIndex, Col_QuyDoi).Value = lstCT(j).KLQuyDoi
                                    ws1.Cells(FromRowIndex, Col_NguonMua).Value = lstCT(j).NguonMua

                                    ' BacHang goes to the goods-group column, mirroring
                                    ' GetCurData, which reads that column back into BacHang.
                                    ws1.Cells(FromRowIndex, Col_NhomHang).Value = lstCT(j).BacHang

                                    ' The old validation is dropped and replaced by a stop-style
                                    ' list from the workbook name PhuongTiens, so only listed
                                    ' vehicles are accepted, before the saved vehicle is written.
                                    With ws1.Cells(FromRowIndex, Col_PhuongTien)
                                        .Validation.Delete()
                                        .Validation.Add(ValidationType.List, _
                                                             ValidationAlertStyle.Stop, _
                                                             ValidationOperator.Between, "=PhuongTiens", "")
                                        .Value = lstCT(j).PTVC
                                    End With


                                    ' The saved distance drives all four band formulas below.
                                    ws1.Cells(FromRowIndex, Col_CuLyTraCuoc).Value = lstCT(j).CuLy


                                    ' Band 0 for a leg is cumulative. If the distances summed from
                                    ' the material row to this row stay within 1, the whole leg
                                    ' distance goes into band 0; otherwise the band gets whatever
                                    ' part of 1 the rows above have not used. Example: a material
                                    ' distance of 0.5 and a leg of 3 give a running sum of 3.5, so
                                    ' band 0 = 1 - 0.5 = 0.5.
                                    ws1.Cells(FromRowIndex, Col_VC1_CuLy).Formula = _
                                        String.Format("=IF(SUM({2}{1}:{2}{0})<=1;{2}{0};1-SUM({3}{1}:{3}{4}))", _
                                                 FromRowIndex + 1, prevRowIndex + 1, ABCHex(Col_CuLyTraCuoc), ABCHex(Col_VC1_CuLy), FromRowIndex)

                                    ' Band 1 caps the running sum at 10 in the same way. In the
                                    ' example the sum 3.5 stays within 10, so band 1 = 3 - 0.5 =
                                    ' 2.5, and bands 2 and 3 get 0. Across both rows that is 1 in
                                    ' band 0 and 2.5 in band 1, for 3.5 in total.
                                    ws1.Cells(FromRowIndex, Col_VC1_CuLy1).Formula = _
                                       String.Format("=IF(SUM({2}{1}:{2}{0})<=10;{2}{0}-{5}{0};9-SUM({3}{1}:{3}{4}))", _
                                                FromRowIndex + 1, prevRowIndex + 1, ABCHex(Col_CuLyTraCuoc), ABCHex(Col_VC1_CuLy1), FromRowIndex, ABCHex(Col_VC1_CuLy))

                                    ' Band 2 caps the running sum at 60, with 50 in its else
                                    ' branch. Each running sum starts at the material row and ends
                                    ' at this row, while the sum of earlier bands stops one row
                                    ' above (A1 row FromRowIndex).
                                    ws1.Cells(FromRowIndex, Col_VC1_CuLy2).Formula = _
                                      String.Format("=IF(SUM({2}{1}:{2}{0})<=60;{2}{0}-{5}{0}-{3}{0};50-SUM({6}{1}:{6}{4}))", _
                                               FromRowIndex + 1, prevRowIndex + 1, ABCHex(Col_CuLyTraCuoc), ABCHex(Col_VC1_CuLy1), FromRowIndex, ABCHex(Col_VC1_CuLy), ABCHex(Col_VC1_CuLy2))

                                    ' Band 3 takes whatever distance the first three bands leave
                                    ' on this row, so the four bands always add up to the leg's
                                    ' distance.
                                    ws1.Cells(FromRowIndex, Col_VC1_CuLy3).Formula = _
                                  String.Format("={1}{0}-{2}{0}-{3}{0}-{4}{0}", _
                                          FromRowIndex + 1, _
                                           ABCHex(Col_CuLyTraCuoc), ABCHex(Col_VC1_CuLy), ABCHex(Col_VC1_CuLy1), ABCHex(Col_VC1_CuLy2))


                                    ' Attaches the road-type list with a default, which the saved
                                    ' LoaiDuong replaces on the next statement.
                                    With ws1.Cells(FromRowIndex, Col_VC1_LoaiDuong)
                                        .Validation.Delete()
                                        .Validation.Add(ValidationType.List, _
                                                             ValidationAlertStyle.Stop, _
                                                             ValidationOperator.Between, "=LoaiDuongs", "")
                                        .Value = "Loại 1"
                                    End With

                                    ws1.Cells(FromRowIndex, Col_VC1_LoaiDuong).Value = lstCT(j).LoaiDuong
                                    ' The saved HSLoaiDuong goes into the coefficient column that
                                    ' the price formulas multiply by.
                                    ws1.Cells(FromRowIndex, Col_HSPhuongTien).Value = lstCT(j).HSLoaiDuong
                                    ws1.Cells(FromRowIndex, Col_CuocThem).Value = lstCT(j).CuocCongThem


                                    ' Moves to the next row, then appends the A1 reference of the
                                    ' row just written, because after the increment FromRowIndex
                                    ' equals that row's A1 number. Example: a material at
                                    ' zero-based 5 with legs at 6 and 7 ends with its own terms
                                    ' followed by references to A1 rows 7 and 8.
                                    FromRowIndex = FromRowIndex + 1
                                    ThanhTienSauThueKeyString = ThanhTienSauThueKeyString & String.Format("+{1}{0}", FromRowIndex, ABCHex(Col_ThanhTienCoThue))
                                Next
                                ' Written once after all legs, so the material row's
                                ' ThanhTienCoThue adds its own bands and every leg amount.
                                ws1.Cells(prevRowIndex, Col_ThanhTienCoThue).Formula = ThanhTienSauThueKeyString
                                ws1 = Nothing
                            End If
                        End If
                    End If
                Next
            End If
            ' Locks column J in A1 rows 6 to 200; the flag only matters while the sheet is
            ' protected.
            ws.Range("J6:J200").Locked = True
            ws = Nothing
        Finally
            ' Runs on success or failure, so later edits are handled again and GetCurData reads
            ' the sheet.
            Me.isFilling = False
        End Try
    End Sub

    ''' <summary>
    ''' Writes one material row at RowIndex: identifiers, a default vehicle and coefficients, list
    ''' validations, and the band, price and amount formulas. It then overlays any saved values
    ''' found in DataCuocTT10 under the same key, and finally advances RowIndex by one for the
    ''' caller.
    ''' </summary>
    Private Sub _FillDataRow(ByVal WBV As WorkbookView, ByVal DR As DataRow, ByVal STT As Integer, ByRef RowIndex As Integer)
        Dim ws As IWorksheet = WBV.ActiveWorksheet
        Dim MSVTTenVT As String
        Dim TenVT As String
        Dim DVTinh As String

        ' The code is upper-cased here just as in FillData and GetCurData, so the key built below
        ' matches the saved CurrentKey.
        MSVTTenVT = Converts.ToStr(DR("MSVT"), "").Trim.ToUpper
        TenVT = Converts.ToStr(DR("TenVT"), "").Trim
        DVTinh = Converts.ToStr(DR("DVTinh"), "").Trim

        ' Defaults for a row with no saved data: this vehicle text in the vehicle column and a
        ' coefficient of 1.
        Dim PTVC As String = "Ô tô tự đổ 7T"
        Dim HSCN As Double = 1


        ' _tonvi starts at 0, the Double default, and keeps that value in the m3 branch and when
        ' TyTrong is unusable.
        Dim _tonvi As Double
        Dim _quydoi As Double = 1

        ' _tonvi is the weight per unit and _quydoi is the divisor used in ThanhTienSauThue. Tấn
        ' gives 1 and 10; kg gives 0.001 and 10000; gam or gram gives 1e-6 and 1e7. m3 sets only
        ' the divisor (10) and leaves the weight at 0.
        If DVTinh.ToLower = "tấn" Then
            _tonvi = 1
            _quydoi = 1E+1
        ElseIf DVTinh.ToLower = "kg" Then
            _tonvi = 1E-3
            _quydoi = 1E+4
        ElseIf DVTinh.ToLower = "gam" Then
            _tonvi = 1E-6
            _quydoi = 1E+7
        ElseIf DVTinh.ToLower = "gram" Then
            _tonvi = 1E-6
            _quydoi = 1E+7
        ElseIf DVTinh.ToLower = "m3" Then
            _quydoi = 1E+1
        Else
            ' Any other unit takes its weight from the material's TyTrong, with 0 when it cannot
            ' be read. Example: a TyTrong of 2.5 gives weight 2.5 and divisor 10 / 2.5 = 4. A
            ' TyTrong of 0 or less leaves the divisor at 1.
            _tonvi = Converts.ToDbl(DGCollection.DGCollect.VTInfos(MSVTTenVT, "TyTrong"), 0)
            If 0 < _tonvi Then
                _quydoi = 1E+1 / _tonvi
            End If
        End If




        ws.Cells(RowIndex, Col_STT).Value = STT
        ' The leading apostrophe makes the code a text entry rather than a number the sheet might
        ' parse.
        ws.Cells(RowIndex, Col_MSVT).Value = "'" & MSVTTenVT
        ws.Cells(RowIndex, Col_TenVT).Value = TenVT
        ws.Cells(RowIndex, Col_DVTinh).Value = DVTinh
        ws.Cells(RowIndex, Col_KLDonVi).Value = _tonvi
        ws.Cells(RowIndex, Col_QuyDoi).Value = _quydoi

        ' Every list cell in this method first drops any old validation and then gets a stop-style
        ' list validation whose source is a workbook name, so only listed entries are accepted.
        With ws.Cells(RowIndex, Col_PhuongTien)
            .Validation.Delete()
            .Validation.Add(ValidationType.List, _
                                 ValidationAlertStyle.Stop, _
                                 ValidationOperator.Between, "=PhuongTiens", "")
            .Value = PTVC
        End With

        ws.Cells(RowIndex, Col_HSPhuongTien).Value = HSCN

        With ws.Cells(RowIndex, Col_NhomHang)
            .Validation.Delete()
            .Validation.Add(ValidationType.List, _
                                 ValidationAlertStyle.Stop, _
                                 ValidationOperator.Between, "=nhomHang", "")
            ' The goods group is whatever AutoDetectNhomHang returns for the material name and the
            ' loaded NhomHang list.
            .Value = CuocOto.mCuocOto.AutoDetectNhomHang(TenVT, NhomHang)
        End With

        With ws.Cells(RowIndex, Col_VC1_LoaiDuong)
            .Validation.Delete()
            .Validation.Add(ValidationType.List, _
                                 ValidationAlertStyle.Stop, _
                                 ValidationOperator.Between, "=LoaiDuongs", "")
            .Value = "Loại 1"
        End With

        ' Both handling choices start as the text "0", which the TT formulas multiply by the wage
        ' cell.
        With ws.Cells(RowIndex, Col_BocXepLenDM)
            .Validation.Delete()
            .Validation.Add(ValidationType.List, _
                                 ValidationAlertStyle.Stop, _
                                 ValidationOperator.Between, "=BocLen", "")
            .Value = "0"
        End With

        With ws.Cells(RowIndex, Col_BocXepXuongDM)
            .Validation.Delete()
            .Validation.Add(ValidationType.List, _
                                 ValidationAlertStyle.Stop, _
                                 ValidationOperator.Between, "=BocXuong", "")
            .Value = "0"
        End With

        ' The total distance starts as a reference to this row's own distance cell; RangeChanged
        ' rewrites it once legs are edited.
        ws.Cells(RowIndex, Col_TongCuLyTraCuoc).Formula = String.Format("={0}{1}", ABCHex(Col_CuLyTraCuoc), RowIndex + 1)
        ws.Cells(RowIndex, Col_CuLyTraCuoc).Value = 0

        'Ngày 05/10/2015
        ws.Cells(RowIndex, Col_VC1_CuLy).Formula = _
                   String.Format("=MIN({0}{1};1)", ABCHex(Col_CuLyTraCuoc), RowIndex + 1)
        ' Material-row bands: band 0 = MIN(d;1); band 1 = d minus band 0 when d is below 10, else
        ' 9; band 2 = d minus bands 0 and 1 when d is below 60, else 50; band 3 is the remainder.
        ' Example: d = 75 gives 1, 9, 50 and 15, and d = 0.5 gives 0.5, 0, 0 and 0.
        ws.Cells(RowIndex, Col_VC1_CuLy1).Formula = _
           String.Format("=IF({0}{1}<10;{0}{1}-{2}{1};9)", ABCHex(Col_CuLyTraCuoc), RowIndex + 1, ABCHex(Col_VC1_CuLy))
        ws.Cells(RowIndex, Col_VC1_CuLy2).Formula = _
          String.Format("=IF({1}{0}<60;{1}{0}-{2}{0}-{3}{0};50)", RowIndex + 1, ABCHex(Col_CuLyTraCuoc), _
                        ABCHex(Col_VC1_CuLy), _
        ABCHex(Col_VC1_CuLy1))
        'Kết thúc ngày 05/10/2015
        ws.Cells(RowIndex, Col_VC1_CuLy3).Formula = _
      String.Format("={1}{0}-{2}{0}-{3}{0}-{4}{0}", _
              RowIndex + 1, _
               ABCHex(Col_CuLyTraCuoc), ABCHex(Col_VC1_CuLy), ABCHex(Col_VC1_CuLy1), ABCHex(Col_VC1_CuLy2))

        ' Material price k is coefficient × norm k × unit price, all from the same row, whereas
        ' leg rows take the norm from their material row.
        ws.Cells(RowIndex, Col_GiaCuoc).Formula = String.Format("={1}{0}*{2}{0}*{3}{0}", _
      RowIndex + 1, _
       ABCHex(Col_HSPhuongTien), ABCHex(Col_DinhMucCaMay), ABCHex(Col_DonGiaCaMay))

        ws.Cells(RowIndex, Col_GiaCuoc1).Formula = String.Format("={1}{0}*{2}{0}*{3}{0}", _
      RowIndex + 1, _
       ABCHex(Col_HSPhuongTien), ABCHex(Col_DinhMucCaMay1), ABCHex(Col_DonGiaCaMay))

        ws.Cells(RowIndex, Col_GiaCuoc2).Formula = String.Format("={1}{0}*{2}{0}*{3}{0}", _
      RowIndex + 1, _
       ABCHex(Col_HSPhuongTien), ABCHex(Col_DinhMucCaMay2), ABCHex(Col_DonGiaCaMay))

        ws.Cells(RowIndex, Col_GiaCuoc3).Formula = String.Format("={1}{0}*{2}{0}*{3}{0}", _
     RowIndex + 1, _
      ABCHex(Col_HSPhuongTien), ABCHex(Col_DinhMucCaMay3), ABCHex(Col_DonGiaCaMay))


        ' Both handling amounts round the chosen norm times the fixed A1 row 3 cell of the
        ' BocXepXuongTT column. That cell is shared by every row and set from the saved
        ' LuongNhanCong below.
        ws.Cells(RowIndex, Col_BocXepLenTT).Formula = String.Format("=ROUND({1}{0}*{2}3;0)", _
          (RowIndex + 1), ABCHex(Col_BocXepLenDM), ABCHex(Col_BocXepXuongTT))
        ws.Cells(RowIndex, Col_BocXepXuongTT).Formula = String.Format("=ROUND({1}{0}*{2}3;0)", _
        (RowIndex + 1), ABCHex(Col_BocXepXuongDM), ABCHex(Col_BocXepXuongTT))


        ' The row's own amount is bands times prices plus CuocThem; FillData later appends the leg
        ' references to this formula.
        ws.Cells(RowIndex, Col_ThanhTienCoThue).Formula = _
             String.Format("=({1}{0}*{2}{0})+({3}{0}*{4}{0})+({5}{0}*{6}{0})+({7}{0}*{8}{0})+{9}{0}", _
                      RowIndex + 1, _
                      ABCHex(Col_VC1_CuLy), ABCHex(Col_GiaCuoc), _
                      ABCHex(Col_VC1_CuLy1), ABCHex(Col_GiaCuoc1), _
                      ABCHex(Col_VC1_CuLy2), ABCHex(Col_GiaCuoc2), _
                      ABCHex(Col_VC1_CuLy3), ABCHex(Col_GiaCuoc3), _
        ABCHex(Col_CuocThem))

        ' Adjustment factor 1 by default, which a saved entry may replace below.
        ws.Cells(RowIndex, Col_HeSoDieuChinh).Value = 1

        ws.Cells(RowIndex, Col_ThanhTienDieuChinhCoThue).Formula = String.Format("={1}{0}*{2}{0}", _
                    RowIndex + 1, _
                    ABCHex(Col_ThanhTienCoThue), ABCHex(Col_HeSoDieuChinh))

        ' Example: an adjusted amount of 200000 for a kg unit, with divisor 10000, gives 20 plus
        ' both handling amounts.
        ws.Cells(RowIndex, Col_ThanhTienSauThue).Formula = String.Format("=({1}{0}/{2}{0})+{3}{0}+{4}{0}", _
             RowIndex + 1, _
              ABCHex(Col_ThanhTienDieuChinhCoThue), _
              ABCHex(Col_QuyDoi), _
              ABCHex(Col_BocXepLenTT), _
              ABCHex(Col_BocXepXuongTT))


        ' The key is built in the same layout as FillData's key, so it matches the CurrentKey that
        ' GetCurData saved for this material.
        Dim HienTrangKey As String = MSVTTenVT & ConstDefinition.sp_iDataRow & _
                                                 TenVT & ConstDefinition.sp_iDataRow & _
                                                DVTinh


        ' A saved material entry whose CurrentKey contains this key replaces the defaults written
        ' above, while the formulas stay. The first match in list order wins.
        Dim curCuocItem As CuocUser = CurentHM.DataCuocTT10.Find(Function(x) x.CurrentKey.Contains(HienTrangKey))
        If Not curCuocItem Is Nothing Then
            ws.Cells(RowIndex, Col_KLDonVi).Value = curCuocItem.KLDonVi
            ws.Cells(RowIndex, Col_QuyDoi).Value = curCuocItem.KLQuyDoi
            ws.Cells(RowIndex, Col_NguonMua).Value = curCuocItem.NguonMua
            ws.Cells(RowIndex, Col_NhomHang).Value = curCuocItem.BacHang
            ws.Cells(RowIndex, Col_PhuongTien).Value = curCuocItem.PTVC
            ws.Cells(RowIndex, Col_CuLyTraCuoc).Value = curCuocItem.CuLy
            ws.Cells(RowIndex, Col_VC1_LoaiDuong).Value = curCuocItem.LoaiDuong
            ws.Cells(RowIndex, Col_HSPhuongTien).Value = curCuocItem.HSLoaiDuong
            ws.Cells(RowIndex, Col_HeSoDieuChinh).Value = curCuocItem.HSDieuChinh
            ws.Cells(RowIndex, Col_CuocThem).Value = curCuocItem.CuocCongThem
            ws.Cells(RowIndex, Col_BocXepLenDM).Value = curCuocItem.BocXepLenDinhMuc
            ws.Cells(RowIndex, Col_BocXepXuongDM).Value = curCuocItem.BocXepXuongDinhMuc
            ' The saved wage goes to zero-based row 2 (A1 row 3), the cell both handling formulas
            ' read. GetCurData gives every entry the value of that one cell, so the write is
            ' skipped when the cell already matches.
            If ws.Cells(2, Col_BocXepXuongTT).Value <> curCuocItem.LuongNhanCong Then
                ws.Cells(2, Col_BocXepXuongTT).Value = curCuocItem.LuongNhanCong
            End If
        End If
        ' RowIndex is ByRef, so the caller's FillData loop moves on to the next free row.
        RowIndex = RowIndex + 1
        ws = Nothing
    End Sub

    ''' <summary>
    ''' Gives the row at rowIndex the road-type list validation and the default road type, as
    ''' FillData does for material rows.
    ''' </summary>
    Public Overrides Sub AfferAddRow(ByVal WBV As WorkbookView, ByVal rowIndex As Integer)
        Dim rangeCell As IRange = WBV.ActiveWorksheet.Cells(rowIndex, Col_VC1_LoaiDuong)
        With rangeCell
            .Validation.Delete()
            .Validation.Add(ValidationType.List, _
                                 ValidationAlertStyle.Stop, _
                                 ValidationOperator.Between, "=LoaiDuongs", "")
            .Value = "Loại 1"
        End With
    End Sub
    Public Overrides Sub CellEndEdit(ByVal WBV As WorkbookView, ByVal e As CellEndEditEventArgs)
        Dim txtSelection As String = e.RangeSelection.Text
        Dim rowSelection As Integer = e.RangeSelection.Row
    End Sub

    ''' <summary>
    ''' Dispatches on the edited sheet and cell. On CauHinh, price and wage cells are remembered on
    ''' the work item and the unit-price cache is reloaded. On other sheets, from zero-based row 4
    ''' down, vehicle, group, road-type and distance edits refresh the dependent cells, and a
    ''' whole-row change below a material gets leg formulas.
    ''' </summary>
    Public Overrides Sub RangeChanged(ByVal WBV As WorkbookView, ByVal e As RangeChangedEventArgs)

        ' A null cell text becomes "", so the dictionary writes and lookups below never receive
        ' Nothing.
        Dim txtEditingValue As String = If(e.Range.Text, "")
        If WBV.ActiveSheet.Name = "CauHinh" Then
            ' Zero-based rows 6 to 12 in columns 3 or 6 are A1 D7:D13 and G7:G13. The text is
            ' stored under the cell's Address, replacing any earlier value, so InitDonGiaVanChuyen
            ' can write it back to the same cell.
            If 6 <= e.Range.Row And e.Range.Row <= 12 _
                And (e.Range.Column = 3 OrElse e.Range.Column = 6) Then
                'CauHinh
                Dim cusAddress As String = e.Range.Address
                If CurentHM.DonGiaVanChuyenTT10.ContainsKey(cusAddress) Then
                    CurentHM.DonGiaVanChuyenTT10(cusAddress) = txtEditingValue
                Else
                    CurentHM.DonGiaVanChuyenTT10.Add(cusAddress, txtEditingValue)
                End If
                ' The cache is set to Nothing before readDonGiaVanChuyen because that method only
                ' loads while the cache is Nothing or empty. Without the reset, the old prices
                ' would remain.
                isDonGiaChanged = True
                DonGiaVanChuyen = Nothing
                readDonGiaVanChuyen(WBV)
            End If

            ' A1 cell H7 is kept in GiaNhanCongLaiXeTT10 in the same address-keyed way.
            If e.Range.Row = 6 And _
                e.Range.Column = 7 Then
                'CauHinh
                Dim cusAddress As String = e.Range.Address
                If CurentHM.GiaNhanCongLaiXeTT10.ContainsKey(cusAddress) Then
                    CurentHM.GiaNhanCongLaiXeTT10(cusAddress) = txtEditingValue
                Else
                    CurentHM.GiaNhanCongLaiXeTT10.Add(cusAddress, txtEditingValue)
                End If
                isDonGiaChanged = True
                DonGiaVanChuyen = Nothing
                readDonGiaVanChuyen(WBV)
            End If

            ' A1 cell H9 is kept in GiaNhienLieuLaiXeTT10 in the same way.
            If e.Range.Row = 8 And _
            e.Range.Column = 7 Then
                'CauHinh
                Dim cusAddress As String = e.Range.Address
                If CurentHM.GiaNhienLieuLaiXeTT10.ContainsKey(cusAddress) Then
                    CurentHM.GiaNhienLieuLaiXeTT10(cusAddress) = txtEditingValue
                Else
                    CurentHM.GiaNhienLieuLaiXeTT10.Add(cusAddress, txtEditingValue)
                End If
                isDonGiaChanged = True
                DonGiaVanChuyen = Nothing
                readDonGiaVanChuyen(WBV)
            End If
        ElseIf e.Range.Worksheet.Name <> "CauHinh" Then
            ' The handlers below ignore edits above zero-based row 4.
            Dim dinhmuc_row_index As Integer = 4
            If e.Range.Row >= dinhmuc_row_index Then
                ' A vehicle or goods-group edit refreshes the row's four norms and, if needed, its
                ' unit price. Norms are looked up only when the distance, name and unit cells are
                ' all non-empty, so a leg row, which has no name or unit, keeps its norm cells.
                If e.Range.Column = Col_PhuongTien OrElse _
                        e.Range.Column = Col_NhomHang Then
                    Dim cus_cula As Object = e.Range.Worksheet.Cells(e.Range.Row, Col_CuLyTraCuoc).Value
                    Dim cus_maytv As Object = e.Range.Worksheet.Cells(e.Range.Row, Col_PhuongTien).Value & ""
                    If Not cus_cula Is Nothing _
                        AndAlso Not e.Range.Worksheet.Cells(e.Range.Row, Col_TenVT).Value Is Nothing _
                        AndAlso Not e.Range.Worksheet.Cells(e.Range.Row, Col_DVTinh).Value Is Nothing Then

                        Dim d1, d2, d3, d4 As Double
                        d1 = 0 : d2 = 0 : d3 = 0 : d4 = 0

                        ' The four values start at 0 and GetDinhMucMay leaves them so when nothing
                        ' matches, so a vehicle with no entry for the group clears the norms.
                        GetDinhMucMay(d1, d2, d3, d4, cus_maytv, CStr(e.Range.Worksheet.Cells(e.Range.Row, Col_NhomHang).Value & ""))
                        e.Range.Worksheet.Cells(e.Range.Row, Col_DinhMucCaMay).Value = d1
                        e.Range.Worksheet.Cells(e.Range.Row, Col_DinhMucCaMay1).Value = d2
                        e.Range.Worksheet.Cells(e.Range.Row, Col_DinhMucCaMay2).Value = d3
                        e.Range.Worksheet.Cells(e.Range.Row, Col_DinhMucCaMay3).Value = d4

                    End If

                    ' The table price is written only when the vehicle is in DonGiaVanChuyen, the
                    ' cell differs from it, and the cell is either empty or positive. A price the
                    ' user set to 0 or below is therefore kept.
                    If DonGiaVanChuyen.ContainsKey(cus_maytv) _
                        And e.Range.Worksheet.Cells(e.Range.Row, Col_DonGiaCaMay).Value <> DonGiaVanChuyen(cus_maytv) _
                        And (e.Range.Worksheet.Cells(e.Range.Row, Col_DonGiaCaMay).Value Is Nothing _
                        OrElse CBool(0 < e.Range.Worksheet.Cells(e.Range.Row, Col_DonGiaCaMay).Value)) Then

                        e.Range.Worksheet.Cells(e.Range.Row, Col_DonGiaCaMay).Value = DonGiaVanChuyen.Item(cus_maytv)

                    End If

                ElseIf e.Range.Column = Col_VC1_LoaiDuong Then

                    ' Road-type edit: the coefficient comes from LoaiDuong2s by the typed text,
                    ' falling back to 1 when the text is not a key or its value cannot be read as
                    ' a number.
                    Dim cusHSCT As Double = 1
                    If LoaiDuong2s.ContainsKey(txtEditingValue) Then
                        cusHSCT = Converts.ToDbl(LoaiDuong2s.Item(txtEditingValue), 1)
                    End If
                    e.Range.Worksheet.Cells(e.Range.Row, Col_HSPhuongTien).Value = cusHSCT

                ElseIf e.Range.Column = Col_CuLyTraCuoc Then
                    ' A distance edit on a leg row, one without a code, rebuilds the material
                    ' row's total-distance formula and the leg band formulas.
                    If e.Range.Worksheet.Cells(e.Range.Row, Col_MSVT).Value Is Nothing Then
                        'TinhCost
                        Dim culyTraCuocRow As Integer = 0
                        ' Once VL_CuocOto588_HasLoaded is set, the scan walks down from the edited
                        ' row and stops at the first row that has a code or an empty road type.
                        ' culyTraCuocRow ends on the last leg of this block.
                        If CurentHM.VL_CuocOto588_HasLoaded Then
                            For auRowIndex As Integer = e.Range.Row To WBV.ActiveWorksheet.UsedRange.RowCount()
                                If (Not e.Range.Worksheet.Cells(auRowIndex, Col_MSVT).Value Is Nothing AndAlso _
                         e.Range.Worksheet.Cells(auRowIndex, Col_MSVT).Value.ToString <> "") OrElse _
                        (e.Range.Worksheet.Cells(auRowIndex, Col_VC1_LoaiDuong).Value Is Nothing OrElse _
                        e.Range.Worksheet.Cells(auRowIndex, Col_VC1_LoaiDuong).Value = "") _
                         Then
                                    Exit For
                                Else
                                    culyTraCuocRow = auRowIndex
                                End If
                            Next
                        End If

                        Dim rowBegin As Integer = 0
                        ' Without the flag, or when the edited row itself ends the scan, the
                        ' edited row counts as the last leg.
                        If culyTraCuocRow < e.Range.Row Then
                            culyTraCuocRow = e.Range.Row
                        End If
                        ' The formula starts with the last leg's A1 reference. Walking up, it
                        ' appends A1 row j for each non-material row j, which is zero-based row j
                        ' - 1, so it covers every row from the material row to the last leg.
                        ' Example with X as the distance column letters: a material at 5 and legs
                        ' at 6 and 7 give =X8+X7+X6.
                        Dim culyTraCuocFormula As String = String.Format("{0}{1}", ABCHex(Col_CuLyTraCuoc), culyTraCuocRow + 1)

                        For j As Integer = culyTraCuocRow To dinhmuc_row_index Step -1
                            If Not e.Range.Worksheet.Cells(j, Col_MSVT).Value Is Nothing _
                                    AndAlso e.Range.Worksheet.Cells(j, Col_MSVT).Value.ToString <> "" Then
                                rowBegin = j
                                Exit For
                            Else
                                culyTraCuocFormula = culyTraCuocFormula & _
                                                String.Format("+{0}{1}", ABCHex(Col_CuLyTraCuoc), j)
                            End If
                        Next
                        ' The sum lands in the total-distance column of the material row found
                        ' above.
                        e.Range.Worksheet.Cells(rowBegin, Col_TongCuLyTraCuoc).Formula = "=" & culyTraCuocFormula


                        ' With at least two legs, band formulas are rewritten for every leg except
                        ' the first, from the last leg up. They are anchored at the material row
                        ' so the running sums include the material's own distance; the first leg
                        ' keeps its current formulas.
                        If rowBegin + 1 < culyTraCuocRow Then

                            For celIndex As Integer = culyTraCuocRow To rowBegin + 2 Step -1
                                e.Range.Worksheet.Cells(celIndex, Col_VC1_CuLy).Formula = _
                                    String.Format("=IF(SUM({2}{1}:{2}{0})<=1;{2}{0};1-SUM({3}{1}:{3}{4}))", _
                                                   celIndex + 1, rowBegin + 1, ABCHex(Col_CuLyTraCuoc), ABCHex(Col_VC1_CuLy), celIndex)

                                e.Range.Worksheet.Cells(celIndex, Col_VC1_CuLy1).Formula = _
                                   String.Format("=IF(SUM({2}{1}:{2}{0})<=10;{2}{0}-{5}{0};9-SUM({3}{1}:{3}{4}))", _
                                                    celIndex + 1, rowBegin + 1, ABCHex(Col_CuLyTraCuoc), ABCHex(Col_VC1_CuLy1), celIndex, ABCHex(Col_VC1_CuLy))

                                e.Range.Worksheet.Cells(celIndex, Col_VC1_CuLy2).Formula = _
                                     String.Format("=IF(SUM({2}{1}:{2}{0})<=60;{2}{0}-{5}{0}-{3}{0};50-SUM({6}{1}:{6}{4}))", _
                                                    celIndex + 1, rowBegin + 1, ABCHex(Col_CuLyTraCuoc), ABCHex(Col_VC1_CuLy1), celIndex, ABCHex(Col_VC1_CuLy), ABCHex(Col_VC1_CuLy2))
                            Next
                        End If
                    Else
                        ''CoSua

                        Dim cus_cula As Object = e.Range.Worksheet.Cells(e.Range.Row, Col_CuLyTraCuoc).Value
                        ' A distance edit on a material row refreshes norms and price as a vehicle
                        ' edit does, except that the vehicle cell must also be non-empty here.
                        Dim cus_maytv As Object = e.Range.Worksheet.Cells(e.Range.Row, Col_PhuongTien).Value & ""
                        If Not cus_cula Is Nothing AndAlso _
                        cus_maytv <> "" _
                        AndAlso Not e.Range.Worksheet.Cells(e.Range.Row, Col_TenVT).Value Is Nothing _
                        AndAlso Not e.Range.Worksheet.Cells(e.Range.Row, Col_DVTinh).Value Is Nothing Then

                            Dim d1, d2, d3, d4 As Double
                            d1 = 0 : d2 = 0 : d3 = 0 : d4 = 0

                            GetDinhMucMay(d1, d2, d3, d4, cus_maytv, CStr(e.Range.Worksheet.Cells(e.Range.Row, Col_NhomHang).Value & ""))
                            e.Range.Worksheet.Cells(e.Range.Row, Col_DinhMucCaMay).Value = d1
                            e.Range.Worksheet.Cells(e.Range.Row, Col_DinhMucCaMay1).Value = d2
                            e.Range.Worksheet.Cells(e.Range.Row, Col_DinhMucCaMay2).Value = d3
                            e.Range.Worksheet.Cells(e.Range.Row, Col_DinhMucCaMay3).Value = d4

                        End If


                        If DonGiaVanChuyen.ContainsKey(cus_maytv) _
                                And e.Range.Worksheet.Cells(e.Range.Row, Col_DonGiaCaMay).Value <> DonGiaVanChuyen(cus_maytv) _
                                And (e.Range.Worksheet.Cells(e.Range.Row, Col_DonGiaCaMay).Value Is Nothing _
                                OrElse CBool(0 < e.Range.Worksheet.Cells(e.Range.Row, Col_DonGiaCaMay).Value)) Then

                            e.Range.Worksheet.Cells(e.Range.Row, Col_DonGiaCaMay).Value = DonGiaVanChuyen.Item(cus_maytv)

                        End If
                    End If

                ElseIf Not Me.isFilling Then
                    If e.Range.Worksheet.Cells(e.Range.Row, Col_MSVT).Value Is Nothing Then
                        ' Only a change that starts at column 0 and spans more than 1000 columns,
                        ' such as a whole row, is handled. The row is then set up as a new leg of
                        ' the nearest material above it.
                        If e.Range.Column = 0 AndAlso e.Range.ColumnCount > 1000 Then
                            'Kiểm tra ở dòng trên xem đã có vật liệu chưa;

                            'Tìm dòng có MSVT

                            Dim RowVatLieu As Integer = 0
                            ' Walks up to zero-based row 4 looking for the nearest row with a
                            ' code; RowVatLieu stays 0 when there is none.
                            For auRowIndex As Integer = e.Range.Row To dinhmuc_row_index Step -1
                                If Not e.Range.Worksheet.Cells(auRowIndex, Col_MSVT).Value Is Nothing _
                             AndAlso e.Range.Worksheet.Cells(auRowIndex, Col_MSVT).Value.ToString <> "" Then
                                    RowVatLieu = auRowIndex
                                    Exit For
                                End If
                            Next

                            'Copy dòng đầu tiên phía trên;
                            e.Range.Worksheet.Cells(e.Range.Row, Col_KLDonVi).Value = e.Range.Worksheet.Cells(e.Range.Row - 1, Col_KLDonVi).Value
                            ' These values come from whichever row lies directly above, the
                            ' material row or the previous leg, so a new leg inherits them either
                            ' way.
                            e.Range.Worksheet.Cells(e.Range.Row, Col_QuyDoi).Value = e.Range.Worksheet.Cells(e.Range.Row - 1, Col_QuyDoi).Value
                            e.Range.Worksheet.Cells(e.Range.Row, Col_PhuongTien).Value = e.Range.Worksheet.Cells(e.Range.Row - 1, Col_PhuongTien).Value
                            e.Range.Worksheet.Cells(e.Range.Row, Col_NhomHang).Value = e.Range.Worksheet.Cells(e.Range.Row - 1, Col_NhomHang).Value

                            ' Same cumulative band formulas as FillData's leg rows, anchored at
                            ' RowVatLieu + 1 as A1 so the running sums start at the material row.
                            e.Range.Worksheet.Cells(e.Range.Row, Col_VC1_CuLy).Formula = String.Format("=IF(SUM({2}{1}:{2}{0})<=1;{2}{0};1-SUM({3}{1}:{3}{4}))", e.Range.Row + 1, (RowVatLieu + 1), ABCHex(Col_CuLyTraCuoc), ABCHex(Col_VC1_CuLy), e.Range.Row)

                            e.Range.Worksheet.Cells(e.Range.Row, Col_VC1_CuLy1).Formula = String.Format("=IF(SUM({2}{1}:{2}{0})<=10;{2}{0}-{5}{0};9-SUM({3}{1}:{3}{4}))", e.Range.Row + 1, (RowVatLieu + 1), ABCHex(Col_CuLyTraCuoc), ABCHex(Col_VC1_CuLy1), e.Range.Row, ABCHex(Col_VC1_CuLy))

                            e.Range.Worksheet.Cells(e.Range.Row, Col_VC1_CuLy2).Formula = String.Format("=IF(SUM({2}{1}:{2}{0})<=60;{2}{0}-{5}{0}-{3}{0};50-SUM({6}{1}:{6}{4}))", e.Range.Row + 1, (RowVatLieu + 1), ABCHex(Col_CuLyTraCuoc), ABCHex(Col_VC1_CuLy1), e.Range.Row, ABCHex(Col_VC1_CuLy), ABCHex(Col_VC1_CuLy2))

                            e.Range.Worksheet.Cells(e.Range.Row, Col_VC1_CuLy3).Formula = _
                            String.Format("={1}{0}-{2}{0}-{3}{0}-{4}{0}", _
                                         (e.Range.Row + 1), _
                                         ABCHex(Col_CuLyTraCuoc), _
                                         ABCHex(Col_VC1_CuLy), _
                                         ABCHex(Col_VC1_CuLy1), _
                                         ABCHex(Col_VC1_CuLy2))

                            ' Road type and its coefficient are also copied from the row above, so
                            ' the price formulas below have a coefficient straight away.
                            e.Range.Worksheet.Cells(e.Range.Row, Col_VC1_LoaiDuong).Value = e.Range.Worksheet.Cells(e.Range.Row - 1, Col_VC1_LoaiDuong).Value
                            e.Range.Worksheet.Cells(e.Range.Row, Col_HSPhuongTien).Value = e.Range.Worksheet.Cells(e.Range.Row - 1, Col_HSPhuongTien).Value


                            ' As in FillData, leg prices use the leg's coefficient and unit price
                            ' with the norm of the material row.
                            e.Range.Worksheet.Cells(e.Range.Row, Col_GiaCuoc).Formula = String.Format("={1}{0}*{2}{4}*{3}{0}", e.Range.Row + 1, ABCHex(Col_HSPhuongTien), ABCHex(Col_DinhMucCaMay), ABCHex(Col_DonGiaCaMay), RowVatLieu + 1)

                            e.Range.Worksheet.Cells(e.Range.Row, Col_GiaCuoc1).Formula = String.Format("={1}{0}*{2}{4}*{3}{0}", e.Range.Row + 1, ABCHex(Col_HSPhuongTien), ABCHex(Col_DinhMucCaMay1), ABCHex(Col_DonGiaCaMay), RowVatLieu + 1)

                            e.Range.Worksheet.Cells(e.Range.Row, Col_GiaCuoc2).Formula = String.Format("={1}{0}*{2}{4}*{3}{0}", e.Range.Row + 1, ABCHex(Col_HSPhuongTien), ABCHex(Col_DinhMucCaMay2), ABCHex(Col_DonGiaCaMay), RowVatLieu + 1)

                            e.Range.Worksheet.Cells(e.Range.Row, Col_GiaCuoc3).Formula = String.Format("={1}{0}*{2}{4}*{3}{0}", e.Range.Row + 1, ABCHex(Col_HSPhuongTien), ABCHex(Col_DinhMucCaMay3), ABCHex(Col_DonGiaCaMay), RowVatLieu + 1)

                            'add thanh tien
                            If 0 < RowVatLieu Then
                                ' Only when a material row was found above: the leg's amount
                                ' formula is written, and a reference to it is appended to the
                                ' material's ThanhTienCoThue, the same chain FillData builds.
                                If e.Range.Worksheet.Cells(e.Range.Row, Col_MSVT).Value Is Nothing OrElse e.Range.Worksheet.Cells(e.Range.Row, Col_MSVT).Value.ToString = "" Then

                                    e.Range.Worksheet.Cells(e.Range.Row, Col_ThanhTienCoThue).Formula = _
                                         String.Format("=({1}{0}*{2}{0})+({3}{0}*{4}{0})+({5}{0}*{6}{0})+({7}{0}*{8}{0})+{9}{0}", _
                                                  (e.Range.Row + 1), _
                                                  ABCHex(Col_VC1_CuLy), ABCHex(Col_GiaCuoc), _
                                                  ABCHex(Col_VC1_CuLy1), ABCHex(Col_GiaCuoc1), _
                                                  ABCHex(Col_VC1_CuLy2), ABCHex(Col_GiaCuoc2), _
                                                  ABCHex(Col_VC1_CuLy3), ABCHex(Col_GiaCuoc3), _
                                   ABCHex(Col_CuocThem))


                                    ' The material's current formula text is extended rather than
                                    ' rebuilt, so references added earlier stay; DeleteRow removes
                                    ' them again by matching the "+reference" text.
                                    Dim thanhtienFormula As String = e.Range.Worksheet.Cells(RowVatLieu, Col_ThanhTienCoThue).Formula
                                    thanhtienFormula = thanhtienFormula & (String.Format("+{1}{0}", (e.Range.Row + 1), ABCHex(Col_ThanhTienCoThue)))
                                    e.Range.Worksheet.Cells(RowVatLieu, Col_ThanhTienCoThue).Formula = thanhtienFormula
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks up the four norms for a vehicle and goods group in LoaiHinhVanChuyens. It first takes
    ''' every entry whose TenLoaiHinh contains the vehicle name, then the first of those whose
    ''' CongTac contains the group name. When an input is missing or nothing matches, the ByRef
    ''' outputs keep what the caller passed in, which both callers set to 0.
    ''' </summary>
    Private Sub GetDinhMucMay(ByRef dm1 As Double, ByRef dm2 As Double, ByRef dm3 As Double, ByRef dm4 As Double, ByVal tenPhuongTien As String, ByVal tenVatLieu As String)
        If String.IsNullOrEmpty(tenVatLieu) OrElse LoaiHinhVanChuyens Is Nothing OrElse LoaiHinhVanChuyens.Count() = 0 OrElse tenPhuongTien Is Nothing Then
            Exit Sub
        End If

        ' FindAll returns an empty list rather than Nothing, so an unknown vehicle reaches Find
        ' below, which then returns Nothing.
        Dim lstLoaiHinhDauThus As List(Of LoaiHinhVanChuyen) = LoaiHinhVanChuyens.FindAll(Function(x) x.TenLoaiHinh.Contains(tenPhuongTien))
        If Not lstLoaiHinhDauThus Is Nothing Then
            Dim curDinhMucMayData As LoaiHinhVanChuyen = lstLoaiHinhDauThus.Find(Function(x) x.CongTac.Contains(tenVatLieu))
            If Not curDinhMucMayData Is Nothing Then
                dm1 = curDinhMucMayData.CuLy1
                dm2 = curDinhMucMayData.CuLy2
                dm3 = curDinhMucMayData.CuLy3
                dm4 = curDinhMucMayData.CuLy4
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hệ số điều chỉnh theo cự ly vận chuyển.
    ''' </summary>
    ''' <param name="culyVC"></param>
    ''' <remarks></remarks>
    Private Function GetHeSoDieuChinh(ByVal culyVC As Double) As Double
        ' Returns 1 unless the cbTinhTP text is contained in the literal below. In that case the
        ' factor falls with distance: up to 21 gives 1, up to 30 gives 0.95, up to 40 gives 0.9,
        ' up to 70 gives 0.88 and above 70 gives 0.85. Example: 35 is above 30 and at most 40, so
        ' it gets 0.9.
        If "Hà Tĩnh".Contains(AppMain.cbTinhTP.Text) Then
            If culyVC <= 21 Then
                Return 1
            ElseIf 21 < culyVC AndAlso culyVC <= 30 Then
                Return 0.95
            ElseIf 30 < culyVC AndAlso culyVC <= 40 Then
                Return 0.9
            ElseIf 40 < culyVC AndAlso culyVC <= 70 Then
                Return 0.88
            ElseIf 70 < culyVC Then
                Return 0.85
            End If
        Else
            Return 1
        End If
    End Function

#End Region

#Region "GetData"

    ''' <summary>
    ''' Rebuilds CurentHM.DataCuocTT10 from the active sheet. Each row with a vehicle becomes one
    ''' CuocUser. Rows with a code become material entries with a CurrentKey, and rows without one
    ''' become legs whose ParentKey is the key of the last material entry above.
    ''' </summary>
    Public Overrides Sub GetCurData(ByVal WBV As WorkbookView)

        ' While FillData runs, the sheet is half built, and reading it would replace the saved
        ' data with partial rows.
        If Me.isFilling Then
            Exit Sub
        End If
        Me.isCellEndEdit = False

        ' CauHinh has a different layout, so DataCuocTT10 is left untouched while it is active.
        If WBV.ActiveWorksheet.Name = "CauHinh" Then 'Cấu hình
            Exit Sub
        End If

        ' A new list replaces the old one before any row is read, so rows deleted from the sheet
        ' drop out of the saved data.
        CurentHM.DataCuocTT10 = New List(Of CuocUser)
        Dim ws As IWorksheet = WBV.ActiveWorksheet
        ' One past the last used zero-based row. The loop reads rows 1 to this value, and the
        ' extra row beyond the used range has no vehicle and adds nothing.
        Dim RowsCount As Integer = ws.UsedRange.Row + ws.UsedRange.RowCount
        If RowsCount < 1 Then
            Exit Sub
        End If
        Dim curTenVatLieu As String
        Dim curTenVT As String, curDVTinh As String = ""
        Dim curMSVTTenVTDVTinh As String = "", curCuocItem As CuocUser
        For i As Integer = 1 To RowsCount
            curTenVatLieu = Converts.ToStr(ws.Cells(i, Col_MSVT).Value, "").Trim.ToUpper
            ' The vehicle cell decides whether a row is saved at all. A material or leg row with
            ' an empty vehicle is skipped and does not change the current key.
            If Not Converts.ToStr(ws.Cells(i, Col_PhuongTien).Value, "").Trim = "" Then
                curCuocItem = New CuocUser
                curCuocItem.KLDonVi = Converts.ToDbl(ws.Cells(i, Col_KLDonVi).Value, 0)
                curCuocItem.KLQuyDoi = Converts.ToDbl(ws.Cells(i, Col_QuyDoi).Value, 0)
                curCuocItem.NguonMua = Converts.ToStr(ws.Cells(i, Col_NguonMua).Value, "").Trim
                curCuocItem.BacHang = Converts.ToStr(ws.Cells(i, Col_NhomHang).Value, "").Trim
                curCuocItem.PTVC = Converts.ToStr(ws.Cells(i, Col_PhuongTien).Value, "").Trim

                curCuocItem.CuLy = Converts.ToDbl(ws.Cells(i, Col_CuLyTraCuoc).Value, 0)
                curCuocItem.LoaiDuong = Converts.ToStr(ws.Cells(i, Col_VC1_LoaiDuong).Value, "").Trim
                curCuocItem.HSLoaiDuong = Converts.ToDbl(ws.Cells(i, Col_HSPhuongTien).Value, 0)
                curCuocItem.HSDieuChinh = Converts.ToDbl(ws.Cells(i, Col_HeSoDieuChinh).Value, 0)
                curCuocItem.CuocCongThem = Converts.ToDbl(ws.Cells(i, Col_CuocThem).Value, 0)
                curCuocItem.BocXepLenDinhMuc = Converts.ToDbl(ws.Cells(i, Col_BocXepLenDM).Value, 0)
                curCuocItem.BocXepXuongDinhMuc = Converts.ToDbl(ws.Cells(i, Col_BocXepXuongDM).Value, 0)
                ' Every entry gets the same wage, read from A1 row 3 of the BocXepXuongTT column,
                ' which _FillDataRow writes back.
                curCuocItem.LuongNhanCong = Converts.ToDbl(ws.Cells(2, Col_BocXepXuongTT).Value, 0)

                ' Material rows also keep the formula text of their price, amount, adjusted amount
                ' and final amount cells, and set the key for the legs below them.
                If Not curTenVatLieu = "" Then
                    curCuocItem.STT = i
                    curTenVT = Converts.ToStr(ws.Cells(i, Col_TenVT).Value, "").Trim
                    curDVTinh = Converts.ToStr(ws.Cells(i, Col_DVTinh).Value, "").Trim
                    curMSVTTenVTDVTinh = curTenVatLieu & ConstDefinition.sp_iDataRow & _
                                        curTenVT & ConstDefinition.sp_iDataRow & _
                                        curDVTinh
                    curCuocItem.ParentKey = ""
                    curCuocItem.CurrentKey = curMSVTTenVTDVTinh
                    curCuocItem.DonVi = curDVTinh
                    curCuocItem.GiaCuoc = Converts.ToStr(ws.Cells(i, Col_GiaCuoc).Formula, "").Trim
                    curCuocItem.TTChiPhiCothue = Converts.ToStr(ws.Cells(i, Col_ThanhTienCoThue).Formula, "").Trim
                    curCuocItem.GiaVCDieuChinh = Converts.ToStr(ws.Cells(i, Col_ThanhTienDieuChinhCoThue).Formula, "").Trim
                    curCuocItem.GiaVCTruocThue = Converts.ToStr(ws.Cells(i, Col_ThanhTienSauThue).Formula, "").Trim

                    CurentHM.DataCuocTT10.Add(curCuocItem)

                Else
                    ' A leg takes the last key and unit seen above it; before any material row,
                    ' both are empty.
                    curCuocItem.STT = i
                    curCuocItem.ParentKey = curMSVTTenVTDVTinh
                    curCuocItem.CurrentKey = ""
                    curCuocItem.DonVi = curDVTinh
                    CurentHM.DataCuocTT10.Add(curCuocItem)
                End If
            End If
        Next
        ws = Nothing
    End Sub

    ''' <summary>
    ''' Loads the goods-group list only while it is empty. It reads column G of CauHinh over the
    ''' rows covered by the workbook name nhomHang and skips empty cells.
    ''' </summary>
    Public Overrides Sub InitNhomHang(ByVal WBV As WorkbookView)
        If (NhomHang Is Nothing) = True Or (NhomHang.Count = 0) Then
            Dim CauHinhWS As IWorksheet = WBV.ActiveWorkbook.Worksheets("CauHinh")
            Dim range As IRange = WBV.ActiveWorkbook.Names.Item("nhomHang").RefersToRange
            Dim RowStart As Integer = range.Row
            Dim RowCount As Integer = range.RowCount
            Dim RowEnd As Integer = RowStart + RowCount
            ' RowStart is zero-based, so A1 rows RowStart + 1 to RowEnd are the rows of the named range.
            For RowIndex As Integer = RowStart + 1 To RowEnd
                ' Only column G is read, whatever column the named range itself covers.
                If CauHinhWS.Cells(String.Format("{0}{1}", "G", RowIndex)).Value Is Nothing = False Then
                    NhomHang.Add(CauHinhWS.Cells(String.Format("{0}{1}", "G", RowIndex)).Value)
                End If
            Next
            CauHinhWS = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Loads road types only while the map is empty, from ten CauHinh columns starting at
    ''' zero-based column 1. A1 row 1 holds the road-type name used as key, and A1 row 2 holds the
    ''' coefficient that RangeChanged looks up by the typed text.
    ''' </summary>
    Public Overrides Sub InitLoaiDuong(ByVal WBV As WorkbookView)
        If (LoaiDuong2s Is Nothing) = True Or (LoaiDuong2s.Count = 0) Then
            Dim CauHinhWS As IWorksheet = WBV.ActiveWorkbook.Worksheets("CauHinh")
            For colIndex As Integer = 0 To 9
                If CauHinhWS.Cells(String.Format("{0}{1}", ABCHex(colIndex + 1), 1)).Value Is Nothing = False Then
                    LoaiDuong2s.Add(CauHinhWS.Cells(String.Format("{0}{1}", ABCHex(colIndex + 1), 1)).Value,
                                    CauHinhWS.Cells(String.Format("{0}{1}", ABCHex(colIndex + 1), 2)).Value)
                End If
            Next
            CauHinhWS = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Writes every address and text pair saved by RangeChanged back into the CauHinh cells: prices
    ''' first, then the wage, then the fuel price. It then calls readDonGiaVanChuyen, which reloads
    ''' prices only while the cache is Nothing or empty, so a cache filled earlier keeps its values.
    ''' </summary>
    Public Overrides Sub InitDonGiaVanChuyen(ByVal WBV As WorkbookView)
        Dim CauHinhWS As IWorksheet = WBV.ActiveWorkbook.Worksheets("CauHinh")
        Dim curItem As Object
        Dim itm As System.Collections.IDictionaryEnumerator

        ' The enumerator yields boxed dictionary entries, and key and value are read late-bound
        ' through Object.
        itm = CurentHM.DonGiaVanChuyenTT10.GetEnumerator
        While itm.MoveNext
            curItem = itm.Current
            CauHinhWS.Cells(curItem.key).Value = curItem.value
        End While

        itm = CurentHM.GiaNhanCongLaiXeTT10.GetEnumerator
        Dim curItem1 As Object
        While itm.MoveNext
            curItem1 = itm.Current
            CauHinhWS.Cells(curItem1.key).Value = curItem1.value
        End While

        itm = CurentHM.GiaNhienLieuLaiXeTT10.GetEnumerator
        While itm.MoveNext
            curItem = itm.Current
            CauHinhWS.Cells(curItem.key).Value = curItem.value
        End While

        CauHinhWS = Nothing
        Me.readDonGiaVanChuyen(WBV)
    End Sub

    ''' <summary>
    ''' Builds the vehicle-to-price table from CauHinh A1 rows 7 to 19, with the vehicle in column C
    ''' and the price in column D. It does so only while the table is Nothing or empty, which is why
    ''' RangeChanged sets it to Nothing before calling.
    ''' </summary>
    Public Overrides Sub readDonGiaVanChuyen(ByVal WBV As WorkbookView)
        If Me.DonGiaVanChuyen Is Nothing OrElse _
            Me.DonGiaVanChuyen.Count = 0 Then
            Me.DonGiaVanChuyen = New Hashtable
            Dim CauHinhWS As IWorksheet = WBV.ActiveWorkbook.Worksheets("CauHinh")

            ' Rows with an empty C cell are skipped, and a vehicle name repeated in column C makes
            ' Hashtable.Add throw.
            For rowInd As Integer = 7 To 19
                If CauHinhWS.Cells(String.Format("C{0}", rowInd)).Value Is Nothing = False Then
                    DonGiaVanChuyen.Add(CauHinhWS.Cells(String.Format("C{0}", rowInd)).Value, CauHinhWS.Cells(String.Format("D{0}", rowInd)).Value)
                End If
            Next
            CauHinhWS = Nothing
        End If
    End Sub


#End Region

#Region "Copy CungDuong"

    ''' <summary>
    ''' Copies a saved route onto the selected material row. It takes the distance and road type of
    ''' the DataCuocTT10 material entry matching key, then writes one row per leg saved under that
    ''' key, overwriting, inserting or deleting leg rows so the counts match. Finally it rereads the
    ''' sheet through GetCurData.
    ''' </summary>
    Public Overrides Sub CopyCungDuong(ByVal WBV As WorkbookView, ByVal SelectedRowIndex As Integer, ByVal key As String)
        Dim ws As IWorksheet = WBV.ActiveWorksheet
        ' Only a row with a code can receive a route; otherwise the user is told to pick the
        ' material row and nothing changes.
        If String.IsNullOrEmpty(CStr(ws.Cells(SelectedRowIndex, Col_MSVT).Value)) Then
            MsgBox("Xin hãy chọn dòng vật liệu chính.")
            Exit Sub
        End If
        If Not CurentHM.DataCuocTT10 Is Nothing _
            AndAlso CurentHM.DataCuocTT10.Count > 0 Then

            ' lstCT(0) is the first saved material entry whose CurrentKey contains key.
            Dim lstCT As List(Of CuocUser) = CurentHM.DataCuocTT10.FindAll(Function(x) x.CurrentKey.Contains(key))
            If Not lstCT Is Nothing AndAlso lstCT.Count > 0 Then
                ws.Cells(SelectedRowIndex, Col_CuLyTraCuoc).Value = lstCT(0).CuLy
                ws.Cells(SelectedRowIndex, Col_VC1_LoaiDuong).Value = lstCT(0).LoaiDuong
            End If

            ' The source's legs, in saved order, are the entries whose ParentKey contains key.
            lstCT = CurentHM.DataCuocTT10.FindAll(Function(x) x.ParentKey.Contains(key))
            If Not lstCT Is Nothing AndAlso lstCT.Count > 0 Then
                ' myKey is the selected row's own key, built like the FillData key, so lstCTAr
                ' lists the legs the selected material already has.
                Dim myKey As String = Converts.ToStr(ws.Cells(SelectedRowIndex, Col_MSVT).Value, "").Trim.ToUpper & ConstDefinition.sp_iDataRow & ws.Cells(SelectedRowIndex, Col_TenVT).Value.Trim & ConstDefinition.sp_iDataRow & ws.Cells(SelectedRowIndex, Col_DVTinh).Value.Trim
                Dim lstCTAr As List(Of CuocUser) = CurentHM.DataCuocTT10.FindAll(Function(x) x.ParentKey.Contains(myKey))

                ' Example: three saved legs and one own leg overwrite row S+1 and insert rows at
                ' S+2 and S+3. One saved leg and three own legs overwrite row S+1, and the loop
                ' after this one deletes two rows.
                For rowInd As Integer = 0 To lstCT.Count - 1
                    ' The material row's own legs are overwritten in place, and one row is
                    ' inserted per saved leg past them, keeping the saved leg order.
                    If rowInd >= lstCTAr.Count Then ws.Range(SelectedRowIndex + rowInd + 1, 0).EntireRow.Insert(InsertShiftDirection.Down)
                    'Kẻ viền bảng biểu
                    If ws.Cells(SelectedRowIndex, 0).Borders(BordersIndex.EdgeBottom).ColorIndex = 0 Then
                        ' Borders are drawn only when the selected row's bottom edge has
                        ' ColorIndex 0: thin under the leg row, medium under the row after it, and
                        ' a medium right edge on zero-based columns 0 to 38 of the leg row.
                        With ws.Range(String.Format("A{0}:AM{0}", SelectedRowIndex + rowInd + 1)).Borders(BordersIndex.EdgeBottom)
                            .LineStyle = LineStyle.Continous
                            .Color = Color.Black
                            .Weight = BorderWeight.Thin
                        End With
                        With ws.Range(String.Format("A{0}:AM{0}", SelectedRowIndex + rowInd + 2)).Borders(BordersIndex.EdgeBottom)
                            .LineStyle = LineStyle.Continous
                            .Color = Color.Black
                            .Weight = BorderWeight.Medium
                        End With
                        For colInd As Integer = 0 To 38
                            With ws.Range(SelectedRowIndex + rowInd + 1, colInd).Borders(BordersIndex.EdgeRight)
                                .LineStyle = LineStyle.Continous
                                .Color = Color.Black
                                .Weight = BorderWeight.Medium
                            End With
                        Next
                    End If
                    ' Only distance and road type are copied; the other leg cells keep what the
                    ' row already held.
                    ws.Cells(SelectedRowIndex + rowInd + 1, Col_CuLyTraCuoc).Value = lstCT(rowInd).CuLy
                    ws.Cells(SelectedRowIndex + rowInd + 1, Col_VC1_LoaiDuong).Value = lstCT(rowInd).LoaiDuong
                Next
                ' Its own legs past the saved route's count go.
                For rowInd As Integer = lstCT.Count To lstCTAr.Count - 1
                    ' Each DeleteRow shifts the rows below up, so the same index is deleted every
                    ' time. DeleteRow also calls GetCurData, which replaces DataCuocTT10, but
                    ' lstCT and lstCTAr are separate lists made by FindAll and keep their entries.
                    Me.DeleteRow(WBV, SelectedRowIndex + lstCT.Count + 1)
                Next
            End If
        End If
        ' Rereads the sheet so DataCuocTT10 reflects the copied route.
        Me.GetCurData(WBV)
        ws = Nothing
    End Sub


    ''' <summary>
    ''' Does the CopyCungDuong work for every material row on the sheet at once. Routes come from
    ''' the DataCuocTT10 of the work item at hmIndex, and each row is matched by its code, name and
    ''' unit.
    ''' </summary>
    Public Overrides Sub CopyCungDuongHM(ByVal WBV As WorkbookView, ByVal hmIndex As Integer)
        Dim ws As IWorksheet = WBV.ActiveWorksheet
        Dim curRowCount As Integer = ws.UsedRange.Row + ws.UsedRange.RowCount
        Dim key As String
        If curRowCount < 1 Then
            Exit Sub
        End If
        Dim i As Integer = 1
        ' A Do loop is used because curRowCount changes as rows are inserted and deleted. Leg rows
        ' have no code and are passed over.
        Do While i <= curRowCount
            key = Converts.ToStr(ws.Cells(i, Col_MSVT).Value, "").Trim.ToUpper

            If Not String.IsNullOrEmpty(key) AndAlso _
                Not DA.CongTrinh.HangMucs(hmIndex).DataCuocTT10 Is Nothing AndAlso _
                DA.CongTrinh.HangMucs(hmIndex).DataCuocTT10.Count > 0 Then

                ' The key is built in the same layout FillData and GetCurData use, from this row's
                ' code, name and unit.
                Dim myKeyCT As Object = key & ConstDefinition.sp_iDataRow & ws.Cells(i, Col_TenVT).Value.Trim & ConstDefinition.sp_iDataRow & ws.Cells(i, Col_DVTinh).Value.Trim

                Dim lstCT As List(Of CuocUser) = DA.CongTrinh.HangMucs(hmIndex).DataCuocTT10.FindAll(Function(x) x.CurrentKey.Contains(myKeyCT))
                If Not lstCT Is Nothing AndAlso lstCT.Count > 0 Then
                    ws.Cells(i, Col_CuLyTraCuoc).Value = lstCT(0).CuLy
                    ws.Cells(i, Col_VC1_LoaiDuong).Value = lstCT(0).LoaiDuong

                    ' The source's legs for this material, in their saved order.
                    lstCT = DA.CongTrinh.HangMucs(hmIndex).DataCuocTT10.FindAll(Function(x) x.ParentKey.Contains(myKeyCT))

                    If Not lstCT Is Nothing AndAlso lstCT.Count > 0 Then
                        ' The current work item's own legs for the same key, which decide how many
                        ' rows are overwritten before new ones are inserted.
                        Dim lstCTAr As List(Of CuocUser) = CurentHM.DataCuocTT10.FindAll(Function(x) x.ParentKey.Contains(myKeyCT))

                        For j As Integer = 0 To lstCT.Count - 1
                            ' The current work item's own leg rows are overwritten in place, and
                            ' a row is inserted for each source leg past them.
                            If lstCTAr Is Nothing OrElse j >= lstCTAr.Count Then
                                ws.Range(i + j + 1, 0).EntireRow.Insert(InsertShiftDirection.Down)
                                ' Counts the inserted row so the outer loop still reaches the rows
                                ' pushed down.
                                curRowCount += 1
                            End If

                            'Kẻ viền bảng biểu
                            If ws.Cells(i, 0).Borders(BordersIndex.EdgeBottom).ColorIndex = 0 Then
                                ' Same border rule as CopyCungDuong, tested on the bottom edge of
                                ' row i.
                                With ws.Range(String.Format("A{0}:AM{0}", i + j + 1)).Borders(BordersIndex.EdgeBottom)
                                    .LineStyle = LineStyle.Continous
                                    .Color = Color.Black
                                    .Weight = BorderWeight.Thin
                                End With
                                With ws.Range(String.Format("A{0}:AM{0}", i + j + 2)).Borders(BordersIndex.EdgeBottom)
                                    .LineStyle = LineStyle.Continous
                                    .Color = Color.Black
                                    .Weight = BorderWeight.Medium
                                End With
                                For colInd As Integer = 0 To 38
                                    With ws.Range(i + j + 1, colInd).Borders(BordersIndex.EdgeRight)
                                        .LineStyle = LineStyle.Continous
                                        .Color = Color.Black
                                        .Weight = BorderWeight.Medium
                                    End With
                                Next
                            End If

                            ws.Cells(i + j + 1, Col_CuLyTraCuoc).Value = lstCT(j).CuLy
                            ws.Cells(i + j + 1, Col_VC1_LoaiDuong).Value = lstCT(j).LoaiDuong
                        Next
                        ' Its own leg rows past the source's count go.
                        For j As Integer = lstCT.Count To lstCTAr.Count - 1
                            ' Each deletion shifts the rows below up, so the same index is removed
                            ' again and the row count drops by one.
                            Me.DeleteRow(WBV, i + lstCT.Count + 1)
                            curRowCount -= 1
                        Next
                    End If
                End If
            End If
            i += 1
        Loop
        ' Rereads the sheet so DataCuocTT10 reflects all copied routes.
        Me.GetCurData(WBV)
        ws = Nothing
    End Sub

#End Region

#Region "DeleteRow"
    ''' <summary>
    ''' Deletes one sheet row and removes its references from the nearest material row at or above
    ''' it. It then redraws a border and rereads the sheet.
    ''' </summary>
    Public Overrides Sub DeleteRow(ByVal WBV As WorkbookView, ByVal SelectedRowIndex As Integer)

        Dim vlRowIndex As Integer = 0
        ' Walks up to zero-based row 5; when the deleted row is itself a material row, the search
        ' finds it immediately.
        For rowIndex As Integer = SelectedRowIndex To 5 Step -1
            If Not WBV.ActiveWorksheet.Cells(rowIndex, Col_MSVT).Value Is Nothing _
                AndAlso Not WBV.ActiveWorksheet.Cells(rowIndex, Col_MSVT).Value.ToString = "" Then
                vlRowIndex = rowIndex
                Dim culyFormula As String = WBV.ActiveWorksheet.Cells(vlRowIndex, Col_TongCuLyTraCuoc).Formula
                ' RangeChanged writes the distance total as reference+reference+…, so this row's
                ' term is removed with its trailing "+". Example with X as the distance column
                ' letters: deleting zero-based row 6 turns =X8+X7+X6 into =X8+X6.
                culyFormula = culyFormula.Replace(String.Format("{0}{1}+", ABCHex(Col_CuLyTraCuoc), SelectedRowIndex + 1), "")
                WBV.ActiveWorksheet.Cells(vlRowIndex, Col_TongCuLyTraCuoc).Formula = culyFormula


                culyFormula = WBV.ActiveWorksheet.Cells(vlRowIndex, Col_ThanhTienCoThue).Formula
                ' Amount references are appended as "+reference", so this row's term is removed
                ' together with its leading "+".
                culyFormula = culyFormula.Replace(String.Format("+{0}{1}", ABCHex(Col_ThanhTienCoThue), SelectedRowIndex + 1), "")
                WBV.ActiveWorksheet.Cells(vlRowIndex, Col_ThanhTienCoThue).Formula = culyFormula

                Exit For
            End If
        Next

        ' The row is deleted only after both formulas have been edited, while the references still
        ' carry the row's old number.
        WBV.ActiveWorksheet.Range(SelectedRowIndex, 0).EntireRow.Delete()

        'Kẻ viền bảng biểu
        If WBV.ActiveWorksheet.Cells(SelectedRowIndex - 1, 0).Borders(BordersIndex.EdgeBottom).ColorIndex = 0 Then
            ' Tests the bottom edge of the row just above the deleted position. When its
            ' ColorIndex is 0, that row (A1 row SelectedRowIndex) gets a medium black bottom edge.
            With WBV.ActiveWorksheet.Range(String.Format("A{0}:AM{0}", SelectedRowIndex)).Borders(BordersIndex.EdgeBottom)
                .LineStyle = LineStyle.Continous
                .Color = Color.Black
                .Weight = BorderWeight.Medium
            End With
        End If

        ' Rereads the sheet so the deleted row also leaves DataCuocTT10.
        Me.GetCurData(WBV)
    End Sub
#End Region

#Region "Test"

    ''' <summary>
    ''' Loads the vehicle table only while it is empty, from CauHinh over the rows covered by the
    ''' workbook name LoaiHinhVC. Column B gives TenLoaiHinh, C to F the four norms, and G the
    ''' CongTac text that GetDinhMucMay matches against the goods group.
    ''' </summary>
    Public Overrides Sub InitLoaiHinhVanChuyen(ByVal WBV As WorkbookView)

        If (LoaiHinhVanChuyens Is Nothing) = True Or _
            (LoaiHinhVanChuyens.Count = 0) Then
            Dim culture As Globalization.CultureInfo = WBV.ActiveWorkbookSet.Culture

            Dim CauHinhWS As IWorksheet = WBV.ActiveWorkbook.Worksheets("CauHinh")
            Dim range As IRange = WBV.ActiveWorkbook.Names.Item("LoaiHinhVC").RefersToRange
            Dim RowStart As Integer = range.Row
            Dim RowCount As Integer = range.RowCount
            Dim RowEnd As Integer = RowStart + RowCount
            For RowIndex As Integer = RowStart + 1 To RowEnd
                If CauHinhWS.Cells(String.Format("B{0}", RowIndex)).Value Is Nothing = False Then
                    Dim LoaiHinhDauThu As New LoaiHinhVanChuyen
                    LoaiHinhDauThu.TenLoaiHinh = CauHinhWS.Cells(String.Format("B{0}", RowIndex)).Value

                    ' Text cells are read with "." as the thousands mark and "," as the decimal
                    ' mark, so "1.234,5" becomes "1234.5" before Converts.ToDbl. Numeric cells
                    ' pass through unchanged, and unreadable values become 0.
                    Dim value As Object = CauHinhWS.Cells(String.Format("C{0}", RowIndex)).Value
                    If TypeOf value Is String Then
                        value = Replace(CStr(value), ".", "")
                        value = Replace(CStr(value), ",", ".")
                    End If

                    LoaiHinhDauThu.CuLy1 = Converts.ToDbl(value, 0)

                    value = CauHinhWS.Cells(String.Format("D{0}", RowIndex)).Value
                    If TypeOf value Is String Then
                        value = Replace(CStr(value), ".", "")
                        value = Replace(CStr(value), ",", ".")
                    End If
                    LoaiHinhDauThu.CuLy2 = Converts.ToDbl(value, 0)

                    value = CauHinhWS.Cells(String.Format("E{0}", RowIndex)).Value
                    If TypeOf value Is String Then
                        value = Replace(CStr(value), ".", "")
                        value = Replace(CStr(value), ",", ".")
                    End If
                    LoaiHinhDauThu.CuLy3 = Converts.ToDbl(value, 0)

                    value = CauHinhWS.Cells(String.Format("F{0}", RowIndex)).Value
                    If TypeOf value Is String Then
                        value = Replace(CStr(value), ".", "")
                        value = Replace(CStr(value), ",", ".")
                    End If
                    LoaiHinhDauThu.CuLy4 = Converts.ToDbl(value, 0)

                    LoaiHinhDauThu.CongTac = CauHinhWS.Cells(String.Format("G{0}", RowIndex)).Value

                    LoaiHinhVanChuyens.Add(LoaiHinhDauThu)
                End If
            Next
            CauHinhWS = Nothing
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Records the address in the work item; FillData hides every recorded column on the next
    ''' rebuild.
    ''' </summary>
    Public Overrides Sub HiddenCol(ByVal address As String)
        CurentHM.HiddenColTT10.Add(address)
    End Sub

    ''' <summary>
    ''' Removes the address by exact string, which is why BindMenuItem keeps the full address in
    ''' each item's Tag.
    ''' </summary>
    Public Overrides Sub ShowCol(ByVal address As String)
        CurentHM.HiddenColTT10.Remove(address)
    End Sub

    ''' <summary>
    ''' Enables the menu and adds one drop-down item per hidden address, or disables the menu when
    ''' nothing is hidden.
    ''' </summary>
    Public Overrides Sub BindMenuItem(ByVal menuItem As System.Windows.Forms.ToolStripMenuItem)
        If Not CurentHM.HiddenColTT10 Is Nothing AndAlso CurentHM.HiddenColTT10.Count > 0 Then
            menuItem.Enabled = True
            For Each colName As String In CurentHM.HiddenColTT10
                ' The item text is the piece between the first and second "$". For an absolute
                ' address such as $M$1 that is M, while the full address goes into Tag.
                Dim array() As String = colName.Split("$")
                menuItem.DropDownItems.Add(array(1)).Tag = colName
            Next
        Else
            menuItem.Enabled = False
        End If
    End Sub
End Class
