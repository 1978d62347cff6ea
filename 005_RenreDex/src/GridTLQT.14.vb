' Fills rows of the grid's table with work items, either looked up from the code typed in the
' active row or picked in the frmTraCV dialog, and places and sizes the inline UTraCV1 search
' list. ShowfrmTraCV first tries a direct lookup through DGCollection.DGCollect.getDonGias.
' Otherwise it opens the dialog and writes each checked item into consecutive rows, adding rows
' when needed. Each item passes through RaiCongTac, which hands codes starting with "TH^^^" to
' RaiCongTac_CVTongHop. After filling, the caller refreshes the previous item row, renumbers,
' marks price differences and redraws, in that order. ShowTraCV and Init_UTraCV1_Width position
' the search list under or beside txt_Focus and clamp its width.
Imports BrameNix
Imports RenreDex.AppMain
Imports RenreDex.Zendaria.WelroVan

Partial Public Class GridTLQT
    Inherits UserControl

    ''' <summary>
    ''' Returns 1 when a row was filled, including the "TH^^^" path, and 0 when cViec or DR is
    ''' Nothing or when an exception is reported. LayGiaTuCongTacCu keeps material prices already
    ''' stored in the row's "VTs" text. SetKLEqualsPrevCV links this row's quantity to the previous
    ''' item row.
    ''' </summary>
    Private Function RaiCongTac(ByRef DR As DataRow, ByVal cViec As ElriNia.CongViec, Optional ByVal LayGiaTuCongTacCu As Boolean = False, Optional ByVal SetKLEqualsPrevCV As Boolean = False) As Integer
        Try
            If cViec Is Nothing Then Return 0

            ' A code starting with "TH^^^" is filled as a composite item, and the general fill
            ' below is skipped.
            If (cViec.MSCV.StartsWith("TH^^^")) Then
                RaiCongTac_CVTongHop(DR, cViec, LayGiaTuCongTacCu)
                Return 1
            End If

            If (Not DR Is Nothing) Then
                Dim lNewKL As Boolean = False
                With DR
                    Dim rowIndex As Integer = CInt(DR("RowIndex"))
                    ' lNewKL is true when the row already holds the same code, ignoring case and
                    ' spaces, or holds no code. When it is false, the name in column 3 is replaced
                    ' even if ThayTenCVKhiTraLaiCV is off.
                    lNewKL = (Converts.ToStr(.Item(2), "").Trim.ToUpper = cViec.MSCV.Trim.ToUpper)
                    If Converts.ToStr(.Item(2), "").Trim.ToUpper = "" Then
                        lNewKL = True
                    End If
                    ' Columns 5 to 11 are reset on every fill so values left by a previously
                    ' assigned item do not carry over.
                    .Item(25) = 0
                    .Item(2) = cViec.MSCV
                    Dim rCV As String = cViec.MSCV
                    .Item(5) = ""
                    .Item(6) = 0
                    .Item(7) = 0
                    .Item(8) = 0
                    .Item(9) = 0
                    .Item(10) = 0
                    .Item(11) = 0
                    Select Case rCV
                        ' For "TT" rows only an empty name is filled and the text colour changes;
                        ' no prices are written.
                        Case "TT" 'Dòng tạm tính
                            If .Item(3) = "" Then
                                .Item(3) = cViec.TenCV
                            End If
                            If True Then
                                Dim dCellF As MiraLio.WelroVan.Range
                                Dim dRowF As MiraLio.WelroVan.Range() = Me.RowFormats(rowIndex)
                                ' The format array for the row is read, the first 24 cells are
                                ' recoloured, and the array is assigned back through RowFormats so
                                ' the change is stored.
                                For i As Integer = 0 To 23
                                    dCellF = dRowF(i)
                                    dCellF.ForeColor = Color_TamTinh
                                Next
                                Me.RowFormats(rowIndex) = dRowF
                            End If
                        Case Else 'Công tác thường
                            If ThayTenCVKhiTraLaiCV Or .Item(3) = "" Or Not lNewKL Then
                                .Item(3) = cViec.TenCV
                            End If
                            .Item(4) = cViec.DVTinh

                            Dim DGNVs As Double = Converts.ToDbl(.Item(21), 0)
                            Dim DGNCs As Double = Converts.ToDbl(.Item(22), 0)
                            Dim DGMs As Double = Converts.ToDbl(.Item(23), 0)
                            ' When all three coefficients are zero, as on a fresh row, they become
                            ' 1 and are saved, so each price cell's value equals its base price.
                            ' If any one is non-zero, all three are kept as they are, zeros
                            ' included.
                            If ((DGNVs = 0) And (DGNCs = 0) And (DGMs = 0)) Then
                                DGNVs = 1
                                DGNCs = 1
                                DGMs = 1
                                .Item(21) = DGNVs
                                .Item(22) = DGNCs
                                .Item(23) = DGMs
                            End If

                            Dim DG As Double
                            Dim Cell As MiraLio.WelroVan.Range

                            'Cong viec
                            Cell = New MiraLio.WelroVan.Range(Converts.ToStr(.Item("DGVL"), ""))
                            DG = Converts.ToDbl(cViec.DGVL, 0)
                            Cell.Value = DG * DGNVs
                            Cell.Formula = "=" & DG & "*V" & rowIndex + 1
                            .Item("DGVL") = Cell.ToString

                            'Cong viec
                            Cell = New MiraLio.WelroVan.Range(Converts.ToStr(.Item("DGVLp"), ""))
                            DG = Converts.ToDbl(cViec.DGVLp, 0)
                            Cell.Value = DG * DGNVs
                            Cell.Formula = "=" & DG & "*V" & rowIndex + 1
                            .Item("DGVLp") = Cell.ToString

                            'Nhan cong
                            Cell = New MiraLio.WelroVan.Range(Converts.ToStr(.Item("DGNC"), ""))
                            ' Labour prices use column W and DGNCs; the machine block below uses
                            ' column X and DGMs. Both material cells use V and DGNVs.
                            DG = Converts.ToDbl(cViec.DGNC, 0)
                            Cell.Value = DG * DGNCs
                            Cell.Formula = "=" & DG & "*W" & rowIndex + 1
                            .Item("DGNC") = Cell.ToString

                            'May thi cong
                            Cell = New MiraLio.WelroVan.Range(Converts.ToStr(.Item("DGM"), ""))
                            DG = Converts.ToDbl(cViec.DGM, 0)
                            Cell.Value = DG * DGMs
                            Cell.Formula = "=" & DG & "*X" & rowIndex + 1
                            .Item("DGM") = Cell.ToString

                            ' The four base prices are joined with ";" in the fixed order DGVL,
                            ' DGVLp, DGNC, DGM. The same string is written to columns 28, 29 and
                            ' 30.
                            Dim DGc As String = cViec.DGVL & ";" & cViec.DGVLp & ";" & cViec.DGNC & ";" & cViec.DGM
                            .Item(28) = DGc
                            .Item(29) = DGc
                            .Item(30) = DGc

                            ' cHPCV is built from the code now in column 2, the loaded price
                            ' collection and MyGD.GiaTBs; its ToStrX text goes to column 31.
                            Dim HPCVc As Zendaria.EtaData.cHPCV = New Zendaria.EtaData.cHPCV("")
                            Call HPCVc.FromMSDM(.Item(2), DGCollection.DGCollect, MyGD.GiaTBs)

                            If (HPCVc Is Nothing) Then
                                .Item(31) = ""
                            Else
                                ' Each value in the old GiaVTs table is a ";"-separated string
                                ' whose first two parts are parsed as numbers. For example,
                                ' "15000;16500" becomes SetGiaVT(key, 15000, 16500). Entries with
                                ' fewer than two parts are skipped.
                                If LayGiaTuCongTacCu Then
                                    Dim GiaVT As Hashtable = New Zendaria.EtaData.cHPCV(Converts.ToStr(.Item("VTs"), "")).GiaVTs
                                    If Not (GiaVT Is Nothing) Then
                                        Dim cline As String
                                        Dim ctemp As Object
                                        For Each cline In GiaVT.Keys
                                            ctemp = Split(GiaVT(cline), ";")
                                            If ctemp.Length >= 2 Then
                                                HPCVc.SetGiaVT(cline, Converts.ToDbl(ctemp(0), 0), Converts.ToDbl(ctemp(1), 0))
                                            End If
                                        Next
                                        GC.SuppressFinalize(GiaVT)
                                        GiaVT = Nothing
                                    End If
                                End If
                                .Item(31) = HPCVc.ToStrX
                                GC.SuppressFinalize(HPCVc)
                                HPCVc = Nothing
                            End If
                    End Select

                    If SetKLEqualsPrevCV Then


                        ' The search for the previous item row starts one row above this one.
                        Dim dPrevCV As DataRow = Me.TLData.GetPrevCV(rowIndex - 1)
                        If Not dPrevCV Is Nothing Then
                            Dim PrevMSCV As String = Converts.ToStr(dPrevCV.Item("MSCV"), "")
                            ' Blank codes and the marker codes "GD", "THM" and "Ñ" never supply a
                            ' quantity.
                            If Not (PrevMSCV = "" Or PrevMSCV = "GD" Or PrevMSCV = "THM" Or PrevMSCV = "Ñ") Then
                                Dim pRange As MiraLio.WelroVan.Range = New MiraLio.WelroVan.Range(Converts.ToStr(dPrevCV.Item("KL"), ""))
                                ' Column 12 receives the previous quantity value, the sp_iCell
                                ' separator and a formula pointing at column M of that row.
                                ' Example: a previous RowIndex of 7 gives "=M8".
                                .Item(12) = pRange.Value & BrameNix.ConstDefinition.sp_iCell & "=M" & Converts.ToInt(dPrevCV.Item("RowIndex"), 0) + 1
                            End If
                            dPrevCV = Nothing
                        End If
                    End If

                    ' Column 26 takes TenTinh from the collection, and column 27 takes the
                    ' price-set name found for this code.
                    .Item(26) = DGCollection.DGCollect.TenTinh
                    Dim tDGName As String = DGCollection.DGCollect.FindDonGiaContains(rCV)
                    .Item(27) = tDGName
                    If GridTL_TenDGToState Then
                        Dim tTag As String = tDGName
                        Dim arr As String() = Split(tTag, "_")
                        ' Only names with exactly three "_" parts are reshaped. For example,
                        ' "x_b_DG05" becomes "ĐG_05_b". Any other name goes to column 0 unchanged.
                        If arr.Length = 3 Then
                            tTag = "ĐG_" & arr(2).Replace("DG", "") & "_" & arr(1)
                        End If
                        .Item(0) = tTag 'Mahieu DG
                    End If
                End With

                ' CanTaoLai_GridGiaM on UMay1 is set after any successful fill, on both this path
                ' and the composite one.
                MyHMEditor.UMay1.CanTaoLai_GridGiaM = True

                ' Infos is stored compressed. It is decompressed into a StringHash, the
                ' "ToolTip_2" entry is cleared, and the result is recompressed back into the row.
                Dim cotInfo As New MiraLio.EtaData.StringHash(FenveVia.Compression.CompressFuns.DeCompressString(Converts.ToStr(DR.Item("Infos"), ""), ""))
                cotInfo.Item("ToolTip_" & 2, "", True) = ""
                DR("Infos") = FenveVia.Compression.CompressFuns.CompressString(cotInfo.ToStrX, "")

                Return 1
            End If
            Return 0
        Catch ex As Exception
            Call BrameNix.mEEr.Report(ex, "cSheetTienLuong.RaiCongTac", "", Nothing)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Returns the number of rows written: 1 for the composite row plus one for each detail line
    ''' placed in the rows below. It has no own Try, so any exception reaches RaiCongTac's handler,
    ''' which reports it and returns 0.
    ''' </summary>
    Private Function RaiCongTac_CVTongHop(ByRef DR As DataRow, ByVal cViec As ElriNia.CongViec, Optional ByVal LayGiaTuCongTacCu As Boolean = False) As Integer
        Dim Counter As Integer = 0
        Dim CurrRowIndex As Integer = CInt(DR("RowIndex"))
        Dim rCV As String = cViec.MSCV


        With DR
            .Item(25) = 0 'Khong doc duoc kl
            ' Composite rows always get "TH" in column 0 and an empty column 31, and no cHPCV
            ' price breakdown is built.
            .Item(0) = "TH"
            .Item(2) = rCV 'Ma hieu cv
            .Item(3) = cViec.TenCV
            .Item(4) = cViec.DVTinh
            .Item(5) = ""
            .Item(6) = 0
            .Item(7) = 0
            .Item(8) = 0
            .Item(9) = 0
            .Item(10) = 0
            .Item(11) = 0


            Dim DGNVs As Double = Converts.ToDbl(.Item(21), 0)
            Dim DGNCs As Double = Converts.ToDbl(.Item(22), 0)
            Dim DGMs As Double = Converts.ToDbl(.Item(23), 0)
            If ((DGNVs = 0) And (DGNCs = 0) And (DGMs = 0)) Then
                DGNVs = 1
                DGNCs = 1
                DGMs = 1
                .Item(21) = DGNVs
                .Item(22) = DGNCs
                .Item(23) = DGMs
            End If

            Dim DG As Double
            Dim Cell As MiraLio.WelroVan.Range

            'Cong viec
            Cell = New MiraLio.WelroVan.Range(Converts.ToStr(.Item("DGVL"), ""))
            DG = Converts.ToDbl(cViec.DGVL, 0)
            Cell.Value = DG * DGNVs 'Gia tri tam tinh
            ' Uses the same value and formula scheme as RaiCongTac. Example: CurrRowIndex 9 and
            ' DGVL 500 give "=500*V10".
            Cell.Formula = "=" & DG & "*V" & CurrRowIndex + 1
            .Item("DGVL") = Cell.ToString

            'Cong viec
            Cell = New MiraLio.WelroVan.Range(Converts.ToStr(.Item("DGVLp"), ""))
            DG = Converts.ToDbl(cViec.DGVLp, 0)
            Cell.Value = DG * DGNVs
            Cell.Formula = "=" & DG & "*V" & CurrRowIndex + 1
            .Item("DGVLp") = Cell.ToString

            'Nhan cong
            Cell = New MiraLio.WelroVan.Range(Converts.ToStr(.Item("DGNC"), ""))
            DG = Converts.ToDbl(cViec.DGNC, 0)
            Cell.Value = DG * DGNCs
            Cell.Formula = "=" & DG & "*W" & CurrRowIndex + 1
            .Item("DGNC") = Cell.ToString

            'May thi cong
            Cell = New MiraLio.WelroVan.Range(Converts.ToStr(.Item("DGM"), ""))
            DG = Converts.ToDbl(cViec.DGM, 0)
            Cell.Value = DG * DGMs
            Cell.Formula = "=" & DG & "*X" & CurrRowIndex + 1
            .Item("DGM") = Cell.ToString
            .Item(31) = ""

            .Item(26) = DGCollection.DGCollect.TenTinh
            Dim tDGName As String = DGCollection.DGCollect.FindDonGiaContains(rCV)
            .Item(27) = tDGName

        End With


        ' The first 24 cells of the composite row are coloured DarkViolet through _SetFormat, not
        ' through RowFormats.
        _SetFormat(New MiraLio.WelroVan.Range(CurrRowIndex, 0, 1, 24), "ForeColor", Drawing.Color.DarkViolet, False)

        ''Hiển thị các thông số lần trước đã sửa nếu có.... 
        Counter = 1
        Dim capNhatChiTiet As String = cViec.MoreInfo
        If capNhatChiTiet <> "" Then
            ' The first five characters of MoreInfo are dropped, and the rest is Base64-decoded as
            ' UTF-8. Text shorter than five characters or not valid Base64 throws.
            capNhatChiTiet = capNhatChiTiet.Substring(5)
            capNhatChiTiet = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(capNhatChiTiet))
            If (capNhatChiTiet <> "") Then
                ' The decoded text is split into records by sp_iDataTable. Filter then keeps only
                ' records containing sp_iDataRow, compared as text.
                Dim arr As Object = Split(capNhatChiTiet, BrameNix.ConstDefinition.sp_iDataTable)
                Dim arr2() As String
                Dim drow As DataRow
                arr = Filter(arr, BrameNix.ConstDefinition.sp_iDataRow, True, CompareMethod.Text)
                For i As Integer = 0 To arr.Length - 1
                    arr2 = Split(arr(i), BrameNix.ConstDefinition.sp_iDataRow)
                    ' Records with fewer than nine fields are skipped without advancing the target
                    ' row. Fields 0 to 8 map to columns 1–4 and 12–16.
                    If arr2.Length >= 9 Then
                        CurrRowIndex += 1
                        ' Detail lines overwrite the existing rows that follow; no rows are
                        ' inserted. If a row is Nothing, the index has still moved on, but Counter
                        ' does not grow.
                        drow = Me(CurrRowIndex)
                        If (Not drow Is Nothing) Then
                            With drow
                                .Item(1) = CInt(Converts.ToDbl(arr2(0), 0)) 'CỘT STT:0
                                .Item(2) = arr2(1) 'CỘT MÃ HIỆU:1
                                .Item(3) = arr2(2) 'CỘT NỘI DUNG:2
                                .Item(4) = arr2(3) 'CỘT ĐƠN VỊ: 3
                                .Item(12) = arr2(4)  'CỘT KHỐI LƯỢNG:4
                                .Item(13) = arr2(5) 'Đơn giá vật liệu:5
                                .Item(14) = arr2(6) 'Đơn giá nhân công:6
                                .Item(15) = arr2(7) 'Đơn giá máy:7
                                .Item(16) = arr2(8)  'Thành tiền vật liệu:8
                                ' An optional tenth field fills column 31.
                                If arr2.Length > 9 Then .Item(31) = arr2(9) 'Ghi chú
                            End With
                            ' Detail rows are shown grey and italic so they read apart from the
                            ' violet composite row.
                            _SetFormat(New MiraLio.WelroVan.Range(CurrRowIndex, 0, 1, 24), "ForeColor", Drawing.Color.Gray, False)
                            _SetFormat(New MiraLio.WelroVan.Range(CurrRowIndex, 0, 1, 24), "FontItalic", True, False)
                            Counter += 1
                        End If
                    End If
                Next
            End If
        End If
        MyHMEditor.UMay1.CanTaoLai_GridGiaM = True
        Dim cot As New MiraLio.EtaData.StringHash(FenveVia.Compression.CompressFuns.DeCompressString(Converts.ToStr(DR.Item("Infos"), ""), ""))
        cot.Item("ToolTip_" & 2, "", True) = ""
        DR("Infos") = FenveVia.Compression.CompressFuns.CompressString(cot.ToStrX, "")

        Return Counter
    End Function

    Friend Sub ShowfrmTraCV()
        ' The wait cursor set here is restored in Finally on every exit, including the early Exit
        ' Sub paths.
        Me.Cursor = Cursors.WaitCursor
        Try
            Dim DR As DataRow = Me.ActiveRow
            If DR Is Nothing Then Exit Sub

            Dim Value As String = Converts.ToStr(Me.GetCellValue(DR, "MSCV", Nothing, False), "")
            ' Rows coded "Ñ" never open the lookup.
            If Value = "Ñ" Then Exit Sub

            ' Once the item count reaches SoCVMax, a message is shown and nothing is filled.
            If TLData.SoCongTac >= FenveVia.mThongTinPB.SoCVMax Then
                MsgBox("Phiên bản " & FenveVia.mThongTinPB.TenPhienBan & " chỉ phân tích được tối đa " & FenveVia.mThongTinPB.SoCVMax & " công tác.")
                Exit Sub
            End If


            If (Value <> "") Then

                MyGD.VL_CuocOto588_HasLoaded = False

                ' A code that resolves directly fills the row without the dialog. An unknown code
                ' falls through to the dialog and is used there as the filter.
                Dim cv As ElriNia.CongViec = DGCollection.DGCollect.getDonGias(Value)
                If Not (cv Is Nothing) Then
                    Call Me.RaiCongTac(DR, cv)

                    ' A previous item row whose column 12 is not numeric is refreshed. This keeps
                    ' a quantity formula that may point at it up to date.
                    Dim pDr As DataRow = TLData.GetPrevCV(RangeSelected.RowIndex - 1)
                    If (Not pDr Is Nothing) Then
                        If (Not IsNumeric(pDr.Item(12))) Then
                            Me.TLData.RefreshRow(pDr, True)
                        End If
                        pDr = Nothing
                    End If

                    TLData.AutoSTT(MyGD, False)
                    ' "TT" rows keep the selection on the name column so the text can be typed;
                    ' other rows move the selection on.
                    If Value = "TT" Then
                        Me.GotoCell(RangeSelected.RowIndex, 3, False)
                    Else
                        Me.MoveSelection(DirectionEnum.Auto, True)
                    End If
                    Me.TLData.CalcSheet(-1)

                    DanhDauSaiLechDG(False, 0)

                    Me.Draw()
                    DA.IsEmptyDA = False
                    Exit Sub
                End If
            End If

            Dim frm As New frmTraCV
            frm.txt_Focus.Text = Value
            frm.UTraCV1.Filter = Value
            frm.TimerStartUp.Enabled = True
            If (frm.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                Dim DS As List(Of ElriNia.CongViec) = frm.CheckedData
                If (Not DS Is Nothing) AndAlso (DS.Count > 0) Then
                    Dim rIndex As Integer = CInt(DR("RowIndex"))


                    '2/ Empty rows
                    Dim nEmptyRows As Integer = Me.TLData.LastRowIndex - (Me.RangeSelected.RowIndex + DS.Count - 1)
                    If nEmptyRows < 0 Then
                        For j As Integer = 1 To -nEmptyRows
                            Me.TLData.RowAdd()
                        Next
                    End If

                    '3/ Cap nhat
                    Dim i As Integer
                    Dim drow As DataRow
                    Dim dict As New Hashtable

                    Dim ttCV As Integer = 0
                    ' The loop body runs at most once, and only when the selection is below row 15
                    ' with more than 7 picks. It counts how many items share each trimmed KL text,
                    ' but only when more than 15 coded items exist.
                    While (Me.RangeSelected.RowIndex > 15 AndAlso DS.Count > 7)
                        'Kiem tra so luong cong viec vuot hop
                        Dim arr As DataRow() = Me.TLData.Data.Select("(MSCV<>'')AND(MSCV<>'#')AND(MSCV<>'@')")
                        If (arr Is Nothing) Then Exit While


                        If (arr.Length > 15) Then
                            ttCV = arr.Length 'Tong cong viec  
                            'Dem so luong congtac gio cong cung khoi luong
                            Dim n As Integer = arr.Length - 1
                            For i = 0 To n
                                Dim kl As String = Converts.ToStr(arr(i)("KL"), "").Trim
                                If (Not dict.ContainsKey(kl)) Then
                                    dict.Add(kl, 1)
                                Else
                                    dict(kl) += 1
                                End If
                            Next
                        End If
                        arr = Nothing
                        Exit While
                    End While

                    Dim so As Integer = 0

                    If (ttCV > 0) And (dict.Count > 0) Then
                        ' so is items × 10 ÷ distinct KL values. Example: 40 items with 4 distinct
                        ' values give 100, a 100 ms pause per row; 10 distinct values give 40,
                        ' which is under 50 and becomes 0.
                        so = CInt(ttCV * 10 / dict.Count)
                    End If
                    If so < 50 Then so = 0

                    For i = 0 To DS.Count - 1
                        ''tim dong
                        drow = Me(rIndex)
                        ' Picks are written to consecutive rows starting at the active row's
                        ' RowIndex, in the dialog's order.
                        Call Me.RaiCongTac(drow, DS(i))
                        rIndex += 1
                        If (so > 0) Then System.Threading.Thread.Sleep(so)
                    Next

                    Dim pDr As DataRow = TLData.GetPrevCV(RangeSelected.RowIndex - 1)
                    If (Not pDr Is Nothing) Then
                        If (Not IsNumeric(pDr.Item(12))) Then
                            Me.TLData.RefreshRow(pDr, True)
                        End If
                        pDr = Nothing
                    End If

                    TLData.AutoSTT(MyGD, False)
                    Me.MoveSelection(DirectionEnum.Auto, True)
                    ' The scroll bar is rebuilt because rows may have been added above.
                    Me.InitScrollBar(-1)

                    DanhDauSaiLechDG(False, 0)

                    Me.Draw()
                    DA.IsEmptyDA = False
                End If
            End If

            ' The dialog is disposed whether it returned OK or not.
            frm.Dispose()
            frm = Nothing


            ' Undo/redo buttons are reset after the dialog path only; the direct-lookup path exits
            ' earlier.
            Call RenreDex.ToolBar.mToolBar.ResetUndoRedoEnable()
        Catch ex As Exception
            Call BrameNix.mEEr.Report(ex, "GridTLQT.ShowfrmTraCV", "", Nothing)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    Private Sub ShowTraCV(Optional ByVal ReFilter As Boolean = True)
        ' An empty focus box hides the list and nothing else changes.
        If txt_Focus.Text = "" Then
            Me.UTraCV1.Visible = False
            Exit Sub
        End If

        With UTraCV1
            .InSheetTienLuong = True
            Dim ss As String = ""
            Dim rowIndex As Integer = RangeSelected.RowIndex
            If (ss <> "") AndAlso (ss.EndsWith(";")) Then
                ss = ss.Substring(0, ss.Length - 1)
            End If
            .PrevMSCVs = ss
            .txt_Focus = txt_Focus
            .Visible = True
            ' ReFilter False keeps the list's current filter and only repositions it.
            If ReFilter Then .Filter = txt_Focus.Text


            ' The list sits 5 pixels under txt_Focus. If it would pass Pic_Main's bottom, it is
            ' aligned to that bottom and moved right of the box instead. Example: box bottom 400,
            ' list height 300 and Pic_Main bottom 600 give 300 < 405, so Top becomes 300 and Left
            ' becomes the box's right edge + 8.
            Dim T As Integer = txt_Focus.Bottom + 5
            If (Pic_Main.Bottom - .Height) < T Then
                T = Pic_Main.Bottom - .Height
                .Left = txt_Focus.Right + 8
            Else
                .Left = txt_Focus.Left + 8
            End If
            .Top = T

            Init_UTraCV1_Width()
        End With
    End Sub
    ''' <summary>
    ''' Does nothing unless the list is in sheet mode. The width changes so the right edge lands 60
    ''' pixels before GridTL1's width, clamped to 600–900. Example: Width 500, Right 700 and grid
    ''' width 1000 give an extra 240, so the width becomes 740.
    ''' </summary>
    Private Sub Init_UTraCV1_Width()
        Try
            With UTraCV1
                If Not .InSheetTienLuong Then Exit Sub

                Dim tRight As Integer = MyHMEditor.UTienLuong1.GridTL1.Width
                Dim tXtra As Integer = (tRight - 60 - .Right)
                Dim newWidth As Integer = .Width + tXtra
                newWidth = Math.Max(newWidth, 600)
                newWidth = Math.Min(newWidth, 900)
                .Width = newWidth
            End With
        Catch ex As Exception
            Call BrameNix.mEEr.Report(ex, "", "", Nothing)
        End Try
    End Sub


End Class
