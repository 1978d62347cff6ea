Imports System.Net.Sockets
Imports System.Text
Imports FenveVia.Compression

Namespace Zendaria.Network.Sockets
''' <summary>
''' Each message travels as a 4-byte big-endian length followed by the payload; string senders can
''' compress the payload with a password before framing, and receivers read the prefix, then exactly
''' that many bytes.
''' </summary>
Friend Module mZendariaSockets
#Region "--------------- Send Bytes Functions ----------------------------"
  ''' <summary>
  ''' Reads the first character as a number, cubes it, doubles the result and returns the character
  ''' with that code; a non-numeric first character makes the conversion throw.
  ''' </summary>
  Friend Function getp15(ByVal tempM2 As String) As String
    Dim M3 As String = Math.Pow(CDbl(tempM2(0).ToString), 3)
    Return Chr(CInt(M3 + M3))
  End Function
  ''' <summary>
  ''' Writes the whole buffer in one call; a TcpClient that is not connected makes GetStream throw,
  ''' and that error is reported and gives False.
  ''' </summary>
  Friend Function SendBytes(ByRef TcpClient As TcpClient, Buffer() As Byte) As Boolean
    Try
      TcpClient.GetStream.Write(Buffer, 0, Buffer.Length)
      Return True
    Catch ex As Exception
      Call BrameNix.mEEr.Report(ex, "SendBytes With TcpClient", "", Nothing)
      Return False
    End Try
  End Function

  Friend Function SendBytes(ByRef NetworkStream As NetworkStream, Buffer() As Byte) As Boolean
    Try
      NetworkStream.Write(Buffer, 0, Buffer.Length)
      Return True
    Catch ex As Exception
      Call BrameNix.mEEr.Report(ex, "SendBytes With NetworkStream", "", Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' AcceptSocket blocks until a peer connects; the Socket overload then reads from the accepted
  ''' socket and closes it.
  ''' </summary>
  Friend Function ReceiveBytes(ByRef Listener As TcpListener, Optional ByVal Length As Integer = 0) As Byte()
    Try
      Return ReceiveBytes(Listener.AcceptSocket, Length)
    Catch ex As Exception
      Call BrameNix.mEEr.Report(ex, "ReceiveByte", "", Nothing)
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' A Length of zero or less means the 4-byte prefix is read first; the socket is closed on every
  ''' path, so one call uses up one connection.
  ''' </summary>
  Friend Function ReceiveBytes(ByRef Client As Socket, Optional ByVal Length As Integer = 0) As Byte()
    Try
      If Length <= 0 Then
        Length = GetBufferLength(Client)
      End If
      If Length <= 0 Then Return Nothing

      Using received As New IO.MemoryStream()
        ' The chunk size is the smaller of Length and the receive buffer size, and at least 1: for
        ' a Length of 20000 and an 8192-byte buffer, the reads are at most 8192, 8192 and 3616
        ' bytes.
        Dim chunk(Math.Min(Length, Math.Max(Client.ReceiveBufferSize, 1)) - 1) As Byte
        Do While received.Length < Length
          ' Each read asks for no more than the bytes still missing, so data past the end of this
          ' message is never consumed.
          Dim count As Integer = Client.Receive(chunk, 0, CInt(Math.Min(chunk.Length, Length - received.Length)), SocketFlags.None)
          ' A count of zero means the peer closed the connection; the check below then returns
          ' Nothing for the short message.
          If count <= 0 Then Exit Do
          received.Write(chunk, 0, count)
        Loop
        Client.Close()
        If received.Length < Length Then Return Nothing
        Return received.ToArray()
      End Using
    Catch ex As Exception
      Call BrameNix.mEEr.Report(ex, "ReceiveByte", "", Nothing)
      Return Nothing
    Finally
      If Client IsNot Nothing Then Client.Close()
    End Try
  End Function
#End Region

#Region "---------------- Send String Functions --------------------------"
  ''' <summary>
  ''' Opens a connection for this one message and closes it in Finally, once the send has finished
  ''' or failed.
  ''' </summary>
  Friend Function SendString(ByVal Ip As String, ByVal Port As Integer, ByVal Message As String, Optional ByVal Password As String = "") As Boolean
    Dim Client = New TcpClient
    Try
      Client.Connect(Ip, Port)
      Return SendString(Client, Message, Password)
    Catch ex As Exception
      Call BrameNix.mEEr.Report(ex, "SendString1", "", Nothing)
      Return False
    Finally
      Client.Close()
    End Try
  End Function

  Friend Function SendString(ByVal Ip As String, ByVal Port As Integer, ByVal Message As String, ByVal Encoding As Text.Encoding, Optional ByVal Password As String = "") As Boolean
    Dim Client = New TcpClient

    Try
      Client.Connect(Ip, Port)
      Return SendString(Client, Message, Encoding, Password)
    Catch ex As Exception
      Call BrameNix.mEEr.Report(ex, "SendString1", "", Nothing)
      Return False
    Finally
      Client.Close()
    End Try
  End Function

  ''' <summary>
  ''' Order matters: the prefix carries the length of the final, possibly compressed, bytes and goes
  ''' out before them, because the receiver reads exactly four bytes first.
  ''' </summary>
  Friend Function SendString(ByRef TcpClient As TcpClient, ByVal Message As String, Optional ByVal Password As String = "") As Boolean
    Try
      Dim bytBuff = System.Text.Encoding.UTF8.GetBytes(Message)
      If Password <> "" Then bytBuff = CompressFuns.CompressByte(bytBuff, Password)

      If SendBufferLength(TcpClient, bytBuff.Length) = False Then Return False

      Return SendBytes(TcpClient, bytBuff)
    Catch ex As Exception
      Call BrameNix.mEEr.Report(ex, "SendString2", "", Nothing)
      Return False
    End Try
  End Function
  ''' <summary>
  ''' Uses the same framing with an encoding the caller chooses; the receiver must decode with that
  ''' same encoding.
  ''' </summary>
  Friend Function SendString(ByRef TcpClient As TcpClient, ByVal Message As String, ByVal Encoding As System.Text.Encoding, Optional ByVal Password As String = "") As Boolean
    Try
      Dim bytBuff = Encoding.GetBytes(Message)
      If Password <> "" Then bytBuff = CompressFuns.CompressByte(bytBuff, Password)

      If SendBufferLength(TcpClient, bytBuff.Length) = False Then Return False

      Return SendBytes(TcpClient, bytBuff)
    Catch ex As Exception
      Call BrameNix.mEEr.Report(ex, "SendString2", "", Nothing)
      Return False
    End Try
  End Function
#End Region

#Region "---------------- Receive String Functions --------------------------"
  Friend Function ReceiveString(ByVal Listener As TcpListener, Optional ByVal Password As String = "") As String
    Dim Client = Listener.AcceptSocket
    Return ReceiveString(Client, Password)
  End Function

  ''' <summary>
  ''' Returns the empty string when the prefix is missing or zero, when the payload arrives short,
  ''' or when anything throws; Password must match the sender's, and an empty Password means no
  ''' decompression.
  ''' </summary>
  Friend Function ReceiveString(ByRef Client As Socket, Optional ByVal Password As String = "") As String
    Try
      Dim Length As Integer = GetBufferLength(Client)
      If Length <= 0 Then Return ""
      Dim bytBuff = ReceiveBytes(Client, Length)
      If Password <> "" Then bytBuff = CompressFuns.DecompressByte(bytBuff, Password)
      If bytBuff Is Nothing Then Return ""
      Return Text.Encoding.UTF8.GetString(bytBuff)
    Catch ex As Exception
      Call BrameNix.mEEr.Report(ex, "ReceiveString", "", Nothing)
      Return ""
    Finally
      If Client IsNot Nothing Then Client.Close()
    End Try
  End Function

  Friend Function ReceiveString(ByRef Client As Socket, ByVal Encoding As Encoding, Optional ByVal Password As String = "") As String
    Try
      Dim Length As Integer = GetBufferLength(Client)
      If Length <= 0 Then Return ""
      Dim bytBuff = ReceiveBytes(Client, Length)
      If Password <> "" Then bytBuff = CompressFuns.DecompressByte(bytBuff, Password)
      If bytBuff Is Nothing Then Return ""
      Return Encoding.GetString(bytBuff)
    Catch ex As Exception
      Call BrameNix.mEEr.Report(ex, "ReceiveString", "", Nothing)
      Return ""
    Finally
      If Client IsNot Nothing Then Client.Close()
    End Try
  End Function
#End Region

#Region "------------------- Length Process ---------------------------------"
  ''' <summary>
  ''' Splits Len into big-endian bytes, so 1000 gives 0, 0, 3, 232; a negative Len does not fit in a
  ''' byte, so the conversion throws and the function returns False.
  ''' </summary>
  Friend Function SendBufferLength(ByRef TcpClient As TcpClient, ByVal Len As Integer) As Boolean
    Try
      Dim bytLen(3) As Byte
      bytLen(0) = Len \ 16777216
      bytLen(1) = (Len \ 65536) Mod 256
      bytLen(2) = (Len \ 256) Mod 256
      bytLen(3) = Len Mod 256
      Return SendBytes(TcpClient, bytLen)
    Catch ex As Exception
      Call BrameNix.mEEr.Report(ex, "SendBufferLength", "", Nothing)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Reads exactly four bytes and rebuilds the length big-endian, so 0, 0, 3, 232 gives 3 * 256 +
  ''' 232 = 1000; a closed connection or a timeout gives 0.
  ''' </summary>
  Friend Function GetBufferLength(ByRef Socket As Socket) As Integer
    Try
      Dim bytLen(3) As Byte
      ' The 10-second timeout stays set on the socket, so it also limits the later payload reads
      ' in ReceiveBytes.
      Socket.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, 10000)
      Try
        Dim got As Integer = 0
        Do While got < bytLen.Length
          Dim n As Integer = Socket.Receive(bytLen, got, bytLen.Length - got, SocketFlags.None)
          If n <= 0 Then Return 0
          got += n
        Loop
        If bytLen Is Nothing Then Return 0
        Dim Length As Integer = 0
        For i = 0 To 3
          Length = CInt(Length + bytLen(i) * (256 ^ (3 - i)))
        Next
        Return Length
      Catch
        Return 0
      End Try
    Catch ex As Exception
      Call BrameNix.mEEr.Report(ex, "GetBufferLength", "", Nothing)
      Return 0
    End Try
  End Function
#End Region

End Module
End Namespace
