' Builds and paints a price grid of machines, each taken once from MyGD.CTVT. FillData clears the
' backing DataTable and refills it with three 'TH' rows, one 'CH' header row and one row per
' distinct machine code. Each machine is priced by the method in MyGD.May_CachTinhGiaMay, and each
' computed cell also holds its spreadsheet formula. Every row gets a running RowIndex, which the
' Data setter makes the table's primary key and the painting code uses to place rows.
' Draw_TieuDeBang and Draw_TieuDeCot read the 'TH' and 'CH' rows back, paint them on the given
' Graphics, advance a ByRef top coordinate and register each row header with SheetView.
' DrawHeaders paints the fixed header strips.
Imports MiraLio
Imports MiraLio.WelroVan
Imports RenreDex.Zendaria
Imports BrameNix
Imports ZenriRen
Imports BrameNix.ConstDefinition
Imports RenreDex.Zendaria.EtaData
Imports ElriNia
Imports BrameNix.Converts

Partial Class GridGiaMQT
    Inherits UserControl

    'Grid
    Friend HeaderBackColor As Color
    ''' <summary>
    ''' Fills each column-title cell in Draw_TieuDeCot; HeaderBackColor above is instead wrapped in
    ''' a new brush on each paint.
    ''' </summary>
    Friend ColumnTitleBGBrush As SolidBrush

    ''' <summary>
    ''' Điền dữ liệu vào lưới dựa trên bảng giá vật liệu
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub FillData()
        Try
            ' The parent is resolved when first needed because FillData calls its sibling grids
            ' GridBGCM1 and GridTinhGiaM1 and clears its CanTaoLai_GridGiaM flag.
            If _MyParent Is Nothing Then
                _MyParent = AppMain.MyHMEditor.UMay1
            End If
            '
            Dim MayThuong As Boolean = False
            ' Old rows go first, then MyGD.Mays and AllMSVTs are rebuilt from scratch, so no entry
            ' from an earlier fill survives.
            DataClear()
            '
            MyGD.Mays.Clear()
            '----
            AllMSVTs = New List(Of String)
            '----
            Dim RowNum As Integer = 0
            ' RowNum is the zero-based RowIndex of the next row added and rises by one after every
            ' Rows.Add, so RowIndex values stay unique. RowNum + 1 is the matching 1-based
            ' spreadsheet row used in the formulas below.
            Dim R As Range = New Range(-1, -1, 0, 0)
            ' A stored heading for this grid type, when one exists, replaces txt_TieuDeBang.
            Dim ss As String = TelteTro.mTelteTro.TieuDeBang(Me.GetType.Name, -1)
            If ss <> "" Then
                txt_TieuDeBang = ss
            End If
            '-----------------------------------------
            R = New Range(-1, -1, 0, 0)
            ' 'TH' rows keep text, font and alignment serialized by Range.ToStrX in the STT
            ' column. Draw_TieuDeBang parses them back and enforces the same minimum heights given
            ' here: 26, 20 and 20.
            R.Value = txt_TieuDeBang
            R.Font = mFonts.TieuDeBangFont
            R.Alignment = StringAlignment.Center
            _Data.Rows.Add(NewRowArr("", R.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", RowNum, 26, "", "", ""))
            RowNum += 1
            '
            R = New Range(-1, -1, 0, 0)
            R.Value = txt_GhiChu
            R.Font = mFonts.GhiChuFont
            R.Alignment = StringAlignment.Center
            _Data.Rows.Add(NewRowArr("", R.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", RowNum, 20, "", "", ""))
            RowNum += 1
            '
            R = New Range(-1, -1, 0, 0)
            R.Value = txt_DVTinhTien
            R.Font = mFonts.DVTinhTienFont
            R.Alignment = StringAlignment.Far
            _Data.Rows.Add(NewRowArr("", R.ToStrX, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "TH", RowNum, 20, "", "", ""))
            RowNum += 1
            ' The 'CH' row always lands at RowIndex 3, the index Draw_TieuDeCot registers. Its
            ' argument order State, STT, MSVT … LVL maps to spreadsheet columns A to Q, so GiaTB
            ' is H, HSGiaTB is I, GiaTBxHS is J and BuGia is N in the formulas built later.
            _Data.Rows.Add(NewRowArr(txt_ColHeaders(ColIndex_State), txt_ColHeaders(ColIndex_STT), txt_ColHeaders(ColIndex_MSVT), txt_ColHeaders(ColIndex_MSDM), txt_ColHeaders(ColIndex_TenVT), txt_ColHeaders(ColIndex_DVTinh), txt_ColHeaders(ColIndex_GiaGoc), txt_ColHeaders(ColIndex_GiaTB), txt_ColHeaders(ColIndex_HSGiaTB), _
                                            txt_ColHeaders(ColIndex_GiaTBxHS), _
                                            txt_ColHeaders(ColIndex_BuGiaNG), _
                                            txt_ColHeaders(ColIndex_BuGiaNC), _
                                            txt_ColHeaders(ColIndex_BuGiaNL), _
                                            txt_ColHeaders(ColIndex_BuGia), txt_ColHeaders(ColIndex_GiaHT), txt_ColHeaders(ColIndex_LoaiHP), txt_ColHeaders(ColIndex_LVL), _
                                           "CH", RowNum, 24, "", "", ""))
            RowNum += 1
            ' A locked stage shows only the title and header rows (and the stage's method). The Exit skips the
            ' checkbox and flag updates below, but Finally still refreshes the scroll map.
            If MyGD.isLock Then
                CheckPPTinhGiaMayANDopts()
                Exit Sub
            End If
            ' MyGD.CTVT is rebuilt through TaoCTVT when it is Nothing, has no table or has no
            ' rows.
            If MyGD.CTVT Is Nothing Then
                TaoCTVT()
            ElseIf MyGD.CTVT.Data Is Nothing Then
                TaoCTVT()
            ElseIf MyGD.CTVT.Data.Rows.Count = 0 Then
                TaoCTVT()
            End If
            If MyGD.CTVT.Data.Rows.Count > 0 Then
                'xem co nhom may quan doi khong
                Dim HaveQD As Boolean = False
                Dim HaveAddQuanDoi As Boolean = False
                Dim R1 As DataRow()
                ' In QuanDoiMode a first pass only records whether any machine code starts with
                ' 'Q', so the QuanDoiMode_TenNhomMayThuong group row can precede every machine
                ' row.
                If QuanDoiMode Then
                    R1 = MyGD.CTVT.Data.Select("(LoaiHP='M')AND(VTGroup<>'TT')AND(MSVT LIKE 'Q%')", "")
                    If R1 IsNot Nothing Then
                        HaveQD = R1.Length > 0
                        R1 = Nothing
                    End If
                End If

                ' Machines are rows with LoaiHP 'M' outside VTGroup 'TT', sorted so rows with
                ' equal code, name, unit and prices sit together.
                Dim Rows As DataRow() = MyGD.CTVT.Data.Select("(LoaiHP='M')AND(VTGroup<>'TT')", "MSVT, TenVT, DVTinh, GiaGoc, GiaTB, GiaHT")
                If Rows IsNot Nothing Then
                    If Rows.Length > 0 Then
                        ' MMTT is the displayed sequence number; it restarts at zero where the 'Q'
                        ' group begins.
                        Dim MMTT As Integer = 0
                        Dim TmanMayThuong As String = "Máy khác"
                        Dim DongTL As String = ""
                        ' HSTLDas maps each distinct key S1 to the _Data row created for it, so
                        ' repeated source rows merge into that row instead of being listed twice.
                        Dim HSTLDas As New Hashtable
                        Dim MSVT As String
                        'Gia day du
                        Dim S As Double
                        Dim ctGiaGoc, ctGiaTB As Double
                        Dim BuGia_NG, BuGia_NC, BuGia_NL, BuGia_GiaMay As Double
                        'Thanh tien
                        Dim tt_GiaTB As Double
                        Dim ttNC_Bu As String = ""
                        Dim MyNC_Bu As String = ""
                        Dim MyGiaHopLy As String = ""
                        '-------------
                        Select Case MyGD.May_CachTinhGiaMay
                            Case BrameNix.mEnums.CachTinhGiaMayEnum.TinhTheoBuGia
                                If MyGD.May_BuGias.Count = 0 Then
                                    _MyParent.GridBGCM1.FillData()
                                End If
                            Case BrameNix.mEnums.CachTinhGiaMayEnum.NhanHeSoVaBuGia
                                If MyGD.May_BuGias.Count = 0 Then
                                    _MyParent.GridBGCM1.FillData()
                                End If
                            Case BrameNix.mEnums.CachTinhGiaMayEnum.TinhTrucTiepTuNguyenGia
                                If MyGD.May_GiaTrucTieps.Count = 0 Then
                                    _MyParent.GridTinhGiaM1.FillData()
                                End If
                        End Select
                        If QuanDoiMode Then
                            If HaveQD Then
                                _Data.Rows.Add(NewRowArr("", "", "", "", QuanDoiMode_TenNhomMayThuong, "", 0, 0, 0, 0, 0, 0, 0, 0, 0, "", "", "Nhom", RowNum, 0, "", "", ""))
                                RowNum += 1
                            End If
                        End If
                        For iR As Integer = 0 To Rows.Length - 1
                            Dim R2 As DataRow = Rows(iR)
                            ttNC_Bu = ""
                            MyNC_Bu = ""
                            MyGiaHopLy = ""
                            MSVT = R2.Item("MSVT")
                            ' Rows with an empty code are skipped entirely, numbering included.
                            If MSVT <> "" Then
                                Dim TenVatTu As String = R2.Item("TenVT")
                                Dim DVTinh As String = R2.Item("DVTinh")
                                Dim S1 As String
                                ' ZM999 is not priced here. It only sets the flag and keeps its
                                ' name, so a single row for it is appended after the loop,
                                ' wherever it sorts.
                                If MSVT.ToUpper = "ZM999" Then
                                    MayThuong = True
                                    TmanMayThuong = R2.Item("TenVT")
                                Else
                                    If AllMSVTs.Contains(MSVT) = False Then
                                        AllMSVTs.Add(MSVT)
                                    End If
                                    If QuanDoiMode Then
                                        If HaveAddQuanDoi = False Then
                                            ' The group row QuanDoiMode_TenNhomMayQuanDoi is
                                            ' inserted once, before the first 'Q' code met in sort
                                            ' order, and numbering restarts there.
                                            If MSVT.StartsWith("Q") Then
                                                _Data.Rows.Add(NewRowArr("", "", "", "", QuanDoiMode_TenNhomMayQuanDoi, "", 0, 0, 0, 0, 0, 0, 0, 0, 0, "", "", "Nhom", RowNum, 0, "", "", ""))
                                                RowNum += 1
                                                MMTT = 0
                                                HaveAddQuanDoi = True
                                            End If
                                        End If
                                    End If

                                    ' Dedup key: code, name, unit, GiaGoc and GiaTB joined with
                                    ' '|||'. Source rows that differ only in other fields become
                                    ' one grid row.
                                    S1 = MSVT & "|||" & TenVatTu & "|||" & DVTinh & "|||" & R2.Item("GiaGoc") & "|||" & R2.Item("GiaTB")
                                    If HSTLDas.ContainsKey(S1) = False Then
                                        ' DongTL is the source row's reference, passed as the new
                                        ' row's last value; duplicates append theirs in the Else
                                        ' branch below.
                                        DongTL = R2.Item("DongTL")
                                        MMTT += 1
                                        ctGiaGoc = R2("GiaGoc")
                                        ctGiaTB = R2("GiaTB") 'GIA THUC TE DUOC TINH
                                        Dim HSG As Double = R2("HSGiaTB") 'HE SO GIA 
                                        tt_GiaTB = ctGiaTB * HSG
                                        BuGia_GiaMay = 0 'GIA DUOC BU
                                        BuGia_NG = 0
                                        BuGia_NC = 0
                                        BuGia_NL = 0
                                        ' S becomes the GiaHT price. Each branch also builds the
                                        ' formula stored after sp_iCell in the GiaHT cell, and
                                        ' some fill the J and N formulas. Row numbers are RowNum +
                                        ' 1 because sheet rows are 1-based: for RowNum 4, NhapTay
                                        ' gives '=H5'.
                                        Select Case MyGD.May_CachTinhGiaMay
                                            Case BrameNix.mEnums.CachTinhGiaMayEnum.NhapTay
                                                S = Rows(iR).Item("GiaTB")
                                                MyGiaHopLy = "=H" & RowNum + 1
                                            Case BrameNix.mEnums.CachTinhGiaMayEnum.TinhTheoBuGia 'bu nhung khong nhay
                                                Dim HSBGs As String()
                                                ' May_BuGias values are ';'-separated. Item 0 is the
                                                ' total BuGia, item 1 a cell on the 'Bù giá ca máy'
                                                ' sheet, and items 2 to 4 the NG, NC and NL parts.
                                                ' With no entry all four stay 0 and S equals GiaTB.
                                                If MyGD.May_BuGias.ContainsKey(MSVT & sp_iDataRow & TenVatTu & sp_iDataRow & DVTinh) Then
                                                    HSBGs = Split(MyGD.May_BuGias.Item(MSVT & sp_iDataRow & TenVatTu & sp_iDataRow & DVTinh), ";")
                                                    BuGia_GiaMay = ToDbl(HSBGs(0), 0)
                                                    BuGia_NG = ToDbl(HSBGs(2), 0)
                                                    BuGia_NC = ToDbl(HSBGs(3), 0)
                                                    BuGia_NL = ToDbl(HSBGs(4), 0)
                                                    MyNC_Bu = "='Bù giá ca máy'!" & HSBGs(1)
                                                End If
                                                S = ctGiaTB + BuGia_GiaMay
                                                MyGiaHopLy = "=H" & RowNum + 1 & "+N" & RowNum + 1
                                            Case BrameNix.mEnums.CachTinhGiaMayEnum.TinhTrucTiepTuNguyenGia 'bu nhung khong nhay
                                                BuGia_GiaMay = 0
                                                Dim HSBGs As String()
                                                ' Item 0 is the price and item 1 a cell on the 'Bảng
                                                ' tính giá CM' sheet. With no entry the price is 0
                                                ' and the GiaHT cell carries no formula, since
                                                ' MyGiaHopLy was reset for this row.
                                                If MyGD.May_GiaTrucTieps.ContainsKey(MSVT & sp_iDataRow & TenVatTu & sp_iDataRow & DVTinh) Then
                                                    HSBGs = Split(MyGD.May_GiaTrucTieps.Item(MSVT & sp_iDataRow & TenVatTu & sp_iDataRow & DVTinh), ";")
                                                    S = ToDbl(HSBGs(0), 0)
                                                    MyGiaHopLy = "='Bảng tính giá CM'!" & HSBGs(1)
                                                Else
                                                    S = 0
                                                End If
                                            ' Example: GiaTB 100000 with HSGiaTB 1.2 gives 120000,
                                            ' and both J and O carry '=H*I' for this row.
                                            Case BrameNix.mEnums.CachTinhGiaMayEnum.NhanHeSo  'Bù nhân nhảy
                                                S = tt_GiaTB
                                                ttNC_Bu = "=H" & RowNum + 1 & "*I" & RowNum + 1
                                                MyGiaHopLy = "=H" & RowNum + 1 & "*I" & RowNum + 1
                                            Case BrameNix.mEnums.CachTinhGiaMayEnum.NhanHeSoVaBuGia ' "Bù nhân nhảy"
                                                Dim HSBGs As String()
                                                If MyGD.May_BuGias.ContainsKey(MSVT & sp_iDataRow & TenVatTu & sp_iDataRow & DVTinh) Then
                                                    HSBGs = Split(MyGD.May_BuGias.Item(MSVT & sp_iDataRow & TenVatTu & sp_iDataRow & DVTinh), ";")
                                                    BuGia_GiaMay = ToDbl(HSBGs(0), 0)
                                                    BuGia_NG = ToDbl(HSBGs(2), 0)
                                                    BuGia_NC = ToDbl(HSBGs(3), 0)
                                                    BuGia_NL = ToDbl(HSBGs(4), 0)
                                                    MyNC_Bu = "='Bù giá ca máy'!" & HSBGs(1)
                                                End If
                                                ' Example: GiaTB 100000, HSGiaTB 1.2 and BuGia 5000
                                                ' give 120000 in J and 125000 as S, with O formed as
                                                ' J + N.
                                                S = tt_GiaTB + BuGia_GiaMay
                                                ttNC_Bu = "=H" & RowNum + 1 & "*I" & RowNum + 1
                                                MyGiaHopLy = "=J" & RowNum + 1 & "+N" & RowNum + 1
                                        End Select
                                        '
                                        Dim MyMS As New ElriNia.cHP("", _
                                                                   MSVT, _
                                                                   R2.Item("MSDM"), _
                                                                   R2.Item("TenVT"), _
                                                                   R2.Item("DVTinh"), _
                                                                   0, _
                                                                   ctGiaGoc, _
                                                                   ctGiaTB, _
                                                                   S, _
                                                                   R2.Item("LoaiHP"), _
                                                                   R2.Item("LVL"), "", "", "", "")
                                        MyMS.HSGiaTB = HSG
                                        MyMS.Properties.Item("BuGiaNG", "", True) = BuGia_NG & ";" & RowNum
                                        MyMS.Properties.Item("BuGiaNC", "", True) = BuGia_NC & ";" & RowNum
                                        MyMS.Properties.Item("BuGiaNL", "", True) = BuGia_NL & ";" & RowNum
                                        MyMS.Properties.Item("BuGia", "", True) = BuGia_GiaMay & ";" & RowNum
                                        ' The Mays key is trimmed upper-case code, name, unit and
                                        ' GiaGoc, without the GiaTB used in S1. Of two grid rows
                                        ' differing only in GiaTB, only the first enters Mays.
                                        Dim k As String = MyMS.MSVT.Trim.ToUpper & "<>" & MyMS.TenVT & "<>" & MyMS.DVTinh & "<>" & MyMS.GiaGoc
                                        If MyGD.Mays.ContainsKey(k) = False Then
                                            MyGD.Mays.Add(k, MyMS)
                                        End If
                                        '
                                        _Data.Rows.Add(NewRowArr("", MMTT, MSVT, R2.Item("MSDM"), R2.Item("TenVT"), R2.Item("DVTinh"), ctGiaGoc, ctGiaTB, HSG, tt_GiaTB & sp_iCell & ttNC_Bu, BuGia_NG, BuGia_NC, BuGia_NL, BuGia_GiaMay & sp_iCell & MyNC_Bu, S & sp_iCell & MyGiaHopLy, R2.Item("LoaiHP"), R2.Item("LVL"), "VT", RowNum, 0, R2.Item("LastTime"), R2.Item("MoreInfo"), DongTL))
                                        RowNum += 1
                                        ' Records where the row just added sits, so later
                                        ' duplicates with the same S1 can be merged into it.
                                        HSTLDas.Add(S1, _Data.Rows.Count - 1)
                                    Else
                                        ' A duplicate appends ',' and its own DongTL to
                                        ' TLRowIndexes of the row found through HSTLDas. A cell
                                        ' holding '12' with DongTL '15' becomes '12,15'.
                                        Dim J As Integer = HSTLDas.Item(S1)
                                        DongTL = ToStr(_Data.Rows(J).Item("TLRowIndexes"), "") & ","
                                        DongTL = DongTL & R2.Item("DongTL")
                                        _Data.Rows(J).Item("TLRowIndexes") = DongTL
                                    End If
                                End If
                            End If
                        Next

                        HSTLDas = Nothing
                        ' The ZM999 row comes last, with unit '%', HSGiaTB 1, zero prices, LoaiHP
                        ' 'VL' and LVL 'C'.
                        If MayThuong Then
                            MMTT += 1
                            _Data.Rows.Add(NewRowArr("", MMTT, "ZM999", "", TmanMayThuong, "%", 0, 0, 1, 0, 0, 0, 0, 0, 0, "VL", "C", "VT", RowNum, 0, "", "", ""))
                            RowNum += 1
                        End If
                    End If
                End If
            End If
            ' chk_HienMKhac is enabled only when a ZM999 row was seen; after a locked or failed
            ' fill it keeps its earlier state.
            chk_HienMKhac.Enabled = MayThuong
            ' When the project asks for it, GiaTB values are pulled from the items above, once all
            ' machine rows exist.
            If DA.CongTrinh.TuDongLayGiaTBTuCacHMTren_M Then
                TuDongLayGiaTBTuCacHMTren()
            End If

            ' Reached only on a full, unlocked fill that raised no exception.
            _MyParent.CanTaoLai_GridGiaM = False
            ' Last, once the sheet holds the item's machines: a method button checked here works them out again.
            CheckPPTinhGiaMayANDopts()

        Catch ex As Exception
            mEEr.Report(ex, "GridGiaM.FillData", "", Nothing)
        Finally
            ' Runs on every exit path, including the locked Exit Sub and errors, so the scroll map
            ' matches whatever rows were added.
            RefreshScrollMap()
        End Try
    End Sub
    ''' <summary>
    ''' Assigning a table with no primary key makes RowIndex its key, which needs unique RowIndex
    ''' values. A table that already has a key keeps it, and Nothing is stored without checks.
    ''' </summary>
    Public Property Data() As DataTable
        Get
            Return _Data
        End Get
        Set(ByVal value As DataTable)
            _Data = value
            If _Data IsNot Nothing Then
                Dim DaCoPrimaryKey As Boolean = False
                If _Data.PrimaryKey IsNot Nothing Then
                    DaCoPrimaryKey = _Data.PrimaryKey.Length > 0
                End If
                If DaCoPrimaryKey = False Then
                    _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Column positions in _Data rows. ColIndex_LVL is the last column Draw_TieuDeCot measures and
    ''' paints, and ColIndex_State gives the left end of its border lines.
    ''' </summary>
    Friend ColIndex_State As Integer, _
    ColIndex_LoaiHP, ColIndex_LVL As Integer
    Private _ViewDataRowCount As Integer
    Public Property ViewDataRowCount() As Integer
        Get
            Return _ViewDataRowCount
        End Get
        Set(ByVal value As Integer)
            _ViewDataRowCount = value
        End Set
    End Property
    ''' <summary>
    ''' Paints the top strip across the full picture width and the left strip down its full height
    ''' with one temporary brush. It outlines both and draws the line separating the corner from the
    ''' first row.
    ''' </summary>
    Private Sub DrawHeaders()
        Dim R As New Rectangle(0, 0, PicSize.Width, ColumnHeaderHeight)
        Using HeaderBrush As New SolidBrush(HeaderBackColor)
            gr.FillRectangle(HeaderBrush, R)
            gr.DrawRectangle(HeaderGridPen, R)
            R = New Rectangle(0, 0, RowHeaderWidth, PicSize.Height)
            gr.FillRectangle(HeaderBrush, R)
        End Using
        gr.DrawRectangle(HeaderGridPen, R)
        Dim NextRowTop As Integer = ColumnHeaderHeight
        gr.DrawLine(HeaderGridPen, 1, NextRowTop, RowHeaderWidth - 1, NextRowTop)
    End Sub

    '


    Private Sub Draw_TieuDeBang(ByRef gr As Graphics, ByRef T As Integer)
        ' 'TH' rows are drawn only while one of rows 0 to 2 is in view, or always when
        ' CoDinhTieuDe is set. That mode takes every 'TH' row; otherwise only those from StartRow
        ' down.
        If StartRow <= 2 Or CoDinhTieuDe Then
            Dim h As Integer
            Dim RH As Rectangle
            Dim R3 As Range
            Dim SR3 As String
            '
            Dim RowIndex As Integer
            '
            Dim RectangleWidth As Integer
            '
            Dim Rows As DataRow()
            If CoDinhTieuDe Then
                Rows = _Data.Select("(Nhom='TH')", "RowIndex")
            Else
                Rows = _Data.Select("(RowIndex>=" & StartRow & ")AND(Nhom='TH')", "RowIndex")
            End If
            ' A 'TH' row spans the summed width of all columns, not only visible ones, so long
            ' text wraps over the whole table.
            For Index As Integer = 0 To ColWidths.Length - 1
                RectangleWidth += Me(Index)
            Next
            ' L starts at the row-header edge and moves left by each column scrolled past, so the
            ' text scrolls sideways with the cells.
            Dim L As Integer = RowHeaderWidth
            For iC1 As Integer = 0 To StartColumn - 1
                L = L - Me(iC1)
            Next
            For i As Integer = 0 To Rows.Length - 1
                Dim R2 As DataRow = Rows(i)
                RowIndex = R2("RowIndex")
                h = R2("Height")
                '
                SR3 = R2("STT")
                R3 = New Range(-1, -1, 0, 0)
                R3.FromStr(1, 1, SR3)
                SR3 = R3.Value
                If SR3 <> "" Then
                    ' Height is the wrapped text height at the row width less the 3-pixel inset,
                    ' in a 100-pixel-high layout box, then raised to the row's minimum. An empty
                    ' text keeps the stored Height.
                    h = gr.MeasureString(SR3, R3.Font, New SizeF(RectangleWidth - 3, 100), R3.StringFormat).Height
                    If RowIndex = 0 Then
                        If h < 26 Then
                            h = 26
                        End If
                    ElseIf RowIndex = 1 Then
                        If h < 20 Then
                            h = 20
                        End If
                    ElseIf RowIndex = 2 Then
                        If h < 20 Then
                            h = 20
                        End If
                    End If
                    '
                    RH = New Rectangle(L + 3, T + 1, RectangleWidth - 3, h - 2)
                    gr.DrawString(SR3, R3.Font, Brushes.Black, RH, R3.StringFormat)
                End If
                RH = New Rectangle(L, T, RectangleWidth, h)
                ' The row number is drawn in a box 2 pixels wider than the row header on each
                ' side.
                RH = New Rectangle(-2, T, RowHeaderWidth + 4, h)
                gr.DrawString(CStr(RowIndex + 1), mFonts.HeaderFont, Brushes.Black, RH, mStringFormats.StrFormatBottomCenter)
                ' Tells SheetView where this row's header lies; T then moves down by h, so the
                ' next row starts beneath.
                SheetView.RowAdd(RowIndex, New Rectangle(0, T, RowHeaderWidth, h))
                SheetView.ReDrawRowHeaderCell(gr, RowIndex, T, RowHeaderWidth, h)
                T += h
                gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
            Next
        End If
    End Sub
    Private Sub Draw_TieuDeCot(ByRef gr As Graphics, ByRef T As Integer)
        ' The 'CH' row is drawn only while RowIndex 3 is in view or CoDinhTieuDe is set, and only
        ' the first 'CH' row found is used.
        If StartRow <= 3 Or CoDinhTieuDe Then
            Dim Rows As DataRow()
            If CoDinhTieuDe Then
                Rows = _Data.Select("Nhom='CH'", "RowIndex")
            Else
                Rows = _Data.Select("(RowIndex>=" & StartRow & ")AND(Nhom='CH')", "RowIndex")
            End If
            If Rows IsNot Nothing Then
                If Rows.Length = 0 Then
                Else
                    Dim RH As Rectangle
                    Dim R As New Range(-1, -1, 0, 0)

                    Dim HeaderRow As DataRow = Rows(0)
                    Dim H As Integer = HeaderRow("Height")
                    Dim s As String
                    Dim i As Integer
                    Dim Height As Integer = 0
                    ' The stored Height is replaced by the tallest header text measured at each
                    ' column's width, never below DefaultRowHeight. Columns scrolled off the left
                    ' count too, so scrolling does not change the height.
                    For i = 0 To ColIndex_LVL
                        s = ToStr(HeaderRow(i), "")
                        R.FromStr(1, 1, s)
                        s = R.Value
                        If s <> "" Then
                            H = gr.MeasureString(s, mFonts.TieuDeCotFont, New SizeF(Me(i), 100), mStringFormats.StrFormatMiddleCenter).Height
                            If H > Height Then Height = H
                        End If
                    Next
                    H = Height
                    If H < DefaultRowHeight Then H = DefaultRowHeight

                    '------------------
                    Dim L As Integer = RowHeaderWidth
                    ' Only columns from StartColumn with a positive width are painted, each with
                    ' background, centered text and right border; L advances by each painted
                    ' width.
                    For i = 0 To ColIndex_LVL
                        If i >= StartColumn AndAlso ColWidths(i) > 0 Then
                            s = ToStr(HeaderRow(i), "")
                            R.FromStr(1, 1, s)
                            s = R.Value
                            RH = New Rectangle(L, T + 1, Me(i), H - 1)
                            gr.FillRectangle(ColumnTitleBGBrush, New Rectangle(L + 1, T + 1, Me(i) - 1, H - 1))
                            gr.DrawString(s, mFonts.TieuDeCotFont, Brushes.Black, RH, mStringFormats.StrFormatMiddleCenter)
                            RH = New Rectangle(L, T, Me(i), H)
                            gr.DrawLine(Pens.Black, RH.Right, RH.Top, RH.Right, RH.Bottom)
                            L += RH.Width
                        End If
                    Next
                    ' Always registered as RowIndex 3, the fixed index FillData gives the 'CH'
                    ' row.
                    SheetView.RowAdd(3, New Rectangle(0, T, RowHeaderWidth, H))
                    SheetView.ReDrawRowHeaderCell(gr, 3, T, RowHeaderWidth, H)
                    ' Top and bottom borders run from the State column's left edge to the end of
                    ' the last painted column.
                    gr.DrawLine(Pens.Black, SheetView.ColLeft(ColIndex_State, -1), RH.Top, L, RH.Top)
                    gr.DrawLine(Pens.Black, SheetView.ColLeft(ColIndex_State, -1), RH.Bottom, L, RH.Bottom)
                    '------------------
                    RH = New Rectangle(0, 0, PicSize.Width, ColumnHeaderHeight)
                    Using HeaderBrush As New SolidBrush(HeaderBackColor)
                        gr.FillRectangle(HeaderBrush, RH)
                    End Using
                    gr.DrawRectangle(HeaderGridPen, RH)

                    ' T moves past the header row, so rows drawn after it start beneath it.
                    T += H
                End If
            End If
        End If
    End Sub
End Class
