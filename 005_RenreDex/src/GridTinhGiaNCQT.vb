Imports System.Drawing.Imaging
Imports Eta.BaoCaoQD79
Imports MiraLio.Class
Imports MiraLio.Control
Imports MiraLio.CostControl
Imports MiraLio.DataControl
Imports MiraLio.ErpControl
Imports MiraLio.FileControl
Imports MiraLio.Forms
Imports MiraLio.Helper
Imports MiraLio.Language
Imports MiraLio.Messages
Imports MiraLio.ResourceControl
Imports MiraLio.Security
Imports MiraLio.UploadData
Imports Newtonsoft.Json
Imports SpreadsheetGear
Imports System.Drawing.Drawing2D
Imports RenreDex.Import
Imports DalleRa.Calculates
Imports DalleRa.ControlGrid
Imports DalleRa.ExcelImport
Imports DalleRa.ExcelIO
Imports DalleRa.Grids
Imports DalleRa.Helpers
Imports DalleRa.Models
Imports DalleRa.Printings
Imports DalleRa.Resource
Imports DalleRa.Services
Imports DalleRa.TiepNhanCV
Imports DalleRa.TienLuongs
Imports Eta.Dulieu.BaoCao
Imports Eta.Dulieu.OnLines
Imports Eta.Dulieu.Resource
Imports Eta.Dulieu.TenCot
Imports Eta.NhanCongs.LuongCB
Imports BrameNix
Imports BrameNix.DuLieu
Imports ElriNia.ResourceControl
Imports ElriNia.Winform
Imports MivaTix
Imports MivaTix.Cores
Imports ZenriRen
Imports Eta.GiaVLs


Partial Public Class GridTinhGiaNCQT
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GridTinhGiaNCQT))
        pn_Bottom = New Panel()
        HScrollBar1 = New HScrollBar()
        chk_PC_ThuHut = New CheckBox()
        chk_PC_KhongOnDinhSX = New CheckBox()
        chk_PC_KhoanTT = New CheckBox()
        chk_PC_LuongPhu = New CheckBox()
        chk_PC_DocHai = New CheckBox()
        chk_PC_TrachNhiem = New CheckBox()
        chk_PC_LuuDong = New CheckBox()
        chk_PC_KhuVuc = New CheckBox()
        Label1 = New Label()
        txt_Focus = New TextBox()
        pn_Right = New Panel()
        VScrollBar1 = New VScrollBar()
        CMS_Grid = New ContextMenuStrip(components)
        mnu_TachNCXLvaLM = New ToolStripMenuItem()
        mnu_PCLuuDongTheoLuongTTVung = New ToolStripMenuItem()
        ToolStripSeparator2 = New ToolStripSeparator()
        mnu_CoNCXL = New ToolStripMenuItem()
        mnu_CoNCLM = New ToolStripMenuItem()
        ToolStripSeparator1 = New ToolStripSeparator()
        mnu_HienPCKV = New ToolStripMenuItem()
        mnu_HienPCLD = New ToolStripMenuItem()
        mnu_HienPCTN = New ToolStripMenuItem()
        mnu_HienPCDH = New ToolStripMenuItem()
        mnu_HienLuongPhu = New ToolStripMenuItem()
        mnu_HienKhoanTT = New ToolStripMenuItem()
        mnu_HienPCKoOnDinhSX = New ToolStripMenuItem()
        mnu_HienPCThuHut = New ToolStripMenuItem()
        Pic_Main = New PictureBox()
        Panel1 = New Panel()
        pn_ChonVungDDEELL = New Panel()
        cb_ChonVung_XaPhuong = New ComboBox()
        cb_ChonVung_QuanHuyen = New ComboBox()
        cb_ChonVung_TinhTP = New ComboBox()
        Label6 = New Label()
        Label8 = New Label()
        Label7 = New Label()
        lk_ND1032014 = New LinkLabel()
        pn_Tools = New Panel()
        Label4 = New Label()
        Label5 = New Label()
        cb_QuanHuyen = New ComboBox()
        cb_TinhTP = New ComboBox()
        Label3 = New Label()
        Label2 = New Label()
        lk_TT012015 = New LinkLabel()
        chk_TinhTheoTT012015 = New CheckBox()
        pn_ToolsHeader = New Panel()
        ToolTip1 = New ToolTip(components)
        cbLuongCBSelector = New CyriTix.LuongCB.Selector()
        ucs_LuongNCs = New uComboSelect()
        pn_Bottom.SuspendLayout()
        pn_Right.SuspendLayout()
        CMS_Grid.SuspendLayout()
        CType(Pic_Main, System.ComponentModel.ISupportInitialize).BeginInit()
        Panel1.SuspendLayout()
        pn_ChonVungDDEELL.SuspendLayout()
        pn_Tools.SuspendLayout()
        SuspendLayout()

        pn_Bottom.BackColor = SystemColors.Control
        pn_Bottom.BackgroundImage = My.Resources.Grid_CheckBarH
        pn_Bottom.BackgroundImageLayout = ImageLayout.None
        pn_Bottom.Controls.Add(HScrollBar1)
        pn_Bottom.Controls.Add(chk_PC_ThuHut)
        pn_Bottom.Controls.Add(chk_PC_KhongOnDinhSX)
        pn_Bottom.Controls.Add(chk_PC_KhoanTT)
        pn_Bottom.Controls.Add(chk_PC_LuongPhu)
        pn_Bottom.Controls.Add(chk_PC_DocHai)
        pn_Bottom.Controls.Add(chk_PC_TrachNhiem)
        pn_Bottom.Controls.Add(chk_PC_LuuDong)
        pn_Bottom.Controls.Add(chk_PC_KhuVuc)
        pn_Bottom.Controls.Add(Label1)
        pn_Bottom.Dock = DockStyle.Bottom
        pn_Bottom.Location = New Point(0, 359)
        pn_Bottom.Name = "pn_Bottom"
        pn_Bottom.Padding = New Padding(0, 0, 17, 0)
        pn_Bottom.Size = New Size(1024, 17)
        pn_Bottom.TabIndex = 18

        HScrollBar1.Dock = DockStyle.Right
        HScrollBar1.LargeChange = 1
        HScrollBar1.Location = New Point(703, 0)
        HScrollBar1.Maximum = 30
        HScrollBar1.Name = "HScrollBar1"
        HScrollBar1.Size = New Size(304, 17)
        HScrollBar1.TabIndex = 0

        chk_PC_ThuHut.AutoSize = True
        chk_PC_ThuHut.Location = New Point(623, 1)
        chk_PC_ThuHut.Name = "chk_PC_ThuHut"
        chk_PC_ThuHut.Size = New Size(63, 17)
        chk_PC_ThuHut.TabIndex = 17
        chk_PC_ThuHut.Text = "Thu hút"
        chk_PC_ThuHut.UseVisualStyleBackColor = True

        chk_PC_KhongOnDinhSX.AutoSize = True
        chk_PC_KhongOnDinhSX.Checked = True
        chk_PC_KhongOnDinhSX.CheckState = CheckState.Checked
        chk_PC_KhongOnDinhSX.Location = New Point(511, 1)
        chk_PC_KhongOnDinhSX.Name = "chk_PC_KhongOnDinhSX"
        chk_PC_KhongOnDinhSX.Size = New Size(113, 17)
        chk_PC_KhongOnDinhSX.TabIndex = 16
        chk_PC_KhongOnDinhSX.Text = "Không ổn định SX"
        chk_PC_KhongOnDinhSX.UseVisualStyleBackColor = True

        chk_PC_KhoanTT.AutoSize = True
        chk_PC_KhoanTT.Checked = True
        chk_PC_KhoanTT.CheckState = CheckState.Checked
        chk_PC_KhoanTT.Location = New Point(415, 1)
        chk_PC_KhoanTT.Name = "chk_PC_KhoanTT"
        chk_PC_KhoanTT.Size = New Size(98, 17)
        chk_PC_KhoanTT.TabIndex = 15
        chk_PC_KhoanTT.Text = "Khoán trực tiếp"
        chk_PC_KhoanTT.UseVisualStyleBackColor = True

        chk_PC_LuongPhu.AutoSize = True
        chk_PC_LuongPhu.Checked = True
        chk_PC_LuongPhu.CheckState = CheckState.Checked
        chk_PC_LuongPhu.Location = New Point(340, 1)
        chk_PC_LuongPhu.Name = "chk_PC_LuongPhu"
        chk_PC_LuongPhu.Size = New Size(77, 17)
        chk_PC_LuongPhu.TabIndex = 14
        chk_PC_LuongPhu.Text = "Lương phụ"
        chk_PC_LuongPhu.UseVisualStyleBackColor = True

        chk_PC_DocHai.AutoSize = True
        chk_PC_DocHai.Location = New Point(277, 1)
        chk_PC_DocHai.Name = "chk_PC_DocHai"
        chk_PC_DocHai.Size = New Size(63, 17)
        chk_PC_DocHai.TabIndex = 13
        chk_PC_DocHai.Text = "Độc hại"
        chk_PC_DocHai.UseVisualStyleBackColor = True

        chk_PC_TrachNhiem.AutoSize = True
        chk_PC_TrachNhiem.Location = New Point(195, 1)
        chk_PC_TrachNhiem.Name = "chk_PC_TrachNhiem"
        chk_PC_TrachNhiem.Size = New Size(85, 17)
        chk_PC_TrachNhiem.TabIndex = 12
        chk_PC_TrachNhiem.Text = "Trách nhiệm"
        chk_PC_TrachNhiem.UseVisualStyleBackColor = True

        chk_PC_LuuDong.AutoSize = True
        chk_PC_LuuDong.Checked = True
        chk_PC_LuuDong.CheckState = CheckState.Checked
        chk_PC_LuuDong.Location = New Point(127, 1)
        chk_PC_LuuDong.Name = "chk_PC_LuuDong"
        chk_PC_LuuDong.Size = New Size(72, 17)
        chk_PC_LuuDong.TabIndex = 11
        chk_PC_LuuDong.Text = "Lưu động"
        chk_PC_LuuDong.UseVisualStyleBackColor = True

        chk_PC_KhuVuc.AutoSize = True
        chk_PC_KhuVuc.Location = New Point(64, 1)
        chk_PC_KhuVuc.Name = "chk_PC_KhuVuc"
        chk_PC_KhuVuc.Size = New Size(66, 17)
        chk_PC_KhuVuc.TabIndex = 10
        chk_PC_KhuVuc.Text = "Khu vực"
        chk_PC_KhuVuc.UseVisualStyleBackColor = True

        Label1.AutoSize = True
        Label1.Font = New Font("Tahoma", 8.25!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        Label1.Location = New Point(7, 2)
        Label1.Name = "Label1"
        Label1.Size = New Size(54, 13)
        Label1.TabIndex = 9
        Label1.Text = "Phụ cấp:"

        txt_Focus.Font = New Font("Times New Roman", 11.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        txt_Focus.Location = New Point(26, 18)
        txt_Focus.Name = "txt_Focus"
        txt_Focus.Size = New Size(79, 25)
        txt_Focus.TabIndex = 7

        pn_Right.Controls.Add(VScrollBar1)
        pn_Right.Dock = DockStyle.Right
        pn_Right.Location = New Point(1007, 0)
        pn_Right.Name = "pn_Right"
        pn_Right.Size = New Size(17, 359)
        pn_Right.TabIndex = 17

        VScrollBar1.Dock = DockStyle.Right
        VScrollBar1.LargeChange = 1
        VScrollBar1.Location = New Point(0, 0)
        VScrollBar1.Maximum = 10
        VScrollBar1.Name = "VScrollBar1"
        VScrollBar1.Size = New Size(17, 359)
        VScrollBar1.TabIndex = 0

        CMS_Grid.Font = New Font("Tahoma", 8.25!)
        CMS_Grid.Items.AddRange(New ToolStripItem() {mnu_TachNCXLvaLM, mnu_PCLuuDongTheoLuongTTVung, ToolStripSeparator2, mnu_CoNCXL, mnu_CoNCLM, ToolStripSeparator1, mnu_HienPCKV, mnu_HienPCLD, mnu_HienPCTN, mnu_HienPCDH, mnu_HienLuongPhu, mnu_HienKhoanTT, mnu_HienPCKoOnDinhSX, mnu_HienPCThuHut})
        CMS_Grid.Name = "CMS_Grid"
        CMS_Grid.Size = New Size(270, 280)

        mnu_TachNCXLvaLM.Checked = True

        mnu_TachNCXLvaLM.CheckOnClick = True
        mnu_TachNCXLvaLM.CheckState = CheckState.Checked
        mnu_TachNCXLvaLM.Name = "mnu_TachNCXLvaLM"
        mnu_TachNCXLvaLM.Size = New Size(269, 22)
        mnu_TachNCXLvaLM.Text = "Tách riêng nhân công xây lắp và lái máy"

        mnu_PCLuuDongTheoLuongTTVung.CheckOnClick = True
        mnu_PCLuuDongTheoLuongTTVung.Name = "mnu_PCLuuDongTheoLuongTTVung"
        mnu_PCLuuDongTheoLuongTTVung.Size = New Size(269, 22)
        mnu_PCLuuDongTheoLuongTTVung.Text = "Phụ cấp lưu động theo lương TT vùng"

        ToolStripSeparator2.Name = "ToolStripSeparator2"
        ToolStripSeparator2.Size = New Size(266, 6)

        mnu_CoNCXL.Checked = True
        mnu_CoNCXL.CheckOnClick = True
        mnu_CoNCXL.CheckState = CheckState.Checked
        mnu_CoNCXL.Name = "mnu_CoNCXL"
        mnu_CoNCXL.Size = New Size(269, 22)
        mnu_CoNCXL.Text = "Có nhân công xây lắp"

        mnu_CoNCLM.Checked = True

        mnu_CoNCLM.CheckOnClick = True
        mnu_CoNCLM.CheckState = CheckState.Checked
        mnu_CoNCLM.Name = "mnu_CoNCLM"
        mnu_CoNCLM.Size = New Size(269, 22)
        mnu_CoNCLM.Text = "Có nhân công lái máy"

        ToolStripSeparator1.Name = "ToolStripSeparator1"
        ToolStripSeparator1.Size = New Size(266, 6)

        mnu_HienPCKV.CheckOnClick = True
        mnu_HienPCKV.Name = "mnu_HienPCKV"
        mnu_HienPCKV.Size = New Size(269, 22)
        mnu_HienPCKV.Text = "Hiện cột phụ cấp khu vực"

        mnu_HienPCLD.CheckOnClick = True
        mnu_HienPCLD.Name = "mnu_HienPCLD"
        mnu_HienPCLD.Size = New Size(269, 22)
        mnu_HienPCLD.Text = "Hiện cột phụ cấp lưu động"

        mnu_HienPCTN.CheckOnClick = True
        mnu_HienPCTN.Name = "mnu_HienPCTN"
        mnu_HienPCTN.Size = New Size(269, 22)
        mnu_HienPCTN.Text = "Hiện cột phụ cấp trách nhiệm"

        mnu_HienPCDH.CheckOnClick = True
        mnu_HienPCDH.Name = "mnu_HienPCDH"
        mnu_HienPCDH.Size = New Size(269, 22)
        mnu_HienPCDH.Text = "Hiện cột phụ cấp độc hại"

        mnu_HienLuongPhu.CheckOnClick = True
        mnu_HienLuongPhu.Name = "mnu_HienLuongPhu"
        mnu_HienLuongPhu.Size = New Size(269, 22)
        mnu_HienLuongPhu.Text = "Hiện cột lương phụ"

        mnu_HienKhoanTT.CheckOnClick = True
        mnu_HienKhoanTT.Name = "mnu_HienKhoanTT"
        mnu_HienKhoanTT.Size = New Size(269, 22)
        mnu_HienKhoanTT.Text = "Hiện cột phụ cấp khoán trực tiếp"

        mnu_HienPCKoOnDinhSX.CheckOnClick = True
        mnu_HienPCKoOnDinhSX.Name = "mnu_HienPCKoOnDinhSX"
        mnu_HienPCKoOnDinhSX.Size = New Size(269, 22)
        mnu_HienPCKoOnDinhSX.Text = "Hiện cột phụ cấp không ổn định sản xuất"

        mnu_HienPCThuHut.CheckOnClick = True
        mnu_HienPCThuHut.Name = "mnu_HienPCThuHut"
        mnu_HienPCThuHut.Size = New Size(269, 22)
        mnu_HienPCThuHut.Text = "Hiện cột phụ cấp thu hút"

        Pic_Main.ContextMenuStrip = CMS_Grid
        Pic_Main.Dock = DockStyle.Fill
        Pic_Main.Location = New Point(0, 0)
        Pic_Main.Name = "Pic_Main"
        Pic_Main.Size = New Size(1007, 359)
        Pic_Main.TabIndex = 5
        Pic_Main.TabStop = False

        Panel1.Controls.Add(cbLuongCBSelector)
        Panel1.Controls.Add(ucs_LuongNCs)
        Panel1.Controls.Add(pn_ChonVungDDEELL)
        Panel1.Controls.Add(pn_Tools)
        Panel1.Controls.Add(txt_Focus)
        Panel1.Controls.Add(Pic_Main)
        Panel1.Dock = DockStyle.Fill
        Panel1.Location = New Point(0, 0)
        Panel1.Name = "Panel1"
        Panel1.Size = New Size(1007, 359)
        Panel1.TabIndex = 19

        pn_ChonVungDDEELL.BackColor = Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(255, Byte), Integer))
        pn_ChonVungDDEELL.Controls.Add(cb_ChonVung_XaPhuong)
        pn_ChonVungDDEELL.Controls.Add(cb_ChonVung_QuanHuyen)
        pn_ChonVungDDEELL.Controls.Add(cb_ChonVung_TinhTP)
        pn_ChonVungDDEELL.Controls.Add(Label6)
        pn_ChonVungDDEELL.Controls.Add(Label8)
        pn_ChonVungDDEELL.Controls.Add(Label7)
        pn_ChonVungDDEELL.Controls.Add(lk_ND1032014)
        pn_ChonVungDDEELL.Font = New Font("Tahoma", 9.0!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        pn_ChonVungDDEELL.Location = New Point(420, 134)
        pn_ChonVungDDEELL.Name = "pn_ChonVungDDEELL"
        pn_ChonVungDDEELL.Size = New Size(325, 85)
        pn_ChonVungDDEELL.TabIndex = 9
        pn_ChonVungDDEELL.Visible = False

        cb_ChonVung_XaPhuong.DropDownStyle = ComboBoxStyle.DropDownList
        cb_ChonVung_XaPhuong.FormattingEnabled = True
        cb_ChonVung_XaPhuong.Location = New Point(84, 57)
        cb_ChonVung_XaPhuong.Name = "cb_ChonVung_XaPhuong"
        cb_ChonVung_XaPhuong.Size = New Size(234, 22)
        cb_ChonVung_XaPhuong.TabIndex = 11

        cb_ChonVung_QuanHuyen.DropDownStyle = ComboBoxStyle.DropDownList
        cb_ChonVung_QuanHuyen.FormattingEnabled = True
        cb_ChonVung_QuanHuyen.Location = New Point(84, 31)
        cb_ChonVung_QuanHuyen.Name = "cb_ChonVung_QuanHuyen"
        cb_ChonVung_QuanHuyen.Size = New Size(234, 22)
        cb_ChonVung_QuanHuyen.TabIndex = 10

        cb_ChonVung_TinhTP.DropDownStyle = ComboBoxStyle.DropDownList
        cb_ChonVung_TinhTP.FormattingEnabled = True
        cb_ChonVung_TinhTP.Location = New Point(84, 5)
        cb_ChonVung_TinhTP.Name = "cb_ChonVung_TinhTP"
        cb_ChonVung_TinhTP.Size = New Size(234, 22)
        cb_ChonVung_TinhTP.TabIndex = 8

        Label6.AutoSize = True
        Label6.Location = New Point(7, 34)
        Label6.Name = "Label6"
        Label6.Size = New Size(79, 14)
        Label6.TabIndex = 9
        Label6.Text = "Quận/huyện:"

        Label8.AutoSize = True
        Label8.Location = New Point(7, 60)
        Label8.Name = "Label8"
        Label8.Size = New Size(72, 14)
        Label8.TabIndex = 7
        Label8.Text = "Xã/Phường:"

        Label7.AutoSize = True
        Label7.Location = New Point(7, 8)
        Label7.Name = "Label7"
        Label7.Size = New Size(55, 14)
        Label7.TabIndex = 7
        Label7.Text = "Tỉnh/TP:"

        lk_ND1032014.AutoSize = True
        lk_ND1032014.LinkBehavior = LinkBehavior.HoverUnderline
        lk_ND1032014.LinkColor = Color.Gray
        lk_ND1032014.Location = New Point(51, 98)
        lk_ND1032014.Name = "lk_ND1032014"
        lk_ND1032014.Size = New Size(258, 14)
        lk_ND1032014.TabIndex = 9
        lk_ND1032014.TabStop = True
        lk_ND1032014.Text = "(Phân vùng theo Nghị Định 103/2014/NĐ-CP)"

        pn_Tools.BackColor = Color.White
        pn_Tools.Controls.Add(Label4)
        pn_Tools.Controls.Add(Label5)
        pn_Tools.Controls.Add(cb_QuanHuyen)
        pn_Tools.Controls.Add(cb_TinhTP)
        pn_Tools.Controls.Add(Label3)
        pn_Tools.Controls.Add(Label2)
        pn_Tools.Controls.Add(lk_TT012015)
        pn_Tools.Controls.Add(chk_TinhTheoTT012015)
        pn_Tools.Controls.Add(pn_ToolsHeader)
        pn_Tools.Font = New Font("Tahoma", 9.0!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        pn_Tools.Location = New Point(10, 317)
        pn_Tools.Name = "pn_Tools"
        pn_Tools.Padding = New Padding(1)
        pn_Tools.Size = New Size(265, 36)
        pn_Tools.TabIndex = 8
        pn_Tools.Visible = False

        Label4.AutoSize = True
        Label4.Location = New Point(4, 99)
        Label4.Name = "Label4"
        Label4.Size = New Size(163, 14)
        Label4.TabIndex = 7
        Label4.Text = "Mức lương đầu vào:"

        Label5.AutoSize = True
        Label5.Font = New Font("Tahoma", 9.0!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        Label5.ForeColor = Color.Red
        Label5.Location = New Point(165, 99)
        Label5.Name = "Label5"
        Label5.Size = New Size(98, 14)
        Label5.TabIndex = 8
        Label5.Text = "2.350.000 vnđ"

        cb_QuanHuyen.DropDownStyle = ComboBoxStyle.DropDownList
        cb_QuanHuyen.FormattingEnabled = True
        cb_QuanHuyen.Location = New Point(83, 69)
        cb_QuanHuyen.Name = "cb_QuanHuyen"
        cb_QuanHuyen.Size = New Size(176, 22)
        cb_QuanHuyen.TabIndex = 6

        cb_TinhTP.DropDownStyle = ComboBoxStyle.DropDownList
        cb_TinhTP.FormattingEnabled = True
        cb_TinhTP.Items.AddRange(New Object() {"(Chọn Tỉnh/Thành phố)", "An Giang", "Bà Rịa - Vũng Tàu", "Bình Định", "Bình Dương", "Bình Phước", "Bình Thuận", "Bắc Giang", "Bắc Kạn", "Bắc Ninh", "Bạc Liêu", "Bến Tre", "Cà Mau", "Cao Bằng", "Cần Thơ", "Đăknông", "Đà Nẵng", "Đắc Lắk", "Đồng Nai", "Đồng Tháp", "Điện Biên", "Gia Lai", "Hà Giang", "Hà Nam", "Hà Nội", "Hà Tĩnh", "Hải Dương", "Hải Phòng", "Hồ Chí Minh", "Hậu Giang", "Hưng Yên", "Hoà Bình", "Huế", "Khánh Hoà", "Kiên Giang", "Kon Tum", "Lâm Đồng", "Lào Cai", "Lạng Sơn", "Lai Châu", "Long An", "Nam Định", "Nghệ An", "Ninh Bình", "Ninh Thuận", "Phú Thọ", "Phú Yên", "Quảng Bình", "Quảng Nam", "Quảng Ngãi", "Quảng Ninh", "Quảng Trị", "Sơn La", "Sóc Trăng", "Tây Ninh", "Thái Bình", "Thái Nguyên", "Thanh Hoá", "Tiền Giang", "Trà Vinh", "Tuyên Quang", "Vĩnh Long", "Vĩnh Phúc", "Yên Bái"})
        cb_TinhTP.Location = New Point(83, 43)
        cb_TinhTP.Name = "cb_TinhTP"
        cb_TinhTP.Size = New Size(176, 22)
        cb_TinhTP.TabIndex = 4


        Label3.AutoSize = True
        Label3.Location = New Point(4, 72)
        Label3.Name = "Label3"
        Label3.Size = New Size(79, 14)
        Label3.TabIndex = 5
        Label3.Text = "Quận/huyện:"

        Label2.AutoSize = True
        Label2.Location = New Point(4, 46)
        Label2.Name = "Label2"
        Label2.Size = New Size(55, 14)
        Label2.TabIndex = 3
        Label2.Text = "Tỉnh/TP:"

        lk_TT012015.AutoSize = True
        lk_TT012015.BackColor = Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(255, Byte), Integer))
        lk_TT012015.Font = New Font("Tahoma", 9.0!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        lk_TT012015.LinkBehavior = LinkBehavior.HoverUnderline
        lk_TT012015.LinkColor = Color.Black
        lk_TT012015.Location = New Point(128, 15)
        lk_TT012015.Name = "lk_TT012015"
        lk_TT012015.Size = New Size(131, 14)
        lk_TT012015.TabIndex = 2
        lk_TT012015.TabStop = True
        lk_TT012015.Text = "TT 01/2015/TT-BXD"
        ToolTip1.SetToolTip(lk_TT012015, "Thông tư số 01/2015/TT-BXD ngày 20/03/2015 của Bộ Xây dựng")


        chk_TinhTheoTT012015.AutoSize = True
        chk_TinhTheoTT012015.BackColor = Color.FromArgb(CType(CType(232, Byte), Integer), CType(CType(232, Byte), Integer), CType(CType(255, Byte), Integer))
        chk_TinhTheoTT012015.Font = New Font("Tahoma", 9.0!, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
        chk_TinhTheoTT012015.Location = New Point(7, 13)
        chk_TinhTheoTT012015.Name = "chk_TinhTheoTT012015"
        chk_TinhTheoTT012015.Size = New Size(127, 18)
        chk_TinhTheoTT012015.TabIndex = 1
        chk_TinhTheoTT012015.Text = "Tính giá NC theo"
        chk_TinhTheoTT012015.UseVisualStyleBackColor = False
        'pn_ToolsHeader
        pn_ToolsHeader.BackColor = Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        pn_ToolsHeader.Cursor = Cursors.SizeAll
        pn_ToolsHeader.Dock = DockStyle.Top
        pn_ToolsHeader.Location = New Point(1, 1)
        pn_ToolsHeader.Name = "pn_ToolsHeader"
        pn_ToolsHeader.Size = New Size(263, 8)
        pn_ToolsHeader.TabIndex = 0

        cbLuongCBSelector.Location = New Point(211, 46)
        cbLuongCBSelector.Name = "cbLuongCBSelector"
        cbLuongCBSelector.Size = New Size(206, 22)
        cbLuongCBSelector.TabIndex = 11
        cbLuongCBSelector.TinhTP = Nothing
        cbLuongCBSelector.Visible = False

        'ucs_LuongNCs
        ucs_LuongNCs.BackColor = Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        ucs_LuongNCs.BackgroundImage = CType(resources.GetObject("ucs_LuongNCs.BackgroundImage"), Image)
        ucs_LuongNCs.BackgroundImageLayout = ImageLayout.None
        ucs_LuongNCs.Label = "Lương NC tính theo:"
        ucs_LuongNCs.Location = New Point(10, 283)
        ucs_LuongNCs.Name = "ucs_LuongNCs"
        ucs_LuongNCs.SelectedIndex = -1
        ucs_LuongNCs.Size = New Size(325, 28)
        ucs_LuongNCs.TabIndex = 10

        AutoScaleDimensions = New SizeF(6.0!, 13.0!)
        AutoScaleMode = AutoScaleMode.Font
        Controls.Add(Panel1)
        Controls.Add(pn_Right)
        Controls.Add(pn_Bottom)
        Name = "GridTinhGiaNC"
        Size = New Size(1024, 376)
        pn_Bottom.ResumeLayout(False)
        pn_Bottom.PerformLayout()
        pn_Right.ResumeLayout(False)
        CMS_Grid.ResumeLayout(False)
        CType(Pic_Main, System.ComponentModel.ISupportInitialize).EndInit()
        Panel1.ResumeLayout(False)
        Panel1.PerformLayout()
        pn_ChonVungDDEELL.ResumeLayout(False)
        pn_ChonVungDDEELL.PerformLayout()
        pn_Tools.ResumeLayout(False)
        pn_Tools.PerformLayout()
        ResumeLayout(False)

    End Sub

End Class
