' Page-setup dialog that holds orientation, print area, repeated title rows and header/footer
' strings in Friend members, which the caller reads after the dialog closes with OK or Cancel.
' Address setters remove "$" so the user edits plain text, and the TitleRows getter rebuilds an
' absolute "$a:$b" row range. The selected tab is stored in PrintSettings, so the dialog reopens
' on the tab last used.
Imports BrameNix.Converts
Friend Class frmPageSetup

    ''' <summary>
    ''' Defaults used until the user picks from cb_Header or cb_Footer; the combo handlers overwrite
    ''' them, and the "(Không có)" item becomes an empty string.
    ''' </summary>
    Friend HeaderStr As String = ";;[Date]"
    Friend FooterStr As String = "Thẩm tra Zendaria;Trang [Page];"

    Friend Property Landscape() As Boolean
        Get
            Return chk_Landscape.Checked
        End Get
        Set(ByVal value As Boolean)
            chk_Landscape.Checked = value
        End Set
    End Property


    Friend Property PrintRangeAddr() As String
        Get
            Return Me.txt_PrintRangeAddr.Text
        End Get
        Set(ByVal value As String)
            ' Only the setter strips "$"; the getter returns whatever the user typed.
            Me.txt_PrintRangeAddr.Text = value.Replace("$", "")
        End Set
    End Property

    Friend Property TitleRows() As String
        Get
            ' Reading this property also rewrites the textbox with the normalised range. Spaces
            ' and "$" are dropped first so that "$2 : $3" splits into "2" and "3".
            Dim sv() As String = Split(Me.txt_TitleRows.Text.Replace("$", "").Replace(" ", ""), ":")
            Dim i1 As Integer = ToDbl(sv(0), 0)
            Dim i2 As Integer = 0
            If sv.Length > 1 Then
                i2 = ToDbl(sv(1), 0)
            End If
            ' A single given bound is copied to the other: "5" gives i1=5, i2=0, then i2=5, giving
            ' "$5:$5"; ":3" gives i1=3 and yields "$3:$3".
            If i1 = 0 Then
                i1 = i2
            End If
            If i2 = 0 Then
                i2 = i1
            End If
            ' When both bounds end up 0, the textbox is cleared and an empty string is returned.
            If i1 = 0 Then
                Me.txt_TitleRows.Text = ""
            Else
                Me.txt_TitleRows.Text = "$" & i1 & ":$" & i2
            End If
            Return Me.txt_TitleRows.Text
        End Get
        Set(ByVal value As String)
            ' Stored without "$"; the getter adds it back in the "$a:$b" form.
            Me.txt_TitleRows.Text = value.Replace("$", "")
        End Set
    End Property

    Private Sub cmd_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Cancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub frmPageSetup_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    Private Sub frmPageSetup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The tab at index 1 is removed before the saved index is applied, so that index
            ' counts only the remaining tabs.
            Me.TabControl1.TabPages.RemoveAt(1)
            With PrintSettings
                ' Setting SelectedIndex raises TabControl1_SelectedIndexChanged, which writes the
                ' same value back to PrintSettings.
                If Me.TabControl1.SelectedIndex <> PrintSettings.frmPageSetup_SelectedTabIndex Then
                    Me.TabControl1.SelectedIndex = PrintSettings.frmPageSetup_SelectedTabIndex
                End If
            End With
        Catch ex As Exception

        End Try

    End Sub

    Private Sub cmd_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_OK.Click
        Try
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As Exception

        End Try
    End Sub

    Private Sub cb_Header_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb_Header.SelectedIndexChanged
        ' The chosen item's text becomes the header string directly.
        HeaderStr = cb_Header.Items(cb_Header.SelectedIndex)
        If HeaderStr = "(Không có)" Then HeaderStr = ""
    End Sub

    Private Sub cb_Footer_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb_Footer.SelectedIndexChanged
        FooterStr = cb_Footer.Items(cb_Footer.SelectedIndex)
        If FooterStr = "(Không có)" Then FooterStr = ""
    End Sub

    Private Sub TabPage_HeaderFooter_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles TabPage_HeaderFooter.Paint
        Try
            ' The vertical line runs beside pic_Header's right edge, from just below its top down
            ' to one pixel above Panel1.
            Dim br As New Rectangle(pic_Header.Left, pic_Header.Top, pic_Header.Width, Panel1.Top - pic_Header.Top - 1)
            e.Graphics.DrawLine(Pens.Black, br.Right, br.Top + 2, br.Right, br.Bottom)

            ' The footer lines span from Panel1's bottom to pic_Footer's bottom, with a horizontal
            ' line along the footer's lower edge.
            br = New Rectangle(pic_Footer.Left, Panel1.Bottom, pic_Footer.Width, pic_Footer.Bottom - Panel1.Bottom - 1)
            e.Graphics.DrawLine(Pens.Black, br.Right, br.Top, br.Right, br.Bottom)
            e.Graphics.DrawLine(Pens.Black, pic_Footer.Left + 2, pic_Footer.Bottom, pic_Footer.Right, pic_Footer.Bottom)


        Catch ex As Exception

        End Try

    End Sub

    Private Sub cmd_Header_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Header.Click

    End Sub

    Private Sub cmd_Footer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Footer.Click

    End Sub


    Private Sub pic_Header_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_Header.Click

    End Sub

    Private Sub pic_Header_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pic_Header.MouseDoubleClick, pic_Footer.MouseDoubleClick

    End Sub

    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        ' Each tab change is saved so the next frmPageSetup_Load can restore it.
        PrintSettings.frmPageSetup_SelectedTabIndex = Me.TabControl1.SelectedIndex
    End Sub

    Private Sub pic_Footer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_Footer.Click

    End Sub
End Class
