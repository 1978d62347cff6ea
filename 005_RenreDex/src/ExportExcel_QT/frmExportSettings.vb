Namespace ExportExcel_QT
    ''' <summary>
    ''' Export settings of the settlement workbook: the sheets to show. VisibleSheets holds the ticked ones after OK.
    ''' </summary>
    Friend Class frmExportSettings
        Inherits System.Windows.Forms.Form

        ''' <summary>The sheets Export1File_Eta writes and orders.</summary>
        Friend Shared ReadOnly SheetNames As String() = {"Khối lượng quyết toán", "Giá VL", "THVL", "Cước ô tô", "Cước sông", "Cước TC",
            "Giá NC", "THNC", "Tính giá NC", "Giá Máy", "THM", "Bù giá CM", "Tính giá CM", "THNL", "THTL", "Chiết tính", "ĐGTH", "PTVT", "Thông tin"}

        Friend WithEvents chkl_Sheets As New CheckedListBox
        Friend WithEvents btn_OK As New Button
        Friend WithEvents btn_Cancel As New Button
        ''' <summary>
        ''' Assigned only in btn_OK_Click, so it stays Nothing until OK is clicked; after Cancel the
        ''' caller finds no list.
        ''' </summary>
        Friend VisibleSheets As List(Of String)

        Friend Sub New()
            Text = "Xuất Excel"
            ClientSize = New Size(300, 380)
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            MaximizeBox = False : MinimizeBox = False
            chkl_Sheets.SetBounds(10, 10, 280, 320)
            chkl_Sheets.CheckOnClick = True
            For Each s As String In SheetNames
                ' Every sheet starts ticked, so OK with no changes returns all of SheetNames.
                chkl_Sheets.Items.Add(s, True)
            Next
            btn_OK.Text = "Đồng ý" : btn_OK.SetBounds(110, 340, 85, 28)
            btn_Cancel.Text = "Hủy" : btn_Cancel.SetBounds(205, 340, 85, 28)
            ' Cancel closes the dialog by its DialogResult alone; OK has none and sets it in its
            ' click handler only after VisibleSheets is filled.
            btn_Cancel.DialogResult = DialogResult.Cancel
            ' Enter runs btn_OK's click handler and Esc closes through btn_Cancel.
            AcceptButton = btn_OK : CancelButton = btn_Cancel
            Controls.AddRange(New Control() {chkl_Sheets, btn_OK, btn_Cancel})
        End Sub

        Private Sub btn_OK_Click(sender As Object, e As EventArgs) Handles btn_OK.Click
            VisibleSheets = New List(Of String)
            ' CheckedItems follows the list order, so VisibleSheets keeps SheetNames' order; with
            ' nothing ticked it is an empty list, not Nothing.
            For Each s As Object In chkl_Sheets.CheckedItems
                VisibleSheets.Add(CStr(s))
            Next
            ' Setting DialogResult on a modal form closes it.
            DialogResult = DialogResult.OK
        End Sub
    End Class
End Namespace
