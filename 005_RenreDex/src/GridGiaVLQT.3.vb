' Builds the material price table behind this grid control. _FillData clears _Data and MyGD's
' material lists, then writes four fixed rows (title, note, unit line, column headers). It then
' adds one row per distinct material from MyGD.CTVT.Data, pricing each row by the mode in
' MyGD.VL_CachTinhGiaVL. Freight amounts come either from text stored with the source row
' (NhapTay) or from hashtables held by _MyParent, matched by material key and written as
' cross-sheet formulas placed after a number and sp_iCell. The Finally block refreshes the view,
' stores the table as text in MyGD.DataStr_GiaVL and clears NeedReFillData, which FillDataIfNeed
' checks before calling FillData; ResetSTT renumbers the material rows afterwards.
Imports System.Drawing
Imports MiraLio
Imports BrameNix
Imports BrameNix.ConstDefinition
Imports EtaImport
Imports VB = Microsoft.VisualBasic
Imports RenreDex.Zendaria.TelteTro
Imports System.Windows.Forms

Partial Public Class GridGiaVLQT
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' _FillData checks this guard first. While it is False the fill returns False before its Try
    ''' block, so none of the Finally steps run and NeedReFillData keeps its value.
    ''' </summary>
    Friend MeLoadOK As Boolean

    ''' <summary>
    ''' Holds the distinct upper-cased MSVT codes met during the last fill, in the query's sort
    ''' order. It is rebuilt from empty on each fill that gets past MeLoadOK, and ZV999 is never
    ''' added.
    ''' </summary>
    Private AllMSVTs As List(Of String)
    ''' <summary>
    ''' FillDataIfNeed acts only when this is True. The Finally block of _FillData sets it back to
    ''' False whether the fill succeeded, failed or stopped on a locked MyGD.
    ''' </summary>
    Friend NeedReFillData As Boolean

    ''' <summary>
    ''' Column positions used to build the header row: _FillData passes ColHeadersText at each of
    ''' these 24 indexes, in this order, as the column arguments of NewRowArr. ResetSTT writes its
    ''' numbers through ColIndex_STT.
    ''' </summary>
    Friend ColIndex_State As Integer
    Friend ColIndex_STT As Integer
    Friend ColIndex_MSVT As Integer
    Friend ColIndex_MSDM As Integer
    Friend ColIndex_TenVT As Integer
    Friend ColIndex_DVTinh As Integer
    Friend ColIndex_GiaGoc As Integer
    Friend ColIndex_HSGiaGoc As Integer
    Friend ColIndex_GiaGocxHS As Integer
    Friend ColIndex_GiaTB As Integer
    Friend ColIndex_HSGiaTB As Integer
    Friend ColIndex_GiaTBxHS As Integer
    Friend ColIndex_CuocOto As Integer
    Friend ColIndex_CuocDuongSong As Integer
    Friend ColIndex_CuocThoSo As Integer
    Friend ColIndex_CuocSucNguoi As Integer
    Friend ColIndex_CuocVCNoiBo As Integer
    Friend ColIndex_CuocTemp1 As Integer
    Friend ColIndex_CuocTemp2 As Integer
    Friend ColIndex_CuocKhac As Integer
    Friend ColIndex_TongCuocVC As Integer
    Friend ColIndex_GiaHT As Integer
    Friend ColIndex_LoaiHP As Integer
    Friend ColIndex_LVL As Integer

    ''' <summary>
    ''' Text of the first row. A non-empty title from mTelteTro.TieuDeBang, looked up by this
    ''' control's type name, replaces it on each fill; otherwise the current value stays.
    ''' </summary>
    Friend txt_TieuDeBang As String

    ''' <summary>
    ''' Passed to AnHienVLKoTinhCuoc in the Finally block of each fill that gets past the MeLoadOK
    ''' guard; this code only reads it.
    ''' </summary>
    Private AnVLKoTinhCuoc As Boolean

    ''' <summary>
    ''' Rebuilds _Data from scratch and returns True on success. It returns False when MeLoadOK is
    ''' unset, when MyGD is locked (after the four fixed rows are written) or when an exception is
    ''' reported. Each row carries a tag (TH for banner rows, CH for the header, VL for materials,
    ''' VT for the ZV999 row), its RowIndex and a height, so material rows start at RowIndex 4.
    ''' </summary>
    Private Function _FillData() As Boolean
        If MeLoadOK = False Then Return False
        Try
            ' _MyParent is taken from the editor only when it is not already set. It must be
            ' non-null from here on, because CotTongCuocOto and CotTongCuocTC are read from it
            ' without a check once there are materials.
            If _MyParent Is Nothing Then
                _MyParent = AppMain.MyHMEditor.UVatLieu1
            End If
            Me.CheckPPTinhGiaVLANDopts()

            Dim HasZV999 As Boolean = False
            ' Everything from the previous fill is dropped first: the table rows, the code list,
            ' MyGD.VatLieus and the row map. The map is a new Hashtable assigned to
            ' MyGD.GiaVL_RowMaps.
            Me.DataClear()
            AllMSVTs = New List(Of String)
            With MyGD
                .VatLieus.Clear()
                .GiaVL_RowMaps = New Hashtable
                ' RowMaps links each material key (VTKey below) to the index of its row in _Data.
                ' It is the same object as MyGD.GiaVL_RowMaps, so every entry added here lands
                ' there too.
                Dim RowMaps As Hashtable = .GiaVL_RowMaps
                ' RowIndex counts rows as they are added and is stored in each row. Indexes 0 to 3
                ' are the fixed rows, which is why ResetSTT's RowIndex>=4 filter picks out the
                ' material rows.
                Dim RowIndex As Integer = 0
                Dim _TieuDeBang As String = mTelteTro.TieuDeBang(Me.GetType.Name)
                If _TieuDeBang <> "" Then txt_TieuDeBang = _TieuDeBang

                ' Each banner row puts all its text in the second column argument. The Range
                ' carries value, font and alignment, and ToStrX turns it into the string placed
                ' there. The trailing TH, RowIndex and 26 are the row tag, index and height.
                Dim Rng = New MiraLio.WelroVan.Range(-1, -1, 0, 0)
                Rng.Value = txt_TieuDeBang
                Rng.Font = MiraLio.mFonts.TieuDeBangFont
                Rng.Alignment = StringAlignment.Center
                _Data.Rows.Add(Me.NewRowArr("", Rng.ToStrX, _
                              "", "", "", "", "", _
                              "", "", "", "", "", "", _
                              "", "", "", "", "", _
                              "", "", "", "", "", "", _
                              "TH", RowIndex, 26))
                RowIndex += 1

                ' The note row has the same layout as the title, but uses txt_GhiChu, the note
                ' font and height 20.
                Rng = New MiraLio.WelroVan.Range(-1, -1, 0, 0)
                Rng.Value = txt_GhiChu
                Rng.Font = MiraLio.mFonts.GhiChuFont
                Rng.Alignment = StringAlignment.Center
                _Data.Rows.Add(Me.NewRowArr("", Rng.ToStrX, _
                              "", "", "", "", "", _
                              "", "", "", "", "", "", _
                              "", "", "", "", "", _
                              "", "", "", "", "", "", _
                              "TH", RowIndex, 20))
                RowIndex += 1

                'dòng đơn vị tính: đồng
                Rng = New MiraLio.WelroVan.Range(-1, -1, 0, 0)
                Rng.Value = "Đơn vị tính: đồng"
                ' A new italic Font at the default name and size is built on each fill for the
                ' unit line, which StringAlignment.Far right-aligns.
                Rng.Font = New Font(DefaultFontName, DefaultFontSize, FontStyle.Italic, GraphicsUnit.Point)
                Rng.Alignment = StringAlignment.Far
                _Data.Rows.Add(Me.NewRowArr("", Rng.ToStrX, _
                              "", "", "", "", "", _
                              "", "", "", "", "", "", _
                              "", "", "", "", "", _
                              "", "", "", "", "", "", _
                              "TH", RowIndex, 20))
                RowIndex += 1

                'dòng tiêu đề cột
                _Data.Rows.Add(Me.NewRowArr(ColHeadersText(ColIndex_State), ColHeadersText(ColIndex_STT), _
                              ColHeadersText(ColIndex_MSVT), ColHeadersText(ColIndex_MSDM), ColHeadersText(ColIndex_TenVT), ColHeadersText(ColIndex_DVTinh), _
                              ColHeadersText(ColIndex_GiaGoc), ColHeadersText(ColIndex_HSGiaGoc), ColHeadersText(ColIndex_GiaGocxHS), ColHeadersText(ColIndex_GiaTB), ColHeadersText(ColIndex_HSGiaTB), ColHeadersText(ColIndex_GiaTBxHS), _
                              ColHeadersText(ColIndex_CuocOto), ColHeadersText(ColIndex_CuocDuongSong), ColHeadersText(ColIndex_CuocThoSo), ColHeadersText(ColIndex_CuocSucNguoi), _
                              ColHeadersText(ColIndex_CuocVCNoiBo), ColHeadersText(ColIndex_CuocTemp1), ColHeadersText(ColIndex_CuocTemp2), ColHeadersText(ColIndex_CuocKhac), _
                              ColHeadersText(ColIndex_TongCuocVC), ColHeadersText(ColIndex_GiaHT), ColHeadersText(ColIndex_LoaiHP), ColHeadersText(ColIndex_LVL), _
                              "CH", RowIndex, 24, "", "Ghi chú"))
                ' The header row is tagged CH with height 24 and carries Ghi chú as extra trailing
                ' text. It has RowIndex 3, the last fixed row.
                RowIndex += 1

                ' A locked MyGD stops here with only the four fixed rows. The Finally block still
                ' runs, so that short table is what gets stored in DataStr_GiaVL, and
                ' NeedReFillData is cleared.
                If .isLock Then Return False
                ' With no source rows the table keeps just its fixed rows and the chk_HienVLKhac
                ' checkbox is disabled below.
                If .CTVT.Data.Rows.Count > 0 Then
                    Dim Sort_Str As String
                    ' SapXepTheoTenVT picks whether name or code leads the sort. That order
                    ' decides STT numbering, which of several rows sharing a key opens the table
                    ' row, and which ZV999 name is used.
                    If SapXepTheoTenVT Then
                        Sort_Str = "TenVT, MSVT, DVTinh, GiaGoc, GiaTB"
                    Else
                        Sort_Str = "MSVT, TenVT, DVTinh, GiaGoc, GiaTB"
                    End If
                    ' Only source rows whose LoaiHP is VL or V and whose VTGroup is not TT are
                    ' taken as materials.
                    Dim aRs = .CTVT.Data.Select("((LoaiHP='VL')OR(LoaiHP='V'))AND(VTGroup<>'TT')", Sort_Str)
                    If aRs Is Nothing = False AndAlso aRs.Length > 0 Then
                        Dim VTKey As String, VTKey5 As String
                        Dim s() As String
                        Dim iVT = 0
                        ' Name for the single ZV999 row. Each ZV999 source row overwrites it, so
                        ' the last one in sort order supplies the name.
                        Dim tenVT_ZV999_KHAC = "Vật liệu khác"
                        Dim TLRowIndex As String = ""
                        ' TLString wraps the text in ordinal column 26 of the source row; under
                        ' NhapTay the freight amounts are read from it by key.
                        Dim TLString As MiraLio.EtaData.StringHash
                        Dim iRow As Integer
                        Dim GiaGoc As Double
                        Dim GiaTB As Double, GiaHT As Double, GiaBQ As Double
                        Dim HS_TT As Double, HS_BQ As Double
                        Dim GiaGocxHS As Double, GiaTBxHS As Double, GiaBQxHS As Double
                        Dim CuocOto As Double, CuocSong As Double, CuocTC As Double, CuocSucNguoi As Double, Cuoc_VC_NoiBo As Double, CuocTemp1 As Double, CuocTemp2 As Double, CuocTemp3 As Double, CuocKhac As Double, TongCuocVC As Double
                        Dim t_CuocOto As String, t_CuocSong As String, t_CuocTC As String, t_CuocSucNguoi As String, t_CuocKhac As String, _
                            t_Cuoc_VC_NoiBo As String, _
                            t_TongCuocVC As String, t_GiaHT As String

                        Dim Cot_Loai_HPVL As String
                        Dim Cot_LVL As String


                        ' Each Values hashtable maps a material key to text of the form amount,
                        ' sp_iDataRow, row index. Each ColTotal is the column part of a cell
                        ' reference on its freight sheet, and a lookup runs only when both are
                        ' present.
                        Dim CuocOtoValues As Hashtable = Nothing, CuocOtoColTotal As String = ""
                        Dim CuocSongValues As Hashtable = Nothing, CuocTCValues As Hashtable = Nothing, CuocSongColTotal As String = "", CuocTCColTotal As String = ""
                        ' The auto and TC total columns are always read. The hashtables and the
                        ' river total column are read only when CuocOtoLinkToGiaHT is False;
                        ' otherwise they stay Nothing or empty, so every hashtable lookup below is
                        ' skipped.
                        CuocOtoColTotal = _MyParent.CotTongCuocOto
                        CuocTCColTotal = _MyParent.CotTongCuocTC
                        If CuocOtoLinkToGiaHT = False Then
                            With _MyParent
                                CuocOtoValues = .CuocOtoValues
                                CuocSongValues = .CuocSongValues
                                CuocTCValues = .CuocTCValues
                                CuocSongColTotal = .CotTongCuocSong
                            End With
                        End If

                        ' Each source row either opens a new table row or, when its key already
                        ' maps to one, only adds its DongTL to that row. Source rows with a blank
                        ' MSVT are skipped entirely.
                        For i As Integer = 0 To aRs.Length - 1
                            With aRs(i) 'xem như vật liệu
                                ' The code is trimmed and upper-cased once, so xm01 and XM01 count
                                ' as the same code for the ZV999 test, AllMSVTs and the row key.
                                VTKey5 = BrameNix.Converts.ToStr(.Item("MSVT"), "").Trim.ToUpper
                                If VTKey5 <> "" Then
                                    ' ZV999 source rows get no rows of their own. They only set
                                    ' HasZV999 and the name, and one combined row is appended
                                    ' after the loop.
                                    If VTKey5.ToUpper = "ZV999" Then
                                        HasZV999 = True
                                        tenVT_ZV999_KHAC = .Item("TenVT")
                                    Else 'neu ko phai vat lieu khac thi moi add vao de ko bi trung nhau thanh 2 dong
                                        ' AllMSVTs keeps one entry per code, even when price
                                        ' variants of that code produce several table rows.
                                        If AllMSVTs.Contains(VTKey5) = False Then AllMSVTs.Add(VTKey5)

                                        'lấy giá trị trung bình, nếu có thì fill dữ liệu cho từng dòng gốc
                                        VTKey = VTKey5 & "|||" & _
                                                BrameNix.Converts.ToStr(.Item("TenVT"), "").Trim.ToLower & "|||" & _
                                                BrameNix.Converts.ToStr(.Item("DVTinh"), "").Trim.ToLower & "|||" & _
                                                .Item("GiaGoc") & "|||" & _
                                                .Item("GiaTB")

                                        ' VTKey joins the upper-cased code, the lower-cased
                                        ' trimmed name and unit, and the raw GiaGoc and GiaTB with
                                        ' |||. The same code at another price or unit therefore
                                        ' gets its own row. For example, XM01 with prices 1000 and
                                        ' 1200 appearing twice gives one row, while a third source
                                        ' row priced 1000 and 1300 adds a second row.
                                        If RowMaps.ContainsKey(VTKey) = False Then
                                            ' The first source row's DongTL starts this row's list
                                            ' of TL rows; later rows with the same key append to
                                            ' it in the Else branch.
                                            TLRowIndex = .Item("DongTL")
                                            TLString = New MiraLio.EtaData.StringHash(.Item(26))
                                            ' iVT is the STT value of the row being built. It
                                            ' counts only rows actually added, including the final
                                            ' ZV999 row.
                                            iVT += 1

                                            ' CDbl throws on a non-numeric GiaGoc or GiaTB, which
                                            ' ends the whole fill through the Catch block.
                                            GiaGoc = CDbl(.Item("GiaGoc"))
                                            GiaTB = CDbl(.Item("GiaTB"))
                                            HS_BQ = .Item("HSGiaTB")

                                            ' GiaBQ is the average price scaled by its
                                            ' coefficient; for example, GiaTB 1200 with HSGiaTB
                                            ' 1.1 gives 1320. It fills the GiaTBxHS slot and
                                            ' drives both NhanHeSo modes.
                                            GiaBQ = GiaTB * HS_BQ

                                            ' All freight parts are zeroed for each new row, so
                                            ' nothing carries over from the previous material.
                                            CuocOto = 0
                                            CuocSong = 0
                                            CuocTC = 0
                                            CuocSucNguoi = 0
                                            Cuoc_VC_NoiBo = 0
                                            CuocTemp1 = 0
                                            CuocTemp2 = 0
                                            CuocKhac = 0
                                            TongCuocVC = 0
                                            If CuocOtoLinkToGiaHT = False AndAlso MyGD.VL_CachTinhGiaVL <> mEnums.CachTinhGiaVLEnum.NhanHeSo Then 'chí ko cộng cước ở dòng KCT, dòng TT
                                                ' Under NhapTay the freight typed on the row, kept with the material.
                                                If MyGD.VL_CachTinhGiaVL = mEnums.CachTinhGiaVLEnum.NhapTay Then
                                                    ' The amounts are read by key from TLString with 0
                                                    ' as the fallback passed to ToDbl. The stored CuocBo
                                                    ' value fills CuocTC and CuocNoiBo fills
                                                    ' CuocSucNguoi.
                                                    CuocOto = BrameNix.Converts.ToDbl(TLString("CuocOto", "", True), 0)
                                                    CuocSong = BrameNix.Converts.ToDbl(TLString("CuocSong", "", True), 0)
                                                    CuocTC = BrameNix.Converts.ToDbl(TLString("CuocBo", "", True), 0)
                                                    CuocSucNguoi = BrameNix.Converts.ToDbl(TLString("CuocNoiBo", "", True), 0)
                                                End If
                                                Cuoc_VC_NoiBo = 0
                                                CuocTemp1 = 0
                                                CuocTemp3 = 0
                                                CuocTemp2 = 0
                                                ' CuocKhac totals every freight part. In modes other
                                                ' than NhapTay all parts are still 0 here, so
                                                ' CuocKhac stays 0 until a case below recomputes it.
                                                CuocKhac = CuocOto + CuocSong + CuocTC + CuocSucNguoi + Cuoc_VC_NoiBo + CuocTemp1 + CuocTemp3 + CuocTemp2
                                            End If
                                            ' This default final price is kept when the mode
                                            ' matches no case below, or when the linked CongCuocVC
                                            ' path finds no VL_CuocOto entry.
                                            GiaHT = GiaBQ + CuocKhac

                                            ' Cells hold text. By default a freight cell is the
                                            ' bare number, and only a successful lookup below
                                            ' turns it into number, sp_iCell, formula.
                                            t_CuocOto = CuocOto
                                            t_CuocSong = CuocSong
                                            t_CuocTC = CuocTC
                                            t_CuocSucNguoi = CuocSucNguoi
                                            t_Cuoc_VC_NoiBo = Cuoc_VC_NoiBo
                                            ' Counting NewRowArr's column arguments from A, slots
                                            ' M to T hold the eight freight parts, U holds
                                            ' CuocKhac and J holds GiaTB. The sheet row is
                                            ' RowIndex + 1, so the first material at RowIndex 4
                                            ' gets =SUM(M5:T5) and =J5+U5, the latter with no
                                            ' leading number.
                                            t_CuocKhac = CuocKhac & sp_iCell & "=SUM(Mz:Tz)".Replace("z", RowIndex + 1)
                                            t_TongCuocVC = "=Jz+Uz".Replace("z", RowIndex + 1)

                                            With MyGD
                                                ' The mode decides GiaHT and the number-and-formula
                                                ' text stored in the total slot.
                                                Select Case .VL_CachTinhGiaVL
                                                    Case mEnums.CachTinhGiaVLEnum.NhapTay
                                                        ' NhapTay adds the typed freight to GiaTB without
                                                        ' the coefficient, for example 1200 + 150 = 1350.
                                                        ' The formula mirrors this as =J+U on the same row.
                                                        GiaHT = GiaTB + CuocKhac
                                                        t_TongCuocVC = GiaHT & sp_iCell & "=J" & (RowIndex + 1) & "+U" & (RowIndex + 1)

                                                    Case mEnums.CachTinhGiaVLEnum.CongCuocVC
                                                        ' GetVTKey builds the lookup key from the MSVT,
                                                        ' TenVT and DVTinh fields of this source row.
                                                        Dim MaVT As String = GetVTKey(aRs(i), "MSVT", "TenVT", "DVTinh")
                                                        If CuocOtoLinkToGiaHT Then 'Lấy cước Oto từ giá HT
                                                            ' Each VL_CuocOto entry is split on <> into a price
                                                            ' and a row index. The price becomes GiaHT outright,
                                                            ' and the formula points to that row + 1 in the
                                                            ' CuocOtoColTotal column of the Cước ô tô sheet.
                                                            ' Without an entry, GiaHT and the total cell keep
                                                            ' their defaults.
                                                            If .VL_CuocOto.ContainsKey(MaVT) Then
                                                                s = Split(.VL_CuocOto.Item(MaVT), "<>")
                                                                GiaHT = BrameNix.Converts.ToDbl(s(0))
                                                                t_TongCuocVC = GiaHT & sp_iCell & "='Cước ô tô'!" & CuocOtoColTotal & (BrameNix.Converts.ToInt(s(1)) + 1)
                                                            End If
                                                        Else
                                                            If CuocOtoColTotal <> "" AndAlso CuocOtoValues IsNot Nothing Then
                                                                ' When there is no exact key, the key list is
                                                                ' narrowed with ever longer leading parts of MaVT.
                                                                ' VB.Filter keeps keys that contain that text
                                                                ' anywhere, ignoring case. The search stops at zero
                                                                ' matches (MaVT unchanged, no freight) or at exactly
                                                                ' one match (MaVT becomes that key if it is of the
                                                                ' same material code, else stays). For example,
                                                                ' with keys {"XM01|a", "XM02|b"} and MaVT "XM01|z",
                                                                ' "X", "XM" and "XM0" each leave two keys, and
                                                                ' "XM01" leaves only "XM01|a". If several keys still
                                                                ' match after the full MaVT, nothing is adopted.
                                                                If CuocOtoValues.ContainsKey(MaVT) = False Then
                                                                    ' An empty CuocOtoValues gives an empty array, so
                                                                    ' the first Filter finds nothing and the row gets no
                                                                    ' auto freight.
                                                                    Dim keys_Oto(0 To CuocOtoValues.Count - 1) As String
                                                                    CuocOtoValues.Keys.CopyTo(keys_Oto, 0)
                                                                    Dim idx As Integer = 0
                                                                    Do
                                                                        idx += 1
                                                                        If idx > MaVT.Length Then Exit Do
                                                                        keys_Oto = VB.Filter(keys_Oto, MaVT.Substring(0, idx), True, CompareMethod.Text)
                                                                        If keys_Oto.Length = 0 Then
                                                                            Exit Do
                                                                        ElseIf keys_Oto.Length = 1 Then
                                                                            ' The adopted key must start with MaVT's text before
                                                                            ' its first sp_iDataRow, followed by that separator.
                                                                            ' This rejects a lone match that belongs to another
                                                                            ' code.
                                                                            If keys_Oto(0).StartsWith(Split(MaVT, sp_iDataRow)(0) & sp_iDataRow, StringComparison.OrdinalIgnoreCase) Then MaVT = keys_Oto(0)
                                                                            Exit Do
                                                                        End If
                                                                    Loop
                                                                End If
                                                                If CuocOtoValues.ContainsKey(MaVT) Then
                                                                    ' An entry must split into exactly two parts, amount
                                                                    ' and row index; anything else leaves the amount at
                                                                    ' 0 and the cell as a bare number. A stored index of
                                                                    ' 6 gives a reference to row 7.
                                                                    s = Split(CuocOtoValues.Item(MaVT), sp_iDataRow)
                                                                    If s.Length = 2 Then
                                                                        CuocOto = BrameNix.Converts.ToDbl(s(0))
                                                                        t_CuocOto = CuocOto & sp_iCell & "='Cước ô tô'!" & CuocOtoColTotal & (BrameNix.Converts.ToInt(s(1)) + 1)
                                                                    End If
                                                                End If
                                                            End If

                                                            If CuocSongColTotal <> "" AndAlso CuocSongValues IsNot Nothing Then
                                                                ' The river lookup starts again from the material's
                                                                ' own key.
                                                                MaVT = GetVTKey(aRs(i), "MSVT", "TenVT", "DVTinh")
                                                                ' keys_Oto here is a new array of the river keys
                                                                ' declared in this block, so the narrowing of the
                                                                ' auto keys above does not carry over.
                                                                If CuocSongValues.ContainsKey(MaVT) = False Then
                                                                    Dim keys_Oto(0 To CuocSongValues.Count - 1) As String
                                                                    CuocSongValues.Keys.CopyTo(keys_Oto, 0)
                                                                    Dim idx As Integer = 0
                                                                    Do
                                                                        idx += 1
                                                                        If idx > MaVT.Length Then Exit Do
                                                                        keys_Oto = VB.Filter(keys_Oto, MaVT.Substring(0, idx), True, CompareMethod.Text)
                                                                        If keys_Oto.Length = 0 Then
                                                                            Exit Do
                                                                        ElseIf keys_Oto.Length = 1 Then
                                                                            If keys_Oto(0).StartsWith(Split(MaVT, sp_iDataRow)(0) & sp_iDataRow, StringComparison.OrdinalIgnoreCase) Then MaVT = keys_Oto(0)
                                                                            Exit Do
                                                                        End If
                                                                    Loop
                                                                End If
                                                                ' If neither an exact nor a narrowed key is found,
                                                                ' CuocSong stays 0 and its cell keeps the bare
                                                                ' number.
                                                                If CuocSongValues.ContainsKey(MaVT) Then
                                                                    s = Split(CuocSongValues.Item(MaVT), sp_iDataRow)
                                                                    If s.Length = 2 Then
                                                                        CuocSong = BrameNix.Converts.ToDbl(s(0))
                                                                        t_CuocSong = CuocSong & sp_iCell & "='Cước sông'!" & CuocSongColTotal & (BrameNix.Converts.ToInt(s(1)) + 1)
                                                                    End If
                                                                End If
                                                            End If

                                                            If CuocTCColTotal <> "" AndAlso CuocTCValues IsNot Nothing Then
                                                                ' The same narrowing again, from the material's own
                                                                ' key.
                                                                MaVT = GetVTKey(aRs(i), "MSVT", "TenVT", "DVTinh")
                                                                If CuocTCValues.ContainsKey(MaVT) = False Then
                                                                    Dim keys_Oto(0 To CuocTCValues.Count - 1) As String
                                                                    CuocTCValues.Keys.CopyTo(keys_Oto, 0)
                                                                    Dim idx As Integer = 0
                                                                    Do
                                                                        idx += 1
                                                                        If idx > MaVT.Length Then Exit Do
                                                                        keys_Oto = VB.Filter(keys_Oto, MaVT.Substring(0, idx), True, CompareMethod.Text)
                                                                        If keys_Oto.Length = 0 Then
                                                                            Exit Do
                                                                        ElseIf keys_Oto.Length = 1 Then
                                                                            If keys_Oto(0).StartsWith(Split(MaVT, sp_iDataRow)(0) & sp_iDataRow, StringComparison.OrdinalIgnoreCase) Then MaVT = keys_Oto(0)
                                                                            Exit Do
                                                                        End If
                                                                    Loop
                                                                End If
                                                                ' The TC formula refers to the Cước TC sheet and the
                                                                ' CuocTCColTotal column, with the same +1 on the
                                                                ' stored row index.
                                                                If CuocTCValues.ContainsKey(MaVT) Then
                                                                    s = Split(CuocTCValues.Item(MaVT), sp_iDataRow)
                                                                    If s.Length = 2 Then
                                                                        CuocTC = BrameNix.Converts.ToDbl(s(0))
                                                                        t_CuocTC = CuocTC & sp_iCell & "='Cước TC'!" & CuocTCColTotal & (BrameNix.Converts.ToInt(s(1)) + 1)
                                                                    End If
                                                                End If
                                                            End If

                                                            ' Only the three looked-up parts make up CuocKhac
                                                            ' here, matching =M+N+P (the auto, river and TC
                                                            ' slots). For example, 50 + 30 + 20 = 100, which
                                                            ' added to GiaTB 1200 gives GiaHT 1300.
                                                            CuocKhac = CuocOto + CuocSong + CuocTC
                                                            t_CuocKhac = CuocKhac & sp_iCell & "=M" & (RowIndex + 1) & "+N" & (RowIndex + 1) & "+P" & (RowIndex + 1)
                                                            GiaHT = GiaTB + CuocKhac
                                                            t_TongCuocVC = GiaHT & sp_iCell & "=J" & (RowIndex + 1) & "+U" & (RowIndex + 1)
                                                        End If


                                                    Case mEnums.CachTinhGiaVLEnum.NhanHeSo
                                                        ' NhanHeSo uses the scaled price alone, with no
                                                        ' freight. The formula =J*K is GiaTB times HSGiaTB,
                                                        ' so 1200 × 1.1 gives 1320, the same as GiaBQ.
                                                        GiaHT = GiaBQ
                                                        t_TongCuocVC = GiaHT & sp_iCell & "=J" & (RowIndex + 1) & "*K" & (RowIndex + 1)

                                                    Case mEnums.CachTinhGiaVLEnum.NhanHeSoVaCongCuocVC
                                                        ' This mode repeats the three hashtable lookups of
                                                        ' CongCuocVC but has no branch for
                                                        ' CuocOtoLinkToGiaHT. When that is True the
                                                        ' hashtables are Nothing, every lookup is skipped,
                                                        ' and CuocKhac is 0.
                                                        Dim MaVT As String = GetVTKey(aRs(i), "MSVT", "TenVT", "DVTinh")
                                                        If CuocOtoColTotal <> "" AndAlso CuocOtoValues IsNot Nothing Then
                                                            If CuocOtoValues.ContainsKey(MaVT) = False Then
                                                                Dim keys_Oto(0 To CuocOtoValues.Count - 1) As String
                                                                CuocOtoValues.Keys.CopyTo(keys_Oto, 0)
                                                                Dim idx As Integer = 0
                                                                Do
                                                                    idx += 1
                                                                    If idx > MaVT.Length Then Exit Do
                                                                    keys_Oto = VB.Filter(keys_Oto, MaVT.Substring(0, idx), True, CompareMethod.Text)
                                                                    If keys_Oto.Length = 0 Then
                                                                        Exit Do
                                                                    ElseIf keys_Oto.Length = 1 Then
                                                                        ' The same separator check as in CongCuocVC, applied
                                                                        ' to the auto keys, so only a key of the same code
                                                                        ' is adopted.
                                                                        If keys_Oto(0).StartsWith(Split(MaVT, sp_iDataRow)(0) & sp_iDataRow, StringComparison.OrdinalIgnoreCase) Then MaVT = keys_Oto(0)
                                                                        Exit Do
                                                                    End If
                                                                Loop
                                                            End If
                                                            If CuocOtoValues.ContainsKey(MaVT) Then
                                                                s = Split(CuocOtoValues.Item(MaVT), sp_iDataRow)
                                                                If s.Length = 2 Then
                                                                    CuocOto = BrameNix.Converts.ToDbl(s(0))
                                                                    t_CuocOto = CuocOto & sp_iCell & "='Cước ô tô'!" & CuocOtoColTotal & (BrameNix.Converts.ToInt(s(1)) + 1)
                                                                End If
                                                            End If
                                                        End If

                                                        If CuocSongColTotal <> "" AndAlso CuocSongValues IsNot Nothing Then
                                                            MaVT = GetVTKey(aRs(i), "MSVT", "TenVT", "DVTinh")
                                                            If CuocSongValues.ContainsKey(MaVT) = False Then
                                                                Dim keys_Oto(0 To CuocSongValues.Count - 1) As String
                                                                CuocSongValues.Keys.CopyTo(keys_Oto, 0)
                                                                Dim idx As Integer = 0
                                                                Do
                                                                    idx += 1
                                                                    If idx > MaVT.Length Then Exit Do
                                                                    keys_Oto = VB.Filter(keys_Oto, MaVT.Substring(0, idx), True, CompareMethod.Text)
                                                                    If keys_Oto.Length = 0 Then
                                                                        Exit Do
                                                                    ElseIf keys_Oto.Length = 1 Then
                                                                        If keys_Oto(0).StartsWith(Split(MaVT, sp_iDataRow)(0) & sp_iDataRow, StringComparison.OrdinalIgnoreCase) Then MaVT = keys_Oto(0)
                                                                        Exit Do
                                                                    End If
                                                                Loop
                                                            End If
                                                            If CuocSongValues.ContainsKey(MaVT) Then
                                                                s = Split(CuocSongValues.Item(MaVT), sp_iDataRow)
                                                                If s.Length = 2 Then
                                                                    CuocSong = BrameNix.Converts.ToDbl(s(0))
                                                                    t_CuocSong = CuocSong & sp_iCell & "='Cước sông'!" & CuocSongColTotal & (BrameNix.Converts.ToInt(s(1)) + 1)
                                                                End If
                                                            End If
                                                        End If

                                                        If CuocTCColTotal <> "" AndAlso CuocTCValues IsNot Nothing Then
                                                            MaVT = GetVTKey(aRs(i), "MSVT", "TenVT", "DVTinh")
                                                            If CuocTCValues.ContainsKey(MaVT) = False Then
                                                                Dim keys_Oto(0 To CuocTCValues.Count - 1) As String
                                                                CuocTCValues.Keys.CopyTo(keys_Oto, 0)
                                                                Dim idx As Integer = 0
                                                                Do
                                                                    idx += 1
                                                                    If idx > MaVT.Length Then Exit Do
                                                                    keys_Oto = VB.Filter(keys_Oto, MaVT.Substring(0, idx), True, CompareMethod.Text)
                                                                    If keys_Oto.Length = 0 Then
                                                                        Exit Do
                                                                    ElseIf keys_Oto.Length = 1 Then
                                                                        If keys_Oto(0).StartsWith(Split(MaVT, sp_iDataRow)(0) & sp_iDataRow, StringComparison.OrdinalIgnoreCase) Then MaVT = keys_Oto(0)
                                                                        Exit Do
                                                                    End If
                                                                Loop
                                                            End If
                                                            If CuocTCValues.ContainsKey(MaVT) Then
                                                                s = Split(CuocTCValues.Item(MaVT), sp_iDataRow)
                                                                If s.Length = 2 Then
                                                                    CuocTC = BrameNix.Converts.ToDbl(s(0))
                                                                    t_CuocTC = CuocTC & sp_iCell & "='Cước TC'!" & CuocTCColTotal & (BrameNix.Converts.ToInt(s(1)) + 1)
                                                                End If
                                                            End If
                                                        End If

                                                        CuocKhac = CuocOto + CuocSong + CuocTC
                                                        t_CuocKhac = CuocKhac & sp_iCell & "=M" & (RowIndex + 1) & "+N" & (RowIndex + 1) & "+P" & (RowIndex + 1)
                                                        ' Freight is added to the scaled price here, and the
                                                        ' formula uses L, the GiaTBxHS slot, rather than J;
                                                        ' for example, 1320 + 100 = 1420.
                                                        GiaHT = GiaBQ + CuocKhac
                                                        t_TongCuocVC = GiaHT & sp_iCell & "=L" & (RowIndex + 1) & "+U" & (RowIndex + 1)

                                                End Select
                                            End With

                                            ' LoaiHP and LVL are copied unchanged into the last
                                            ' two column slots.
                                            Cot_Loai_HPVL = aRs(i).Item("LoaiHP")
                                            Cot_LVL = aRs(i).Item("LVL")

                                            ' Argument order: blank State, STT, code, MSDM, name,
                                            ' unit, GiaGoc, HS_TT, GiaGocxHS, GiaTB, HS_BQ and
                                            ' GiaBQ. Then come freight slots M to T as auto,
                                            ' river, VC_NoiBo, TC, SucNguoi, Temp1, Temp3 and
                                            ' Temp2. After these come CuocKhac, total, LoaiHP,
                                            ' LVL, the VL tag, RowIndex, height 0, LastTime,
                                            ' MoreInfo and the first DongTL.
                                            Dim tR = Me.NewRowArr("", iVT, VTKey5, aRs(i).Item("MSDM"), aRs(i).Item("TenVT"), aRs(i).Item("DVTinh"), _
                                            GiaGoc, HS_TT, GiaGocxHS, GiaTB, HS_BQ, GiaBQ, _
                                            t_CuocOto, t_CuocSong, t_Cuoc_VC_NoiBo, t_CuocTC, t_CuocSucNguoi, CuocTemp1, CuocTemp3, CuocTemp2, t_CuocKhac, t_TongCuocVC, Cot_Loai_HPVL, Cot_LVL, "VL", RowIndex, 0, aRs(i).Item("LastTime"), aRs(i).Item("MoreInfo"), TLRowIndex)
                                            _Data.Rows.Add(tR)
                                            RowIndex += 1

                                            ' A cHP built from the row's own values is added to
                                            ' MyGD.VatLieus as a clone only when its Key5 is new.
                                            ' Table rows that give the same Key5 therefore keep
                                            ' only the first one there.
                                            Dim NewHP As New ElriNia.cHP("")
                                            NewHP.MSVT = VTKey5
                                            NewHP.MSDM = tR(3)
                                            NewHP.TenVT = tR(4)
                                            NewHP.DVTinh = tR(5)
                                            NewHP.GiaGoc = tR(6)
                                            NewHP.GiaTB = tR(9)
                                            NewHP.HSGiaTB = tR(10)
                                            If MyGD.VatLieus.ContainsKey(NewHP.Key5) = False Then
                                                MyGD.VatLieus.Add(NewHP.Key5, NewHP.Clone)
                                            End If
                                            ' The index is taken right after the Add as Rows.Count
                                            ' - 1. This matches the new row because _Data was
                                            ' cleared and rows are only appended during the fill.
                                            RowMaps.Add(VTKey, _Data.Rows.Count - 1)
                                        Else
                                            ' For a repeated key, no row is added and STT does not
                                            ' advance. The source row's DongTL is appended to
                                            ' TLRowIndexes; for example, 12 followed by 15 gives
                                            ' 12,15.
                                            iRow = RowMaps.Item(VTKey)
                                            TLRowIndex = BrameNix.Converts.ToStr(_Data.Rows(iRow).Item("TLRowIndexes"), "") & "," & .Item("DongTL")
                                            _Data.Rows(iRow).Item("TLRowIndexes") = TLRowIndex
                                        End If
                                    End If
                                End If
                            End With
                        Next

                        ' One ZV999 row goes last, with unit %, 1 in both coefficient slots,
                        ' LoaiHP VL, LVL C, row tag VT and no prices.
                        If HasZV999 Then
                            iVT += 1
                            Dim tR = Me.NewRowArr("", iVT, "ZV999", "", tenVT_ZV999_KHAC, "%", _
                            "", 1, "", "", 1, "", _
                            "", "", "", "", "", "", "", "", "", "", _
                            "VL", "C", "VT", RowIndex, 0)
                            _Data.Rows.Add(tR)
                            RowIndex += 1
                        End If
                    End If
                    aRs = Nothing
                End If
                ' chk_HienVLKhac is usable only when this fill met a ZV999 source row.
                chk_HienVLKhac.Enabled = HasZV999

                ' When DA.QuyetToans.TuDongLayGiaTBTuCacHMTren_VL is set,
                ' TuDongLayGiaTBTuCacHMTren runs after all rows exist and before column widths are
                ' applied.
                If DA.QuyetToans.TuDongLayGiaTBTuCacHMTren_VL Then
                    TuDongLayGiaTBTuCacHMTren()
                End If

                Me.ColWidths_FromMyHM()
            End With

            Return True
        Catch ex As Exception
            ' Errors are reported under GridGiaVL.FillData and the fill returns False. The Finally
            ' block still runs on whatever rows were added.
            mEEr.Report(ex, "GridGiaVL.FillData")
            Return False
        Finally
            ' In the Finally block, AcceptChanges first marks all rows unchanged and
            ' AnHienVLKoTinhCuoc applies the current flag. The view is refreshed, and only then is
            ' the table serialized into MyGD.DataStr_GiaVL. NeedReFillData is cleared last on
            ' every exit past the MeLoadOK guard.
            _Data.AcceptChanges()
            AnHienVLKoTinhCuoc(AnVLKoTinhCuoc)
            RefreshScrollMap()
            UpdateData()
            MyGD.DataStr_GiaVL = EtaMDB.MDBFunctions.DataTable2Str(_Data)
            NeedReFillData = False
        End Try
    End Function

    ''' <summary>
    ''' True only when _MyParent, its es_CuocOto and that object's Sheet are all set and the Sheet's
    ''' runtime type name is cCuocOto_QuangBinh. Any other type, a missing link, or a reported
    ''' exception gives False. When True, _FillData takes the total price from VL_CuocOto instead of
    ''' the freight hashtables.
    ''' </summary>
    Private ReadOnly Property CuocOtoLinkToGiaHT As Boolean
        Get
            Dim r As Boolean = False
            Try
                If Me._MyParent IsNot Nothing AndAlso Me._MyParent.es_CuocOto IsNot Nothing Then
                    If Me._MyParent.es_CuocOto.Sheet IsNot Nothing Then
                        Select Case Me._MyParent.es_CuocOto.Sheet.GetType.Name
                            Case "cCuocOto_QuangBinh" 'link với giá HT
                                r = True
                            Case Else
                                r = False
                        End Select
                    End If
                End If
                Return r
            Catch ex As Exception
                mEEr.Report(ex, "CuocOtoLinkToGiaHT")
                Return False
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Calls FillData and returns its result only while NeedReFillData is True. Otherwise it
    ''' returns False without touching the table, so False alone does not mean failure.
    ''' </summary>
    Friend Function FillDataIfNeed() As Boolean
        If NeedReFillData Then Return FillData()
        Return False
    End Function


    ''' <summary>
    ''' sắp xếp lại cột STT
    ''' </summary>
    Friend Function ResetSTT() As Boolean
        Try
            If _Data Is Nothing Then Return False
            ' Material rows are those at RowIndex 4 or more, the ZV999 row included since its
            ' height is 0. Rows with a negative Height get no number and do not use one up.
            ' Numbers run 1, 2, 3 in the order Select returns the rows.
            Dim vRs = _Data.Select("(RowIndex>=4)AND(Height>=0)")
            If vRs Is Nothing Then Return False
            Dim IndexSTT As Integer = 1
            For i As Integer = 0 To vRs.Length - 1
                vRs(i).Item(ColIndex_STT) = IndexSTT
                IndexSTT += 1
            Next
            vRs = Nothing
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaVL.ResetSTT")
            Return False
        End Try
    End Function

End Class
