' Finds export rows and cell references by searching hashtables whose keys are composite strings,
' with fields joined by the separator sp_iDataRow. The finders copy a map's keys and narrow them
' with case-insensitive substring Filter calls. Positional Split or StartsWith checks then reject
' coincidental matches, and the value stored under the surviving key is returned. ChietTinh_CVMap
' is built with ChietTinh_CVMap_GetKey and searched with ChietTinh_CVMap_Find. The FindTLRow
' overloads search maps owned by mExport_TienLuong, while FindVLRow and FindNCRow delegate to the
' GiaVL and GiaNC finders and cache results in LogVTRows. Errors are reported through mEEr.Report
' and turned into -1 or an empty string.
Imports MiraLio
Imports BrameNix
Imports MivaTix

Namespace ExportExcel_QT
    Partial Module mExport_ChietTinh
        Friend RowIndex_NhomBuGia As Integer
        ''' <summary>
        ''' Keys come from ChietTinh_CVMap_GetKey, and ChietTinh_CVMap_Find returns the stored
        ''' values as strings.
        ''' </summary>
        Private ChietTinh_CVMap As New Hashtable
        Private KieuChietTinh As String = ""
        Friend CoBuGiaCM As Boolean = False
        Friend ChiTinhCPVatTu As Boolean = False
        Friend ChietTAdressMap As New Hashtable
        Friend ctmkrsf0 As New Hashtable
        Private GridChietTinh_HienMSVT As Boolean = False '' Visible MayThiCongnhieu

        Private GridChietTinh_CoPhanTichBuGia As Boolean = True '' CoDungPhuongPhapTinhNoiSuy
        Private NhanHeSoTruocBuGiaCM As Boolean = False '' Không Cho Phép Tự Động Gán Giá VL, NC, Máy/1000V

        Friend GopCacCongTacGiongNhau As Boolean = True '' Giống ChietTinh

        Private PercentageRows As New List(Of Integer)

        Private GridChietTinh_GiaVTTheo As String = "GiaHT"
        Private CotGiaVL As String = "V"
        Private CotGiaNC As String = "K"
        Private CotGiaM As String = "O"

        Friend KyHieu_RowIndexMap As New Hashtable

        Private TuDongTinhLaiDonGia_VL As Boolean = False
        Private TuDongTinhLaiDonGia_VLp As Boolean = False
        Private TuDongTinhLaiDonGia_NC As Boolean = False
        Private TuDongTinhLaiDonGia_May As Boolean = False
        Private CoTuDongTinhLaiDonGia As Boolean = False

        Private wsTL As SpreadsheetGear.IWorksheet = Nothing

        ''' <summary>
        ''' Result cache shared by FindVLRow and FindNCRow, keyed by "|||"-joined strings rather
        ''' than sp_iDataRow.
        ''' </summary>
        Private LogVTRows As New Hashtable
        ''' <summary>
        ''' Key fields are joined by sp_iDataRow in a fixed order: 0 hạng mục index, 1 STT, 2 MSCV,
        ''' 3 TenCV, 4 DVTinh, 5 rounded DonGia, optionally 6 the row index. ChietTinh_CVMap_Find splits on these
        ''' positions, so the order must not change.
        ''' </summary>
        Friend Function ChietTinh_CVMap_GetKey(ByVal iHMIndex As Integer, ByVal STT As String, ByVal MSCV As String, ByVal TenCV As String, ByVal DVTinh As String, ByVal DonGia As Double, Optional ByVal EtaTLRowIndex As Integer = -1) As String
            ' A row index of zero or less leaves out the seventh field, so six-field and
            ' seven-field keys can sit in the same map.
            If EtaTLRowIndex > 0 Then
                Return iHMIndex & sp_iDataRow & STT & sp_iDataRow & MSCV & sp_iDataRow & TenCV & sp_iDataRow & DVTinh & sp_iDataRow & EtaMath.Round(DonGia, 1) & sp_iDataRow & EtaTLRowIndex
            Else
                Return iHMIndex & sp_iDataRow & STT & sp_iDataRow & MSCV & sp_iDataRow & TenCV & sp_iDataRow & DVTinh & sp_iDataRow & EtaMath.Round(DonGia, 1)
            End If
        End Function

        ''' <summary>
        ''' Narrows the key set in stages: MSCV, hạng mục index, DVTinh, price, STT, TenCV, then row
        ''' index. A stage with zero survivors returns "", and some stages return a single survivor
        ''' at once. Otherwise non-matching entries are blanked to "" and dropped by the next Filter
        ''' on sp_iDataRow, because an empty string contains no separator. Passing -1 for DonGia or
        ''' EtaTLRowIndex, a negative iHMIndex, or an empty string skips that stage.
        ''' </summary>
        Friend Function ChietTinh_CVMap_Find(ByVal iHMIndex As Integer, ByVal STT As String, ByVal MSCV As String, ByVal TenCV As String, ByVal DVTinh As String, Optional ByVal DonGia As Double = -1, Optional ByVal EtaTLRowIndex As Integer = -1) As String
            ' An absent or empty map gives "" before any key copying.
            If ChietTinh_CVMap Is Nothing Then
                Return ""
            End If
            If ChietTinh_CVMap.Count = 0 Then
                Return ""
            End If
            Dim NewKeys(ChietTinh_CVMap.Count - 1) As String
            Dim spSplit() As String
            ChietTinh_CVMap.Keys.CopyTo(NewKeys, 0)

            ' These substring filters wrap the value in separators and are case-insensitive
            ' (CompareMethod.Text), but they can still match the value in a different field.
            If MSCV <> "" Then NewKeys = Filter(NewKeys, sp_iDataRow & MSCV & sp_iDataRow, True, CompareMethod.Text)
            If DVTinh <> "" Then NewKeys = Filter(NewKeys, sp_iDataRow & DVTinh & sp_iDataRow, True, CompareMethod.Text)

            ' With several candidates, only keys whose field 2 equals MSCV are kept; keys with
            ' three or fewer fields are left alone.
            If MSCV <> "" Then
                NewKeys = Filter(NewKeys, sp_iDataRow & MSCV & sp_iDataRow, True, CompareMethod.Text)
                If NewKeys.Length = 0 Then
                    Return ""
                ElseIf NewKeys.Length = 1 Then
                    ' A single survivor is returned without the positional check.
                    Return ChietTinh_CVMap(NewKeys(0))
                Else
                    For mi As Integer = 0 To NewKeys.Length - 1
                        spSplit = Split(NewKeys(mi), sp_iDataRow)
                        If spSplit.Length > 2 Then
                            If spSplit(2) <> MSCV Then
                                NewKeys(mi) = ""
                            End If
                        End If
                    Next
                End If
            End If

            ' The substring filter for index 2 also keeps a key starting "12" plus separator, so
            ' StartsWith confirms the prefix. That key is rejected at the single-candidate return
            ' or blanked in the loop.
            If iHMIndex >= 0 Then
                NewKeys = Filter(NewKeys, iHMIndex & sp_iDataRow, True, CompareMethod.Text)
                If NewKeys.Length = 0 Then
                    Return ""
                ElseIf NewKeys.Length = 1 Then
                    If Not NewKeys(0).StartsWith(iHMIndex & sp_iDataRow) Then Return ""
                    Return ChietTinh_CVMap(NewKeys(0))
                Else
                    For mi As Integer = 0 To NewKeys.Length - 1
                        If Not NewKeys(mi).StartsWith(iHMIndex & sp_iDataRow) Then
                            NewKeys(mi) = ""
                        End If
                    Next
                End If
            End If

            ' Field 4 must equal DVTinh exactly when several candidates remain.
            If DVTinh <> "" Then
                NewKeys = Filter(NewKeys, sp_iDataRow & DVTinh & sp_iDataRow, True, CompareMethod.Text)
                If NewKeys.Length = 0 Then
                    Return ""
                ElseIf NewKeys.Length = 1 Then
                    Return ChietTinh_CVMap(NewKeys(0))
                Else
                    For mi As Integer = 0 To NewKeys.Length - 1
                        spSplit = Split(NewKeys(mi), sp_iDataRow)
                        If spSplit.Length > 4 Then
                            If spSplit(4) <> DVTinh Then
                                NewKeys(mi) = ""
                            End If
                        End If
                    Next
                End If
            End If

            ' Field 5 is the price rounded by GetKey, and a key survives while the difference from
            ' DonGia is below 1. With DonGia 1000, a stored 1000.4 stays and 1001 is blanked. Keys
            ' with six or fewer fields skip the comparison.
            If DonGia <> -1 Then
                For mi As Integer = 0 To NewKeys.Length - 1
                    spSplit = Split(NewKeys(mi), sp_iDataRow)
                    If spSplit.Length > 5 Then
                        If Math.Abs(Converts.ToDbl(spSplit(5), 0) - DonGia) >= 1 Then
                            NewKeys(mi) = ""
                        End If
                    End If
                Next
                ' Removes the blanked entries. When several keys remain, the search falls through
                ' to the STT and TenCV stages.
                NewKeys = Filter(NewKeys, sp_iDataRow, True, CompareMethod.Text)
                If NewKeys.Length = 0 Then
                    Return ""
                ElseIf NewKeys.Length = 1 Then
                    Return ChietTinh_CVMap(NewKeys(0))
                End If
            End If

            Dim fKey As String

            ' If no key contains the STT, the first remaining key is used instead of failing, so
            ' STT only ranks candidates and never excludes all of them.
            If STT <> "" Then
                NewKeys = Filter(NewKeys, sp_iDataRow, True, CompareMethod.Text)
                If NewKeys.Length = 0 Then
                    Return ""
                End If
                ' fKey is captured before the STT filter so there is a fallback key.
                fKey = NewKeys(0)
                NewKeys = Filter(NewKeys, sp_iDataRow & STT & sp_iDataRow, True, CompareMethod.Text)
                If NewKeys.Length = 0 Then
                    Return ChietTinh_CVMap(fKey)
                ElseIf NewKeys.Length = 1 Then
                    Return ChietTinh_CVMap(NewKeys(0))
                Else
                    For mi As Integer = 0 To NewKeys.Length - 1
                        spSplit = Split(NewKeys(mi), sp_iDataRow)
                        If spSplit.Length > 1 Then
                            ' Field 1 holds STT in GetKey's layout.
                            If spSplit(1) <> STT Then
                                NewKeys(mi) = ""
                            End If
                        End If
                    Next
                End If
            End If

            ' Handles TenCV the same way as STT, falling back to the first remaining key, with
            ' field 3 checked exactly.
            If TenCV <> "" Then
                NewKeys = Filter(NewKeys, sp_iDataRow, True, CompareMethod.Text)
                If NewKeys.Length = 0 Then
                    Return ""
                End If
                fKey = NewKeys(0)
                NewKeys = Filter(NewKeys, sp_iDataRow & TenCV & sp_iDataRow, True, CompareMethod.Text)
                If NewKeys.Length = 0 Then
                    Return ChietTinh_CVMap(fKey)
                ElseIf NewKeys.Length = 1 Then
                    Return ChietTinh_CVMap(NewKeys(0))
                Else
                    For mi As Integer = 0 To NewKeys.Length - 1
                        spSplit = Split(NewKeys(mi), sp_iDataRow)
                        If spSplit.Length > 3 Then
                            If spSplit(3) <> TenCV Then
                                NewKeys(mi) = ""
                            End If
                        End If
                    Next
                End If
            End If

            If NewKeys.Length = 0 Then
                Return ""
            Else
                ' The row index must be the trailing field, so only keys built with a positive
                ' EtaTLRowIndex can pass this check.
                If EtaTLRowIndex > 0 Then
                    For mi As Integer = 0 To NewKeys.Length - 1
                        If Not NewKeys(mi).EndsWith(sp_iDataRow & EtaTLRowIndex) Then
                            NewKeys(mi) = ""
                        End If
                    Next
                End If

                NewKeys = Filter(NewKeys, sp_iDataRow, True, CompareMethod.Text)

                If NewKeys.Length = 0 Then
                    Return ""
                End If

                ' Picks the final key. If no key starts with the index prefix, the first key is
                ' used. Otherwise the loop keeps overwriting fKey, so the last prefixed key wins
                ' unless one ends with the rounded DonGia, which stops the loop. Keys carrying a
                ' row index end with that index, not the price, so they are never chosen by the
                ' price test.
                fKey = NewKeys(0)
                For mi As Integer = 0 To NewKeys.Length - 1
                    If NewKeys(mi).StartsWith(iHMIndex & sp_iDataRow) Then
                        fKey = NewKeys(mi)
                        If NewKeys(mi).EndsWith(sp_iDataRow & EtaMath.Round(DonGia, 1)) Then
                            fKey = NewKeys(mi)
                            Exit For
                        End If
                    End If
                Next

                Return ChietTinh_CVMap(fKey)

            End If
        End Function

        ''' <summary>
        ''' Joins columns 0 to 14 (fifteen values) with sp_iDataRow, converting each through
        ''' Converts.ToStr with "" as its default. A row with fewer columns throws; the error is
        ''' reported and "" is returned.
        ''' </summary>
        Private Function DataRow2VLStr(ByVal DR As DataRow) As String
            Try
                With DR
                    Dim KQ As String = Converts.ToStr(.Item(0), "")
                    For mi As Integer = 1 To 14
                        KQ &= sp_iDataRow & Converts.ToStr(.Item(mi), "")
                    Next
                    Return KQ
                End With
            Catch ex As Exception
                mEEr.Report(ex, "DataRow2VLStr")
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Returns a reference such as 'Thông tin'! plus a column from mMath.ABCHex(4 + iHMIndex)
        ''' and a row, or KyHieu itself when no match is found.
        ''' </summary>
        Friend Function FindHeSoAddress(ByRef WB As SpreadsheetGear.IWorkbook, ByVal KyHieu As String, ByVal iHMIndex As Integer) As String
            Dim wsKQKT As SpreadsheetGear.IWorksheet = WB.Worksheets("Thông tin")
            If wsKQKT Is Nothing Then
                Return KyHieu
            End If
            ' By default the scan starts below cell A57, the row numbered 56 in the zero-based
            ' counting used here.
            Dim iRow As Integer = 56
            If iRow < 0 Then
                Return KyHieu
            End If
            ' If A57 does not hold the "[Name]" marker, the block start comes from the workbook
            ' name StartInfo_MauTHKPHM, falling back to 56 when that name is not found.
            If wsKQKT.Cells("A57").Value <> "[Name]" Then
                iRow = SG.mSGFunctions.GetNameRow(WB, "StartInfo_MauTHKPHM")
                If iRow < 0 Then
                    iRow = 56
                End If
            End If
            Dim vStr As String = ""
            ' Scans column C across rows iRow+2 to iRow+32 (C58 to C88 for iRow 56) and compares
            ' symbols case-insensitively. A second pass runs only for "hsrvlp", retried as
            ' "hsRVL". If that also fails, the returned text is "hsRVL", not the original symbol.
            For rPlt = 0 To 1
                For riX = iRow + 1 To iRow + 31
                    vStr = Converts.ToStr(wsKQKT.Cells("C" & (riX + 1)).Value, "")
                    If vStr <> "" Then
                        If vStr.ToLower = KyHieu.ToLower Then
                            Return "'Thông tin'!" & mMath.ABCHex(4 + iHMIndex) & (riX + 1)
                        End If
                    End If
                Next
                If rPlt >= 1 Then
                    Exit For
                End If
                If KyHieu.ToLower = "hsrvlp" Then
                    KyHieu = "hsRVL"
                Else : Exit For
                End If
            Next
            Return KyHieu
        End Function
        ''' <summary>
        ''' Finds an Excel row for a work item. With TLRows empty, it matches MSCV, ThanhPhanHP and
        ''' DVTinh taken from DR against TienLuong_CVMap keys. Otherwise it maps the listed row
        ''' numbers through TienLuong_RowIndexConversion. Both paths prefer a row above
        ''' GreatThanExcelTLRowIndex, and errors return -1.
        ''' </summary>
        Public Function FindTLRow(ByVal DR As DataRow, ByVal iHMIndex As Integer, ByVal TLRows As String, ByVal GreatThanExcelTLRowIndex As Integer, Optional ByVal MauTachTieuDe As Boolean = False) As Integer
            Try
                If DR Is Nothing Then Return -1
                Dim mCaption As String
                Dim mSplitString() As String
                Dim mResult As Integer = -1
                If TLRows = "" Then
                    Dim ioSRC As New WelroVan.Range(-1, -1, 0, 0)
                    Dim MSCV1, ThanhPhanHP1, DVTinh1 As String
                    ' Column 1 holds a caption. The text after the first ") " is split on " - ",
                    ' so "1) M1 - Part A - Part B" gives MSCV1 "M1" and ThanhPhanHP1 "Part A -
                    ' Part B". A caption without " - " throws at index 1 and yields -1, and one
                    ' without ") " only loses its first character.
                    If MauTachTieuDe Then
                        mCaption = DR(1)
                        Dim ParenPos As Integer = mCaption.IndexOf(") ")
                        mCaption = mCaption.Substring(ParenPos + 2)
                        mSplitString = Split(mCaption, " - ")
                        MSCV1 = mSplitString(0)
                        ThanhPhanHP1 = mSplitString(1)
                        If mSplitString.Length > 2 Then
                            For mlop As Integer = 2 To mSplitString.Length - 1
                                ThanhPhanHP1 &= " - " & mSplitString(mlop)
                            Next
                        End If
                        ' In this layout the unit is read from column 9.
                        DVTinh1 = DR(9)
                    Else
                        ' Each named column is passed through WelroVan.Range(1, 1, text) and its
                        ' trimmed Value is used.
                        mCaption = DR("MSCV")
                        MSCV1 = Converts.ToStr((New WelroVan.Range(1, 1, mCaption)).Value, "").Trim
                        mCaption = DR("ThanhPhanHP")
                        ThanhPhanHP1 = Converts.ToStr((New WelroVan.Range(1, 1, mCaption)).Value, "").Trim
                        mCaption = DR("DVTinh")
                        DVTinh1 = Converts.ToStr((New WelroVan.Range(1, 1, mCaption)).Value, "").Trim
                    End If

                    If mExport_TienLuong.TienLuong_CVMap Is Nothing Then Return -1
                    If mExport_TienLuong.TienLuong_CVMap.Count = 0 Then
                        Return -1
                    End If
                    Dim mNewKeys(mExport_TienLuong.TienLuong_CVMap.Count - 1) As String
                    mExport_TienLuong.TienLuong_CVMap.Keys.CopyTo(mNewKeys, 0)

                    ' Requires StartsWith on the index prefix so index 2 does not pick up keys for
                    ' index 12.
                    If mNewKeys IsNot Nothing Then mNewKeys = Array.FindAll(mNewKeys, Function(k) k.StartsWith(iHMIndex & sp_iDataRow))
                    If mNewKeys IsNot Nothing Then mNewKeys = Filter(mNewKeys, sp_iDataRow & MSCV1 & sp_iDataRow, True, CompareMethod.Text)
                    If mNewKeys IsNot Nothing Then mNewKeys = Filter(mNewKeys, sp_iDataRow & ThanhPhanHP1 & sp_iDataRow, True, CompareMethod.Text)
                    If mNewKeys IsNot Nothing Then mNewKeys = Filter(mNewKeys, sp_iDataRow & DVTinh1 & sp_iDataRow, True, CompareMethod.Text)

                    If mNewKeys Is Nothing Then Return -1

                    If mNewKeys.Length = 0 Then Return -1

                    ' Sorting makes the fallback key, the lowest key in sort order, the same on
                    ' every call.
                    Call Array.Sort(Of String)(mNewKeys)


                    Dim fKey As String = mNewKeys(0)
                    Dim mSpSplit() As String
                    Dim currExcelTLRowIndex, MaxLtExcelTLRowIndex As Integer

                    MaxLtExcelTLRowIndex = 999999

                    ' Picks the key whose last field is the smallest value above
                    ' GreatThanExcelTLRowIndex. For trailing values 5, 12 and 20 with a limit of 10, 12
                    ' is chosen. If none exceed the limit, the first sorted key is used.
                    For mi As Integer = 0 To mNewKeys.Length - 1
                        mSpSplit = Split(mNewKeys(mi), sp_iDataRow)
                        If mSpSplit.Length > 1 Then
                            currExcelTLRowIndex = Converts.ToInt(mSpSplit(mSpSplit.Length - 1), 0)
                            If currExcelTLRowIndex > GreatThanExcelTLRowIndex Then
                                If currExcelTLRowIndex < MaxLtExcelTLRowIndex Then
                                    MaxLtExcelTLRowIndex = currExcelTLRowIndex
                                    fKey = mNewKeys(mi)
                                    mResult = mExport_TienLuong.TienLuong_CVMap(fKey)
                                End If
                            End If
                        End If
                    Next

                    Return mExport_TienLuong.TienLuong_CVMap(fKey)
                Else
                    ' Entries are separated by ";". Zero, negative and non-numeric entries are
                    ' skipped, and each remaining entry is looked up as index ">" row.
                    Dim TLRowsX() As String = Split(TLRows, ";")
                    For mlop As Integer = 0 To TLRowsX.Length - 1
                        If Converts.ToInt(TLRowsX(mlop), 0) > 0 Then
                            If mExport_TienLuong.TienLuong_RowIndexConversion.ContainsKey(iHMIndex & ">" & Converts.ToInt(TLRowsX(mlop), 0)) Then
                                mResult = mExport_TienLuong.TienLuong_RowIndexConversion(iHMIndex & ">" & Converts.ToInt(TLRowsX(mlop), 0))
                                ' Stops at the first converted row above the limit. If none
                                ' exceeds it, the last converted value found is returned, or -1
                                ' when no entry converts.
                                If mResult > GreatThanExcelTLRowIndex Then
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End If

                Return mResult
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "FindTLRow")
                Return -1
            End Try
        End Function


        ''' <summary>
        ''' Overload that matches explicit MSCV, TenCV and DVTinh values against TienLuong_CVMap.
        ''' Every value must appear as a separator-wrapped substring.
        ''' </summary>
        Friend Function FindTLRow(ByVal iHMIndex As Integer, ByVal MSCV As String, ByVal TenCV As String, ByVal DVTinh As String) As Integer
            Try
                Dim ioSRC As New MiraLio.WelroVan.Range(-1, -1, 0, 0)

                If mExport_TienLuong.TienLuong_CVMap Is Nothing Then Return -1
                If mExport_TienLuong.TienLuong_CVMap.Count = 0 Then
                    Return -1
                End If
                Dim mNewKeys(mExport_TienLuong.TienLuong_CVMap.Count - 1) As String
                mExport_TienLuong.TienLuong_CVMap.Keys.CopyTo(mNewKeys, 0)

                ' This substring filter can keep keys for index 12 when asking for 2. The loop
                ' below prefers a true prefix match but falls back to the first filtered key,
                ' which may belong to another index.
                If mNewKeys IsNot Nothing Then mNewKeys = Filter(mNewKeys, iHMIndex & sp_iDataRow, True, CompareMethod.Text)
                If mNewKeys IsNot Nothing Then mNewKeys = Filter(mNewKeys, sp_iDataRow & MSCV & sp_iDataRow, True, CompareMethod.Text)
                If mNewKeys IsNot Nothing Then mNewKeys = Filter(mNewKeys, sp_iDataRow & TenCV & sp_iDataRow, True, CompareMethod.Text)
                If mNewKeys IsNot Nothing Then mNewKeys = Filter(mNewKeys, sp_iDataRow & DVTinh & sp_iDataRow, True, CompareMethod.Text)

                If mNewKeys Is Nothing Then Return -1

                If mNewKeys.Length = 0 Then Return -1


                Dim fKey As String = mNewKeys(0)

                For mi As Integer = 0 To mNewKeys.Length - 1
                    If mNewKeys(mi) <> "" Then
                        If mNewKeys(mi).StartsWith(iHMIndex & sp_iDataRow) Then
                            fKey = mNewKeys(mi)
                            Exit For
                        End If
                    End If
                Next

                Return mExport_TienLuong.TienLuong_CVMap(fKey)

            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "FindTLRow")
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Resolves a material row. It reads MSVT, ThanhPhanHP, DVTinh and DonGia from DR, then
        ''' calls GiaVL_Map_Find with -1 in its five middle arguments, consulting LogVTRows first.
        ''' </summary>
        Friend Function FindVLRow(ByVal DR As DataRow, Optional ByVal iHMIndex As Integer = -1) As Integer
            Try
                If DR Is Nothing Then
                    Return -1
                End If

                Dim mCaption As String
                Dim ioSRC As New MiraLio.WelroVan.Range(-1, -1, 0, 0)

                mCaption = DR("MSVT")
                ioSRC.FromStr(1, 1, mCaption)
                Dim MSCV As String = ioSRC.Value

                mCaption = DR("ThanhPhanHP")
                ioSRC.FromStr(1, 1, mCaption)
                ' Drops the first three characters of the name; a shorter value throws and the
                ' method returns -1.
                mCaption = Converts.ToStr(ioSRC.Value, "").Substring(3)

                Dim TenCV As String = mCaption

                mCaption = DR("DVTinh")
                ioSRC.FromStr(1, 1, mCaption)
                Dim DVTinh As String = ioSRC.Value

                mCaption = DR("DonGia")
                ioSRC.FromStr(1, 1, mCaption)
                ' A non-numeric price becomes 0 and takes part in the cache key as such.
                Dim DonGia As Double = Converts.ToDbl(ioSRC.Value, 0)
                ' The cache key uses "|||" and two-decimal rounding, independent of sp_iDataRow,
                ' so it never collides with ChietTinh_CVMap keys.
                Dim fKey As String = iHMIndex & "|||" & MSCV & "|||" & TenCV & "|||" & DVTinh & "|||" & EtaMath.Round(DonGia, 2)

                If LogVTRows.ContainsKey(fKey) Then
                    Return LogVTRows(fKey)
                End If

                Dim mResult As Integer = mExport_GiaVL.GiaVL_Map_Find(iHMIndex,
                                                           MSCV,
                                                          TenCV,
                                                          DVTinh,
                                                          -1, -1, -1, -1, -1,
                                                          DonGia)
                ' Results are cached even when -1, so a failed lookup for the same key is not
                ' repeated. The ContainsKey check above keeps Add from seeing a duplicate key.
                LogVTRows.Add(fKey, mResult)
                Return mResult
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "mExport_ChietTinh.FindVLRow")
                Return -1
            End Try
        End Function


        ''' <summary>
        ''' Labour counterpart of FindVLRow, reading the same columns and calling GiaNC_Map_Find
        ''' with -1 for its three middle arguments.
        ''' </summary>
        Friend Function FindNCRow(ByVal DR As DataRow, Optional ByVal iHMIndex As Integer = -1) As Integer
            Try
                If DR Is Nothing Then
                    Return -1
                End If

                Dim mCaption As String
                Dim ioSRC As New MiraLio.WelroVan.Range(-1, -1, 0, 0)

                mCaption = DR("MSVT")
                ioSRC.FromStr(1, 1, mCaption)
                Dim MSCV As String = ioSRC.Value

                mCaption = DR("ThanhPhanHP")
                ioSRC.FromStr(1, 1, mCaption)
                ' Drops the first three characters here too; a shorter value throws and the method
                ' returns -1.
                mCaption = Converts.ToStr(ioSRC.Value, "").Substring(3)

                Dim TenCV As String = mCaption

                mCaption = DR("DVTinh")
                ioSRC.FromStr(1, 1, mCaption)
                Dim DVTinh As String = ioSRC.Value

                mCaption = DR("DonGia")
                ioSRC.FromStr(1, 1, mCaption)
                Dim DonGia As Double = Converts.ToDbl(ioSRC.Value, 0)


                Dim fKey As String = "NC|||" & iHMIndex & "|||" & MSCV & "|||" & TenCV & "|||" & DVTinh & "|||" & EtaMath.Round(DonGia, 2)

                ' LogVTRows is shared with FindVLRow; the "NC" prefix keeps labour entries apart
                ' from material entries.
                If LogVTRows.ContainsKey(fKey) Then
                    Return LogVTRows(fKey)
                End If

                Dim mResult As Integer = mExport_GiaNC.GiaNC_Map_Find(iHMIndex, MSCV,
                                                           TenCV,
                                                          DVTinh, -1, -1, -1, DonGia)

                ' Unlike FindVLRow, only successful lookups are cached, so a miss is searched
                ' again on every call.
                If mResult >= 0 Then
                    LogVTRows.Add(fKey, mResult)
                End If

                Return mResult

            Catch ex As Exception
                mEEr.Report(ex, "mExport_ChietTinh.FindVLRow")
                Return -1
            End Try
        End Function

    End Module

End Namespace
