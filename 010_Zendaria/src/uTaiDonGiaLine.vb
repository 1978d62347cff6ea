''' <summary>
''' A fixed-height list row that downloads one archive from Link and unpacks it into
''' FolderExtractTo. The download button takes the file name from the link, then starts an
''' asynchronous WebClient download to a "temp_" file while the progress panel replaces the button
''' panel. Progress events drive the bar, and the cancel button aborts the download. The completion
''' handler then chooses an outcome: back to ready, a red error, or UnRAR extraction followed by
''' deleting the temp file and a green "downloaded" label. WC_Mode, set before each download or
''' cancel, tells the completion handler whether the user cancelled.
''' </summary>
Friend Class uTaiDonGiaLine
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub

#Region " Properties "

    ' Tên File Download
    Public Property FileName() As String
    ' Đường dẫn đến File Download
    Public Property Link() As String
    ' Giải nén đến: 
    Public Property FolderExtractTo() As String
    ' Sao lưu giá cũ
    Public Property MakeBackup() As Boolean = True

#End Region

    ''' <summary>
    ''' Holds "Download", "Cancel" or empty; only the completion handler reads it, and only "Cancel"
    ''' changes its branch.
    ''' </summary>
    Dim WC_Mode As String = ""
    WithEvents WC As New System.Net.WebClient

    Private ReadOnly Property Downloading() As Boolean
        Get
            Return WC.IsBusy
        End Get
    End Property

    Public Property TenTinhTP() As String
        Get
            Return lb_Title.Text
        End Get
        Set(ByVal Value As String)
            lb_Title.Text = Value
        End Set
    End Property

#Region " Download "

    Private Sub cmd_Download_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_Download.Click
        Try
            ' The mode is set before the busy check, so a click during a pending cancel still ends
            ' in the e.Cancelled branch, which returns to ready.
            WC_Mode = "Download"
            If Me.Link = "" Then
                MsgBox("Liên kết không tồn tại.")
                WC_Mode = ""
                Exit Sub
            End If
            If WC.IsBusy = False Then
                ' The last "/" segment becomes the file name, e.g. "a/b/x.rar" gives "x.rar"; a
                ' link ending in "/" gives an empty name and is rejected below.
                Dim ary() As String = Split(Me.Link, "/")
                ' This writes the auto-property's backing field, so FileName is replaced on every
                ' download.
                _FileName = ary(ary.Length - 1)
                If _FileName = "" Then
                    MsgBox("Liên kết không tồn tại.")
                    WC_Mode = ""
                    Exit Sub
                End If

                ' With FolderExtractTo "C:\Data" and FileName "x.rar" the target is
                ' "C:\Data\temp_x.rar". The completion handler rebuilds this same path, so both
                ' must change together.
                WC.DownloadFileAsync(New Uri(Me.Link), Me.FolderExtractTo & "\temp_" & Me.FileName)
                pn_Center.Visible = True
                pn_Right.Visible = False
            End If

        Catch ex As Exception
            EEr.EEr.Report(ex, "uTaiDonGiaLine.cmd_Download_Click", "")
        End Try


    End Sub

#End Region


    Private Sub uTaiDonGiaLine_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter
        Me.BackColor = Color.WhiteSmoke
    End Sub

    Private Sub uTaiDonGiaLine_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        Me.BackColor = Color.White
    End Sub

    Private Sub uTaiDonGiaLine_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Bottom, left and right edges only; no top edge is drawn.
        e.Graphics.DrawLine(Pens.Silver, 0, Me.Height - 1, Me.Width - 1, Me.Height - 1)
        e.Graphics.DrawLine(Pens.Silver, 0, 0, 0, Me.Height - 1)
        e.Graphics.DrawLine(Pens.Silver, Me.Width - 1, 0, Me.Width - 1, Me.Height - 1)
    End Sub

    Private Sub uTaiDonGiaLine_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
    End Sub

    Private Sub uTaiDonGiaLine_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ' Every size change snaps the height back to 26 pixels and leaves the width free; the
        ' nested event sees the same height and does not change it again.
        Me.Height = 26
    End Sub

    Private Sub Controls_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles lb_Title.MouseEnter, pic_Icon.MouseEnter, lk_XemChiTiet.MouseEnter, cmd_Download.MouseEnter, _
         pn_Right.MouseEnter, pn_Center.MouseEnter, pn_Left.MouseEnter, ProgressBar1.MouseEnter

        ' Forwarding child events to this control keeps the WhiteSmoke highlight while the pointer
        ' is over any child.
        Me.OnMouseEnter(e)
    End Sub

    Private Sub Controls_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles pn_Right.MouseLeave, pn_Center.MouseLeave, pn_Left.MouseLeave
        ' Leave is forwarded only from the three panels, not from the controls inside them.
        Me.OnMouseLeave(e)
    End Sub


    Private Sub cmd_BoQua_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_BoQua.Click
        Try
            ' The bar is reset even when nothing is downloading.
            ProgressBar1.Value = 0
            If WC.IsBusy Then
                ' The mode must be set before CancelAsync so the completion handler takes the
                ' "Cancel" branch.
                WC_Mode = "Cancel"
                WC.CancelAsync()
            End If

        Catch ex As Exception
            EEr.EEr.Report(ex, "uTaiDonGiaLine.cmd_BoQua_Click", "")
        End Try
    End Sub

    Private Sub WC_DownloadFileCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs) Handles WC.DownloadFileCompleted
        Select Case WC_Mode

            Case "Cancel"
                State_Ready()
            Case Else

                ' Any transfer error is shown as a connection error, and the row then stays in its
                ' completed state with the download button hidden.
                If e.Error IsNot Nothing Then
                    State_Completed(True)
                ElseIf e.Cancelled Then
                    State_Ready()
                Else
                    If IO.File.Exists(Me.FolderExtractTo & "\temp_" & Me.FileName) Then
                        If Global.Zendaria.Zendaria.Compression.mUnRAR.UnRAR(Me.FolderExtractTo & "\temp_" & Me.FileName, Me.FolderExtractTo) = True Then
                            System.Threading.Thread.Sleep(100)
                            Try
                                ' A failed delete is ignored, so a leftover temp file does not
                                ' block the success state.
                                Kill(Me.FolderExtractTo & "\temp_" & Me.FileName)
                            Catch ex As System.Exception

                            End Try

                            State_Completed(False)

                        Else
                            State_Ready()
                            ' The archive stays in the folder under its "temp_" name when
                            ' extraction fails.
                            MsgBox("Không giải nén được tập tin.")
                        End If
                    Else
                        State_Ready()
                        MsgBox("Không tìm thấy tập tin đã tải.")
                    End If

                End If

        End Select

    End Sub

    Private Sub WC_DownloadProgressChanged(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs) Handles WC.DownloadProgressChanged
        ProgressBar1.Value = e.ProgressPercentage
    End Sub

#Region " Center Panle "
    Private Sub pn_Center_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pn_Center.Paint

    End Sub

    Private Sub pn_Center_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles pn_Center.SizeChanged
        ' Keeps the cancel button 4 pixels to the right of the progress bar whenever the center
        ' panel is resized.
        cmd_BoQua.Left = ProgressBar1.Right + 4
    End Sub
#End Region


    Private Sub State_Ready()
        pn_Center.Visible = False
        pn_Right.Visible = True
    End Sub

    ''' <summary>
    ''' Both outcomes hide the download button and the details link, so the row cannot start another
    ''' download after this.
    ''' </summary>
    Private Sub State_Completed(Optional ByVal IsErr As Boolean = False)
        pn_Center.Visible = False
        pn_Right.Visible = True
        cmd_Download.Visible = False
        lk_XemChiTiet.Visible = False
        lb_Error.Visible = True
        If IsErr = True Then
            lb_Error.ForeColor = Color.Red
            lb_Error.Text = "Lỗi kết nối."
        Else
            lb_Error.ForeColor = Color.Green
            lb_Error.Text = "Đã tải về máy."
            lb_DaCo.Text = "(Đã có)"
        End If
    End Sub

#Region " IDM "
    Private IDMExePath As String

#End Region


End Class
