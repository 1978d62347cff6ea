' The Quảng Ninh sheet's own part of the shared grid (cCuocOtoSheet): its layout of 21 shown columns (txt_ColHeaders:
' State .. Tổng cước = column U), its rows (three title rows "TH" 0-2, the handling-wage row "LU" 3, two column-title
' rows "CH" 4-5, data from row 6) and its rule, as the export exCuocOto_QuangNinh writes it as formulas:
'   A material is its "VT" row (STT > 0) and the rows under it (the legs of its route).
'   Each leg: ThanhTien (M) = HSQuyDoiDonVi of its material (H) x CuLy (K) x GiaCuoc (L).
'   The material: ThanhTien (M) = its legs' ThanhTien; ThanhTienBX (Q) = wage (U of row 3) x TrongLuongTan (N) x
'   (BocLen (O) + DoXuong (P)); TongCuoc (U) = ThanhTien (M) + ĐM hao hụt's Thành tiền (S) + CuocKhac (T).
Imports MiraLio
Imports MiraLio.WelroVan

Namespace CuocOto
    Partial Public Class cCuocOto_QuangNinh

        ''' <summary>This sheet always uses this province's freight rules.</summary>
        Private CachTinhCuocOto As String = "Quảng Ninh"

        Friend ColIndex_NguonHang As Integer = 8
        Friend ColIndex_GiaCuoc As Integer = 11
        Friend ColIndex_ThanhTien As Integer = 12
        Friend ColIndex_TrongLuongTan As Integer = 13
        Friend ColIndex_CuocKhac As Integer = 19

        ''' <summary>The first data row: three title rows, the wage row, two column-title rows.</summary>
        Private Const FirstDataRow As Integer = 6

        ''' <summary>The columns of its layout (the order of txt_ColHeaders, then the grid's bookkeeping columns).</summary>
        Private Shared ReadOnly ColumnNames() As String = {"State", "STT", "MSVT", "TenVT", "DVTinh", "NhomHang", "DVTinhNhomHang", "HSQuyDoiDonVi", _
            "NguonMua", "PhuongTien", "CuLy", "GiaCuoc", "ThanhTien", "TrongLuongTan", "BocLen", "DoXuong", "ThanhTienBX", "DMHaoHut", _
            "TTHaoHut", "CuocKhac", "TongCuoc", "Nhom", "RowStyle", "RowIndex", "Height", "LastTime", "MoreInfo"}

        ''' <summary>Sets the grid's shared ColIndex_* to this layout.</summary>
        Private Sub SetColumns()
            ColIndex_DVTinh = 4
            ColIndex_NhomHang = 5
            ColIndex_DVTinhNhomHang = 6
            ColIndex_HSQuyDoiDonVi = 7
            ColIndex_NguonMua = 8
            ColIndex_PhuongTien = 9
            ColIndex_CuLy = 10
            ColIndex_BocLen = 14
            ColIndex_DoXuong = 15
            ColIndex_ThanhTienBX = 16
            ColIndex_DMHaoHut = 17
            ColIndex_TTHaoHut = 18
            ColIndex_ChiPhiKhac = 19
            ColIndex_TongCuoc = 20
            ColIndex_Nhom = 21
            ColIndex_RowStyle = 22
            ColIndex_RowIndex = 23
            ColIndex_Height = 24
            ColIndex_LastTime = 25
            ColIndex_MoreInfo = 26
        End Sub

        Private Sub MakeNew()
            Try
                SetColumns()
                Init_txt_ColHeaders()
                SLCuocQN = New Hashtable
                RowHeights = New Integer() {26, 20, 28, 20, 20}
                ColWidths = New Integer() {0, 35, 60, 180, 45, 80, 55, 55, 120, 80, 45, 60, 75, 55, 75, 75, 55, 45, 60, 60, 80, 0, 0, 0, 0, 0, 0}
                GridDotPen.DashStyle = Drawing2D.DashStyle.Dot
                SheetView = New MiraLio.cSheetView
                SheetView.RowHeaderWidth = RowHeaderWidth
                SheetView.ColumnHeaderHeight = ColumnHeaderHeight
                SheetView.StartDataRow = 0
                If AppMain.StartUpOK = False Then Exit Sub
                SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
                _Infos = New MiraLio.EtaData.StringHash("")
                _Infos.Add("CotTongCuoc", "U")
                MeLoadOK = True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocOto_QuangNinh.MakeNew", "", Nothing)
            End Try
        End Sub

        ''' <summary>Only "DataTable" snapshots are applied: undo reads DataBefore, redo DataAfter.</summary>
        Private Function FillEtaUnReDoItem(ByVal Item As MiraLio.EtaUnReDo.cEtaUnReDoItem, ByVal IsUndo As Boolean) As Boolean
            If Item.Type <> "DataTable" Then Return False
            Dim tb As DataTable = CType(IIf(IsUndo, Item.DataBefore, Item.DataAfter), DataTable)
            If tb Is Nothing Then Return False
            _Data = MiraLio.EtaDataTable.mDataTable.Clone(tb, "")
            Return True
        End Function

        Private Sub _SetControls(ByVal zpic_Main As System.Windows.Forms.PictureBox, ByVal ztxt_Focus As System.Windows.Forms.TextBox, ByVal zcb_Focus As System.Windows.Forms.ComboBox, ByVal zVScrollBar1 As System.Windows.Forms.VScrollBar, ByVal zHScrollBar1 As System.Windows.Forms.HScrollBar, ByVal zCMS_Main As System.Windows.Forms.ContextMenuStrip, ByVal zpn_ToolBar As System.Windows.Forms.Panel, ByVal zpn_Bottom As System.Windows.Forms.Panel, ByVal zuFormulaBar1 As MiraLio.uFormulaBar)
            Pic_Main = zpic_Main
            txt_Focus = ztxt_Focus
            cb_Focus = zcb_Focus
            VScrollBar1 = zVScrollBar1
            HScrollBar1 = zHScrollBar1
            CMS_Main = zCMS_Main
            pn_ToolBar = zpn_ToolBar
            pn_Bottom = zpn_Bottom
            uFormulaBar1 = zuFormulaBar1
        End Sub

        Private WithEvents cb_CachTinhCuocOto As System.Windows.Forms.ComboBox
        Private WithEvents cmd_SuaBangCuoc As System.Windows.Forms.Button
        Private WithEvents cmd_TaiBangCuoc As System.Windows.Forms.Button

        ''' <summary>The method list of the toolbar, and below the sheet the two ticks its handlers serve.</summary>
        Private Sub _Initialize_ToolBar()
            If pn_ToolBar Is Nothing Then Exit Sub
            For i As Int32 = 0 To mCuocOto.DSCachTinhCuocOto.Length - 1
                If mCuocOto.DSCachTinhCuocOto(i).Contains(CachTinhCuocOto) Then
                    CachTinhCuocOto = mCuocOto.DSCachTinhCuocOto(i)
                    Exit For
                End If
            Next
            mCuocOto.Initialize_Controls_Base(pn_ToolBar, cb_CachTinhCuocOto, cb_DSBangCuoc, cmd_SuaBangCuoc, cmd_TaiBangCuoc, CachTinhCuocOto)
            RefreshDanhMucBangCuoc()
            If pn_Bottom Is Nothing Then Exit Sub
            CoTinhChiPhiBocDo = BrameNix.Converts.ToBool(_Infos.Item("CoTinhChiPhiBocDo", True, True), True)
            chk_AnVTKoTinhCuoc = New System.Windows.Forms.CheckBox With {.Name = "chk_AnVTKoTinhCuoc", .Text = "Ẩn vật tư không tính cước", .AutoSize = True, _
                .Location = New Point(6, 1), .Checked = BrameNix.Converts.ToBool(_Infos.Item("AnVTKoTinhCuoc", False, True), False)}
            pn_Bottom.Controls.Add(chk_AnVTKoTinhCuoc)
            chk_TinhCPBocDo = New System.Windows.Forms.CheckBox With {.Name = "chk_TinhCPBocDo", .Text = "Tính chi phí bốc dỡ", .AutoSize = True, _
                .Location = New Point(chk_AnVTKoTinhCuoc.Right + 6, 1), .Checked = CoTinhChiPhiBocDo}
            pn_Bottom.Controls.Add(chk_TinhCPBocDo)
        End Sub

        Private Sub cb_CachTinhCuocOto_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cb_CachTinhCuocOto.SelectedIndexChanged
            RaiseEvent ToolBar_Item_SelectedIndexChanged(sender, e)
        End Sub

        ''' <summary>
        ''' The rate table chosen on the toolbar (kept in the sheet's Infos as TenBangCuocOto): its vehicles for the legs'
        ''' vehicle cell (InitHinhThucVC) and its goods groups for the materials' group cell (InitNhomHang).
        ''' </summary>
        Private Sub cb_DSBangCuoc_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cb_DSBangCuoc.SelectedIndexChanged
            Try
                If Lock_cb_DSBangCuoc_SelectedIndexChanged OrElse cb_DSBangCuoc.SelectedIndex < 0 Then Exit Sub
                Dim TenBangCuoc As String = CStr(cb_DSBangCuoc.SelectedItem)
                _Infos.Item("TenBangCuocOto", "", True) = TenBangCuoc
                If Not _BangCuoc.Load(BrameNix.ZentaLio.PathData & "CuocVC\" & TenBangCuoc & ".CVC") Then Exit Sub
                InitHinhThucVC()
                InitNhomHang()
                Draw()
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocOto_QuangNinh.cb_DSBangCuoc_SelectedIndexChanged", "", Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' SLCuocQN: the goods groups of the rate table (its goods classes, BacHang), each keyed with the unit its rates
        ''' are per ("tấn": the table's rates are per tonne-km) as cb_Focus_SelectedIndexChanged reads it (group, then
        ''' sp_iDataRow, then unit); the value is the class's factor.
        ''' </summary>
        Friend Sub InitNhomHang()
            SLCuocQN = New Hashtable
            For Each Nhom As String In If(_BangCuoc.BacHang.Keys, New String() {})
                SLCuocQN(Nhom & BrameNix.ConstDefinition.sp_iDataRow & "tấn") = BrameNix.Converts.ToDbl(Split(_BangCuoc.BacHang.Item(Nhom, "", True), BrameNix.ConstDefinition.sp_iCell)(0).Replace(",", "."), 0)
            Next
        End Sub

        Private Sub _Initialize_CMS()
            Try
                mCuocOto.Initialize_CMS_Base(CMS_Main)
                With CMS_Main
                    .Items.Add(New ToolStripMenuItem("Ẩn dòng") With {.Name = "mnu_RowHide"})
                    .Items.Add(New ToolStripMenuItem("Hiện dòng ẩn") With {.Name = "mnu_RowUnHide"})
                    .Items.Add(New ToolStripSeparator)
                    .Items.Add(New ToolStripMenuItem("Phân tích lại toàn bộ bảng cước") With {.Name = "mnu_ReFillData"})
                End With
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocOto_QuangNinh._Initialize_CMS", "", Nothing)
            End Try
        End Sub

        Friend Overrides Sub RaiseRangeSelectionChanged(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal Range As MiraLio.WelroVan.Range)
            RaiseEvent RangeSelectionChanged(RangeDescription, DR, Range)
        End Sub

#Region "Rows"
        Friend Overrides Sub DataClear()
            _Data = New DataTable
            For Each Name As String In ColumnNames
                If Name = "RowIndex" OrElse Name = "Height" Then
                    _Data.Columns.Add(Name, GetType(Int32))
                Else
                    _Data.Columns.Add(Name, GetType(String))
                End If
            Next
            _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
        End Sub

        ''' <summary>A row of its layout: the 21 shown values (as txt_ColHeaders), then Nhom, RowStyle, RowIndex, Height.</summary>
        Friend Overloads Function NewRowArr(ByVal Values() As String, ByVal iNhom As String, ByVal iRowStyle As String, ByVal iRowIndex As Integer, ByVal iHeight As Integer) As Object()
            Dim Arr(ColumnNames.Length - 1) As Object
            For i As Integer = 0 To ColIndex_TongCuoc
                Arr(i) = If(Values IsNot Nothing AndAlso i < Values.Length, Values(i), "")
            Next
            Arr(ColIndex_Nhom) = iNhom
            Arr(ColIndex_RowStyle) = iRowStyle
            Arr(ColIndex_RowIndex) = iRowIndex
            Arr(ColIndex_Height) = iHeight
            Arr(ColIndex_LastTime) = ""
            Arr(ColIndex_MoreInfo) = ""
            Return Arr
        End Function

        ''' <summary>
        ''' Its rows: the titles (0-2), the handling wage (3), the column titles (4-5), then per material of the work item
        ''' its "VT" row and three legs (the export sums the three rows under each material); a material priced before
        ''' keeps its saved rows (LuuLaiVTDaTinhCuoc / FillDataRow_CuocLines).
        ''' </summary>
        Public Overrides Function _FillData() As Boolean
            If Not AppMain.StartUpOK Then Return False
            Try
                LuuLaiVTDaTinhCuoc()
                StartRow = 0
                StartColumn = 0
                DataClear()
                Dim RowIndex As Integer = 0
                Dim Titles() As String = {Me.txt_TieuDeBang, AppMain.BeginCTHeader & AppMain.MyCT.TenCT, AppMain.BeginHMHeader & AppMain.CurentHM.TenHM}
                Dim Fonts() As Font = {MiraLio.mFonts.TieuDeBangFont, MiraLio.mFonts.TenCongTrinhFont, MiraLio.mFonts.TenHMFont}
                For i As Integer = 0 To 2
                    Dim Rng As New WelroVan.Range(-1, -1, 0, 0)
                    Rng.Value = Titles(i)
                    Rng.Font = Fonts(i)
                    Rng.Alignment = StringAlignment.Center
                    _Data.Rows.Add(NewRowArr(New String() {"", Rng.ToStrX}, "TH", "", RowIndex, 0))
                    RowIndex += 1
                Next

                Dim Values(ColIndex_TongCuoc) As String
                Values(ColIndex_CuocKhac) = "Lương nhân công bốc dỡ:"
                Values(ColIndex_TongCuoc) = CStr(LuongNCBocXep)
                _Data.Rows.Add(NewRowArr(Values, "LU", "", RowIndex, 0))
                RowIndex += 1

                Dim sp As String = BrameNix.ConstDefinition.sp_iCell
                Dim Top(ColIndex_TongCuoc) As String, Bottom(ColIndex_TongCuoc) As String
                For C As Integer = 0 To ColIndex_TongCuoc
                    Top(C) = txt_ColHeaders(C)
                    Bottom(C) = "Hide"
                    If C >= ColIndex_NguonHang AndAlso C <= ColIndex_TTHaoHut Then
                        Top(C) = "Hide"
                        Bottom(C) = txt_ColHeaders(C)
                    End If
                Next
                Top(ColIndex_NguonHang) = "Chi phí vận chuyển" & sp & "5"
                Top(ColIndex_TrongLuongTan) = "Chi phí bốc dỡ" & sp & "4"
                Top(ColIndex_DMHaoHut) = "Hao hụt" & sp & "2"
                _Data.Rows.Add(NewRowArr(Top, "CH", "", RowIndex, 0))
                RowIndex += 1
                _Data.Rows.Add(NewRowArr(Bottom, "CH", "", RowIndex, 0))
                RowIndex += 1

                If AppMain.CurentHM.isLock Then Return False
                If AppMain.CurentHM.CTVT Is Nothing OrElse AppMain.CurentHM.CTVT.Data Is Nothing OrElse AppMain.CurentHM.CTVT.Data.Rows.Count = 0 Then AppMain.TaoCTVT()
                Dim PreVTKey As String = ""
                Dim STT As Integer = 1
                For Each VL As DataRow In AppMain.CurentHM.CTVT.Data.Select("(LoaiHP='VL')AND(MSVT<>'ZV999')AND(VTGroup<>'TT')", "MSVT")
                    Dim MSVT As String = BrameNix.Converts.ToStr(VL("MSVT"), ""), TenVT As String = BrameNix.Converts.ToStr(VL("TenVT"), ""), DVT As String = BrameNix.Converts.ToStr(VL("DVTinh"), "")
                    Dim Key As String = MSVT.ToUpper & BrameNix.ConstDefinition.sp_iDataRow & TenVT & BrameNix.ConstDefinition.sp_iDataRow & DVT
                    If Key = PreVTKey Then Continue For
                    PreVTKey = Key
                    If VTDaTinhCuoc.ContainsKey(Key) AndAlso FillDataRow_CuocLines(CStr(VTDaTinhCuoc(Key)), STT, RowIndex, 0) Then
                        STT += 1
                        Continue For
                    End If
                    Dim VT(ColIndex_TongCuoc) As String
                    VT(ColIndex_STT) = CStr(STT)
                    VT(ColIndex_MSVT) = MSVT
                    VT(ColIndex_TenVT) = TenVT
                    VT(ColIndex_DVTinh) = DVT
                    VT(ColIndex_HSQuyDoiDonVi) = "1"
                    _Data.Rows.Add(NewRowArr(VT, "VT", "", RowIndex, 0))
                    RowIndex += 1
                    For Leg As Integer = 1 To 3
                        Dim L(ColIndex_TongCuoc) As String
                        L(ColIndex_MSVT) = MSVT
                        L(ColIndex_TenVT) = TenVT
                        L(ColIndex_DVTinh) = DVT
                        _Data.Rows.Add(NewRowArr(L, "", "", RowIndex, 0))
                        RowIndex += 1
                    Next
                    STT += 1
                Next
                CalcAll()
                Return True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocOto_QuangNinh._FillData", "", Nothing)
                Return False
            Finally
                If _Data IsNot Nothing Then _Data.AcceptChanges()
                RefreshScrollMap()
            End Try
        End Function

        ''' <summary>Its routes are not copied from another work item (no menu offers it).</summary>
        Friend Overrides Function CopyCungDuongTuHMKhac(ByVal iHMIndex As Integer) As Boolean
            Return False
        End Function
#End Region

#Region "Calc"
        Private Function Num(ByVal DR As DataRow, ByVal ColumnIndex As Integer) As Double
            Return BrameNix.Converts.ToDbl(Split(BrameNix.Converts.ToStr(DR(ColumnIndex), ""), BrameNix.ConstDefinition.sp_iCell)(0), 0)
        End Function

        ''' <summary>Works out every material and its legs by the sheet's rule (see the head of this file).</summary>
        Friend Sub Calc()
            CalcAll()
        End Sub

        Friend Overrides Function CalcAll() As Boolean
            If _Data Is Nothing Then Return False
            Try
                Dim Wage As Double = 0
                Dim WageRow As DataRow = _Data.Rows.Find(3)
                If WageRow IsNot Nothing AndAlso CoTinhChiPhiBocDo Then Wage = Num(WageRow, ColIndex_TongCuoc)
                Dim VT As DataRow = Nothing
                Dim Legs As New List(Of DataRow)
                For Each DR As DataRow In _Data.Select("RowIndex>=" & FirstDataRow, "RowIndex")
                    If BrameNix.Converts.ToStr(DR("Nhom"), "") = "VT" Then
                        If VT IsNot Nothing Then CalcVT(VT, Legs, Wage)
                        VT = DR
                        Legs.Clear()
                    ElseIf VT IsNot Nothing Then
                        Legs.Add(DR)
                    End If
                Next
                If VT IsNot Nothing Then CalcVT(VT, Legs, Wage)
                Return True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocOto_QuangNinh.CalcAll", "", Nothing)
                Return False
            Finally
                ' As the other road sheets, the item keeps the sheet (GridData_CuocOto, which File > Save writes) and the
                ' totals go to the material price sheet (VL_CuocOto, "price<>row").
                If AppMain.CurentHM IsNot Nothing Then AppMain.CurentHM.SetGiaCollections(AppMain.CurentHM.VL_CuocOto, _Data, "Nhom='VT'", "MSVT", "TenVT", "DVTinh", "TongCuoc") : LayLaiGridDataHM()
            End Try
        End Function

        Friend Overrides Function CalcRow(ByVal RowIndex As Integer) As Boolean
            Return CalcAll()
        End Function

        Private Sub CalcVT(ByVal VT As DataRow, ByVal Legs As List(Of DataRow), ByVal Wage As Double)
            Dim HS As Double = Num(VT, ColIndex_HSQuyDoiDonVi)
            Dim ThanhTien As Double = 0
            For Each Leg As DataRow In Legs
                Dim TT As Double = HS * Num(Leg, ColIndex_CuLy) * Num(Leg, ColIndex_GiaCuoc)
                Leg(ColIndex_ThanhTien) = TT
                ThanhTien += TT
            Next
            VT(ColIndex_ThanhTien) = ThanhTien
            VT(ColIndex_ThanhTienBX) = Wage * Num(VT, ColIndex_TrongLuongTan) * (Num(VT, ColIndex_BocLen) + Num(VT, ColIndex_DoXuong))
            VT(ColIndex_TongCuoc) = ThanhTien + Num(VT, ColIndex_TTHaoHut) + Num(VT, ColIndex_CuocKhac)
        End Sub
#End Region

#Region "Draw"
        ''' <summary>The handling-wage row (3): its label in Cước khác, its value in Tổng cước; hidden without handling.</summary>
        Friend Overrides Sub Draw_LU(ByRef gr As Graphics, ByRef T As Integer)
            If StartRow > 3 Then Exit Sub
            For Each HD As DataRow In _Data.Select("(RowIndex>=" & StartRow & ")AND(Nhom='LU')", "RowIndex")
                If BrameNix.Converts.ToInt(HD("Height")) < 0 Then Continue For
                If BrameNix.Converts.ToInt(HD("RowIndex")) = 3 AndAlso Not CoTinhChiPhiBocDo Then Continue For
                DrawCells(gr, HD, T, mFonts.CellFont, DefaultRowHeight, FirstDataRow)
            Next
        End Sub

        Friend Overrides Sub Draw_TieuDeCot(ByRef gr As Graphics, ByRef T As Integer)
            If StartRow >= FirstDataRow Then Exit Sub
            For Each HD As DataRow In _Data.Select("(RowIndex>=" & StartRow & ")AND(Nhom='CH')", "RowIndex")
                gr.FillRectangle(ColumnTitleBGBrush, RowHeaderWidth, T, Pic_Main.Width, 2 * DefaultRowHeight)
                DrawCells(gr, HD, T, mFonts.TieuDeCotFont, 2 * DefaultRowHeight, FirstDataRow)
            Next
        End Sub

        Friend Overrides Sub DrawDataRow(ByRef gr As Graphics, ByVal DR As DataRow, ByRef T As Integer)
            If BrameNix.Converts.ToInt(DR("Height")) < 0 Then Exit Sub
            Dim Fnt As Font = mFonts.CellFont
            If BrameNix.Converts.ToStr(DR("Nhom"), "") = "VT" Then Fnt = New Font(Fnt, FontStyle.Bold)
            DrawCells(gr, DR, T, Fnt, DefaultRowHeight, FirstDataRow)
        End Sub
#End Region

#Region "Cells"
        ''' <summary>On a material row its group, unit factor, weight, handling and other costs; on a leg its vehicle, distance and rate.</summary>
        Friend Overrides Function IsReadOnlyCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Boolean
            If RowIndex = 3 Then Return ColumnIndex <> ColIndex_TongCuoc
            If RowIndex < FirstDataRow Then Return True
            Dim DR As DataRow = DataRow(RowIndex)
            If DR Is Nothing Then Return True
            If BrameNix.Converts.ToStr(DR("Nhom"), "") = "VT" Then
                Select Case ColumnIndex
                    Case ColIndex_NhomHang, ColIndex_HSQuyDoiDonVi, ColIndex_TrongLuongTan, ColIndex_BocLen, ColIndex_DoXuong, ColIndex_DMHaoHut, ColIndex_TTHaoHut, ColIndex_CuocKhac
                        Return False
                End Select
                Return True
            End If
            Select Case ColumnIndex
                Case ColIndex_NguonHang, ColIndex_PhuongTien, ColIndex_CuLy, ColIndex_GiaCuoc
                    Return False
            End Select
            Return True
        End Function

        Friend Overrides Function GetAlignment(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As HorizontalAlignment
            Select Case ColumnIndex
                Case ColIndex_TenVT, ColIndex_NguonHang, ColIndex_PhuongTien, ColIndex_NhomHang
                    Return HorizontalAlignment.Left
            End Select
            Return HorizontalAlignment.Right
        End Function

        ''' <summary>Text columns keep the text; the others take a number (a leading "=" is worked out).</summary>
        Friend Overrides Function GetCellValueFromText(ByVal txt As String, ByVal Range As WelroVan.Range) As Object
            If Range Is Nothing Then Return txt
            Select Case Range.ColumnIndex
                Case ColIndex_TenVT, ColIndex_NguonHang, ColIndex_PhuongTien, ColIndex_NhomHang, ColIndex_DVTinh
                    Return txt
            End Select
            If txt.StartsWith("=") Then txt = txt.Substring(1)
            If txt = "" Then Return 0
            Return BrameNix.Converts.FormatedNumberToDbl(txt, 0)
        End Function

        ''' <summary>The goods groups (from SLCuocQN's keys) on a material's group cell; the vehicles on a leg's vehicle cell.</summary>
        Friend Sub InitShowComboBox()
            cb_Focus.Hide()
            If RangeSelected Is Nothing OrElse RangeSelected.RowIndex < FirstDataRow Then Exit Sub
            If RangeSelected.ColumnIndex <> ColIndex_NhomHang AndAlso RangeSelected.ColumnIndex <> ColIndex_PhuongTien Then Exit Sub
            If IsReadOnlyCell(RangeSelected.RowIndex, RangeSelected.ColumnIndex) Then Exit Sub
            Lock_cb_Focus_SelectedIndexChanged = True
            cb_Focus.Items.Clear()
            If RangeSelected.ColumnIndex = ColIndex_NhomHang Then
                For Each K As Object In SLCuocQN.Keys
                    Dim Nhom As String = Split(CStr(K), BrameNix.ConstDefinition.sp_iDataRow)(0)
                    If Not cb_Focus.Items.Contains(Nhom) Then cb_Focus.Items.Add(Nhom)
                Next
            Else
                For Each K As Object In PhuongTiens.Keys
                    cb_Focus.Items.Add(CStr(K))
                Next
            End If
            cb_Focus.Bounds = RangeSelected.Rectangle
            cb_Focus.Text = BrameNix.Converts.ToStr(DataRow(RangeSelected.RowIndex)(RangeSelected.ColumnIndex), "")
            Lock_cb_Focus_SelectedIndexChanged = False
            If cb_Focus.Items.Count > 0 Then cb_Focus.Show()
        End Sub

        ''' <summary>Editing started by F2 keeps Left/Right/Home/End inside the text (txt_Focus_KeyDown reads EditOnF2).</summary>
        Friend Overloads Function BeginEdit(ByVal EmptyCellValue As Boolean, ByVal OnF2 As Boolean) As Boolean
            EditOnF2 = OnF2
            Return BeginEdit(EmptyCellValue)
        End Function

        Friend Sub Bold()
            SetFontStyle(FontStyle.Bold)
        End Sub
        Friend Sub Italic()
            SetFontStyle(FontStyle.Italic)
        End Sub
        Friend Sub Underline()
            SetFontStyle(FontStyle.Underline)
        End Sub

        ''' <summary>Flips one font style of the selected cells (kept in the cell text as a Range, as the titles are).</summary>
        Private Sub SetFontStyle(ByVal Style As FontStyle)
            If RangeSelected Is Nothing OrElse _Data Is Nothing Then Exit Sub
            For r As Integer = RangeSelected.RowIndex To RangeSelected.RowIndex + RangeSelected.RowCount - 1
                Dim DR As DataRow = DataRow(r)
                If DR Is Nothing Then Continue For
                For c As Integer = RangeSelected.ColumnIndex To RangeSelected.ColumnIndex + RangeSelected.ColumnCount - 1
                    If c > ColIndex_TongCuoc Then Exit For
                    Dim rg As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
                    rg.FromStr(1, 1, BrameNix.Converts.ToStr(DR(c), ""))
                    rg.Font = New Font(rg.Font, rg.Font.Style Xor Style)
                    DR(c) = rg.ToStrX
                Next
            Next
        End Sub
#End Region

    End Class
End Namespace
