' Written for the build (the first commit has no frmProgress): the two-bar progress window of
' Form1.PhanTichAll_CongTrinh (items of the project, rows of the item), in its plainest working form.
Imports System.Windows.Forms

Public Class frmProgress
    Inherits System.Windows.Forms.Form

    Friend lbMain As Label
    Friend ProgMain As ProgressBar
    Friend lbChild As Label
    Friend ProgChild As ProgressBar

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Drawing.Size(420, 110)
        lbMain = New Label With {.Location = New Drawing.Point(10, 8), .Size = New Drawing.Size(400, 18)}
        ProgMain = New ProgressBar With {.Location = New Drawing.Point(10, 28), .Size = New Drawing.Size(400, 20)}
        lbChild = New Label With {.Location = New Drawing.Point(10, 56), .Size = New Drawing.Size(400, 18)}
        ProgChild = New ProgressBar With {.Location = New Drawing.Point(10, 76), .Size = New Drawing.Size(400, 20)}
        Controls.AddRange(New Control() {lbMain, ProgMain, lbChild, ProgChild})
    End Sub
End Class
