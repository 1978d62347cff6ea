Imports MiraLio
Imports MiraLio.Win32
Imports BrameNix
Imports FenveVia.Compression
Imports MiraLio.EtaData
Imports RenreDex.EtaMDB
Imports RenreDex.NhanCong.LuongCB
Imports BrameNix.TinhGiaNC
Imports MiraLio.Interfaces

Namespace CuocOto
    Partial Public Class cCuocOto_KhanhHoa
        Inherits cCuocOtoSheet
        Implements iSoltaVex


#Region " Khai bao bien noi bo"

#End Region

#Region "Events of Spread Control"


#End Region

#Region " Events of controls "


#End Region


#Region "Xu ly du lieu (Data Calculations)"







#End Region

        ''' <summary>
        ''' Opens the download dialog modally, so the check below runs only after the user closes
        ''' it.
        ''' </summary>
        Private Sub cmd_TaiBangCuoc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_TaiBangCuoc.Click
            Try
                Dim vF As New frm_DownloadCVC
                vF.ShowDialog()
                ' The tariff list is reloaded only when the download dialog reports a change.
                If vF.HasChanged Then
                    Call RefreshDanhMucBangCuoc()
                End If


            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Copies per-material data from another work item's stored grid into the matching rows of
        ''' this grid. It gathers the distinct material keys of this grid, rebuilds the other item's
        ''' table from its compressed text, and for each key that finds rows on both sides passes
        ''' the two row sets to GanCungDuong.
        ''' </summary>
        Private Sub mnu_CopyCuoctuHM_DropDownItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mnu_CopyCuoctuHM.DropDownItemClicked
            Try
                Dim vNum As Integer = 0

                ' -1 is the fallback given to ToInt, so an item whose tag does not convert is
                ' turned away by the check below.
                Dim vHMIndex As Integer = ToInt(e.ClickedItem.Tag, -1)
                ' Copying from the current work item itself, or a click on an item without an
                ' index tag, does nothing.
                If vHMIndex < 0 OrElse vHMIndex = AppMain.HMIndex Then Exit Sub

                ' Used as a set, with keys only and empty values, so a material listed on several
                ' rows is copied once.
                Dim vList As New System.Collections.Hashtable
                Dim vVatTuKey As String
                ' Only numbered material rows are matched. A route is copied per material key.
                Dim vRows() As System.Data.DataRow = Me._Data.Select("((Nhom='VT')OR(Nhom='VL'))AND(STT<>'')", "RowIndex")
                If Not vRows Is Nothing AndAlso vRows.Length > 0 Then
                    Dim vDr As System.Data.DataRow
                    For i As Integer = 0 To vRows.Length - 1
                        vDr = vRows(i)
                        ' The key joins code, name and unit with sp_iDataRow after trimming each,
                        ' upper-casing the code and lower-casing the unit. For example, " ab1 ",
                        ' "Cat", "M3" gives "AB1", "Cat", "m3".
                        vVatTuKey = ToStr(vDr("MSVT"), "").Trim.ToUpper & sp_iDataRow & _
                                ToStr(vDr("TenVT"), "").Trim & sp_iDataRow & _
                                ToStr(vDr("DVTinh"), "").Trim.ToLower
                        If Not vVatTuKey Is Nothing Then
                            If Not vList.ContainsKey(vVatTuKey) Then
                                vList.Add(vVatTuKey, "")
                            End If
                        End If
                        vDr = Nothing
                    Next
                End If

                If vList.Count > 0 Then
                    ' The saved grid keeps its table as a compressed string under the "Data"
                    ' entry; without that entry nothing is copied.
                    Dim vGridData As StringHash = AppMain.MyCT.HangMucs(vHMIndex).GridData_CuocOto(False)
                    If Not vGridData Is Nothing AndAlso vGridData.ContainsKey("Data") Then
                        ' An empty decompressed string means there is no table to copy from, so
                        ' the whole copy is skipped.
                        Dim s As String = CompressFuns.DeCompressString(vGridData.Item("Data", "", True), "")
                        If s <> "" Then
                            Dim vtbCuoc As System.Data.DataTable = MDBFunctions.Str2DataTable(s)
                            If Not vtbCuoc Is Nothing Then
                                Dim vTen() As String
                                Dim vSourceRows() As System.Data.DataRow
                                For Each vVatTuKey In vList.Keys
                                    ' The key splits back into exactly three parts only when no
                                    ' part contains the separator itself; other keys are passed
                                    ' over.
                                    vTen = Split(vVatTuKey, sp_iDataRow)
                                    If vTen.Length = 3 Then
                                        For k As Integer = 0 To 2
                                            ' Quotes are doubled so the parts can be used as
                                            ' string literals in the DataTable filter.
                                            vTen(k) = vTen(k).Replace("'", "''")
                                        Next
                                        ' The lookup uses the trimmed values, so a stored value
                                        ' with surrounding spaces is not found. DataTable string
                                        ' comparisons ignore case unless the table's CaseSensitive
                                        ' is set.
                                        vSourceRows = vtbCuoc.Select("(MSVT='" & vTen(0) & "')AND(TenVT='" & vTen(1) & "')AND(DVTinh='" & vTen(2) & "')", "RowIndex")
                                        If Not vSourceRows Is Nothing AndAlso vSourceRows.Length > 0 Then
                                            ' The same filter runs on this grid, so every local
                                            ' row of the material is a target, not just the first
                                            ' one.
                                            vRows = Me._Data.Select("(MSVT='" & vTen(0) & "')AND(TenVT='" & vTen(1) & "')AND(DVTinh='" & vTen(2) & "')", "RowIndex")
                                            If Not vRows Is Nothing AndAlso vRows.Length > 0 Then
                                                ' Both arrays are sorted by RowIndex, so the source
                                                ' and target rows reach GanCungDuong in grid order.
                                                Me.GanCungDuong(vSourceRows, vRows)
                                                ' Counts materials copied, not rows; any nonzero
                                                ' count triggers the recalculation below.
                                                vNum += 1
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If

                ' Recalculate and redraw only when at least one material's route was copied.
                If vNum > 0 Then
                    CalcAll()
                    Call Draw(Nothing)
                End If
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocOto.mnu_CopyCuoctuHM_DropDownItemClicked")
            End Try
        End Sub

        Private Sub mnu_CopyCuoctuHM_DropDownOpening(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnu_CopyCuoctuHM.DropDownOpening
            Try
                ' The list is rebuilt each time it opens so it reflects the current work items.
                ' Each tag holds the item's index.
                mnu_CopyCuoctuHM.DropDownItems.Clear()
                With AppMain.MyCT
                    For i As Integer = 0 To .HangMucs.Count - 1
                        If i <> AppMain.HMIndex Then
                            ' Add returns the new menu item, so its index can be stored on it in
                            ' the same statement. The current item is left out, which keeps it
                            ' from being offered as a source.
                            mnu_CopyCuoctuHM.DropDownItems.Add(.HangMucs(i).TenHM).Tag = i
                        End If
                    Next
                End With
                Exit Sub
            Catch ex As Exception
                mEEr.Report(ex, "GridCuocOto.mnu_CopyCuoctuHM_DropDownOpening")
            End Try
        End Sub

    End Class



End Namespace
