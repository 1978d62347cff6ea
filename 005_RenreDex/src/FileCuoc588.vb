' Builds and maintains a cost worksheet in a SpreadsheetGear workbook, where each material row may
' have extra leg rows under it and formulas add those legs into the material row. FillData lays
' out the sheet from the item's material table and the saved list DataCuoc588. For each material,
' _FillDataRow writes the row and moves a row cursor that FillData shares. GetCurData reads the
' sheet back into DataCuoc588, so the next FillData, CopyCungDuong and DeleteRow can rebuild from
' it. RangeChanged and CellEndEdit respond to edits by refilling looked-up values and rewriting
' the sum formulas. A row with a non-empty MSVT cell is a material row; a row with that cell empty
' belongs to the nearest material row above it.
Imports BrameNix

Public Class FileCuoc588
    Inherits FileCuocOto
    ''' <summary>
    ''' GetCurData sets this to False, and nothing else in this class assigns it.
    ''' </summary>
    Public Overrides Property isCellEndEdit() As Boolean
    ''' <summary>
    ''' Column indices here are zero-based, as SpreadsheetGear's Cells(row, column) expects.
    ''' Formulas turn them into A1 references with ABCHex plus the zero-based row + 1. Changing a
    ''' value here therefore moves both the cells written and every reference built from it.
    ''' </summary>
    Public Overrides ReadOnly Property Col_KLDonVi As Integer
        Get
            Return 4
        End Get
    End Property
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
    Public Overrides ReadOnly Property Col_TongCuLyTraCuoc As Integer
        Get
            Return 10
        End Get
    End Property
    Public Overrides ReadOnly Property Col_CuLyTraCuoc As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Col_VC1_CuLy As Integer
        Get
            Return 11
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
            Return 12
        End Get
    End Property

    Public Overrides ReadOnly Property Col_HSPhuongTien() As Integer
        Get
            Return 13
        End Get
    End Property


    Public Overrides ReadOnly Property Col_VC1_DonGiaCuoc As Integer
        Get
            Return 14
        End Get
    End Property
    Public Overrides ReadOnly Property Col_VC1_ThanhTienCuoc As Integer
        Get
            Return 15
        End Get
    End Property
    Public Overrides ReadOnly Property Col_VC2_CuLyTraCuoc As Integer
        Get
            Return 16
        End Get
    End Property
    Public Overrides ReadOnly Property Col_VC2_CuLy As Integer
        Get
            Return 17
        End Get
    End Property
    Public Overrides ReadOnly Property Col_VC2_LoaiDuong As Integer
        Get
            Return 18
        End Get
    End Property
    Public Overrides ReadOnly Property Col_DinhMucCaMay As Integer
        Get
            Return 19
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
            Return 20
        End Get
    End Property
    Public Overrides ReadOnly Property Col_GiaCuoc As Integer
        Get
            Return 21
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
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Col_BocXepLenTT As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Col_BocXepXuongDM As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Col_BocXepXuongTT As Integer
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property Col_CuocThem As Integer
        Get
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' On a material row this column holds the row's own product followed by one "+" term per leg
    ''' row. CellEndEdit keeps only the text before the first "+", so the row's own product must
    ''' never contain a "+".
    ''' </summary>
    Public Overrides ReadOnly Property Col_ThanhTienCoThue As Integer
        Get
            Return 23
        End Get
    End Property
    Public Overrides ReadOnly Property Col_HeSoDieuChinh As Integer
        Get
            Return 24
        End Get
    End Property

    Public Overrides ReadOnly Property Col_ThanhTienDieuChinhCoThue As Integer
        Get
            Return 25
        End Get
    End Property

    ''' <summary>
    ''' Index 38 still falls inside the A:AQ span that FillData clears.
    ''' </summary>
    Public Overrides ReadOnly Property Col_ThanhTienSauThue As Integer
        Get
            Return 38
        End Get
    End Property
    ''' <summary>
    ''' Rebuilds the active sheet from scratch. It clears the old rows, then writes one row per
    ''' distinct material. Under each material it inserts a row for every saved leg whose ParentKey
    ''' matches, and it extends the material's amount formula to add up those legs.
    ''' </summary>
    Public Overrides Sub FillData(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
        ' Zero-based row 5 is sheet row 6, the first data row. The value is a cursor: _FillDataRow
        ' advances it by reference, and the leg loop advances it too.
        Dim BeginRow As Integer = 5 'start row
        Dim sSort As Object
        ' Both sort orders start with the same three fields (code, name, unit), so identical
        ' triples end up next to each other, which the duplicate test further down relies on.
        If Converts.ToBool(AppMain.CurentHM.getProperties().Item("SapXepTheoTenVT", False, True), False) Then
            sSort = "TenVT, MSVT, DVTinh, GiaGoc, GiaTB"
        Else
            sSort = "MSVT, TenVT, DVTinh, GiaGoc, GiaTB"
        End If
        Dim chiTietVatTu() As DataRow = AppMain.CurentHM.CTVT.Data.Select("(LoaiHP='VL')AND(MSVT<>'ZV999')AND(VTGroup<>'TT')", sSort)
        Dim WSheet As SpreadsheetGear.IWorksheet = WBV.ActiveWorksheet
        ' One past the last used zero-based row, so the ranges below reach past all existing
        ' content.
        Dim n As Integer = WSheet.UsedRange.Row + WSheet.UsedRange.RowCount
        ' From sheet row 6 down, comments, contents and outline grouping are removed, but formats
        ' are kept.
        Dim rx As SpreadsheetGear.IRange = WSheet.Range("A" & BeginRow + 1 & ":AQ" & n + 1) 'Whole sheet
        rx.ClearComments()
        rx.ClearContents()
        rx.ClearOutline() 'Row outline
        ' From sheet row 8 down, everything including formats is wiped, so only rows 6 and 7 keep
        ' their formatting while rows are inserted around them.
        rx = WSheet.Range("A" & BeginRow + 3 & ":AQ" & n + 1) 'Whole sheet
        rx.Clear()
        rx.ClearFormats()
        WSheet.Range("A6:AL6").Borders(SpreadsheetGear.BordersIndex.EdgeTop).Color = System.Drawing.Color.Black
        WSheet.Cells("A2").Value = AppMain.BeginCTHeader & AppMain.MyCT.TenCT
        WSheet.Cells("A3").Value = AppMain.BeginHMHeader & AppMain.CurentHM.TenHM
        ' With no matching materials, the sheet is left cleared with only the two header cells
        ' filled in.
        If chiTietVatTu Is Nothing OrElse chiTietVatTu.Length <= 0 Then
        Else
            Dim STT As Integer = 1
            Dim lastNhomVC As String = ""
            Dim hmVC As String
            For i As Integer = 0 To chiTietVatTu.Length - 1
                ' This key has the same shape that GetCurData stores in CurrentKey and ParentKey:
                ' upper-cased code, name and unit joined by ConstDefinition.sp_iDataRow.
                hmVC = chiTietVatTu(i)("MSVT").ToString.ToUpper &
                    ConstDefinition.sp_iDataRow & chiTietVatTu(i)("TenVT") &
                    ConstDefinition.sp_iDataRow & chiTietVatTu(i)("DVTinh")
                ' Only a change of key starts a new material row, so consecutive duplicate rows in
                ' the table produce one row.
                If hmVC <> lastNhomVC Then
                    ' The material's own row is captured before _FillDataRow advances BeginRow,
                    ' because the leg formulas below have to point back at it.
                    Dim mainRow As Integer = BeginRow
                    ' The insert is made one row below the row about to be written, so each
                    ' written row pushes whatever lies beneath it further down.
                    WSheet.Range.Rows("A" & BeginRow + 2).EntireRow.Insert()
                    _FillDataRow(WBV, chiTietVatTu(i), STT, BeginRow)
                    STT += 1
                    lastNhomVC = hmVC
                    If AppMain.CurentHM.DataCuoc588 Is Nothing OrElse AppMain.CurentHM.DataCuoc588.Count <= 0 Then
                    Else
                        ' The match uses Contains, so a leg is taken whenever its ParentKey
                        ' includes this key as a substring.
                        Dim NhomCuocVC As List(Of CuocUser) = AppMain.CurentHM.DataCuoc588.FindAll(Function(x) x.ParentKey.Contains(hmVC))
                        If NhomCuocVC Is Nothing OrElse NhomCuocVC.Count <= 0 Then
                        Else
                            Dim wsCuoc588 As SpreadsheetGear.IWorksheet = WBV.ActiveWorksheet
                            ' The sum starts from the material row's own product, which
                            ' _FillDataRow has just written.
                            Dim sFormula As String = wsCuoc588.Cells(mainRow, Col_ThanhTienCoThue).Formula
                            For iCuoc As Integer = 0 To NhomCuocVC.Count - 1
                                wsCuoc588.Range.Rows("A" & BeginRow + 2).EntireRow.Insert()

                                ' Each leg row gets the same two product formulas as a material
                                ' row, each pointing at its own A1 row.
                                wsCuoc588.Cells(BeginRow, Col_GiaCuoc).Formula = "=" & mMath.ABCHex(Col_HSPhuongTien) & BeginRow + 1 & "*" _
                                   & mMath.ABCHex(Col_DinhMucCaMay) & BeginRow + 1 & "*" & mMath.ABCHex(Col_DonGiaCaMay) & BeginRow + 1
                                wsCuoc588.Cells(BeginRow, Col_ThanhTienCoThue).Formula = "=" & mMath.ABCHex(Col_VC1_CuLy) & BeginRow + 1 & "*" _
                                    & mMath.ABCHex(Col_GiaCuoc) & BeginRow + 1

                                wsCuoc588.Cells(BeginRow, Col_HeSoDieuChinh).Value = NhomCuocVC(iCuoc).HSDieuChinh
                                wsCuoc588.Cells(BeginRow, Col_KLDonVi).Value = NhomCuocVC(iCuoc).KLDonVi
                                wsCuoc588.Cells(BeginRow, Col_QuyDoi).Value = NhomCuocVC(iCuoc).KLQuyDoi
                                wsCuoc588.Cells(BeginRow, Col_NguonMua).Value = NhomCuocVC(iCuoc).NguonMua
                                wsCuoc588.Cells(BeginRow, Col_NhomHang).Value = NhomCuocVC(iCuoc).BacHang
                                wsCuoc588.Cells(BeginRow, Col_PhuongTien).Value = NhomCuocVC(iCuoc).PTVC
                                wsCuoc588.Cells(BeginRow, Col_VC1_CuLy).Value = NhomCuocVC(iCuoc).CuLy
                                wsCuoc588.Cells(BeginRow, Col_VC1_LoaiDuong).Value = NhomCuocVC(iCuoc).LoaiDuong
                                wsCuoc588.Cells(BeginRow, Col_HSPhuongTien).Value = NhomCuocVC(iCuoc).HSLoaiDuong
                                ' The leg does not keep its own value for this column; it reads
                                ' the material row's cell, so all legs follow the value computed
                                ' for the material.
                                wsCuoc588.Cells(BeginRow, Col_DinhMucCaMay).Formula = "=" & mMath.ABCHex(Col_DinhMucCaMay) & (mainRow + 1)

                                ' Once BeginRow has been incremented, it equals the A1 row number
                                ' of the leg just written. With a material at zero-based 5 and
                                ' legs at 6 and 7, the terms added are rows 7 and 8 of the
                                ' ThanhTienCoThue column.
                                BeginRow += 1
                                sFormula = sFormula & "+" & mMath.ABCHex(Col_ThanhTienCoThue) & BeginRow

                            Next

                            ' The material cell ends up as its own product plus one term per leg,
                            ' for example "=…6*…6+X7+X8" when the ThanhTienCoThue column is X.
                            wsCuoc588.Cells(mainRow, Col_ThanhTienCoThue).Formula = sFormula
                            wsCuoc588 = Nothing
                        End If
                    End If
                End If

            Next
        End If
        ' Column J (index 9) is the PhuongTien column. The Locked flag only has an effect while
        ' the sheet is protected.
        WSheet.Range("J6:J200").Locked = True
        WSheet = Nothing
    End Sub
    ''' <summary>
    ''' Writes one material row at RowIndex and then increments RowIndex, which the caller depends
    ''' on to place the next row. Computed defaults go in first, and the saved values from
    ''' DataCuoc588 then override them.
    ''' </summary>
    Private Sub _FillDataRow(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal DR As DataRow, ByVal STT As Integer, ByRef RowIndex As Integer)
        Dim WSheet As SpreadsheetGear.IWorksheet = WBV.ActiveWorksheet
        Dim CurVT, CurVTName, CurDVTinh As String
        Dim KLDVTinh As Double
        Dim KLQDoi As Double = 1
        Dim cSearch As String
        CurVT = Converts.ToStr(DR("MSVT"), "").Trim.ToUpper
        CurVTName = Converts.ToStr(DR("TenVT"), "").Trim
        CurDVTinh = Converts.ToStr(DR("DVTinh"), "").Trim
        ' These defaults hold unless the saved entry further down replaces them.
        Dim PhuongTien As String = "Ô tô tự đổ 5T"
        Dim HeSoLoaiDuong As Double = 1
        ' For tấn, kg and gam or gram, KLQDoi equals 10 / KLDVTinh; for kg, 10 / 0.001 = 10000.
        If CurDVTinh.ToLower = "tấn" Then
            KLDVTinh = 1
            KLQDoi = 10
        ElseIf CurDVTinh.ToLower = "kg" Then
            KLDVTinh = 1 / 1000
            KLQDoi = 10000
        ElseIf CurDVTinh.ToLower = "gam" Then
            KLDVTinh = 1 / 1000000
            KLQDoi = 10000000
        ElseIf CurDVTinh.ToLower = "gram" Then
            KLDVTinh = 1 / 1000000
            KLQDoi = 10000000
        ElseIf CurDVTinh.ToLower = "m3" Then
            KLDVTinh = 1
            KLQDoi = 10
        Else
            ' For any other unit, the material's density comes from VTInfos. For example, a
            ' density of 2.5 gives KLQDoi = 10 / 2.5 = 4. A missing or non-positive density leaves
            ' KLQDoi at 1 and KLDVTinh at that value.
            KLDVTinh = Converts.ToDbl(DGCollection.DGCollect.VTInfos(CurVT, "TyTrong"), 0)
            If KLDVTinh > 0 Then
                KLQDoi = 10 / KLDVTinh
            End If
        End If
        WSheet.Cells(RowIndex, Col_STT).Value = STT
        ' The leading apostrophe makes the spreadsheet store the code as text, so a code made only
        ' of digits keeps its exact characters.
        WSheet.Cells(RowIndex, Col_MSVT).Value = "'" & CurVT
        WSheet.Cells(RowIndex, Col_TenVT).Value = CurVTName
        WSheet.Cells(RowIndex, Col_DVTinh).Value = CurDVTinh

        WSheet.Cells(RowIndex, Col_KLDonVi).Value = KLDVTinh
        WSheet.Cells(RowIndex, Col_QuyDoi).Value = KLQDoi

        ' The old validation is deleted before a new one is added, so that the list rule is added
        ' to a cell that has none. Each list comes from a named range in the workbook.
        Dim Phuongtiens_Validate As SpreadsheetGear.IRange = WSheet.Cells(RowIndex, Col_PhuongTien)
        Phuongtiens_Validate.Validation.Delete()
        Phuongtiens_Validate.Validation.Add(SpreadsheetGear.ValidationType.List _
            , SpreadsheetGear.ValidationAlertStyle.Stop _
            , SpreadsheetGear.ValidationOperator.Between _
            , "=PhuongTiens", "")
        Phuongtiens_Validate.Value = PhuongTien
        WSheet.Cells(RowIndex, Col_HSPhuongTien).Value = HeSoLoaiDuong
        Dim NhomHang As SpreadsheetGear.IRange = WSheet.Cells(RowIndex, Col_NhomHang)
        NhomHang.Validation.Delete()
        NhomHang.Validation.Add(SpreadsheetGear.ValidationType.List _
            , SpreadsheetGear.ValidationAlertStyle.Stop _
            , SpreadsheetGear.ValidationOperator.Between _
            , "=nhomHang", "")
        ' The initial NhomHang is chosen by AutoDetectNhomHang from the material name and this
        ' sheet's NhomHang list, which InitNhomHang fills.
        NhomHang.Value = CuocOto.mCuocOto.AutoDetectNhomHang(CurVTName, Me.NhomHang)
        Dim PhuongTienVC1_LoaiDuong As SpreadsheetGear.IRange = WSheet.Cells(RowIndex, Col_VC1_LoaiDuong)
        PhuongTienVC1_LoaiDuong.Validation.Delete()
        PhuongTienVC1_LoaiDuong.Validation.Add(SpreadsheetGear.ValidationType.List _
            , SpreadsheetGear.ValidationAlertStyle.Stop _
            , SpreadsheetGear.ValidationOperator.Between _
            , "=LoaiDuongs", "")
        PhuongTienVC1_LoaiDuong.Value = "Loại 1"
        ' The formulas form a chain: GiaCuoc is the product of the three columns, ThanhTienCoThue
        ' is the distance times GiaCuoc, the adjusted amount is that times HeSoDieuChinh, and the
        ' final column divides the adjusted amount by QuyDoi. For example, with QuyDoi 10 and an
        ' adjusted amount of 500, the result is 50.
        WSheet.Cells(RowIndex, Col_GiaCuoc).Formula = "=" & mMath.ABCHex(Col_HSPhuongTien) & RowIndex + 1 & "*" _
           & mMath.ABCHex(Col_DinhMucCaMay) & RowIndex + 1 & "*" & mMath.ABCHex(Col_DonGiaCaMay) & RowIndex + 1
        ' On a fresh material row, TongCuLyTraCuoc is just the row's own distance. RangeChanged
        ' later widens it to include the leg rows.
        WSheet.Cells(RowIndex, Col_TongCuLyTraCuoc).Formula = "=" & mMath.ABCHex(Col_VC1_CuLy) & (RowIndex + 1)
        WSheet.Cells(RowIndex, Col_ThanhTienCoThue).Formula = "=" & mMath.ABCHex(Col_VC1_CuLy) & RowIndex + 1 & "*" _
            & mMath.ABCHex(Col_GiaCuoc) & (RowIndex + 1)
        WSheet.Cells(RowIndex, Col_ThanhTienDieuChinhCoThue).Formula = "=" & mMath.ABCHex(Col_ThanhTienCoThue) & RowIndex + 1 & "*" _
            & mMath.ABCHex(Col_HeSoDieuChinh) & (RowIndex + 1)
        WSheet.Cells(RowIndex, Col_ThanhTienSauThue).Formula = "=" & mMath.ABCHex(Col_ThanhTienDieuChinhCoThue) & RowIndex + 1 & "/" _
            & mMath.ABCHex(Col_QuyDoi) & (RowIndex + 1)
        cSearch = CurVT & ConstDefinition.sp_iDataRow & CurVTName & ConstDefinition.sp_iDataRow & CurDVTinh
        ' The saved entry is found by CurrentKey. This key is built from trimmed values, while
        ' FillData builds its leg key from untrimmed cells.
        Dim CurCuoc As CuocUser = AppMain.CurentHM.DataCuoc588.Find(Function(x) x.CurrentKey.Contains(cSearch))
        If CurCuoc Is Nothing Then
        Else
            WSheet.Cells(RowIndex, Col_KLDonVi).Value = CurCuoc.KLDonVi
            WSheet.Cells(RowIndex, Col_QuyDoi).Value = CurCuoc.KLQuyDoi
            WSheet.Cells(RowIndex, Col_NguonMua).Value = CurCuoc.NguonMua
            WSheet.Cells(RowIndex, Col_NhomHang).Value = CurCuoc.BacHang
            WSheet.Cells(RowIndex, Col_PhuongTien).Value = CurCuoc.PTVC
            WSheet.Cells(RowIndex, Col_VC1_CuLy).Value = CurCuoc.CuLy
            WSheet.Cells(RowIndex, Col_VC1_LoaiDuong).Value = CurCuoc.LoaiDuong
            WSheet.Cells(RowIndex, Col_HSPhuongTien).Value = CurCuoc.HSLoaiDuong
            WSheet.Cells(RowIndex, Col_HeSoDieuChinh).Value = CurCuoc.HSDieuChinh
        End If
        ' Advancing the cursor by reference is what lets FillData place the leg rows directly
        ' under this row.
        RowIndex += 1
        WSheet = Nothing
    End Sub
    ''' <summary>
    ''' When a distance is edited on a leg row, this rebuilds the leg's formulas and the owning
    ''' material's amount sum. The sum covers every leg found by walking up to the material row and
    ''' walking down to the next material or empty row.
    ''' </summary>
    Public Overrides Sub CellEndEdit(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal e As SpreadsheetGear.Windows.Forms.CellEndEditEventArgs)
        Dim txt As String = e.RangeSelection.Text
        ' Zero-based rows below 4 are treated as the header.
        If e.RangeSelection.Row >= 4 Then
            If e.RangeSelection.Column = Col_TongCuLyTraCuoc Or e.RangeSelection.Column = Col_VC1_CuLy Then
                ' The handler only acts on leg rows, meaning rows whose MSVT cell is empty.
                If e.RangeSelection.Worksheet.Cells(e.RangeSelection.Row, Col_MSVT).Value Is Nothing Then
                    e.RangeSelection.Worksheet.Cells(e.RangeSelection.Row, Col_GiaCuoc).Formula = "=" & mMath.ABCHex(Col_HSPhuongTien) & e.RangeSelection.Row + 1 & "*" _
                       & mMath.ABCHex(Col_DinhMucCaMay) & e.RangeSelection.Row + 1 & "*" & mMath.ABCHex(Col_DonGiaCaMay) & e.RangeSelection.Row + 1
                    e.RangeSelection.Worksheet.Cells(e.RangeSelection.Row, Col_ThanhTienCoThue).Formula = "=" & mMath.ABCHex(Col_VC1_CuLy) & e.RangeSelection.Row + 1 & "*" _
                        & mMath.ABCHex(Col_GiaCuoc) & (e.RangeSelection.Row + 1)
                    Dim lastNhomVC As Integer = 4
                    Dim sumVV1 As String = mMath.ABCHex(Col_ThanhTienCoThue) & (e.RangeSelection.Row + 1)
                    Dim iCur588 As Integer = 0
                    ' The upward walk stops at the first row with a code, which is the owning
                    ' material. Each leg row passed on the way is added to the sum. If no material
                    ' is found, iCur588 stays 0.
                    For i As Integer = e.RangeSelection.Row - 1 To lastNhomVC Step -1
                        If e.RangeSelection.Worksheet.Cells(i, Col_MSVT).Value IsNot Nothing AndAlso
                            e.RangeSelection.Worksheet.Cells(i, Col_MSVT).Value.ToString <> "" Then
                            iCur588 = i
                            Exit For
                        Else
                            sumVV1 = sumVV1 & "+" & mMath.ABCHex(Col_ThanhTienCoThue) & (i + 1)
                        End If
                    Next
                    ' Because AndAlso binds tighter than OrElse, the walk stops when a row has a
                    ' code or when its GiaCuoc cell is empty. All other rows are added as legs.
                    For i As Integer = e.RangeSelection.Row + 1 To WBV.ActiveWorksheet.UsedRange.RowCount
                        If e.RangeSelection.Worksheet.Cells(i, Col_MSVT).Value IsNot Nothing AndAlso
                            e.RangeSelection.Worksheet.Cells(i, Col_MSVT).Value.ToString <> "" OrElse
                            e.RangeSelection.Worksheet.Cells(i, Col_GiaCuoc).Value Is Nothing Then
                            Exit For
                        Else
                            sumVV1 = sumVV1 & "+" & mMath.ABCHex(Col_ThanhTienCoThue) & (i + 1)
                        End If
                    Next

                    ' For example, with a material at zero-based 5 and legs at 6 and 7, editing
                    ' row 7 gives sumVV1 "X8+X7". The material formula "=A6*B6+X7+X8" is cut at
                    ' its first "+" and becomes "=A6*B6+X8+X7".
                    Dim s588SumFormula As String = e.RangeSelection.Worksheet.Cells(iCur588, Col_ThanhTienCoThue).Formula
                    If s588SumFormula.LastIndexOf("+") >= 0 Then
                        s588SumFormula = s588SumFormula.Substring(0, s588SumFormula.IndexOf("+"))
                    End If
                    s588SumFormula = s588SumFormula & "+" & sumVV1
                    e.RangeSelection.Worksheet.Cells(iCur588, Col_ThanhTienCoThue).Formula = s588SumFormula
                End If
            End If
        End If
    End Sub
    Public Overrides Sub AfferAddRow(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal rowIndex As Integer)

    End Sub
    ''' <summary>
    ''' Reacts to any cell change. On CauHinh's price column it stores the new price and reloads the
    ''' price table. On data rows, the column that changed decides which dependent cells are
    ''' recomputed.
    ''' </summary>
    Public Overrides Sub RangeChanged(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal e As SpreadsheetGear.Windows.Forms.RangeChangedEventArgs)
        Dim txt As String = If(e.Range.Text, "")
        ' Column index 3 is column D, the price column that readDonGiaVanChuyen reads. Keying the
        ' stored value by cell address lets InitDonGiaVanChuyen write it back to the same cell.
        If WBV.ActiveSheet.Name = "CauHinh" AndAlso 6 <= WBV.ActiveCell.Row And WBV.ActiveCell.Column = 3 Then
            Dim sAddr As String = WBV.ActiveCell.Address
            If AppMain.CurentHM.DonGiaVanChuyen588.ContainsKey(sAddr) Then
                AppMain.CurentHM.DonGiaVanChuyen588(sAddr) = txt
            Else
                AppMain.CurentHM.DonGiaVanChuyen588.Add(sAddr, txt)
            End If
            ' readDonGiaVanChuyen reloads only when the table is empty, so the table is set to
            ' Nothing first to force a fresh read.
            isDonGiaChanged = True
            DonGiaVanChuyen = Nothing
            readDonGiaVanChuyen(WBV)
        End If
        Dim BeginRow = 4
        If e.Range.Row >= BeginRow Then
            ' A change of vehicle or NhomHang re-reads the row's total distance and refills the
            ' rate and adjustment factor from the lookup tables.
            If e.Range.Column = Col_PhuongTien OrElse e.Range.Column() = Col_NhomHang Then
                Dim CuLy As Object
                Dim PT As Object
                CuLy = e.Range.Worksheet.Cells(e.Range.Row, Col_TongCuLyTraCuoc).Value
                PT = e.Range.Worksheet.Cells(e.Range.Row, Col_PhuongTien).Value & ""
                If CuLy IsNot Nothing AndAlso e.Range.Worksheet.Cells(e.Range.Row, Col_TenVT).Value IsNot Nothing _
                    AndAlso e.Range.Worksheet.Cells(e.Range.Row, Col_DVTinh).Value IsNot Nothing Then
                    Dim cu As Double = Converts.ToDbl(CuLy, 0)
                    ' NhomHang is passed as GetDinhMucMay's third argument, so it is matched
                    ' against the CongTac text of the transport types.
                    Dim dm As Double = GetDinhMucMay(cu, PT, e.Range.Worksheet.Cells(e.Range.Row, Col_NhomHang).Value & "")
                    e.Range.Worksheet.Cells(e.Range.Row, Col_DinhMucCaMay).Value = dm
                    Dim HeSoDieuChinh = GetHeSoDieuChinh(cu)
                    e.Range.Worksheet.Cells(e.Range.Row, Col_HeSoDieuChinh).Value = HeSoDieuChinh
                End If
                'DonGiaVanChuyen
                If DonGiaVanChuyen.ContainsKey(PT) And
                     e.Range.Worksheet.Cells(e.Range.Row, Col_DonGiaCaMay).Value <> DonGiaVanChuyen(PT) And
                    (e.Range.Worksheet.Cells(e.Range.Row, Col_DonGiaCaMay).Value Is Nothing OrElse
                                                 0 < e.Range.Worksheet.Cells(e.Range.Row, Col_DonGiaCaMay).Value) Then
                    ' The unit price is only overwritten when the vehicle has a listed price, the
                    ' cell differs from it, and the cell is either empty or positive. A zero or
                    ' negative price that was typed in is left as it is.
                    e.Range.Worksheet.Cells(e.Range.Row, Col_DonGiaCaMay).Value = DonGiaVanChuyen(PT)
                End If
            ElseIf e.Range.Column = Col_VC1_LoaiDuong Then
                ' Road types missing from LoaiDuong2s fall back to a factor of 1.
                Dim hsLD As Double = 1
                If LoaiDuong2s.ContainsKey(txt) Then
                    hsLD = Converts.ToDbl(LoaiDuong2s(txt), 1)
                End If
                e.Range.Worksheet.Cells(e.Range.Row, Col_HSPhuongTien).Value = hsLD
            ElseIf e.Range.Column = Col_TongCuLyTraCuoc Or e.Range.Column = Col_VC1_CuLy _
                Then
                ' When a leg's distance changes, the owning material's TongCuLyTraCuoc is rebuilt
                ' as the sum of its own distance and the distances of all its legs.
                If e.Range.Worksheet.Cells(e.Range.Row, Col_MSVT).Value Is Nothing Then
                    Dim iVC1end As Integer = 0
                    ' Until the sheet is marked loaded, no downward scan is made, and the sum ends
                    ' at the edited row.
                    If AppMain.CurentHM.VL_CuocOto588_HasLoaded Then
                        For i As Integer = e.Range.Row To WBV.ActiveWorksheet.UsedRange.RowCount
                            If (e.Range.Worksheet.Cells(i, Col_MSVT).Value IsNot Nothing AndAlso
                                e.Range.Worksheet.Cells(i, Col_MSVT).Value.ToString <> "") OrElse
                                e.Range.Worksheet.Cells(i, Col_GiaCuoc).Value Is Nothing OrElse
                                e.Range.Worksheet.Cells(i, Col_GiaCuoc).Value = 0 Then
                                Exit For
                            Else
                                iVC1end = i
                            End If
                        Next
                    End If
                    Dim iVT588end As Integer = 0
                    ' The sum never ends above the edited row, even when the scan found no later
                    ' leg.
                    If iVC1end < e.Range.Row Then iVC1end = e.Range.Row
                    Dim s588SumFormula As String = mMath.ABCHex(Col_VC1_CuLy) & (iVC1end + 1)
                    ' Each term refers to the A1 row i, which is one row above zero-based row i,
                    ' so the walk also picks up the material row. For example, with the material
                    ' at 5 and legs at 6 and 7, the result is "=K8+K7+K6" when the VC1_CuLy column
                    ' is K.
                    For i As Integer = iVC1end To 4 Step -1
                        If e.Range.Worksheet.Cells(i, Col_MSVT).Value IsNot Nothing AndAlso
                            e.Range.Worksheet.Cells(i, Col_MSVT).Value.ToString <> "" Then
                            iVT588end = i
                            Exit For
                        End If
                        s588SumFormula = s588SumFormula & "+" & mMath.ABCHex(Col_VC1_CuLy) & (i)
                    Next
                    ' iVT588end is the material row found by the walk; if no code is found down to
                    ' row 4, it stays 0.
                    e.Range.Worksheet.Cells(iVT588end, Col_TongCuLyTraCuoc).Formula = "=" & s588SumFormula
                Else
                    ' On a material row, a distance edit recomputes the rate and adjustment factor
                    ' the same way a vehicle change does, but only when a vehicle is set.
                    Dim CuLy As Object = e.Range.Worksheet.Cells(e.Range.Row, Col_TongCuLyTraCuoc).Value
                    Dim PT As Object = e.Range.Worksheet.Cells(e.Range.Row, Col_PhuongTien).Value & ""
                    If CuLy IsNot Nothing AndAlso PT <> "" AndAlso e.Range.Worksheet.Cells(e.Range.Row, Col_TenVT).Value IsNot Nothing _
                    AndAlso e.Range.Worksheet.Cells(e.Range.Row, Col_DVTinh).Value IsNot Nothing Then
                        Dim cu As Double = Converts.ToDbl(CuLy, 0)
                        Dim dm As Double = GetDinhMucMay(cu, PT, e.Range.Worksheet.Cells(e.Range.Row, Col_NhomHang).Value & "")
                        e.Range.Worksheet.Cells(e.Range.Row, Col_DinhMucCaMay).Value = dm
                        Dim HeSoDieuChinh = GetHeSoDieuChinh(cu)
                        e.Range.Worksheet.Cells(e.Range.Row, Col_HeSoDieuChinh).Value = HeSoDieuChinh
                    End If
                    'DonGiaVanChuyen
                    If DonGiaVanChuyen.ContainsKey(PT) And
                         e.Range.Worksheet.Cells(e.Range.Row, Col_DonGiaCaMay).Value <> DonGiaVanChuyen(PT) And
                        (e.Range.Worksheet.Cells(e.Range.Row, Col_DonGiaCaMay).Value Is Nothing OrElse
                                                 0 < e.Range.Worksheet.Cells(e.Range.Row, Col_DonGiaCaMay).Value) Then
                        e.Range.Worksheet.Cells(e.Range.Row, Col_DonGiaCaMay).Value = DonGiaVanChuyen(PT)
                    End If
                End If
            Else
                ' A change that starts at column A and spans more than 1000 columns on a row
                ' without a code comes from a whole row. That row is set up as a new leg: values
                ' are copied from the row above and fresh formulas are written.
                If e.Range.Worksheet.Cells(e.Range.Row, Col_MSVT).Value Is Nothing AndAlso
                    e.Range.Column = 0 AndAlso e.Range.ColumnCount > 1000 Then
                    e.Range.Worksheet.Cells(e.Range.Row, Col_KLDonVi).Value = e.Range.Worksheet.Cells(e.Range.Row - 1, Col_KLDonVi).Value
                    e.Range.Worksheet.Cells(e.Range.Row, Col_QuyDoi).Value = e.Range.Worksheet.Cells(e.Range.Row - 1, Col_QuyDoi).Value
                    e.Range.Worksheet.Cells(e.Range.Row, Col_PhuongTien).Value = e.Range.Worksheet.Cells(e.Range.Row - 1, Col_PhuongTien).Value
                    e.Range.Worksheet.Cells(e.Range.Row, Col_NhomHang).Value = e.Range.Worksheet.Cells(e.Range.Row - 1, Col_NhomHang).Value
                    e.Range.Worksheet.Cells(e.Range.Row, Col_VC1_LoaiDuong).Value = e.Range.Worksheet.Cells(e.Range.Row - 1, Col_VC1_LoaiDuong).Value
                    e.Range.Worksheet.Cells(e.Range.Row, Col_HSPhuongTien).Value = e.Range.Worksheet.Cells(e.Range.Row - 1, Col_HSPhuongTien).Value
                    e.Range.Worksheet.Cells(e.Range.Row, Col_GiaCuoc).Formula = "=" & mMath.ABCHex(Col_HSPhuongTien) & e.Range.Row + 1 & "*" _
                   & mMath.ABCHex(Col_DinhMucCaMay) & e.Range.Row + 1 & "*" & mMath.ABCHex(Col_DonGiaCaMay) & e.Range.Row + 1
                    e.Range.Worksheet.Cells(e.Range.Row, Col_ThanhTienCoThue).Formula = "=" & mMath.ABCHex(Col_VC1_CuLy) & e.Range.Row + 1 & "*" _
                        & mMath.ABCHex(Col_GiaCuoc) & (e.Range.Row + 1)
                    ' The new leg's DinhMucCaMay is linked to the nearest material row above. If
                    ' there is none, the cell keeps whatever it has.
                    Dim iDinhMucMay As Integer = 0
                    For i As Integer = e.Range.Row To BeginRow Step -1
                        If e.Range.Worksheet.Cells(i, Col_MSVT).Value IsNot Nothing AndAlso
                            e.Range.Worksheet.Cells(i, Col_MSVT).Value.ToString <> "" Then
                            iDinhMucMay = i
                            Exit For
                        End If
                    Next
                    If 0 < iDinhMucMay Then
                        e.Range.Worksheet.Cells(e.Range.Row, Col_DinhMucCaMay).Formula = "=" & mMath.ABCHex(Col_DinhMucCaMay) & (iDinhMucMay + 1)
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Looks up a rate by transport type, NhomHang and distance band. Any missing input or failed
    ''' match returns 0.
    ''' </summary>
    Private Function GetDinhMucMay(ByVal culyVC As Double, ByVal tenPhuongTien As String, ByVal tenVatLieu As String) As Double
        If String.IsNullOrEmpty(tenVatLieu) Then Return 0
        If LoaiHinhVanChuyens IsNot Nothing AndAlso
            LoaiHinhVanChuyens.Count > 0 AndAlso
            tenPhuongTien IsNot Nothing Then
            ' FindAll returns an empty list rather than Nothing when there is no match. In that
            ' case the Find below yields Nothing and the method returns 0.
            Dim LoaiHinhVanChuyenPhu As List(Of LoaiHinhVanChuyen) = LoaiHinhVanChuyens.FindAll(Function(x) x.TenLoaiHinh.Contains(tenPhuongTien))
            If LoaiHinhVanChuyenPhu Is Nothing Then Return 0
            ' Only the first type whose CongTac contains the given text is used.
            Dim LoaiHinhVanChuyenDHC As LoaiHinhVanChuyen = LoaiHinhVanChuyenPhu.Find(Function(x) x.CongTac.Contains(tenVatLieu))
            If LoaiHinhVanChuyenDHC Is Nothing Then Return 0
            ' Bands are closed at their upper end: up to 1, then 1–5, 5–10, 10–15, 15–20 and above
            ' 20. For example, 7 falls in the third band and returns CuLy3.
            If culyVC <= 1 Then
                Return LoaiHinhVanChuyenDHC.CuLy1
            ElseIf 1 < culyVC AndAlso culyVC <= 5 Then
                Return LoaiHinhVanChuyenDHC.CuLy2
            ElseIf 5 < culyVC AndAlso culyVC <= 10 Then
                Return LoaiHinhVanChuyenDHC.CuLy3
            ElseIf 10 < culyVC AndAlso culyVC <= 15 Then
                Return LoaiHinhVanChuyenDHC.CuLy4
            ElseIf 15 < culyVC AndAlso culyVC <= 20 Then
                Return LoaiHinhVanChuyenDHC.CuLy5
            ElseIf 20 < culyVC Then
                Return LoaiHinhVanChuyenDHC.CuLy6
            End If
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Scales amounts down as distance grows, but only for one province. For any other selection
    ''' the factor is 1.
    ''' </summary>
    Private Function GetHeSoDieuChinh(ByVal culyVC As Double) As Double
        ' This is a substring test: it passes when the combo text is contained in the literal, not
        ' only when the two are equal.
        If "Hà Tĩnh".Contains(AppMain.cbTinhTP.Text) Then
            ' Band edges are closed at the top: up to 21 gives 1, up to 30 gives 0.95, up to 40
            ' gives 0.9, up to 70 gives 0.88, and above that 0.85. For example, 35 returns 0.9.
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
    'Get current value
    Public Overrides Sub GetCurData(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
        ' Replaces DataCuoc588 with a fresh snapshot of the active sheet. FillData, CopyCungDuong
        ' and _FillDataRow later read this snapshot to restore rows.
        isCellEndEdit = False
        If WBV.ActiveWorksheet.Name = "CauHinh" Then Return
        AppMain.CurentHM.DataCuoc588 = New List(Of CuocUser)
        Dim WSheet As SpreadsheetGear.IWorksheet = WBV.ActiveWorksheet
        ' UsedRange.Row is zero-based, so this is one past the last used row, and the loop reaches
        ' it inclusively.
        Dim MaxRows As Integer = WSheet.UsedRange.Row + WSheet.UsedRange.RowCount
        If MaxRows < 1 Then Return
        Dim CurVT, CurVTName As String
        Dim cuocNew As CuocUser
        Dim DonVi, curKey As String
        DonVi = ""
        curKey = ""
        For i As Integer = 1 To MaxRows
            CurVT = Converts.ToStr(WSheet.Cells(i, Col_MSVT).Value, "").Trim.ToUpper
            ' Rows with no vehicle are skipped entirely, whether they are material rows or legs.
            If Converts.ToStr(WSheet.Cells(i, Col_PhuongTien).Value, "").Trim = "" Then
            Else
                cuocNew = New CuocUser
                ' A row with a code becomes a parent entry with CurrentKey set. Its key is
                ' remembered for the rows that follow.
                If CurVT <> "" Then
                    cuocNew.STT = i
                    CurVTName = Converts.ToStr(WSheet.Cells(i, Col_TenVT).Value, "").Trim
                    DonVi = Converts.ToStr(WSheet.Cells(i, Col_DVTinh).Value, "").Trim
                    curKey = CurVT & ConstDefinition.sp_iDataRow & CurVTName & ConstDefinition.sp_iDataRow & DonVi
                    cuocNew.ParentKey = ""
                    cuocNew.CurrentKey = curKey
                    cuocNew.DonVi = DonVi
                    cuocNew.KLDonVi = Converts.ToDbl(WSheet.Cells(i, Col_KLDonVi).Value, 0) 'Khối lượng đơn vị
                    cuocNew.KLQuyDoi = Converts.ToDbl(WSheet.Cells(i, Col_QuyDoi).Value, 0)
                    cuocNew.NguonMua = Converts.ToStr(WSheet.Cells(i, Col_NguonMua).Value, "").Trim 'Nguồn mua
                    cuocNew.BacHang = Converts.ToStr(WSheet.Cells(i, Col_NhomHang).Value, "").Trim 'Bậc hàng
                    cuocNew.PTVC = Converts.ToStr(WSheet.Cells(i, Col_PhuongTien).Value, "").Trim 'Phương tiện vận chuyển
                    cuocNew.CuLy = Converts.ToDbl(WSheet.Cells(i, Col_VC1_CuLy).Value, 0) 'Cự Ly
                    cuocNew.LoaiDuong = Converts.ToStr(WSheet.Cells(i, Col_VC1_LoaiDuong).Value, "").Trim 'Loại đường
                    cuocNew.HSLoaiDuong = Converts.ToDbl(WSheet.Cells(i, Col_HSPhuongTien).Value, 0) 'Hệ số phương tiện
                    ' These cells are saved as formula text, not as values.
                    cuocNew.GiaCuoc = Converts.ToStr(WSheet.Cells(i, Col_GiaCuoc).Formula, "").Trim 'Giá cước vận chuyển
                    cuocNew.TTChiPhiCothue = Converts.ToStr(WSheet.Cells(i, Col_ThanhTienCoThue).Formula, "").Trim 'Thành tiền chi phí vật liệu có hao hụt và phụ gia
                    cuocNew.HSDieuChinh = Converts.ToDbl(WSheet.Cells(i, Col_HeSoDieuChinh).Value, 0) 'Hệ số điều chỉnh
                    cuocNew.GiaVCDieuChinh = Converts.ToStr(WSheet.Cells(i, Col_ThanhTienDieuChinhCoThue).Formula, "").Trim
                    cuocNew.GiaVCTruocThue = Converts.ToStr(WSheet.Cells(i, Col_ThanhTienSauThue).Formula, "").Trim
                    AppMain.CurentHM.DataCuoc588.Add(cuocNew)
                Else
                    cuocNew.STT = i
                    ' A leg takes the key of the last material row seen above it, so legs must
                    ' stay below their material. A row with a vehicle above the first material
                    ' gets an empty ParentKey.
                    cuocNew.ParentKey = curKey
                    cuocNew.CurrentKey = ""
                    cuocNew.DonVi = DonVi
                    cuocNew.KLDonVi = Converts.ToDbl(WSheet.Cells(i, Col_KLDonVi).Value, 0) 'Khối lượng đơn vị
                    cuocNew.KLQuyDoi = Converts.ToDbl(WSheet.Cells(i, Col_QuyDoi).Value, 0)
                    cuocNew.NguonMua = Converts.ToStr(WSheet.Cells(i, Col_NguonMua).Value, "").Trim 'Nguồn mua
                    cuocNew.BacHang = Converts.ToStr(WSheet.Cells(i, Col_NhomHang).Value, "").Trim  'Bậc hàng
                    cuocNew.PTVC = Converts.ToStr(WSheet.Cells(i, Col_PhuongTien).Value, "").Trim 'Phương tiện vận chuyển
                    cuocNew.CuLy = Converts.ToDbl(WSheet.Cells(i, Col_VC1_CuLy).Value, 0) 'Cự Ly
                    cuocNew.LoaiDuong = Converts.ToStr(WSheet.Cells(i, Col_VC1_LoaiDuong).Value, "").Trim 'Loại đường
                    cuocNew.HSLoaiDuong = Converts.ToDbl(WSheet.Cells(i, Col_HSPhuongTien).Value, 0) 'Hệ số phương tiện
                    cuocNew.HSDieuChinh = Converts.ToDbl(WSheet.Cells(i, Col_HeSoDieuChinh).Value, 0) 'Hệ số điều chỉnh
                    AppMain.CurentHM.DataCuoc588.Add(cuocNew)
                End If
            End If
        Next
        WSheet = Nothing
    End Sub
    ''' <summary>
    ''' Fills NhomHang from CauHinh cells J22 to J30, skipping blank cells. This only happens when
    ''' the list is empty, so a list that was already adjusted is kept.
    ''' </summary>
    Public Overrides Sub InitNhomHang(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
        If Me.NhomHang Is Nothing Or Me.NhomHang.Count = 0 Then 'No phải là khởi tạo lại vì có thể đã được điều chỉnh
            Dim WSheet As SpreadsheetGear.IWorksheet = WBV.ActiveWorkbook.Worksheets("CauHinh")
            For i As Integer = 22 To 30
                If WSheet.Cells(CStr("J" & i)).Value IsNot Nothing Then
                    Me.NhomHang.Add(WSheet.Cells(CStr("J" & i)).Value)
                End If
            Next
            WSheet = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Reads road types from CauHinh: names are in row 1 and factors in row 2 of the same column,
    ''' across ten columns, starting at ABCHex(1). A column with an empty name is skipped.
    ''' </summary>
    Public Overrides Sub InitLoaiDuong(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
        If Me.LoaiDuong2s Is Nothing Or Me.LoaiDuong2s.Count = 0 Then 'No phải là khởi tạo lại vì có thể đã được điều chỉnh
            Dim WSheet As SpreadsheetGear.IWorksheet = WBV.ActiveWorkbook.Worksheets("CauHinh")
            For i As Integer = 0 To 9
                If WSheet.Cells(CStr(mMath.ABCHex(i + 1) & "1")).Value IsNot Nothing Then
                    Me.LoaiDuong2s.Add(WSheet.Cells(CStr(mMath.ABCHex(i + 1) & "1")).Value, WSheet.Cells(CStr(mMath.ABCHex(i + 1) & "2")).Value)
                End If
            Next
            WSheet = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Restores the prices saved by RangeChanged into their CauHinh cells, then loads the price
    ''' table from those cells.
    ''' </summary>
    Public Overrides Sub InitDonGiaVanChuyen(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)

        Dim WSheet As SpreadsheetGear.IWorksheet = WBV.ActiveWorkbook.Worksheets("CauHinh")
        For Each _single As Object In AppMain.CurentHM.DonGiaVanChuyen588
            WSheet.Cells(CStr(_single.key)).Value = _single.value
        Next
        WSheet = Nothing
        readDonGiaVanChuyen(WBV)
    End Sub
    ''' <summary>
    ''' Builds a table from CauHinh rows 7 to 19 that maps each vehicle in column C to its price in
    ''' column D. It runs only when the table is empty or Nothing. Hashtable.Add rejects a duplicate
    ''' key, so vehicle names in C7:C19 must differ.
    ''' </summary>
    Public Overrides Sub readDonGiaVanChuyen(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
        If DonGiaVanChuyen Is Nothing OrElse DonGiaVanChuyen.Count = 0 Then 'No phải là khởi tạo lại vì có thể đã được điều chỉnh
            DonGiaVanChuyen = New Hashtable
            Dim WSheet As SpreadsheetGear.IWorksheet = WBV.ActiveWorkbook.Worksheets("CauHinh")
            For i As Integer = 7 To 19
                If WSheet.Cells(CStr("C" & i)).Value IsNot Nothing Then
                    DonGiaVanChuyen.Add(WSheet.Cells(CStr("C" & i)).Value, WSheet.Cells(CStr("D" & i)).Value)
                End If
            Next
            WSheet = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Copies a saved route onto the selected material row: its own leg rows take the saved legs,
    ''' a row is inserted under them per saved leg past them, and its legs past the saved ones go.
    ''' </summary>
    Public Overrides Sub CopyCungDuong(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal SelectedRowIndex As Integer, ByVal key As String)
        Dim WSheet As SpreadsheetGear.IWorksheet = WBV.ActiveWorksheet
        ' The target must be a material row, because the copied legs are placed relative to it.
        If String.IsNullOrEmpty(WSheet.Cells(SelectedRowIndex, Col_MSVT).Value) Then
            MsgBox("Xin hãy chọn dòng vật liệu chính.")
            Return
        End If
        If AppMain.CurentHM.DataCuoc588 IsNot Nothing AndAlso AppMain.CurentHM.DataCuoc588.Count > 0 Then
            ' The source material's own distance and road type are copied onto the selected row
            ' first.
            Dim DuongLK As List(Of CuocUser) = AppMain.CurentHM.DataCuoc588.FindAll(Function(x) x.CurrentKey.Contains(key))
            If DuongLK IsNot Nothing AndAlso DuongLK.Count > 0 Then
                WSheet.Cells(SelectedRowIndex, Col_VC1_CuLy).Value = DuongLK(0).CuLy
                WSheet.Cells(SelectedRowIndex, Col_VC1_LoaiDuong).Value = DuongLK(0).LoaiDuong
            End If
            ' DuongLK holds the source's legs, and DuongCu holds the selected material's current
            ' legs. Both come from DataCuoc588, so they reflect the last GetCurData rather than
            ' any unsaved edits.
            DuongLK = AppMain.CurentHM.DataCuoc588.FindAll(Function(x) x.ParentKey.Contains(key))
            If DuongLK IsNot Nothing AndAlso DuongLK.Count > 0 Then
                Dim myKey As String = Converts.ToStr(WSheet.Cells(SelectedRowIndex, Col_MSVT).Value, "").Trim.ToUpper & ConstDefinition.sp_iDataRow & WSheet.Cells(SelectedRowIndex, Col_TenVT).Value.Trim & ConstDefinition.sp_iDataRow & WSheet.Cells(SelectedRowIndex, Col_DVTinh).Value.Trim
                Dim DuongCu As List(Of CuocUser) = AppMain.CurentHM.DataCuoc588.FindAll(Function(x) x.ParentKey.Contains(myKey))
                For iC As Integer = 0 To DuongLK.Count - 1
                    ' Each leg goes directly under the previous one, so its one-based row is
                    ' SelectedRowIndex + iC + 2. The material's own legs are overwritten in place,
                    ' and a row is inserted for each leg past them.
                    If iC >= DuongCu.Count Then WSheet.Range(SelectedRowIndex + iC + 1, 0).EntireRow.Insert()
                    ' Borders are only redrawn when the selected row's bottom border has
                    ' ColorIndex 0.
                    If WSheet.Cells(SelectedRowIndex, 0).Borders(SpreadsheetGear.BordersIndex.EdgeBottom).ColorIndex = 0 Then
                        With WSheet.Range(String.Format("A{0}:AM{0}", SelectedRowIndex + iC + 1)).Borders(SpreadsheetGear.BordersIndex.EdgeBottom)
                            .LineStyle = SpreadsheetGear.LineStyle.None
                            .Color = Color.Black
                            .Weight = SpreadsheetGear.BorderWeight.Hairline
                        End With
                        With WSheet.Range(String.Format("A{0}:AM{0}", SelectedRowIndex + iC + 2)).Borders(SpreadsheetGear.BordersIndex.EdgeBottom)
                            .LineStyle = SpreadsheetGear.LineStyle.None
                            .Color = Color.Black
                            .Weight = SpreadsheetGear.BorderWeight.Medium
                        End With
                        Dim k As Integer = 0
                        Do
                            With WSheet.Range(SelectedRowIndex + iC + 1, k).Borders(SpreadsheetGear.BordersIndex.EdgeRight)
                                .LineStyle = SpreadsheetGear.LineStyle.None
                                .Color = Color.Black
                                .Weight = SpreadsheetGear.BorderWeight.Medium
                            End With
                            k += 1
                        Loop While k <= 38
                    End If
                    ' Only the distance and road type are copied onto each leg row. Other cells in
                    ' that row keep what they had.
                    WSheet.Cells(SelectedRowIndex + iC + 1, Col_VC1_CuLy).Value = DuongLK(iC).CuLy
                    WSheet.Cells(SelectedRowIndex + iC + 1, Col_VC1_LoaiDuong).Value = DuongLK(iC).LoaiDuong

                    ' Existing legs are already part of the material's sum, so only inserted legs
                    ' add a new term.
                    If iC >= DuongCu.Count Then
                        Dim sFormula As String = WSheet.Cells(SelectedRowIndex, Col_ThanhTienCoThue).Formula
                        ' Each inserted leg is added to the material row's amount.
                        sFormula = sFormula & "+" & mMath.ABCHex(Col_ThanhTienCoThue) & SelectedRowIndex + iC + 2
                        WSheet.Cells(SelectedRowIndex, Col_ThanhTienCoThue).Formula = sFormula
                    End If
                Next
                ' Its own legs past the saved route's count go.
                For iC As Integer = DuongLK.Count To DuongCu.Count - 1
                    ' Each delete moves the next surplus leg up into the same row, so the index
                    ' stays the same on every pass.
                    DeleteRow(WBV, SelectedRowIndex + DuongLK.Count + 1)
                Next
            End If
        End If
        ' The snapshot is retaken so that DataCuoc588 matches the rows after they were reshaped.
        GetCurData(WBV)
        WSheet = Nothing
    End Sub
    Public Overrides Sub CopyCungDuongHM(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal hmIndex As Integer)

    End Sub
    ''' <summary>
    ''' Removes a row after removing its terms from the owning material's two sum formulas. It then
    ''' redraws a border and retakes the snapshot.
    ''' </summary>
    Public Overrides Sub DeleteRow(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal SelectedRowIndex As Integer)
        Dim iParent As Integer = 0
        ' The walk starts at the row itself, so deleting a material row edits that row's own
        ' formulas before the row is deleted.
        For i As Integer = SelectedRowIndex To 4 Step -1
            If WBV.ActiveWorksheet.Cells(i, Col_MSVT).Value IsNot Nothing AndAlso WBV.ActiveWorksheet.Cells(i, Col_MSVT).Value.ToString <> "" Then
                iParent = i
                Dim fo As String = WBV.ActiveWorksheet.Cells(iParent, Col_TongCuLyTraCuoc).Formula
                ' Distance sums are written with the newest row first and a "+" after each term.
                ' For example, deleting zero-based row 7 removes "K8+" from "=K8+K7+K6", leaving
                ' "=K7+K6".
                fo = fo.Replace(mMath.ABCHex(Col_VC1_CuLy) & (SelectedRowIndex + 1) & "+", "")
                WBV.ActiveWorksheet.Cells(iParent, Col_TongCuLyTraCuoc).Formula = fo
                fo = WBV.ActiveWorksheet.Cells(iParent, Col_ThanhTienCoThue).Formula
                ' Amount sums add terms after the product. For example, deleting zero-based row 7
                ' removes "+X8" from "…+X7+X8".
                fo = fo.Replace("+" & mMath.ABCHex(Col_ThanhTienCoThue) & (SelectedRowIndex + 1), "")
                WBV.ActiveWorksheet.Cells(iParent, Col_ThanhTienCoThue).Formula = fo
                Exit For
            End If
        Next
        ' Once the row is deleted, the spreadsheet shifts references to the rows below it, so
        ' formulas pointing at later legs stay correct.
        WBV.ActiveWorksheet.Range(SelectedRowIndex, 0).EntireRow.Delete()
        ' The A1 row SelectedRowIndex is the zero-based row above the deleted one, and that row's
        ' bottom edge is the one being redrawn.
        If WBV.ActiveWorksheet.Cells(SelectedRowIndex - 1, 0).Borders(SpreadsheetGear.BordersIndex.EdgeBottom).ColorIndex = 0 Then
            With WBV.ActiveWorksheet.Range(String.Format("A{0}:AM{0}", SelectedRowIndex)).Borders(SpreadsheetGear.BordersIndex.EdgeBottom)
                .LineStyle = SpreadsheetGear.LineStyle.None
                .Color = Color.Black
                .Weight = SpreadsheetGear.BorderWeight.Medium
            End With
        End If
        GetCurData(WBV)
    End Sub


    ''' <summary>
    ''' Loads the transport types from the named range LoaiHinhVC on CauHinh, but only when the list
    ''' is empty. Each row that has a name contributes six distance-band rates and its CongTac text,
    ''' which GetDinhMucMay matches against.
    ''' </summary>
    Public Overrides Sub InitLoaiHinhVanChuyen(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
        If LoaiHinhVanChuyens Is Nothing Or LoaiHinhVanChuyens.Count = 0 Then ' khoi dong chuong trinh chi doc 1 lan nay
            Dim WSheet As SpreadsheetGear.IWorksheet = WBV.ActiveWorkbook.Worksheets("CauHinh")
            Dim RX As SpreadsheetGear.IRange = WBV.ActiveWorkbook.Names("LoaiHinhVC").RefersToRange
            ' RX.Row is zero-based, so A1 rows RX.Row + 1 to RX.Row + RowCount are the rows of LoaiHinhVC.
            Dim Begin_Row As Integer = RX.Row
            Dim Sheet_RowCount As Integer = RX.RowCount
            Dim End_Row As Integer = Begin_Row + Sheet_RowCount
            For i As Integer = Begin_Row + 1 To End_Row
                If WSheet.Cells(CStr("B" & i)).Value IsNot Nothing Then
                    Dim cur As New LoaiHinhVanChuyen
                    cur.TenLoaiHinh = WSheet.Cells(CStr("B" & i)).Value 'loại hình vận chuyển
                    ' Each cell from C to H must hold a number, because Double.Parse throws on
                    ' anything else.
                    cur.CuLy1 = Double.Parse(WSheet.Cells(CStr("C" & i)).Value) 'Cự ly level 1
                    cur.CuLy2 = Double.Parse(WSheet.Cells(CStr("D" & i)).Value) 'Cự ly level 2
                    cur.CuLy3 = Double.Parse(WSheet.Cells(CStr("E" & i)).Value) 'Cự ly level 3
                    cur.CuLy4 = Double.Parse(WSheet.Cells(CStr("F" & i)).Value) 'Cự ly level 4
                    cur.CuLy5 = Double.Parse(WSheet.Cells(CStr("G" & i)).Value) 'Cự ly level 5
                    cur.CuLy6 = Double.Parse(WSheet.Cells(CStr("H" & i)).Value) 'Cự ly level 6
                    cur.CongTac = WSheet.Cells(CStr("I" & i)).Value
                    LoaiHinhVanChuyens.Add(cur)
                End If
            Next
            WSheet = Nothing
        End If
    End Sub
    Public Overrides Sub HiddenCol(ByVal address As String)

    End Sub
    Public Overrides Sub ShowCol(ByVal address As String)

    End Sub
    Public Overrides Sub BindMenuItem(ByVal menuItem As System.Windows.Forms.ToolStripMenuItem)
    End Sub
End Class
