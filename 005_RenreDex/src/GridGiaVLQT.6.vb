' Adds search, price loading, per-cell comments and saved column widths to the grid user control.
' Most of these work on the rows of _Data in RowIndex order, and rows with RowIndex below 4 are
' left out of every bulk update. GiaGoc updates write into the table and then call Update2TLData
' and Draw. GiaTB updates from a price file or from the list form's events also refresh each
' touched row, push the table into AppMain.MyGD, and call UpdateData and RefreshMe. Comments live
' in AppMain.MyGD, keyed by MSVT, TenVT and DVTinh joined with sp_iDataRow plus a column index.
' Column widths are stored as text in the MyGD properties.
Imports BrameNix.Converts
Imports BrameNix.ConstDefinition
Imports BrameNix.mEInOut
Imports BrameNix.mENet
Imports BrameNix.mEEr
Imports BrameNix.mEFun
Imports BrameNix.mEnums
Imports MiraLio.WelroVan
Imports RenreDex.Zendaria.EtaData

Partial Public Class GridGiaVLQT

    Inherits UserControl

    ''' <summary>
    ''' Signature for handlers that run before the range selection changes; it carries no arguments.
    ''' </summary>
    Public Delegate Sub BeforeRangeSelectionChangedEventHandler()
    ''' <summary>
    ''' Signature for handlers that receive a text description of the new selection, its DataRow and
    ''' the selected Range.
    ''' </summary>
    Public Delegate Sub RangeSelectionChangedEventHandler(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal RangeSeleted As MiraLio.WelroVan.Range)

    ''' <summary>
    ''' Searches the rows for the keyword, moves the selection to the match and scrolls to it. It
    ''' returns True whenever the keyword is non-empty and no exception occurs, even if nothing
    ''' matched.
    ''' </summary>
    Private Function _Find(ByVal keyword As String, Optional ByVal FindDown As Boolean = True) As Boolean
        Try
            ' An empty keyword skips the search entirely and the function returns False.
            If Not keyword = "" Then
                Dim start_row As Integer = 0
                If Not RangeSelected Is Nothing Then
                    start_row = RangeSelected.RowIndex
                End If

                ' The search starts one row past the current row in either direction, so repeated
                ' calls step to the next match instead of finding the same row again.
                If FindDown Then
                    start_row += 1
                Else
                    start_row -= 1
                End If

                ' An empty filter returns every row, sorted by RowIndex, so the loop visits
                ' matches from top to bottom.
                Dim drs As DataRow() = _Data.Select("", "RowIndex")
                Dim FoundRow_GT As Integer = -1
                Dim Found_RowIndex As Integer, FirstFoundRow_BE As Integer = -1
                For Each r As DataRow In drs
                    ' The match is case-insensitive and substring-based over MSVT, TenVT and
                    ' DVTinh joined by sp_iDataRow, so a keyword can also span the joins between
                    ' fields.
                    If (ToStr(r.Item("MSVT"), "") & sp_iDataRow & ToStr(r.Item("TenVT"), "") & sp_iDataRow & ToStr(r.Item("DVTinh"), "")).ToUpper.Contains(keyword.ToUpper) Then
                        Found_RowIndex = r.Item("RowIndex")
                        ' Downward search stops at the first match at or after start_row. Example:
                        ' current row 10, matches at 3, 8 and 15: start_row is 11 and 15 is
                        ' chosen.
                        If FindDown Then
                            If Found_RowIndex >= start_row Then
                                FoundRow_GT = Found_RowIndex
                                Exit For
                            Else
                                If FirstFoundRow_BE = -1 Then
                                    FirstFoundRow_BE = Found_RowIndex
                                End If
                            End If
                        Else
                            ' Upward search does not exit the loop, so the last match at or before
                            ' start_row wins. Example: current row 10, matches at 3, 8 and 15:
                            ' start_row is 9 and 8 is chosen.
                            If Found_RowIndex <= start_row Then
                                FoundRow_GT = Found_RowIndex
                            Else
                                If FirstFoundRow_BE = -1 Then
                                    FirstFoundRow_BE = Found_RowIndex
                                End If
                            End If
                        End If
                    End If
                Next

                ' With no match on the searched side, the first match on the other side is used
                ' instead, which wraps the search around. Example: downward from row 10 with
                ' matches only at 3 and 8 selects 3.
                If FoundRow_GT < 0 Then FoundRow_GT = FirstFoundRow_BE
                If FoundRow_GT >= 0 Then
                    RangeSelected.RowIndex = FoundRow_GT
                    ' Scrolls so the found row sits about four rows below the top, but only when
                    ' found minus 4 lies between 0 and the scrollbar maximum. Example: a found row
                    ' of 15 sets Value to 11, while rows 0 to 3 leave the scroll position
                    ' unchanged.
                    If FoundRow_GT - 4 >= 0 AndAlso FoundRow_GT - 4 <= VScrollBar1.Maximum Then
                        VScrollBar1.Value = FoundRow_GT - 4
                    End If
                End If
                drs = Nothing
                Return True
            End If
        Catch ex As Exception
            Report(ex, "GridGiaVL._Find")
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Lets the user pick a .dge file and copies GiaGoc from its entries into rows whose MSVT
    ''' matches.
    ''' </summary>
    Private Sub mnu_LoadGiaFromDGE_Click(sender As Object, e As EventArgs) Handles mnu_LoadGiaFromDGE.Click
        Try
            Dim num_updated As Integer = 0
            Dim ofdge As New OpenFileDialog
            ofdge.Filter = "File đơn giá Eta (*.dge)|*.dge"
            If ofdge.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Dim dge As New cDonGia
                If dge.Load(ofdge.FileName, TinhTP_FolderName) Then
                    ' Only rows with RowIndex of at least 4 and a non-empty MSVT are candidates.
                    Dim r_s As DataRow() = _Data.Select("(RowIndex>=4)AND(MSVT<>'')")
                    If Not r_s Is Nothing Then
                        If r_s.Length > 0 Then
                            Dim MSVT As String
                            For i As Integer = 0 To r_s.Length - 1
                                ' MSVT is trimmed and upper-cased before the lookup, so stray
                                ' spaces or case in the grid do not block a match.
                                MSVT = ToStr(r_s(i).Item("MSVT"), "").Trim.ToUpper

                                If MSVT <> "" Then
                                    Dim VatTu = dge.GetVatTu(MSVT)
                                    If Not VatTu Is Nothing Then
                                        ' A zero or negative GiaGoc in the file never overwrites
                                        ' the grid's existing value.
                                        If VatTu.GiaGoc > 0 Then
                                            r_s(i).Item("GiaGoc") = VatTu.GiaGoc

                                            num_updated += 1
                                        End If
                                    End If
                                End If
                            Next
                        End If
                        r_s = Nothing
                    End If
                End If
                dge = Nothing
            End If
            ofdge = Nothing

            ' Redraw and the count message happen only when at least one row changed, so a file
            ' with no usable prices ends silently.
            If num_updated > 0 Then
                Update2TLData()
                Draw()
                MsgBox(num_updated & " vật liệu đã được cập nhật giá gốc.", MsgBoxStyle.Information)
            End If
        Catch ex As Exception
            Report(ex, "GridGiaVL.mnu_LoadGiaFromDGE_Click")
        End Try
    End Sub

    ''' <summary>
    ''' After a Yes confirmation, refills GiaGoc from DGCollect with the same row filter and
    ''' positive-price rule as the file load, but shows no count message.
    ''' </summary>
    Private Sub mnu_TraLaiGiaGoc_Click(sender As Object, e As EventArgs) Handles mnu_TraLaiGiaGoc.Click
        Try
            If MsgBox("Bạn có chắc chắn muốn tra lại giá gốc hay không?", MsgBoxStyle.YesNo Or MsgBoxStyle.Information) = MsgBoxResult.Yes Then
                Dim r_s As DataRow() = _Data.Select("(RowIndex>=4)AND(MSVT<>'')")
                If Not r_s Is Nothing Then
                    If r_s.Length > 0 Then
                        Dim MSVT As String, GiaGoc As Double
                        Dim num_updated As Integer = 0
                        For i As Integer = 0 To r_s.Length - 1
                            MSVT = ToStr(r_s(i).Item("MSVT"), "").Trim.ToUpper

                            If MSVT <> "" Then
                                Dim VatTu = DGCollect.GetVT(MSVT)
                                If Not VatTu Is Nothing Then
                                    GiaGoc = ToDbl(VatTu.GiaGoc, 0)
                                    If GiaGoc > 0 Then
                                        r_s(i).Item("GiaGoc") = GiaGoc
                                        num_updated += 1
                                    End If
                                End If
                            End If
                        Next

                        If num_updated > 0 Then
                            Update2TLData()
                            Draw()
                        End If
                    End If
                    r_s = Nothing
                End If
            End If
        Catch ex As Exception
            Report(ex, "mnu_TraLaiGiaGoc_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Edits the comment for the selected cell; holding Ctrl instead copies every row's comment for
    ''' the current column into MoreInfo.
    ''' </summary>
    Private Sub mnu_Comment_Click(sender As Object, e As EventArgs) Handles mnu_Comment.Click
        Try
            If RangeSelected Is Nothing Then
                Exit Sub
            End If

            If My.Computer.Keyboard.CtrlKeyDown Then
                AllComment2MoreInfo(RangeSelected.ColumnIndex)
                Exit Sub
            End If

            Dim r As DataRow = DataRow(RangeSelected.RowIndex)
            If r Is Nothing Then
                Exit Sub
            End If

            ' This key must be built exactly as in AllComment2MoreInfo and the suggestion handler,
            ' or the same comment will not be found.
            Dim VT As String = r.Item("MSVT") & sp_iDataRow & r.Item("TenVT") & sp_iDataRow & r.Item("DVTinh")
            Dim MyGD As cGiaiDoan = AppMain.MyGD

            Dim Comment As String = MyGD.VTComment(VT, RangeSelected.ColumnIndex)

            Dim f As New frmComment
            f.TextBox1.Text = Comment
            ' Any result other than OK leaves the stored comment unchanged and skips the redraw.
            If f.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then
                f = Nothing
                Exit Sub
            End If

            Comment = f.TextBox1.Text
            f = Nothing

            MyGD.VTComment(VT, RangeSelected.ColumnIndex) = Comment
            MyGD = Nothing
            Draw()
        Catch ex As Exception
            Report(ex, "mnu_Comment_Click")
        End Try
    End Sub
    ''' <summary>
    ''' Reads prices from a file and applies them to the GiaTB column. A missing file does nothing,
    ''' and so does a DaChuyen value of True after reading.
    ''' </summary>
    Private Sub ApDungGiaTB(ByVal file As String)
        If IO.File.Exists(file) Then
            Dim KeyColumnName As String = ""
            Dim DaChuyen As Boolean = False
            Dim GiaTBs As Hashtable = GiaTBIO.mGiaTBIO.OpenFromFile(file, KeyColumnName, DaChuyen)
            If Not DaChuyen Then
                FillAndUpdateGiaTris(GiaTBs, KeyColumnName, "GiaTB")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fills a price column from a Hashtable keyed by the values of KeyColumnName. It returns False
    ''' when FillGiaTris reports no changed rows or when an exception occurs.
    ''' </summary>
    Private Function FillAndUpdateGiaTris(ByVal GiaTBs As Hashtable, ByVal KeyColumnName As String, col_GiaTB As String) As Boolean
        Try
            ' FillGiaTris returns the changed rows' RowIndex values as comma-separated text, and
            ' the rest of this function acts only on those rows.
            Dim sRowIndexes As String = GiaTBIO.mGiaTBIO.FillGiaTris(_Data, GiaTBs, KeyColumnName, col_GiaTB)
            If sRowIndexes = "" Then
                Return False
            End If

            Dim Rows() As String = Split(sRowIndexes, ",")
            ' The calculation mode is read once and reused for every row refresh.
            Dim CachTinhGiaVL As CachTinhGiaVLEnum = AppMain.MyGD.VL_CachTinhGiaVL

            Dim rIndex As Integer
            For i As Integer = 0 To Rows.Length - 1
                rIndex = ToInt(Rows(i), -1)
                ' Text that does not parse becomes -1 and is skipped, as is 0. Example: "5,7,x"
                ' refreshes rows 5 and 7 only.
                If rIndex > 0 Then
                    RefreshRow(rIndex, CachTinhGiaVL)
                End If
            Next

            ' The table is pushed into MyGD only after every changed row has been refreshed, so
            ' MyGD receives the refreshed values.
            AppMain.MyGD.UpdateGiaTBsFromDataTable(_Data, "MSVT", "TenVT", "DVTinh", "GiaGoc", "GiaTB")

            UpdateData()

            RefreshMe()

            Return True
        Catch ex As Exception
            Report(ex, "FillAndUpdateGiaTris")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Saves ColWidths into the MyGD properties as ";"-separated text and marks AppMain.DA as
    ''' changed. A missing or empty array saves nothing.
    ''' </summary>
    Friend Function ColWidths_Save() As Boolean
        If ColWidths Is Nothing Then Return False
        If ColWidths.Length = 0 Then Return False

        AppMain.MyGD.getProperties().Item("GridGiaVL.ColWidths", "", True) = ArrayInt2Str(ColWidths, ";")
        AppMain.DA.Changed = True
    End Function

    ''' <summary>
    ''' Restores ColWidths from the MyGD properties, but only when the stored text has a ";", at
    ''' least four entries, and at least one width above 10.
    ''' </summary>
    Friend Function ColWidths_FromMyHM() As Boolean
        If Not AppMain.MyGD Is Nothing AndAlso Not AppMain.MyGD.getProperties() Is Nothing Then
            If AppMain.MyGD.getProperties().ContainsKey("GridGiaVL.ColWidths") Then
                Dim w_s As String = AppMain.MyGD.getProperties().Item("GridGiaVL.ColWidths", "", True)
                If w_s.Contains(";") Then
                    Dim ws() As Integer = Str2IntArray(w_s, ";")
                    If ws.Length >= 4 Then
                        Dim Valid As Boolean = False
                        For i As Integer = 0 To ws.Length - 1
                            ' A single width above 10 makes the whole set acceptable. Example:
                            ' "20;5;5;5" is restored, while "5;5;5;5" is rejected and returns
                            ' False.
                            If ws(i) > 10 Then
                                Valid = True
                                Exit For
                            End If
                        Next

                        If Valid Then
                            ' A clone is stored, so the array from the parser is not shared with
                            ' ColWidths.
                            ColWidths = ws.Clone
                            w_s = Nothing
                            GoTo Valid1
                        End If
                    End If
                End If
            End If
        End If
        Return False

' Reached only through the GoTo after a valid restore; it flags the display and AppMain.DA as
' changed.
Valid1:
        ChangedDisp = True
        AppMain.DA.Changed = True
    End Function


    ''' <summary>
    ''' Holds the mouse position from the last MouseDown on the resize panel.
    ''' </summary>
    Dim ResizeGTBX_MDP As Point
    Private Sub pn_ResizeGTBX_MouseDown(sender As Object, e As MouseEventArgs)
        ResizeGTBX_MDP = e.Location
    End Sub
    Private Sub pn_ResizeGTBX_MouseMove(sender As Object, e As MouseEventArgs)

    End Sub
    Private Sub pn_ResizeGTBX_MouseUp(sender As Object, e As MouseEventArgs)

    End Sub
    ''' <summary>
    ''' Each entry begins with an MSVT followed by sp_iDataRow, and its fourth sp_iDataRow field
    ''' holds a price.
    ''' </summary>
    Private SView_Lst As List(Of String)
    ''' <summary>
    ''' Rebuilt on every Fill_SView_Lst call; it lists each MSVT that matched more than one
    ''' SView_Lst entry.
    ''' </summary>
    Private DuplicateMSVTs As List(Of String)
    ''' <summary>
    ''' Copies the price from the first SView_Lst entry matching each row's MSVT into GiaTB, records
    ''' MSVTs that have several entries, and then refreshes like FillAndUpdateGiaTris.
    ''' </summary>
    Private Sub Fill_SView_Lst()
        DuplicateMSVTs = New List(Of String)

        Dim drs As DataRow() = _Data.Select("RowIndex>=4", "RowIndex")
        If Not drs Is Nothing Then
            Dim MSVT As String
            Dim lst As List(Of String), Values() As String
            Dim Num_ApGiaTB As Integer = 0
            Dim RowIndexes As New List(Of Integer)
            For i As Integer = 0 To drs.Length - 1
                MSVT = ToStr(drs(i).Item("MSVT"), "").Trim.ToUpper
                If MSVT <> "" Then
                    lst = GetItemByMSVT(SView_Lst, MSVT)
                    If lst.Count >= 1 Then
                        Values = Split(lst(0), sp_iDataRow)
                        ' An entry needs at least four fields, and the price in the fourth must
                        ' parse above 0, or the row is left as it is.
                        If Values.Length >= 4 Then
                            If ToDbl(Values(3), 0) > 0 Then
                                drs(i).Item("GiaTB") = ToDbl(Values(3), 0)
                                Num_ApGiaTB += 1
                                RowIndexes.Add(drs(i).Item("RowIndex"))
                            End If
                        End If
                    End If

                    ' A duplicate is recorded even when no price was applied from it.
                    If lst.Count > 1 Then
                        If Not DuplicateMSVTs.Contains(MSVT) Then
                            DuplicateMSVTs.Add(MSVT)
                        End If
                    End If
                End If
            Next

            ' Draw runs before the count check, so rows are redrawn even when no price was
            ' applied.
            Draw()

            drs = Nothing
            If Num_ApGiaTB = 0 Then
                MsgBox("Chưa Giá TB nào được áp dụng.", MsgBoxStyle.Information)
                Exit Sub
            Else
                ' Only rows that received a price are refreshed, all with the mode read here.
                Dim cachtinhgia As CachTinhGiaVLEnum = AppMain.MyGD.VL_CachTinhGiaVL
                For Each r As Integer In RowIndexes
                    RefreshRow(r, cachtinhgia)
                Next

                AppMain.MyGD.UpdateGiaTBsFromDataTable(_Data, "MSVT", "TenVT", "DVTinh", "GiaGoc", "GiaTB")

                UpdateData()

                RefreshMe()

                MsgBox(Num_ApGiaTB & " Giá TB đã được áp dụng.", MsgBoxStyle.Information)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The prefix includes the separator, so MSVT "AB" does not match an entry for "ABC". The
    ''' StartsWith comparison is case-sensitive, so entries need upper-case codes to match the
    ''' upper-cased MSVT.
    ''' </summary>
    Private Function GetItemByMSVT(lst As List(Of String), MSVT As String) As List(Of String)
        Return lst.FindAll(Function(r As String) r.StartsWith(MSVT & sp_iDataRow))
    End Function
    ''' <summary>
    ''' Redraws when the picture resizes, except in the designer or before loading has finished.
    ''' </summary>
    Private Sub Pic_Main_SizeChanged(sender As Object, e As EventArgs) Handles Pic_Main.SizeChanged
        If Me.DesignMode Then Exit Sub
        If Not Me.MeLoadOK Then Exit Sub

        Draw()
    End Sub
    ''' <summary>
    ''' A checked menu item shows MoreInfo at width 150, an unchecked one hides it at width 0, and
    ''' the result is saved.
    ''' </summary>
    Private Sub mnu_ShowCol_MoreInfo_Click(sender As Object, e As EventArgs) Handles mnu_ShowCol_MoreInfo.Click
        Dim w As Integer = 0
        If mnu_ShowCol_MoreInfo.Checked = True Then
            w = 150
        End If

        ColWidths(ColIndex_MoreInfo) = w

        Draw()

        ColWidths_Save()
    End Sub
    ''' <summary>
    ''' Copies every non-empty stored comment for the given column into each row's MoreInfo. Empty
    ''' comments never clear an existing MoreInfo value.
    ''' </summary>
    Private Sub AllComment2MoreInfo(ByVal Column As Integer)
        Dim drs() As DataRow = _Data.Select("RowIndex>=4", "RowIndex")
        Dim MyGD As cGiaiDoan = AppMain.MyGD
        Dim VT As String, Comment As String, NumCommentAdded As Integer = 0
        For Each dr As DataRow In drs
            VT = dr("MSVT") & sp_iDataRow & dr("TenVT") & sp_iDataRow & dr("DVTinh")
            Comment = MyGD.VTComment(VT, Column)
            If Comment <> "" Then
                dr("MoreInfo") = Comment
                NumCommentAdded += 1
            End If
        Next
        If NumCommentAdded > 0 Then
            Update2TLData()
            ' A hidden MoreInfo column is widened to 150 so the copied text becomes visible, and
            ' the width is saved.
            If ColWidths(ColIndex_MoreInfo) <= 0 Then ColWidths(ColIndex_MoreInfo) = 150
            ColWidths_Save()

            Draw()
        End If
        drs = Nothing
    End Sub

    ''' <summary>
    ''' Declared WithEvents so the form's price events reach the handlers below.
    ''' </summary>
    Private WithEvents UApGiaTBList As frmEtaGiaTBList
    ''' <summary>
    ''' Opens the price list form modally with AllMSVTs, or shows a message when there are no codes.
    ''' </summary>
    Private Sub mnuGiaTBFromEtaCloud_Click(sender As Object, e As EventArgs) Handles mnuGiaTBFromEtaCloud.Click
        If AllMSVTs IsNot Nothing AndAlso AllMSVTs.Count > 0 Then
            UApGiaTBList = New frmEtaGiaTBList
            UApGiaTBList.MSVTs = AllMSVTs
            UApGiaTBList.ShowDialog(Me)
        Else
            MessageBox.Show("Không có vật liệu nào cần áp giá", "Eta", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Reads prices from the file with mode 1, limited to AllMSVTs, and applies them to GiaTB keyed
    ''' by MSVT.
    ''' </summary>
    Private Sub UApGiaTBList_ApGiaMinEvent(file As String) Handles UApGiaTBList.ApGiaMinEvent
        If System.IO.File.Exists(file) AndAlso AllMSVTs IsNot Nothing AndAlso AllMSVTs.Count > 0 Then
            Dim MSVTColName As String = "MSVT"
            Dim GiaTBEtas As List(Of GiaThongBaoThang) = ThongTinDonGiaThang.GiaThongBaoThang(file, 1, AllMSVTs)
            Dim GiaTBs As New Hashtable
            For Each GiaTB As GiaThongBaoThang In GiaTBEtas
                Dim msvt As String = GiaTB.MaVatLieu.Trim.ToUpper
                ' Codes are trimmed and upper-cased. Empty codes are skipped, and for a repeated
                ' code the first price read is kept.
                If msvt <> "" AndAlso Not GiaTBs.ContainsKey(msvt) Then
                    GiaTBs.Add(msvt, ToDbl(GiaTB.GiaTB, 0))
                End If
            Next
            FillAndUpdateGiaTris(GiaTBs, MSVTColName, "GiaTB")
        End If
    End Sub

    ''' <summary>
    ''' Same as the mode 1 handler, but it passes mode 2 to the reader.
    ''' </summary>
    Private Sub UApGiaTBList_ApGiaMaxEvent(file As String) Handles UApGiaTBList.ApGiaMaxEvent
        If System.IO.File.Exists(file) AndAlso AllMSVTs IsNot Nothing AndAlso AllMSVTs.Count > 0 Then
            Dim MSVTColName As String = "MSVT"
            Dim GiaTBEtas As List(Of GiaThongBaoThang) = ThongTinDonGiaThang.GiaThongBaoThang(file, 2, AllMSVTs)
            Dim GiaTBs As New Hashtable
            For Each GiaTB As GiaThongBaoThang In GiaTBEtas
                Dim msvt As String = GiaTB.MaVatLieu.Trim.ToUpper
                If msvt <> "" AndAlso Not GiaTBs.ContainsKey(msvt) Then
                    GiaTBs.Add(msvt, ToDbl(GiaTB.GiaTB, 0))
                End If
            Next
            FillAndUpdateGiaTris(GiaTBs, MSVTColName, "GiaTB")
        End If
    End Sub

    ''' <summary>
    ''' Applies a ready-made code-to-price table from the form directly.
    ''' </summary>
    Private Sub UApGiaTBList_ApGiaSelectedEvent(htGiaTBs As Hashtable) Handles UApGiaTBList.ApGiaSelectedEvent
        FillAndUpdateGiaTris(htGiaTBs, "MSVT", "GiaTB")
    End Sub

    ''' <summary>
    ''' Writes the chosen price into the GiaTB cell of the selected row through the normal edit
    ''' cycle, then puts the selection back in its original column.
    ''' </summary>
    Private Sub UGiaTBSuggest1_GiaTBSelected(GiaTB As Double, VanBan As String)
        Try
            Dim OldColIndex As Integer = RangeSelected.ColumnIndex
            ' The selection is moved to GiaTB first because BeginEdit and EndEdit act on the
            ' selected cell.
            RangeSelected.ColumnIndex = ColIndex_GiaTB
            BeginEdit(False)
            txt_Focus.Text = GiaTB
            EndEdit()

            Dim r As DataRow = DataRow(RangeSelected.RowIndex)
            If r Is Nothing Then
                Exit Sub
            End If
            Dim VatTuEta As String = r.Item("MSVT") & sp_iDataRow & r.Item("TenVT") & sp_iDataRow & r.Item("DVTinh")

            ' The original column is restored so the user's selection appears unchanged after the
            ' write.
            RangeSelected.ColumnIndex = OldColIndex

            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaVL.UGiaTBSuggest1_GiaTBSelected")
        End Try
    End Sub

    Private Sub cmdEnableSuggestGiaTB_Click(sender As Object, e As EventArgs)

    End Sub
End Class
