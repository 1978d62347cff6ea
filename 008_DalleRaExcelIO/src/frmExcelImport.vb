''' <summary>
''' Lets the user choose an Excel workbook, shows it in the WBV workbook view and lists its sheets
''' in cb_TenSheet, keeping that combo and the view's tabs in step. The file comes either from
''' ExcelFile set before the form loads or from the open dialog. Both paths go through
''' OpenExcelFile, which stores the path, loads the workbook with MyCultureInfo and refills the
''' sheet list. Work on the view is wrapped in GetLock/ReleaseLock. Once loading has finished, each
''' chk_ checkbox enables or disables its matching txt_ box.
''' </summary>
Public Class frmExcelImport

    ''' <summary>
    ''' Stays False until Load has run, so checkbox events raised while the form is being built or
    ''' loaded don't try to toggle text boxes.
    ''' </summary>
    Dim MeLoadOK As Boolean = False
    Public ExcelFile As String = "" 'Tên file Excel

    ''' <summary>
    ''' Counts startup timer ticks and is reset in Load; TimerStartUp_Tick uses it to tell the first
    ''' tick from later ones.
    ''' </summary>
    Dim TickCount As Integer = 0

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Sets en-US with "." as the decimal mark and "," for grouping on the UI thread, so number
        ' formatting doesn't follow the machine's regional settings.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = "."
        Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberGroupSeparator = ","
        Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NegativeSign = "-"
        ' A separate culture with the same number rules plus ";" as list separator, which is
        ' handed to GetWorkbook when a file is read.
        MyCultureInfo = New Globalization.CultureInfo("en-US")
        MyCultureInfo.NumberFormat.NumberDecimalSeparator = "."
        MyCultureInfo.NumberFormat.NumberGroupSeparator = ","
        MyCultureInfo.NumberFormat.NegativeSign = "-"
        MyCultureInfo.TextInfo.ListSeparator = ";"
    End Sub

    Private Sub frmExcelImport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.TopMost = True
            ' At 100 ms the first tick keeps the form topmost and the second, about 200 ms after
            ' load, clears TopMost and stops the timer, so the form comes to the front once and
            ' then behaves normally.
            TimerStartUp.Interval = 100
            TimerStartUp.Enabled = True
            TickCount = 0

            ' Only a non-empty path to an existing file is opened; otherwise the form starts with
            ' no workbook.
            If ExcelFile <> "" Then
                If IO.File.Exists(ExcelFile) = True Then
                    OpenExcelFile(ExcelFile)
                    Me.txt_FilePath.Text = ExcelFile
                End If
            End If
            MeLoadOK = True
        Catch ex As Exception
            EEr.mEEr.Report(ex, "frmExcelImport_Load")
        End Try
    End Sub

    Private Sub InitSheets(Optional ByVal ShowHiddenSheets As Boolean = False)
        Try
            WBV.GetLock()
            Me.cb_TenSheet.Items.Clear()
            If WBV Is Nothing Then Exit Sub

            Dim wb As SpreadsheetGear.IWorkbook = WBV.ActiveWorkbook
            For ii As Integer = 0 To wb.Worksheets.Count - 1
                If ShowHiddenSheets = True Then
                    Me.cb_TenSheet.Items.Add(wb.Worksheets(ii).Name)
                Else
                    ' Sheets whose visibility is anything other than Visible are left out unless
                    ' ShowHiddenSheets is True.
                    If wb.Worksheets(ii).Visible = SpreadsheetGear.SheetVisibility.Visible Then
                        Me.cb_TenSheet.Items.Add(wb.Worksheets(ii).Name)
                    End If
                End If
            Next
            wb = Nothing
            Me.cb_TenSheet.Text = WBV.ActiveWorksheet.Name
            WBV.ReleaseLock()
        Catch ex As Exception
            EEr.mEEr.Report(ex, "frmCustomImport.InitSheets")
        End Try

    End Sub

    Private Sub chks_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_KL.CheckedChanged, _
        chk_MSCV.CheckedChanged, chk_TenCV.CheckedChanged, chk_DVTinh.CheckedChanged, chk_HSVL.CheckedChanged, chk_HSNC.CheckedChanged, _
        chk_HSM.CheckedChanged, chk_Dai.CheckedChanged, chk_Rong.CheckedChanged, chk_SoCK.CheckedChanged, _
        chk_Cao.CheckedChanged, chk_DGVL.CheckedChanged, chk_DGNC.CheckedChanged, chk_DGM.CheckedChanged, chk_HSPhu.CheckedChanged, _
        chk_DGVLp.CheckedChanged
        If MeLoadOK = False Then Exit Sub
        If Me.DesignMode = True Then Exit Sub
        Try
            ' sender is an Object, so Name, Checked and Parent are late-bound. For example, chk_KL
            ' maps to txt_KL, which must sit in the same parent container.
            Dim namTxt As String = sender.Name
            namTxt = namTxt.Replace("chk_", "txt_")
            sender.Parent.Controls(namTxt).Enabled = sender.Checked
        Catch ex As Exception
            EEr.mEEr.Report(ex, "chks_CheckedChanged")
        End Try

    End Sub

    Private Sub TimerStartUp_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerStartUp.Tick
        If TickCount = 0 Then
            Me.TopMost = True
        Else
            Me.TopMost = False
            TimerStartUp.Enabled = False
        End If
        TickCount += 1
    End Sub

    Private Sub cmd_Open_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Open.Click
        Try

            Dim openFileDialog1 As New OpenFileDialog
            With openFileDialog1
                .Filter = "Excel file|*.xls;*.xlsx"
                ' Cancelling leaves the current workbook and path as they were.
                If .ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Exit Sub

                'Nap File vao he thong
                OpenExcelFile(.FileName)
                ' OpenExcelFile sets ExcelFile before loading, so this shows the chosen path even
                ' if GetWorkbook throws.
                Me.txt_FilePath.Text = ExcelFile
            End With
        Catch ex As Exception
            EEr.mEEr.Report(ex, "frmExcelImport.cmd_Open_Click")
        End Try
    End Sub
    Private Sub OpenExcelFile(ByVal file As String)
        Try

            ExcelFile = file
            Me.WBV.ActiveWorkbook = SpreadsheetGear.Factory.GetWorkbook(file, MyCultureInfo)
            Call InitSheets(False)
        Catch ex As Exception
            EEr.mEEr.Report(ex, "frmExcelImport.OpenExcelFile")
        End Try
    End Sub

    Private Sub txt_FilePath_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txt_FilePath.MouseDoubleClick
        ' Double-clicking the path box reuses the open-dialog handler; it ignores both arguments.
        Call cmd_Open_Click(Nothing, Nothing)
    End Sub

    Private Sub txt_FilePath_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_FilePath.TextChanged

    End Sub

    Private Sub cb_TenSheet_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb_TenSheet.SelectedIndexChanged
        Try
            WBV.GetLock()
            ' Activates the worksheet whose name is in the combo, which switches the view to that
            ' sheet.
            WBV.ActiveWorkbook.Worksheets(Me.cb_TenSheet.Text).Select()
        Catch ex As Exception
            EEr.mEEr.Report(ex, "frmExcelImport.cb_TenSheet_SelectedIndexChanged")
        Finally
            WBV.ReleaseLock()
        End Try
    End Sub

    Private Sub WBV_ActiveTabChanged(sender As Object, e As SpreadsheetGear.Windows.Forms.ActiveTabChangedEventArgs) Handles WBV.ActiveTabChanged
        Try
            WBV.GetLock()
            ' Updates the combo when the user changes the tab in the view, and scrolls the newly
            ' active sheet back to its first row.
            Me.cb_TenSheet.Text = WBV.ActiveWorksheet.Name
            WBV.ActiveWorksheet.WindowInfo.ScrollRow = 0

        Catch ex As Exception
            EEr.mEEr.Report(ex, "frmExcelImport.WBV_ActiveTabChanged")
        Finally
            WBV.ReleaseLock()
        End Try
    End Sub
End Class
