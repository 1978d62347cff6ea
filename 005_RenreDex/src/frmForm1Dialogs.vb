' Written for the build (the first commit has none of these forms): the dialogs that Form1's menus open, each in
' its plainest working form, from what Form1 sets and reads on it.
Imports System.IO
Imports System.Windows.Forms

''' <summary>A dialog's OK/Cancel row, docked at the bottom.</summary>
Friend Class pnOKCancel
    Inherits FlowLayoutPanel
    ''' <summary>
    ''' Each button carries a DialogResult, so in a dialog shown modally a click sets the form's
    ''' DialogResult and closes it. The closing handlers below test that value to decide whether to
    ''' act.
    ''' </summary>
    Friend cmd_OK As New Button With {.Text = "Đồng ý", .DialogResult = DialogResult.OK}
    Friend cmd_Cancel As New Button With {.Text = "Hủy", .DialogResult = DialogResult.Cancel}
    Public Sub New()
        ' A right-to-left flow puts the first control added at the right edge, so Cancel sits
        ' rightmost and OK sits to its left.
        Dock = DockStyle.Bottom : FlowDirection = FlowDirection.RightToLeft : Height = 34
        Controls.Add(cmd_Cancel) : Controls.Add(cmd_OK)
    End Sub
End Class

''' <summary>Help > about: the program's name and version.</summary>
Public Class frmAbout
    Inherits Form
    Public Sub New()
        Text = "Giới thiệu" : StartPosition = FormStartPosition.CenterParent : ClientSize = New Drawing.Size(320, 110)
        Controls.Add(New Label With {.Dock = DockStyle.Fill, .TextAlign = Drawing.ContentAlignment.MiddleCenter, .Text = AppMain.AppName & " " & MiraLio.mSystem.MyVersion()})
        ' Cancel is hidden so that only OK shows, and AcceptButton lets Enter close the box.
        Dim p As New pnOKCancel : p.cmd_Cancel.Visible = False : Controls.Add(p) : AcceptButton = p.cmd_OK
    End Sub
End Class

''' <summary>Tools > settings: the minutes between automatic saves (0: none).</summary>
Public Class frmSettings
    Inherits Form
    ''' <summary>
    ''' The range of 0 to 600 minutes bounds the timer interval computed on close: 600 * 60000 =
    ''' 36,000,000 ms, which fits easily in an Integer.
    ''' </summary>
    Friend num_AutoSaveTime As New NumericUpDown With {.Minimum = 0, .Maximum = 600, .Location = New Drawing.Point(220, 12)}
    Public Sub New()
        Text = "Tùy chọn" : StartPosition = FormStartPosition.CenterParent : ClientSize = New Drawing.Size(360, 90)
        Controls.Add(New Label With {.Text = "Tự động lưu sau (phút, 0: không):", .Location = New Drawing.Point(10, 14), .AutoSize = True})
        Controls.Add(num_AutoSaveTime)
        ' The stored value is clamped before it is assigned, because a NumericUpDown throws when
        ' Value falls outside Minimum..Maximum. For example, a stored 900 shows as 600 and -5
        ' shows as 0.
        num_AutoSaveTime.Value = Math.Max(0, Math.Min(600, AutoSaveTime))
        Dim p As New pnOKCancel : Controls.Add(p) : AcceptButton = p.cmd_OK : CancelButton = p.cmd_Cancel
    End Sub
    ''' <summary>
    ''' Runs after the dialog has closed. Any result other than OK (Cancel, Escape or the close box)
    ''' leaves AutoSaveTime and the timer untouched.
    ''' </summary>
    Private Sub frmSettings_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        If DialogResult <> DialogResult.OK Then Exit Sub
        AutoSaveTime = CInt(num_AutoSaveTime.Value)
        ' Zero turns the timer off, and the interval is set only for a positive value, because 0
        ' minutes would give a zero interval. For example, 5 minutes gives 5 * 60000 = 300000 ms.
        Form1.TimerAutoSave.Enabled = AutoSaveTime > 0
        If AutoSaveTime > 0 Then Form1.TimerAutoSave.Interval = AutoSaveTime * 60000
    End Sub
End Class

''' <summary>Data > defaults: the program's default values (Settings.ini), one per row.</summary>
Public Class frmDefaultValues
    Inherits Form
    ''' <summary>
    ''' With AllowUserToAddRows off there is no blank new row at the end, so the save loop on close
    ''' sees only the rows loaded from the settings keys.
    ''' </summary>
    Friend Grid As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False}
    Public Sub New()
        Text = "Giá trị mặc định" : StartPosition = FormStartPosition.CenterParent : ClientSize = New Drawing.Size(520, 360)
        Grid.Columns.Add("Key", "Tên") : Grid.Columns.Add("Value", "Giá trị")
        ' The key column is read-only, so each row's key always names an existing setting and only
        ' the value can be edited.
        Grid.Columns(0).ReadOnly = True
        ' Adds one row per key, in the order Settings_ini.Keys yields them, holding the key and
        ' its current value.
        For Each k As String In AppMain.Settings_ini.Keys
            Grid.Rows.Add(k, AppMain.Settings_ini.Item(k))
        Next
        Controls.Add(Grid)
        Dim p As New pnOKCancel : Controls.Add(p) : AcceptButton = p.cmd_OK : CancelButton = p.cmd_Cancel
    End Sub
    ''' <summary>
    ''' Only on OK is each row's value written back under its key, and the whole set is then saved
    ''' once. A cell left as Nothing is stored as "" through ToStr's default, and any other result
    ''' discards every edit.
    ''' </summary>
    Private Sub frmDefaultValues_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        If DialogResult <> DialogResult.OK Then Exit Sub
        For Each r As DataGridViewRow In Grid.Rows
            AppMain.Settings_ini.Item(CStr(r.Cells(0).Value)) = BrameNix.Converts.ToStr(r.Cells(1).Value, "")
        Next
        AppMain.Settings_ini_Save()
    End Sub
End Class

''' <summary>File > backup: copies the open project's file into the backup folder, stamped with the time.</summary>
Public Class frmBackup
    Inherits Form
    Public Sub New()
        Text = "Sao lưu" : StartPosition = FormStartPosition.CenterParent : ClientSize = New Drawing.Size(420, 90)
        ' Runs before the label is built, so BackupFolder is already set when the text shows it.
        InitsBackupFolder()
        Controls.Add(New Label With {.Dock = DockStyle.Fill, .Text = "Sao lưu công trình vào thư mục: " & BackupFolder})
        Dim p As New pnOKCancel : Controls.Add(p) : AcceptButton = p.cmd_OK : CancelButton = p.cmd_Cancel
    End Sub
    ''' <summary>
    ''' The copy happens in FormClosing, while the dialog is still open. For an unsaved project the
    ''' message is shown, the handler exits, and the form still closes without copying.
    ''' </summary>
    Private Sub frmBackup_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        If DialogResult <> DialogResult.OK Then Exit Sub
        ' The check covers a project that has no path yet and one whose file is no longer on disk.
        If AppMain.DA.FullName = "" OrElse Not File.Exists(AppMain.DA.FullName) Then
            MsgBox("Bạn cần lưu công trình trước khi sao lưu.", MsgBoxStyle.Information) : Exit Sub
        End If
        ' Creates the folder the first time a backup is made.
        If Not Directory.Exists(BackupFolder) Then Directory.CreateDirectory(BackupFolder)
        ' The backup name is the project file's name, an underscore, FixDateTime's stamp of Now,
        ' then the original extension, so "Project.ext" becomes "Project_<stamp>.ext". The final
        ' True overwrites an existing backup of the same name.
        File.Copy(AppMain.DA.FullName, Path.Combine(BackupFolder, Path.GetFileNameWithoutExtension(AppMain.DA.FullName) & "_" & BrameNix.DateTime.mDateTime.FixDateTime(Now) & Path.GetExtension(AppMain.DA.FullName)), True)
    End Sub
End Class

''' <summary>A one-line text input (Help > register the licence key).</summary>
Public Class frmInputText
    Inherits Form
    Friend Label1 As New Label With {.Location = New Drawing.Point(10, 14), .AutoSize = True}
    Friend TextBox1 As New TextBox With {.Location = New Drawing.Point(130, 10), .Width = 250}
    ''' <summary>
    ''' The caller sets this before showing the dialog; when it is True, OK needs non-blank text.
    ''' </summary>
    Friend CheckEmpty As Boolean = False
    Public Sub New()
        StartPosition = FormStartPosition.CenterParent : ClientSize = New Drawing.Size(400, 80)
        Controls.Add(Label1) : Controls.Add(TextBox1)
        Dim p As New pnOKCancel : Controls.Add(p) : AcceptButton = p.cmd_OK : CancelButton = p.cmd_Cancel
    End Sub
    ''' <summary>
    ''' Title and LabelText wrap the form caption and the label, so the caller can word the prompt
    ''' before ShowDialog.
    ''' </summary>
    Friend Property Title() As String
        Get
            Return Text
        End Get
        Set(ByVal value As String)
            Text = value
        End Set
    End Property
    Friend Property LabelText() As String
        Get
            Return Label1.Text
        End Get
        Set(ByVal value As String)
            Label1.Text = value
        End Set
    End Property
    ''' <summary>
    ''' The caller reads this after the dialog returns; the text comes back untrimmed, even though
    ''' the empty check trims it.
    ''' </summary>
    Friend ReadOnly Property TextBoxText() As String
        Get
            Return TextBox1.Text
        End Get
    End Property
    ''' <summary>With CheckEmpty, OK on an empty box keeps the dialog open.</summary>
    Private Sub frmInputText_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' e.Cancel stops the close and keeps the user in the dialog. Because of Trim, text made
        ' only of spaces counts as empty. Only OK is ever held back, never Cancel or the close
        ' box.
        If DialogResult = DialogResult.OK AndAlso CheckEmpty AndAlso TextBox1.Text.Trim = "" Then e.Cancel = True
    End Sub
End Class

''' <summary>A message with two answers whose button texts the caller sets.</summary>
Public Class MsgBoxYesNo
    Inherits Form
    Friend lb_Label As New Label With {.Dock = DockStyle.Fill, .TextAlign = Drawing.ContentAlignment.MiddleCenter}
    ''' <summary>
    ''' Both buttons size themselves to whatever text the caller gives them. No AcceptButton or
    ''' CancelButton is set, so Enter and Escape are not bound to either answer.
    ''' </summary>
    Friend cmd_Yes As New Button With {.DialogResult = DialogResult.Yes, .AutoSize = True}
    Friend cmd_No As New Button With {.DialogResult = DialogResult.No, .AutoSize = True}
    Public Sub New()
        StartPosition = FormStartPosition.CenterParent : ClientSize = New Drawing.Size(380, 120)
        Dim p As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 34}
        ' No is added before Yes in a right-to-left flow, so Yes appears to the left of No.
        p.Controls.Add(cmd_No) : p.Controls.Add(cmd_Yes)
        Controls.Add(lb_Label) : Controls.Add(p)
    End Sub
    ''' <summary>
    ''' Callers set the caption, the message and both button texts through these setters before
    ''' ShowDialog, then read the DialogResult as Yes or No.
    ''' </summary>
    Friend Sub setTitle(ByVal s As String)
        Text = s
    End Sub
    Friend Sub setLabel(ByVal s As String)
        lb_Label.Text = s
    End Sub
    Friend Sub setBtnYesText(ByVal s As String)
        cmd_Yes.Text = s
    End Sub
    Friend Sub setBtnNoText(ByVal s As String)
        cmd_No.Text = s
    End Sub
End Class

''' <summary>Item > delete the norms: which kinds of the items' norms to delete.</summary>
Public Class frmXoaToanBoDMCongTac
    Inherits Form
    ''' <summary>
    ''' All three kinds start checked, so pressing OK without changes selects materials, labour and
    ''' machinery together.
    ''' </summary>
    Friend chk_VL As New CheckBox With {.Text = "Vật liệu", .Checked = True, .Location = New Drawing.Point(12, 10)}
    Friend chk_NC As New CheckBox With {.Text = "Nhân công", .Checked = True, .Location = New Drawing.Point(12, 34)}
    Friend chk_M As New CheckBox With {.Text = "Máy thi công", .Checked = True, .Location = New Drawing.Point(12, 58)}
    Public Sub New()
        Text = "Xóa định mức công tác" : StartPosition = FormStartPosition.CenterParent : ClientSize = New Drawing.Size(300, 124)
        Controls.Add(chk_VL) : Controls.Add(chk_NC) : Controls.Add(chk_M)
        Dim p As New pnOKCancel : Controls.Add(p) : AcceptButton = p.cmd_OK : CancelButton = p.cmd_Cancel
    End Sub
End Class

''' <summary>Tools > moving costs etc.: a workbook kept with the project under ExcelAdditionsKey.</summary>
Public Class frmExcelAdditions
    Inherits Form
    ''' <summary>
    ''' The key into the project's ExcelAdditions. It must be set before the form loads, because
    ''' Load reads it.
    ''' </summary>
    Friend ExcelAdditionsKey As String = ""
    Friend SGView1 As New SGView With {.Dock = DockStyle.Fill}
    Public Sub New()
        StartPosition = FormStartPosition.CenterParent : ClientSize = New Drawing.Size(800, 520)
        Controls.Add(SGView1)
    End Sub
    ''' <summary>
    ''' If the project holds no workbook under the key, the view keeps the workbook it started with.
    ''' </summary>
    Private Sub frmExcelAdditions_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim WB As SpreadsheetGear.IWorkbook = AppMain.MyCT.ExcelAdditions(ExcelAdditionsKey)
        If WB IsNot Nothing Then SGView1.WBV.ActiveWorkbook = WB
    End Sub
    ''' <summary>
    ''' On every close, whatever the result, the view's active workbook is stored back under the
    ''' key, so the sheet the user saw stays with the project.
    ''' </summary>
    Private Sub frmExcelAdditions_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        AppMain.MyCT.ExcelAdditions(ExcelAdditionsKey) = SGView1.WBV.ActiveWorkbook
    End Sub
End Class

''' <summary>Downloads FileLink to SavePath (at once when StartDownloadWhenFormLoad); OK when the file came.</summary>
Public Class frmDownloadFile
    Inherits Form
    Friend FileLink As String = ""
    Friend SavePath As String = ""
    Friend StartDownloadWhenFormLoad As Boolean = False
    Friend lb_Info As New Label With {.Dock = DockStyle.Fill, .TextAlign = Drawing.ContentAlignment.MiddleCenter}
    Public Sub New()
        Text = "Tải về" : StartPosition = FormStartPosition.CenterParent : ClientSize = New Drawing.Size(420, 80)
        Controls.Add(lb_Info)
    End Sub
    ''' <summary>
    ''' Uses Shown rather than Load so the window is painted before the blocking download starts.
    ''' When the flag is off, the caller has to call StartDownload itself.
    ''' </summary>
    Private Sub frmDownloadFile_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        If StartDownloadWhenFormLoad Then StartDownload()
    End Sub
    Friend Sub StartDownload()
        ' Refresh repaints the label at once, because DownloadFile blocks the UI thread and
        ' nothing is painted until it returns.
        lb_Info.Text = "Đang tải " & FileLink : lb_Info.Refresh()
        Try
            Using wc As New Net.WebClient
                wc.DownloadFile(FileLink, SavePath)
            End Using
            ' Setting DialogResult on a modal form closes it, so both success and failure end the
            ' dialog, and the caller tells them apart by OK or Cancel.
            DialogResult = DialogResult.OK
        Catch ex As Exception
            MsgBox("Không tải được tệp." & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
            DialogResult = DialogResult.Cancel
        End Try
    End Sub
End Class

''' <summary>The customer's details for the licence (asked with a licence key, and to register the online licence).</summary>
Public Class frmLicenseInfo
    Inherits Form
    ''' <summary>
    ''' The constructor's loop creates the five boxes and binds them to these names by index.
    ''' </summary>
    Friend txt_Name, txt_Phone, txt_Email, txt_Company, txt_Address As TextBox
    Public Sub New()
        Text = "Thông tin khách hàng" : StartPosition = FormStartPosition.CenterParent : ClientSize = New Drawing.Size(420, 190)
        Dim labels() As String = {"Họ tên:", "Điện thoại:", "Email:", "Đơn vị:", "Địa chỉ:"}
        Dim boxes(4) As TextBox
        ' Each row sits 28 px below the one before, and each label sits 2 px lower than its box so
        ' the texts line up. For example, row 4 has its label at y 124 and its box at y 122.
        For i As Integer = 0 To 4
            Controls.Add(New Label With {.Text = labels(i), .Location = New Drawing.Point(10, 12 + i * 28), .AutoSize = True})
            boxes(i) = New TextBox With {.Location = New Drawing.Point(110, 10 + i * 28), .Width = 290}
            Controls.Add(boxes(i))
        Next
        ' The index order must match the labels array: 0 name, 1 phone, 2 email, 3 company, 4
        ' address.
        txt_Name = boxes(0) : txt_Phone = boxes(1) : txt_Email = boxes(2) : txt_Company = boxes(3) : txt_Address = boxes(4)
        Dim p As New pnOKCancel : Controls.Add(p) : AcceptButton = p.cmd_OK : CancelButton = p.cmd_Cancel
    End Sub
End Class

''' <summary>Tools > expression calculator: the value of the expression typed (MiraLio's TinhBieuThuc).</summary>
Public Class frmExpCalc
    Inherits Form
    Friend WithEvents txt_BieuThuc As New TextBox With {.Dock = DockStyle.Top}
    Friend lb_KetQua As New Label With {.Dock = DockStyle.Fill, .TextAlign = Drawing.ContentAlignment.MiddleRight}
    Public Sub New()
        Text = "Máy tính biểu thức" : ClientSize = New Drawing.Size(360, 60)
        ' The Fill label is added before the Top box, and WinForms docks the later-added control
        ' first, so the box takes the top strip and the result fills the rest.
        Controls.Add(lb_KetQua) : Controls.Add(txt_BieuThuc)
    End Sub
    ''' <summary>
    ''' Re-evaluates on every keystroke. A half-typed expression that makes TinhBieuThuc throw
    ''' simply blanks the result instead of showing an error.
    ''' </summary>
    Private Sub txt_BieuThuc_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txt_BieuThuc.TextChanged
        Try
            lb_KetQua.Text = BrameNix.Converts.ToStr(MiraLio.EtaMath.mMath.TinhBieuThuc(txt_BieuThuc.Text), "")
        Catch ex As Exception
            lb_KetQua.Text = ""
        End Try
    End Sub
End Class
