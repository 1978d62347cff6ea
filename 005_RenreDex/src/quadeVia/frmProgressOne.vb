' Written for the build (the first commit has no frmProgressOne): the one-bar progress window of mUpdate's
' downloads, the chiết tính and the PTVT runs, in its plainest working form.
Imports System.Windows.Forms

Public Class frmProgressOne
    Inherits System.Windows.Forms.Form

    Private lb_Info1 As Label
    Private lb_Info2 As Label
    Private Prog As ProgressBar

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Drawing.Size(420, 84)
        lb_Info1 = New Label With {.Location = New Drawing.Point(10, 6), .Size = New Drawing.Size(400, 18)}
        lb_Info2 = New Label With {.Location = New Drawing.Point(10, 26), .Size = New Drawing.Size(400, 18)}
        Prog = New ProgressBar With {.Location = New Drawing.Point(10, 50), .Size = New Drawing.Size(400, 20)}
        Controls.AddRange(New Control() {lb_Info1, lb_Info2, Prog})
    End Sub

    Friend Property Title() As String
        Get
            Return Text
        End Get
        Set(ByVal value As String)
            Text = value
        End Set
    End Property

    Friend Property Maximum() As Integer
        Get
            Return Prog.Maximum
        End Get
        Set(ByVal value As Integer)
            Prog.Maximum = Math.Max(0, value)
        End Set
    End Property

    ''' <summary>Values outside 0..Maximum are held at the nearer end.</summary>
    Friend Property Value() As Integer
        Get
            Return Prog.Value
        End Get
        Set(ByVal value As Integer)
            Prog.Value = Math.Max(Prog.Minimum, Math.Min(Prog.Maximum, value))
        End Set
    End Property

    ''' <summary>
    ''' Hides the window: mUpdate keeps one for all its checks and closes it after each, and a closed form is disposed
    ''' (at once where it was never shown), so the next check could not show it again.
    ''' </summary>
    Friend Shadows Sub Close()
        Hide()
    End Sub

    Friend Sub setInfo(ByVal Info1 As String, ByVal Info2 As String)
        lb_Info1.Text = Info1
        lb_Info2.Text = Info2
    End Sub
End Class
