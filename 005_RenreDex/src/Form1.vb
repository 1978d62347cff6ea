' Runs the application's window from start-up to close. The constructor tidies the two header
' prefixes and stores the window handle. Load reads a project path from the command line, applies
' basic settings, starts the timers and repairs font defaults. It then leaves the heavier work to
' the one-shot start-up timer, which loads reference data and either creates a default project or
' imports the file given on the command line, matching that file's TinhTP and TenDG values through
' SetDonGia. The title is rebuilt after start-up and on every device-change message. Closing asks
' about unsaved data, then persists settings and the DGCollection.DGCollect object.
Imports System.Drawing
Imports System.IO
Imports System.Threading
Imports RenreDex.Zendaria
Imports RenreDex.Zendaria.Skins.Fonts

Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports EtaImport
Imports BrameNix
Imports MiraLio
Imports RenreDex.Zendaria.ImportData

Imports FenveVia
Imports MivaTix

Imports System.Data.OleDb
Imports System.Threading.Thread
Imports SpreadsheetGear

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Dim IsChecked As Boolean = False
    ''' <summary>
    ''' Load sets this when the command line names an existing file; the start-up tick then imports
    ''' OpenDirectFilePath instead of preparing a new project, and clears the flag afterwards.
    ''' </summary>
    Dim IsOpenFileDirect As Boolean = False
    Dim OpenDirectFilePath As String = ""
    Public Note = uHasNewNote.innit
    Friend Lock_mnu_TuDongCapNhatGiaTB_VT_CheckedChanged As Boolean = False

    Private WithEvents pr As New Process()
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Trimming before appending one space means each header ends in exactly one space, so "
        ' HM  " becomes "HM ".
        BeginCTHeader = BeginCTHeader.Trim() + " "
        BeginHMHeader = BeginHMHeader.Trim() + " "
        ' Reading Handle forces the window handle to be created here, so MyHandle is valid before
        ' Load runs; Load stores it again.
        MyHandle = Me.Handle
    End Sub
    Protected Overrides Sub WndProc(ByRef m As Message)
        ' &H219 is the Windows WM_DEVICECHANGE message, sent when a device is attached or removed;
        ' mIO.iiiomm runs first and the title is rebuilt after it.
        If m.Msg = &H219 Then
            Zendaria.IO.mIO.iiiomm()
            _RefreshTitle()
        End If
        MyBase.WndProc(m)
        ' This runs after the base handler for every message the window receives, not only device
        ' changes.
        ZentaLio.CheckInternetConnection()
    End Sub
    Friend Sub RefreshTitle()
        _RefreshTitle()
    End Sub
    ''' <summary>
    ''' The title is AppName, version and edition name, then " - [full name]" when DA has a
    ''' non-empty FullName. A "PO" edition adds an end date, and any edition other than Ultimate,
    ''' Client or Free adds an upgrade end date.
    ''' </summary>
    Private Sub _RefreshTitle()
        Try
            Dim MyText As String = mThongTinPB.TenPhienBan

            MyText = AppName + " " + MyVersion() + " " + MyText
            If DA IsNot Nothing Then
                If DA.FullName <> "" Then
                    MyText = MyText + "  -   [" + DA.FullName + "]"
                End If
            End If

            If mThongTinPB.KyHieu = "PO" Then
                MyText += "   ---   Ngày hết hạn " + BrameNix.DateTime.mDateTime.Date2Str(mThongTinPB.NgayKetThuc)
            ElseIf mThongTinPB.TenPhienBan <> "Ultimate" AndAlso mThongTinPB.TenPhienBan <> "Client" AndAlso mThongTinPB.TenPhienBan <> "Free" Then
                MyText += "   ---   Ngày hết hạn nâng cấp " + BrameNix.DateTime.mDateTime.Date2Str(mThongTinPB.NgayKetThuc)
            End If

            Me.Text = MyText
        Catch ex As Exception
            ' Any failure while reading edition data still leaves a non-empty title.
            Me.Text = AppName + " 3x"
        End Try
    End Sub
    Private GopYMsgs() As String = New String() {"Góp ý, báo lỗi...", _
                                                "Góp ý những điểm hạn chế của " + AppName + "", _
                                                "Yêu cầu thêm tính năng ..."}
    Dim TTT As Double = 0
    Friend Msgbox_Text As String = ""
    Friend MsgBox_Style As MsgBoxStyle = MsgBoxStyle.Information
    Dim mnu_HangMuc_IsDropDownOpening As Boolean = False
    Friend Lock_chk_TinhTheoTT012015_CheckedChanged As Boolean = False

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            mnu_Backup.Visible = False
            ' Yes saves and cancels closing only if that save is itself cancelled; No closes
            ' without saving; Cancel keeps the window open.
            If DA.Changed Then
                Select Case MsgBox("Dữ liệu công trình đã có sự thay đổi. Bạn có muốn lưu lại hay không?", MsgBoxStyle.YesNoCancel + MsgBoxStyle.Question, AppName + "")
                    Case MsgBoxResult.Yes
                        If DA.Save = DialogResult.Cancel Then
                            e.Cancel = True
                            Exit Sub
                        End If

                    Case MsgBoxResult.Cancel
                        e.Cancel = True
                        Exit Sub
                End Select
            End If

            ' AppClosing is set before the settings are gathered and written, so code that checks
            ' it sees the shutdown in progress.
            AppClosing = True
            GetCurrentSettings()
            ' GetCurrentSettings must run first so the file written under PathData holds the
            ' current state.
            MySettings.Save(PathData() + "EtaSettings.ess")

            SaveDefaultValues()

            ' The window is hidden and removed from the taskbar before the remaining saves, so it
            ' disappears while they run.
            Me.Visible = False
            Me.ShowInTaskbar = False

            Dim DGC = DGCollection.DGCollect
            If DGC.Changed Then
                DGC.Save("", True)
            End If
            DGC = Nothing

            UBottomPanel1.PopupNotifier1.Dispose()

            ' A leftover GiaTB\info.eta under TinhTP_Path is deleted so the next start does not
            ' find it.
            Dim fInfo_update_Tp = AppMain.TinhTP_Path + "GiaTB\info.eta"
            If File.Exists(fInfo_update_Tp) Then Kill(fInfo_update_Tp)
        Catch ex As Exception
            ' Errors are reported without setting e.Cancel, so the form still closes after a
            ' failed save step.
            mEEr.Report(ex, "Form1_FormClosing", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Ctrl+PageDown and Ctrl+PageUp step through the editor tabs, stopping at the first and last
    ''' tab instead of wrapping.
    ''' </summary>
    Private Sub Form1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            If e.KeyCode = Keys.PageDown Then
                If My.Computer.Keyboard.CtrlKeyDown Then
                    If UMainContents1.UHMEditor1.TabControl_Content.SelectedIndex < UMainContents1.UHMEditor1.TabControl_Content.TabCount - 1 Then
                        UMainContents1.UHMEditor1.TabControl_Content.SelectedIndex += 1
                    End If
                    ' The key press is suppressed even at the last tab, so the shortcut never
                    ' reaches the focused control.
                    e.SuppressKeyPress = True
                End If
            ElseIf e.KeyCode = Keys.PageUp Then
                If My.Computer.Keyboard.CtrlKeyDown Then
                    If UMainContents1.UHMEditor1.TabControl_Content.SelectedIndex > 0 Then
                        UMainContents1.UHMEditor1.TabControl_Content.SelectedIndex -= 1
                    End If
                    e.SuppressKeyPress = True
                End If
            End If
        Catch ex As Exception
            mEEr.Report(ex, "Form1_KeyDown", "", Nothing)
        End Try
    End Sub
    Friend WithEvents TimerRealTimeTick As System.Windows.Forms.Timer
    Friend WithEvents TimerReGetRealTime As System.Windows.Forms.Timer
    Friend WithEvents TimerAutoSave As System.Windows.Forms.Timer
    Friend WithEvents mnu_Backup As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Basic settings, timers and fonts are prepared here; the project itself is set up later by
    ''' TimerStartUp_Tick.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Zendaria.IO.mIO.iiiomm()
            MyHandle = Me.Handle
            MenuStrip1.Renderer = New clsMenuRenderer()

            If My.Application.CommandLineArgs.Count > 0 Then
                Dim FilePath As String = My.Application.CommandLineArgs.Item(0)
                ' An unquoted path containing spaces arrives split over several arguments, so the
                ' following arguments are joined back with single spaces until the text ends in
                ' ".eta" or ".telraren". For example, "C:\My" and "Job.eta" become "C:\My Job.eta".
                If (Not FilePath.ToLower.EndsWith(".eta") And Not FilePath.ToLower.EndsWith(".telraren")) AndAlso My.Application.CommandLineArgs.Count > 1 Then
                    Dim i As Integer
                    For i = 1 To My.Application.CommandLineArgs.Count - 1
                        Dim MyString2 As String = My.Application.CommandLineArgs.Item(i)
                        FilePath += " " + MyString2

                        If FilePath.ToLower.EndsWith(".eta") Or FilePath.ToLower.EndsWith(".telraren") Then
                            Exit For
                        End If
                    Next
                End If


                ' Only a path that exists on disk is kept; otherwise start-up continues as if no
                ' file was given.
                If FilePath <> "" Then
                    If File.Exists(FilePath) Then
                        IsOpenFileDirect = True
                        OpenDirectFilePath = FilePath
                    End If
                End If
            End If


            SetBasicSettings()

            TimerRealTimeTick.Enabled = True
            TimerReGetRealTime.Enabled = True


            ' AutoSaveTime counts minutes. Zero or less leaves autosave off, and 5 gives an
            ' interval of 5 * 60000 = 300000 ms.
            TimerAutoSave.Enabled = AutoSaveTime > 0
            If TimerAutoSave.Enabled = True Then
                TimerAutoSave.Interval = AutoSaveTime * 60000
            End If

            ToolBar.mToolBar.RecentProjects_Init()
            ' The wage and machine price documents the price sheets list and look up by key.
            Zendaria.NhanCongs.mNhanCongs.VanbanGiaNCs_Inits() : Zendaria.Mays.mMays.VanbanGiaCMs_Inits()

            ' The remaining start-up work runs in TimerStartUp_Tick, which can fire only after
            ' Load returns and the message loop is running.
            TimerStartUp.Interval = 50

            TimerStartUp.Enabled = True

            Dim NeedReSetFont As Boolean = False

            ' An empty font name or a size below 3 is replaced by fixed defaults, and a missing
            ' BaseFonts_Base also forces BaseFonts_Reset.
            If DefaultFontName = "" Then
                DefaultFontName = "Times New Roman"
                NeedReSetFont = True
            End If


            If DefaultFontSize < 3 Then
                DefaultFontSize = 11
                NeedReSetFont = True
            End If

            If BaseFonts_Base Is Nothing Then NeedReSetFont = True
            If NeedReSetFont = True Then
                BaseFonts_Reset()
            End If

            mFixFontError.AutoFixFontError(Me)
            UBottomPanel1.TinhThanh = MySettings.Item("TinhTP", "")

            Dim workingRectangle As Rectangle = Screen.FromControl(Me).WorkingArea
            ' Working areas wider than 1400 pixels set cColumn.hightScreen to 21; narrower screens
            ' keep its current value.
            If 1400 < workingRectangle.Width Then
                cColumn.hightScreen = 21
            End If

            ' The relative path is resolved against the process's current directory, and both
            ' menus below are enabled only when that file exists there.
            Dim fIsBoXayDung = System.IO.File.Exists("VeltaRa.dll")
            mnu_DownCVToCurTienLuong.Enabled = fIsBoXayDung
            mnu_upDonGia.Enabled = fIsBoXayDung

        Catch ex As Exception
            mEEr.Report(ex, "Form1.Load", "", Nothing)
        Finally
            ' WindowState is restored even when Load failed; a missing setting falls back to 0,
            ' which is FormWindowState.Normal.
            Me.WindowState = Converts.ToInt(MySettings.Item("WindowState", ""), 0)
        End Try
    End Sub
    ''' <summary>
    ''' The project's TinhTP and TenDG values are matched against the toolbar combos, and a missing
    ''' TinhTP entry can be downloaded. The combo is then refreshed and the whole match restarted at
    ''' retry. When TinhTP and at least one TenDG name match, the TenDG entry is checked in
    ''' cb_DonGia; otherwise a not-found message appears if both values were present.
    ''' </summary>
    Friend Sub SetDonGia()
        Try
retry:
            ' TenDG is read only when TinhTP is set, so an empty TP always leaves DonGia empty.
            Dim TP = DA.CongTrinh.Infos.Item("TinhTP", "", True) : Dim DonGia = ""
            If TP <> "" Then
                DonGia = DA.CongTrinh.Infos.Item("TenDG", "", True)
            End If
            Dim ok As Boolean = False

            With UToolBar1
                If TP <> "" Then
                    If .cb_TinhTP.Items.Count > 0 Then
                        For i = 0 To .cb_TinhTP.Items.Count - 1
                            ' Items are compared by their display text, ignoring case.
                            If .cb_TinhTP.Items(i).ToString.ToLower = TP.ToLower Then
                                ok = True
                                Exit For
                            End If
                        Next
                    End If
                    If ok = False Then
                        If MsgBox("Không tìm thấy đơn giá '" + TP + "'. Bạn có muốn tải về từ Internet ngay bây giờ hay không?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                            ' TinhUni2 supplies the name used in the download link and temporary
                            ' file; without an entry there is nothing to download.
                            If Not TinhUni2.ContainsKey(TP) Then
                                Call MsgBox("Không xác định được đường dẫn của đơn giá '" + TP + "'.", MsgBoxStyle.Exclamation)

                                GoTo KiemTraDonGia
                            End If
                            Dim nameEngDVF As String = TinhUni2(TP)
                            Dim jd = New frmDownloadFile
                            jd.FileLink = ConstDefinition.DataETAvn + "loadFile/donGia" + "/" + nameEngDVF + "/" + nameEngDVF + "/rar/" + HexHID
                            ' The archive is saved as temp_<name>.rar in PathDataTinhTP and passed
                            ' to UpdateDonGia only if it exists after a successful download.
                            jd.SavePath = ZentaLio.PathDataTinhTP + "temp_" + nameEngDVF + ".rar"
                            jd.StartDownloadWhenFormLoad = True
                            Dim a = jd.ShowDialog(Me)
                            If a = Windows.Forms.DialogResult.OK Then
                                If File.Exists(ZentaLio.PathDataTinhTP + "temp_" + nameEngDVF + ".rar") Then
                                    Zendaria.ZendariaData.UpdateDonGia.mUpdateDonGia.UpdateDonGia((ZentaLio.PathDataTinhTP + "temp_" + nameEngDVF + ".rar"), True)
                                End If
                                ' After the refresh the method restarts at retry, so if TP is
                                ' still not listed the download prompt appears again until the
                                ' user declines or cancels.
                                Call AppMain.Refresh_cb_TinhTP()
                                GoTo retry
                            Else
                                GoTo KiemTraDonGia
                            End If
                        Else

                            GoTo KiemTraDonGia
                        End If

                    End If
                Else
                    ' An empty TP jumps ahead with ok still False; the later message needs a
                    ' non-empty TP, so nothing is shown.
                    GoTo KiemTraDonGia
                End If

                ' This point is reached only when TP matched a combo item, so TenDGOld and the
                ' combo text change only on a match.
                DA.CongTrinh.Infos.Item("TenDGOld", "", True) = DonGia

                .cb_TinhTP.Text = TP
KiemTraDonGia:
                ' Every failure path arrives here with ok False and skips the TenDG check.
                If ok Then
                    ok = False
                    If DonGia <> "" Then
                        If .cb_DonGia.Items.Count > 0 Then
                            ' TenDG may hold several names joined by ", ". For "A, B", either A or
                            ' B matching a cb_DonGia item name, ignoring case, sets ok, and Exit
                            ' For leaves only the inner loop.
                            Dim DGs() As String = Split(DonGia, ", ")
                            For Each DG In DGs
                                For i As Integer = 0 To .cb_DonGia.Items.Count - 1
                                    If .cb_DonGia.Items(i).Name.ToLower = DG.ToLower Then
                                        ok = True
                                        Exit For
                                    End If
                                Next
                            Next
                        End If
                    End If
                End If

                If ok = False Then
                    ' An empty TP or empty TenDG fails silently.
                    If TP <> "" And DonGia <> "" Then
                        MsgBox("Không tìm thấy đơn giá '" + DonGia + "' của '" + TP + "'")
                    End If
                Else
                    ' The whole TenDG string, not each split name, is passed to SetItemChecked.
                    .cb_DonGia.SetItemChecked(DonGia, True)
                End If
            End With
        Catch ex As Exception
            mEEr.Report(ex, "SetDonGia", "", Nothing)
        End Try
    End Sub


    Private Sub TimerStartUp_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerStartUp.Tick
        If Not Me.DesignMode Then
            Me.TopMost = False

            ' The timer is disabled before anything else, so this work runs once even if it
            ' throws.
            TimerStartUp.Enabled = False
            Try
                Dim TinhTP = MySettings.Item("TinhTP", "")
                If TinhTP = "" Then TinhTP = "Lạng Sơn"
                Dim DonGia = MySettings.Item("DonGia", "")

                ' Only when the key is absent is it seeded from TinhTP: the listed names give
                ' "GiaHT", any other "CLGiaHT", and the ini is saved at once. For example, the
                ' fallback TinhTP above is not listed, so it gets "CLGiaHT".
                If Settings_ini.ContainsKey("THVL.TenMnuBangDangXem") = False Then
                    Select Case TinhTP
                        Case "An Giang", "Bình Dương", "Bình Phước", "Bình Thuận", "Bạc Liêu", "Bến Tre", "Cà Mau", _
                             "Cần Thơ", "Đăknông", "Đà Nẵng", "Đắc Lắk", "Đồng Nai", "Đồng Tháp", "Gia Lai", "Hà Nam", "Hà Nội", "Hồ Chí Minh", "Hậu Giang", "Huế", "Khánh Hoà", "Kiên Giang", "Kon Tum", "Lâm Đồng", "Long An", "Ninh Thuận", "Phú Yên", "Quảng Bình", "Quảng Nam", "Quảng Ngãi", "Quảng Trị", "Sóc Trăng", "Tây Ninh", "Tiền Giang", "Trà Vinh", "Vĩnh Long", "Vũng Tàu"
                            Settings_ini.Add("THVL.TenMnuBangDangXem", "GiaHT")
                        Case Else
                            Settings_ini.Add("THVL.TenMnuBangDangXem", "CLGiaHT")
                    End Select

                    AppMain.Settings_ini_Save()

                End If

                '' Load đơn giá trước
                LoadTinhUni()
                DMBocXepVanChuyenVL.mDMBocXepVanChuyenVL.Load()
                ' The default project is created after the reference data loads and before
                ' StartUpOK is set and SetSettings applied.
                DA.CreateDefault()

                StartUpOK = True
                SetSettings()

                Me.ULeftPanel1.RefreshInfo()
                Me.ULeftPanel1.SelectNode("n_hm0")

                UMainContents1.UHMEditor1.UTienLuong1.GridTL1.txt_Focus.Focus()
                Me.UMainContents1.uMainContents_SizeChanged(Nothing, Nothing)

                Call AppMain.Refresh_cb_TinhTP()

                ' With a command-line file the project is imported and matched by SetDonGia;
                ' otherwise the new project gets its flag and initial grid selection.
                If IsOpenFileDirect = True Then
                    If File.Exists(OpenDirectFilePath) Then
                        Zendaria.ImportData.ImportData.Import(OpenDirectFilePath, Zendaria.ImportData.ImportData.FileFilterEnum.DuToan_All)
                        SetDonGia()
                    End If
                Else
                    AppMain.MyCT.ApDungTT062016TTBXD = True
                    UMainContents1.UHMEditor1.UTienLuong1.GridTL1.RangeSelected = New MiraLio.WelroVan.Range(5, 2, 1, 1)
                    UMainContents1.UHMEditor1.UTienLuong1.GridTL1.Draw()

                End If

                _RefreshTitle()

                UMainContents1.UHMEditor1.UTienLuong1.pnDinhMuc.GridDM1.Draw()

                ' For an imported project, its own non-empty TinhTP replaces the saved setting
                ' shown in the toolbar combo.
                If IsOpenFileDirect = True AndAlso DA.CongTrinh.Infos.Item("TinhTP", "", True) <> "" Then
                    TinhTP = DA.CongTrinh.Infos.Item("TinhTP", "", True)
                End If

                If TinhTP <> "" Then
                    UToolBar1.cb_TinhTP.Text = TinhTP
                End If
                ' Clearing the flag makes later code treat the session as an ordinary one.
                IsOpenFileDirect = False
                NoteDM.mDMSuaDoiNote.DMSuaDoisINF_Load()

                ' In Local mode with empty customer info, the license dialog is shown modally
                ' before start-up continues.
                If aPublic.IOMode = FenveVia.aPublic.IOModeEnum.Local AndAlso mChecks.CustomerInfo.IsEmpty Then
                    ' CheckInfo_KC
                    Dim aFrmLicenseInfo = New frmLicenseInfo
                    aFrmLicenseInfo.ShowDialog(Me)
                End If


                ' A nonzero HID records HasKC as "True". A later start in Free mode with HasKC
                ' already "True" then shows the reminder about the Free edition's limit.
                If HID <> 0 Then
                    If Settings_ini.ContainsKey("HasKC") Then
                        Settings_ini.Item("HasKC") = "True"
                    Else
                        Settings_ini.Add("HasKC", "True")
                    End If
                    AppMain.Settings_ini_Save()

                ElseIf aPublic.IOMode = FenveVia.aPublic.IOModeEnum.Free Then
                    If Settings_ini.ContainsKey("HasKC") AndAlso Settings_ini("HasKC") = "True" Then
                        MsgBox("Bạn đang dùng " + AppName + " - Free (bản miễn phí - bị giới hạn 30 công tác)." + Chr(13) + Chr(10) + "Nếu có khóa cứng bản quyền, bạn vui lòng cắm vào máy tính để sử dụng bản thương mại." + Chr(13) + Chr(10) + "Hoặc Vào menu 'Trợ giúp' chọn 'Đăng ký dùng bản Ultimate Online' để sử dụng Bản quyền miễn phí!", MsgBoxStyle.Information)
                    End If
                End If
                ' The EmptyXLS resource is written to PathData only when the file is missing, so
                ' an existing copy is never overwritten.
                If Not System.IO.File.Exists(ZentaLio.PathData() + "EmptyXLS.xls") Then
                    File.WriteAllBytes(ZentaLio.PathData() + "EmptyXLS.xls", My.Resources.EmptyXLS)
                End If

                ' The update check runs last, after the project and licensing state are settled.
                quadeVia.mUpdate.checkUpdate()
            Catch ex As Exception
                mEEr.Report(ex, "TimerStartUp_Tick", "", Nothing)
            End Try
        End If
    End Sub


End Class
