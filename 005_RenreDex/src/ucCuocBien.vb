' Hosts a SpreadsheetGear grid that loads a template workbook for the current item, lets the ctc
' helper fill the sheet and react to changes, and extracts per-material totals from the filled
' sheet. Load wires up the view and the template options. FillData reloads the template and
' delegates the filling, and RangeChanged forwards edits to ctc. GetWB builds the sheet for
' another AppMain.HMIndex by switching the index temporarily. Each grid operation runs between
' GetLock and ReleaseLock, with the lock released in a Finally block.
Imports SpreadsheetGear
Imports BrameNix
Imports BrameNix.Converts

Public Class ucCuocBien
    Inherits UserControl

    ''' <summary>
    ''' Set only at the end of a Load outside design mode; FillData does nothing until then, which
    ''' is why GetWB runs Load by hand.
    ''' </summary>
    Private MeLoadOK As Boolean = False

    Private WithEvents WBV As SpreadsheetGear.Windows.Forms.WorkbookView

    Private Function GetLock() As Boolean
        Return SgView1.GetLock()
    End Function

    Private Sub ReleaseLock(ByVal DoIt As Boolean)
        SgView1.ReleaseLock(DoIt)
    End Sub

    Private ctc As cCuocBien = New cCuocBien_588

    Private Sub ucCuocBien_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Not DesignMode Then
            WBV = SgView1.WBV
            cb_CachTinh.Items.Clear()
            Dim s As String() = {"Mẫu 1", "Mẫu 2"}
            cb_CachTinh.Items.AddRange(s)
            cbxIsUseCuocBien.Checked = CurentHM.VL_IsUseCuocBien
            MeLoadOK = True
        End If
    End Sub

    ''' <summary>
    ''' Raised while FillData sets SelectedIndex itself, so the change handler still records the
    ''' choice but does not call FillData recursively.
    ''' </summary>
    Friend Lock_cb_CachTinh_SelectedIndexChanged As Boolean = False
    Private Sub cb_CachTinh_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cb_CachTinh.SelectedIndexChanged
        CurentHM.VL_CuocBienCachTinh = cb_CachTinh.Text

        If Lock_cb_CachTinh_SelectedIndexChanged = False Then
            FillData()
        End If

    End Sub

    Private Sub cbxIsUseCuocBien_CheckedChanged(sender As Object, e As EventArgs) Handles cbxIsUseCuocBien.CheckedChanged
        CurentHM.VL_IsUseCuocBien = cbxIsUseCuocBien.Checked
    End Sub

    Private isFillData As Boolean = False

    Friend Sub FillData()
        If Not MeLoadOK Then Exit Sub
        Dim MeLock = GetLock()
        Try
            isFillData = True
            Lock_cb_CachTinh_SelectedIndexChanged = True
            ' FindStringExact returns -1 when no item matches, which clears the selection and
            ' skips the Mẫu 1 branch.
            cb_CachTinh.SelectedIndex = cb_CachTinh.FindStringExact(CurentHM.VL_CuocBienCachTinh)
            Lock_cb_CachTinh_SelectedIndexChanged = False
            Dim sFileMau = ZentaLio.PathData & "MauCuocBien.xls"
            ' Any other choice keeps the default template path and whichever ctc instance is
            ' already assigned.
            If cb_CachTinh.Text = "Mẫu 1" Then
                sFileMau = ZentaLio.PathData & "MauCuocBien.xls"
                ctc = New cCuocBien_588
            End If

            SgView1.WBV.ActiveWorkbook = SpreadsheetGear.Factory.GetWorkbook(sFileMau, AppMain.OpenExcelCultureInfo)
            SgView1.WBV.ActiveWorkbook.Worksheets(0).Select()
            ctc.FillData(WBV)

        Catch ex As Exception
            SgView1.WBV.ActiveWorkbook = Nothing
            MessageBox.Show(ex.Message & "==" & ex.StackTrace)
        Finally
            isFillData = False
            ReleaseLock(MeLock)
        End Try
    End Sub

    Friend Function CuocBienValues() As Hashtable
        Return _CuocBienValues()
    End Function

    Private Function _CuocBienValues() As Hashtable

        Dim ms As New Hashtable
        Dim MeLock = GetLock()
        Try
            If WBV Is Nothing Then
                ucCuocBien_Load(Nothing, Nothing)
                FillData()
            End If
            If WBV.ActiveWorksheet Is Nothing Then Return New Hashtable
            With WBV.ActiveWorksheet
                ' UsedRange.Row plus RowCount is one past the last used row, and the loop is
                ' inclusive. For example, with 20 used rows starting at row 0, rows 6 to 20 are
                ' scanned and row 20 is blank. Rows before index 6 are never read.
                Dim maxRowUsed = .UsedRange.Row + .UsedRange.RowCount
                For i = 6 To maxRowUsed
                    Dim sMaVatLieu = Converts.ToStr(.Cells(i, ctc.Col_MSVT).Value, "").Trim.ToUpper
                    If sMaVatLieu = "" Then
                        Continue For
                    End If
                    Dim sTenVatLieu = Converts.ToStr(.Cells(i, ctc.Col_TenVT).Value, "").Trim
                    Dim sDonVi = Converts.ToStr(.Cells(i, ctc.Col_DVTinh).Value, "").Trim
                    ' The key joins the trimmed, upper-cased code, the name and the unit with the
                    ' row separator; when two rows share a key, only the first is stored.
                    Dim key = sMaVatLieu & ConstDefinition.sp_iDataRow & sTenVatLieu & ConstDefinition.sp_iDataRow & sDonVi
                    Dim giaCuoc = Converts.ToDbl(.Cells(i, ctc.Col_TongCuoc).Value, 0)
                    With ms
                        If Not .ContainsKey(key) Then
                            ' The value packs the total and the zero-based row index into one
                            ' string, so callers must split it on the same separator.
                            .Add(key, giaCuoc & ConstDefinition.sp_iDataRow & i)
                        End If
                    End With
                Next
            End With
            Return ms
        Catch ex As Exception
            mEEr.Report(ex, "", "", Nothing)
            Return ms
        Finally
            ReleaseLock(MeLock)
        End Try
    End Function

    Private Sub WBV_RangeChanged(ByVal sender As System.Object, ByVal e As SpreadsheetGear.Windows.Forms.RangeChangedEventArgs) Handles WBV.RangeChanged
        Dim MeLock As Boolean = GetLock()
        Try
            ctc.RangeChanged(WBV, e)
            ' Only a change outside FillData whose range starts in ctc.Col_NguonMua raises the
            ' flag; this handler never clears it.
            If Not isFillData And e.Range.Column = ctc.Col_NguonMua Then
                ctc.isCellEndEdit = True
            End If
            If ctc.isCellEndEdit = True Then
                ctc.GetCurData(WBV)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "WBV_RangeChanged", "", Nothing)
        Finally
            ReleaseLock(MeLock)
        End Try

    End Sub

    Private Sub WBV_CellEndEdit(ByVal sender As System.Object, ByVal e As SpreadsheetGear.Windows.Forms.CellEndEditEventArgs) Handles WBV.CellEndEdit

    End Sub

    Friend Function GetWB(ByVal iHMIndex As Integer) As SpreadsheetGear.IWorkbook
        Dim iCurHMIndex = AppMain.HMIndex
        Dim MeLock = GetLock()
        Try
            If Not MeLoadOK Then ucCuocBien_Load(Nothing, Nothing)
            ' FillData reads CurentHM while the requested index is set. The previous index is
            ' restored in Finally, even on error, but the view keeps showing the workbook built
            ' for iHMIndex.
            AppMain.HMIndex = iHMIndex
            WBV = SgView1.WBV
            FillData()
            Return WBV.ActiveWorkbook
        Catch ex As Exception
            Return Nothing
        Finally
            AppMain.HMIndex = iCurHMIndex
            ReleaseLock(MeLock)
        End Try
    End Function

End Class
