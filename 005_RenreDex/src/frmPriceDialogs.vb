' Written for the build (the first commit has none of these dialogs): the small dialogs that the machine and
' labour price sheets open, each in its plainest working form: a few numbers or a choice, OK / Cancel.
Imports System.Windows.Forms

''' <summary>Base of the dialogs below: labelled text boxes for numbers, and OK / Cancel.</summary>
Public Class frmSoLieuDialog
    Inherits Form

    ''' <summary>
    ''' Maps each box's key to its TextBox so So can read or write a value by name. A repeated key
    ''' replaces the entry, leaving the earlier box on the form but out of reach.
    ''' </summary>
    Private ReadOnly Boxes As New Dictionary(Of String, TextBox)
    ''' <summary>
    ''' The layout cursor: the top of the next row, moved down 28 px per row by AddBox and by
    ''' subclasses that place their own controls.
    ''' </summary>
    Protected NextTop As Integer = 10

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False : MaximizeBox = False
        ' A provisional size; AddButtons resizes the client area once every row is in place.
        ClientSize = New Drawing.Size(360, 60)
    End Sub

    Protected Function AddBox(ByVal Key As String, ByVal Caption As String) As TextBox
        Dim t As New TextBox With {.Left = 200, .Top = NextTop, .Width = 150}
        ' The caption sits 3 px lower than its box so that its text lines up with the box's text.
        Controls.Add(New System.Windows.Forms.Label With {.Text = Caption, .Left = 10, .Top = NextTop + 3, .Width = 185})
        Controls.Add(t)
        Boxes(Key) = t
        NextTop += 28
        Return t
    End Function

    ''' <summary>
    ''' Must be the last layout call, because it places the buttons under NextTop and sizes the form
    ''' from it. With three boxes NextTop is 10 + 3 * 28 = 94, so the buttons sit at y 100 and the
    ''' client height is 136.
    ''' </summary>
    Protected Sub AddButtons()
        Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Left = 190, .Top = NextTop + 6, .Width = 75}
        Dim cancel As New Button With {.Text = "Hủy", .DialogResult = DialogResult.Cancel, .Left = 275, .Top = NextTop + 6, .Width = 75}
        Controls.Add(ok) : Controls.Add(cancel)
        AcceptButton = ok : CancelButton = cancel
        ClientSize = New Drawing.Size(360, NextTop + 42)
    End Sub

    Protected Property So(ByVal Key As String) As Double
        Get
            ' An empty or non-numeric box reads as 0 through ToDbl's default. A key that was never
            ' added makes the dictionary throw KeyNotFoundException.
            Return BrameNix.Converts.ToDbl(Boxes(Key).Text, 0)
        End Get
        Set(ByVal value As Double)
            ' Writes the number with Double.ToString, which uses the current culture's format.
            Boxes(Key).Text = value.ToString
        End Set
    End Property
End Class

''' <summary>How the machine operators' wage is priced (the item's CachTinhGiaHTNCLaiMay).</summary>
Public Class frmCachTinhGiaHTTL
    Inherits frmSoLieuDialog

    ''' <summary>
    ''' The DropDown style lets the user type a value that is not among the listed items, and that
    ''' text is returned as typed.
    ''' </summary>
    Private cb As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDown, .Left = 10, .Top = 10, .Width = 340}

    Public Sub New()
        Text = "Cách tính giá nhân công lái máy"
        Controls.Add(cb)
        ' The empty first item lets the user choose an empty value from the list.
        cb.Items.AddRange(New Object() {"", "GiaHT", "GiaTB", "GiaGoc"})
        ' The combo takes the first row itself, so the cursor is moved past it by hand before
        ' AddButtons: 10 + 28 = 38, which puts the buttons at y 44 and gives a client height of
        ' 80.
        NextTop += 28
        AddButtons()
    End Sub

    Friend Property CachTinhGiaHTNCLaiMay As String
        Get
            Return cb.Text
        End Get
        Set(ByVal value As String)
            cb.Text = value
        End Set
    End Property
End Class

''' <summary>The fuel price levelling figures of one fuel (divisor, fuel fee, levelling fund fee).</summary>
Public Class frmThongSoBinhOnGiaNL
    Inherits frmSoLieuDialog

    ''' <summary>
    ''' The caller sets these after construction; they only feed the caption built at load.
    ''' </summary>
    Friend MSVT As String = "", TenVT As String = ""

    Public Sub New()
        Text = "Thông số bình ổn giá nhiên liệu"
        AddBox("HeSoChia", "Hệ số chia")
        AddBox("LePhiNL", "Lệ phí nhiên liệu")
        AddBox("PhiLapQuyBOGNL", "Phí lập quỹ bình ổn giá")
        AddButtons()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' Replaces the constructor's caption at load, once the caller has set MSVT and TenVT, so
        ' the title names the fuel.
        Text = "Thông số bình ổn giá: " & MSVT & " " & TenVT
    End Sub

    ''' <summary>
    ''' Each property reads and writes its box through So under the key given to AddBox, and the two
    ''' strings must match exactly.
    ''' </summary>
    Friend Property HeSoChia As Double
        Get
            Return So("HeSoChia")
        End Get
        Set(ByVal value As Double)
            So("HeSoChia") = value
        End Set
    End Property
    Friend Property LePhiNL As Double
        Get
            Return So("LePhiNL")
        End Get
        Set(ByVal value As Double)
            So("LePhiNL") = value
        End Set
    End Property
    Friend Property PhiLapQuyBOGNL As Double
        Get
            Return So("PhiLapQuyBOGNL")
        End Get
        Set(ByVal value As Double)
            So("PhiLapQuyBOGNL") = value
        End Set
    End Property
End Class

''' <summary>The minimum wages and the allowances from which the machine operators' base wage is computed.</summary>
Public Class frmTinhGiaGocNCLM
    Inherits frmSoLieuDialog

    ''' <summary>
    ''' Keys and Captions are parallel arrays read by the same index, so they must keep the same
    ''' length and order. The properties below look their boxes up by these keys.
    ''' </summary>
    Private Shared ReadOnly Keys() As String = {"LuongTTChung", "LuongTTVung", "PCKhuVuc", "PCLuuDong", "PCTrachNhiem", "PCDocHai", "PCLuongPhu", "PCKhoanTT", "PCKoODSX", "PCThuHut"}
    Private Shared ReadOnly Captions() As String = {"Lương tối thiểu chung", "Lương tối thiểu vùng", "PC khu vực", "PC lưu động", "PC trách nhiệm", "PC độc hại", "Lương phụ", "Khoán trực tiếp", "PC không ổn định SX", "PC thu hút"}

    Public Sub New()
        Text = "Tính giá gốc nhân công lái máy"
        ' With ten rows NextTop ends at 10 + 10 * 28 = 290, so AddButtons sets a client height of
        ' 332.
        For i As Integer = 0 To Keys.Length - 1
            AddBox(Keys(i), Captions(i))
        Next
        AddButtons()
    End Sub

    Friend Property LuongTTChung As Double
        Get
            Return So("LuongTTChung")
        End Get
        Set(ByVal value As Double)
            So("LuongTTChung") = value
        End Set
    End Property
    Friend Property LuongTTVung As Double
        Get
            Return So("LuongTTVung")
        End Get
        Set(ByVal value As Double)
            So("LuongTTVung") = value
        End Set
    End Property
    Friend Property PCKhuVuc As Double
        Get
            Return So("PCKhuVuc")
        End Get
        Set(ByVal value As Double)
            So("PCKhuVuc") = value
        End Set
    End Property
    Friend Property PCLuuDong As Double
        Get
            Return So("PCLuuDong")
        End Get
        Set(ByVal value As Double)
            So("PCLuuDong") = value
        End Set
    End Property
    Friend Property PCTrachNhiem As Double
        Get
            Return So("PCTrachNhiem")
        End Get
        Set(ByVal value As Double)
            So("PCTrachNhiem") = value
        End Set
    End Property
    Friend Property PCDocHai As Double
        Get
            Return So("PCDocHai")
        End Get
        Set(ByVal value As Double)
            So("PCDocHai") = value
        End Set
    End Property
    Friend Property PCLuongPhu As Double
        Get
            Return So("PCLuongPhu")
        End Get
        Set(ByVal value As Double)
            So("PCLuongPhu") = value
        End Set
    End Property
    Friend Property PCKhoanTT As Double
        Get
            Return So("PCKhoanTT")
        End Get
        Set(ByVal value As Double)
            So("PCKhoanTT") = value
        End Set
    End Property
    Friend Property PCKoODSX As Double
        Get
            Return So("PCKoODSX")
        End Get
        Set(ByVal value As Double)
            So("PCKoODSX") = value
        End Set
    End Property
    ''' <summary>
    ''' As with the other figures, a box left blank reads back as 0.
    ''' </summary>
    Friend Property PCThuHut As Double
        Get
            Return So("PCThuHut")
        End Get
        Set(ByVal value As Double)
            So("PCThuHut") = value
        End Set
    End Property
End Class
