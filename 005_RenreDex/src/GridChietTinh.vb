' Written for the build (the first commit has no GridChietTinh): the item editor's unit price breakdown page
' (UDuThau1.GridChietTinh1), which hosts the breakdown table in use (BangChietTinh, a cBaseChietTinh such as
' cChietTinhDoc or cChietTinhTheoTHKPHM); the exports swap the table with setBangChietTinh and put the old one back,
' the print prChietTinhDoc_Chuan and cGiaiDoan read its data and settings.
Imports System.Windows.Forms

Public Class GridChietTinh
    Inherits UserControl

    Private _BangChietTinh As cBaseChietTinh

    Friend ReadOnly Property BangChietTinh() As cBaseChietTinh
        Get
            Return _BangChietTinh
        End Get
    End Property

    ''' <summary>Makes the table the one in use; a table that is a control is shown on the page.</summary>
    Friend WriteOnly Property setBangChietTinh() As cBaseChietTinh
        Set(ByVal value As cBaseChietTinh)
            If _BangChietTinh IsNot Nothing AndAlso TypeOf CObj(_BangChietTinh) Is Control Then
                Controls.Remove(CType(CObj(_BangChietTinh), Control))
            End If
            _BangChietTinh = value
            If value IsNot Nothing AndAlso TypeOf CObj(value) Is Control Then
                Dim c As Control = CType(CObj(value), Control)
                c.Dock = DockStyle.Fill
                Controls.Add(c)
            End If
        End Set
    End Property
End Class
