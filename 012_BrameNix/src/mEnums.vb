''' <summary>
''' Holds the fixed Vietnamese labels for building categories, text lookups that turn project-group
''' and building-grade enum values into display labels, and the enumerations used elsewhere in the
''' program. Each lookup returns "" for any value outside its cases. All enumerations use implicit
''' numbering from 0, so inserting or reordering members shifts the numeric value of every later
''' member.
''' </summary>
Public Module mEnums
  ' Loai cong trinh
  Public Dan_Dung As String = "Công trình dân dụng"
  Public Cong_Nghiep As String = "Công trình công nghiệp"
  Public Giao_Thong As String = "Công trình giao thông"
  Public Thuy_Loi As String = "Công trình thủy lợi"
  Public HaTangKyThuat As String = "Công trình hạ tầng kỹ thuật"
  Public NongNghiep_PTNongThon As String = "Công trình NN & PTNT"

  Public Function NhomDuAnText(ByVal NhomDuAn As NhomDuAnEnum) As String
    Select Case NhomDuAn
      Case Is = NhomDuAnEnum.Nhom_I
        Return "Nhóm 1"
      Case Is = NhomDuAnEnum.Nhom_II
        Return "Nhóm 2"
      Case Is = NhomDuAnEnum.Nhom_III
        Return "Nhóm 3"
      Case Is = NhomDuAnEnum.Nhom_IV
        Return "Nhóm 4"
      Case Is = NhomDuAnEnum.Nhom_V
        Return "Nhóm 5"
    End Select
    ' Reached only when the value matches no case, for example an integer cast to the enum that
    ' lies outside its range.
    Return ""
  End Function
  Public Function CapCongTrinhText(ByVal CapCT As CapCongTrinhEnum) As String
    Select Case CapCT
      Case Is = CapCongTrinhEnum.Cap1
        Return "Cấp I"
      Case Is = CapCongTrinhEnum.Cap2
        Return "Cấp II"
      Case Is = CapCongTrinhEnum.Cap3
        Return "Cấp III"
      Case Is = CapCongTrinhEnum.Cap4
        Return "Cấp IV"
      Case Is = CapCongTrinhEnum.CapDB
        Return "Cấp đặc biệt"
    End Select
    Return ""
  End Function
  Public Function LoaiThietKeText(ByVal LoaiTHietKe As String) As String
    ' Tests run in declaration order, so when the text matches more than one member, the earliest
    ' member wins. When nothing matches, the result is "".
    If LoaiTHietKe.Contains(LoaiThietKeEnum.TK_1Buoc) Then
      Return "1 bước"
    ElseIf LoaiTHietKe.Contains(LoaiThietKeEnum.TK_2Buoc) Then
      Return "2 bước"
    ElseIf LoaiTHietKe.Contains(LoaiThietKeEnum.TK_3Buoc) Then
      Return "3 bước"
    End If
    Return ""
  End Function
  Public Function getS08() As String
    ' Takes the second character of the application directory path and returns the character three
    ' codes below it. For a path like C:\App, that second character is the colon.
    Return Chr(Asc(My.Application.Info.DirectoryPath(1)) - 3)
  End Function
#Region "Enum"
  ''' <summary>
  ''' FindMatchEnum and CompareEnum overlap in meaning, but they are separate types, so their values
  ''' cannot be mixed without a cast.
  ''' </summary>
  Public Enum FindMatchEnum
    Equals
    BeginWith
    Containts
    EndWith
  End Enum

  Public Enum CapCongTrinhEnum
    Cap1
    Cap2
    Cap3
    Cap4
    CapDB
  End Enum

  Public Enum NhomDuAnEnum
    Nhom_I
    Nhom_II
    Nhom_III
    Nhom_IV
    Nhom_V
  End Enum
  Public Enum LoaiThietKeEnum
    TK_1Buoc
    TK_2Buoc
    TK_3Buoc
  End Enum
  ''' <summary>
  ''' All has the value 4 here, while VLp comes after it with the value 5.
  ''' </summary>
  Public Enum LoaiHPEnum
    VL
    NC
    M
    NL
    All
    VLp
  End Enum
  ''' <summary>
  ''' In this enum, All is last with the value 4.
  ''' </summary>
  Public Enum LoaiDGEnum
    DGVL
    DGVLp
    DGNC
    DGM
    All
  End Enum
  Public Enum DirectionEnum
    Left
    Right
    Up
    Down
    Auto
  End Enum
  Public Enum HDirectionEnum
    All
    Left
    Right
  End Enum
  Public Enum VDirectionEnum
    All
    Up
    Down
  End Enum
  Public Enum CompareEnum
    Equals
    StartsWith
    Contains
    EndsWith
    NotEquals
    NotStartsWith
    NotContains
    NotEndsWith
  End Enum

  Public Enum DockingModeEnum
    AutoHide
    Fix
  End Enum

  Public Enum LVLEnum
    All
    VLChinh
    VLPhu
  End Enum

  Public Enum NhomVuaEnum
    All
    XayTrat
    BeTong
  End Enum
  Public Enum PCVuaEnum
    PC30
    PC40
    Complex
    TheoMacDinh ' the norm's own mortar, left as it is (cTLData.TraLaiDM)
  End Enum
  Public Enum DVTinhTienEnum
    Dong
    Nghin_Dong
    Trieu_Dong
    Ty_Dong
  End Enum
  Public Enum MauExcelExportEnum
    Eta
    G8
    Acitt
    QuyetToan
    Delta
  End Enum
  Public Enum GiaEnum
    GiaGoc
    GiaTB
    GiaTBxHS
    GiaHT
    CLGiaHT_GiaGoc
    CLGiaHT_GiaTB
    CLGiaTB_GiaGoc
  End Enum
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
  Public Enum CachTinhGiaNCEnum
    NhapTay
    TinhTrucTiep
    NhanHeSo
  End Enum
  Public Enum CachTinhGiaVLEnum
    NhapTay
    CongCuocVC
    NhanHeSo
    NhanHeSoVaCongCuocVC
  End Enum
  Public Enum CachTinhGiaMayEnum
    NhapTay
    TinhTrucTiepTuNguyenGia
    TinhTheoBuGia
    NhanHeSo
    NhanHeSoVaBuGia
  End Enum
  Public Enum GridEnum
    TienLuong
    pnDM_VL
    pnDM_NC
    pnDM_May
    GiaVL
    THVL
    CuocVC
    GiaNC
    THNC
    TinhGiaNC
    GiaM
    THM
    TinhGiaM
    THKPHM
    ChietTinh
    DGDT
    PTVT
  End Enum
  ''' <summary>
  ''' Can_Duoi is 0, Can_Tren is 1 and TuyenTinh is 2.
  ''' </summary>
  Public Enum PPNoiSuyEnum
    Can_Duoi
    Can_Tren
    TuyenTinh
  End Enum
#End Region

End Module
