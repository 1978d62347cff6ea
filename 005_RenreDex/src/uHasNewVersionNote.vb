' Written for the build (the first commit has no uHasNewVersionNote): the note at the top right of Form1 that
' tells of a newer version (hidden until uHasNewNote finds one), in its plainest working form.
Imports System.Windows.Forms

Public Class uHasNewVersionNote
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents lb_Note As Label

    Public Sub New()
        lb_Note = New Label With {.Dock = DockStyle.Fill, .Text = "Đã có phiên bản mới.", .TextAlign = Drawing.ContentAlignment.MiddleRight}
        Controls.Add(lb_Note)
    End Sub
End Class
