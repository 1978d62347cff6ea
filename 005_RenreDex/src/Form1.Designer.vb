Partial Class Form1
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.mnu_File = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_NewCT = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_Open = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_OpenOther = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_OpenOther_G8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_OpenOther_Escon = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_OpenOther_Delta = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_OpenOther_GXD = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_OpenOther_ACITT = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_OpenOther_ADTPro = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_OpenOther_Other = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_RecentProject = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Recent1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Recent2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Recent3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Recent4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Recent5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Recent6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Recent7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Recent8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Recent9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Recent10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_OpenExcel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_OpenExcelToCurTienLuong = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_Import = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ImportHM = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_Save = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_SaveAs = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_SaveSheetToFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Save2Cloud = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_Backup = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator23 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_OpenCurrentFolder = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_Export2Excel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Export = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Export2Word = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Export2PDF = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_Print = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_Exit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_HienThi = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ShowHideProjectTree = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ShowHideDMW = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ShowHideToolBar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ShowToolBar_Standard = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ShowToolBar_DonGia = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ShowHideFormulaBar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ShowHideStatusBar = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ShowFullScreen = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_CongTrinh = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_TinhDuToanTheoPPTrucTiep = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator29 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator25 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_TuDongCapNhatGiaTB_VL = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_TuDongCapNhatGiaTB_NC = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_TuDongCapNhatGiaTB_M = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator28 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_CPTB_FromTienLuong = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_GiuLaiGiaNCGocKhiChuyenNhomNC = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_HangMuc = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_PhanTichAll_HangMuc = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparatorZ = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_TienLuong = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTL_AutoSTT = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTL_SapThuTuLaiTuDauNhom = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ToMauDienGiaiKL = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_GhiChuDMSuaDoi = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ShowTenDG = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator20 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTL_TaoNhomTheoDauMucCV = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_AutoFixMSCVs = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_XoaCacDongTLTrong = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator26 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_VLVanChuyenLenCao = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_XoaToanBoDMCongTac = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator27 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_CoPhanTichVLKhac = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_CoPhanTichMayKhac = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_SoanThao = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Undo = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Redo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_Cut = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Copy = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Paste = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ClearSelection = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.Mnu_ChenDong = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ChenNhieuDong = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_XoaDong = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_FormatCells = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_LienKet = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_DuLieu = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_TaiDonGia = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_TDVT = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_DefaultValues = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_CongCu = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ThamTra = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_TienDo = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_MayTinhBieuThuc = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_ChiPhiChuyenQuanChuyenMay = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_TinhHSDieuChinhCPMayTC = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_BanTongKePhanPhoiTru = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_LinkGiaVTFronTHVT = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAddQT862011 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator24 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_Settings = New System.Windows.Forms.ToolStripMenuItem()
        Me.ĐấuThầuOnlineToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_DownCVToCurTienLuong = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_upDonGia = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_TroGiup = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Teamviewer = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_HelpStart = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_HelpVideo = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEtaYoutube = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp_OtherVideos = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ReportBug = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_HelpSamples = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator17 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_HelpOnline = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ForumEta = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_WhatNew = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator16 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_RegisterProduct = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_DKDungThu30Ngay = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ThongTinBanQuyen = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_AboutRenreDex = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_UpdateData = New System.Windows.Forms.ToolStripMenuItem()
        Me.TimerStartUp = New System.Windows.Forms.Timer(Me.components)
        Me.pn_Main = New System.Windows.Forms.Panel()
        Me.UMainContents1 = New RenreDex.uMainContents()
        Me.UDockBarBottom1 = New RenreDex.uDockBarBottom()
        Me.UDockBarRight1 = New RenreDex.uDockBarRight()
        Me.ULeftPanel1 = New RenreDex.uLeftPanel()
        Me.UDockBar1 = New RenreDex.uDockBar()
        Me.TimerRealTimeTick = New System.Windows.Forms.Timer(Me.components)
        Me.TimerReGetRealTime = New System.Windows.Forms.Timer(Me.components)
        Me.TimerAutoSave = New System.Windows.Forms.Timer(Me.components)
        Me.Timer_MsgBox = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.chk_TinhTheoTT012015 = New System.Windows.Forms.CheckBox()
        Me.UToolBar1 = New RenreDex.uToolBar()
        Me.UBottomPanel1 = New RenreDex.uBottomPanel()
        Me.UHasNewVersionNote1 = New RenreDex.uHasNewVersionNote()
        Me.MenuStrip1.SuspendLayout()
        Me.pn_Main.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.BackColor = System.Drawing.Color.Transparent
        Me.MenuStrip1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MenuStrip1.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_File, Me.mnu_HienThi, Me.mnu_CongTrinh, Me.mnu_HangMuc, Me.mnu_SoanThao, Me.mnu_DuLieu, Me.mnu_CongCu, Me.ĐấuThầuOnlineToolStripMenuItem, Me.mnu_TroGiup})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1332, 28)
        Me.MenuStrip1.TabIndex = 3
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'mnu_File
        '
        Me.mnu_File.BackColor = System.Drawing.Color.Transparent
        Me.mnu_File.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_NewCT, Me.ToolStripSeparator3, Me.mnu_Open, Me.mnu_OpenOther, Me.mnu_RecentProject, Me.mnu_OpenExcel, Me.mnu_OpenExcelToCurTienLuong, Me.ToolStripSeparator4, Me.mnu_Import, Me.ToolStripSeparator1, Me.mnu_Save, Me.mnu_SaveAs, Me.mnu_SaveSheetToFile, Me.mnu_Save2Cloud, Me.ToolStripSeparator6, Me.mnu_Backup, Me.ToolStripSeparator23, Me.mnu_OpenCurrentFolder, Me.ToolStripSeparator12, Me.mnu_Export2Excel, Me.mnu_Export, Me.ToolStripSeparator5, Me.mnu_Print, Me.ToolStripSeparator2, Me.mnu_Exit})
        Me.mnu_File.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.mnu_File.Name = "mnu_File"
        Me.mnu_File.Size = New System.Drawing.Size(40, 21)
        Me.mnu_File.Text = "&File"
        '
        'mnu_NewCT
        '
        Me.mnu_NewCT.Image = My.Resources.Resources.NewProject
        Me.mnu_NewCT.Name = "mnu_NewCT"
        Me.mnu_NewCT.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.mnu_NewCT.Size = New System.Drawing.Size(314, 26)
        Me.mnu_NewCT.Text = "Tạo công trình mới"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(311, 6)
        '
        'mnu_Open
        '
        Me.mnu_Open.Image = My.Resources.Resources.Open2
        Me.mnu_Open.Name = "mnu_Open"
        Me.mnu_Open.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.mnu_Open.Size = New System.Drawing.Size(314, 26)
        Me.mnu_Open.Text = "Mở công trình cũ"
        '
        'mnu_OpenOther
        '
        Me.mnu_OpenOther.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_OpenOther_G8, Me.mnu_OpenOther_Escon, Me.mnu_OpenOther_Delta, Me.mnu_OpenOther_GXD, Me.mnu_OpenOther_ACITT, Me.mnu_OpenOther_ADTPro, Me.mnu_OpenOther_Other})
        Me.mnu_OpenOther.Name = "mnu_OpenOther"
        Me.mnu_OpenOther.Size = New System.Drawing.Size(314, 26)
        Me.mnu_OpenOther.Text = "Mở công trình của PM dự toán khác"
        '
        'mnu_OpenOther_G8
        '
        Me.mnu_OpenOther_G8.Image = CType(resources.GetObject("mnu_OpenOther_G8.Image"), System.Drawing.Image)
        Me.mnu_OpenOther_G8.Name = "mnu_OpenOther_G8"
        Me.mnu_OpenOther_G8.Size = New System.Drawing.Size(199, 26)
        Me.mnu_OpenOther_G8.Text = "Dự toán G8"
        '
        'mnu_OpenOther_Escon
        '
        Me.mnu_OpenOther_Escon.Image = CType(resources.GetObject("mnu_OpenOther_Escon.Image"), System.Drawing.Image)
        Me.mnu_OpenOther_Escon.ImageTransparentColor = System.Drawing.Color.Red
        Me.mnu_OpenOther_Escon.Name = "mnu_OpenOther_Escon"
        Me.mnu_OpenOther_Escon.Size = New System.Drawing.Size(199, 26)
        Me.mnu_OpenOther_Escon.Text = "Dự toán Escon"
        '
        'mnu_OpenOther_Delta
        '
        Me.mnu_OpenOther_Delta.Image = CType(resources.GetObject("mnu_OpenOther_Delta.Image"), System.Drawing.Image)
        Me.mnu_OpenOther_Delta.ImageTransparentColor = System.Drawing.Color.Red
        Me.mnu_OpenOther_Delta.Name = "mnu_OpenOther_Delta"
        Me.mnu_OpenOther_Delta.Size = New System.Drawing.Size(199, 26)
        Me.mnu_OpenOther_Delta.Text = "Dự toán Delta"
        '
        'mnu_OpenOther_GXD
        '
        Me.mnu_OpenOther_GXD.Image = CType(resources.GetObject("mnu_OpenOther_GXD.Image"), System.Drawing.Image)
        Me.mnu_OpenOther_GXD.ImageTransparentColor = System.Drawing.Color.Red
        Me.mnu_OpenOther_GXD.Name = "mnu_OpenOther_GXD"
        Me.mnu_OpenOther_GXD.Size = New System.Drawing.Size(199, 26)
        Me.mnu_OpenOther_GXD.Text = "Dự toán GXD"
        '
        'mnu_OpenOther_ACITT
        '
        Me.mnu_OpenOther_ACITT.Image = CType(resources.GetObject("mnu_OpenOther_ACITT.Image"), System.Drawing.Image)
        Me.mnu_OpenOther_ACITT.Name = "mnu_OpenOther_ACITT"
        Me.mnu_OpenOther_ACITT.Size = New System.Drawing.Size(199, 26)
        Me.mnu_OpenOther_ACITT.Text = "Dự toán Acitt"
        '
        'mnu_OpenOther_ADTPro
        '
        Me.mnu_OpenOther_ADTPro.Name = "mnu_OpenOther_ADTPro"
        Me.mnu_OpenOther_ADTPro.Size = New System.Drawing.Size(199, 26)
        Me.mnu_OpenOther_ADTPro.Text = "Dự toán ADTPro"
        '
        'mnu_OpenOther_Other
        '
        Me.mnu_OpenOther_Other.Name = "mnu_OpenOther_Other"
        Me.mnu_OpenOther_Other.Size = New System.Drawing.Size(199, 26)
        Me.mnu_OpenOther_Other.Text = "Các dự toán khác"
        '
        'mnu_RecentProject
        '
        Me.mnu_RecentProject.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_Recent1, Me.mnu_Recent2, Me.mnu_Recent3, Me.mnu_Recent4, Me.mnu_Recent5, Me.mnu_Recent6, Me.mnu_Recent7, Me.mnu_Recent8, Me.mnu_Recent9, Me.mnu_Recent10})
        Me.mnu_RecentProject.Name = "mnu_RecentProject"
        Me.mnu_RecentProject.Size = New System.Drawing.Size(314, 26)
        Me.mnu_RecentProject.Text = "Các công trình gần đây"
        Me.mnu_RecentProject.Visible = False
        '
        'mnu_Recent1
        '
        Me.mnu_Recent1.Name = "mnu_Recent1"
        Me.mnu_Recent1.Size = New System.Drawing.Size(175, 26)
        Me.mnu_Recent1.Text = "Công trình 1"
        Me.mnu_Recent1.ToolTipText = "Công trình 1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Đường dẫn: C:\Renredex\CongTrinh1.dte" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Dung lượng" & _
    ":13 KB" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Lần sửa cuối: 23h42  24/09/2011"
        '
        'mnu_Recent2
        '
        Me.mnu_Recent2.Name = "mnu_Recent2"
        Me.mnu_Recent2.Size = New System.Drawing.Size(175, 26)
        Me.mnu_Recent2.Text = "Công trình 2"
        Me.mnu_Recent2.ToolTipText = "Công trình 2" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Đường dẫn: C:\Renredex\CongTrinh2.dte" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Dung lượng" & _
    ":13 KB" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Lần sửa cuối: 23h42  24/09/2011" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'mnu_Recent3
        '
        Me.mnu_Recent3.Name = "mnu_Recent3"
        Me.mnu_Recent3.Size = New System.Drawing.Size(175, 26)
        Me.mnu_Recent3.Text = "Công trình 3"
        Me.mnu_Recent3.ToolTipText = "Công trình 1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Đường dẫn: C:\Renredex\CongTrinh1.dte" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Dung lượng" & _
    ":13 KB" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Lần sửa cuối: 23h42  24/09/2011" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'mnu_Recent4
        '
        Me.mnu_Recent4.Name = "mnu_Recent4"
        Me.mnu_Recent4.Size = New System.Drawing.Size(175, 26)
        Me.mnu_Recent4.Text = "Công trình 4"
        Me.mnu_Recent4.ToolTipText = "Công trình 1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Đường dẫn: C:\Renredex\CongTrinh1.dte" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Dung lượng" & _
    ":13 KB" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Lần sửa cuối: 23h42  24/09/2011" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'mnu_Recent5
        '
        Me.mnu_Recent5.Name = "mnu_Recent5"
        Me.mnu_Recent5.Size = New System.Drawing.Size(175, 26)
        Me.mnu_Recent5.Text = "Công trình 5"
        Me.mnu_Recent5.ToolTipText = "Công trình 1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Đường dẫn: C:\Renredex\CongTrinh1.dte" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Dung lượng" & _
    ":13 KB" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Lần sửa cuối: 23h42  24/09/2011" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'mnu_Recent6
        '
        Me.mnu_Recent6.Name = "mnu_Recent6"
        Me.mnu_Recent6.Size = New System.Drawing.Size(175, 26)
        Me.mnu_Recent6.Text = "Công trình 6"
        Me.mnu_Recent6.ToolTipText = "Công trình 1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Đường dẫn: C:\Renredex\CongTrinh1.dte" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Dung lượng" & _
    ":13 KB" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Lần sửa cuối: 23h42  24/09/2011" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'mnu_Recent7
        '
        Me.mnu_Recent7.Name = "mnu_Recent7"
        Me.mnu_Recent7.Size = New System.Drawing.Size(175, 26)
        Me.mnu_Recent7.Text = "Công trình 7"
        Me.mnu_Recent7.ToolTipText = "Công trình 1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Đường dẫn: C:\Renredex\CongTrinh1.dte" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Dung lượng" & _
    ":13 KB" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Lần sửa cuối: 23h42  24/09/2011" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'mnu_Recent8
        '
        Me.mnu_Recent8.Name = "mnu_Recent8"
        Me.mnu_Recent8.Size = New System.Drawing.Size(175, 26)
        Me.mnu_Recent8.Text = "Công trình 8"
        Me.mnu_Recent8.ToolTipText = "Công trình 1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Đường dẫn: C:\Renredex\CongTrinh1.dte" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Dung lượng" & _
    ":13 KB" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Lần sửa cuối: 23h42  24/09/2011" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'mnu_Recent9
        '
        Me.mnu_Recent9.Name = "mnu_Recent9"
        Me.mnu_Recent9.Size = New System.Drawing.Size(175, 26)
        Me.mnu_Recent9.Text = "Công trình 9"
        Me.mnu_Recent9.ToolTipText = "Công trình 1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Đường dẫn: C:\Renredex\CongTrinh1.dte" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Dung lượng" & _
    ":13 KB" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Lần sửa cuối: 23h42  24/09/2011" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'mnu_Recent10
        '
        Me.mnu_Recent10.Name = "mnu_Recent10"
        Me.mnu_Recent10.Size = New System.Drawing.Size(175, 26)
        Me.mnu_Recent10.Text = "Công trình 10"
        Me.mnu_Recent10.ToolTipText = "Công trình 1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Đường dẫn: C:\Renredex\CongTrinh1.dte" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Dung lượng" & _
    ":13 KB" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Lần sửa cuối: 23h42  24/09/2011" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'mnu_OpenExcel
        '
        Me.mnu_OpenExcel.Image = My.Resources.Resources.icon_excel
        Me.mnu_OpenExcel.Name = "mnu_OpenExcel"
        Me.mnu_OpenExcel.Size = New System.Drawing.Size(314, 26)
        Me.mnu_OpenExcel.Text = "Mở công trình từ Excel"
        '
        'mnu_OpenExcelToCurTienLuong
        '
        Me.mnu_OpenExcelToCurTienLuong.Image = My.Resources.Resources.icon_excel
        Me.mnu_OpenExcelToCurTienLuong.Name = "mnu_OpenExcelToCurTienLuong"
        Me.mnu_OpenExcelToCurTienLuong.Size = New System.Drawing.Size(314, 26)
        Me.mnu_OpenExcelToCurTienLuong.Text = "Lấy Excel vào Tiên lượng hiện tại"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(311, 6)
        Me.ToolStripSeparator4.Visible = False
        '
        'mnu_Import
        '
        Me.mnu_Import.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_ImportHM})
        Me.mnu_Import.Name = "mnu_Import"
        Me.mnu_Import.Size = New System.Drawing.Size(314, 26)
        Me.mnu_Import.Text = "Import"
        Me.mnu_Import.Visible = False
        '
        'mnu_ImportHM
        '
        Me.mnu_ImportHM.Name = "mnu_ImportHM"
        Me.mnu_ImportHM.Size = New System.Drawing.Size(153, 26)
        Me.mnu_ImportHM.Text = "Hạng mục"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(311, 6)
        '
        'mnu_Save
        '
        Me.mnu_Save.Image = My.Resources.Resources.Save
        Me.mnu_Save.Name = "mnu_Save"
        Me.mnu_Save.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.mnu_Save.Size = New System.Drawing.Size(314, 26)
        Me.mnu_Save.Text = "Save"
        '
        'mnu_SaveAs
        '
        Me.mnu_SaveAs.Name = "mnu_SaveAs"
        Me.mnu_SaveAs.Size = New System.Drawing.Size(314, 26)
        Me.mnu_SaveAs.Text = "Save As ..."
        '
        'mnu_SaveSheetToFile
        '
        Me.mnu_SaveSheetToFile.Name = "mnu_SaveSheetToFile"
        Me.mnu_SaveSheetToFile.Size = New System.Drawing.Size(314, 26)
        Me.mnu_SaveSheetToFile.Text = "Xuất sheet hiện tại ra file ..."
        Me.mnu_SaveSheetToFile.Visible = False
        '
        'mnu_Save2Cloud
        '
        Me.mnu_Save2Cloud.Image = CType(resources.GetObject("mnu_Save2Cloud.Image"), System.Drawing.Image)
        Me.mnu_Save2Cloud.Name = "mnu_Save2Cloud"
        Me.mnu_Save2Cloud.Size = New System.Drawing.Size(314, 26)
        Me.mnu_Save2Cloud.Text = "Lưu công trình vào đám mây"
        Me.mnu_Save2Cloud.Visible = False
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(311, 6)
        Me.ToolStripSeparator6.Visible = False
        '
        'mnu_Backup
        '
        Me.mnu_Backup.Image = CType(resources.GetObject("mnu_Backup.Image"), System.Drawing.Image)
        Me.mnu_Backup.Name = "mnu_Backup"
        Me.mnu_Backup.Size = New System.Drawing.Size(314, 26)
        Me.mnu_Backup.Text = "Backup công trình"
        '
        'ToolStripSeparator23
        '
        Me.ToolStripSeparator23.Name = "ToolStripSeparator23"
        Me.ToolStripSeparator23.Size = New System.Drawing.Size(311, 6)
        '
        'mnu_OpenCurrentFolder
        '
        Me.mnu_OpenCurrentFolder.Name = "mnu_OpenCurrentFolder"
        Me.mnu_OpenCurrentFolder.Size = New System.Drawing.Size(314, 26)
        Me.mnu_OpenCurrentFolder.Text = "Mở thư mục chứa công trình hiện tại"
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Size = New System.Drawing.Size(311, 6)
        '
        'mnu_Export2Excel
        '
        Me.mnu_Export2Excel.Image = My.Resources.Resources.icon_excel
        Me.mnu_Export2Excel.Name = "mnu_Export2Excel"
        Me.mnu_Export2Excel.Size = New System.Drawing.Size(314, 26)
        Me.mnu_Export2Excel.Text = "Lưu công trình ra file Excel"
        '
        'mnu_Export
        '
        Me.mnu_Export.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_Export2Word, Me.mnu_Export2PDF})
        Me.mnu_Export.Name = "mnu_Export"
        Me.mnu_Export.Size = New System.Drawing.Size(314, 26)
        Me.mnu_Export.Text = "Export"
        Me.mnu_Export.Visible = False
        '
        'mnu_Export2Word
        '
        Me.mnu_Export2Word.Image = CType(resources.GetObject("mnu_Export2Word.Image"), System.Drawing.Image)
        Me.mnu_Export2Word.Name = "mnu_Export2Word"
        Me.mnu_Export2Word.Size = New System.Drawing.Size(188, 26)
        Me.mnu_Export2Word.Text = "Lưu ra file Word"
        '
        'mnu_Export2PDF
        '
        Me.mnu_Export2PDF.Image = CType(resources.GetObject("mnu_Export2PDF.Image"), System.Drawing.Image)
        Me.mnu_Export2PDF.Name = "mnu_Export2PDF"
        Me.mnu_Export2PDF.Size = New System.Drawing.Size(188, 26)
        Me.mnu_Export2PDF.Text = "Lưu ra file PDF"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(311, 6)
        '
        'mnu_Print
        '
        Me.mnu_Print.Image = My.Resources.Resources.printButton
        Me.mnu_Print.Name = "mnu_Print"
        Me.mnu_Print.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.mnu_Print.Size = New System.Drawing.Size(314, 26)
        Me.mnu_Print.Text = "In"
        Me.mnu_Print.Visible = False
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(311, 6)
        '
        'mnu_Exit
        '
        Me.mnu_Exit.Name = "mnu_Exit"
        Me.mnu_Exit.Size = New System.Drawing.Size(314, 26)
        Me.mnu_Exit.Text = "Thoát"
        '
        'mnu_HienThi
        '
        Me.mnu_HienThi.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_ShowHideProjectTree, Me.mnu_ShowHideDMW, Me.mnu_ShowHideToolBar, Me.mnu_ShowHideFormulaBar, Me.mnu_ShowHideStatusBar, Me.mnu_ShowFullScreen})
        Me.mnu_HienThi.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.mnu_HienThi.Name = "mnu_HienThi"
        Me.mnu_HienThi.Size = New System.Drawing.Size(67, 21)
        Me.mnu_HienThi.Text = "Hiển &thị"
        '
        'mnu_ShowHideProjectTree
        '
        Me.mnu_ShowHideProjectTree.Checked = True
        Me.mnu_ShowHideProjectTree.CheckOnClick = True
        Me.mnu_ShowHideProjectTree.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnu_ShowHideProjectTree.Name = "mnu_ShowHideProjectTree"
        Me.mnu_ShowHideProjectTree.Size = New System.Drawing.Size(246, 26)
        Me.mnu_ShowHideProjectTree.Text = "Hiển thị cây công trình"
        '
        'mnu_ShowHideDMW
        '
        Me.mnu_ShowHideDMW.Checked = True
        Me.mnu_ShowHideDMW.CheckOnClick = True
        Me.mnu_ShowHideDMW.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnu_ShowHideDMW.Name = "mnu_ShowHideDMW"
        Me.mnu_ShowHideDMW.ShortcutKeys = System.Windows.Forms.Keys.F3
        Me.mnu_ShowHideDMW.Size = New System.Drawing.Size(246, 26)
        Me.mnu_ShowHideDMW.Text = "Hiện cửa sổ định mức"
        '
        'mnu_ShowHideToolBar
        '
        Me.mnu_ShowHideToolBar.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_ShowToolBar_Standard, Me.mnu_ShowToolBar_DonGia})
        Me.mnu_ShowHideToolBar.Name = "mnu_ShowHideToolBar"
        Me.mnu_ShowHideToolBar.Size = New System.Drawing.Size(246, 26)
        Me.mnu_ShowHideToolBar.Text = "Hiện thanh công cụ"
        '
        'mnu_ShowToolBar_Standard
        '
        Me.mnu_ShowToolBar_Standard.Checked = True
        Me.mnu_ShowToolBar_Standard.CheckOnClick = True
        Me.mnu_ShowToolBar_Standard.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnu_ShowToolBar_Standard.Name = "mnu_ShowToolBar_Standard"
        Me.mnu_ShowToolBar_Standard.Size = New System.Drawing.Size(225, 26)
        Me.mnu_ShowToolBar_Standard.Text = "Thanh công cụ chuẩn"
        '
        'mnu_ShowToolBar_DonGia
        '
        Me.mnu_ShowToolBar_DonGia.Checked = True
        Me.mnu_ShowToolBar_DonGia.CheckOnClick = True
        Me.mnu_ShowToolBar_DonGia.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnu_ShowToolBar_DonGia.Name = "mnu_ShowToolBar_DonGia"
        Me.mnu_ShowToolBar_DonGia.Size = New System.Drawing.Size(225, 26)
        Me.mnu_ShowToolBar_DonGia.Text = "Thanh đơn giá"
        '
        'mnu_ShowHideFormulaBar
        '
        Me.mnu_ShowHideFormulaBar.Checked = True
        Me.mnu_ShowHideFormulaBar.CheckOnClick = True
        Me.mnu_ShowHideFormulaBar.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnu_ShowHideFormulaBar.Name = "mnu_ShowHideFormulaBar"
        Me.mnu_ShowHideFormulaBar.Size = New System.Drawing.Size(246, 26)
        Me.mnu_ShowHideFormulaBar.Text = "Hiện thanh công thức"
        '
        'mnu_ShowHideStatusBar
        '
        Me.mnu_ShowHideStatusBar.Checked = True
        Me.mnu_ShowHideStatusBar.CheckOnClick = True
        Me.mnu_ShowHideStatusBar.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnu_ShowHideStatusBar.Name = "mnu_ShowHideStatusBar"
        Me.mnu_ShowHideStatusBar.Size = New System.Drawing.Size(246, 26)
        Me.mnu_ShowHideStatusBar.Text = "Hiển thị StatusBar"
        '
        'mnu_ShowFullScreen
        '
        Me.mnu_ShowFullScreen.CheckOnClick = True
        Me.mnu_ShowFullScreen.Name = "mnu_ShowFullScreen"
        Me.mnu_ShowFullScreen.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F11), System.Windows.Forms.Keys)
        Me.mnu_ShowFullScreen.Size = New System.Drawing.Size(246, 26)
        Me.mnu_ShowFullScreen.Text = "Đầy màn hình"
        '
        'mnu_CongTrinh
        '
        Me.mnu_CongTrinh.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_TinhDuToanTheoPPTrucTiep, Me.ToolStripSeparator29, Me.ToolStripSeparator25, Me.mnu_TuDongCapNhatGiaTB_VL, Me.mnu_TuDongCapNhatGiaTB_NC, Me.mnu_TuDongCapNhatGiaTB_M, Me.ToolStripSeparator28, Me.mnu_CPTB_FromTienLuong, Me.mnu_GiuLaiGiaNCGocKhiChuyenNhomNC})
        Me.mnu_CongTrinh.Name = "mnu_CongTrinh"
        Me.mnu_CongTrinh.Size = New System.Drawing.Size(87, 21)
        Me.mnu_CongTrinh.Text = "&Công trình"
        '
        'mnu_TinhDuToanTheoPPTrucTiep
        '
        Me.mnu_TinhDuToanTheoPPTrucTiep.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.mnu_TinhDuToanTheoPPTrucTiep.CheckOnClick = True
        Me.mnu_TinhDuToanTheoPPTrucTiep.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnu_TinhDuToanTheoPPTrucTiep.ForeColor = System.Drawing.Color.Blue
        Me.mnu_TinhDuToanTheoPPTrucTiep.Image = My.Resources.Resources._16px_unchecked
        Me.mnu_TinhDuToanTheoPPTrucTiep.Name = "mnu_TinhDuToanTheoPPTrucTiep"
        Me.mnu_TinhDuToanTheoPPTrucTiep.Size = New System.Drawing.Size(472, 26)
        Me.mnu_TinhDuToanTheoPPTrucTiep.Text = "Tính dự toán theo phương pháp trực tiếp"
        Me.mnu_TinhDuToanTheoPPTrucTiep.Visible = False
        '
        'ToolStripSeparator29
        '
        Me.ToolStripSeparator29.Name = "ToolStripSeparator29"
        Me.ToolStripSeparator29.Size = New System.Drawing.Size(469, 6)
        '
        'ToolStripSeparator25
        '
        Me.ToolStripSeparator25.Name = "ToolStripSeparator25"
        Me.ToolStripSeparator25.Size = New System.Drawing.Size(469, 6)
        '
        'mnu_TuDongCapNhatGiaTB_VL
        '
        Me.mnu_TuDongCapNhatGiaTB_VL.CheckOnClick = True
        Me.mnu_TuDongCapNhatGiaTB_VL.Name = "mnu_TuDongCapNhatGiaTB_VL"
        Me.mnu_TuDongCapNhatGiaTB_VL.Size = New System.Drawing.Size(472, 26)
        Me.mnu_TuDongCapNhatGiaTB_VL.Text = "Tự động cập nhật giá TB vật liệu từ HM trước cho HM sau."
        '
        'mnu_TuDongCapNhatGiaTB_NC
        '
        Me.mnu_TuDongCapNhatGiaTB_NC.CheckOnClick = True
        Me.mnu_TuDongCapNhatGiaTB_NC.Name = "mnu_TuDongCapNhatGiaTB_NC"
        Me.mnu_TuDongCapNhatGiaTB_NC.Size = New System.Drawing.Size(472, 26)
        Me.mnu_TuDongCapNhatGiaTB_NC.Text = "Tự động cập nhật giá TB nhân công từ HM trước cho HM sau."
        '
        'mnu_TuDongCapNhatGiaTB_M
        '
        Me.mnu_TuDongCapNhatGiaTB_M.CheckOnClick = True
        Me.mnu_TuDongCapNhatGiaTB_M.Name = "mnu_TuDongCapNhatGiaTB_M"
        Me.mnu_TuDongCapNhatGiaTB_M.Size = New System.Drawing.Size(472, 26)
        Me.mnu_TuDongCapNhatGiaTB_M.Text = "Tự động cập nhật giá TB ca máy từ HM trước cho HM sau."
        '
        'ToolStripSeparator28
        '
        Me.ToolStripSeparator28.Name = "ToolStripSeparator28"
        Me.ToolStripSeparator28.Size = New System.Drawing.Size(469, 6)
        '
        'mnu_CPTB_FromTienLuong
        '
        Me.mnu_CPTB_FromTienLuong.CheckOnClick = True
        Me.mnu_CPTB_FromTienLuong.Name = "mnu_CPTB_FromTienLuong"
        Me.mnu_CPTB_FromTienLuong.Size = New System.Drawing.Size(472, 26)
        Me.mnu_CPTB_FromTienLuong.Text = "Tự động lấy thiết bị từ Tiên lượng sang Bảng Tổng hợp thiết bị"
        '
        'mnu_GiuLaiGiaNCGocKhiChuyenNhomNC
        '
        Me.mnu_GiuLaiGiaNCGocKhiChuyenNhomNC.CheckOnClick = True
        Me.mnu_GiuLaiGiaNCGocKhiChuyenNhomNC.Name = "mnu_GiuLaiGiaNCGocKhiChuyenNhomNC"
        Me.mnu_GiuLaiGiaNCGocKhiChuyenNhomNC.Size = New System.Drawing.Size(472, 26)
        Me.mnu_GiuLaiGiaNCGocKhiChuyenNhomNC.Text = "Giữ lại giá NC gốc khi chuyển nhóm nhân công"
        '
        'mnu_HangMuc
        '
        Me.mnu_HangMuc.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_PhanTichAll_HangMuc, Me.ToolStripSeparatorZ, Me.mnu_TienLuong, Me.ToolStripSeparator26, Me.mnu_VLVanChuyenLenCao, Me.mnu_XoaToanBoDMCongTac, Me.ToolStripSeparator27, Me.mnu_CoPhanTichVLKhac, Me.mnu_CoPhanTichMayKhac})
        Me.mnu_HangMuc.Name = "mnu_HangMuc"
        Me.mnu_HangMuc.Size = New System.Drawing.Size(85, 21)
        Me.mnu_HangMuc.Text = "&Hạng mục"
        '
        'mnu_PhanTichAll_HangMuc
        '
        Me.mnu_PhanTichAll_HangMuc.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnu_PhanTichAll_HangMuc.ForeColor = System.Drawing.Color.Red
        Me.mnu_PhanTichAll_HangMuc.Image = My.Resources.Resources.play_blue
        Me.mnu_PhanTichAll_HangMuc.Name = "mnu_PhanTichAll_HangMuc"
        Me.mnu_PhanTichAll_HangMuc.Size = New System.Drawing.Size(383, 26)
        Me.mnu_PhanTichAll_HangMuc.Text = "Phân tích toàn bộ hạng mục"
        '
        'ToolStripSeparatorZ
        '
        Me.ToolStripSeparatorZ.Name = "ToolStripSeparatorZ"
        Me.ToolStripSeparatorZ.Size = New System.Drawing.Size(380, 6)
        '
        'mnu_TienLuong
        '
        Me.mnu_TienLuong.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTL_AutoSTT, Me.mnuTL_SapThuTuLaiTuDauNhom, Me.mnu_ToMauDienGiaiKL, Me.mnu_GhiChuDMSuaDoi, Me.mnu_ShowTenDG, Me.ToolStripSeparator20, Me.mnuTL_TaoNhomTheoDauMucCV, Me.mnu_AutoFixMSCVs, Me.mnu_XoaCacDongTLTrong})
        Me.mnu_TienLuong.Name = "mnu_TienLuong"
        Me.mnu_TienLuong.Size = New System.Drawing.Size(383, 26)
        Me.mnu_TienLuong.Text = "Tiên lượng..."
        '
        'mnuTL_AutoSTT
        '
        Me.mnuTL_AutoSTT.Checked = True
        Me.mnuTL_AutoSTT.CheckOnClick = True
        Me.mnuTL_AutoSTT.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnuTL_AutoSTT.Name = "mnuTL_AutoSTT"
        Me.mnuTL_AutoSTT.Size = New System.Drawing.Size(362, 26)
        Me.mnuTL_AutoSTT.Text = "Tự động sắp thứ tự công việc"
        '
        'mnuTL_SapThuTuLaiTuDauNhom
        '
        Me.mnuTL_SapThuTuLaiTuDauNhom.CheckOnClick = True
        Me.mnuTL_SapThuTuLaiTuDauNhom.Name = "mnuTL_SapThuTuLaiTuDauNhom"
        Me.mnuTL_SapThuTuLaiTuDauNhom.Size = New System.Drawing.Size(362, 26)
        Me.mnuTL_SapThuTuLaiTuDauNhom.Text = "Sắp thứ tự lại từ đầu nhóm"
        '
        'mnu_ToMauDienGiaiKL
        '
        Me.mnu_ToMauDienGiaiKL.Checked = True
        Me.mnu_ToMauDienGiaiKL.CheckOnClick = True
        Me.mnu_ToMauDienGiaiKL.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnu_ToMauDienGiaiKL.Name = "mnu_ToMauDienGiaiKL"
        Me.mnu_ToMauDienGiaiKL.Size = New System.Drawing.Size(362, 26)
        Me.mnu_ToMauDienGiaiKL.Text = "Tô màu diễn giải khối lượng"
        '
        'mnu_GhiChuDMSuaDoi
        '
        Me.mnu_GhiChuDMSuaDoi.CheckOnClick = True
        Me.mnu_GhiChuDMSuaDoi.Name = "mnu_GhiChuDMSuaDoi"
        Me.mnu_GhiChuDMSuaDoi.Size = New System.Drawing.Size(362, 26)
        Me.mnu_GhiChuDMSuaDoi.Text = "Hiển thị ghi chú định mức sửa đổi"
        '
        'mnu_ShowTenDG
        '
        Me.mnu_ShowTenDG.Checked = True
        Me.mnu_ShowTenDG.CheckOnClick = True
        Me.mnu_ShowTenDG.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnu_ShowTenDG.Name = "mnu_ShowTenDG"
        Me.mnu_ShowTenDG.Size = New System.Drawing.Size(362, 26)
        Me.mnu_ShowTenDG.Text = "Hiển thị tên đơn giá"
        '
        'ToolStripSeparator20
        '
        Me.ToolStripSeparator20.Name = "ToolStripSeparator20"
        Me.ToolStripSeparator20.Size = New System.Drawing.Size(359, 6)
        '
        'mnuTL_TaoNhomTheoDauMucCV
        '
        Me.mnuTL_TaoNhomTheoDauMucCV.Image = CType(resources.GetObject("mnuTL_TaoNhomTheoDauMucCV.Image"), System.Drawing.Image)
        Me.mnuTL_TaoNhomTheoDauMucCV.Name = "mnuTL_TaoNhomTheoDauMucCV"
        Me.mnuTL_TaoNhomTheoDauMucCV.Size = New System.Drawing.Size(362, 26)
        Me.mnuTL_TaoNhomTheoDauMucCV.Text = "Tạo nhóm theo đầu mục mã hiệu công việc."
        '
        'mnu_AutoFixMSCVs
        '
        Me.mnu_AutoFixMSCVs.Name = "mnu_AutoFixMSCVs"
        Me.mnu_AutoFixMSCVs.Size = New System.Drawing.Size(362, 26)
        Me.mnu_AutoFixMSCVs.Text = "Tự động chuẩn hóa lại các MSCV đang chọn"
        Me.mnu_AutoFixMSCVs.ToolTipText = "Tự động sửa chữa các MSCV chưa đúng. VD: MSCV thiếu dấu chấm, có dấu cách, ..."
        '
        'mnu_XoaCacDongTLTrong
        '
        Me.mnu_XoaCacDongTLTrong.Name = "mnu_XoaCacDongTLTrong"
        Me.mnu_XoaCacDongTLTrong.Size = New System.Drawing.Size(362, 26)
        Me.mnu_XoaCacDongTLTrong.Text = "Xóa các dòng Tiên lượng trống"
        '
        'ToolStripSeparator26
        '
        Me.ToolStripSeparator26.Name = "ToolStripSeparator26"
        Me.ToolStripSeparator26.Size = New System.Drawing.Size(380, 6)
        '
        'mnu_VLVanChuyenLenCao
        '
        Me.mnu_VLVanChuyenLenCao.Name = "mnu_VLVanChuyenLenCao"
        Me.mnu_VLVanChuyenLenCao.Size = New System.Drawing.Size(383, 26)
        Me.mnu_VLVanChuyenLenCao.Text = "Phân tích, tổng hợp vật liệu vận chuyển lên cao"
        '
        'mnu_XoaToanBoDMCongTac
        '
        Me.mnu_XoaToanBoDMCongTac.Name = "mnu_XoaToanBoDMCongTac"
        Me.mnu_XoaToanBoDMCongTac.Size = New System.Drawing.Size(383, 26)
        Me.mnu_XoaToanBoDMCongTac.Text = "Xóa toàn bộ định mức của công tác"
        '
        'ToolStripSeparator27
        '
        Me.ToolStripSeparator27.Name = "ToolStripSeparator27"
        Me.ToolStripSeparator27.Size = New System.Drawing.Size(380, 6)
        '
        'mnu_CoPhanTichVLKhac
        '
        Me.mnu_CoPhanTichVLKhac.Checked = True
        Me.mnu_CoPhanTichVLKhac.CheckOnClick = True
        Me.mnu_CoPhanTichVLKhac.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnu_CoPhanTichVLKhac.Name = "mnu_CoPhanTichVLKhac"
        Me.mnu_CoPhanTichVLKhac.Size = New System.Drawing.Size(383, 26)
        Me.mnu_CoPhanTichVLKhac.Text = "Có phân tích vật liệu khác"
        '
        'mnu_CoPhanTichMayKhac
        '
        Me.mnu_CoPhanTichMayKhac.Checked = True
        Me.mnu_CoPhanTichMayKhac.CheckOnClick = True
        Me.mnu_CoPhanTichMayKhac.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnu_CoPhanTichMayKhac.Name = "mnu_CoPhanTichMayKhac"
        Me.mnu_CoPhanTichMayKhac.Size = New System.Drawing.Size(383, 26)
        Me.mnu_CoPhanTichMayKhac.Text = "Có phân tích máy khác"
        '
        'mnu_SoanThao
        '
        Me.mnu_SoanThao.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_Undo, Me.mnu_Redo, Me.ToolStripSeparator7, Me.mnu_Cut, Me.mnu_Copy, Me.mnu_Paste, Me.mnu_ClearSelection, Me.ToolStripSeparator8, Me.Mnu_ChenDong, Me.mnu_ChenNhieuDong, Me.mnu_XoaDong, Me.ToolStripSeparator9, Me.mnu_FormatCells, Me.mnu_LienKet})
        Me.mnu_SoanThao.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.mnu_SoanThao.Name = "mnu_SoanThao"
        Me.mnu_SoanThao.Size = New System.Drawing.Size(85, 21)
        Me.mnu_SoanThao.Text = "&Soạn thảo"
        '
        'mnu_Undo
        '
        Me.mnu_Undo.Image = My.Resources.Resources.undo
        Me.mnu_Undo.ImageTransparentColor = System.Drawing.Color.White
        Me.mnu_Undo.Name = "mnu_Undo"
        Me.mnu_Undo.ShortcutKeyDisplayString = "Ctrl+Z"
        Me.mnu_Undo.Size = New System.Drawing.Size(262, 26)
        Me.mnu_Undo.Text = "&Undo"
        '
        'mnu_Redo
        '
        Me.mnu_Redo.Image = My.Resources.Resources.Redo
        Me.mnu_Redo.Name = "mnu_Redo"
        Me.mnu_Redo.ShortcutKeyDisplayString = "Ctrl+Y"
        Me.mnu_Redo.Size = New System.Drawing.Size(262, 26)
        Me.mnu_Redo.Text = "&Redo"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(259, 6)
        '
        'mnu_Cut
        '
        Me.mnu_Cut.Image = My.Resources.Resources.Cut
        Me.mnu_Cut.Name = "mnu_Cut"
        Me.mnu_Cut.ShortcutKeyDisplayString = "Ctrl+X"
        Me.mnu_Cut.Size = New System.Drawing.Size(262, 26)
        Me.mnu_Cut.Text = "Cu&t"
        '
        'mnu_Copy
        '
        Me.mnu_Copy.Image = My.Resources.Resources.CopyHS
        Me.mnu_Copy.Name = "mnu_Copy"
        Me.mnu_Copy.ShortcutKeyDisplayString = "Ctrl+C"
        Me.mnu_Copy.Size = New System.Drawing.Size(262, 26)
        Me.mnu_Copy.Text = "&Copy"
        '
        'mnu_Paste
        '
        Me.mnu_Paste.Image = My.Resources.Resources.Paste
        Me.mnu_Paste.Name = "mnu_Paste"
        Me.mnu_Paste.ShortcutKeyDisplayString = "Ctrl+V"
        Me.mnu_Paste.Size = New System.Drawing.Size(262, 26)
        Me.mnu_Paste.Text = "&Paste"
        '
        'mnu_ClearSelection
        '
        Me.mnu_ClearSelection.Name = "mnu_ClearSelection"
        Me.mnu_ClearSelection.ShortcutKeyDisplayString = "Del"
        Me.mnu_ClearSelection.Size = New System.Drawing.Size(262, 26)
        Me.mnu_ClearSelection.Text = "Xóa nội dung"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(259, 6)
        '
        'Mnu_ChenDong
        '
        Me.Mnu_ChenDong.Name = "Mnu_ChenDong"
        Me.Mnu_ChenDong.ShortcutKeyDisplayString = "Ins"
        Me.Mnu_ChenDong.Size = New System.Drawing.Size(262, 26)
        Me.Mnu_ChenDong.Text = "Chèn dòng"
        '
        'mnu_ChenNhieuDong
        '
        Me.mnu_ChenNhieuDong.Name = "mnu_ChenNhieuDong"
        Me.mnu_ChenNhieuDong.ShortcutKeyDisplayString = "Ctrl+Ins"
        Me.mnu_ChenNhieuDong.Size = New System.Drawing.Size(262, 26)
        Me.mnu_ChenNhieuDong.Text = "Chèn nhiều dòng"
        '
        'mnu_XoaDong
        '
        Me.mnu_XoaDong.Name = "mnu_XoaDong"
        Me.mnu_XoaDong.ShortcutKeyDisplayString = "F8"
        Me.mnu_XoaDong.Size = New System.Drawing.Size(262, 26)
        Me.mnu_XoaDong.Text = "Xóa (những) dòng chọn"
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(259, 6)
        Me.ToolStripSeparator9.Visible = False
        '
        'mnu_FormatCells
        '
        Me.mnu_FormatCells.Image = My.Resources.Resources.Properties
        Me.mnu_FormatCells.Name = "mnu_FormatCells"
        Me.mnu_FormatCells.Size = New System.Drawing.Size(262, 26)
        Me.mnu_FormatCells.Text = "Format Cells..."
        Me.mnu_FormatCells.Visible = False
        '
        'mnu_LienKet
        '
        Me.mnu_LienKet.Name = "mnu_LienKet"
        Me.mnu_LienKet.ShortcutKeyDisplayString = "F6"
        Me.mnu_LienKet.ShortcutKeys = System.Windows.Forms.Keys.F6
        Me.mnu_LienKet.Size = New System.Drawing.Size(262, 26)
        Me.mnu_LienKet.Text = "Liên kết với excel"
        '
        'mnu_DuLieu
        '
        Me.mnu_DuLieu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_TaiDonGia, Me.ToolStripSeparator10, Me.ToolStripSeparator11, Me.mnu_TDVT, Me.mnu_DefaultValues})
        Me.mnu_DuLieu.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.mnu_DuLieu.Name = "mnu_DuLieu"
        Me.mnu_DuLieu.Size = New System.Drawing.Size(64, 21)
        Me.mnu_DuLieu.Text = "&Dữ liệu"
        '
        'mnu_TaiDonGia
        '
        Me.mnu_TaiDonGia.Image = CType(resources.GetObject("mnu_TaiDonGia.Image"), System.Drawing.Image)
        Me.mnu_TaiDonGia.Name = "mnu_TaiDonGia"
        Me.mnu_TaiDonGia.Size = New System.Drawing.Size(254, 26)
        Me.mnu_TaiDonGia.Text = "Tải đơn giá"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(251, 6)
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(251, 6)
        '
        'mnu_TDVT
        '
        Me.mnu_TDVT.Name = "mnu_TDVT"
        Me.mnu_TDVT.Size = New System.Drawing.Size(254, 26)
        Me.mnu_TDVT.Text = "Từ điển vật tư"
        '
        'mnu_DefaultValues
        '
        Me.mnu_DefaultValues.Name = "mnu_DefaultValues"
        Me.mnu_DefaultValues.Size = New System.Drawing.Size(254, 26)
        Me.mnu_DefaultValues.Text = "Cài đặt các giá trị mặc định"
        '
        'mnu_CongCu
        '
        Me.mnu_CongCu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_ThamTra, Me.mnu_TienDo, Me.ToolStripSeparator13, Me.mnu_MayTinhBieuThuc, Me.ToolStripSeparator14, Me.mnu_ChiPhiChuyenQuanChuyenMay, Me.mnu_TinhHSDieuChinhCPMayTC, Me.mnu_BanTongKePhanPhoiTru, Me.mnu_LinkGiaVTFronTHVT, Me.mnuAddQT862011, Me.ToolStripSeparator24, Me.mnu_Settings})
        Me.mnu_CongCu.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.mnu_CongCu.Name = "mnu_CongCu"
        Me.mnu_CongCu.Size = New System.Drawing.Size(74, 21)
        Me.mnu_CongCu.Text = "Cô&ng cụ"
        '
        'mnu_ThamTra
        '
        Me.mnu_ThamTra.Image = CType(resources.GetObject("mnu_ThamTra.Image"), System.Drawing.Image)
        Me.mnu_ThamTra.Name = "mnu_ThamTra"
        Me.mnu_ThamTra.Size = New System.Drawing.Size(483, 26)
        Me.mnu_ThamTra.Text = "Thẩm tra"
        '
        'mnu_TienDo
        '
        Me.mnu_TienDo.Image = CType(resources.GetObject("mnu_TienDo.Image"), System.Drawing.Image)
        Me.mnu_TienDo.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.mnu_TienDo.Name = "mnu_TienDo"
        Me.mnu_TienDo.Size = New System.Drawing.Size(483, 26)
        Me.mnu_TienDo.Text = "Tiến độ thi công"
        Me.mnu_TienDo.Visible = False
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        Me.ToolStripSeparator13.Size = New System.Drawing.Size(480, 6)
        '
        'mnu_MayTinhBieuThuc
        '
        Me.mnu_MayTinhBieuThuc.Name = "mnu_MayTinhBieuThuc"
        Me.mnu_MayTinhBieuThuc.Size = New System.Drawing.Size(483, 26)
        Me.mnu_MayTinhBieuThuc.Text = "Máy tính biểu thức"
        '
        'ToolStripSeparator14
        '
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        Me.ToolStripSeparator14.Size = New System.Drawing.Size(480, 6)
        '
        'mnu_ChiPhiChuyenQuanChuyenMay
        '
        Me.mnu_ChiPhiChuyenQuanChuyenMay.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnu_ChiPhiChuyenQuanChuyenMay.Name = "mnu_ChiPhiChuyenQuanChuyenMay"
        Me.mnu_ChiPhiChuyenQuanChuyenMay.Size = New System.Drawing.Size(483, 26)
        Me.mnu_ChiPhiChuyenQuanChuyenMay.Text = "Chi phí chuyển quân, chuyển máy"
        '
        'mnu_TinhHSDieuChinhCPMayTC
        '
        Me.mnu_TinhHSDieuChinhCPMayTC.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnu_TinhHSDieuChinhCPMayTC.Name = "mnu_TinhHSDieuChinhCPMayTC"
        Me.mnu_TinhHSDieuChinhCPMayTC.Size = New System.Drawing.Size(483, 26)
        Me.mnu_TinhHSDieuChinhCPMayTC.Text = "Tính hệ số điều chỉnh chi phí máy thi công"
        '
        'mnu_BanTongKePhanPhoiTru
        '
        Me.mnu_BanTongKePhanPhoiTru.Name = "mnu_BanTongKePhanPhoiTru"
        Me.mnu_BanTongKePhanPhoiTru.Size = New System.Drawing.Size(483, 26)
        Me.mnu_BanTongKePhanPhoiTru.Text = "Bảng tổng kê phân phối trụ"
        '
        'mnu_LinkGiaVTFronTHVT
        '
        Me.mnu_LinkGiaVTFronTHVT.Name = "mnu_LinkGiaVTFronTHVT"
        Me.mnu_LinkGiaVTFronTHVT.Size = New System.Drawing.Size(483, 26)
        Me.mnu_LinkGiaVTFronTHVT.Text = "Link giá VL từ bảng THVL sang Chiết tính, PTVT"
        '
        'mnuAddQT862011
        '
        Me.mnuAddQT862011.Name = "mnuAddQT862011"
        Me.mnuAddQT862011.Size = New System.Drawing.Size(483, 26)
        Me.mnuAddQT862011.Text = "Thêm vào file Excel Quyết toán theo Thông tư 86/2011/TT-BTC"
        '
        'ToolStripSeparator24
        '
        Me.ToolStripSeparator24.Name = "ToolStripSeparator24"
        Me.ToolStripSeparator24.Size = New System.Drawing.Size(480, 6)
        '
        'mnu_Settings
        '
        Me.mnu_Settings.Image = CType(resources.GetObject("mnu_Settings.Image"), System.Drawing.Image)
        Me.mnu_Settings.Name = "mnu_Settings"
        Me.mnu_Settings.Size = New System.Drawing.Size(483, 26)
        Me.mnu_Settings.Text = "Tùy chỉnh cấu hình"
        '
        'ĐấuThầuOnlineToolStripMenuItem
        '
        Me.ĐấuThầuOnlineToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_DownCVToCurTienLuong, Me.mnu_upDonGia})
        Me.ĐấuThầuOnlineToolStripMenuItem.Name = "ĐấuThầuOnlineToolStripMenuItem"
        Me.ĐấuThầuOnlineToolStripMenuItem.Size = New System.Drawing.Size(118, 21)
        Me.ĐấuThầuOnlineToolStripMenuItem.Text = "Đấu thầu online"
        '
        'mnu_DownCVToCurTienLuong
        '
        Me.mnu_DownCVToCurTienLuong.Image = My.Resources.Resources.inetcpl_4487_16
        Me.mnu_DownCVToCurTienLuong.Name = "mnu_DownCVToCurTienLuong"
        Me.mnu_DownCVToCurTienLuong.Size = New System.Drawing.Size(354, 26)
        Me.mnu_DownCVToCurTienLuong.Text = "Tải công việc mời thầu từ website Bộ KHĐT"
        '
        'mnu_upDonGia
        '
        Me.mnu_upDonGia.Image = My.Resources.Resources.upload
        Me.mnu_upDonGia.Name = "mnu_upDonGia"
        Me.mnu_upDonGia.Size = New System.Drawing.Size(354, 26)
        Me.mnu_upDonGia.Text = "Đẩy đơn giá dự thầu lên website Bộ KHĐT"
        '
        'mnu_TroGiup
        '
        Me.mnu_TroGiup.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_Teamviewer, Me.mnu_HelpStart, Me.mnu_HelpVideo, Me.mnu_ReportBug, Me.ToolStripSeparator15, Me.mnu_HelpSamples, Me.ToolStripSeparator17, Me.mnu_HelpOnline, Me.mnu_ForumEta, Me.mnu_WhatNew, Me.ToolStripSeparator16, Me.mnu_RegisterProduct, Me.mnu_DKDungThu30Ngay, Me.mnu_ThongTinBanQuyen, Me.mnu_AboutRenreDex, Me.mnu_UpdateData})
        Me.mnu_TroGiup.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.mnu_TroGiup.Name = "mnu_TroGiup"
        Me.mnu_TroGiup.Size = New System.Drawing.Size(73, 21)
        Me.mnu_TroGiup.Text = "Trợ &giúp"
        '
        'mnu_Teamviewer
        '
        Me.mnu_Teamviewer.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnu_Teamviewer.ForeColor = System.Drawing.Color.Red
        Me.mnu_Teamviewer.Image = CType(resources.GetObject("mnu_Teamviewer.Image"), System.Drawing.Image)
        Me.mnu_Teamviewer.Name = "mnu_Teamviewer"
        Me.mnu_Teamviewer.Size = New System.Drawing.Size(291, 26)
        Me.mnu_Teamviewer.Text = "Hỗ trợ từ xa UltraViewer"
        '
        'mnu_HelpStart
        '
        Me.mnu_HelpStart.Name = "mnu_HelpStart"
        Me.mnu_HelpStart.Size = New System.Drawing.Size(291, 26)
        Me.mnu_HelpStart.Text = "Bắt đầu với Dự toán Eta"
        '
        'mnu_HelpVideo
        '
        Me.mnu_HelpVideo.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuEtaYoutube, Me.mnuHelp_OtherVideos})
        Me.mnu_HelpVideo.Image = CType(resources.GetObject("mnu_HelpVideo.Image"), System.Drawing.Image)
        Me.mnu_HelpVideo.Name = "mnu_HelpVideo"
        Me.mnu_HelpVideo.Size = New System.Drawing.Size(291, 26)
        Me.mnu_HelpVideo.Text = "Video hướng dẫn"
        '
        'mnuEtaYoutube
        '
        Me.mnuEtaYoutube.Name = "mnuEtaYoutube"
        Me.mnuEtaYoutube.Size = New System.Drawing.Size(242, 26)
        Me.mnuEtaYoutube.Text = "Trang Video Dự toán Eta"
        '
        'mnuHelp_OtherVideos
        '
        Me.mnuHelp_OtherVideos.Name = "mnuHelp_OtherVideos"
        Me.mnuHelp_OtherVideos.Size = New System.Drawing.Size(242, 26)
        Me.mnuHelp_OtherVideos.Text = "Các video khác..."
        '
        'mnu_ReportBug
        '
        Me.mnu_ReportBug.Image = CType(resources.GetObject("mnu_ReportBug.Image"), System.Drawing.Image)
        Me.mnu_ReportBug.Name = "mnu_ReportBug"
        Me.mnu_ReportBug.Size = New System.Drawing.Size(291, 26)
        Me.mnu_ReportBug.Text = "Góp ý, báo lỗi, ..."
        '
        'ToolStripSeparator15
        '
        Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
        Me.ToolStripSeparator15.Size = New System.Drawing.Size(288, 6)
        '
        'mnu_HelpSamples
        '
        Me.mnu_HelpSamples.Name = "mnu_HelpSamples"
        Me.mnu_HelpSamples.Size = New System.Drawing.Size(291, 26)
        Me.mnu_HelpSamples.Text = "Các ví dụ mẫu"
        '
        'ToolStripSeparator17
        '
        Me.ToolStripSeparator17.Name = "ToolStripSeparator17"
        Me.ToolStripSeparator17.Size = New System.Drawing.Size(288, 6)
        '
        'mnu_HelpOnline
        '
        Me.mnu_HelpOnline.Name = "mnu_HelpOnline"
        Me.mnu_HelpOnline.Size = New System.Drawing.Size(291, 26)
        Me.mnu_HelpOnline.Text = "Hỏi đáp trực tuyến"
        '
        'mnu_ForumEta
        '
        Me.mnu_ForumEta.Name = "mnu_ForumEta"
        Me.mnu_ForumEta.Size = New System.Drawing.Size(291, 26)
        Me.mnu_ForumEta.Text = "Diễn đàn"
        '
        'mnu_WhatNew
        '
        Me.mnu_WhatNew.Name = "mnu_WhatNew"
        Me.mnu_WhatNew.Size = New System.Drawing.Size(291, 26)
        Me.mnu_WhatNew.Text = "Những điểm mới"
        '
        'ToolStripSeparator16
        '
        Me.ToolStripSeparator16.Name = "ToolStripSeparator16"
        Me.ToolStripSeparator16.Size = New System.Drawing.Size(288, 6)
        '
        'mnu_RegisterProduct
        '
        Me.mnu_RegisterProduct.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.mnu_RegisterProduct.Name = "mnu_RegisterProduct"
        Me.mnu_RegisterProduct.Size = New System.Drawing.Size(291, 26)
        Me.mnu_RegisterProduct.Text = "Nhập Mã Bản Quyền"
        '
        'mnu_DKDungThu30Ngay
        '
        Me.mnu_DKDungThu30Ngay.Name = "mnu_DKDungThu30Ngay"
        Me.mnu_DKDungThu30Ngay.Size = New System.Drawing.Size(291, 26)
        Me.mnu_DKDungThu30Ngay.Text = "Đăng ký dùng Bản Quyền Online"
        '
        'mnu_ThongTinBanQuyen
        '
        Me.mnu_ThongTinBanQuyen.Name = "mnu_ThongTinBanQuyen"
        Me.mnu_ThongTinBanQuyen.Size = New System.Drawing.Size(291, 26)
        Me.mnu_ThongTinBanQuyen.Text = "Thông tin bản quyền"
        Me.mnu_ThongTinBanQuyen.Visible = False
        '
        'mnu_AboutRenreDex
        '
        Me.mnu_AboutRenreDex.Name = "mnu_AboutRenreDex"
        Me.mnu_AboutRenreDex.Size = New System.Drawing.Size(291, 26)
        Me.mnu_AboutRenreDex.Text = "Thông tin về Dự toán Eta"
        '
        'mnu_UpdateData
        '
        Me.mnu_UpdateData.Name = "mnu_UpdateData"
        Me.mnu_UpdateData.Size = New System.Drawing.Size(291, 26)
        Me.mnu_UpdateData.Text = "Cập nhật phần mềm"
        '
        'TimerStartUp
        '
        Me.TimerStartUp.Interval = 10
        '
        'pn_Main
        '
        Me.pn_Main.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.pn_Main.Controls.Add(Me.UMainContents1)
        Me.pn_Main.Controls.Add(Me.UDockBarBottom1)
        Me.pn_Main.Controls.Add(Me.UDockBarRight1)
        Me.pn_Main.Controls.Add(Me.ULeftPanel1)
        Me.pn_Main.Controls.Add(Me.UDockBar1)
        Me.pn_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pn_Main.Location = New System.Drawing.Point(0, 52)
        Me.pn_Main.Name = "pn_Main"
        Me.pn_Main.Size = New System.Drawing.Size(1332, 349)
        Me.pn_Main.TabIndex = 15
        '
        'UMainContents1
        '
        Me.UMainContents1.BackColor = System.Drawing.Color.FromArgb(CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.UMainContents1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UMainContents1.Location = New System.Drawing.Point(217, 0)
        Me.UMainContents1.Margin = New System.Windows.Forms.Padding(4)
        Me.UMainContents1.Name = "UMainContents1"
        Me.UMainContents1.Size = New System.Drawing.Size(1115, 349)
        Me.UMainContents1.TabIndex = 10
        '
        'UDockBarBottom1
        '
        Me.UDockBarBottom1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.UDockBarBottom1.Location = New System.Drawing.Point(217, 349)
        Me.UDockBarBottom1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.UDockBarBottom1.Name = "UDockBarBottom1"
        Me.UDockBarBottom1.Size = New System.Drawing.Size(1115, 0)
        Me.UDockBarBottom1.TabIndex = 12
        '
        'UDockBarRight1
        '
        Me.UDockBarRight1.Dock = System.Windows.Forms.DockStyle.Right
        Me.UDockBarRight1.Location = New System.Drawing.Point(1332, 0)
        Me.UDockBarRight1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.UDockBarRight1.Name = "UDockBarRight1"
        Me.UDockBarRight1.Size = New System.Drawing.Size(0, 349)
        Me.UDockBarRight1.TabIndex = 14
        '
        'ULeftPanel1
        '
        Me.ULeftPanel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.ULeftPanel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.ULeftPanel1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ULeftPanel1.Location = New System.Drawing.Point(22, 0)
        Me.ULeftPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.ULeftPanel1.Name = "ULeftPanel1"
        Me.ULeftPanel1.Padding = New System.Windows.Forms.Padding(1, 1, 0, 1)
        Me.ULeftPanel1.Size = New System.Drawing.Size(195, 349)
        Me.ULeftPanel1.TabIndex = 5
        '
        'UDockBar1
        '
        Me.UDockBar1.BackColor = System.Drawing.Color.FromArgb(CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.UDockBar1.Dock = System.Windows.Forms.DockStyle.Left
        Me.UDockBar1.Location = New System.Drawing.Point(0, 0)
        Me.UDockBar1.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.UDockBar1.Name = "UDockBar1"
        Me.UDockBar1.Size = New System.Drawing.Size(22, 349)
        Me.UDockBar1.TabIndex = 11
        '
        'TimerRealTimeTick
        '
        Me.TimerRealTimeTick.Interval = 16000
        '
        'TimerReGetRealTime
        '
        Me.TimerReGetRealTime.Interval = 1800000
        '
        'TimerAutoSave
        '
        Me.TimerAutoSave.Interval = 300000
        '
        'Timer_MsgBox
        '
        Me.Timer_MsgBox.Interval = 300
        '
        'chk_TinhTheoTT012015
        '
        Me.chk_TinhTheoTT012015.AutoSize = True
        Me.chk_TinhTheoTT012015.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.chk_TinhTheoTT012015.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chk_TinhTheoTT012015.Location = New System.Drawing.Point(682, 3)
        Me.chk_TinhTheoTT012015.Name = "chk_TinhTheoTT012015"
        Me.chk_TinhTheoTT012015.Size = New System.Drawing.Size(295, 22)
        Me.chk_TinhTheoTT012015.TabIndex = 18
        Me.chk_TinhTheoTT012015.Text = "Áp dụng Thông tư 01/2015/TT-BXD"
        Me.chk_TinhTheoTT012015.UseVisualStyleBackColor = False
        Me.chk_TinhTheoTT012015.Visible = False
        '
        'UToolBar1
        '
        Me.UToolBar1.Dock = System.Windows.Forms.DockStyle.Top
        Me.UToolBar1.Location = New System.Drawing.Point(0, 28)
        Me.UToolBar1.Margin = New System.Windows.Forms.Padding(4)
        Me.UToolBar1.Name = "UToolBar1"
        Me.UToolBar1.Size = New System.Drawing.Size(1332, 24)
        Me.UToolBar1.TabIndex = 13
        '
        'UBottomPanel1
        '
        Me.UBottomPanel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.UBottomPanel1.Location = New System.Drawing.Point(0, 401)
        Me.UBottomPanel1.Margin = New System.Windows.Forms.Padding(4)
        Me.UBottomPanel1.Name = "UBottomPanel1"
        Me.UBottomPanel1.Padding = New System.Windows.Forms.Padding(0, 1, 0, 0)
        Me.UBottomPanel1.Size = New System.Drawing.Size(1332, 23)
        Me.UBottomPanel1.TabIndex = 9
        '
        'UHasNewVersionNote1
        '
        Me.UHasNewVersionNote1.BackColor = System.Drawing.SystemColors.Control
        Me.UHasNewVersionNote1.Location = New System.Drawing.Point(1034, 0)
        Me.UHasNewVersionNote1.Margin = New System.Windows.Forms.Padding(4)
        Me.UHasNewVersionNote1.Name = "UHasNewVersionNote1"
        Me.UHasNewVersionNote1.Padding = New System.Windows.Forms.Padding(0, 0, 4, 0)
        Me.UHasNewVersionNote1.Size = New System.Drawing.Size(285, 42)
        Me.UHasNewVersionNote1.TabIndex = 16
        Me.UHasNewVersionNote1.Visible = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1332, 424)
        Me.Controls.Add(Me.chk_TinhTheoTT012015)
        Me.Controls.Add(Me.UHasNewVersionNote1)
        Me.Controls.Add(Me.pn_Main)
        Me.Controls.Add(Me.UToolBar1)
        Me.Controls.Add(Me.UBottomPanel1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Form1"
        Me.Text = "Dự toán Eta"
        Me.TopMost = True
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.pn_Main.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
