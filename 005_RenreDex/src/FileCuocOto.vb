' Defines the abstract contract for a spreadsheet-driven freight sheet. The first four column
' indices are fixed public fields, and a derived class must supply every other column position as
' a read-only property. The event handlers and setup routines that act on a SpreadsheetGear
' WorkbookView are left abstract. The lookup state declared here (group names, transport types,
' unit-price and road-type tables, and a change flag) is created empty, and nothing in this class
' writes to it, so only derived classes fill it.
Imports SpreadsheetGear

Public MustInherit Class FileCuocOto

    ''' <summary>
    ''' Zero-based column indices, as SpreadsheetGear's Cells(row, column) uses them. They are plain
    ''' mutable fields, so any caller can shift them, unlike the read-only indices below.
    ''' </summary>
    Public Col_STT As Integer = 0
    Public Col_MSVT As Integer = 1
    Public Col_TenVT As Integer = 2
    Public Col_DVTinh As Integer = 3


    ''' <summary>
    ''' Each abstract column property is read-only, so users of the class can read these positions
    ''' but never reassign them.
    ''' </summary>
    Public MustOverride ReadOnly Property Col_KLDonVi As Integer
    Public MustOverride ReadOnly Property Col_QuyDoi As Integer
    Public MustOverride ReadOnly Property Col_NguonMua As Integer
    Public MustOverride ReadOnly Property Col_NhomHang As Integer
    Public MustOverride ReadOnly Property Col_HSBacHang As Integer
    Public MustOverride ReadOnly Property Col_PhuongTien As Integer
    Public MustOverride ReadOnly Property Col_TongCuLyTraCuoc As Integer
    Public MustOverride ReadOnly Property Col_CuLyTraCuoc As Integer

    Public MustOverride ReadOnly Property Col_VC1_CuLy As Integer
    Public MustOverride ReadOnly Property Col_VC1_CuLy1 As Integer
    Public MustOverride ReadOnly Property Col_VC1_CuLy2 As Integer
    Public MustOverride ReadOnly Property Col_VC1_CuLy3 As Integer

    Public MustOverride ReadOnly Property Col_VC1_LoaiDuong As Integer

    Public MustOverride ReadOnly Property Col_HSPhuongTien As Integer

    Public MustOverride ReadOnly Property Col_VC1_DonGiaCuoc As Integer
    Public MustOverride ReadOnly Property Col_VC1_ThanhTienCuoc As Integer

    Public MustOverride ReadOnly Property Col_VC2_CuLyTraCuoc As Integer
    Public MustOverride ReadOnly Property Col_VC2_CuLy As Integer
    Public MustOverride ReadOnly Property Col_VC2_LoaiDuong As Integer

    Public MustOverride ReadOnly Property Col_DinhMucCaMay As Integer
    Public MustOverride ReadOnly Property Col_DinhMucCaMay1 As Integer
    Public MustOverride ReadOnly Property Col_DinhMucCaMay2 As Integer
    Public MustOverride ReadOnly Property Col_DinhMucCaMay3 As Integer

    Public MustOverride ReadOnly Property Col_DonGiaCaMay As Integer

    Public MustOverride ReadOnly Property Col_GiaCuoc As Integer

    Public MustOverride ReadOnly Property Col_GiaCuoc1 As Integer
    Public MustOverride ReadOnly Property Col_GiaCuoc2 As Integer
    Public MustOverride ReadOnly Property Col_GiaCuoc3 As Integer

    Public MustOverride ReadOnly Property Col_BocXepLenDM As Integer
    Public MustOverride ReadOnly Property Col_BocXepLenTT As Integer

    Public MustOverride ReadOnly Property Col_BocXepXuongDM As Integer
    Public MustOverride ReadOnly Property Col_BocXepXuongTT As Integer

    Public MustOverride ReadOnly Property Col_CuocThem As Integer

    Public MustOverride ReadOnly Property Col_ThanhTienCoThue As Integer
    Public MustOverride ReadOnly Property Col_HeSoDieuChinh As Integer

    Public MustOverride ReadOnly Property Col_ThanhTienDieuChinhCoThue As Integer
    Public MustOverride ReadOnly Property Col_ThanhTienSauThue As Integer

    ''' <summary>
    ''' Both the getter and the setter are abstract, so the derived class decides the backing
    ''' storage and any reset logic.
    ''' </summary>
    Public MustOverride Property isCellEndEdit() As Boolean

    ''' <summary>
    ''' These collections are created empty with the instance; derived classes add to them, and
    ''' nothing here replaces them.
    ''' </summary>
    Public NhomHang As New List(Of String)
    Public LoaiHinhVanChuyens As New List(Of LoaiHinhVanChuyen)
    ''' <summary>
    ''' An untyped Hashtable: keys and values are Object, so lookups need casts, and a missing key
    ''' returns Nothing rather than throwing.
    ''' </summary>
    Public DonGiaVanChuyen As New Hashtable
    ''' <summary>
    ''' Defaults to False; no code in this class sets or reads it.
    ''' </summary>
    Public isDonGiaChanged As Boolean
    ' Các hàm tạo cước ô tô
    Public MustOverride Sub RangeChanged(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal e As SpreadsheetGear.Windows.Forms.RangeChangedEventArgs)
    Public MustOverride Sub CellEndEdit(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal e As SpreadsheetGear.Windows.Forms.CellEndEditEventArgs)
    Public MustOverride Sub AfferAddRow(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal rowIndex As Integer)
    Public MustOverride Sub FillData(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
    Public MustOverride Sub GetCurData(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
    Public MustOverride Sub InitNhomHang(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
    Public MustOverride Sub InitLoaiDuong(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
    Public MustOverride Sub InitDonGiaVanChuyen(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
    Public MustOverride Sub InitLoaiHinhVanChuyen(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
    Public MustOverride Sub readDonGiaVanChuyen(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView)
    Public MustOverride Sub CopyCungDuong(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal SelectedRowIndex As Integer, ByVal key As String)
    Public MustOverride Sub CopyCungDuongHM(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, hmIndex As Integer)
    Public MustOverride Sub DeleteRow(ByVal WBV As SpreadsheetGear.Windows.Forms.WorkbookView, ByVal SelectedRowIndex As Integer)
    Public MustOverride Sub BindMenuItem(ByVal menuItem As ToolStripMenuItem)
    Public MustOverride Sub HiddenCol(ByVal address As String)
    Public MustOverride Sub ShowCol(ByVal address As String)
    ''' <summary>
    ''' Declared after the abstract members, but it is ordinary shared state like the tables above,
    ''' and it is also an untyped Hashtable.
    ''' </summary>
    Public LoaiDuong2s As New Hashtable


End Class
