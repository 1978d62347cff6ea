Imports MiraLio.WelroVan

Namespace CuocSong
    ''' <summary>
    ''' The river sheet's recalculation, row drawing, rate-table list and the lists its drop-downs offer, written
    ''' from their callers. The rates follow the river table (cBieuCuocSong) by the item's method (CachTinhMauChung
    ''' or CachTinhMauCaMau).
    ''' </summary>
    Partial Public Class cCuocSong

        ''' <summary>Brush of the row header band.</summary>
        Private HeaderGridBrush As New SolidBrush(HeaderBackColor)

        Private Function CalcRow(ByVal RowIndex As Integer) As Boolean
            Return CalcAll()
        End Function

        ''' <summary>Prices every material group of the sheet by the item's method.</summary>
        Private Function CalcAll() As Boolean
            Try
                If _Data Is Nothing Then Return False
                Dim R() As DataRow = _Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
                If R.Length = 0 Then Return False
                If CurentHM.VL_CachTinhCuocSong = DSCachTinhCuocSong(1) Then
                    CachTinhMauCaMau(R)
                Else
                    CachTinhMauChung(R)
                End If
                Return True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocSong.CalcAll", "", Nothing)
                Return False
            End Try
        End Function

        Private Sub DrawDataRow(ByRef gr As Graphics, ByVal DR As DataRow, ByRef T As Integer)
            CuocTC.mCuocTC.DrawDataRow(Me, gr, DR, T, ColIndex_TongCuoc, New Integer() {ColIndex_KLDonVi, ColIndex_HSLoaiSong, ColIndex_CuLy, ColIndex_CuLyQuyDoi, ColIndex_TongCuLy, ColIndex_GiaCuoc, ColIndex_ChiPhiKhac, ColIndex_TongCuoc})
        End Sub

        ''' <summary>
        ''' Fills the list of river tables: the files of PathData\CuocVCSong with the method's extension (.csn for
        ''' the Ca Mau method, else .cse), then selects the sheet's table (TenBangCuocSong), else the first.
        ''' </summary>
        Friend Sub RefreshDanhMucBangCuoc()
            Try
                Lock_cb_DSBangCuoc_SelectedIndexChanged = True
                cb_DSBangCuoc.Items.Clear()
                Dim Folder As String = ZentaLio.PathData & "CuocVCSong"
                If Not IO.Directory.Exists(Folder) Then IO.Directory.CreateDirectory(Folder)
                Dim sExtent As String = "*.cse"
                If CurentHM.VL_CachTinhCuocSong = DSCachTinhCuocSong(1) Then sExtent = "*.csn"
                For Each f As String In IO.Directory.GetFiles(Folder, sExtent)
                    cb_DSBangCuoc.Items.Add(IO.Path.GetFileNameWithoutExtension(f))
                Next
                Lock_cb_DSBangCuoc_SelectedIndexChanged = False
                Dim Ten As String = ""
                If _Infos IsNot Nothing Then Ten = BrameNix.Converts.ToStr(_Infos.Item("TenBangCuocSong", "", True), "")
                Dim i As Integer = cb_DSBangCuoc.Items.IndexOf(Ten)
                If i < 0 AndAlso cb_DSBangCuoc.Items.Count > 0 Then i = 0
                cb_DSBangCuoc.SelectedIndex = i
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocSong.RefreshDanhMucBangCuoc", "", Nothing)
            Finally
                Lock_cb_DSBangCuoc_SelectedIndexChanged = False
            End Try
        End Sub

        ''' <summary>The cargo classes of the loaded table.</summary>
        Friend Sub InitBacHang()
            BacHangsArr = _BangCuoc.BacHangsArr
        End Sub

        ''' <summary>The river types of the loaded table (shared with it, not copied).</summary>
        Friend Sub InitLoaiDuong()
            LoaiSongs = _BangCuoc.LoaiSongs
            LoaiSongsArr = _BangCuoc.LoaiSongsArr
        End Sub

    Private Sub ClearCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer)
        Dim DR As DataRow = DataRow(RowIndex)
        ClearCell(DR, ColumnIndex)
    End Sub

    Private Sub ClearCell(ByRef DR As DataRow, ByVal ColumnIndex As Integer)
        If DR Is Nothing Then Exit Sub
        If ColumnIndex < 0 Then Exit Sub
        Dim cValue As String
        Dim TmpRange As Range = New Range(-1, -1, 0, 0)
        Dim NhomHang As String = DR.Item("Nhom")

        Select Case NhomHang
            ' Only the Value part of the encoded STT text is emptied. Alignment and the other
            ' parts are kept.
            Case "TH"
                cValue = DR.Item("STT")
                TmpRange.FromStr(1, 1, cValue)
                TmpRange.Value = ""
                DR.Item("STT") = TmpRange.ToStrX
            Case "LU"
                ' In LU rows, columns other than ChiPhiKhac and TongCuoc are left as they are.
                If ColumnIndex = ColIndex_ChiPhiKhac Then
                    DR.Item(ColumnIndex) = ""
                ElseIf ColumnIndex = ColIndex_TongCuoc Then
                    ' This choice depends on the top row of the selection, RangeSelected.RowIndex,
                    ' not on DR. Row 4 is reset to "0%", and other rows to "0".
                    If RangeSelected.RowIndex = 4 Then
                        DR.Item(ColumnIndex) = "0%"
                    Else

                        DR.Item(ColumnIndex) = "0"
                    End If
                End If
            Case "CH"
                DR.Item(ColumnIndex) = ""

            Case Else
                DR.Item(ColumnIndex) = ""
        End Select
    End Sub

    End Class
End Namespace
