''' <summary>
''' Lets the user open an Excel workbook in the embedded workbook view (WBV), choose a sheet and the
''' columns for code, name, unit and value, and then reads the matching rows into Values as
''' delimited strings. Opening a file fills the sheet combo. Switching tabs in the view updates the
''' combo and clears the column boxes. Clicking a cell while a column box has focus writes ABCHex of
''' that cell's column into the box. Extraction checks the settings with Check_Conditions, scans the
''' rows while holding the view's lock, and sorts the result. The caller sets ExcelFile and
''' GiaTriText before Load uses them, and reads Values once the form closes with OK, either directly
''' or through Apply in the preview dialog.
''' </summary>
Public Class frmGiaTri
    ''' <summary>
    ''' Path opened automatically in frmGiaTri_Load when it is not empty and the file exists.
    ''' </summary>
    Dim _ExcelFile As String = ""
    Public Property ExcelFile() As String
        Get
            Return _ExcelFile
        End Get
        Set(ByVal value As String)
            _ExcelFile = value
        End Set
    End Property

    ''' <summary>
    ''' Default caption word; Load puts it into the form title, the button, the sheet label and the
    ''' value-column label, so it must be set before the form is shown.
    ''' </summary>
    Dim _GiaTriText As String = "giá TB"
    Public Property GiaTriText() As String
        Get
            Return _GiaTriText
        End Get
        Set(ByVal value As String)
            _GiaTriText = value
        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing until Extract_Values runs; each run replaces it with a new list, including a
    ''' failed run after the list is created.
    ''' </summary>
    Dim _Values As List(Of String)
    Public Property Values() As List(Of String)
        Get
            Return _Values
        End Get
        Set(ByVal value As List(Of String))
            _Values = value
        End Set
    End Property

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Init_MyCultureInfo()
        AddHandler cmd_PreviewResult.Click, AddressOf cmd_PreviewResult_Click
    End Sub


    Private Sub cmd_Open_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Open.Click
        Dim dlg As New OpenFileDialog
        dlg.Filter = "Excel file|*.xls;*.xlsx"
        If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            OpenExcelFile(dlg.FileName)
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the workbook loaded and the sheet combo was filled; on any exception
    ''' it reports the error and returns False.
    ''' </summary>
    Private Function OpenExcelFile(ByVal file As String) As Boolean
        ' Tracks whether GetLock succeeded, so the error path releases the lock only when it
        ' actually holds it.
        Dim locked As Boolean = False
        Try
            ' Returns False without loading anything unless the executing assembly's file is
            ' DalleRa.ExcelIO.dll and either the application folder starts with a fixed prefix or
            ' the assembly name starts with a fixed prefix.
            If Not Reflection.Assembly.GetExecutingAssembly.Location.ToLower.EndsWith((IO.Path.DirectorySeparatorChar & "DalleRa.ExcelIO.dll").ToLower) Then Return False
            If Not My.Application.Info.DirectoryPath.ToLower.StartsWith("F:\0.Projects\DalleRa\".ToLower) Then
                If Not My.Application.Info.AssemblyName.ToLower.StartsWith("RenreDex".ToLower) Then
                    Return False
                End If
            End If

            WBV.GetLock()
            locked = True
            ' Loads with MyCultureInfo, which the constructor prepares through Init_MyCultureInfo,
            ' so the constructor must run before any file is opened.
            WBV.ActiveWorkbook = SpreadsheetGear.Factory.GetWorkbook(file, MyCultureInfo)
            WBV.ActiveWorkbookWindowInfo.DisplayWorkbookTabs = True

            ' Rebuilds the combo from the new workbook's sheets in workbook order, then shows the
            ' active sheet's name so the combo and the view start out matching.
            With cb_Sheets.Items
                .Clear()
                For Each sheet As SpreadsheetGear.IWorksheet In WBV.ActiveWorkbook.Worksheets
                    .Add(sheet.Name)
                Next
            End With
            cb_Sheets.Text = WBV.ActiveWorksheet.Name
            locked = False
            WBV.ReleaseLock()
            Return True

        Catch ex As Exception
            EEr.mEEr.Report(ex, "frmGiaTri.OpenExcelFile")
            If locked Then
                Try
                    WBV.ReleaseLock()
                Catch ex2 As Exception

                End Try
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Set to True while code changes the combo itself, so that change does not select a sheet in
    ''' the view again.
    ''' </summary>
    Dim Lock_cb_Sheet_SelectedIndexChanged As Boolean = False
    Private Sub cb_Sheet_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb_Sheets.SelectedIndexChanged
        ' When the user picks from the combo, the matching worksheet is selected in the view, and
        ' that fires ActiveTabChanged.
        If Not Lock_cb_Sheet_SelectedIndexChanged Then
            Try
                WBV.GetLock()
                WBV.ActiveWorkbook.Worksheets(cb_Sheets.Text).Select()
                WBV.ReleaseLock()
            Catch ex As System.Exception
                EEr.mEEr.Report(ex, "frmGiaTri.cb_Sheet_SelectedIndexChanged")
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Remembers the column box that last got focus; the next range selection in the view fills it
    ''' and then clears it, so one click fills only one box.
    ''' </summary>
    Dim txtCol_GotFocus As TextBox = Nothing
    Private Sub txtCol_s_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtCol_GiaTri.GotFocus, txtCol_DonVi.GotFocus, txtCol_Ten.GotFocus, txtCol_MaHieu.GotFocus
        txtCol_GotFocus = sender
    End Sub

    Private Sub chkCol_MaHieu_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCol_MaHieu.CheckedChanged
        ' Each checkbox enables or disables its column box; Check_Conditions reads a box only when
        ' its checkbox is ticked.
        txtCol_MaHieu.Enabled = sender.Checked
    End Sub

    Private Sub chkCol_Ten_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCol_Ten.CheckedChanged
        txtCol_Ten.Enabled = sender.Checked
    End Sub

    Private Sub chkCol_DonVi_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCol_DonVi.CheckedChanged
        txtCol_DonVi.Enabled = sender.Checked
    End Sub

    Private Sub chkCol_GiaTri_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCol_GiaTri.CheckedChanged
        txtCol_GiaTri.Enabled = sender.Checked
    End Sub

    Dim Lock_WBV_ActiveTabChanged As Boolean = False
    Private Sub WBV_ActiveTabChanged(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.ActiveTabChangedEventArgs) Handles WBV.ActiveTabChanged
        If Not Lock_WBV_ActiveTabChanged Then
            ' The old flag value is saved and restored in Finally, so an outer caller that had
            ' already set the flag keeps it set.
            Dim Lock_cb_Sheet_SelectedIndexChanged_Old As Boolean = Lock_cb_Sheet_SelectedIndexChanged
            Try
                Lock_cb_Sheet_SelectedIndexChanged = True
                cb_Sheets.Text = e.Sheet.Name
                ' The column boxes are cleared because column choices made on one sheet do not
                ' carry over to another.
                txtCol_MaHieu.Text = ""
                txtCol_Ten.Text = ""
                txtCol_DonVi.Text = ""
                txtCol_GiaTri.Text = ""

            Catch ex As System.Exception
                EEr.mEEr.Report(ex, "frmGiaTri.WBV_ActiveTabChanged")
            Finally
                Lock_cb_Sheet_SelectedIndexChanged = Lock_cb_Sheet_SelectedIndexChanged_Old
            End Try
        End If
    End Sub


    Private Sub WBV_RangeSelectionChanged(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.RangeSelectionChangedEventArgs) Handles WBV.RangeSelectionChanged
        Try
            If txtCol_GotFocus IsNot Nothing Then
                If e.RangeSelection IsNot Nothing Then
                    ' RangeSelection.Column is the zero-based first column of the selection, and
                    ' ABCHex turns it into the text that ABCHexU later parses back.
                    txtCol_GotFocus.Text = ABCHex(e.RangeSelection.Column)
                    txtCol_GotFocus = Nothing
                End If
            End If

        Catch ex As System.Exception
            EEr.mEEr.Report(ex, "frmGiaTri.WBV_RangeSelectionChanged")

        End Try
    End Sub


    ''' <summary>
    ''' Validates the form and returns the chosen column indexes through the ByRef arguments; it
    ''' shows a message box and returns False at the first failed check.
    ''' </summary>
    Private Function Check_Conditions(ByRef colMaHieu As Integer, _
        ByRef colTen As Integer, _
        ByRef colDonVi As Integer, _
        ByRef colGiaTri As Integer) As Boolean
        Try
            ' Every output starts at -1, which Extract_Values reads as "column not used", so
            ' unticked columns keep -1.
            colMaHieu = -1 : colTen = -1 : colDonVi = -1 : colGiaTri = -1

            ' Kiểm tra điều kiện kỳ này
            ' -------------------------

            ' Kiểm tra nếu chưa mở file excel
            If WBV Is Nothing Then
                MsgBox("Bạn chưa chọn file excel nào.", MsgBoxStyle.Exclamation)
                Return False
            End If
            If WBV.ActiveWorkbook Is Nothing Then
                MsgBox("Bạn chưa chọn file excel nào.", MsgBoxStyle.Exclamation)
                Return False
            End If
            If cb_Sheets.Items.Count = 0 Then
                MsgBox("Bạn chưa chọn file excel nào.", MsgBoxStyle.Exclamation)
                Return False
            End If

            ' Kiểm tra đã chọn sheet chưa
            If cb_Sheets.SelectedIndex < 0 Then
                MsgBox("Bạn chưa chọn sheet cần lấy giá trị.", MsgBoxStyle.Exclamation)
                Return False

            ElseIf WBV.ActiveWorkbook.Worksheets(cb_Sheets.Text) Is Nothing Then
                MsgBox("Không tìm thấy sheet '" & cb_Sheets.Text & "'. Bạn vui lòng chọn lại sheet cần lấy " & Me.GiaTriText & ".", MsgBoxStyle.Exclamation)
                Return False
            End If

            ' At least one of the code or name columns is required, because these are what rows
            ' are skipped on; unit and value are optional.
            If chkCol_MaHieu.Checked = False And chkCol_Ten.Checked = False Then
                MsgBox("Bạn cần phải chọn ít nhất 1 trong hai cột Mã hiệu và Tên", MsgBoxStyle.Exclamation)
                Return False
            End If

            Dim s As String
            ' Cột mã hiệu
            ' -----------
            If chkCol_MaHieu.Checked Then
                ' Input is trimmed and upper-cased before parsing, so " b " is parsed as "B". A
                ' negative result from ABCHexU means the text is not a valid column.
                s = txtCol_MaHieu.Text.Trim.ToUpper
                If s = "" Then
                    MsgBox("Bạn chưa nhập cột mã hiệu. Nếu không sử dụng cột này, bạn hãy bỏ chọn dấu check phía trước.", MsgBoxStyle.Exclamation)
                    Return False
                End If
                If ABCHexU(s) < 0 Then
                    MsgBox("Cột mã hiệu không hợp lệ. Nếu không sử dụng cột này, bạn hãy bỏ chọn dấu check phía trước.", MsgBoxStyle.Exclamation)
                    Return False
                Else
                    colMaHieu = ABCHexU(s)
                End If
            End If

            ' Cột tên
            ' -------
            If chkCol_Ten.Checked Then
                s = txtCol_Ten.Text.Trim.ToUpper
                If s = "" Then
                    MsgBox("Bạn chưa nhập cột tên. Nếu không sử dụng cột này, bạn hãy bỏ chọn dấu check phía trước.", MsgBoxStyle.Exclamation)
                    Return False
                End If
                If ABCHexU(s) < 0 Then
                    MsgBox("Cột tên không hợp lệ. Nếu không sử dụng cột này, bạn hãy bỏ chọn dấu check phía trước.", MsgBoxStyle.Exclamation)
                    Return False
                Else
                    colTen = ABCHexU(s)
                End If
            End If


            ' Cột đơn vị
            ' ----------
            If chkCol_DonVi.Checked Then
                s = txtCol_DonVi.Text.Trim.ToUpper
                If s = "" Then
                    MsgBox("Bạn chưa nhập cột đơn vị. Nếu không sử dụng cột này, bạn hãy bỏ chọn dấu check phía trước.", MsgBoxStyle.Exclamation)
                    Return False
                End If
                If ABCHexU(s) < 0 Then
                    MsgBox("Cột đơn vị không hợp lệ. Nếu không sử dụng cột này, bạn hãy bỏ chọn dấu check phía trước.", MsgBoxStyle.Exclamation)
                    Return False
                Else
                    colDonVi = ABCHexU(s)
                End If
            End If

            ' Cột giá trị
            ' -----------
            If chkCol_GiaTri.Checked Then
                s = txtCol_GiaTri.Text.Trim.ToUpper
                If s = "" Then
                    MsgBox("Bạn chưa nhập cột giá trị.", MsgBoxStyle.Exclamation)
                    Return False
                End If
                If ABCHexU(s) < 0 Then
                    MsgBox("Cột giá trị không hợp lệ.", MsgBoxStyle.Exclamation)
                    Return False
                Else
                    colGiaTri = ABCHexU(s)
                End If
            End If

            Return True
        Catch ex As system.exception
            EEr.mEEr.Report(ex, "frmGiaTri.Check_Conditions")
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Builds Values from the chosen sheet and returns True on success, even if no row matched; it
    ''' returns False when validation fails or an error occurs.
    ''' </summary>
    Private Function Extract_Values() As Boolean
        Try
            Me.Values = New List(Of String)

            If Not Reflection.Assembly.GetExecutingAssembly.Location.ToLower.EndsWith((IO.Path.DirectorySeparatorChar & "DalleRa.ExcelIO.dll").ToLower) Then Return False
            If Not My.Application.Info.DirectoryPath.ToLower.StartsWith("F:\0.Projects\DalleRa\".ToLower) Then
                If Not My.Application.Info.AssemblyName.ToLower.StartsWith("RenreDex".ToLower) Then
                    Return False
                End If
            End If
            ' The lock is held across validation and the row scan, and the Finally block releases
            ' it on every exit path.
            Me.WBV.GetLock()

            Dim sMaHieu As String = ""
            Dim sTen As String = ""
            Dim sDonVi As String = ""
            Dim dGiaTri As Double = 0
            Dim colMaHieu As Integer, colTen As Integer, colDonVi As Integer, colGiaTri As Integer
            If Not Check_Conditions(colMaHieu, colTen, colDonVi, colGiaTri) Then Return False

            ' get bound
            Dim minCol As Integer = 9999, maxCol As Integer = -1
            If colMaHieu > -1 Then
                If colMaHieu < minCol Then minCol = colMaHieu
                If colMaHieu > maxCol Then maxCol = colMaHieu
            End If
            If colTen > -1 Then
                If colTen < minCol Then minCol = colTen
                If colTen > maxCol Then maxCol = colTen
            End If
            If colDonVi > -1 Then
                If colDonVi < minCol Then minCol = colDonVi
                If colDonVi > maxCol Then maxCol = colDonVi
            End If
            If colGiaTri > -1 Then
                If colGiaTri < minCol Then minCol = colGiaTri
                If colGiaTri > maxCol Then maxCol = colGiaTri
            End If
            Dim ws As SpreadsheetGear.IWorksheet = Me.WBV.ActiveWorkbook.Worksheets(cb_Sheets.Text)

            ' By default the loop runs from row 0 to UsedRange.Row + RowCount, inclusive. With a
            ' used range of rows 0–9, that is r = 0 to 10.
            Dim firstRow As Integer = 0, lastRow As Integer = ws.UsedRange.Row + ws.UsedRange.RowCount
            If Me.WBV.RangeSelection IsNot Nothing Then
                With Me.WBV.RangeSelection
                    ' A selection of more than one row that reaches from minCol to maxCol narrows
                    ' the scan to those rows. For example, with A1:D20 selected (Row 0, RowCount
                    ' 20, Column 0, ColumnCount 4) and columns 0–3 used, the loop runs r = 0 to
                    ' 20.
                    If .RowCount > 1 AndAlso .Column <= minCol AndAlso (.Column + .ColumnCount) >= maxCol Then
                        firstRow = .Row : lastRow = .Row + .RowCount
                    End If
                End With
            End If

            ' Get bound values
            For r As Integer = firstRow To lastRow
                ' Get basic values
                If colMaHieu >= 0 Then
                    ' A row is skipped when a used code or name cell is blank after trimming; a
                    ' blank unit cell is kept.
                    sMaHieu = SG.mSGFuncs.GetCellUniText(ws.Cells(r, colMaHieu)).Trim
                    If sMaHieu = "" Then Continue For
                End If
                If colTen >= 0 Then
                    sTen = SG.mSGFuncs.GetCellUniText(ws.Cells(r, colTen)).Trim
                    If sTen = "" Then Continue For
                End If
                If colDonVi >= 0 Then
                    sDonVi = SG.mSGFuncs.GetCellUniText(ws.Cells(r, colDonVi)).Trim
                End If
                If colGiaTri >= 0 Then
                    ' A value that is blank, cannot be parsed or equals 0 becomes 0, and the row
                    ' is skipped. When the value column is unticked, dGiaTri stays 0 and each
                    ' entry ends in "0".
                    dGiaTri = ToDbl(ToStr(ws.Cells(r, colGiaTri).Value, "").Trim, 0)
                    If dGiaTri = 0 Then Continue For
                End If
                ' Each entry is code, name, unit and value joined by AppMain.sp_iDataRow. An
                ' unused code or name column leaves that field empty, because the variables are
                ' set only when their column is used.
                Me.Values.Add(sMaHieu & AppMain.sp_iDataRow & sTen & _
                    AppMain.sp_iDataRow & sDonVi & AppMain.sp_iDataRow & dGiaTri)
            Next
            ws = Nothing
            If Me.Values.Count > 1 Then
                ' The sort compares whole strings, so entries are ordered by code first; when
                ' there is no code column they are ordered by name.
                Me.Values.Sort()
            End If
            Return True

        Catch ex As system.exception
            EEr.mEEr.Report(ex, "frmGiaTri.Extract_Values")
            Return False
        Finally
            If Me.WBV IsNot Nothing Then
                Try
                    Me.WBV.ReleaseLock()
                Catch ex As Exception

                End Try
            End If
        End Try
    End Function


    Private Sub frmGiaTri_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Captions are built from GiaTriText here, so a change to GiaTriText after Load does
            ' not update them.
            Me.Text = "Lấy " & GiaTriText & " từ file Excel"
            cmd_GetValues.Text = "Lấy " & GiaTriText
            lb_Combo.Text = "Sheet lấy " & GiaTriText & ":"
            lbCol_GiaTri.Text = "Cột " & GiaTriText & ":"

            If ExcelFile <> "" AndAlso IO.File.Exists(ExcelFile) Then
                OpenExcelFile(ExcelFile)
            End If
        Catch ex As Exception
            EEr.mEEr.Report(ex, "frmGiaTri_Load")
        End Try
    End Sub

    Private Sub lb_Combo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lb_Combo.Click

    End Sub

    Private Sub lb_Combo_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lb_Combo.TextChanged
        ' Resizes the label to fit its text whenever the caption changes, such as when Load
        ' inserts GiaTriText.
        lb_Combo.Width = lb_Combo.PreferredWidth
    End Sub

    Private Sub cmd_GetValues_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_GetValues.Click
        ' Setting DialogResult closes the modal form only on success; after a failure the form
        ' stays open so the user can correct the settings.
        If Extract_Values() Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Extracts the values and lists them in frmGiaTriResult; Apply there accepts them as "Lấy" does. New joins
    ''' it to cmd_PreviewResult.
    ''' </summary>
    Private Sub cmd_PreviewResult_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not Extract_Values() Then Exit Sub
        Dim frm As New frmGiaTriResult
        frm.Values = Me.Values
        ' Any other outcome of the preview leaves this form open with Values already filled, and a
        ' later OK runs the extraction again.
        If frm.ShowDialog(Me) = Windows.Forms.DialogResult.OK AndAlso frm.DialogResultInfo = "Apply" Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub lbCol_GiaTri_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbCol_GiaTri.Click

    End Sub

    Private Sub lbCol_GiaTri_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbCol_GiaTri.SizeChanged
        ' Keeps the value-column box right next to its label, whose width changes with the caption
        ' built from GiaTriText.
        Me.txtCol_GiaTri.Left = lbCol_GiaTri.Right
    End Sub
End Class
