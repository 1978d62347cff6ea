' Written for the build (the first commit has no uHMEditor): the editor of one item of the project (AppMain.MyHMEditor),
' in its plainest working form, from what Form1 and the sheets call on it. TabControl_Content holds the item's
' screens: 0 quantities (UTienLuong1), 1 materials (UVatLieu1 As uVatLieuQT), 2 labour (UNhanCong1 As uNhanCongQT), 3 machines (UMay1 As uMayQT),
' 4 bid unit prices (UDuThau1), 5 item cost summary (UTHKPHM1), 6 materials summary (UTongHopVT1).
Imports System.Windows.Forms

Friend Class uHMEditor
    Inherits System.Windows.Forms.UserControl

    Public WithEvents TabControl_Content As TabControl
    Public WithEvents UTienLuong1 As uTienLuong
    Public WithEvents UVatLieu1 As uVatLieuQT
    Public WithEvents UNhanCong1 As uNhanCongQT
    Public WithEvents UMay1 As uMayQT
    Public WithEvents UDuThau1 As uDuThau
    Public WithEvents UTHKPHM1 As uTHKPHM
    Public WithEvents UTongHopVT1 As uTongHopVT

    Private _HM As Zendaria.EtaData.cHangMuc

    Public Sub New()
        TabControl_Content = New TabControl With {.Dock = DockStyle.Fill, .Alignment = TabAlignment.Bottom}
        UTienLuong1 = New uTienLuong
        UVatLieu1 = New uVatLieuQT
        UNhanCong1 = New uNhanCongQT
        UMay1 = New uMayQT
        UDuThau1 = New uDuThau
        UTHKPHM1 = New uTHKPHM
        UTongHopVT1 = New uTongHopVT
        AddPage("Tiên lượng", UTienLuong1)
        AddPage("Vật liệu", UVatLieu1)
        AddPage("Nhân công", UNhanCong1)
        AddPage("Máy thi công", UMay1)
        AddPage("Đơn giá dự thầu", UDuThau1)
        AddPage("Tổng hợp kinh phí hạng mục", UTHKPHM1)
        AddPage("Tổng hợp vật tư", UTongHopVT1)
        Controls.Add(TabControl_Content)
    End Sub

    Private Sub AddPage(ByVal Text As String, ByVal c As Control)
        Dim tp As New TabPage(Text)
        c.Dock = DockStyle.Fill
        tp.Controls.Add(c)
        TabControl_Content.TabPages.Add(tp)
    End Sub

    ''' <summary>
    ''' The item on screen; setting it shows that item's quantities under its name from their top, with the scroll bar
    ''' over its rows (made after the draw, which takes an item's head rows 0-4 out of its table; the freight sheets of
    ''' another item go, its cost summary is laid out anew when shown).
    ''' </summary>
    Friend Property HM() As Zendaria.EtaData.cHangMuc
        Get
            Return _HM
        End Get
        Set(ByVal value As Zendaria.EtaData.cHangMuc)
            If value IsNot _HM Then UVatLieu1.ClearCuocSheets()
            _HM = value
            UTHKPHM1.GridTHKPHM1.Data.Clear()
            TabControl_Content.SelectedIndex = 0
            TabControl_Content_SelectedIndexChanged(Nothing, Nothing)
            UTienLuong1.GridTL1.InitHeaderRanges()
            UTienLuong1.GridTL1.StartRow = 5
            UTienLuong1.GridTL1.Draw()
            UTienLuong1.GridTL1.InitScrollBar(-1)
            UTienLuong1.GridTL1.VScrollBar1.Value = 0
        End Set
    End Property

    ''' <summary>
    ''' The item's sheet on screen (cGiaiDoan.ActiveSheet, which Form1's menus act on): the quantities on their tab. The
    ''' materials summary, which fills only on demand, is filled when its tab is chosen.
    ''' </summary>
    Private Sub TabControl_Content_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TabControl_Content.SelectedIndexChanged
        If _HM Is Nothing Then Exit Sub
        _HM.ActiveSheet = If(TabControl_Content.SelectedIndex = 0, UTienLuong1.GridTL1, Nothing)
        If TabControl_Content.SelectedIndex = 6 Then UTongHopVT1.FillData()
    End Sub

    ''' <summary>
    ''' The quantities left (before the next tab shows and fills its sheets), the item's materials list is made again
    ''' from them, as leaving the item in the project tree does, so the other tabs show the works typed there.
    ''' </summary>
    Private Sub TabControl_Content_Deselecting(ByVal sender As Object, ByVal e As TabControlCancelEventArgs) Handles TabControl_Content.Deselecting
        FillDataIfNeed()
    End Sub

    ''' <summary>
    ''' Reads the editor's fields back into the item before another item is shown. This editor shows the item
    ''' only through its sheets, which the item saves itself (cGiaiDoan.GridData_SaveAll): there is no field to read.
    ''' </summary>
    Friend Sub GetInfos()
    End Sub

    ''' <summary>Fills the sheet on screen from the item's data where it has not been filled yet.</summary>
    Friend Sub FillDataIfNeed()
        If _HM Is Nothing OrElse _HM.ActiveSheet Is Nothing Then Exit Sub
        ' The one sheet the editor sets is the quantities sheet, called as such: a late-bound call finds public members
        ' only, and its FillDataIfNeed (which makes the item's materials list again) is Friend.
        If _HM.ActiveSheet Is UTienLuong1.GridTL1 Then UTienLuong1.GridTL1.FillDataIfNeed()
    End Sub

    ''' <summary>
    ''' Analyses the whole item: every screen of the editor is shown in turn, so each fills its sheets from the
    ''' quantities, then the quantities come back on screen. The progress bar and label, when given, follow it.
    ''' </summary>
    Friend Sub PhanTichAll_HangMuc(Optional ByVal ProgChild As ProgressBar = Nothing, Optional ByVal lbChild As Label = Nothing)
        Dim n As Integer = TabControl_Content.TabCount
        If ProgChild IsNot Nothing Then
            ProgChild.Value = 0
            ProgChild.Maximum = n
        End If
        For i As Integer = 1 To n - 1
            If lbChild IsNot Nothing Then lbChild.Text = TabControl_Content.TabPages(i).Text : lbChild.Refresh()
            TabControl_Content.SelectedIndex = i
            Application.DoEvents()
            If ProgChild IsNot Nothing Then ProgChild.Value = i : ProgChild.Refresh()
        Next
        TabControl_Content.SelectedIndex = 0
        If ProgChild IsNot Nothing Then ProgChild.Value = n
    End Sub
End Class
