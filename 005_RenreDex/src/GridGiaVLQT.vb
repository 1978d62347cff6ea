' Declares the controls of a grid user control and provides its sorting preference, column-width
' and header-height helpers, plus the routine that rebuilds its backing data table. The context
' menu items, check box, radio buttons and panels are declared WithEvents, so handlers can attach
' to them with Handles clauses. The sorting preference is kept in AppMain.MyGD's properties rather
' than in the control, so it is shared through that object and is lost to the control whenever
' MyGD is Nothing. The width and height helpers read the ColWidths and RowHeights arrays.
' DataClear replaces _Data with an empty table of fixed schema keyed on RowIndex.
Imports ZenriRen
Imports MiraLio
Imports BrameNix
Imports System.Data.SqlClient
Imports VeltaRa
Imports RensaRix.TT862011

Partial Class GridGiaVLQT
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' WithEvents is what allows event handlers for these menu items to be bound with Handles
    ''' clauses; replacing one of these fields at run time moves that binding to the new object.
    ''' </summary>
    Friend WithEvents CMS_Grid As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnu_Cut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Copy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Paste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_LoadGiaTB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ResetGiaTB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_SaveGiaTB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chk_HienVLKhac As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pn_Split_CheckBar As System.Windows.Forms.Panel
    Friend WithEvents opt_NhanHeSoVaCongCuocVC As System.Windows.Forms.RadioButton
    Friend WithEvents opt_NhanHeSo As System.Windows.Forms.RadioButton
    Friend WithEvents opt_CuocVC As System.Windows.Forms.RadioButton
    Friend WithEvents opt_NhapTay As System.Windows.Forms.RadioButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_AnVLKoTinhCuoc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_LayGiaTBTuHMKhac As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_SapXep As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_SapXepTheoMSVT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_SapXepTheoTenVT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_LoadGiaFromExcel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_TuDongLayGiaTBTuCacHMTren As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_DatGiaGocBangGiaTB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_DatGiaGocBangGiaHT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_ColumnHide As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ColumnShow As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_SaveExcel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_LoadGiaFromDGE As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_TraLaiGiaGoc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pn_Comment As System.Windows.Forms.Panel
    Friend WithEvents txt_Comment As System.Windows.Forms.TextBox
    Friend WithEvents mnu_Comment As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ShowCol_MoreInfo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuGiaTBFromEtaCloud As System.Windows.Forms.ToolStripMenuItem

#Region "Properties"
    Friend Property MyParent As uVatLieuQT
    ''' <summary>
    ''' Stored under the key "SapXepTheoTenVT" in MyGD's property collection, so the value follows
    ''' MyGD rather than this control instance.
    ''' </summary>
    Friend Property SapXepTheoTenVT As Boolean
        Get
            ' With no MyGD there is nowhere to read from, so sorting by name is reported as off.
            If AppMain.MyGD Is Nothing Then Return False
            ' The default passed for a missing key is the string form of False, and ToBool falls
            ' back to False as well, so a missing or unconvertible entry both read as False.
            Return BrameNix.Converts.ToBool(AppMain.MyGD.getProperties.Item("SapXepTheoTenVT", System.Convert.ToString(False), True), False)
        End Get
        Set(ByVal value As Boolean)
            ' Setting the value while MyGD is Nothing is silently dropped, so a later read still
            ' returns False.
            If AppMain.MyGD Is Nothing Then Exit Property
            AppMain.MyGD.getProperties.Item("SapXepTheoTenVT", , True) = value
        End Set
    End Property
    ''' <summary>
    ''' Default property, so the control can be indexed directly, for example grid(5) returns
    ''' ColWidth(5).
    ''' </summary>
    Friend Default ReadOnly Property ColWidth(ByVal index As Integer) As Integer
        Get
            ' A zero width stays zero, so a hidden column is not widened by the screen adjustment;
            ' any other width, for example 80, becomes 80 plus MiraLio.cColumn.hightScreen.
            If Me.ColWidths(index) = 0 Then Return Me.ColWidths(index)
            Return Me.ColWidths(index) + MiraLio.cColumn.hightScreen
        End Get
    End Property
    Public ReadOnly Property ReportHeaderHeight As Integer
        Get
            ' The report header spans the first three rows; with heights of 20, 20 and 25 this
            ' returns 65.
            Return Me.RowHeights(0) + Me.RowHeights(1) + Me.RowHeights(2)
        End Get
    End Property

    ''' <summary>
    ''' The group header is the single row at index 3, just below the three report header rows.
    ''' </summary>
    Public ReadOnly Property GroupHeaderHeight As Integer
        Get
            Return Me.RowHeights(3)
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Builds a new table instead of clearing rows of the old one, so any rows and any references
    ''' held to the previous _Data table are no longer connected to the control.
    ''' </summary>
    Private Sub DataClear()
        _Data = New System.Data.DataTable()
        ' Every value column is a string, so prices, coefficients and freight amounts are kept as
        ' text and must be converted before any arithmetic.
        _Data.Columns.Add("State", System.Type.GetType("System.String"))
        _Data.Columns.Add("STT", System.Type.GetType("System.String"))
        _Data.Columns.Add("MSVT", System.Type.GetType("System.String"))
        _Data.Columns.Add("MSDM", System.Type.GetType("System.String"))
        _Data.Columns.Add("TenVT", System.Type.GetType("System.String"))
        _Data.Columns.Add("DVTinh", System.Type.GetType("System.String"))
        _Data.Columns.Add("GiaGoc", System.Type.GetType("System.String"))
        _Data.Columns.Add("HSGiaGoc", System.Type.GetType("System.String"))
        _Data.Columns.Add("GiaGocxHS", System.Type.GetType("System.String"))
        _Data.Columns.Add("GiaTB", System.Type.GetType("System.String"))
        _Data.Columns.Add("HSGiaTB", System.Type.GetType("System.String"))
        _Data.Columns.Add("GiaTBxHS", System.Type.GetType("System.String"))
        _Data.Columns.Add("CuocOto", System.Type.GetType("System.String"))
        _Data.Columns.Add("CuocDuongSong", System.Type.GetType("System.String"))
        _Data.Columns.Add("CuocThoSo", System.Type.GetType("System.String"))
        _Data.Columns.Add("CuocSucNguoi", System.Type.GetType("System.String"))
        _Data.Columns.Add("CuocVCNoiBo", System.Type.GetType("System.String"))
        _Data.Columns.Add("CuocTemp1", System.Type.GetType("System.String"))
        _Data.Columns.Add("CuocTemp2", System.Type.GetType("System.String"))
        _Data.Columns.Add("CuocKhac", System.Type.GetType("System.String"))
        _Data.Columns.Add("TongCuocVC", System.Type.GetType("System.String"))
        _Data.Columns.Add("GiaHT", System.Type.GetType("System.String"))
        _Data.Columns.Add("LoaiHP", System.Type.GetType("System.String"))
        _Data.Columns.Add("LVL", System.Type.GetType("System.String"))
        _Data.Columns.Add("Nhom", System.Type.GetType("System.String"))
        ' RowIndex and Height are the only Int32 columns; RowIndex is also the primary key.
        _Data.Columns.Add("RowIndex", System.Type.GetType("System.Int32"))
        _Data.Columns.Add("Height", System.Type.GetType("System.Int32"))
        _Data.Columns.Add("LastTime", System.Type.GetType("System.String"))
        _Data.Columns.Add("MoreInfo", System.Type.GetType("System.String"))
        _Data.Columns.Add("TLRowIndexes", System.Type.GetType("System.String"))
        ' As the primary key, RowIndex cannot be null, and adding a second row with the same
        ' RowIndex raises a constraint error, so each row needs a distinct RowIndex.
        _Data.PrimaryKey = New System.Data.DataColumn() {_Data.Columns("RowIndex")}
    End Sub
End Class
