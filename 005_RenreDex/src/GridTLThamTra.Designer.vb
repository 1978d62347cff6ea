''' <summary>
''' Written for the build: the review sheet's files declare its controls and fields but hold no
''' constructor or InitializeComponent; this part creates them (column layout and indexes as the
''' same sheet's other version in 010 sets them).
''' </summary>
Partial Class GridTLThamTra
    Inherits System.Windows.Forms.UserControl

    Private components As System.ComponentModel.IContainer

    Public Sub New()
        mStringFormats.MakeStrFormat()
        ColWidths = New Integer() {40, 35, 85, 540, 65, 0, 0, 0, 0, 0, 0, 0, 85, 80, 0, 80, 80, 0, 0, 0, 0, 0, 0, 0}
        HeaderFont = New Font("Arial", 10.0!, FontStyle.Regular, GraphicsUnit.Point)
        HeaderGridPen = New Pen(Color.FromArgb(126, 125, 104))
        GridDotPen = New Pen(Color.Black)
        SheetView = New MiraLio.cSheetView()
        ColIndex_State = 0 : ColIndex_STT = 1 : ColIndex_MSCV = 2 : ColIndex_TenCV = 3 : ColIndex_DVTinh = 4
        ColIndex_TenCK = 5 : ColIndex_SoCK = 6 : ColIndex_Dai = 7 : ColIndex_Rong = 8 : ColIndex_Cao = 9
        ColIndex_HSPhu = 10 : ColIndex_KLPhu = 11 : ColIndex_KL = 12 : ColIndex_DGVL = 13 : ColIndex_DGM = 16 : ColIndex_HSM = 23
        StartSelectedCell = New MiraLio.WelroVan.Range(-1, -1, 1, 1)
        MouseMode = ""
        FrontX = -1
        MouseDownColumn = -1
        LastViewColumn = -1
        LastVisibleColumn = -1
        ViewDataRowCountMax = 10
        VScrollMap = New Hashtable()
        DataClear()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.CMS_Grid = New ContextMenuStrip(Me.components)
        Me.mnu_Cut = New ToolStripMenuItem("Cắt")
        Me.mnu_Copy = New ToolStripMenuItem("Sao chép")
        Me.mnu_Paste = New ToolStripMenuItem("Dán")
        Me.ToolStripSeparator1 = New ToolStripSeparator()
        Me.mnu_RowInsert = New ToolStripMenuItem("Chèn dòng")
        Me.mnu_RowRemove = New ToolStripMenuItem("Xóa dòng")
        Me.CMS_Grid.Items.AddRange(New ToolStripItem() {Me.mnu_Cut, Me.mnu_Copy, Me.mnu_Paste, Me.ToolStripSeparator1, Me.mnu_RowInsert, Me.mnu_RowRemove})
        Me.CMS_State = New ContextMenuStrip(Me.components)
        Me.mnuS_OK = New ToolStripMenuItem("Đúng")
        Me.mnuS_Warnning = New ToolStripMenuItem("Chưa thẩm định")
        Me.mnuS_Error = New ToolStripMenuItem("Sai")
        Me.ToolStripSeparator3 = New ToolStripSeparator()
        Me.mnus_Clear = New ToolStripMenuItem("Xóa đánh dấu")
        Me.CMS_State.Items.AddRange(New ToolStripItem() {Me.mnuS_OK, Me.mnuS_Warnning, Me.mnuS_Error, Me.ToolStripSeparator3, Me.mnus_Clear})
        Me.ImageList1 = New ImageList(Me.components)
        Me.ToolTip1 = New ToolTip(Me.components)

        Me.Pic_ExpandBG = New PictureBox With {.Visible = False, .Size = New Size(9, 9)}
        Me.Pic_Main = New PictureBox With {.Dock = DockStyle.Fill, .BackColor = Color.White, .ContextMenuStrip = Me.CMS_Grid}
        Me.txt_Focus = New TextBox With {.Location = New Point(-100, 0), .Size = New Size(80, 20)}
        Me.Panel1 = New Panel With {.Dock = DockStyle.Fill}
        Me.Panel1.Controls.Add(Me.txt_Focus)
        Me.Panel1.Controls.Add(Me.Pic_ExpandBG)
        Me.Panel1.Controls.Add(Me.Pic_Main)

        Me.VScrollBar1 = New VScrollBar With {.Dock = DockStyle.Right}
        Me.HScrollBar1 = New HScrollBar With {.Dock = DockStyle.Fill, .Maximum = 23}
        Me.chkHienCV_Dung = New CheckBox With {.Text = "Hiện công tác đúng", .Checked = True, .AutoSize = True, .Dock = DockStyle.Left}
        Me.chkHienCV_ChuaTD = New CheckBox With {.Text = "Hiện công tác chưa thẩm định", .Checked = True, .AutoSize = True, .Dock = DockStyle.Left}
        Me.chkHienCV_Sai = New CheckBox With {.Text = "Hiện công tác sai", .Checked = True, .AutoSize = True, .Dock = DockStyle.Left}
        Me.pn_Bottom = New Panel With {.Dock = DockStyle.Bottom, .Height = 22}
        Me.pn_Bottom.Controls.Add(Me.HScrollBar1)
        Me.pn_Bottom.Controls.Add(Me.chkHienCV_Sai)
        Me.pn_Bottom.Controls.Add(Me.chkHienCV_ChuaTD)
        Me.pn_Bottom.Controls.Add(Me.chkHienCV_Dung)

        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.VScrollBar1)
        Me.Controls.Add(Me.pn_Bottom)
        Me.Name = "GridTLThamTra"
        Me.Size = New Size(700, 400)
    End Sub
End Class
