' Written for the build (the first commit has no cBaseChietTinh): the base of the unit price breakdown tables
' cChietTinhDoc and cChietTinhTheoTHKPHM (the table in use is GridChietTinh.BangChietTinh). It holds the table
' (one row per sheet row, RowIndex = position, cells "value" & sp_iCell & "formula", columns A..P below), the
' item (hmOrgd) with its breakdown settings (cGiaiDoan.ChietTinh_*) and cost coefficients (HeSoCP: the item's
' cost summary template coefficients, "value[Æ...]Ænote"), the rows every table writes alike (coefficient rows,
' machine price adjustment rows, equipment works) and the drawn sheet (MiraLio.cBaseSheet, painted by mSheetDraw).
' Each table writes its own work rows (FillDataRow) or its whole table (_FillData).
Imports System.Windows.Forms
Imports BrameNix
Imports BrameNix.ConstDefinition
Imports BrameNix.mEnums

Public Class cBaseChietTinh
    Inherits MiraLio.cBaseSheet

    ''' <summary>The table's columns (A..P); RowIndex and Height are integers, the rest text.</summary>
    Private Shared ReadOnly ColumnNames() As String = {"State", "STT", "MSCV", "MSVT", "ThanhPhanHP", "DVTinh", "DinhMuc",
        "DonGia", "HeSo", "ThanhTien", "TLRows", "Nhom", "RowIndex", "Height", "Infos", "MoreInfo"}

    ''' <summary>The item broken down (the item in use when the table is made).</summary>
    Friend hmOrgd As cHangMuc
    Public MeLoadOK As Boolean
    Public txt_TieuDeBang As String = "PHÂN TÍCH ĐƠN GIÁ CHI TIẾT"
    Public txt_TieuDeCot() As String
    ''' <summary>Cost coefficients by key (hsCPC, hsTLTTT, hsVAT, hsRVL, hsKVNC, hsBGM, ...): "value[Æ...]Ænote".</summary>
    Public HeSoCP As Hashtable
    ''' <summary>Works already broken down, by GetCVKey: "last row;total;header row".</summary>
    Public DSCVDaChietTinh As Hashtable
    ''' <summary>Header row of the first work of each key.</summary>
    Public CTRowIndexByCVKey As Hashtable
    Protected CurMSCV As String = ""
    Protected CurDongTL As Integer

    Public GiaVTTheo As GiaEnum
    Public CoVL As Boolean = True, CoNC As Boolean = True, CoMay As Boolean = True
    Public TachVLChinhPhu As Boolean = True, CPCTheoNC As Boolean
    Public CoTinhCPLanTrai As Boolean = True, CoTinhCPDBGiaoThong As Boolean
    Public CoPhanTichBuGia As Boolean = True, NhanHeSoTruocBuGia As Boolean, HienChiTietBuGia As Boolean
    Public HienMSVT As Boolean
    Public Round_DinhMuc As Integer = 4, Round_DonGia As Integer = 0, Round_HeSo As Integer = 4

    Public Event RangeSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)

    Public Sub New()
        If AppMain.DA IsNot Nothing Then hmOrgd = AppMain.CurentHM
        If hmOrgd IsNot Nothing Then
            With hmOrgd
                GiaVTTheo = .ChietTinh_GiaVTTheo
                CoVL = .ChietTinh_CoVL : CoNC = .ChietTinh_CoNC : CoMay = .ChietTinh_CoMay
                TachVLChinhPhu = .ChietTinh_TachVLChinhPhu : CPCTheoNC = .ChietTinh_CPCTheoNC
                CoTinhCPLanTrai = .ChietTinh_CoTinhCPLanTrai : CoTinhCPDBGiaoThong = .ChietTinh_CoTinhCPDBGiaoThong
                CoPhanTichBuGia = .ChietTinh_CoPhanTichBuGiaCM : NhanHeSoTruocBuGia = .ChietTinh_NhanHeSoTruocBuGiaCM
                HienChiTietBuGia = .ChietTinh_HienChiTietBuGiaCM : HienMSVT = .ChietTinh_HienMSVT
            End With
        End If
        If AppMain.DA IsNot Nothing AndAlso AppMain.MyCT IsNot Nothing Then
            Round_DinhMuc = AppMain.MyCT.Round_KLDM : Round_DonGia = AppMain.MyCT.Round_DonGia : Round_HeSo = AppMain.MyCT.Round_HeSo
        End If
        Pic_Main = New PictureBox With {.BackColor = Color.White}
        VScrollBar1 = New VScrollBar With {.Minimum = 0, .Maximum = 0}
        HScrollBar1 = New HScrollBar With {.Minimum = 0, .Maximum = 0}
        InitTieuDeCot()
        DataClear()
    End Sub

#Region "Table"
    Public Sub DataClear()
        _Data = New DataTable("ChietTinh")
        For Each c As String In ColumnNames
            _Data.Columns.Add(c, If(c = "RowIndex" OrElse c = "Height", GetType(Integer), GetType(String)))
        Next
        _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
    End Sub

    ''' <summary>The 16 cells of a new row, in the table's column order.</summary>
    Public Function NewRowArr(ByVal ParamArray Values() As Object) As Object()
        Return Values
    End Function

    Public ReadOnly Property LastRowIndex() As Integer
        Get
            Return _LastRowIndex
        End Get
    End Property

    Public Overloads ReadOnly Property Data() As DataTable
        Get
            Return _Data
        End Get
    End Property

    ''' <summary>The row with this RowIndex (Nothing when there is none).</summary>
    Public Overloads ReadOnly Property Data(ByVal RowIndex As Integer) As DataRow
        Get
            Return _DataRow(RowIndex)
        End Get
    End Property

    Default Public Shadows ReadOnly Property Item(ByVal RowIndex As Integer) As DataRow
        Get
            Return _DataRow(RowIndex)
        End Get
    End Property
#End Region

#Region "Columns"
    Private _ColIndex_State As Integer = 0, _ColIndex_STT As Integer = 1, _ColIndex_MSCV As Integer = 2, _ColIndex_MSVT As Integer = 3
    Private _ColIndex_ThanhPhanHP As Integer = 4, _ColIndex_DVTinh As Integer = 5, _ColIndex_DinhMuc As Integer = 6
    Private _ColIndex_DonGia As Integer = 7, _ColIndex_HeSo As Integer = 8, _ColIndex_ThanhTien As Integer = 9

    Public Overridable Property ColIndex_State As Integer
        Get
            Return _ColIndex_State
        End Get
        Set(value As Integer)
            _ColIndex_State = value
        End Set
    End Property
    Public Overridable Property ColIndex_STT As Integer
        Get
            Return _ColIndex_STT
        End Get
        Set(value As Integer)
            _ColIndex_STT = value
        End Set
    End Property
    Public Overridable Property ColIndex_MSCV As Integer
        Get
            Return _ColIndex_MSCV
        End Get
        Set(value As Integer)
            _ColIndex_MSCV = value
        End Set
    End Property
    Public Overridable Property ColIndex_MSVT As Integer
        Get
            Return _ColIndex_MSVT
        End Get
        Set(value As Integer)
            _ColIndex_MSVT = value
        End Set
    End Property
    Public Overridable Property ColIndex_ThanhPhanHP As Integer
        Get
            Return _ColIndex_ThanhPhanHP
        End Get
        Set(value As Integer)
            _ColIndex_ThanhPhanHP = value
        End Set
    End Property
    Public Overridable Property ColIndex_DVTinh As Integer
        Get
            Return _ColIndex_DVTinh
        End Get
        Set(value As Integer)
            _ColIndex_DVTinh = value
        End Set
    End Property
    Public Overridable Property ColIndex_DinhMuc As Integer
        Get
            Return _ColIndex_DinhMuc
        End Get
        Set(value As Integer)
            _ColIndex_DinhMuc = value
        End Set
    End Property
    Public Overridable Property ColIndex_DonGia As Integer
        Get
            Return _ColIndex_DonGia
        End Get
        Set(value As Integer)
            _ColIndex_DonGia = value
        End Set
    End Property
    Public Overridable Property ColIndex_HeSo As Integer
        Get
            Return _ColIndex_HeSo
        End Get
        Set(value As Integer)
            _ColIndex_HeSo = value
        End Set
    End Property
    Public Overridable Property ColIndex_ThanhTien As Integer
        Get
            Return _ColIndex_ThanhTien
        End Get
        Set(value As Integer)
            _ColIndex_ThanhTien = value
        End Set
    End Property

    ''' <summary>Column positions (A..J), titles and widths (the material code column shows with HienMSVT).</summary>
    Public Overridable Sub InitTieuDeCot()
        ColIndex_State = 0 : ColIndex_STT = 1 : ColIndex_MSCV = 2 : ColIndex_MSVT = 3 : ColIndex_ThanhPhanHP = 4
        ColIndex_DVTinh = 5 : ColIndex_DinhMuc = 6 : ColIndex_DonGia = 7 : ColIndex_HeSo = 8 : ColIndex_ThanhTien = 9
        txt_TieuDeCot = New String() {"", "STT", "Mã hiệu", "Mã VT", "Thành phần hao phí", "Đơn vị", "Định mức", "Đơn giá",
                                      "Hệ số", "Thành tiền", "Dòng TL", "", "", "", "", ""}
        ColWidths = New Integer() {0, 40, 80, If(HienMSVT, 70, 0), 280, 50, 70, 90, 50, 100, 0, 0, 0, 0, 0, 0}
    End Sub
#End Region

#Region "Coefficients"
    ''' <summary>The text of a coefficient (its first "Æ" field), "" when HeSoCP lacks it.</summary>
    Private Function HeSoText(ByVal key As String) As String
        If HeSoCP Is Nothing OrElse Not HeSoCP.ContainsKey(key) Then Return ""
        Return Split(Converts.ToStr(HeSoCP(key), ""), "Æ")(0).Trim
    End Function

    ''' <summary>A coefficient's value: "6,5%" gives 0.065, "1,05" gives 1.05; missing gives DefaultValue.</summary>
    Protected Function HeSoValue(ByVal key As String, ByVal DefaultValue As Double) As Double
        Dim s As String = HeSoText(key).Replace(",", ".")
        If s = "" Then Return DefaultValue
        If s.EndsWith("%") Then Return Converts.ToDbl(s.Substring(0, s.Length - 1), 0) / 100
        Return Converts.ToDbl(s, 0)
    End Function

    ''' <summary>A coefficient as the labels show it: its own text, else the value as a percentage.</summary>
    Private Function HeSoFormula(ByVal key As String, ByVal DefaultValue As Double) As String
        Dim s As String = HeSoText(key)
        If s <> "" Then Return s
        Return ToPercentStr(DefaultValue, 255, True)
    End Function

    Public ReadOnly Property hsTTPK As Double
        Get
            Return HeSoValue("hsTTPK", 0)
        End Get
    End Property
    Public ReadOnly Property hsCPC As Double
        Get
            Return HeSoValue("hsCPC", 0)
        End Get
    End Property
    Public ReadOnly Property hsTLTTT As Double
        Get
            Return HeSoValue("hsTLTTT", 0)
        End Get
    End Property
    Public ReadOnly Property hsVAT As Double
        Get
            Return HeSoValue("hsVAT", 0)
        End Get
    End Property
    Public ReadOnly Property hsLTNT As Double
        Get
            Return HeSoValue("hsLTNT", 0)
        End Get
    End Property
    Public ReadOnly Property hsDBGT As Double
        Get
            Return HeSoValue("hsDBGT", 0)
        End Get
    End Property
    Public ReadOnly Property hsRVL As Double
        Get
            Return HeSoValue("hsRVL", 1)
        End Get
    End Property
    Public ReadOnly Property hsRNC As Double
        Get
            Return HeSoValue("hsRNC", 1)
        End Get
    End Property
    Public ReadOnly Property hsRM As Double
        Get
            Return HeSoValue("hsRM", 1)
        End Get
    End Property
    Public ReadOnly Property hsKVNC As Double
        Get
            Return HeSoValue("hsKVNC", 1)
        End Get
    End Property
    Public ReadOnly Property hsKVM As Double
        Get
            Return HeSoValue("hsKVM", 1)
        End Get
    End Property
    Public ReadOnly Property hsBGNC As Double
        Get
            Return HeSoValue("hsBGNC", 1)
        End Get
    End Property
    Public ReadOnly Property hsBGM As Double
        Get
            Return HeSoValue("hsBGM", 1)
        End Get
    End Property
    Protected ReadOnly Property hsFormula_CPC As String
        Get
            Return HeSoFormula("hsCPC", hsCPC)
        End Get
    End Property
    Protected ReadOnly Property hsFormula_TLTTT As String
        Get
            Return HeSoFormula("hsTLTTT", hsTLTTT)
        End Get
    End Property
    Protected ReadOnly Property hsFormula_VAT As String
        Get
            Return HeSoFormula("hsVAT", hsVAT)
        End Get
    End Property
    Protected ReadOnly Property hsFormula_DBGT As String
        Get
            Return HeSoFormula("hsDBGT", hsDBGT)
        End Get
    End Property

    ''' <summary>
    ''' Writes a group's coefficient rows at RowIndex: one row per coefficient other than 1, in the order price
    ''' adjustment (hsBG), own (hsR), regional allowance (hsKV), grouped as "HSCP:hs" + kind + LoaiHP (VLP counts as
    ''' VL). The coefficient stands in G and each row's J is the amount so far times it: the first row multiplies
    ''' FormulaTT (the group's amount), each next row the J above, so the last row holds the group's total.
    ''' ThanhTien is multiplied alike and Formula becomes the last row's reference; RowIndex moves past the rows.
    ''' </summary>
    Protected Sub Write_HesoVT(ByVal hsBuGia As Double, ByVal hsRieng As Double, ByVal hsPhuCap As Double,
                               ByRef ThanhTien As Double, ByRef Formula As String, ByVal FormulaTT As String,
                               ByRef RowIndex As Integer, ByVal LoaiHP As String, ByVal Bullets As String)
        Dim Loai As String = If(LoaiHP.ToUpper.StartsWith("VL"), "VL", LoaiHP)
        Dim Kinds() As String = {"BG", "R", "KV"}
        Dim HeSos() As Double = {hsBuGia, hsRieng, hsPhuCap}
        Dim Names() As String = {"Hệ số bù giá", "Hệ số riêng", "Hệ số phụ cấp khu vực"}
        Dim Prev As String = FormulaTT
        If Prev.StartsWith("=") Then Prev = Prev.Substring(1)
        For k As Integer = 0 To 2
            If HeSos(k) = 1 Then Continue For
            Dim Key As String = "hs" & Kinds(k) & Loai
            Dim Note() As String = Split(Converts.ToStr(If(HeSoCP IsNot Nothing AndAlso HeSoCP.ContainsKey(Key), HeSoCP(Key), ""), ""), "Æ")
            Dim Ten As String = If(Note.Length > 1, Note(Note.Length - 1), Names(k))
            ThanhTien *= HeSos(k)
            Dim f As String = "=(" & Prev & ")*G" & (RowIndex + 1)
            _Data.Rows.Add(NewRowArr("", "", "", "", Bullets & Ten, "", HeSos(k), "", "", ThanhTien & sp_iCell & f, "",
                                     "HSCP:" & Key, RowIndex, 0, "", ""))
            Prev = "J" & (RowIndex + 1)
            RowIndex += 1
        Next
        Formula = "=" & Prev
    End Sub

    ''' <summary>
    ''' Writes the machine price adjustment rows of a machine group (LoaiHP "M", with CoPhanTichBuGia) for the
    ''' adjustments the item has on (May_CoBuNguyenGia / May_CoBuGiaNC / May_CoBuGiaNL): with one on, one row
    ''' "NhomBuGia1" holding it; with more, a row "NhomBuGia" summing the detail rows "BuGia" under it. Amounts are
    ''' the adjustments times HeSo; their formulas come as "+..." fragments. TongTien gains the total, RowIndex moves
    ''' past the rows; nothing is written when the total is 0.
    ''' </summary>
    Protected Overridable Sub Write_BuGiaCM(ByVal LoaiHP As String, ByVal Bullets As String, ByVal Bullets2 As String,
                                            ByRef RowIndex As Integer, ByRef TongTien As Double,
                                            ByVal BuGiaNG As Double, ByVal BuGiaNC As Double, ByVal BuGiaNL As Double,
                                            ByVal Formula_BuGiaNG As String, ByVal Formula_BuGiaNC As String, ByVal Formula_BuGiaNL As String,
                                            ByVal HeSo As Double)
        If LoaiHP <> "M" OrElse Not CoPhanTichBuGia OrElse hmOrgd Is Nothing Then Exit Sub
        Dim Ons() As Boolean = {hmOrgd.May_CoBuNguyenGia, hmOrgd.May_CoBuGiaNC, hmOrgd.May_CoBuGiaNL}
        Dim Values() As Double = {BuGiaNG * HeSo, BuGiaNC * HeSo, BuGiaNL * HeSo}
        Dim Formulas() As String = {Formula_BuGiaNG, Formula_BuGiaNC, Formula_BuGiaNL}
        Dim Names() As String = {"Bù chênh lệch nguyên giá", "Bù giá nhân công lái máy", "Bù giá nhiên liệu"}
        Dim n As Integer = 0, Total As Double = 0
        For k As Integer = 0 To 2
            If Ons(k) Then n += 1 : Total += Values(k)
            If Formulas(k) Is Nothing Then Formulas(k) = ""
            If Formulas(k).StartsWith("+") Then Formulas(k) = "=" & Formulas(k).Substring(1)
        Next
        If n = 0 OrElse Total = 0 Then Exit Sub
        If n > 1 Then
            _Data.Rows.Add(NewRowArr("", "", "", "", Bullets & "Bù giá ca máy", "", "", "", "",
                                     Total & sp_iCell & "=SUM(J" & (RowIndex + 2) & ":J" & (RowIndex + 1 + n) & ")", "",
                                     "NhomBuGia", RowIndex, 0, "", ""))
            RowIndex += 1
        End If
        For k As Integer = 0 To 2
            If Not Ons(k) Then Continue For
            _Data.Rows.Add(NewRowArr("", "", "", "", If(n > 1, Bullets2, Bullets) & Names(k), "", "", "", "",
                                     Values(k) & sp_iCell & Formulas(k), "", If(n > 1, "BuGia", "NhomBuGia1"), RowIndex, 0, "", ""))
            RowIndex += 1
        Next
        TongTien += Total
    End Sub
#End Region

#Region "Filling"
    ''' <summary>Builds the table; False when the table is not loaded yet (MeLoadOK) or the build fails.</summary>
    Public Function FillData() As Boolean
        If Not MeLoadOK Then Return False
        Return _FillData()
    End Function

    ''' <summary>
    ''' The table of the item's works: the title rows ("TH"), the column titles ("CH"), then every work of the
    ''' quantities (FillDataRow, in RowIndex order; group rows "Ñ" and empty codes left out).
    ''' </summary>
    Protected Overridable Function _FillData() As Boolean
        If hmOrgd Is Nothing OrElse hmOrgd.TLData Is Nothing Then Return False
        Try
            If HeSoCP Is Nothing AndAlso hmOrgd.MauTHKPHM(True) IsNot Nothing Then HeSoCP = hmOrgd.MauTHKPHM(True).HeSo
            DSCVDaChietTinh = New Hashtable
            CTRowIndexByCVKey = New Hashtable
            DataClear()
            Dim Titles() As String = {txt_TieuDeBang, If(AppMain.DA IsNot Nothing AndAlso AppMain.MyCT IsNot Nothing, AppMain.BeginCTHeader & AppMain.MyCT.TenCT, ""),
                                      AppMain.BeginHMHeader & hmOrgd.TenHM, ""}
            For i As Integer = 0 To Titles.Length - 1
                _Data.Rows.Add(NewRowArr("", Titles(i), "", "", "", "", "", "", "", "", "", "TH", i, If(i = 0, 26, 20), "", ""))
            Next
            Dim h() As String = txt_TieuDeCot
            _Data.Rows.Add(NewRowArr(h(ColIndex_State), h(ColIndex_STT), h(ColIndex_MSCV), h(ColIndex_MSVT), h(ColIndex_ThanhPhanHP),
                                     h(ColIndex_DVTinh), h(ColIndex_DinhMuc), h(ColIndex_DonGia), h(ColIndex_HeSo), h(ColIndex_ThanhTien),
                                     h(10), "CH", Titles.Length, 24, "", ""))
            Dim iSTT As Integer = 1
            For Each DR As DataRow In hmOrgd.TLData.Data.Select("(MSCV<>'')AND(MSCV<>'Ñ')", "RowIndex")
                FillDataRow(DR, iSTT)
            Next
            Return True
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cBaseChietTinh._FillData", "", Nothing)
            Return False
        Finally
            _Data.AcceptChanges()
            RefreshScrollMap()
        End Try
    End Function

    ''' <summary>Writes the rows of one work of the quantities; each table writes its own.</summary>
    Protected Overridable Function FillDataRow(ByVal DR As DataRow, ByRef iSTT As Integer) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' An equipment work (code "@"): its header row and a total row at its unit price (the sum of the row's unit
    ''' prices DGVL, DGVLp, DGNC, DGM), linked to the quantities sheet; DGChietTinh gets "last row;total;header row".
    ''' </summary>
    Protected Function FillDataRow_ThietBi(ByVal DR As DataRow, ByRef iSTT As Integer) As Boolean
        Try
            Dim iRowT As Integer = CInt(DR("RowIndex"))
            Dim h As Integer = LastRowIndex + 1
            Dim r As DataRow = _Data.Rows.Add(NewRowArr("", iSTT, DR("MSCV"), "", DR("TenCV") & sp_iCell & "='Tiên lượng'!D" & (iRowT + 1),
                                                         DR("DVTinh") & sp_iCell & "='Tiên lượng'!E" & (iRowT + 1), "", "", "", "",
                                                         iRowT, "CV", h, 0, "", ""))
            iSTT += 1
            Dim DG As Double = 0
            For Each c As String In New String() {"DGVL", "DGVLp", "DGNC", "DGM"}
                DG += MiraLio.Checks.GetCellDouble(DR(c), 0)
            Next
            _Data.Rows.Add(NewRowArr("", "", "", "", "TỔNG CỘNG", "Gxd", "", "", "", DG & sp_iCell & "=J" & (h + 1), "",
                                     "TongCP", h + 1, 0, "", ""))
            r("ThanhTien") = DG
            DR("DGChietTinh") = (h + 1) & ";" & DG & ";" & h
            Return True
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cBaseChietTinh.FillDataRow_ThietBi", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>Whether works of one code and content but other names count as different (default DefaultValue).</summary>
    Protected Function GopCV_CVKey_HasTenCV(ByVal DefaultValue As Boolean) As Boolean
        Return Converts.ToBool(hmOrgd.getProperties.Item("GopCV_CVKey_HasTenCV", "", False), DefaultValue)
    End Function

    ''' <summary>The key under which like works share one breakdown: code, (name,) unit, unit prices, coefficients, components.</summary>
    Protected Function GetCVKey(ByVal DR As DataRow, ByVal HasTenCV As Boolean) As String
        Dim s As New System.Text.StringBuilder
        For Each c As String In New String() {"MSCV", "TenCV", "DVTinh", "DGVL", "DGVLp", "DGNC", "DGM", "HSVL", "HSNC", "HSM", "VTs"}
            If c = "TenCV" AndAlso Not HasTenCV Then Continue For
            s.Append(Converts.ToStr(DR(c), "")).Append(sp_iCell)
        Next
        Return s.ToString
    End Function
#End Region

#Region "Sheet"
    Public Sub RefreshScrollMap()
        If _Data Is Nothing Then Exit Sub
        SheetView.MakeVScrollMap(_Data.Select("Height>=0", "RowIndex"))
        If ColWidths IsNot Nothing Then SheetView.MakeHScrollMap(ColWidths)
        VScrollBar1.Maximum = Math.Max(0, SheetView.VScrollMapLength - 1)
        HScrollBar1.Maximum = Math.Max(0, SheetView.HScrollMapLength - 1)
    End Sub

    Public Sub Draw()
        mSheetDraw.DrawTable(Pic_Main, gr, SheetView, _Data, ColWidths, Nothing, RowHeaderWidth, ColumnHeaderHeight,
                             DefaultRowHeight, StartRow, StartColumn, ColIndex_ThanhTien)
    End Sub

    Public Sub RaiseRangeSelectionChanged()
        RaiseEvent RangeSelectionChanged(Me, EventArgs.Empty)
    End Sub

    Public Function GetRectangle(ByVal Range As MiraLio.WelroVan.Range) As Rectangle
        Return SheetView.GetRectangle(Range)
    End Function

    Private Sub Pic_Main_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Pic_Main.Resize
        Draw()
    End Sub

    ''' <summary>The scroll bars move the first row shown (by the scroll map: hidden rows are skipped) and column.</summary>
    Private Sub ScrollBars_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles VScrollBar1.ValueChanged, HScrollBar1.ValueChanged
        If SheetView.VScrollMapLength > 0 Then StartRow = SheetView.VScrollMap(Math.Min(VScrollBar1.Value, SheetView.VScrollMapLength - 1))
        If SheetView.HScrollMapLength > 0 Then StartColumn = SheetView.HScrollMap(Math.Min(HScrollBar1.Value, SheetView.HScrollMapLength - 1))
        Draw()
    End Sub
#End Region

End Class
