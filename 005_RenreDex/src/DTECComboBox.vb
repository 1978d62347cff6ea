''' <summary>
''' The combo box of the freight grid's pickers (bậc hàng, phương tiện, loại đường): a ComboBox
''' that also keeps the column titles of its list.
''' </summary>
Public Class DTECComboBox
    Inherits ComboBox

    Private _Columns As String() = New String() {""}
    Public Property Columns() As String()
        Get
            Return _Columns
        End Get
        Set(ByVal value As String())
            _Columns = value
        End Set
    End Property
End Class
