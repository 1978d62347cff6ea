' Written for the build (the first commit has no uToolBar): Form1's tool bars, in their plainest working form,
' from what Form1 and the sheets call on them: the standard bar (its buttons run Form1's menu commands) and the
' unit-price bar (province cb_TinhTP, price sets cb_DonGia).
Imports System.Windows.Forms

Public Class uToolBar
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents TS_Standard As ToolStrip
    Friend WithEvents TS_DonGia As ToolStrip
    Friend WithEvents cb_TinhTP As ComboBox
    Friend WithEvents cb_DonGia As DonGiaComboBox
    Friend WithEvents cmd_ThamTra As ToolStripButton

    Public Sub New()
        TS_Standard = New ToolStrip With {.Dock = DockStyle.Left, .GripStyle = ToolStripGripStyle.Hidden, .AutoSize = True}
        AddButton("Tạo mới", My.Resources.NewProject, "mnu_NewCT")
        AddButton("Mở", My.Resources.Open2, "mnu_Open")
        AddButton("Lưu", My.Resources.Save, "mnu_Save")
        TS_Standard.Items.Add(New ToolStripSeparator)
        AddButton("Hoàn tác", My.Resources.undo, "mnu_Undo")
        AddButton("Làm lại", My.Resources.Redo, "mnu_Redo")
        TS_Standard.Items.Add(New ToolStripSeparator)
        AddButton("Cắt", My.Resources.Cut, "mnu_Cut")
        AddButton("Sao chép", My.Resources.CopyHS, "mnu_Copy")
        AddButton("Dán", My.Resources.Paste, "mnu_Paste")
        TS_Standard.Items.Add(New ToolStripSeparator)
        AddButton("Xuất ra Excel", My.Resources.icon_excel, "mnu_Export2Excel")
        AddButton("In", My.Resources.printButton, "mnu_Print")
        cmd_ThamTra = New ToolStripButton("Thẩm tra") With {.DisplayStyle = ToolStripItemDisplayStyle.Text}
        TS_Standard.Items.Add(cmd_ThamTra)

        cb_TinhTP = New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 140}
        cb_DonGia = New DonGiaComboBox With {.Width = 260}
        TS_DonGia = New ToolStrip With {.Dock = DockStyle.Fill, .GripStyle = ToolStripGripStyle.Hidden}
        TS_DonGia.Items.Add(New ToolStripLabel("Tỉnh/TP:"))
        TS_DonGia.Items.Add(New ToolStripControlHost(cb_TinhTP))
        TS_DonGia.Items.Add(New ToolStripLabel("Đơn giá:"))
        TS_DonGia.Items.Add(New ToolStripControlHost(cb_DonGia))

        Controls.Add(TS_DonGia)
        Controls.Add(TS_Standard)
        ' The program's province list (AppMain.cbTinhTP) is this bar's box.
        AppMain.cbTinhTP = cb_TinhTP
    End Sub

    ''' <summary>A button runs the Form1 menu item of that name, so both take the same path.</summary>
    Private Sub AddButton(ByVal ToolTip As String, ByVal Image As Drawing.Image, ByVal MenuName As String)
        Dim b As New ToolStripButton(ToolTip, Image) With {.DisplayStyle = ToolStripItemDisplayStyle.Image, .Tag = MenuName, .ToolTipText = ToolTip}
        AddHandler b.Click, AddressOf Button_Click
        TS_Standard.Items.Add(b)
    End Sub

    Private Sub Button_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim f As Form = FindForm()
        If f Is Nothing Then Exit Sub
        ' The items of each menu of the bar (Mono's Find(key, True) looks only below the items that bear the key).
        Dim found() As ToolStripItem = f.MainMenuStrip.Items.OfType(Of ToolStripMenuItem).SelectMany(Function(m) m.DropDownItems.Find(CStr(CType(sender, ToolStripItem).Tag), True)).ToArray
        If found.Length > 0 Then found(0).PerformClick()
    End Sub

    ''' <summary>Opens the review (thẩm tra) of the quantities.</summary>
    Friend Sub cmd_ThamTra_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmd_ThamTra.Click
        Dim f As New frmThamTra
        f.Show(FindForm())
    End Sub

    ''' <summary>A province chosen: the book box lists its books (PathData\TinhTP\&lt;province&gt;\DonGia\*.dge).</summary>
    Private Sub cb_TinhTP_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cb_TinhTP.SelectedIndexChanged
        cb_DonGia.Items.Clear()
        Dim p As String = ZentaLio.PathDataTinhTP() & AppMain.TinhTP_FolderName & "\DonGia"
        If Not IO.Directory.Exists(p) Then Exit Sub
        For Each f As String In IO.Directory.GetFiles(p, "*.dge")
            cb_DonGia.Items.Add(New DonGiaItem With {.Name = IO.Path.GetFileNameWithoutExtension(f)})
        Next
    End Sub

    ''' <summary>A book chosen: it is loaded, and the project keeps the province and the book (Form1.SetDonGia reads them back).</summary>
    Private Sub cb_DonGia_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cb_DonGia.SelectedIndexChanged
        If cb_DonGia.SelectedItem Is Nothing Then Exit Sub
        Dim Name As String = CType(cb_DonGia.SelectedItem, DonGiaItem).Name
        DGCollection.DGCollect.Load(ZentaLio.PathDataTinhTP() & AppMain.TinhTP_FolderName & "\DonGia\" & Name & ".dge")
        DGCollection.DGCollect.ClearDTAll()
        AppMain.DA.CongTrinh.Infos.Item("TinhTP", "", True) = cb_TinhTP.Text
        AppMain.DA.CongTrinh.Infos.Item("TenDG", "", True) = Name
    End Sub

    ''' <summary>A book in the book box: Name is its file's name without extension.</summary>
    Friend Class DonGiaItem
        Public Property Name As String
    End Class

    ''' <summary>The price sets of the province: items are the price-set files (their Name is the set's name); checking one selects it.</summary>
    Friend Class DonGiaComboBox
        Inherits ComboBox

        Public Sub New()
            DropDownStyle = ComboBoxStyle.DropDownList
            DisplayMember = "Name"
        End Sub

        Friend Sub SetItemChecked(ByVal Name As String, ByVal Checked As Boolean)
            For k As Integer = 0 To Items.Count - 1
                If Items(k).Name.ToLower = Name.ToLower Then
                    If Checked Then SelectedIndex = k
                    Exit For
                End If
            Next
        End Sub
    End Class
End Class
