' Exports settlement data to Excel in two ways. Export2Excel saves the zero-based indexes of
' survey-flagged phases to Temp\HMKS.tmp and then calls Export2ExcelMotFile. That function asks
' for a target file and the sheets to include, joins the project fields and all item data into one
' string, copies the Export.xls template to the target, and passes the compressed string to
' cEta3ExcelIO.WriteExport. ExportQuyetToan instead writes two grids per phase straight into a
' SpreadsheetGear workbook view, one worksheet per phase per grid. While doing so it retargets
' formulas that point at the KLQT and 'Chiết tính' sheets, using FindTLRow and ChietTAdressMap.
Imports BrameNix
Imports MiraLio
Imports MiraLio.tools

Imports EtaData = RenreDex.Zendaria.EtaData
Imports BrameNix.mEnums
Imports FenveVia.Compression

Imports SG = RenreDex.SG
Imports RenreDex.Eta3ExcelIO.cEta3ExcelIO.SheetMap
Imports RenreDex.ExportExcel_QT.mExportExcFile

Namespace ExportExcel_QT
    Module mExport_QuyetToan

        Friend Sub Export2Excel()
            ' The old list is deleted at the start of every run, and any error while deleting it
            ' is ignored so the export still goes ahead.
            Try
                If IO.File.Exists(ZentaLio.PathRoot & "Temp\HMKS.tmp") Then
                    Kill(ZentaLio.PathRoot & "Temp\HMKS.tmp")
                End If
            Catch ex As Exception
            End Try

            Dim const_ As Zendaria.ZendariaData.cQuyetToan = AppMain.DA.QuyetToans

            Dim tmp As String = ""
            ' Collects the indexes of phases whose LaHangMucKhaoSat is set, separated by
            ' semicolons. For example, if phases 0 and 2 are flagged, the file holds "0;2". When
            ' no phase is flagged, nothing is written.
            For h As Integer = 0 To const_.GiaiDoans.Count - 1
                If const_.GiaiDoans(h).LaHangMucKhaoSat Then
                    If tmp = "" Then
                        tmp = CStr(h)
                    Else
                        tmp = tmp & ";" & CStr(h)
                    End If
                End If
            Next
            If tmp <> "" Then IO.File.WriteAllText(ZentaLio.PathRoot & "Temp\HMKS.tmp", tmp)


            ' Clears only this local reference; AppMain.DA.QuyetToans is untouched.
            const_ = Nothing

            Export2ExcelMotFile()
        End Sub

        ''' <summary>
        ''' Returns True only after WriteExport succeeds. It returns False if any dialog is
        ''' cancelled, the item data is empty, compression yields Nothing, WriteExport fails or an
        ''' exception is caught. An empty FileName makes it prompt for a path.
        ''' </summary>
        Friend Function Export2ExcelMotFile(Optional ByVal FileName As String = "") As Boolean
            Try
                If FileName = "" Then
                    Dim SFD As SaveFileDialog = New SaveFileDialog()
                    SFD.Filter = "Excel 97-2003 Workbook(*.xls)|*.xls|Excel Workbook(*.xlsx)|*.xlsx"
                    ' FilterIndex is one-based, so the .xls entry is preselected.
                    SFD.FilterIndex = 1
                    If SFD.ShowDialog() = DialogResult.OK Then
                        FileName = SFD.FileName
                    Else
                        Return False
                    End If
                End If

                Dim sSheets As List(Of String) = Nothing
                ' The chosen sheet names are passed to WriteExport. Cancelling here returns before
                ' the template is copied.
                Using frm As frmExportSettings = New frmExportSettings()
                    If frm.ShowDialog() = DialogResult.OK Then
                        sSheets = frm.VisibleSheets
                    Else
                        Return False
                    End If
                End Using

                Dim cUnits As String, tmp As String

                With AppMain.DA.CongTrinh
                    ' Project fields are joined in a fixed order with sp_iDataRow. The item data
                    ' from AllHM2Str is then appended after sp_oDataRow, so the payload uses two
                    ' levels of separator.
                    cUnits = .TenCT & sp_iDataRow _
                            & .ChuDauTu & sp_iDataRow _
                            & .DonViThucHien & sp_iDataRow _
                            & .DiaDiem & sp_iDataRow _
                            & .LoaiCongTrinh & sp_iDataRow _
                            & .LoaiThietKe & sp_iDataRow _
                            & .CapCongTrinh & sp_iDataRow _
                            & .LoaiDuToan
                End With

                tmp = AllHM2Str()
                ' With no item data the export stops before any file is created.
                If tmp = "" Then Return False
                cUnits = cUnits & sp_oDataRow & tmp

                Dim b() As Byte
                ' Repeats until the template bytes from the data folder are copied to the target.
                ' On any IO error the user is asked whether to use another name. Yes plus a chosen
                ' path retries the copy; No or cancel returns False.
                While True
                    Try
                        b = IO.File.ReadAllBytes(ZentaLio.PathData() & "Export.xls")
                        IO.File.WriteAllBytes(FileName, b)
                        Exit While
                    Catch ex As Exception
                        If MsgBox("Không thể tạo file '" & FileName & "' bởi vì có thể nó đang được mở bởi chương trình khác." & ControlChars.CrLf _
                                & "Bạn có muốn lưu với tên file khác hay không?", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical) = MsgBoxResult.Yes Then
                            Dim SFD As SaveFileDialog = New SaveFileDialog
                            ' The retry dialog offers only .xls, whatever extension the first
                            ' choice had.
                            SFD.Filter = "*.xls|*.xls"
                            If SFD.ShowDialog() = DialogResult.OK Then
                                FileName = SFD.FileName
                            Else
                                Return False
                            End If
                        Else
                            Return False
                        End If
                    End Try
                End While

                ' The payload is UTF-8 encoded and then compressed with a fixed key. A Nothing
                ' result ends the export with False.
                b = System.Text.Encoding.UTF8.GetBytes(cUnits)
                b = CompressFuns.CompressByte(b, "alkjsgdauhsdvfuga")
                If b Is Nothing Then
                    Return False
                End If

                Dim mExcel As New Eta3ExcelIO.cEta3ExcelIO

                ' WriteExport receives the compressed payload, the path of the freshly copied
                ' template, the QuyetToan template kind and the selected sheets.
                If mExcel.WriteExport(b, FileName, MauExcelExportEnum.QuyetToan, sSheets) Then
                    Threading.Thread.Sleep(400)
                    If MsgBox("Xuất Excel thành công. Bạn có muốn mở file Excel ngay bây giờ hay không?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        Try
                            ' If starting a program for the file throws, the folder holding the
                            ' file is opened instead.
                            Process.Start(FileName)
                        Catch Ex As Exception
                            MiraLio.mSystem.OpenFolderContainsFile(FileName)
                        End Try
                    End If
                    Return True
                Else
                    MsgBox("Xuất Excel thất bại. Bạn vui lòng thử lại lần nữa.", MsgBoxStyle.Exclamation)
                End If

            Catch ex As Exception
                mEEr.Report(ex, "Export2ExcelMotFile")
            End Try

            ' Reached after WriteExport fails or after an exception has been reported.
            Return False
        End Function


#Region "Quyết Toán 03a"
        ''' <summary>
        ''' Exceptions from the writer are reported here, and the function then falls through to the
        ''' default Boolean, False.
        ''' </summary>
        Friend Function ExportQuyetToan(ByVal HMDatas() As cHMData, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
            Try
                Return _Export(HMDatas, WBV)
            Catch ex As Exception
                mEEr.Report(ex, "mExport_QuyetToan.ExportQuyetToan")
            End Try
        End Function

        ''' <summary>
        ''' Writes every phase for the KLHT grid first, then every phase for the KLPS grid, so each
        ''' phase gets two worksheets. Write_QuyetToan_PL03a catches its own errors, so this reaches
        ''' Return True even when that writer stopped partway.
        ''' </summary>
        Private Function _Export(ByVal HMDatas() As cHMData, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
            Try
                Write_QuyetToan_PL03a("GridQTKLHT", HMDatas, WBV)
                Write_QuyetToan_PL03a("GridQTKLPS", HMDatas, WBV)
                Return True
            Catch ex As Exception
                mEEr.Report(ex, "mExport_QuyetToan._Export")
            End Try
        End Function

        ''' <summary>
        ''' Column_Name is the last column of the table, used for borders and the total-row style.
        ''' TLRowIndex carries over between rows and phases, because each call to FindTLRow
        ''' receives the previous result.
        ''' </summary>
        Private Function Write_QuyetToan_PL03a(ByVal gridName As String, ByVal HMDatas() As cHMData, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
            Dim Column_Name As String
            Dim TLRowIndex As Integer = 0
            Try

                ' Each element of HMDatas is one phase, and its sheet name uses i + 1. A sheet is
                ' added even when that phase's table is missing or empty, so such a phase gets a
                ' blank sheet.
                For i As Integer = 0 To HMDatas.Length - 1
                    Dim stt As Integer = 0
                    Dim rowsumgridCvbat As Integer = 0
                    Dim rowsumgridquyettoan As Integer = 0
                    Dim dt As DataTable = HMDatas(i).Datas(gridName)
                    '' write worksheet
                    Dim sheet As SpreadsheetGear.IWorksheet = WBV.ActiveWorkbook.Worksheets.Add()
                    ' For KLHT, the sheet name and last column depend on the item selected in the
                    ' open settlement form. "Nghị định 11_2020_NĐ-CP" gives PL08 ending at Q; any
                    ' other choice gives PL03a ending at O. KLPS always gives PL04 ending at N.
                    If gridName = "GridQTKLHT" Then
                        If CStr(FrmQuyetToan.getInstance().UMainContentsQT1.UGDEditor1.UQTKLHThanh1.GridQTKLHT1.cb_DSBangCuoc.SelectedItem) = "Nghị định 11_2020_NĐ-CP" Then
                            sheet.Name = "QT_PL08_GĐ" & CStr(i + 1)
                            Column_Name = "Q"
                        Else
                            sheet.Name = "QT_PL03a_GĐ" & CStr(i + 1)
                            Column_Name = "O"
                        End If

                    Else
                        sheet.Name = "QT_PL04_GĐ" & CStr(i + 1)
                        Column_Name = "N"
                    End If

                    Dim rows() As DataRow

                    If dt IsNot Nothing AndAlso dt.Rows.Count <> 0 Then
                        ' Rows are ordered by RowIndex with no filter. stt then serves as the
                        ' zero-based sheet row for each DataRow in that order.
                        rows = dt.Select("", "RowIndex")
                        With sheet
                            .WindowInfo.DisplayZeros = False

                            Dim iCol As Integer

                            ' This one CellRange is reused for every cell. FromStr parses each
                            ' stored string into its spans, style, value type, value and formula.
                            Dim cell As New CellRange(-1, -1, 1, 1)

                            If rows IsNot Nothing Then
                                .Cells(0, 0).EntireColumn.ColumnWidth = 5
                                .Cells(0, 2).EntireColumn.ColumnWidth = 45
                                .Cells(0, 8).EntireColumn.ColumnWidth = 12
                                .Cells(0, 10).EntireColumn.ColumnWidth = 12
                                .Cells(0, 12).EntireColumn.ColumnWidth = 12
                                .Cells(0, 13).EntireColumn.ColumnWidth = 12

                                For Each drv As DataRow In rows
                                    iCol = 0

                                    ' The first three DataRow columns are skipped, so the fourth
                                    ' becomes column A. iCol counts only the written columns.
                                    For index1 As Integer = 0 To drv.ItemArray.Length - 1
                                        If index1 >= 3 Then
                                            cell.FromStr(0, 0, CStr(drv.ItemArray(index1)))
                                            ' When both spans exceed 1, a single rectangular merge
                                            ' is made; otherwise each span is merged on its own.
                                            ' For example, ColumnSpan 3 at stt 4, iCol 2 merges
                                            ' row 4, columns 2 to 4.
                                            If 1 < cell.ColumnSpan AndAlso 1 < cell.RowSpan Then
                                                .Cells(stt, iCol, stt + cell.RowSpan - 1, iCol + cell.ColumnSpan - 1).Merge()
                                            Else
                                                If 1 < cell.ColumnSpan Then .Cells(stt, iCol, stt, iCol + cell.ColumnSpan - 1).Merge()
                                                If 1 < cell.RowSpan Then .Cells(stt, iCol, stt + cell.RowSpan - 1, iCol).Merge()
                                            End If
                                            If cell.FontStype = tdbFontStype.Bold Then .Cells(stt, iCol).Font.Bold = True
                                            If cell.Alignment = eExcelHAlignment.Center Then .Cells(stt, iCol).HorizontalAlignment = SpreadsheetGear.HAlign.Center
                                            ' Numeric cells get a thousands-separated whole-number
                                            ' format and right alignment. This overrides the
                                            ' center alignment applied just above.
                                            If cell.ValueType = "Double" Or cell.ValueType = "Integer" Then
                                                .Cells(stt, iCol).NumberFormat = "###,###,###,##0"
                                                .Cells(stt, iCol).HorizontalAlignment = SpreadsheetGear.HAlign.Right
                                            End If
                                            ' The parsed value is written first; a non-empty
                                            ' formula set below then replaces it.
                                            .Cells(stt, iCol).Value = cell.Value
                                            .Cells(stt, iCol).Font.Name = "Times New Roman"
                                            .Cells(stt, iCol).WrapText = True

                                            If cell.Formula IsNot Nothing AndAlso cell.Formula <> "" Then
                                                ' TLRowIndex carries the previous FindTLRow result
                                                ' forward for each call, across all rows and phases
                                                ' of one grid. It starts again at 0 for the next
                                                ' grid because each grid is a separate call.
                                                If cell.Formula.Contains(WSName_KLQT) Then
                                                    Dim KLQTFormula As String = cell.Formula
                                                    Dim numformula As String = ""
                                                    Dim onechar As String
                                                    ' Strips the trailing row digits from the formula;
                                                    ' for example, "…!E12" gives a base of "…!E" and
                                                    ' numformula "12". That row is then replaced by the
                                                    ' one FindTLRow returns. A formula with no
                                                    ' trailing digit passes an empty numformula.
                                                    Do
                                                        onechar = Strings.Right(KLQTFormula, 1)
                                                        If IsNumeric(onechar) Then
                                                            numformula = onechar & numformula
                                                            KLQTFormula = KLQTFormula.Substring(0, KLQTFormula.Length - 1)
                                                        Else
                                                            Exit Do
                                                        End If
                                                    Loop
                                                    TLRowIndex = FindTLRow(drv, i, numformula, TLRowIndex, False)
                                                    cell.Formula = KLQTFormula + TLRowIndex.ToString
                                                End If
                                                ' Strips the exact prefix "= 'Chiết tính'!" and
                                                ' keeps the text before the first '-' as the old
                                                ' address. The key is the phase index plus that
                                                ' address; for example, phase 1 and "H20" give
                                                ' "1H20". When the key is found, the formula is
                                                ' rebuilt from the mapped address with '$' removed,
                                                ' minus column J of this row. stt + 1 is used
                                                ' because stt is zero-based. Formulas whose key is
                                                ' not found are kept unchanged.
                                                If cell.Formula.Contains(WSName_ChietT) Then
                                                    Dim OldChietTAddress As String = cell.Formula
                                                    OldChietTAddress = OldChietTAddress.Replace("= 'Chiết tính'!", "")
                                                    OldChietTAddress = OldChietTAddress.Split("-"c)(0)
                                                    Dim keyfindrange As String = CStr(i) + OldChietTAddress
                                                    If ChietTAdressMap.ContainsKey(keyfindrange) Then
                                                        Dim NewChietTAddress As String = CStr(ChietTAdressMap(keyfindrange))
                                                        NewChietTAddress = NewChietTAddress.Replace("$", "")
                                                        cell.Formula = "= 'Chiết tính'!" + NewChietTAddress + "-J" + CStr(stt + 1)
                                                    End If
                                                End If
                                                .Cells(stt, iCol).Formula = cell.Formula
                                            End If
                                            iCol = iCol + 1
                                        End If
                                    Next
                                    ' After the increment, stt is the one-based Excel row just
                                    ' written. A colTitle row written at stt 0 is Excel row 1, so
                                    ' the body starts at row 2. The "cvqt total" marker records
                                    ' its own row.
                                    stt = stt + 1
                                    If drv("MoreInfo") = "colTitle" Then
                                        rowsumgridCvbat = stt + 1
                                    End If
                                    If drv("MoreInfo") = "cvqt total" Then
                                        rowsumgridquyettoan = stt
                                    End If

                                    'Define bolder
                                    If drv("MoreInfo") = "colTitle" Then
                                        Dim rng As SpreadsheetGear.IRange = .Range("A" & CStr(stt) & ":" & Column_Name & CStr(stt))
                                        SG.mSGFunctions.SetBorders_All(rng)
                                    End If

                                Next

                            End If

                            ' Applies only when both markers were found and the title comes above
                            ' the total. It gives the body through the total row common borders,
                            ' centers columns A and D, and makes the total row bold and blue.
                            If rowsumgridCvbat < rowsumgridquyettoan Then
                                Dim rngi As SpreadsheetGear.IRange = .Range("A" & CStr(rowsumgridCvbat) & ":" & Column_Name & CStr(rowsumgridquyettoan))
                                SG.mSGFunctions.SetBorders_Common(rngi)
                                .Range("A" & CStr(rowsumgridCvbat) & ":A" & CStr(rowsumgridquyettoan)).HorizontalAlignment = SpreadsheetGear.HAlign.Center
                                .Range("D" & CStr(rowsumgridCvbat) & ":D" & CStr(rowsumgridquyettoan)).HorizontalAlignment = SpreadsheetGear.HAlign.Center

                                Dim rng As SpreadsheetGear.IRange = .Range("A" & CStr(rowsumgridquyettoan) & ":" & Column_Name & CStr(rowsumgridquyettoan))
                                rng.Font.Color = System.Drawing.Color.Blue
                                rng.Font.Bold = True
                            End If
                        End With
                    End If
                Next

            Catch ex As Exception
                ' After an error is reported, the phases that follow are not written.
                mEEr.Report(ex, "mExport_QuyetToan.Write_QuyetToan_PL03a")
            End Try
        End Function
#End Region
    End Module
End Namespace
