' Dialog for picking a column and editing its width in the ColWidths array, sending each applied
' change back to the parent object so it can redraw its preview. Load fills the combo with one
' entry per array element, labelled by ABCHex of its index. Selecting an entry copies that width
' into the text box. Apply validates the text, writes it back, sets Changed, then calls the
' parent's SelColwidths and RePreview. The caller sets ColWidths and MyParent before showing the
' form.
Imports BrameNix.Converts
Imports BrameNix.ZentaLio

Friend Class frmEditColumnwidth
    ''' <summary>
    ''' Typed as Object, so the calls to SelColwidths and RePreview are resolved at run time.
    ''' </summary>
    Private _MyParent As Object = Nothing
    Private _Changed As Boolean = False
    Public ColWidths() As Integer

    Public Property MyParent() As Object
        Get
            Return _MyParent
        End Get
        Set(ByVal value As Object)
            _MyParent = value
        End Set
    End Property

    Public Property Changed() As Boolean
        Get
            Return _Changed
        End Get
        Set(ByVal value As Boolean)
            _Changed = value
        End Set
    End Property


    Private Sub frmEditColumnwidth_Load(ByVal sender As Object, _
                                        ByVal e As System.EventArgs) _
                                        Handles MyBase.Load
        Try
            'ColWidths
            If ColWidths IsNot Nothing AndAlso ColWidths.Length > 0 Then
                With Me.ComboBox1.Items
                    For i As Integer = 0 To ColWidths.Length - 1
                        .Add(ABCHex(i))
                    Next
                End With

                ' Setting index 0 raises SelectedIndexChanged, which loads the first width into
                ' the text box.
                Me.ComboBox1.SelectedIndex = 0
            End If
        Catch ex As Exception
        End Try
    End Sub


    Private Sub txt_Width_KeyPress(ByVal sender As Object, _
                                 ByVal e As System.Windows.Forms.KeyPressEventArgs) _
                                 Handles txt_Width.KeyPress
        ' Only digits, backspace and a period get through; other keys are swallowed. Pasted text
        ' skips this handler, so Apply still checks the text with IsNumeric.
        If Not ("0123456789" & vbBack & ".").Contains(e.KeyChar) Then
            e.KeyChar = ChrW(0)
            Exit Sub
        End If

        Me.cmd_Apply.Enabled = True
    End Sub


    Private Sub cmd_Apply_Click(ByVal sender As System.Object, _
                              ByVal e As System.EventArgs) _
                              Handles cmd_Apply.Click
        If Me.ComboBox1.SelectedIndex < 0 Then
            MsgBox("Bạn chưa chọn cột nào.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        Dim strWidth As String = Trim(Me.txt_Width.Text)

        If strWidth = "" Then
            MsgBox("Độ rộng không hợp lệ.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        If Not IsNumeric(strWidth) Then
            MsgBox("Độ rộng không hợp lệ.", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        ' The element is an Integer, so a fractional entry is rounded when it is stored.
        ColWidths(Me.ComboBox1.SelectedIndex) = ToDbl(strWidth)

        Me.cmd_Apply.Enabled = False
        Me.Changed = True

        Me.MyParent.SelColwidths(Me.ColWidths)

        Me.MyParent.RePreview(False)
    End Sub


    Private Sub cmd_OK_Click(ByVal sender As System.Object, _
                           ByVal e As System.EventArgs) _
                           Handles cmd_OK.Click
        ' OK sets Changed even if Apply was never pressed.
        Me.Changed = True
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmd_Cancel_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs) _
                               Handles cmd_Cancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub


    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, _
                                             ByVal e As System.EventArgs) _
                                             Handles ComboBox1.SelectedIndexChanged
        Try
            ' Any conversion or index error here is swallowed, leaving the text box as it was.
            Me.txt_Width.Text = Me.ColWidths(Me.ComboBox1.SelectedIndex)
        Catch ex As Exception
        End Try
    End Sub
End Class
