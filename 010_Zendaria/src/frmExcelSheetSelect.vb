' Lets the user pick one sheet of the workbook shown in a WorkbookView. Assigning WBV fills the
' combo box with the sheet names and preselects a sheet listed in AutoDetectNames, so
' AutoDetectNames must be set before WBV. The selection properties read and write the combo box
' directly. The OK and Cancel buttons set DialogResult for a caller showing the form modally.
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms

Friend Class frmExcelSheetSelect

    Private _WBV As WorkbookView

    Public Property WBV As WorkbookView
        Set(value As WorkbookView)
            _WBV = value
            InitSheets()
        End Set
        Get
            Return _WBV
        End Get
    End Property

    ''' <summary>
    ''' Each name must have a semicolon on both sides, as in ";Data;Sheet1;". The default ";"
    ''' matches no named sheet.
    ''' </summary>
    Public Property AutoDetectNames As String = ";"

    Public Property SelectedSheetIndex As Integer
        Set(value As Integer)
            cb_TenSheet.SelectedIndex = value
        End Set
        Get
            Return cb_TenSheet.SelectedIndex
        End Get
    End Property

    Public Property SelectedSheetName As String
        Set(value As String)
            cb_TenSheet.Text = value
        End Set
        Get
            Dim idx As Integer = cb_TenSheet.SelectedIndex

            If idx < 0 Then
                Return ""
            Else
                Return cb_TenSheet.Items(idx)
            End If

        End Get
    End Property

    Private Sub InitSheets()
        Try
            cb_TenSheet.Items.Clear()
            If _WBV Is Nothing Then
                Exit Sub
            End If

            _WBV.GetLock()

            Dim CurIdx As Integer = -1
            With _WBV.ActiveWorkbook
                ' Cap nhat sheets
                For i As Integer = 0 To .Sheets.Count - 1
                    cb_TenSheet.Items.Add(.Sheets(i).Name)
                    ' A later match overwrites an earlier one, so the highest-indexed match wins.
                    ' With no match, CurIdx stays -1 and the combo box is left with nothing
                    ' selected.
                    If _AutoDetectNames.Contains(";" & .Sheets(i).Name & ";") Then
                        CurIdx = i
                    End If
                Next
            End With

            _WBV.ReleaseLock()

            cb_TenSheet.SelectedIndex = CurIdx
        Catch ex As Exception
            EEr.EEr.Report(ex, "frmExcelSheetSelect.InitSheets", "")
        End Try
    End Sub

    Private Sub cmd_OK_Click(sender As Object, e As EventArgs) Handles cmd_OK.Click
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub cmd_Cancel_Click(sender As Object, e As EventArgs) Handles cmd_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class
