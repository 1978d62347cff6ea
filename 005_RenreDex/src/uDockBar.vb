' Written for the build (the first commit has no DockBarWin2009 controls): the dock bars round Form1's main
' panel, in their plainest working form. Form1.3.Designer names them DockBarWin2009.*, Form1.Designer creates
' them as RenreDex.*: the project imports DockBarWin2009 as an alias of RenreDex, so both name these classes.
Imports System.Windows.Forms

''' <summary>The strip left of the project tree; in auto-hide it shows the tree's button, whose hover opens the tree.</summary>
Public Class uDockBar
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents VB_CongTrinh As Label

    Public Event ButtonMouseMove(ByVal ButtonName As String)

    Public Sub New()
        VB_CongTrinh = New Label With {.Name = "VB_CongTrinh", .Dock = DockStyle.Top, .Height = 90, .Text = "C" & vbLf & "T"}
        Controls.Add(VB_CongTrinh)
    End Sub

    Private Sub VB_CongTrinh_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles VB_CongTrinh.MouseMove
        RaiseEvent ButtonMouseMove(VB_CongTrinh.Name)
    End Sub
End Class

''' <summary>The strip under the main contents (no panel docks there yet: height 0).</summary>
Public Class uDockBarBottom
    Inherits System.Windows.Forms.UserControl
End Class

''' <summary>The strip right of the main contents (no panel docks there yet: width 0).</summary>
Public Class uDockBarRight
    Inherits System.Windows.Forms.UserControl
End Class
