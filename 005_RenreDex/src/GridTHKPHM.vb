Imports System.IO
Imports RenreDex.TINH_GIA_NHAN_CONG.Class_XuLyHeSo
Imports Eta.DuToan.TN


Partial Public Class GridTHKPHM
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Holds VScrollBar1 in a 26-pixel strip docked right; the 17-pixel scrollbar is also docked
    ''' right, leaving 9 pixels blank.
    ''' </summary>
    Friend WithEvents pn_Right As System.Windows.Forms.Panel
    ''' <summary>
    ''' LargeChange is 1, so Value can reach Maximum.
    ''' </summary>
    Public WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    ''' <summary>
    ''' Added to Panel1 before Pic_Main, so it draws above the picture box that fills the panel, as
    ''' pnPPTinh_hsCPC does.
    ''' </summary>
    Public WithEvents txt_Focus As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Sits in pn_Bottom, whose 26-pixel right padding matches pn_Right's width, so it stops short
    ''' of the vertical scrollbar.
    ''' </summary>
    Public WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar
    ''' <summary>
    ''' pn_Bottom docks first across the full 1209-pixel width, then pn_Right, so this fills the
    ''' remaining 1183 by 659.
    ''' </summary>
    Friend WithEvents Panel1 As System.Windows.Forms.Panel

#Region " Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GridTHKPHM))
        Me.pn_Right = New System.Windows.Forms.Panel()
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar()
        Me.txt_Focus = New System.Windows.Forms.TextBox()
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.pnPPTinh_hsCPC = New System.Windows.Forms.Panel()
        Me.cmdApDungHSCPC = New System.Windows.Forms.Button()
        Me.txthsCPC = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtCPXDTTInput = New System.Windows.Forms.TextBox()
        Me.rbPPTinh_hsCPC_NoiSuyDA = New System.Windows.Forms.RadioButton()
        Me.rbPPTinh_hsCPC_CoDinh = New System.Windows.Forms.RadioButton()
        Me.rbPPTinh_hsCPC_NoiSuyCT = New System.Windows.Forms.RadioButton()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Pic_Main = New System.Windows.Forms.PictureBox()
        Me.CMS_Grid = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnu_Cut = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Copy = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Paste = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_Clear = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_RowAdd = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_RowDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_RowHide = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_RowUnHide = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_MauChon = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem11 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem12 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem13 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_MauOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_MauSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_LayHSCPTuHMKhac = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_HeSoCP = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_OpenHSCP = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_SaveHSCP = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnu_SignatureAreaEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnu_CoInChuKy = New System.Windows.Forms.ToolStripMenuItem()
        Me.pn_Bottom = New System.Windows.Forms.Panel()
        Me.lb_ChenhLech = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.pn_Right.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pnPPTinh_hsCPC.SuspendLayout()
        CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.CMS_Grid.SuspendLayout()
        Me.pn_Bottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'pn_Right
        '
        Me.pn_Right.Controls.Add(Me.VScrollBar1)
        Me.pn_Right.Dock = System.Windows.Forms.DockStyle.Right
        Me.pn_Right.Location = New System.Drawing.Point(1183, 0)
        Me.pn_Right.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.pn_Right.Name = "pn_Right"
        Me.pn_Right.Size = New System.Drawing.Size(26, 659)
        Me.pn_Right.TabIndex = 17
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.VScrollBar1.LargeChange = 1
        Me.VScrollBar1.Location = New System.Drawing.Point(9, 0)
        Me.VScrollBar1.Maximum = 10
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(17, 659)
        Me.VScrollBar1.TabIndex = 0
        '
        'txt_Focus
        '
        Me.txt_Focus.Font = New System.Drawing.Font("Times New Roman", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_Focus.Location = New System.Drawing.Point(39, 28)
        Me.txt_Focus.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txt_Focus.Name = "txt_Focus"
        Me.txt_Focus.Size = New System.Drawing.Size(116, 33)
        Me.txt_Focus.TabIndex = 7
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Dock = System.Windows.Forms.DockStyle.Right
        Me.HScrollBar1.LargeChange = 1
        Me.HScrollBar1.Location = New System.Drawing.Point(680, 0)
        Me.HScrollBar1.Maximum = 30
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(503, 26)
        Me.HScrollBar1.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.pnPPTinh_hsCPC)
        Me.Panel1.Controls.Add(Me.txt_Focus)
        Me.Panel1.Controls.Add(Me.Pic_Main)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1183, 659)
        Me.Panel1.TabIndex = 19
        '
        'pnPPTinh_hsCPC
        '
        Me.pnPPTinh_hsCPC.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.pnPPTinh_hsCPC.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnPPTinh_hsCPC.Controls.Add(Me.cmdApDungHSCPC)
        Me.pnPPTinh_hsCPC.Controls.Add(Me.txthsCPC)
        Me.pnPPTinh_hsCPC.Controls.Add(Me.Label1)
        Me.pnPPTinh_hsCPC.Controls.Add(Me.txtCPXDTTInput)
        Me.pnPPTinh_hsCPC.Controls.Add(Me.rbPPTinh_hsCPC_NoiSuyDA)
        Me.pnPPTinh_hsCPC.Controls.Add(Me.rbPPTinh_hsCPC_CoDinh)
        Me.pnPPTinh_hsCPC.Controls.Add(Me.rbPPTinh_hsCPC_NoiSuyCT)
        Me.pnPPTinh_hsCPC.Controls.Add(Me.RadioButton1)
        Me.pnPPTinh_hsCPC.Controls.Add(Me.Label2)
        Me.pnPPTinh_hsCPC.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnPPTinh_hsCPC.Location = New System.Drawing.Point(306, 301)
        Me.pnPPTinh_hsCPC.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.pnPPTinh_hsCPC.Name = "pnPPTinh_hsCPC"
        Me.pnPPTinh_hsCPC.Size = New System.Drawing.Size(498, 237)
        Me.pnPPTinh_hsCPC.TabIndex = 8
        Me.pnPPTinh_hsCPC.Visible = False
        '
        'cmdApDungHSCPC
        '
        Me.cmdApDungHSCPC.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdApDungHSCPC.Image = My.Resources.Resources.Ok
        Me.cmdApDungHSCPC.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdApDungHSCPC.Location = New System.Drawing.Point(336, 188)
        Me.cmdApDungHSCPC.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.cmdApDungHSCPC.Name = "cmdApDungHSCPC"
        Me.cmdApDungHSCPC.Size = New System.Drawing.Size(143, 39)
        Me.cmdApDungHSCPC.TabIndex = 3
        Me.cmdApDungHSCPC.Text = "    Áp dụng"
        Me.cmdApDungHSCPC.UseVisualStyleBackColor = True
        '
        'txthsCPC
        '
        Me.txthsCPC.Enabled = False
        Me.txthsCPC.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txthsCPC.Location = New System.Drawing.Point(273, 66)
        Me.txthsCPC.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txthsCPC.Name = "txthsCPC"
        Me.txthsCPC.Size = New System.Drawing.Size(120, 29)
        Me.txthsCPC.TabIndex = 1
        Me.txthsCPC.Text = "6,5%"
        Me.txthsCPC.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 5)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(283, 22)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Cách tính hệ số chi phí chung:"
        '
        'txtCPXDTTInput
        '
        Me.txtCPXDTTInput.Enabled = False
        Me.txtCPXDTTInput.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCPXDTTInput.Location = New System.Drawing.Point(63, 141)
        Me.txtCPXDTTInput.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.txtCPXDTTInput.Name = "txtCPXDTTInput"
        Me.txtCPXDTTInput.Size = New System.Drawing.Size(239, 29)
        Me.txtCPXDTTInput.TabIndex = 1
        Me.txtCPXDTTInput.Text = "15.000.000.000"
        Me.txtCPXDTTInput.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ToolTip1.SetToolTip(Me.txtCPXDTTInput, "Nhập 'Chi phí xây dựng trước thuế trong tổng mức đầu tư xây dựng của dự án được duy" &
        "ệt' vào đây")
        '
        'rbPPTinh_hsCPC_NoiSuyDA
        '
        Me.rbPPTinh_hsCPC_NoiSuyDA.AutoSize = True
        Me.rbPPTinh_hsCPC_NoiSuyDA.Location = New System.Drawing.Point(33, 105)
        Me.rbPPTinh_hsCPC_NoiSuyDA.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.rbPPTinh_hsCPC_NoiSuyDA.Name = "rbPPTinh_hsCPC_NoiSuyDA"
        Me.rbPPTinh_hsCPC_NoiSuyDA.Size = New System.Drawing.Size(420, 26)
        Me.rbPPTinh_hsCPC_NoiSuyDA.TabIndex = 0
        Me.rbPPTinh_hsCPC_NoiSuyDA.Text = "Nội suy theo CPXD trước thuế người dùng nhập:"
        Me.rbPPTinh_hsCPC_NoiSuyDA.UseVisualStyleBackColor = True
        '
        'rbPPTinh_hsCPC_CoDinh
        '
        Me.rbPPTinh_hsCPC_CoDinh.AutoSize = True
        Me.rbPPTinh_hsCPC_CoDinh.Location = New System.Drawing.Point(33, 68)
        Me.rbPPTinh_hsCPC_CoDinh.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.rbPPTinh_hsCPC_CoDinh.Name = "rbPPTinh_hsCPC_CoDinh"
        Me.rbPPTinh_hsCPC_CoDinh.Size = New System.Drawing.Size(221, 26)
        Me.rbPPTinh_hsCPC_CoDinh.TabIndex = 0
        Me.rbPPTinh_hsCPC_CoDinh.Text = "Áp dụng hệ số cố định:"
        Me.rbPPTinh_hsCPC_CoDinh.UseVisualStyleBackColor = True
        '
        'rbPPTinh_hsCPC_NoiSuyCT
        '
        Me.rbPPTinh_hsCPC_NoiSuyCT.AutoSize = True
        Me.rbPPTinh_hsCPC_NoiSuyCT.Checked = True
        Me.rbPPTinh_hsCPC_NoiSuyCT.Location = New System.Drawing.Point(33, 31)
        Me.rbPPTinh_hsCPC_NoiSuyCT.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.rbPPTinh_hsCPC_NoiSuyCT.Name = "rbPPTinh_hsCPC_NoiSuyCT"
        Me.rbPPTinh_hsCPC_NoiSuyCT.Size = New System.Drawing.Size(425, 26)
        Me.rbPPTinh_hsCPC_NoiSuyCT.TabIndex = 0
        Me.rbPPTinh_hsCPC_NoiSuyCT.TabStop = True
        Me.rbPPTinh_hsCPC_NoiSuyCT.Text = "Nội suy theo CPXD trước thuế của công trình này"
        Me.rbPPTinh_hsCPC_NoiSuyCT.UseVisualStyleBackColor = True
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Location = New System.Drawing.Point(33, 31)
        Me.RadioButton1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(142, 26)
        Me.RadioButton1.TabIndex = 0
        Me.RadioButton1.Text = "RadioButton1"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(305, 146)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(39, 22)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "vnđ"
        '
        'Pic_Main
        '
        Me.Pic_Main.ContextMenuStrip = Me.CMS_Grid
        Me.Pic_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Pic_Main.Location = New System.Drawing.Point(0, 0)
        Me.Pic_Main.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Pic_Main.Name = "Pic_Main"
        Me.Pic_Main.Size = New System.Drawing.Size(1183, 659)
        Me.Pic_Main.TabIndex = 5
        Me.Pic_Main.TabStop = False
        '
        'CMS_Grid
        '
        Me.CMS_Grid.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.CMS_Grid.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.CMS_Grid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_Cut, Me.mnu_Copy, Me.mnu_Paste, Me.mnu_Clear, Me.ToolStripSeparator1, Me.mnu_RowAdd, Me.mnu_RowDelete, Me.ToolStripSeparator2, Me.mnu_RowHide, Me.mnu_RowUnHide, Me.ToolStripSeparator3, Me.mnu_MauChon, Me.mnu_MauOpen, Me.mnu_MauSave, Me.ToolStripSeparator4, Me.mnu_LayHSCPTuHMKhac, Me.mnu_HeSoCP, Me.mnu_OpenHSCP, Me.mnu_SaveHSCP, Me.ToolStripSeparator5, Me.mnu_SignatureAreaEdit, Me.mnu_CoInChuKy})
        Me.CMS_Grid.Name = "CMS_Grid"
        Me.CMS_Grid.Size = New System.Drawing.Size(306, 578)
        '
        'mnu_Cut
        '
        Me.mnu_Cut.Image = My.Resources.Resources.Cut
        Me.mnu_Cut.Name = "mnu_Cut"
        Me.mnu_Cut.Size = New System.Drawing.Size(305, 32)
        Me.mnu_Cut.Text = "Cut"
        '
        'mnu_Copy
        '
        Me.mnu_Copy.Image = My.Resources.Resources.CopyHS
        Me.mnu_Copy.Name = "mnu_Copy"
        Me.mnu_Copy.Size = New System.Drawing.Size(305, 32)
        Me.mnu_Copy.Text = "Copy"
        '
        'mnu_Paste
        '
        Me.mnu_Paste.Image = My.Resources.Resources.Paste
        Me.mnu_Paste.Name = "mnu_Paste"
        Me.mnu_Paste.Size = New System.Drawing.Size(305, 32)
        Me.mnu_Paste.Text = "Paste"
        '
        'mnu_Clear
        '
        Me.mnu_Clear.Name = "mnu_Clear"
        Me.mnu_Clear.Size = New System.Drawing.Size(305, 32)
        Me.mnu_Clear.Text = "Xóa nội dung"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(302, 6)
        '
        'mnu_RowAdd
        '
        Me.mnu_RowAdd.Name = "mnu_RowAdd"
        Me.mnu_RowAdd.Size = New System.Drawing.Size(305, 32)
        Me.mnu_RowAdd.Text = "Chèn dòng"
        '
        'mnu_RowDelete
        '
        Me.mnu_RowDelete.Name = "mnu_RowDelete"
        Me.mnu_RowDelete.Size = New System.Drawing.Size(305, 32)
        Me.mnu_RowDelete.Text = "Xóa dòng"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(302, 6)
        '
        'mnu_RowHide
        '
        Me.mnu_RowHide.Name = "mnu_RowHide"
        Me.mnu_RowHide.Size = New System.Drawing.Size(305, 32)
        Me.mnu_RowHide.Text = "Ẩn dòng"
        '
        'mnu_RowUnHide
        '
        Me.mnu_RowUnHide.Name = "mnu_RowUnHide"
        Me.mnu_RowUnHide.Size = New System.Drawing.Size(305, 32)
        Me.mnu_RowUnHide.Text = "Hiện dòng ẩn"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(302, 6)
        '
        'mnu_MauChon
        '
        Me.mnu_MauChon.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.ToolStripMenuItem3, Me.ToolStripMenuItem4, Me.ToolStripMenuItem5, Me.ToolStripMenuItem7, Me.ToolStripMenuItem8, Me.ToolStripMenuItem9, Me.ToolStripMenuItem10, Me.ToolStripMenuItem11, Me.ToolStripMenuItem12, Me.ToolStripMenuItem13})
        Me.mnu_MauChon.Name = "mnu_MauChon"
        Me.mnu_MauChon.Size = New System.Drawing.Size(305, 32)
        Me.mnu_MauChon.Text = "Chọn mẫu THKPHM"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(269, 34)
        Me.ToolStripMenuItem1.Text = "ToolStripMenuItem1"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(269, 34)
        Me.ToolStripMenuItem3.Text = "ToolStripMenuItem3"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(269, 34)
        Me.ToolStripMenuItem4.Text = "ToolStripMenuItem4"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(269, 34)
        Me.ToolStripMenuItem5.Text = "ToolStripMenuItem5"
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem7.Size = New System.Drawing.Size(269, 34)
        Me.ToolStripMenuItem7.Text = "ToolStripMenuItem7"
        '
        'ToolStripMenuItem8
        '
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        Me.ToolStripMenuItem8.Size = New System.Drawing.Size(269, 34)
        Me.ToolStripMenuItem8.Text = "ToolStripMenuItem8"
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        Me.ToolStripMenuItem9.Size = New System.Drawing.Size(269, 34)
        Me.ToolStripMenuItem9.Text = "ToolStripMenuItem9"
        '
        'ToolStripMenuItem10
        '
        Me.ToolStripMenuItem10.Name = "ToolStripMenuItem10"
        Me.ToolStripMenuItem10.Size = New System.Drawing.Size(269, 34)
        Me.ToolStripMenuItem10.Text = "ToolStripMenuItem10"
        '
        'ToolStripMenuItem11
        '
        Me.ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        Me.ToolStripMenuItem11.Size = New System.Drawing.Size(269, 34)
        Me.ToolStripMenuItem11.Text = "ToolStripMenuItem11"
        '
        'ToolStripMenuItem12
        '
        Me.ToolStripMenuItem12.Name = "ToolStripMenuItem12"
        Me.ToolStripMenuItem12.Size = New System.Drawing.Size(269, 34)
        Me.ToolStripMenuItem12.Text = "ToolStripMenuItem12"
        '
        'ToolStripMenuItem13
        '
        Me.ToolStripMenuItem13.Name = "ToolStripMenuItem13"
        Me.ToolStripMenuItem13.Size = New System.Drawing.Size(269, 34)
        Me.ToolStripMenuItem13.Text = "ToolStripMenuItem13"
        '
        'mnu_MauOpen
        '
        Me.mnu_MauOpen.Image = My.Resources.Resources.Open2
        Me.mnu_MauOpen.Name = "mnu_MauOpen"
        Me.mnu_MauOpen.Size = New System.Drawing.Size(305, 32)
        Me.mnu_MauOpen.Text = "Mở mẫu THKPHM từ file"
        '
        'mnu_MauSave
        '
        Me.mnu_MauSave.Image = My.Resources.Resources.Save
        Me.mnu_MauSave.Name = "mnu_MauSave"
        Me.mnu_MauSave.Size = New System.Drawing.Size(305, 32)
        Me.mnu_MauSave.Text = "Lưu mẫu THKPHM hiện tại"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(302, 6)
        '
        'mnu_LayHSCPTuHMKhac
        '
        Me.mnu_LayHSCPTuHMKhac.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem2})
        Me.mnu_LayHSCPTuHMKhac.Name = "mnu_LayHSCPTuHMKhac"
        Me.mnu_LayHSCPTuHMKhac.Size = New System.Drawing.Size(305, 32)
        Me.mnu_LayHSCPTuHMKhac.Text = "Lấy HSCP từ hạng mục khác..."
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(260, 34)
        Me.ToolStripMenuItem2.Text = "ToolStripMenuItem2"
        '
        'mnu_HeSoCP
        '
        Me.mnu_HeSoCP.Name = "mnu_HeSoCP"
        Me.mnu_HeSoCP.Size = New System.Drawing.Size(305, 32)
        Me.mnu_HeSoCP.Text = "Điều chỉnh hệ số chi phí"
        '
        'mnu_OpenHSCP
        '
        Me.mnu_OpenHSCP.Image = My.Resources.Resources.Open2
        Me.mnu_OpenHSCP.Name = "mnu_OpenHSCP"
        Me.mnu_OpenHSCP.Size = New System.Drawing.Size(305, 32)
        Me.mnu_OpenHSCP.Text = "Lấy hệ số từ file..."
        '
        'mnu_SaveHSCP
        '
        Me.mnu_SaveHSCP.Image = My.Resources.Resources.Save
        Me.mnu_SaveHSCP.Name = "mnu_SaveHSCP"
        Me.mnu_SaveHSCP.Size = New System.Drawing.Size(305, 32)
        Me.mnu_SaveHSCP.Text = "Lưu hệ số ra file..."
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(302, 6)
        '
        'mnu_SignatureAreaEdit
        '
        Me.mnu_SignatureAreaEdit.Image = CType(resources.GetObject("mnu_SignatureAreaEdit.Image"), System.Drawing.Image)
        Me.mnu_SignatureAreaEdit.Name = "mnu_SignatureAreaEdit"
        Me.mnu_SignatureAreaEdit.Size = New System.Drawing.Size(305, 32)
        Me.mnu_SignatureAreaEdit.Text = "Sửa vùng ký tên"
        '
        'mnu_CoInChuKy
        '
        Me.mnu_CoInChuKy.Checked = True
        Me.mnu_CoInChuKy.CheckOnClick = True
        Me.mnu_CoInChuKy.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnu_CoInChuKy.Name = "mnu_CoInChuKy"
        Me.mnu_CoInChuKy.Size = New System.Drawing.Size(305, 32)
        Me.mnu_CoInChuKy.Text = "Có in chữ ký"
        '
        'pn_Bottom
        '
        Me.pn_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me.pn_Bottom.Controls.Add(Me.lb_ChenhLech)
        Me.pn_Bottom.Controls.Add(Me.HScrollBar1)
        Me.pn_Bottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pn_Bottom.Location = New System.Drawing.Point(0, 659)
        Me.pn_Bottom.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.pn_Bottom.Name = "pn_Bottom"
        Me.pn_Bottom.Padding = New System.Windows.Forms.Padding(0, 0, 26, 0)
        Me.pn_Bottom.Size = New System.Drawing.Size(1209, 26)
        Me.pn_Bottom.TabIndex = 18
        '
        'lb_ChenhLech
        '
        Me.lb_ChenhLech.AutoSize = True
        Me.lb_ChenhLech.Location = New System.Drawing.Point(4, 2)
        Me.lb_ChenhLech.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lb_ChenhLech.Name = "lb_ChenhLech"
        Me.lb_ChenhLech.Size = New System.Drawing.Size(112, 20)
        Me.lb_ChenhLech.TabIndex = 2
        Me.lb_ChenhLech.Text = "lb_ChenhLech"
        '
        'GridTHKPHM
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pn_Right)
        Me.Controls.Add(Me.pn_Bottom)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "GridTHKPHM"
        Me.Size = New System.Drawing.Size(1209, 685)
        Me.pn_Right.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.pnPPTinh_hsCPC.ResumeLayout(False)
        Me.pnPPTinh_hsCPC.PerformLayout()
        CType(Me.Pic_Main, System.ComponentModel.ISupportInitialize).EndInit()
        Me.CMS_Grid.ResumeLayout(False)
        Me.pn_Bottom.ResumeLayout(False)
        Me.pn_Bottom.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
