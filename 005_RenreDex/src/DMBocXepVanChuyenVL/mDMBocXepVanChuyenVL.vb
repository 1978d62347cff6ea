' Looks up handling and haulage norms for building materials from a tab-separated data file. Load
' reads the file into the shared Data array, keeping only lines that contain a tab; GetDM then
' classifies a material by its upper-cased name and unit into a row index, reads the column chosen
' by LoaiDMEnums, and scales the parsed number by a unit factor. Load must run before GetDM, or
' Data stays Nothing and every lookup yields 0. Row order in the file must follow the category
' order coded in GetDataIndex, because the row index is the category number.
Imports BrameNix
Namespace DMBocXepVanChuyenVL
Module mDMBocXepVanChuyenVL
#Region "Load Data"
    ''' <summary>
    ''' Filtered lines of the data file, written by Load and read by _GetDM; Nothing until Load
    ''' finds the file.
    ''' </summary>
    Friend Data() As String = Nothing
    Friend Function Load() As Boolean
        If IO.File.Exists(ZentaLio.PathData() & "DMBocXepVanChuyenVL.txt") = False Then
            Return False
        Else
            Data = IO.File.ReadAllLines(ZentaLio.PathData() & "DMBocXepVanChuyenVL.txt")
            ' Lines without a tab are dropped, so blank or heading lines do not shift row indexes;
            ' row N is the Nth tab-bearing line of the file.
            Data = Filter(Data, vbTab, True, CompareMethod.Text) ' Mã Hiệu bắt đầu bổ sung
            ' Reports success only with 11 or more rows, but Data keeps the shorter array even
            ' when False is returned.
            Return Data.Length > 10
        End If
    End Function
#End Region

#Region "Get Data"
    ''' <summary>
    ''' Each value picks a tab-separated column in a row: value n reads column n+1, so column 0 is
    ''' never read as a number.
    ''' </summary>
    Public Enum LoaiDMEnums As Integer
        Bốc_Xếp = 0
        Gánh_Vác_Bộ_10m_Khởi_điểm = 1
        Gánh_Vác_Bộ_10m_Tiếp_theo = 2
        Phương_Tiện_Thô_Sơ_10m_Khởi_điểm = 3
        Phương_Tiện_Thô_Sơ_10m_Tiếp_theo = 4
    End Enum

    Friend Function GetDM(ByVal LoaiDM As LoaiDMEnums, _
                         ByVal MSVT As String, _
                         ByVal TenVT As String, _
                         ByVal DVTinh As String) As Double
        Return _GetDM(LoaiDM, MSVT, TenVT, DVTinh)
    End Function

    Private Function _GetDM(ByVal LoaiDM As LoaiDMEnums, _
                         ByVal MSVT As String, _
                         ByVal TenVT As String, _
                         ByVal DVTinh As String) As Double
        Dim HeSoNhan As Double = 1
        ' GetDataIndex sets HeSoNhan ByRef to the unit factor for the matched category, staying 1
        ' when the unit needs no conversion.
        Dim DataIndex As Integer = GetDataIndex(MSVT, TenVT, DVTinh, HeSoNhan)
        If DataIndex < 0 Then
            Return 0
        End If
        Dim dRet As Double = _GetDM(LoaiDM, DataIndex)
        ' For example a cement row holding 120 with unit KG gives HeSoNhan 0.001, so the result is
        ' 120 * 0.001 = 0.12.
        Return dRet * HeSoNhan
    End Function
    Private Function _GetDM(ByVal LoaiDM As LoaiDMEnums, ByVal DataIndex As Integer) As Double
        Try
            If Data Is Nothing Then Return 0
            ' Negative indexes never reach here because the caller returns 0 for them first.
            If DataIndex >= Data.Length Then Return 0
            Dim sA() As String = Split(Data(DataIndex), vbTab)
            Select Case LoaiDM
                Case LoaiDMEnums.Bốc_Xếp
                    ' Commas become dots so a decimal written as "0,5" is converted as "0.5"; a
                    ' row too short for the column skips every Return and falls through to 0.
                    If sA.Length > 1 Then Return Converts.ToDbl(sA(1).Trim.Replace(",", "."), 0)
                Case LoaiDMEnums.Gánh_Vác_Bộ_10m_Khởi_điểm
                    If sA.Length > 2 Then Return Converts.ToDbl(sA(2).Trim.Replace(",", "."), 0)
                Case LoaiDMEnums.Gánh_Vác_Bộ_10m_Tiếp_theo
                    If sA.Length > 3 Then Return Converts.ToDbl(sA(3).Trim.Replace(",", "."), 0)
                Case LoaiDMEnums.Phương_Tiện_Thô_Sơ_10m_Khởi_điểm
                    If sA.Length > 4 Then Return Converts.ToDbl(sA(4).Trim.Replace(",", "."), 0)
                Case LoaiDMEnums.Phương_Tiện_Thô_Sơ_10m_Tiếp_theo
                    If sA.Length > 5 Then Return Converts.ToDbl(sA(5).Trim.Replace(",", "."), 0)
            End Select
            Return 0
        Catch ex As Exception
            ' Any parse or split error is reported and the lookup yields 0, the same value as a
            ' missing row.
            mEEr.Report(ex, "mDMBocXepVanChuyenVL._GetDM", "", Nothing)
            Return 0
        End Try
    End Function
    Private Function GetDataIndex(ByVal MSVT As String, _
                            ByVal TenVT As String, _
                            ByVal DVTinh As String, _
                            ByRef HeSoNhan As Double) As Integer
        Try
            ' A Nothing argument throws here; the Catch reports it and returns -1.
            MSVT = MSVT.Trim.ToUpper
            TenVT = TenVT.Trim.ToUpper
            DVTinh = DVTinh.Trim.ToUpper
            Dim DataIndex As Integer = -1
            HeSoNhan = 1

            'Cát
            DataIndex = 0
            ' Categories are tested in order and the first match wins; categories 0 to 3 match
            ' only when the unit is M3, so stone or sand in another unit falls through to later
            ' tests.
            If DVTinh = "M3" AndAlso TenVT.StartsWith("CÁT") Then
                Return DataIndex
            End If

            'Đất
            DataIndex = 1
            If DVTinh = "M3" Then
                If TenVT.StartsWith("ĐẤT SÉT") Then Return DataIndex
                If TenVT.StartsWith("ĐẤT DÍNH") Then Return DataIndex
                If TenVT.StartsWith("ĐẤT DẺO") Then Return DataIndex
            End If

            'Sỏi, đá 1x2, 2x4
            DataIndex = 2
            If DVTinh = "M3" Then
                If TenVT.StartsWith("SỎI") Then Return DataIndex
                If TenVT.StartsWith("ĐÁ DĂM") Then Return DataIndex
                If TenVT.StartsWith("ĐÁ 0,5X1") Then Return DataIndex
                If TenVT.StartsWith("ĐÁ 1X2") Then Return DataIndex
                If TenVT.StartsWith("ĐÁ 1-2") Then Return DataIndex
                If TenVT.StartsWith("ĐÁ 2X4") Then Return DataIndex
                If TenVT.StartsWith("ĐÁ 2-4") Then Return DataIndex
                If TenVT.StartsWith("ĐÁ 4X6") Then Return DataIndex
                If TenVT.StartsWith("ĐÁ 6X8") Then Return DataIndex
            End If

            'Đá hộc, ba, chẻ, xanh
            DataIndex = 3
            If DVTinh = "M3" Then
                If TenVT.StartsWith("ĐÁ HỘC") Then Return DataIndex
                If TenVT.StartsWith("ĐÁ BA") Then Return DataIndex
                If TenVT.StartsWith("ĐÁ CHẺ") Then Return DataIndex
                If TenVT.StartsWith("ĐÁ XANH") Then Return DataIndex
            End If

            'Bột
            DataIndex = 4
            If TenVT.StartsWith("BỘT") Then
                ' Per-kg quantities are scaled by 0.001 so the row value, read per thousand kg,
                ' applies per kg; any other unit keeps factor 1.
                If DVTinh = "KG" Then HeSoNhan = 0.001
                Return DataIndex
            End If

            'Gạch, viên
            DataIndex = 5
            ' A brick name must contain all three fragments SI, LI and T to land here; otherwise
            ' it moves on to the other brick tests.
            If TenVT.StartsWith("GẠCH") AndAlso (TenVT.Contains("SI") And TenVT.Contains("LI") And TenVT.Contains("T")) Then
                If DVTinh = "V" Then HeSoNhan = 0.001
                If DVTinh = "VIÊN" Then HeSoNhan = 0.001
                If DVTinh = "VIEN" Then HeSoNhan = 0.001
                Return DataIndex
            End If

            'Gạch chỉ, gạch thẻ
            DataIndex = 6
            If TenVT.StartsWith("GẠCH CHỈ") Or TenVT.StartsWith("GẠCH THẺ") Then
                If DVTinh = "V" Then HeSoNhan = 0.001
                If DVTinh = "VIÊN" Then HeSoNhan = 0.001
                If DVTinh = "VIEN" Then HeSoNhan = 0.001
                Return DataIndex
            End If

            'Gạch đất nung
            DataIndex = 7
            If TenVT.StartsWith("GẠCH") AndAlso (TenVT.Contains("ĐẤT NUNG") Or TenVT.Contains("RỖNG")) Then
                If DVTinh = "V" Then HeSoNhan = 0.001
                If DVTinh = "VIÊN" Then HeSoNhan = 0.001
                If DVTinh = "VIEN" Then HeSoNhan = 0.001
                Return DataIndex
            End If

            'Gạch BT hoặc Gạch bê tông
            DataIndex = 8
            If TenVT.StartsWith("GẠCH BT") Or TenVT.StartsWith("GẠCH BÊ TÔNG") Then
                If DVTinh = "V" Then HeSoNhan = 0.001
                If DVTinh = "VIÊN" Then HeSoNhan = 0.001
                If DVTinh = "VIEN" Then HeSoNhan = 0.001
                Return DataIndex
            End If

            'Gạch ốp, lát
            DataIndex = 9
            ' Earlier brick tests take precedence, so a name like "GẠCH MEN LÁT" returns 9 here
            ' and never reaches the GẠCH MEN test below.
            If TenVT.StartsWith("GẠCH") Then
                If TenVT.Contains(" ỐP") Then Return DataIndex
                If TenVT.Contains("LÁT") Then Return DataIndex
            End If

            'Gạch men
            DataIndex = 10
            If TenVT.StartsWith("GẠCH MEN") Then
                Return DataIndex
            End If

            'Đá mỹ nghệ, đá ốp lát
            DataIndex = 11
            ' The trailing space keeps names merely starting with "ĐÁ" out; stone in a non-M3 unit
            ' is matched here only when the name also mentions ỐP or LÁT.
            If TenVT.StartsWith("ĐÁ ") Then
                If TenVT.Contains(" ỐP") Then Return DataIndex
                If TenVT.Contains("LÁT") Then Return DataIndex
            End If

            'Ngói
            DataIndex = 12
            If TenVT.StartsWith("NGÓI") Then
                If DVTinh = "V" Then HeSoNhan = 0.001
                If DVTinh = "VIÊN" Then HeSoNhan = 0.001
                If DVTinh = "VIEN" Then HeSoNhan = 0.001
                Return DataIndex
            End If

            'Vôi
            DataIndex = 13
            If TenVT.StartsWith("VÔI") Then
                If DVTinh = "KG" Then HeSoNhan = 0.001
                Return DataIndex
            End If

            'Tấm lợp
            DataIndex = 14
            If TenVT.StartsWith("TẤM") And TenVT.Contains("LỢP") Then
                ' M2 scales by 0.01 and 10M2 by 0.1, so the row value is treated as per 100 m2.
                If DVTinh = "M2" Then HeSoNhan = 0.01
                If DVTinh = "10M2" Then HeSoNhan = 0.1
                Return DataIndex
            End If

            'Xi măng
            DataIndex = 15
            If TenVT.StartsWith("XI MĂNG") Or TenVT.StartsWith("XIMANG") Then
                If DVTinh = "KG" Then HeSoNhan = 0.001
                Return DataIndex
            End If

            'Sắt, thép
            DataIndex = 16
            If TenVT.StartsWith("SẮT") Or TenVT.StartsWith("THÉP") Or TenVT.StartsWith("ỐNG THÉP") Or TenVT.StartsWith("THÉP ỐNG") Or TenVT.StartsWith("DÂY THÉP") Then
                If DVTinh = "KG" Then HeSoNhan = 0.001
                Return DataIndex
            End If

            'Gỗ
            DataIndex = 17
            If TenVT.StartsWith("GỖ ") Then
                Return DataIndex
            End If

            'Tre cây, cọc tre
            DataIndex = 18
            If TenVT.StartsWith("TRE CÂY") Then
                Return DataIndex
            ElseIf TenVT.StartsWith("CỌC TRE") Then
                Return DataIndex
            End If

            'Kính các loại
            DataIndex = 19
            If TenVT.StartsWith("KÍNH") Then
                Return DataIndex
            End If

            'Bê Tông đúc sẵn
            DataIndex = 20
            ' Contains rather than StartsWith, so precast concrete is found wherever the marker
            ' appears in the name.
            If TenVT.Contains("BTĐS") Or TenVT.Contains("ĐÚC SẴN") Or _
            TenVT.Contains("BÊ TÔNG ĐS") Or TenVT.Contains("BÊ TÔNG DS") Then
                Return DataIndex
            End If

            'Bê tông tươi
            DataIndex = 21

            'Các loại khác chưa xét tới
            DataIndex = 22

            DataIndex = 23

            ' An unmatched name returns -1, which _GetDM turns into a norm of 0.
            Return -1
        Catch ex As Exception
            mEEr.Report(ex, "mDMBocXepVanChuyenVL.GetDataIndex", "", Nothing)
            Return -1
        End Try
    End Function
#End Region

End Module
End Namespace
