' Written for the build (the first commit names ToolBar.mToolBar and declares it nowhere): what the sheets and
' Form1 call to keep the commands in step with the open project, in its plainest working form.
Imports System.Windows.Forms

Namespace ToolBar
    Friend Module mToolBar

        ''' <summary>
        ''' Lists the last ten projects opened (MySettings "RecentProject1".."RecentProject10") under File > Recent
        ''' projects; a click opens that one.
        ''' </summary>
        Friend Sub RecentProjects_Init()
            With Form1
                Dim mnus() As ToolStripMenuItem = {.mnu_Recent1, .mnu_Recent2, .mnu_Recent3, .mnu_Recent4, .mnu_Recent5, .mnu_Recent6, .mnu_Recent7, .mnu_Recent8, .mnu_Recent9, .mnu_Recent10}
                For i As Integer = 0 To mnus.Length - 1
                    Dim f As String = MySettings.Item("RecentProject" & (i + 1), "")
                    mnus(i).Text = f
                    mnus(i).Visible = f <> ""
                    RemoveHandler mnus(i).Click, AddressOf mnu_Recent_Click
                    AddHandler mnus(i).Click, AddressOf mnu_Recent_Click
                Next
            End With
        End Sub

        Private Sub mnu_Recent_Click(ByVal sender As Object, ByVal e As EventArgs)
            Zendaria.ImportData.ImportData.Import(CType(sender, ToolStripMenuItem).Text, Zendaria.ImportData.ImportData.FileFilterEnum.DuToan_All)
        End Sub

        ''' <summary>Puts FileName first in the recent projects (once), keeping ten.</summary>
        Friend Sub RecentProjects_Add(ByVal FileName As String)
            Dim Files As New List(Of String) From {FileName}
            For i As Integer = 1 To 10
                Dim f As String = MySettings.Item("RecentProject" & i, "")
                If f <> "" AndAlso f.ToLower <> FileName.ToLower Then Files.Add(f)
            Next
            For i As Integer = 1 To 10
                MySettings.Item("RecentProject" & i) = If(i <= Files.Count, Files(i - 1), "")
            Next
            RecentProjects_Init()
        End Sub

        ''' <summary>Undo and redo are offered only while the quantities sheet has something to undo or redo.</summary>
        Friend Sub ResetUndoRedoEnable()
            With Form1
                Dim G = .UMainContents1.UHMEditor1.UTienLuong1.GridTL1
                .mnu_Undo.Enabled = G.UnRedo.CanUndo
                .mnu_Redo.Enabled = G.UnRedo.CanRedo
            End With
        End Sub

        Friend Sub EnableSaveButton(ByVal Enable As Boolean)
            Form1.mnu_Save.Enabled = Enable
        End Sub

        ''' <summary>
        ''' "Đổi PC vữa...": converts the mortar of the selected works (or of every work) of the quantities sheet
        ''' to the grade chosen in frmChuyenDoiPC, recalculates the sheet and keeps the step for undo.
        ''' </summary>
        Friend Sub GridTL_mnu_ChuyenDoiPC_Click()
            Try
                Dim G As GridTLQT = AppMain.MyHMEditor.UTienLuong1.GridTL1
                If G Is Nothing OrElse G.TLData Is Nothing OrElse G.RangeSelected Is Nothing Then Exit Sub
                Using frm As New frmChuyenDoiPC
                If frm.ShowDialog() <> DialogResult.OK Then Exit Sub
                Dim rg As MiraLio.WelroVan.Range = G.RangeSelected
                If frm.DoiPCVuaAllCV Then rg = New MiraLio.WelroVan.Range(5, 0, G.TLData.LastRowIndex - 4, 1)
                Dim U As New MiraLio.EtaUnReDo.cEtaUnReDoItem("", "DataTable", "", "", MiraLio.EtaDataTable.mDataTable.Clone(G.TLData.Data, "GridTLQT"), Nothing, Nothing)
                If G.TLData.ChuyenDoiPC_CongTac(rg, frm.ToPC) Then
                    G.TLData.CalcSheet(-1)
                    G.UnRedo.Store(U, MiraLio.EtaDataTable.mDataTable.Clone(G.TLData.Data, "GridTLQT"))
                    AppMain.DA.Changed = True
                    G.Draw()
                End If
                End Using
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "mToolBar.GridTL_mnu_ChuyenDoiPC_Click", "", Nothing)
            End Try
        End Sub
    End Module
End Namespace
