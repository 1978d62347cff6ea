' Loads a spreadsheet template into the embedded workbook view and fills it with three sections of
' rows taken from the material, labor and machine grids. Each section writes one row per distinct
' item and puts ROUND(SUM) formulas on its total row. It also lets the user hide five price
' columns through checkboxes. Every workbook change captures the lock state from SgView1 and
' restores it in a Finally block. GetWB runs the same fill for another index and hands back the
' resulting workbook.
Imports BrameNix
Partial Class uTongHopVT
  Private WithEvents WBV As SpreadsheetGear.Windows.Forms.WorkbookView
#Region "Load bang, nut Them, Xoa..."
  ''' <summary>
  ''' Zero-based column positions that match the first four columns _FillDataRow writes.
  ''' </summary>
  Private Col_STT As Integer = 0
  Private Col_MSVT As Integer = 1
  Private Col_TenVT As Integer = 2
  Private Col_DVTinh As Integer = 3
  ''' <summary>
  ''' Reset at the start of FillData and set when it catches an exception, so GetWB can tell a
  ''' failed fill from a good one, since FillData never rethrows.
  ''' </summary>
  Private _FillFailed As Boolean = False
#Region "Private Method"
  ''' <summary>
  ''' Cho thực hiện khi được lock
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Friend Function GetLock() As Boolean
    ' Returns the current lock state so callers can restore it later with ReleaseLock.
    Return SgView1.GetLock()
  End Function
  ''' <summary>
  ''' Ngừng cho thực hiện vì khóa nó lại (khi đang load dữ liệu or là cho phép thực hiện)
  ''' </summary>
  ''' <param name="DoIt"></param>
  ''' <remarks></remarks>
  Friend Sub ReleaseLock(ByVal DoIt As Boolean)
    SgView1.ReleaseLock(DoIt)
  End Sub
#End Region

  Private Sub uTongHopVT_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
    If DesignMode = False Then
      ' WBV must point at the same view object as SgView1.WBV, because FillData loads the workbook
      ' through SgView1 but reads it back through WBV.
      WBV = SgView1.WBV
    End If
  End Sub
  Friend Sub FillData()
    Dim nLock As Boolean = GetLock()
    _FillFailed = False
    Try
      ' Running zero-based write row, starting at Excel row 7. _FillDataRow advances it by
      ' reference for each item it writes.
      Dim iRowStart As Integer = 6

      Dim sPath As String = ZentaLio.PathData() & "TongHopVT.xls"
      ' Loads a fresh copy of the template on every call, so the previous fill is discarded.
      SgView1.WBV.ActiveWorkbook = SpreadsheetGear.Factory.GetWorkbook(sPath, AppMain.OpenExcelCultureInfo)
      With WBV.ActiveWorksheet
        .Cells("A2").Value = AppMain.BeginCTHeader & AppMain.MyCT.TenCT
        .Cells("A3").Value = AppMain.BeginHMHeader & AppMain.CurentHM.TenHM
        Form1.UMainContents1.UHMEditor1.UVatLieu1.GridTHVL1.FillData(Form1.UMainContents1.UHMEditor1.UVatLieu1.GridTHVL1.TachVLChinhPhu) 'Vật liệu
        Dim DT As DataTable = Form1.UMainContents1.UHMEditor1.UVatLieu1.GridTHVL1.Data
        If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
          ' Keeps rows with a negative TLRowIndex, ordered by RowIndex.
          Dim drs() As DataRow = DT.Select("TLRowIndex<0", "RowIndex")
          If drs IsNot Nothing AndAlso drs.Length > 0 Then
            Dim sKeyOld As String = ""
            Dim sKeyNew As String
            Dim iSTT As Integer = 1
            Dim i As Integer = iRowStart
            For Each DR In drs
              ' The key joins the upper-cased code, name and unit. A row is skipped only when its
              ' key equals the key of the row just before it.
              sKeyNew = DR("MSVT").ToString.ToUpper & ConstDefinition.sp_iDataRow & DR("TenVT") & ConstDefinition.sp_iDataRow & DR("DVTinh")
              If sKeyNew = sKeyOld Then Continue For
              If Converts.ToStr(DR("TenVT"), "").Trim.Contains("TỔNG VẬT LIỆU") Then
                ' i is fixed at the section start, and the formula goes on zero-based row i-1. For
                ' example, with i=6 and three items already written (iRowStart=9), Excel row 6
                ' gets "=ROUND(SUM(G7:G9);0)", which sums the three written rows.
                WBV.ActiveWorksheet.Cells(i - 1, 6).Formula = "=ROUND(SUM(G" & (i + 1) & ":G" & iRowStart & ");0)"
                WBV.ActiveWorksheet.Cells(i - 1, 7).Formula = "=ROUND(SUM(H" & (i + 1) & ":H" & iRowStart & ");0)"
                WBV.ActiveWorksheet.Cells(i - 1, 9).Formula = "=ROUND(SUM(J" & (i + 1) & ":J" & iRowStart & ");0)"
              Else
                _FillDataRow(DR, iSTT, iRowStart)
              End If
              ' The sequence number also advances for total rows.
              iSTT += 1
              sKeyOld = sKeyNew
            Next
          End If
        End If

        Form1.UMainContents1.UHMEditor1.UNhanCong1.GridTHNC1.FillData()
        DT = Form1.UMainContents1.UHMEditor1.UNhanCong1.GridTHNC1.Data
        If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
          ' Skips two template rows between the previous section and this one.
          iRowStart += 2

          ' Labor and machine rows also require RowIndex of at least 4.
          Dim drs() As DataRow = DT.Select("(RowIndex>=4) AND (TLRowIndex<0)", "RowIndex")

          If drs IsNot Nothing AndAlso drs.Length > 0 Then
            Dim sKeyOld As String = ""
            Dim sKeyNew As String
            Dim iSTT As Integer = 1
            Dim i As Integer = iRowStart
            For Each DR In drs
              sKeyNew = DR("MSVT").ToString.ToUpper & ConstDefinition.sp_iDataRow & DR("TenVT") & ConstDefinition.sp_iDataRow & DR("DVTinh")
              If sKeyNew = sKeyOld Then Continue For
              If Converts.ToStr(DR("TenVT"), "").Trim.Contains("TỔNG NHÂN CÔNG") Then
                WBV.ActiveWorksheet.Cells(i - 1, 6).Formula = "=ROUND(SUM(G" & (i + 1) & ":G" & iRowStart & ");0)"
                WBV.ActiveWorksheet.Cells(i - 1, 7).Formula = "=ROUND(SUM(H" & (i + 1) & ":H" & iRowStart & ");0)"
                WBV.ActiveWorksheet.Cells(i - 1, 9).Formula = "=ROUND(SUM(J" & (i + 1) & ":J" & iRowStart & ");0)"
              Else
                _FillDataRow(DR, iSTT, iRowStart)
              End If
              iSTT += 1
              sKeyOld = sKeyNew
            Next
          End If
        End If


        Form1.UMainContents1.UHMEditor1.UMay1.GridTHM1.FillData(True)
        DT = Form1.UMainContents1.UHMEditor1.UMay1.GridTHM1.Data
        If DT IsNot Nothing AndAlso DT.Rows.Count > 0 Then
          iRowStart += 2
          Dim drs() As DataRow = DT.Select("(RowIndex>=4) AND (TLRowIndex<0)", "RowIndex")
          If drs IsNot Nothing AndAlso drs.Length > 0 Then
            Dim sKeyOld As String = ""
            Dim sKeyNew As String
            Dim iSTT As Integer = 1
            Dim i As Integer = iRowStart
            For Each DR In drs
              sKeyNew = DR("MSVT").ToString.ToUpper & ConstDefinition.sp_iDataRow & DR("TenVT") & ConstDefinition.sp_iDataRow & DR("DVTinh")
              If sKeyNew = sKeyOld Then Continue For
              If Converts.ToStr(DR("TenVT"), "").Trim.Contains("TỔNG MÁY THI CÔNG") Then
                WBV.ActiveWorksheet.Cells(i - 1, 6).Formula = "=ROUND(SUM(G" & (i + 1) & ":G" & iRowStart & ");0)"
                WBV.ActiveWorksheet.Cells(i - 1, 7).Formula = "=ROUND(SUM(H" & (i + 1) & ":H" & iRowStart & ");0)"
                WBV.ActiveWorksheet.Cells(i - 1, 9).Formula = "=ROUND(SUM(J" & (i + 1) & ":J" & iRowStart & ");0)"
              Else
                _FillDataRow(DR, iSTT, iRowStart)
              End If
              iSTT += 1
              sKeyOld = sKeyNew
            Next
          End If
        End If
        ' _FillDataRow always leaves one inserted spare row below the last item, and this deletes
        ' it.
        WBV.ActiveWorksheet.Range.Rows("A" & iRowStart + 1).EntireRow.Delete()
        ShowHideCol()
      End With

    Catch ex As Exception
      ' The error is reported here and not rethrown.
      _FillFailed = True
      MessageBox.Show(ex.Message & "==" & ex.StackTrace)
    Finally
      ReleaseLock(nLock)
    End Try
  End Sub
  ''' <summary>
  ''' Writes one item row at RowIndex and then moves RowIndex down one. It inserts a blank row at
  ''' the new position so the template rows below shift down instead of being overwritten.
  ''' </summary>
  Private Sub _FillDataRow(ByVal DR As DataRow, ByVal STT As Integer, ByRef RowIndex As Integer)
    With WBV.ActiveWorksheet
      .Cells(RowIndex, 0).Value = STT
      ' The leading apostrophe makes the spreadsheet keep the code as text.
      .Cells(RowIndex, 1).Value = "'" & Converts.ToStr(DR("MSVT"), "").Trim.ToUpper
      .Cells(RowIndex, 2).Value = Converts.ToStr(DR("TenVT"), "").Trim
      .Cells(RowIndex, 3).Value = Converts.ToStr(DR("DVTinh"), "").Trim
      Dim R As MiraLio.WelroVan.Range = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(DR("KLVT"), "").Trim)
      ' Every point in the value is replaced with a comma, and the result is stored as a string.
      .Cells(RowIndex, 4).Value = R.Value.Replace(".", ",")
      'vat lieu
      R = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(DR("GiaGoc"), "").Trim)
      .Cells(RowIndex, 5).Value = R.Value.Replace(".", ",")
      R = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(DR("GiaHT"), "").Trim)
      .Cells(RowIndex, 6).Value = R.Value.Replace(".", ",")
      R = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(DR("TTGiaHT"), "").Trim)
      .Cells(RowIndex, 7).Value = R.Value.Replace(".", ",")

      R = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(DR("CLGiaHT"), "").Trim)
      .Cells(RowIndex, 8).Value = R.Value.Replace(".", ",")
      R = New MiraLio.WelroVan.Range(1, 1, Converts.ToStr(DR("TTCLGiaHT"), "").Trim)
      .Cells(RowIndex, 9).Value = R.Value.Replace(".", ",")
      RowIndex += 1
      ' Excel row RowIndex+1 is zero-based row RowIndex, which is the next write position.
      .Range.Rows("A" & RowIndex + 1).EntireRow.Insert(SpreadsheetGear.InsertShiftDirection.Down)
    End With
  End Sub
  ''' <summary>
  ''' Temporarily switches AppMain.HMIndex, fills the sheet, and returns the workbook, or Nothing if
  ''' the fill failed. The original index and lock are always restored.
  ''' </summary>
  Friend Function GetWB(ByVal iHMIndex As Integer) As SpreadsheetGear.IWorkbook
    Dim iFirstHMIndex As Integer = AppMain.HMIndex
    Dim nLock As Boolean = GetLock()
    Try
      AppMain.HMIndex = iHMIndex
      Me.WBV = SgView1.WBV
      FillData()
      ' FillData swallows its own exceptions, so the flag is the only failure signal.
      If _FillFailed Then Return Nothing
      Return WBV.ActiveWorkbook
    Catch ex As Exception
      Return Nothing
    Finally
      AppMain.HMIndex = iFirstHMIndex
      ReleaseLock(nLock)
    End Try
  End Function
#End Region
#Region "Button clicks"

  Private Sub uTongHopVT_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
    ' Keeps the bottom panel pinned to the control's lower edge.
    Me.pnlBottom.Top = Me.Height - Me.pnlBottom.Height
  End Sub

#End Region
#Region "HIDE/SHOW COLUMNS"

  Private Sub SgView1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles WBV.Click
    ' Any click on the sheet closes the column chooser.
    Me.pn_ShowHideColumns.Visible = False
  End Sub

  Private Sub btnShowCol_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShowCol.Click
    With Me.pn_ShowHideColumns
      If .Visible = False Then
        .Left = 4
        ' The panel is positioned only when it is about to appear, near the bottom left of the
        ' view.
        .Top = Me.SgView1.Height - .Height - 3
      End If
      .Visible = Not .Visible
    End With
  End Sub

  ''' <summary>
  ''' All five column checkboxes share this handler and reapply the full visibility state.
  ''' </summary>
  Private Sub chk_HienGG_GiaGoc_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienGG_GiaGoc.CheckedChanged, chk_HienGHT_GiaHT.CheckedChanged, chk_HienGHT_TT.CheckedChanged, chk_HienCLGHT_CL.CheckedChanged, chk_HienCLGHT_TT.CheckedChanged
    ShowHideCol()
  End Sub

  Private Sub ShowHideCol()
    ' Skipped until the control's window exists, so checkbox events during initialisation do
    ' nothing.
    If Not IsHandleCreated Then Return
    Dim nLock As Boolean = GetLock()
    Try
      ' Columns F to J map in order to the five checkboxes, and an unchecked box hides its column.
      WBV.ActiveWorksheet.Cells("F1").EntireColumn.Hidden = Not chk_HienGG_GiaGoc.Checked
      WBV.ActiveWorksheet.Cells("G1").EntireColumn.Hidden = Not chk_HienGHT_GiaHT.Checked
      WBV.ActiveWorksheet.Cells("H1").EntireColumn.Hidden = Not chk_HienGHT_TT.Checked
      WBV.ActiveWorksheet.Cells("I1").EntireColumn.Hidden = Not chk_HienCLGHT_CL.Checked
      WBV.ActiveWorksheet.Cells("J1").EntireColumn.Hidden = Not chk_HienCLGHT_TT.Checked
    Catch ex As Exception
      MessageBox.Show(ex.Message & "==" & ex.StackTrace)
    Finally
      ReleaseLock(nLock)
    End Try
  End Sub

#End Region
End Class
