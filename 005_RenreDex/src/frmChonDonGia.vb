' Lets the user tick one or more entries in a checkbox grid and saves the ticked names as one
' setting. A caller fills the grid through BindingData before showing the form, passing the
' earlier saved selection so that matching rows start ticked. Each checkbox click is committed at
' once, so the value-changed handler can enable Apply only while some row is ticked. Apply joins
' the ticked names with ", " and stores them under "DonGia", in the same format that BindingData
' splits.
Imports System.Windows.Forms
Imports BrameNix

Public Class frmChonDonGia

    Private Sub frmChonDonGia_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Each name becomes an unticked row, and rows found in curDG are then ticked. Example: names
    ''' A, B, C with curDG "A, C" leave A and C ticked and Apply enabled. If nothing matches, Apply
    ''' and lblInfo keep their earlier state.
    ''' </summary>
    Public Sub BindingData(fileName As List(Of String), curDG As String, tinhName As String)
        Try
            Me.Text = "Xin hãy chọn đơn giá " & tinhName
            Dim dt As New DataTable
            dt.Columns.Add("Checked", Type.GetType("System.Boolean"))
            dt.Columns.Add("TenDonGia", Type.GetType("System.String"))

            For Each so As String In fileName
                dt.Rows.Add(New Object() {False, so})
            Next

            ' The grid keeps its designed columns, which bind by the names "Checked" and
            ' "TenDonGia".
            dgvDonGia.AutoGenerateColumns = False
            If dgvDonGia.DataSource IsNot Nothing Then
                ' Empties the table that was bound before, then the new one replaces it.
                dgvDonGia.DataSource.clear()
            End If
            dgvDonGia.DataSource = dt
            If (Not String.IsNullOrEmpty(curDG)) Then
                For I As Integer = 0 To dgvDonGia.Rows.Count - 1
                    ' curDG is the ", "-joined list saved by btnApply_Click, and a row is ticked
                    ' when its name equals one of the entries in that list.
                    If (Array.IndexOf(curDG.Split(New String() {", "}, StringSplitOptions.None), dgvDonGia.Rows(I).Cells("TenDonGia").Value.ToString) >= 0) Then
                        dgvDonGia.Rows(I).Cells("Checked").Value = True
                        btnApply.Enabled = True
                        lblInfo.Visible = Not btnApply.Enabled
                    End If
                Next
            End If
        Catch ex As Exception
            mEEr.Report(ex, "", "", Nothing)
        End Try
    End Sub

    Private Sub dgvDonGia_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) _
        Handles dgvDonGia.CellContentClick
        Try
            If TypeOf (CType(sender, DataGridView).Columns(e.ColumnIndex)) Is DataGridViewCheckBoxColumn _
                AndAlso e.RowIndex >= 0 Then
                ' A checkbox edit stays pending until the cell loses focus. Committing it here
                ' makes CellValueChanged fire straight away.
                dgvDonGia.CommitEdit(DataGridViewDataErrorContexts.Commit)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "", "", Nothing)
        End Try
    End Sub

    Private Sub dgvDonGia_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) _
        Handles dgvDonGia.CellValueChanged
        Dim isValueChecked As Boolean
        Try
            ' RowIndex -1 is the header row, so it is skipped.
            If TypeOf (CType(sender, DataGridView).Columns(e.ColumnIndex)) Is DataGridViewCheckBoxColumn _
                AndAlso e.RowIndex >= 0 Then
                ' The scan stops at the first ticked row. Apply is enabled only if one exists, and
                ' lblInfo shows otherwise.
                For I As Integer = 0 To dgvDonGia.Rows.Count - 1
                    If Convert.ToBoolean(dgvDonGia.Rows(I).Cells("Checked").Value) Then
                        isValueChecked = True
                        Exit For
                    End If
                Next
                btnApply.Enabled = isValueChecked
                lblInfo.Visible = Not btnApply.Enabled
            End If
        Catch ex As Exception
            mEEr.Report(ex, "", "", Nothing)
        End Try
    End Sub

    Private Sub btnApply_Click(sender As Object, e As EventArgs) Handles btnApply.Click
        Try
            If dgvDonGia Is Nothing OrElse dgvDonGia.Rows Is Nothing OrElse dgvDonGia.Rows.Count = 0 Then
                Exit Sub
            End If
            Dim selectDG As New List(Of String)
            For Each it As DataGridViewRow In dgvDonGia.Rows
                If Convert.ToBoolean(it.Cells("Checked").Value) Then
                    Dim so As Object = it.Cells("TenDonGia").Value
                    selectDG.Add(CStr(so))
                End If
            Next

            ' With nothing ticked, nothing is saved and the dialog stays open.
            If selectDG.Count <= 0 Then
                Exit Sub
            End If

            ' Ticked A and C are stored as "A, C".
            AppMain.MySettings.Add("DonGia", String.Join(", ", selectDG.ToArray()))
            ' The form closes only after the save; an exception is reported and the form stays
            ' open.
            AppMain.MySettings.Save(ZentaLio.PathData() & "EtaSettings.ess")
            Me.Close()
        Catch ex As Exception
            mEEr.Report(ex, "", "", Nothing)
        End Try
    End Sub
End Class
