Imports System.IO
Imports Zendaria.Zendaria.Compression
Imports MiraLio

Namespace Zendaria.EtaData
    ''' <summary>
    ''' Holds the master tables in memory as delimited strings: materials keyed by code, norms keyed
    ''' by parent code, and the mortar code maps. Edits change only memory until Save is called.
    ''' Load and Save both clear Changed; nothing in this class sets it.
    ''' </summary>
    Friend Class cTDVT

#Region "Declares"

        ''' <summary>
        ''' The key is field 1 of the row, and the value is the whole row text as read or as
        ''' produced by cVatTu.ToStrX.
        ''' </summary>
        Public VTs As Hashtable = New Hashtable

        ''' <summary>
        ''' Hashtable chứa các cấu trúc Định Mức sử dụng Vật Tư.
        ''' + Key: là "Mã Số Vật Tư"
        ''' + Value: là "TrangThai:MoreInfos". Nếu Value chứa:
        '''     + TrangThai = ""    --> Vật Tư đã Xóa.
        '''     + TrangThai = "+"   --> Vật Tư mới thêm.
        '''     + TrangThai = "-"   --> Vật Tư đánh dấu nguy hiểm.
        '''     + TrangThai = "*"   --> Vật Tư có thể Hợp Lý đã sử dụng. Nhưng cần kiểm tra lại.
        ''' </summary>
        ''' <remarks></remarks>
        Public DMs As Hashtable = New Hashtable

        ''' <summary>
        ''' Hashtable Map các Mã Vật Tư Cấp vữa (=VHopLy) loại PC30 với Mã Vật Tư Cấp Vữa (=N2003a) loại PC30
        ''' </summary>
        ''' <remarks></remarks>
        Public CapVuaPC30s As Hashtable = New Hashtable

        ''' <summary>
        ''' Hashtable Map các Mã Vật Tư Cấp vữa (=VHopLy) loại PC40 với Mã Vật Tư Cấp Vữa (=N2003b) loại PC40
        ''' </summary>
        ''' <remarks></remarks>
        Public CapVuaPC40s As Hashtable = New Hashtable

        ''' <summary>
        ''' Mảng chuỗi, mỗi chuỗi là thông tin của Vật Tư
        ''' </summary>
        ''' <remarks></remarks>
        Public VTArr() As String

#End Region

        ''' <summary>
        ''' Đường dẫn file chứa chi tiết thông tin đầy đủ TDVT
        ''' Và dùng nó sau theo dõi được fFile được thay đổi hay chưa.
        ''' </summary>
        ''' <remarks></remarks>
        Private FilePath As String = ""

        ''' <summary>
        ''' True nếu TDVT có sự thay đổi cần được Save lại ra file.
        ''' </summary>
        ''' <remarks></remarks>
        Public Changed As Boolean = False

        ''' <summary>
        ''' Load dữ liệu của file.
        ''' Sau khi Load thành công, file vừa Load sẽ được Save lại
        ''' </summary>
        ''' <param name="EDBFile">Đường dẫn file dữ liệu</param>
        ''' <returns>True: Nếu Load thành công.</returns>
        ''' <remarks></remarks>
        Public Function Load(ByVal EDBFile As String) As Boolean
            ' Returns False on a missing file, a wrong table count or any exception, which is
            ' reported. On success the file is written back at once.
            Try

                ' Tables are cleared before any check. A missing or unreadable file therefore
                ' leaves them empty, and Load returns False.
                Me.VTs.Clear()
                Me.DMs.Clear()
                Me.CapVuaPC30s.Clear()
                Me.CapVuaPC40s.Clear()
                If System.IO.File.Exists(EDBFile) = False Then
                    Return False
                End If

                Dim Bytes() As Byte = System.IO.File.ReadAllBytes(EDBFile)

                ' This must use the same key string as the CompressByte call in Save.
                Bytes = CompressFuns.DecompressByte(Bytes, "COMPRESSION_KEY_PLACEHOLDER")
                Dim Strs() As String
                Dim Rows() As String

                ' Lấy chuỗi
                Dim Temp As String = System.Text.Encoding.UTF8.GetString(Bytes)

                ' Lấy các Table, hiện tại gồm: Vật Tư, Định Mức Sử dụng Vật Tư, và Map Cấp Vữa Hợp Lý-> Cấp Vữa Do Hãng Sản Xuất.
                Strs = Split(Temp, sp_oDataTable)
                ' The text must split into exactly four parts: the header that Save writes first,
                ' then the material, norm and mortar tables. Strs(0), the header, is never read.
                ' Any other count makes Load return False.
                If Strs.Length <> 4 Then
                    Return False
                End If

                ' Dữ liệu Vật Tư
                Me.VTs.Clear()
                Rows = Split(Strs(1), sp_oDataRow)
                ' VTArr keeps the rows in file order, which is key order because Save sorts the
                ' keys. Later edits to VTs do not refresh it; VTs2VTArr rebuilds it.
                Me.VTArr = Rows
                Dim Arr() As String
                For i As Integer = 0 To Rows.Length - 1
                    Arr = Split(Rows(i), sp_iDataRow)
                    ' The table is keyed by field 1 of each row. A non-empty row with fewer than two fields,
                    ' or a code seen twice, throws. Load then reports the error and returns False
                    ' with the tables partly filled.
                    If Rows(i) <> "" Then Me.VTs.Add(Arr(1), Rows(i))
                Next

                ' Dữ liệu Định mức sử dụng Vật Tư
                Rows = Split(Strs(2), sp_oDataRow)
                For i As Integer = 0 To Rows.Length - 1
                    ' All the text after the first colon becomes the value, and the
                    ' first occurrence of a code wins. A non-empty row without a colon throws.
                    Arr = Split(Rows(i), ":", 2)
                    If Arr(0) <> "" Then
                        If Me.DMs.ContainsKey(Arr(0)) = False Then
                            Me.DMs.Add(Arr(0), Arr(1))
                        End If
                    End If
                Next

                ' Dữ liệu cáp vữa hợp lý
                Rows = Split(Strs(3), sp_oDataRow)
                For i As Integer = 0 To Rows.Length - 1
                    Arr = Split(Rows(i), ";")
                    ' Rows that do not split into exactly two fields are skipped. For duplicates
                    ' the first row wins.
                    If Arr.Length = 2 Then
                        If Arr(0) <> "" Then
                            If Me.CapVuaPC30s.ContainsKey(Arr(0)) = False Then
                                Me.CapVuaPC30s.Add(Arr(0), Arr(1))
                            End If
                        End If
                        ' PC40s is filled as the reverse of the same rows, from the second field
                        ' to the first. Save writes only CapVuaPC30s, and PC40s is rebuilt on
                        ' every Load. Edits must go into CapVuaPC30s to persist.
                        If Arr(1) <> "" Then
                            If Me.CapVuaPC40s.ContainsKey(Arr(1)) = False Then
                                Me.CapVuaPC40s.Add(Arr(1), Arr(0))
                            End If
                        End If
                    End If
                Next

                ' Không có gì sai sót cả
                Me.FilePath = EDBFile
                Me.Changed = False

                ' Saving right away rewrites the file in Save's sorted layout.
                Me.Save()

                Return True
            Catch ex As Exception
                EEr.EEr.Report(ex, "cTDVT.Load")
                Return False
            End Try
        End Function


        ''' <summary>
        ''' Save dữ liệu ra file.
        ''' </summary>
        ''' <param name="File">Đường dẫn file </param>
        ''' <returns>True: Nếu Save thành công.</returns>
        ''' <remarks></remarks>
        Public Function Save(Optional ByVal File As String = "") As Boolean
            Try

                ' An empty argument falls back to the path of the last successful Load.
                If File = "" Then File = Me.FilePath

                ' Plain text is written to a side file first. It is compressed into the target
                ' only after the writer is closed, so an error while writing the text leaves the
                ' existing data file as it was.
                Using sw As StreamWriter = New StreamWriter(File & ".temp", False, System.Text.Encoding.UTF8)
                    ' Tiêu đề
                    sw.Write("TDVT:Các thông tin")

                    Dim Ks() As String
                    Dim C As Integer
                    ' Vật tư
                    sw.Write(sp_oDataTable)
                    C = Me.VTs.Count
                    If C > 0 Then
                        ReDim Ks(C - 1)
                        Me.VTs.Keys.CopyTo(Ks, 0)
                        Array.Sort(Ks)
                        ' Keys are sorted so that the output is stable between saves. Rows are
                        ' joined with sp_oDataRow and have no trailing separator. An empty table
                        ' writes nothing between the table separators.
                        sw.Write(Me.VTs(Ks(0)))
                        For i As Integer = 1 To C - 1
                            sw.Write(sp_oDataRow & Me.VTs(Ks(i)))
                        Next
                    End If

                    ' Định mức sử dụng vật tư
                    sw.Write(sp_oDataTable)
                    C = Me.DMs.Count
                    If C > 0 Then
                        ReDim Ks(C - 1)
                        Me.DMs.Keys.CopyTo(Ks, 0)
                        Array.Sort(Ks)
                        ' Key and value are joined with ":" to match the split in Load.
                        sw.Write(Ks(0) & ":" & Me.DMs(Ks(0)))
                        For i As Integer = 1 To C - 1
                            sw.Write(sp_oDataRow & Ks(i) & ":" & Me.DMs(Ks(i)))
                        Next
                    End If

                    ' Cáp vữa hợp lý
                    sw.Write(sp_oDataTable)
                    C = Me.CapVuaPC30s.Count
                    If C > 0 Then
                        ReDim Ks(C - 1)
                        Me.CapVuaPC30s.Keys.CopyTo(Ks, 0)
                        Array.Sort(Ks)
                        ' Each pair is written as "PC30;PC40", which Load turns back into both
                        ' maps.
                        sw.Write(Ks(0) & ";" & Me.CapVuaPC30s(Ks(0)))
                        For i As Integer = 1 To C - 1
                            sw.Write(sp_oDataRow & Ks(i) & ";" & Me.CapVuaPC30s(Ks(i)))
                        Next
                    End If

                End Using

                Dim Bytes() As Byte = System.IO.File.ReadAllBytes(File & ".temp")
                Bytes = CompressFuns.CompressByte(Bytes, "COMPRESSION_KEY_PLACEHOLDER")
                System.IO.File.WriteAllBytes(File, Bytes)

                ' A failure to delete the side file is ignored, and Save still returns True.
                Try
                    Kill(File & ".temp")
                Catch ex As Exception
                End Try
                Changed = False

                Return True
            Catch ex As Exception
                EEr.EEr.Report(ex, "cTDVT.Save")
                Return False
            End Try

        End Function


        ''' <summary>
        ''' Lấy thông tin vật tư.
        ''' </summary>
        ''' <param name="MSVT">Mã số vật tư muốn lấy thông tin</param>
        ''' <param name="TimTrongDonGiaTruoc">Tìm thông tin vật tư trong Đơn Giá trước</param>
        ''' <param name="KL">Khối lượng vật tư. Mặc định bằng 0.</param>
        ''' <param name="DonGia">Thông tin Đơn Giá</param>
        ''' <param name="TenDG">Tên Đơn Giá</param>
        ''' <returns>Nếu Lỗi thì trả về Nothing. Được cấu trúc Hp</returns>
        ''' <remarks></remarks>
        Public Function GetVT(ByVal MSVT As String _
                            , Optional ByVal TimTrongDonGiaTruoc As Boolean = True _
                            , Optional ByVal KL As Double = 0 _
                            , Optional ByVal DonGia As cDonGiaCollection = Nothing _
                            , Optional ByVal TenDG As String = "") As cHP
            Try
                If MSVT = "" Then Return Nothing
                Dim VT As String = ""
                ' Nếu tìm trong đơn giá trước
                If DonGia Is Nothing Then TimTrongDonGiaTruoc = False
                If TimTrongDonGiaTruoc Then
                    ' Lấy từ Đơn Giá, nếu được thì sử dụng kết. Đồng thời cache lại
                    VT = ToStr(DonGia.Item(TenDG).VTs(MSVT))
                End If
                If VT = "" Then
                    ' Tìm tiếp trong CSDL Master
                    VT = Me.VTs.Item(MSVT)
                End If
                If VT <> "" Then
                    ' Chuyển thành VatTu và Kiểm tra lại xem có hợp lệ không
                    Dim VatTu As cVatTu = New cVatTu(VT)
                    ' A row whose parsed MSVT is empty is treated as invalid.
                    If VatTu.MSVT <> "" Then
                        ' Chuyển thành HP
                        Return VatTu.ToHP(KL)
                    End If
                End If
                Return Nothing
            Catch ex As Exception
                EEr.EEr.Report(ex, "cTDVT.GetVT")
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Update thông tin vật tư.
        ''' </summary>
        ''' <param name="MSVT">Mã số vật tư muốn lấy thông tin</param>
        ''' <param name="ColName">Tên cột muốn Update</param>
        ''' <param name="Value">Giá trị mới của cột</param>
        ''' <returns>Nếu Trả về True là Update thành công</returns>
        ''' <remarks></remarks>
        Public Function VT_Update(ByVal MSVT As String, ByVal ColName As String, ByVal Value As Object) As Boolean
            Try
                If MSVT = "" Then Return False
                Dim VT As String = ""

                ' The same edit is applied to the master row and to the copy in AppMain.DonGia.
                ' Either may be missing, and the function returns True even when neither holds the
                ' code.
                VT = Me.VTs.Item(MSVT)
                If VT <> "" Then
                    ' Chuyển thành VatTu và Kiểm tra lại xem có 
                    Dim VatTu As cVatTu = New cVatTu(VT)

                    ' Setting "MSVT" changes only the stored text; the row stays under its old key
                    ' in VTs. An unknown column name rewrites the row unchanged.
                    Select Case ColName
                        Case "State" : VatTu.State = Value
                        Case "MSVT" : VatTu.MSVT = Value
                        Case "MSDM" : VatTu.MSDM = Value
                        Case "TenVT" : VatTu.TenVT = Value
                        Case "DVTinh" : VatTu.DVTinh = Value
                        Case "LoaiHP" : VatTu.LoaiHP = Value
                        Case "GiaGoc" : VatTu.GiaGoc = Value
                        Case "VTGroup" : VatTu.VTGroup = Value
                        Case "Infos" : VatTu.Infos = Value
                        Case "LastTime" : VatTu.LastTime = Value
                        Case "MoreInfo" : VatTu.MoreInfo = Value
                    End Select

                    ' Lưu lại, Chuyển thành chuổi
                    Me.VTs.Item(MSVT) = VatTu.ToStrX
                End If

                ' Chỉnh sữa trong Định Mức Sử Dụng 
                VT = ToStr(AppMain.DonGia.GetVTs(MSVT))
                If VT <> "" Then
                    ' Chuyển thành VatTu và Kiểm tra lại xem có 
                    Dim VatTu As cVatTu = New cVatTu(VT)

                    Select Case ColName
                        Case "State" : VatTu.State = Value
                        Case "MSVT" : VatTu.MSVT = Value
                        Case "MSDM" : VatTu.MSDM = Value
                        Case "TenVT" : VatTu.TenVT = Value
                        Case "DVTinh" : VatTu.DVTinh = Value
                        Case "LoaiHP" : VatTu.LoaiHP = Value
                        Case "GiaGoc" : VatTu.GiaGoc = Value
                        Case "VTGroup" : VatTu.VTGroup = Value
                        Case "Infos" : VatTu.Infos = Value
                        Case "LastTime" : VatTu.LastTime = Value
                        Case "MoreInfo" : VatTu.MoreInfo = Value
                    End Select

                    ' Lưu lại, Chuyển thành chuổi
                    AppMain.DonGia.SetVTs(MSVT, VatTu.ToStrX)
                End If

                Return True

            Catch ex As Exception
                EEr.EEr.Report(ex, "cTDVT.VT_Update")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Lọc Vật Tư trong CSDL có liên quan đến từ khóa.
        ''' </summary>
        ''' <param name="keyword"></param>
        ''' <param name="LoaiHP">Chỉ xét các VT trong nhóm loại hao phí này. Nếu =""</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function FilterVT(ByVal keyword As String, Optional ByVal LoaiHP As String = "") As String()
            ' This reads VTArr, not VTs, so edits made since Load or the last VTs2VTArr are not
            ' seen.
            Dim D() As String = Me.VTArr
            ' Filter matches substrings anywhere in a row, ignoring case. These three patterns
            ' drop every row that contains them in any field.
            D = Filter(D, "VL0.0000", False, CompareMethod.Text)
            D = Filter(D, "N00.0000", False, CompareMethod.Text)
            D = Filter(D, "M00.0000", False, CompareMethod.Text)
            If LoaiHP = "VL" Then
                ' The type is wrapped in field separators so that only a whole LoaiHP field
                ' matches, not a value that merely starts with the same letters.
                D = Filter(D, sp_iDataRow & "VL" & sp_iDataRow, True, CompareMethod.Text)
            ElseIf LoaiHP = "NC" Then
                D = Filter(D, sp_iDataRow & "NC" & sp_iDataRow, True, CompareMethod.Text)
            ElseIf LoaiHP = "NL" Then
                D = Filter(D, sp_iDataRow & "NL" & sp_iDataRow, True, CompareMethod.Text)
            ElseIf LoaiHP = "M" Then
                ' "M" keeps every row that is not of type V, VL, NC or NL, rather than requiring
                ' an M field. Any other LoaiHP value skips type filtering.
                D = Filter(D, sp_iDataRow & "V" & sp_iDataRow, False, CompareMethod.Text)
                D = Filter(D, sp_iDataRow & "VL" & sp_iDataRow, False, CompareMethod.Text)
                D = Filter(D, sp_iDataRow & "NC" & sp_iDataRow, False, CompareMethod.Text)
                D = Filter(D, sp_iDataRow & "NL" & sp_iDataRow, False, CompareMethod.Text)
            End If
            If keyword = "" Then Return D
            ' Comma-separated terms are ANDed: each trimmed term must occur somewhere in the row.
            ' Blank terms are ignored.
            Dim Keywords() As String = Split(keyword, ",")
            For i As Integer = 0 To Keywords.Length - 1
                If Trim(Keywords(i)) <> "" Then
                    D = Filter(D, Trim(Keywords(i)), True, CompareMethod.Text)
                End If
            Next
            Return D

        End Function

#Region "FUNCs BaseOn SubStructure"

        ''' <summary>
        ''' Lấy danh sách các Hao Phí có trong Vật Tư.
        ''' </summary>
        ''' <param name="MSDM">Mã Số Vật Tư mà cần lấy định mức</param>
        ''' <param name="TimTrongDonGiaTruoc">Tìm thông tin vật tư trong Đơn Giá trước</param>
        ''' <param name="DonGia">Thông tin Đơn Giá</param>
        ''' <param name="TenDG">Tên Đơn Giá</param>
        ''' <returns>Danh sách các Hao Phí có trong Vật Tư</returns>
        ''' <remarks></remarks>
        Public Function GetVTThanhPhan(ByVal MSDM As String _
                            , Optional ByVal TimTrongDonGiaTruoc As Boolean = True _
                            , Optional ByVal DonGia As cDonGiaCollection = Nothing _
                            , Optional ByVal TenDG As String = "") As cHP()
            Try
                Dim DM As String = ""
                ' Nếu tìm trong đơn giá trước
                If TimTrongDonGiaTruoc Then
                    ' Lấy từ Đơn Giá, nếu được thì sử dụng kết. Đồng thời cache lại
                    If TenDG = "" Then
                        ' TenDG may be found here, and that name is reused for every component
                        ' lookup below. DonGia must be set when TimTrongDonGiaTruoc is True;
                        ' otherwise this throws and Nothing is returned.
                        TenDG = DonGia.FindDonGiaContants(MSDM)
                    End If
                    If TenDG <> "" Then
                        DM = ToStr(DonGia.Item(TenDG).DMs(MSDM))
                    End If
                End If
                If DM = "" Then
                    ' Tìm tiếp trong CSDL Master
                    DM = ToStr(Me.DMs(MSDM))
                End If

                If DM = "" Then
                    ' Không có Hao Phí nào cả
                    Return Nothing
                End If

                Dim S1() As String
                Dim S2() As String

                Dim flg_NeedSearch As Boolean = False
                ' Entries are separated by sp_iDataRow and fields by ";". Field 1 is the component
                ' code and field 2 its quantity. One entry with an empty code makes the whole norm
                ' come from the master table instead.
                S1 = Split(DM, sp_iDataRow)
                For i As Integer = 0 To S1.Length - 1
                    S2 = Split(S1(i), ";")
                    If S2(1) = "" Then
                        flg_NeedSearch = True
                        Exit For
                    End If
                Next

                ' Có vật tư chưa được xác định trước.
                ' Cần xác định trong trong TDVT
                If flg_NeedSearch Then
                    DM = ToStr(Me.DMs(MSDM))
                End If

                S1 = Split(DM, sp_iDataRow)

                ' Lấy thông tin, Chuyển thành Mảng
                DM = ""

                ' There is one slot per entry. Components that fail to resolve stay Nothing in the
                ' returned array, so callers must check each element.
                Dim HPs() As cHP = New cHP(S1.Length - 1) {}
                Dim flg_Changed As Boolean = False
                Dim NewStr As String = ""
                For i As Integer = 0 To S1.Length - 1
                    S2 = Split(S1(i), ";")
                    HPs(i) = Me.GetVT(S2(1), TimTrongDonGiaTruoc, BrameNix.Converts.ToDbl(S2(2), 0), DonGia, TenDG)
                    '        (                  MSVT,                      KL,   )
                    If HPs(i) Is Nothing Then
                        ' Nếu Có vật tư nào đó không hợp lệ -> xóa định mức đó đi.
                        flg_Changed = True
                    Else
                        With HPs(i)
                            ' Rounded to six decimals before being both returned and stored.
                            .KL = Math.Round(.KL, 6)
                            .GiaGoc = Math.Round(.GiaGoc, 6)
                            NewStr &= sp_iDataRow & .State _
                                      & ";" & .MSVT _
                                      & ";" & .KL _
                                      & ";" & .LVL _
                                      & ";" & .LoaiHP _
                                      & ";" & .LastTime _
                                      & ";" & .MoreInfo
                        End With
                    End If
                Next
                ' The norm is rewritten only when some component failed, and the new text holds
                ' just the resolved entries in seven-field form. Example: entries a, b and c with
                ' b unresolved return three slots, the middle one Nothing, and store only a and c.
                ' The text goes to the master table and to whichever DonGia contains the code.
                If flg_Changed Then
                    ' Có sự thay đổi, lưu lại
                    If NewStr <> "" Then
                        NewStr = NewStr.Substring(sp_iDataRow.Length)
                    End If
                    Me.DMs(MSDM) = NewStr
                    ' DM is reused here to hold a DonGia name.
                    If DonGia IsNot Nothing Then DM = DonGia.FindDonGiaContants(MSDM)
                    If DM <> "" Then
                        DonGia.Item(DM).DMs(MSDM) = NewStr
                    End If
                End If

                Return HPs

            Catch ex As Exception
                EEr.EEr.Report(ex, "cTDVT.GetChiVTThanhPhan")
                Return Nothing
            End Try

        End Function

#End Region

#Region "VTs2VTArr"

        ''' <summary>
        ''' Parse VTs thành VTArr, tất cả chuỗi dài nhất
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function VTs2VTArr() As Boolean
            ' Rebuilds VTArr from VTs. Call this after edits so that FilterVT sees them.
            Try
                ' Parse VTs Thành VTArr
                If Me.VTs Is Nothing Then
                    Me.VTArr = Nothing
                End If

                If Me.VTs.Count = 0 Then
                    Me.VTArr = Nothing
                End If

                ' With Count 0 this makes a zero-length array, so VTArr ends up empty rather than
                ' Nothing.
                ReDim Me.VTArr(Me.VTs.Count - 1)

                Me.VTs.Values.CopyTo(Me.VTArr, 0)
                ' Sorted by the whole row text, not by key, so the order can differ from the one
                ' Load produces.
                Array.Sort(Me.VTArr)

                Return True
            Catch ex As Exception
                EEr.EEr.Report(ex, "cTDVT.VTs2VTArr")
                Return False
            End Try
        End Function

#End Region

#Region "Parse Vat Tu Info"

        ''' <summary>
        ''' Get or Set thông tin vật liệu.
        ''' API Get Chỉ lấy thông tin trong TDVT
        ''' </summary>
        ''' <param name="MSVT">Mã số vật tư</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Default Public Property VTInfos(ByVal MSVT As String) As StringHash
            Get
                ' Reads only the master table; rows held in DonGia are not consulted.
                If MSVT = "" Then Return Nothing
                If VTs.ContainsKey(MSVT) = False Then Return Nothing
                Dim VT As String = VTs(MSVT)
                If VT = "" Then Return Nothing
                ' Chuyển thành VatTu và Kiểm tra lại xem có hợp lệ không
                Dim VatTu As cVatTu = New cVatTu(VT)
                If VatTu.MSVT = "" Then Return Nothing
                Return VatTu.InfosStringHash

            End Get

            Set(ByVal value As StringHash)
                ' Set only updates an existing row that parses. Unknown codes are ignored rather
                ' than added.
                If MSVT = "" Then Exit Property
                If VTs.ContainsKey(MSVT) = False Then Exit Property
                Dim VT As String = VTs(MSVT)
                If VT = "" Then Exit Property
                ' Chuyển thành VatTu và Kiểm tra lại xem có hợp lệ không
                Dim VatTu As cVatTu = New cVatTu(VT)
                If VatTu.MSVT = "" Then Exit Property
                'Đưa thông tin này vào
                VatTu.InfosStringHash = value
                ' Lưu lại chuổi nhé
                VTs(MSVT) = VatTu.ToStrX
            End Set
        End Property

        ''' <summary>
        ''' Lấy giá trị một thông tin nào đó của một VTInfos.
        ''' </summary>
        ''' <param name="MSVT"></param>
        ''' <param name="InfosKey"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Default Public Property VTInfos(ByVal MSVT As String, ByVal InfosKey As String) As String
            Get
                If MSVT = "" Then Return ""
                If InfosKey = "" Then Return ""
                If VTs.ContainsKey(MSVT) = False Then Return ""
                Dim VT As String = VTs(MSVT)
                If VT = "" Then Return ""
                ' Chuyển thành VatTu và Kiểm tra lại xem có hợp lệ không
                Dim VatTu As cVatTu = New cVatTu(VT)
                If VatTu.MSVT = "" Then Return ""
                Dim Infos As StringHash = VatTu.InfosStringHash
                If Infos Is Nothing Then Return ""
                Return Infos.Item(InfosKey)
            End Get
            Set(ByVal value As String)
                ' Có lưu nhé
                If MSVT = "" Then Exit Property
                If InfosKey = "" Then Exit Property
                Dim VatTu As cVatTu = Me.VatTu(MSVT)
                If VatTu Is Nothing OrElse VatTu.MSVT = "" Then Exit Property

                ' A row with no info yet gets an empty hash so that the first key can be stored.
                If VatTu.InfosStringHash Is Nothing Then
                    VatTu.InfosStringHash = New StringHash("")
                End If
                Dim Infos As StringHash = VatTu.InfosStringHash
                With Infos
                    If .ContainsKey(InfosKey) Then
                        .Item(InfosKey) = value
                    Else
                        .Add(InfosKey, value)
                    End If
                End With
                ' Assigned back and re-serialised because the row text in VTs is the only stored
                ' form.
                VatTu.InfosStringHash = Infos

                Me.VTs.Item(MSVT) = VatTu.ToStrX
            End Set
        End Property

#End Region

#Region "Vat Tu"

        ''' <summary>
        ''' Ở dạng Get() cần kiểm tra tính hữu hiệu của Vật Tư
        ''' </summary>
        ''' <param name="MSVT"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property VatTu(ByVal MSVT As String) As cVatTu

            Get
                ' Get does no validity check. A row that fails to parse still comes back as a
                ' cVatTu, so check its MSVT.
                If Me.VTs Is Nothing Then Return Nothing
                If Me.VTs.ContainsKey(MSVT) = False Then Return Nothing

                Dim Str As String = Me.VTs(MSVT)

                Return New cVatTu(Str)
            End Get

            Set(ByVal value As cVatTu)
                If Me.VTs Is Nothing Then Me.VTs = New Hashtable
                Dim Str As String = ""
                ' Setting Nothing keeps the key with an empty row. GetVT and VTInfos treat an
                ' empty row as absent.
                If value IsNot Nothing Then Str = value.ToStrX
                If Me.VTs.ContainsKey(MSVT) Then
                    Me.VTs.Item(MSVT) = Str
                Else
                    Me.VTs.Add(MSVT, Str)
                End If
            End Set

        End Property

#End Region

#Region "Dinh Muc"

        ''' <summary>
        ''' Chỉ lấy ở dạng Get() cần kiểm tra tính hữu hiệu của Vật Tư
        ''' </summary>
        ''' <param name="MSVT"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function DinhMucVT(ByVal MSVT As String) As cHP()
            Try
                If MSVT = "" Then Return Nothing
                If Me.DMs Is Nothing Then Return Nothing
                If Me.DMs.ContainsKey(MSVT) = False Then Return Nothing

                Dim S As String = Me.DMs(MSVT)
                Dim S1() As String
                S1 = Split(S, sp_iDataRow)

                Dim S2() As String
                Dim HPs() As cHP = Nothing
                Dim Idx As Integer = 0
                For i As Integer = 0 To S1.Length - 1
                    S = S1(i)
                    If S <> "" Then
                        S2 = Split(S, ";")
                        ' Entries with four fields, read as code, quantity, LastTime and MoreInfo,
                        ' or seven fields, read as State;MSVT;KL;LVL;LoaiHP;LastTime;MoreInfo, are
                        ' used. Other entries are skipped.
                        If S2.Length = 4 OrElse S2.Length = 7 Then
                            Dim o As Integer = If(S2.Length = 7, 1, 0)
                            ReDim Preserve HPs(Idx)
                            ' Entries whose code does not resolve are left out and Idx is not
                            ' advanced. The array therefore holds only resolved items and is
                            ' Nothing when none resolve.
                            HPs(Idx) = Me.GetVT(S2(o))
                            If HPs(Idx) IsNot Nothing Then
                                With HPs(Idx)
                                    .KL = S2(o + 1)
                                    .LastTime = S2(S2.Length - 2)
                                    .MoreInfo = S2(S2.Length - 1)
                                End With
                                Idx += 1
                            End If
                        End If
                    End If
                Next

                Return HPs

            Catch ex As Exception
                EEr.EEr.Report(ex, "cTDVT.DinhMucVT")
                Return Nothing
            End Try
        End Function


        ''' <summary>
        ''' Hàm Add(), Remove(), Update() Một định mức vật tư
        ''' </summary>
        ''' <param name="MSVT">Mã số vật tư</param>
        ''' <param name="zState">Trạng thái vật tư được nhập: có chấp nhận được từ người dùng hay không. 
        ''' -Nguy Hiểm: =-
        ''' -Mới Thêm, có thể hợp lý: =+
        ''' -Có thể chấp nhận được, tuy nó chưa Dúng: =*
        ''' -Có thể tin tưởng: =Bất Kỳ Cái gì, hoặc ""
        ''' </param>
        ''' <param name="zMSVT">Mã số vật tư cần quan tâm</param>
        ''' <param name="zKL">Khối lượng cần quan tâm</param>
        ''' <param name="zLVL">Mã số vật tư Lựa Chọn Thay Thế</param>
        ''' <param name="zLoaiHP">Loại hao phí: VL.0000 hoặc N000</param>
        ''' <param name="zLastTime">Thời gian lần cuối đã sử dụng</param>
        ''' <param name="zMoreInfo">Thông tin thêm</param>
        ''' <returns>True là thành công</returns>
        ''' <remarks></remarks>
        Public Function DinhMucVT_Update(ByVal MSVT As String _
                                 , ByVal zState As String _
                                 , ByVal zMSVT As String _
                                 , ByVal zKL As Double _
                                 , ByVal zLVL As String _
                                 , ByVal zLoaiHP As String _
                                 , ByVal zLastTime As String _
                                 , ByVal zMoreInfo As String) As Boolean
            Try
                If MSVT = "" Then Return False
                ' A material cannot be listed as a component of itself, and the parent code must
                ' already exist in VTs.
                If zMSVT = MSVT Then Return False
                If zMSVT = "" Then Return False
                ' Kiểm tra sự hiện hữu của MSVT
                If Me.VTs.ContainsKey(MSVT) = False Then Return False

                Dim D As String
                If Me.DMs.ContainsKey(MSVT) Then
                    D = Me.DMs(MSVT)
                    If D = "" Then
                        ' Each entry has seven fields: State;MSVT;KL;LVL;LoaiHP;LastTime;MoreInfo.
                        ' CStr formats zKL with the current culture, so the decimal separator
                        ' follows the machine settings.
                        D = zState & ";" & zMSVT & ";" & CStr(zKL) & ";" & zLVL & ";" & zLoaiHP & ";" & zLastTime & ";" & zMoreInfo
                        Me.DMs(MSVT) = D
                    Else
                        ' A component not found in the text is appended after the existing
                        ' entries, which keep their order.
                        If D.Contains(zMSVT & ";") Then

                            ' Thay với thông tin mới này nhé
                            Dim S1() As String
                            S1 = Split(D, sp_iDataRow)
                            D = ""
                            For i As Integer = 0 To S1.Length - 1
                                If S1(i).StartsWith(zMSVT & ";") OrElse S1(i).StartsWith(Split(S1(i), ";")(0) & ";" & zMSVT & ";") Then
                                    S1(i) = zState & ";" & zMSVT & ";" & CStr(zKL) & ";" & zLVL & ";" & zLoaiHP & ";" & zLastTime & ";" & zMoreInfo
                                End If
                                D &= sp_iDataRow & S1(i)
                            Next

                            If D <> "" Then D = D.Substring(sp_iDataRow.Length)
                        Else
                            ' Cộng vào nhé
                            D = D & sp_iDataRow & zState & ";" & zMSVT & ";" & CStr(zKL) & ";" & zLVL & ";" & zLoaiHP & ";" & zLastTime & ";" & zMoreInfo

                        End If
                        Me.DMs(MSVT) = D
                    End If
                Else
                    D = zState & ";" & zMSVT & ";" & CStr(zKL) & ";" & zLVL & ";" & zLoaiHP & ";" & zLastTime & ";" & zMoreInfo
                    Me.DMs.Add(MSVT, D)
                End If

                Return True

            Catch ex As Exception
                EEr.EEr.Report(ex, "cTDVT.DinhMucVT_Add")
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Update một thông tin nào đó ở phần định mức vật liệu.
        ''' </summary>
        ''' <param name="MSVT"></param>
        ''' <param name="zMSVT"></param>
        ''' <param name="NewValue"></param>
        ''' <param name="DMColName">ColName mà chương trình đang cần Update.
        ''' Gồml State;MSVT;KL;LVL;LoaiHP;LastTime;MoreInfo</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function DinhMucVT_Update(ByVal MSVT As String _
                                 , ByVal zMSVT As String _
                                 , ByVal NewValue As String _
                                 , ByVal DMColName As String) As Boolean
            Try
                If MSVT = "" Then Return False
                If zMSVT = MSVT Then Return False
                If zMSVT = "" Then Return False

                ' Col Update
                If Not ",State,KL,LVL,LoaiHP,LastTime,MoreInfo,".Contains("," & DMColName & ",") Then Return False
                ' Kiểm tra sự hiện hữu của MSVT
                If Me.VTs.ContainsKey(MSVT) = False Then Return False

                ' MSVT is not an editable column here, so a component's code cannot change through
                ' this overload.
                Dim D As String
                If Me.DMs.ContainsKey(MSVT) Then
                    D = Me.DMs(MSVT)
                    If D <> "" Then
                        ' The substring test is only a pre-check; below, the entry is matched on
                        ' field 1 exactly.
                        If D.Contains(zMSVT & ";") Then

                            ' Thay với thông tin mới này nhé
                            Dim S1() As String
                            Dim S2() As String
                            S1 = Split(D, sp_iDataRow)
                            D = ""

                            For i As Integer = 0 To S1.Length - 1
                                If S1(i) <> "" Then
                                    S2 = Split(S1(i), ";")
                                    ' Entries with fewer than seven fields are copied unchanged.
                                    ' The rewrite keeps only the first seven fields, so any extra
                                    ' field is dropped. Example: "*;N1307;0.5;;NC;;" with KL set
                                    ' to "0.6" becomes "*;N1307;0.6;;NC;;".
                                    If S2.Length >= 7 AndAlso S2(1) = zMSVT Then
                                        Select Case DMColName
                                            Case "State" : S2(0) = NewValue
                                            Case "KL" : S2(2) = NewValue
                                            Case "LVL" : S2(3) = NewValue
                                            Case "LoaiHP" : S2(4) = NewValue
                                            Case "LastTime" : S2(5) = NewValue
                                            Case "MoreInfo" : S2(6) = NewValue
                                        End Select

                                        S1(i) = S2(0) & ";" & S2(1) & ";" & S2(2) & ";" & S2(3) & ";" & S2(4) & ";" & S2(5) & ";" & S2(6)
                                    End If
                                End If
                                D &= sp_iDataRow & S1(i)
                            Next

                            If D <> "" Then D = D.Substring(sp_iDataRow.Length)
                            Me.DMs(MSVT) = D
                            Return True
                        End If
                    End If
                End If
                Return False
            Catch ex As Exception
                EEr.EEr.Report(ex, "cTDVT.DinhMucVT_Add")
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Remove một định mức vật liệu.
        ''' </summary>
        ''' <param name="MSVT">Mã số vật tư</param>
        ''' <param name="zMSVT">Mã số vật tư cần xóa</param>
        ''' <returns>True là thành công</returns>
        ''' <remarks></remarks>
        Public Function DinhMucVT_Remove(ByVal MSVT As String, ByVal zMSVT As String) As Boolean
            Try
                If MSVT = "" Then Return False
                If zMSVT = "" Then Return False
                ' Kiểm tra sự hiện hữu của MSVT
                If Me.VTs.ContainsKey(MSVT) = False Then Return False
                If Me.DMs.ContainsKey(MSVT) = False Then Return False

                Dim D As String

                D = Me.DMs(MSVT)
                If D = "" Then Return False

                Dim S1() As String
                S1 = Split(D, sp_iDataRow)
                D = ""
                For i As Integer = 0 To S1.Length - 1
                    ' Empty entries are dropped as well. The test matches entry text that starts
                    ' with any State followed by the code.
                    If S1(i) <> "" AndAlso Not S1(i).StartsWith(Split(S1(i), ";")(0) & ";" & zMSVT & ";") Then
                        D &= sp_iDataRow & S1(i)
                    End If
                Next
                If D <> "" Then D = D.Substring(sp_iDataRow.Length)
                Me.DMs(MSVT) = D

                ' Returns True even when no entry matched.
                Return True

            Catch ex As Exception
                EEr.EEr.Report(ex, "cTDVT.DinhMucVT_Add")
                Return False
            End Try

        End Function

#End Region

#Region "Nhan Cong"

        ''' <summary>
        ''' Tìm nhóm nhân công mới. Ví dụ NC.01 thành NC.025.
        ''' 
        ''' </summary>
        ''' <param name="TenNhanCong">Tên nhân công hiện tại</param>
        ''' <param name="NhomCu">Nhóm nhân công hiện tại: ví dụ nc.01</param>
        ''' <param name="NhomMoi">Nhóm nhân công mới: ví dụ nc.025</param>
        ''' <param name="TimTrongDonGiaTruoc"></param>
        ''' <returns>Trả về chuổi nguyên thủy. Trả về chuổi rỗng "" nếu lỗi</returns>
        ''' <remarks></remarks>
        Friend Function ThayNhomNC(ByVal TenNhanCong As String _
                                , ByVal NhomCu As String _
                                , ByVal NhomMoi As String _
                                , Optional ByVal TimTrongDonGiaTruoc As Boolean = True _
                                , Optional ByRef TimThayTrongDonGia As Boolean = True) As String
            Try

                If TenNhanCong = "" Then Return ""
                If NhomMoi = "" Then Return ""
                If NhomMoi = NhomCu Then Return ""
                ' When NhomCu is given, the name must contain it, ignoring case; otherwise no
                ' substitute is sought.
                If NhomCu <> "" _
                    AndAlso TenNhanCong.ToLower.Contains(NhomCu.ToLower) = False Then
                    ' Không chứa được nhóm cũ. Nên nhóm này thích khác.
                    Return ""
                End If

                ' Chế biến lại
                If NhomCu <> "" Then TenNhanCong = TenNhanCong.ToLower.Replace(NhomCu.ToLower, NhomMoi.ToLower)

                ' Tìm kiếm
                Dim NCs() As String = Nothing
                ' The search text is the lower-cased name with every occurrence of NhomCu
                ' replaced, for example "nc.01" becoming "nc.025". FilterVT splits it on commas,
                ' and each piece must occur in the row.
                If TimTrongDonGiaTruoc Then
                    NCs = AppMain.DonGia.FilterVT(TenNhanCong, "NC")
                End If

                ' DonGia is searched first, and the master table is the fallback when that gives
                ' nothing. TimThayTrongDonGia is set only on fallback, so otherwise it keeps the
                ' caller's value.
                If NCs Is Nothing Then
                    ' Nếu tìm ở Đơn Giá trước, mà không tồn tại 1 Nhóm như vậy
                    NCs = AppMain.TDVT.FilterVT(TenNhanCong, "NC")
                    TimThayTrongDonGia = False
                ElseIf NCs.Length = 0 Then
                    NCs = AppMain.TDVT.FilterVT(TenNhanCong, "NC")
                    TimThayTrongDonGia = False
                End If
                If NCs Is Nothing Then Return ""

                If NCs.Length = 0 Then
                    ' Không đổi
                    Return ""
                Else
                    ' Only the first match is used. Field 1 of that row, the code under which Load
                    ' keys VTs, is returned.
                    NCs = Split(NCs(0), sp_iDataRow)
                    If NCs.Length > 1 Then
                        ' Tìm ra
                        Return NCs(1)
                    End If
                End If

                Return ""
            Catch ex As Exception
                EEr.EEr.Report(ex, "cTDVT.ThayNhomNC")
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Nội suy giá gốc NC cho những NC chưa có giá gốc.
        ''' </summary>
        ''' <param name="MSNC"></param>
        ''' <param name="DefaultValue"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function NoiSuyGiaGocNC(ByVal MSNC As String, Optional ByVal DefaultValue As Double = 0) As Double
            Try
                If AppMain.DonGia Is Nothing Then Return DefaultValue
                ' Lấy HSLuong NC.13.07 và 13.57
                Dim MSNC1 As String = "N1307"
                Dim MSNC2 As String = "N1357"
                ' Coefficients come from the two-key default property, so only the master table is
                ' read, and a missing value becomes 0. A target with no HSLuong therefore gets the
                ' line's value at 0, not DefaultValue.
                Dim HSLuong1 As Double = ToDbl(Me(MSNC1, "HSLuong"), 0)
                Dim HSLuong2 As Double = ToDbl(Me(MSNC2, "HSLuong"), 0)

                ' Lấy Giá gốc mặc định. Giá gốc này ít khi bị lỗi.
                Dim GiaGoc1 As Double
                Dim GiaGoc2 As Double
                With AppMain.DonGia
                    GiaGoc1 = .LayGiaGoc(MSNC1)
                    GiaGoc2 = .LayGiaGoc(MSNC2)
                End With

                ' Equal coefficients would divide by zero below. This also covers the case where
                ' neither reference grade has an HSLuong, since both then read as 0.
                If HSLuong1 = HSLuong2 Then Return DefaultValue

                ' Nội suy hệ số lương của GroupNC = g*(26) + m
                Dim g As Double = 26 * (GiaGoc2 - GiaGoc1) / (HSLuong2 - HSLuong1)
                ' The 26 cancels in the result, so this is plain linear interpolation through the
                ' two reference grades: price = GiaGoc1 + (HSLuongNC - HSLuong1) * (GiaGoc2 -
                ' GiaGoc1) / (HSLuong2 - HSLuong1). Example: HSLuong 2.0 at price 100 and 3.0 at
                ' price 150 give g = 1300 and m = 0, so HSLuong 2.5 returns (0 + 3250) / 26 = 125.
                Dim m As Double = 26 * GiaGoc1 - HSLuong1 * g


                ' Lấy năng suất ngày của nhân công
                Dim HSLuongNC As Double = ToDbl(Me(MSNC, "HSLuong"), 0)

                ' Trả về kết quả Giá gốc nhân công
                Return (m + HSLuongNC * g) / 26

            Catch ex As Exception
                EEr.EEr.Report(ex, "cTDVT.NoiSuyGiaGocNC")
                Return DefaultValue
            End Try

        End Function

#End Region

    End Class

End Namespace
