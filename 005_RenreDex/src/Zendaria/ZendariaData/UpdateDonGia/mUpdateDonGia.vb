' Unpacks received RAR packages with UnRAR into a temp folder and moves their contents to where
' the program keeps them. _UpdateDonGia puts price files into the DonGia folder of the TinhTP data
' folder named after the package, and merges any other extracted folders without overwriting.
' UpdateGiaTB copies the extracted files next to the package, and UpdateGiaNL extracts the package
' where it lies. Each returns True only after UnRAR succeeds, and most single-file copy and delete
' failures are swallowed so one locked file does not stop the rest. UpdateDonGia and UpdateGiaTB
' delete the package afterward by default whatever the outcome, while UpdateGiaNL deletes it only
' after a successful extraction.
Imports System
Imports System.IO
Imports BrameNix
Imports Zendaria.Zendaria.Compression

Namespace Zendaria.ZendariaData.UpdateDonGia
    Module mUpdateDonGia
        ''' <summary>
        ''' Wrapper only; the work and all error handling are in _UpdateDonGia.
        ''' </summary>
        Friend Function UpdateDonGia(ByVal RARFile As String, Optional ByVal KillRARFile As Boolean = True) As Boolean
            Return _UpdateDonGia(RARFile, KillRARFile)
        End Function
        ''' <summary>
        ''' Returns False when UnRAR fails or anything throws, because the function then ends
        ''' without a Return. The province name comes from the package file name with "temp_"
        ''' removed: temp_X.rar gives X, and prices go to PathMain\X\DonGia. The target folders are
        ''' made before extraction so that both copy branches below can write into them.
        ''' </summary>
        Private Function _UpdateDonGia(ByVal RARFile As String, Optional ByVal KillRARFile As Boolean = True) As Boolean
            Try
                Dim PathMain As String = ZentaLio.PathDataTinhTP
                Dim PathTemp As String = ZentaLio.PathTemp
                '*** Kiểm tra thư mục dữ liệu đơn giá trong Data TinhTP
                Dim tTinhTP As String = System.IO.Path.GetFileNameWithoutExtension(RARFile).Replace("temp_", "")
                Dim PathDG_TinhTP As String = PathMain & "\" & tTinhTP & "\DonGia"
                If Not System.IO.Directory.Exists(PathDG_TinhTP) Then
                    FileSystem.MkDir(PathDG_TinhTP)
                End If
                ZentaLio.CreateFolderIfNotExists(PathMain & "\" & tTinhTP, False)
                ZentaLio.CreateFolderIfNotExists(PathMain & "\" & tTinhTP & "\DonGia", False)
                '*** Tiến hành UnRAR gói gửi về
                If UnRAR(RARFile, PathTemp) Then
                    Threading.Thread.Sleep(100)
                    '*** Sau khi nhận được file *.rar sau đó thực hiện Unrar lần 1
                    Dim PathDG_Rar As String
                    Dim PathDG_TinhTP_FileX As String
                    ' Two package layouts are handled. If the archive did not create a folder X
                    ' under PathTemp, it is treated as flat, and every file lying directly in
                    ' PathTemp, whatever put it there, is moved into DonGia. Otherwise X\DonGia
                    ' holds the prices and the rest of X is merged into the data folder.
                    If Not System.IO.Directory.Exists(PathTemp & "\" & tTinhTP) Then
                        Dim xFiles() As String = System.IO.Directory.GetFiles(PathTemp)
                        For Each xFileRar As String In xFiles
                            PathDG_TinhTP_FileX = PathDG_TinhTP & "\" & System.IO.Path.GetFileName(xFileRar)
                            ' Existing .dge files are deleted before the copy so the new one takes
                            ' their place even if the overwriting copy alone would fail. Other
                            ' files depend only on Copy with overwrite. A file that fails to copy
                            ' stays in the temp folder.
                            If System.IO.Path.GetExtension(xFileRar).ToLower = ".dge" And System.IO.File.Exists(PathDG_TinhTP_FileX) Then
                                Try : FileSystem.Kill(PathDG_TinhTP_FileX) : Catch ex As Exception : End Try
                            End If
                            Try : System.IO.File.Copy(xFileRar, PathDG_TinhTP_FileX, True) : Catch ex As Exception : Continue For : End Try
                            Try : FileSystem.Kill(xFileRar) : Catch ex As Exception : End Try
                        Next
                    Else
                        PathDG_Rar = PathTemp & "\" & tTinhTP & "\DonGia"
                        If System.IO.Directory.Exists(PathDG_Rar) Then
                            Dim xFiles() As String = System.IO.Directory.GetFiles(PathDG_Rar)
                            For Each xFileRar As String In xFiles
                                PathDG_TinhTP_FileX = PathDG_TinhTP & "\" & System.IO.Path.GetFileName(xFileRar)
                                ' Copy a price file only if it is new or its MD5 differs, so
                                ' unchanged files are not rewritten. A file that fails to copy stays
                                ' in the temp folder.
                                If Not System.IO.File.Exists(PathDG_TinhTP_FileX) OrElse Converts.GetFileMD5(PathDG_TinhTP_FileX) <> Converts.GetFileMD5(xFileRar) Then
                                    Try : System.IO.File.Copy(xFileRar, PathDG_TinhTP_FileX, True) : Catch ex As Exception : Continue For : End Try
                                End If
                                ' This line is also reached for unchanged files, so a price file
                                ' whose MD5 matches is removed from temp without being copied.
                                Try : FileSystem.Kill(xFileRar) : Catch ex As Exception : End Try
                            Next
                            ' Directory.Delete without recursion succeeds only on an empty folder,
                            ' so files that failed to copy keep it in place; the error is ignored.
                            Try : System.IO.Directory.Delete(PathDG_Rar) : Catch ex As Exception : End Try
                        End If
                        ' Everything else under the temp folder X is copied into data folder X,
                        ' and any file that already exists there is kept. This call has no error
                        ' handling of its own, so a copy error jumps to the Catch below and the
                        ' function returns False, even though the DonGia files are already in
                        ' place.
                        CopyFolderWithNotReplaceFile(PathTemp & "\" & tTinhTP, PathMain & "\" & tTinhTP)
                        If System.IO.Directory.Exists(PathTemp & "\" & tTinhTP) Then
                            ' CopyFolderWithNotReplaceFile leaves its source in place, so this
                            ' non-recursive delete removes the folder only when nothing is left in
                            ' it; a failure is ignored.
                            Try : System.IO.Directory.Delete(PathTemp & "\" & tTinhTP) : Catch ex As Exception : End Try
                        End If
                        Return True
                    End If
                    Return True
                End If
            Catch ex As Exception
                mEEr.Report(ex, "_UpdateDonGia", "", Nothing)
            Finally
                ' This runs on every path, including exceptions and the early Return.
                If KillRARFile Then
                    If System.IO.File.Exists(RARFile) Then
                        Try : FileSystem.Kill(RARFile) : Catch ex As Exception : End Try
                    End If
                End If
            End Try
        End Function

        ''' <summary>
        ''' Recursively mirrors source into toFolder, handling subfolders first and then the files
        ''' of this level. A file is copied only if the target name does not exist yet, so existing
        ''' data always wins. The trailing backslash lets names be appended directly. The Boolean
        ''' result is never assigned, so it is always False, and the caller does not use it.
        ''' </summary>
        Private Function CopyFolderWithNotReplaceFile(ByVal source As String, ByVal toFolder As String) As Boolean
            If Not toFolder.EndsWith("\") Then
                toFolder &= "\"
            End If
            Dim tFile As String
            Dim tFiles() As String = System.IO.Directory.GetDirectories(source)
            For Each Folder As String In tFiles
                ' The subfolder name is taken with GetFileNameWithoutExtension, so a folder named
                ' a.b is mirrored as a.
                tFile = System.IO.Path.GetFileNameWithoutExtension(Folder)
                If Not System.IO.Directory.Exists(toFolder & tFile) Then
                    System.IO.Directory.CreateDirectory(toFolder & tFile)
                End If
                CopyFolderWithNotReplaceFile(Folder, toFolder & tFile)
            Next
            tFiles = System.IO.Directory.GetFiles(source)
            For Each File As String In tFiles
                tFile = System.IO.Path.GetFileName(File)
                If Not System.IO.File.Exists(toFolder & tFile) Then
                    System.IO.File.Copy(File, toFolder & tFile)
                End If
            Next
        End Function

        ''' <summary>
        ''' Returns the 27th character (index 26) of the string as a String; a string shorter than
        ''' 27 characters throws.
        ''' </summary>
        Friend Function getp11(ByVal tempTienBangChu As String) As String
            Return tempTienBangChu(26)
        End Function

        ''' <summary>
        ''' Extracts the package to PathTemp, then copies the files of PathTemp\X (the package name
        ''' without "temp_") into the package's own folder, overwriting. Returns False for a missing
        ''' or empty package, a failed UnRAR or an exception. Failed copies of single files still
        ''' give True.
        ''' </summary>
        Friend Function UpdateGiaTB(ByVal RARFile As String, Optional ByVal KillRARFile As Boolean = True) As Boolean
            Try
                '*** Kiểm tra Files có chứa dữ liệu hay không
                Try
                    Dim xFInfo As New System.IO.FileInfo(RARFile)
                    ' This early return sits inside the outer Try, so the Finally still deletes an
                    ' empty package when KillRARFile is set.
                    If xFInfo.Length <= 0 Then Return False
                Catch ex As Exception
                    Return False
                End Try
                '*** Chuẩn đường dẫn
                Dim PathTemp As String = ZentaLio.PathTemp
                Dim tTinhTP As String = System.IO.Path.GetFileNameWithoutExtension(RARFile).Replace("temp_", "")
                '*** Tiến hành UnRAR gói gửi về
                If UnRAR(RARFile, PathTemp) Then
                    Threading.Thread.Sleep(100)
                    '*** Sau khi nhận được file *.rar sau đó thực hiện Unrar lần 1
                    Dim PathDG_Rar As String = PathTemp & "\" & tTinhTP
                    If System.IO.Directory.Exists(PathDG_Rar) Then
                        Dim xFiles() As String = System.IO.Directory.GetFiles(PathDG_Rar)
                        Dim PathDG_TinhTP_FileX As String
                        For Each xFileRar As String In xFiles
                            PathDG_TinhTP_FileX = System.IO.Path.GetDirectoryName(RARFile) & "\" & System.IO.Path.GetFileName(xFileRar)
                            ' A failed copy is ignored and the temp file is deleted anyway, so
                            ' unlike in _UpdateDonGia it does not stay in temp.
                            Try : System.IO.File.Copy(xFileRar, PathDG_TinhTP_FileX, True) : Catch ex As Exception : End Try
                            Try : FileSystem.Kill(xFileRar) : Catch ex As Exception : End Try
                        Next
                        Try : System.IO.Directory.Delete(PathDG_Rar) : Catch ex As Exception : End Try
                    End If
                    ' If the non-recursive delete above failed because files were left, this
                    ' recursive delete removes the folder along with whatever is still in it.
                    If System.IO.Directory.Exists(PathTemp & "\" & tTinhTP) Then
                        Try : System.IO.Directory.Delete(PathTemp & "\" & tTinhTP, True) : Catch ex As Exception : End Try
                    End If
                Else
                    Return False
                End If
            Catch ex As Exception
                mEEr.Report(ex, "_UpdateDonGia", "", Nothing)
                Return False
            Finally
                If KillRARFile Then
                    If System.IO.File.Exists(RARFile) Then
                        Try : FileSystem.Kill(RARFile) : Catch ex As Exception : End Try
                    End If
                End If
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Extracts the package into its own folder and deletes it only after UnRAR succeeds. The
        ''' emptiness check sits outside the error-reporting Try, so a missing or empty file returns
        ''' False without a report and is not deleted.
        ''' </summary>
        Friend Function UpdateGiaNL(ByVal RARFile As String) As Boolean
            '*** Kiểm tra Files có chứa dữ liệu hay không
            Try
                Dim xFInfo As New System.IO.FileInfo(RARFile)
                If xFInfo.Length <= 0 Then Return False
            Catch ex As Exception
                Return False
            End Try
            Try
                '*** Chuẩn đường dẫn
                Dim PathTemp As String = Path.GetDirectoryName(RARFile)
                '*** Tiến hành UnRAR gói gửi về
                If UnRAR(RARFile, PathTemp) Then
                    Threading.Thread.Sleep(100)
                    If System.IO.File.Exists(RARFile) Then
                        Try : FileSystem.Kill(RARFile) : Catch ex As Exception : End Try
                    End If
                Else
                    Return False
                End If
            Catch ex As Exception
                mEEr.Report(ex, "_UpdateDonGia", "", Nothing)
                Return False
            End Try
            Return True
        End Function
    End Module
End Namespace
