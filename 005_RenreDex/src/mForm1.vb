' Written for the build (the first commit names these and declares them nowhere): the program-wide settings and
' small commands that only the main window Form1 uses, in their plainest working form, from Form1's calls.
Imports System.IO
Imports System.Windows.Forms

Friend Module mForm1

    ''' <summary>Set when the main window has begun to close.</summary>
    Friend AppClosing As Boolean = False
    ''' <summary>Minutes between automatic saves; 0 turns them off.</summary>
    Friend AutoSaveTime As Integer = 0
    Friend MyHandle As IntPtr
    Friend FormulaBar_Visible As Boolean = True
    Friend BackupFolder As String = ""
    ''' <summary>Province name -> the name of its unit-price folder on the data site (no diacritics, no spaces).</summary>
    Friend TinhUni2 As New Dictionary(Of String, String)

    Friend Class cEtaSettings
        Inherits MiraLio.EtaData.StringHash

        Friend Sub Load(ByVal FileName As String)
            Clear()
            If File.Exists(FileName) Then
                Dim sh As New MiraLio.EtaData.StringHash(File.ReadAllText(FileName))
                For Each k As String In sh.Keys
                    Add(k, sh.Item(k))
                Next
            End If
        End Sub

        Friend Sub Save(ByVal FileName As String)
            File.WriteAllText(FileName, ToStrX())
        End Sub
    End Class

    ''' <summary>Reads the settings file and the values the main window needs before it shows.</summary>
    Friend Sub SetBasicSettings()
        MySettings.Load(ZentaLio.PathData() & "EtaSettings.ess")
        ' The default values (Settings.ini) that Settings_ini_Save writes.
        If File.Exists(ZentaLio.PathData() & "Settings.ini") Then AppMain.Settings_ini = New MiraLio.EtaData.StringHash(File.ReadAllText(ZentaLio.PathData() & "Settings.ini"))
        AutoSaveTime = BrameNix.Converts.ToInt(MySettings.Item("AutoSaveTime", "0"), 0)
        FormulaBar_Visible = BrameNix.Converts.ToBool(MySettings.Item("FormulaBar_Visible", "True"), True)
        If MySettings.Item("DefaultFontName", "") <> "" Then AppMain.DefaultFontName = MySettings.Item("DefaultFontName", "")
        If BrameNix.Converts.ToDbl(MySettings.Item("DefaultFontSize", "0"), 0) > 0 Then AppMain.DefaultFontSize = BrameNix.Converts.ToDbl(MySettings.Item("DefaultFontSize", "0"), 0)
    End Sub

    ''' <summary>Applies the settings once the start-up project is open.</summary>
    Friend Sub SetSettings()
        ShowHideFormulaBar(FormulaBar_Visible)
        Form1.UToolBar1.TS_Standard.Visible = BrameNix.Converts.ToBool(MySettings.Item("TS_Standard", "True"), True)
        Form1.UToolBar1.TS_DonGia.Visible = BrameNix.Converts.ToBool(MySettings.Item("TS_DonGia", "True"), True)
        Form1.UBottomPanel1.Visible = BrameNix.Converts.ToBool(MySettings.Item("StatusBar", "True"), True)
    End Sub

    ''' <summary>Puts the window's state into the settings before they are written on close.</summary>
    Friend Sub GetCurrentSettings()
        With Form1
            MySettings.Item("WindowState") = CInt(IIf(.WindowState = FormWindowState.Minimized, FormWindowState.Normal, .WindowState)).ToString
            MySettings.Item("TinhTP") = .UToolBar1.cb_TinhTP.Text
            MySettings.Item("DonGia") = .UToolBar1.cb_DonGia.Text
            MySettings.Item("AutoSaveTime") = AutoSaveTime.ToString
            MySettings.Item("FormulaBar_Visible") = FormulaBar_Visible.ToString
            MySettings.Item("TS_Standard") = .UToolBar1.TS_Standard.Visible.ToString
            MySettings.Item("TS_DonGia") = .UToolBar1.TS_DonGia.Visible.ToString
            MySettings.Item("StatusBar") = .UBottomPanel1.Visible.ToString
            MySettings.Item("DefaultFontName") = AppMain.DefaultFontName
            MySettings.Item("DefaultFontSize") = AppMain.DefaultFontSize.ToString
        End With
    End Sub

    Friend Sub ShowHideFormulaBar(ByVal Visible As Boolean)
        Form1.UMainContents1.UHMEditor1.UTienLuong1.UFormulaBar1.Visible = Visible
    End Sub

    ''' <summary>Full screen: no border, maximised; again: back to a normal sizable window.</summary>
    Friend Sub FullScreenToggle()
        With Form1
            If .FormBorderStyle = FormBorderStyle.None Then
                .FormBorderStyle = FormBorderStyle.Sizable
                .WindowState = FormWindowState.Normal
            Else
                .FormBorderStyle = FormBorderStyle.None
                .WindowState = FormWindowState.Maximized
            End If
        End With
    End Sub

    Friend Sub InitsBackupFolder()
        If BackupFolder = "" Then BackupFolder = ZentaLio.PathData() & "Backup"
    End Sub

    ''' <summary>The provinces with a unit-price folder under PathDataTinhTP, each with its name on the data site.</summary>
    Friend Sub LoadTinhUni()
        TinhUni2.Clear()
        If Not Directory.Exists(ZentaLio.PathDataTinhTP) Then Exit Sub
        For Each d As String In Directory.GetDirectories(ZentaLio.PathDataTinhTP)
            Dim TP As String = Path.GetFileName(d)
            If Not TinhUni2.ContainsKey(TP) Then TinhUni2.Add(TP, BrameNix.Converts.ChuyenSangKhongDau(TP).Replace(" ", ""))
        Next
    End Sub

    ''' <summary>Downloads the unit prices of the province chosen in the tool bar and installs them.</summary>
    Friend Sub Download_TinhTP()
        Dim TP As String = Form1.UToolBar1.cb_TinhTP.Text
        If TP = "" Then
            MsgBox("Bạn vui lòng chọn Tỉnh/Thành phố.", MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim nameEngDVF As String = BrameNix.Converts.ChuyenSangKhongDau(TP).Replace(" ", "")
        If TinhUni2.ContainsKey(TP) Then nameEngDVF = TinhUni2(TP)
        Dim jd As New frmDownloadFile
        jd.FileLink = ConstDefinition.DataETAvn + "loadFile/donGia" + "/" + nameEngDVF + "/" + nameEngDVF + "/rar/" + FenveVia.aPublic.HexHID
        jd.SavePath = ZentaLio.PathDataTinhTP + "temp_" + nameEngDVF + ".rar"
        jd.StartDownloadWhenFormLoad = True
        If jd.ShowDialog(Form1) = DialogResult.OK AndAlso File.Exists(jd.SavePath) Then
            Zendaria.ZendariaData.UpdateDonGia.mUpdateDonGia.UpdateDonGia(jd.SavePath, True)
            Call AppMain.Refresh_cb_TinhTP()
        End If
    End Sub
End Module
