' Fills a spreadsheet template with a settlement export and saves it under the template's own
' name. Export1File_Eta decompresses a packed project payload and splits it into a header row and
' one cHMData per work item. It then calls a fixed sequence of sheet writers, reorders the sheets,
' sets which ones are visible and saves the file. The module fields hold shared state: the project
' header, the province and price-book text, the parent-row table, the rounding flag and the link
' source. Export1File_Eta sets them before any writer runs, and the writers read them.
' Write_ThongTin fills the information sheet from that header and writes a coefficient table for
' each work item.
Imports System.IO
Imports MiraLio
Imports BrameNix
Imports MiraLio.EtaData
Imports FenveVia.Compression
Imports RenreDex.Zendaria.EtaData

Namespace ExportExcel_QT
Module mExportExcFile
    '-------------------------------------------------------
    Friend cbTinhTPText As String
    Friend cbDonGiaText As String
    ''' <summary>
    ''' First field of the header row, taken by splitting that row on sp_iDataRow.
    ''' </summary>
    Friend TenCT As String
    ''' <summary>
    ''' The whole header row, kept unsplit. Write_ThongTin splits it again and reads fields by
    ''' position.
    ''' </summary>
    Friend ThongTinCT As String
    '-
    Friend Property CVTongHopParentRowIndex As Hashtable
    '-
    '-Chiết tính====================
    '-Không thể gộp khi xuất chiet tinh
    '- Từng HM sẽ 1 bảng VL, 1 bảng NC, 1 bảng M
    Friend TachGiaVTTheoHM As Boolean = True
    '-
    Friend ExportProgress_ChildProg_Value As Integer = 0
    Friend ExportProgress_ChildProg_MaxValue As Integer = 100
    '-
    Friend Co_LamTron_BGCM As Boolean = False
    '-
    Friend DonGia_TienLuong_Link_From As String = ""
    ''' <summary>
    ''' Sheet name passed first to Write_TienLuong. The reorder step near the end moves the sheet by
    ''' the same literal name.
    ''' </summary>
    Public WSName_KLQT As String = "Khối lượng quyết toán"
    Public WSName_ChietT As String = "Chiết tính"
    '----------------------------------------------------------
    Friend Function Export1File_Eta(ByVal Data() As Byte, ByVal FileName As String, ByRef Prog As System.Windows.Forms.ProgressBar, ByRef lb_Status As System.Windows.Forms.Label, ByVal HidenSheets As List(Of String)) As Boolean
        ' A single outer Try covers every step up to the save and rename. Any uncaught failure
        ' goes to the report call and the result False.
        Try
            '-
            TinhGiaNC_SheetVisible = False
            '-
            CVTongHopParentRowIndex = New Hashtable
            '#1_Re-Sort CVTongHops
            If File.Exists(ZentaLio.PathRoot() & "Temp\CVTongHops.tmp") = True Then
                ' Each line of the temp file is split on sp_iDataRow into a row-number key and a
                ' value. For example, a line holding 12 and 5 separated by sp_iDataRow maps key 12
                ' to "5". A line with fewer than two fields is skipped. So is a key that is 0,
                ' negative or not numeric, because ToInt falls back to 0.
                Dim _CVTH() As String = File.ReadAllLines(ZentaLio.PathRoot() & "Temp\CVTongHops.tmp")
                Dim dCVTH_DataRow() As String
                For iR As Integer = 0 To _CVTH.Length - 1
                    dCVTH_DataRow = Split(_CVTH(iR), ConstDefinition.sp_iDataRow)
                    If dCVTH_DataRow.Length >= 2 Then
                        If dCVTH_DataRow(0) <> "" Then
                            If Converts.ToInt(dCVTH_DataRow(0), 0) > 0 Then
                                ' When a key repeats, the first value read is kept and later lines
                                ' are ignored.
                                If Not CVTongHopParentRowIndex.ContainsKey(Converts.ToInt(dCVTH_DataRow(0), 0)) Then CVTongHopParentRowIndex.Add(Converts.ToInt(dCVTH_DataRow(0), 0), dCVTH_DataRow(1))
                            End If
                        End If
                    End If
                Next
                Try
                    ' The temp file is deleted after it is read, so a later export without a fresh
                    ' file starts from an empty table. Any failure to delete is ignored.
                    Kill(ZentaLio.PathRoot() & "Temp\CVTongHops.tmp")
                Catch ex As Exception
                End Try
            End If
            '#2_INI_Export
            Prog.Maximum = 36
            ' The bar's maximum is 36, and each stage sets the value directly. The value reaches
            ' 35 at the end, so the bar never shows full.
            Prog.Value = 0
            lb_Status.Text = "Chuẩn bị..."
            lb_Status.Refresh()
            ' The rounding setting is copied once here, so every writer in this run sees the same
            ' value.
            Co_LamTron_BGCM = LamTron_BGCM
            '-
            TachGiaVTTheoHM = False
            ' The shared totals collection starts empty for this export.
            SUM_DGTH.Clear()
            '-
            If File.Exists(FileName) = False Then Return False
            ' The payload is decompressed with a fixed key, and a Nothing result ends the export
            ' with False.
            Data = CompressFuns.DecompressByte(Data, "alkjsgdauhsdvfuga")
            If Data Is Nothing Then Return False
            ' The bytes are read as UTF-8 text, and an empty string also ends the export.
            Dim s As String = System.Text.Encoding.UTF8.GetString(Data)
            If s = "" Then Return False
            '-
            Prog.Value = 1
            '-
            Dim dWBV As New SpreadsheetGear.Windows.Forms.WorkbookView
            ' This lock is held through all the writing. It pairs with the release just before
            ' Dispose.
            dWBV.GetLock()
            ' The template is loaded with the application's culture, which governs how numbers and
            ' dates in its cells are read.
            dWBV.ActiveWorkbook = SpreadsheetGear.Factory.GetWorkbook(FileName, MyCultureInfo)
            dWBV.ActiveWorkbookSet.DefaultFontName = DefaultFontName
            dWBV.ActiveWorkbookSet.DefaultFontSize = DefaultFontSize
            '-
            Try
                ' Deletes template sheets that this export does not fill, each only if it is
                ' present. All deletions share one Try, so if one throws, the ones after it are
                ' skipped silently.
                If dWBV.ActiveWorkbook.Worksheets("Cước ĐT") IsNot Nothing Then dWBV.ActiveWorkbook.Worksheets("Cước ĐT").Delete()
                If dWBV.ActiveWorkbook.Worksheets("THKPHM") IsNot Nothing Then dWBV.ActiveWorkbook.Worksheets("THKPHM").Delete()
                If dWBV.ActiveWorkbook.Worksheets("THDGDT") IsNot Nothing Then dWBV.ActiveWorkbook.Worksheets("THDGDT").Delete()
                If dWBV.ActiveWorkbook.Worksheets("THCPXD") IsNot Nothing Then dWBV.ActiveWorkbook.Worksheets("THCPXD").Delete()
                If dWBV.ActiveWorkbook.Worksheets("THCPTB") IsNot Nothing Then dWBV.ActiveWorkbook.Worksheets("THCPTB").Delete()
                If dWBV.ActiveWorkbook.Worksheets("THKP") IsNot Nothing Then dWBV.ActiveWorkbook.Worksheets("THKP").Delete()
                If dWBV.ActiveWorkbook.Worksheets("Bìa ngoài") IsNot Nothing Then dWBV.ActiveWorkbook.Worksheets("Bìa ngoài").Delete()
                If dWBV.ActiveWorkbook.Worksheets("Bìa trong") IsNot Nothing Then dWBV.ActiveWorkbook.Worksheets("Bìa trong").Delete()
                If dWBV.ActiveWorkbook.Worksheets("Thuyết minh") IsNot Nothing Then dWBV.ActiveWorkbook.Worksheets("Thuyết minh").Delete()
                If dWBV.ActiveWorkbook.Worksheets("HM chung") IsNot Nothing Then dWBV.ActiveWorkbook.Worksheets("HM chung").Delete()
                If dWBV.ActiveWorkbook.Worksheets("Nội suy") IsNot Nothing Then dWBV.ActiveWorkbook.Worksheets("Nội suy").Delete()
            Catch ex As Exception
            End Try
            '-
            Prog.Value = 2
            '-
            Dim dCTXD() As String = Split(s, ConstDefinition.sp_iCongTrinh)
            ' Only the first block split on sp_iCongTrinh is used. Its rows are split on
            ' sp_oDataRow, with row 0 as the project header and rows 1 onward as work items.
            Dim dDataRow() As String = Split(dCTXD(0), ConstDefinition.sp_oDataRow)
            ThongTinCT = dDataRow(0)
            ' Project name: the first field of the header row.
            TenCT = Split(dDataRow(0), ConstDefinition.sp_iDataRow)(0)
            ' The province and the book chosen on the tool bar, as the project keeps them.
            cbTinhTPText = AppMain.DA.CongTrinh.Infos.Item("TinhTP", "", True)
            cbDonGiaText = AppMain.DA.CongTrinh.Infos.Item("TenDG", "", True)
            Prog.Value = 3
            lb_Status.Text = "Phân tích hạng mục..."
            lb_Status.Refresh()
            ' The array gets one slot per item row. A header plus 3 items gives dDataRow.Length 4,
            ' an upper bound of 2 and slots 0 to 2. A header alone gives a bound of -1, which is
            ' an empty array.
            Dim dHMDatas(dDataRow.Length - 2) As cHMData
            For i As Integer = 1 To dDataRow.Length - 1
                dHMDatas(i - 1) = New cHMData(dDataRow(i))
            Next
            '-
            s = Converts.ToStr(CurentHM.getProperties().Item("TuDongTinhLaiDonGia", "", True), "")
            ' s is reused to hold the current item's "TuDongTinhLaiDonGia" property. Only a value
            ' containing "TRUE", in any letter case, opens the source dialog.
            If s <> "" Then
                If s.ToUpper.Contains("TRUE") = True Then
                    '-
                    Dim f_DonGiaSource As New frmDonGiaSourceLink
                    f_DonGiaSource.opt_PTVT.Checked = True
                    f_DonGiaSource.ShowDialog(Form1)
                    If f_DonGiaSource.opt_PTVT.Checked = True Then
                        DonGia_TienLuong_Link_From = "PTVT"
                    ElseIf f_DonGiaSource.opt_ChietTinh.Checked = True Then
                        DonGia_TienLuong_Link_From = "ChietTinh"
                    Else : DonGia_TienLuong_Link_From = ""
                    End If
                End If
            End If
            '-----
            Prog.Value = 4
            lb_Status.Text = "Xuất sheet Thông tin..."
            lb_Status.Refresh()
            ' Writes the information sheet from the module fields set just above.
            Write_ThongTin(dHMDatas, dWBV)
            '-
            Prog.Value = 5
            lb_Status.Text = "Xuất sheet Tiên lượng..."
            lb_Status.Refresh()
            ' The settled quantities, which the later sheets link their works to by the rows of the quantities sheet.
            Write_TienLuong(dHMDatas, dWBV.ActiveWorkbook.Worksheets(WSName_KLQT))
            ' The same writer also fills the "Tiên lượng" sheet from the same item data.
            Write_TienLuong(dHMDatas, dWBV.ActiveWorkbook.Worksheets("Tiên lượng"))
            '-
            Prog.Value = 6
            lb_Status.Text = "Xuất sheet Cước ô tô..."
            lb_Status.Refresh()
            ' The car, river and hand-carry freight sheets are written next. The price sheets come
            ' after them.
            Write_CuocOto(dHMDatas, dWBV)
            '-
            Prog.Value = 7
            lb_Status.Text = "Xuất sheet Cước sông..."
            lb_Status.Refresh()
            Write_CuocSong(dHMDatas, dWBV)
            '-
            Prog.Value = 7
            lb_Status.Text = "Xuất sheet Cước bộ..."
            lb_Status.Refresh()
            Write_CuocTC(dHMDatas, dWBV)
            '-
            Prog.Value = 8
            lb_Status.Text = "Xuất sheet Giá vật liệu..."
            lb_Status.Refresh()
            ' TachGiaVTTheoHM was set to False at the start of this function, so here and at the
            ' labour and machine steps the combined writers run.
            If TachGiaVTTheoHM = True Then
                Write_GiaVL_TachHM(dHMDatas, dWBV)
            Else
                Write_GiaVL(dHMDatas, dWBV)
            End If
            '--
            Prog.Value = 9
            lb_Status.Text = "Xuất sheet Tính giá nhân công..."
            lb_Status.Refresh()
            ' The labour-price calculation sheet is written before the labour price sheet that
            ' follows it.
            Write_TinhGiaNC(dHMDatas, dWBV)
            '-
            Prog.Value = 10
            lb_Status.Text = "Xuất sheet Giá nhân công..."
            lb_Status.Refresh()
            If TachGiaVTTheoHM = True Then
                Write_GiaNC_TachHM(dHMDatas, dWBV)
            Else
                Write_GiaNC(dHMDatas, dWBV)
            End If
            '-
            Prog.Value = 11
            lb_Status.Text = "Xuất sheet Tính giá máy..."
            lb_Status.Refresh()
            ' Fills the machine-price calculation sheet through a writer in another module.
            WeltaFen.mExport_TinhGiaM.ExportVatLieu(dHMDatas, dWBV)
            '-----
            Prog.Value = 12
            lb_Status.Text = "Xuất sheet Bù giá ca máy..."
            lb_Status.Refresh()
            ' The machine-shift price adjustment sheet is followed by the THNL and THTL sheets.
            ' Neither of those moves the progress bar or the status text.
            Write_BGCM(dHMDatas, dWBV)
            '-
            WeltaFen.mExport_THNL.Write_THNL(dHMDatas, dWBV)
            '-
            WeltaFen.mExport_THTL.Write_THTL(dHMDatas, dWBV)
            '-
            Prog.Value = 13
            lb_Status.Text = "Xuất sheet Giá máy..."
            lb_Status.Refresh()
            If TachGiaVTTheoHM = True Then
                Write_GiaM_TachHM(dHMDatas, dWBV)
            Else
                Write_GiaM(dHMDatas, dWBV)
            End If
            '--
            Prog.Value = 14
            lb_Status.Text = "Xuất sheet Phân tích vật tư..."
            lb_Status.Refresh()
            ' Writes the materials analysis sheet. The three summary sheets for materials, labour
            ' and machines follow it.
            Write_PTVT(dHMDatas, dWBV)
            '-
            Prog.Value = 15
            lb_Status.Text = "Xuất sheet Tổng hợp vật liệu..."
            lb_Status.Refresh()
            Write_THVL(dHMDatas, dWBV)
            '-
            Prog.Value = 16
            lb_Status.Text = "Xuất sheet Tổng hợp nhân công..."
            lb_Status.Refresh()
            Write_THNC(dHMDatas, dWBV)
            '-
            Prog.Value = 17
            lb_Status.Text = "Xuất sheet Tổng hợp máy..."
            lb_Status.Refresh()
            Write_THM(dHMDatas, dWBV)
            '-
            Prog.Value = 19
            lb_Status.Text = "Xuất sheet Chiết tính..."
            lb_Status.Refresh()
            ' The breakdown sheet and the combined unit-price sheet are written after all the
            ' price and summary sheets.
            Write_ChietTinh(dHMDatas, dWBV)
            '-
            Prog.Value = 20
            lb_Status.Text = "Xuất sheet Đơn giá tổng hợp..."
            lb_Status.Refresh()

            Write_DGTH(dHMDatas, dWBV)
            '-
            Prog.Value = 26
            lb_Status.Text = "Xuất sheet Quyết toán PL03a..."
            lb_Status.Refresh()
            ' Writes the settlement appendix sheets, the last writer in the sequence.
            ExportQuyetToan(dHMDatas, dWBV)
            Prog.Value = 32
            lb_Status.Text = "Kiểm tra lại kết quả..."
            lb_Status.Refresh()
            '-
            Try
                ' Each MoveAfter puts the named sheet after the current last sheet. When the block
                ' completes, these sheets sit at the end in the order listed, with "Thông tin"
                ' last. A missing name makes the lookup return Nothing, and the call on it throws.
                ' The moves after that one are then skipped and the error is reported.
                dWBV.ActiveWorkbook.Worksheets("Khối lượng quyết toán").MoveAfter(dWBV.ActiveWorkbook.Worksheets(dWBV.ActiveWorkbook.Worksheets.Count - 1))
                dWBV.ActiveWorkbook.Worksheets("Giá VL").MoveAfter(dWBV.ActiveWorkbook.Worksheets(dWBV.ActiveWorkbook.Worksheets.Count - 1))
                dWBV.ActiveWorkbook.Worksheets("THVL").MoveAfter(dWBV.ActiveWorkbook.Worksheets(dWBV.ActiveWorkbook.Worksheets.Count - 1))
                dWBV.ActiveWorkbook.Worksheets("Cước ô tô").MoveAfter(dWBV.ActiveWorkbook.Worksheets(dWBV.ActiveWorkbook.Worksheets.Count - 1))
                dWBV.ActiveWorkbook.Worksheets("Cước sông").MoveAfter(dWBV.ActiveWorkbook.Worksheets(dWBV.ActiveWorkbook.Worksheets.Count - 1))
                dWBV.ActiveWorkbook.Worksheets("Cước TC").MoveAfter(dWBV.ActiveWorkbook.Worksheets(dWBV.ActiveWorkbook.Worksheets.Count - 1))
                '-
                dWBV.ActiveWorkbook.Worksheets("Giá NC").MoveAfter(dWBV.ActiveWorkbook.Worksheets(dWBV.ActiveWorkbook.Worksheets.Count - 1))
                dWBV.ActiveWorkbook.Worksheets("THNC").MoveAfter(dWBV.ActiveWorkbook.Worksheets(dWBV.ActiveWorkbook.Worksheets.Count - 1))
                dWBV.ActiveWorkbook.Worksheets("Tính giá NC").MoveAfter(dWBV.ActiveWorkbook.Worksheets(dWBV.ActiveWorkbook.Worksheets.Count - 1))
                dWBV.ActiveWorkbook.Worksheets("Giá Máy").MoveAfter(dWBV.ActiveWorkbook.Worksheets(dWBV.ActiveWorkbook.Worksheets.Count - 1))
                '-
                dWBV.ActiveWorkbook.Worksheets("THM").MoveAfter(dWBV.ActiveWorkbook.Worksheets(dWBV.ActiveWorkbook.Worksheets.Count - 1))
                dWBV.ActiveWorkbook.Worksheets("Bù giá CM").MoveAfter(dWBV.ActiveWorkbook.Worksheets(dWBV.ActiveWorkbook.Worksheets.Count - 1))
                dWBV.ActiveWorkbook.Worksheets("Tính giá CM").MoveAfter(dWBV.ActiveWorkbook.Worksheets(dWBV.ActiveWorkbook.Worksheets.Count - 1))
                '-
                dWBV.ActiveWorkbook.Worksheets("THNL").MoveAfter(dWBV.ActiveWorkbook.Worksheets(dWBV.ActiveWorkbook.Worksheets.Count - 1))
                dWBV.ActiveWorkbook.Worksheets("THTL").MoveAfter(dWBV.ActiveWorkbook.Worksheets(dWBV.ActiveWorkbook.Worksheets.Count - 1))
                '-
                dWBV.ActiveWorkbook.Worksheets("Chiết tính").MoveAfter(dWBV.ActiveWorkbook.Worksheets(dWBV.ActiveWorkbook.Worksheets.Count - 1))
                dWBV.ActiveWorkbook.Worksheets("ĐGTH").MoveAfter(dWBV.ActiveWorkbook.Worksheets(dWBV.ActiveWorkbook.Worksheets.Count - 1))
                dWBV.ActiveWorkbook.Worksheets("PTVT").MoveAfter(dWBV.ActiveWorkbook.Worksheets(dWBV.ActiveWorkbook.Worksheets.Count - 1))
                '-
                dWBV.ActiveWorkbook.Worksheets("Thông tin").MoveAfter(dWBV.ActiveWorkbook.Worksheets(dWBV.ActiveWorkbook.Worksheets.Count - 1))
                '-
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "Export1File_Eta.ThongTin", "", Nothing)
            End Try
            '-------------------
            Try
                ' Looks for a companion workbook beside the project file. The last four characters
                ' of the project path are removed and "_PhanKhoiTru.xls" is added. For example,
                ' "Du_an.qtt" becomes "Du_an_PhanKhoiTru.xls".
                If DA.FullName <> "" Then
                    If File.Exists(DA.FullName) = True Then
                        Dim s_ThongTin As String = DA.FullName
                        s_ThongTin = s_ThongTin.Substring(0, s_ThongTin.Length - 4) & "_PhanKhoiTru.xls"
                        If File.Exists(s_ThongTin) = True Then
                            Dim dWBV_Source As New SpreadsheetGear.Windows.Forms.WorkbookView
                            dWBV_Source.GetLock()
                            Try
                                dWBV_Source.ActiveWorkbook = SpreadsheetGear.Factory.GetWorkbook(s_ThongTin, MyCultureInfo)
                                Dim ws_Source As SpreadsheetGear.IWorksheet = dWBV_Source.ActiveWorkbook.Worksheets(0)
                                If ws_Source IsNot Nothing Then
                                    ' A new sheet takes the source's first sheet name, and its
                                    ' used range is copied in starting at A1. A failure here is
                                    ' caught by the inner Try, so the source workbook is still
                                    ' released and closed.
                                    Dim ws_PKT As SpreadsheetGear.IWorksheet = dWBV.ActiveWorkbook.Worksheets.Add
                                    ws_PKT.Name = ws_Source.Name
                                    ws_Source.UsedRange.Copy(ws_PKT.Range("A1"))
                                    ws_PKT = Nothing
                                End If
                            Catch ex As Exception
                            End Try
                            '-
                            dWBV_Source.ReleaseLock()
                            ' The source workbook is closed and its view disposed whether or not
                            ' the copy succeeded.
                            dWBV_Source.ActiveWorkbook.Close()
                            dWBV_Source.Dispose()
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
            '-----------
            SoSanhKQ(dWBV.ActiveWorkbook)
            '-
            Prog.Value = 33
            lb_Status.Text = "Đang lưu tệp tin..."
            lb_Status.Refresh()
            '-
            If dWBV.ActiveWorkbook.Worksheets("QT_PL03a_GĐ1") IsNot Nothing Then dWBV.ActiveWorkbook.Worksheets("QT_PL03a_GĐ1").Visible = SpreadsheetGear.SheetVisibility.Visible
            If dWBV.ActiveWorkbook.Worksheets("QT_PL08_GĐ1") IsNot Nothing Then dWBV.ActiveWorkbook.Worksheets("QT_PL08_GĐ1").Visible = SpreadsheetGear.SheetVisibility.Visible
            '- Hiển thị lại sheet
            For Each iSh As SpreadsheetGear.ISheet In dWBV.ActiveWorkbook.Sheets
                ' Every sheet other than the two appendix sheets is hidden, and the name match
                ' ignores case. The HidenSheets pass below can replace this state.
                If iSh.Name.ToLower <> "QT_PL03a_GĐ1".ToLower AndAlso iSh.Name.ToLower <> "QT_PL08_GĐ1".ToLower Then
                    iSh.Visible = SpreadsheetGear.SheetVisibility.Hidden
                Else
                    iSh.Visible = SpreadsheetGear.SheetVisibility.Visible
                End If
            Next
            '------------Update 
            Dim sHidenSheets As New List(Of String)
            '-------------------
            For Each iHM As cHMData In dHMDatas
                ' Builds the list of freight sheets to hide from each item's "GridGiaVL" info. If
                ' that text lacks "CuocVC", all three freight sheets are listed.
                Dim ssID_PTVT As String = Converts.ToStr(iHM.DatasInfos("GridGiaVL"), "")

                '-Update 14-09-2016
                If ssID_PTVT.Contains("CuocVC") = False Then
                    If sHidenSheets.Contains("Cước ô tô") = False Then sHidenSheets.Add("Cước ô tô")
                    If sHidenSheets.Contains("Cước sông") = False Then sHidenSheets.Add("Cước sông")
                    If sHidenSheets.Contains("Cước TC") = False Then sHidenSheets.Add("Cước TC")
                Else

                    ' For items whose "GridGiaVL" text contains "CuocVC", a missing grid adds its
                    ' sheet and a present grid removes it. Items are read in order, so the last
                    ' item decides. For example, if item 1 has GridCuocOto and item 2 does not,
                    ' "Cước ô tô" ends up listed.
                    If iHM.Datas.Item("GridCuocOto") Is Nothing Then
                        If sHidenSheets.Contains("Cước ô tô") = False Then sHidenSheets.Add("Cước ô tô")
                    Else : If sHidenSheets.Contains("Cước ô tô") = True Then sHidenSheets.Remove("Cước ô tô")
                    End If
                    If iHM.Datas.Item("GridCuocSong") Is Nothing Then
                        If sHidenSheets.Contains("Cước sông") = False Then sHidenSheets.Add("Cước sông")
                    Else : If sHidenSheets.Contains("Cước sông") = True Then sHidenSheets.Remove("Cước sông")
                    End If
                    If iHM.Datas.Item("GridCuocBo") Is Nothing Then
                        If sHidenSheets.Contains("Cước TC") = False Then sHidenSheets.Add("Cước TC")
                    Else : If sHidenSheets.Contains("Cước TC") = True Then sHidenSheets.Remove("Cước TC")
                    End If
                End If
            Next
            '-
            If sHidenSheets IsNot Nothing AndAlso sHidenSheets.Count > 0 Then
                ' When the caller passes Nothing, a new local list is made. Otherwise the names
                ' are appended to the caller's own list object, and duplicates are not filtered.
                If HidenSheets Is Nothing Then HidenSheets = New List(Of String)
                HidenSheets.AddRange(sHidenSheets)
            End If
            '-
            If HidenSheets IsNot Nothing AndAlso HidenSheets.Count > 0 Then

                ' This runs only when the list has entries. It sets every worksheet's visibility
                ' again: listed names are hidden and all others shown, overriding the hide-all
                ' pass above. The name match is case-sensitive. With an empty list, only the two
                ' appendix sheets stay visible.
                With dWBV.ActiveWorkbook
                    For Each _Sh As SpreadsheetGear.IWorksheet In .Worksheets
                        If HidenSheets.Contains(_Sh.Name) = True Then
                            _Sh.Visible = SpreadsheetGear.SheetVisibility.Hidden
                        Else : _Sh.Visible = SpreadsheetGear.SheetVisibility.Visible
                        End If
                    Next
                End With
            End If
            '-
            Try
                ' Selects the first visible worksheet so the saved file opens on it. This lock
                ' pairs with the release in Finally, and the earlier lock is still held.
                dWBV.GetLock()
                For Each iSh As SpreadsheetGear.IWorksheet In dWBV.ActiveWorkbook.Worksheets
                    If iSh.Visible = SpreadsheetGear.SheetVisibility.Visible Then
                        iSh.Select()
                        Exit For
                    End If
                Next
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "Export1File_Eta", "", Nothing)
            Finally
                dWBV.ReleaseLock()
            End Try
            '-LOAI bo formula => -ReCalculation
            dWBV.ActiveWorkbook.WorkbookSet.Calculation = SpreadsheetGear.Calculation.Manual
            '-
            If FileName.EndsWith(".xlsx") = True Then
                ' An .xlsx output is written to a side file named FileName & ".tmp.xlsx" and moved
                ' over the original after disposal. Any other extension is saved in place in the
                ' format the file was loaded in.
                dWBV.ActiveWorkbook.SaveAs(FileName & ".tmp.xlsx", SpreadsheetGear.FileFormat.OpenXMLWorkbook)
            Else
                dWBV.ActiveWorkbook.Save()
            End If
            '-
            Prog.Value = 34
            lb_Status.Text = "Hoàn thành..."
            lb_Status.Refresh()
            ' Releases the lock taken when the template was loaded. The view is then disposed
            ' before the file is renamed.
            dWBV.ReleaseLock()
            dWBV.Dispose()
            '-
            System.Threading.Thread.Sleep(100)
            ' After a 100 ms pause, the original is deleted and the side file takes its name.
            ' Failures in this step are ignored, and the function still returns True.
            If FileName.EndsWith(".xlsx") = True Then
                Try
                    If File.Exists(FileName & ".tmp.xlsx") = True Then
                        If File.Exists(FileName) Then Kill(FileName)
                        Rename(FileName & ".tmp.xlsx", FileName)
                    End If
                Catch ex As Exception
                End Try
            End If
            '-
            Prog.Value = 35
            lb_Status.Text = "Hoàn thành"
            lb_Status.Refresh()
            '-
            Return True
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "Export1File_Eta", "", Nothing)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Writes the export details and project header onto the "Thông tin" sheet, then writes
    ''' coefficients for each work item. Returns False if the sheet is absent or an exception is
    ''' caught.
    ''' </summary>
    Friend Function Write_ThongTin(ByVal HMDatas() As cHMData, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        Try
            Dim ws As SpreadsheetGear.IWorksheet = WBV.ActiveWorkbook.Worksheets("Thông tin")
            If ws Is Nothing = True Then Return False
            ' Each label is written one row below iRowIndex. Starting from 15, version, export
            ' time, province and price book land in rows 16, 17, 18 and 19 of columns D and E.
            Dim iRowIndex As Integer = 15
            With ws
                .Cells("D" & iRowIndex + 1).Value = "Xuất ra từ phiên bản"
                .Cells("E" & iRowIndex + 1).Value = mSystem.MyVersion
                iRowIndex += 1

                .Cells("D" & iRowIndex + 1).Value = "Thời gian xuất"
                .Cells("E" & iRowIndex + 1).Value = BrameNix.DateTime.mDateTime.DateTime2Str(Now)
                iRowIndex += 1

                .Cells("D" & iRowIndex + 1).Value = "Tỉnh TP"
                .Cells("E" & iRowIndex + 1).Value = cbTinhTPText

                iRowIndex += 1

                .Cells("D" & iRowIndex + 1).Value = "Đơn giá"
                .Cells("E" & iRowIndex + 1).Value = cbDonGiaText
                iRowIndex += 1
            End With

            ' The header fields go to fixed cells. Field 0 (name) goes to E5, field 3 to E6, field
            ' 1 to E7 and field 2 to E8. Each field past 0 is written only if the row has enough
            ' fields.
            Dim dThongTinCT() As String = Split(ThongTinCT, ConstDefinition.sp_iDataRow)
            With ws
                .Cells("E5").Value = dThongTinCT(0)
                ' In a single-line If, both colon-separated statements depend on the condition.
                ' The "@" text format keeps codes such as a leading-zero ID from being read as
                ' numbers.
                If dThongTinCT.Length >= 4 Then .Cells("E6").NumberFormat = "@" : .Cells("E6").Value = dThongTinCT(3) 'Mã CT
                If dThongTinCT.Length >= 2 Then .Cells("E7").NumberFormat = "@" : .Cells("E7").Value = dThongTinCT(1) 'Chủ đầu tư
                If dThongTinCT.Length >= 3 Then .Cells("E8").NumberFormat = "@" : .Cells("E8").Value = dThongTinCT(2) 'Địa chỉ
                If dThongTinCT.Length >= 5 Then
                    ' Field 4 selects the project-type text. For example, "3" selects the
                    ' irrigation label. A non-numeric or unknown value falls back to the same text
                    ' as 0.
                    Select Case Converts.ToInt(dThongTinCT(4), 0)
                        Case 0 : .Cells("E9").Value = "Công trình dân dụng"
                        Case 1 : .Cells("E9").Value = "Công trình công nghiệp"
                        Case 2 : .Cells("E9").Value = "Công trình giao thông"
                        Case 3 : .Cells("E9").Value = "Công trình thủy lợi"
                        Case 4 : .Cells("E9").Value = "Công trình hạ tầng kỹ thuật"
                        Case Else : .Cells("E9").Value = "Công trình dân dụng"
                    End Select
                End If                'Loại công trình
                If dThongTinCT.Length >= 6 Then
                    ' Field 5 maps 0 to 2 onto the one-, two- and three-step design labels. Any
                    ' other value gives the one-step label.
                    Select Case Converts.ToInt(dThongTinCT(5), 0)
                        Case 0 : .Cells("E10").Value = "Thiết kế 1 bước"
                        Case 1 : .Cells("E10").Value = "Thiết kế 2 bước"
                        Case 2 : .Cells("E10").Value = "Thiết kế 3 bước"
                        Case Else : .Cells("E10").Value = "Thiết kế 1 bước"
                    End Select
                End If                 'Loại TK
                If dThongTinCT.Length >= 7 Then
                    ' Field 6 maps 0 to 4 onto grade labels, and any other value gives "Cấp 1".
                    Select Case Converts.ToInt(dThongTinCT(6), 0)
                        Case 0 : .Cells("E11").Value = "Cấp 1"
                        Case 1 : .Cells("E11").Value = "Cấp 2"
                        Case 2 : .Cells("E11").Value = "Cấp 3"
                        Case 3 : .Cells("E11").Value = "Cấp 4"
                        Case 4 : .Cells("E11").Value = "Cấp ĐB"
                        Case Else : .Cells("E11").Value = "Cấp 1"
                    End Select
                End If
                ' Field 7 is copied into E12 as it stands, with no text format set.
                If dThongTinCT.Length >= 8 Then .Cells("E12").Value = dThongTinCT(7)              'Phụ cấp vùng 1: Chỉ số thứ 7
            End With
            '-
            For iHM As Integer = 0 To HMDatas.Length - 1
                Dim dHeSos As New MiraLio.EtaData.StringHash("")
                ' The item at position iHM is paired with the settlement stage at the same index
                ' in DA.QuyetToans.GiaiDoans.
                Dim GiaiDoan_i As cGiaiDoan = DA.QuyetToans.GiaiDoans(iHM)

                ' The stage's template is fetched and its HeSo checked for Nothing before it is
                ' parsed into a StringHash. Without a template or HeSo, the hash made from "" just
                ' above is used.
                If Not GiaiDoan_i.MauTHKPHM(True) Is Nothing AndAlso Not GiaiDoan_i.MauTHKPHM(True).HeSo Is Nothing Then
                    dHeSos = New MiraLio.EtaData.StringHash(GiaiDoan_i.MauTHKPHM(True).HeSo, True)
                End If
                '-
                If dHeSos IsNot Nothing Then
                    With WBV
                        If dHeSos.Equals("") = True Then
                        Else
                            ' Write_HSCP receives the item index, so each work item's coefficients
                            ' are written for that item's position.
                            Write_HSCP(.ActiveWorkbook, dHeSos, iHM)
                        End If
                    End With
                End If
            Next
            '-
        Catch ex As Exception
            ' The error is shown in a message box and reported, and the function returns False.
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
            BrameNix.mEEr.Report(ex, "Write_ThongTin", "", Nothing)
            Return False
        End Try
    End Function
    '-
End Module
End Namespace
