''' <summary>
''' Pairs a display name with an integer value; ToString formats both, for example "name: 'A',
''' value: 3".
''' </summary>
Public Class CCBoxItem
    Public Property Value As Integer
    Public Property Name As String
    Public Sub New()

    End Sub

    Public Sub New(ByVal name As String, ByVal val As Integer)
        Me.Name = name
        Me.Value = val
    End Sub

    Public Overrides Function ToString() As String
        Return String.Format("name: '{0}', value: {1}", Name, Value)
    End Function

End Class
