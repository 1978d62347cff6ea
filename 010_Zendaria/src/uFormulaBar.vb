''' <summary>
''' A user control that turns input in an address box, a formula box and a search panel into events
''' for the host, and exposes each box's text and the search panel's visibility as properties.
''' Formula edits are reported only while the formula box has focus, so setting Formular from code
''' raises no Typing event. Enter and Escape in the formula box become Apply and Cancel. In the
''' search box, Enter goes through the FindNext click handler, so both find paths share one
''' empty-keyword check.
''' </summary>
Friend Class uFormulaBar
    Public Event FormulaTextBox_GotFocus()
    Public Event FormulaTextBox_Typing(ByVal txt As String)
    Public Event FormulaTextBox_Apply()
    Public Event FormulaTextBox_Cancel()
    Public Event SearchBox_Typing(ByVal txt As String)
    Public Event FindNext(ByVal keyword As String)
    Public Event FindPrev(ByVal keyword As String)
    Public Property SearchBoxVisible() As Boolean
        Get
            SearchBoxVisible = pn_Search.Visible
        End Get
        Set(ByVal value As Boolean)
            pn_Search.Visible = value
        End Set
    End Property
    Public Property Address() As String
        Get
            Address = txt_Address.Text
        End Get
        Set(ByVal value As String)
            txt_Address.Text = value
        End Set
    End Property
    Public Property Formular() As String
        Get
            Formular = txt_Formular.Text
        End Get
        Set(ByVal value As String)
            txt_Formular.Text = value
        End Set
    End Property
    Public Property SearchText() As String
        Get
            SearchText = txt_Search.Text
        End Get
        Set(ByVal value As String)
            txt_Search.Text = value
        End Set
    End Property
#Region "Formular Bar Event"
    Private Sub txt_Formular_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Formular.GotFocus
        RaiseEvent FormulaTextBox_GotFocus()
    End Sub
    ''' <summary>
    ''' Suppressing the key press keeps Enter and Escape out of the text box. Every other key
    ''' reaches the box normally.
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
        ' A user edit has focus and is reported, while an assignment through Formular from
        ' elsewhere is not.
        If Me.txt_Formular.Focused Then
            RaiseEvent FormulaTextBox_Typing(Me.txt_Formular.Text)
        End If
    End Sub
#End Region
#Region "Search Box Event"
    Private Sub txt_Search_KeyDown(ByVal sender As System.Object, ByVal e As KeyEventArgs) Handles txt_Search.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                e.SuppressKeyPress = True
                ' The click handler reads neither sender nor e, so passing Nothing is enough to
                ' reuse its empty check and FindNext event.
                cmd_FindNext_Click(Nothing, Nothing)
            Case Keys.Escape
                ' Escape is swallowed but raises no event and leaves the search text unchanged.
                e.SuppressKeyPress = True
        End Select
    End Sub
    Private Sub txt_Search_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txt_Search.TextChanged
        ' Each edit resets the background to white, then reports the full current text, which may
        ' be empty.
        txt_Search.BackColor = Color.White
        RaiseEvent SearchBox_Typing(Me.txt_Search.Text)
    End Sub
    Private Sub Controls_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txt_Formular.MouseMove, txt_Address.MouseMove, txt_Search.MouseMove, pn_Search.MouseMove, pn_Main.MouseMove, pn_Formula.MouseMove, pn_Address.MouseMove
        ' Passing e unchanged raises this control's MouseMove for pointer movement over any listed
        ' child, but X and Y stay relative to that child, not to this control.
        Me.OnMouseMove(e)
    End Sub
#End Region
#Region "Search Formular Event"
    Private Sub cmd_FindPrev_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_FindPrev.MouseEnter
        ' The hover image is chosen by key from ImageList1, and MouseLeave restores the plain one.
        Me.cmd_FindPrev.Image = Me.ImageList1.Images.Item("FindPrevMO")
    End Sub
    Private Sub cmd_FindPrev_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_FindPrev.MouseLeave
        cmd_FindPrev.Image = ImageList1.Images.Item("FindPrev")
    End Sub
    Private Sub cmd_FindPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_FindPrev.Click
        Dim keyword As String = txt_Search.Text
        ' Only an exactly empty string is rejected: a keyword of spaces is not trimmed and is
        ' still raised.
        If keyword = "" Then
            Exit Sub
        End If
        RaiseEvent FindPrev(keyword)
    End Sub

    Private Sub cmd_FindNext_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_FindNext.MouseEnter
        Me.cmd_FindNext.Image = Me.ImageList1.Images.Item("FindNextMO")
    End Sub
    Private Sub cmd_FindNext_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_FindNext.MouseLeave
        cmd_FindNext.Image = ImageList1.Images.Item("FindNext")
    End Sub

    Private Sub cmd_FindNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_FindNext.Click
        Dim keyword As String = txt_Search.Text
        ' Same rule as FindPrev: empty search text raises nothing.
        If keyword = "" Then
            Exit Sub
        End If
        RaiseEvent FindNext(keyword)
    End Sub

#End Region

End Class
