' Checks each work row of the grid's data against its price breakdown and writes the results into
' the rows themselves. Unit mismatches go into a compressed per-row info hash as cell colours and
' tooltip text. Price mismatches go into the serialized cell strings as a background colour.
' ShowToolTip_Check later reads those same stored colours and texts for the selected cell, so both
' sides must agree on column numbers and keys. Find turns a keyword into a DataTable filter
' through FindNext and KeyWordsToSQL, wraps around once when nothing is found, then scrolls
' VScrollBar1, rebuilds RangeSelected and redraws, while a timer grows RangeSelected one row or
' column per tick.
Imports MiraLio.WelroVan
Imports MiraLio.EtaData
Imports System.Drawing
Imports System.Windows.Forms
Imports ElriNia

Partial Public Class GridTLQT
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Kiểm tra các cell đơn giá có bị sai lệch 
    ''' </summary>
    ''' <param name="DrawWhenOK">True for vẽ lại khi có cell được đánh dấu lỗi</param>
    Friend Sub DanhDauSaiLechDG(Optional ByVal DrawWhenOK As Boolean = True, Optional ByVal MaxRowCountCanDo As Integer = 0)
        ' Every row is rechecked from scratch: colours are first reset to white and set again only
        ' where a check fails, so a corrected row loses its mark on the next call. Changed records
        ' whether any stored string actually differs, so Draw runs only when something changed and
        ' DrawWhenOK allows it. Any exception is reported and the method returns without drawing.
        Try
            If Not DanhDauSaiLechDG_Enabled Then Exit Sub
            ' A limit of 10 or less, including the default 0, means no limit; for example
            ' MaxRowCountCanDo 500 skips the whole check on a sheet with 600 rows.
            If MaxRowCountCanDo > 10 AndAlso TLData.RowCount > MaxRowCountCanDo Then Exit Sub
            Dim GiaTriMacDinh As String
            ' GiaTriMacDinh first holds this project property and is later reused as a scratch
            ' string for each cell's raw text.
            GiaTriMacDinh = BrameNix.Converts.ToStr(MyGD.getProperties.Item("TuDongTinhLaiDonGia", "", True), "")
            If GiaTriMacDinh = "True;True;True;True" Then Exit Sub
            Dim Changed As Boolean = False
            Dim RowA() As DataRow
            ' Only rows whose MSCV is neither empty nor the 'Ñ' value are checked.
            RowA = TLData.Data.Select("(MSCV<>'')AND(MSCV<>'Ñ')")
            If RowA Is Nothing = False AndAlso RowA.Length > 0 Then
                Dim RI As Integer
                Dim Infos As New StringHash("")
                Dim i As Integer
                Dim JRange As New Range(-1, -1, 0, 0)
                Dim HPCV As New RenreDex.Zendaria.EtaData.cHPCV("")
                Dim mscv, dvt As String
                Dim dgvl, dgvlp, dgnc, dgm As Double

                For i = 0 To RowA.Length - 1
                    With RowA(i)
                        ' RI is the row's position in the grid and is what FormulaDonGiaIsError
                        ' compares a formula's row reference against.
                        RI = CInt(.Item("RowIndex"))
                        mscv = BrameNix.Converts.ToStr(.Item("MSCV"), "").Trim.ToUpper
                        dvt = BrameNix.Converts.ToStr(GetCellValue(RowA(i), "DVTinh", Nothing, False), "")

                        ' Columns 21, 22 and 23 hold the coefficients for material, labour and
                        ' machine; a missing or non-numeric value becomes 0, which the divisions
                        ' below treat as 1.
                        Dim hsVL As Double = BrameNix.Converts.ToDbl(.Item(21), 0)
                        Dim hsNC As Double = BrameNix.Converts.ToDbl(.Item(22), 0)
                        Dim hsM As Double = BrameNix.Converts.ToDbl(.Item(23), 0)

                        ' Infos is a compressed key/value string per row, where keys "BGColor_n"
                        ' and "ToolTip_n" carry the colour and tooltip of grid column n.
                        Infos = New StringHash(FenveVia.Compression.CompressFuns.DeCompressString(.Item("Infos"), ""))

                        ' Resetting columns 4 to 16 to white clears earlier marks before the new
                        ' check; only column 4 can be set again below.
                        For j As Integer = 4 To 16
                            Infos.Item("BGColor_" & j) = "White"
                        Next j
                        ' Rows coded "TT" skip the unit check and their Infos is never written
                        ' back, so the reset above has no lasting effect for them.
                        If mscv <> "TT" Then
                            ' When the code is not found in the price collection no unit is
                            ' compared and column 4 stays white.
                            Dim duLieuDonGia As ElriNia.CongViec = DGCollection.DGCollect.getDonGias(mscv)
                            If Not duLieuDonGia Is Nothing Then
                                ' The comparison ignores case and surrounding spaces, so "m3" and
                                ' " M3 " match.
                                If duLieuDonGia.DVTinh.Trim.ToUpper <> dvt.Trim.ToUpper Then
                                    'Đánh dấu sai lệch đơn vị tính
                                    Infos.Item("BGColor_" & 4) = BrameNix.Converts.Color2Hex(DanhDauSaiLechDG_Color)
                                    Infos.Item("ToolTip_" & 4) = _
                                        "Đơn vị tính của công tác '" & mscv & "' theo đơn giá là '" & duLieuDonGia.DVTinh.Trim & "'"
                                End If
                            End If
                            ' Changed is decided by comparing the old and new compressed strings;
                            ' the new string is stored either way.
                            If BrameNix.Converts.ToStr(.Item("Infos"), "") <> FenveVia.Compression.CompressFuns.CompressString(Infos.ToString, "") Then Changed = True
                            .Item("Infos") = FenveVia.Compression.CompressFuns.CompressString(Infos.ToString, "")
                        End If

                        Dim tempFormula As String

                        'Đơn giá vật liệu
                        GiaTriMacDinh = BrameNix.Converts.ToStr(.Item("DGVL"), "")
                        ' FromStr parses the stored cell text so that Value gives its number and
                        ' Formula its formula. The value is divided by the coefficient to get the
                        ' base price: a value of 120 with hsVL 1.2 gives 100, and with hsVL 0 the
                        ' 120 is used as is.
                        JRange.FromStr(1, 1, GiaTriMacDinh)
                        dgvl = BrameNix.Converts.ToDbl(JRange.Value, 0) / IIf(hsVL <> 0, hsVL, 1)
                        tempFormula = JRange.Formula

                        'Đơn giá vật liệu phụ
                        GiaTriMacDinh = BrameNix.Converts.ToStr(.Item("DGVLp"), "")
                        JRange.FromStr(1, 1, GiaTriMacDinh)
                        ' The auxiliary material price is divided by the same material coefficient
                        ' hsVL as the main material price.
                        dgvlp = BrameNix.Converts.ToDbl(JRange.Value, 0) / IIf(hsVL <> 0, hsVL, 1)
                        Dim tempFormulap As String = JRange.Formula

                        'Đơn giá nhân công
                        GiaTriMacDinh = BrameNix.Converts.ToStr(.Item("DGNC"), "")
                        JRange.FromStr(1, 1, GiaTriMacDinh)
                        dgnc = BrameNix.Converts.ToDbl(JRange.Value, 0) / IIf(hsNC <> 0, hsNC, 1)
                        Dim tempFormula_NC As String = JRange.Formula

                        'Đơn giá Máy
                        GiaTriMacDinh = BrameNix.Converts.ToStr(.Item("DGM"), "")
                        JRange.FromStr(1, 1, GiaTriMacDinh)
                        dgm = BrameNix.Converts.ToDbl(JRange.Value, 0) / IIf(hsM <> 0, hsM, 1)
                        Dim tempFormula_T As String = JRange.Formula

                        GiaTriMacDinh = BrameNix.Converts.ToStr(.Item("VTs"), "")
                        ' The cHPCV is rebuilt from the row's stored VTs text, and its three Tinh
                        ' calls run before its DGVL, DGVLp, DGNC and DGM are read as the reference
                        ' prices below.
                        HPCV = New RenreDex.Zendaria.EtaData.cHPCV(GiaTriMacDinh)
                        HPCV.TinhGiaVLKC()
                        HPCV.TinhGiaVLKP()
                        HPCV.TinhGiaMayKhac()

                        Dim IsError As Boolean = False
                        IsError = False
                        ' A fresh Range is built from the original cell text so only its
                        ' background colour changes before it is serialized back. The price
                        ' difference is checked first, and the formula is checked only when the
                        ' price is within DanhDauSaiLechDG_Epsilon.
                        JRange = New Range(BrameNix.Converts.ToStr(.Item("DGVL"), ""))
                        JRange.BackColor = Color.White
                        If HPCV.VatLieuCs Is Nothing = False Then
                            ' The comparison runs only when the breakdown has a material list;
                            ' with a breakdown price of 100, a cell price of 100.5 and an epsilon
                            ' of 0.1, the difference 0.5 marks the cell.
                            If Math.Abs(HPCV.DGVL - dgvl) > DanhDauSaiLechDG_Epsilon Then
                                JRange.BackColor = DanhDauSaiLechDG_Color
                                IsError = True
                            End If
                        End If
                        If IsError = False Then
                            ' Material price formulas are expected to reference coefficient column
                            ' V, labour formulas column W and machine formulas column X, each on
                            ' the same row.
                            If FormulaDonGiaIsError(tempFormula, "V", RI) Then
                                JRange.BackColor = DanhDauSaiLechDG_Color
                                IsError = True
                            End If
                        End If
                        ' Writing JRange.ToString back stores the colour inside the cell string
                        ' itself, which is where ShowToolTip_Check later reads it.
                        If BrameNix.Converts.ToStr(.Item("DGVL"), "") <> JRange.ToString Then Changed = True
                        .Item("DGVL") = JRange.ToString

                        IsError = False
                        ' The auxiliary material price gets the same two-step check, and its
                        ' formula is also expected to reference column V.
                        JRange = New Range(BrameNix.Converts.ToStr(.Item("DGVLp"), ""))
                        JRange.BackColor = Color.White
                        If HPCV.VatLieuPs Is Nothing = False Then
                            If Math.Abs(HPCV.DGVLp - dgvlp) > DanhDauSaiLechDG_Epsilon Then
                                JRange.BackColor = DanhDauSaiLechDG_Color
                                IsError = True
                            End If
                        End If
                        If IsError = False Then
                            If FormulaDonGiaIsError(tempFormulap, "V", RI) Then
                                JRange.BackColor = DanhDauSaiLechDG_Color
                                IsError = True
                            End If
                        End If
                        If BrameNix.Converts.ToStr(.Item("DGVLp"), "") <> JRange.ToString Then Changed = True
                        .Item("DGVLp") = JRange.ToString

                        IsError = False
                        ' Labour price check against the breakdown's labour list, with formulas
                        ' expected to reference column W.
                        JRange = New Range(BrameNix.Converts.ToStr(.Item("DGNC"), ""))
                        JRange.BackColor = Color.White
                        If HPCV.NhanCongs Is Nothing = False Then
                            If Math.Abs(HPCV.DGNC - dgnc) > DanhDauSaiLechDG_Epsilon Then
                                JRange.BackColor = DanhDauSaiLechDG_Color
                                IsError = True
                            End If
                        End If
                        If IsError = False Then
                            If FormulaDonGiaIsError(tempFormula_NC, "W", RI) Then
                                JRange.BackColor = DanhDauSaiLechDG_Color
                                IsError = True
                            End If
                        End If
                        If BrameNix.Converts.ToStr(.Item("DGNC"), "") <> JRange.ToString Then Changed = True
                        .Item("DGNC") = JRange.ToString

                        IsError = False
                        ' Machine price check against the breakdown's machine list, with formulas
                        ' expected to reference column X.
                        JRange = New Range(BrameNix.Converts.ToStr(.Item("DGM"), ""))
                        JRange.BackColor = Color.White
                        If HPCV.Mays Is Nothing = False Then
                            If Math.Abs(HPCV.DGM - dgm) > DanhDauSaiLechDG_Epsilon Then
                                JRange.BackColor = DanhDauSaiLechDG_Color
                                IsError = True
                            End If
                        End If
                        If IsError = False Then
                            If FormulaDonGiaIsError(tempFormula_T, "X", RI) Then
                                JRange.BackColor = DanhDauSaiLechDG_Color
                                IsError = True
                            End If
                        End If
                        If BrameNix.Converts.ToStr(.Item("DGM"), "") <> JRange.ToString Then Changed = True
                        .Item("DGM") = JRange.ToString

                    End With
                Next i
            End If
            RowA = Nothing
            ' Draw is skipped when nothing changed, so repeated checks of an unchanged sheet do
            ' not repaint.
            If Changed And DrawWhenOK Then
                Draw()
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTLQT.DanhDauSaiLechDG")
        End Try
    End Sub

    ''' <summary>
    ''' Trả về True nếu công thức tính đơn giá không đúng
    ''' </summary>
    ''' <param name="Formula">Công thức tính đơn giá</param>
    ''' <param name="cotHS">Cột hệ số, V nếu là cột Đơn giá vật liệu, W nếu là cột Đơn giá nhân công hoặc X nếu là cột đơn giá máy</param>
    ''' <param name="RowIndex">Chỉ số dòng</param>
    Private Function FormulaDonGiaIsError(ByVal Formula As String, ByVal cotHS As String, ByVal RowIndex As Integer) As Boolean
        ' Empty or missing formulas count as correct, so a plain number in a price cell is never
        ' marked by this check.
        If Formula Is Nothing Then Return False
        If Formula = "" Then Return False
        Try
            If Formula.StartsWith("=") Then Formula = Formula.Substring(1)
            Dim arr() As String
            arr = Split(Formula, "*")
            ' Only a formula of exactly two factors split on "*" is checked; one factor or three
            ' or more return False. The second factor must be the coefficient column letter
            ' followed by the one-based row number: for RowIndex 9 and cotHS "W", "=120*W10"
            ' passes, while "=120*W9", "=120*X10", "=*W10", "=120*W" and "=120*W0" are errors.
            If arr.Length = 2 Then
                If arr(0) = "" Then Return True
                If arr(1).Length <= 1 Then Return True
                If arr(1).StartsWith(cotHS) = False Then Return True
                If arr(1).Substring(1) = "0" Then Return True
                ' Non-integer suffixes such as "W10a" or "W1.5" are errors before the row number
                ' is compared.
                If MiraLio.Checks.IsInt(arr(1).Substring(1)) = False Then Return True
                If BrameNix.Converts.ToDbl(arr(1).Substring(1), 0) <> (RowIndex + 1) Then Return True
            End If
            Return False
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "FormulaDonGiaIsError")
            ' A failure while checking is reported and treated as not an error, so the cell is
            ' left unmarked.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Trả về biểu thức SQL để tìm kiếm cột tên cột theo từ khóa
    ''' </summary>
    ''' <param name="TenCot"> Tên cột dữ liệu (Trong CSDL)</param>
    ''' <param name="KeyWords"> Từ khóa</param>
    ''' <param name="IsNum">True nếu dữ liệu thuộc dạng số</param>
    ''' <param name="Match">Kiểu tìm kiếm</param>
    ''' <returns> trả về chuỗi SQL để tìm kiếm theo từ khóa</returns>
    Private Function KeyWordsToSQL(ByVal TenCot As String, ByVal KeyWords As String, ByVal IsNum As Boolean, ByVal Match As BrameNix.mEnums.FindMatchEnum) As String
        ' For numeric columns the keyword must parse with the invariant culture, so "1.5" is
        ' accepted while "1,5" returns an empty string, which FindNext treats as no match; the
        ' keyword is then inserted as typed.
        If IsNum Then
            Dim so As Double
            If Not Double.TryParse(KeyWords, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, so) Then Return ""
            Return "(" & TenCot & " = " & KeyWords & ")"
        Else
            ' Single quotes are doubled so a keyword such as "L'x" stays inside the quoted literal
            ' of the filter.
            KeyWords = Replace(KeyWords, "'", "''")
            Dim arr() As String
            ' Commas split the keyword into terms; only the first term gets the anchor of the
            ' match mode, and every further non-empty term must occur anywhere, joined with AND.
            ' BeginWith with "ab,cd" on TenCV gives "(TenCV LIKE 'ab%')AND(TenCV LIKE '%cd%')".
            arr = Split(KeyWords, ",")
            Select Case Match
                ' Equals compares the whole keyword, commas included, without splitting.
                Case BrameNix.mEnums.FindMatchEnum.Equals
                    Return "(" & TenCot & " = '" & KeyWords & "')"
                Case BrameNix.mEnums.FindMatchEnum.BeginWith
                    KeyWordsToSQL = "(" & TenCot & " LIKE '" & arr(0) & "%')"
                    If arr.Length > 1 Then
                        For i As Integer = 1 To arr.Length - 1
                            If arr(i) <> "" Then
                                KeyWordsToSQL &= "AND(" & TenCot & " LIKE '%" & arr(i) & "%')"
                            End If
                        Next i
                    End If
                Case BrameNix.mEnums.FindMatchEnum.Containts
                    KeyWordsToSQL = "(" & TenCot & " LIKE '%" & arr(0) & "%')"
                    If arr.Length > 1 Then
                        For i As Integer = 1 To arr.Length - 1
                            If arr(i) <> "" Then
                                KeyWordsToSQL &= "AND(" & TenCot & " LIKE '%" & arr(i) & "%')"
                            End If
                        Next i
                    End If
                Case BrameNix.mEnums.FindMatchEnum.EndWith
                    KeyWordsToSQL = "(" & TenCot & " LIKE '%" & arr(0) & "')"
                    If arr.Length > 1 Then
                        For i As Integer = 1 To arr.Length - 1
                            If arr(i) <> "" Then
                                KeyWordsToSQL &= "AND(" & TenCot & " LIKE '%" & arr(i) & "%')"
                            End If
                        Next i
                    End If
                ' Any other match mode falls back to an exact comparison of the whole keyword.
                Case Else
                    Return "(" & TenCot & " = '" & KeyWords & "')"
            End Select
        End If
    End Function

    ''' <summary>
    ''' Tìm ô có chuỗi con từ Ô hiện tại
    ''' </summary>
    ''' <param name="KeyWord"> Chuỗi con cần tìm</param>
    ''' <param name="ColIndex">Chỉ số cột [0..n]</param>
    ''' <param name="CurrentRowIndex">Chỉ số hàng [0..n]</param>
    ''' <param name="Match">Kiểu so sánh</param>
    ''' <param name="Direction">Hướng: Up nếu quét lên, Down nếu quét xuống và None nếu quét cả hai</param>
    ''' <returns> Trả về hàng tìm được gần nhất, nếu không tìm được trả về -1</returns>
    Friend Function FindNext(ByVal KeyWord As String, ByVal ColIndex As Integer, ByVal CurrentRowIndex As Integer, ByVal Match As BrameNix.mEnums.FindMatchEnum, ByVal Direction As BrameNix.mEnums.VDirectionEnum) As Integer
        ' Returns the RowIndex of the nearest matching row: the highest RowIndex below the start
        ' when searching Up, otherwise the lowest above it. The label lets the All case rerun
        ' every check once with the new start values.
        Try
TimLai:
            If KeyWord = "" Then Return -1
            If ColIndex < 0 Then Return -1
            If TLData Is Nothing Then Return -1
            If TLData.Data Is Nothing Then Return -1
            If TLData.Data.Rows.Count = 0 Then Return -1
            Dim LastRowIndex As Integer = TLData.LastRowIndex
            If Direction = BrameNix.mEnums.VDirectionEnum.Down Then
                ' Searching down from the last row finds nothing below it.
                If CurrentRowIndex = LastRowIndex Then Return -1
            ElseIf Direction = BrameNix.mEnums.VDirectionEnum.Up Then
                If CurrentRowIndex = 0 Then Return 0
            End If
            Dim tBien As String = ""
            Dim ISNUM As Boolean = False
            Dim tempSQL As String
            ' Only grid columns 0 to 4 and 13 to 16 map to data columns, and any other column
            ' returns -1; only STT is searched as a number.
            Select Case ColIndex
                Case 0 : tBien = "State"
                Case 1 : tBien = "STT" : ISNUM = True
                Case 2 : tBien = "MSCV"
                Case 3 : tBien = "TenCV"
                Case 4 : tBien = "DVTinh"
                Case 13 : tBien = "DGVL"
                Case 14 : tBien = "DGVLp"
                Case 15 : tBien = "DGNC"
                Case 16 : tBien = "DGM"
            End Select
            If tBien = "" Then Return -1
            tempSQL = KeyWordsToSQL(tBien, KeyWord, ISNUM, Match)
            If tempSQL = "" Then Return -1

            ' A negative CurrentRowIndex searches all rows; All uses the same "greater than" bound
            ' as Down.
            If CurrentRowIndex >= 0 Then
                If Direction = BrameNix.mEnums.VDirectionEnum.Up Then
                    tempSQL &= "AND(RowIndex<" & CurrentRowIndex & ")"
                Else
                    tempSQL &= "AND(RowIndex>" & CurrentRowIndex & ")"
                End If
            End If
            Dim R() As DataRow
            ' Sorting by RowIndex makes the first row the nearest match below the start and the
            ' last row the nearest match above it.
            R = TLData.Data.Select(tempSQL, "RowIndex")
            ' All searches below the current row first. If nothing is found, it restarts once
            ' from row 0 going Down. The second pass is no longer All, so the jump cannot repeat.
            If Direction = BrameNix.mEnums.VDirectionEnum.All Then
                ' With All and a start of 0 or less there is no restart, so an empty result falls
                ' through to the -1 checks below.
                If CurrentRowIndex > 0 Then
                    If R Is Nothing Then
                        CurrentRowIndex = 0
                        Direction = BrameNix.mEnums.VDirectionEnum.Down
                        GoTo TimLai
                    Else
                        If R.Length = 0 Then
                            CurrentRowIndex = 0
                            Direction = BrameNix.mEnums.VDirectionEnum.Down
                            GoTo TimLai
                        End If
                    End If
                End If
            Else
                If R Is Nothing Then Return -1
                If R.Length = 0 Then Return -1
            End If

            ' These checks cover the All path, where a result reaches here without passing the
            ' checks in the Else branch.
            If R Is Nothing Then Return -1
            If R.Length = 0 Then Return -1


            ' Up takes the last sorted row, the nearest one above the start; Down and All take the
            ' first, the nearest one below.
            If Direction = BrameNix.mEnums.VDirectionEnum.Up Then
                Return BrameNix.Converts.ToInt(R(R.Length - 1)("RowIndex"), 0)
            Else
                Return BrameNix.Converts.ToInt(R(0)("RowIndex"), 0)
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTLQT.FindNext")
            ' Any failure is reported and returned as -1, the same as not found.
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Tìm xuống
    ''' </summary>
    ''' <param name="keyword">cái cần tìm</param>
    Friend Sub FindNext(ByVal keyword As String)
        ' This overload returns nothing; it moves the selection through Find.
        Find(keyword, BrameNix.mEnums.VDirectionEnum.Down)
    End Sub

    ''' <summary>
    ''' Tìm lên
    ''' </summary>
    ''' <param name="keyword">cái cần tìm</param>
    Friend Sub FindPrev(ByVal keyword As String)
        Find(keyword, BrameNix.mEnums.VDirectionEnum.Up)
    End Sub

    ''' <summary>
    ''' Tìm theo một hướng nào đó ( thường là xuống hoặc lên, chỉ cần gọi hàm FindNext hoặc FindPrev )
    ''' </summary>
    ''' <param name="keyword">cái cần tìm</param>
    ''' <param name="Direction">hướng tìm</param>
    Friend Sub Find(ByVal keyword As String, ByVal Direction As BrameNix.mEnums.VDirectionEnum)
        Try
            If RangeSelected Is Nothing Then Exit Sub

            ' The search always runs in the selected column with the Containts match mode.
            Dim tempRI As Integer = RangeSelected.RowIndex
            ' From rows 0 to 4, a search down starts after row 4, so row 5 is searched too; a search
            ' up starts at row 5.
            If tempRI < 5 Then tempRI = If(Direction = BrameNix.mEnums.VDirectionEnum.Down, 4, 5)
            ' Count_TimLai allows exactly one restart: a search down that finds nothing starts
            ' again after row 4, and a search up starts again from LastRowIndex, so a match on the
            ' other side of the selection is found before the message is shown.
            Dim Count_TimLai As Integer = 0
            Dim ActualRowIndex As Integer

Iamere:
            ActualRowIndex = Me.FindNext(keyword, RangeSelected.ColumnIndex, tempRI, BrameNix.mEnums.FindMatchEnum.Containts, Direction)
            If ActualRowIndex < 0 Then
                If Count_TimLai = 0 Then
                    Count_TimLai += 1
                    If Direction = BrameNix.mEnums.VDirectionEnum.Down Then
                        tempRI = 4
                    ElseIf Direction = BrameNix.mEnums.VDirectionEnum.Up Then
                        tempRI = TLData.LastRowIndex
                    End If
                    GoTo Iamere
                Else
                    'không tìm thấy
                    MsgBox("Không tìm thấy kết quả nào phù hợp.", MsgBoxStyle.Information)
                    Exit Sub
                End If
            Else
                'tìm thấy
                Me.DrawRangeSelected(RangeSelected, False)

                ' The lock flag stays True while the scroll bar value and RangeSelected are
                ' changed, and it is cleared before StartRow is set and the grid is drawn.
                Me.Lock_VScrollBar1_ValueChanged = True

                'scroll và hiển thị
                Dim ScrollIndex As Integer = ActualRowIndex
                Dim ScrollValue As Integer = -1
                ' ScrollMapInv maps a row index to a scroll bar value. When the found row has no
                ' entry, the loop walks back to the nearest earlier row that has one, and that row
                ' becomes selected and shown first; a match on row 12 with entries only up to row
                ' 10 selects row 10.
                If TLData.ScrollMapInv.ContainsKey(ScrollIndex) Then
                    ScrollValue = CInt(TLData.ScrollMapInv.Item(ScrollIndex))
                Else
                    For i As Integer = ScrollIndex - 1 To 0 Step -1
                        If TLData.ScrollMapInv.ContainsKey(i) Then
                            ScrollValue = CInt(TLData.ScrollMapInv.Item(i))
                            ScrollIndex = i
                            Exit For
                        End If
                    Next i
                End If
                ' A value at or beyond Maximum, or -1 when no earlier row is mapped, leaves the
                ' scroll bar where it is.
                If ScrollValue >= 0 AndAlso ScrollValue < Me.VScrollBar1.Maximum Then
                    Me.VScrollBar1.Value = ScrollValue
                End If

                'Select cell
                Dim ColIndex As Integer = RangeSelected.ColumnIndex
                ' A new one-cell Range replaces the old selection, keeping only its column, and
                ' GetRectangle supplies its on-screen rectangle.
                RangeSelected = New Range(-1, -1, 0, 0)
                RangeSelected.RowIndex = ScrollIndex
                RangeSelected.ColumnIndex = ColIndex
                RangeSelected.RowCount = 1
                RangeSelected.ColumnCount = 1
                RangeSelected.Rectangle = GetRectangle(RangeSelected)

                Me.Lock_VScrollBar1_ValueChanged = False

                Me.StartRow = ScrollIndex

                Me.Draw()
                Count_TimLai = 0
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTLQT.Find")
        End Try
    End Sub

    ''' <summary>
    ''' Hiển thị đánh giá ô hiện tại và hiển thị thông tin, bao gồm cả hiển thị ToolTip
    ''' </summary>
    Friend Sub ShowToolTip_Check()
        Try
            ' The previous tooltip is hidden first, so moving to a cell with nothing to report
            ' leaves no stale tooltip.
            Me.ToolTip1.Hide(Me)
            If RangeSelected Is Nothing Then Exit Sub
            Dim rowData As DataRow = Me.Item(RangeSelected.RowIndex)
            If rowData Is Nothing Then Exit Sub
            Dim ColIndex As Integer = RangeSelected.ColumnIndex
            If ColIndex < 0 Then Exit Sub
            Dim ToolTipText As String = ""
            ' Columns 2, 4 and 13 show the text stored under "ToolTip_n" in the row's Infos and
            ' return at once without checking the cell colour. Columns 12, 14, 15 and 16 use fixed
            ' messages that are shown only when the cell is coloured as an error below.
            Select Case ColIndex
                Case 2
                    ToolTipText = New MiraLio.EtaData.StringHash(FenveVia.Compression.CompressFuns.DeCompressString(BrameNix.Converts.ToStr(rowData.Item("Infos"), ""), "")).Item("ToolTip_" & 2)
                    ShowToolTip(ToolTipText, RangeSelected.Right - 10, RangeSelected.Bottom + 3)
                    Exit Sub
                Case 4
                    ToolTipText = New MiraLio.EtaData.StringHash(FenveVia.Compression.CompressFuns.DeCompressString(BrameNix.Converts.ToStr(rowData.Item("Infos"), ""), "")).Item("ToolTip_" & 4)
                    ShowToolTip(ToolTipText, RangeSelected.Right - 10, RangeSelected.Bottom + 3)
                    Exit Sub
                Case 12
                    ToolTipText = "Công thức ở ô khối lượng có thể không đúng." & vbNewLine & "Hãy kiểm tra lại."
                Case 13
                    ToolTipText = New MiraLio.EtaData.StringHash(FenveVia.Compression.CompressFuns.DeCompressString(BrameNix.Converts.ToStr(rowData.Item("Infos"), ""), "")).Item("ToolTip_" & 13)
                    ShowToolTip(ToolTipText, RangeSelected.Right - 10, RangeSelected.Bottom + 3)
                    Exit Sub
                Case 14
                    ToolTipText = _
                        "Đơn giá vật liệu phụ khác so với đơn giá gốc tính từ định mức, hoặc công thức tính chưa đúng." & vbNewLine & _
                        "Hãy nhấn phải chuột để 'Tra lại đơn giá, định mức' hoặc 'Tính lại đơn giá' cho công tác hiện tại."
                Case 15
                    ToolTipText = _
                        "Đơn giá nhân công khác so với đơn giá gốc tính từ định mức, hoặc công thức tính chưa đúng." & vbNewLine & _
                        "Hãy nhấn phải chuột để 'Tra lại đơn giá, định mức' hoặc 'Tính lại đơn giá' cho công tác hiện tại."
                Case 16
                    ToolTipText = _
                        "Đơn giá máy khác so với đơn giá gốc tính từ định mức, hoặc công thức tính chưa đúng." & vbNewLine & _
                        "Hãy nhấn phải chuột để 'Tra lại đơn giá, định mức' hoặc 'Tính lại đơn giá' cho công tác hiện tại."
            End Select
            ' The cell string is parsed into a Range only to read its background colour; for
            ' columns without a fixed message the text stays empty. Comparing ToArgb values
            ' matches colours by their components, so a named colour and the same ARGB value count
            ' as equal.
            Dim rr As New Range(1, 1, BrameNix.Converts.ToStr(rowData.Item(RangeSelected.ColumnIndex), ""))
            If rr.BackColor.ToArgb = ErrorCellColor.ToArgb Then
                ShowToolTip(ToolTipText, RangeSelected.Right - 10, RangeSelected.Bottom + 3)
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTLQT.ShowToolTip_Check")
        End Try
    End Sub

    ''' <summary>
    ''' Hiển thị ToolTip tại vị trí
    ''' </summary>
    ''' <param name="Text"> nội dung</param>
    ''' <param name="p">Vị trí tính theo điểm so với góc trên bên trái của Control hiện tại</param>
    ''' <param name="Title"> Tiêu đề</param>
    ''' <param name="icon"> Icon</param>
    Friend Sub ShowToolTip(ByVal Text As String, ByVal p As Point, Optional ByVal Title As String = "Chú ý", Optional ByVal icon As System.Windows.Forms.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Warning)
        ' Forwards the point's coordinates to the other overload, keeping the same title and icon
        ' defaults.
        ShowToolTip(Text, p.X, p.Y, Title, icon)
    End Sub

    ''' <summary>
    ''' Hiển thị ToolTip tại vị trí
    ''' </summary>
    ''' <param name="Text">nội dung</param>
    ''' <param name="x">toạ độ X tính theo điểm so với góc trên bên trái của Control hiện tại</param>
    ''' <param name="y">toạ độ Y tính theo điểm so với góc trên bên trái của Control hiện tại</param>
    ''' <param name="Title">Tiêu đề</param>
    ''' <param name="icon">Icon</param>
    Friend Sub ShowToolTip(ByVal Text As String, ByVal x As Integer, ByVal y As Integer, Optional ByVal Title As String = "Chú ý", Optional ByVal icon As System.Windows.Forms.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Warning)
        Try
            Me.ToolTip1.ToolTipTitle = Title
            Me.ToolTip1.ToolTipIcon = icon
            ' The tooltip is placed relative to this control, 10 pixels left of the cell's right
            ' edge and 3 below its bottom, and disappears after 3 * 1000 milliseconds, that is 3
            ' seconds.
            Me.ToolTip1.Show(Text, Me, x, y, 3 * 1000)
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTLQT.ShowToolTip")
        End Try

    End Sub

    ''' <summary>
    ''' Each tick grows RangeSelected by one row or column in the direction named by
    ''' TimerAutoScroll_For, stopping at row 0, CurrentLastRowIndex, column 0 or
    ''' CurrentLastColumnIndex. Moving the top or left edge also raises the count so the opposite
    ''' edge stays fixed: a selection at row 5 with 3 rows becomes row 4 with 4 rows. Reaching an
    ''' edge only skips the tick, and the timer is disabled here only after an exception, so that
    ''' error is not reported on every tick.
    ''' </summary>
    Private Sub TimerAutoScroll_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerAutoScroll.Tick
        Try
            If RangeSelected Is Nothing Then Exit Sub
            Select Case TimerAutoScroll_For
                Case "RowUp"
                    If RangeSelected.RowIndex > 0 Then
                        RangeSelected.RowIndex -= 1
                        RangeSelected.RowCount += 1
                        ' Row moves also scroll one step, with the scroll bar value kept between 0
                        ' and Maximum.
                        If VScrollBar1.Value > 0 Then
                            VScrollBar1.Value -= 1
                        End If
                    Else
                        Exit Sub
                    End If
                Case "RowDown"
                    If RangeSelected.BottomRowIndex < CurrentLastRowIndex Then
                        RangeSelected.RowCount += 1
                        If VScrollBar1.Value < VScrollBar1.Maximum Then
                            VScrollBar1.Value += 1
                        End If
                    Else
                        Exit Sub
                    End If
                Case "ColumnLeft"
                    If RangeSelected.ColumnIndex > 0 Then
                        RangeSelected.ColumnIndex -= 1
                        RangeSelected.ColumnCount += 1
                    Else
                        Exit Sub
                    End If
                Case "ColumnRight"
                    If RangeSelected.RightColumnIndex < CurrentLastColumnIndex Then
                        RangeSelected.ColumnCount += 1
                    Else
                        Exit Sub
                    End If
            End Select
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "TimerAutoScroll_Tick")
            TimerAutoScroll.Enabled = False
        End Try
    End Sub

    Private Sub TlQuickToolBar1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TlQuickToolBar1.Load

    End Sub

#Region "Code cũ & ghi chú"

#End Region
End Class
