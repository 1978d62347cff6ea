' Exports cost-breakdown sheets into a SpreadsheetGear workbook. Write_ChietTinh walks the item
' array and calls Write_ChietTinh_HM for each item. That method parses the item's settings string
' into module-level flags and price-column letters, then hands off to the layout writer named by
' the string's first field. A shared RowIndex is passed by reference, so each item continues below
' the previous one. Write_ChietTinh_RutGon instead rebuilds a vertical breakdown table for every
' item through the on-screen grid and writes it to its own sheet; both methods finish with the
' same page setup.
Imports MiraLio
Imports BrameNix
Imports BrameNix.Converts
Imports BrameNix.mEEr
Imports RenreDex.Zendaria.cCTrinh.HangMuc
Imports RenreDex.Zendaria.cTaiNguyens
Imports RenreDex.Zendaria.ctbl
Imports RenreDex.SG
Imports ZenriRen.Common
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms

Namespace WeltaFen
    Partial Module mExport_ChietTinh
        ''' <summary>
        ''' Cleared at the start of both export runs, so entries never carry over from an earlier
        ''' export.
        ''' </summary>
        Private ChietTinh_CVMap As New Hashtable


        ''' <summary>
        ''' Cleared by Write_ChietTinh but not by Write_ChietTinh_RutGon.
        ''' </summary>
        Public adressMaps As New Hashtable

        Friend CoBuGiaCM As Boolean
        Friend ChiTinhCPVatTu As Boolean
        Private HienMSVT As Boolean
        Private CoPhanTichBuGia As Boolean
        Private NhanHeSoTruocBuGiaCM As Boolean
        ''' <summary>
        ''' Write_ChietTinh_HM replaces this with a new empty list for each item; every row number
        ''' left in it gets percentage formatting in column 6 after the item is written.
        ''' </summary>
        Private PercentageRows As List(Of Integer)

        ''' <summary>
        ''' These are assigned only when the item's settings string has at least six fields;
        ''' otherwise they keep whatever an earlier item set.
        ''' </summary>
        Private GridChietTinh_GiaVTTheo As String
        Private CotGiaVL As String
        Private CotGiaNC As String
        Private CotGiaM As String
        ''' <summary>
        ''' Reset to False for every item in Write_ChietTinh_HM and set only when the four-part
        ''' recalculation setting is read.
        ''' </summary>
        Private TuDongTinhLaiDonGia_VL As Boolean
        Private TuDongTinhLaiDonGia_VLp As Boolean
        Private TuDongTinhLaiDonGia_NC As Boolean
        Private TuDongTinhLaiDonGia_May As Boolean
        Private CoTuDongTinhLaiDonGia As Boolean
        Private wsTL As IWorksheet
        ''' <summary>
        ''' Cleared by Write_ChietTinh at the start of each run.
        ''' </summary>
        Private LogVTRows As New Hashtable
#Region "Chiết tính - Thành tiền - Có Gỗ ván khuôn"

        Private Function Write_ChietTinh_HM(
                                    ByVal HMData As cHMData,
                                    ByVal iHMIndex As Integer,
                                    ByVal WBV As WorkbookView,
                                    ByVal WS As IWorksheet,
                                    ByRef RowIndex As Integer) As Boolean

            Dim s As String = ""

            CoBuGiaCM = False

            ' The settings string is split on semicolons. For example,
            ' "RenreDex.cChietTinhDoc_Chuan;True;False;True;False;GiaTB" selects the standard
            ' vertical layout and sets CoPhanTichBuGia True, NhanHeSoTruocBuGiaCM False,
            ' ChiTinhCPVatTu True, HienMSVT False, and price columns J/H/H. Fields that are
            ' missing leave their flags unchanged from the previous item.
            Dim sInfo As String = CStr(HMData.DatasInfos.Item("Data14"))
            If sInfo <> "" Then
                Dim s1 As String()
                s1 = Split(sInfo, ";")
                s = s1(0)
                If s1.Length >= 2 Then
                    CoPhanTichBuGia = ToBool(s1(1), True)
                End If

                If s1.Length >= 3 Then
                    NhanHeSoTruocBuGiaCM = ToBool(s1(2), False)
                End If

                If s1.Length >= 4 Then
                    ChiTinhCPVatTu = ToBool(s1(3), False)
                End If

                If s1.Length >= 5 Then
                    HienMSVT = ToBool(s1(4), True)
                End If


                If s1.Length >= 6 Then

                    GridChietTinh_GiaVTTheo = s1(5).Trim
                    ' "GiaGoc" uses column G for all three prices, "GiaTB" uses J for materials
                    ' and H for labour and machines, and any other text falls back to V, K and O.
                    Select Case GridChietTinh_GiaVTTheo
                        Case "GiaGoc"
                            CotGiaVL = "G"
                            CotGiaNC = "G"
                            CotGiaM = "G"
                        Case "GiaTB"
                            CotGiaVL = "J"
                            CotGiaNC = "H"
                            CotGiaM = "H"
                        Case Else
                            CotGiaVL = "V"
                            CotGiaNC = "K"
                            CotGiaM = "O"
                    End Select
                End If
            End If

            ' CoBuGiaCM was reset above, so it becomes True only when analysis is enabled and the
            ' Data10 text contains "BuGia" (a case-sensitive match).
            If CoPhanTichBuGia Then
                Dim sBuGia As String = CStr(HMData.DatasInfos.Item("Data10"))
                If sBuGia = "" Then
                    CoBuGiaCM = False
                Else
                    CoBuGiaCM = sBuGia.Contains("BuGia")
                End If
            End If

            TuDongTinhLaiDonGia_VL = False
            TuDongTinhLaiDonGia_VLp = False
            TuDongTinhLaiDonGia_NC = False
            TuDongTinhLaiDonGia_May = False
            CoTuDongTinhLaiDonGia = False

            ' Recalculation flags are read only when the link source is "ChietTinh". The property
            ' must split into exactly four parts: "True;False;False;True" turns on materials and
            ' machines and sets CoTuDongTinhLaiDonGia, while three or five parts leave every flag
            ' False.
            If DonGia_TienLuong_Link_From = "ChietTinh" Then
                sInfo = ToStr(DA.QuyetToans.GiaiDoans(iHMIndex).getProperties.Item("TuDongTinhLaiDonGia"), "")

                If sInfo <> "" Then
                    Dim s1 As String()
                    s1 = Split(sInfo, ";")

                    If s1.Length = 4 Then
                        TuDongTinhLaiDonGia_VL = ToBool(s1(0), False)
                        TuDongTinhLaiDonGia_VLp = ToBool(s1(1), False)
                        TuDongTinhLaiDonGia_NC = ToBool(s1(2), False)
                        TuDongTinhLaiDonGia_May = ToBool(s1(3), False)

                        CoTuDongTinhLaiDonGia = TuDongTinhLaiDonGia_VL Or TuDongTinhLaiDonGia_VLp Or TuDongTinhLaiDonGia_NC Or TuDongTinhLaiDonGia_May

                    End If
                End If
            End If

            ' Looked up again for each item and held in a module field rather than passed to the
            ' writers.
            wsTL = WS.Workbook.Worksheets("Tiên lượng")

            Dim cDongNoiDung As Integer = 6
            PercentageRows = New List(Of Integer)

            ' If the class name matches no case (including an empty settings string), no writer
            ' runs and RowIndex is left unchanged. The cChietTinhDoc case passes only the raw
            ' Data14 table, not the whole item.
            Select Case s
                Case "RenreDex.cChietTinhTheoTHKPHM"
                    Call Write_ChietTinh_HM_ChietTinhTheoTHKPHM(HMData, iHMIndex, WBV, WS, RowIndex)
                    cDongNoiDung = 6
                Case "RenreDex.cChietTinhDoc_Chuan"
                    Call Write_ChietTinh_HM_ChietTinhDoc_Chuan(HMData, iHMIndex, WBV, WS, RowIndex)
                    cDongNoiDung = 6
                Case "RenreDex.cChietTinhDoc"
                    Call Write_ChietTinh_HM_ChietTinhDoc(HMData.Datas("Data14"), iHMIndex, WBV, WS, RowIndex)
                    cDongNoiDung = 6
                Case "RenreDex.cChietTinhDoc_TachTieuDe"
                    Call Write_ChietTinh_HM_ChietTinhDoc_TachTieuDe(HMData, iHMIndex, WBV, WS, RowIndex)
                    cDongNoiDung = 6
                Case "RenreDex.cChietTinhDoc_ThuyLoi"
                    Call Write_ChietTinh_HM_ChietTinhDoc_ThuyLoi(HMData, iHMIndex, WBV, WS, RowIndex)
                    cDongNoiDung = 6
                Case "RenreDex.cChietTinhNgang_HSDCDoc"
                    Call Write_ChietTinh_HM_ChietTinhNgang_HSDCDoc(HMData, iHMIndex, WBV, WS, RowIndex)
                    cDongNoiDung = -1
            End Select

            ' The horizontal HSDCDoc layout sets the column to -1, which skips the percentage
            ' pass; every other layout formats column 6 of the collected rows.
            If cDongNoiDung > 0 Then
                If Not PercentageRows Is Nothing Then
                    For Each iRow As Integer In PercentageRows
                        mSGFunctions.AutoPercentageCellFormat(WS.Cells(iRow, cDongNoiDung), EnableCellColor)
                    Next
                End If
            End If

            ' Column D is hidden only for the standard vertical layout when HienMSVT is False.
            If HienMSVT = False AndAlso s = "RenreDex.cChietTinhDoc_Chuan" Then
                WS.Cells("D10").EntireColumn.Hidden = True
            End If
        End Function

        Friend Function Write_ChietTinh(ByVal HMDatas() As cHMData, ByRef WBV As WorkbookView) As Boolean
            Try
                ' All three maps are emptied so that entries from a previous export cannot leak
                ' into this one.
                ChietTinh_CVMap.Clear()
                LogVTRows.Clear()
                adressMaps.Clear()
                Dim WS As IWorksheet = WBV.ActiveWorkbook.Worksheets("Chiết tính")

                ' If the breakdown sheet is missing, the method returns False and writes nothing.
                If WS Is Nothing Then
                    Write_ChietTinh = False
                    Exit Function
                End If

                Dim RowIndex As Integer = 0

                ' Each item receives the same RowIndex by reference, so it starts wherever the
                ' previous item's writer left the row.
                For i As Integer = 0 To HMDatas.Length - 1
                    Call Write_ChietTinh_HM(HMDatas(i), i, WBV, WS, RowIndex)
                Next

                mSGFunctions.AnHeSoBang1(WS, "I", -1, -1)
                ' When B5 is merged across more than one cell, the sheet is printed portrait at
                ' 80% zoom, with row 5 repeated and "Trang &P" as the page-number footer, and
                ' columns G to J are auto-fitted. Otherwise the shared PageSetup helper is used
                ' with column J.
                If WS.Cells("B5").EntireMergeArea.CellCount > 1 Then
                    With WS.PageSetup
                        .Orientation = PageOrientation.Portrait
                        .Zoom = 80
                        .PrintTitleRows = "5:5"
                        .CenterFooter = "Trang &P"

                    End With
                    WS.Range("G6:J6").EntireColumn.AutoFit()
                Else
                    Call mSGFunctions.PageSetup(WS, "J", False, 90, "Dự toán Zendaria 2012", "Trang &P", "", "5:5", "", 1, 4, 43.2, 43.2)
                End If

            Catch ex As Exception
                ' Any exception is reported and the method returns False; rows already written
                ' stay in the workbook.
                Report(ex, "mExport_ChietTinh.Write_ChietTinh", "", Nothing)
                Return False
            End Try
        End Function
#End Region

        ''' <summary>
        ''' Writes a short breakdown for every item in the project. To do this it borrows the
        ''' on-screen breakdown grid, so the grid's table, the current item index and TuDongTinhLaiDonGia_VL
        ''' are saved first and restored after the loop; each item's ChiTinhCPVatTu property is saved
        ''' before that item is written and restored after it.
        ''' </summary>
        Friend Function Write_ChietTinh_RutGon(ByRef WBV As WorkbookView) As Boolean
            Try
                ChietTinh_CVMap.Clear()
                ' Forced True for the whole run and not restored afterwards.
                ChiTinhCPVatTu = True
                Dim WS As IWorksheet = WBV.ActiveWorkbook.Worksheets("Chiết tính rút gọn")

                ' A missing sheet is created here and set not to display zeros, rather than
                ' failing as Write_ChietTinh does.
                If WS Is Nothing Then
                    WS = WBV.ActiveWorkbook.Worksheets.Add()
                    WS.Name = "Chiết tính rút gọn"
                    WS.WindowInfo.DisplayZeros = False
                End If
                Dim RowIndex As Integer = 0
                Dim oK_TuDongTinhLaiDonGia_VL As Boolean
                Dim oK_HMIndex As Integer
                Dim oK_Bang As cBaseChietTinh
                Dim oK_ChiTinhCPVatTu As String
                Dim oK_CoPhanTichBuGia, oK_NhanHeSoTruocBuGiaCM, oK_HienMSVT As Object
                oK_TuDongTinhLaiDonGia_VL = TuDongTinhLaiDonGia_VL
                oK_HMIndex = HMIndex
                oK_Bang = Form1.UMainContents1.UHMEditor1.UDuThau1.GridChietTinh1.BangChietTinh
                Dim oK_GridData_ChietTinh = CurentHM.GridData_ChietTinh
                ' These three options are read once from the item that is current before the loop
                ' and applied to every item. HienMSVT defaults to False here, whereas
                ' settings-string parsing defaults it to True.
                oK_CoPhanTichBuGia = ToBool(oK_GridData_ChietTinh.Item("CoPhanTichBuGia"), True)
                oK_NhanHeSoTruocBuGiaCM = ToBool(oK_GridData_ChietTinh.Item("NhanHeSoTruocBuGiaCM"), False)
                oK_HienMSVT = ToBool(oK_GridData_ChietTinh.Item("HienMSVT"), False)
                For i As Integer = 0 To DA.CongTrinh.HangMucs.Count - 1
                    HMIndex = i
                    ' Forced to True only while this item is written, then set back to this item's
                    ' own value on the line after the write.
                    oK_ChiTinhCPVatTu = CurentHM.getProperties.Item("ChiTinhCPVatTu")
                    CurentHM.getProperties.Item("ChiTinhCPVatTu") = True
                    ' A fresh vertical table is created for each item so no rows from the previous
                    ' item remain.
                    Form1.UMainContents1.UHMEditor1.UDuThau1.GridChietTinh1.setBangChietTinh = New cChietTinhDoc()
                    With Form1.UMainContents1.UHMEditor1.UDuThau1.GridChietTinh1.BangChietTinh
                        .MeLoadOK = True
                        .InitTieuDeCot()
                        ' If the item has no summary template, the access throws; a warning is
                        ' shown and the loop continues with HeSoCP not set for that item.
                        Try
                            .HeSoCP = CurentHM.MauTHKPHM.HeSo
                        Catch ex As Exception
                            MsgBox("Hạng mục thứ " & HMIndex + 1 & " chưa phân tích tổng hợp kinh phí (sheet THKP hạng mục). Bạn vui lòng phân tích sheet này trước khi xuất Excel.", MsgBoxStyle.Exclamation, "Chú ý!")
                        End Try

                        .CoPhanTichBuGia = oK_CoPhanTichBuGia
                        .NhanHeSoTruocBuGia = oK_NhanHeSoTruocBuGiaCM
                        .HienMSVT = oK_HienMSVT
                    End With

                    ' FillData builds the rows, and the resulting DataTable is what gets written,
                    ' just as the cChietTinhDoc case does with Data14.
                    Form1.UMainContents1.UHMEditor1.UDuThau1.GridChietTinh1.BangChietTinh.FillData()
                    Dim chtinh As DataTable = Form1.UMainContents1.UHMEditor1.UDuThau1.GridChietTinh1.BangChietTinh.Data

                    ' Automatic recalculation of material prices is turned off for each item
                    ' written in the short breakdown.
                    TuDongTinhLaiDonGia_VL = False

                    Call Write_ChietTinh_HM_ChietTinhDoc(chtinh, i, WBV, WS, RowIndex)

                    CurentHM.getProperties.Item("ChiTinhCPVatTu") = oK_ChiTinhCPVatTu

                Next
                ' Di lai ten bang goc
                Form1.UMainContents1.UHMEditor1.UDuThau1.GridChietTinh1.setBangChietTinh = oK_Bang
                ' The current item index and the material-recalculation flag are restored after
                ' the grid table, so the editor returns to the state it had before the export.
                HMIndex = oK_HMIndex
                TuDongTinhLaiDonGia_VL = oK_TuDongTinhLaiDonGia_VL

                mSGFunctions.AnHeSoBang1(WS, "I", -1, -1)
                If WS.Cells("B5").EntireMergeArea.CellCount > 1 Then
                    With WS.PageSetup
                        .Orientation = PageOrientation.Portrait
                        .Zoom = 80
                        .PrintTitleRows = "5:5"
                        .CenterFooter = "Trang &P"

                    End With
                    WS.Range("G6:J6").EntireColumn.AutoFit()
                Else
                    Call mSGFunctions.PageSetup(WS, "J", False, 90, "Dự toán Zendaria 2012", "Trang &P", "", "5:5", "", 1, 4, 43.2, 43.2)
                End If

                ' Column A is hidden on the short breakdown sheet only.
                WS.Range("A6").EntireColumn.Hidden = True

                ' Column E is widened to 150 first, then auto-fitted to its content.
                WS.Cells("E6").EntireColumn.ColumnWidth = 150
                WS.Cells("E6").EntireColumn.AutoFit()


                ' The default font is applied to the whole used range last, so it covers every
                ' item written above.
                WS.UsedRange.Font.Name = DefaultFontName
                Return True

            Catch ex As Exception
                Report(ex, "mExport_ChietTinh.Write_ChietTinh_RutGon", "", Nothing)
                Return False
            End Try
        End Function

    End Module
End Namespace
