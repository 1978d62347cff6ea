' Builds and maintains the table behind a per-material cost grid, and fills it from material data.
' DataClear defines the columns and NewRowArr produces value arrays in the same order, which every
' Rows.Add call relies on. RowIndex is the table's primary key and acts as the row position, so
' inserts shift later rows up and removals shift them down. LuuLaiVTDaTinhCuoc snapshots each
' material's run of rows into the VTDaTinhCuoc hashtable. FillDataRow then replays a snapshot
' through FillDataRow_CuocLines when the same material key comes up again, instead of building a
' fresh row. Three properties keep numeric settings in the _Infos string hash, which is created on
' first write.
Imports MiraLio
Imports MiraLio.Interfaces

Imports BrameNix

Namespace CuocOto
    Partial Public Class cCuocOto_QuangBinh
        Inherits cCuocOtoSheet
        Implements iSoltaVex


#Region "Grids"
#Region "Attrib & Properites"
        ''' <summary>
        ''' Because iData is ByRef, the caller's variable is pointed at a brand-new table with 44
        ''' columns. Rows.Add maps an Object() to these columns by position, so adding, removing or
        ''' reordering a column here means changing NewRowArr and every array passed to Rows.Add in
        ''' the same way.
        ''' </summary>
        Friend Overloads Sub DataClear(ByRef iData As DataTable)
            iData = New DataTable
            With iData.Columns
                .Add("State", Type.GetType("System.String"))

                ' Nhom_VT
                .Add("STT", Type.GetType("System.String"))
                .Add("MSVT", Type.GetType("System.String"))
                .Add("TenVT", Type.GetType("System.String"))
                .Add("DVTinh", Type.GetType("System.String"))
                .Add("KLDonVi", Type.GetType("System.String"))
                .Add("BacHang", Type.GetType("System.String"))
                .Add("HSBacHang", Type.GetType("System.String"))
                .Add("NguonMua", Type.GetType("System.String"))
                .Add("GiaMua", Type.GetType("System.String"))
                .Add("TyLeKL", Type.GetType("System.String"))

                ' Nhom_CuocBocXep
                .Add("PhuongTien", Type.GetType("System.String"))
                .Add("HSPhuongTien", Type.GetType("System.String"))
                .Add("LoaiDuong", Type.GetType("System.String"))
                .Add("CuLy", Type.GetType("System.String"))
                .Add("TongCuLy", Type.GetType("System.String"))

                .Add("CuocCoBan", Type.GetType("System.String"))
                .Add("CPKhac", Type.GetType("System.String"))
                .Add("ThanhTienVC", Type.GetType("System.String"))
                .Add("TongChiPhiVC", Type.GetType("System.String"))

                ' Nhom_TinhGia
                ' Nhom_CuocChuyenChan

                .Add("TC_DMBocXep", Type.GetType("System.String"))
                .Add("TC_TTBocXep", Type.GetType("System.String"))
                .Add("TC_DMHaoHut", Type.GetType("System.String"))
                .Add("TC_TTHaoHut", Type.GetType("System.String"))
                .Add("TC_TongCP", Type.GetType("System.String"))
                .Add("GiaVLDenChanCT", Type.GetType("System.String"))
                .Add("GiaVLBQDenChanCT", Type.GetType("System.String"))


                ' Nhom_CuocChuyenHienTruong
                .Add("HT_DMBocXep", Type.GetType("System.String"))
                .Add("HT_TTBocXep", Type.GetType("System.String"))
                .Add("HT_DMHaoHut", Type.GetType("System.String"))
                .Add("HT_TTHaoHut", Type.GetType("System.String"))

                .Add("HT_HinhThuc", Type.GetType("System.String"))
                .Add("HT_CuLy", Type.GetType("System.String"))
                .Add("HT_DM10mDau", Type.GetType("System.String"))
                .Add("HT_DM10mTiep", Type.GetType("System.String"))
                .Add("HT_ThanhTien", Type.GetType("System.String"))

                .Add("HT_CongCP", Type.GetType("System.String"))
                .Add("GiaVLDenHT", Type.GetType("System.String"))


                .Add("Nhom", Type.GetType("System.String"))

                .Add("RowStyle", Type.GetType("System.String"))
                ' Only RowIndex and Height are Int32. Every other column is text, so numbers
                ' written into them (for example the Double values in FillDataRow) are stored as
                ' strings and must be converted back when read.
                .Add("RowIndex", Type.GetType("System.Int32"))

                .Add("Height", Type.GetType("System.Int32"))
                .Add("LastTime", Type.GetType("System.String"))
                .Add("MoreInfo", Type.GetType("System.String"))
            End With

            ' With RowIndex as the primary key, adding or editing a row onto an index that is
            ' already in use raises a constraint error. This is why the insert and remove methods
            ' shift existing rows before or after touching them.
            iData.PrimaryKey = New DataColumn() {iData.Columns("RowIndex")}
        End Sub
        ''' <summary>
        ''' Returns the 44 values in exactly the column order of DataClear, ready for
        ''' DataTable.Rows.Add.
        ''' </summary>
        Friend Function NewRowArr( _
                        ByVal iState As String _
                        , ByVal iSTT As String _
                        , ByVal iMSVT As String _
                        , ByVal iTenVT As String _
                        , ByVal iDVTinh As String _
                        , ByVal iKLDonVi As String _
                        , ByVal iBacHang As String _
                        , ByVal iHSBacHang As String _
                        , ByVal iNguonMua As String _
                        , ByVal iGiaMua As String _
                        , ByVal iTyLeKL As String _
                        , ByVal iPhuongTien As String _
                        , ByVal iHSPhuongTien As String _
                        , ByVal iLoaiDuong As String _
                        , ByVal iCuLy As String _
                        , ByVal iTongCuLy As String _
                        , ByVal iCuocCoBan As String _
                        , ByVal iCPKhac As String _
                        , ByVal iThanhTienVC As String _
                        , ByVal iTongChiPhiVC As String _
                        , ByVal iTC_DMBocXep As String _
                        , ByVal iTC_TTBocXep As String _
                        , ByVal iTC_DMHaoHut As String _
                        , ByVal iTC_TTHaoHut As String _
                        , ByVal iTC_TongCP As String _
                        , ByVal iGiaVLDenChanCT As String _
                        , ByVal iGiaVLBQDenChanCT As String _
                        , ByVal iHT_DMBocXep As String _
                        , ByVal iHT_TTBocXep As String _
                        , ByVal iHT_DMHaoHut As String _
                        , ByVal iHT_TTHaoHut As String _
                        , ByVal iHT_HinhThuc As String _
                        , ByVal iHT_CuLy As String _
                        , ByVal iHT_DM10mDau As String _
                        , ByVal iHT_DM10mTiep As String _
                        , ByVal iHT_ThanhTien As String _
                        , ByVal iHT_CongCP As String _
                        , ByVal iGiaVLDenHT As String _
                        , ByVal iNhom As String _
                        , ByVal iRowStyle As String _
                        , ByVal iRowIndex As Integer _
                        , ByVal iHeight As Integer _
                        , ByVal iLastTime As String _
                        , ByVal iMoreInfo As String _
                        ) As Object()
            Return New Object() {iState _
                    , iSTT _
                    , iMSVT _
                    , iTenVT _
                    , iDVTinh _
                    , iKLDonVi _
                    , iBacHang _
                    , iHSBacHang _
                    , iNguonMua _
                    , iGiaMua _
                    , iTyLeKL _
                    , iPhuongTien _
                    , iHSPhuongTien _
                    , iLoaiDuong _
                    , iCuLy _
                    , iTongCuLy _
                    , iCuocCoBan _
                    , iCPKhac _
                    , iThanhTienVC _
                    , iTongChiPhiVC _
                    , iTC_DMBocXep _
                    , iTC_TTBocXep _
                    , iTC_DMHaoHut _
                    , iTC_TTHaoHut _
                    , iTC_TongCP _
                    , iGiaVLDenChanCT _
                    , iGiaVLBQDenChanCT _
                    , iHT_DMBocXep _
                    , iHT_TTBocXep _
                    , iHT_DMHaoHut _
                    , iHT_TTHaoHut _
                    , iHT_HinhThuc _
                    , iHT_CuLy _
                    , iHT_DM10mDau _
                    , iHT_DM10mTiep _
                    , iHT_ThanhTien _
                    , iHT_CongCP _
                    , iGiaVLDenHT _
                    , iNhom _
                    , iRowStyle _
                    , iRowIndex _
                    , iHeight _
                    , iLastTime _
                    , iMoreInfo _
                    }
        End Function
        ''' <summary>
        ''' Appends one blank row at LastRowIndex + 1, with Height 0 and every text column empty.
        ''' AcceptChanges leaves the new row in the Unchanged state, and the method returns the
        ''' index it used.
        ''' </summary>
        Public Overrides Function RowAdd() As Integer
            Dim rIndex = LastRowIndex + 1
            _Data.Rows.Add( _
                    NewRowArr( _
                        "" _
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
                        , rIndex _
                        , 0 _
                        , "" _
                        , "" _
                        ))
            Me._Data.AcceptChanges()
            Return rIndex
        End Function
        ''' <summary>
        ''' Inserts rCount blank rows starting at RowIndex and returns them in order. Existing rows
        ''' at or after that index are first moved up by rCount to free the slots.
        ''' </summary>
        Public Overrides Function RowAdd(ByVal RowIndex As Integer, Optional ByVal rCount As Integer = 1) As DataRow()
            Dim res() As DataRow = Nothing
            ' When the table is empty there is nothing to shift, so the blank rows are simply
            ' added.
            If _Data.Rows.Count > 0 Then
                Dim Rs() As DataRow = _Data.Select("RowIndex>=" & RowIndex)
                If Not Rs Is Nothing Then
                    ' The loop walks backwards so that, with the matches in ascending key order,
                    ' each row moves into a slot already vacated. Moving the lowest row first
                    ' would briefly duplicate a key: with rows 5 and 6 and rCount 1, row 5 would
                    ' become 6 while 6 still exists.
                    For iRow As Integer = Rs.Length - 1 To 0 Step -1
                        With Rs(iRow)
                            .Item("RowIndex") += rCount
                        End With
                    Next
                    Rs = Nothing
                End If
            End If

            ' A request past the end is clamped. For example, with LastRowIndex 10, RowIndex 15
            ' and rCount 2, the new rows get indexes 11 and 12.
            If RowIndex > LastRowIndex Then RowIndex = LastRowIndex + 1

            ' When rCount is 0, res becomes an empty array and the loop below adds nothing.
            ReDim res(rCount - 1)
            For i As Integer = 1 To rCount
                res(i - 1) = _Data.Rows.Add( _
                NewRowArr( _
                    "" _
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
                    , RowIndex _
                    , 0 _
                    , "" _
                    , "" _
                ))
                RowIndex += 1
            Next
            Me._Data.AcceptChanges()
            Return res
        End Function
        ''' <summary>
        ''' Deletes the rows in RowIndex..RowIndex+rCount-1 and closes the gap. For example,
        ''' RowIndex 3 and rCount 2 deletes rows 3 and 4, after which row 5 becomes 3 and row 6
        ''' becomes 4.
        ''' </summary>
        Public Overrides Sub RowRemove(ByVal RowIndex As Integer, Optional ByVal rCount As Integer = 1)
            Dim Rs() As DataRow = _Data.Select("(RowIndex>=" & RowIndex & ") AND (RowIndex<=" & RowIndex + rCount - 1 & ")")
            If Not Rs Is Nothing Then
                For i As Integer = 0 To Rs.Length - 1
                    Rs(i).Delete()
                Next
            End If

            ' Rows above the deleted range are moved down by rCount in ascending order, each into
            ' a slot that the deletion or an earlier decrement has already freed. AcceptChanges
            ' then removes the deleted rows for good.
            Rs = _Data.Select("RowIndex>" & RowIndex + rCount - 1)
            If Not Rs Is Nothing Then
                For i As Integer = 0 To Rs.Length - 1
                    With Rs(i)
                        .Item("RowIndex") -= rCount
                    End With
                Next
                Rs = Nothing
            End If
            Me._Data.AcceptChanges()
        End Sub
#End Region

#Region "Functions"
        ''' <summary>
        ''' Finds the nearest row at or above RowIndex whose Nhom is 'VT', which is the value
        ''' FillDataRow gives each material's main row. For example, with VT rows at 2 and 7, a
        ''' query for 5 returns row 2. It returns Nothing when there is no table or no such row.
        ''' </summary>
        Friend Overrides Function PrevVLRow(ByVal RowIndex As Integer) As DataRow
            If _Data Is Nothing Then Return Nothing
            Dim Rs() As DataRow = _Data.Select("(RowIndex<=" & RowIndex & ")AND(Nhom='VT')", "RowIndex DESC")
            If Rs Is Nothing Then Return Nothing
            If Rs.Length = 0 Then Return Nothing
            Return Rs(0)
        End Function
#End Region
        ''' <summary>
        ''' Adds the rows for one material taken from DR, a source row that must carry MSVT, TenVT,
        ''' DVTinh and GiaTB. STT goes into the first added row, and RowIndex comes back advanced by
        ''' the number of rows written. It returns False, after reporting, when an exception occurs,
        ''' for example when RowIndex is already taken.
        ''' </summary>
        Friend Overrides Function FillDataRow(ByVal DR As DataRow, ByVal STT As Integer, ByRef RowIndex As Integer) As Boolean
            Try
                Dim strMSVT As String
                Dim strTenVT As String
                Dim strDVTinh As String
                Dim lTyTrong As Double = 1
                Dim sGiaMua As Double
                Dim lBacHang As String
                Dim HSBH As Double = 1

                With DR
                    strMSVT = BrameNix.Converts.ToStr(.Item("MSVT"), "")
                    strTenVT = BrameNix.Converts.ToStr(.Item("TenVT"), "")
                    strDVTinh = BrameNix.Converts.ToStr(.Item("DVTinh"), "")
                    sGiaMua = BrameNix.Converts.ToDbl(.Item("GiaTB"), 0)
                End With
                'kiểm tra xem vật tư đã tính cước hay chưa?
                Dim VTKey As String = strMSVT.ToUpper & ConstDefinition.sp_iDataRow & strTenVT & ConstDefinition.sp_iDataRow & strDVTinh
                ' The key joins the upper-cased MSVT, TenVT and DVTinh with sp_iDataRow, matching
                ' the shape of the keys that LuuLaiVTDaTinhCuoc builds. On a hit, the cached rows
                ' are replayed with the new STT and purchase price, and the BacHang and TyTrong
                ' lookups below are skipped.
                If VTDaTinhCuoc.ContainsKey(VTKey) Then
                    FillDataRow = FillDataRow_CuocLines(VTDaTinhCuoc(VTKey), STT, RowIndex, sGiaMua)
                    Exit Function
                End If
                lBacHang = ""
                If DGCollection.DGCollect.ContainsVT(strMSVT) Then
                    With DGCollection.DGCollect.GetVatTuFromAll(strMSVT)
                        If .InfosStringHash.ContainsKey("BacHang") Then
                            lBacHang = .InfosStringHash.Item("BacHang", "", True)

                            ' This is a string comparison, so it accepts text sorting between "1"
                            ' and "9", such as "3" or "10", but rejects text like "Bậc 2". For
                            ' "3", HSBH comes from the "Hàng bậc 3" entry if present, otherwise
                            ' from "Bậc 3", and the stored text becomes "Bậc 3". Text that is
                            ' rejected is kept as it is, with HSBH 1.
                            If ("1" <= lBacHang And lBacHang <= "9") Then
                                If BacHangs.ContainsKey("Hàng bậc " & lBacHang) Then
                                    HSBH = BrameNix.Converts.ToDbl(BacHangs.Item("Hàng bậc " & lBacHang), 1)
                                ElseIf BacHangs.ContainsKey("Bậc " & lBacHang) Then
                                    HSBH = BrameNix.Converts.ToDbl(BacHangs.Item("Bậc " & lBacHang), 1)
                                End If
                                lBacHang = "Bậc " & lBacHang
                            End If

                        End If
                    End With
                End If
                ' This fallback runs only when the material record gave no BacHang. It detects one
                ' from the name, fills BacHangs on demand if it is empty, tries both the "Bậc "
                ' and "Hàng bậc " spellings, and always stores the "Bậc " form.
                If lBacHang = "" Then
                    lBacHang = mCuocOto.AutoDetectBacHang(strTenVT)
                    If lBacHang <> "" Then
                        If BacHangs.Count = 0 Then InitBacHang()
                        If BacHangs.ContainsKey(lBacHang) Then
                            HSBH = BrameNix.Converts.ToDbl(BacHangs.Item(lBacHang), 1)
                        ElseIf lBacHang.StartsWith("Bậc ") AndAlso BacHangs.ContainsKey(lBacHang.Replace("Bậc ", "Hàng bậc ")) Then
                            HSBH = BrameNix.Converts.ToDbl(BacHangs.Item(lBacHang.Replace("Bậc ", "Hàng bậc ")), 1)
                        End If
                        If lBacHang.StartsWith("Hàng bậc ") Then lBacHang = lBacHang.Replace("Hàng bậc ", "Bậc ")
                    End If
                End If
                ' lTyTrong converts one unit into tấn: "tấn" gives 1, "kg" gives 0.001, and "gam"
                ' or "gram" gives 1/1000^2 = 0.000001, because ^ binds tighter than /. Matching
                ' ignores case. Any other unit uses the material's TyTrong value, which is 0 when
                ' missing or not numeric.
                If strDVTinh.ToLower = "tấn" Then
                    lTyTrong = 1
                ElseIf strDVTinh.ToLower = "kg" Then
                    lTyTrong = 0.001
                ElseIf strDVTinh.ToLower = "gam" Then
                    lTyTrong = 1 / 1000 ^ 2
                ElseIf strDVTinh.ToLower = "gram" Then
                    lTyTrong = 1 / 1000 ^ 2
                Else
                    lTyTrong = BrameNix.Converts.ToDbl(DGCollection.DGCollect.VTInfos(strMSVT, "TyTrong"), 0)
                End If
                ' Writes a single material row with fixed defaults: TyLeKL "100%", PhuongTien "Ô
                ' tô" with HSPhuongTien 1, LoaiDuong "Loại 1", zero distances, HT_HinhThuc "PT thô
                ' sơ" and Nhom "VT". Unlike RowAdd, no AcceptChanges is called, so the row stays
                ' in the Added state.
                _Data.Rows.Add( _
                    NewRowArr( _
                        "" _
                        , STT _
                        , strMSVT _
                        , strTenVT _
                        , strDVTinh _
                        , lTyTrong _
                        , lBacHang _
                        , HSBH _
                        , "" _
                        , sGiaMua _
                        , "100%" _
                        , "Ô tô" _
                        , 1 _
                        , "Loại 1" _
                        , 0 _
                        , 0 _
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
                        , "PT thô sơ" _
                        , "" _
                        , "" _
                        , "" _
                        , "" _
                        , "" _
                        , "" _
                        , "VT" _
                        , "" _
                        , RowIndex _
                        , 0 _
                        , "" _
                        , "" _
                    ))
                ' RowIndex advances only after the Add succeeds, so a failed add leaves the
                ' caller's index unchanged.
                RowIndex += 1
                FillDataRow = True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "GridCuocVC.FillDataRow", "", Nothing)
            End Try
        End Function

        ''' <summary>
        ''' Rebuilds rows from a snapshot string: records are separated by sp_oDataRow and fields by
        ''' sp_iDataRow. The fields are mapped to columns by position, so the snapshot layout must
        ''' follow DataClear's column order. An empty string adds nothing and returns False.
        ''' </summary>
        Friend Overrides Function FillDataRow_CuocLines(ByVal CuocLines As String, ByVal STT As Integer, ByRef RowIndex As Integer, ByVal GiaMua As Double) As Boolean
            Try
                If CuocLines = "" Then Return False
                Dim ls() As String = Split(CuocLines, ConstDefinition.sp_oDataRow)
                Dim litem() As String
                For i As Integer = 0 To ls.Length - 1
                    litem = Split(ls(i), ConstDefinition.sp_iDataRow)
                    ' The cached purchase price is replaced with GiaMua unless CustomInput reports
                    ' that the GiaMua column was entered by hand for this RowStyle. This lets a
                    ' replay pick up the current price without overwriting user edits.
                    If CustomInput(litem(ColIndex_RowStyle), ColIndex_GiaMua) = False Then litem(ColIndex_GiaMua) = GiaMua
                    ' Field 1 is the STT column (field 0 is State), and only the first replayed
                    ' row carries the sequence number.
                    If i = 0 Then litem(1) = STT
                    ' Every replayed row gets a fresh running index, so the indexes stored in the
                    ' snapshot are never reused. If an error occurs partway through, the rows
                    ' already added stay in the table and RowIndex remains advanced past them.
                    litem(ColIndex_RowIndex) = RowIndex
                    _Data.Rows.Add(litem)
                    RowIndex += 1
                Next
                Return True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocOto_QuangBinh.FillDataRow_CuocLines", "", Nothing)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Rebuilds the VTDaTinhCuoc cache from scratch, so a missing or empty table leaves it
        ''' empty. Rows whose Nhom is TH, LU or CH are excluded, and the rest are read in RowIndex
        ''' order.
        ''' </summary>
        Friend Overrides Sub LuuLaiVTDaTinhCuoc()
            Try
                VTDaTinhCuoc = New Hashtable
                If _Data Is Nothing Then Exit Sub

                Dim dr_s() As DataRow = _Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
                If dr_s.Length = 0 Then Exit Sub
                Dim MSVT, TenVT, DVTinh, cKey, cRKey, cRowsData As String
                cKey = ""
                cRowsData = ""
                For i As Integer = 0 To dr_s.Length - 1
                    With dr_s(i)
                        MSVT = BrameNix.Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(.Item("MSVT"), "")).Value, "").Trim.ToUpper
                        ' A row with an empty MSVT is skipped without ending the current group, so
                        ' it neither joins the snapshot nor splits the rows of one material around
                        ' it.
                        If MSVT = "" Then Continue For
                        TenVT = BrameNix.Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(.Item("TenVT"), "")).Value, "")
                        DVTinh = BrameNix.Converts.ToStr(New MiraLio.WelroVan.Range(1, 1, BrameNix.Converts.ToStr(.Item("DVTinh"), "")).Value, "")
                        cRKey = MSVT & ConstDefinition.sp_iDataRow & TenVT & ConstDefinition.sp_iDataRow & DVTinh

                        ' Consecutive rows with the same key are joined into one snapshot string,
                        ' and a group is stored when the key changes. Only the first run per key
                        ' is kept. For example, keys A, A, B, A store the first two rows under A
                        ' and one row under B, and the final A run is dropped.
                        If cRKey <> cKey Then
                            If cKey <> "" Then
                                If VTDaTinhCuoc.ContainsKey(cKey) = False Then VTDaTinhCuoc.Add(cKey, cRowsData)
                            End If
                            ' Each row is serialized with DataRow2Str and joined with sp_oDataRow,
                            ' the same separator that FillDataRow_CuocLines splits on.
                            cRowsData = MiraLio.Converts.DataRow2Str(dr_s(i), -1)
                            cKey = cRKey
                        Else
                            cRowsData &= ConstDefinition.sp_oDataRow & MiraLio.Converts.DataRow2Str(dr_s(i), -1)
                        End If
                    End With
                Next
                ' The last group has no following key change to trigger its storage, so it is
                ' stored here after the loop.
                If cKey <> "" Then
                    If VTDaTinhCuoc.ContainsKey(cKey) = False Then VTDaTinhCuoc.Add(cKey, cRowsData)
                End If
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocOto_QuangBinh.LuuLaiVTDaTinhCuoc", "", Nothing)
            End Try
        End Sub
#End Region

        ''' <summary>
        ''' Reads 0 when _Infos is absent or the value is missing or not numeric. Writing creates
        ''' _Infos first if needed.
        ''' </summary>
        Friend Overrides Property LuongNCBocXep() As Double
            Get
                If _Infos Is Nothing Then Return 0
                Return BrameNix.Converts.ToDbl(_Infos.Item("LuongNCBocXep", 0, False), 0)
            End Get
            Set(ByVal value As Double)
                If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
                _Infos.Item("LuongNCBocXep", "", True) = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike the other two settings, this one defaults to 1, both when _Infos is absent and
        ''' when the value cannot be read as a number.
        ''' </summary>
        Friend Overrides Property HSDieuChinhGiaCuoc() As Double
            Get
                If _Infos Is Nothing Then Return 1
                Return BrameNix.Converts.ToDbl(_Infos.Item("HSDieuChinhGiaCuoc", 1, True), 1)
            End Get
            Set(ByVal value As Double)
                If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
                _Infos.Item("HSDieuChinhGiaCuoc", "", True) = value
            End Set
        End Property

        ''' <summary>
        ''' Reads 0 when there is no _Infos or no readable value. The setter creates the hash on
        ''' first use, in the same way as the two properties above.
        ''' </summary>
        Friend Overrides Property ThueVAT() As Double
            Get
                If _Infos Is Nothing Then Return 0
                Return BrameNix.Converts.ToDbl(_Infos.Item("ThueVAT", 0, True), 0)
            End Get
            Set(ByVal value As Double)
                If _Infos Is Nothing Then _Infos = New MiraLio.EtaData.StringHash("")
                _Infos.Item("ThueVAT", "", True) = value
            End Set
        End Property
    End Class


End Namespace
