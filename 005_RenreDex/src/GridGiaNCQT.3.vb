' Builds and navigates a labour-price grid drawn on a picture box. FillData reads labour rows from
' MyGD.CTVT.Data and merges those with the same code, name, unit and rounded prices into one grid
' row per distinct key. It works out each row's shown price by the method in MyGD.NC_CachTinhGiaNC
' and appends the rows to _Data. _Data is keyed on RowIndex, so DataRow can fetch a grid row by
' its sheet index. Sheet rows 0–3 are fixed header ranges and data rows start at index 4.
' GetRange, GotoCell and MoveSelection turn mouse points and arrow directions into RangeSelected,
' scrolling through StartRow when the selection reaches the last visible row.
Imports MiraLio.WelroVan
Imports MiraLio
Imports MiraLio.EtaMath
Imports BrameNix
Imports System.Drawing.Drawing2D
Partial Public Class GridGiaNCQT
    Inherits UserControl

    ''' <summary>
    ''' Distinct labour codes placed in the ordinary group by the last FillData; it is rebuilt on
    ''' every fill, and codes of the separate "QN" group are never added.
    ''' </summary>
    Private AllMSVTs As List(Of String)
    ''' <summary>
    ''' Looks a grid row up by its RowIndex key through Rows.Find. Any failure, such as _Data being
    ''' Nothing or the table having no primary key, is caught and yields Nothing, so callers get
    ''' Nothing rather than an exception.
    ''' </summary>
    Private Property DataRow(ByVal RowIndex As Integer) As DataRow
        Get
            Try
                Return _Data.Rows.Find(RowIndex)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
        Set(ByVal value As DataRow)
            _Data.Rows.Find(RowIndex)
        End Set
    End Property
    ''' <summary>
    ''' Gives 0 while no table is attached, which lets the navigation limits below work before the
    ''' first fill.
    ''' </summary>
    Private ReadOnly Property RowCount As Integer
        Get
            If _Data Is Nothing Then
                Return 0
            Else
                Return _Data.Rows.Count
            End If
        End Get
    End Property
#Region "Data"
    ''' <summary>
    ''' Refreshes the table first so that Draw paints the rows just built.
    ''' </summary>
    Public Sub FillAndDraw()
        FillData()
        Draw()
    End Sub
    ''' <summary>
    ''' Rebuilds _Data from the item's labour rows. On every path, including the locked early exit
    ''' and a reported exception, the Finally block calls UpdateData(-1).
    ''' </summary>
    Public Sub FillData()
        Try
            ' The table and code list are cleared before the lock check, so a locked project shows
            ' an empty grid (and its method on the buttons). MyGD.NhanCongs is cleared only when the
            ' project is not locked.
            DataClear()
            AllMSVTs = New List(Of String)
            If MyGD.isLock Then
                CheckPPTinhGiaNCANDopts()
                Exit Sub
            End If
            ' Maps each merge key to the comma-joined DongTL values of all source rows that
            ' collapsed into it.
            Dim GhiChuTLs As New Hashtable
            Dim A() As String
            Dim isLaiMay As Boolean = False
            MyGD.NhanCongs.Clear()
            Dim MSVT As String
            Dim ND As String = ""
            Dim DVTinh As String = ""
            Dim GiaGoc As Double, GiaTB As Double, HSGiaTB As Double, ThanhTien As Double
            Dim SLCL As Double
            Dim GiaTri As String = ""
            Dim GiaTriSS As String
            ' Holds one merge key per distinct grid row. The key text is later split back into its
            ' fields, so the field order in the key matters.
            Dim AllRows As New List(Of String)
            Dim GiaTri_ThuCong = False
            Dim NCs As New Zendaria.NhanCongs.cNhanCongs
            Dim SelectedRows() As DataRow
            Dim RowArr() As Object
            Dim _LoaiGia As mEnums.CachTinhGiaNCEnum
            'Nhân công thuần
            If MyGD.CTVT.Data.Rows.Count > 0 Then
                ' Only rows with LoaiHP 'NC' whose VTGroup is not 'TT' are taken. The sort order
                ' keeps same-coded rows together before they are merged.
                SelectedRows = MyGD.CTVT.Data.Select("(LoaiHP='NC')AND(VTGroup<>'TT')", "MSVT, TenVT, DVTinh, GiaGoc, GiaTB, GiaHT")
                If SelectedRows IsNot Nothing Then
                    If SelectedRows.Length > 0 Then
                        For iRow = 0 To SelectedRows.Length - 1
                            With SelectedRows(iRow)
                                MSVT = Converts.ToStr(.Item("MSVT")).Trim.ToUpper
                                ' Rows with a blank code are skipped entirely and produce no grid
                                ' row.
                                If MSVT <> "" Then
                                    ND = Converts.ToStr(.Item("TenVT")).Trim
                                    DVTinh = Converts.ToStr(.Item("DVTinh")).Trim
                                    ND = Converts.ToStr(.Item("TenVT")).Trim
                                    GiaGoc = Converts.ToDbl(.Item("GiaGoc"))
                                    GiaTB = Converts.ToDbl(.Item("GiaTB"))
                                    HSGiaTB = Converts.ToDbl(.Item("HSGiaTB"))
                                    'Kiểm tra có nhân công hay chưa
                                    If Not NCs.ContainsNC(MSVT, ND, DVTinh, GiaGoc, GiaTB, HSGiaTB, -1, "XL") Then
                                        NCs.NCs.Add(New Zendaria.NhanCongs.cNhanCong(MSVT, ND, DVTinh, GiaGoc, GiaTB, HSGiaTB, -1, "XL"))
                                    Else
                                        NCs.NCs.Find(Function(nc As Zendaria.NhanCongs.cNhanCong) nc.MaHieu = MSVT)
                                    End If

                                    'Giá trị so sánh
                                    GiaTriSS = MSVT & sp_iDataRow & ND & sp_iDataRow & DVTinh & sp_iDataRow & mMath.Round(GiaGoc, 1) & sp_iDataRow & mMath.Round(GiaTB, 1) & sp_iDataRow & mMath.Round(HSGiaTB, 9)

                                    ' On the first sighting the key is stored with its DongTL. On
                                    ' later sightings the DongTL is appended, so two rows with
                                    ' DongTL 5 and 9 give the note "5,9".
                                    If Not AllRows.Contains(GiaTriSS) Then
                                        AllRows.Add(GiaTriSS)
                                        GhiChuTLs.Add(GiaTriSS, Converts.ToStr(.Item("DongTL"), ""))
                                    Else
                                        GhiChuTLs(GiaTriSS) &= "," & Converts.ToStr(.Item("DongTL"), "")
                                    End If
                                    ' A single "QN" code in this mode switches the whole grid into
                                    ' two groups.
                                    If AppMain.QuanDoiMode Then
                                        If MSVT.StartsWith("QN") Then
                                            GiaTri_ThuCong = True
                                        End If
                                    End If
                                End If
                            End With
                        Next
                        AllRows.Sort()
                    End If
                End If

                Dim AllRow_QD As New List(Of String)
                If GiaTri_ThuCong Then
                    'Lựa ra nhân công quân đội
                    AllRow_QD = AllRows.FindAll(Function(cc As String) cc.StartsWith("QN"))
                    'Xóa các nhân công quân đội
                    AllRows.RemoveAll(Function(cc As String) cc.StartsWith("QN"))
                End If
                ' idx is the RowIndex given to each new row. It starts at 4 so that data rows
                ' follow the four header rows that GetRange maps to fixed ranges. idxSTT is the
                ' visible sequence number within a group.
                Dim idx As Integer = 4
                Dim idxSTT As Integer = 1
                _LoaiGia = MyGD.NC_CachTinhGiaNC

                ' A group caption row is written only when the grid is split into ordinary and
                ' "QN" groups.
                If GiaTri_ThuCong Then
                    'Thêm dòng nhóm NC thuần
                    RowArr = NewRowArr("", "", "", AppMain.QuanDoiMode_TenNhomNCThuong, "", "", "", "", "", "", "Nhom", idx, 0, "", "", "")
                    _Data.Rows.Add(RowArr)
                    idx += 1
                End If

                If isLaiMay Then
                    Dim NCLaiMays As Hashtable = MyGD.NCLaiMays
                    If NCLaiMays.Count > 0 Then
                        ReDim A(NCLaiMays.Count - 1)
                        NCLaiMays.Keys.CopyTo(A, 0)
                        For i As Integer = 0 To A.Length - 1
                            MSVT = A(i)
                            DGCollection.DGCollect.Get_TenVT_DVTinh(MSVT, ND, DVTinh)
                            GiaGoc = MyGD.NCLaiMays_GiaGoc(MSVT)
                            SLCL = NCLaiMays(A(i))
                            'Nhân công
                            If Not NCs.ContainsNC(MSVT, ND, DVTinh, GiaGoc, GiaTB, HSGiaTB, SLCL, "TL") Then
                                NCs.NCs.Add(New Zendaria.NhanCongs.cNhanCong(MSVT, ND, DVTinh, GiaGoc, GiaTB, HSGiaTB, SLCL, "TL"))
                            Else
                                NCs.NCs.Find(Function(nc As Zendaria.NhanCongs.cNhanCong) nc.MaHieu = MSVT)
                            End If

                            ND &= " (lái máy)"

                            GiaTriSS = MSVT & sp_iDataRow & ND & sp_iDataRow & DVTinh & sp_iDataRow & GiaGoc & sp_iDataRow & NCLaiMays(A(i)) & sp_iDataRow & 1
                            If Not AllRows.Contains(GiaTriSS) Then
                                AllRows.Add(GiaTriSS)
                            End If
                        Next
                    End If
                End If
                'Sắp xếp AllRows
                AllRows.Sort()
                Dim R As String
                For Each R In AllRows
                    ' A(0)..A(5) are code, name, unit, GiaGoc, GiaTB and HSGiaTB, in the order the
                    ' key was built. The prices here are the rounded ones.
                    A = Split(R, sp_iDataRow)
                    MSVT = A(0)
                    GiaGoc = Converts.ToDbl(A(3))
                    GiaTB = Converts.ToDbl(A(4))
                    HSGiaTB = Converts.ToDbl(A(5))
                    ' The converted price is GiaTB × HSGiaTB, e.g. 250000 × 1.2 = 300000.
                    ThanhTien = GiaTB * HSGiaTB
                    If Not AllMSVTs.Contains(MSVT) Then AllMSVTs.Add(MSVT)
                    Select Case _LoaiGia
                        ' Manual entry shows GiaTB itself as the starting value.
                        Case mEnums.CachTinhGiaNCEnum.NhapTay
                            SLCL = GiaTB
                            GiaTri = SLCL
                        ' The direct price is looked up under code|name|unit, and failing that
                        ' under the same key prefixed with "XL". The stored text is
                        ' "price;reference". The price overwrites GiaTB, and when a reference is
                        ' present GiaTri also carries a formula pointing into the 'Tính giá NC'
                        ' sheet, e.g. "320000;F12" gives 320000, sp_iCell, "='Tính giá NC'!F12".
                        ' With no entry GiaTri stays empty.
                        Case mEnums.CachTinhGiaNCEnum.TinhTrucTiep
                            GiaTri = ""
                            Dim SLCL_SL As String
                            Dim GT() As String
                            With MyGD
                                Dim MSVT_DVT_ND As String = MSVT.Trim.ToUpper & sp_iDataRow & A(1) & sp_iDataRow & A(2)
                                If .NC_GiaTrucTieps.ContainsKey(MSVT_DVT_ND) Then
                                    SLCL_SL = .NC_GiaTrucTieps(MSVT_DVT_ND)
                                    GT = Split(SLCL_SL, ";")
                                    SLCL = Converts.ToDbl(GT(0))
                                    GiaTB = SLCL
                                    GiaTri = SLCL
                                    If GT.Length >= 2 Then
                                        GiaTri &= sp_iCell & "='Tính giá NC'!" & GT(1)
                                    End If
                                ElseIf .NC_GiaTrucTieps.ContainsKey("XL" & sp_iDataRow & MSVT_DVT_ND) Then 'Giá xây lắp
                                    SLCL_SL = .NC_GiaTrucTieps("XL" & sp_iDataRow & MSVT_DVT_ND)
                                    GT = Split(SLCL_SL, ";")
                                    SLCL = Converts.ToDbl(GT(0))
                                    GiaTB = SLCL
                                    GiaTri = SLCL
                                    If GT.Length >= 2 Then
                                        GiaTri &= sp_iCell & "='Tính giá NC'!" & GT(1)
                                    End If
                                End If
                            End With
                        ' The value shown is the converted price computed above.
                        Case mEnums.CachTinhGiaNCEnum.NhanHeSo
                            'Giá nhân công quy đổi = Giá TB x Hệ số
                            SLCL = ThanhTien
                            GiaTri = SLCL

                    End Select
                    'Ko lái máy thì dòng thường
                    'Thêm dòng nhân công thường
                    RowArr = NewRowArr("", idxSTT, A(0), A(1), A(2), GiaGoc, GiaTB, HSGiaTB, ThanhTien,
                                       GiaTri, "NC", idx, 0, "", "", GhiChuTLs(R))
                    _Data.Rows.Add(RowArr)
                    idx += 1 : idxSTT += 1

                Next R
                If GiaTri_ThuCong Then
                    'Thêm dòng nhóm NC QD
                    RowArr = NewRowArr("", "", "", AppMain.QuanDoiMode_TenNhomNCQuanDoi, "", "", "", "", "", "", "Nhom", idx, 0, "", "", "")
                    _Data.Rows.Add(RowArr)
                    idx += 1
                    ' Sequence numbers restart at 1 for the "QN" group.
                    idxSTT = 1
                    'Duyệt theo dòng nhân công quân đội
                    For Each R In AllRow_QD
                        A = Split(R, sp_iDataRow)

                        GiaGoc = Converts.ToDbl(A(3))
                        GiaTB = Converts.ToDbl(A(4))
                        HSGiaTB = Converts.ToDbl(A(5))
                        ThanhTien = GiaTB * HSGiaTB

                        ' In this group the direct method does no lookup and shows GiaTB, the same
                        ' as manual entry.
                        Select Case _LoaiGia
                            Case mEnums.CachTinhGiaNCEnum.NhapTay
                                SLCL = GiaTB
                            Case mEnums.CachTinhGiaNCEnum.TinhTrucTiep
                                SLCL = GiaTB
                            Case mEnums.CachTinhGiaNCEnum.NhanHeSo
                                SLCL = ThanhTien
                        End Select

                        'Thêm dòng nhân công quân đội
                        RowArr = NewRowArr("", idxSTT, A(0), A(1), A(2), GiaGoc, GiaTB, HSGiaTB, ThanhTien,
                                           SLCL, "NCQ", idx, 0, "", "", GhiChuTLs(R))
                        _Data.Rows.Add(RowArr)
                        idx += 1 : idxSTT += 1

                    Next R
                End If
            End If
            'Tự động lấy về giá trung bình
            If AppMain.DA.QuyetToans.TuDongLayGiaTBTuCacHMTren_NC Then
                ' Runs after all rows exist, so it sees the full table.
                TuDongLayGiaTBTuCacHMTren()
            End If
            ' Last, once the sheet holds the item's labour: a method button checked here works them out again.
            CheckPPTinhGiaNCANDopts()
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaNC.FillData")
        Finally
            UpdateData(-1)
        End Try
    End Sub
    Public Property Data() As DataTable
        Get
            Return _Data
        End Get
        Set(ByVal value As DataTable)
            ' The setter keeps the table even when it is Nothing, and then returns early.
            _Data = value
            If _Data Is Nothing Then Return
            ' Despite its name, this flag is True when the table already has a primary key.
            Dim KoCoPrimaryKey As Boolean = False
            If _Data.PrimaryKey IsNot Nothing Then
                KoCoPrimaryKey = _Data.PrimaryKey.Length > 0
            End If
            If Not KoCoPrimaryKey Then
                ' RowIndex is made the key when none exists, because the DataRow property depends
                ' on Rows.Find, which needs a primary key.
                _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
            End If
        End Set
    End Property
    ''' <summary>
    ''' Public entry point that passes straight to _SetHeSoNC.
    ''' </summary>
    Public Function SetHeSoNC(ByRef tb As DataTable, ByVal HeSo As Double) As Boolean
        Return _SetHeSoNC(tb, HeSo)
    End Function
    ''' <summary>
    ''' Writes the same HSGiaTB into every row of tb whose MSVT is not blank, leaving other rows
    ''' unchanged. Returns False when tb is Nothing or on a reported exception, and True otherwise.
    ''' </summary>
    Private Function _SetHeSoNC(ByRef tb As DataTable, ByVal HSGiaTB As Double) As Boolean
        Try
            If tb Is Nothing Then Return False
            Dim R() As DataRow = tb.Select
            If R Is Nothing Then Return False
            For i As Integer = 0 To R.Length - 1
                If Converts.ToStr(R(i)("MSVT"), "").Trim <> "" Then
                    R(i)("HSGiaTB") = HSGiaTB
                End If
            Next
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaNC._SetHeSoNC")
            Return False
        End Try
    End Function
#End Region
#Region "Select Cell"

    ''' <summary>
    ''' Converts a pixel point to a grid range. Rows 0–3 return the stored header ranges (row 3 per
    ''' column) so their full extent is selected. Other rows give a 1×1 range whose index is -1 when
    ''' the point falls outside the sheet.
    ''' </summary>
    Private Function GetRange(ByVal p As Point, Optional ByVal Moving As Boolean = False) As WelroVan.Range
        Dim R As New WelroVan.Range(-1, -1, 1, 1)
        R.RowIndex = SheetView.GetRowIndexFromY(p.Y, -1)
        R.ColumnIndex = SheetView.GetColumnIndexFromX(p.X, -1)
        R.Rectangle = SheetView.GetRectangle(R)
        Select Case R.RowIndex
            Case 0 : Return rTieuDeBang
            Case 1 : Return rGhiChu
            Case 2 : Return rDVTinhTien
            Case 3 : Return rTieuDeCot(R.ColumnIndex)
        End Select
        Return R
    End Function
    ''' <summary>
    ''' Returns the smallest range covering both inputs, or the valid one if the other is not. For
    ''' example, (row 5, col 2) and (row 7, col 4) give rows 5–7 and columns 2–4, i.e. a 3×3 range
    ''' at (5, 2).
    ''' </summary>
    Private Function GetRange(ByVal R1 As WelroVan.Range, ByVal R2 As WelroVan.Range) As WelroVan.Range
        If R1.RangeOK = False Then Return R2
        If R2.RangeOK = False Then Return R1
        Dim I1 As Integer = Math.Min(R1.RowIndex, R2.RowIndex)
        Dim I2 As Integer = Math.Max(R1.BottomRowIndex, R2.BottomRowIndex)
        Dim J1 As Integer = Math.Min(R1.ColumnIndex, R2.ColumnIndex)
        Dim J2 As Integer = Math.Max(R1.RightColumnIndex, R2.RightColumnIndex)
        Dim R As New WelroVan.Range(I1, J1, I2 - I1 + 1, J2 - J1 + 1)
        R.Rectangle = SheetView.GetRectangle(R)
        Return R
    End Function
    ''' <summary>
    ''' Negative indices leave the selection unchanged. Passing ReDraw False lets a caller update
    ''' the selection and repaint once itself.
    ''' </summary>
    Public Sub GotoCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer, Optional ByVal ReDraw As Boolean = True)
        Try
            If RowIndex < 0 Then Exit Sub
            If ColumnIndex < 0 Then Exit Sub
            RangeSelected = New WelroVan.Range(RowIndex, ColumnIndex, 1, 1)
            RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)
            If ReDraw Then Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaNC.GotoCell")
        End Try
    End Sub
    ''' <summary>
    ''' Moves RangeSelected one step. It returns False when the move is refused at an edge or finds
    ''' no cell; otherwise it returns True, including when the scroll limit stops the move.
    ''' BeforeRangeSelectionChanged is always raised first.
    ''' </summary>
    Private Function MoveSelection(ByVal Direction As AppMain.DirectionEnum) As Boolean
        RaiseEvent BeforeRangeSelectionChanged()
        If RangeSelected Is Nothing Then
            ' With no usable selection, the first data row (4) at column 1 is selected.
            GotoCell(4, 1)
        ElseIf RangeSelected.RowIndex < 0 Then
            GotoCell(4, 1)
        Else

            ' The selection sits on the last visible row, so moving down must scroll by raising
            ' StartRow instead of stepping off the drawn area.
            If RangeSelected.RowIndex = RowHeights.Length - 1 + StartRow - 5 Then
                Select Case Direction
                    Case AppMain.DirectionEnum.Down
                        ' Scrolling stops once the row is past the data rows, e.g. with 10 rows
                        ' (indices 4–13) it stops from row 15.
                        If RangeSelected.RowIndex - 1 >= RowCount + 4 Then Exit Select
                        StartRow += 1
                        Draw()
                        ' After scrolling, the selection is redrawn and its rectangle recomputed,
                        ' so the probe below uses the shifted position.
                        SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                        RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)
                        ' Each move probes a point 2 pixels beyond the current edge. A result with
                        ' no width means there is no cell there.
                        Dim R As WelroVan.Range = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2))
                        If R.Width <= 0 Then
                            Return False
                        Else
                            RangeSelected = R
                        End If
                    Case AppMain.DirectionEnum.Up
                        RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2))
                    Case AppMain.DirectionEnum.Left
                        If RangeSelected.ColumnIndex = 0 Then Return False
                        RangeSelected = GetRange(New Point(RangeSelected.Left - 2, RangeSelected.Top + 2))
                    Case AppMain.DirectionEnum.Right
                        ' Column 23 is the rightmost column in this branch.
                        If RangeSelected.ColumnIndex = 23 Then Return False
                        Dim R As WelroVan.Range = GetRange(New Point(RangeSelected.Right + 2, RangeSelected.Top + 2))
                        If R.Width <= 0 Then
                            Return False
                        Else
                            RangeSelected = R
                        End If
                End Select
            Else
                Select Case Direction
                    Case AppMain.DirectionEnum.Left
                        Select Case RangeSelected.ColumnIndex
                            Case 0
                                Return False
                        End Select
                        RangeSelected = GetRange(New Point(RangeSelected.Left - 2, RangeSelected.Top + 2))
                    Case AppMain.DirectionEnum.Right
                        Dim R As WelroVan.Range = GetRange(New Point(RangeSelected.Right + 2, RangeSelected.Top + 2))
                        If R.Width <= 0 Then
                            Return False
                        Else
                            RangeSelected = R
                        End If
                    Case AppMain.DirectionEnum.Up
                        ' Moving up from a header row returns the stored header range above it,
                        ' since those ranges do not come from a point probe.
                        Select Case RangeSelected.RowIndex
                            Case 0
                                Return False
                            Case 1
                                RangeSelected = rTieuDeBang
                            Case 2
                                RangeSelected = rGhiChu
                            Case 3
                                RangeSelected = rDVTinhTien
                            Case Else
                                RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Top - 2))
                        End Select
                    Case AppMain.DirectionEnum.Down
                        Select Case RangeSelected.RowIndex
                            Case 0 : RangeSelected = rGhiChu
                            Case 1 : RangeSelected = rDVTinhTien
                            ' Moving down from the unit row lands on the header cell of column 2.
                            Case 2 : RangeSelected = rTieuDeCot(2)
                            Case 3 : RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2))
                            ' This case uses a computed value. Select Case tests cases in order,
                            ' so it only applies when RowHeights.Length - 1 is not one of the
                            ' constants 0–3 above.
                            Case RowHeights.Length - 1
                                If RangeSelected.RowIndex - 1 >= RowCount + 5 Then Exit Select
                                StartRow += 1
                                Draw()
                                SheetView.DrawRangeSelected(Pic_Main, gr, RangeSelected, StartRow, False, True)
                                RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)
                                Dim R As WelroVan.Range = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2))
                                If R.Width <= 0 Then
                                    Return False
                                Else
                                    RangeSelected = R
                                End If
                            Case Else
                                ' A "Group" range moves its probe right by Me(ColIndex_STT) as
                                ' well as the 2-pixel nudge.
                                If RangeSelected.Description = "Group" Then
                                    RangeSelected = GetRange(New Point(RangeSelected.Left + Me(ColIndex_STT) + 2, RangeSelected.Bottom + 2))
                                Else
                                    RangeSelected = GetRange(New Point(RangeSelected.Left + 2, RangeSelected.Bottom + 2))
                                End If
                        End Select
                End Select
            End If
        End If
        ' The change event is raised only for data rows of a non-empty table. It passes text such
        ' as "1R x 1C", the row fetched by its RowIndex (Nothing if absent) and the column.
        If RowCount > 0 AndAlso RangeSelected.RowIndex >= 4 Then RaiseEvent RangeSelectionChanged(RangeSelected.RowCount & "R x " & RangeSelected.ColumnCount & "C", DataRow(RangeSelected.RowIndex), RangeSelected.ColumnIndex)
        Return True
    End Function
#End Region
#Region "Edit Cell"
    Private Sub Pic_Main_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDoubleClick
        Try
            ' Editing starts first, and the edit box is then given the alignment of the selected
            ' cell.
            BeginEdit(False)
            txt_Focus.TextAlign = GetAlignment(RangeSelected.RowIndex, RangeSelected.ColumnIndex)
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaNC.Pic_Main_MouseDoubleClick")
        End Try
    End Sub

#End Region
#Region "Group"
#End Region
End Class
