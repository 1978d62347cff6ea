' Builds and maintains an editable grid of car freight costs for the current sub-item (CurentHM),
' held in the DataTable _Data. _FillData writes three title rows, three parameter rows tagged "LU"
' and three header rows tagged "CH". It then adds one row per distinct material from CurentHM.CTVT
' and runs CalcAll. A running Row counter gives every added row its RowIndex, which later Select
' filters on Nhom and RowIndex depend on. The lookup lists (BacHangs, PhuongTiens, LoaiDuongs) are
' hashtables with sorted key arrays built from _BangCuoc, which nsCuoc also uses for interpolation
' with the method stored in _Infos.
Option Strict Off
Imports MiraLio
Imports BrameNix

Namespace CuocOto
    Partial Public Class cCuocOto_QuangBinh
        Inherits cCuocOtoSheet
        Implements MiraLio.Interfaces.iSoltaVex
#Region "Khai bao"
#Region "Col index"

#End Region

#Region "FillData"
        ''' <summary>
        ''' Returns False at once when StartUpOK is False, before anything is cleared. zStep is
        ''' moved forward as each stage begins, so the error report names the last stage reached.
        ''' The Finally block runs on every exit from the Try, including the early Return False for
        ''' a locked sub-item and any exception.
        ''' </summary>
        Public Overrides Function _FillData() As Boolean
            If StartUpOK = False Then Return False
            Dim zStep As String = "AAAAAAA"
            Try
                ' Runs while _Data still holds the rows from the previous fill, because DataClear
                ' is only called after it.
                LuuLaiVTDaTinhCuoc()
                DataClear()
                zStep = "11111111"
                ' Zero-based counter that is passed as each row's index and increased after each
                ' Add. The three title rows get 0–2, the parameter rows 3–5 and the header rows
                ' 6–8, so the material rows start at 9.
                Dim Row As Integer = 0
                Dim _range As New WelroVan.Range(-1, -1, 0, 0)
                Dim DRows() As DataRow
                ' The text from TieuDeBang replaces txt_TieuDeBang only when it is non-empty.
                ' Otherwise the value already held is kept.
                Dim sTieuDeBang As String = Zendaria.TelteTro.mTelteTro.TieuDeBang("CuocOto", -1)
                If sTieuDeBang <> "" Then txt_TieuDeBang = sTieuDeBang
                ' Each styled title gets a new Range object, so the value, font and alignment set
                ' for one row are not reused by the next. The cell text is the string that ToStrX
                ' returns.
                _range = New WelroVan.Range(-1, -1, 0, 0)
                _range.Value = txt_TieuDeBang
                _range.Font = TieuDeBangFont
                _range.Alignment = StringAlignment.Center
                ' Title rows put the serialized range in the second position and are tagged "TH"
                ' with the current Row. The three title rows differ only in text, font and the
                ' number after Row: 26 here and 20 for the next two.
                _Data.Rows.Add(NewRowArr("", _range.ToStrX(), "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", _
                                         "TH", "", Row, 26, "", ""))
                Row = Row + 1
                _range = New WelroVan.Range(-1, -1, 0, 0)
                _range.Value = BeginCTHeader & MyCT.TenCT
                _range.Font = TenCongTrinhFont
                _range.Alignment = StringAlignment.Center
                _Data.Rows.Add(NewRowArr("", _range.ToStrX(), "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", _
                                         "TH", "", Row, 20, "", ""))
                Row = Row + 1
                _range = New WelroVan.Range(-1, -1, 0, 0)
                _range.Value = BeginHMHeader & CurentHM.TenHM
                _range.Font = TenHMFont
                _range.Alignment = StringAlignment.Center
                _Data.Rows.Add(NewRowArr("", _range.ToStrX(), "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", _
                                         "TH", "", Row, 20, "", ""))
                Row = Row + 1

                ' Looked up through DGCollect.GiaGoc only while LuongNCBocXep is still 0, so a
                ' nonzero value set earlier is kept. Each parameter row has its label in the
                ' fourth position and its value, as text, in the fifth.
                If LuongNCBocXep = 0 Then LuongNCBocXep = DGCollect.GiaGoc("N1307", 0, "")
                _Data.Rows.Add(NewRowArr("", "", "", "Lương nhân công bốc dỡ:", CStr(LuongNCBocXep), _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", _
                                         "LU", "", Row, 20, "", ""))
                Row = Row + 1

                ' CStr formats the number with the current culture, so the decimal separator shown
                ' follows the machine settings.
                _Data.Rows.Add(NewRowArr("", "", "", "Thuế VAT:", CStr(ThueVAT), _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", _
                                         "LU", "", Row, 20, "", ""))
                Row = Row + 1

                _Data.Rows.Add(NewRowArr("", "", "", "Hệ số điều chỉnh:", CStr(HSDieuChinhGiaCuoc), _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", "", "", _
                                         "", "", "", _
                                         "LU", "", Row, 20, "", ""))
                Row = Row + 1
                zStep = "22222222"
                ' A single array holds all three header rows and is overwritten before each Add,
                ' which copies its values into a new DataRow. The copy loops stop at
                ' ColIndex_Nhom, so RowIndex, Height, LastTime and MoreInfo are set by hand each
                ' time.
                Dim DataRowArr(ColIndex_MoreInfo) As Object
                ' txt_TieuDeCot is built only on first use. InitTieuDeCot sizes it up to
                ' ColIndex_Nhom, which sets the upper bound of every header loop below.
                If txt_TieuDeCot Is Nothing Then InitTieuDeCot()
                For Ij = 0 To CInt(txt_TieuDeCot.Length - 1)
                    DataRowArr(Ij) = txt_TieuDeCot(Ij)
                Next

                ' First header row. A group caption is followed by sp_iCell and a number, and the
                ' cells it covers to the right are set to "Hide". Columns left untouched keep the
                ' plain titles copied above.
                DataRowArr(ColIndex_BacHang) = txt_TieuDeCot(ColIndex_BacHang) & BrameNix.ConstDefinition.sp_iCell & "2"
                DataRowArr(ColIndex_HSBacHang) = "Hide"
                DataRowArr(ColIndex_NguonMua) = txt_TieuDeCot(ColIndex_NguonMua) & BrameNix.ConstDefinition.sp_iCell & "3"
                DataRowArr(ColIndex_GiaMua) = "Hide"
                DataRowArr(ColIndex_TyLeKL) = "Hide"
                DataRowArr(ColIndex_PhuongTien) = txt_TieuDeCot(ColIndex_PhuongTien) & BrameNix.ConstDefinition.sp_iCell & "2"
                DataRowArr(ColIndex_HSPhuongTien) = "Hide"
                DataRowArr(ColIndex_LoaiDuong) = "Chi phí vận chuyển" & BrameNix.ConstDefinition.sp_iCell & "6"
                DataRowArr(ColIndex_CuLy) = "Hide"
                DataRowArr(ColIndex_TongCuLy) = "Hide"
                DataRowArr(ColIndex_CuocCoBan) = "Hide"
                DataRowArr(ColIndex_CPKhac) = "Hide"
                DataRowArr(ColIndex_ThanhTienVC) = "Hide"
                DataRowArr(ColIndex_TC_DMBocXep) = "Chí phí trung chuyển" & BrameNix.ConstDefinition.sp_iCell & "5"
                DataRowArr(ColIndex_TC_TTBocXep) = "Hide"
                DataRowArr(ColIndex_TC_DMHaoHut) = "Hide"
                DataRowArr(ColIndex_TC_TTHaoHut) = "Hide"
                DataRowArr(ColIndex_TC_TongCP) = "Hide"
                DataRowArr(ColIndex_HT_DMBocXep) = "Chí phí tại hiện trường" & BrameNix.ConstDefinition.sp_iCell & "10"
                ' Hides every column after HT_DMBocXep up to HT_CongCP, so the caption "Chí phí
                ' tại hiện trường" is the only visible text over that block.
                For Ij = ColIndex_HT_DMBocXep + 1 To ColIndex_HT_CongCP
                    DataRowArr(Ij) = "Hide"
                Next
                ' The "CH" tag separates header rows from the "VT" material rows that VLCount,
                ' DSVLs and ThemDongCuoc select.
                DataRowArr(ColIndex_Nhom) = "CH"
                DataRowArr(ColIndex_RowIndex) = Row
                DataRowArr(ColIndex_Height) = 38
                DataRowArr(ColIndex_LastTime) = ""
                DataRowArr(ColIndex_MoreInfo) = ""
                _Data.Rows.Add(DataRowArr)
                Row = Row + 1

                ' Second header row. Select Case takes the first Case that matches, so each column
                ' index gets exactly one of these values. The leftmost columns, up to BacHang, are
                ' hidden here because their titles already stand in the first header row.
                For Ij = 0 To CInt(txt_TieuDeCot.Length - 1)
                    Select Case Ij
                        Case 0 To ColIndex_BacHang - 1, ColIndex_TongChiPhiVC, ColIndex_GiaVLDenChanCT, ColIndex_GiaVLBQDenChanCT, ColIndex_GiaVLDenHT
                            DataRowArr(Ij) = "Hide"
                        Case ColIndex_TC_DMBocXep, ColIndex_HT_DMBocXep
                            DataRowArr(Ij) = "Bốc xếp" & BrameNix.ConstDefinition.sp_iCell & "2"
                        ' Each sub-caption above carries span 2, and the "Thành tiền" cell beside
                        ' it is hidden. The HT distance columns through HT_ThanhTien are hidden
                        ' because "CP vận chuyển nội bộ" covers them with span 5.
                        Case ColIndex_TC_TTBocXep, ColIndex_TC_TTHaoHut, ColIndex_HT_TTBocXep, ColIndex_HT_TTHaoHut, ColIndex_HT_CuLy To ColIndex_HT_ThanhTien
                            DataRowArr(Ij) = "Hide"
                        Case ColIndex_TC_DMHaoHut
                            DataRowArr(Ij) = "Hao hụt trung chuyển" & BrameNix.ConstDefinition.sp_iCell & "2"
                        Case ColIndex_HT_DMHaoHut
                            DataRowArr(Ij) = "Hao hụt bảo quản" & BrameNix.ConstDefinition.sp_iCell & "2"
                        Case ColIndex_HT_HinhThuc
                            DataRowArr(Ij) = "CP vận chuyển nội bộ" & BrameNix.ConstDefinition.sp_iCell & "5"
                        Case Else
                            DataRowArr(Ij) = txt_TieuDeCot(Ij)
                    End Select
                Next

                DataRowArr(ColIndex_Nhom) = "CH"
                DataRowArr(ColIndex_RowIndex) = Row
                DataRowArr(ColIndex_Height) = 38
                DataRowArr(ColIndex_LastTime) = ""
                DataRowArr(ColIndex_MoreInfo) = ""
                _Data.Rows.Add(DataRowArr)
                Row = Row + 1

                ' Third header row. It shows the plain titles from txt_TieuDeCot, such as "Định
                ' mức" and "Thành tiền", under each sub-caption. Columns whose titles appeared
                ' higher up are hidden here.
                For Ij = 0 To CInt(txt_TieuDeCot.Length - 1)
                    Select Case Ij
                        Case 0 To ColIndex_TongChiPhiVC
                            DataRowArr(Ij) = "Hide"
                        Case ColIndex_TC_TongCP To ColIndex_GiaVLBQDenChanCT
                            DataRowArr(Ij) = "Hide"
                        Case ColIndex_HT_CongCP, ColIndex_GiaVLDenHT
                            DataRowArr(Ij) = "Hide"
                        Case Else
                            DataRowArr(Ij) = txt_TieuDeCot(Ij)
                    End Select
                Next

                DataRowArr(ColIndex_Nhom) = "CH"
                DataRowArr(ColIndex_RowIndex) = Row
                DataRowArr(ColIndex_Height) = 38
                DataRowArr(ColIndex_LastTime) = ""
                DataRowArr(ColIndex_MoreInfo) = ""
                _Data.Rows.Add(DataRowArr)
                Row = Row + 1

                ' For a locked sub-item, filling stops once the headers are built and the method
                ' returns False. The Finally block still accepts the header rows and refreshes the
                ' scroll map, but CalcAll and the menu update are skipped.
                If CurentHM.isLock Then Return False

                ' TaoCTVT runs when CTVT is Nothing, has no Data, or has no rows. The nested
                ' checks keep a Nothing object from being dereferenced. The Select below relies on
                ' CTVT.Data being set after this point.
                If CurentHM.CTVT Is Nothing Then
                    TaoCTVT()
                Else
                    If CurentHM.CTVT.Data Is Nothing Then
                        TaoCTVT()
                    Else
                        If CurentHM.CTVT.Data.Rows.Count = 0 Then TaoCTVT()
                    End If
                End If
                zStep = "4444444444"
                ' Keeps rows with LoaiHP 'VL', leaving out MSVT 'ZV999' and VTGroup 'TT'. The rows
                ' are sorted by MSVT so that repeated entries sit next to each other for the
                ' duplicate check below.
                DRows = CurentHM.CTVT.Data.Select("(LoaiHP='VL')AND(MSVT<>'ZV999')AND(VTGroup<>'TT')", "MSVT")
                zStep = "555555555"
                If Not DRows Is Nothing Then
                    If DRows.Length > 0 Then
                        Dim Key0 As String = ""
                        Dim Key1 As String
                        Dim j As Integer = 1
                        ' Each row is compared only with the key of the row before it. For
                        ' example, keys A<>x<>m, A<>x<>m, B<>y<>m lead to two FillDataRow calls,
                        ' with j = 1 and j = 2, where j is the running item number.
                        For I = 0 To DRows.Length - 1
                            Key1 = DRows(I).Item("MSVT") & "<>" & DRows(I).Item("TenVT") & "<>" & DRows(I).Item("DVTinh")
                            If Key1 <> Key0 Then
                                FillDataRow(DRows(I), j, Row)
                                j = j + 1
                                Key0 = Key1
                            End If
                        Next
                    End If
                End If
                zStep = "666666666"
                ' Runs only after every material row has been added, so all rows are calculated in
                ' one pass.
                CalcAll()
                zStep = "77777777777"
                Dim DRow = DataRow(10)
                If DRow IsNot Nothing Then
                    If MiraLio.Converts.CellValue(DRow, ColIndex_CuLy, 0, True) = 0 Then
                    End If
                End If
                zStep = "888888888"
                ' The menu for copying costs from another sub-item is enabled only when the
                ' project holds more than one HangMuc. Each object in the chain is checked for
                ' Nothing first.
                If Me.mnu_CopyCuoctuHM IsNot Nothing Then
                    If MyCT IsNot Nothing Then
                        If MyCT.HangMucs IsNot Nothing Then
                            Me.mnu_CopyCuoctuHM.Enabled = MyCT.HangMucs.Count > 1
                        End If
                    End If
                End If
                zStep = "9999999999"
                Return True
            Catch ex As Exception
                ' The step marker shows where the failure happened. For example,
                ' "ErrStep=555555555" means it occurred after the CTVT Select, while the material
                ' rows were being filled.
                mEEr.Report(ex, "cCuocOto_QuangBinh.FillData ErrStep=" & zStep, "", Nothing)
                Return False
            Finally
                ' Every row, including those added before an exception, is marked unchanged on
                ' every exit path.
                _Data.AcceptChanges()
                RefreshScrollMap()
            End Try
        End Function
        ''' <summary>
        ''' Brings the combo box in line with the table name saved on CurentHM (VL_TenBangCuocOto).
        ''' When there is no current sub-item, zSelect stays empty.
        ''' </summary>
        Friend Overrides Sub InitTenBangCuoc()
            Dim zSelect As String = ""
            If CurentHM IsNot Nothing Then zSelect = CurentHM.VL_TenBangCuocOto
            ' With nothing selected and no saved name, item 0 is chosen if the list holds a table.
            ' Names are compared ignoring case, and Text is reassigned only on
            ' a mismatch.
            If cb_DSBangCuoc.SelectedIndex = -1 Then
                If zSelect <> "" Then
                    cb_DSBangCuoc.Text = zSelect
                ElseIf cb_DSBangCuoc.Items.Count > 0 Then
                    cb_DSBangCuoc.SelectedIndex = 0
                End If
            Else
                If zSelect <> "" Then
                    If CStr(cb_DSBangCuoc.Items(cb_DSBangCuoc.SelectedIndex)).ToLower = zSelect.ToLower Then
                    Else
                        cb_DSBangCuoc.Text = zSelect
                    End If
                Else
                    ' An item is already selected at this point, so the list is not empty and
                    ' index 0 exists.
                    cb_DSBangCuoc.SelectedIndex = 0
                End If
            End If
        End Sub
#End Region

#Region "TinhLai"
        ''' <summary>
        ''' Counts only rows tagged "VT", so title, parameter and header rows are not included.
        ''' Returns 0 when there is no table.
        ''' </summary>
        Friend Overrides Function VLCount() As Integer
            If _Data Is Nothing Then Return 0
            Dim DRows() As DataRow = _Data.Select("Nhom='VT'")
            If DRows Is Nothing Then Return 0
            Dim zCount As Integer = DRows.Length
            DRows = Nothing
            Return zCount
        End Function
        ''' <summary>
        ''' Maps each distinct material to the RowIndex of the first row in Select order that
        ''' carries it. The key joins MSVT (trimmed and upper-cased), TenVT and DVTinh (both
        ''' trimmed) with sp_iDataRow. For example, " ab " becomes "AB", while the case of names is
        ''' kept. The result is cached in _DSVLs. When there are no VT rows, Nothing is returned and
        ''' the cache is left as it was.
        ''' </summary>
        Friend Overrides Function DSVLs() As Hashtable
            If _Data Is Nothing Then Return Nothing
            Dim DRows() As DataRow = _Data.Select("Nhom='VT'")
            If DRows Is Nothing Then Return Nothing
            If DRows.Length = 0 Then Return Nothing
            Dim DRow As DataRow
            Dim Key As String
            Dim zHash As New Hashtable
            For I = 0 To DRows.Length - 1
                DRow = DRows(I)
                Key = BrameNix.Converts.ToStr(DRow("MSVT"), "").Trim.ToUpper & BrameNix.ConstDefinition.sp_iDataRow & _
                    BrameNix.Converts.ToStr(DRow("TenVT"), "").Trim & BrameNix.ConstDefinition.sp_iDataRow & _
                    BrameNix.Converts.ToStr(DRow("DVTinh"), "").Trim
                If zHash.ContainsKey(Key) = False Then
                    zHash.Add(Key, DRow("RowIndex"))
                End If
                DRow = Nothing
            Next
            DRows = Nothing
            _DSVLs = zHash
            Return zHash
        End Function

        ''' <summary>
        ''' Inserts a row after RowIndex, copied from the last material row at or before that
        ''' position. For example, with VT rows at 9, 10 and 12 and RowIndex 11, row 10 is copied
        ''' into a new row at 12. Nothing is inserted when no VT row lies at or before RowIndex.
        ''' </summary>
        Friend Overrides Function ThemDongCuoc(ByVal RowIndex As Integer, Optional ByVal UnReDo As Boolean = True) As Boolean
            Try
                Dim DRows() As DataRow
                DRows = _Data.Select("(Nhom='VT')AND(RowIndex<=" & RowIndex & ")", "RowIndex")
                If DRows Is Nothing Then Return False
                If DRows.Length = 0 Then Return False
                Dim DRowCopy As DataRow = DRows(DRows.Length - 1)
                Dim zUndoItem As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing
                ' The snapshot is taken before RowAdd, so undo brings back the table as it was
                ' before the insert. It is paired with the clone stored after drawing.
                If UnReDo Then zUndoItem = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""), Nothing, Nothing)

                ' Every row that RowAdd returns receives the material identity, purchase and
                ' transport settings of the source row. Distances and amounts are not copied; they
                ' come from CalcRow.
                DRows = RowAdd(RowIndex + 1, 1)
                If DRows IsNot Nothing AndAlso DRows.Length > 0 Then
                    For I = 0 To DRows.Length - 1
                        Dim DRow As DataRow = DRows(I)
                        DRow(ColIndex_MSVT) = DRowCopy(ColIndex_MSVT)
                        DRow(ColIndex_TenVT) = DRowCopy(ColIndex_TenVT)
                        DRow(ColIndex_DVTinh) = DRowCopy(ColIndex_DVTinh)
                        DRow(ColIndex_GiaMua) = DRowCopy(ColIndex_GiaMua)
                        DRow(ColIndex_TyLeKL) = DRowCopy(ColIndex_TyLeKL)
                        DRow(ColIndex_PhuongTien) = DRowCopy(ColIndex_PhuongTien)
                        DRow(ColIndex_HSPhuongTien) = DRowCopy(ColIndex_HSPhuongTien)
                        DRow(ColIndex_LoaiDuong) = DRowCopy(ColIndex_LoaiDuong)
                    Next
                    ' Only the row at RowIndex + 1 is recalculated, which matches the single row
                    ' requested from RowAdd.
                    CalcRow(RowIndex + 1)
                End If
                Dim GridData = CurentHM.GridData_CuocOto(True)
                RefreshScrollMap()
                Dim zDraw As Graphics = Nothing
                Draw(zDraw)
                If UnReDo Then _UnRedo.Store(zUndoItem, MiraLio.EtaDataTable.mDataTable.Clone(_Data, ""))
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocVC.mnu_ChenDong_Click", "", Nothing)
            End Try

        End Function
#End Region

#Region "Others"
        ''' <summary>
        ''' Returns 0 while _Data is Nothing.
        ''' </summary>
        Public Overrides ReadOnly Property ColumnCount() As Integer
            Get
                If _Data Is Nothing Then Return 0
                Return _Data.Columns.Count
            End Get
        End Property

        Friend Overrides Property PPNoiSuy() As BrameNix.mEnums.PPNoiSuyEnum
            Get
                If _Infos Is Nothing Then Return BrameNix.mEnums.PPNoiSuyEnum.TuyenTinh
                If _Infos.Count = 0 Then Return BrameNix.mEnums.PPNoiSuyEnum.TuyenTinh
                If _Infos.ContainsKey("PPNoiSuy") = False Then Return BrameNix.mEnums.PPNoiSuyEnum.TuyenTinh
                ' The stored text is matched by its ending, ignoring case. Any other value, or no
                ' entry at all, means TuyenTinh.
                Dim zVal As String = _Infos.Item("PPNoiSuy", "", True)
                If zVal.ToLower.EndsWith("can_duoi") Then Return BrameNix.mEnums.PPNoiSuyEnum.Can_Duoi
                If zVal.ToLower.EndsWith("can_tren") Then Return BrameNix.mEnums.PPNoiSuyEnum.Can_Tren
                Return BrameNix.mEnums.PPNoiSuyEnum.TuyenTinh
            End Get
            Set(ByVal value As BrameNix.mEnums.PPNoiSuyEnum)
                ' _Infos is created on first write. The enum name is stored as its ToString text;
                ' for example, Can_Duoi stores "Can_Duoi", which the getter recognizes by its
                ' ending.
                If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
                If _Infos.ContainsKey("PPNoiSuy") Then
                    _Infos.Item("PPNoiSuy", "", True) = value.ToString
                Else
                    _Infos.Add("PPNoiSuy", value.ToString)
                End If
            End Set
        End Property
        Friend Overrides Property BangCuoc() As Zendaria.EtaData.cNoiSuyCuoc89
            Get
                Return _BangCuoc
            End Get
            Set(ByVal value As Zendaria.EtaData.cNoiSuyCuoc89)
                _BangCuoc = value
            End Set
        End Property
        ''' <summary>
        ''' A blank road type gives 0 without reading the table. Otherwise the label is changed to a
        ''' table key by the first " n" it contains, tested from 1 to 6. For example, "Loại 3"
        ''' becomes "DuongLoai3". A label with none of these is passed on unchanged. Interpolation
        ''' then runs on TongCuLy with the method from PPNoiSuy.
        ''' </summary>
        Friend Overrides Function nsCuoc(ByVal LoaiDuong As String, ByVal TongCuLy As Double) As Double
            If Trim(LoaiDuong) = "" Then Return 0
            If LoaiDuong.Contains(" 1") Then
                LoaiDuong = "DuongLoai1"
            ElseIf LoaiDuong.Contains(" 2") Then
                LoaiDuong = "DuongLoai2"
            ElseIf LoaiDuong.Contains(" 3") Then
                LoaiDuong = "DuongLoai3"
            ElseIf LoaiDuong.Contains(" 4") Then
                LoaiDuong = "DuongLoai4"
            ElseIf LoaiDuong.Contains(" 5") Then
                LoaiDuong = "DuongLoai5"
            ElseIf LoaiDuong.Contains(" 6") Then
                LoaiDuong = "DuongLoai6"
            End If
            Return _BangCuoc.NoiSuy(TongCuLy, LoaiDuong, PPNoiSuy)
        End Function
        ''' <summary>
        ''' Rebuilds the list from the .CVC files in the CuocVC data folder, creating the folder if
        ''' it is missing. The flag stays True while the items are cleared and added. It is lowered
        ''' before Text is set, and the Finally block lowers it again on an early exit or an error.
        ''' </summary>
        Friend Overrides Sub RefreshDanhMucBangCuoc()
            Try
                Lock_cb_DSBangCuoc_SelectedIndexChanged = True
                cb_DSBangCuoc.Items.Clear()
                ' The folder path is PathData with "CuocVC" appended directly, so PathData must
                ' already end with a separator.
                If System.IO.Directory.Exists(BrameNix.ZentaLio.PathData & "CuocVC") = False Then MkDir(BrameNix.ZentaLio.PathData & "CuocVC")
                Dim M_Files() As String = System.IO.Directory.GetFiles(BrameNix.ZentaLio.PathData & "CuocVC", "*.CVC")
                If M_Files Is Nothing Then Exit Sub
                If M_Files.Length = 0 Then Exit Sub
                For I = 0 To M_Files.Length - 1
                    cb_DSBangCuoc.Items.Add(System.IO.Path.GetFileNameWithoutExtension(M_Files(I)))
                Next
                Lock_cb_DSBangCuoc_SelectedIndexChanged = False
                If _Infos IsNot Nothing Then
                    Dim zTenBangCuoc As String = _Infos.Item("TenBangCuocOto", "", True).Trim
                    ' When _Infos holds no saved name, the default table name is used. When _Infos
                    ' is Nothing, Text is left unchanged.
                    If zTenBangCuoc = "" Then zTenBangCuoc = "QuangBinh_QD17_2014"
                    cb_DSBangCuoc.Text = zTenBangCuoc
                End If
            Catch ex As Exception
                mEEr.Report(ex, "RefreshDanhMucBangCuocOto", "", Nothing)
            Finally
                Lock_cb_DSBangCuoc_SelectedIndexChanged = False
            End Try
        End Sub
#End Region

#End Region

#Region "Bac hang"
        ''' <summary>
        ''' Rebuilds BacHangs from _BangCuoc.BacHang. Each value is taken from the first sp_iCell
        ''' field of the entry, with any comma turned into a dot, and then converted with ToDbl. For
        ''' example, "1,2" becomes "1.2" before conversion. BacHangsArr receives the keys in sorted
        ''' order and is empty when the table has no entries.
        ''' </summary>
        Friend Overrides Sub InitBacHang()
            Dim zHash As Hashtable = BacHangs
            zHash.Clear()
            Dim zSplit() As String
            ' Keys is changed in place after each value has been read with its original key, so
            ' the lookup still matches. After "Hàng bậc" is renamed to "Bậc", two keys that end up
            ' the same would make Hashtable.Add throw.
            Dim Keys() As String = _BangCuoc.BacHang.Keys
            If Keys IsNot Nothing Then
                If Keys.Length > 0 Then
                    For I = 0 To Keys.Length - 1
                        zSplit = Split(_BangCuoc.BacHang.Item(Keys(I), "", True), BrameNix.ConstDefinition.sp_iCell)
                        zSplit(0) = zSplit(0).Replace(",", ".") 'Khong duoc Replace(",", ".") vao Keys(I)
                        Keys(I) = Keys(I).Replace("Hàng bậc", "Bậc")
                        zHash.Add(Keys(I), BrameNix.Converts.ToDbl(zSplit(0), 0))
                    Next
                End If
                Keys = Nothing
            End If

            zSplit = New String(BacHangs.Count - 1) {}
            BacHangs.Keys.CopyTo(zSplit, 0)
            System.Array.Sort(zSplit)
            BacHangsArr = zSplit
            zHash = Nothing
        End Sub
#End Region

#Region "Phuong tien"
        ''' <summary>
        ''' Rebuilds PhuongTiens from _BangCuoc.PhuongTien in the same way as InitBacHang. The
        ''' values here stay as text after the comma is replaced and are not converted to numbers.
        ''' </summary>
        Friend Overrides Sub InitHinhThucVC()
            Dim zHash As Hashtable = PhuongTiens
            zHash.Clear()

            Dim zSplit() As String
            Dim Keys() As String = _BangCuoc.PhuongTien.Keys
            If Keys IsNot Nothing Then
                If Keys.Length > 0 Then
                    For I = 0 To Keys.Length - 1
                        zSplit = Split(_BangCuoc.PhuongTien.Item(Keys(I), "", True), BrameNix.ConstDefinition.sp_iCell)
                        zSplit(0) = zSplit(0).Replace(",", ".") 'Khong duoc Replace(",", ".") vao Keys(I)
                        zHash.Add(Keys(I), zSplit(0))
                    Next
                End If
                Keys = Nothing
            End If
            ' When the table supplies no vehicles, five defaults with numeric coefficients are
            ' used, for example 1.3 for "Xe 3 cầu". In that case the hashtable holds numbers
            ' instead of strings.
            If zHash.Count = 0 Then
                zHash.Clear()
                zHash.Add("Ô tô", 1)
                zHash.Add("Xe 3 cầu", 1.3)
                zHash.Add("Xe <3 tấn", 1.3)
                zHash.Add("Xe tự đổ, nâng hạ", 1.15)
                zHash.Add("Xe có hút xả", 1.2)
            End If
            zSplit = New String(PhuongTiens.Count - 1) {}
            PhuongTiens.Keys.CopyTo(zSplit, 0)
            System.Array.Sort(zSplit)
            PhuongTiensArr = zSplit
            zHash = Nothing
        End Sub
#End Region

#Region "Loai duong"
        ''' <summary>
        ''' The six labels with empty values each contain " n", which nsCuoc maps to DuongLoai1
        ''' through DuongLoai6. Array.Sort sorts them by the current culture, which puts them in the
        ''' order 1 to 6.
        ''' </summary>
        Friend Overrides Sub InitLoaiDuong()
            LoaiDuongs.Clear()
            LoaiDuongs.Add("Loại 1", "")
            LoaiDuongs.Add("Loại 2", "")
            LoaiDuongs.Add("Loại 3", "")
            LoaiDuongs.Add("Loại 4", "")
            LoaiDuongs.Add("Loại 5", "")
            LoaiDuongs.Add("Loại 6", "")
            Dim zSplit() As String = New String(LoaiDuongs.Count - 1) {}
            LoaiDuongs.Keys.CopyTo(zSplit, 0)
            System.Array.Sort(zSplit)
            LoaiDuongsArr = zSplit
        End Sub
#End Region

#Region "TieuDe"
        ''' <summary>
        ''' Sets the base column titles that _FillData copies into the header rows. The State and
        ''' Nhom titles are blank. "Định mức" and "Thành tiền" are used more than once; the captions
        ''' set over them in the upper header rows tell them apart.
        ''' </summary>
        Friend Overrides Sub InitTieuDeCot()
            ReDim txt_TieuDeCot(ColIndex_Nhom)
            txt_TieuDeCot(ColIndex_State) = ""
            txt_TieuDeCot(ColIndex_STT) = "STT"
            txt_TieuDeCot(ColIndex_MSVT) = "Mã hiệu"
            txt_TieuDeCot(ColIndex_TenVT) = "Tên vật liệu"
            txt_TieuDeCot(ColIndex_DVTinh) = "Đơn vị"
            txt_TieuDeCot(ColIndex_KLDonVi) = "Khối lượng đơn vị"

            txt_TieuDeCot(ColIndex_BacHang) = "Bậc hàng"
            txt_TieuDeCot(ColIndex_HSBacHang) = "Hệ số bậc hàng"

            txt_TieuDeCot(ColIndex_NguonMua) = "Nguồn mua"
            txt_TieuDeCot(ColIndex_GiaMua) = "Giá mua"

            txt_TieuDeCot(ColIndex_TyLeKL) = "Tỷ lệ %"
            txt_TieuDeCot(ColIndex_PhuongTien) = "Phương tiện"
            txt_TieuDeCot(ColIndex_HSPhuongTien) = "Hệ số P.tiện"
            txt_TieuDeCot(ColIndex_LoaiDuong) = "Loại đường"
            txt_TieuDeCot(ColIndex_CuLy) = "Cự ly (km)"
            txt_TieuDeCot(ColIndex_TongCuLy) = "Tổng cự ly"
            txt_TieuDeCot(ColIndex_CuocCoBan) = "Cước cơ bản"
            txt_TieuDeCot(ColIndex_CPKhac) = "Chi phí khác (đ/Tấn)"
            txt_TieuDeCot(ColIndex_ThanhTienVC) = "Thành tiền"
            txt_TieuDeCot(ColIndex_TongChiPhiVC) = "Tổng CP vận chuyển"

            txt_TieuDeCot(ColIndex_TC_DMBocXep) = "Định mức"
            txt_TieuDeCot(ColIndex_TC_TTBocXep) = "Thành tiền"
            txt_TieuDeCot(ColIndex_TC_DMHaoHut) = "Định mức"
            txt_TieuDeCot(ColIndex_TC_TTHaoHut) = "Thành tiền"
            txt_TieuDeCot(ColIndex_TC_TongCP) = "Cộng CP trung chuyển"
            txt_TieuDeCot(ColIndex_GiaVLDenChanCT) = "Giá VL đến chân công trình"
            txt_TieuDeCot(ColIndex_GiaVLBQDenChanCT) = "Giá VL bình quân đến chân công trình"

            txt_TieuDeCot(ColIndex_HT_DMBocXep) = "Định mức"
            txt_TieuDeCot(ColIndex_HT_TTBocXep) = "Thành tiền"
            txt_TieuDeCot(ColIndex_HT_DMHaoHut) = "Định mức"
            txt_TieuDeCot(ColIndex_HT_TTHaoHut) = "Thành tiền"
            txt_TieuDeCot(ColIndex_HT_HinhThuc) = "Hình thức VC"
            txt_TieuDeCot(ColIndex_HT_CuLy) = "Cự ly (m)"
            txt_TieuDeCot(ColIndex_HT_DM10mDau) = "ĐM 10m đầu"
            txt_TieuDeCot(ColIndex_HT_DM10mTiep) = "ĐM 10m tiếp"
            txt_TieuDeCot(ColIndex_HT_ThanhTien) = "Thành tiền"
            txt_TieuDeCot(ColIndex_HT_CongCP) = "Cộng CP tại hiện trường"
            txt_TieuDeCot(ColIndex_GiaVLDenHT) = "Giá VL đến hiện trường"
            txt_TieuDeCot(ColIndex_Nhom) = ""
        End Sub
#End Region

        ''' <summary>
        ''' Editing starts first, and then the edit box takes the alignment of the cell at
        ''' RangeSelected, so the text stays in the same place as in the grid.
        ''' </summary>
        Friend Overrides Sub Pic_Main_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            BeginEdit(False)
            txt_Focus.TextAlign = GetAlignment(RangeSelected.RowIndex, RangeSelected.ColumnIndex)
        End Sub
    End Class
End Namespace
