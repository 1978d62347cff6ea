' Turns a compressed project payload into a finished workbook by opening a template file, running
' a fixed sequence of export routines against it, then checking and saving it. An optional temp
' file is first loaded into CVTongHopParentRowIndex and deleted. The payload is then decompressed
' and split into a header record and one cHMData per item. The module fields (TenCT, ThongTinCT,
' TachGiaVTTheoHM, Co_LamTron_BGCM, DonGia_TienLuong_Link_From) are set before any export routine
' is called, and the same WorkbookView is passed to each routine. After the routines run, sheets
' are reordered, a companion "_PhanKhoiTru.xls" sheet is copied in, totals are compared through
' SoSanhKQ, and sheet visibility is set before the save.
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms

Imports RenreDex.WeltaFen
Imports RenreDex.ExportExcel_QT
Imports FenveVia.Compression

Imports BrameNix
Imports BrameNix.Converts
Imports BrameNix.ZentaLio


Namespace WeltaFen
Module mExport1File_Zendaria

    Friend cbTinhTPText, cbDonGiaText As String

    Friend ExportProgress_ChildProg_MaxValue As Integer = 100
    Friend ExportProgress_ChildProg_Value As Integer = 0

    ''' <summary>
    ''' Filled from the payload header on each export: ThongTinCT holds the whole first record and
    ''' TenCT holds its first field.
    ''' </summary>
    Friend TenCT, ThongTinCT As String

    ''' <summary>
    ''' Starts as True, but Export1File_Zendaria sets it to False before any export routine runs, so
    ''' that path always takes the non-split Write_GiaVL, Write_GiaNC and Write_GiaM branches.
    ''' </summary>
    Friend TachGiaVTTheoHM As Boolean = True
    ''' <summary>
    ''' Copied from LamTron_BGCM at the start of every export.
    ''' </summary>
    Friend Co_LamTron_BGCM As Boolean = False

    ''' <summary>
    ''' Rebuilt empty on every export and keyed by the positive integer from the first field of each
    ''' temp-file line, with the second field as the value.
    ''' </summary>
    Private _CVTongHopParentRowIndex As Hashtable
    Friend Property CVTongHopParentRowIndex As Hashtable
        Get
            Return _CVTongHopParentRowIndex
        End Get
        Set(value As Hashtable)
            _CVTongHopParentRowIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Set only when the current item's properties request automatic recalculation; it is not reset
    ''' otherwise, so it keeps whatever value the previous export left.
    ''' </summary>
    Friend DonGia_TienLuong_Link_From As String = ""

    ''' <summary>
    ''' Data is the compressed UTF-8 payload, FileName is the template workbook that is loaded and
    ''' then deleted from disk, and VisibleSheets optionally lists the only sheets to leave visible.
    ''' Returns False on an early exit or on any exception, and True once the workbook is saved.
    ''' </summary>
    Friend Function Export1File_Zendaria(ByVal Data As Byte(), ByVal FileName As String, ByRef Prog As ProgressBar, ByRef lb_Status As Label, ByVal VisibleSheets As List(Of String)) As Boolean
        Dim v As WorkbookView = Nothing
        ' Records whether v currently holds its lock, so the Catch block releases the lock only
        ' when it was actually taken.
        Dim vLocked As Boolean = False
        Try
            mExport_TinhGiaNC.TinhGiaNC_SheetVisible = False

            CVTongHopParentRowIndex = New Hashtable
            ' A line "5<sep>abc" becomes key 5 with value "abc". Lines with fewer than two fields
            ' or a key of 0 or less are skipped, and for a duplicate key the first line wins.
            If IO.File.Exists(PathRoot() & "Temp\CVTongHops.tmp") = True Then
                Dim lines As String()
                Dim oData As String()
                lines = IO.File.ReadAllLines(PathRoot() & "Temp\CVTongHops.tmp")
                For ith As Integer = 0 To lines.Length - 1
                    oData = Split(lines(ith), ConstDefinition.sp_iDataRow)
                    If oData.Length >= 2 AndAlso oData(0) <> "" AndAlso ToInt(oData(0), 0) > 0 Then
                        If Not CVTongHopParentRowIndex.ContainsKey(ToInt(oData(0), 0)) Then
                            CVTongHopParentRowIndex.Add(ToInt(oData(0), 0), oData(1))
                        End If
                    End If
                Next

                Try
                    ' The file is deleted after it is read so a later export cannot reuse stale
                    ' rows; if the delete fails, the error is reported and the export still
                    ' continues.
                    Kill(PathRoot() & "Temp\CVTongHops.tmp")
                Catch ex As Exception
                    mEEr.Report(ex, "Export1File_Zendaria", "", Nothing)
                End Try
            End If

            Prog.Maximum = 36
            Prog.Value = 0

            lb_Status.Text = "Chuẩn bị..." : lb_Status.Refresh()

            Co_LamTron_BGCM = LamTron_BGCM
            TachGiaVTTheoHM = False

            ' Cleared before the export routines run, so SoSanhKQ at the end sees only entries
            ' added during this export.
            SUM_DGTH.Clear()
            SUM_THKPHM.Clear()

            ' The template must still exist here, because everything is built inside it.
            If IO.File.Exists(FileName) = False Then
                Return False
            End If

            ' A Nothing result from decompression, or an empty decoded string, ends the export
            ' with False before any workbook is opened.
            Data = CompressFuns.DecompressByte(Data, "alkjsgdauhsdvfuga")
            If Data Is Nothing Then
                Return False
            End If

            Dim oString As String
            oString = System.Text.Encoding.UTF8.GetString(Data)
            If oString = "" Then
                Return False
            End If

            Prog.Value = 1

            v = New WorkbookView
            ' The lock is held for the whole build, and the workbook is parsed with MyCultureInfo.
            v.GetLock()
            vLocked = True
            v.ActiveWorkbook = Factory.GetWorkbook(FileName, MyCultureInfo)
            v.ActiveWorkbookSet.DefaultFontName = DefaultFontName
            v.ActiveWorkbookSet.DefaultFontSize = DefaultFontSize

            ' After this delete the workbook exists only in memory until Save at the end writes it
            ' back to the same path, so any failure from here on leaves no file at FileName.
            System.IO.File.Delete(FileName)

            Prog.Value = 2

            '0.Tách từng công trình
            Dim mCT As String()
            ' Section 0 holds the header and the item records separated by sp_oDataRow, and
            ' section 1 holds the summary records used further down. A payload with fewer than two
            ' sections throws, and the Catch block then returns False.
            mCT = Split(oString, ConstDefinition.sp_iCongTrinh)

            Dim tmp As String()
            tmp = Split(mCT(0), ConstDefinition.sp_oDataRow)

            '1.Tách hạng mục
            ThongTinCT = tmp(0)
            Dim f_HM() As String
            f_HM = Split(tmp(0), ConstDefinition.sp_iDataRow)
            TenCT = f_HM(0)

            Prog.Value = 3
            lb_Status.Text = "Phân tích hạng mục..." : lb_Status.Refresh()
            ' One slot per record after the header: a header plus 3 records gives tmp.Length 4 and
            ' HM(0..2), while a header alone gives an empty array.
            Dim HM(tmp.Length - 2) As cHMData
            For ith As Integer = 1 To tmp.Length - 1
                HM(ith - 1) = New cHMData(tmp(ith))
            Next

            ' oString is reused here. The dialog opens modally with PTVT preselected, and the
            ' option left checked decides the link source, or leaves it empty if neither option is
            ' checked.
            oString = ToStr(CurentHM.getProperties().Item("TuDongTinhLaiDonGia", "", True), "")
            If oString <> "" AndAlso oString.ToUpper.Contains("TRUE") Then
                Dim f As New frmDonGiaSourceLink
                f.opt_PTVT.Checked = True
                f.ShowDialog(Form1)

                If f.opt_PTVT.Checked = True Then
                    DonGia_TienLuong_Link_From = "PTVT"
                ElseIf f.opt_ChietTinh.Checked = True Then
                    DonGia_TienLuong_Link_From = "ChietTinh"
                Else
                    DonGia_TienLuong_Link_From = ""
                End If

            End If

            Prog.Value = 4
            lb_Status.Text = "Xuất sheet Thông tin..." : lb_Status.Refresh()

            ' Each routine receives the same view v, and they run in this fixed order; SoSanhKQ is
            ' called only after all of them have finished.
            Write_ThongTin(v)

            Prog.Value = 5
            lb_Status.Text = "Xuất sheet Tiên lượng..." : lb_Status.Refresh()
            Write_TienLuong(HM, v)

            Prog.Value = 6
            lb_Status.Text = "Xuất sheet Cước ô tô..." : lb_Status.Refresh()
            Write_CuocOto(HM, v)

            Prog.Value = 7
            lb_Status.Text = "Xuất sheet Cước sông..." : lb_Status.Refresh()
            Write_CuocSong(HM, v)

            Prog.Value = 7
            lb_Status.Text = "Xuất sheet Cước bộ..." : lb_Status.Refresh()
            Write_CuocTC(HM, v)

            Prog.Value = 8
            lb_Status.Text = "Xuất sheet Giá vật liệu..." : lb_Status.Refresh()
            ' TachGiaVTTheoHM was set to False above, so the Else branch runs here.
            If TachGiaVTTheoHM = True Then
                Write_GiaVL_TachHM(HM, v)
            Else
                Write_GiaVL(HM, v)
            End If

            Prog.Value = 9
            lb_Status.Text = "Xuất sheet Tính giá nhân công..." : lb_Status.Refresh()
            Write_TinhGiaNC(HM, v)

            Prog.Value = 10
            lb_Status.Text = "Xuất sheet Giá nhân công..." : lb_Status.Refresh()
            If TachGiaVTTheoHM = True Then
                Write_GiaNC_TachHM(HM, v)
            Else
                Write_GiaNC(HM, v)
            End If

            Prog.Value = 11
            lb_Status.Text = "Xuất sheet Tính giá máy..." : lb_Status.Refresh()
            WeltaFen.mExport_TinhGiaM.ExportVatLieu(HM, v)

            Prog.Value = 12
            lb_Status.Text = "Xuất sheet Bù giá ca máy..." : lb_Status.Refresh()
            Write_BGCM(HM, v)

            WeltaFen.mExport_THNL.Write_THNL(HM, v)
            WeltaFen.mExport_THTL.Write_THTL(HM, v)

            Prog.Value = 13
            lb_Status.Text = "Xuất sheet Giá máy..." : lb_Status.Refresh()
            If TachGiaVTTheoHM = True Then
                Write_GiaM_TachHM(HM, v)
            Else
                Write_GiaM(HM, v)
            End If

            Prog.Value = 14
            lb_Status.Text = "Xuất sheet Phân tích vật tư..." : lb_Status.Refresh()
            Write_PTVT(HM, v)

            Prog.Value = 15
            lb_Status.Text = "Xuất sheet Tổng hợp vật liệu..." : lb_Status.Refresh()
            Write_THVL(HM, v)

            Prog.Value = 16
            lb_Status.Text = "Xuất sheet Tổng hợp nhân công..." : lb_Status.Refresh()
            Write_THNC(HM, v)

            Prog.Value = 17
            lb_Status.Text = "Xuất sheet Tổng hợp máy..." : lb_Status.Refresh()
            Write_THM(HM, v)

            Prog.Value = 18
            lb_Status.Text = "Xuất sheet Tổng hợp vật tư..." : lb_Status.Refresh()
            Write_THVT(HM, v)

            Prog.Value = 19
            lb_Status.Text = "Xuất sheet THKP hạng mục..." : lb_Status.Refresh()
            Write_THKPHM(HM, v)

            Prog.Value = 20
            lb_Status.Text = "Xuất sheet Chiết tính..." : lb_Status.Refresh()
            Write_ChietTinh(HM, v)

            Prog.Value = 21
            lb_Status.Text = "Xuất sheet Đơn giá tổng hợp..." : lb_Status.Refresh()
            Write_DGTH(HM, v)

            Prog.Value = 22
            lb_Status.Text = "Xuất chiết tính rút gọn..." : lb_Status.Refresh()
            Write_ChietTinh_RutGon(v)
            Write_DGTH_RutGon(v)

            Prog.Value = 23
            lb_Status.Text = "Xuất sheet TH giá dự thầu..." : lb_Status.Refresh()
            Write_GGTXD("", "", v)

            ' Section 1 must contain at least four records, each split by sp_iCongViec into two
            ' fields that are passed in swapped order: "A<sep>B" becomes Write_THGiaDuThau("B",
            ' "A", v).
            tmp = Split(mCT(1), ConstDefinition.sp_oDataRow)

            Dim CongTrinh As String()

            CongTrinh = Split(tmp(0), ConstDefinition.sp_iCongViec)
            Write_THGiaDuThau(CongTrinh(1), CongTrinh(0), v)

            Prog.Value = 24
            lb_Status.Text = "Xuất sheet THCP xây dựng..." : lb_Status.Refresh()
            CongTrinh = Split(tmp(1), ConstDefinition.sp_iCongViec)
            Write_THCPXD(CongTrinh(1), CongTrinh(0), v)

            Prog.Value = 25
            lb_Status.Text = "Xuất sheet THCP thiết bị..." : lb_Status.Refresh()
            CongTrinh = Split(tmp(2), ConstDefinition.sp_iCongViec)
            Write_THCPTB(CongTrinh(1), CongTrinh(0), v)

            Update_CPHMC(v)

            lb_Status.Text = "Xuất sheet THKP..." : lb_Status.Refresh()
            CongTrinh = Split(tmp(3), ConstDefinition.sp_iCongViec)
            Write_THKP(CongTrinh(1), CongTrinh(0), v)

            Prog.Value = 26
            lb_Status.Text = "Xuất sheet Quyết toán PL03a..." : lb_Status.Refresh()
            mExport_QuyetToanTotal.Export(v)

            Prog.Value = 27
            lb_Status.Text = "Xuất sheet Giá vữa..." : lb_Status.Refresh()
            mExport_GiaVua.GiaVua(v)


            Prog.Value = 32
            lb_Status.Text = "Kiểm tra lại kết quả..." : lb_Status.Refresh()

            ' If a named sheet is missing, Worksheets(name) returns Nothing and MoveAfter throws;
            ' this stops the remaining moves, but the export continues. Because each THKP sheet is
            ' moved directly after THKPHM, the last one moved ends up first: THKPHM, THKP_TT16,
            ' THKP_TT11_2021, THKP79.
            Try
                v.ActiveWorkbook.Worksheets("Thông tin").MoveAfter(v.ActiveWorkbook.Worksheets("Thuyết minh"))
                If v.ActiveWorkbook.Worksheets("THKP79") IsNot Nothing Then
                    v.ActiveWorkbook.Worksheets("THKP79").MoveAfter(v.ActiveWorkbook.Worksheets("THKPHM"))
                End If
                If v.ActiveWorkbook.Worksheets("THKP_TT11_2021") IsNot Nothing Then
                    v.ActiveWorkbook.Worksheets("THKP_TT11_2021").MoveAfter(v.ActiveWorkbook.Worksheets("THKPHM"))
                End If
                If v.ActiveWorkbook.Worksheets("THKP_TT16") IsNot Nothing Then
                    v.ActiveWorkbook.Worksheets("THKP_TT16").MoveAfter(v.ActiveWorkbook.Worksheets("THKPHM"))
                End If
                v.ActiveWorkbook.Worksheets("Giá vữa").MoveAfter(v.ActiveWorkbook.Worksheets("ĐGTH rút gọn"))
                If v.ActiveWorkbook.Worksheets("Cước ô tô mới") IsNot Nothing Then
                    v.ActiveWorkbook.Worksheets("Cước ô tô mới").MoveAfter(v.ActiveWorkbook.Worksheets("Cước ô tô"))
                End If
            Catch ex As Exception
                mEEr.Report(ex, "Export1File_Zendaria.ThongTin", "", Nothing)
            End Try

            Try
                ' The last four characters of the project path are replaced, so "DuAn.xyz" becomes
                ' "DuAn_PhanKhoiTru.xls". Only the first worksheet of that file is copied, into a
                ' new sheet with the same name, pasting its used range at A1 with all content and
                ' formats.
                If DA.FullName <> "" AndAlso IO.File.Exists(DA.FullName) = True Then
                    Dim oFile As String
                    oFile = DA.FullName
                    oFile = oFile.Substring(0, oFile.Length - 4) & "_PhanKhoiTru.xls"

                    If IO.File.Exists(oFile) = True Then
                        Dim v2 As New WorkbookView
                        v2.GetLock()
                        Try
                            v2.ActiveWorkbook = Factory.GetWorkbook(oFile, MyCultureInfo)
                            Dim ws As IWorksheet
                            ws = v2.ActiveWorkbook.Worksheets(0)
                            If ws IsNot Nothing Then
                                Dim s As IWorksheet
                                s = v.ActiveWorkbook.Worksheets.Add()
                                s.Name = ws.Name
                                ws.UsedRange.Copy(s.Range("A1"), PasteType.All, PasteOperation.None, False, False)
                                s = Nothing
                            End If

                        Catch ex As Exception
                            mEEr.Report(ex, "Export1File_Zendaria", "", Nothing)
                        End Try
                        v2.ReleaseLock()
                        v2.ActiveWorkbook.Close()
                        v2.Dispose()

                    End If
                End If
            Catch ex As Exception
                mEEr.Report(ex, "Export1File_Zendaria", "", Nothing)
            End Try

            ' Runs after all writing and the sheet copy; it may show a message, and its return
            ' value is ignored.
            SoSanhKQ(v.ActiveWorkbook)

            Prog.Value = 33
            lb_Status.Text = "Đang lưu tệp tin..." : lb_Status.Refresh()

            ' When an explicit list is given, every listed sheet is shown and every other sheet is
            ' hidden.
            If VisibleSheets IsNot Nothing AndAlso VisibleSheets.Count > 0 Then
                With v.ActiveWorkbook
                    For Each ws As IWorksheet In .Worksheets
                        If VisibleSheets.Contains(ws.Name) Then
                            ws.Visible = SheetVisibility.Visible
                        Else
                            ws.Visible = SheetVisibility.Hidden
                        End If
                    Next
                End With
            Else
                ' An item without "CuocVC" in DatasInfos("Data2") adds all four freight sheet
                ' names. An item with it removes "Cước ô tô" when Data4 is set and "Cước sông"
                ' when Data5 is set, and adds them otherwise. Items are processed in order, so a
                ' later item can remove a name an earlier one added. The names collected are
                ' hidden, and every other sheet keeps its current visibility.
                Dim VisbleHM As New List(Of String)
                For Each cHM As cHMData In HM
                    If ToStr(cHM.DatasInfos("Data2"), "").Contains("CuocVC") = False Then
                        If VisbleHM.Contains("Cước ô tô") = False Then
                            VisbleHM.Add("Cước ô tô")
                        End If
                        If VisbleHM.Contains("Cước ô tô mới") = False Then
                            VisbleHM.Add("Cước ô tô mới")
                        End If
                        If VisbleHM.Contains("Cước sông") = False Then
                            VisbleHM.Add("Cước sông")
                        End If
                        If VisbleHM.Contains("Cước TC") = False Then
                            VisbleHM.Add("Cước TC")
                        End If
                    Else
                        If cHM.Datas("Data4") Is Nothing Then
                            If VisbleHM.Contains("Cước ô tô") = False Then
                                VisbleHM.Add("Cước ô tô")
                            End If
                        Else
                            If VisbleHM.Contains("Cước ô tô") = True Then
                                VisbleHM.Remove("Cước ô tô")
                            End If
                        End If
                        If cHM.Datas("Data5") Is Nothing Then
                            If VisbleHM.Contains("Cước sông") = False Then
                                VisbleHM.Add("Cước sông")
                            End If
                        Else
                            If VisbleHM.Contains("Cước sông") = True Then
                                VisbleHM.Remove("Cước sông")
                            End If
                        End If
                    End If
                Next

                Dim listVisible As New List(Of String)

                If VisbleHM IsNot Nothing AndAlso VisbleHM.Count > 0 Then
                    listVisible.AddRange(VisbleHM)
                End If

                If listVisible IsNot Nothing AndAlso listVisible.Count > 0 Then
                    With v.ActiveWorkbook
                        For Each ws As IWorksheet In .Worksheets
                            If listVisible.Contains(ws.Name) Then
                                ws.Visible = SheetVisibility.Hidden
                            End If
                        Next
                    End With
                End If
            End If

            Try
                Try
                    v.GetLock()

                    ' The first visible sheet is selected so the saved workbook opens on a sheet
                    ' that can be seen.
                    For Each i As IWorksheet In v.ActiveWorkbook.Worksheets
                        If i.Visible = SheetVisibility.Visible Then
                            i.Select()
                            Exit For
                        End If
                    Next

                    ' The names of all sheets, hidden ones included, are joined in workbook order
                    ' with "|", for example "A|B|C", and written to sheetName.txt in the
                    ' application folder.
                    Dim allSheetName As String = ""
                    For Each i As IWorksheet In v.ActiveWorkbook.Worksheets
                        If allSheetName <> "" Then
                            allSheetName &= "|" & i.Name
                        Else
                            allSheetName = i.Name
                        End If
                    Next

                    System.IO.File.WriteAllText(PathApp() & "sheetName.txt", allSheetName)
                Catch ex As Exception
                    mEEr.Report(ex, "Export1File_Zendaria", "", Nothing)
                End Try
            Finally
                v.ReleaseLock()
            End Try

            ' Calculation is switched to automatic before the save, so the file is stored in
            ' automatic calculation mode.
            v.ActiveWorkbook.WorkbookSet.Calculation = Calculation.Automatic
            v.ActiveWorkbook.Save()
            v.ReleaseLock()
            vLocked = False
            v.Dispose()
            v = Nothing

            Threading.Thread.Sleep(100)

            Prog.Value = 35
            lb_Status.Text = "Hoàn thành" : lb_Status.Refresh()

            Return True

        Catch ex As Exception
            ' On any failure the lock is released only if it is still held, and the workbook is
            ' closed and disposed before False is returned.
            mEEr.Report(ex, "Export1File_Zendaria", "", Nothing)
            If v IsNot Nothing Then
                If vLocked Then v.ReleaseLock()
                If v.ActiveWorkbook IsNot Nothing Then v.ActiveWorkbook.Close()
                v.Dispose()
            End If
            Return False
        End Try
    End Function
End Module
End Namespace
