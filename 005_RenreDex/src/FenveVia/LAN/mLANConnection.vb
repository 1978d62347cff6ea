Imports System.Net.Sockets
Imports System.Windows
Imports RenreDex.Zendaria.Network
Imports RenreDex.Zendaria.Network.Sockets

Namespace Global.FenveVia.LAN
''' <summary>
''' Listening and sending share this module-level state; a timer polls the listener so that no call
''' blocks while waiting for a connection.
''' </summary>
Friend Module mLANConnection
#Region "Bien"
    Friend isConnected As Boolean = False
    ''' <summary>
    ''' Holds the peers that SendStringToIP can reach, looked up by IP; an address with no entry
    ''' here makes a send to it return False.
    ''' </summary>
    Private Computers As New List(Of cComputer)
#End Region


#Region "Peopties"
    Public Property IsServer As Boolean
    Public Property ServerIP As String
    Public Property ServerPort As String = 3821
    Public Property ClientIP As String
    Public Property ClientPort As String = 3821
    ''' <summary>
    ''' WithEvents binds TimerListen_Tick to whatever instance this field holds, so the handler
    ''' stays attached when StartListen replaces the timer.
    ''' </summary>
    Private WithEvents TimerListen As New Timer
    Private Listener As TcpListener
    Friend ReadOnly Property IsListenning As Boolean = False
    Private FailCount As Integer
    Private FailCountMax As Integer = 3

    ''' <summary>
    ''' Reads and writes the current timer, so StartListen overwrites any value set here before it
    ''' runs with its own Interval argument.
    ''' </summary>
    Public Property Interval As Integer
        Get
            Return TimerListen.Interval
        End Get
        Set(value As Integer)
            TimerListen.Interval = value
        End Set
    End Property

#End Region
#Region "Listen"
    ''' <summary>
    ''' Binds to the address from GetNetworkIP on ServerPort and then polls every Interval
    ''' milliseconds; if any step throws, such as an address that does not parse, the error is
    ''' reported and the function returns False.
    ''' </summary>
    Friend Function StartListen(Optional ByVal Interval As Integer = 5000) As Boolean
        Try
            ServerIP = mZendariaNetwork.GetNetworkIP()
            Listener = New TcpListener(Net.IPAddress.Parse(ServerIP), ServerPort)
            Listener.Start()

            TimerListen = New Timer
            TimerListen.Interval = Interval
            TimerListen.Enabled = True

            _IsListenning = True

            Return True
        Catch ex As Exception
            Call BrameNix.mEEr.Report(ex, "mLANConnection.StartMe", "", Nothing)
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
            Call BrameNix.mEEr.Report(ex, "mLANConnection.StopServer", "", Nothing)
            Return False
        End Try
    End Function

    Private Sub TimerListen_Tick(sender As Object, e As EventArgs) Handles TimerListen.Tick
        ' The timer stays off while a connection is handled, so a slow receive cannot overlap the
        ' next tick; only the server path and the error path turn it back on.
        TimerListen.Enabled = False
        Try
            ' Pending does not block, so a tick with no waiting connection returns at once.
            If Listener.Pending = True Then
                Using ClientSocket As Socket = Listener.AcceptSocket
                Dim ClientIP As String = DirectCast(ClientSocket.RemoteEndPoint, Net.IPEndPoint).Address.ToString

                Dim RevMess = mZendariaSockets.ReceiveString(ClientSocket, "")

                ' A server replies to the sender and keeps polling; any other instance stops
                ' listening after its first connection.
                If IsServer = True Then
                    SendStringToIP(ClientIP, "Answer Message")
                    TimerListen.Enabled = True
                Else
                    StopListen()
                End If
                End Using
            End If
        Catch ex As Exception
            Call BrameNix.mEEr.Report(ex, "mLANConnection.TimerListen_Tick", "", Nothing)
            TimerListen.Enabled = True
        End Try
    End Sub

    Friend Function ReCheck() As Boolean
        ' Sends the local ClientIP to ServerIP, so it returns False unless ServerIP has an entry
        ' in Computers.
        Return SendStringToIP(ServerIP, "CheckKC:" & ClientIP)
    End Function

    Friend Function Client_InitsCheck() As Boolean

    End Function
#End Region
#Region "Send"
    Friend Function SendStringToIP(ByVal IP As String, ByVal Message As String) As Boolean
        Try
            Dim C = Computers.Find(Function(item As cComputer) item.IP = IP)
            If C Is Nothing Then Return False

            If C.IP <> IP Then Return False

            ' A non-empty password makes SendString compress the bytes before framing them, so the
            ' receiver must decompress with the same password.
            Return mZendariaSockets.SendString(C.TcpClient, Message, "COMPRESSION_PASSWORD_PLACEHOLDER")
        Catch ex As Exception
            Call BrameNix.mEEr.Report(ex, "mLANConnection.SendString", "", Nothing)
            Return False
        End Try
    End Function
#End Region

    Friend Function getp12() As String
        Return "w"
    End Function

End Module
End Namespace
