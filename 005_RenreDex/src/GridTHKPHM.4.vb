' Manages a grid user control's template lists, coefficient tables and the cost-method panel.
' Template files from AppMain.DSFileMauTHKPHM are loaded into a context-menu drop-down or a combo
' box, and each entry keeps its file path. The coefficient handlers work on the HeSo table of the
' current template, MauTHKPHM(True). After changing HeSo, that template is tied to
' AppMain.CurentHM, FillDataFromMau refills the grid and _Draw repaints it. The PPTinh_hsCPC
' handlers store the chosen method as a prefixed string in AppMain.MyCT, read it back when the
' panel opens, and then trigger a full recalculation.
Imports VBA = Microsoft.VisualBasic.Strings
Imports System.IO
Imports MiraLio.WelroVan
Imports MiraLio.Grids
Imports MivaTix
Imports BrameNix
Imports BrameNix.ConstDefinition

Partial Public Class GridTHKPHM
    Inherits UserControl

    ' ---------------------------------

    Private _IsEditing As Boolean
    ''' <summary>
    ''' Set only by txt_Focus_TextChanged: true while a ThanhTien cell's text starts with "=" and
    ''' ends with an operator, "(" or ":". For example "=A1+" gives true and "=A1+2" gives false.
    ''' </summary>
    Private InSelectCellIntoFormulaMode As Boolean

    Public Delegate Sub BeforeRangeSelectionChangedEventHandler()
    Public Delegate Sub RangeSelectionChangedEventHandler(ByVal RangeDescription As String, ByVal DR As System.Data.DataRow, ByVal ColumnIndex As Integer)

    ''' <summary>
    ''' Rebuilds TSMI's drop-down, and each item's Tag holds its template file path. Returns False,
    ''' leaving the menu cleared with no "Open" entry, when the file list is Nothing or empty or
    ''' when an exception is reported.
    ''' </summary>
    Private Function DSMau2ContextMenu(ByRef TSMI As ToolStripMenuItem) As Boolean
        Try
            TSMI.DropDownItems.Clear()
            Dim DSFileMauTHKPHM() As String = AppMain.DSFileMauTHKPHM()
            If DSFileMauTHKPHM Is Nothing Then Return False
            If DSFileMauTHKPHM.Length = 0 Then Return False

            ' Records the TenMau titles already added. A repeated title gets its file name
            ' appended in brackets so the entries stay distinct, e.g. two files titled "A" show
            ' "A" and "A [b.ext]".
            Dim htTuaDaCoGia As New Hashtable
            ' One instance is reused: Open reloads it for each file, and files it fails to open
            ' are skipped.
            Dim MauTHKPHM As New Zendaria.cMauTHKPHM()
            For Each fileMau As String In DSFileMauTHKPHM
                Dim strPattern As String = CStr(_MyParent.cb_DSBangCuoc.SelectedItem.Value)
                strPattern = IO.Path.GetFileNameWithoutExtension(strPattern)

                ' Keeps only files whose base name begins with the base name of the selected
                ' cb_DSBangCuoc value. For example, pattern "BC1" keeps "BC1_x" but skips "X_BC1".
                ' An empty pattern keeps every file, since IndexOf of an empty string returns 0.
                If IO.Path.GetFileNameWithoutExtension(fileMau).IndexOf(strPattern) <> 0 Then Continue For

                If MauTHKPHM.Open(fileMau) = False Then Continue For
                If htTuaDaCoGia.ContainsKey(MauTHKPHM.TenMau) = True Then
                    TSMI.DropDownItems.Add(MauTHKPHM.TenMau & " [" & IO.Path.GetFileName(fileMau) & "]").Tag = fileMau
                Else
                    TSMI.DropDownItems.Add(MauTHKPHM.TenMau).Tag = fileMau
                    htTuaDaCoGia.Add(MauTHKPHM.TenMau, "")
                End If
            Next
            '-----------------------------------------------------
            TSMI.DropDownItems.Add(New ToolStripSeparator)

            ' This last entry's Tag is "Open" rather than a path, which sets it apart from the
            ' template entries above the separator.
            With TSMI.DropDownItems.Add("Chọn mẫu từ file...")
                .Tag = "Open"
            End With
            '-----------------------------------------------------
            MauTHKPHM = Nothing
            htTuaDaCoGia = Nothing
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridTHKPHM.DSMau2ContextMenu", "", Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills cbBox, which is late-bound, with anonymous {Text, Value} items shown through
    ''' DisplayMember "Text", then picks a selection. Returns False when no files exist or on an
    ''' exception.
    ''' </summary>
    Friend Function DSMau2ComboBox(ByRef cbBox As Object, Optional ByVal ChonMauDauTien As Boolean = False) As Boolean
        Try
            Dim lastSelected As String = ""
            If MauTHKPHM(True) IsNot Nothing Then
                lastSelected = AppMain.CurentHM.MauTHKPHM(True).TenMau
            End If
            With cbBox.ComboBox
                .DisplayMember = "Text"
            End With
            cbBox.Items.Clear()
            ' The placeholder at index 0 has an empty Value, so the first real template sits at
            ' index 1.
            cbBox.Items.Add(New With {.Text = "Xin chọn mẫu", .Value = ""})

            Dim DSFileMauTHKPHM() As String = AppMain.DSFileMauTHKPHM()

            ' Returning here leaves the box holding only the placeholder.
            If DSFileMauTHKPHM Is Nothing Then Return False
            If DSFileMauTHKPHM.Length = 0 Then Return False

            Dim htTuaDaCoGia As New Hashtable
            Dim MauFile As New Zendaria.cMauTHKPHM()
            For Each fileMau As String In DSFileMauTHKPHM
                ' Unlike the context menu, any file name containing "_" is left out of the combo
                ' box.
                If Path.GetFileName(fileMau).Contains("_") Then Continue For

                If MauFile.Open(fileMau) = False Then Continue For
                If htTuaDaCoGia.ContainsKey(MauFile.TenMau) = True Then
                    cbBox.Items.Add(New With {.Text = MauFile.TenMau & " [" & Path.GetFileName(fileMau) & "]", .Value = fileMau})
                Else
                    cbBox.Items.Add(New With {.Text = MauFile.TenMau, .Value = fileMau})
                    htTuaDaCoGia.Add(MauFile.TenMau, "")
                End If
            Next

            '-----------------------------------------------------
            If cbBox.SelectedIndex < 0 Then
                If ChonMauDauTien = True Then
                    ' If no template was added the list holds only the placeholder, so 0 is chosen
                    ' instead of 1.
                    cbBox.SelectedIndex = If(cbBox.Items.Count > 1, 1, 0)
                Else
                    If MauTHKPHM(True) Is Nothing Then
                        setcbxDSBangCuoc(cbBox, AppMain.TenMauTHKPHMMacDinh)
                    Else
                        ' Lock_cb_DSMau_SelectedIndexChanged is raised only around this selection
                        ' and is not raised in the default-name branch above.
                        _MyParent.Lock_cb_DSMau_SelectedIndexChanged = True
                        setcbxDSBangCuoc(cbBox, MauTHKPHM(True).TenMau)
                        _MyParent.Lock_cb_DSMau_SelectedIndexChanged = False
                    End If

                End If
            End If

            ' Fallback when no item text matched: the placeholder if a current template exists,
            ' otherwise the first template.
            If cbBox.SelectedIndex < 0 Then
                If MauTHKPHM(True) IsNot Nothing Then
                    cbBox.SelectedIndex = 0
                Else
                    cbBox.SelectedIndex = 1
                End If
            End If

            '-----------------------------------------------------
            MauFile = Nothing
            htTuaDaCoGia = Nothing
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridTHKPHM.DSMau2ContextMenu", "", Nothing)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Scans the items in order and selects the first whose Text equals text exactly. With no match
    ''' the selection is left unchanged. A bracket-suffixed duplicate title never matches its plain
    ''' title.
    ''' </summary>
    Private Sub setcbxDSBangCuoc(ByVal cbBox As Object, ByVal text As String)
        For Each comboBoxItem As Object In cbBox.Items
            If comboBoxItem.Text = text Then
                cbBox.SelectedItem = comboBoxItem
                Exit For
            End If
        Next
    End Sub


    ''' <summary>
    ''' Widens the edit box only while _IsEditing. Its width is the larger of the cell width minus 1
    ''' and the measured text width plus 16, and the box never shrinks. For example, a cell 80 wide
    ''' with text measuring 90 becomes 106 wide.
    ''' </summary>
    Private Sub txt_Focus_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Focus.TextChanged
        If _IsEditing = False Then Exit Sub
        With txt_Focus
            Dim nWidth As Integer = Math.Max(RangeSelected.Width - 1, gr.MeasureString(.Text, .Font, New SizeF(500, RangeSelected.Height - 1), RangeSelected.StringFormat).Width + 16)
            If nWidth > .Width Then .Width = nWidth

            ' Formula mode is evaluated only for the ThanhTien column with text starting "="; in
            ' any other case the flag keeps its previous value.
            If RangeSelected.ColumnIndex = ColIndex_ThanhTien Then
                Dim strText As String = .Text.Trim()
                If strText.StartsWith("=") Then
                    InSelectCellIntoFormulaMode = strText.EndsWith("=") Or strText.EndsWith("+") Or strText.EndsWith("-") Or strText.EndsWith("*") Or strText.EndsWith("/") Or strText.EndsWith("(") Or strText.EndsWith("^") Or strText.EndsWith(":")
                    If InSelectCellIntoFormulaMode = True Then Exit Sub
                End If
            End If

        End With
    End Sub

    ''' <summary>
    ''' Copies coefficients from the HangMucs entry whose index is the clicked item's Tag; a Tag
    ''' that does not convert gives -1 and exits. A source with a missing or empty table does
    ''' nothing.
    ''' </summary>
    Private Sub mnu_LayHSCPTuHMKhac_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnu_LayHSCPTuHMKhac.DropDownItemClicked
        Try
            If e.ClickedItem Is Nothing Then Exit Sub
            Dim Index As Integer = Converts.ToInt(e.ClickedItem.Tag, -1)
            If Index < 0 Then Exit Sub
            If Me.MauTHKPHM(True) Is Nothing Then Exit Sub
            Dim XoaHetHeSoCu As Boolean = True
            ' When the current table is missing or empty, the source table replaces it. Otherwise
            ' the two are merged.
            If Me.MauTHKPHM(True).HeSo Is Nothing = False AndAlso Me.MauTHKPHM(True).HeSo.Count > 0 Then XoaHetHeSoCu = False
            CMS_Grid.Close()

            Dim MauHeSoOld As Zendaria.cMauTHKPHM = AppMain.MyCT.HangMucs(Index).MauTHKPHM(True)

            If MauHeSoOld Is Nothing Then Exit Sub
            If MauHeSoOld.HeSo Is Nothing Then Exit Sub
            If MauHeSoOld.HeSo.Count = 0 Then Exit Sub


            If XoaHetHeSoCu = True Then
                Me.MauTHKPHM(True).HeSo = MauHeSoOld.HeSo

            Else
                ' Taking a snapshot of the source keys lets the loop add to Hash without
                ' enumerating a live key collection.
                Dim arrKeys(MauHeSoOld.HeSo.Count - 1) As String
                MauHeSoOld.HeSo.Keys.CopyTo(arrKeys, 0)

                Dim MauHeSoCur As New Zendaria.cMauTHKPHM()
                MauHeSoCur = Me.MauTHKPHM(True)
                ' The merge works on a clone. Source keys overwrite or add entries and the other
                ' current keys are kept, e.g. {a:1,b:2} merged with {b:5,c:7} gives {a:1,b:5,c:7}.
                Dim Hash As Hashtable = CType(MauHeSoCur.HeSo.Clone(), Hashtable)
                With Hash
                    For Each Key As String In arrKeys
                        If .ContainsKey(Key) Then
                            .Item(Key) = MauHeSoOld.HeSo(Key)
                        Else
                            .Add(Key, MauHeSoOld.HeSo(Key))
                        End If
                    Next
                End With
                MauHeSoCur.HeSo = CType(Hash.Clone(), Hashtable)

                'Chỉ cần copy hệ số CP vào dòng đang chọn trên tổng hợp -------------------------------------
                MauHeSoCur.ParentHM = AppMain.CurentHM
                ' ParentHM must be set before this call. Only the merge path pushes coefficients
                ' to the parent; the replace path does not.
                MauHeSoCur.SetHeSosToParentHangMuc()
                '---------------------------------------------------------------------------------------------------------
            End If


            ' Both paths end by refilling the grid from the template and redrawing it.
            FillDataFromMau()
            _Draw()

        Catch ex As Exception
            mEEr.Report(ex, "mnu_LayHSCPTuHMKhac_DropDownItemClicked", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Reads pairs written by mnu_SaveHSCP_Click. Records are split by sp_oDataRow, and each record
    ''' is split by sp_iDataRow into a key and a value. Records without exactly two parts, or with a
    ''' blank key, are skipped.
    ''' </summary>
    Private Sub mnu_OpenHSCP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_OpenHSCP.Click
        Try
            Using Dialog As New OpenFileDialog
            With Dialog
                .Filter = "File hệ số CP Eta|*.hscp"
                .Multiselect = False
            End With
            If Dialog.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If

            Dim StrContent As String = MiraLio.mSystem.ReadStrFile(Dialog.FileName, True, "<HSCP_FILE_KEY>")
            ' An empty read, such as an unreadable file, leaves the current coefficients
            ' untouched.
            If StrContent = "" Then Exit Sub
            Dim DataRowList() As String = Split(StrContent, sp_oDataRow)

            Dim arrColWidth() As String

            Dim sHeSoKey As String
            Dim MauHeSo As New Zendaria.cMauTHKPHM()
            MauHeSo = Me.MauTHKPHM(True)

            ' Values are stored as the raw strings from the file. They overwrite matching keys and
            ' are added for new keys, while keys absent from the file are kept.
            Dim Hash As Hashtable = If(MauHeSo.HeSo Is Nothing, New Hashtable, CType(MauHeSo.HeSo.Clone(), Hashtable))
            For i As Integer = 0 To DataRowList.Length - 1
                arrColWidth = Split(DataRowList(i), sp_iDataRow)

                If arrColWidth.Length <> 2 Then Continue For
                sHeSoKey = arrColWidth(0).Trim
                If sHeSoKey = "" Then Continue For

                If Hash.ContainsKey(sHeSoKey) Then
                    Hash.Item(sHeSoKey) = arrColWidth(1)
                Else
                    Hash.Add(sHeSoKey, arrColWidth(1))
                End If
            Next

            MauHeSo.HeSo = CType(Hash.Clone(), Hashtable)


            'Chỉ cần copy hệ số CP vào dòng đang chọn trên tổng hợp -----------------------------------
            MauHeSo.ParentHM = AppMain.CurentHM
            ' As in the merge path of the other handler, the parent item is set and updated before
            ' the grid is refilled.
            MauHeSo.SetHeSosToParentHangMuc()
            '-------------------------------------------------------------------------------------------------------------------------------------------------------
            FillDataFromMau()
            _Draw()
            End Using
        Catch ex As Exception
            mEEr.Report(ex, "mnu_OpenHSCP_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Writes each key/value pair of the current HeSo in the format mnu_OpenHSCP_Click splits.
    ''' Nothing is written when the table is missing or empty.
    ''' </summary>
    Private Sub mnu_SaveHSCP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_SaveHSCP.Click
        Try
            Dim Dialog As New SaveFileDialog

            With Dialog
                .Filter = "File hệ số CP Eta|*.hscp"
            End With

            If Dialog.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Exit Sub

            Dim MauHeSo As New Zendaria.cMauTHKPHM()
            MauHeSo = Me.MauTHKPHM(True)
            If MauHeSo.HeSo Is Nothing Then Exit Sub
            Dim hash As Hashtable = CType(MauHeSo.HeSo.Clone(), Hashtable)
            If hash.Count = 0 Then Exit Sub

            Dim HeSoKeys(hash.Count - 1) As String
            hash.Keys.CopyTo(HeSoKeys, 0)

            ' The first pair has no leading sp_oDataRow, so splitting yields exactly one record
            ' per pair. Pair order follows Hashtable enumeration, which is unspecified.
            Dim StrSave As String = HeSoKeys(0) & sp_iDataRow & hash.Item(HeSoKeys(0))
            If HeSoKeys.Length > 1 Then
                For i As Integer = 1 To HeSoKeys.Length - 1
                    StrSave &= sp_oDataRow & HeSoKeys(i) & sp_iDataRow & hash.Item(HeSoKeys(i))
                Next
            End If

            MiraLio.mSystem.WriteStrFile(Dialog.FileName, StrSave, True, "<HSCP_FILE_KEY>")

        Catch ex As Exception
            mEEr.Report(ex, "mnu_SaveHSCP_Click", "", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Steps TabControl_Content back one tab and selects the "DGDuThau" tab of UDuThau1, redrawing
    ''' its tabs. Any exception is ignored.
    ''' </summary>
    Private Sub lb_ChenhLech_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lb_ChenhLech.Click
        Try


            With AppMain.MyHMEditor
                With .TabControl_Content
                    .SelectedIndex -= 1
                End With
                .UDuThau1.InvTabControl1.SelectedTabName = "DGDuThau"
                .UDuThau1.InvTabControl1.DrawTabs()
            End With
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only the enabled box, i.e. the one for the checked option, is validated. On success the
    ''' method is stored as "CoDinh:&lt;n&gt;", "NoiSuyDA:&lt;n&gt;" or "NoiSuyCT", the panel is
    ''' hidden, and the whole project is recalculated.
    ''' </summary>
    Private Sub cmdApDungHSCPC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApDungHSCPC.Click
        Dim txt As String, dbl As Double

        If txthsCPC.Enabled = True Then
            ' Commas become dots so that "0,05" parses as 0.05.
            txt = txthsCPC.Text.Trim().Replace(",", ".")
            dbl = Converts.ToDbl(txt, 0)
            If dbl <= 0 Then
                MsgBox("Hệ số Chi phí chung không hợp lệ.", MsgBoxStyle.Exclamation, "Dự toán Eta")
                txthsCPC.Focus()
                Exit Sub
            End If
        End If

        If txtCPXDTTInput.Enabled = True Then
            ' Dots are removed as thousands separators, so "1.250.000" becomes 1250000. A bare
            ' "850" falls below 1000 and is rejected.
            txt = txtCPXDTTInput.Text.Trim().Replace(".", "")
            dbl = Converts.ToDbl(txt, 0)
            If dbl <= 0 Then
                MsgBox("Chi phí XD trước thuế không hợp lệ.", MsgBoxStyle.Exclamation, "Dự toán Eta")
                txtCPXDTTInput.Focus()
                Exit Sub
            ElseIf dbl < 1000 Then 'Nếu không ghi dấu chấm phân cách thì đơn vị tính của người dùng là ngàn đồng
                MsgBox("Chú ý: đơn vị tính là 'đồng'!", MsgBoxStyle.Exclamation, "Dự toán Eta")
                txtCPXDTTInput.Focus()
                Exit Sub
            End If
        End If

        If rbPPTinh_hsCPC_CoDinh.Checked = True Then
            AppMain.MyCT.PPTinh_hsCPC = "CoDinh:" & Converts.ToDbl(txthsCPC.Text.Trim().Replace(",", "."), 0)
        ElseIf rbPPTinh_hsCPC_NoiSuyDA.Checked = True Then
            AppMain.MyCT.PPTinh_hsCPC = "NoiSuyDA:" & Converts.ToDbl(txtCPXDTTInput.Text.Trim().Replace(".", ""), 0)
        Else
            AppMain.MyCT.PPTinh_hsCPC = "NoiSuyCT"
        End If
        pnPPTinh_hsCPC.Visible = False

        Form1.PhanTichAll_CongTrinh(False)
    End Sub

    ''' <summary>
    ''' Restores the controls from the stored string each time the panel is shown. An unrecognised
    ''' prefix falls back to NoiSuyCT.
    ''' </summary>
    Private Sub pnPPTinh_hsCPC_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pnPPTinh_hsCPC.VisibleChanged
        If pnPPTinh_hsCPC.Visible = True Then
            Dim PPTinh_hsCPC As String = AppMain.MyCT.PPTinh_hsCPC

            If PPTinh_hsCPC.StartsWith("CoDinh:") = True Then
                rbPPTinh_hsCPC_CoDinh.Checked = True
                ' The stored fraction is shown as a percentage with a decimal comma, e.g.
                ' "CoDinh:0.05" shows "5%".
                Dim value As String = Converts.ToDbl(PPTinh_hsCPC.Substring("CoDinh:".Length).Trim(), 0) * 100 & "%"
                txthsCPC.Text = value.Replace(".", ",")
            ElseIf PPTinh_hsCPC.StartsWith("NoiSuyDA:") = True Then
                rbPPTinh_hsCPC_NoiSuyDA.Checked = True
                txtCPXDTTInput.Text = PPTinh_hsCPC.Substring("NoiSuyDA:".Length).Trim()
            Else
                rbPPTinh_hsCPC_NoiSuyCT.Checked = True
            End If
        End If
    End Sub

    Private Sub rbPPTinh_hsCPC_CoDinh_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbPPTinh_hsCPC_CoDinh.CheckedChanged
        ' The Enabled state set here decides which box cmdApDungHSCPC_Click validates.
        txthsCPC.Enabled = rbPPTinh_hsCPC_CoDinh.Checked
    End Sub

    Private Sub rbPPTinh_hsCPC_NoiSuyDA_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbPPTinh_hsCPC_NoiSuyDA.CheckedChanged
        txtCPXDTTInput.Enabled = rbPPTinh_hsCPC_NoiSuyDA.Checked
    End Sub

    ''' <summary>
    ''' Strips dots and reformats the number with zero decimals through Converts.FormatDouble, then
    ''' moves the caret to the end.
    ''' </summary>
    Private Sub txtCPXDTTInput_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCPXDTTInput.LostFocus
        Dim txt As String = txtCPXDTTInput.Text.Trim().Replace(".", "")
        txtCPXDTTInput.Text = Converts.FormatDouble(Converts.ToDbl(txt, 0), 0, False, True)
        txtCPXDTTInput.SelectionLength = 0
        txtCPXDTTInput.SelectionStart = txtCPXDTTInput.Text.Length
    End Sub

    Private Sub txthsCPC_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txthsCPC.LostFocus
        Dim txt As String = txthsCPC.Text.Trim().Replace(",", ".")
        Dim value As Double = Converts.ToDbl(txt, 0)
        ' Values above 4 are taken as percentages and divided by 100, and values up to 4 as
        ' fractions. For example "5" gives 0.05 and shows "5%", while "0,5" stays 0.5 and shows
        ' "50%".
        If value > 4 Then
            value /= 100
        End If
        txt = value * 100 & "%"
        txthsCPC.Text = txt.Replace(".", ",")
        txthsCPC.SelectionLength = 0
        txthsCPC.SelectionStart = txthsCPC.Text.Length
    End Sub

End Class
