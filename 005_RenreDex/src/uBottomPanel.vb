' Written for the build (the first commit has no uBottomPanel): Form1's status bar, in its plainest working form,
' from what Form1 calls on it: the province in use, and the notifier that pops up the program's notes.
Imports System.Windows.Forms

Public Class uBottomPanel
    Inherits System.Windows.Forms.UserControl

    Friend lb_TinhThanh As Label
    Friend PopupNotifier1 As ToolTip

    Public Sub New()
        lb_TinhThanh = New Label With {.Dock = DockStyle.Left, .AutoSize = True, .TextAlign = Drawing.ContentAlignment.MiddleLeft}
        PopupNotifier1 = New ToolTip
        Controls.Add(lb_TinhThanh)
    End Sub

    Friend Property TinhThanh() As String
        Get
            Return lb_TinhThanh.Text
        End Get
        Set(ByVal value As String)
            lb_TinhThanh.Text = value
        End Set
    End Property
End Class
