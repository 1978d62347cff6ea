' Written for the build (the first commit has no uComboSelect): a caption (Label) and a drop-down list (ComboBox1)
' in one control, as the price sheets' tool panels place it. Text is the list's text; SelectedIndexChanged is
' raised when the user picks another entry.
Imports System.Windows.Forms

Public Class uComboSelect
    Inherits UserControl

    Public Event SelectedIndexChanged()

    Private lb As New System.Windows.Forms.Label With {.Dock = DockStyle.Left, .AutoSize = True, .TextAlign = Drawing.ContentAlignment.MiddleLeft}
    Friend WithEvents ComboBox1 As New ComboBox With {.Dock = DockStyle.Fill, .DropDownStyle = ComboBoxStyle.DropDownList}

    Public Sub New()
        Controls.Add(ComboBox1)
        Controls.Add(lb)
        Height = ComboBox1.Height
    End Sub

    ''' <summary>The caption in front of the list.</summary>
    Public Property Label As String
        Get
            Return lb.Text
        End Get
        Set(ByVal value As String)
            lb.Text = value
        End Set
    End Property

    ''' <summary>The list itself.</summary>
    Public ReadOnly Property ComboBox As ComboBox
        Get
            Return ComboBox1
        End Get
    End Property

    Public Property SelectedIndex As Integer
        Get
            Return ComboBox1.SelectedIndex
        End Get
        Set(ByVal value As Integer)
            ComboBox1.SelectedIndex = value
        End Set
    End Property

    ''' <summary>The chosen entry; setting a text that is not in the list yet adds it.</summary>
    <System.ComponentModel.Browsable(True)>
    Public Overrides Property Text As String
        Get
            Return Convert.ToString(ComboBox1?.SelectedItem)
        End Get
        Set(ByVal value As String)
            If String.IsNullOrEmpty(value) Then
                ComboBox1.SelectedIndex = -1
                Exit Property
            End If
            Dim i As Integer = ComboBox1.Items.IndexOf(value)
            If i < 0 Then i = ComboBox1.Items.Add(value)
            ComboBox1.SelectedIndex = i
        End Set
    End Property

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        RaiseEvent SelectedIndexChanged()
    End Sub
End Class
