Partial Class GridGiaVLQT
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GridGiaVLQT))
        Me.CMS_Grid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnu_Cut = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Copy = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Paste = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_TuDongLayGiaTBTuCacHMTren = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_LayGiaTBTuHMKhac = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGiaTBFromEtaCloud = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_LoadGiaTB = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_SaveGiaTB = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_SaveExcel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_LoadGiaFromExcel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_ResetGiaTB = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_DatGiaGocBangGiaTB = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_DatGiaGocBangGiaHT = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_LoadGiaFromDGE = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_TraLaiGiaGoc = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_AnVLKoTinhCuoc = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ColumnHide = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ColumnShow = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_Comment = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_ShowCol_MoreInfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_SapXep = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_SapXepTheoMSVT = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_SapXepTheoTenVT = New System.Windows.Forms.ToolStripMenuItem()
        Me.pn_Right = New System.Windows.Forms.Panel()
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar()
        Me.txt_Focus = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.pn_Comment = New System.Windows.Forms.Panel()
        Me.txt_Comment = New System.Windows.Forms.TextBox()
        Me.Pic_Main = New System.Windows.Forms.PictureBox()
        Me.pn_Bottom = New System.Windows.Forms.Panel()
        Me.opt_NhanHeSoVaCongCuocVC = New System.Windows.Forms.RadioButton()
        Me.opt_NhanHeSo = New System.Windows.Forms.RadioButton()
        Me.opt_CuocVC = New System.Windows.Forms.RadioButton()
        Me.opt_NhapTay = New System.Windows.Forms.RadioButton()
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar()
        Me.pn_Split_CheckBar = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chk_HienVLKhac = New System.Windows.Forms.CheckBox()
        Me.CMS_Grid.SuspendLayout()
        Me.pn_Right.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pn_Comment.SuspendLayout()
        CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pn_Bottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'CMS_Grid
        '
        Me.CMS_Grid.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.CMS_Grid.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.CMS_Grid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_Cut, Me.mnu_Copy, Me.mnu_Paste, Me.ToolStripSeparator1, Me.mnu_TuDongLayGiaTBTuCacHMTren, Me.mnu_LayGiaTBTuHMKhac, Me.mnuGiaTBFromEtaCloud, Me.mnu_LoadGiaTB, Me.mnu_SaveGiaTB, Me.mnu_SaveExcel, Me.ToolStripSeparator2, Me.mnu_LoadGiaFromExcel, Me.ToolStripSeparator5, Me.mnu_ResetGiaTB, Me.mnu_DatGiaGocBangGiaTB, Me.mnu_DatGiaGocBangGiaHT, Me.mnu_LoadGiaFromDGE, Me.mnu_TraLaiGiaGoc, Me.ToolStripSeparator3, Me.mnu_AnVLKoTinhCuoc, Me.mnu_ColumnHide, Me.mnu_ColumnShow, Me.ToolStripSeparator4, Me.mnu_Comment, Me.mnu_ShowCol_MoreInfo, Me.mnu_SapXep})
        Me.CMS_Grid.Name = "CMS_Grid"
        Me.CMS_Grid.Size = New System.Drawing.Size(363, 580)
        '
        'mnu_Cut
        '
        Me.mnu_Cut.Image = My.Resources.Resources.Cut
        Me.mnu_Cut.Name = "mnu_Cut"
        Me.mnu_Cut.Size = New System.Drawing.Size(362, 26)
        Me.mnu_Cut.Text = "Cu&t"
        '
        'mnu_Copy
        '
        Me.mnu_Copy.Image = My.Resources.Resources.CopyHS
        Me.mnu_Copy.Name = "mnu_Copy"
        Me.mnu_Copy.ShortcutKeyDisplayString = ""
        Me.mnu_Copy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.mnu_Copy.ShowShortcutKeys = False
        Me.mnu_Copy.Size = New System.Drawing.Size(362, 26)
        Me.mnu_Copy.Text = "&Copy"
        '
        'mnu_Paste
        '
        Me.mnu_Paste.Image = My.Resources.Resources.Paste
        Me.mnu_Paste.Name = "mnu_Paste"
        Me.mnu_Paste.Size = New System.Drawing.Size(362, 26)
        Me.mnu_Paste.Text = "&Paste"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(359, 6)
        '
        'mnu_TuDongLayGiaTBTuCacHMTren
        '
        Me.mnu_TuDongLayGiaTBTuCacHMTren.CheckOnClick = True
        Me.mnu_TuDongLayGiaTBTuCacHMTren.Name = "mnu_TuDongLayGiaTBTuCacHMTren"
        Me.mnu_TuDongLayGiaTBTuCacHMTren.Size = New System.Drawing.Size(362, 26)
        Me.mnu_TuDongLayGiaTBTuCacHMTren.Text = "Tự động lấy giá TB từ các hạng mục phía trên"
        '
        'mnu_LayGiaTBTuHMKhac
        '
        Me.mnu_LayGiaTBTuHMKhac.Name = "mnu_LayGiaTBTuHMKhac"
        Me.mnu_LayGiaTBTuHMKhac.Size = New System.Drawing.Size(362, 26)
        Me.mnu_LayGiaTBTuHMKhac.Text = "Lấy giá TB từ hạng mục khác"
        '
        'mnuGiaTBFromEtaCloud
        '
        Me.mnuGiaTBFromEtaCloud.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.mnuGiaTBFromEtaCloud.ForeColor = System.Drawing.Color.Blue
        Me.mnuGiaTBFromEtaCloud.Image = My.Resources.Resources.inetcpl_4487_16
        Me.mnuGiaTBFromEtaCloud.Name = "mnuGiaTBFromEtaCloud"
        Me.mnuGiaTBFromEtaCloud.Size = New System.Drawing.Size(362, 26)
        Me.mnuGiaTBFromEtaCloud.Text = "Lắp giá thông báo từ cơ sở dữ liệu"
        '
        'mnu_LoadGiaTB
        '
        Me.mnu_LoadGiaTB.Image = My.Resources.Resources.Open2
        Me.mnu_LoadGiaTB.Name = "mnu_LoadGiaTB"
        Me.mnu_LoadGiaTB.Size = New System.Drawing.Size(362, 26)
        Me.mnu_LoadGiaTB.Text = "Lắp giá thông báo từ file giá"
        '
        'mnu_SaveGiaTB
        '
        Me.mnu_SaveGiaTB.Image = My.Resources.Resources.Save
        Me.mnu_SaveGiaTB.Name = "mnu_SaveGiaTB"
        Me.mnu_SaveGiaTB.Size = New System.Drawing.Size(362, 26)
        Me.mnu_SaveGiaTB.Text = "Lưu bảng giá thông báo ra file giá"
        '
        'mnu_SaveExcel
        '
        Me.mnu_SaveExcel.Image = My.Resources.Resources.icon_excel
        Me.mnu_SaveExcel.Name = "mnu_SaveExcel"
        Me.mnu_SaveExcel.Size = New System.Drawing.Size(362, 26)
        Me.mnu_SaveExcel.Text = "Lưu bảng giá thông báo ra file Excel"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(359, 6)
        '
        'mnu_LoadGiaFromExcel
        '
        Me.mnu_LoadGiaFromExcel.Image = My.Resources.Resources.icon_excel
        Me.mnu_LoadGiaFromExcel.Name = "mnu_LoadGiaFromExcel"
        Me.mnu_LoadGiaFromExcel.Size = New System.Drawing.Size(362, 26)
        Me.mnu_LoadGiaFromExcel.Text = "Lấy giá trị từ file Excel vào cột ""Giá TB"""
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(359, 6)
        '
        'mnu_ResetGiaTB
        '
        Me.mnu_ResetGiaTB.Name = "mnu_ResetGiaTB"
        Me.mnu_ResetGiaTB.Size = New System.Drawing.Size(362, 26)
        Me.mnu_ResetGiaTB.Text = "Đặt giá TB bằng giá gốc"
        '
        'mnu_DatGiaGocBangGiaTB
        '
        Me.mnu_DatGiaGocBangGiaTB.Name = "mnu_DatGiaGocBangGiaTB"
        Me.mnu_DatGiaGocBangGiaTB.Size = New System.Drawing.Size(362, 26)
        Me.mnu_DatGiaGocBangGiaTB.Text = "Đặt giá gốc bằng giá TB"
        '
        'mnu_DatGiaGocBangGiaHT
        '
        Me.mnu_DatGiaGocBangGiaHT.Name = "mnu_DatGiaGocBangGiaHT"
        Me.mnu_DatGiaGocBangGiaHT.Size = New System.Drawing.Size(362, 26)
        Me.mnu_DatGiaGocBangGiaHT.Text = "Đặt giá gốc bằng giá HT"
        '
        'mnu_LoadGiaFromDGE
        '
        Me.mnu_LoadGiaFromDGE.Image = My.Resources.Resources._1336611080_data_transport
        Me.mnu_LoadGiaFromDGE.Name = "mnu_LoadGiaFromDGE"
        Me.mnu_LoadGiaFromDGE.Size = New System.Drawing.Size(362, 26)
        Me.mnu_LoadGiaFromDGE.Text = "Lấy giá gốc từ file đơn giá *.dge"
        '
        'mnu_TraLaiGiaGoc
        '
        Me.mnu_TraLaiGiaGoc.Name = "mnu_TraLaiGiaGoc"
        Me.mnu_TraLaiGiaGoc.Size = New System.Drawing.Size(362, 26)
        Me.mnu_TraLaiGiaGoc.Text = "Tra lại giá gốc"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(359, 6)
        '
        'mnu_AnVLKoTinhCuoc
        '
        Me.mnu_AnVLKoTinhCuoc.CheckOnClick = True
        Me.mnu_AnVLKoTinhCuoc.Name = "mnu_AnVLKoTinhCuoc"
        Me.mnu_AnVLKoTinhCuoc.Size = New System.Drawing.Size(362, 26)
        Me.mnu_AnVLKoTinhCuoc.Text = "Ẩn các VL không tính cước"
        '
        'mnu_ColumnHide
        '
        Me.mnu_ColumnHide.Name = "mnu_ColumnHide"
        Me.mnu_ColumnHide.Size = New System.Drawing.Size(362, 26)
        Me.mnu_ColumnHide.Text = "Ẩn cột"
        '
        'mnu_ColumnShow
        '
        Me.mnu_ColumnShow.Name = "mnu_ColumnShow"
        Me.mnu_ColumnShow.Size = New System.Drawing.Size(362, 26)
        Me.mnu_ColumnShow.Text = "Hiện cột ẩn"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(359, 6)
        '
        'mnu_Comment
        '
        Me.mnu_Comment.Image = CType(resources.GetObject("mnu_Comment.Image"), System.Drawing.Image)
        Me.mnu_Comment.Name = "mnu_Comment"
        Me.mnu_Comment.Size = New System.Drawing.Size(362, 26)
        Me.mnu_Comment.Text = "Comment"
        '
        'mnu_ShowCol_MoreInfo
        '
        Me.mnu_ShowCol_MoreInfo.CheckOnClick = True
        Me.mnu_ShowCol_MoreInfo.Name = "mnu_ShowCol_MoreInfo"
        Me.mnu_ShowCol_MoreInfo.Size = New System.Drawing.Size(362, 26)
        Me.mnu_ShowCol_MoreInfo.Text = "Hiện cột ghi chú"
        '
        'mnu_SapXep
        '
        Me.mnu_SapXep.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_SapXepTheoMSVT, Me.mnu_SapXepTheoTenVT})
        Me.mnu_SapXep.Name = "mnu_SapXep"
        Me.mnu_SapXep.Size = New System.Drawing.Size(362, 26)
        Me.mnu_SapXep.Text = "Sắp xếp..."
        '
        'mnu_SapXepTheoMSVT
        '
        Me.mnu_SapXepTheoMSVT.Name = "mnu_SapXepTheoMSVT"
        Me.mnu_SapXepTheoMSVT.Size = New System.Drawing.Size(179, 26)
        Me.mnu_SapXepTheoMSVT.Text = "Theo mã vật tư"
        '
        'mnu_SapXepTheoTenVT
        '
        Me.mnu_SapXepTheoTenVT.Name = "mnu_SapXepTheoTenVT"
        Me.mnu_SapXepTheoTenVT.Size = New System.Drawing.Size(179, 26)
        Me.mnu_SapXepTheoTenVT.Text = "Theo tên vật tư"
        '
        'pn_Right
        '
        Me.pn_Right.Controls.Add(Me.VScrollBar1)
        Me.pn_Right.Dock = System.Windows.Forms.DockStyle.Right
        Me.pn_Right.Location = New System.Drawing.Point(1148, 0)
        Me.pn_Right.Margin = New System.Windows.Forms.Padding(4)
        Me.pn_Right.Name = "pn_Right"
        Me.pn_Right.Size = New System.Drawing.Size(23, 471)
        Me.pn_Right.TabIndex = 6
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.VScrollBar1.LargeChange = 1
        Me.VScrollBar1.Location = New System.Drawing.Point(6, 0)
        Me.VScrollBar1.Maximum = 10
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(17, 471)
        Me.VScrollBar1.TabIndex = 0
        '
        'txt_Focus
        '
        Me.txt_Focus.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_Focus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txt_Focus.Location = New System.Drawing.Point(49, 31)
        Me.txt_Focus.Margin = New System.Windows.Forms.Padding(4)
        Me.txt_Focus.Name = "txt_Focus"
        Me.txt_Focus.Size = New System.Drawing.Size(104, 29)
        Me.txt_Focus.TabIndex = 7
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.pn_Comment)
        Me.Panel1.Controls.Add(Me.txt_Focus)
        Me.Panel1.Controls.Add(Me.Pic_Main)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1148, 471)
        Me.Panel1.TabIndex = 10
        '
        'pn_Comment
        '
        Me.pn_Comment.BackColor = System.Drawing.Color.White
        Me.pn_Comment.Controls.Add(Me.txt_Comment)
        Me.pn_Comment.Location = New System.Drawing.Point(516, 169)
        Me.pn_Comment.Margin = New System.Windows.Forms.Padding(4)
        Me.pn_Comment.Name = "pn_Comment"
        Me.pn_Comment.Padding = New System.Windows.Forms.Padding(1, 1, 4, 4)
        Me.pn_Comment.Size = New System.Drawing.Size(369, 134)
        Me.pn_Comment.TabIndex = 8
        Me.pn_Comment.Visible = False
        '
        'txt_Comment
        '
        Me.txt_Comment.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(220, Byte), Integer))
        Me.txt_Comment.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txt_Comment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txt_Comment.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_Comment.Location = New System.Drawing.Point(1, 1)
        Me.txt_Comment.Margin = New System.Windows.Forms.Padding(4)
        Me.txt_Comment.Multiline = True
        Me.txt_Comment.Name = "txt_Comment"
        Me.txt_Comment.Size = New System.Drawing.Size(364, 129)
        Me.txt_Comment.TabIndex = 0
        '
        'Pic_Main
        '
        Me.Pic_Main.ContextMenuStrip = Me.CMS_Grid
        Me.Pic_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Pic_Main.Location = New System.Drawing.Point(0, 0)
        Me.Pic_Main.Margin = New System.Windows.Forms.Padding(4)
        Me.Pic_Main.Name = "Pic_Main"
        Me.Pic_Main.Size = New System.Drawing.Size(1148, 471)
        Me.Pic_Main.TabIndex = 5
        Me.Pic_Main.TabStop = False
        '
        'pn_Bottom
        '
        Me.pn_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me.pn_Bottom.BackgroundImage = My.Resources.Resources.Grid_CheckBarH
        Me.pn_Bottom.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pn_Bottom.Controls.Add(Me.opt_NhanHeSoVaCongCuocVC)
        Me.pn_Bottom.Controls.Add(Me.opt_NhanHeSo)
        Me.pn_Bottom.Controls.Add(Me.opt_CuocVC)
        Me.pn_Bottom.Controls.Add(Me.opt_NhapTay)
        Me.pn_Bottom.Controls.Add(Me.HScrollBar1)
        Me.pn_Bottom.Controls.Add(Me.pn_Split_CheckBar)
        Me.pn_Bottom.Controls.Add(Me.Label1)
        Me.pn_Bottom.Controls.Add(Me.chk_HienVLKhac)
        Me.pn_Bottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pn_Bottom.Location = New System.Drawing.Point(0, 471)
        Me.pn_Bottom.Margin = New System.Windows.Forms.Padding(4)
        Me.pn_Bottom.Name = "pn_Bottom"
        Me.pn_Bottom.Padding = New System.Windows.Forms.Padding(0, 0, 23, 0)
        Me.pn_Bottom.Size = New System.Drawing.Size(1171, 21)
        Me.pn_Bottom.TabIndex = 9
        '
        'opt_NhanHeSoVaCongCuocVC
        '
        Me.opt_NhanHeSoVaCongCuocVC.AutoSize = True
        Me.opt_NhanHeSoVaCongCuocVC.Location = New System.Drawing.Point(479, 1)
        Me.opt_NhanHeSoVaCongCuocVC.Margin = New System.Windows.Forms.Padding(4)
        Me.opt_NhanHeSoVaCongCuocVC.Name = "opt_NhanHeSoVaCongCuocVC"
        Me.opt_NhanHeSoVaCongCuocVC.Size = New System.Drawing.Size(172, 21)
        Me.opt_NhanHeSoVaCongCuocVC.TabIndex = 28
        Me.opt_NhanHeSoVaCongCuocVC.Text = "Nhân hệ số + Cước VC"
        Me.opt_NhanHeSoVaCongCuocVC.UseVisualStyleBackColor = True
        '
        'opt_NhanHeSo
        '
        Me.opt_NhanHeSo.AutoSize = True
        Me.opt_NhanHeSo.Location = New System.Drawing.Point(371, 1)
        Me.opt_NhanHeSo.Margin = New System.Windows.Forms.Padding(4)
        Me.opt_NhanHeSo.Name = "opt_NhanHeSo"
        Me.opt_NhanHeSo.Size = New System.Drawing.Size(102, 21)
        Me.opt_NhanHeSo.TabIndex = 27
        Me.opt_NhanHeSo.Text = "Nhân hệ số"
        Me.opt_NhanHeSo.UseVisualStyleBackColor = True
        '
        'opt_CuocVC
        '
        Me.opt_CuocVC.AutoSize = True
        Me.opt_CuocVC.Location = New System.Drawing.Point(247, 1)
        Me.opt_CuocVC.Margin = New System.Windows.Forms.Padding(4)
        Me.opt_CuocVC.Name = "opt_CuocVC"
        Me.opt_CuocVC.Size = New System.Drawing.Size(118, 21)
        Me.opt_CuocVC.TabIndex = 26
        Me.opt_CuocVC.Text = "Cộng cước VC"
        Me.opt_CuocVC.UseVisualStyleBackColor = True
        '
        'opt_NhapTay
        '
        Me.opt_NhapTay.AutoSize = True
        Me.opt_NhapTay.Checked = True
        Me.opt_NhapTay.Location = New System.Drawing.Point(159, 1)
        Me.opt_NhapTay.Margin = New System.Windows.Forms.Padding(4)
        Me.opt_NhapTay.Name = "opt_NhapTay"
        Me.opt_NhapTay.Size = New System.Drawing.Size(86, 21)
        Me.opt_NhapTay.TabIndex = 25
        Me.opt_NhapTay.TabStop = True
        Me.opt_NhapTay.Text = "Nhập tay"
        Me.opt_NhapTay.UseVisualStyleBackColor = True
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.HScrollBar1.LargeChange = 1
        Me.HScrollBar1.Location = New System.Drawing.Point(835, 0)
        Me.HScrollBar1.Maximum = 30
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(313, 21)
        Me.HScrollBar1.TabIndex = 0
        '
        'pn_Split_CheckBar
        '
        Me.pn_Split_CheckBar.BackgroundImage = My.Resources.Resources.Grid_CheckBarH
        Me.pn_Split_CheckBar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pn_Split_CheckBar.Location = New System.Drawing.Point(667, 0)
        Me.pn_Split_CheckBar.Margin = New System.Windows.Forms.Padding(4)
        Me.pn_Split_CheckBar.Name = "pn_Split_CheckBar"
        Me.pn_Split_CheckBar.Size = New System.Drawing.Size(9, 21)
        Me.pn_Split_CheckBar.TabIndex = 15
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(9, 2)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(141, 17)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Phương pháp tính:"
        '
        'chk_HienVLKhac
        '
        Me.chk_HienVLKhac.AutoSize = True
        Me.chk_HienVLKhac.Enabled = False
        Me.chk_HienVLKhac.Location = New System.Drawing.Point(681, 1)
        Me.chk_HienVLKhac.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienVLKhac.Name = "chk_HienVLKhac"
        Me.chk_HienVLKhac.Size = New System.Drawing.Size(142, 21)
        Me.chk_HienVLKhac.TabIndex = 8
        Me.chk_HienVLKhac.Text = "Hiện vật liệu khác"
        Me.chk_HienVLKhac.UseVisualStyleBackColor = True
        '
        'GridGiaVL
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pn_Right)
        Me.Controls.Add(Me.pn_Bottom)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "GridGiaVL"
        Me.Size = New System.Drawing.Size(1171, 492)
        Me.CMS_Grid.ResumeLayout(False)
        Me.pn_Right.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.pn_Comment.ResumeLayout(False)
        Me.pn_Comment.PerformLayout()
        CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pn_Bottom.ResumeLayout(False)
        Me.pn_Bottom.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Pic_Main As System.Windows.Forms.PictureBox
    Friend WithEvents pn_Right As System.Windows.Forms.Panel
    Public WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Public WithEvents txt_Focus As System.Windows.Forms.TextBox
    Friend WithEvents pn_Bottom As System.Windows.Forms.Panel
    Public WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    Friend WithEvents Panel1 As System.Windows.Forms.Panel

End Class
