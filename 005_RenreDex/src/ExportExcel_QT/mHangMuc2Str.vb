Imports BrameNix

Namespace ExportExcel_QT
Module mHangMuc2Str
  ''' <summary>
  ''' Private, so only this module can read or change these values.
  ''' </summary>
  Private mHangMuc2StrPass As String = ""
  Private NotReadyTablesNameWarnEnable As Boolean = False

  ''' <summary>
  ''' The export data of every settlement phase (one cHMData row each, joined by sp_oDataRow): the phase's name and
  ''' the tables its sheets saved (GridData_*), under the names and with the settings texts the sheet writers read.
  ''' </summary>
  Friend Function AllHM2Str() As String
    Try
      If AppMain.DA.QuyetToans Is Nothing OrElse AppMain.DA.QuyetToans.GiaiDoans Is Nothing Then Return ""
      ' An item not on screen since the project came keeps none of its sheets (its quantities not even): the project
      ' is worked out first, each item on screen in turn, as the export does when the editor's screens were never shown.
      If AppMain.DA.QuyetToans.GiaiDoans.Exists(Function(g) g IsNot AppMain.MyGD AndAlso g.GridData_TienLuong.Item("Data", "", False) = "") Then Form1.PhanTichAll_CongTrinh(False)
      ' The phase on screen keeps its sheets' tables in the grids until they are saved.
      If AppMain.MyGD IsNot Nothing Then AppMain.MyGD.GridData_SaveAll()
      Dim HMs As New List(Of String)
      AppMain.ExportExcel_TempFile_Time = CStr(Now.Ticks)
      For Each GD As Zendaria.ZendariaData.cGiaiDoan In AppMain.DA.QuyetToans.GiaiDoans
        ' The fuel and operators' wage sheets (WeltaFen Write_THNL, Write_THTL) read the phase's saved tables from temp files.
        WriteTempTable("THNL", HMs.Count, GD.GridData_THNL, "has$7a6ysgyu")
        WriteTempTable("THTL", HMs.Count, GD.GridData_THTL, "<COMPRESSION_KEY>")
        HMs.Add(HM2Str(GD))
      Next
      Return String.Join(ConstDefinition.sp_oDataRow, HMs.ToArray)
    Catch ex As Exception
      mEEr.Report(ex, "AllHM2Str")
      Return ""
    End Try
  End Function

  ''' <summary>
  ''' The table a sheet saved (GridData), as the export reads it back: Temp\TempExportExcel_{Name}_HM{index}_{time}.tmp,
  ''' its compressed text compressed again under Key. A sheet that saved no table writes none.
  ''' </summary>
  Private Sub WriteTempTable(ByVal Name As String, ByVal iHMIndex As Integer, ByVal GridData As MiraLio.EtaData.StringHash, ByVal Key As String)
    Dim Data As String = GridData.Item("Data", "", False)
    If Data = "" Then Exit Sub
    IO.File.WriteAllBytes(ZentaLio.PathTemp() & "TempExportExcel_" & Name & "_HM" & iHMIndex & "_" & AppMain.ExportExcel_TempFile_Time & ".tmp", _
        FenveVia.Compression.CompressFuns.CompressByte(System.Text.Encoding.UTF8.GetBytes(Data), Key))
  End Sub

  Private Function HM2Str(ByVal GD As Zendaria.ZendariaData.cGiaiDoan) As String
    Dim s As New System.Text.StringBuilder(GD.TenHM)
    With GD
      Dim ChiTinhCPVatTu As Boolean = Converts.ToBool(.getProperties().Item("ChiTinhCPVatTu", "", False), False)
      Add(s, "GridTL", "", .GridData_TienLuong)
      Dim sh As MiraLio.EtaData.StringHash = .GridData_GiaVL
      Add(s, "GridGiaVL", .VL_CachTinhGiaVL.ToString & "|" & sh.Item("ColWidths", "", False), sh)
      Add(s, "GridTHVL", "", .GridData_THVL)
      ' The freight sheets keep their settings as a compressed StringHash ("Infos"), as the writers read it.
      Add(s, "GridCuocOto", .GridData_CuocOto.Item("Infos", "", False), .GridData_CuocOto)
      Add(s, "GridCuocSong", .GridData_CuocSong.Item("Infos", "", False), .GridData_CuocSong)
      Add(s, "GridCuocBo", .GridData_CuocTC.Item("Infos", "", False), .GridData_CuocTC)
      Add(s, "GridGiaNC", .NC_CachTinhGiaNC.ToString, .GridData_GiaNC)
      Add(s, "GridTHNC", "", .GridData_THNC)
      ' Labour price calculation: "TT01/2015 applies|column widths".
      sh = .GridData_TinhGiaNC
      Add(s, "Data9", (.VanBanTinhGiaNC = "TT012015").ToString & "|" & sh.Item("ColWidths", "", False), sh)
      Add(s, "GridGiaM", .CachTinhGiaMay.ToString, .GridData_GiaM)
      Add(s, "GridTHM", "", .GridData_THM)
      sh = .GridData_BuGiaCM
      Add(s, "GridBGCM", .CachTinhGiaMay.ToString & ";" & sh.Item("CachTinhGiaHTNCLaiMay", "", False) & ";" & sh.Item("txt_TieuDeBang", "", False), sh)
      ' Its writer (WeltaFen mExport_TinhGiaM) takes the first five rows for the titles and the column headings, which the
      ' sheet's table leaves out (its first machine is its row 0).
      Add(s, "Data13", .CachTinhGiaMay.ToString & ";" & .VanBanTinhGiaCM, .GridData_TinhGiaM, New String()() {
          New String() {"", "BẢNG TÍNH GIÁ CA MÁY"}, New String() {"", AppMain.BeginCTHeader & AppMain.MyCT.TenCT},
          New String() {"", AppMain.BeginHMHeader & .TenHM}, New String() {"", "Đơn vị tính: đồng"},
          New String() {"", "STT", "Mã hiệu", "Nội dung", "Đơn vị", "Định mức", "Giá", "Số ca trên năm", "Hệ số", "Thành tiền"}})
      sh = .GridData_ChietTinh
      Add(s, "GridChietTinh", sh.Item("BangChietTinh", "", False) & ";" & sh.Item("CoPhanTichBuGia", "", False) & ";" _
          & sh.Item("NhanHeSoTruocBuGiaCM", "", False) & ";" & ChiTinhCPVatTu.ToString & ";" & sh.Item("HienMSVT", "", False) _
          & ";" & .ChietTinh_GiaVTTheo.ToString, sh)
      Add(s, "GridDGTH", "", If(ChiTinhCPVatTu, .GridData_DGTH99, .GridData_DGTH))
      Add(s, "GridQTKLHT", "", .GridData_QTKLHT)
      Add(s, "GridQTKLPS", "", .GridData_QTKLPS)
      Add(s, "GridPTVT", .GridData_PTVT.Item("TenBangPTVT", "", False), .GridData_PTVT)
    End With
    Return s.ToString
  End Function

  ''' <summary>
  ''' One table entry: Name, settings text and the table, the saved sheet table re-packed in the text form cHMData
  ''' reads (an empty table when the sheet saved none); HeadRows, where given, go before the rows of a table that has any.
  ''' </summary>
  Private Sub Add(ByVal s As System.Text.StringBuilder, ByVal Name As String, ByVal Info As String, ByVal GridData As MiraLio.EtaData.StringHash, Optional ByVal HeadRows()() As String = Nothing)
    Dim tb As String = ""
    Dim Data As String = GridData.Item("Data", "", False)
    If Data <> "" Then
      Dim dt As DataTable = RenreDex.EtaMDB.MDBFunctions.Str2DataTable(FenveVia.Compression.CompressFuns.DeCompressString(Data, ""))
      If dt IsNot Nothing AndAlso dt.Rows.Count > 0 AndAlso HeadRows IsNot Nothing Then
        For i As Integer = 0 To HeadRows.Length - 1
          Dim r As DataRow = dt.NewRow
          For c As Integer = 0 To HeadRows(i).Length - 1
            r(c) = HeadRows(i)(c)
          Next
          r("RowIndex") = i - HeadRows.Length
          dt.Rows.InsertAt(r, i)
        Next
      End If
      If dt IsNot Nothing Then tb = FenveVia.Compression.CompressFuns.CompressString(MiraLio.EtaDataTable.mDataTable.DataTable2Str(dt), mHangMuc2StrPass)
    End If
    s.Append(ConstDefinition.sp_oHMInfos & Name & ConstDefinition.sp_iHMInfos & Info & ConstDefinition.sp_iHMInfos & tb)
  End Sub
End Module
End Namespace
