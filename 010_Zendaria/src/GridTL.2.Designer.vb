Partial Class GridTL
    Inherits System.Windows.Forms.UserControl


    Friend WithEvents mnus_Clear As System.Windows.Forms.ToolStripMenuItem
   
    Friend WithEvents Excel2003TabPanel1 As Excel2003TabPanel
    Friend WithEvents CMS_Grid As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnu_Cut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Copy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Paste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_RowInsert As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_RowRemove As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_TraLaiDGCT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_TraLaiDMCT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_TraLaiDMAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_TraLaiDGDMForm As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_TinhLaiDGCT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_TinhLaiDGAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_TinhLaiDGForm As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_PhanTichVua As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_VuaThuongPham As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_DungPC30 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_DungPC40 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_DanhDau_ClearAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_DanhDau_DongHienTai As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_DanhDau_LechDG As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Friend WithEvents HScrollBar2 As System.Windows.Forms.HScrollBar
    Friend WithEvents chkHienCV_Dung As System.Windows.Forms.CheckBox
    Friend WithEvents chkHienCV_ChuaTD As System.Windows.Forms.CheckBox
    Friend WithEvents chkHienCV_Sai As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienCotHS As System.Windows.Forms.CheckBox

    Public Sub New()
        RowHeaderWidth = 27
        ColumnHeaderHeight = 18
        DefaultRowHeight = 20
        LastColumnRight = 0
        StartDataRow = 0
        MeLoadOK = False
        RowHeights = New Integer() {26, 20, 20, 20, 20}
        ColWidths = New Integer() {40, 35, 85, 540, 65, 0, 0, 0, 0, 0, 0, 0, 85, 80, 0, 80, 80, 0, 0, 0, 0, 0, 0, 0}
        HeaderFont = New Font("Arial", 10.0!, FontStyle.Regular, GraphicsUnit.Point)
        TieuDeBangFont = New Font("Times New Roman", 14.25!, FontStyle.Bold, GraphicsUnit.Point)
        TenCongTrinhFont = New Font("Times New Roman", 11.0!, FontStyle.Bold, GraphicsUnit.Point)
        TenHMFont = New Font("Times New Roman", 11.0!, FontStyle.Bold, GraphicsUnit.Point)
        TieuDeCotFont = New Font("Times New Roman", 11.0!, FontStyle.Bold, GraphicsUnit.Point)
        CellFont = New Font("Times New Roman", 11.25!, FontStyle.Regular, GraphicsUnit.Point)
        TongHMFont = New Font("Times New Roman", 11.25!, FontStyle.Bold, GraphicsUnit.Point)
        DefaultGridColor = Color.Black
        HeaderBackColor = Color.FromArgb(239, 235, 222)
        HeaderGridColor = Color.FromArgb(126, 125, 104)
        HeaderActiveBackColor = Color.FromArgb(255, 192, 111)
        HeaderActiveGridColor = Color.FromArgb(0, 0, 128)
        HeaderSelectedColor = Color.FromArgb(0, 63, 144)
        SelectedCloudColor = Color.FromArgb(150, 182, 202, 234)
        ColumnTitleBackColor = Color.FromArgb(250, 250, 250)
        ColumnTitleBGBrush = New SolidBrush(ColumnTitleBackColor)
        GridPen = New Pen(DefaultGridColor)
        GridDotPen = New Pen(DefaultGridColor)
        HeaderGridPen = New Pen(HeaderGridColor)
        SheetView = New Global.Zendaria.Zendaria.cSheetView()
        ColIndex_State = 0
        ColIndex_STT = 1
        ColIndex_MSCV = 2
        ColIndex_TenCV = 3
        ColIndex_DVTinh = 4
        ColIndex_TenCK = 5
        ColIndex_SoCK = 6
        ColIndex_Dai = 7
        ColIndex_Rong = 8
        ColIndex_Cao = 9
        ColIndex_HSPhu = 10
        ColIndex_KLPhu = 11
        ColIndex_KL = 12
        ColIndex_DGVL = 13
        ColIndex_DGVLp = 14
        ColIndex_DGNC = 15
        ColIndex_DGM = 16
        ColIndex_GTVL = 17
        ColIndex_GTVLp = 18
        ColIndex_GTNC = 19
        ColIndex_GTM = 20
        ColIndex_HSVL = 21
        ColIndex_HSNC = 22
        ColIndex_HSM = 23
        ColIndex_RowIndex = 24
        ColIndex_Height = 25
        ColIndex_TenTinh = 26
        ColIndex_TenDG = 27
        ColIndex_DG_Goc = 28
        ColIndex_DG_TB = 29
        ColIndex_DG_HT = 30
        ColIndex_VTs = 31
        ColIndex_TienDo = 32
        ColIndex_DGChietTinh = 33
        ColIndex_Infos = 34
        ColIndex_Nhom = 35
        ColIndex_MoreInfo = 36
        _Data = New System.Data.DataTable()
        LastViewColumn = -1
        LastVisibleColumn = -1
        ViewDataRowCountMax = 10
        GiaGoc_Brush = CType(Brushes.Black, SolidBrush)
        GiaTB_Brush = CType(Brushes.Blue, SolidBrush)
        GiaHT_Brush = CType(Brushes.Green, SolidBrush)
        StartSelectedCell = New Global.Zendaria.Zendaria.WelroVan.Range(-1, -1, 1, 1)
        MouseDownPoint = Nothing
        MouseMode = ""
        StartRow = 5
        ViewDataRowCount = 0
        StartColumn = 0
        VScrollMap = New Hashtable()
        Lock_VScrollBar1_ValueChanged = False
        Lock_HScrollBar1_ValueChanged = False
        _IsEditing = False
        EditOnF2 = False
        FrontX = -1
        MouseDownColumn = -1
        frmFindAndReplaceLocation = New Point(-1, -1)
        CMS_Grid_Opening_Cancel = False
        InitializeComponent()
    End Sub

    Public ReadOnly Property ReportHeaderHeight() As Integer
        Get
            Return RowHeights(0) + RowHeights(1) + RowHeights(2)
        End Get
    End Property

    Public ReadOnly Property GroupHeaderHeight() As Integer
        Get
            Return RowHeights(3) + RowHeights(4)
        End Get
    End Property

    Public Property Data() As System.Data.DataTable
        Get
            Return _Data
        End Get
        Set(ByVal value As System.Data.DataTable)
            _Data = value
        End Set
    End Property

    Friend Sub DataClear()
        _Data = New System.Data.DataTable()
        _Data.Columns.Add("State", System.Type.GetType("System.String"))
        _Data.Columns.Add("STT", System.Type.GetType("System.String"))
        _Data.Columns.Add("MSCV", System.Type.GetType("System.String"))
        _Data.Columns.Add("TenCV", System.Type.GetType("System.String"))
        _Data.Columns.Add("DVTinh", System.Type.GetType("System.String"))
        _Data.Columns.Add("TenCK", System.Type.GetType("System.String"))
        _Data.Columns.Add("SoCK", System.Type.GetType("System.String"))
        _Data.Columns.Add("Dai", System.Type.GetType("System.String"))
        _Data.Columns.Add("Rong", System.Type.GetType("System.String"))
        _Data.Columns.Add("Cao", System.Type.GetType("System.String"))
        _Data.Columns.Add("HSPhu", System.Type.GetType("System.String"))
        _Data.Columns.Add("KLPhu", System.Type.GetType("System.String"))
        _Data.Columns.Add("KL", System.Type.GetType("System.String"))
        _Data.Columns.Add("DGVL", System.Type.GetType("System.String"))
        _Data.Columns.Add("DGVLp", System.Type.GetType("System.String"))
        _Data.Columns.Add("DGNC", System.Type.GetType("System.String"))
        _Data.Columns.Add("DGM", System.Type.GetType("System.String"))
        _Data.Columns.Add("GTVL", System.Type.GetType("System.String"))
        _Data.Columns.Add("GTVLp", System.Type.GetType("System.String"))
        _Data.Columns.Add("GTNC", System.Type.GetType("System.String"))
        _Data.Columns.Add("GTM", System.Type.GetType("System.String"))
        _Data.Columns.Add("HSVL", System.Type.GetType("System.String"))
        _Data.Columns.Add("HSNC", System.Type.GetType("System.String"))
        _Data.Columns.Add("HSM", System.Type.GetType("System.String"))
        _Data.Columns.Add("RowIndex", System.Type.GetType("System.Int32"))
        _Data.Columns.Add("Height", System.Type.GetType("System.Int32"))
        _Data.Columns.Add("TenTinh", System.Type.GetType("System.String"))
        _Data.Columns.Add("TenDG", System.Type.GetType("System.String"))
        _Data.Columns.Add("DG_Goc", System.Type.GetType("System.String"))
        _Data.Columns.Add("DG_TB", System.Type.GetType("System.String"))
        _Data.Columns.Add("DG_HT", System.Type.GetType("System.String"))
        _Data.Columns.Add("VTs", System.Type.GetType("System.String"))
        _Data.Columns.Add("TienDo", System.Type.GetType("System.String"))
        _Data.Columns.Add("DGChietTinh", System.Type.GetType("System.String"))
        _Data.Columns.Add("Infos", System.Type.GetType("System.String"))
        _Data.Columns.Add("Nhom", System.Type.GetType("System.String"))
        _Data.Columns.Add("MoreInfo", System.Type.GetType("System.String"))
    End Sub

    Friend ReadOnly Property RowCount() As Integer
        Get
            If _Data Is Nothing Then
                Return 0
            Else
                Return _Data.Rows.Count
            End If
        End Get
    End Property

    Private Property DataRow(ByVal RowIndex As Integer) As System.Data.DataRow
        Get
            Dim Rows() As System.Data.DataRow = _Data.Select("RowIndex=" & CStr(RowIndex))
            If Rows Is Nothing Then
                Return Nothing
            ElseIf Rows.Length = 0 Then
                Return Nothing
            Else
                Return Rows(0)
            End If
        End Get
        Set(ByVal value As System.Data.DataRow)
            Dim Rows() As System.Data.DataRow = _Data.Select("RowIndex=" & CStr(RowIndex))
            If Rows IsNot Nothing AndAlso Rows.Length <> 0 Then
                Rows(0).ItemArray = value.ItemArray
                Rows(0)("RowIndex") = RowIndex
            End If
        End Set
    End Property

    Friend ReadOnly Property LastRowIndex() As Integer
        Get
            If _Data Is Nothing Then
                Return -1
            Else
                Dim Rows() As System.Data.DataRow = _Data.Select("", "RowIndex")
                If Rows Is Nothing Then
                    Return -1
                ElseIf Rows.Length = 0 Then
                    Return -1
                Else
                    Return CInt(Rows(Rows.Length - 1)("RowIndex"))
                End If
            End If
        End Get
    End Property

    Friend Function GetPrevCVIndex(ByVal RowIndex As Integer) As Integer
        If _Data Is Nothing Then
            Return -1
        ElseIf _Data.Rows.Count = 0 Then
            Return -1
        Else
            Dim Rows() As System.Data.DataRow = _Data.Select("RowIndex<=" & CStr(RowIndex), "RowIndex")
            If Rows Is Nothing Then
                Return -1
            ElseIf Rows.Length = 0 Then
                Return -1
            Else
                Dim MSCV As String = ""
                Dim Cell As New Global.Zendaria.Zendaria.WelroVan.Range(-1, -1, 0, 0)
                Dim s As String
                For i As Integer = Rows.Length - 1 To 0 Step -1
                    MSCV = Converts.ToStr(Rows(i)("MSCV"), "")
                    Cell.FromStr(1, 1, MSCV)
                    s = Converts.ToStr(Cell.Value, "").Trim().ToUpper()
                    If s <> "" Then
                        If s = "HM" Or s = "THM" Or s = "*" Or s = "T*" Then
                            Return -1
                        End If
                        Return CInt(Rows(i)("RowIndex"))
                    End If
                Next
                Return -1
            End If
        End If
    End Function
End Class
