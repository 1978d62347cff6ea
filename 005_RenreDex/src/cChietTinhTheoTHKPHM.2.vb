' Builds the cost-breakdown grid for one work item from the item's current THKPHM template and its
' TLData rows. _FillData reads the template from hmOrgd, collects its coefficients into HeSoCP,
' maps each line's symbol to its KMCP label, and finds the template line where the tail starts and
' the last symbol line. It then writes four title rows and a column-header row, fills one block
' per TLData row through FillDataRow or FillDataRow_CVTongHop, and finally writes summed totals
' into the parent rows recorded in CVParents and back into TLData. The column-index properties
' give the layout those rows use, and the GotoCell_ methods move RangeSelected and the scroll bars
' for keyboard navigation, setting scroll values while the Lock_ flags are raised.
Partial Public Class cChietTinhTheoTHKPHM
  Inherits cBaseChietTinh


#Region "Private"
  ''' <summary>
  ''' Takes the template's HeSo table as it stands; it is assigned only when both the template and
  ''' its HeSo exist, otherwise it keeps whatever it held before.
  ''' </summary>
  Private MyHM_HeSoCP As Hashtable
#End Region

#Region "Dinh nghia Grid"

  ''' <summary>
  ''' Reset to -1 at the start of every _FillData run.
  ''' </summary>
  Private StartDuoi As Integer
  ''' <summary>
  ''' Created anew on every fill, together with CVParents, so entries from an earlier run never
  ''' carry over.
  ''' </summary>
  Private CVChilds As Hashtable
  ''' <summary>
  ''' Keys have the form "Begin:&lt;n&gt;" and "End:&lt;n&gt;" and values are grid DataRows; the
  ''' number after "End:" is read back as a TLData row index when totals are written.
  ''' </summary>
  Private CVParents As Hashtable
  ''' <summary>
  ''' Index into MauTHKPHM.Lines of the first tail line; it stays -1 when nothing matches, and the
  ''' fill then stops with a message.
  ''' </summary>
  Private StartDuoiLineIndex As Integer


  '---Mẫu THKPHM hiện hành
  Private MauTHKPHM As Zendaria.cMauTHKPHM
  ''' <summary>
  ''' Cached length of MauTHKPHM.Lines; a value of zero ends the fill with False.
  ''' </summary>
  Private MauTHKPHMLinesCount As Integer

  '---Các Ký hiệu trong Mẫu THKPHM hiện hành
  Private KyHieuTongCPXD As String

  '---Ký hiệu<=>Mã KMCP
  Private KyHieuKMCPs As MiraLio.EtaData.StringHash

  ''' <summary>
  ''' Read from the item's properties; when True every row goes through FillDataRow, including rows
  ''' whose State is "TH".
  ''' </summary>
  Private PhanTichGopDMCVTH As Boolean

  ''' <summary>
  ''' Returns True only when the whole grid was built. It returns False when start-up or loading
  ''' failed, the template is missing, no tail line is found, the item is locked, or an exception
  ''' occurs; the Finally block still accepts changes, refreshes the scroll map and closes the
  ''' progress form on every one of these returns.
  ''' </summary>
  Protected Overrides Function _FillData() As Boolean
    If AppMain.StartUpOK = False Then Return False
    If MeLoadOK = False Then Return False

    ' Starts as True and is cleared below if any template line's ThanhTien formula refers to
    ' THNL.TTCLGIAHT.
    CoBuMayKhac = True
    PhanTichGopDMCVTH = BrameNix.Converts.ToBool(hmOrgd.getProperties.Item("PhanTichGopDMCVTH", False, False), False)

    Dim f As New frmProgressOne
    Try
      If hmOrgd IsNot Nothing Then
        If hmOrgd.MauTHKPHM(True) IsNot Nothing Then
          If hmOrgd.MauTHKPHM(True).HeSo IsNot Nothing Then MyHM_HeSoCP = hmOrgd.MauTHKPHM(True).HeSo
        End If
      End If
      Me.Round_DinhMuc = AppMain.MyCT.Round_KLDM

      StartDuoi = -1
      Me.DSCVDaChietTinh = New Hashtable

      Me.CVChilds = New Hashtable
      Me.CVParents = New Hashtable

      Dim k As Integer = 0
      ' When no template exists yet, the THKPHM editor's load and refresh handlers are run so the
      ' template gets built, and it is then read a second time.
      Me.MauTHKPHM = hmOrgd.MauTHKPHM(True)
      If MauTHKPHM Is Nothing Then
        Dim P As uTHKPHM = AppMain.MyHMEditor.UTHKPHM1
        P.GridTHKPHM1.GridTHKPHM_Load(Nothing, Nothing)
        P.uTHKPHM_Load(Nothing, Nothing)
        P.GridTHKPHM1.RefreshMe()
        MauTHKPHM = hmOrgd.MauTHKPHM(True)
      End If
      If MauTHKPHM Is Nothing Then
        MsgBox("Bạn vui lòng chạy bảng 'THKP hạng mục' trước để lấy mẫu THKPHM cho việc phân tích chiết tính.", MsgBoxStyle.Information, Nothing)
        Return False
      ElseIf MauTHKPHM.Lines Is Nothing Then
        MsgBox("Bạn vui lòng chạy bảng 'THKP hạng mục' trước để lấy mẫu THKPHM cho việc phân tích chiết tính.", MsgBoxStyle.Information, Nothing)
        Return False
      End If


      Me.MauTHKPHMLinesCount = MauTHKPHM.Lines.Length
      If MauTHKPHMLinesCount = 0 Then Return False

      Me.StartDuoiLineIndex = -1

      ' Each coefficient key keeps only the text before the first "Æ" in its value, so a value of
      ' "1.05Æx" is stored as "1.05".
      Me.HeSoCP = New Hashtable
      Dim sh As MiraLio.WelroVan.Range
      Dim HSs() As String
      If MauTHKPHM.HeSo IsNot Nothing Then
      With MauTHKPHM.HeSo
        For Each key As String In .Keys
          HSs = Microsoft.VisualBasic.Split(.Item(key), "Æ")
          If (HeSoCP.ContainsKey(key) = False) Then
            HeSoCP.Add(key, HSs(0))
          End If
        Next
      End With
      End If


      '---Tìm Start của Đuôi
      Dim MauTHKPHM_CPs() As String = {"TT", "TTK", "TTPK", _
                                       "T", "C", "CPC", _
                                       "TL", _
                                       "Gtt", "GTGT", "VAT", _
                                       "Gst", "G", _
                                        "Gxdlt", "Gxd"}
      ' k4 walks the candidate symbols in priority order; each pass of the While loop scans every
      ' line for one symbol before trying the next.
      Dim k4 As Integer = 0
      Dim KyHieuThuong As String
      Dim Lnth As Zendaria.cMauTHKPHMLine
      Dim k5 As Integer
      Dim sCellLine As String()
      Dim KMCP As String
      Dim sh2 As MiraLio.WelroVan.Range
      ' Maps each line's symbol to its KMCP label, with a single leading "-" or "+" removed from
      ' the label.
      KyHieuKMCPs = New MiraLio.EtaData.StringHash("")
      Dim k1 As Integer = 0
      If MauTHKPHM.TenMau.ToLower.Contains("quân đội") = True Then
        k1 = 10
      End If
      While True

        For k5 = k1 To Me.MauTHKPHMLinesCount - 1
          Lnth = MauTHKPHM.Lines(k5)
          KyHieuThuong = ""
          ' Symbol and label are stored as cell strings; the text used here is the second field
          ' after the sp_iCell separator.
          sCellLine = Microsoft.VisualBasic.Split(Lnth.KyHieu, BrameNix.ConstDefinition.sp_iCell)
          If sCellLine.Length > 1 Then KyHieuThuong = sCellLine(1).Trim()
          KMCP = ""
          sCellLine = Microsoft.VisualBasic.Split(Lnth.KMCP, BrameNix.ConstDefinition.sp_iCell)
          If sCellLine.Length > 1 Then
            KMCP = sCellLine(1).Trim()
            If KMCP.StartsWith("-") Then
              KMCP = KMCP.Substring(1).Trim()
            ElseIf KMCP.StartsWith("+") Then
              KMCP = KMCP.Substring(1).Trim()
            End If
          End If
          KyHieuKMCPs.Add(KyHieuThuong, KMCP)

          sh2 = New MiraLio.WelroVan.Range(1, 1, Lnth.ThanhTien)
          If sh2.Formula.ToUpper.Contains("THNL.TTCLGIAHT") = True Then
            CoBuMayKhac = False
          End If

          '---Tu LineStart tro di
          If ((k5 >= k1) And (StartDuoiLineIndex <= 0) AndAlso (KyHieuThuong = MauTHKPHM_CPs(k4))) Then
            KMCP = KMCP.Trim.ToLower
            If KMCP.Contains("trực tiếp phí khác") = True Then
              StartDuoiLineIndex = k5
            ElseIf KMCP.Contains("chi phí trực tiếp") = True Then
              StartDuoiLineIndex = k5
            ElseIf KMCP.Contains("chi phí chung") = True Then
              StartDuoiLineIndex = k5
            ElseIf KMCP.Contains("tỷ lệ thuế tính trước") = True Then
              StartDuoiLineIndex = k5
            ElseIf KMCP.Contains("chi phí xây dựng trước thuế") = True Then
              StartDuoiLineIndex = k5
            ElseIf KMCP.Contains("thuế ") = True Then
              StartDuoiLineIndex = k5
            ElseIf KMCP.Contains("chi phí xây dựng sau thuế") = True Then
              StartDuoiLineIndex = k5
            ElseIf (KMCP.Contains("lán trại") = True) OrElse (sCellLine.Length > 1 AndAlso sCellLine(1).Contains("nhà tạm") = True) Then
              StartDuoiLineIndex = k5
            End If
          End If

          Lnth = Nothing
        Next

        '---Nếu đã gặp
        If StartDuoiLineIndex >= 0 Then GoTo NEXT_

        ' After the last candidate has been tried without a match, control falls through to the
        ' fallback search.
        If k4 >= (MauTHKPHM_CPs.Length - 1) Then Exit While
        k4 = k4 + 1
      End While

      ' Fallback: takes the first line from k1 onward whose symbol text exactly equals any
      ' candidate, whatever its label; the text is compared untrimmed.
      For k5 = k1 To Me.MauTHKPHMLinesCount - 1

        sCellLine = Microsoft.VisualBasic.Split(MauTHKPHM.Lines(k5).KyHieu, BrameNix.ConstDefinition.sp_iCell)
        If sCellLine.Length <= 1 Then Continue For


        '---Cố gắng tìm StartDuoiLineIndex
        For k4 = 0 To MauTHKPHM_CPs.Length - 1
          If sCellLine(1) <> MauTHKPHM_CPs(k4) Then Continue For
          StartDuoiLineIndex = k5

          GoTo NEXT_

        Next
      Next
NEXT_:


      If StartDuoiLineIndex < 0 Then
        MsgBox("Không tìm thấy dòng 'Trực tiếp phí khác' với ký hiệu là 'TT'.", MsgBoxStyle.Exclamation, Nothing)
        Return False
      End If
      Dim ThamSoCell As String = ""
      Dim k2 As Integer
      ' Scans from the bottom and keeps the first symbol that is neither empty nor "@TT"; when a
      ' line has no sp_iCell field, its whole trimmed KyHieu is used.
      For k2 = Me.MauTHKPHMLinesCount - 1 To 0 Step -1
        ThamSoCell = MauTHKPHM.Lines(k2).KyHieu
        sCellLine = Microsoft.VisualBasic.Split(ThamSoCell, BrameNix.ConstDefinition.sp_iCell)
        If sCellLine.Length > 1 Then ThamSoCell = sCellLine(1)
        ThamSoCell = ThamSoCell.Trim()
        If ThamSoCell = "" Then Continue For
        If ThamSoCell = "@TT" Then Continue For

        KyHieuTongCPXD = ThamSoCell
        Exit For
      Next

      ' The grid is cleared before the header rows are added; k counts the rows added so far and
      ' is passed as each row's RowIndex.
      Me.DataClear()

      Dim bh As String = Zendaria.TelteTro.mTelteTro.TieuDeBang("GridChietTinh", -1)
      If (bh <> "") Then
        txt_TieuDeBang = bh
      End If

      ' Four title rows follow: table title, project name, item name, and an empty right-aligned
      ' italic row. Each is marked "TH" and keeps its text in the second column. After the
      ' column-header row, k is 5.
      sh = New MiraLio.WelroVan.Range(-1, -1, 0, 0)
      sh.Value = Me.txt_TieuDeBang
      sh.Font = MiraLio.mFonts.TieuDeBangFont
      sh.Alignment = StringAlignment.Center
      Me._Data.Rows.Add(Me.NewRowArr("", sh.ToStrX, "", "", "", "", "", "", "", "", "", "TH", k, 26, "", ""))
      k = k + 1

      sh = New MiraLio.WelroVan.Range(-1, -1, 0, 0)
      sh.Value = AppMain.BeginCTHeader & AppMain.MyCT.TenCT
      sh.Font = MiraLio.mFonts.TenCongTrinhFont
      sh.Alignment = StringAlignment.Center
      Me._Data.Rows.Add(Me.NewRowArr("", sh.ToStrX, "", "", "", "", "", "", "", "", "", "TH", k, 20, "", ""))
      k = k + 1

      sh = New MiraLio.WelroVan.Range(-1, -1, 0, 0)
      sh.Value = AppMain.BeginHMHeader & Me.hmOrgd.TenHM
      sh.Font = MiraLio.mFonts.TenHMFont
      sh.Alignment = StringAlignment.Center
      Me._Data.Rows.Add(Me.NewRowArr("", sh.ToStrX, "", "", "", "", "", "", "", "", "", "TH", k, 20, "", ""))
      k = k + 1

      '---------------------------------------------
      sh = New MiraLio.WelroVan.Range(-1, -1, 0, 0)
      sh.Value = ""
      sh.Font = New Font(AppMain.DefaultFontName, AppMain.DefaultFontSize - 1, FontStyle.Italic, GraphicsUnit.Point)
      sh.Alignment = StringAlignment.Far
      Me._Data.Rows.Add(Me.NewRowArr("", sh.ToStrX, "", "", "", "", "", "", "", "", "", "TH", k, 20, "", ""))
      k = k + 1


      Me._Data.Rows.Add(Me.NewRowArr(Me.txt_TieuDeCot(Me.ColIndex_State), _
                              Me.txt_TieuDeCot(Me.ColIndex_STT), _
                              Me.txt_TieuDeCot(Me.ColIndex_MSCV), _
                              Me.txt_TieuDeCot(Me.ColIndex_MSVT), _
                              Me.txt_TieuDeCot(Me.ColIndex_ThanhPhanHP), _
                              Me.txt_TieuDeCot(Me.ColIndex_DVTinh), _
                              Me.txt_TieuDeCot(Me.ColIndex_DinhMuc), _
                              Me.txt_TieuDeCot(Me.ColIndex_DonGia), _
                              Me.txt_TieuDeCot(Me.ColIndex_HeSo), _
                              Me.txt_TieuDeCot(Me.ColIndex_ThanhTien), _
                              Me.txt_TieuDeCot(Me.ColIndex_TLRows), _
                              "CH", k, 24, "", ""))
      k = k + 1

      ' For a locked item the fill stops here, so the grid shows only the title and header rows,
      ' and the method returns False.
      If hmOrgd.isLock = True Then Return False

      Me.Check_IsCV554_QuangNinh()

      ' Takes the TLData rows with a non-empty MSCV other than "Ñ" and "@", ordered by RowIndex.
      Dim drs() As DataRow = Me.hmOrgd.TLData.Data.Select("(MSCV<>'')AND(MSCV<>'Ñ')AND(MSCV<>'@')", "RowIndex")

      If drs IsNot Nothing AndAlso drs.Length > 0 Then
        ' The progress form is shown only for more than 50 rows, but Finally closes it in every
        ' case.
        f.Maximum = drs.Length - 1
        f.Title = "Đang chạy Chiết tính..."
        If drs.Length > 50 Then f.Show()
        Dim idx As Integer = 1
        Dim sMCV As String
        Dim idxCVCC As Integer = 0
        ' Output is capped twice by SoCVMax: by the row index, and by counting rows whose MSCV has
        ' at least two characters. With SoCVMax = 3, the loop stops once the third such row has
        ' been filled.
        For i As Integer = 0 To Math.Min(drs.Length - 1, FenveVia.mThongTinPB.SoCVMax - 1)
          If PhanTichGopDMCVTH = True Then
            Me.FillDataRow(drs(i), k, idx)
          ElseIf BrameNix.Converts.ToStr(drs(i).Item("State"), "") = "TH" Then
            Me.FillDataRow_CVTongHop(drs, i, k, idx)
          Else
            Me.FillDataRow(drs(i), k, idx)
          End If
          f.Value = i
          sMCV = drs(i)("MSCV")
          If sMCV <> "" AndAlso sMCV.Length >= 2 Then
            idxCVCC += 1
            If idxCVCC >= FenveVia.mThongTinPB.SoCVMax Then Exit For
          End If
        Next

        Dim drTongCP As DataRow
        Dim sh_ThanhPhanHP As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
        Dim sh_ThanhTien As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
        ' The label and value styles for parent totals are copied from the first grid row in group
        ' 'TongCP'. When there is no such row, or its label is empty, a bold "Tổng cộng" label is
        ' used instead.
        Dim drs_TongCP() As DataRow = Me._Data.Select("Nhom='TongCP'", "RowIndex")
        If drs_TongCP IsNot Nothing AndAlso drs_TongCP.Length > 0 Then
          drTongCP = drs_TongCP(0)
          With drTongCP

            sh_ThanhPhanHP = New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(.Item(Me.ColIndex_ThanhPhanHP), ""))
            sh_ThanhTien = New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(.Item(Me.ColIndex_ThanhTien), ""))

          End With
        End If
        If BrameNix.Converts.ToStr(sh_ThanhPhanHP.Value, "") = "" Then
          sh_ThanhPhanHP.Value = "Tổng cộng"
          sh_ThanhPhanHP.FontBold = True
        End If


        ' For each "End:" key, sorted as text, the matching "Begin:" row is found. The ThanhTien
        ' values of the grid rows strictly between the two are summed, and that sum and the label
        ' are written into the End row.
        If (Me.CVParents IsNot Nothing) AndAlso (Me.CVParents.Count > 0) Then
          Dim CVParentsEnds() As String = {}
          ReDim CVParentsEnds(Me.CVParents.Count - 1)
          Me.CVParents.Keys.CopyTo(CVParentsEnds, 0)
          CVParentsEnds = Microsoft.VisualBasic.Filter(CVParentsEnds, "End:", True, CompareMethod.Text)
          If CVParentsEnds.Length > 0 Then
            Array.Sort(CVParentsEnds)
            Dim BI, EI As Integer
            Dim sum As Double
            Dim drParent As DataRow
            For k4 = 0 To CVParentsEnds.Length - 1
              BI = Me.CVParents.Item(CVParentsEnds(k4).Replace("End:", "Begin:")).Item("RowIndex")
              ' Skips pairs whose Begin row index is 0 or below.
              If BI <= 0 Then Continue For
              EI = Me.CVParents.Item(CVParentsEnds(k4)).Item("RowIndex")
              ' Skips pairs with no rows between Begin and End.
              If EI - 1 < BI + 1 Then Continue For
              sum = 0#
              For k5 = BI + 1 To EI - 1
                sum += MiraLio.Converts.GetCellValue(Me.Item(k5), ColIndex_ThanhTien, 0, True)
              Next
              drParent = CVParents.Item(CVParentsEnds(k4))
              If drParent IsNot Nothing Then
                drParent(ColIndex_ThanhPhanHP) = sh_ThanhPhanHP.ToStrX
                sh_ThanhTien.Value = sum
                ' Grid row r shows as sheet row r+1, so rows BI+1 to EI-1 become BI+2 to EI; with
                ' BI=10 and EI=15 the formula is "=SUM(J12:J15)".
                sh_ThanhTien.Formula = "=SUM(J" & BI + 2 & ":J" & EI & ")"
                drParent(ColIndex_ThanhTien) = sh_ThanhTien.ToStrX
                k = drParent("RowIndex")

                ' The number after "End:" selects the TLData row; for "End:7", row 7 gets
                ' DGChietTinh = "<grid row>;<sum>;-1".
                drParent = Me.hmOrgd.TLData.Item(CInt(CVParentsEnds(k4).Replace("End:", "")))
                If drParent IsNot Nothing Then
                  drParent("DGChietTinh") = k & ";" & sum & ";-1"
                End If
              End If
            Next
          End If
        End If
      End If

      drs = Nothing
      Return True
    Catch ex As Exception
      ' Any exception returns False with no message; rows built up to that point stay in the grid
      ' and are accepted in Finally.
      Return False
    Finally
      Me._Data.AcceptChanges()
      Me.RefreshScrollMap()
      f.Close()
      f.Dispose()
    End Try
  End Function

#End Region

#Region "Propertype"

#Region "Nhóm Công Việc"
  Private _ColIndex_State As Integer
  ''' <summary>
  ''' The column-index overrides only store and return a backing field; the values are set elsewhere
  ''' and fix the order used by NewRowArr and the DataRow columns read in _FillData.
  ''' </summary>
  Public Overrides Property ColIndex_State As Integer
    Get
      Return _ColIndex_State
    End Get
    Set(value As Integer)
      _ColIndex_State = value
    End Set
  End Property

  Private _ColIndex_STT As Integer
  Public Overrides Property ColIndex_STT As Integer
    Get
      Return _ColIndex_STT
    End Get
    Set(value As Integer)
      _ColIndex_STT = value
    End Set
  End Property

  Private _ColIndex_MSCV As Integer
  Public Overrides Property ColIndex_MSCV As Integer
    Get
      Return _ColIndex_MSCV
    End Get
    Set(value As Integer)
      _ColIndex_MSCV = value
    End Set
  End Property
#End Region

#Region "Nhóm Vật Tư"
  Private _ColIndex_MSVT As Integer
  Public Overrides Property ColIndex_MSVT As Integer
    Get
      Return _ColIndex_MSVT
    End Get
    Set(value As Integer)
      _ColIndex_MSVT = value
    End Set
  End Property

  Private _ColIndex_ThanhPhanHP As Integer
  Public Overrides Property ColIndex_ThanhPhanHP As Integer
    Get
      Return _ColIndex_ThanhPhanHP
    End Get
    Set(value As Integer)
      _ColIndex_ThanhPhanHP = value
    End Set
  End Property

  Private _ColIndex_DVTinh As Integer
  Public Overrides Property ColIndex_DVTinh As Integer
    Get
      Return _ColIndex_DVTinh
    End Get
    Set(value As Integer)
      _ColIndex_DVTinh = value
    End Set
  End Property

  Private _ColIndex_DinhMuc As Integer
  Public Overrides Property ColIndex_DinhMuc As Integer
    Get
      Return _ColIndex_DinhMuc
    End Get
    Set(value As Integer)
      _ColIndex_DinhMuc = value
    End Set
  End Property

  Private _ColIndex_DonGia As Integer
  Public Overrides Property ColIndex_DonGia As Integer
    Get
      Return _ColIndex_DonGia
    End Get
    Set(value As Integer)
      _ColIndex_DonGia = value
    End Set
  End Property

  Private _ColIndex_HeSo As Integer
  Public Overrides Property ColIndex_HeSo As Integer
    Get
      Return _ColIndex_HeSo
    End Get
    Set(value As Integer)
      _ColIndex_HeSo = value
    End Set
  End Property

  ''' <summary>
  ''' The column whose values are summed into parent rows; in GotoCell_Up it also marks the right
  ''' edge of the selection on title rows.
  ''' </summary>
  Private _ColIndex_ThanhTien As Integer
  Public Overrides Property ColIndex_ThanhTien As Integer
    Get
      Return _ColIndex_ThanhTien
    End Get
    Set(value As Integer)
      _ColIndex_ThanhTien = value
    End Set
  End Property
#End Region

  ''' <summary>
  ''' A plain field rather than an override; it gives the column whose header text is added last in
  ''' the header row.
  ''' </summary>
  Public ColIndex_TLRows As Integer

#End Region

#Region "---Bắt xự kiện"
  ''' <summary>
  ''' The selected cell. The navigation methods change its RowIndex and ColumnIndex in place, and
  ''' their Try blocks swallow any failure, including a Nothing selection.
  ''' </summary>
  Public RangeSelected As MiraLio.WelroVan.Range
  ''' <summary>
  ''' Moves the selection and the view to the top-left. The scroll values are set while the lock
  ''' flags are True, so the ValueChanged handlers can tell these changes came from code.
  ''' </summary>
  Private Sub GotoCell_Home()
    Try
      Me.RangeSelected.RowIndex = 0
      Me.RangeSelected.ColumnIndex = Me.ColIndex_State
      Me.StartRow = 0
      Me.StartColumn = Me.ColIndex_State

      Me.Lock_VScrollBar1_ValueChanged = True
      Me.VScrollBar1.Value = 0
      Me.Lock_VScrollBar1_ValueChanged = False
      Me.Lock_HScrollBar1_ValueChanged = True
      Me.HScrollBar1.Value = 0
      Me.Lock_HScrollBar1_ValueChanged = False

      Me.RaiseRangeSelectionChanged()
      Me.Draw()
    Catch ex As Exception
    End Try
  End Sub
  Private Sub GotoCell_End()
    Try
      ' VScrollMap lists the row index for each scroll position. The selection goes to the last
      ' row, and the view starts three positions earlier; with a map length of 40 the scroll bar
      ' is set to 37 and StartRow to VScrollMap(37).
      Me.RangeSelected.RowIndex = SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 1)
      Me.RangeSelected.ColumnIndex = Me.LastVisibleColumn
      Me.StartRow = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 3)
      Me.StartColumn = Me.SheetView.HScrollMap(Me.SheetView.HScrollMapLength - 3)

      Me.Lock_VScrollBar1_ValueChanged = True
      Me.VScrollBar1.Value = Me.SheetView.VScrollMapLength - 3
      Me.Lock_VScrollBar1_ValueChanged = False
      Me.Lock_HScrollBar1_ValueChanged = True
      ' HScrollMapIndexes is the reverse map, from a column index to its scroll position.
      Me.HScrollBar1.Value = Me.SheetView.HScrollMapIndexes(Me.StartColumn)
      Me.Lock_HScrollBar1_ValueChanged = False

      Me.RaiseRangeSelectionChanged()
      Me.Draw()
    Catch ex As Exception
    End Try
  End Sub
  ''' <summary>
  ''' Changes only the row and vertical scroll; the selected column stays where it was.
  ''' </summary>
  Private Sub GotoCell_FirstRow()
    Try
      Me.RangeSelected.RowIndex = 0
      Me.StartRow = 0
      Me.Lock_VScrollBar1_ValueChanged = True
      Me.VScrollBar1.Value = 0
      Me.Lock_VScrollBar1_ValueChanged = False
      Me.RaiseRangeSelectionChanged()
      Me.Draw()
    Catch ex As Exception
    End Try
  End Sub

  Private Sub GotoCell_LastRow()
    Try
      Me.RangeSelected.RowIndex = SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 1)
      Me.StartRow = Me.SheetView.VScrollMap(Me.SheetView.VScrollMapLength - 3)
      Me.Lock_VScrollBar1_ValueChanged = True
      Me.VScrollBar1.Value = Me.SheetView.VScrollMapLength - 3
      Me.Lock_VScrollBar1_ValueChanged = False
      Me.RaiseRangeSelectionChanged()
      Me.Draw()
    Catch ex As Exception
    End Try
  End Sub

  Private Sub GotoCell_Left()
    Try
      ' HScrollMap(0) is the first column that can be reached, so nothing moves past it.
      If RangeSelected.ColumnIndex = SheetView.HScrollMap(0) Then Exit Sub

      '-------ColumnIndex----
      RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapIndexes(RangeSelected.ColumnIndex) - 1)

      '--Nếu ColumnIndex nhỏ hơn StartColumn thì VScanLeft--
      If RangeSelected.ColumnIndex < StartColumn Then
        ' When the selection leaves the view on the left, the view's first column and the scroll
        ' bar both move back one step.
        StartColumn = SheetView.HScrollMap(SheetView.HScrollMapIndexes(StartColumn) - 1)
        Me.Lock_HScrollBar1_ValueChanged = True
        HScrollBar1.Value -= 1
        Me.Lock_HScrollBar1_ValueChanged = False
      End If

      RaiseRangeSelectionChanged()
      Draw()
    Catch ex As Exception
    End Try
  End Sub
  Private Sub GotoCell_Right()
    Try
      ' At the last mapped column only the view scrolls, and without the lock, so the ValueChanged
      ' handler runs.
      If RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapLength - 1) Then
        If HScrollBar1.Value < HScrollBar1.Maximum Then HScrollBar1.Value += 1
        Exit Sub
      End If

      '-------ColumnIndex----
      RangeSelected.ColumnIndex = SheetView.HScrollMap(Me.SheetView.HScrollMapIndexes(RangeSelected.ColumnIndex) + 1)

      '--Nếu ColumnIndex lớn hơn VEndColumn thì VScanRight--
      If RangeSelected.ColumnIndex > LastViewColumn Then
        Me.Lock_HScrollBar1_ValueChanged = True
        HScrollBar1.Value += 1
        StartColumn = SheetView.HScrollMap(SheetView.HScrollMapIndexes(StartColumn) + 1)
        Me.Lock_HScrollBar1_ValueChanged = False
      End If

      '-----Do việc đang ở giữa hoặc cuối trang---
      Draw()
      ' LastViewColumn is read again after Draw; if the selection still lies past it, the view
      ' scrolls one more step without the lock.
      If LastViewColumn < RangeSelected.ColumnIndex Then HScrollBar1.Value += 1

      RaiseRangeSelectionChanged()
    Catch ex As Exception
    End Try
  End Sub
  Private Sub GotoCell_Up()
    Try
      If RangeSelected.RowIndex = 0 Then Exit Sub

      ' The selection highlight is drawn with False before the move and with True afterwards.
      SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)

      With RangeSelected
        If .RowIndex > 0 Then
          .RowIndex = SheetView.VScrollMap(SheetView.VScrollMapIndexes(.RowIndex) - 1)
          ' Rows 0 to 3 are the title rows, so landing on one widens the selection from STT to
          ' ThanhTien; with STT = 1 and ThanhTien = 9 the ColumnCount becomes 9.
          If .RowIndex < 4 Then
            .ColumnIndex = Me.ColIndex_STT
            .ColumnCount = Me.ColIndex_ThanhTien - Me.ColIndex_STT + 1
          End If
        Else
          RangeSelected.RowIndex = 0
        End If

        ' A move above the view scrolls up without the lock and leaves the redraw to the scroll
        ' handler; otherwise the selection is drawn directly.
        If (RangeSelected.RowIndex < StartRow) And (StartRow > 0) Then
          VScrollBar1.Value -= 1
        Else
          RangeSelected.Rectangle = GetRectangle(RangeSelected)
          SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, True, True)
        End If
      End With

      RaiseRangeSelectionChanged()
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Read by GotoCell_Right to decide whether the selection has gone past the view.
  ''' </summary>
  Friend LastViewColumn As Integer
  ''' <summary>
  ''' Used as the selected column by GotoCell_End.
  ''' </summary>
  Friend LastVisibleColumn As Integer

  ''' <summary>
  ''' Set to True only around scroll-bar value changes made by these methods, then cleared straight
  ''' after.
  ''' </summary>
  Private Lock_VScrollBar1_ValueChanged As Boolean
  Private Lock_HScrollBar1_ValueChanged As Boolean


#End Region

End Class
