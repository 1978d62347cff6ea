' Written for the build (the first commit has no uLeftPanel): Form1's project tree, in its plainest working form,
' from what Form1 calls on it. A node's name tells Form1 which sheet to show (n_congtrinh0, n_thongtin, n_hm<i>, ...).
Imports System.Windows.Forms

Public Class uLeftPanel
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents TreeView1 As TreeView
    Friend WithEvents cmd_DockingMode As Button
    Friend WithEvents TimerShowing As Timer

    Public Event DockingModeChanged(ByVal DockingMode As BrameNix.mEnums.DockingModeEnum)
    Public Event NodeMouseClick(ByVal NodeName As String, ByVal iHMIndex As Integer, ByVal e As TreeViewEventArgs)

    ''' <summary>
    ''' Lays out the project tree under a pin button and turns tree selections into NodeMouseClick
    ''' events that carry the node's name and, for item nodes, the item's index.
    ''' </summary>
    Friend OldWidth As Integer = 200
    Private _DockingMode As BrameNix.mEnums.DockingModeEnum = BrameNix.mEnums.DockingModeEnum.Fix
    ''' <summary>
    ''' Pixels added to Width on each timer tick: positive opens, negative shuts.
    ''' </summary>
    Private _Step As Integer

    Public Sub New()
        TreeView1 = New TreeView With {.Dock = DockStyle.Fill, .HideSelection = False}
        cmd_DockingMode = New Button With {.Dock = DockStyle.Top, .Height = 22, .Text = "Công trình", .FlatStyle = FlatStyle.Flat}
        TimerShowing = New Timer With {.Interval = 5}
        Controls.Add(TreeView1)
        Controls.Add(cmd_DockingMode)
    End Sub

    Friend Property DockingMode() As BrameNix.mEnums.DockingModeEnum
        Get
            Return _DockingMode
        End Get
        Set(ByVal value As BrameNix.mEnums.DockingModeEnum)
            _DockingMode = value
        End Set
    End Property

    ''' <summary>The panel's own pin button switches between docked and auto-hide; Form1 lays out the rest.</summary>
    Private Sub cmd_DockingMode_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmd_DockingMode.Click
        If _DockingMode = BrameNix.mEnums.DockingModeEnum.Fix Then
            ' Saved before the mode changes, so the slide-open in StartShowing stops at the docked
            ' width rather than at a collapsed one.
            OldWidth = Width
            _DockingMode = BrameNix.mEnums.DockingModeEnum.AutoHide
        Else
            _DockingMode = BrameNix.mEnums.DockingModeEnum.Fix
        End If
        RaiseEvent DockingModeChanged(_DockingMode)
    End Sub

    ''' <summary>In auto-hide the panel slides open (positive step) or shut (negative step) by Step pixels a tick.</summary>
    Friend Sub StartShowing(ByVal [Step] As Integer, ByVal Interval As Integer)
        If _DockingMode <> BrameNix.mEnums.DockingModeEnum.AutoHide Then Exit Sub
        ' An already shut panel is not slid shut, and an already open one is not slid open, so the
        ' timer only starts when there is room to move.
        If [Step] < 0 AndAlso Width = 0 Then Exit Sub
        If [Step] > 0 AndAlso Width >= OldWidth Then Exit Sub
        _Step = [Step]
        TimerShowing.Interval = Math.Max(1, Interval)
        TimerShowing.Enabled = True
    End Sub

    Private Sub TimerShowing_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerShowing.Tick
        ' Width is clamped to 0..OldWidth. With OldWidth 200, Width 195 and step 10, it becomes
        ' Min(200, 205) = 200, and the timer then stops.
        Dim w As Integer = Math.Max(0, Math.Min(OldWidth, Width + _Step))
        Width = w
        If w = 0 OrElse w = OldWidth Then TimerShowing.Enabled = False
    End Sub

    ''' <summary>Builds the tree from the open project: the project, its items, then the summary sheets.</summary>
    Friend Sub RefreshInfo()
        ' Remembered by name, because Clear drops every node and the rebuilt nodes are new
        ' objects.
        Dim SelName As String = ""
        If TreeView1.SelectedNode IsNot Nothing Then SelName = TreeView1.SelectedNode.Name
        TreeView1.BeginUpdate()
        TreeView1.Nodes.Clear()
        Dim root As TreeNode = TreeView1.Nodes.Add("n_congtrinh0", AppMain.MyCT.TenCT)
        root.Nodes.Add("n_thongtin", "Thông tin công trình")
        For i As Integer = 0 To AppMain.MyCT.HangMucs.Count - 1
            Dim tn As TreeNode = root.Nodes.Add("n_hm" & i, AppMain.MyCT.HangMucs(i).TenHM)
            ' The item's index in HangMucs, read back by HMIndexOf when the node is clicked.
            tn.Tag = i
        Next
        root.Nodes.Add("n_thgiaduthau", "Tổng hợp giá dự thầu")
        root.Nodes.Add("n_thcpxd", "Tổng hợp chi phí xây dựng")
        root.Nodes.Add("n_thcptb", "Tổng hợp chi phí thiết bị")
        root.Nodes.Add("n_cphmchung", "Chi phí hạng mục chung")
        root.Nodes.Add("n_ggtxd", "Giá gói thầu xây dựng")
        root.Nodes.Add("n_thkp", "Tổng hợp kinh phí")
        root.Nodes.Add("n_bia", "Bìa")
        root.Expand()
        TreeView1.EndUpdate()
        ' Reselecting by name raises NodeMouseClick again, so the page shown follows the rebuilt
        ' tree.
        If SelName <> "" Then SelectNode(SelName)
    End Sub

    Friend Sub SelectNode(ByVal NodeName As String)
        Dim found() As TreeNode = TreeView1.Nodes.Find(NodeName, True)
        If found.Length > 0 Then
            ' Setting the node that is already selected raises no AfterSelect, so the event is
            ' raised here directly and the page is still shown again.
            If TreeView1.SelectedNode Is found(0) Then
                RaiseEvent NodeMouseClick(found(0).Name, HMIndexOf(found(0)), New TreeViewEventArgs(found(0)))
            Else
                TreeView1.SelectedNode = found(0)
            End If
        End If
    End Sub

    Private Function HMIndexOf(ByVal tn As TreeNode) As Integer
        ' Only item nodes carry an Integer Tag; every other node gives -1.
        If TypeOf tn.Tag Is Integer Then Return CInt(tn.Tag)
        Return -1
    End Function

    Private Sub TreeView1_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles TreeView1.AfterSelect
        If e.Node Is Nothing Then Exit Sub
        RaiseEvent NodeMouseClick(e.Node.Name, HMIndexOf(e.Node), e)
    End Sub
End Class
