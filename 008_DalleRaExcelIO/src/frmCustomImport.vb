''' <summary>
''' A dialog for picking a workbook and a worksheet, then telling the importer which column holds
''' each field through text boxes that checkboxes switch on and off. Assigning WBV, directly or
''' through the Open menu, fills the sheet list. The default Cot property returns the column text
''' for a field index, or "0" when the field is unmapped or switched off. DongBD returns the entered
''' start row shifted down by one. OK checks the sheet, the code column and the start row before
''' closing with DialogResult.OK, and a timer keeps the form on top for a few seconds after it
''' loads.
''' </summary>
Public Class frmCustomImport
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        '------------Program Setting -------------

        Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        ' Fixing the thread culture to en-US with "." as decimal separator makes number parsing
        ' and formatting on this thread independent of the machine's regional settings.
        Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = "."
        Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberGroupSeparator = ","
        Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NegativeSign = "-"

        ' The shared culture also gets ";" as list separator, and mnu_Open_Click passes it when
        ' loading a workbook.
        AppMain.MyCultureInfo = New System.Globalization.CultureInfo("en-US")
        AppMain.MyCultureInfo.NumberFormat.NumberDecimalSeparator = "."
        AppMain.MyCultureInfo.NumberFormat.NumberGroupSeparator = ","
        AppMain.MyCultureInfo.NumberFormat.NegativeSign = "-"
        AppMain.MyCultureInfo.TextInfo.ListSeparator = ";"

        '------------Program Setting -------------
    End Sub
    ''' <summary>
    ''' The checkbox handler ignores events until Load has run, such as those raised when the
    ''' designer code sets the initial Checked states.
    ''' </summary>
    Dim MeLoadOK As Boolean = False

    Private _WBV As SpreadsheetGear.Windows.Forms.WorkbookView
    Public Property WBV() As SpreadsheetGear.Windows.Forms.WorkbookView
        Get
            Return _WBV
        End Get
        Set(ByVal value As SpreadsheetGear.Windows.Forms.WorkbookView)
            _WBV = value
            ' Every assignment rebuilds the sheet list from the new view's active workbook.
            InitSheets()
        End Set
    End Property

    Private Sub InitSheets()
        Try
            If _WBV Is Nothing Then Return
            _WBV.GetLock()
            cb_TenSheet.Items.Clear()

            Dim WB As SpreadsheetGear.IWorkbook = _WBV.ActiveWorkbook

            For i As Integer = 0 To WB.Worksheets.Count - 1
                Dim sheet As SpreadsheetGear.ISheet = WB.Worksheets.Item(i)
                cb_TenSheet.Items.Add(sheet.Name)
            Next

            WB = Nothing

            _WBV.ReleaseLock()
            ' No sheet is preselected, so cmd_OK_Click forces the user to choose one.
            cb_TenSheet.SelectedIndex = -1
        Catch ex As Exception
            EEr.mEEr.Report(ex, "frmCustomImport.InitSheets")
        End Try

    End Sub


    Private Sub chks_CheckedChanged(sender As Object, e As EventArgs) Handles chk_MSCV.CheckedChanged, chk_TenCV.CheckedChanged, chk_DVTinh.CheckedChanged, chk_KL.CheckedChanged, chk_DGVL.CheckedChanged, chk_DGVLp.CheckedChanged, chk_DGNC.CheckedChanged, chk_DGM.CheckedChanged, chk_SoCK.CheckedChanged, chk_Dai.CheckedChanged, chk_Rong.CheckedChanged, chk_Cao.CheckedChanged, chk_HSPhu.CheckedChanged, chk_HSVL.CheckedChanged, chk_HSNC.CheckedChanged, chk_HSM.CheckedChanged
        If MeLoadOK = False OrElse Me.DesignMode = True Then Return
        Try
            ' Sender is used late-bound. Each checkbox is paired by name with its text box, chk_KL
            ' with txt_KL, and that text box must sit in the same parent container.
            Dim TextBoxName As String = sender.Name
            TextBoxName = TextBoxName.Replace("chk_", "txt_")
            sender.Parent.Controls(TextBoxName).Enabled = sender.Checked
        Catch ex As Exception
            EEr.mEEr.Report(ex, "chks_CheckedChanged")
        End Try
    End Sub

    Private Sub frmCustomImport_Load(sender As Object, e As EventArgs) Handles Me.Load
        MeLoadOK = True
        Me.TopMost = True
        ' Ticks arrive every 3 seconds. The first keeps the form topmost and the second releases
        ' it.
        TimerStartUp.Interval = 3000
        TimerStartUp.Enabled = True
        TickCount = 0
    End Sub

    Private Sub mnu_Open_Click(sender As Object, e As EventArgs) Handles mnu_Open.Click
        Dim [OF] As New OpenFileDialog
        [OF].Filter = "Tệp Excel(*.xls*)|*.xls*"
        If [OF].ShowDialog <> Windows.Forms.DialogResult.OK Then Return
        Try
            Dim FilePath As String = [OF].FileName
            Dim WBV As New SpreadsheetGear.Windows.Forms.WorkbookView
            WBV.ActiveWorkbook = SpreadsheetGear.Factory.GetWorkbook(FilePath, AppMain.MyCultureInfo)
            ' Assigning through the property, not the field, runs InitSheets for the newly opened
            ' workbook.
            Me.WBV = WBV
        Catch ex As Exception
            EEr.mEEr.Report(ex, "frmCustomImport.mnu_Open_Click")
        End Try

    End Sub
    Public Property TLIndex() As Integer
        Get
            ' With no workbook loaded this returns -1. Otherwise it returns the selected index,
            ' which is also -1 until a sheet is chosen.
            If cb_TenSheet.Items.Count = 0 Then Return -1
            Return cb_TenSheet.SelectedIndex
        End Get
        Set(ByVal value As Integer)
            If cb_TenSheet.Items.Count = 0 Then Return
            cb_TenSheet.SelectedIndex = value
        End Set
    End Property
    Default Public Property Cot(ColIndex As Integer) As String
        Get
            '1: STT
            Dim CB As TextBox = Nothing
            ' An index with no matching case, such as the STT column noted above, leaves CB as
            ' Nothing, and the getter returns "0".
            Select Case ColIndex
                Case iMSCV : CB = Me.txt_MSCV
                Case iTenCV : CB = Me.txt_TenCV
                Case iDVTinh : CB = Me.txt_DVTinh
                Case iKL : CB = Me.txt_KL
                Case iDGVL : CB = Me.txt_DGVL
                Case iDGVLp : CB = Me.txt_DGVLp
                Case iDGNC : CB = Me.txt_DGNC
                Case iDGM : CB = Me.txt_DGM

                Case iSoCK : CB = Me.txt_SoCK
                Case iDai : CB = Me.txt_Dai
                Case iRong : CB = Me.txt_Rong
                Case iCao : CB = Me.txt_Cao
                Case iHSPhu : CB = Me.txt_HSPhu

                Case iHSVL : CB = Me.txt_HSVL
                Case iHSNC : CB = Me.txt_HSNC
                Case iHSM : CB = Me.txt_HSM

            End Select

            ' "0" is the marker for unmapped, and cmd_OK_Click uses it to detect a missing code
            ' column. A disabled box counts as unmapped even if it has text.
            If CB Is Nothing Then Return "0"
            If CB.Enabled = False Then Return "0"
            Dim v As String = CB.Text.Trim
            ' A blank box is reported the same way as an unmapped one.
            If v = "" Then v = "0"
            Return v
        End Get
        Set(ByVal value As String)
            Dim CB As TextBox = Nothing
            Select Case ColIndex
                Case iMSCV : CB = Me.txt_MSCV
                Case iTenCV : CB = Me.txt_TenCV
                Case iDVTinh : CB = Me.txt_DVTinh
                Case iKL : CB = Me.txt_KL
                Case iDGVL : CB = Me.txt_DGVL
                Case iDGVLp : CB = Me.txt_DGVLp
                Case iDGNC : CB = Me.txt_DGNC
                Case iDGM : CB = Me.txt_DGM

                Case iSoCK : CB = Me.txt_SoCK
                Case iDai : CB = Me.txt_Dai
                Case iRong : CB = Me.txt_Rong
                Case iCao : CB = Me.txt_Cao
                Case iHSPhu : CB = Me.txt_HSPhu

                Case iHSVL : CB = Me.txt_HSVL
                Case iHSNC : CB = Me.txt_HSNC
                Case iHSM : CB = Me.txt_HSM
            End Select
            If CB Is Nothing Then Return

            CB.Text = value
        End Set
    End Property
    Public Property DongBD As String
        Get
            ' Typed text "5" becomes ToInt 5 minus 1, returned as "4". Text that ToInt cannot read
            ' falls back to 0 and gives "-1". The setter stores raw text, so setting "5" and
            ' reading back gives "4".
            Return mConverts.ToInt(txt_DongBD.Text, 0) - 1
        End Get
        Set(value As String)
            txt_DongBD.Text = value
        End Set
    End Property

    Private Sub cmd_OK_Click(sender As Object, e As EventArgs) Handles cmd_OK.Click
        Try
            If cb_TenSheet.SelectedIndex = -1 Then
                MsgBox("Bạn chưa chọn Sheet Tiên lượng.", MsgBoxStyle.Exclamation, Application.ProductName)
                Return
            End If
            If Me.Cot(iMSCV) = "0" Then
                MsgBox("Bạn chưa xác định cột mã công việc.", MsgBoxStyle.Exclamation, Application.ProductName)
                Return
            End If
            ' DongBD is already reduced by one, so a typed start row of 1 yields 0 and is
            ' rejected. Only rows 2 and above pass.
            If mConverts.ToInt(Me.DongBD, 0) <= 0 Then
                MsgBox("Bạn chưa xác định dong bắt đầu dữ liệu.", MsgBoxStyle.Exclamation, Application.ProductName)
                Return
            End If

            ' Setting DialogResult closes the form when it is shown modally.
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As Exception

        End Try
    End Sub

    Private Sub cmd_Cancel_Click(sender As Object, e As EventArgs) Handles cmd_Cancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
    Dim TickCount As Integer = 0
    Private Sub TimerStartUp_Tick(sender As Object, e As EventArgs) Handles TimerStartUp.Tick
        ' The first tick, at about 3 seconds, keeps TopMost. The second, at about 6 seconds,
        ' clears it and stops the timer.
        If TickCount = 0 Then
            Me.TopMost = True
        Else
            Me.TopMost = False
            TimerStartUp.Enabled = False
        End If
        TickCount += 1
    End Sub
End Class
