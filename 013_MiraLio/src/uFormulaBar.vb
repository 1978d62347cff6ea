' A fixed-height WinForms user control that wraps an address box, a formula box and a search
' panel, and turns keystrokes and button clicks on them into its own events for a host to handle.
' The formula box reports focus, typing, Enter as apply and Escape as cancel. The search box and
' the two find buttons share one path, since Enter in the search box calls the find-next click
' handler directly. Properties pass text, font and search-panel visibility straight through to the
' child controls, so the host reads and writes their state without touching them.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Text
Public Class uFormulaBar
    Inherits System.Windows.Forms.UserControl
    Public Event FormulaTextBox_GotFocus()
    Public Event FormulaTextBox_Typing(ByVal txt As String)
    Public Event FormulaTextBox_Apply()
    Public Event FormulaTextBox_Cancel()
    Public Event SearchBox_Typing(ByVal txt As String)
    Public Event FindNext(ByVal keyword As String)
    Public Event FindPrev(ByVal keyword As String)
    Public Property SearchBoxVisible() As Boolean
        Set(ByVal value As Boolean)
            pn_Search.Visible = value
        End Set
        Get
            Return pn_Search.Visible
        End Get
    End Property
    Public Property Address() As String
        Get
            Return txt_Address.Text
        End Get
        Set(ByVal value As String)
            txt_Address.Text = value
        End Set
    End Property
    Public Property Formular() As String
        Get
            Return txt_Formular.Text
        End Get
        Set(ByVal value As String)
            txt_Formular.Text = value
        End Set
    End Property
    Public Property SearchText() As String
        Get
            Return txt_Search.Text
        End Get
        Set(ByVal value As String)
            txt_Search.Text = value
        End Set
    End Property
    Public Property FormularFont() As Drawing.Font
        Get
            Return txt_Formular.Font
        End Get
        Set(ByVal value As Drawing.Font)
            txt_Formular.Font = value
        End Set
    End Property
    Private Sub txt_Formular_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Formular.GotFocus
        RaiseEvent FormulaTextBox_GotFocus()
    End Sub

    ''' <summary>
    ''' Both keys set SuppressKeyPress so the TextBox never receives the Enter or Escape keystroke;
    ''' the host decides what apply and cancel mean.
    ''' </summary>
    Private Sub txt_Formular_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt_Formular.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                e.SuppressKeyPress = True
                RaiseEvent FormulaTextBox_Apply()
            Case Keys.Escape
                e.SuppressKeyPress = True
                RaiseEvent FormulaTextBox_Cancel()
        End Select
    End Sub
    Private Sub txt_Formular_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Formular.TextChanged
        ' Typing is raised only while the box has focus, so text the host sets through the
        ' Formular property does not echo back as a typing event.
        If txt_Formular.Focused = True Then
            RaiseEvent FormulaTextBox_Typing(Me.txt_Formular.Text)
        End If
    End Sub

    Private Sub txt_Search_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Search.GotFocus
    End Sub

    Private Sub txt_Search_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt_Search.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                e.SuppressKeyPress = True
                ' Reuses the button handler with Nothing arguments, which it ignores, so Enter
                ' obeys the same empty-text check as a click.
                cmd_FindNext_Click(Nothing, Nothing)
            Case Keys.Escape
                e.SuppressKeyPress = True
        End Select
    End Sub
    Private Sub txt_Search_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Search.TextChanged
        ' Resets the background on every edit, so any other colour set on the search box lasts
        ' only until the next change.
        Me.txt_Search.BackColor = Color.White
        RaiseEvent SearchBox_Typing(Me.txt_Search.Text)
    End Sub
    Private Sub Controls_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txt_Address.MouseMove, txt_Formular.MouseMove, txt_Search.MouseMove, _
        pn_Formula.MouseMove, pn_Address.MouseMove, pn_Search.MouseMove, pn_Main.MouseMove
        ' Forwards mouse moves from the child boxes and panels as this control's own MouseMove, so
        ' a host sees movement anywhere over the bar and not just on areas the children leave
        ' uncovered.
        Me.OnMouseMove(e)
    End Sub
    Private Sub cmd_FindPrev_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_FindPrev.MouseEnter
        ' Swaps in the hover image by its ImageList key; MouseLeave restores the normal one.
        cmd_FindPrev.Image = ImageList1.Images("FindPrevMO")
    End Sub
    Private Sub cmd_FindPrev_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_FindPrev.MouseLeave
        cmd_FindPrev.Image = ImageList1.Images("FindPrev")
    End Sub
    Private Sub cmd_FindPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_FindPrev.Click
        Dim strToFind As String = txt_Search.Text
        ' An empty search box raises nothing, so FindPrev handlers never receive an empty keyword.
        If strToFind <> "" Then
            RaiseEvent FindPrev(strToFind)
        End If
    End Sub
    Private Sub cmd_FindNext_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_FindNext.MouseEnter
        cmd_FindNext.Image = ImageList1.Images("FindNextMO")
    End Sub
    Private Sub cmd_FindNext_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_FindNext.MouseLeave
        cmd_FindNext.Image = ImageList1.Images("FindNext")
    End Sub
    Private Sub cmd_FindNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_FindNext.Click
        Dim strToFind As String = txt_Search.Text
        If strToFind <> "" Then
            RaiseEvent FindNext(strToFind)
        End If
    End Sub
    Private Sub uFormulaBar_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ' Pins the height at 23 pixels whatever size a layout or docking requests, so only the
        ' width follows resizing.
        Me.Height = 23
    End Sub

End Class
