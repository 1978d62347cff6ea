Namespace CuocTC
    Partial Public Class cCuocTC442
        ''' <summary>
        ''' Brings rate tables (.CVC, the road tables this sheet reads from PathData\CuocVC) in through the road
        ''' sheets' dialog and refreshes the list when one came in.
        ''' </summary>
        Private Sub cmd_TaiBangCuoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_TaiBangCuoc.Click
            Try
                Dim frm As New CuocOto.frm_DownloadCVC
                frm.ShowDialog()
                If frm.HasChanged Then RefreshDanhMucBangCuoc()
            Catch ex As Exception
                mEEr.Report(ex, "cCuocTC442.cmd_TaiBangCuoc_Click")
            End Try
        End Sub

        ''' <summary>The item keeps this sheet's data and prices as its manual-transport freight (GridData_CuocTC, VL_CuocTC).</summary>
        Friend Overrides Function LayLaiGridDataHM() As StringHash
            Return AppMain.CurentHM.GridData_CuocTC(True)
        End Function

        Friend Overrides Function GiaCuocHM() As Hashtable
            Return AppMain.CurentHM.VL_CuocTC
        End Function

        ''' <summary>Raises the sheet's RangeSelectionChanged for the shared grid cCuocOtoSheet.</summary>
        Friend Overrides Sub RaiseRangeSelectionChanged(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal Range As MiraLio.WelroVan.Range)
            RaiseEvent RangeSelectionChanged(RangeDescription, DR, Range)
        End Sub
    End Class
End Namespace
