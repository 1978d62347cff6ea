''' <summary>
''' Edits a header or footer string made of left, center and right sections separated by semicolons.
''' Setting HeaderFooterStr splits the string into the three text boxes. The field buttons insert a
''' bracketed token into whichever box last had focus. OK joins the boxes back into the string and
''' sets DialogResult.
''' </summary>
Friend Class frmEditHeaderFooter

    Private _HeaderFooterStr As String

    Property HeaderFooterStr() As String
        Get
            Return _HeaderFooterStr
        End Get
        Set(ByVal Value As String)
            _HeaderFooterStr = Value
            If _HeaderFooterStr = "" Then Exit Property
            ' Any parts after the third are ignored; "A;B" fills Left and Center and leaves Right
            ' unchanged.
            Dim _parts() As String = Split(_HeaderFooterStr, ";")
            txt_Left.Text = _parts(0)
            If _parts.Length >= 2 Then txt_Center.Text = _parts(1)
            If _parts.Length >= 3 Then txt_Right.Text = _parts(2)
        End Set
    End Property


    Private Sub cmdX_Page_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdX_Page.Click, cmdX_Pages.Click, cmdX_Date.Click, cmdX_Time.Click, cmdX_Path.Click, cmdX_File.Click
        Try
            Dim _name As String = sender.Name
            ' Drops the first five characters of the button name, so cmdX_Date inserts "[Date]".
            _name = _name.Substring(5)
            Dim _start As Integer = txt_HasFocus.SelectionStart
            txt_HasFocus.SelectedText = "[" & _name & "]"
            ' Places the caret after the token: start 3 plus "[Page]" (6 characters) gives 9.
            txt_HasFocus.SelectionStart = _start + ("[" & _name & "]").Length
            txt_HasFocus.SelectionLength = 0
            txt_HasFocus.Focus()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Until a box gains focus, this is a TextBox that is not on the form, so inserted tokens do
    ''' not appear.
    ''' </summary>
    Dim txt_HasFocus As New TextBox

    Private Sub cmd_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Cancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmd_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_OK.Click
        ' Always writes two separators, even when sections are empty.
        _HeaderFooterStr = txt_Left.Text & ";" & txt_Center.Text & ";" & txt_Right.Text
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub txt_Left_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txt_Left.GotFocus, txt_Center.GotFocus, txt_Right.GotFocus
        txt_HasFocus = CType(sender, TextBox)
    End Sub

    Private Sub txt_Left_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txt_Left.TextChanged
    End Sub

End Class
