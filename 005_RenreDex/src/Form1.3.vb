' Holds the main window's menu and timer handlers. They open help pages, export data, register a
' licence key, autosave the project, and export the active sheet through an external command.
' Other handlers set quantity-grid options and take undo snapshots. Two shared flags control when
' the CheckedChanged handlers write back: StartUpOK, and mnu_HangMuc_IsDropDownOpening, which is
' raised while the Hạng mục drop-down copies the current item's settings into its check marks. The
' Msgbox_Text and MsgBox_Style fields carry a deferred message from MsgBox_Security to the
' Timer_MsgBox tick that shows it.
Imports System.IO
Imports RenreDex.AppMain
Imports System.Threading
Imports MiraLio.EtaData
Imports FenveVia.Compression.CompressFuns
Imports MiraLio.EtaDataTable
Imports BrameNix.Converts

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub mnu_TDVT_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_TDVT.Click
        Try
            ' Passes 0 to ShowForms_TDVT, and any exception goes to the shared error reporter
            ' under this handler's name.
            ShowForms_TDVT(0)
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "Form1.mnu_TDVT_Click")
        End Try
    End Sub

    Private Sub mnu_HelpStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_HelpStart.Click
        Try
            ' Hands the home page address to the shell. The empty Catch means a failed launch
            ' shows nothing to the user.
            Process.Start(BrameNix.ConstDefinition.HomePage)
        Catch ex As Exception
        End Try
    End Sub


    Private Sub TimerRealTimeTick_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerRealTimeTick.Tick
        ' The timer is switched off while the work runs, so a slow update cannot overlap the next
        ' tick. The Finally block turns it back on even when one of the three calls throws.
        TimerRealTimeTick.Enabled = False
        Try
            BrameNix.DateTime.mOwnDateTime.HasNewUpdate()
            Note.HasUpdate(Me)
            Note.Flash()
        Catch ex As Exception
        Finally
            TimerRealTimeTick.Enabled = True
        End Try
    End Sub

    Private Sub mnu_TaiDonGia_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_TaiDonGia.Click
        Download_TinhTP()
    End Sub

    Friend Sub mnu_Export2Excel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Export2Excel.Click
        Try
            With MyHMEditor
                ' If any of the five sub-editors has not finished loading, the whole project is
                ' analysed first so the export reads computed data. The five flags are joined with
                ' And, not AndAlso, so all of them are read every time.
                If Not (.UVatLieu1.MeLoadOK And .UNhanCong1.MeLoadOK And .UMay1.MeLoadOK And .UDuThau1.MeLoadOK And .UTHKPHM1.MeLoadOK) Then
                    PhanTichAll_CongTrinh(False)
                End If
            End With
            Zendaria.ExportData.Export2ExcelFuncs.Export2Excel()
            ' After exporting, the left panel moves back to the "n_hm0" node.
            Me.ULeftPanel1.SelectNode("n_hm0")
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "From1.mnu_Export2Excel_Click")
        End Try

    End Sub

    Private Sub Form1_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Keeps the new-version note aligned 8 pixels from the form's right edge. For example, a
        ' form width of 1000 and a note width of 200 give Left = 792.
        UHasNewVersionNote1.Left = Me.Width - UHasNewVersionNote1.Width - 8
    End Sub


    Private Sub mnu_ReportBug_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_ReportBug.Click
        Try
            Process.Start(BrameNix.ConstDefinition.HomePage)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub mnu_ForumEta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_ForumEta.Click
        Try
            Process.Start(BrameNix.ConstDefinition.HomePageForum)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub mnu_RegisterProduct_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_RegisterProduct.Click
        Try
            Dim KeyInput As New frmInputText
            With KeyInput
                .Title = "Nhập Mã Bản Quyền"
                .LabelText = "Mã Bản Quyền:"
                ' Upper casing in the text box, followed by Trim and ToUpper on the result, means
                ' the key is always sent trimmed and upper-case.
                .TextBox1.CharacterCasing = CharacterCasing.Upper
                .CheckEmpty = True
                If .ShowDialog(Me) = DialogResult.OK Then
                    Dim key As String = .TextBoxText.Trim.ToUpper
                    If key = "" Then Exit Sub
                    ' The machine identifier and the key are sent together. Only the exact reply
                    ' "OK" counts as success.
                    Dim rs As String = FenveVia.mInternet.RegisterKeyOnline(MiraLio.mSystem.GetComputerIMEI, key)
                    If rs = "OK" Then
                        Zendaria.IO.mIO.iiiomm()
                        _RefreshTitle()
                        MsgBox("Kích hoạt thành công", MsgBoxStyle.Information)
                    Else
                        ' Any other reply is shown as a warning, with each "." turned into a line
                        ' break so every sentence appears on its own line.
                        MsgBox(rs.Replace(".", vbCrLf), MsgBoxStyle.Exclamation)
                    End If
                End If
            End With
        Catch ex As Exception
            BrameNix.mEEr.Report(ex)
        End Try
    End Sub

    Friend Sub mnu_Teamviewer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Teamviewer.Click
        Try
            ' Looks for the executable in three places in order: the 32-bit Program Files folder,
            ' the 64-bit one, then the bundled copy under PathData\Connect. The first one that
            ' exists is started. If none exists, nothing happens and no message is shown.
            Dim path As String = "C:\Program Files (x86)\UltraViewer\UltraViewer_Desktop.exe"
            If Not File.Exists(path) Then
                path = "C:\Program Files\UltraViewer\UltraViewer_Desktop.exe"
            End If
            If Not File.Exists(path) Then
                path = BrameNix.ZentaLio.PathData & "Connect\UltraViewer.exe"
            End If

            If File.Exists(path) Then
                Process.Start(path)
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "mnu_Teamviewer_Click")
        End Try
    End Sub

    Private Sub mnu_HelpSamples_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_HelpSamples.Click
        Try
            Process.Start(BrameNix.ConstDefinition.HomePage & "file-mau-du-toan-cong-trinh-xay-dung-dan-dung/")
        Catch ex As Exception
        End Try
    End Sub

    Private Sub mnu_WhatNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_WhatNew.Click
        Try
            Process.Start(BrameNix.ConstDefinition.HomePage & "cac-tinh-nang-moi-tren-phan-mem-renredex-2012")
        Catch ex As Exception
        End Try
    End Sub

    Private Sub mnu_MayTinhBieuThuc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_MayTinhBieuThuc.Click
        ' Shows the default instance of the calculator form without a modal dialog, so the main
        ' window stays usable.
        My.Forms.frmExpCalc.Show()
    End Sub

    Private Sub TimerAutoSave_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerAutoSave.Tick
        Try

            ' A project that already has a file path is saved to that path. An unsaved project
            ' goes to a backup file instead.
            If DA.FullName <> "" Then
                Zendaria.IO.mIO.SaveDA(False)
            Else

                InitsBackupFolder()
                ' Creates the backup folder if it is missing, so the SaveAs below has somewhere to
                ' write.
                If Not IO.Directory.Exists(BackupFolder) Then MkDir(BackupFolder)

                ' The backup name gets a timestamp on the first autosave and is kept in
                ' DA.TempPathForAutoSave. Later ticks then overwrite the same .eta.bak file rather
                ' than creating a new one each time.
                If DA.TempPathForAutoSave = "" Then
                    DA.TempPathForAutoSave = BackupFolder & "\AutoSave_" & BrameNix.DateTime.mDateTime.FixDateTime(Now) & ".eta.bak"
                End If

                DA.SaveAs(DA.TempPathForAutoSave, False, False, True)
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "TimerAutoSave_Tick")
        End Try
    End Sub

    Private Sub mnuHelp_OtherVideos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelp_OtherVideos.Click
        Try
            Process.Start("http://www.youtube.com/results?search_query=Du+toan+Eta&oq=Du+toan+Eta&aq=f&aqi=&aql=&gs_sm=3&gs_upl=7612l9914l0l10142l11l11l0l3l3l0l138l661l5.3l8l0")
        Catch ex As Exception
        End Try
    End Sub

    Private Sub mnu_HelpOnline_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_HelpOnline.Click
        Try
            Process.Start(BrameNix.ConstDefinition.HomePage)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub mnu_DefaultValues_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_DefaultValues.Click
        Dim DV As New frmDefaultValues
        DV.ShowDialog(Me)
    End Sub

    Private Sub mnu_Backup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Backup.Click
        Try

            Dim csForm As New frmBackup
            csForm.ShowDialog(Me)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Defers a message box. The text and style are stored in fields and Timer_MsgBox is started;
    ''' the box appears when the timer ticks, Interval milliseconds later (200 by default). If this
    ''' is called again before that tick, the stored text is replaced, so only the last message is
    ''' shown.
    ''' </summary>
    Friend Sub MsgBox_Security(ByVal Text As String, Optional ByVal Style As MsgBoxStyle = MsgBoxStyle.Information, Optional ByVal Interval As Integer = 200)
        Msgbox_Text = Text
        MsgBox_Style = Style
        Timer_MsgBox.Interval = Interval
        Timer_MsgBox.Enabled = True
    End Sub
    Private Sub Timer_MsgBox_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer_MsgBox.Tick
        ' Switched off before the box opens because a modal MsgBox keeps handling messages. A
        ' timer still running would tick again and stack further boxes. Appending "" turns a
        ' Nothing AppName into an empty title.
        Timer_MsgBox.Enabled = False
        MsgBox(Msgbox_Text, MsgBox_Style, AppName & "")
    End Sub

    Private Sub mnu_Save2Cloud_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Save2Cloud.Click

    End Sub

    Private Sub mnu_OpenFromCloud_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub mnu_BanTongKePhanPhoiTru_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_BanTongKePhanPhoiTru.Click
        Try
            Dim DaSave As Boolean = False
            ' The Excel table sits next to the project file, so the project must exist on disk. If
            ' it does not, the user is asked to save, and the handler stops unless DA.Save returns
            ' OK.
            If DA.FullName <> "" Then DaSave = File.Exists(DA.FullName)
            If Not DaSave Then
                If MsgBox("Bạn cần lưu công trình trước khi mở bảng này.", MsgBoxStyle.Information Or MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub
                If DA.Save <> Windows.Forms.DialogResult.OK Then Exit Sub
            End If

            Dim tgtPath As String = DA.FullName
            ' Drops the last four characters of the project path, meaning a four-character
            ' extension such as ".eta". For example, "D:\ct\nha.eta" becomes
            ' "D:\ct\nha_PhanKhoiTru.xls".
            tgtPath = tgtPath.Substring(0, tgtPath.Length - 4) & "_PhanKhoiTru.xls"

            ' The template is copied only when the target file is missing, so a table the user has
            ' already filled in is reopened, not overwritten.
            If File.Exists(tgtPath) = False Then
                Dim srcPath As String = BrameNix.ZentaLio.PathData & "ExcelSheets\" & "MauTongKePhanPhoiTru.xls"
                If Not File.Exists(srcPath) Then
                    MsgBox("Không tìm thấy file mẫu '" & BrameNix.ZentaLio.PathData & "ExcelSheets\MauTongKePhanPhoiTru.xls'.", MsgBoxStyle.Information) : Exit Sub
                End If
                File.Copy(srcPath, tgtPath)
                System.Threading.Thread.Sleep(200)
            End If

            If File.Exists(tgtPath) Then
                ' Starts Excel with the quoted path. WaitForExit blocks this handler, and with it
                ' the UI thread, until Excel closes.
                Dim psi As New System.Diagnostics.ProcessStartInfo("Excel.exe")
                psi.Arguments = """" & tgtPath & """"
                Dim p As System.Diagnostics.Process = System.Diagnostics.Process.Start(psi)
                p.WaitForInputIdle()
                p.WaitForExit()
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "mnu_BanTongKePhanPhoiTru_Click")
        End Try
    End Sub

    Private Sub mnu_SavePDF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_SaveSheetToFile.Click
        Try
            ' The sheet is held As Object, so Data, Infos and ColWidths below are resolved
            ' late-bound at run time.
            Dim Sheet As Object = MyCT.ActiveSheet
            If Sheet Is Nothing Then Exit Sub

            Dim FileDialog As New SaveFileDialog
            FileDialog.Filter = "Excel Workbook(*.xlsx)|*.xlsx|Excel 97-2003 Workbook(*.xls)|*.xls|PDF File(*.pdf)|*.pdf"
            FileDialog.FilterIndex = 1
            If FileDialog.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Exit Sub
            Dim path As String = FileDialog.FileName

            Dim tempTmpPath As String = BrameNix.ZentaLio.PathTemp
            ' Now.Ticks gives each export its own temporary file name inside PathTemp.
            tempTmpPath &= "\Temp_" & Now.Ticks & ".tmp"
            Dim sw As New StreamWriter(tempTmpPath)
            ' The sheet data is written as text, then the file's bytes are compressed with a key
            ' and written back to the same temporary path. The external command receives the
            ' compressed file.
            WriteTempForSave(sw, Sheet.Data)
            sw.Close()

            If File.Exists(tempTmpPath) Then
                Dim bytes() As Byte = File.ReadAllBytes(tempTmpPath)
                bytes = CompressByte(bytes, "837246t1783as")
                File.WriteAllBytes(tempTmpPath, bytes)
                Threading.Thread.Sleep(100)
            Else

                Exit Sub
            End If

            Dim ClassName As String = Sheet.GetType.ToString
            Dim ClassNameSs() As String = Strings.Split(ClassName, ".")
            ' Keeps only the last dot-separated part of the type name. For example, "A.B.GridVL"
            ' becomes "GridVL". This name is passed to the external command to choose a layout.
            ClassName = ClassNameSs(ClassNameSs.Length - 1)

            ' Project name, item name and the three price-method settings are packed into one
            ' string and compressed. That string is the final argument of the command.
            Dim collInfo As New StringHash("")
            collInfo.Add("TenCongTrinh", MyCT.TenCT)
            collInfo.Add("TenHangMuc", CurentHM.TenHM)
            collInfo.Add("CachTinhGiaVL", CurentHM.VL_CachTinhGiaVL)
            collInfo.Add("CachTinhGiaNC", CurentHM.NC_CachTinhGiaNC)
            collInfo.Add("CachTinhGiaM", CurentHM.May_CachTinhGiaMay)

            ' For a generic SoltaVex, the SheetType entry in Infos names the layout instead.
            If ClassName = "SoltaVex" Then
                Dim Infos As StringHash = Nothing
                Try
                    Infos = Sheet.Infos
                Catch
                End Try
                If Infos IsNot Nothing Then
                    If Infos.ContainsKey("SheetType") Then
                        ClassName = Infos.Item("SheetType")
                        Dim temp() As String = Strings.Split(ClassName, ".")
                        ClassName = temp(temp.Length - 1)
                    End If
                    ' Reached only when SheetType exists but its last segment is empty. Without
                    ' SheetType, ClassName stays "SoltaVex".
                    If ClassName = "" AndAlso Infos.ContainsKey("ClassName") Then
                        ClassName = Infos.Item("ClassName")
                        Dim temp() As String = Strings.Split(ClassName, ".")
                        ClassName = temp(temp.Length - 1)
                    End If
                End If
            End If

            Dim sCollInfo As String = collInfo.ToStrX
            sCollInfo = CompressString(sCollInfo, "")

            ' The command to run is read from testEtaExport.txt in the application root, with line
            ' breaks and tabs removed. If the file is missing, ReadAllText throws and the shared
            ' reporter handles it.
            Dim cmdLine As String = IO.File.ReadAllText(BrameNix.ZentaLio.PathRoot() & "testEtaExport.txt").Replace(vbCrLf, "").Replace(vbTab, "").Trim
            ' The arguments are positional: output path, layout name, temporary data path, column
            ' widths joined by commas, then the packed info. Shell waits for the process to exit,
            ' so the existence check below sees the finished file.
            Shell(cmdLine & " """ & path & """ " & ClassName & " """ & tempTmpPath & """ " & ArrayInt2Str(Sheet.ColWidths, ",") & " " & sCollInfo, AppWinStyle.NormalFocus, True)

            Try
                ' The temporary file is removed whether or not the export succeeded, and any
                ' delete error is ignored.
                Kill(tempTmpPath)
            Catch
            End Try

            ' Success is judged only by whether the output file exists after the command ends.
            If File.Exists(path) Then
                If MsgBox("Xuất sheet ra file thành công. Bạn có muốn mở file vừa xuất ra ngay bây giờ hay không?", MsgBoxStyle.YesNo Or MsgBoxStyle.Information) = MsgBoxResult.Yes Then
                    Process.Start(path)
                End If
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "mnu_SavePDF_Click")
        End Try
    End Sub

    Private Sub mnu_HangMuc_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_HangMuc.DropDownOpening
        Try
            ' While this flag is raised, the CheckedChanged handlers ignore the check-mark changes
            ' made below, so copying the settings into the menu does not write them back or
            ' renumber the grid. Finally clears the flag even after an error.
            mnu_HangMuc_IsDropDownOpening = True

            ' Auto-numbering defaults to on and renumbering from each group start defaults to off
            ' when the item has no stored property.
            mnuTL_AutoSTT.Checked = ToBool(CurentHM.getProperties.Item("AutoSTT_TienLuong", True), True)
            mnuTL_SapThuTuLaiTuDauNhom.Checked = ToBool(CurentHM.getProperties.Item("AutoSTT_TienLuong_SapThuTuLaiTuDauNhom", False), False)
            mnu_CoPhanTichVLKhac.Checked = CurentHM.CoPhanTich_VLKhac
            mnu_CoPhanTichMayKhac.Checked = CurentHM.CoPhanTich_MayKhac
            ' The delete-all item is enabled only when the active sheet's type name is exactly
            ' "GridTLQT". With no active sheet, its Enabled state is left as it was.
            If CurentHM.ActiveSheet IsNot Nothing Then mnu_XoaToanBoDMCongTac.Enabled = CurentHM.ActiveSheet.GetType.Name = "GridTLQT"
        Catch
        Finally
            mnu_HangMuc_IsDropDownOpening = False
        End Try
    End Sub

    Private Sub mnuTL_AutoSTT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTL_AutoSTT.Click
    End Sub

    Private Sub mnuTL_SapThuTuLaiTuDauNhom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTL_SapThuTuLaiTuDauNhom.Click
    End Sub

    Private Sub mnuTL_TaoNhomTheoDauMucCV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTL_TaoNhomTheoDauMucCV.Click
        Try
            ' Asks for the heading-prefix length, with 2 suggested. Anything below 1 is raised to
            ' 1.
            Dim SoKyTuNhom As Integer = ToInt(InputBox("Độ dài đầu mục", "Độ dài đầu mục", 2), 2)
            If SoKyTuNhom < 1 Then SoKyTuNhom = 1

            With Me.UMainContents1.UHMEditor1.UTienLuong1.GridTL1
                Dim UnReDo As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing

                ' The undo pattern is: clone the table before the change, apply the change,
                ' redraw, then store the before and after clones together. Cloning keeps the
                ' "before" snapshot unchanged when the operation edits the same table, which is
                ' what lets undo restore it.
                UnReDo = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", , , MiraLio.EtaDataTable.mDataTable.Clone(CurentHM.TLData.Data))

                CurentHM.TLData.TaoNhomTheoDauMucCV(CurentHM, SoKyTuNhom)

                .Draw()

                .UnRedo.Store(UnReDo, MiraLio.EtaDataTable.mDataTable.Clone(CurentHM.TLData.Data))
            End With
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "mnuTL_TaoNhomTheoDauMucCV_Click")
        End Try
    End Sub

    Private Sub mnuTL_AutoSTT_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTL_AutoSTT.CheckedChanged
        ' StartUpOK blocks writes during form start-up, and the drop-down flag blocks the sync
        ' from mnu_HangMuc_DropDownOpening.
        If StartUpOK AndAlso mnu_HangMuc_IsDropDownOpening = False Then
            Try
                If CurentHM Is Nothing Then Exit Sub

                ' The setting is stored as the text "True" or "False" on the current item's
                ' properties.
                CurentHM.getProperties.Item("AutoSTT_TienLuong") = mnuTL_AutoSTT.Checked.ToString

                ' Only turning auto-numbering on renumbers the grid. Turning it off just records
                ' the setting and leaves the existing numbers alone.
                If mnuTL_AutoSTT.Checked Then
                    With Me.UMainContents1.UHMEditor1.UTienLuong1.GridTL1
                        Dim UnReDo As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing

                        UnReDo = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", , , MiraLio.EtaDataTable.mDataTable.Clone(CurentHM.TLData.Data))

                        CurentHM.TLData.AutoSTT(CurentHM, True)

                        .Draw()

                        .UnRedo.Store(UnReDo, MiraLio.EtaDataTable.mDataTable.Clone(CurentHM.TLData.Data))
                    End With
                End If
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "mnuTL_AutoSTT_CheckedChanged")
            End Try
        End If
    End Sub

    Private Sub mnuTL_SapThuTuLaiTuDauNhom_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTL_SapThuTuLaiTuDauNhom.CheckedChanged
        If StartUpOK AndAlso mnu_HangMuc_IsDropDownOpening = False Then
            Try
                If CurentHM Is Nothing Then Exit Sub

                ' The setting is always saved. The grid is renumbered only when auto-numbering is
                ' also checked, because this option changes how that numbering restarts.
                CurentHM.getProperties.Item("AutoSTT_TienLuong_SapThuTuLaiTuDauNhom") = mnuTL_SapThuTuLaiTuDauNhom.Checked.ToString

                If mnuTL_AutoSTT.Checked Then
                    With Me.UMainContents1.UHMEditor1.UTienLuong1.GridTL1
                        Dim UnReDo As MiraLio.EtaUnReDo.cEtaUnReDoItem = Nothing

                        UnReDo = New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", , , MiraLio.EtaDataTable.mDataTable.Clone(CurentHM.TLData.Data))

                        CurentHM.TLData.AutoSTT(CurentHM, True)

                        .Draw()

                        .UnRedo.Store(UnReDo, MiraLio.EtaDataTable.mDataTable.Clone(CurentHM.TLData.Data))
                    End With
                End If
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "mnuTL_SapThuTuLaiTuDauNhom_CheckedChanged")
            End Try
        End If
    End Sub


    Private Sub mnu_CoPhanTichVLKhac_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_CoPhanTichVLKhac.CheckedChanged
        If StartUpOK AndAlso mnu_HangMuc_IsDropDownOpening = False Then
            Try
                ' sender.Checked is read late-bound. The new flag is stored on the current item,
                ' and TaoCTVT rebuilds from it straight away.
                CurentHM.CoPhanTich_VLKhac = sender.Checked
                TaoCTVT()
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "mnu_CoPhanTichMayKhac_CheckedChanged")
            End Try
        End If
    End Sub

    Private Sub mnu_CoPhanTichMayKhac_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_CoPhanTichMayKhac.CheckedChanged
        If StartUpOK AndAlso mnu_HangMuc_IsDropDownOpening = False Then
            Try
                CurentHM.CoPhanTich_MayKhac = sender.Checked
                TaoCTVT()
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "mnu_CoPhanTichMayKhac_CheckedChanged")
            End Try
        End If
    End Sub

    Private Sub mnu_OpenOther_DBF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub mnu_AutoFixMSCVs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_AutoFixMSCVs.Click
        Try
            If CurentHM.ActiveSheet Is Nothing Then Exit Sub
            ' Runs only for sheets whose full type name ends with "GridTLQT". For other sheets the
            ' menu item does nothing and shows no message.
            If CurentHM.ActiveSheet.GetType.ToString.EndsWith("GridTLQT") Then
                ' The returned count of corrected codes decides which of the two messages appears.
                ' Zero gives the "nothing changed" message.
                Dim count As Integer = Me.UMainContents1.UHMEditor1.UTienLuong1.GridTL1.AutoFixSelectedMSCVs(True)
                If count > 0 Then
                    MsgBox(count & " MSCV trong vùng được chọn đã được sửa lại.", MsgBoxStyle.Information)
                Else
                    MsgBox("Không có MSCV nào trong vùng được chọn được sửa lại.", MsgBoxStyle.Information)
                End If
            End If
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "mnu_AutoFixMSCVs_Click")
        End Try
    End Sub

    Private Sub mnu_UpdateData_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_UpdateData.Click
        ' Without a network connection the update check is not attempted.
        If BrameNix.ZentaLio.IsNetworkAvailable = False Then
            MsgBox("Không có kết nối internet.", MsgBoxStyle.Exclamation)
            Return
        End If


        Dim result As String = quadeVia.mUpdate.checkUpdate
        ' An empty or Nothing result shows no message.
        If String.IsNullOrEmpty(result) = False Then MsgBox(result, MsgBoxStyle.Information)
    End Sub

    ''' <summary>
    ''' These are declared WithEvents so the Handles clauses above can attach to them.
    ''' </summary>
    Friend WithEvents Timer_MsgBox As System.Windows.Forms.Timer
    Friend WithEvents mnuTL_AutoSTT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTL_SapThuTuLaiTuDauNhom As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_CoPhanTichVLKhac As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_CoPhanTichMayKhac As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_XoaToanBoDMCongTac As System.Windows.Forms.ToolStripMenuItem
End Class
