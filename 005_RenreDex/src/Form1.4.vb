' Menu and checkbox handlers of the main form that open tool dialogs, save per-project options
' into AppMain.MyCT.Infos under named keys, and run a whole-project analysis.
' PhanTichAll_CongTrinh shows a progress form and passes it to _PhanTichAll_CongTrinh. That method
' selects each top-level tree node in turn, checking AppMain.MyCT.ActiveNodeType after each
' selection so that only hạng mục nodes are analysed. It may then call NoiSuy_hsCPC, and if that
' call changed any hsCPC rate, the whole pass runs a second time. NoiSuy_hsCPC picks the rate from
' the project's PPTinh_hsCPC setting: a fixed value, interpolation on a given amount, or an
' iterative search that uses the two NoiSub_hsCPC_InitCan helpers.
Option Explicit On
Imports BrameNix
Imports RenreDex.Zendaria.EtaData
Imports System.IO
Imports RenreDex.Zendaria.ZenriRen
Imports MiraLio.EtaExcel
Imports MiraLio.EtaMath
Imports MiraLio

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses further down can bind their Click and
    ''' CheckedChanged handlers to these items.
    ''' </summary>
    Friend WithEvents mnu_TinhHSDieuChinhCPMayTC As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ShowTenDG As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_CPTB_FromTienLuong As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Reuses the single frmVanChuyenLenCao instance rather than creating a new form, and reloads
    ''' its data whether or not it was already open.
    ''' </summary>
    Private Sub mnu_VLVanChuyenLenCao_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_VLVanChuyenLenCao.Click
        Try
            With frmVanChuyenLenCao
                ' An already open window is brought back into view instead of being shown a second
                ' time, which Show would refuse for a visible form.
                If .Visible Then
                    .Location = New Point(60, 60)
                    ' A window shrunk below 200 pixels in either dimension is reset to 800 by 600
                    ' so it is usable again.
                    If .Width < 200 Or .Height < 200 Then
                        .Size = New Size(800, 600)
                    End If
                    ' Setting TopMost for 200 ms and then clearing it lifts the window above the
                    ' others without leaving it pinned on top.
                    .TopMost = True
                    System.Threading.Thread.Sleep(200)
                    .TopMost = False
                Else
                    ' Passing Me as owner keeps the tool window tied to the main form.
                    .Show(Me)
                End If
                .FillData()
            End With
        Catch ex As Exception
            mEEr.Report(ex, "Form1.mnu_VLVanChuyenLenCao_Click")
        End Try
    End Sub

    Private Sub mnu_XoaToanBoDMCongTac_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_XoaToanBoDMCongTac.Click
        Try
            With New frmXoaToanBoDMCongTac
                ' Any result other than OK, including closing the dialog, leaves the norms
                ' untouched.
                If .ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then
                    Exit Sub
                End If
                Dim G As GridTLQT = UMainContents1.UHMEditor1.UTienLuong1.GridTL1
                ' The dialog's checkboxes choose which resource groups lose their norms; the first
                ' two flags are both taken from chk_VL.
                AppMain.CurentHM.TLData.XoaToanBoDMCongTac(.chk_VL.Checked, .chk_VL.Checked, .chk_NC.Checked, .chk_M.Checked)
                ' After the norms are removed, the price-estimate grid is asked to re-mark its
                ' unit-price differences so it reflects the cleared data.
                G.DanhDauSaiLechDG(True, 0)

                MsgBox("Đã xóa thành công.", MsgBoxStyle.Information)
            End With
        Catch ex As Exception
            mEEr.Report(ex, "Form1.mnu_XoaToanBoDMCongTac_Click")
        End Try
    End Sub

    Private Sub mnu_CongCu_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_CongCu.DropDownOpening
        Try
            ' Recomputed on every opening of the Tools menu, so the item appears only while the
            ' province combo text is exactly "Vĩnh Phúc".
            mnu_TinhHSDieuChinhCPMayTC.Visible = AppMain.cbTinhTP.Text = "Vĩnh Phúc"
        Catch ex As Exception
            mEEr.Report(ex, "Form1.mnu_CongCu_DropDownOpening")
        End Try
    End Sub

    Private Sub mnu_TinhHSDieuChinhCPMayTC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_TinhHSDieuChinhCPMayTC.Click
        With New frmTinhHSDieuChinhCPMayTC
            .ShowDialog(Me)
        End With
    End Sub

    Private Sub mnu_ShowTenDG_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_ShowTenDG.CheckedChanged
        Try
            ' Without an open project there is nowhere to store the option, so the change is
            ' ignored.
            If AppMain.MyCT Is Nothing Then Exit Sub
            ' Stored as the text "True" or "False" under the ShowTenDG key.
            AppMain.MyCT.Infos.item("ShowTenDG") = mnu_ShowTenDG.Checked.ToString
        Catch ex As Exception
            mEEr.Report(ex, "Form1.mnu_ShowTenDG_CheckedChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Saves the option as text and redraws only the equipment-cost summary sheet, because that is
    ''' the only sheet the option affects here; errors are swallowed without a report.
    ''' </summary>
    Private Sub mnu_CPTB_FromTienLuong_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_CPTB_FromTienLuong.CheckedChanged
        Try
            If AppMain.MyCT IsNot Nothing Then
                If AppMain.MyCT.Infos IsNot Nothing Then
                    AppMain.MyCT.Infos.item("THCPTB_FromTienLuong") = mnu_CPTB_FromTienLuong.Checked.ToString
                    Dim sheet = AppMain.MyCT.ActiveSheet
                    ' The sheet is matched by its runtime type name, so any other active sheet is
                    ' left as it is.
                    If sheet.GetType.Name = "GridTHCPTB" Then
                        sheet.FillAndDraw()
                    End If
                    sheet = Nothing
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub mnu_PhanTichAll_HangMuc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_PhanTichAll_HangMuc.Click
        ' Layout is suspended so the editor does not relayout repeatedly while the selected hạng
        ' mục is analysed.
        Me.SuspendLayout()

        ' Only a selected hạng mục node is analysed; for any other node nothing happens and no
        ' message is shown.
        If AppMain.MyCT.ActiveNodeType = "HM" Then
            UMainContents1.UHMEditor1.PhanTichAll_HangMuc()
            MsgBox("Đã phân tích xong hạng mục đang chọn.", MsgBoxStyle.Information, AppMain.AppName)
        End If

        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Runs _PhanTichAll_CongTrinh behind a progress window. When
    ''' PhanTichAll_CongTrinh_DangPhanTich is already True, it returns False at once without
    ''' analysing.
    ''' </summary>
    Friend Function PhanTichAll_CongTrinh(Optional ByVal ShowMSG As Boolean = True) As Boolean
        Dim frmProg As New frmProgress
        Try
            If AppMain.PhanTichAll_CongTrinh_DangPhanTich = True Then
                Return False
            End If

            frmProg.Text = "Đang phân tích toàn bộ công trình..."
            frmProg.Show()
            _PhanTichAll_CongTrinh(frmProg)
            ' The progress form is closed here and again in Finally, so it disappears even when
            ' the analysis throws.
            frmProg.Close()
            If ShowMSG Then
                MsgBox("Đã phân tích xong toàn bộ công trình.", MsgBoxStyle.Information, AppMain.AppName)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "PhanTichAll_CongTrinh")
        Finally
            frmProg.Close()
            ' The busy flag is cleared on every exit path, including after an error.
            AppMain.PhanTichAll_CongTrinh_DangPhanTich = False
        End Try
    End Function

    ''' <summary>
    ''' Drives the analysis by changing the tree selection, so the editor loads each hạng mục before
    ''' PhanTichAll_HangMuc runs; the user's selection is saved first and restored at the end.
    ''' </summary>
    Private Sub _PhanTichAll_CongTrinh(ByRef frmP As frmProgress)
        Dim _NodeSelected As TreeNode = ULeftPanel1.TreeView1.SelectedNode
        ' Only the direct children of the first root node are visited, one progress step per
        ' child.
        Dim root As TreeNode = ULeftPanel1.TreeView1.Nodes(0)
        Dim nCount As Integer = root.Nodes.Count
        Dim i As Integer = 1
        frmP.ProgMain.Value = 0
        frmP.ProgMain.Maximum = nCount

        For Each tn As TreeNode In root.Nodes
            frmP.lbMain.Text = i & "/" & nCount & " - " & tn.Text
            frmP.lbMain.Refresh()
            frmP.ProgMain.Value += 1
            frmP.ProgMain.Refresh()

            ' Selecting the node is what makes it the active node that ActiveNodeType reports on
            ' the next line.
            ULeftPanel1.TreeView1.SelectedNode = tn
            If AppMain.MyCT.ActiveNodeType = "HM" Then
                UMainContents1.UHMEditor1.PhanTichAll_HangMuc(frmP.ProgChild, frmP.lbChild)
            End If
            i += 1
        Next

        ' Set when any hạng mục uses a summary template naming 06/2016 or NĐ68/2019; those
        ' templates need the project-wide hsCPC search done by NoiSuy_hsCPC.
        Dim _hsCPC As Boolean = False
        For Each cHM As cHangMuc In AppMain.MyCT.HangMucs
            If cHM.TenMauTHKPHM.Contains("06/2016") OrElse cHM.TenMauTHKPHM.Contains("NĐ68/2019") Then
                _hsCPC = True
                Exit For
            ElseIf cHM.TenMauTHKPHM.Contains("09/2019/TT") Then
                If AppMain.MyHMEditor.UTHKPHM1.GridTHKPHM1.MauTHKPHM.ThongTuLoaiCT IsNot Nothing Then
                    Dim _strDinhMuc = AppMain.MyHMEditor.UTHKPHM1.GridTHKPHM1.MauTHKPHM.ThongTuLoaiCT("hsCPC")
                    Dim _hsCPCValue = AppMain.ThongTus.CalculateDinhMuc(cHM.ChiPhiTrucTiep, _strDinhMuc) / 100
                    cHM.MauTHKPHM.HeSoValue("hsCPC", 0, True, "Nội suy trên giá trị " & FormatDouble(cHM.ChiPhiTrucTiep, 5, False, True) & " là chi phí trực tiếp.") = _hsCPCValue
                End If
            End If
        Next
        ' The second pass runs only when NoiSuy_hsCPC actually changed a rate, because the other
        ' costs depend on hsCPC and must be recomputed with the new value.
        If _hsCPC AndAlso NoiSuy_hsCPC() Then
            i = 1
            frmP.ProgMain.Value = 0
            frmP.ProgMain.Maximum = nCount
            For Each tn As TreeNode In root.Nodes
                frmP.lbMain.Text = i & "/" & nCount & " - " & tn.Text
                frmP.lbMain.Refresh()
                frmP.ProgMain.Value += 1
                frmP.ProgMain.Refresh()

                ULeftPanel1.TreeView1.SelectedNode = tn
                If AppMain.MyCT.ActiveNodeType = "HM" Then
                    UMainContents1.UHMEditor1.PhanTichAll_HangMuc(frmP.ProgChild, frmP.lbChild)
                End If
                i += 1
            Next
        End If

        root = Nothing
        ULeftPanel1.TreeView1.SelectedNode = _NodeSelected
    End Sub

    ''' <summary>
    ''' Works out one hsCPC rate for the whole project, writes it into every hạng mục whose rate
    ''' differs, and returns True if at least one rate was changed.
    ''' </summary>
    Private Function NoiSuy_hsCPC() As Boolean
        Dim result As Boolean = False

        ' Default rate of 6.5 %, which is used as-is only if no branch below sets another.
        Dim _muTP As Double = 0.065

        ' Rate tables per project type, in percent with comma decimals, aligned by position with
        ' the breakpoints 15, 100, 500 and 1000 (in billions) used in the NoiSuyDA branch.
        Dim dmHash As New Hashtable
        dmHash.Add("Công trình dân dụng", "6,5;6;5,6;5,4;5,2")
        dmHash.Add("Công trình công nghiệp", "5,5;5;4,6;4,4;4,2")
        dmHash.Add("Công trình giao thông", "5,5;5;4,6;4,4;4,2")
        dmHash.Add("Công trình nông nghiệp và phát triển nông thôn", "5,5;5;4,6;4,4;4,2")
        dmHash.Add("Công trình hạ tầng kỹ thuật", "5;5;4,1;3,9;3,7")

        Dim _strPP = AppMain.MyCT.PPTinh_hsCPC
        Dim _GXDTT As Double
        ' "CoDinh:" carries a fixed value that is used directly, with no division by 100.
        If _strPP.StartsWith("CoDinh:") Then
            _muTP = ToDbl(_strPP.Substring("CoDinh:".Length))
        ElseIf _strPP.StartsWith("NoiSuyDA:") Then
            Dim _d1 = ToDbl(_strPP.Substring("NoiSuyDA:".Length))
            Dim _strDinhMuc As String = dmHash.Item("Công trình dân dụng")
            If dmHash.ContainsKey(AppMain.MyCT.LoaiCongTrinh) Then
                _strDinhMuc = dmHash.Item(AppMain.MyCT.LoaiCongTrinh)
            End If

            Dim _GXDTT_DA = mMath.Round(_d1 / 1000000000, 2)
            Dim _strGXDTT As String = "15;100;500;1000;1000"
            Dim _arrGXDTT() As String = Split(_strGXDTT, ";")
            ' Commas become dots before conversion; the string elements are then compared and
            ' combined as numbers through implicit conversion.
            Dim _arrDinhMuc() As String = Split(_strDinhMuc.Replace(",", "."), ";")

            ' Amounts up to 15 take the first rate, and amounts above 1000 take the last.
            If _GXDTT_DA <= _arrGXDTT(0) Then
                _muTP = ToDbl(_arrDinhMuc(0)) / 100
            ElseIf _GXDTT_DA > _arrGXDTT(_arrGXDTT.Length - 1) Then
                _muTP = ToDbl(_arrDinhMuc(_arrDinhMuc.Length - 1)) / 100
            Else
                For i As Integer = 0 To _arrGXDTT.Length - 1
                    If _GXDTT_DA = _arrGXDTT(i) Then
                        _muTP = ToDbl(_arrDinhMuc(i)) / 100
                        Exit For
                    ElseIf _GXDTT_DA < _arrGXDTT(i) Then
                        '' hàm nội suy: y = y0 + (x−x0) (y1−y0)/(x1−x0)
                        _muTP = mMath.Round((_arrDinhMuc(i - 1) + (_arrDinhMuc(i) - _arrDinhMuc(i - 1)) / (_arrGXDTT(i) - _arrGXDTT(i - 1)) * (_GXDTT_DA - _arrGXDTT(i - 1))) / 100, 5)
                        Exit For
                    End If
                Next
            End If
        Else
            ' Default method: the total cost before tax itself depends on the rate, so the rate
            ' and the total are recomputed in turn until the total settles. The starting rate is
            ' the first table entry for the project type.
            Dim _strDinhMuc As String = dmHash.Item("Công trình dân dụng")
            If dmHash.ContainsKey(AppMain.MyCT.LoaiCongTrinh) Then
                _strDinhMuc = dmHash.Item(AppMain.MyCT.LoaiCongTrinh)
            End If
            _muTP = ToDbl(Split(_strDinhMuc.Replace(",", "."), ";")(0)) / 100

            _GXDTT = 0
            Dim _list_ChiPhiTrucTiep As New List(Of Double)
            Dim _list_TyLeTLTT As New List(Of Double)

            For Each hm As cHangMuc In AppMain.MyCT.HangMucs
                _GXDTT = _GXDTT + hm.GiaTriXDTruocThue
                _list_ChiPhiTrucTiep.Add(hm.ChiPhiTrucTiep)
                ' Each hạng mục's hsTLTTT rate is read once, with 0.055 as its default, and is
                ' reused in every iteration.
                _list_TyLeTLTT.Add(hm.MauTHKPHM.HeSoValue("hsTLTTT", 0.055, False, ""))
            Next
            Dim _GXDTT_Before As Double = _GXDTT
            ' At most 100 rounds. Each round converts the running total to billions, derives a
            ' rate from it, rebuilds the total from the direct costs, and stops once the total
            ' moves by less than 1.
            For j As Integer = 0 To 99
                _GXDTT = _GXDTT / 1000000000
                ' With a named project type the rate comes from the circular's formula for hsCPC;
                ' otherwise it is interpolated from the built-in tables.
                If Not String.IsNullOrEmpty(AppMain.MyCT.TenLoaiCongTrinh) Then
                    Dim _objDinhMuc = AppMain.MyHMEditor.UTHKPHM1.GridTHKPHM1.MauTHKPHM.ThongTuLoaiCT("hsCPC")
                    _muTP = AppMain.ThongTus.CalculateDinhMuc(_GXDTT, _objDinhMuc) / 100
                Else
                    Dim l_Init_GXDtt As Double
                    Dim u_Init_GXDtt As Double
                    NoiSub_hsCPC_InitCan_GXDtt(_GXDTT, l_Init_GXDtt, u_Init_GXDtt)
                    Dim l_Init_hsCPC As Double
                    Dim u_Init_hsCPC As Double

                    NoiSub_hsCPC_InitCan_hsCPC(_GXDTT, l_Init_hsCPC, u_Init_hsCPC)

                    ' Equal bounds mean the value is outside the interpolated range, so the
                    ' boundary rate is used directly: the upper one, which above 1000 is the
                    ' table's last rate (the lower one is the rate at 1000).
                    If l_Init_GXDtt = u_Init_GXDtt Then
                        _muTP = u_Init_hsCPC
                    Else
                        ' Linear interpolation falling from the lower-bound rate to the
                        ' upper-bound rate. For dân dụng at 50 billion: 0.065 − (0.065 − 0.06) /
                        ' 85 × 35 ≈ 0.06294.
                        _muTP = l_Init_hsCPC - (l_Init_hsCPC - u_Init_hsCPC) / (u_Init_GXDtt - l_Init_GXDtt) * (_GXDTT - l_Init_GXDtt)
                    End If
                End If

                _muTP = Math.Round(_muTP, 5)

                ' The total is rebuilt per hạng mục as direct cost, plus direct cost × rate, plus
                ' (direct cost + that amount) × its hsTLTTT rate.
                _GXDTT = 0
                For k As Integer = 0 To AppMain.MyCT.HangMucs.Count - 1
                    Dim _CPTT = _list_ChiPhiTrucTiep(k)
                    Dim _Thue = _CPTT * _muTP
                    Dim _DuPhong = (_CPTT + _Thue) * _list_TyLeTLTT(k)
                    _GXDTT += _CPTT + _Thue + _DuPhong
                Next

                ' The comparison is made in full currency units, because both totals are rebuilt
                ' from direct costs before being compared.
                If Math.Abs(_GXDTT - _GXDTT_Before) < 1 Then
                    Exit For
                Else
                    _GXDTT_Before = _GXDTT
                End If
            Next
        End If

        For Each cHM As cHangMuc In AppMain.MyCT.HangMucs
            ' Only hạng mục whose stored rate differs are rewritten and pushed to their parent, so
            ' an unchanged project returns False and skips the second analysis pass.
            If cHM.MauTHKPHM.HeSoValue("hsCPC", 0, False, "") <> _muTP Then
                cHM.MauTHKPHM.HeSoValue("hsCPC", 0, True, "Nội suy trên giá trị " & FormatDouble(_GXDTT, 5, False, True) & " là CPXD trước thuế trong tổng mức đầu tư.") = _muTP
                result = True
                cHM.MauTHKPHM.SetHeSosToParentHangMuc()
            End If
        Next

        If result Then
            ' The template held by the open summary grid is updated as well and the grid is
            ' refreshed, so the screen shows the new rate.
            With AppMain.MyHMEditor.UTHKPHM1.GridTHKPHM1
                .MauTHKPHM.HeSoValue("hsCPC", 0, True, "Nội suy trên giá trị " & FormatDouble(_GXDTT, 5, False, True) & " là CPXD trước thuế trong tổng mức đầu tư.") = _muTP
                .RefreshMe()
            End With
        End If
        Return result
    End Function

    ''' <summary>
    ''' Finds the pair of breakpoints around an amount in billions. At or below 15 both bounds are
    ''' 15, and above 1000 both are 1000.0001; equal bounds tell the caller to skip interpolation.
    ''' </summary>
    Private Sub NoiSub_hsCPC_InitCan_GXDtt(ByVal GXDTT As Double, ByRef CanDuoi As Double, ByRef CanTren As Double)
        If GXDTT <= 15.0# Then
            CanDuoi = 15.0#
            CanTren = 15.0#
        ElseIf GXDTT <= 100.0# Then
            CanDuoi = 15.0#
            CanTren = 100.0#
        ElseIf GXDTT <= 500.0# Then
            CanDuoi = 100.0#
            CanTren = 500.0#
        ElseIf GXDTT <= 1000.0# Then
            CanDuoi = 500.0#
            CanTren = 1000.0#
        Else
            CanDuoi = 1000.0001
            CanTren = 1000.0001
        End If
    End Sub

    ''' <summary>
    ''' The rate arrays line up by index with the breakpoints in _arrGXDTT. For a value strictly
    ''' between two breakpoints the lower and upper rates are returned, and on an exact match both
    ''' are the same rate.
    ''' </summary>
    Private Sub NoiSub_hsCPC_InitCan_hsCPC(ByVal GXDTT As Double, ByRef CanDuoi As Double, ByRef CanTren As Double)
        ' The sentinels −999999 and 9999999 give values below 15 and above 1000 an interval to
        ' fall into. For dân dụng, 2000 returns 0.054 and 0.052 as its lower and upper rates.
        Dim _arrGXDTT() As Double = New Double() {-999999.0#, 15.0#, 100.0#, 500.0#, 1000.0#, 9999999.0#}
        Dim _arrDinhMuc() As Double = Nothing
        Select Case AppMain.MyCT.LoaiCongTrinh
            Case BrameNix.mEnums.Dan_Dung
                _arrDinhMuc = New Double() {6.5, 6.5, 6.0, 5.6, 5.4, 5.2, 5.2}
            Case BrameNix.mEnums.Cong_Nghiep
                _arrDinhMuc = New Double() {5.5, 5.5, 5.0, 4.6, 4.4, 4.2, 4.2}
            Case BrameNix.mEnums.Giao_Thong
                _arrDinhMuc = New Double() {5.5, 5.5, 5.0, 4.6, 4.4, 4.2, 4.2}
            Case BrameNix.mEnums.NongNghiep_PTNongThon, BrameNix.mEnums.Thuy_Loi
                _arrDinhMuc = New Double() {5.5, 5.5, 5.0, 4.6, 4.4, 4.2, 4.2}
            Case BrameNix.mEnums.HaTangKyThuat
                _arrDinhMuc = New Double() {5.0, 5.0, 5.0, 4.1, 3.9, 3.7, 3.7}
        End Select

        ' The loop stops one short of the end because each step also reads the next breakpoint.
        For i As Integer = 0 To _arrGXDTT.Length - 2
            If _arrGXDTT(i) = GXDTT Then
                CanDuoi = _arrDinhMuc(i) / 100.0#
                CanTren = _arrDinhMuc(i) / 100.0#
                Exit For
            ElseIf _arrGXDTT(i) < GXDTT AndAlso GXDTT < _arrGXDTT(i + 1) Then
                CanDuoi = _arrDinhMuc(i) / 100.0#
                CanTren = _arrDinhMuc(i + 1) / 100.0#
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Links material prices from an Excel file picked by the user, then offers to open that file.
    ''' </summary>
    Private Sub mnu_LinkGiaVTFronTHVT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_LinkGiaVTFronTHVT.Click
        Try
            Dim _dlg = New OpenFileDialog
            _dlg.Filter = "*.xls;*.xlsx|*.xls;*.xlsx"
            If _dlg.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Exit Sub
            Cursor = Cursors.WaitCursor
            ' The wait cursor is set only after a file is picked; Finally restores the default
            ' cursor whether the link succeeds, returns False or throws.
            If xlsTools.mLinkGiaVTFromTHVT.LinkGiaVTFromTHVT(_dlg.FileName) Then
                If MsgBox("Đã link xong. Bạn có muốn mở file excel ngay bây giờ hay không?", MsgBoxStyle.YesNo Or MsgBoxStyle.Information) = MsgBoxResult.Yes Then
                    ' Process.Start with a file path opens the workbook in the program associated
                    ' with its extension.
                    System.Diagnostics.Process.Start(_dlg.FileName)
                End If
            End If
        Catch ex As Exception
            mEEr.Report(ex, "mnu_LinkGiaVTFronTHVT_Click")
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub mnu_ChiPhiChuyenQuanChuyenMay_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_ChiPhiChuyenQuanChuyenMay.Click
        ' The shared frmExcelAdditions form picks its content from ExcelAdditionsKey and is shown
        ' modally.
        Dim frm As New frmExcelAdditions With {.ExcelAdditionsKey = "ChiPhiChuyenQuanChuyenMay", .Text = "Chi phí chuyển quân, chuyển máy"}
        frm.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' Ticking the box on a hạng mục with no district wage area switches manual labour and machine
    ''' pricing to computed pricing and leads the user to where the area must be chosen; errors are
    ''' swallowed.
    ''' </summary>
    Private Sub chk_TinhTheoTT012015_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chk_TinhTheoTT012015.MouseClick
        Try
            If chk_TinhTheoTT012015.Checked Then
                With AppMain.CurentHM
                    If .MucLuongDauVao_QuanHuyen = "" Then
                        ' Labour pricing is switched only from manual entry, so any other method
                        ' the user already chose stays as it is.
                        If .NC_CachTinhGiaNC = BrameNix.mEnums.CachTinhGiaNCEnum.NhapTay Then
                            .NC_CachTinhGiaNC = BrameNix.mEnums.CachTinhGiaNCEnum.TinhTrucTiep
                            With AppMain.MyHMEditor
                                ' Opens tab 2 of the content, then tab 2 of the labour editor,
                                ' selects the range built from row 4 and mMath.ABCHexU("Q"), and
                                ' opens the district list so the area can be chosen right away.
                                .TabControl_Content.SelectedIndex = 2
                                With .UNhanCong1
                                    .Tab_Main.SelectedIndex = 2
                                    .GridTinhGiaNC1.RangeSelected = New MiraLio.WelroVan.Range(4, mMath.ABCHexU("Q"), 0, 0)
                                    .GridTinhGiaNC1.Draw()
                                    MsgBox("Bạn vui lòng chọn vùng tính đơn giá.", MsgBoxStyle.Information)
                                    .GridTinhGiaNC1.cb_ChonVung_QuanHuyen.DroppedDown = True
                                End With
                            End With
                        End If

                        ' Machine pricing is switched from manual entry to calculation from the
                        ' original price on the same condition, without any navigation.
                        If .May_CachTinhGiaMay = BrameNix.mEnums.CachTinhGiaMayEnum.NhapTay Then
                            .May_CachTinhGiaMay = BrameNix.mEnums.CachTinhGiaMayEnum.TinhTrucTiepTuNguyenGia
                        End If
                    End If
                End With
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub chk_TinhTheoTT012015_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_TinhTheoTT012015.CheckedChanged
    End Sub

    Private Sub chk_TinhTheoTT012015_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles chk_TinhTheoTT012015.Paint
    End Sub

    Private Sub MenuStrip1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MenuStrip1.Paint
    End Sub

    ''' <summary>
    ''' Each side stops one pixel short of the corners, so the outline is drawn with its corner
    ''' pixels left blank.
    ''' </summary>
    Private Sub DrawTT012015Borders(ByRef gr As System.Drawing.Graphics, ByVal rec As Rectangle, ByVal col As Color)
        Dim pen As New Pen(col)
        gr.DrawLine(pen, rec.Left + 1, rec.Top, rec.Right - 1, rec.Top)
        gr.DrawLine(pen, rec.Left + 1, rec.Bottom, rec.Right - 1, rec.Bottom)
        gr.DrawLine(pen, rec.Left, rec.Top + 1, rec.Left, rec.Bottom - 1)
        gr.DrawLine(pen, rec.Right, rec.Top + 1, rec.Right, rec.Bottom - 1)
    End Sub

    Private Sub mnu_GiuLaiGiaNCGocKhiChuyenNhomNC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_GiuLaiGiaNCGocKhiChuyenNhomNC.Click
        ' Unlike the other options, the Boolean itself is stored, not its text form.
        AppMain.MyCT.Infos.item("GiuLaiGiaNCGocKhiChuyenNhomNC") = mnu_GiuLaiGiaNCGocKhiChuyenNhomNC.Checked
    End Sub

    Private Sub mnu_TroGiup_DropDownOpening(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_TroGiup.DropDownOpening
        ' The 30-day trial item is shown only in Free mode, and registration is hidden only in
        ' Local mode; both are re-evaluated each time the Help menu opens.
        mnu_DKDungThu30Ngay.Visible = FenveVia.aPublic.IOMode = FenveVia.aPublic.IOModeEnum.Free
        mnu_RegisterProduct.Visible = FenveVia.aPublic.IOMode <> FenveVia.aPublic.IOModeEnum.Local
    End Sub

End Class
