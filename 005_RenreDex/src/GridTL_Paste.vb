' Fills rows of the grid from a chosen work item and drives the lookup popup used while typing
' into a cell. RaiCongTac writes the item's code, name, unit and coefficient columns into a
' DataRow. It builds the four price cells as formulas that point at the same row's V, W and X
' columns, and stores a material price string in column 31. Items whose MoreInfo starts with
' "TH^^^" go to RaiCongTac_CVTongHop instead, which writes the parent row and then decodes its
' child records into the rows below it. Both routines set CanTaoLai_GridGiaM on the editor and
' blank the row's column-2 tooltip inside the compressed Infos column. The txt_Focus handlers
' resize the edit box, detect formula entry and open UTraCV1 for column 2.
Imports BrameNix

Partial Public Class GridTL
    Inherits System.Windows.Forms.UserControl

    'Kế thừa chức năng cũ

    Private InSelectCellIntoFormulaMode As Boolean

    ''' <summary>
    ''' Rewrites DR in place for cViec. LayGiaTuCongTacCu carries over material prices already
    ''' stored in the row's VTs column. SetKLEqualsPrevCV links column 12 to an earlier item's
    ''' quantity. Exceptions are reported rather than rethrown, so a row can be left partly written.
    ''' </summary>
    Private Sub RaiCongTac(ByRef DR As DataRow, cViec As ElriNia.CongViec,
                            Optional LayGiaTuCongTacCu As Boolean = False,
                            Optional SetKLEqualsPrevCV As Boolean = False)
        Try
            If cViec Is Nothing Then Exit Sub
            ' Composite items are expanded separately and fully written there; the steps below
            ' are skipped for them.
            If cViec.MoreInfo.StartsWith("TH^^^") Then
                RaiCongTac_CVTongHop(DR, cViec, LayGiaTuCongTacCu)
                Exit Sub
            End If
            If DR Is Nothing Then Exit Sub

            'Gán các thông tin CV
            Dim DongMoi As Boolean = False
            With DR
                Dim RowIdx As Integer
                RowIdx = DR("RowIndex")

                DongMoi = Converts.ToStr(DR(2), "").Trim.ToUpper = cViec.MSCV.Trim.ToUpper
                If Converts.ToStr(DR(2), "").Trim.ToUpper = "" Then DongMoi = True

                .Item(25) = 0 'Bôi đen RowIndex với dịnh nghĩa là CheckRowIndex
                .Item(2) = cViec.MSCV
                Dim TempMSCV As String = cViec.MSCV
                ' Columns 5 to 11 are cleared so numbers left by the previous item cannot survive
                ' into the new one.
                .Item(5) = "" 'V
                .Item(6) = 0
                .Item(7) = 0
                .Item(8) = 0
                .Item(9) = 0
                .Item(10) = 0
                .Item(11) = 0
                .Item(27) = cViec.TenDG
                .Item("Field3") = DGCollection.DGCollect(Converts.ToStr(.Item(27), "")).Infos.Info("DinhMucApDung").InfoValue

                ' For "TT" only the name (when empty) and the text colour of the first 24 columns
                ' change; no unit, coefficients or prices are written. The edited format array is
                ' assigned back to RowFormats(RowIdx).
                If TempMSCV = "TT" Then
                    If DR(3) = "" Then .Item(3) = cViec.TenCV
                    Dim RowFmts As MiraLio.WelroVan.Range() = Me.RowFormats(RowIdx)
                    For Ci As Integer = 0 To 23
                        RowFmts(Ci).ForeColor = Color_TamTinh
                    Next
                    Me.RowFormats(RowIdx) = RowFmts
                Else
                    If ThayTenCVKhiTraLaiCV Or DR(3) = "" Or Not DongMoi Then
                        .Item(3) = cViec.TenCV
                    Else
                        'Sau khi tra lại công việc thì không đổi tên công việc (ngoài dòng mới)
                    End If
                    .Item(4) = cViec.DVTinh
                    Dim VL, NC, M As Double
                    VL = Converts.ToDbl(.Item(21), 0)
                    NC = Converts.ToDbl(.Item(22), 0)
                    M = Converts.ToDbl(.Item(23), 0)
                    ' Coefficients in columns 21 to 23 are what the formulas call V, W and X. They
                    ' default to 1 only when all three are zero. With 0, 2, 0 they are kept, so
                    ' the VL-based and M-based price values come out as 0.
                    If VL = 0 And NC = 0 And M = 0 Then
                        VL = 1 : NC = 1 : M = 1
                        .Item(21) = VL : .Item(22) = NC : .Item(23) = M
                    End If
                    '------------
                    Dim rng As MiraLio.WelroVan.Range
                    Dim HeSo As Double
                    ' Each price cell is parsed from its stored string, and its cached value is
                    ' set to rate times coefficient. Its formula references the coefficient column
                    ' on the same row, using a 1-based row number. Example: RowIdx 4 and DGVL 1500
                    ' give "=1500*V5" with value 1500*VL. DGVLp also uses V.
                    rng = New MiraLio.WelroVan.Range(Converts.ToStr(.Item("DGVL"), ""))
                    HeSo = Converts.ToDbl(cViec.DGVL, 0)
                    rng.Value = HeSo * VL
                    rng.Formula = "=" & HeSo & "*V" & RowIdx + 1
                    .Item("DGVL") = rng.ToString
                    ''---
                    rng = New MiraLio.WelroVan.Range(Converts.ToStr(.Item("DGVLp"), ""))
                    HeSo = Converts.ToDbl(cViec.DGVLp, 0)
                    rng.Value = HeSo * VL
                    rng.Formula = "=" & HeSo & "*V" & RowIdx + 1
                    .Item("DGVLp") = rng.ToString
                    ''---
                    rng = New MiraLio.WelroVan.Range(Converts.ToStr(.Item("DGNC"), ""))
                    HeSo = Converts.ToDbl(cViec.DGNC, 0)
                    rng.Value = HeSo * NC
                    rng.Formula = "=" & HeSo & "*W" & RowIdx + 1
                    .Item("DGNC") = rng.ToString
                    ''----
                    rng = New MiraLio.WelroVan.Range(Converts.ToStr(.Item("DGM"), ""))
                    HeSo = Converts.ToDbl(cViec.DGM, 0)
                    rng.Value = HeSo * M
                    rng.Formula = "=" & HeSo & "*X" & RowIdx + 1
                    .Item("DGM") = rng.ToString
                    '-----------
                    Dim tempSt As String = cViec.DGVL & ";" & cViec.DGVLp & ";" & cViec.DGNC & ";" & cViec.DGM
                    .Item(28) = tempSt
                    .Item(29) = tempSt
                    .Item(30) = tempSt
                    Dim HPCV As Zendaria.EtaData.cHPCV = New Zendaria.EtaData.cHPCV()
                    ' Material prices are built from the code just written to column 2, the price
                    ' collection and the current work section's average prices.
                    HPCV.FromMSDM(.Item(2), DGCollection.DGCollect, CurentHM.GiaTBs)
                    If HPCV Is Nothing Then
                        .Item(31) = ""
                    Else
                        '### 20170525 ######################
                        If LayGiaTuCongTacCu Then
                            Dim VTs As Hashtable = New Zendaria.EtaData.cHPCV(Converts.ToStr(.Item("VTs"), "")).GiaVTs()
                            If VTs IsNot Nothing Then
                                For Each MS As String In VTs.Keys
                                    Dim giatri As String = VTs(MS)
                                    Dim giatris As String() = Split(giatri, ";")
                                    If giatris.Length >= 2 Then
                                        HPCV.SetGiaVT(MS, Converts.ToDbl(giatris(0), 0), Converts.ToDbl(giatris(1), 0))
                                    End If
                                Next
                            End If
                        End If
                        '################ 20170525 ###################
                        If CurentHM.LoaiVuaDefault <> PCVuas.mPCVuas.LoaiVuaEnums.Non Then
                            ' Mortar items are converted to the work section's default mortar type
                            ' unless that default is Non.
                            PCVuas.mPCVuas.ChuyenPCVua(HPCV, CurentHM.LoaiVuaDefault, .Item(27), PCVuas.mPCVuas.LoaiVuaEnums.All)
                        End If
                        .Item(31) = HPCV.ToStrX
                    End If
                End If

                ' GetPrevCV(RowIdx - 1) supplies an earlier row. It is skipped when its code is
                ' empty, "HM", "THM" or "Ñ". Column 12 gets that row's KL value, then sp_iCell,
                ' then a reference to its 1-based row in column M. A previous RowIndex of 7 gives
                ' "...=M8".
                If SetKLEqualsPrevCV Then
                    Dim cvTrcDo As DataRow = CurentHM.TLData.GetPrevCV(RowIdx - 1)
                    If cvTrcDo IsNot Nothing Then
                        Dim TrcdoMsCV As String = Converts.ToStr(cvTrcDo("MSCV"), "")
                        If TrcdoMsCV <> "" AndAlso TrcdoMsCV <> "HM" AndAlso TrcdoMsCV <> "THM" AndAlso TrcdoMsCV <> "Ñ" Then
                            Dim TrcdoRng As MiraLio.WelroVan.Range
                            TrcdoRng = New MiraLio.WelroVan.Range(Converts.ToStr(cvTrcDo("KL"), ""))
                            .Item(12) = TrcdoRng.Value & ConstDefinition.sp_iCell & "=M" & Converts.ToInt(cvTrcDo("RowIndex"), 0) + 1
                        End If
                    End If
                End If

                .Item(26) = DGCollection.DGCollect.TenTinh 'Địa chỉ tỉnh

                If GridTL_TenDGToState Then
                    Dim tenDG As String = cViec.TenDG
                    Dim lst As String() = Split(tenDG, "_")
                    ' A price-set name with exactly three "_" parts is reordered, with "DG"
                    ' removed from the third part. "A_B_DGC" becomes "ĐG_C_B". Any other shape is
                    ' written to column 0 unchanged.
                    If lst.Length = 3 Then tenDG = "ĐG_" & lst(2).Replace("DG", "") & "_" & lst(1)

                    .Item(0) = tenDG
                End If
            End With

            '## 20220829 - Cần update để khi tính toán xong thì thực hiện lại ghi cell lên exceldata
            AppMain.MyHMEditor.UMay1.CanTaoLai_GridGiaM = True
            '##########################################

            Dim Infos As MiraLio.EtaData.StringHash = New MiraLio.EtaData.StringHash(FenveVia.Compression.CompressFuns.DeCompressString(Converts.ToStr(DR.Item("Infos"), "")))
            ' Infos holds a compressed key/value string. It is decompressed, its ToolTip_2 entry
            ' (the code column's tooltip) is blanked, and it is compressed back into the row.
            Infos.Item("ToolTip_" & 2) = ""
            DR.Item("Infos") = FenveVia.Compression.CompressFuns.CompressString(Infos.ToStrX())

        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cSheetTienLuong.RaiCongTac")
        End Try
    End Sub

    ''' <summary>
    ''' Returns how many rows it wrote: 1 for the parent plus one for each child row actually
    ''' filled. It has no handler of its own, so its exceptions reach RaiCongTac's Catch.
    ''' </summary>
    Private Function RaiCongTac_CVTongHop(ByRef DR As DataRow, cViec As ElriNia.CongViec, Optional LayGiaTuCongTacCu As Boolean = False) As Integer
        RaiCongTac_CVTongHop = 0

        Dim CongViecSrc As Object
        'Thực hiện lại cvtonghop
        Dim RowIdx As Integer = DR("RowIndex")
        Dim MsDM As String = cViec.MSCV

        With DR
            .Item(25) = 0 'Bôi đen RowIndex với dịnh nghĩa là CheckRowIndex
            ' Column 0 is set to "TH" to mark the parent row. The price formulas follow the same
            ' scheme as a normal item, but column 31 is cleared and column 27 takes the first
            ' price set found by FindDonGiaContains for the code.
            .Item(0) = "TH"
            .Item(2) = MsDM
            .Item(3) = cViec.TenCV
            .Item(4) = cViec.DVTinh
            .Item(5) = "" 'V
            .Item(6) = 0
            .Item(7) = 0
            .Item(8) = 0
            .Item(9) = 0
            .Item(10) = 0
            .Item(11) = 0
            Dim VL, NC, M As Double
            VL = Converts.ToDbl(.Item(21), 0)
            NC = Converts.ToDbl(.Item(22), 0)
            M = Converts.ToDbl(.Item(23), 0)
            If VL = 0 And NC = 0 And M = 0 Then
                VL = 1 : NC = 1 : M = 1
                .Item(21) = VL : .Item(22) = NC : .Item(23) = M
            End If
            '################ Tạo các hàm =Phi21*12 #################
            Dim rng As MiraLio.WelroVan.Range
            Dim HeSo As Double
            rng = New MiraLio.WelroVan.Range(Converts.ToStr(.Item("DGVL"), ""))
            HeSo = Converts.ToDbl(cViec.DGVL, 0)
            rng.Value = HeSo * VL
            rng.Formula = "=" & HeSo & "*V" & RowIdx + 1
            .Item("DGVL") = rng.ToString
            ''---
            rng = New MiraLio.WelroVan.Range(Converts.ToStr(.Item("DGVLp"), ""))
            HeSo = Converts.ToDbl(cViec.DGVLp, 0)
            rng.Value = HeSo * VL
            rng.Formula = "=" & HeSo & "*V" & RowIdx + 1
            .Item("DGVLp") = rng.ToString
            ''---
            rng = New MiraLio.WelroVan.Range(Converts.ToStr(.Item("DGNC"), ""))
            HeSo = Converts.ToDbl(cViec.DGNC, 0)
            rng.Value = HeSo * NC
            rng.Formula = "=" & HeSo & "*W" & RowIdx + 1
            .Item("DGNC") = rng.ToString
            ''----
            rng = New MiraLio.WelroVan.Range(Converts.ToStr(.Item("DGM"), ""))
            HeSo = Converts.ToDbl(cViec.DGM, 0)
            rng.Value = HeSo * M
            rng.Formula = "=" & HeSo & "*X" & RowIdx + 1
            .Item("DGM") = rng.ToString
            '-----------
            .Item(31) = ""
            .Item(26) = DGCollection.DGCollect.TenTinh

            Dim DonGiaTemp As String = DGCollection.DGCollect.FindDonGiaContains(MsDM)
            .Item(27) = DonGiaTemp

        End With

        '############### Format
        _SetFormat(New MiraLio.WelroVan.Range(RowIdx, 0, 1, 24), "ForeColor", Color.DarkViolet, False)
        RaiCongTac_CVTongHop = 1 'Số công việc đã được paste thành công (cả công việc tổng hợp và các công việc con)
        '#####################
        'Raise các công việc con
        Dim MoreInfo As String = cViec.MoreInfo
        If MoreInfo <> "" Then
            ' The 5-character "TH^^^" prefix is dropped, and the rest is Base64 of UTF-8 text.
            ' Records are split on sp_iDataTable. Filter then keeps only the records that contain
            ' sp_iDataRow, compared as case-insensitive text.
            MoreInfo = MoreInfo.Substring(5) 'Bỏ TH^^^ đi
            MoreInfo = System.Text.Encoding.UTF8.GetString(System.Convert.FromBase64String(MoreInfo))
            If MoreInfo <> "" Then
                CongViecSrc = Split(MoreInfo, ConstDefinition.sp_iDataTable)
                CongViecSrc = Filter(CongViecSrc, ConstDefinition.sp_iDataRow, True, CompareMethod.Text)
                For Ci As Integer = 0 To CongViecSrc.Length - 1
                    Dim DTs As String() = Split(CongViecSrc(Ci), ConstDefinition.sp_iDataRow)
                    ' Records with fewer than 9 fields are skipped without moving to the next row.
                    ' Each accepted record overwrites the following grid row rather than inserting
                    ' one. Fields 0 to 3 go to columns 1 to 4, fields 4 to 8 to columns 12 to 16,
                    ' and an optional field 9 to column 31. When Me(RowIdx) returns Nothing, that
                    ' row number is still used up but not counted.
                    If DTs.Length >= 9 Then
                        'Phu hợp với version 3.0 
                        RowIdx = RowIdx + 1
                        Dim DR2 As DataRow = Me(RowIdx)
                        If DR2 IsNot Nothing Then
                            With DR2
                                'Insert all fields 
                                .Item(1) = CInt(Converts.ToDbl(DTs(0), 0))
                                .Item(2) = DTs(1)
                                .Item(3) = DTs(2)
                                .Item(4) = DTs(3)
                                .Item(12) = DTs(4)
                                .Item(13) = DTs(5)
                                .Item(14) = DTs(6)
                                .Item(15) = DTs(7)
                                .Item(16) = DTs(8)
                                If DTs.Length > 9 Then
                                    .Item(31) = DTs(9)
                                End If
                            End With
                            _SetFormat(New MiraLio.WelroVan.Range(RowIdx, 0, 1, 24), "ForeColor", Color.Gray, False)
                            _SetFormat(New MiraLio.WelroVan.Range(RowIdx, 0, 1, 24), "FontItalic", True, False)
                            RaiCongTac_CVTongHop = RaiCongTac_CVTongHop + 1
                        End If
                    End If
                Next
            End If
        End If

        '## 20220829 - Cần update để khi tính toán xong thì thực hiện lại ghi cell lên exceldata
        AppMain.MyHMEditor.UMay1.CanTaoLai_GridGiaM = True
        '##########################################

        Dim Infos As MiraLio.EtaData.StringHash = New MiraLio.EtaData.StringHash(FenveVia.Compression.CompressFuns.DeCompressString(Converts.ToStr(DR.Item("Infos"), "")))
        Infos.Item("ToolTip_" & 2) = ""
        DR.Item("Infos") = FenveVia.Compression.CompressFuns.CompressString(Infos.ToStrX())

    End Function

    'B1: Chỉnh sửa Tên
    Private Sub ShowTraCV(Optional ReFilter As Boolean = True)
        ' Empty text, or text starting with "*", hides the popup rather than filtering it.
        If txt_Focus.Text = "" OrElse txt_Focus.Text.StartsWith("*") Then
            UTraCV1.Visible = False
            Exit Sub
        End If
        With UTraCV1
            .InSheetTienLuong = True
            'Hiển thị đơn giá
            '### 20170526 #########################
            Dim PrevMSCVs As String = ""
            Dim MSO As Integer = RangeSelected.RowIndex

            If PrevMSCVs <> "" AndAlso PrevMSCVs.EndsWith(";") Then
                PrevMSCVs = PrevMSCVs.Substring(0, PrevMSCVs.Length - 1)
            End If
            .PrevMSCVs = PrevMSCVs

            .txt_Focus = Me.txt_Focus
            .Visible = True

            ' The popup's filter is set only when ReFilter is True; passing False repositions the
            ' popup without refiltering.
            If ReFilter Then .Filter = txt_Focus.Text
            'Lấy chiều cao
            Dim topT As Integer = txt_Focus.Bottom + 5
            ' The popup normally sits 5 px below the edit box. If it would pass Pic_Main's bottom,
            ' it is raised to end there and moved to the right of the edit box so it does not
            ' cover it. Example: bottom 700, height 300 and edit bottom 450 give top 400 and Left
            ' = txt_Focus.Right + 8.
            If Pic_Main.Bottom - .Height < topT Then
                topT = Pic_Main.Bottom - .Height
                .Left = txt_Focus.Right + 8
            Else
                .Left = txt_Focus.Left + 8
            End If
            .Top = topT

            ' Width is set after Left because the width calculation reads the popup's Right edge.
            Init_UTraCV1_Width()

        End With
    End Sub

    Private Sub Init_UTraCV1_Width()
        Try
            With UTraCV1
                If .InSheetTienLuong = False Then Exit Sub
                Dim Rights As Integer = .Right
                ' The right edge is moved to 60 px inside the editor's GridTL1 width, clamped to
                ' 600 to 900 px. Example: width 700, right 800 and grid width 1000 give a delta of
                ' 140 and a width of 840.
                Dim DeltaW As Integer = AppMain.MyHMEditor.UTienLuong1.GridTL1.Width - 60 - Rights
                Dim NewSize As Integer = .Width + DeltaW
                NewSize = Math.Max(NewSize, 600)
                NewSize = Math.Min(NewSize, 900)
                .Width = NewSize
            End With
        Catch ex As Exception
            BrameNix.mEEr.Report(ex)
        End Try
    End Sub

    Private Sub txt_Focus_TextChanged(sender As Object, e As EventArgs) Handles txt_Focus.TextChanged
        Try
            ' Programmatic text changes made while not editing are ignored.
            If Not _IsEditing Then Exit Sub

            With txt_Focus
                Dim al As HorizontalAlignment = GetAlignment(RangeSelected.RowIndex, RangeSelected.ColumnIndex)
                If al <> .TextAlign Then
                    .TextAlign = al
                    ' When the alignment changes, any selection is collapsed to its end.
                    If .SelectionLength > 0 Then
                        .SelectionStart += txt_Focus.SelectionLength
                        .SelectionLength = 0
                    End If
                End If
                ' Empty text skips all resizing; for column 2 ShowTraCV then hides the popup.
                If .Text = "" Then GoTo AfterSettingWidth

                If .Text.StartsWith("*") Then
                    ' Text starting with "*" widens the box to span columns 2 and 3. The Exit Sub
                    ' happens only on the change that widens it, and later keystrokes go on to the
                    ' width and popup logic.
                    If .Width < Me.ColumnRight(3) - Me.ColumnLeft(2) - 1 Then
                        .Width = Me.ColumnRight(3) - Me.ColumnLeft(2) - 1
                        Exit Sub
                    End If
                ElseIf RangeSelected.ColumnIndex = 2 Then
                    ' In the code column, a lone "Â" or "À" is replaced by "AA" or "AF" with the
                    ' caret placed at the end. Setting Text raises this handler again with the new
                    ' text.
                    Select Case .Text.ToUpper
                        Case "Â"
                            .Text = "AA"
                            .SelectionStart = 2
                        Case "À"
                            .Text = "AF"
                            .SelectionStart = 2
                    End Select
                End If

                If (RangeSelected.ColumnIndex >= 3 And RangeSelected.ColumnIndex <= 16) Then
                    Dim MCT As String = .Text.Trim
                    If MCT.StartsWith("=") Then   'Công thức
                        ' In columns 3 to 16, a formula ending in an operator, "(" or ":" sets the
                        ' flag and returns before resizing. The flag keeps its last value while
                        ' the text is not a formula.
                        InSelectCellIntoFormulaMode = MCT.EndsWith("=") Or MCT.EndsWith("+") Or MCT.EndsWith("-") Or MCT.EndsWith("*") Or MCT.EndsWith("/") Or MCT.EndsWith("(") Or MCT.EndsWith("^") Or MCT.EndsWith(":")
                        If (InSelectCellIntoFormulaMode) Then Exit Sub
                    End If
                End If

                If (Not RangeSelected Is Nothing) Then
                    If RangeSelected.ColumnIndex = 2 Or RangeSelected.ColumnIndex = 12 Then
                        Dim wd As Integer
                        ' Columns 2 and 12 only ever grow. The measured width uses a 500 px layout
                        ' box plus 16 px padding, and never drops below the cell width minus 1.
                        wd = Math.Max(RangeSelected.Width - 1, gr.MeasureString(.Text, .Font, New SizeF(500, RangeSelected.Height - 1), RangeSelected.StringFormat).Width + 16)
                        If wd > .Width Then .Width = wd
                    End If
                End If

AfterSettingWidth:
                ' A lone "#" in the code column does not open the lookup popup.
                If RangeSelected.ColumnIndex = 2 AndAlso .Text <> "#" Then
                    'Chon cong tac na
                    ShowTraCV()
                End If

            End With
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTL.txt_Focus_TextChanged")
        End Try
    End Sub

    Private Sub UTraCV1_Suggest_LinkClicked(SuggestTenFileDG As String) Handles UTraCV1.Suggest_LinkClicked
        Try
            ' The suggested price file is checked in the toolbar list and loaded from the current
            ' province's DonGia folder. Cached tables are cleared before the popup is refiltered
            ' with the current text.
            Form1.UToolBar1.cb_DonGia.SetItemChecked(SuggestTenFileDG, True)
            '"TinhTP\KhanhHoa\DonGia\TuDo.dge"
            DGCollection.DGCollect.Load(BrameNix.ZentaLio.PathData() & "TinhTP\" & AppMain.TinhTP_FolderName & "\DonGia\" & SuggestTenFileDG & ".dge")
            DGCollection.DGCollect.ClearDTAll()
            ShowTraCV()
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "GridTL.UTraCV1_Suggest_LinkClicked")
        End Try
    End Sub

End Class
