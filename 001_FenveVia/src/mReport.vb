' Sends a registration report in the background until a server accepts it. StartReportKC starts a
' 15-second timer, and each tick calls DoRep. DoRep joins the hardware id, computer id, computer
' name and customer info, compresses them to Base64 and requests them asynchronously from one of
' four URL templates. The completion handler sets WCRepCompleted from the reply, which stops the
' timer. On an error it moves to the next template instead.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports System.Net
Imports FenveVia.Paende
Module mReport

#Region "Dang ky"


    Private WithEvents TimerRep As Timer
    Private WithEvents WCRep As WebClient
    Private WCRepCompleted As Boolean

    Friend Sub StartReportKC()
        _StartReportKC()
    End Sub

    Dim RepTos As List(Of String)
    Dim RepToIndex As Integer

    Private Sub _StartReportKC()
        ' A second call does nothing once the timer exists, so only one retry loop runs.
        If Not TimerRep Is Nothing Then Exit Sub
        WCRepCompleted = False
        TimerRep = New Timer
        TimerRep.Interval = 15000 'milliseconds 15s
        TimerRep.Enabled = True
    End Sub
    Private Sub TimerRep_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerRep.Tick
        ' Disabling during the tick avoids overlapping ticks. Because DownloadStringAsync returns
        ' at once, the reply is seen on a later tick, and Finally re-enables the timer only until
        ' success.
        TimerRep.Enabled = False
        If WCRepCompleted Then Return
        Try
            DoRep()
        Catch ex As Exception
        Finally
            TimerRep.Enabled = Not WCRepCompleted
        End Try
    End Sub
    Private Sub InitRepTos()
        ' The list is built once; RepToIndex always points into its four entries, 0 to 3.
        If Not (RepTos Is Nothing OrElse RepTos.Count <= 0) Then Exit Sub
        RepTos = New List(Of String)
        RepTos.Add(PAEnde.GS(RepTo1) & "{0}")
        RepTos.Add(PAEnde.GS(RepTo2) & "kci&s={0}")
        RepTos.Add(PAEnde.GS(RepTo3) & "{0}")
        RepTos.Add(PAEnde.GS(RepTo4) & "{0}")
    End Sub
    Private Sub DoRep()
        Try
            If WCRep Is Nothing Then
                WCRep = New WebClient
            End If
            ' A request still in flight skips this tick rather than starting another. HID 0 sends
            ' nothing.
            If WCRep.IsBusy Then Return
            If aPublic.HID = 0 Then Exit Sub

            InitRepTos()
            Dim RepTo As String = RepTos(RepToIndex)
            Dim s As String = _
                aPublic.HexHID & sp_oDataRow & _
                mFriends.ComputerID & sp_oDataRow & _
                mFriends.ComputerName & sp_oDataRow & _
                mChecks.CustomerInfo.CustomerInfoStr

            s = GZip.mGZip.ZIPStrToBase64(s)

            ' Base64 '+' and '/' become markers so the payload fits the {0} slot of a URL.
            s = s.Replace("+", "_ADD_")
            s = s.Replace("/", "_TR_")

            RepTo = String.Format(RepTo, s)

            WCRep.DownloadStringAsync(New Uri(RepTo))
        Catch ex As Exception
        End Try
    End Sub
    Private Sub WCRep_DownloadStringCompleted(ByVal sender As Object, ByVal e As System.Net.DownloadStringCompletedEventArgs) Handles WCRep.DownloadStringCompleted
        Try


            ' An error or a cancellation rotates to the next template, so index 3 wraps to 0.
            ' e.Result is read only in the success branch.
            If Not (e.Error Is Nothing AndAlso Not e.Cancelled) Then
                RepToIndex += 1
                If RepToIndex > RepTos.Count - 1 Then
                    RepToIndex = 0
                End If
            Else
                ' _initRepResult sets the flag, then the lines below recompute it from the same
                ' reply, so their value is kept. A reply of "\"OK\"" loses its quotes, becomes
                ' "ok" and counts as success, and so do "1" and "okay".
                _initRepResult(e.Result)
                Dim s As String = e.Result
                If s.Length > 1 AndAlso s(0) = """" AndAlso s(s.Length - 1) = """" Then
                    s = s.Substring(1, s.Length - 2)
                End If
                If Not s = "" Then s = s.ToLower
                WCRepCompleted = (s = "ok" OrElse s = "true" OrElse _
                s = "1" OrElse s.StartsWith("ok"))
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub _initRepResult(ByVal re As String)
        Try

            ' An empty reply, or one holding only two quote marks, leaves the flag unchanged.
            If re = "" Then Exit Sub
            If re.Length > 1 AndAlso re(0) = """" AndAlso re(re.Length - 1) = """" Then
                re = re.Substring(1, re.Length - 2)
            End If
            If (re = "") Then Exit Sub

            WCRepCompleted = (re.ToLower = "ok" OrElse re.ToLower = "true" OrElse _
            re = "1" OrElse re.ToLower.StartsWith("ok"))
        Catch ex As Exception

        End Try
    End Sub
#End Region

End Module
