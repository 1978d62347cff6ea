' Holds a distance-based freight rate table together with its grade and vehicle coefficient lists,
' looks rates up by distance, and stores everything as a compressed .CVC file. The DataTable has
' one row per distance (CuLy) with six road-type columns, and NoiSuy picks a lower-step,
' upper-step or linear lookup, each of which sorts the rows by CuLy on every call. BacHang and
' PhuongTien map a name to a sp_iCell-joined text of coefficient and notes. Save joins name,
' TinhTP, the three hashes and the table with sp_iHangMuc, then UTF-8 encodes and compresses with
' the first key. Load reverses this, trying each key in turn.
Imports System
Imports System.Data
Imports System.IO
Imports System.Windows.Forms
Imports BrameNix

Namespace Zendaria.EtaData
    Friend Class cNoiSuyCuoc89
        Friend Name As String = ""
        Friend TinhTP As String = ""
        Friend Properties As New MiraLio.EtaData.StringHash("")
        ''' <summary>
        ''' Keeps the key with which Load last tried to decompress.
        ''' </summary>
        Private pass As String = ""
        Friend BacHang As New MiraLio.EtaData.StringHash("")
        Friend PhuongTien As New MiraLio.EtaData.StringHash("")
        Private _Data As DataTable
        Friend FileName As String = ""
        ''' <summary>
        ''' Candidate keys for .CVC files. Save always uses the first, and Load tries them in order,
        ''' so files written with either can be read.
        ''' </summary>
        Private pws() As String = {"<CVC_FILE_PASSWORD_1>", _
                                   "<CVC_FILE_PASSWORD_2>"}
        ''' <summary>
        ''' Leaves an empty object: both coefficient hashes empty and a table with the schema but no
        ''' rows.
        ''' </summary>
        Friend Sub New()
            Me.BacHang = New MiraLio.EtaData.StringHash("")
            Me.PhuongTien = New MiraLio.EtaData.StringHash("")
            Me.DataClear()
        End Sub
        ''' <summary>
        ''' Adds or replaces grade Name. The value is HeSo, DanhMucHang, DanhMucTuKhoa and GhiChu
        ''' joined by sp_iCell, with HeSo turned into text by VB concatenation, so a reader must
        ''' split on sp_iCell in this order.
        ''' </summary>
        Friend Sub BacHangAdd(ByVal Name As String, ByVal HeSo As Double, ByVal DanhMucHang As String, ByVal DanhMucTuKhoa As String, ByVal GhiChu As String)
            If Not Me.BacHang.ContainsKey(Name) Then
                Me.BacHang.Add(Name, HeSo & sp_iCell & DanhMucHang & sp_iCell & DanhMucTuKhoa & sp_iCell & GhiChu)
            Else
                Me.BacHang(Name) = HeSo & sp_iCell & DanhMucHang & sp_iCell & DanhMucTuKhoa & sp_iCell & GhiChu
            End If
        End Sub
        ''' <summary>
        ''' Works as add-or-replace like BacHangAdd; the stored value is HeSo and GhiChu joined by
        ''' sp_iCell.
        ''' </summary>
        Friend Sub PhuongTienAdd(ByVal Name As String, ByVal HeSo As Double, ByVal GhiChu As String)
            If Not Me.PhuongTien.ContainsKey(Name) Then
                Me.PhuongTien.Add(Name, HeSo & sp_iCell & GhiChu)
            Else
                Me.PhuongTien(Name) = HeSo & sp_iCell & GhiChu
            End If
        End Sub
        ''' <summary>
        ''' Replaces the table with an empty one. The column order must match NewRowArr, because
        ''' RowAdd passes values by position.
        ''' </summary>
        Friend Sub DataClear()
            Me._Data = New DataTable
            Me._Data.Columns.Add("State", GetType(String))
            Me._Data.Columns.Add("CuLy", GetType(Double))
            Me._Data.Columns.Add("DuongLoai1", GetType(Double))
            Me._Data.Columns.Add("DuongLoai2", GetType(Double))
            Me._Data.Columns.Add("DuongLoai3", GetType(Double))
            Me._Data.Columns.Add("DuongLoai4", GetType(Double))
            Me._Data.Columns.Add("DuongLoai5", GetType(Double))
            Me._Data.Columns.Add("DuongLoai6", GetType(Double))
            Me._Data.Columns.Add("Nhom", GetType(String))
            Me._Data.Columns.Add("RowIndex", GetType(Integer))
            Me._Data.PrimaryKey = New DataColumn() {Me._Data.Columns("RowIndex")}
        End Sub
        Private Function NewRowArr(ByVal zState As String, _
                                   ByVal zCuLy As Double, _
                                   ByVal zDuongLoai1 As Double, _
                                   ByVal zDuongLoai2 As Double, _
                                   ByVal zDuongLoai3 As Double, _
                                   ByVal zDuongLoai4 As Double, _
                                   ByVal zDuongLoai5 As Double, _
                                   ByVal zDuongLoai6 As Double, _
                                   ByVal zNhom As String, _
                                   ByVal zRowIndex As Integer) As Object()
            Return New Object() {zState, _
                                 zCuLy, _
                                 zDuongLoai1, _
                                 zDuongLoai2, _
                                 zDuongLoai3, _
                                 zDuongLoai4, _
                                 zDuongLoai5, _
                                 zDuongLoai6, _
                                 zNhom, _
                                 zRowIndex}
        End Function
        ''' <summary>
        ''' RowIndex is the primary key, so adding a row whose RowIndex is already present raises a
        ''' ConstraintException.
        ''' </summary>
        Friend Sub RowAdd(ByVal zState As String, _
                               ByVal zCuLy As Double, _
                               ByVal zDuongLoai1 As Double, _
                               ByVal zDuongLoai2 As Double, _
                               ByVal zDuongLoai3 As Double, _
                               ByVal zDuongLoai4 As Double, _
                               ByVal zDuongLoai5 As Double, _
                               ByVal zDuongLoai6 As Double, _
                               ByVal zNhom As String, _
                               ByVal zRowIndex As Integer)
            Dim tArr(9) As Object
            tArr = Me.NewRowArr(zState, zCuLy, zDuongLoai1, zDuongLoai2, zDuongLoai3, zDuongLoai4, zDuongLoai5, zDuongLoai6, zNhom, zRowIndex)
            Me._Data.Rows.Add(tArr)
        End Sub
        ''' <summary>
        ''' Lower-step lookup: returns the column value of the largest tabulated CuLy not above the
        ''' rounded distance. A distance of 0 below the first row gives 0, other distances below the
        ''' first row are raised to it, and a distance at or above the last row gives the last row.
        ''' Example with rows 1, 2, 3, 5, 10: CuLy 4 stays 4, the loop passes 1, 2 and 3, meets 5
        ''' &gt; 4 and returns the row of 3, while CuLy 12 returns the row of 10.
        ''' </summary>
        Private Function NoiSuyCanDuoi(ByVal CuLy As Double, _
                                       ByVal CotLoaiDuong As String) As Double
            If CotLoaiDuong = "" Then Return 0
            If Me._Data Is Nothing Then Return 0
            ' An empty filter with sort "CuLy" gives all rows in ascending distance, which each
            ' lookup relies on.
            Dim tRows() As DataRow = Me._Data.Select("", "CuLy")
            If tRows Is Nothing Then Return 0
            If tRows.Length = 0 Then Return 0
            Dim tCuLy As Double = Converts.ToDbl(tRows(0).Item("CuLy"), 0)
            If tCuLy > CuLy And CuLy = 0 Then
                Return 0
            End If
            If CuLy < tCuLy Then CuLy = tCuLy
            Dim xCuLy As Integer = CInt(MiraLio.EtaMath.mMath.Round(CuLy, 0))
            tCuLy = Converts.ToDbl(tRows(tRows.Length - 1).Item("CuLy"), 0)
            If xCuLy >= tCuLy Then
                Return Converts.ToDbl(tRows(tRows.Length - 1).Item(CotLoaiDuong), 0)
            End If
            For XRow As Integer = 0 To tRows.Length - 1
                tCuLy = Converts.ToDbl(tRows(XRow).Item("CuLy"), 0)
                If tCuLy = xCuLy Then
                    Return Converts.ToDbl(tRows(XRow).Item(CotLoaiDuong), 0)
                ElseIf tCuLy > xCuLy Then
                    If XRow = 0 Then
                        Return Converts.ToDbl(tRows(0).Item(CotLoaiDuong), 0)
                    Else
                        Return Converts.ToDbl(tRows(XRow - 1).Item(CotLoaiDuong), 0)
                    End If
                End If
            Next
            Return Converts.ToDbl(tRows(0).Item(CotLoaiDuong), 0)
        End Function
        ''' <summary>
        ''' Upper-step lookup: returns the value of the first row whose CuLy is at or above the
        ''' rounded distance, or the last row when the distance is beyond all the others. Distances
        ''' rounding to 0 or less give 0, and a positive distance below the first row takes the
        ''' first row. With rows 1, 2, 3, 5, 10, CuLy 4 returns the row of 5 and CuLy 12 the row of
        ''' 10.
        ''' </summary>
        Private Function NoiSuyCanTren(ByVal CuLy As Double, _
                                       ByVal CotLoaiDuong As String) As Double
            If CotLoaiDuong = "" Then Return 0
            Dim xCuLy As Integer = CInt(MiraLio.EtaMath.mMath.Round(CuLy, 0))
            If xCuLy <= 0 Then Return 0
            If Me._Data Is Nothing Then Return 0
            Dim tRows() As DataRow = Me._Data.Select("", "CuLy")
            If tRows Is Nothing Then Return 0
            If tRows.Length = 0 Then Return 0
            Dim tCuLy As Double
            ' The loop stops one short of the last row because the final Return already covers it.
            For XRow As Integer = 0 To tRows.Length - 2
                tCuLy = Converts.ToDbl(tRows(XRow).Item("CuLy"), 0)
                If tCuLy = xCuLy Then
                    Return Converts.ToDbl(tRows(XRow).Item(CotLoaiDuong), 0)
                ElseIf tCuLy > xCuLy Then
                    Return Converts.ToDbl(tRows(XRow).Item(CotLoaiDuong), 0)
                End If
            Next
            Return Converts.ToDbl(tRows(tRows.Length - 1).Item(CotLoaiDuong), 0)
        End Function
        ''' <summary>
        ''' Linear lookup without rounding: finds the two neighbouring rows that enclose CuLy and
        ''' interpolates between their column values. A distance of 0 or less gives 0. One below the
        ''' first row is raised to it and so takes the first row's value, and one beyond the last
        ''' row gets the last row's value, with no extrapolation.
        ''' </summary>
        Private Function NoiSuyTuyenTinh(ByVal CuLy As Double, _
                                         ByVal CotLoaiDuong As String) As Double
            If CotLoaiDuong = "" Then Return 0
            If CuLy <= 0 Then Return 0
            If Me._Data Is Nothing Then Return 0
            Dim tRows() As DataRow = Me._Data.Select("", "CuLy")
            If tRows Is Nothing Then Return 0
            If tRows.Length = 0 Then Return 0
            Dim CuLyMin As Double = Converts.ToDbl(tRows(0).Item("CuLy"), 0)
            If CuLy < CuLyMin Then
                CuLy = CuLyMin
            End If
            Dim CuLyBatDau As Double
            Dim CuLyKetThuc As Double
            Dim HeSoBatDau As Double
            Dim HeSoKetThuc As Double
            For XRow As Integer = 0 To tRows.Length - 2
                CuLyBatDau = Converts.ToDbl(tRows(XRow).Item("CuLy"), 0)
                CuLyKetThuc = Converts.ToDbl(tRows(XRow + 1).Item("CuLy"), 0)
                If CuLy = CuLyBatDau Then
                    Return Converts.ToDbl(tRows(XRow).Item(CotLoaiDuong), 0)
                ElseIf CuLy = CuLyKetThuc Then
                    Return Converts.ToDbl(tRows(XRow + 1).Item(CotLoaiDuong), 0)
                ElseIf CuLyBatDau < CuLy And CuLy < CuLyKetThuc Then
                    HeSoBatDau = Converts.ToDbl(tRows(XRow).Item(CotLoaiDuong), 0)
                    HeSoKetThuc = Converts.ToDbl(tRows(XRow + 1).Item(CotLoaiDuong), 0)
                    Return HeSoBatDau + (HeSoKetThuc - HeSoBatDau) * (CuLy - CuLyBatDau) / (CuLyKetThuc - CuLyBatDau)
                End If
            Next
            ' This is also the result when the table has a single row, since the loop then does
            ' not run.
            Return Converts.ToDbl(tRows(tRows.Length - 1).Item(CotLoaiDuong), 0)
        End Function
        ''' <summary>
        ''' Dispatches on PPNoiSuy, with lower step as the default. An exception is reported, and
        ''' then, as with an enum value not listed here, the function ends without a Return and
        ''' yields 0.
        ''' </summary>
        Friend Function NoiSuy(ByVal CuLy As Double, _
                               ByVal CotLoaiDuong As String, _
                               Optional ByVal PPNoiSuy As mEnums.PPNoiSuyEnum = mEnums.PPNoiSuyEnum.Can_Duoi) As Double
            Try
                Select Case PPNoiSuy
                    Case mEnums.PPNoiSuyEnum.Can_Duoi
                        Return Me.NoiSuyCanDuoi(CuLy, CotLoaiDuong)
                    Case mEnums.PPNoiSuyEnum.Can_Tren
                        Return Me.NoiSuyCanTren(CuLy, CotLoaiDuong)
                    Case mEnums.PPNoiSuyEnum.TuyenTinh
                        Return Me.NoiSuyTuyenTinh(CuLy, CotLoaiDuong)
                End Select
            Catch ex As Exception
                mEEr.Report(ex, "cNoiSuyCuoc89.NoiSuy", "", Nothing)
            End Try
        End Function
        ''' <summary>
        ''' Writes to iFileName, else FileName, else a file picked in a save dialog; cancelling the
        ''' dialog returns False. FileName is not updated with the chosen path, and any exception is
        ''' reported and gives False.
        ''' </summary>
        Friend Function Save(Optional ByVal iFileName As String = "") As Boolean
            Try
                If iFileName = "" Then iFileName = Me.FileName
                If iFileName = "" Then
                    Dim OpenDialog As New SaveFileDialog
                    OpenDialog.Filter = "Tệp cước vận chuyển (*.CVC)|*.CVC"
                    If OpenDialog.ShowDialog <> Windows.Forms.DialogResult.OK Then
                        Return False
                    Else
                        iFileName = OpenDialog.FileName
                    End If
                End If
                ' Six parts are joined in fixed order by sp_iHangMuc. Load splits on the same
                ' separator and reads them back by position, so the order here and in Load must
                ' match.
                Dim tStr As String = Me.Name & sp_iHangMuc & _
                                     Me.TinhTP & sp_iHangMuc & _
                                     Me.Properties.ToStrX & sp_iHangMuc & _
                                     Me.BacHang.ToStrX & sp_iHangMuc & _
                                     Me.PhuongTien.ToStrX & sp_iHangMuc & _
                                     RenreDex.EtaMDB.MDBFunctions.DataTable2Str(Me._Data)
                Dim tByteStr() As Byte = System.Text.Encoding.UTF8.GetBytes(tStr)
                tByteStr = Global.FenveVia.Compression.CompressFuns.CompressByte(tByteStr, Me.pws(0))
                System.IO.File.WriteAllBytes(iFileName, tByteStr)
                Return True
            Catch ex As Exception
                mEEr.Report(ex, "cNoiSuyCuoc89.Save", "", Nothing)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Reads a file written by Save, chosen the same way as in Save; a missing file or a
        ''' cancelled dialog gives False. On success it replaces every data field except FileName. A
        ''' file with fewer than six parts returns False and leaves them unchanged.
        ''' </summary>
        Friend Function Load(Optional ByVal iFileName As String = "") As Boolean
            Try
                If iFileName = "" Then iFileName = Me.FileName
                If iFileName = "" Then
                    Dim OpenDialog As New OpenFileDialog
                    OpenDialog.Filter = "Tệp cước vận chuyển (*.CVC)|*.CVC"
                    If OpenDialog.ShowDialog <> Windows.Forms.DialogResult.OK Then
                        Return False
                    Else
                        iFileName = OpenDialog.FileName
                    End If
                End If
                If Not System.IO.File.Exists(iFileName) Then Return False
                Dim tByteStr() As Byte = System.IO.File.ReadAllBytes(iFileName)
                Dim xByteStr() As Byte = Nothing
                ' Tries each key in order and stops at the first result longer than one byte,
                ' giving each attempt its own copy of the file bytes. If no key yields such a
                ' result, xByteStr keeps whatever the last attempt returned, and the checks below
                ' reject it.
                For XPass As Integer = 0 To Me.pws.Length - 1
                    Me.pass = Me.pws(XPass)
                    xByteStr = Global.FenveVia.Compression.CompressFuns.DecompressByte(tByteStr.Clone, Me.pass)
                    If xByteStr IsNot Nothing AndAlso xByteStr.Length > 1 Then
                        Exit For
                    End If
                Next
                If xByteStr Is Nothing Then
                    Return False
                End If
                tByteStr = xByteStr.Clone
                xByteStr = Nothing
                Dim xStrs As String = System.Text.Encoding.UTF8.GetString(tByteStr)
                If xStrs = "" Then Return False
                Dim xArr As String() = Split(xStrs, sp_iHangMuc)
                If xArr.Length >= 6 Then
                    Me.Name = xArr(0)
                    Me.TinhTP = xArr(1)
                    Me.Properties = New MiraLio.EtaData.StringHash(xArr(2))
                    Me.BacHang = New MiraLio.EtaData.StringHash(xArr(3))
                    Me.PhuongTien = New MiraLio.EtaData.StringHash(xArr(4))
                    ' If Str2DataTable returns Nothing, the object gets an empty table with the
                    ' standard schema.
                    Me._Data = RenreDex.EtaMDB.MDBFunctions.Str2DataTable(xArr(5))
                    If Me._Data Is Nothing Then Me.DataClear()
                    ' Only for the one hard-coded file name checked here, the vehicle entries "Kéo
                    ' mảng" and "Ngựa thồ" are added when missing and the file is saved over
                    ' itself. Once that save succeeds, later loads find both keys and skip it.
                    If iFileName.EndsWith("\BacKan_QD1682_2011.CVC") Then
                        If Not Me.PhuongTien.ContainsKey("Kéo mảng") Then
                            Me.PhuongTien.Add("Kéo mảng", "2.5" & "*L5" & sp_iCell & "Tính % theo cước loại đường.")
                        End If
                        If Not Me.PhuongTien.ContainsKey("Ngựa thồ") Then
                            Me.PhuongTien.Add("Ngựa thồ", "3.5" & "*L5" & sp_iCell & "Tính % theo cước loại đường.")
                        End If
                        Save(iFileName)
                    End If
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                mEEr.Report(ex, "cNoiSuyCuoc89.Load", "", Nothing)
                Return False
            End Try
        End Function
    End Class
End Namespace
