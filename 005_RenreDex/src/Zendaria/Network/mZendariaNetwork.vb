Imports System.Net

Namespace Zendaria.Network
Friend Module mZendariaNetwork
#Region "---------------------------- IP Address Process ----------------------------"
    ''' <summary>
    ''' Uses the local host name when none is given and returns the first address that Dns.Resolve
    ''' lists for it, whatever its address family; any exception returns DefaultValue.
    ''' </summary>
    Friend Function GetNetworkIP(Optional ByVal HostName As String = "", Optional ByVal DefaultValue As String = "") As String
        Try
            If HostName = "" Then
                HostName = Dns.GetHostName()
            End If
            If HostName = "" Then
                Return DefaultValue
            Else
                Return Dns.Resolve(HostName).AddressList(0).ToString
            End If
        Catch ex As Exception
            Return DefaultValue
        End Try
    End Function
#End Region

    Friend Function getp14() As String
        ' Takes the first digit of the current year, subtracts one and returns the result as text.
        Return CStr(CInt(Now.Year.ToString.Substring(0, 1)) - 1)
    End Function

End Module
End Namespace
