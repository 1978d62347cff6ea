' Each time the menu opens, it is rebuilt with one item for every other entry of
' AppMain.MyCT.HangMucs, each tagged with its index.
Imports MiraLio
Imports MiraLio.Interfaces
Imports BrameNix
Imports BrameNix.Database
Imports RenreDex.Zendaria
Imports RenreDex.Zendaria.EtaData
Imports BrameNix.byRef
Imports SpreadsheetGear
Imports RenreDex.CuocOto.Tabs

Namespace CuocOto
Partial Public Class cCuocOto_QuangBinh
    Inherits cCuocOtoSheet
    Implements iSoltaVex

    Private Sub mnu_CopyCuoctuHM_DropDownOpening(sender As Object, e As EventArgs) Handles mnu_CopyCuoctuHM.DropDownOpening
        Try
            ' Clearing first stops repeated openings from stacking duplicate items.
            mnu_CopyCuoctuHM.DropDownItems.Clear()
            With AppMain.MyCT
                For i = 0 To .HangMucs.Count - 1
                    ' The entry at AppMain.HMIndex is skipped, so the current entry is never
                    ' listed.
                    If i <> AppMain.HMIndex Then
                        ' Tag keeps the integer index, so entries can be told apart even when two
                        ' TenHM values match.
                        mnu_CopyCuoctuHM.DropDownItems.Add(.HangMucs(i).TenHM).Tag = i
                    End If
                Next
            End With
        Catch ex As Exception
            ' Failures are reported, not rethrown, so the menu still opens with any items added so
            ' far.
            mEEr.Report(ex, "GridCuocOto.mnu_CopyCuoctuHM_DropDownOpening", "", Nothing)
        End Try
    End Sub


End Class
End Namespace
