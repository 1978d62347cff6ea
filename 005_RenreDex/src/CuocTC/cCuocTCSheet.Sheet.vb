' Builds lookups of the material rows, inserts a copied cost line under a material, keeps the
' interpolation method in _Infos, and draws the three bands at the top of the grid.
' LuuLaiVTDaTinhCuoc and DSVLs both key a material by its code, name and unit joined with
' sp_iDataRow. LuuLaiVTDaTinhCuoc stores the serialised rows of each key in VTDaTinhCuoc, and
' DSVLs stores each key's first RowIndex in _DSVLs. Each Draw_ method takes T by reference. It
' draws its rows at T, registers them with SheetView and moves T below them, so the bands stack
' when called in turn. Each band draws nothing once StartRow has scrolled past its rows.
Imports MiraLio.WelroVan
Imports BrameNix.ConstDefinition
Imports BrameNix.mEnums
Imports RenreDex.Zendaria.WelroVan.GridFunctions

' The shared grid's material lists, added cost lines, interpolation method and headings (cCuocTCSheet), as the
' Dien Bien sheet has them (the same kind of sheet).
Namespace CuocTC
Partial Public MustInherit Class cCuocTCSheet

        ''' <summary>
        ''' Lưu lại những VT đã được tính cước => tiết kiệm thời gian FillData
        ''' </summary>
        ''' <remarks></remarks>
        Friend Overridable Sub LuuLaiVTDaTinhCuoc()
            Try
                ' The table is reset first, so empty data or an early exit leaves it empty rather
                ' than holding entries from an earlier call.
                VTDaTinhCuoc = New Hashtable
                If _Data Is Nothing Then Exit Sub
                ' Totals, LU and heading rows are left out. Sorting by RowIndex makes the rows of
                ' one material adjacent, and the grouping below depends on that.
                Dim DRS() As DataRow = _Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
                If DRS.Length = 0 Then Exit Sub

                Dim CurentKey As String = ""
                Dim TempKey As String
                Dim CurentValue As String = ""

                Dim MSVT, TenVT, DonVi As String

                For i As Integer = 0 To DRS.Length - 1

                    With DRS(i)

                        'Key của Dic gồm : MSVT & sp_iDataRow & TenVT &sp_iDataRow & DVTinh
                        'chuyển về kiểu chữ IN để tránh xung đột với các kiểu chữ khác nhau
                        MSVT = Converts.ToStr(New Range(1, 1, Converts.ToStr(.Item("MSVT"), "")).Value, "").Trim.ToUpper
                        'Nếu MSVT trống thì bỏ qua
                        If MSVT = "" Then Continue For

                        TenVT = Converts.ToStr(New Range(1, 1, Converts.ToStr(.Item("TenVT"), "")).Value, "")
                        DonVi = Converts.ToStr(New Range(1, 1, Converts.ToStr(.Item("DVTinh"), "")).Value, "")
                        ' Only the code is trimmed and upper-cased. The name and unit go in as the
                        ' cell shows them, while DSVLs trims them.
                        TempKey = MSVT & sp_iDataRow & TenVT & sp_iDataRow & DonVi

                        'Nếu TempKey khác CurentKey thì thêm CurentKey và giá trị theo MSVT vào Hashtable
                        If TempKey <> CurentKey Then
                            'Nếu CurenKey rỗng lần đầu tiên chạy và tồn tại CurentKey trong Dic thì bỏ qua vì chưa có
                            'thêm nào được thay đổi giá trị
                            If CurentKey <> "" Then
                                ' A key is added only when its run ends. For example, rows keyed
                                ' A, A, B, A give A the first two rows joined by sp_oDataRow and B
                                ' the third. The later run of A is dropped because A is already
                                ' present.
                                If Not VTDaTinhCuoc.ContainsKey(CurentKey) Then
                                    VTDaTinhCuoc.Add(CurentKey, CurentValue)
                                End If
                            End If
                            ' A new key starts a new group holding only this row's text.
                            CurentValue = MiraLio.Converts.DataRow2Str(DRS(i), -1)
                            'Lưu lại CurentKey để kiểm tra CurentKey và TempKey ở vòng lặp sau
                            CurentKey = TempKey
                        Else
                            'Nếu bằng CurentKey thì thêm dữ liệu từ CurentRow nối tiếp vào CurentValue
                            CurentValue &= sp_oDataRow & MiraLio.Converts.DataRow2Str(DRS(i), -1)
                        End If
                    End With
                Next

                'Add Curent vào Dic vì không add ở trong Loop
                If CurentKey <> "" Then
                    ' The last group never meets a differing key inside the loop, so it is flushed
                    ' here.
                    If Not VTDaTinhCuoc.ContainsKey(CurentKey) Then
                        VTDaTinhCuoc.Add(CurentKey, CurentValue)
                    End If
                End If
            Catch ex As Exception
                ' Errors are reported and swallowed, so VTDaTinhCuoc keeps whatever groups were
                ' added before the failure.
                mEEr.Report(ex, "cCuocTCSheet.LuuLaiVTDaTinhCuoc", "", Nothing)
            End Try
        End Sub

        Friend Overridable Function DSVLs() As Hashtable
            ' With no data or no 'VT' rows the function returns Nothing rather than an empty
            ' table, and _DSVLs keeps its previous value.
            If _Data Is Nothing Then
                Return Nothing
            End If

            Dim DRS() As DataRow = _Data.Select("Nhom='VT'")

            If DRS Is Nothing Then
                Return Nothing
            ElseIf DRS.Length = 0 Then
                Return Nothing
            End If

            Dim DSVT As New Hashtable
            Dim Key As String

            For i As Integer = 0 To DRS.Length - 1

                With DRS(i)
                    ' Here the code is trimmed and upper-cased, and the name and unit are trimmed.
                    Key = Converts.ToStr(.Item("MSVT"), "").Trim.ToUpper & sp_iDataRow & Converts.ToStr(.Item("TenVT"), "").Trim & sp_iDataRow & Converts.ToStr(.Item("DVTinh"), "").Trim
                    ' For a duplicate key the first row found wins, and the value stored is that
                    ' row's RowIndex item as it is.
                    If Not DSVT.ContainsKey(Key) Then
                        DSVT.Add(Key, .Item("RowIndex"))
                    End If
                End With
            Next
            DRS = Nothing
            ' The result is cached in _DSVLs as well as returned.
            _DSVLs = DSVT
            Return DSVT
        End Function

        Friend Overridable Function ThemDongCuoc(ByVal RowIndex As Integer, Optional ByVal UnReDo As Boolean = True) As Boolean
            Try
                ' This finds the material that the new line belongs to: the last 'VT' row at or
                ' above RowIndex. For example, with 'VT' rows 5 and 9 and RowIndex 12, row 9 is
                ' copied.
                Dim DRS() As DataRow = _Data.Select("(Nhom='VT')AND(RowIndex<=" & RowIndex & ")", "RowIndex")

                ' With no material row above RowIndex nothing is changed.
                If DRS Is Nothing Then Return False
                If DRS.Length = 0 Then Return False

                Dim DR As DataRow = DRS(DRS.Length - 1)

                Dim UrAction As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing
                ' A copy of the whole table is taken before any change. At the end it is stored
                ' with a copy taken after, so one undo step restores the table.
                If UnReDo Then UrAction = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""), Nothing, Nothing)
                ' This inserts one row directly below RowIndex.
                DRS = RowAdd(RowIndex + 1, 1)
                If DRS IsNot Nothing Then
                    If DRS.Length > 0 Then
                        For i As Integer = 0 To DRS.Length - 1
                            With DRS(i)
                                ' Copying code, name and unit makes the new line share the
                                ' material's key, so both lookups group it with that material.
                                .Item(ColIndex_MSVT) = DR.Item(ColIndex_MSVT)
                                .Item(ColIndex_TenVT) = DR.Item(ColIndex_TenVT)
                                .Item(ColIndex_DVTinh) = DR.Item(ColIndex_DVTinh)
                            End With
                        Next
                        ' Only the new row is recalculated, but the base CalcRow falls back to
                        ' CalcAll.
                        CalcRow(RowIndex + 1)
                    End If
                End If
                ' The work item reloads the grid data before the scroll map is refreshed and the
                ' grid redrawn. Draw is given no Graphics.
                LayLaiGridDataHM()
                RefreshScrollMap()
                Dim g As Graphics = Nothing
                Draw(g)
                If UnReDo Then _UnRedo.Store(UrAction, MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""))
            Catch ex As Exception
                ' Errors are reported under this name and swallowed, and the undo step is then not
                ' stored.
                mEEr.Report(ex, "GridCuocVC.mnu_ChenDong_Click", "", Nothing)
            End Try

        End Function

        ''' <summary>The work item takes the transport-charge grid's data again (the river sheet: the river grid's).</summary>
        Friend Overridable Sub LayLaiGridDataHM()
            ' This passes True to the work item's reload of the transport-charge grid data.
            AppMain.CurentHM.get_GridData_CuocTC(True)
        End Sub

        Friend Overridable Property PPNoiSuy() As PPNoiSuyEnum
            Get
                ' Linear interpolation is the fallback when _Infos is missing, empty or has no
                ' "PPNoiSuy" key.
                If _Infos Is Nothing Then Return PPNoiSuyEnum.TuyenTinh
                If _Infos.Count = 0 Then Return PPNoiSuyEnum.TuyenTinh
                If Not _Infos.ContainsKey("PPNoiSuy") Then Return PPNoiSuyEnum.TuyenTinh
                Dim TempStr As String = _Infos.Item("PPNoiSuy", "", True)
                ' The stored text is matched by its ending, ignoring case, so any prefix before
                ' the name still matches. Any other text gives linear.
                If TempStr.ToLower.EndsWith("can_duoi") Then Return PPNoiSuyEnum.Can_Duoi
                If TempStr.ToLower.EndsWith("can_tren") Then Return PPNoiSuyEnum.Can_Tren
                Return PPNoiSuyEnum.TuyenTinh
            End Get
            Set(ByVal value As PPNoiSuyEnum)
                If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
                ' The enum name is stored through ToString, which the getter reads back by its
                ' ending. An existing key is overwritten and a missing one is added.
                If _Infos.ContainsKey("PPNoiSuy") Then
                    _Infos.Item("PPNoiSuy", "", True) = value.ToString
                Else
                    _Infos.Add("PPNoiSuy", value.ToString)
                End If
            End Set
        End Property

    Friend Overridable Sub Draw_TieuDeBang(ByRef gr As System.Drawing.Graphics, ByRef T As Integer)
        ' The title rows are at the top and are skipped once StartRow is past row 2.
        If StartRow <= 2 Then
            Dim Hi As Integer
            Dim rw As System.Data.DataRow()
            rw = _Data.Select("(RowIndex>=" & StartRow & ")AND(Nhom='TH')", "RowIndex")
            Dim w As Integer
            ' w is the sum of all column widths, so each title spans the whole table and not only
            ' the visible columns.
            For j As Integer = 0 To (ColWidths.Length - 1)
                w += ColWidth(j)
            Next
            ' L starts left of the row header by the widths of the columns before StartColumn.
            ' For example, RowHeaderWidth 40, StartColumn 1 and ColWidth(0) 30 give L=10.
            Dim L As Integer = RowHeaderWidth 'Bo cot
            For j As Integer = 0 To StartColumn - 1
                L -= ColWidth(j)
            Next
            For j As Integer = 0 To rw.Length - 1
                With rw(j)
                    Dim idx As Integer = .Item("RowIndex")
                    Hi = .Item("Height")
                    ' A negative stored height skips the text, and the check before the T update
                    ' leaves T unchanged for that row.
                    If Hi >= 0 Then
                        Dim s As String = BrameNix.Converts.ToStr(.Item("STT"), "")
                        Dim d As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
                        d.FromStr(1, 1, s)
                        s = d.Value
                        If s <> "" Then
                            ' The row height is the height of the text wrapped at w-3, with
                            ' minimums of 26, 20 and 24 for rows 0, 1 and 2. For example, a
                            ' measured 18 on row 0 gives 26. Empty text keeps the stored Height.
                            Hi = gr.MeasureString(s, d.Font, New SizeF(w - 3, 100), d.StringFormat).Height
                            If idx = 0 Then
                                If Hi < 26 Then Hi = 26
                            ElseIf idx = 1 Then
                                If Hi < 20 Then Hi = 20
                            ElseIf idx = 2 Then
                                If Hi < 24 Then Hi = 24
                            End If
                            'viet stt
                            Dim r As Rectangle = New Rectangle(L + 3, T + 1, w - 3, Hi - 2)
                            gr.DrawString(s, d.Font, New System.Drawing.SolidBrush(System.Drawing.Color.Black), r, d.StringFormat)
                        End If
                        Dim rh As New Rectangle(L, T, w, Hi)
                    End If
                    'STT Cot
                    Dim r2 As Rectangle = New Rectangle(-2, T, RowHeaderWidth + 4, Hi)
                    ' The row header shows the 1-based row number.
                    gr.DrawString((idx + 1), mFonts.HeaderFont, Brushes.Black, r2, MiraLio.mStringFormats.StrFormatBottomCenter)
                    '----------------------------------------
                    SheetView.RowAdd(idx, New System.Drawing.Rectangle(0, T, RowHeaderWidth, Hi))
                    '--------------------------
                    SheetView.ReDrawRowHeaderCell(gr, idx, T, RowHeaderWidth, Hi)
                    '------------------------
                    If Hi > 0 Then T += Hi
                    ' T moves past the row, then a separator is drawn under its header cell.
                    gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
                End With
            Next
        End If
    End Sub

        Friend Overridable Sub Draw_LU(ByRef gr As Graphics, ByRef T As Integer)
            ' The LU band begins no later than row 3, so it is skipped once StartRow is past 3.
            If StartRow > 3 Then Return
            Dim drs() As DataRow = _Data.Select("(RowIndex>=" & StartRow & ")AND(Nhom='LU')", "RowIndex")
            If drs.Length = 0 Then Return
            Dim dr As DataRow
            Dim ID As Integer
            Dim H As Integer, W As Integer
            Dim L As Integer, R As Rectangle

            'LU:
            dr = drs(0)
            ' Only the first LU row at or after StartRow is drawn.
            ID = CInt(dr("RowIndex"))
            H = dr("Height")
            ' A hidden row draws nothing and leaves T unchanged. Otherwise the band always uses
            ' the default row height, whatever height is stored.
            If H < 0 Then Return
            H = DefaultRowHeight
            Dim s As String = Converts.ToStr(dr("ChiPhiKhac"), "")
            If s <> "" Then
                Dim sz As SizeF = gr.MeasureString(s, mFonts.CellFont, New SizeF(500, 30))
                ' The ChiPhiKhac text is a label placed to the left of the TongCuoc column. Its
                ' box is the measured width plus 8 px, so text 92 px wide gives a box starting 100
                ' px left of that column.
                W = sz.Width + 8
                L = SheetView.ColLeft(ColIndex_TongCuoc, -1) - W
                R = New Rectangle(L + 3, T + 1, W - 3, H - 2)
                gr.DrawString(s, mFonts.CellFont, Brushes.Black, R, mStringFormats.StrFormatMiddleRight)
                R = New Rectangle(L, T, W, H)
            End If

            'Draw Header Cell:
            R = New Rectangle(-2, T, RowHeaderWidth + 4, H)
            gr.DrawString((ID + 1), mFonts.HeaderFont, Brushes.Black, R, mStringFormats.StrFormatBottomCenter)
            L = SheetView.ColLeft(ColIndex_TongCuoc, -1)
            R = New Rectangle(L, T + 1, MyBase.ColWidth(ColIndex_TongCuoc), H - 1)
            'Draw Chính:
            Dim Value As String = Converts.ToStr(dr("TongCuoc"), "")

            ' The format depends on the row index. Rows 3 and 13 show whole numbers, row 4 a
            ' percentage and row 5 a plain number. In each case a value of zero or less is filled
            ' with the error brush.
            Select Case ID
                Case 3, 13
                    'Error cell for empty value:
                    If Converts.ToDbl(Value, 0) <= 0 Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, MyBase.ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, MyBase.ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    End If
                    gr.DrawRectangle(Pens.Black, New Rectangle(L, T, MyBase.ColWidth(ColIndex_TongCuoc), H - 3))
                    Value = Converts.FormatDouble(Converts.ToDbl(Value, 0), 0, False, True)
                    If Value <> "" Then gr.DrawString(Value, mFonts.CellFont, Brushes.Black, R, mStringFormats.StrFormatMiddleRight)
                Case 4
                    If Converts.ToDbl(Value, 0) <= 0 Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, MyBase.ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, MyBase.ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    End If
                    gr.DrawRectangle(Pens.Black, New Rectangle(L, T, MyBase.ColWidth(ColIndex_TongCuoc), H - 3))
                    ' A fraction becomes a percentage, so 0.1 shows as "10%". A value already
                    ' ending in "%" is shown unchanged.
                    If Value.EndsWith("%") = False Then Value = (100 * Converts.ToDbl(Value, 0)) & "%"
                    If Value <> "" Then gr.DrawString(Value, mFonts.CellFont, Brushes.Black, R, mStringFormats.StrFormatMiddleRight)
                Case 5
                    If Converts.ToDbl(Value, 0) <= 0 Then
                        gr.FillRectangle(ErrorCellBrush, New Rectangle(L + 1, T + 1, MyBase.ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    Else
                        gr.FillRectangle(EnableCellBrush, New Rectangle(L + 1, T + 1, MyBase.ColWidth(ColIndex_TongCuoc) - 1, H - 3))
                    End If
                    gr.DrawRectangle(Pens.Black, New Rectangle(L, T, MyBase.ColWidth(ColIndex_TongCuoc), H - 3))
                    ' Value is a String, so the Double becomes its text form, and its "." is then
                    ' replaced by the app's decimal separator.
                    Value = Converts.ToDbl(Value, 0)
                    Value = Value.Replace(".", AppMain.Derchar)
                    If Value <> "" Then gr.DrawString(Value, mFonts.CellFont, Brushes.Black, R, mStringFormats.StrFormatMiddleRight)
            End Select
            'ADD and DRAW LINE:
            SheetView.RowAdd(ID, New Rectangle(0, T, RowHeaderWidth, H))
            SheetView.ReDrawRowHeaderCell(gr, ID, T, RowHeaderWidth, H)
            If H > 0 Then T += H
            gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)

        End Sub

        Friend Overridable Sub Draw_TieuDeCot(ByRef gr As Graphics, ByRef T As Integer)
            ' The column heading row is at row 4 or above and is skipped once StartRow is past 4.
            If StartRow > 4 Then Return
            Dim s As String
            Dim W As Integer, R As Rectangle
            Dim ID As Integer
            '=============================================================================
            Dim drs() As DataRow = _Data.Select("(Nhom='CH')AND(RowIndex>=" & StartRow & ")", "RowIndex")
            If drs.Length = 0 Then Return
            ID = CInt(drs(0)("RowIndex"))
            Dim H As Integer = 0

            '-----------------------------------------------
            H = DefaultRowHeight

            '------------------------------------------------------------------------
            For j As Integer = ColIndex_State To ColIndex_TongCuoc
                ' The height is the tallest bold heading among columns wider than 7 px, including
                ' columns scrolled off to the left. It never falls below the default row height.
                If ColWidths(j) > 7 Then
                    s = New Range(1, 1, Converts.ToStr(drs(0)(j), "")).Value
                    If s <> "" Then
                        H = Math.Max(H, gr.MeasureString(s, mFonts.BaseFonts_BaseBold, New Size(MyBase.ColWidth(j), 100)).Height)
                    End If
                End If
            Next
            '------------------------------------------------------------------------
            W = RowHeaderWidth
            ' Only columns from StartColumn on are drawn, starting at the row header's edge.
            ' Columns 1 px wide or less are not drawn, but their width still moves W.
            For j As Integer = StartColumn To ColIndex_TongCuoc
                If ColWidths(j) > 1 Then
                    s = New Range(1, 1, Converts.ToStr(drs(0)(j), "")).Value
                    If s <> "" Then
                        R = New Rectangle(W, T, MyBase.ColWidth(j), H)
                        gr.FillRectangle(AppMain.Brush_ColTitleBG, R)
                        gr.DrawRectangle(Pens.Black, R)
                        gr.DrawString(s, mFonts.BaseFonts_BaseBold, Brushes.Black, R, mStringFormats.StrFormatMiddleCenter)
                    End If
                End If
                W += MyBase.ColWidth(j)
            Next
            ' The header band is filled 5 px taller than the row.
            gr.FillRectangle(HeaderGridBrush, 0, T, RowHeaderWidth, H + 5)
            R = New Rectangle(-2, T, RowHeaderWidth + 4, H)
            gr.DrawString((ID + 1), mFonts.HeaderFont, Brushes.Black, R, mStringFormats.StrFormatBottomCenter)

            SheetView.RowAdd(ID, New Rectangle(0, T, RowHeaderWidth, H))
            SheetView.ReDrawRowHeaderCell(gr, ID, T, RowHeaderWidth, H)
            T += H
            ' The measured height is recorded at RowHeights index 4, whatever ID the heading row
            ' has.
            RowHeights(4) = H

        End Sub

End Class
End Namespace
