Partial Class GridGiaMQT
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Pic_Main = New System.Windows.Forms.PictureBox()
        Me.CMS_Grid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnu_Cut = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Copy = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Paste = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_TuDongLayGiaTBTuCacHMTren = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_LayGiaTBTuHMKhac = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGiaTBFromEtaCloud = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_LoadGiaTBFromExcel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_LoadGiaTB = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_SaveGiaTB = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_ResetGiaTB = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_DatGiaGocBangGiaTB = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_DatGiaGocBangGiaHT = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_LoadGiaFromDGE = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_TraLaiGiaGoc = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_ChonPPTinh = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPP_NhapTay = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPP_BuGia = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPP_TrucTiep = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPP_NhanHeSo = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPP_NhanHeSoVaBuGia = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_HienBuGiaChiTiet = New System.Windows.Forms.ToolStripMenuItem()
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar()
        Me.pn_Split_CheckBar = New System.Windows.Forms.Panel()
        Me.pn_Bottom = New System.Windows.Forms.Panel()
        Me.opt_NhanHeSoVaBuGia = New System.Windows.Forms.RadioButton()
        Me.opt_NhanHeSo = New System.Windows.Forms.RadioButton()
        Me.opt_TrucTiep = New System.Windows.Forms.RadioButton()
        Me.opt_BuGia = New System.Windows.Forms.RadioButton()
        Me.opt_NhapTay = New System.Windows.Forms.RadioButton()
        Me.chk_HienGiaHT = New System.Windows.Forms.CheckBox()
        Me.chk_HienBuGia = New System.Windows.Forms.CheckBox()
        Me.chk_HienGiaTBxHS = New System.Windows.Forms.CheckBox()
        Me.chk_HienGiaTB = New System.Windows.Forms.CheckBox()
        Me.chk_HienGiaGoc = New System.Windows.Forms.CheckBox()
        Me.chk_HienMSVT = New System.Windows.Forms.CheckBox()
        Me.chk_HienMKhac = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txt_Focus = New System.Windows.Forms.TextBox()
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar()
        Me.pn_Right = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TimerStartUp = New System.Windows.Forms.Timer(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CMS_Grid.SuspendLayout()
        Me.pn_Bottom.SuspendLayout()
        Me.pn_Right.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Pic_Main
        '
        Me.Pic_Main.ContextMenuStrip = Me.CMS_Grid
        Me.Pic_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Pic_Main.Location = New System.Drawing.Point(0, 0)
        Me.Pic_Main.Margin = New System.Windows.Forms.Padding(4)
        Me.Pic_Main.Name = "Pic_Main"
        Me.Pic_Main.Size = New System.Drawing.Size(1274, 509)
        Me.Pic_Main.TabIndex = 5
        Me.Pic_Main.TabStop = False
        '
        'CMS_Grid
        '
        Me.CMS_Grid.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.CMS_Grid.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.CMS_Grid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_Cut, Me.mnu_Copy, Me.mnu_Paste, Me.ToolStripSeparator1, Me.mnu_TuDongLayGiaTBTuCacHMTren, Me.mnu_LayGiaTBTuHMKhac, Me.mnuGiaTBFromEtaCloud, Me.mnu_LoadGiaTBFromExcel, Me.mnu_LoadGiaTB, Me.mnu_SaveGiaTB, Me.ToolStripSeparator2, Me.mnu_ResetGiaTB, Me.mnu_DatGiaGocBangGiaTB, Me.mnu_DatGiaGocBangGiaHT, Me.mnu_LoadGiaFromDGE, Me.mnu_TraLaiGiaGoc, Me.ToolStripSeparator4, Me.mnu_ChonPPTinh, Me.ToolStripSeparator5, Me.mnu_HienBuGiaChiTiet})
        Me.CMS_Grid.Name = "CMS_Grid"
        Me.CMS_Grid.Size = New System.Drawing.Size(363, 444)
        '
        'mnu_Cut
        '
        Me.mnu_Cut.Image = Global.RenreDex.My.Resources.Resources.Cut
        Me.mnu_Cut.Name = "mnu_Cut"
        Me.mnu_Cut.Size = New System.Drawing.Size(362, 26)
        Me.mnu_Cut.Text = "Cu&t"
        '
        'mnu_Copy
        '
        Me.mnu_Copy.Image = Global.RenreDex.My.Resources.Resources.CopyHS
        Me.mnu_Copy.Name = "mnu_Copy"
        Me.mnu_Copy.ShortcutKeyDisplayString = ""
        Me.mnu_Copy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.mnu_Copy.ShowShortcutKeys = False
        Me.mnu_Copy.Size = New System.Drawing.Size(362, 26)
        Me.mnu_Copy.Text = "&Copy"
        '
        'mnu_Paste
        '
        Me.mnu_Paste.Image = Global.RenreDex.My.Resources.Resources.Paste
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
        Me.mnu_TuDongLayGiaTBTuCacHMTren.Checked = True
        Me.mnu_TuDongLayGiaTBTuCacHMTren.CheckOnClick = True
        Me.mnu_TuDongLayGiaTBTuCacHMTren.CheckState = System.Windows.Forms.CheckState.Checked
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
        Me.mnuGiaTBFromEtaCloud.Image = Global.RenreDex.My.Resources.Resources.inetcpl_4487_16
        Me.mnuGiaTBFromEtaCloud.Name = "mnuGiaTBFromEtaCloud"
        Me.mnuGiaTBFromEtaCloud.Size = New System.Drawing.Size(362, 26)
        Me.mnuGiaTBFromEtaCloud.Text = "Lắp giá thông báo từ cơ sở dữ liệu"
        '
        'mnu_LoadGiaTBFromExcel
        '
        Me.mnu_LoadGiaTBFromExcel.Image = Global.RenreDex.My.Resources.Resources.icon_excel
        Me.mnu_LoadGiaTBFromExcel.Name = "mnu_LoadGiaTBFromExcel"
        Me.mnu_LoadGiaTBFromExcel.Size = New System.Drawing.Size(362, 26)
        Me.mnu_LoadGiaTBFromExcel.Text = "Lấy giá thông báo từ file Excel..."
        '
        'mnu_LoadGiaTB
        '
        Me.mnu_LoadGiaTB.Image = Global.RenreDex.My.Resources.Resources.Open2
        Me.mnu_LoadGiaTB.Name = "mnu_LoadGiaTB"
        Me.mnu_LoadGiaTB.Size = New System.Drawing.Size(362, 26)
        Me.mnu_LoadGiaTB.Text = "Lắp giá thông báo từ file giá"
        '
        'mnu_SaveGiaTB
        '
        Me.mnu_SaveGiaTB.Image = Global.RenreDex.My.Resources.Resources.Save
        Me.mnu_SaveGiaTB.Name = "mnu_SaveGiaTB"
        Me.mnu_SaveGiaTB.Size = New System.Drawing.Size(362, 26)
        Me.mnu_SaveGiaTB.Text = "Lưu bảng giá thông báo ra file giá"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(359, 6)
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
        Me.mnu_LoadGiaFromDGE.Image = Global.RenreDex.My.Resources.Resources._1336611080_data_transport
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
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(359, 6)
        '
        'mnu_ChonPPTinh
        '
        Me.mnu_ChonPPTinh.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPP_NhapTay, Me.mnuPP_BuGia, Me.mnuPP_TrucTiep, Me.mnuPP_NhanHeSo, Me.mnuPP_NhanHeSoVaBuGia})
        Me.mnu_ChonPPTinh.Name = "mnu_ChonPPTinh"
        Me.mnu_ChonPPTinh.Size = New System.Drawing.Size(362, 26)
        Me.mnu_ChonPPTinh.Text = "Phương pháp tính giá ca máy"
        '
        'mnuPP_NhapTay
        '
        Me.mnuPP_NhapTay.Name = "mnuPP_NhapTay"
        Me.mnuPP_NhapTay.Size = New System.Drawing.Size(206, 26)
        Me.mnuPP_NhapTay.Text = "Nhập tay"
        Me.mnuPP_NhapTay.ToolTipText = "Nhập trực tiếp giá hiện trường vào cột giá hiện trường."
        '
        'mnuPP_BuGia
        '
        Me.mnuPP_BuGia.Name = "mnuPP_BuGia"
        Me.mnuPP_BuGia.Size = New System.Drawing.Size(206, 26)
        Me.mnuPP_BuGia.Text = "Bù giá"
        Me.mnuPP_BuGia.ToolTipText = "Giá hiện trường bằng giá gốc cộng với lượng bù giá được tính ở Tab Bù giá CM."
        '
        'mnuPP_TrucTiep
        '
        Me.mnuPP_TrucTiep.Name = "mnuPP_TrucTiep"
        Me.mnuPP_TrucTiep.Size = New System.Drawing.Size(206, 26)
        Me.mnuPP_TrucTiep.Text = "Tính trực tiếp"
        Me.mnuPP_TrucTiep.ToolTipText = "Giá hiện trường được tính trực tiếp từ nguyên giá, các định mức chi phí, thợ lái " & _
    "và nhiên liệu."
        '
        'mnuPP_NhanHeSo
        '
        Me.mnuPP_NhanHeSo.Name = "mnuPP_NhanHeSo"
        Me.mnuPP_NhanHeSo.Size = New System.Drawing.Size(206, 26)
        Me.mnuPP_NhanHeSo.Text = "Nhân hệ số"
        Me.mnuPP_NhanHeSo.ToolTipText = "Giá hiện trường được tính bằng cách lấy giá gốc nhân với hệ số điều chỉnh."
        '
        'mnuPP_NhanHeSoVaBuGia
        '
        Me.mnuPP_NhanHeSoVaBuGia.Name = "mnuPP_NhanHeSoVaBuGia"
        Me.mnuPP_NhanHeSoVaBuGia.Size = New System.Drawing.Size(206, 26)
        Me.mnuPP_NhanHeSoVaBuGia.Text = "Nhân hệ số + Bù giá"
        Me.mnuPP_NhanHeSoVaBuGia.ToolTipText = "  Ở một số địa phương, hệ số điều chỉnh giá không bao gồm điều chỉnh giá nhiên l" & _
    "iệu (hoặc thợ lái)" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "nên sau khi nhân hệ số điều chỉnh vẫn cần phải tính bù giá."
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(359, 6)
        '
        'mnu_HienBuGiaChiTiet
        '
        Me.mnu_HienBuGiaChiTiet.CheckOnClick = True
        Me.mnu_HienBuGiaChiTiet.Name = "mnu_HienBuGiaChiTiet"
        Me.mnu_HienBuGiaChiTiet.Size = New System.Drawing.Size(362, 26)
        Me.mnu_HienBuGiaChiTiet.Text = "Hiện bù giá chi tiết"
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.HScrollBar1.Location = New System.Drawing.Point(827, 0)
        Me.HScrollBar1.Maximum = 30
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(447, 21)
        Me.HScrollBar1.TabIndex = 0
        '
        'pn_Split_CheckBar
        '
        Me.pn_Split_CheckBar.BackgroundImage = Global.RenreDex.My.Resources.Resources.Grid_CheckBarH
        Me.pn_Split_CheckBar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pn_Split_CheckBar.Location = New System.Drawing.Point(740, 0)
        Me.pn_Split_CheckBar.Margin = New System.Windows.Forms.Padding(4)
        Me.pn_Split_CheckBar.Name = "pn_Split_CheckBar"
        Me.pn_Split_CheckBar.Size = New System.Drawing.Size(9, 21)
        Me.pn_Split_CheckBar.TabIndex = 15
        '
        'pn_Bottom
        '
        Me.pn_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me.pn_Bottom.BackgroundImage = Global.RenreDex.My.Resources.Resources.Grid_CheckBarH
        Me.pn_Bottom.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pn_Bottom.Controls.Add(Me.opt_NhanHeSoVaBuGia)
        Me.pn_Bottom.Controls.Add(Me.opt_NhanHeSo)
        Me.pn_Bottom.Controls.Add(Me.opt_TrucTiep)
        Me.pn_Bottom.Controls.Add(Me.opt_BuGia)
        Me.pn_Bottom.Controls.Add(Me.opt_NhapTay)
        Me.pn_Bottom.Controls.Add(Me.chk_HienGiaHT)
        Me.pn_Bottom.Controls.Add(Me.chk_HienBuGia)
        Me.pn_Bottom.Controls.Add(Me.chk_HienGiaTBxHS)
        Me.pn_Bottom.Controls.Add(Me.chk_HienGiaTB)
        Me.pn_Bottom.Controls.Add(Me.chk_HienGiaGoc)
        Me.pn_Bottom.Controls.Add(Me.pn_Split_CheckBar)
        Me.pn_Bottom.Controls.Add(Me.chk_HienMSVT)
        Me.pn_Bottom.Controls.Add(Me.chk_HienMKhac)
        Me.pn_Bottom.Controls.Add(Me.HScrollBar1)
        Me.pn_Bottom.Controls.Add(Me.Label1)
        Me.pn_Bottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pn_Bottom.Location = New System.Drawing.Point(0, 509)
        Me.pn_Bottom.Margin = New System.Windows.Forms.Padding(4)
        Me.pn_Bottom.Name = "pn_Bottom"
        Me.pn_Bottom.Padding = New System.Windows.Forms.Padding(0, 0, 23, 0)
        Me.pn_Bottom.Size = New System.Drawing.Size(1297, 21)
        Me.pn_Bottom.TabIndex = 12
        '
        'opt_NhanHeSoVaBuGia
        '
        Me.opt_NhanHeSoVaBuGia.AutoSize = True
        Me.opt_NhanHeSoVaBuGia.Location = New System.Drawing.Point(561, 1)
        Me.opt_NhanHeSoVaBuGia.Margin = New System.Windows.Forms.Padding(4)
        Me.opt_NhanHeSoVaBuGia.Name = "opt_NhanHeSoVaBuGia"
        Me.opt_NhanHeSoVaBuGia.Size = New System.Drawing.Size(158, 21)
        Me.opt_NhanHeSoVaBuGia.TabIndex = 24
        Me.opt_NhanHeSoVaBuGia.Text = "Nhân hệ số + Bù giá"
        Me.ToolTip1.SetToolTip(Me.opt_NhanHeSoVaBuGia, " Ở một số địa phương, hệ số điều chỉnh giá không bao gồm điều chỉnh giá nhiên liệ" & _
        "u (hoặc thợ lái) " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "nên sau khi nhân hệ số điều chỉnh vẫn cần phải cộng thêm bù giá nhiên " & _
        "liệu (hoặc thợ lái).")
        Me.opt_NhanHeSoVaBuGia.UseVisualStyleBackColor = True
        '
        'opt_NhanHeSo
        '
        Me.opt_NhanHeSo.AutoSize = True
        Me.opt_NhanHeSo.Location = New System.Drawing.Point(451, 1)
        Me.opt_NhanHeSo.Margin = New System.Windows.Forms.Padding(4)
        Me.opt_NhanHeSo.Name = "opt_NhanHeSo"
        Me.opt_NhanHeSo.Size = New System.Drawing.Size(102, 21)
        Me.opt_NhanHeSo.TabIndex = 23
        Me.opt_NhanHeSo.Text = "Nhân hệ số"
        Me.ToolTip1.SetToolTip(Me.opt_NhanHeSo, "Giá hiện trường được tính bằng cách lấy giá gốc nhân với hệ số điều chỉnh.")
        Me.opt_NhanHeSo.UseVisualStyleBackColor = True
        '
        'opt_TrucTiep
        '
        Me.opt_TrucTiep.AutoSize = True
        Me.opt_TrucTiep.Location = New System.Drawing.Point(329, 1)
        Me.opt_TrucTiep.Margin = New System.Windows.Forms.Padding(4)
        Me.opt_TrucTiep.Name = "opt_TrucTiep"
        Me.opt_TrucTiep.Size = New System.Drawing.Size(112, 21)
        Me.opt_TrucTiep.TabIndex = 22
        Me.opt_TrucTiep.Text = "Tính trực tiếp"
        Me.ToolTip1.SetToolTip(Me.opt_TrucTiep, "Giá hiện trường được tính trực tiếp từ nguyên giá, các định mức chi phí, thợ lái " & _
        "và nhiên liệu.")
        Me.opt_TrucTiep.UseVisualStyleBackColor = True
        '
        'opt_BuGia
        '
        Me.opt_BuGia.AutoSize = True
        Me.opt_BuGia.Location = New System.Drawing.Point(253, 1)
        Me.opt_BuGia.Margin = New System.Windows.Forms.Padding(4)
        Me.opt_BuGia.Name = "opt_BuGia"
        Me.opt_BuGia.Size = New System.Drawing.Size(69, 21)
        Me.opt_BuGia.TabIndex = 21
        Me.opt_BuGia.Text = "Bù giá"
        Me.ToolTip1.SetToolTip(Me.opt_BuGia, "Giá hiện trường bằng giá gốc cộng với lượng bù giá được tính ở Tab Bù giá CM.")
        Me.opt_BuGia.UseVisualStyleBackColor = True
        '
        'opt_NhapTay
        '
        Me.opt_NhapTay.AutoSize = True
        Me.opt_NhapTay.Checked = True
        Me.opt_NhapTay.Location = New System.Drawing.Point(160, 1)
        Me.opt_NhapTay.Margin = New System.Windows.Forms.Padding(4)
        Me.opt_NhapTay.Name = "opt_NhapTay"
        Me.opt_NhapTay.Size = New System.Drawing.Size(86, 21)
        Me.opt_NhapTay.TabIndex = 20
        Me.opt_NhapTay.TabStop = True
        Me.opt_NhapTay.Text = "Nhập tay"
        Me.ToolTip1.SetToolTip(Me.opt_NhapTay, "Nhập trực tiếp giá hiện trường vào cột giá hiện trường.")
        Me.opt_NhapTay.UseVisualStyleBackColor = True
        '
        'chk_HienGiaHT
        '
        Me.chk_HienGiaHT.AutoSize = True
        Me.chk_HienGiaHT.Checked = True
        Me.chk_HienGiaHT.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienGiaHT.Location = New System.Drawing.Point(887, 2)
        Me.chk_HienGiaHT.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienGiaHT.Name = "chk_HienGiaHT"
        Me.chk_HienGiaHT.Size = New System.Drawing.Size(75, 21)
        Me.chk_HienGiaHT.TabIndex = 14
        Me.chk_HienGiaHT.Text = "Giá HT"
        Me.chk_HienGiaHT.UseVisualStyleBackColor = True
        Me.chk_HienGiaHT.Visible = False
        '
        'chk_HienBuGia
        '
        Me.chk_HienBuGia.AutoSize = True
        Me.chk_HienBuGia.Checked = True
        Me.chk_HienBuGia.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienBuGia.Location = New System.Drawing.Point(852, 1)
        Me.chk_HienBuGia.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienBuGia.Name = "chk_HienBuGia"
        Me.chk_HienBuGia.Size = New System.Drawing.Size(70, 21)
        Me.chk_HienBuGia.TabIndex = 19
        Me.chk_HienBuGia.Text = "Bù giá"
        Me.chk_HienBuGia.UseVisualStyleBackColor = True
        Me.chk_HienBuGia.Visible = False
        '
        'chk_HienGiaTBxHS
        '
        Me.chk_HienGiaTBxHS.AutoSize = True
        Me.chk_HienGiaTBxHS.Location = New System.Drawing.Point(831, 2)
        Me.chk_HienGiaTBxHS.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienGiaTBxHS.Name = "chk_HienGiaTBxHS"
        Me.chk_HienGiaTBxHS.Size = New System.Drawing.Size(107, 21)
        Me.chk_HienGiaTBxHS.TabIndex = 18
        Me.chk_HienGiaTBxHS.Text = "Giá TB x HS"
        Me.chk_HienGiaTBxHS.UseVisualStyleBackColor = True
        Me.chk_HienGiaTBxHS.Visible = False
        '
        'chk_HienGiaTB
        '
        Me.chk_HienGiaTB.AutoSize = True
        Me.chk_HienGiaTB.Checked = True
        Me.chk_HienGiaTB.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienGiaTB.Location = New System.Drawing.Point(813, 4)
        Me.chk_HienGiaTB.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienGiaTB.Name = "chk_HienGiaTB"
        Me.chk_HienGiaTB.Size = New System.Drawing.Size(74, 21)
        Me.chk_HienGiaTB.TabIndex = 11
        Me.chk_HienGiaTB.Text = "Giá TB"
        Me.chk_HienGiaTB.UseVisualStyleBackColor = True
        Me.chk_HienGiaTB.Visible = False
        '
        'chk_HienGiaGoc
        '
        Me.chk_HienGiaGoc.AutoSize = True
        Me.chk_HienGiaGoc.Checked = True
        Me.chk_HienGiaGoc.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienGiaGoc.Location = New System.Drawing.Point(795, 4)
        Me.chk_HienGiaGoc.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienGiaGoc.Name = "chk_HienGiaGoc"
        Me.chk_HienGiaGoc.Size = New System.Drawing.Size(79, 21)
        Me.chk_HienGiaGoc.TabIndex = 9
        Me.chk_HienGiaGoc.Text = "Giá gốc"
        Me.chk_HienGiaGoc.UseVisualStyleBackColor = True
        Me.chk_HienGiaGoc.Visible = False
        '
        'chk_HienMSVT
        '
        Me.chk_HienMSVT.AutoSize = True
        Me.chk_HienMSVT.Checked = True
        Me.chk_HienMSVT.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chk_HienMSVT.Location = New System.Drawing.Point(783, 4)
        Me.chk_HienMSVT.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienMSVT.Name = "chk_HienMSVT"
        Me.chk_HienMSVT.Size = New System.Drawing.Size(68, 21)
        Me.chk_HienMSVT.TabIndex = 12
        Me.chk_HienMSVT.Text = "MSVT"
        Me.chk_HienMSVT.UseVisualStyleBackColor = True
        Me.chk_HienMSVT.Visible = False
        '
        'chk_HienMKhac
        '
        Me.chk_HienMKhac.AutoSize = True
        Me.chk_HienMKhac.Enabled = False
        Me.chk_HienMKhac.Location = New System.Drawing.Point(756, 1)
        Me.chk_HienMKhac.Margin = New System.Windows.Forms.Padding(4)
        Me.chk_HienMKhac.Name = "chk_HienMKhac"
        Me.chk_HienMKhac.Size = New System.Drawing.Size(123, 21)
        Me.chk_HienMKhac.TabIndex = 8
        Me.chk_HienMKhac.Text = "Hiện máy khác"
        Me.chk_HienMKhac.UseVisualStyleBackColor = True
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
        'txt_Focus
        '
        Me.txt_Focus.BackColor = System.Drawing.Color.White
        Me.txt_Focus.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_Focus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.txt_Focus.Location = New System.Drawing.Point(49, 31)
        Me.txt_Focus.Margin = New System.Windows.Forms.Padding(4)
        Me.txt_Focus.Name = "txt_Focus"
        Me.txt_Focus.Size = New System.Drawing.Size(104, 29)
        Me.txt_Focus.TabIndex = 7
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.VScrollBar1.LargeChange = 1
        Me.VScrollBar1.Location = New System.Drawing.Point(6, 0)
        Me.VScrollBar1.Maximum = 10
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(17, 509)
        Me.VScrollBar1.TabIndex = 0
        '
        'pn_Right
        '
        Me.pn_Right.Controls.Add(Me.VScrollBar1)
        Me.pn_Right.Dock = System.Windows.Forms.DockStyle.Right
        Me.pn_Right.Location = New System.Drawing.Point(1274, 0)
        Me.pn_Right.Margin = New System.Windows.Forms.Padding(4)
        Me.pn_Right.Name = "pn_Right"
        Me.pn_Right.Size = New System.Drawing.Size(23, 509)
        Me.pn_Right.TabIndex = 11
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.txt_Focus)
        Me.Panel1.Controls.Add(Me.Pic_Main)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1274, 509)
        Me.Panel1.TabIndex = 13
        '
        'TimerStartUp
        '
        Me.TimerStartUp.Interval = 10
        '
        'GridGiaM
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pn_Right)
        Me.Controls.Add(Me.pn_Bottom)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "GridGiaM"
        Me.Size = New System.Drawing.Size(1297, 530)
        CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CMS_Grid.ResumeLayout(False)
        Me.pn_Bottom.ResumeLayout(False)
        Me.pn_Bottom.PerformLayout()
        Me.pn_Right.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
