Imports BrameNix.ConstDefinition
Imports MiraLio.ZendariaFileIO
Imports RenreDex.Zendaria.ZendariaData

Namespace Zendaria.EtaData

    ''' <summary>
    ''' The open project (AppMain.DA): the works with their items of work. Stored in one file (ZendariaFileIO) as UTF-8
    ''' text: a header, sp_iDuAn, the works (cCongTrinh.ToStr).
    ''' </summary>
    Friend Class cDuAn
        ''' <summary>Key the project files are written under (the maker's key is not known here).</summary>
        Friend Const DAPass As String = "COMPRESSION_KEY_PLACEHOLDER"
        Private Const Header As String = "RenreDex.DA.1"

        Friend CongTrinh As cCongTrinh
        ''' <summary>The works again, as the settlement the item sheets read (settings, rounding; GiaiDoans = the items).</summary>
        Friend QuyetToans As cQuyetToan
        ''' <summary>Path of the project file; "" for a project never saved.</summary>
        Friend FullName As String = ""
        Friend Changed As Boolean = False
        ''' <summary>True for a new project nothing has been entered in yet (the sheets clear it on the first entry).</summary>
        Friend IsEmptyDA As Boolean = True
        Friend TempPathForAutoSave As String = ""

        ''' <summary>A new project at once (the main window's sheets read its item while they are built); Open loads a file.</summary>
        Friend Sub New()
            CreateDefault()
        End Sub

        ''' <summary>A new project: works with one item of work.</summary>
        Friend Sub CreateDefault()
            CongTrinh = New cCongTrinh
            CongTrinh.TenCT = "Công trình"
            Dim hm As New cHangMuc("")
            hm.TenHM = "Hạng mục 1"
            hm.TLData = New RenreDex.Zendaria.WelroVan.cTLData(10)
            CongTrinh.HangMucs.Add(hm)
            QuyetToans = CongTrinh
            FullName = ""
            Changed = False
            IsEmptyDA = True
        End Sub

        Friend Function ToStr() As String
            Return Header & sp_iDuAn & CongTrinh.ToStr()
        End Function

        ''' <summary>Saves to FullName, asking for a name when the project has none.</summary>
        Friend Function Save() As DialogResult
            If FullName = "" Then
                Using dlg As New SaveFileDialog
                    dlg.Filter = "Dự toán (*.eta)|*.eta"
                    If dlg.ShowDialog() <> DialogResult.OK Then Return DialogResult.Cancel
                    FullName = dlg.FileName
                End Using
            End If
            If SaveAs(FullName, False, True, False) Then Return DialogResult.OK
            Return DialogResult.Abort
        End Function

        ''' <summary>
        ''' Writes the project to FileName. An auto-save leaves FullName and Changed as they are; otherwise, with
        ''' SetAsCurrent, FullName becomes FileName and Changed is cleared.
        ''' </summary>
        Friend Function SaveAs(ByVal FileName As String, Optional ByVal AskOverwrite As Boolean = False, Optional ByVal SetAsCurrent As Boolean = True, Optional ByVal IsAutoSave As Boolean = False) As Boolean
            Try
                If FileName = "" Then Return False
                If AskOverwrite AndAlso System.IO.File.Exists(FileName) Then
                    If MsgBox("Ghi đè lên tệp " & FileName & "?", MsgBoxStyle.YesNo, AppMain.AppName) <> MsgBoxResult.Yes Then Return False
                End If
                Dim b() As Byte = System.Text.Encoding.UTF8.GetBytes(ToStr())
                ZendariaFileIO.WriteFile(FileName, b, DAPass, False)
                If Not IsAutoSave AndAlso SetAsCurrent Then
                    FullName = FileName
                    Changed = False
                End If
                Return True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cDuAn.SaveAs", FileName, Nothing)
                Return False
            End Try
        End Function

        ''' <summary>Opens a project file written by SaveAs; on success it becomes the open project.</summary>
        Friend Function Open(ByVal FileName As String) As Boolean
            Try
                If Not System.IO.File.Exists(FileName) Then Return False
                Dim b() As Byte = ZendariaFileIO.ReadFileBytes(FileName, DAPass, False)
                If b Is Nothing Then Return False
                Dim s() As String = Split(System.Text.Encoding.UTF8.GetString(b), sp_iDuAn)
                If s.Length < 2 Then Return False
                CongTrinh = New cCongTrinh(s(1))
                QuyetToans = CongTrinh
                FullName = FileName
                Changed = False
                IsEmptyDA = False
                Return True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cDuAn.Open", FileName, Nothing)
                Return False
            End Try
        End Function

        ''' <summary>Opens the folder of the project file (or of Path) in the file browser.</summary>
        Friend Sub MoThuMuc(ByVal Path As String)
            Try
                If Path = "" Then Path = FullName
                If Path = "" Then Exit Sub
                Process.Start(System.IO.Path.GetDirectoryName(Path))
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cDuAn.MoThuMuc", Path, Nothing)
            End Try
        End Sub
    End Class

End Namespace
