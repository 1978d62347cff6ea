' Builds and edits a freight-cost grid whose rows live in the DataTable _Data, each tagged by Nhom
' ('TH' title, 'LU' parameter, 'CH' column header, 'VT' material) and ordered by RowIndex.
' _FillData first snapshots the existing material cost lines into VTDaTinhCuoc through
' LuuLaiVTDaTinhCuoc, clears the table, writes the title, parameter and header rows, then passes
' each distinct material of the current item to FillDataRow. FillDataRow either replays the
' snapshot lines for that material or builds a fresh row with grade coefficient and weight factor.
' The loading-wage, VAT, adjustment-factor and interpolation settings are kept as strings in
' _Infos. RowRemove and ThemDongCuoc delete or insert rows and shift RowIndex to match.
#Region "Imports"

Imports System.ComponentModel
Imports BrameNix.Converts
Imports MiraLio
Imports BrameNix
Imports ElriNia
Imports MiraLio.WelroVan
Imports MiraLio.EtaDataTable
Imports BrameNix.mEnums
Imports ElriNia.DGCollection
Imports RenreDex.CuocOto.mCuocOto
Imports RenreDex.Zendaria.EtaData
Imports RenreDex.ToolBar

#End Region

Namespace CuocOto
Partial Public MustInherit Class cCuocOtoSheet
   Inherits MiraLio.cBaseSheet

#Region "Controls"
   ''' <summary>
   ''' InitTenBangCuoc keeps this list in step with the cost-table name stored on the current item.
   ''' </summary>
   Friend WithEvents cb_DSBangCuoc As System.Windows.Forms.ComboBox
   ''' <summary>
   ''' _FillData enables this menu only when the project has more than one item to copy from.
   ''' </summary>
   Friend WithEvents mnu_CopyCuoctuHM As System.Windows.Forms.ToolStripMenuItem
#End Region

#Region "Private Variable"

#End Region

#Region "Config Grid Colums"

#End Region

#Region "Remove Row/ Insert Row"
   ''' <summary>
   ''' Deletes rows RowIndex to RowIndex+rCount-1 and moves every later row up by rCount, so
   ''' numbering keeps no gap. Example: RowIndex=5, rCount=2 deletes rows 5 and 6, and row 7 becomes
   ''' 5.
   ''' </summary>
   Public Overridable Sub RowRemove(ByVal RowIndex As Integer, Optional ByVal rCount As Integer = 1)

      Dim DRs() As DataRow
      DRs = _Data.Select("(RowIndex>=" & RowIndex & ") AND (RowIndex<=" & (RowIndex + rCount - 1) & ")")
      If Not DRs Is Nothing Then
         For I As Integer = 0 To DRs.Length - 1
            DRs(I).Delete()
         Next
      End If

      ' The rows deleted just above are not returned again, because Select by default skips
      ' deleted rows, and their indexes are not above the range anyway.
      DRs = _Data.Select("RowIndex>" & (RowIndex + rCount - 1))
      If Not DRs Is Nothing Then
         Dim R As DataRow
         For I As Integer = 0 To DRs.Length - 1
            R = DRs(I)
            With R
               .Item("RowIndex") = .Item("RowIndex") - rCount
            End With
         Next
         DRs = Nothing
      End If
      ' Commits the deletions so the deleted rows leave the table and the new RowIndex values
      ' count as unchanged.
      _Data.AcceptChanges()

   End Sub

   ''' <summary>
   ''' Returns the nearest 'VT' row at or above RowIndex by sorting matches in descending RowIndex
   ''' order and taking the first. Returns Nothing when there is no table or no such row.
   ''' </summary>
   Friend Overridable Function PrevVLRow(ByVal RowIndex As Integer) As DataRow
      If _Data Is Nothing Then Return Nothing

      Dim DRs() As DataRow
      DRs = _Data.Select("(RowIndex<=" & RowIndex & ")AND(Nhom='VT')", "RowIndex DESC")
      If DRs Is Nothing Then Return Nothing
      If DRs.Length = 0 Then Return Nothing

      Return DRs(0)
   End Function
#End Region

#Region "NoiSuy"

#End Region

#Region "Data Sources"

#End Region

#Region "Copy Data Cuoc Vanchuyen"
   ''' <summary>
   ''' Appends the grid rows for one material at RowIndex. RowIndex is ByRef and is advanced once
   ''' per row added, so the caller's numbering continues after them.
   ''' </summary>
   Friend Overridable Function FillDataRow(ByVal DR As DataRow, ByVal STT As Integer, ByRef RowIndex As Integer) As Boolean
      Try
         Dim MSVT As String
         Dim TenVT As String
         Dim DVT As String
         Dim TL As Double = 1
         Dim GiaTB As Double

         With DR
            MSVT = ToStr(.Item("MSVT"))
            TenVT = ToStr(.Item("TenVT"))
            DVT = ToStr(.Item("DVTinh"))
            GiaTB = ToDbl(.Item("GiaTB"), 0)
         End With

         ' Built in the same shape as the keys in LuuLaiVTDaTinhCuoc: upper-case MSVT, TenVT and
         ' DVTinh joined by sp_iDataRow. TenVT and DVTinh must match exactly for the cached lines
         ' to be reused.
         Dim Key As String
         Key = MSVT.ToUpper & sp_iDataRow _
               & TenVT & sp_iDataRow _
               & DVT

         ' A material that was costed before the grid was rebuilt gets its earlier lines back,
         ' with STT and GiaTB replaced by the current values, instead of a fresh default row.
         If VTDaTinhCuoc.ContainsKey(Key) Then
            Return FillDataRow_CuocLines(VTDaTinhCuoc.Item(Key), STT, RowIndex, GiaTB)
         End If

         'BacHang
         Dim BacHang As String = ""
         ' 1 is the coefficient when no grade is found.
         Dim HSBacHang As Double = 1
         If DGCollection.DGCollect.ContainsVT(MSVT) Then
            Dim VT As ElriNia.cVatTu
            VT = DGCollection.DGCollect.GetVatTuFromAll(MSVT)
            If VT.InfosStringHash.ContainsKey("BacHang") Then
               BacHang = VT.InfosStringHash.Item("BacHang")
               ' This is a string comparison, so "3" passes and "A" does not. The coefficient is
               ' looked up under "Hàng bậc N" first, then under "Bậc N", and the label shown is
               ' always "Bậc N". A value outside this range stays as it is and, being non-empty,
               ' skips auto-detection below.
               If "1" <= BacHang And BacHang <= "9" Then
                  If BacHangs.ContainsKey("Hàng bậc " & BacHang) Then
                     HSBacHang = ToDbl(BacHangs.Item("Hàng bậc " & BacHang), 1)
                  ElseIf BacHangs.ContainsKey("Bậc " & BacHang) Then
                     HSBacHang = ToDbl(BacHangs.Item("Bậc " & BacHang), 1)
                  End If
                  BacHang = "Bậc " & BacHang
               End If
            End If
         End If

         'Autodetec BacHang.
         If BacHang = "" Then
            ' Runs only when the material info gave no grade, and guesses the grade from the
            ' material name.
            BacHang = mCuocOto.AutoDetectBacHang(TenVT)
            If Not BacHang = "" Then

               '2. Detect HSBacHang
               If BacHangs.Count = 0 Then InitBacHang()
               ' Tries the detected key as given, then its "Hàng bậc" form. For example "Bậc 2"
               ' falls back to "Hàng bậc 2".
               If BacHangs.ContainsKey(BacHang) Then
                  HSBacHang = ToDbl(BacHangs.Item(BacHang), 1)

               ElseIf BacHang.StartsWith("Bậc ") _
                  AndAlso BacHangs.ContainsKey(BacHang.Replace("Bậc ", "Hàng bậc ")) _
                  Then
                  HSBacHang = ToDbl(BacHangs.Item(BacHang.Replace("Bậc ", "Hàng bậc ")), 1)

               End If

               '2. Fill BachHang
               If BacHang.StartsWith("Hàng bậc ") Then
                  ' The label is normalised to the short "Bậc" form, whichever key form produced
                  ' the coefficient.
                  BacHang = BacHang.Replace("Hàng bậc ", "Bậc ")
               End If
            End If
         End If

         'Tinh trong luong
         If DVT.ToLower = "tấn" Then
            TL = 1
         ElseIf DVT.ToLower = "kg" Then
            TL = 0.001
         ElseIf DVT.ToLower = "gam" Then
            TL = 0.000001
         ElseIf DVT.ToLower = "gram" Then
            TL = 0.000001
         Else
            TL = ToDbl(DGCollection.DGCollect.VTInfos(MSVT, "TyTrong"), 0)
         End If

         'Fill du lieu vao DataRow
         Me._Data.Rows.Add(NewRowArr("" _
                        , CStr(STT) _
                        , MSVT _
                        , TenVT _
                        , DVT _
                        , CStr(TL) _
                        , BacHang _
                        , CStr(HSBacHang) _
                        , "" _
                        , "Ô tô" _
                        , CStr(1) _
                        , "Loại 1" _
                        , CStr(0) _
                        , CStr(0) _
                        , "0" _
                        , "0" _
                        , "0" _
                        , "0" _
                        , "0" _
                        , "0" _
                        , CStr(GiaTB) _
                        , "0" _
                        , "0" _
                        , CStr(0) _
                        , "0" _
                        , "VT" _
                        , "" _
                        , CStr(RowIndex) _
                        , CStr(0) _
                        , "" _
                        , ""))
         ' The fresh row carries vehicle "Ô tô" with factor 1, road type "Loại 1", zero amounts,
         ' GiaTB, group "VT" and the current RowIndex. Its computed cells are filled later by
         ' CalcAll in _FillData.
         RowIndex += 1
         Return Nothing
      Catch ex As Exception
         ' On an exception before the row is added, RowIndex is left unchanged.
         mEEr.Report(ex, "GridCuocVC.FillDataRow")
      End Try
   End Function

   ''' <summary>
   ''' Replays cached text as grid rows. Lines are split on sp_oDataRow and cells on sp_iDataRow.
   ''' Only the first line gets the new STT; every line gets the current GiaTB and the next
   ''' RowIndex. Example: three cached lines at RowIndex 10 become rows 10, 11 and 12, and RowIndex
   ''' ends at 13. Empty text adds nothing and returns False.
   ''' </summary>
   Friend Overridable Function FillDataRow_CuocLines(ByVal CuocLines As String, ByVal STT As Integer, ByRef RowIndex As Integer, ByVal GiaTB As Double) As Boolean
      Try
         If CuocLines = "" Then Return False
         Dim oDataRows() As String
         Dim iDataCells() As String
         oDataRows = Split(CuocLines, sp_oDataRow)
         Dim I As Integer
         For I = 0 To oDataRows.Length - 1
            iDataCells = Split(oDataRows(I), sp_iDataRow)
            If I = 0 Then iDataCells(1) = CStr(STT)
            iDataCells(ColIndex_GiaTB) = CStr(GiaTB)
            iDataCells(ColIndex_RowIndex) = CStr(RowIndex)
            Me._Data.Rows.Add(iDataCells)
            RowIndex += 1
         Next
         Return True
      Catch ex As Exception
         mEEr.Report(ex, "cCuocOto_CaoBang.FillDataRow_CuocLines")
         Return False
      End Try
   End Function
   ''' <summary>
   ''' Rebuilds VTDaTinhCuoc from the current grid so _FillData can restore each material's cost
   ''' lines after it clears the table. Consecutive rows with the same material key form one entry,
   ''' their serialised rows joined by sp_oDataRow. Example: rows A, A, B store A with two lines and
   ''' B with one.
   ''' </summary>
   Friend Overridable Sub LuuLaiVTDaTinhCuoc()

      Try

         ' Reset first, so the cache is empty, not stale, when there is no data or no rows.
         VTDaTinhCuoc = New Hashtable

         If Me._Data Is Nothing Then Exit Sub

         Dim DRs() As DataRow

         ' Every row except title, parameter and header rows is taken, sorted by RowIndex so that
         ' one material's lines stay adjacent.
         DRs = Me._Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
         If DRs.Length = 0 Then Exit Sub

         Dim MSVT As String
         Dim TenVT As String
         Dim DVT As String

         Dim Key As String
         Key = ""
         Dim NewKey As String
         Dim CuocLines As String
         CuocLines = ""
         For I As Integer = 0 To DRs.Length - 1
            With DRs(I)
               ' Cells are read through WelroVan.Range and its Value is used. MSVT is trimmed and
               ' upper-cased for the key.
               MSVT = ToStr(New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("MSVT"))).Value, "").Trim.ToUpper

               ' Rows with an empty MSVT are skipped without ending the current group.
               If MSVT <> "" Then

                  TenVT = ToStr(New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("TenVT"))).Value)
                  DVT = ToStr(New MiraLio.WelroVan.Range(1, 1, ToStr(.Item("DVTinh"))).Value)

                  NewKey = MSVT _
                        & sp_iDataRow & TenVT _
                        & sp_iDataRow & DVT

                  ' A new key closes the previous group. If the same key shows up again later,
                  ' only its first group is kept, because of the ContainsKey check.
                  If NewKey <> Key Then
                     If Not Key = "" Then
                        If Not VTDaTinhCuoc.ContainsKey(Key) Then
                           VTDaTinhCuoc.Add(Key, CuocLines)
                        End If
                     End If
                     CuocLines = MiraLio.Converts.DataRow2Str(DRs(I))
                     Key = NewKey
                  Else
                     CuocLines = CuocLines _
                        & sp_oDataRow & MiraLio.Converts.DataRow2Str(DRs(I))
                  End If
               End If
            End With
         Next

         ' Stores the last group, which no key change inside the loop closes.
         If Key <> "" Then
            If Not VTDaTinhCuoc.ContainsKey(Key) Then
               VTDaTinhCuoc.Add(Key, CuocLines)
            End If
         End If

      Catch ex As Exception
         mEEr.Report(ex, "cCuocOto_KhanhHoa.LuuLaiVTDaTinhCuoc")
      End Try

   End Sub

#End Region


#Region "Lương Nhân công bốc xếp, Thuế VAT, HS điều chỉnh giá cước"

   ''' <summary>
   ''' Loading wage, stored as text in _Infos. It reads as 0 when _Infos is missing or the value
   ''' does not convert. The setter creates _Infos on first use.
   ''' </summary>
   Friend Overridable Property LuongNCBocXep As Double
      Get
         If _Infos Is Nothing Then Return 0
         Return ToDbl(_Infos.Item("LuongNCBocXep", CStr(0), False), 0)
      End Get
      Set(ByVal value As Double)
         If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
         _Infos.Item("LuongNCBocXep") = CStr(value)
      End Set
   End Property

   ''' <summary>
   ''' Adjustment factor, stored in _Infos. It defaults to 1, not 0, when missing or unconvertible.
   ''' </summary>
   Friend Overridable Property HSDieuChinhGiaCuoc As Double
      Get
         If _Infos Is Nothing Then Return 1
         Return ToDbl(_Infos.Item("HSDieuChinhGiaCuoc", CStr(1)), 1)
      End Get
      Set(ByVal value As Double)
         If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
         _Infos.Item("HSDieuChinhGiaCuoc") = CStr(value)
      End Set
   End Property

   ''' <summary>
   ''' VAT rate, stored in _Infos, with 0 as the default.
   ''' </summary>
   Friend Overridable Property ThueVAT As Double
      Get
         If _Infos Is Nothing Then Return 0
         Return ToDbl(_Infos.Item("ThueVAT", CStr(0)), 0)
      End Get
      Set(ByVal value As Double)
         If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
         _Infos.Item("ThueVAT") = CStr(value)
      End Set
   End Property
#End Region


#Region "Load/ Fill Data"
   ''' <summary>
   ''' Rebuilds the whole grid for the current item. The order is: snapshot cost lines, clear, 3
   ''' title rows, 3 parameter rows, 2 header rows, then one material entry per distinct material,
   ''' then recalculate. Returns False when start-up failed, the item is locked or an error occurs.
   ''' </summary>
   Public Overridable Function _FillData() As Boolean
      If Not AppMain.StartUpOK Then Return False
      ' ErrStep records how far the build got, so the error report shows the failing stage.
      Dim ErrStep As String = "AAAAAAA"
      Try
         mToolBar.EnableSaveButton(True)

         ' Must run before DataClear; afterwards the existing cost lines would be gone and every
         ' material would get a default row.
         LuuLaiVTDaTinhCuoc()

         Me.StartRow = 0
         Me.StartColumn = 0

         DataClear()

         ErrStep = "11111111"

         Dim RowIndex As Integer = 0
         Dim Rng As New WelroVan.Range(-1, -1, 0, 0)


         'Append Header: Tiêu đề bảng
         Dim _txt_TieuDeBang As String = Zendaria.TelteTro.mTelteTro.TieuDeBang("CuocOto")
         ' The configured title replaces txt_TieuDeBang only when it is non-empty; otherwise the
         ' previous title stays.
         If Not _txt_TieuDeBang = "" Then Me.txt_TieuDeBang = _txt_TieuDeBang
         Rng = New WelroVan.Range(-1, -1, 0, 0)
         Rng.Value = Me.txt_TieuDeBang
         Rng.Font = MiraLio.mFonts.TieuDeBangFont
         Rng.Alignment = StringAlignment.Center
         _Data.Rows.Add(NewRowArr("" _
                                  , Rng.ToStrX _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "TH" _
                                  , "" _
                                  , CStr(RowIndex) _
                                  , CStr(26) _
                                  , "" _
                                  , ""))
         ' Title rows are tagged 'TH' and take height 26 for the main title and 20 for the project
         ' and item names. The text is stored through Rng.ToStrX together with its font and
         ' alignment.
         RowIndex += 1

         'Append Header: Tên công trình
         Rng = New WelroVan.Range(-1, -1, 0, 0)
         Rng.Value = AppMain.BeginCTHeader & AppMain.MyCT.TenCT
         Rng.Font = MiraLio.mFonts.TenCongTrinhFont
         Rng.Alignment = StringAlignment.Center
         _Data.Rows.Add(NewRowArr("" _
                                  , Rng.ToStrX _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "TH" _
                                  , "" _
                                  , CStr(RowIndex) _
                                  , CStr(20) _
                                  , "" _
                                  , ""))
         RowIndex += 1

         'Append Header: Tên hạng mục
         Rng = New WelroVan.Range(-1, -1, 0, 0)
         Rng.Value = AppMain.BeginHMHeader & AppMain.CurentHM.TenHM
         Rng.Font = MiraLio.mFonts.TenHMFont
         Rng.Alignment = StringAlignment.Center
         _Data.Rows.Add(NewRowArr("" _
                                  , Rng.ToStrX _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "" _
                                  , "TH" _
                                  , "" _
                                  , CStr(RowIndex) _
                                  , CStr(20) _
                                  , "" _
                                  , ""))
         RowIndex += 1

         'Lương nhân công bốc, xếp
         _Data.Rows.Add(NewRowArr("" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "Lương nhân công bốc dỡ:" _
                           , CStr(LuongNCBocXep) _
                           , "LU" _
                           , "" _
                           , CStr(RowIndex) _
                           , CStr(20) _
                           , "" _
                           , ""))
         ' The three 'LU' rows put a label in one cell and the current LuongNCBocXep, ThueVAT or
         ' HSDieuChinhGiaCuoc in the next, so these values are shown in the grid itself.
         RowIndex += 1

         'VAT
         _Data.Rows.Add(NewRowArr("" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "Thuế VAT:" _
                           , CStr(ThueVAT) _
                           , "LU" _
                           , "" _
                           , CStr(RowIndex) _
                           , CStr(20) _
                           , "" _
                           , ""))
         RowIndex += 1

         'HS Dieu chinh gia cuoc
         _Data.Rows.Add(NewRowArr("" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "" _
                           , "Hệ số điều chỉnh:" _
                           , CStr(HSDieuChinhGiaCuoc) _
                           , "LU" _
                           , "" _
                           , CStr(RowIndex) _
                           , CStr(20) _
                           , "" _
                           , ""))
         RowIndex += 1

         'Append Header: Tiêu đề cột
         ErrStep = "22222222"

         ' The array holds ColIndex_MoreInfo+1 cells. txt_TieuDeCot must not be longer, or the
         ' copy loop below fails.
         Dim _TieuDeCot(ColIndex_MoreInfo) As Object
         Dim I As Integer
         ' Default column titles are created on first use.
         If txt_TieuDeCot Is Nothing Then
            InitTieuDeCot()
         End If
         For I = 0 To txt_TieuDeCot.Length - 1
            _TieuDeCot(I) = txt_TieuDeCot(I)
         Next
         ' A heading followed by sp_iCell and N covers N cells, itself and the following cells set
         ' to "Hide". For example, CuocCoBan with 3 covers CuocSauThue and CuocTruocThue.
         _TieuDeCot(ColIndex_PhuongTien) = txt_TieuDeCot(ColIndex_PhuongTien) & sp_iCell & "2"
         _TieuDeCot(ColIndex_HSPhuongTien) = "Hide"
         _TieuDeCot(ColIndex_LoaiDuong) = txt_TieuDeCot(ColIndex_LoaiDuong) & sp_iCell & "3"
         _TieuDeCot(ColIndex_CuLy) = "Hide"
         _TieuDeCot(ColIndex_TongCuLy) = "Hide"
         _TieuDeCot(ColIndex_CuocCoBan) = "Chi phí vận chuyển" & sp_iCell & "3"
         _TieuDeCot(ColIndex_CuocSauThue) = "Hide"
         _TieuDeCot(ColIndex_CuocTruocThue) = "Hide"
         _TieuDeCot(ColIndex_DMNCBocDo) = "Chi phí bốc dỡ" & sp_iCell & "3"
         _TieuDeCot(ColIndex_CuocNangHa) = "Hide"
         _TieuDeCot(ColIndex_ThanhTienBocDo) = "Hide"
         _TieuDeCot(ColIndex_GiaTB) = txt_TieuDeCot(ColIndex_GiaTB)
         _TieuDeCot(ColIndex_DMHaoHut) = "Hao hụt" & sp_iCell & "2"
         _TieuDeCot(ColIndex_TTHaoHut) = "Hide"
         _TieuDeCot(ColIndex_Nhom) = "CH"
         _TieuDeCot(ColIndex_RowIndex) = RowIndex
         _TieuDeCot(ColIndex_Height) = 38
         _TieuDeCot(ColIndex_LastTime) = ""
         _TieuDeCot(ColIndex_MoreInfo) = ""
         _Data.Rows.Add(_TieuDeCot)
         RowIndex += 1

         ' The second header row leaves the leading columns as "Hide" under the first row's titles
         ' and gives sub-headings for the grouped columns. Its height is 0.
         _TieuDeCot = NewRowArr("Hide", "Hide", "Hide", "Hide", "Hide" _
                                  , "Hide", "Hide", "Hide" _
                                  , "Hide", "Phương tiện", "Hệ số P.tiện", "Loại đường", "Cự ly (km)" _
                                  , "Tổng cự ly", "Cước cơ bản" _
                                  , "Sau thuế", "Trước thuế" _
                                  , "Định mức(công/tấn)", "Cước nâng hạ (đ/tấn)" _
                                  , "Thành tiền" _
                                  , "Hide", "Định mức", "Thành tiền" _
                                  , "Hide", "Hide" _
                                  , "CH", "", CStr(RowIndex), CStr(0), "", "")
         _Data.Rows.Add(_TieuDeCot)
         RowIndex += 1

         'Fill Vật Liệu
         ErrStep = "33333333"

         'Nếu là HM bị khoá thì ra khỏi Fill Data
         If AppMain.CurentHM.isLock Then Return False

         ' The item's material list is generated when it is missing, has no table or has no rows.
         If AppMain.CurentHM.CTVT Is Nothing Then
            AppMain.TaoCTVT()
         ElseIf AppMain.CurentHM.CTVT.Data Is Nothing Then
            AppMain.TaoCTVT()
         ElseIf AppMain.CurentHM.CTVT.Data.Rows.Count = 0 Then
            AppMain.TaoCTVT()
         End If

         ErrStep = "4444444444"
         Dim DRs_VLs() As DataRow
         ' Only 'VL' items are taken, without 'ZV999' and without VTGroup 'TT'. Sorting by MSVT,
         ' TenVT and DVTinh places repeated entries next to each other.
         DRs_VLs = AppMain.CurentHM.CTVT.Data.Select("(LoaiHP='VL')AND(MSVT<>'ZV999')AND(VTGroup<>'TT')", "MSVT, TenVT, DVTinh")

         ErrStep = "555555555"
         ' Because of the sort, equal MSVT/TenVT/DVTinh triples are adjacent, so comparing with
         ' the previous key calls FillDataRow once per distinct material. STT counts materials,
         ' not rows. Example: A, A, B gives STT 1 and 2.
         If Not DRs_VLs Is Nothing AndAlso DRs_VLs.Length > 0 Then
            Dim VTKey As String

            Dim PreVTKey As String
            PreVTKey = ""

            Dim STT As Integer = 1
            For I = 0 To DRs_VLs.Length - 1
               VTKey = DRs_VLs(I).Item("MSVT") & "<>" _
                     & DRs_VLs(I).Item("TenVT") & "<>" _
                     & DRs_VLs(I).Item("DVTinh")
               If Not VTKey = PreVTKey Then
                  FillDataRow(DRs_VLs(I), STT, RowIndex)
                  STT = STT + 1
                  PreVTKey = VTKey
               End If
            Next
         End If


         ErrStep = "666666666"
         ' Runs after all rows exist, so computed cells of fresh and replayed rows are filled in
         ' one pass.
         Me.CalcAll()

         ErrStep = "77777777777"

         Dim DR As DataRow
         DR = Me.DataRow(10)
         If Not DR Is Nothing Then
            If MiraLio.Converts.CellValue(DR, ColIndex_CuLy, 0) = 0 Then
            End If
         End If

         ErrStep = "888888888"
         If Not Me.mnu_CopyCuoctuHM Is Nothing _
            AndAlso AppMain.MyCT IsNot Nothing _
            AndAlso AppMain.MyCT.HangMucs IsNot Nothing Then

            Me.mnu_CopyCuoctuHM.Enabled = (AppMain.MyCT.HangMucs.Count > 1)
         End If

         ErrStep = "9999999999"
         Return True

      Catch ex As Exception
         ' The failing stage is reported, and the Finally block still commits whatever rows were
         ' added.
         mEEr.Report(ex, "cCuocOto_KhanhHoa.FillData ErrStep=" & ErrStep)
         Return False
      Finally
         ' Runs on every exit path, including the early returns, so the table never keeps pending
         ' changes from the rebuild.
         _Data.AcceptChanges()
         Me.RefreshScrollMap()
      End Try
   End Function
   ''' <summary>
   ''' Syncs the cost-table list with the name stored on the current item. With nothing selected, it
   ''' shows the stored name or else picks the first entry. With a selection, it switches only when
   ''' the stored name differs ignoring case, and picks the first entry when no name is stored.
   ''' </summary>
   Friend Overridable Sub InitTenBangCuoc()
      Dim VL_TenBangCuocOto As String = ""
      If AppMain.CurentHM IsNot Nothing Then
         VL_TenBangCuocOto = AppMain.CurentHM.VL_TenBangCuocOto
      End If
      If cb_DSBangCuoc.SelectedIndex = -1 Then
         If VL_TenBangCuocOto <> "" Then
            cb_DSBangCuoc.Text = VL_TenBangCuocOto
         ElseIf cb_DSBangCuoc.Items.Count > 0 Then
            cb_DSBangCuoc.SelectedIndex = 0
         End If
      Else
         If VL_TenBangCuocOto <> "" Then
            If Not CStr(cb_DSBangCuoc.Items.Item(cb_DSBangCuoc.SelectedIndex)).ToLower _
               = VL_TenBangCuocOto.ToLower Then

               cb_DSBangCuoc.Text = VL_TenBangCuocOto
            End If
         Else
            cb_DSBangCuoc.SelectedIndex = 0
         End If
      End If
   End Sub

#End Region

#Region "Thêm/ Xoá dòng"
   ''' <summary>
   ''' Counts material rows ('VT'). Returns 0 when there is no table.
   ''' </summary>
   Friend Overridable Function VLCount() As Integer
      If Me._Data Is Nothing Then Return 0

      Dim DRs() As DataRow
      DRs = Me._Data.Select("Nhom='VT'")
      If DRs Is Nothing Then Return 0

      Dim R As Integer = DRs.Length
      DRs = Nothing
      Return R
   End Function

   ''' <summary>
   ''' Maps each distinct material key (upper-case trimmed MSVT, trimmed TenVT and DVTinh) to the
   ''' RowIndex of its first row in the order Select returns. Also stores the map in _DSVLs. Returns
   ''' Nothing, leaving _DSVLs unchanged, when there are no material rows.
   ''' </summary>
   Friend Overridable Function DSVLs() As Hashtable

      If Me._Data Is Nothing Then Return Nothing

      Dim DRs() As DataRow
      DRs = Me._Data.Select("Nhom='VT'")
      If DRs Is Nothing Then Return Nothing
      If DRs.Length = 0 Then Return Nothing

      Dim Key As String
      Dim R As New Hashtable
      For I As Integer = 0 To DRs.Length - 1
         With DRs(I)
            Key = ToStr(.Item("MSVT")).Trim.ToUpper _
                  & sp_iDataRow & ToStr(.Item("TenVT")).Trim _
                  & sp_iDataRow & ToStr(.Item("DVTinh")).Trim

            If Not R.ContainsKey(Key) Then R.Add(Key, .Item("RowIndex"))
         End With
      Next
      DRs = Nothing
      _DSVLs = R
      Return R
   End Function

   ''' <summary>
   ''' Inserts one cost line under the material that owns RowIndex. The template is the last 'VT'
   ''' row at or above it. Returns False when there is none.
   ''' </summary>
   Friend Overridable Function ThemDongCuoc(ByVal RowIndex As Integer, Optional ByVal UnReDo As Boolean = True) As Boolean
      Try
         Dim DR As DataRow
         Dim DRs() As DataRow

         DRs = Me._Data.Select("(Nhom='VT')AND(RowIndex<=" & RowIndex & ")" _
            , "RowIndex")

         If DRs Is Nothing Then
            Return False
         End If
         If DRs.Length = 0 Then
            Return False
         End If

         ' With rows sorted by ascending RowIndex, the last match is the nearest material row at
         ' or above RowIndex.
         DR = DRs(DRs.Length - 1)

         'UnReDo
         Dim _UnReDoItem As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing
         ' The table is cloned before the change and again after it, and both are stored as one
         ' undo step.
         If UnReDo Then
            _UnReDoItem = New MiraLio.EtaUnReDo.cEtaUnReDoItem( _
                              "" _
                              , "DataTable" _
                              , "" _
                              , "" _
                              , mDataTable.Clone( _
                                        Me._Data _
                                        ) _
                              )
         End If

         'Thêm dòng
         DRs = Me.RowAdd(RowIndex + 1, 1)

         'Copy Tên VV, ĐVT, MSHH
         Dim I As Integer
         ' The new row gets the template's MSVT, TenVT and DVTinh, so LuuLaiVTDaTinhCuoc groups it
         ' with that material as an extra cost line when the grid is rebuilt.
         If Not DRs Is Nothing AndAlso DRs.Length > 0 Then
            For I = 0 To DRs.Length - 1
               With DRs(I)
                  .Item(ColIndex_MSVT) = DR.Item(ColIndex_MSVT)
                  .Item(ColIndex_TenVT) = DR.Item(ColIndex_TenVT)
                  .Item(ColIndex_DVTinh) = DR.Item(ColIndex_DVTinh)
               End With
            Next
            ' Only one row is added, so recalculating RowIndex+1 covers it.
            Me.CalcRow(RowIndex + 1)
         End If

         Dim GridCuoc As Object = AppMain.CurentHM.GridData_CuocOto(True)

         Me.RefreshScrollMap()

         Me.Draw()

         'UnReDo
         If UnReDo Then
            Me._UnRedo.Store(_UnReDoItem, _
                  mDataTable.Clone( _
                              Me._Data _
                              ) _
                  )
         End If
         Return True

      Catch ex As Exception
         ' Errors are reported and the function returns the default False.
         BrameNix.mEEr.Report(ex, "GridCuocVC.mnu_ChenDong_Click")
      End Try
   End Function

#End Region

#Region "Public Properties"

   ''' <summary>
   ''' Number of grid columns, 0 when there is no table.
   ''' </summary>
   Public Overridable ReadOnly Property ColumnCount() As Integer
      Get
         If Me._Data Is Nothing Then Return 0
         Return Me._Data.Columns.Count
      End Get
   End Property
#End Region

#Region "Phía Nội suy"


   ''' <summary>
   ''' The interpolation method is read by suffix, ignoring case, so "can_duoi" and "can_tren"
   ''' match, with linear as the default. That default also covers a missing _Infos, an empty _Infos
   ''' or a missing key. The setter stores the enum name, which ends with one of these suffixes.
   ''' </summary>
   Friend Overridable Property PPNoiSuy() As mEnums.PPNoiSuyEnum
      Get
         If _Infos Is Nothing Then Return mEnums.PPNoiSuyEnum.TuyeNTinh
         If _Infos.Count = 0 Then Return mEnums.PPNoiSuyEnum.TuyeNTinh
         If Not _Infos.ContainsKey("PPNoiSuy") Then Return mEnums.PPNoiSuyEnum.TuyeNTinh
         Dim S As String = _Infos.Item("PPNoiSuy")
         If S.ToLower.EndsWith("can_duoi") Then
            Return PPNoiSuyEnum.Can_Duoi
         ElseIf S.ToLower.EndsWith("can_tren") Then
            Return PPNoiSuyEnum.Can_Tren
         Else
            Return PPNoiSuyEnum.TuyeNTinh
         End If
      End Get
      Set(ByVal value As mEnums.PPNoiSuyEnum)
         If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
         If _Infos.ContainsKey("PPNoiSuy") Then
            _Infos.Item("PPNoiSuy") = value.ToString
         Else
            _Infos.Add("PPNoiSuy", value.ToString)
         End If

      End Set
   End Property

   Friend Overridable Property BangCuoc() As cNoiSuyCuoc89
      Get
         Return _BangCuoc
      End Get
      Set(ByVal value As cNoiSuyCuoc89)
         _BangCuoc = value
      End Set
   End Property
#End Region

End Class
End Namespace
