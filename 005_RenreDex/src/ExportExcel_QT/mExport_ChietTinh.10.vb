' Writes the "Chiết tính" worksheet of an Excel export. Write_ChietTinh clears shared collections,
' then calls Write_ChietTinh_HM once per item with a single RowIndex passed by reference, so each
' item continues below the previous one. Write_ChietTinh_HM reads semicolon-separated settings
' into module-level flags and price column letters, then hands off to a layout writer chosen by
' the first setting. Because these flags live at module level, a value not set for one item keeps
' the previous item's value. Page setup runs once after all items are written.
Imports BrameNix
Imports Telraren.THK
Imports Telraren.THKP
Imports Telraren.PhuongPhap
Imports Telraren.DonGia
Imports MivaTix.Cores
Imports RenreDex.SG.mSGFunctions

Namespace ExportExcel_QT
Partial Module mExport_ChietTinh
#Region "Write ChietTinh"

    ''' <summary>
    ''' RowIndex is passed by reference to the chosen layout writer, so any rows that writer adds
    ''' carry over to the next item.
    ''' </summary>
    Private Function Write_ChietTinh_HM(ByVal HMData As cHMData, ByVal iHMIndex As Integer, ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal WS As SpreadsheetGear.IWorksheet, ByRef RowIndex As Integer) As Boolean
        Dim HM As String = ""
        CoBuGiaCM = False


        ' Positions in the "GridChietTinh" text are: 0 layout name, 1 price-difference analysis, 2
        ' multiply coefficients before price difference, 3 material cost only, 4 show material
        ' codes, 5 price basis; positions beyond the end leave earlier values unchanged.
        Dim Infos As String = CStr(HMData.DatasInfos.Item("GridChietTinh"))
        If Not Infos = "" Then
            Dim splits() As String = Split(Infos, ";")


            ' When Infos is empty, HM stays "", no layout case matches, and nothing is written for
            ' this item.
            HM = splits(0)

            If splits.Length >= 2 Then
                GridChietTinh_CoPhanTichBuGia = Converts.ToBool(splits(1), True)
            End If
            If splits.Length >= 3 Then
                NhanHeSoTruocBuGiaCM = Converts.ToBool(splits(2), False)
            End If
            If splits.Length >= 4 Then
                ChiTinhCPVatTu = Converts.ToBool(splits(3), False)
            End If
            If splits.Length >= 5 Then
                GridChietTinh_HienMSVT = Converts.ToBool(splits(4), True)
            End If
            If splits.Length >= 6 Then
                GridChietTinh_GiaVTTheo = splits(5).Trim()
                ' "GiaGoc" puts all three price columns at G; "GiaTB" uses J for materials and H
                ' for labour and machines; any other text, including an empty one, uses V, K and
                ' O.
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

        ' CoBuGiaCM was reset at the start of this item, so it stays False unless GridChietTinh_CoPhanTichBuGia is on.
        If GridChietTinh_CoPhanTichBuGia Then
            ' For example, a "GridGiaM" text containing "BuGia" sets CoBuGiaCM to True.
            Infos = CStr(HMData.DatasInfos.Item("GridGiaM"))
            If Infos = "" Then
                CoBuGiaCM = False
            Else
                CoBuGiaCM = Infos.Contains("BuGia")
            End If

        End If

        'Lấy thông tin tự động tính lại giá
        TuDongTinhLaiDonGia_VL = False
        TuDongTinhLaiDonGia_VLp = False
        TuDongTinhLaiDonGia_NC = False
        TuDongTinhLaiDonGia_May = False

        CoTuDongTinhLaiDonGia = False

        ' The four auto-recalculation flags come from this stage's property only when the link
        ' source is "ChietTinh", and only if it has exactly four parts; for example
        ' "True;False;False;True" turns on materials and machines and sets CoTuDongTinhLaiDonGia.
        If mExportExcFile.DonGia_TienLuong_Link_From = "ChietTinh" Then
            Infos = Converts.ToStr(AppMain.DA.QuyetToans.GiaiDoans(iHMIndex).getProperties().Item("TuDongTinhLaiDonGia", "", True), "")
            If Infos <> "" Then
                Dim splits() As String = Split(Infos, ";")
                If splits.Length = 4 Then
                    TuDongTinhLaiDonGia_VL = Converts.ToBool(splits(0), False)
                    TuDongTinhLaiDonGia_VLp = Converts.ToBool(splits(1), False)
                    TuDongTinhLaiDonGia_NC = Converts.ToBool(splits(2), False)
                    TuDongTinhLaiDonGia_May = Converts.ToBool(splits(3), False)
                    CoTuDongTinhLaiDonGia = TuDongTinhLaiDonGia_VL Or TuDongTinhLaiDonGia_VLp Or TuDongTinhLaiDonGia_NC Or TuDongTinhLaiDonGia_May
                End If
            End If
        End If

        ' wsTL is a module-level reference to the "Tiên lượng" sheet, refreshed for every item.
        wsTL = WS.Workbook.Worksheets.Item("Tiên lượng")
        '// Thực hiện tính toán

        Dim FromColumnIndex As Integer = 6

        ' A new list for each item means rows recorded for earlier items are not formatted again.
        PercentageRows = New List(Of Integer)
        Select Case HM
            Case "RenreDex.cChietTinhTheoTHKPHM"
                Write_ChietTinh_HM_ChietTinhTheoTHKPHM(HMData, iHMIndex, WBV, WS, RowIndex)
                FromColumnIndex = 6
            Case "RenreDex.cChietTinhDoc_Chuan"
                Write_ChietTinh_HM_ChietTinhDoc_Chuan(HMData, iHMIndex, WBV, WS, RowIndex)
                FromColumnIndex = 6
            Case "RenreDex.cChietTinhDoc"
                Write_ChietTinh_HM_ChietTinhDoc(HMData, iHMIndex, WBV, WS, RowIndex)
                FromColumnIndex = 6
            Case "RenreDex.cChietTinhDoc_TachTieuDe"
                Write_ChietTinh_HM_ChietTinhDoc_TachTieuDe(HMData, iHMIndex, WBV, WS, RowIndex)
                FromColumnIndex = 6
            Case "RenreDex.cChietTinhDoc_ThuyLoi"
                Write_ChietTinh_HM_ChietTinhDoc_ThuyLoi(HMData, iHMIndex, WBV, WS, RowIndex)
                FromColumnIndex = 6
            Case "RenreDex.cChietTinhNgang_HSDCDoc"
                Write_ChietTinh_HM_ChietTinhNgang_HSDCDoc(HMData, iHMIndex, WBV, WS, RowIndex)
                ' -1 turns off the percentage formatting below for this horizontal layout.
                FromColumnIndex = -1
        End Select

        If FromColumnIndex > 0 Then
            If PercentageRows IsNot Nothing Then
                For Each r As Integer In PercentageRows
                    ' Each recorded row gets percentage formatting in column 6, with cell
                    ' colouring controlled by AppMain.EnableCellColor.
                    AutoPercentageCellFormat(WS.Cells(r, FromColumnIndex), AppMain.EnableCellColor)
                Next
            End If
        End If


        If Not GridChietTinh_HienMSVT Then
            If HM = "RenreDex.cChietTinhDoc_Chuan" Then
                ' Column D is hidden only for the standard vertical layout when material codes are
                ' turned off.
                WS.Cells("D10").EntireColumn.Hidden = True
            End If
        End If
    End Function

    Friend Function Write_ChietTinh(ByVal HMDatas() As cHMData, ByRef WBV As SpreadsheetGear.Windows.Forms.WorkbookView) As Boolean
        Try
            ' The shared map and log rows are cleared so entries from an earlier export do not
            ' carry over.
            ChietTinh_CVMap.Clear()
            LogVTRows.Clear()

            Dim ws As SpreadsheetGear.IWorksheet = WBV.ActiveWorkbook.Worksheets.Item("Chiết tính")
            ' Without a "Chiết tính" sheet the export stops and reports failure.
            If ws Is Nothing Then Return False

            Dim RowIndex As Integer = 0

            For iHMIndex As Integer = 0 To HMDatas.Length - 1
                Write_ChietTinh_HM(HMDatas(iHMIndex), iHMIndex, WBV, ws, RowIndex)
            Next


            AnHeSoBang1(ws, "I", -1, -1)

            ' A merged B5 selects portrait at 80% zoom with row 5 repeated on each page; otherwise
            ' the shared PageSetup helper is used.
            If ws.Cells("B5").EntireMergeArea.CellCount > 1 Then
                With ws.PageSetup
                    .Orientation = SpreadsheetGear.PageOrientation.Portrait
                    .Zoom = 80
                    .PrintTitleRows = "5:5"
                    .CenterFooter = "Trang &P"
                End With
                ws.Range("G6:J6").EntireColumn.AutoFit()
            Else
                PageSetup(ws, "J", False, 90, "Dự toán Eta 2012", "Trang &P", "", "5:5", "", 1, 4, 54.0, 54.0)
            End If
            Return True

        Catch ex As Exception
            ' Any exception is reported under this method's name and False is returned instead of
            ' rethrowing.
            mEEr.Report(ex, "mExport_ChietTinh.Write_ChietTinh", "", Nothing)
            Return False
        End Try

    End Function
#End Region
End Module
End Namespace
