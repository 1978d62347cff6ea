Imports System.Net.Sockets

Namespace Global.FenveVia
Friend Class cComputer
    Public Property Name As String
    Public Property ID As String
    Public Property IP As String
    Public Property StartTime As String
    Public Property LastTime As String
    Public TcpClient As TcpClient
    Public ReadOnly Property IsLANConnection As Boolean = True

    Public Sub New()
        ' A new TcpClient is not connected, so it must be connected before SendString can write
        ' through it.
        Me.TcpClient = New TcpClient
    End Sub
End Class
End Namespace
