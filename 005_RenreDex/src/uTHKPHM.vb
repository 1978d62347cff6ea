''' <summary>
''' Written for the build from its callers (GridTHKPHM, cChietTinhTheoTHKPHM, the item editor): the cost summary
''' panel of an item. A template bar (TS_DSMau with the template list cb_DSBangCuoc), a formatting bar and the
''' grid GridTHKPHM1. Choosing a template opens its file and hands it to the grid, which rebuilds its lines.
''' </summary>
Public Class uTHKPHM
    Inherits UserControl

    Friend WithEvents GridTHKPHM1 As New GridTHKPHM
    Friend WithEvents TS_DSMau As New ToolStrip
    Friend WithEvents cb_DSBangCuoc As New ToolStripComboBox
    Friend UFormatting1 As New ToolStrip
    Public MeLoadOK As Boolean = False
    ''' <summary>Set while the grid selects the current template's name again, so that no file is reopened.</summary>
    Friend Lock_cb_DSMau_SelectedIndexChanged As Boolean = False

    Public Sub New()
        cb_DSBangCuoc.DropDownStyle = ComboBoxStyle.DropDownList
        cb_DSBangCuoc.Width = 300
        TS_DSMau.Items.Add(cb_DSBangCuoc)
        GridTHKPHM1.Dock = DockStyle.Fill
        Me.Controls.Add(GridTHKPHM1)
        Me.Controls.Add(UFormatting1)
        Me.Controls.Add(TS_DSMau)
        GridTHKPHM1.MyParent = Me
    End Sub

    Friend Sub uTHKPHM_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If MeLoadOK Then Exit Sub
        GridTHKPHM1.DSMau2ComboBox(cb_DSBangCuoc)
        MeLoadOK = True
    End Sub

    ''' <summary>Shown again (after the quantities changed or another item came on screen), the lines are worked out again.</summary>
    Private Sub uTHKPHM_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Visible AndAlso MeLoadOK Then GridTHKPHM1.RefreshMe()
    End Sub

    Friend Sub cb_DSMau_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cb_DSBangCuoc.SelectedIndexChanged
        If Lock_cb_DSMau_SelectedIndexChanged Then Exit Sub
        If cb_DSBangCuoc.SelectedItem Is Nothing Then Exit Sub
        Dim fileMau As String = CStr(cb_DSBangCuoc.SelectedItem.Value)
        If fileMau = "" Then Exit Sub
        Dim Mau As New Zendaria.cMauTHKPHM()
        If Mau.Open(fileMau) = False Then Exit Sub
        GridTHKPHM1.MauTHKPHM = Mau
        GridTHKPHM1.RefreshMe()
    End Sub
End Class
