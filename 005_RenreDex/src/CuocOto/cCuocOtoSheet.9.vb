' Drives the road-freight sheet's dropdown editing and its recalculation. When the selection lands
' on the grade, vehicle or road-type column of a data row, a combo box is filled and laid over the
' selected cells. CalcAll groups the freight rows under each "VT" row and sums the route distance
' of each group. It then computes a base rate, after-tax and before-tax freight, and handling cost
' for each row. Each cost cell gets the value and a matching spreadsheet formula joined by
' sp_iCell. Every run ends by handing the VT rows' TongCuoc values to the current item's price
' collection.
Imports MiraLio
Imports MiraLio.Win32
Imports BrameNix
Imports FenveVia.Compression
Imports MiraLio.EtaData
Imports RenreDex.EtaMDB
Imports RenreDex.NhanCong.LuongCB
Imports BrameNix.TinhGiaNC
Imports MiraLio.Interfaces

Namespace CuocOto
Partial Public MustInherit Class cCuocOtoSheet
    Inherits MiraLio.cBaseSheet

        Friend Overridable Sub DoRangeSelectionChanged()
            ' The first argument is the selection size as text, so a 3-row by 2-column range gives
            ' "3R x 2C".
            RaiseRangeSelectionChanged(RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C", _
                                     Me.DataRow(RangeSelected.RowIndex), RangeSelected)
            Dim vIsShowCombo As Boolean = False
            Try
                ' Any column other than grade, vehicle or road type hides the combo and leaves at
                ' once.
                If (RangeSelected.ColumnIndex <> ColIndex_BacHang) And _
                    (RangeSelected.ColumnIndex <> ColIndex_PhuongTien) And _
                    (RangeSelected.ColumnIndex <> ColIndex_LoaiDuong) Then
                    If cb_Focus.Visible Then
                        cb_Focus.Visible = False
                    End If
                    Exit Sub
                End If

                ' Rows with index below 8 fall through with vIsShowCombo still False, so the combo
                ' is hidden at the end.
                If Me.RangeSelected.RowIndex >= 8 Then
                    Dim drFocus As DataRow = Me.DataRow(Me.RangeSelected.RowIndex)
                    ' These early returns skip the visibility step at the end, so the combo keeps
                    ' whatever visibility it already had.
                    If drFocus Is Nothing Then Exit Sub

                    If RangeSelected.ColumnIndex = ColIndex_BacHang Then
                        ' A grade can be picked only on rows whose Nhom cell is "VT".
                        If MiraLio.Converts.CellValue(drFocus, ColIndex_Nhom) <> "VT" Then Exit Sub
                    ElseIf RangeSelected.ColumnIndex = ColIndex_LoaiDuong Then
                        ' No road-type choice is offered when the vehicle-coefficient cell text
                        ' contains "*L".
                        If BrameNix.Converts.ToStr(MiraLio.Converts.CellValue(drFocus, ColIndex_HSPhuongTien, ""), "").Contains("*L") Then Exit Sub
                    End If

                    ' Each list is built once, on first use; all three are checked whichever
                    ' column is selected.
                    If BacHangsArr Is Nothing Then
                        InitBacHang()
                    End If
                    If PhuongTiensArr Is Nothing Then
                        InitHinhThucVC()
                    End If
                    If LoaiDuongsArr Is Nothing Then
                        InitLoaiDuong()
                    End If
                    vIsShowCombo = True
                    ' The flag stays set while the items and text are replaced, so the combo's
                    ' SelectedIndexChanged handling can tell these changes apart from a user
                    ' choice; it is cleared after the With block.
                    Me.Lock_cb_Focus_SelectedIndexChanged = True
                    With Me.cb_Focus
                        .Items.Clear()
                        Select Case RangeSelected.ColumnIndex
                            Case ColIndex_BacHang
                                .Items.AddRange(BacHangsArr)
                            Case ColIndex_PhuongTien
                                .Items.AddRange(PhuongTiensArr)
                            Case ColIndex_LoaiDuong
                                .Items.AddRange(LoaiDuongsArr)
                        End Select
                        ' The cell value is set as the combo's text, so a value that is not in the
                        ' list still shows.
                        Dim vStr As String = MiraLio.Converts.CellValue(drFocus, RangeSelected.ColumnIndex, Nothing)
                        .Text = vStr
                        ' The combo takes the selected range's location and size, so it covers
                        ' exactly the edited cell.
                        .Location = RangeSelected.Location
                        .Size = RangeSelected.Size
                    End With
                    Me.Lock_cb_Focus_SelectedIndexChanged = False
                End If
            Catch ex As Exception
                mEEr.Report(ex, "cCuocOto_KhanhHoa.DoRangeSelectionChanged")
            End Try

            ' This is reached on success and after a caught exception; in the exception case
            ' vIsShowCombo is still False, so the combo is hidden.
            If Not cb_Focus Is Nothing Then
                cb_Focus.Visible = vIsShowCombo
            End If
        End Sub
        Friend Sub RefreshMe()
            ' Order matters: CalcAll reads the _Data that FillData loads, and Draw shows the
            ' values CalcAll has just written.
            Call FillData()
            Call CalcAll()
            Call Draw(Nothing)
        End Sub
        Friend Function GetLuongNC() As Double
            If _Data Is Nothing Then Return 0
            ' Reads TongCuoc of the RowIndex 3 row, or 0 when there is no data or no such row.
            ' CalcAll's formulas number rows RowIndex+1, so this row is row 4 there, as in the Y4
            ' reference.
            Dim vRows() As System.Data.DataRow = _Data.Select("(RowIndex=" & 3 & ")")
            If vRows Is Nothing Then Return 0
            If vRows.Length = 0 Then Return 0
            Return ToDbl(vRows(0)("TongCuoc"), 0)
        End Function
        Friend Function GetThueVAT() As Double
            If _Data Is Nothing Then Return 0
            ' The RowIndex 4 row is row 5 in CalcAll's formulas, matching the Y5 used in the
            ' before-tax formula.
            Dim vRows() As System.Data.DataRow = _Data.Select("(RowIndex=" & 4 & ")")
            If vRows Is Nothing Then Return 0
            If vRows.Length = 0 Then Return 0
            Return ToDbl(vRows(0)("TongCuoc"), 0)
        End Function
        Friend Function GetHeSoDieuChinhGiaCuoc() As Double
            If _Data Is Nothing Then Return 0
            ' The RowIndex 5 row is row 6 in CalcAll's formulas, matching the Y6 that leads the
            ' after-tax formula.
            Dim vRows() As System.Data.DataRow = _Data.Select("(RowIndex=" & 5 & ")")
            If vRows Is Nothing Then Return 0
            If vRows.Length = 0 Then Return 0
            Return ToDbl(vRows(0)("TongCuoc"), 0)
        End Function
        Friend Overridable Function CalcRow(ByVal RowIndex As Integer) As Boolean
            ' Recomputes the whole sheet whatever RowIndex is, because route distances and group
            ' totals span many rows.
            Call CalcAll()
        End Function

        ''' <summary>The item's data of this sheet, taken again from the sheet once CalcAll is done (the road freight
        ''' grid's; a sheet that keeps its data elsewhere overrides it).</summary>
        Friend Overridable Function LayLaiGridDataHM() As StringHash
            Return AppMain.CurentHM.GridData_CuocOto(True)
        End Function

        ''' <summary>The item's freight prices that CalcAll fills from the totals (the road freight prices).</summary>
        Friend Overridable Function GiaCuocHM() As Hashtable
            Return AppMain.CurentHM.VL_CuocOto
        End Function

        Friend Overridable Function CalcAll() As Boolean
            Try
                If _Data Is Nothing Then Return False
                ' Rows with Nhom TH, LU or CH are left out, and the rest are sorted by RowIndex so
                ' that groups follow sheet order.
                Dim vRowsVC() As System.Data.DataRow = _Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
                If vRowsVC Is Nothing Then Return False
                If vRowsVC.Length = 0 Then Return False
                Dim DonVi As Double, HSBacHang As Double, BacHang As String
                Dim PhuongTien, PhuongTienOld As String
                Dim HSPhuongTien As Double
                ' RowMaps is rebuilt on every run.
                RowMaps = New System.Collections.Hashtable
                Dim vVatTuKey As String

                Dim LoaiDuong As String, Nhom As String = ""
                Dim CuLy As Double = 0
                Dim CuLyOld As Double = 0
                Dim TongCuLyRowIndex As Integer = -1
                Dim TongCuLy As Double
                Dim CuocCoBan As Double, CuocSauThue As Double, CuocTruocThue As Double
                Dim ThanhTienBocDo As Double, ChiPhiKhac As Double
                Dim vDr As System.Data.DataRow
                Dim RowIndex As Integer
                ' First pass: a "VT" row opens a group, and its CuLy starts that group's total
                ' distance.
                For i As Integer = 0 To vRowsVC.Length - 1
                    LoaiDuong = ToStr(vRowsVC(i)("Nhom"), "")
                    PhuongTienOld = ToStr(vRowsVC(i)("PhuongTien"), "")
                    CuLyOld = ToDbl(vRowsVC(i)("CuLy"), 0)
                    ' In this pass LoaiDuong holds the Nhom value.
                    If LoaiDuong = "VT" Then
                        If TongCuLyRowIndex >= 0 Then
                            For ii As Integer = TongCuLyRowIndex To i - 1
                                vRowsVC(ii)("TongCuLy") = TongCuLy
                            Next
                        End If
                        TongCuLyRowIndex = i
                        TongCuLy = CuLyOld
                    ElseIf LoaiDuong = "" Then
                        ' Only rows with an empty Nhom add their CuLy. Rows with any other Nhom
                        ' still receive the group total but add nothing to it. For example, VT 10
                        ' followed by two empty rows of 5 and 3 gives TongCuLy 18 on all three
                        ' rows.
                        TongCuLy += CuLyOld
                    End If
                Next
                ' This closes the last group, which has no following VT row to close it.
                If TongCuLyRowIndex >= 0 Then
                    For ii As Integer = TongCuLyRowIndex To vRowsVC.Length - 1
                        vRowsVC(ii)("TongCuLy") = TongCuLy
                    Next
                End If
                ' The TongCuLy writes are committed, and the rows are selected again with the same
                ' filter for the cost pass.
                _Data.AcceptChanges()

                Dim TongCuoc As String = "", TongCuocVC As String = ""
                Dim TongCuocRow As Double = 0
                vRowsVC = _Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
                If vRowsVC Is Nothing Then Return False
                If vRowsVC.Length = 0 Then Return False
                Dim RowIndexOld As Integer = -1
                Dim vTongCuocVCRowIndex As Integer = -1
                Dim vSTT As Integer
                For i As Integer = 0 To vRowsVC.Length - 1
                    vDr = vRowsVC(i)
                    Nhom = ToStr(vDr("Nhom"), "")
                    RowIndex = CInt(vDr("RowIndex"))
                    vSTT = ToDbl(MiraLio.Converts.CellValue(vRowsVC(i), ColIndex_STT, 0, True), 0)
                    If Nhom = "VT" Then
                        ' A new VT row closes the previous group by writing that group's total
                        ' onto the previous VT row.
                        If vTongCuocVCRowIndex >= 0 Then
                            ' When the groups are adjacent, only that VT row is summed. Otherwise
                            ' the sum runs from the previous VT row to the row above this one. For
                            ' example, a VT at index 10 and the next at 14 give SUM(Q11:Q14),
                            ' which covers indexes 10 to 13.
                            If RowIndex - RowIndexOld = 1 Then
                                TongCuocVC = "=Q" & (RowIndexOld + 1) & "+T" & (RowIndexOld + 1) & "+X" & (RowIndexOld + 1)
                                If Not CoTinhChiPhiBocDo Then
                                    TongCuocVC = "=Q" & (RowIndexOld + 1) & "+X" & (RowIndexOld + 1)
                                End If
                            ElseIf RowIndex - RowIndexOld > 1 Then
                                TongCuocVC = "=SUM(Q" & (RowIndexOld + 1) & ":Q" & RowIndex & ")+SUM(T" & (RowIndexOld + 1) & ":T" & RowIndex & ")+SUM(X" & (RowIndexOld + 1) & ":X" & RowIndex & ")"
                                ' Without handling cost, column T is left out of the group total.
                                If Not CoTinhChiPhiBocDo Then
                                    TongCuocVC = "=SUM(Q" & (RowIndexOld + 1) & ":Q" & RowIndex & ")+SUM(X" & (RowIndexOld + 1) & ":X" & RowIndex & ")"
                                End If
                            End If

                            vRowsVC(vTongCuocVCRowIndex)(ColIndex_TongCuoc) = TongCuocRow & sp_iCell & TongCuocVC
                        End If
                        ' DonVi and HSBacHang are set only on VT rows and carry over to the
                        ' following rows of the same group.
                        DonVi = ToDbl(vRowsVC(i)("KLDonVi"), 0)
                        HSBacHang = ToDbl(vRowsVC(i)("HSBacHang"), 0)
                        ' A coefficient of exactly 1 is replaced by the BacHangs entry for the
                        ' grade, unless the grade name ends in " 1". The new value is also written
                        ' back to the row.
                        If HSBacHang = 1 Then
                            BacHang = ToStr(vRowsVC(i)("BacHang"), "")
                            If Not BacHang.EndsWith(" 1") Then
                                If BacHangs.Count > 0 Then
                                    If BacHangs.ContainsKey(BacHang) Then
                                        HSBacHang = BacHangs(BacHang)
                                        vRowsVC(i)("HSBacHang") = HSBacHang
                                    End If
                                End If
                            End If
                        End If

                        vDr = vRowsVC(i)
                        RowIndexOld = RowIndex
                        vTongCuocVCRowIndex = i
                        TongCuocRow = 0

                        ' The key is code in upper case, name in lower case and unit in lower
                        ' case, joined by sp_iDataRow. For a duplicate key, the first RowIndex is
                        ' kept.
                        vVatTuKey = ToStr(MiraLio.Converts.GetCellValue(vRowsVC(i), "MSVT", ""), "").Trim.ToUpper & sp_iDataRow & _
                                ToStr(MiraLio.Converts.GetCellValue(vRowsVC(i), "TenVT", ""), "").Trim.ToLower & sp_iDataRow & _
             ToStr(MiraLio.Converts.GetCellValue(vRowsVC(i), "DVTinh", ""), "").Trim.ToLower

                        If Not vVatTuKey Is Nothing Then
                            If Not RowMaps.ContainsKey(vVatTuKey) Then
                                RowMaps.Add(vVatTuKey, RowIndex)
                            End If
                        End If
                    End If
                    ' From here on, LoaiDuong is the row's own road-type column.
                    LoaiDuong = ToStr(vRowsVC(i)("LoaiDuong"), "")

                    TongCuLy = ToDbl(vRowsVC(i)("TongCuLy"), 0)

                    ' A row with no route distance gets zero in every column from CuocCoBan
                    ' through ChiPhiKhac. Its locals are zeroed so it adds nothing to the group
                    ' total.
                    If TongCuLy <= 0 Then
                        For ii As Integer = ColIndex_CuocCoBan To ColIndex_ChiPhiKhac
                            vRowsVC(i)(ii) = 0
                        Next
                        CuocTruocThue = 0
                        ThanhTienBocDo = 0
                        ChiPhiKhac = 0
                    Else
                        PhuongTien = ToStr(vRowsVC(i)("PhuongTien"), "")
                        HSPhuongTien = ToDbl(vRowsVC(i)("HSPhuongTien"), 0)

                        CuLy = ToDbl(vRowsVC(i)("CuLy"), 0)

                        'Lay gia cuoc phu hop voi tong cu ly tuyen duong
                        CuocCoBan = nsCuoc(LoaiDuong, TongCuLy)

                        ' A vehicle whose PhuongTiens entry contains "*" is priced on the row's
                        ' own CuLy instead of the whole route's distance.
                        If PhuongTien <> "" Then
                            If PhuongTiens.ContainsKey(PhuongTien) Then
                                If ToStr(PhuongTiens(PhuongTien), "").Contains("*") Then
                                    CuocCoBan = nsCuoc(LoaiDuong, CuLy)
                                End If
                            End If
                        End If
                        vRowsVC(i)("CuocCoBan") = CuocCoBan
                        ' For example, adjustment 1, DonVi 2, grade 1, vehicle 1.2, CuLy 10 and
                        ' rate 5000 give 120000.
                        CuocSauThue = HSDieuChinhGiaCuoc * DonVi * HSBacHang * HSPhuongTien * CuLy * CuocCoBan

                        ' The formula mirrors the product. F and H point to the group's VT row,
                        ' while K, M and O point to the current row.
                        TongCuoc = "=Y6*F" & (RowIndexOld + 1) & "*H" & (RowIndexOld + 1) & "*K" & (RowIndex + 1) & "*M" & (RowIndex + 1) & "*O" & (RowIndex + 1)
                        vRowsVC(i)("CuocSauThue") = CuocSauThue & sp_iCell & TongCuoc

                        ' For example, 120000 with ThueVAT 0.1 gives about 109090.91.
                        CuocTruocThue = CuocSauThue / (1 + ThueVAT)
                        TongCuoc = "=P" & (RowIndex + 1) & "/(1+Y5)"
                        vRowsVC(i)("CuocTruocThue") = CuocTruocThue & sp_iCell & TongCuoc

                        Dim iDMNC As Double, iNoneDMNC As Double
                        iDMNC = ToDbl(vRowsVC(i)("DMNCBocDo"), 0)
                        iNoneDMNC = ToDbl(vRowsVC(i)("CuocNangHa"), 0)
                        ' For example, wage 200, DMNCBocDo 0.5 and CuocNangHa 30 with DonVi 2 give
                        ' (100+30)*2 = 260.
                        ThanhTienBocDo = (LuongNCBocXep * iDMNC + iNoneDMNC) * DonVi
                        TongCuoc = "=(Y4*R" & (RowIndex + 1) & "+S" & (RowIndex + 1) & ")*F" & (RowIndexOld + 1)
                        vRowsVC(i)("ThanhTienBocDo") = ThanhTienBocDo & sp_iCell & TongCuoc

                        ChiPhiKhac = ToDbl(vRowsVC(i)("ChiPhiKhac"), 0)
                    End If
                    ' A VT row restarts the group total with its own cost, and every later row of
                    ' the group adds to it.
                    If Nhom = "VT" Then
                        TongCuocRow = CuocTruocThue + _
                                      IIf(CoTinhChiPhiBocDo, ThanhTienBocDo, 0) + _
                                      ChiPhiKhac
                    Else
                        TongCuocRow += CuocTruocThue + _
                              IIf(CoTinhChiPhiBocDo, ThanhTienBocDo, 0) + _
                              ChiPhiKhac
                    End If
                    vDr = Nothing
                Next
                ' RowIndex now holds the last processed row, so the final group runs from the last
                ' VT row to the end.
                If vTongCuocVCRowIndex >= 0 Then
                    If RowIndex - RowIndexOld = 0 Then
                        TongCuocVC = "=Q" & (RowIndexOld + 1) & "+T" & (RowIndexOld + 1) & "+X" & (RowIndexOld + 1)
                        If Not CoTinhChiPhiBocDo Then
                            TongCuocVC = "=Q" & (RowIndexOld + 1) & "+X" & (RowIndexOld + 1)
                        End If
                    ElseIf RowIndex - RowIndexOld > 0 Then
                        ' The range ends at RowIndex+1 so that the last row itself is included.
                        ' For example, the last VT at index 20 and the last row at 23 give
                        ' SUM(Q21:Q24).
                        TongCuocVC = "=SUM(Q" & (RowIndexOld + 1) & ":Q" & (RowIndex + 1) & ")+SUM(T" & (RowIndexOld + 1) & ":T" & (RowIndex + 1) & ")+SUM(X" & (RowIndexOld + 1) & ":X" & (RowIndex + 1) & ")"
                        If Not CoTinhChiPhiBocDo Then
                            TongCuocVC = "=SUM(Q" & (RowIndexOld + 1) & ":Q" & (RowIndex + 1) & ")+SUM(X" & (RowIndexOld + 1) & ":X" & (RowIndex + 1) & ")"
                        End If
                    End If

                    vRowsVC(vTongCuocVCRowIndex)(ColIndex_TongCuoc) = TongCuocRow & sp_iCell & TongCuocVC
                End If

                Dim vGridData As StringHash = LayLaiGridDataHM()
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocOto.CalcAll")
                Return False
            Finally
                ' Being in Finally, this also runs after an early Return False or a caught
                ' exception. It passes the "Nhom='VT'" filter together with the code, name, unit
                ' and TongCuoc column names.
                If Not AppMain.CurentHM Is Nothing Then
                    With AppMain.CurentHM
                        .SetGiaCollections(GiaCuocHM(), Me._Data, "Nhom='VT'", "MSVT", "TenVT", "DVTinh", "TongCuoc")
                    End With
                End If
            End Try
        End Function

End Class
End Namespace
