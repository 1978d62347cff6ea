Namespace Enums
    ''' <summary>
    ''' Members of a VB module are promoted to its namespace, so callers can write Enums.GridEnum or
    ''' call NhomDuAnText without naming mEnums.
    ''' </summary>
    Public Module mEnums
        ''' <summary>
        ''' Explicit values 0 to 3 fix each member's integer, so a stored or cast number keeps
        ''' meaning the same member even if the members are reordered.
        ''' </summary>
        Public Enum MyWorksheetName
            CoverName = 0
            ChiTiet = 1
            Anh_Chiet_Tinh = 2
            Anh_Bang_Gia = 3
        End Enum
        ''' <summary>
        ''' Auto (4) follows the four fixed directions, so a DirectionEnum variable left at its
        ''' default of 0 means Left, not Auto.
        ''' </summary>
        Public Enum DirectionEnum
            Left = 0
            Right = 1
            Up = 2
            Down = 3
            Auto = 4
        End Enum
        ''' <summary>
        ''' All is 0 here and in VDirectionEnum, so an unassigned variable of either type means All.
        ''' </summary>
        Public Enum HDirectionEnum
            All = 0
            Left = 1
            Right = 2
        End Enum
        Public Enum VDirectionEnum
            All = 0
            Up = 1
            Down = 2
        End Enum
        Public Enum DockingModeEnum
            AutoHide = 0
            Fix = 1
        End Enum
        Public Enum CapCongTrinhEnum
            Cap1 = 0
            Cap2 = 1
            Cap3 = 2
            Cap4 = 3
            CapDB = 4
        End Enum
        Public Enum NhomDuAnEnum
            Nhom_I = 0
            Nhom_II = 1
            Nhom_III = 2
            Nhom_IV = 3
            Nhom_V = 4
        End Enum
        Public Enum LoaiCongTrinhEnum
            Dan_Dung = 0
            Cong_Nghiep = 1
            Giao_Thong = 2
            Thuy_Loi = 3
            HaTangKyThuat = 4
        End Enum
        ''' <summary>
        ''' All is the last value (4) here and in LoaiHPEnum, so an unassigned variable means the
        ''' first kind, DGVL or VL, not All.
        ''' </summary>
        Public Enum LoaiDGEnum
            DGVL = 0
            DGVLp = 1
            DGNC = 2
            DGM = 3
            All = 4
        End Enum
        Public Enum LoaiHPEnum
            VL = 0
            NC = 1
            M = 2
            NL = 3
            All = 4
        End Enum
        ''' <summary>
        ''' Unlike LoaiDGEnum, All is 0 here, which makes it the default.
        ''' </summary>
        Public Enum LVLEnum
            All = 0
            VLChinh = 1
            VLPhu = 2
        End Enum
        ''' <summary>
        ''' With no explicit values, members are numbered 0 to 7 in declared order, so inserting or
        ''' reordering one shifts every later number and changes what any stored integer means.
        ''' </summary>
        Public Enum PhuCapNCEnum
            xPCKhuVuc
            xPCLuuDong
            xPCTrachNhiem
            xPCDocHai
            yLuongPhu
            yPCKhoanTT
            yPCKoOnDinhSX
            yPCThuHut
        End Enum
        Public Enum PCVuaEnum
            PC30 = 0
            PC40 = 1
            Complex = 2
        End Enum
        ''' <summary>
        ''' NhapTay is 0 in this enum and the next two, which makes it their default, but the other
        ''' numbers differ: NhanHeSo is 2 here and in CachTinhGiaNCEnum but 3 in CachTinhGiaMayEnum,
        ''' so a value must not be cast from one of these types to another.
        ''' </summary>
        Public Enum CachTinhGiaVLEnum
            NhapTay = 0
            CongCuocVC = 1
            NhanHeSo = 2
            NhanHeSoVaCongCuocVC = 3
        End Enum
        Public Enum CachTinhGiaNCEnum
            NhapTay = 0
            TinhTrucTiep = 1
            NhanHeSo = 2
        End Enum
        Public Enum CachTinhGiaMayEnum
            NhapTay = 0
            TinhTrucTiepTuNguyenGia = 1
            TinhTheoBuGia = 2
            NhanHeSo = 3
            NhanHeSoVaBuGia = 4
        End Enum
        Public Enum GiaEnum
            GiaGoc = 0
            GiaTB = 1
            GiaHT = 2
        End Enum
        Public Enum DVTinhTienEnum
            Dong = 0
            Nghin_Dong = 1
            Trieu_Dong = 2
            Ty_Dong = 3
        End Enum
        Public Enum FindMatchEnum
            Equals = 0
            BeginWith = 1
            Containts = 2
            EndWith = 3
        End Enum
        Public Enum PPNoiSuyEnum
            Can_Duoi = 0
            Can_Tren = 1
            TuyenTinh = 2
        End Enum
        Public Enum LoaiThietKeEnum
            TK_1Buoc = 0
            TK_2Buoc = 1
            TK_3Buoc = 2
        End Enum
        ''' <summary>
        ''' Values run from 0 to 16 with no gaps.
        ''' </summary>
        Public Enum GridEnum
            TienLuong = 0
            pnDM_VL = 1
            pnDM_NC = 2
            pnDM_May = 3
            GiaVL = 4
            THVL = 5
            CuocVC = 6
            GiaNC = 7
            THNC = 8
            TinhGiaNC = 9
            GiaM = 10
            THM = 11
            TinhGiaM = 12
            THKPHM = 13
            ChietTinh = 14
            DGDT = 15
            PTVT = 16
        End Enum

        ''' <summary>
        ''' Each Case returns at once. Any value outside the five members, such as CType(7,
        ''' NhomDuAnEnum), which VB permits, falls through to the empty string. For example,
        ''' Nhom_III (2) gives "Nhóm 3", because the number is the value plus one.
        ''' </summary>
        Friend Function NhomDuAnText(ByVal NhomDuAn As NhomDuAnEnum) As String
            Select Case NhomDuAn
                Case NhomDuAnEnum.Nhom_I : Return "Nhóm 1"
                Case NhomDuAnEnum.Nhom_II : Return "Nhóm 2"
                Case NhomDuAnEnum.Nhom_III : Return "Nhóm 3"
                Case NhomDuAnEnum.Nhom_IV : Return "Nhóm 4"
                Case NhomDuAnEnum.Nhom_V : Return "Nhóm 5"
            End Select
            Return ""
        End Function
        ''' <summary>
        ''' Follows the same pattern: each of the five members maps to its own label, and any other
        ''' value returns the empty string.
        ''' </summary>
        Friend Function LoaiCongTrinhText(ByVal LoaiCT As LoaiCongTrinhEnum) As String
            Select Case LoaiCT
                Case LoaiCongTrinhEnum.Dan_Dung : Return "Công trình dân dụng"
                Case LoaiCongTrinhEnum.Cong_Nghiep : Return "Công trình công nghiệp"
                Case LoaiCongTrinhEnum.Giao_Thong : Return "Công trình giao thông"
                Case LoaiCongTrinhEnum.Thuy_Loi : Return "Công trình thủy lợi"
                Case LoaiCongTrinhEnum.HaTangKyThuat : Return "Công trình hạ tầng kỹ thuật"
            End Select
            Return ""
        End Function
        Friend Function CapCongTrinhText(ByVal CapCT As CapCongTrinhEnum) As String
            Select Case CapCT
                Case CapCongTrinhEnum.Cap1 : Return "Cấp I"
                Case CapCongTrinhEnum.Cap2 : Return "Cấp II"
                Case CapCongTrinhEnum.Cap3 : Return "Cấp III"
                Case CapCongTrinhEnum.Cap4 : Return "Cấp IV"
                Case CapCongTrinhEnum.CapDB : Return "Cấp đặc biệt"
            End Select
            Return ""
        End Function
        ''' <summary>
        ''' TK_2Buoc (1) returns "2 bước" because the step count is the value plus one, and unlisted
        ''' values return the empty string.
        ''' </summary>
        Friend Function LoaiThietKeText(ByVal LoaiTHietKe As LoaiThietKeEnum) As String
            Select Case LoaiTHietKe
                Case LoaiThietKeEnum.TK_1Buoc : Return "1 bước"
                Case LoaiThietKeEnum.TK_2Buoc : Return "2 bước"
                Case LoaiThietKeEnum.TK_3Buoc : Return "3 bước"
            End Select
            Return ""
        End Function
    End Module

End Namespace
