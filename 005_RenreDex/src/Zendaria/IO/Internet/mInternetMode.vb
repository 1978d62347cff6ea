' Handles online mode. It detects internet access for this computer, keeps an eight-character
' online token in a compressed file under the root data folder, and fetches DGE token passwords
' through a web request. OnlineToken_Save and OnlineToken_Load use the same file name and key, so
' a saved token can be read back.
Namespace Zendaria.IO.Internet
    Module mInternetMode
        Public Property FirstConnect As Boolean
        Friend OnlineToken As String = ""
        Friend DGETokenPasswords As String
        Friend Function CheckInternetMode() As Boolean
            ' IOMode switches to Internet only on a positive detection; otherwise it is left as it
            ' was.
            If FenveVia.mInternet.DetectInternetMode(MiraLio.mSystem.GetComputerID()) Then
                mIO.IOMode = FenveVia.aPublic.IOModeEnum.Internet
                Return True
            End If
            Return False
        End Function

        Friend Function OnlineToken_Load() As String
            Dim sF = BrameNix.ZentaLio.RootDataPath() & FenveVia.Paende.PAEnde.GS("F2I8UfzoBc5F1pIJ0wAiZE6KyVKgJL6VTeroawocxs4=")
            If Not System.IO.File.Exists(sF) Then Return ""
            Dim ss = System.IO.File.ReadAllText(sF)
            ss = FenveVia.Compression.CompressFuns.DeCompressString(ss, FenveVia.Paende.PAEnde.GS(""))

            ' Content that does not decompress to exactly eight characters counts as no token.
            If ss.Length <> 8 Then Return ""

            Return ss
        End Function

        Friend Function OnlineToken_Save() As Boolean
            ' An empty token is never written, so an earlier token file stays in place.
            If OnlineToken = "" Then Return False

            Dim ss = FenveVia.Compression.CompressFuns.CompressString(OnlineToken, FenveVia.Paende.PAEnde.GS(""))
            System.IO.File.WriteAllText(BrameNix.ZentaLio.RootDataPath() & FenveVia.Paende.PAEnde.GS("F2I8UfzoBc5F1pIJ0wAiZE6KyVKgJL6VTeroawocxs4="), ss)
            Return True
        End Function

        Friend Function GetDGETokenPasswords(ByVal Token As String) As String
            Try
                Dim kDGE = ZendariaXEnde.mZendariaXEnde.GetKeys("imi")

                ' The mxm parameter is always sent empty.
                Dim mxmSsd As String = ""
                Dim ss = FenveVia.Paende.PAEnde.GS("") & Token _
                            & FenveVia.Paende.PAEnde.GS("") & kDGE & _
                         "&ver=" & MiraLio.mSystem.MyVersion() & "&mxm=" & mxmSsd
                ' Waits up to 2 * 60 * 1000 = 120000 ms. An empty reply is returned unchanged, and
                ' any exception gives an empty string.
                ss = MiraLio.Internet.mInternet.GetWebSource(ss, System.Text.Encoding.UTF8, 2 * 60 * 1000)
                If ss <> "" Then ss = FenveVia.Compression.CompressFuns.DeCompressString(ss, FenveVia.Paende.PAEnde.GS(""))
                Return ss
            Catch ex As Exception
                Return ""
            End Try
        End Function
    End Module
End Namespace
