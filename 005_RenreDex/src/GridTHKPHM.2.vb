' Builds and maintains an in-memory DataTable of grid rows from the cMauTHKPHM template held by
' AppMain.CurentHM, and keeps the table's row numbering consistent when rows are inserted or
' removed. FillDataFromMau rebuilds the table through DataClear. When no template exists, it first
' asks the parent control to select the default one. It then adjusts one coefficient and copies
' each template line into the table, with RowIndex numbered from StartDataRow. RowIndex is the
' table's primary key, so RowAdd and RowRemove shift the rows that follow. AutoKMCP rewrites the
' label of machine price-difference lines from AppMain.CurentHM's machine pricing settings.
Imports BrameNix
Imports MiraLio
Imports MiraLio.WelroVan
Imports RenreDex.Zendaria

Partial Class GridTHKPHM
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents cmdApDungHSCPC As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    ''' <summary>
    ''' Stored as a string under the key "THKPHM.CoInChuKy" on AppMain.CurentHM, and read back
    ''' through Converts.ToBool with True as the fallback.
    ''' </summary>
    Friend Property CoInChuKy() As Boolean
        Get
            Return Converts.ToBool(AppMain.CurentHM.getProperties("THKPHM.CoInChuKy", CStr(True), False), True)
        End Get
        Set(ByVal Value As Boolean)
            AppMain.CurentHM.getProperties("THKPHM.CoInChuKy") = Value.ToString
        End Set
    End Property
    Private _MyParent As uTHKPHM
    ''' <summary>
    ''' Falls back lazily to AppMain.MyHMEditor.UTHKPHM1 on first read and caches that instance in
    ''' _MyParent.
    ''' </summary>
    Friend Property MyParent() As uTHKPHM
        Get
            If _MyParent Is Nothing Then _MyParent = AppMain.MyHMEditor.UTHKPHM1
            Return _MyParent
        End Get
        Set(ByVal Value As uTHKPHM)
            _MyParent = Value
        End Set
    End Property

    Friend StartDataRow As Integer
    Public ColWidths() As Integer
    ''' <summary>
    ''' A zero width stays zero, so a hidden column stays hidden. Any other width gets
    ''' cColumn.hightScreen added to it.
    ''' </summary>
    Default ReadOnly Property ColWidth(ByVal index As Integer) As Integer
        Get
            If ColWidths(index) = 0 Then
                Return ColWidths(index)
            Else
                Return ColWidths(index) + cColumn.hightScreen
            End If
        End Get
    End Property

#Region " Data & Dòng "

    ''' <summary>
    ''' The optional argument is ignored: both accessors always pass True. Assigning a template
    ''' immediately rebuilds the table from it.
    ''' </summary>
    Friend Property MauTHKPHM(Optional ByVal Hasappmtpll As Boolean = True) As cMauTHKPHM
        Get
            Return AppMain.CurentHM.MauTHKPHM(True)
        End Get
        Set(ByVal Value As cMauTHKPHM)
            AppMain.CurentHM.MauTHKPHM(True) = Value
            FillDataFromMau()
        End Set
    End Property

    ''' <summary>
    ''' Replaces the table with a new empty one. The column order here must match the positional
    ''' values used in RowAdd and the arrays from cMauTHKPHMLine.ToArr.
    ''' </summary>
    Private Sub DataClear()
        _Data = New DataTable()
        _Data.Columns.Add("State", System.Type.GetType("System.String"))
        _Data.Columns.Add("STT", System.Type.GetType("System.String"))
        _Data.Columns.Add("KMCP", System.Type.GetType("System.String"))
        _Data.Columns.Add("KyHieu", System.Type.GetType("System.String"))
        _Data.Columns.Add("DienGiaiCongThuc", System.Type.GetType("System.String"))
        _Data.Columns.Add("ThanhTien", System.Type.GetType("System.String"))
        _Data.Columns.Add("CongThuc", System.Type.GetType("System.String"))
        _Data.Columns.Add("Height", System.Type.GetType("System.Int32"))
        _Data.Columns.Add("RowIndex", System.Type.GetType("System.Int32"))
        _Data.Columns.Add("MoreInfo", System.Type.GetType("System.String"))
        ' Rows are located by RowIndex through Rows.Find, so two rows can never share an index.
        _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
    End Sub
    Private ReadOnly Property RowCount() As Integer
        Get
            If _Data Is Nothing Then
                Return 0
            Else
                Return _Data.Rows.Count
            End If
        End Get
    End Property

    Private ReadOnly Property LastRowIndex() As Integer
        Get
            If _Data Is Nothing Then
                Return -1
            ElseIf _Data.Rows.Count = 0 Then
                Return -1
            Else
                ' Rows are numbered contiguously from StartDataRow. For example, StartDataRow 5
                ' and 3 rows give 7.
                Return Me.StartDataRow + _Data.Rows.Count - 1
            End If
        End Get
    End Property
    Private _Data As DataTable
    Public Property Data() As DataTable
        Get
            Return _Data
        End Get
        Set(ByVal value As DataTable)
            _Data = value
            If _Data IsNot Nothing Then
                Dim HasPrimaryKey As Boolean = False
                If _Data.PrimaryKey IsNot Nothing Then
                    HasPrimaryKey = _Data.PrimaryKey.Length > 0
                End If
                ' A table assigned from outside gets RowIndex as its key, so DataRow and Find keep
                ' working.
                If HasPrimaryKey = False Then
                    _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
                End If
            End If
        End Set
    End Property

    Private Property DataRow(ByVal RowIndex As Integer) As DataRow
        Get
            ' Returns Nothing when no row has this RowIndex.
            Return _Data.Rows.Find(RowIndex)
        End Get
        Set(ByVal value As DataRow)
            Dim mDataRow As DataRow = _Data.Rows.Find(RowIndex)
        End Set
    End Property

    ''' <summary>
    ''' Makes room by moving every row at or after RowIndex down by rCount, then inserts rCount
    ''' blank rows into the gap.
    ''' </summary>
    Friend Sub RowAdd(ByVal RowIndex As Integer, Optional ByVal rCount As Integer = 1)
        With _Data.Rows
            If .Count > 0 Then
                Dim mDataRows() As DataRow = _Data.Select("RowIndex>=" & RowIndex)
                If mDataRows IsNot Nothing Then
                    ' Walks the matches from the last one backward. Because of the unique key,
                    ' raising lower indexes first could collide with rows that have not moved yet.
                    For iRow As Integer = mDataRows.Length - 1 To 0 Step -1
                        Dim mDataRow As DataRow = mDataRows(iRow)
                        mDataRow("RowIndex") = mDataRow("RowIndex") + rCount
                    Next
                    mDataRows = Nothing
                End If
            End If
        End With
        ' An index past the end is clamped to just after the last row, and never below
        ' StartDataRow. For example, an empty table with StartDataRow 5 and RowIndex 10 gives -1 <
        ' 10, so the row goes in at Max(0, 5) = 5.
        If RowIndex > LastRowIndex Then
            RowIndex = Math.Max(LastRowIndex + 1, StartDataRow)
        End If


        Dim rngSTT As New Range(-1, -1, Nothing, Nothing) : rngSTT.Alignment = StringAlignment.Center
        Dim rngRowCode As New Range(-1, -1, Nothing, Nothing) : rngRowCode.Alignment = StringAlignment.Center
        Dim rngMaThuTuCV As New Range(-1, -1, Nothing, Nothing) : rngMaThuTuCV.Alignment = StringAlignment.Center
        Dim rngDVT As New Range(-1, -1, Nothing, Nothing) : rngDVT.Alignment = StringAlignment.Far

        For i As Integer = 1 To rCount
            ' The values are positional, in DataClear's column order. The centred and far-aligned
            ' Range objects give the STT, KyHieu, DienGiaiCongThuc and ThanhTien cells their
            ' default serialized form.
            _Data.Rows.Add("", rngSTT.ToStrX, "", rngRowCode.ToStrX, rngMaThuTuCV.ToStrX, rngDVT.ToStrX, "", 0, RowIndex, "")
            RowIndex += 1
        Next
        ' Commits the additions so the new rows carry no pending Added state.
        _Data.AcceptChanges()
    End Sub
    ''' <summary>
    ''' For example, with rows 5 to 9, RowRemove(6, 2) deletes rows 6 and 7 and renumbers rows 8 and
    ''' 9 as 6 and 7.
    ''' </summary>
    Friend Sub RowRemove(ByVal RowIndex As Integer, Optional ByVal rCount As Integer = 1)
        Dim mDataRows() As DataRow = _Data.Select("(RowIndex>=" & RowIndex & ") AND (RowIndex<=" & RowIndex + rCount - 1 & ")")
        If mDataRows Is Nothing = False Then
            For iRow As Integer = 0 To mDataRows.Length - 1
                mDataRows(iRow).Delete()
            Next
        End If
        ' Rows already marked deleted are excluded by the default Select, so only the surviving
        ' later rows are renumbered.
        mDataRows = _Data.Select("RowIndex>" & RowIndex + rCount - 1)
        If mDataRows Is Nothing = False Then
            For iRow As Integer = 0 To mDataRows.Length - 1
                mDataRows(iRow)("RowIndex") -= rCount
            Next
            mDataRows = Nothing
        End If
        _Data.AcceptChanges()

        ' Unlike RowAdd, this redraws the control once the changes are committed.
        RefreshMe()
    End Sub

    ''' <summary>
    ''' Thực hiện đổ dữ liệu theo mẫu tổng hợp kinh phí của hạng mục đang mở vào grid.
    ''' Nếu chưa có mẫu thì chọn mẫu mặc định.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function FillDataFromMau() As Boolean
        Try
            Me.DataClear()


            Dim mIsLock As Boolean = AppMain.CurentHM.isLock
            If _MyParent IsNot Nothing Then
                With _MyParent
                    .UFormatting1.Enabled = Not mIsLock
                    .TS_DSMau.Enabled = Not mIsLock
                End With
            End If

            ' A locked item leaves the table empty and disables formatting and template choice.
            ' Only an already assigned parent is touched, so the lazy fallback in MyParent is not
            ' triggered here.
            If mIsLock = True Then
                Return False
            End If


            ' With no template yet, the default template is selected through the parent's combo
            ' box. If the combo already shows the default name, its handler is called directly,
            ' because setting the same text would change nothing.
            If Me.MauTHKPHM Is Nothing Then
                If MyParent.cb_DSBangCuoc.Text = AppMain.TenMauTHKPHMMacDinh Then
                    MyParent.cb_DSMau_SelectedIndexChanged(Nothing, Nothing)
                Else
                    MyParent.cb_DSBangCuoc.Text = AppMain.TenMauTHKPHMMacDinh
                End If
                ' Returns True early, without adding rows here, once the selected template has
                ' both coefficients and lines. Otherwise execution continues to the copy below.
                If Me.MauTHKPHM Is Nothing = False Then
                    If Me.MauTHKPHM.HeSo Is Nothing = False Then
                        If Me.MauTHKPHM.HeSo.Count > 0 Then
                            If Me.MauTHKPHM.Lines Is Nothing = False Then
                                If Me.MauTHKPHM.Lines.Length > 0 Then
                                    Return True
                                End If
                            End If
                        End If
                    End If
                End If
            End If


            If Me.MauTHKPHM Is Nothing = False Then
                If Me.MauTHKPHM.Lines Is Nothing = False Then
                    Dim mTHKPHMa As cMauTHKPHM = Me.MauTHKPHM
                    With mTHKPHMa
                        'tổng hợp kinh phí hiện trường
                        Dim Value As String
                        Dim vals() As String
                        Dim hs As Hashtable = .HeSo
                        ' A "hsRNC" value split on "Æ" whose first part is "1.22" gets its first
                        ' two parts set to 1. For example, "1.22Æ1.3Æx" becomes "1Æ1Æx". The
                        ' change is written back to the template and pushed to the parent through
                        ' SetHeSosToParentHangMuc. Values starting with "1Æ" are left alone.
                        Dim HSKey As String = "hsRNC"
                        If hs.ContainsKey(HSKey) Then
                            Value = hs(HSKey)
                            If Value.StartsWith("1Æ") Then
                            Else
                                vals = Split(Value, "Æ")
                                If vals.Length >= 2 Then
                                    If vals(0) = "1.22" Then
                                        vals(0) = 1 : vals(1) = 1
                                        hs(HSKey) = Join(vals, "Æ")
                                        .HeSo = hs
                                        Me.MauTHKPHM.SetHeSosToParentHangMuc()
                                    End If
                                End If
                            End If
                        End If
                    End With


                    Dim IsGGT As Boolean = False
                    For iLine As Integer = 0 To Me.MauTHKPHM.Lines.Length - 1
                        Dim mLine As cMauTHKPHMLine = Me.MauTHKPHM.Lines(iLine)
                        Dim ky As New Range(1, 1, mLine.KyHieu)
                        If IsGGT = False Then
                            IsGGT = Converts.ToStr(ky.Value, "").ToUpper = "GGT"
                        End If
                        Dim ThanhTienRange As New Range(-1, -1, Nothing, Nothing)
                        ThanhTienRange.FromStr(1, 1, mLine.ThanhTien)
                        Dim CongThuc As String = ThanhTienRange.Formula
                        Dim KMCPRange As New Range(-1, -1, Nothing, Nothing)
                        KMCPRange.FromStr(1, 1, mLine.KMCP)
                        Dim OldValue As String = KMCPRange.Value
                        ' The cost label is recomputed from the line's ThanhTien formula. When it
                        ' differs from the stored label, the new value is written back into the
                        ' template line itself, not just into the grid row.
                        Dim Value As String = AutoKMCP(CongThuc, OldValue)
                        If Value = OldValue = False Then
                            KMCPRange.Value = Value
                            mLine.KMCP = KMCPRange.ToStrX
                        End If
                        ' The line's index is assigned before ToArr, so each grid row's key equals
                        ' StartDataRow plus the line's position.
                        mLine.RowIndex = StartDataRow + iLine
                        _Data.Rows.Add(mLine.ToArr)
                        mLine = Nothing
                    Next


                    Return True
                End If
            End If
        Catch ex As Exception : mEEr.Report(ex, "GridTHKPHM.FillDataFromMau")
            Return False
        End Try
        Return False
    End Function


    ''' <summary>
    ''' Drops whitespace and a leading "=". A known table prefix maps to its Vietnamese description,
    ''' and any other formula is returned unchanged. For example, "=THVL.Tong" gives "Theo bảng tổng
    ''' hợp vật liệu", while a blank input gives "". The prefix match is case-sensitive.
    ''' </summary>
    Private Function AutoDienGiai(ByVal CongThuc As String) As String
        If CongThuc Is Nothing Then Return ""
        CongThuc = CongThuc.Trim
        If CongThuc = "" Then Return ""
        If CongThuc.StartsWith("=") Then CongThuc = CongThuc.Substring(1)
        CongThuc = CongThuc.Trim
        If CongThuc = "" Then Return ""
        If CongThuc.StartsWith("TienLuong.") Then Return "Theo bảng tiên lượng"
        If CongThuc.StartsWith("THVL.") Then Return "Theo bảng tổng hợp vật liệu"
        If CongThuc.StartsWith("THNC.") Then Return "Theo bảng tổng hợp nhân công"
        If CongThuc.StartsWith("THM.") Then Return "Theo bảng tổng hợp máy"
        If CongThuc.StartsWith("THNL.") Then Return "Theo bảng TH nhiên liệu"
        If CongThuc.StartsWith("THTL.") Then Return "Theo bảng TH thợ lái máy"
        Return CongThuc
    End Function


    Private Function AutoKMCP(ByVal CongThuc As String, ByVal KMCP As String) As String
        ' In Visual Basic, Nothing compares equal to "", so a missing formula also returns the
        ' label untouched.
        If CongThuc = "" Then Return KMCP
        If CongThuc.StartsWith("=") Then CongThuc = CongThuc.Substring(1)

        ' StrAdd keeps the label's leading run of spaces, "+" and "-" so the rewritten label keeps
        ' its prefix. For example, "+ Bù giá nhiên liệu" stops at i = 2 and gives "+ ". If the
        ' label is all such characters, the loop ends with i equal to the length, so no prefix is
        ' kept.
        Dim StrAdd As String = ""
        If KMCP <> "" Then
            Dim i As Integer
            For i = 0 To KMCP.Length - 1
                If KMCP(i) <> " " And KMCP(i) <> "+" And KMCP(i) <> "-" Then
                    Exit For
                End If
            Next i
            If i > 0 And i < KMCP.Length - 1 Then
                StrAdd = KMCP.Substring(0, i)
            End If
        End If

        ' Only formulas starting with "THM.TTCLGiaHT" are relabelled. Every other formula keeps
        ' its existing label.
        If CongThuc.StartsWith("THM.TTCLGiaHT") Then
            With AppMain.CurentHM
                Dim mKMCPDefine As String = _
        ConstDefinition.sp_iDataRow & StrAdd & "Bù giá ca máy" & ConstDefinition.sp_iDataRow & _
        StrAdd & "Bù giá nhân công lái máy" & ConstDefinition.sp_iDataRow & _
        StrAdd & "Bù giá nhiên liệu" & ConstDefinition.sp_iDataRow & _
        StrAdd & "Chênh lệch máy thi công" & ConstDefinition.sp_iDataRow
                Dim IsUseDefine As Boolean = True
                If KMCP <> "" Then
                    ' A non-empty label that is not one of the four standard labels (with the same
                    ' prefix, compared case-insensitively) is treated as user text and kept. An
                    ' empty label always takes the computed one.
                    If mKMCPDefine.ToLower.Contains((ConstDefinition.sp_iDataRow & KMCP & ConstDefinition.sp_iDataRow).ToLower) = False Then
                        IsUseDefine = False
                    End If
                End If
                If IsUseDefine Then
                    ' Method TinhTheoBuGia picks a label from the price-difference flags, and both flags or
                    ' neither give "Bù giá ca máy". Every other method gives "Chênh lệch máy thi
                    ' công".
                    Select Case .May_CachTinhGiaMay
                        Case mEnums.CachTinhGiaMayEnum.TinhTheoBuGia
                            If .May_CoBuGiaNC And .May_CoBuGiaNL Then
                                Return StrAdd & "Bù giá ca máy"
                            ElseIf .May_CoBuGiaNC Then
                                Return StrAdd & "Bù giá nhân công lái máy"
                            ElseIf .May_CoBuGiaNL Then
                                Return StrAdd & "Bù giá nhiên liệu"
                            Else
                                Return StrAdd & "Bù giá ca máy"
                            End If
                        Case Else
                            Return StrAdd & "Chênh lệch máy thi công"
                    End Select
                End If
            End With
        End If

        ' This is reached for non-matching formulas, and for custom labels on matching formulas.
        Return KMCP
    End Function


#End Region

End Class
