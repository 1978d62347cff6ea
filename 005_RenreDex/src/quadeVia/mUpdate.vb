Imports System.IO
Imports System.Net
Imports MiraLio.mSystem
Imports System.Text
Imports System.Windows.Forms
Imports FenveVia
Imports ComponentAce.Compression.Archiver
Imports ComponentAce.Compression.ZipForge
Imports BrameNix
Imports Newtonsoft.Json

Namespace quadeVia
Module mUpdate
    ''' <summary>
    ''' A single WebClient serves every manifest and file download, so these run one after another.
    ''' </summary>
    Dim WithEvents WC As New WebClient
    ''' <summary>
    ''' One shared progress form. checkUpdate closes it in Finally, and once it has been disposed
    ''' the data-download branches are skipped by their IsDisposed checks.
    ''' </summary>
    Dim frmPO As New frmProgressOne
    Dim pathNfile, pathNfileTemp As String
    ''' <summary>
    ''' Reset at the start of each download batch and used for the "n/total" progress text.
    ''' </summary>
    Dim totalFile As Integer = 0

    ''' <summary>
    ''' Returns the "already latest version" message only when no program files need updating, and
    ''' an empty string in every other case, including errors.
    ''' </summary>
    Friend Function checkUpdate() As String
        Try

            If ZentaLio.IsNetworkAvailable = False Then Return ""

            If Not (Directory.Exists(ZentaLio.PathApp & "Update")) Then MkDir(ZentaLio.PathApp & "Update")

            ' Data files are checked against PathData and program files against PathApp, each with
            ' its own manifest endpoint.
            Dim DGCode = getFileToUpdate(ZentaLio.PathData, "updateData")
            Dim FGCode = getFileToUpdate(ZentaLio.PathApp, "updateList")

            If FGCode IsNot Nothing And FGCode.Count > 0 Then
                Dim frmup = New frmUpdate
                If frmup.ShowDialog = DialogResult.OK Then

                    ' Accepting the prompt leads to updateApp, which closes Form1 and starts the
                    ' updater. Data files are not downloaded on this path.
                    updateApp(FGCode)

                Else
                    ' After the user declines the program update, data files are still fetched and
                    ' an empty notifyUpdate.txt is left in the Update folder.
                    If Not (frmPO.IsDisposed) AndAlso DGCode IsNot Nothing And DGCode.Count > 0 Then
                        downloadData(DGCode, "updateDataFile")
                    End If
                    IO.File.WriteAllText(ZentaLio.PathApp & "Update\notifyUpdate.txt", "")
                End If

            Else

                ' With no program update pending, any leftover files in Update cause the
                ' updatedInfo.eta record to be removed.
                If Directory.GetFiles(ZentaLio.PathApp & "Update\").Length > 0 Then
                    If File.Exists(ZentaLio.PathApp & "updatedInfo.eta") Then
                        File.Delete(ZentaLio.PathApp & "updatedInfo.eta")
                    End If

                End If

                If Not (frmPO.IsDisposed) AndAlso DGCode IsNot Nothing And DGCode.Count > 0 Then
                    downloadData(DGCode, "updateDataFile")
                End If
                Return "Bạn đang sử dụng phiên bản dự toán ETA mới nhất"
            End If
            Return ""
        Catch ex As Exception

            MsgBox("Có lỗi sảy ra." & Environment.NewLine & ex.Message, MsgBoxStyle.Exclamation)
            mEEr.Report(ex, "mUpdate.downloadUpdateCode", "", Nothing)
            Return ""
        Finally
            ' Runs on every path, including after updateApp has already closed the form.
            frmPO.Close()
        End Try
    End Function

    ''' <summary>
    ''' Downloads a manifest whose body is Base64 of gzip-compressed UTF-8 JSON. The URL ends with
    ''' the version without dots, for example "2.1.5" becomes "215". The function returns the
    ''' entries that have no matching local file. On any error it reports the error and returns
    ''' whatever was collected so far, which may be empty.
    ''' </summary>
    Private Function getFileToUpdate(basePath As String, urlget As String) As Stack(Of ThongTinFileDownload)
        Dim urlUpdate As String = ""
        Dim stack As New Stack(Of ThongTinFileDownload)
        Try
            WC.Encoding = Encoding.UTF8
            urlUpdate = ConstDefinition.DataETAvn & "getData/" & urlget & "/" & MiraLio.mSystem.MyVersion().Replace(".", "") & "/"

            Dim content As String = WC.DownloadString(New Uri(urlUpdate))
            If String.IsNullOrEmpty(content) Then Return stack

            Dim b() As Byte = Convert.FromBase64String(content)
            b = mGZip.UnZIP(b)
            content = Encoding.UTF8.GetString(b)
            Dim newData As Stack(Of ThongTinFileDownload) = JsonConvert.DeserializeObject(Of Stack(Of ThongTinFileDownload))(content)
            Dim IsUpdate As Boolean = False

            For Each p As ThongTinFileDownload In newData

                IsUpdate = False
                Dim pathDirName As String = basePath
                If Not String.IsNullOrEmpty(p.DirName) Then
                    ' The first character of DirName is dropped, so "\Forms" gives basePath &
                    ' "Forms".
                    pathDirName = basePath & p.DirName.Substring(1)
                End If

                Dim FileNames() As String = If(Directory.Exists(pathDirName), Directory.GetFiles(pathDirName), Nothing)
                If FileNames IsNot Nothing Then
                    For Each pname As String In FileNames
                        ' A local file matches when its name without extension equals FileName and
                        ' its write time, formatted by ConvertDate2Str, equals the manifest
                        ' string. The extension is not compared.
                        If p.FileName = Path.GetFileNameWithoutExtension(pname) AndAlso p.LastWriteTime = ZentaLio.ConvertDate2Str(File.GetLastWriteTime(pname)) Then
                            IsUpdate = True : Exit For
                        End If
                    Next
                End If

                If IsUpdate = False Then stack.Push(p)

            Next




        Catch ex As Exception
            mEEr.Report(ex, "mUpdate.getFileToUpdate", urlUpdate, Nothing)
        End Try
        Return stack
    End Function

    ''' <summary>
    ''' Instead of comparing local files, this version compares the manifest with the list recorded
    ''' in updatedInfo.eta using Equal. When that record is absent, the whole manifest is returned.
    ''' </summary>
    Private Function getFileToUpdate_old(path As String, urlget As String) As Stack(Of ThongTinFileDownload)
        Dim urlUpdate As String = ""
        Dim stack As New Stack(Of ThongTinFileDownload)
        Try
            WC.Encoding = Encoding.UTF8
            urlUpdate = ConstDefinition.DataETAvn & "getData/" & urlget & "/" & MiraLio.mSystem.MyVersion().Replace(".", "") & "/"

            Dim content As String = WC.DownloadString(New Uri(urlUpdate))
            If String.IsNullOrEmpty(content) Then Return stack

            Dim b() As Byte = Convert.FromBase64String(content)
            b = mGZip.UnZIP(b)
            content = Encoding.UTF8.GetString(b)
            Dim newData As Stack(Of ThongTinFileDownload) = JsonConvert.DeserializeObject(Of Stack(Of ThongTinFileDownload))(content)

            If File.Exists(path & "updatedInfo.eta") Then
                Dim Updated As Stack(Of ThongTinFileDownload) = JsonConvert.DeserializeObject(Of Stack(Of ThongTinFileDownload))(File.ReadAllText(path & "updatedInfo.eta"))

                Dim IsUpdate As Boolean = False
                For Each p As ThongTinFileDownload In newData
                    IsUpdate = False
                    For Each p2 As ThongTinFileDownload In Updated

                        If p2.Equal(p) Then
                            IsUpdate = True : Exit For
                        End If

                    Next
                    If IsUpdate = False Then stack.Push(p)
                Next

            Else
                stack = newData
            End If
        Catch ex As Exception
            mEEr.Report(ex, urlUpdate, "", Nothing)
        End Try
        Return stack
    End Function

    ''' <summary>
    ''' Makes sure UpdateETA.exe exists, renaming tempUpdateETA.exe into place if needed. It offers
    ''' to save a changed project that has at least one work item, downloads the files, closes the
    ''' app forms and then launches the updater.
    ''' </summary>
    Private Sub updateApp(downFileCode As Stack(Of ThongTinFileDownload))

        If ZentaLio.IsNetworkAvailable = False Then
            MsgBox("Không có kết nối internet.", MsgBoxStyle.Exclamation)
            Return
        End If


        Dim pathUE As String = ZentaLio.PathApp() & "UpdateETA.exe"
        If IO.File.Exists(pathUE) = False Then
            If IO.File.Exists(ZentaLio.PathApp & "tempUpdateETA.exe") Then
                My.Computer.FileSystem.RenameFile(ZentaLio.PathApp & "tempUpdateETA.exe", "UpdateETA.exe")
            End If

        End If

        If IO.File.Exists(pathUE) Then

            If DA IsNot Nothing AndAlso DA.CongTrinh IsNot Nothing AndAlso DA.Changed AndAlso DA.CongTrinh.SoCongTac > 0 Then
                If MsgBox("Bạn có muốn lưu công trình trước khi đóng ứng dụng hay không? ", MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.Yes Then
                    DA.Save()
                End If
            End If



            '' update
            downloadUpdateCode(downFileCode)
            frmPO.Close()
            Form1.Close()
            ' With Wait set to False, Shell returns at once, so the updater runs while this
            ' process shuts down.
            Shell(pathUE, AppWinStyle.NormalFocus, False)

        Else
            MsgBox("Không tìm thấy tệp 'UpdateETA.exe'. Bạn vui lòng cài lại phần mềm.", MsgBoxStyle.Exclamation)
        End If


    End Sub

    ''' <summary>
    ''' Downloads each zip into Update\Temp and extracts it there. It then copies every extracted
    ''' file up into Update and removes the temp folder.
    ''' </summary>
    Private Sub downloadUpdateCode(downFileName As Stack(Of ThongTinFileDownload))


        If downFileName Is Nothing Or downFileName.Count <= 0 Then Exit Sub

        Dim url = "", pathDir As String = ""

        pathDir = ZentaLio.PathApp & "Update\Temp\"

        If Not (Directory.Exists(pathDir)) Then MkDir(pathDir)

        frmPO.Maximum = 100
        frmPO.Title = "Tải file cài đặt mới..."
        If Not (frmPO.Visible) Then frmPO.Show()
        totalFile = downFileName.Count

        ' Value = 100 − remaining/total × 90, computed after each pop. With 4 files the values
        ' before rounding are 32.5, 55, 77.5 and 100.
        Dim Progress As Integer = 90
        While downFileName.Count > 0
            Dim p As ThongTinFileDownload = downFileName.Pop()
            Dim filed = pathDir & p.FileName & ".zip"
            ' Skips entries whose name would resolve outside the temp folder, such as one
            ' containing "..\".
            If Not IsUnderFolder(pathDir, filed) Then Continue While
            If IO.File.Exists(filed) Then Kill(filed)
            frmPO.setInfo("Đang tải file: " & p.FileName & "." & p.Extension, "File cài đặt: " & (totalFile - downFileName.Count) & "/" & totalFile)
            If totalFile > 0 Then frmPO.Value = (100 - downFileName.Count / totalFile * Progress)
            frmPO.Refresh()
            url = ConstDefinition.DataETAvn & "loadFile/updateFile/" & p.FileName & "/" & p.Extension & "/?appVersion=" & MiraLio.mSystem.MyVersion().Replace(".", "")
            WC.DownloadFile(url, filed)
            ' Extracts next to the zip and deletes the zip.
            unZipFile(filed)
        End While
        Dim sfiles() = Directory.GetFiles(pathDir)
        If sfiles IsNot Nothing Then
            Dim sfile As String
            For Each sfile In sfiles
                ' Replacing "Update\Temp\" with "Update\" maps each file to the same name one
                ' level up.
                FileCopy(sfile, sfile.Replace("Update\Temp\", "Update\"))
            Next
        End If
        frmPO.Visible = False
        Kill(pathDir & "*.*")
        RmDir(pathDir)
    End Sub

    ''' <summary>
    ''' For each entry it downloads a zip into PathData\Temp, copies any existing target into a
    ''' mirrored Backup subfolder and extracts the zip. It renames the extracted file from its
    ''' server name when that differs, then copies it over the target and deletes the temp copy.
    ''' </summary>
    Private Sub downloadData(downFileName As Stack(Of ThongTinFileDownload), urlload As String)

        If downFileName Is Nothing OrElse downFileName.Count <= 0 Then Exit Sub

        If Not (Directory.Exists(ZentaLio.PathData() & "Backup\")) Then MkDir(ZentaLio.PathData() & "Backup\")

        If Not (Directory.Exists(ZentaLio.PathData() & "Temp\")) Then MkDir(ZentaLio.PathData() & "Temp\")

        totalFile = downFileName.Count

        Dim url As Object
        Dim langquage As String = "Load file dữ liệu ..."

        ' More than 200 pending files is treated as a first-run setup, and only the title text
        ' changes.
        If totalFile > 200 Then
            langquage = "Khởi tạo dữ liệu cho lần chạy đầu tiên..."
        End If

        frmPO.Maximum = 100
        frmPO.Title = langquage
        frmPO.Show()

        While downFileName.Count > 0
            Dim fdl As ThongTinFileDownload = downFileName.Pop()
            Dim pathTempData As String = ZentaLio.PathData() & "Temp\"


            Dim filef As String = pathTempData & fdl.FileName & "." & fdl.Extension
            Dim fileed As String = pathTempData & fdl.FileName & ".zip"
            If Not IsUnderFolder(pathTempData, filef) OrElse Not IsUnderFolder(pathTempData, fileed) Then Continue While
            If Not String.IsNullOrEmpty(fdl.FileNameSrv) AndAlso Not IsUnderFolder(pathTempData, pathTempData & fdl.FileNameSrv & "." & fdl.Extension) Then Continue While
            If IO.File.Exists(filef) Then Kill(filef)
            If IO.File.Exists(fileed) Then Kill(fileed)

            Dim dirPath As String = ""
            Dim dirUrlPath As String = ""

            If fdl.DirName <> "" Then
                ' For DirName "\Sub\A", the local subpath becomes "Sub\A\" and the URL gets
                ' "/Sub/A" appended right after the extension segment.
                dirPath = fdl.DirName.Substring(1) & "\"
                dirUrlPath = fdl.DirName.Replace("\", "/")
            End If

            pathNfile = ZentaLio.PathData() & dirPath & fdl.FileName & "." & fdl.Extension
            ' Entries that would write outside PathData or outside Backup are skipped before
            ' anything is downloaded.
            If Not IsUnderFolder(ZentaLio.PathData(), pathNfile) OrElse Not IsUnderFolder(ZentaLio.PathData() & "Backup\", ZentaLio.PathData() & "Backup\" & dirPath & fdl.FileName & "." & fdl.Extension) Then Continue While
            frmPO.setInfo("Đang load file: " & fdl.FileName & "." & fdl.Extension, "File dữ liệu: " & (totalFile - downFileName.Count) & "/" & totalFile)
            ' Uses the full 0–100 scale: with 4 files the values are 25, 50, 75 and 100.
            If totalFile > 0 Then frmPO.Value = (100 - downFileName.Count / totalFile * 100)
            frmPO.Refresh()


            Dim fileDataSrv As String = fdl.FileName
            If Not String.IsNullOrEmpty(fdl.FileNameSrv) Then fileDataSrv = fdl.FileNameSrv
            url = ConstDefinition.DataETAvn & "loadFile/" & urlload & "/" & fileDataSrv & "/" & fdl.Extension & dirUrlPath & "?appVersion=" & MiraLio.mSystem.MyVersion().Replace(".", "")
            WC.DownloadFile(New Uri(CStr(url)), fileed)

            ' The current file is backed up before it is overwritten, and the Backup tree is
            ' created to mirror the subfolder.
            If IO.File.Exists(pathNfile) Then
                If Not (Directory.Exists(ZentaLio.PathData() & "Backup\" & dirPath)) Then MkDir(ZentaLio.PathData() & "Backup\" & dirPath)
                File.Copy(pathNfile, ZentaLio.PathData() & "Backup\" & dirPath & fdl.FileName & "." & fdl.Extension, True)
            End If

            unZipFile(fileed)
            If Not String.IsNullOrEmpty(fdl.FileNameSrv) AndAlso fdl.FileNameSrv <> fdl.FileName Then
                ' The archive holds the file under its server name, so it is renamed to the local
                ' name before copying.
                My.Computer.FileSystem.RenameFile(pathTempData & fdl.FileNameSrv & "." & fdl.Extension, fdl.FileName & "." & fdl.Extension)
            End If

            File.Copy(filef, pathNfile, True)
            File.Delete(filef)

        End While
        frmPO.Visible = False
    End Sub

    ''' <summary>
    ''' Resolves both paths to full form and adds a trailing separator to the base, so that
    ''' "C:\Data" does not accept "C:\DataX\f". The comparison ignores case, and an empty base means
    ''' the current directory.
    ''' </summary>
    Private Function IsUnderFolder(baseDir As String, target As String) As Boolean
        Dim fullBase As String = Path.GetFullPath(If(String.IsNullOrEmpty(baseDir), ".", baseDir))
        If Not fullBase.EndsWith(Path.DirectorySeparatorChar.ToString()) Then fullBase &= Path.DirectorySeparatorChar
        Return Path.GetFullPath(target).StartsWith(fullBase, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Extracts every entry into the zip's own folder. Finally closes the archive and deletes the
    ''' zip even when extraction throws, and the exception still reaches the caller.
    ''' </summary>
    Private Sub unZipFile(pNfZ As String)

        If File.Exists(pNfZ) Then


            'ZipForge component.

            Dim forge As ZipForge = New ZipForge

            Try

                forge.FileName = pNfZ

                forge.OpenArchive(System.IO.FileMode.Open)

                'set base (default) directory

                forge.BaseDir = Path.GetDirectoryName(pNfZ)

                'extract all files from the archive

                forge.ExtractFiles("*.*")


            Finally

                forge.CloseArchive()
                If File.Exists(pNfZ) Then Kill(pNfZ)

            End Try
        End If

    End Sub

    Private Class TempDownload
        Public Files As Stack(Of ThongTinFileDownload)
        Public path As String
        Public urlload As String
    End Class


End Module
End Namespace


''' <summary>
''' One manifest entry, filled from the server's JSON.
''' </summary>
Public Class ThongTinFileDownload
    Public Property DirName As String
    Public Property FileName As String

    ''' <summary>
    ''' When set, this is the name used in the download URL and inside the archive, and FileName is
    ''' the local name.
    ''' </summary>
    Public Property FileNameSrv As String
    Public Property Extension As String
    ''' <summary>
    ''' Compared as text with the output of ConvertDate2Str, so both sides must use the same format.
    ''' </summary>
    Public Property LastWriteTime As String

    Public Function Equal(ByVal obj As ThongTinFileDownload) As Boolean
        If obj Is Nothing Then Return False
        ' FileNameSrv is ignored in this comparison. With VB's = on strings, Nothing and "" count
        ' as equal.
        Return obj.DirName = DirName And obj.FileName = FileName And obj.Extension = Extension And obj.LastWriteTime = LastWriteTime
    End Function

End Class
