' Unpacks every entry of a RAR archive into a folder with a RARNET Decompressor and shows
' progress. RARFile and FolderExtractTo must be set before the form loads. Load checks that the
' archive exists and then enables a timer, so extraction starts only after Load has returned. The
' Decompressor's events update the percent bar and a per-file status line. DialogResult becomes OK
' when the unpacked count reaches the archive's file total, and Cancel on a missing file or an
' extraction error.
Imports RARNET
Imports System.IO
Friend Class frmUnRAR
    ' kho du lieu ve cac file trong mot tep nen RAR
    Private WithEvents DC As RARNET.Decompressor

    ' bien chua thong tin cua file RAR
    Private UnpackedFileCount As Integer

    ' duong dan lien quan
    Private _RARFile As String
    Public Property RARFile() As String
        Get
            Return _RARFile
        End Get
        Set(ByVal value As String)
            _RARFile = value
        End Set
    End Property

    ' thu muc giai nen
    Private _FolderExtractTo As String
    Public Property FolderExtractTo() As String
        Get
            Return _FolderExtractTo
        End Get
        Set(ByVal value As String)
            _FolderExtractTo = value
        End Set
    End Property

#Region " Voids "

    ' bat dau giai nen
    Private Sub StartUnRAR()
        Try
            ' The counter starts at zero for each run so that it can be compared with
            ' RARTotalFiles.
            UnpackedFileCount = 0
            DC = New RARNET.Decompressor(_RARFile)
            DC.UnPackAll(_FolderExtractTo)
        Catch ex As Exception
            EEr.EEr.Report(ex, "frmUnRAR.StartUnRAR", "")
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End Try
    End Sub

#End Region

#Region " Form events "

    Private Sub DC_OnUnpack(ByVal r As Decompressor.RAREntry) Handles DC.OnUnpack
        UnpackedFileCount += 1
        Me.lb_Status.Text = "Ghi file (" & UnpackedFileCount & "/" & DC.RARTotalFiles & "): " & r.FileName
        ' Long names are cut to 60 characters plus "..." so the label stays readable.
        If Me.lb_Status.Text.Length > 60 Then Me.lb_Status.Text = Me.lb_Status.Text.Substring(0, 60) & "..."
        ' Reaching the total is the only way extraction ends with OK.
        If UnpackedFileCount = DC.RARTotalFiles Then Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub DC_Unpacking(ByVal fTotalSize As Long, ByVal fUnpackedSize As Long, ByRef Disposition As Decompressor.RarDisposition) Handles DC.Unpacking
        ' This avoids dividing by zero when the total size is zero.
        If fTotalSize = 0 Then Exit Sub
        ' The Long division gives a Double that is rounded to an Integer; for example, 1 of 3
        ' bytes gives 33.33, which becomes 33.
        Dim v As Integer = 100 * fUnpackedSize / fTotalSize
        Me.lb_Percent.Text = v & "%"
        Me.ProgressBar1.Value = v
        ' This repaints right away so the new text and bar appear while unpacking is still going
        ' on.
        Me.Refresh()
    End Sub

    Private Sub frmUnRAR_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            If Not File.Exists(_RARFile) Then
                MsgBox("Không tìm thấy file: " & _RARFile)
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Exit Sub
            End If
            Me.TimerStartUp.Enabled = True
        Catch ex As Exception
            EEr.EEr.Report(ex, "frmUnRAR_Load", "")
        End Try
    End Sub

    Private Sub TimerStartUp_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerStartUp.Tick
        ' The timer is turned off first so the extraction runs only once.
        Me.TimerStartUp.Enabled = False
        Call StartUnRAR()
    End Sub

#End Region

End Class
