' Loads price tables from files into Hashtables keyed by uppercase item code, writes those prices
' into rows of a DataTable, and saves DataTable prices back to a price file. OpenFromFile picks a
' reader by file extension; the GTB reader accepts two text layouts and tries several decoding
' keys in turn. FillGiaTris builds a key for each row from the configured columns, looks it up in
' the table and returns the RowIndex values it filled. SaveGiaTB reads the existing file through
' the same GTB reader, merges the rows into it and rewrites it, so saving and loading share the
' key and separator conventions from ConstDefinition.
Imports RenreDex.DataItems
Imports MiraLio
Imports MiraLio.WelroVan
Imports MiraLio.ZendariaFileIO
Imports BrameNix

Namespace GiaTBIO
    Module mGiaTBIO

        ''' <summary>
        ''' Returns Nothing for a missing file, for XLS/XLSX and for any other extension, and leaves
        ''' KeyColumnNames unchanged in those cases. Every supported extension sets KeyColumnNames
        ''' to "MSVT", so callers match on that single column. Cancelled is only ever set to False
        ''' here.
        ''' </summary>
        Friend Function OpenFromFile(ByVal file As String, ByRef KeyColumnNames As String, ByRef Cancelled As Boolean) As Hashtable
            Cancelled = False
            If Not IO.File.Exists(file) Then Return Nothing
            Dim ext As String = IO.Path.GetExtension(file)
            ' GetExtension keeps the leading dot, so stripping it and uppercasing turns "a.gvl"
            ' into "GVL" for the Select Case.
            If ext.StartsWith(".") Then ext = ext.Substring(1)
            ext = ext.ToUpper
            Select Case ext
                ' These five extensions share one reader, whatever price category the file holds.
                Case "GVL", "GNC", "GCM", "GNL", "GTB"
                    KeyColumnNames = "MSVT"
                    Return OpenFromFile_GTBs(file)

                Case "GCMX"
                    KeyColumnNames = "MSVT"
                    Return OpenFromFile_GCMx(file)

                Case "GNCX"
                    KeyColumnNames = "MSVT"
                    Return OpenFromFile_GNCx(file)

                Case "TXT"
                    KeyColumnNames = "MSVT"
                    Return OpenFromFile_TXT(file)

                Case "XLS", "XLSX"
                    Return Nothing

                Case Else
                    Return Nothing
            End Select
        End Function


#Region "Open GCMx, GNCx, GTBS"
        ''' <summary>
        ''' Maps each MaHieu to Gia from TT152019CM, keeping the first entry when a code repeats. A
        ''' missing file shows a message and returns Nothing. A failed LoadData returns an empty
        ''' table rather than Nothing.
        ''' </summary>
        Private Function OpenFromFile_GCMx(ByVal file As String) As Hashtable
            If Not IO.File.Exists(file) Then
                MsgBox("Không tìm thấy file: " & file)
                Return Nothing
            End If
            Dim MyList As New Hashtable
            If Not TT152019CM.LoadData(file) Then Return MyList

            For Each rCM As cGiaCaMay In TT152019CM.getListCM()
                If Not MyList.ContainsKey(rCM.MaHieu) Then MyList.Add(rCM.MaHieu, rCM.Gia)
            Next

            Return MyList
        End Function

        ''' <summary>
        ''' The result of LoadData is not checked; whatever getListNC("") returns is read. Keys are
        ''' used as stored, without trimming or uppercasing.
        ''' </summary>
        Private Function OpenFromFile_GNCx(ByVal file As String) As Hashtable
            If Not IO.File.Exists(file) Then
                MsgBox("Không tìm thấy file: " & file)
                Return Nothing
            End If
            TT152019NC.LoadData(file)
            Dim MyList As New Hashtable
            For Each rNC As cNhanCong In TT152019NC.getListNC("")
                If Not MyList.ContainsKey(rNC.MaHieu) Then _
                    MyList.Add(rNC.MaHieu, rNC.Gia)
            Next
            Return MyList
        End Function

        ''' <summary>
        ''' With FullKey True, four-field records are keyed by code, name and unit joined with
        ''' sp_iDataRow, the same form SaveGiaTB writes. With the default False, they are keyed by
        ''' code only.
        ''' </summary>
        Friend Function OpenFromFile_GTBs(ByVal file As String, Optional ByVal FullKey As Boolean = False) As Hashtable
            Return _OpenFromFile_GTBs(file, FullKey)
        End Function

        Private Function _OpenFromFile_GTBs(ByVal file As String, Optional ByVal FullKey As Boolean = False) As Hashtable
            If file = "" Then Return Nothing
            If Not IO.File.Exists(file) Then Return Nothing
            Dim _trave As Boolean
            Dim s As String = ""
            Dim Filename As String = file
            Dim c() As Char
            Dim MyList As New Hashtable
            Dim IsOldType As Boolean = True
            Dim i As Integer
            Dim LLines() As String
            Dim LItems() As String
            Dim ErrCode As String = ""
            Dim FileInfo As String = ""
            Dim MyKey As String
            Dim MyCols() As String
            Dim k As String

            Dim data As Byte() = Nothing
            ' If this read returns Nothing, s stays empty and the key loop below is tried next.
            data = MiraLio.ZendariaFileIO.ZendariaFileIO.ReadFile(Filename, ErrCode, _trave, FileInfo)
            If Not data Is Nothing Then
                s = System.Text.Encoding.UTF8.GetString(data)
                data = Nothing
            End If


            If s = "" Then
                ' Keys are tried in order. The loop stops at the first text that contains
                ' sp_iDataRow (new layout) or ";" (old layout). If neither appears, s keeps the
                ' last attempt's text and IsOldType stays True.
                Dim cDecodePassword As String() = {"<FILE_KEY_1>", "<FILE_KEY_2>", "<FILE_KEY_3>"}
                For i = 0 To cDecodePassword.Length - 1
                    s = MiraLio.mSystem.ReadStrFile(file, True, cDecodePassword(i))
                    If s.Contains(ConstDefinition.sp_iDataRow) Then
                        IsOldType = False
                        Exit For
                    ElseIf s.Contains(";") Then
                        Exit For
                    End If
                Next
            End If

            If s = "" Then Return Nothing

            ' In the old layout, the text after the first "@" is split into "|"-separated
            ' "code;price" records. Text with no "@" falls through to new-layout parsing.
            If IsOldType Then
                LLines = Split(s, "@")
                If LLines.Length < 2 Then
                    IsOldType = False
                Else
                    LLines = Split(LLines(1), "|")
                End If
            End If
            If Not IsOldType Then
                ' New layout: records are separated by sp_oDataRow. The first record is skipped
                ' because the loop starts at 1; SaveGiaTB writes a timestamp there. Fewer than two
                ' records means there is no data.
                LLines = Split(s, ConstDefinition.sp_oDataRow)
                If LLines.Length < 2 Then Return Nothing
            End If

            If IsOldType Then
                For i = 0 To LLines.Length - 1
                    If LLines(i) <> "" Then
                        LItems = Split(LLines(i), ";")
                        ' A record that does not have exactly two fields is skipped. For example,
                        ' "a01; 12500" gives key "A01" with value 12500, and an unparsable price
                        ' becomes 0.
                        If LItems.Length = 2 Then
                            LItems(0) = LItems(0).Trim.ToUpper
                            If LItems(0) <> "" Then
                                MyKey = LItems(0)
                                If Not MyList.ContainsKey(MyKey) Then
                                    MyList.Add(MyKey, BrameNix.Converts.ToDbl(LItems(1), 0))
                                End If
                            End If
                        End If
                    End If
                Next
            Else
                Dim k1 As String
                For i = 1 To LLines.Length - 1
                    If LLines(i) <> "" Then
                        LItems = Split(LLines(i), ConstDefinition.sp_iDataRow)
                        ' A record with no sp_iDataRow but containing tabs is split on tabs, so
                        ' tab-separated lines are also accepted.
                        If LItems.Length = 1 Then
                            If LItems(0).Contains(vbTab) Then LItems = Split(LLines(i), vbTab)
                        End If
                        ' Four fields are code, name, unit and price, as SaveGiaTB writes them;
                        ' two fields are code and price. Any other count is ignored, and a
                        ' repeated key keeps its first value.
                        If LItems.Length = 4 Then
                            LItems(0) = LItems(0).Trim.ToUpper
                            If LItems(0) <> "" Then
                                MyKey = LItems(0).Trim.ToUpper
                                ' For example, fields "x1", "Cat", "m3", "200" with FullKey give
                                ' the key "X1" & sp & "CAT" & sp & "M3". Without FullKey the key
                                ' is just "X1", so records with the same code but different names
                                ' collapse to the first one.
                                If FullKey Then MyKey = MyKey & ConstDefinition.sp_iDataRow & LItems(1).Trim.ToUpper() & ConstDefinition.sp_iDataRow & LItems(2).Trim.ToUpper()
                                If Not MyList.ContainsKey(MyKey) Then
                                    MyList.Add(MyKey, BrameNix.Converts.ToDbl(LItems(3), 0))
                                End If
                            End If
                        ElseIf LItems.Length = 2 Then
                            LItems(0) = LItems(0).Trim.ToUpper
                            If LItems(0) <> "" Then
                                MyKey = LItems(0).Trim.ToUpper
                                If Not MyList.ContainsKey(MyKey) Then
                                    MyList.Add(MyKey, BrameNix.Converts.ToDbl(LItems(1), 0))
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            Return MyList
        End Function

        Friend Function OpenFromFile_TXT(ByVal file As String) As Hashtable
            Return Nothing
        End Function

        Private Function GiaTBs_BasedOnTenVT_To_GiaTBs_BasedOnMSVT( _
                          ByVal GiaTBs_BasedOnTenVT As Hashtable _
                          ) As Hashtable
            Try
                If GiaTBs_BasedOnTenVT Is Nothing Then Return Nothing
                If GiaTBs_BasedOnTenVT.Count = 0 Then Return Nothing
                Dim Keys(GiaTBs_BasedOnTenVT.Count - 1) As Object
                GiaTBs_BasedOnTenVT.Keys.CopyTo(Keys, 0)
                Dim MyList As New Hashtable
                Dim i As Integer
                Dim Info() As String
                For i = 0 To Keys.Length - 1
                    Info = Split(Keys(i), ConstDefinition.sp_iDataRow)
                Next


                Return MyList
            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        Private Function InitsGiaTrisDoubleItems( _
                            ByVal _Data As DataTable, _
                            ByRef GiaTris As Hashtable, _
                            ByVal KeyColumns() As String _
                            ) As Boolean
            Try
                If GiaTris Is Nothing Then Return False
                Dim Count As Integer = GiaTris.Count
                Return Nothing
            Catch ex As Exception
                mEEr.Report(ex, "InitsGiaTrisDoubleItems", "", Nothing)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Writes matched prices into ColName for rows with RowIndex &gt;= 4, in RowIndex order.
        ''' Returns the filled RowIndex values as a comma list, such as "4,7,9". Returns "" when
        ''' there are no prices, no rows or an exception; an empty price table also shows a message.
        ''' </summary>
        Friend Function FillGiaTris( _
                            ByRef _Data As DataTable, _
                            ByVal GiaTris As Hashtable, _
                            ByVal KeyColumnNames As String, _
                            ByVal ColName As String _
                            ) As String
            Try
                Dim i, n As Integer
                Dim GiaTB As Double = 0
                n = 0
                If Not GiaTris Is Nothing Then n = GiaTris.Count
                If n = 0 Then
                    MsgBox("Không tìm thầy giá trị nào trong file.", MsgBoxStyle.Exclamation)
                    Return ""
                End If
                Dim rData() As DataRow = _Data.Select("RowIndex>=4", "RowIndex")
                If rData Is Nothing Then
                    Return ""
                ElseIf rData.Length = 0 Then
                    Return ""
                End If
                n = 0
                ' Key columns may be given with commas or semicolons, so "MSVT,TenVT" becomes two
                ' key columns.
                If KeyColumnNames.Contains(",") Then
                    KeyColumnNames = KeyColumnNames.Replace(",", ";")
                End If
                InitsGiaTrisDoubleItems(_Data, GiaTris, Split(KeyColumnNames, ";"))
                Dim KeyCols() As String = Split(KeyColumnNames, ";")
                Dim Info As String
                Dim m As Range
                Dim key As String
                Dim rowIndexes As String = ""
                Dim tVT As New Hashtable
                Dim val As Double
                Dim _gTris As New Hashtable
                ' _gTris maps the uppercase form of each table key back to its stored form, so an
                ' uppercase row key can still find a key stored in another case. Two keys that
                ' differ only in case make Add throw, which the Catch turns into "".
                For Each kt As String In GiaTris.Keys
                    _gTris.Add(kt.ToUpper, kt)
                Next
                Dim j As Integer
                For i = 0 To rData.Length - 1
                    With rData(i)
                        key = ""
                        ' A row key is the trimmed uppercase value of each non-blank key column,
                        ' joined with sp_iDataRow in column order. The columns must therefore be
                        ' in the same order as the table's key parts, for example
                        ' MSVT;TenVT;DVTinh for a FullKey table.
                        For j = 0 To KeyCols.Length - 1
                            If KeyCols(j).Trim = "" Then Continue For
                            m = New Range(1, 1, Converts.ToStr(.Item(KeyCols(j)), ""))
                            Info = ToStr(m.Value, "").Trim.ToUpper
                            If KeyCols(j).Trim.ToLower = "tenvt" Then
                                Info = ToStr(m.Value, "").Trim.ToUpper
                            End If

                            If KeyCols(j).Trim.ToLower = "dvtinh" Then
                                Info = ToStr(m.Value, "").Trim.ToUpper
                            End If

                            ' A GiaGoc column contributes its number after mMath.Round with
                            ' argument 1, formatted with ToString, instead of its raw text.
                            If KeyCols(j).Trim.ToLower = "giagoc" Then
                                val = MiraLio.EtaMath.mMath.Round(Converts.ToDbl(m.Value, 0), 1)
                                Info = val.ToString
                            End If

                            If key = "" Then
                                key = Info
                            Else
                                key = key & ConstDefinition.sp_iDataRow & Info
                            End If
                        Next

                        ' A row whose key columns are all blank is left untouched.
                        If key = "" Then Continue For
                        If GiaTris.ContainsKey(key) Then
                            .Item(ColName) = GiaTris.Item(key)
                            rowIndexes = rowIndexes & "," & .Item("RowIndex")
                        ElseIf _gTris.ContainsKey(key) AndAlso GiaTris.ContainsKey(_gTris.Item(key)) Then
                            .Item(ColName) = GiaTris.Item(_gTris.Item(key))
                            rowIndexes = rowIndexes & "," & .Item("RowIndex")
                        Else
                            ' If neither the exact nor the case-folded lookup matched, the 1X2 and
                            ' 2X4 stone keys accept either of their two spellings. The first
                            ' spelling checked is preferred when both exist.
                            If key = "ĐÁ 1X2" OrElse key = "ĐÁ DĂM 1X2" Then
                                If GiaTris.ContainsKey("ĐÁ 1X2") Then
                                    .Item(ColName) = GiaTris.Item("ĐÁ 1X2")
                                    rowIndexes = rowIndexes & "," & .Item("RowIndex")
                                ElseIf GiaTris.ContainsKey("ĐÁ DĂM 1X2") Then
                                    .Item(ColName) = GiaTris.Item("ĐÁ DĂM 1X2")
                                    rowIndexes = rowIndexes & "," & .Item("RowIndex")
                                End If
                            ElseIf key = "ĐÁ 2X4" OrElse key = "ĐÁ DĂM 2X4" Then
                                If GiaTris.ContainsKey("ĐÁ 2X4") Then
                                    .Item(ColName) = GiaTris.Item("ĐÁ 2X4")
                                    rowIndexes = rowIndexes & "," & .Item("RowIndex")
                                ElseIf GiaTris.ContainsKey("ĐÁ DĂM 2X4") Then
                                    .Item(ColName) = GiaTris.Item("ĐÁ DĂM 2X4")
                                    rowIndexes = rowIndexes & "," & .Item("RowIndex")
                                End If
                            Else
                                If GiaTris.ContainsKey(key) Then
                                    .Item(ColName) = GiaTris.Item(key)
                                    rowIndexes = rowIndexes & "," & .Item("RowIndex")
                                End If
                            End If
                        End If

                    End With
                Next
                ' Each match is added as "," plus its index, so the leading comma is removed
                ' before returning.
                If rowIndexes.StartsWith(",") Then rowIndexes = rowIndexes.Substring(1)
                Return rowIndexes
            Catch ex As Exception
                mEEr.Report(ex, "FillGiaTris", "", Nothing)
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Chooses the extension and the message label from LoaiHP (VL, NC, M, NL; anything else
        ''' uses .gtb). Returns True only after a successful write. Returns False when the dialog is
        ''' cancelled or there are no rows. A failed write or an exception leaves the function with
        ''' no Return, so the Boolean result is False.
        ''' </summary>
        Friend Function SaveGiaTB( _
                ByVal _Data As DataTable, _
                ByVal col_MSVT As String, _
                ByVal col_TenVT As String, _
                ByVal col_DVTinh As String, _
                ByVal col_GiaTB As String, _
                ByVal LoaiHP As String, _
                Optional ByVal file As String = "" _
                ) As Boolean
            Try
                Dim sf As New SaveFileDialog
                ' A file name given by the caller is written without asking or telling.
                Dim Ask As Boolean = (file = "")
                ' The default folder for the dialog is created under AppMain.TinhTP_Path if it
                ' does not exist.
                Dim dir_gtb As String = AppMain.TinhTP_Path & "GiaTB"
                If Not IO.Directory.Exists(dir_gtb) Then IO.Directory.CreateDirectory(dir_gtb)
                Dim file_ext As String = ".gtb"
                Dim txt As String = "vật tư"
                Select Case LoaiHP
                    Case "VL" : file_ext = ".gvl" : txt = "vật liệu"
                    Case "NC" : file_ext = ".gnc" : txt = "nhân công"
                    Case "M" : file_ext = ".gcm" : txt = "máy"
                    Case "NL" : file_ext = ".gnl" : txt = "nhiên liệu"
                End Select
                With sf
                    .InitialDirectory = dir_gtb
                    .Filter = "File giá vật liệu(*" & file_ext & ")|*" & file_ext
                    If Ask AndAlso .ShowDialog() <> Windows.Forms.DialogResult.OK Then Return False
                    If Ask Then file = .FileName
                    ' The comparison is lowercase, so "Bang.GVL" keeps its name and "Bang" becomes
                    ' "Bang.gvl".
                    If Not file.ToLower.EndsWith(file_ext) Then file = file & file_ext
                    Dim rData() As DataRow = _Data.Select("(RowIndex>=4)", "RowIndex")
                    If rData Is Nothing Then
                        MsgBox("Không có " & txt & " nào.   ", MsgBoxStyle.Information, AppMain.AppName)
                        Return False
                    ElseIf rData.Length = 0 Then
                        MsgBox("Không có " & txt & " nào.   ", MsgBoxStyle.Information, AppMain.AppName)
                        Return False
                    End If
                    ' Existing entries are loaded with code-only keys. Each row removes its
                    ' code-only entry and adds a code|name|unit entry. For example, a file holding
                    ' A|Cat|m3|100 loads as "A"→100; a row for A replaces that with "A|CAT|M3"→new
                    ' price. Entries for codes not in the rows are kept and rewritten as two-field
                    ' records.
                    Dim GTB As System.Collections.Hashtable = OpenFromFile_GTBs(file)
                    If GTB Is Nothing Then GTB = New System.Collections.Hashtable
                    Dim key As String
                    Dim i As Integer
                    With _Data
                        For i = 0 To rData.Length - 1
                            key = ToStr(rData(i).Item(col_MSVT), "").Trim.ToUpper
                            If GTB.ContainsKey(key) Then
                                GTB.Remove(key)
                            End If
                            key = ToStr(rData(i).Item(col_MSVT), "").Trim.ToUpper & ConstDefinition.sp_iDataRow & ToStr(rData(i).Item(col_TenVT), "").Trim.ToUpper & ConstDefinition.sp_iDataRow & ToStr(rData(i).Item(col_DVTinh), "").Trim.ToUpper
                            If GTB.ContainsKey(key) Then
                                GTB.Item(key) = ToDbl(rData(i).Item(col_GiaTB), 0)
                            Else
                                GTB.Add(key, ToDbl(rData(i).Item(col_GiaTB), 0))
                            End If
                        Next
                    End With
                    ' The tick count becomes the first record, which the reader skips.
                    Dim t As Date = Now
                    Dim s As String = t.Ticks
                    For Each key In GTB.Keys
                        s = s & ConstDefinition.sp_oDataRow & key & ConstDefinition.sp_iDataRow & GTB.Item(key)
                    Next
                    ' The file is written with the first key, which is also the first one the
                    ' reader tries.
                    If MiraLio.mSystem.WriteStrFile(file, s, True, "<FILE_KEY_1>") Then
                        If Ask Then MsgBox("Đã lưu xong bảng giá thông báo " & txt & ".   ", MsgBoxStyle.Information, AppMain.AppName)
                        Return True
                    End If
                End With

            Catch ex As Exception
                mEEr.Report(ex, "GiaTBIO.SaveGiaTB", "", Nothing)
            End Try
        End Function

#End Region

    End Module

End Namespace
