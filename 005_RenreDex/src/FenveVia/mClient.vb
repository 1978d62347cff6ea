Imports System.Net.Sockets
Imports System.Windows
Imports RenreDex.Zendaria.Network
Imports RenreDex.Zendaria.Network.Sockets


Namespace Global.FenveVia
''' <summary>
''' Works like the listener in mLANConnection, but it binds to ClientIP and ClientPort and never
''' replies.
''' </summary>
Friend Module mClient
#Region "Bien"
#End Region

#Region "Peopties"
    Public Property ServerIP As String
    Public Property ServerPort As String = 3821
    Public Property ClientIP As String
    Public Property ClientPort As String = 3821
    Private FailCount As Integer = 0
    Private WithEvents TimerListen As New Timer
    Private Listener As TcpListener
    Friend ReadOnly Property IsListenning As Boolean = False

    Public Property Interval As Integer
        Get
            Return TimerListen.Interval
        End Get
        Set(ByVal value As Integer)
            TimerListen.Interval = value
        End Set
    End Property

#End Region
#Region "Listen"
    ''' <summary>
    ''' Records the detected local address in ClientIP before binding; if any step throws, it
    ''' reports the error and returns False.
    ''' </summary>
    Friend Function StartListen(Optional ByVal Interval As Integer = 5000) As Boolean
        Try
            ClientIP = mZendariaNetwork.GetNetworkIP()
            Listener = New TcpListener(Net.IPAddress.Parse(ClientIP), ClientPort)
            Listener.Start()

            TimerListen = New Timer
            TimerListen.Interval = Interval
            TimerListen.Enabled = True

            _IsListenning = True

            Return True
        Catch ex As Exception
            Call BrameNix.mEEr.Report(ex, "mClient.StartMe", "", Nothing)

            Return False
        End Try
    End Function

    Friend Function StopListen() As Boolean
        Try
            If Listener IsNot Nothing Then Listener.Stop()
            If TimerListen IsNot Nothing Then TimerListen.Enabled = False
            _IsListenning = False
            Return True
        Catch ex As Exception
            Call BrameNix.mEEr.Report(ex, "mClient.StopServer", "", Nothing)
            Return False
        End Try
    End Function

    Private Sub TimerListen_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerListen.Tick
        ' The timer is turned off first so a slow receive cannot overlap the next tick; on success
        ' nothing turns it back on, so at most one connection is handled.
        TimerListen.Enabled = False
        Try
            If Listener.Pending = True Then
                Dim ClientSocket = Listener.AcceptSocket
                ' Stopping the listener does not close the socket it already accepted, so reading
                ' still works after this call.
                StopListen()
                Dim ServerIP As String = DirectCast(ClientSocket.RemoteEndPoint, Net.IPEndPoint).Address.ToString

                ' ReceiveString closes the socket in its Finally, so the socket cannot be used
                ' after this call.
                Dim RevMess = mZendariaSockets.ReceiveString(ClientSocket, "")

                ' Counts the fields separated by ';': 'a;b;c' gives 3, and an empty reply still
                ' gives 1 because Split returns one empty element.
                Dim Count As Integer = Split(RevMess, ";").Length

                TimerListen.Enabled = False

            End If
        Catch ex As Exception
            Call BrameNix.mEEr.Report(ex, "mClient.TimerListen_Tick", "", Nothing)
            TimerListen.Enabled = True

        End Try
    End Sub
#End Region

    Friend Function getp13() As String
        Return ChrW("&H5F")
    End Function
End Module
End Namespace
