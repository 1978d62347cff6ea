' Manages the header and popup menu of the labour price sheet, which is a user control backed by
' the _Data table. InitHeaderRanges stacks the header bands: the title, the note, the unit line
' and one title cell per column. Menu items load GiaTB values from several places: earlier stages,
' another stage, an Excel sheet or a .gnc file. They can also save the values or reset them to
' GiaGoc, and most loads end with RefreshRow per changed row, then UpdateData(-1) and a redraw.
' The option buttons switch MyGD.NC_CachTinhGiaNC, which decides which price columns are visible.
' The group submenu swaps a row's N0–N3 code prefix.
Imports VBA = Microsoft.VisualBasic
Imports MiraLio

Imports MiraLio.mFonts
Imports MiraLio.mStringFormats
Imports MiraLio.WelroVan
Imports MiraLio.EtaDataTable
Imports BrameNix.ConstDefinition
Imports BrameNix
Partial Public Class GridGiaNCQT
    Inherits System.Windows.Forms.UserControl

#Region " vẽ header (tieu de bang, ghi chu, don vi tinh tien, tieu de cot)"
    ''' <summary>
    ''' Read and write go through MyGD's properties under the key "GiaNC.GhiChuBangGia". An empty
    ''' stored value is not saved back; the getter just returns a template filled with the year of
    ''' one month ago, so in January the template shows the previous year.
    ''' </summary>
    Public Property txt_GhiChu() As String
        Get
            Dim ghc As String = MyGD.getProperties().Item("GiaNC.GhiChuBangGia", "", True)
            If ghc = "" Then
                Const sFormat = "Theo Quyết định số .../{0}/QĐ-UBND ngày .../.../{0} của UBND ..."
                ghc = String.Format(sFormat, Now.AddMonths(-1).Year)
            End If
            Return ghc
        End Get
        Set(ByVal Value As String)
            MyGD.getProperties().Item("GiaNC.GhiChuBangGia", "", True) = Value
        End Set
    End Property
    ''' <summary>
    ''' Does nothing while MyGD is Nothing, and InitHeaderRangesOK then keeps its old value. Header
    ''' rows 0–2 each span columns 0 to ColIndex_MoreInfo. Row 3 holds one single-column range per
    ''' column.
    ''' </summary>
    Private Sub InitHeaderRanges()
        If MyGD IsNot Nothing Then
            Dim dx, dy As Integer
            dx = RowHeaderWidth
            ' The banner width runs from the right edge of the MoreInfo column back to the row
            ' header's edge, so the banners cover exactly the visible columns up to MoreInfo.
            Dim w As Integer = Zendaria.WelroVan.GridFunctions.ColumnRight(ColIndex_MoreInfo, ColWidths, RowHeaderWidth, StartColumn) - dx
            dy = ColumnHeaderHeight
            ' ve Range
            rTieuDeBang = New Range(0, 0, 1, ColIndex_MoreInfo, dx, dy, w, RowHeights(0), txt_TieuDeBang, "", TieuDeBangFont, StrFormatBottomCenter)
            ' dy piles up each band's Height so that each band starts where the one above ends.
            ' For example, with ColumnHeaderHeight 20 and a 30-high title, the note starts at 50.
            dy += rTieuDeBang.Height

            rGhiChu = New Range(1, 0, 1, ColIndex_MoreInfo, dx, dy, w, RowHeights(1), txt_GhiChu, "", GhiChuFont, StrFormatMiddleCenter)
            dy += rGhiChu.Height

            rDVTinhTien = New Range(2, 0, 1, ColIndex_MoreInfo, dx, dy, w, RowHeights(2), txt_DVTinhTien, "", DVTinhTienFont, StrFormatMiddleRight)

            ' The loop below reads txt_ColHeaders, so the header texts must be filled before it
            ' runs.
            TaoMangTieuDeCot()
            dy += rDVTinhTien.Height

            dx = RowHeaderWidth
            Dim dh As Integer = RowHeights(3)
            Dim ColWidth As Integer
            For i As Integer = 0 To ColIndex_MoreInfo
                ' Me(i) is taken as the width of column i. A hidden column with width 0 gets a
                ' zero-width range at the same x as the next column.
                ColWidth = Me(i)
                rTieuDeCot(i) = New Range(3, i, 1, 1, dx, dy, ColWidth, dh, txt_ColHeaders(i), _
                                          "", TieuDeCotFont, StrFormatMiddleCenter)
                dx += ColWidth
            Next
            InitHeaderRangesOK = True
        End If
    End Sub
    ''' <summary>
    ''' Each entry of txt_ColHeaders is indexed by its ColIndex constant, so the text lands in the
    ''' right column whatever order the columns are in. The State column gets no text.
    ''' </summary>
    Private Sub TaoMangTieuDeCot()
        txt_ColHeaders(ColIndex_State) = ""
        txt_ColHeaders(ColIndex_STT) = "STT"
        txt_ColHeaders(ColIndex_MSVT) = "MSVT"
        txt_ColHeaders(ColIndex_TenVT) = "Tên nhân công"
        txt_ColHeaders(ColIndex_DVTinh) = "Đơn vị"
        txt_ColHeaders(ColIndex_GiaGoc) = "Giá gốc"
        txt_ColHeaders(ColIndex_GiaTB) = "Giá TB"
        txt_ColHeaders(ColIndex_HSGiaTB) = "Hệ số"
        txt_ColHeaders(ColIndex_GiaTBxHS) = "Giá TB x HS"
        txt_ColHeaders(ColIndex_GiaHT) = "Giá HT"
        txt_ColHeaders(ColIndex_Nhom) = "Nhóm"
        txt_ColHeaders(ColIndex_RowIndex) = "RowIndex"
        txt_ColHeaders(ColIndex_Height) = "RowHeight"
        txt_ColHeaders(ColIndex_LastTime) = "LastTime"
        txt_ColHeaders(ColIndex_MoreInfo) = "MoreInfo"
    End Sub
    ''' <summary>
    ''' Maps the scroll position to the first row drawn, offset by StartDataRow. For example, Value
    ''' 5 with StartDataRow 4 draws from row 9. Scrolling before load is ignored, and errors are
    ''' swallowed.
    ''' </summary>
    Private Sub VScrollBar1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VScrollBar1.ValueChanged
        Try
            If MeLoadOK = False Then Exit Sub
            StartRow = VScrollBar1.Value + StartDataRow
            Draw()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub pn_Bottom_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pn_Bottom.Paint
        If MeLoadOK = False Then Exit Sub
        ' Draws the panel's top border up to where the horizontal scrollbar starts, and its left
        ' border down the full height.
        Using p As New Pen(Color.FromArgb(172, 168, 153))
            e.Graphics.DrawLine(p, 0, 0, HScrollBar1.Left, 0)
            e.Graphics.DrawLine(p, 0, 0, 0, pn_Bottom.Height - 1)
        End Using
    End Sub

#End Region

#Region " PopupMenu"
    Private Sub Pic_Main_Click(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub
    Private Sub CMS_Grid_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CMS_Grid.Opening
        Try
            ' Both submenus are rebuilt each time the menu opens, so they match the current
            ' selection.
            Init_HMKhac()
            InitMnuThayNhom()
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaVL.CMS_Grid_Opening", "", Nothing)
        End Try
    End Sub
    Private Sub mnu_Cut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Cut.Click
        ' Cut and Paste change the data, so the grid is refreshed and redrawn after them; Copy
        ' changes nothing.
        Cut()
        RefreshMe()
        Draw()
    End Sub
    Private Sub mnu_Copy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Copy.Click
        Copy()
    End Sub
    Private Sub mnu_Paste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Paste.Click
        Paste()
        RefreshMe()
        Draw()
    End Sub

    ''' <summary>
    ''' Returns False if there is no earlier stage (GDIndex 0 or less), if no row with RowIndex of 4
    ''' or more has a non-empty MSVT, or if the merged lookup is empty. For example, suppose stage 0
    ''' has N1001=100 and stage 1 has N1001=120 and N2001=90, with GDIndex 2. Then N1001 gets 100
    ''' and N2001 gets 90.
    ''' </summary>
    Friend Function TuDongLayGiaTBTuCacHMTren() As Boolean
        If GDIndex <= 0 Then Return False
        Dim drs As DataRow() = _Data.Select("(RowIndex>=4)AND(MSVT<>'')")
        If drs Is Nothing Then Return False
        If drs.Length = 0 Then Return False

        Dim tHT As New Hashtable, tB As New Hashtable
        With DA.QuyetToans
            ' Stage 0 seeds the lookup. Later stages below GDIndex add only codes that are not
            ' present yet, so a code keeps the price from the lowest stage that has it. The lookup is a copy:
            ' stage 0's own prices stay as they are.
            If .GiaiDoans(0).GiaTBs IsNot Nothing Then tHT = New Hashtable(.GiaiDoans(0).GiaTBs)
            For i As Integer = 1 To GDIndex - 1
                tB = .GiaiDoans(i).GiaTBs
                If (tB IsNot Nothing) AndAlso (tB.Count > 0) Then
                    Dim keys(tB.Count - 1) As String
                    tB.Keys.CopyTo(keys, 0)
                    For j As Integer = 0 To keys.Length - 1
                        ' Keys from later stages are upper-cased, so the lookup on MSVT below,
                        ' which is trimmed and upper-cased, matches regardless of case.
                        If Not tHT.ContainsKey(keys(j).ToUpper()) Then
                            tHT.Add(keys(j).ToUpper(), tB(keys(j)))
                        End If
                    Next
                End If
            Next
        End With
        If tHT.Count = 0 Then Return False

        Dim MSVT As String, GiaTB As Double
        For Each dr As DataRow In drs
            MSVT = Converts.ToStr(dr("MSVT"), "").ToUpper.Trim
            If MSVT <> "" Then
                If tHT.ContainsKey(MSVT) Then
                    GiaTB = tHT(MSVT)
                    dr("GiaTB") = GiaTB
                    ' The row's site price follows its new average price, and both go to the works.
                    RefreshRow(dr, MyGD.NC_CachTinhGiaNC)
                End If
            End If
        Next
        ' Rows are only changed in the loop; the grid is saved and redrawn once, after all of
        ' them.
        UpdateData(-1)
        Draw()
        Return True
    End Function
    Private Sub mnu_TuDongLayGiaTBTuCacHMTren_Click( _
        ByVal sender As Object, ByVal e As EventArgs) _
        Handles mnu_TuDongLayGiaTBTuCacHMTren.Click
        Try
            ' The checked state is stored as a project option. Checking it applies prices from
            ' earlier stages at once; unchecking it leaves the current prices as they are.
            DA.QuyetToans.TuDongLayGiaTBTuCacHMTren_NC = mnu_TuDongLayGiaTBTuCacHMTren.Checked
            If mnu_TuDongLayGiaTBTuCacHMTren.Checked Then TuDongLayGiaTBTuCacHMTren()
        Catch ex As Exception
            mEEr.Report(ex, "mnu_TuDongLayGiaTBTuCacHMTren_Click", "", Nothing)
        End Try
    End Sub
    Private Sub mnu_LayGiaTBTuHMKhac_DropDownItemClicked( _
        ByVal sender As Object, _
        ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) _
        Handles mnu_LayGiaTBTuHMKhac.DropDownItemClicked
        Try
            ' Each submenu item's Tag carries the stage index. A missing or non-numeric Tag turns
            ' into -1 and does nothing. This local GDIndex hides the field of the same name.
            Dim GDIndex As Integer = Converts.ToInt(e.ClickedItem.Tag, -1)
            If GDIndex < 0 Then Exit Sub

            Dim GiaTBs As Hashtable = DA.QuyetToans.GiaiDoans(GDIndex).GetGiaTBs()

            ApplyGiaTBs(GiaTBs, "MSVT,TenVT,DVTinh,GiaGoc", "GiaTB")
        Catch ex As Exception
            mEEr.Report(ex, "mnu_LayGiaTBTuHMKhac_Click", "", Nothing)
        End Try
    End Sub
    Private Sub mnu_LoadGiaTBFromExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_LoadGiaTBFromExcel.Click
        Try

            Dim fdlg As New OpenFileDialog
            fdlg.Filter = "File Excel (*.xls;*.xlsx)|*.xls;*.xlsx"
            ' The last folder used for Excel files is remembered under the ".xls" key and offered
            ' again next time.
            If InitialDirectorys.ContainsKey(".xls") Then _
                fdlg.InitialDirectory = CStr(InitialDirectorys(".xls"))
            If fdlg.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub

            Dim FileExcel As String = fdlg.FileName
            If InitialDirectorys.ContainsKey(".xls") Then
                InitialDirectorys(".xls") = mSystem.FolderParent(FileExcel)
            Else : InitialDirectorys.Add(".xls", mSystem.FolderParent(FileExcel))
            End If
            Dim keyColumnNames As String = ""
            Dim sh As New DalleRa.ExcelIO.frmGiaTri
            sh.ExcelFile = fdlg.FileName
            If sh.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Exit Sub

            Dim rs As List(Of String) = sh.Values
            Dim ht As New Hashtable
            If (rs IsNot Nothing) AndAlso (rs.Count > 0) Then
                Dim values() As String
                Dim v1 As Boolean = False
                Dim v2 As Boolean = False
                Dim v3 As Boolean = False
                ' The first row alone decides which key columns are used. A non-empty field 0, 1
                ' or 2 turns on MSVT, TenVT or DVTinh. For example, an empty code with a name and
                ' unit gives ";TenVT;DVTinh", trimmed to "TenVT;DVTinh". If the first row has
                ' fewer than three fields, an error is raised and reported by the Catch.
                values = VBA.Split(rs(0), sp_iDataRow)
                v1 = values(0) <> ""
                v2 = values(1) <> ""
                v3 = values(2) <> ""
                If v1 Then keyColumnNames = "MSVT"
                If v2 Then keyColumnNames = keyColumnNames & ";TenVT"
                If v3 Then keyColumnNames = keyColumnNames & ";DVTinh"
                If keyColumnNames.StartsWith(";") Then keyColumnNames = keyColumnNames.Substring(1)

                Dim key As String = ""
                For Each StrRow As String In rs
                    values = VBA.Split(StrRow, sp_iDataRow)
                    ' Rows with fewer than three fields are skipped. The key joins the chosen
                    ' fields with sp_iDataRow, in the order code, name, unit, and is then trimmed
                    ' and upper-cased.
                    If values.Length >= 3 Then
                        key = ""
                        If v1 Then key = values(0)
                        If v2 Then
                            If key = "" Then
                                key = values(1)
                            Else : key &= sp_iDataRow & values(1)
                            End If
                        End If
                        If v3 Then key &= sp_iDataRow & values(2)
                        key = key.Trim.ToUpper
                        ' For a duplicate key, the first row's price is kept. A price that cannot
                        ' be parsed becomes 0.
                        If Not ht.ContainsKey(key) Then
                            ht.Add(key, Converts.ToDbl(values(3), 0))
                        End If
                    End If
                Next
            End If

            Dim cbs As Integer = 0
            If ht IsNot Nothing Then cbs = ht.Count
            ' An empty result is reported to the user and stops the import before any row is
            ' touched.
            If cbs = 0 Then
                MsgBox("Không tìm thấy giá TB nào.", MsgBoxStyle.Exclamation)
                Exit Sub
            End If

            ApplyGiaTBs(ht, keyColumnNames, "GiaTB")
        Catch ex As Exception
            mEEr.Report(ex, "mnu_LoadGiaTBFromExcel_Click", "", Nothing)
        End Try
    End Sub
    Private Sub mnu_LoadGiaTB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_LoadGiaTB.Click
        Try
            Dim dlgFile As New OpenFileDialog
            ' The GiaTB subfolder under TinhTP_Path is created if it is missing, so the dialog
            ' always opens in it.
            Dim tpFolder As String = TinhTP_Path & "GiaTB"
            If Not IO.Directory.Exists(tpFolder) Then IO.Directory.CreateDirectory(tpFolder)
            dlgFile.InitialDirectory = tpFolder
            dlgFile.Filter = "File giá thông báo(*.gnc)|*.gnc"
            If dlgFile.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub
            ApDungGiaTB(dlgFile.FileName)
        Catch ex As Exception
            mEEr.Report(ex, "mnu_LoadGiaTB_Click", "", Nothing)
        End Try
    End Sub
    Private Sub mnu_SaveGiaTB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_SaveGiaTB.Click
        GiaTBIO.mGiaTBIO.SaveGiaTB(_Data, "MSVT", "TenVT", "DVTinh", "GiaTB", "NC")
    End Sub
    Private Sub mnu_ResetGiaTB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_ResetGiaTB.Click
        Try
            If MsgBox("Bạn có chắc chắn muốn xóa toàn bộ GiaTB nhân công và đặt nó bằng GiaGoc hay không?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) _
                <> MsgBoxResult.Yes Then Exit Sub
            ' Only rows whose GiaTB differs from GiaGoc are touched, in MSVT order. With none, the
            ' user's confirmation has no effect.
            Dim drs() As DataRow = _Data.Select("GiaTB<>GiaGoc", "MSVT")
            If drs Is Nothing Then Exit Sub
            If drs.Length = 0 Then Exit Sub
            For i As Integer = 0 To drs.Length - 1
                drs(i)("GiaTB") = drs(i)("GiaGoc")
            Next
            ' Changes are accepted before the prices are pushed to MyGD. No RefreshRow runs here,
            ' unlike in ApplyGiaTBs.
            _Data.AcceptChanges()
            MyGD.UpdateGiaTBsFromDataTable(_Data, "MSVT", "TenVT", "DVTinh", "GiaGoc", "GiaTB")
            RefreshMe()
        Catch ex As Exception
            mEEr.Report(ex, "mnu_ResetGiaTB_Click", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' FillGiaTris writes the prices into _Data and returns the indexes of the changed rows,
    ''' separated by commas. An empty string means nothing matched, so the method returns False
    ''' without saving. Each changed row is recalculated, then the prices go to MyGD, the grid is
    ''' saved and refreshed, and the method returns True. Errors are reported and give False.
    ''' </summary>
    Private Function ApplyGiaTBs( _
        ByVal GiaTBs As Hashtable, _
        ByVal KeyColumnNames As String, _
        ByVal col_GiaTB As String) As Boolean
        Try
            Dim cCols As String = GiaTBIO.mGiaTBIO.FillGiaTris(_Data, GiaTBs, KeyColumnNames, col_GiaTB)
            If cCols = "" Then Return False
            Dim cols() As String = VBA.Split(cCols, ",")
            Dim CachTinh As CachTinhGiaNCEnum = MyGD.NC_CachTinhGiaNC
            Dim rIndex As Integer
            For i As Integer = 0 To cols.Length - 1
                rIndex = Converts.ToInt(cols(i), -1)
                ' Index 0 and text that is not a number (turned into -1) are skipped.
                If rIndex > 0 Then
                    RefreshRow(rIndex, CachTinh)
                End If
            Next
            MyGD.UpdateGiaTBsFromDataTable(_Data, "MSVT", "TenVT", "DVTinh", "GiaGoc", "GiaTB")
            UpdateData(-1)
            RefreshMe()
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "FillAndUpdateGiaTris", "", Nothing)
            Return False
        End Try
    End Function
    Private Sub txt_Focus_TextChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles txt_Focus.TextChanged
        Try
            ' Acts only while a cell is being edited. The box takes the cell's alignment and grows
            ' to fit the measured text plus 16, laid out in at most 500 width; it never shrinks.
            ' For example, an 80-wide cell with text measuring 100 widens the box to 116.
            If _IsEditing = False Then Exit Sub
            txt_Focus.TextAlign = GetAlignment(RangeSelected.RowIndex, RangeSelected.ColumnIndex)
            With txt_Focus
                Dim newWidth As Integer = Math.Max( _
                    RangeSelected.Width - 1, _
                    gr.MeasureString(.Text, .Font, _
                                     New SizeF(500, RangeSelected.Height - 1), RangeSelected.StringFormat).Width + 16)
                If newWidth > .Width Then .Width = newWidth
            End With
        Catch ex As Exception
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Makes the option buttons show the labour method of the item on screen, as the material and machine price sheets
    ''' do. A button checked here works the sheet out by that method (opts_CheckedChanged); showing the item's own
    ''' method changes nothing in the project, so DA.Changed stays as it was. Before the sheet's Load the buttons stay
    ''' as they are, so its first fill once loaded checks them and gives the sheet that method's columns.
    ''' </summary>
    Private Sub CheckPPTinhGiaNCANDopts()
        If MeLoadOK = False Then Exit Sub
        Dim Changed As Boolean = DA.Changed
        Select Case MyGD.NC_CachTinhGiaNC
            Case CachTinhGiaNCEnum.NhapTay
                opt_NhapTay.Checked = True
            Case CachTinhGiaNCEnum.TinhTrucTiep
                opt_TrucTiep.Checked = True
            Case CachTinhGiaNCEnum.NhanHeSo
                opt_NhanHeSo.Checked = True
        End Select
        DA.Changed = Changed
    End Sub

    ''' <summary>
    ''' Every call first resets the columns to the default layout: GiaTB is 80 wide, HSGiaTB,
    ''' GiaTBxHS and GiaHT are hidden, and the lkTT262015 link is hidden. The checked button then
    ''' sets the method, stores "CachTinh" in GridData_GiaNC, shows its own columns and refills.
    ''' Afterwards the new widths go to SheetView, the header ranges are rebuilt from them, and the
    ''' project is marked changed.
    ''' </summary>
    Private Sub RefreshCachTinhGiaNC()
        If MeLoadOK = False Then Exit Sub
        Try
            ColWidths(ColIndex_GiaTB) = 80
            ColWidths(ColIndex_HSGiaTB) = 0
            ColWidths(ColIndex_GiaTBxHS) = 0
            ColWidths(ColIndex_GiaHT) = 0
            lkTT262015.Visible = False

            If MyGD Is Nothing Then Exit Sub
            ' While the stored method has the value 0, the current table is saved as text, so
            ' choosing opt_NhapTay later restores those hand-entered prices instead of refilling.
            If MyGD.NC_CachTinhGiaNC = 0 Then
                BangGiaNhapTay = mDataTable.DataTable2Str(_Data)
            End If
            If opt_NhapTay.Checked Then
                lkTT262015.Visible = True

                MyGD.NC_CachTinhGiaNC = CachTinhGiaNCEnum.NhapTay
                MyGD.GridData_GiaNC(False).Item("CachTinh", "", True) = "NhapTay"


                If BangGiaNhapTay <> "" Then
                    ' The saved text is turned back into a table and given to the grid, and its
                    ' text form is stored in GridData under "Data". If the text cannot be read,
                    ' FillData runs instead. If nothing was saved, the data is left as it is.
                    Dim ht As DataTable = mDataTable.DataTableFromStr(BangGiaNhapTay)
                    If ht IsNot Nothing Then

                        _SetHeSoNC(ht, 1)

                        Data = ht
                        MyGD.GridData_GiaNC(False).Item("Data", "", True) = EtaMDB.MDBFunctions.DataTable2Str(_Data)

                    Else
                        FillData()
                    End If
                End If

            ElseIf opt_TrucTiep.Checked Then
                ColWidths(ColIndex_GiaTB) = 0
                ColWidths(ColIndex_GiaHT) = 80

                MyGD.NC_CachTinhGiaNC = CachTinhGiaNCEnum.TinhTrucTiep
                MyGD.GridData_GiaNC(False).Item("CachTinh", "", True) = "TinhTrucTiep"
                ' The parent fills the calculation tab first, and this grid is refilled after it.
                _MyParent.FillData("Tab_BangTinhGiaNC")
                FillData()

            ElseIf opt_NhanHeSo.Checked Then
                MyGD.NC_CachTinhGiaNC = CachTinhGiaNCEnum.NhanHeSo
                MyGD.GridData_GiaNC(False).Item("CachTinh", "", True) = "NhanHeSo"
                ColWidths(ColIndex_HSGiaTB) = 80
                ColWidths(ColIndex_GiaHT) = 80
                FillData()
            End If
            UpdateData(-1)
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
            DA.Changed = True
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaNC.RefreshCachTinhGiaNC", "", Nothing)
        End Try
    End Sub

    Private Sub opts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opt_NhanHeSo.Click, opt_TrucTiep.Click, opt_NhapTay.Click
        ' The flag marks a real click, so that opts_CheckedChanged can tell a user's choice from a
        ' check set in code.
        opt_PPTinhGiaNC_OnClick = True
    End Sub
    ''' <summary>
    ''' Unchecking a button also raises this event, so only the newly checked one, or a call with no
    ''' sender, recalculates. A user click also clears MyGD.CachTinhGiaHTNCLaiMay. The flag is
    ''' always reset, and focus returns to txt_Focus.
    ''' </summary>
    Private Sub opts_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles opt_NhanHeSo.CheckedChanged, opt_TrucTiep.CheckedChanged, opt_NhapTay.CheckedChanged
        Try
            If sender Is Nothing Then
                RefreshCachTinhGiaNC()
            Else
                If sender.Checked = True Then RefreshCachTinhGiaNC()
            End If
            If opt_PPTinhGiaNC_OnClick Then
                MyGD.CachTinhGiaHTNCLaiMay = ""
            End If

        Catch ex As Exception
        Finally
            opt_PPTinhGiaNC_OnClick = False
            txt_Focus.Focus()
        End Try
    End Sub

    ''' <summary>
    ''' The item becomes enabled, carries the target code in Tag for mnu_ThayNhomAB_Click, and shows
    ''' the target name in quotes.
    ''' </summary>
    Private Sub InitMnuThayNhom_Line( _
                ByVal NewMSNC As String, _
                ByVal newTenNC As String, _
                ByRef mnu_ThayNhomX As ToolStripMenuItem)
        With mnu_ThayNhomX
            .Enabled = True
            .Tag = NewMSNC
            .Text = "Thay b" & ChrW(7857) & "ng """ & newTenNC & """"
        End With
    End Sub
    Private Sub InitMnuThayNhom()
        Try
            ' Both items start disabled and are enabled only when a target code has a name from
            ' FindTenNC. With no selected row, both stay off.
            mnu_ThayNhomA.Enabled = False
            mnu_ThayNhomB.Enabled = False
            If RangeSelected.RowIndex < 0 Then Exit Sub

            Dim MSNC As String = ""
            If Me.DataRow(RangeSelected.RowIndex) IsNot Nothing Then
                MSNC = Converts.ToStr(Me.DataRow(RangeSelected.RowIndex).Item("MSVT"), "")
            End If
            Dim newMSNC, newTenNC As String
            ' N0 and N1 codes are offered N2 and N3; N2 is offered N1 and N3; N3 is offered N1 and
            ' N2. For example, N1005 gives N2005 in item A and N3005 in item B.
            If MSNC.StartsWith("N0") Then
                newMSNC = MSNC.Replace("N0", "N2")
                newTenNC = FindTenNC(newMSNC)
                If newTenNC <> "" Then
                    InitMnuThayNhom_Line(newMSNC, newTenNC, mnu_ThayNhomA)
                End If
                newMSNC = MSNC.Replace("N0", "N3")
                newTenNC = FindTenNC(newMSNC)
                If newTenNC <> "" Then
                    InitMnuThayNhom_Line(newMSNC, newTenNC, mnu_ThayNhomB)
                End If
            ElseIf MSNC.StartsWith("N1") Then
                newMSNC = MSNC.Replace("N1", "N2")
                newTenNC = FindTenNC(newMSNC)
                If newTenNC <> "" Then
                    InitMnuThayNhom_Line(newMSNC, newTenNC, mnu_ThayNhomA)
                End If
                newMSNC = MSNC.Replace("N1", "N3")
                newTenNC = FindTenNC(newMSNC)
                If newTenNC <> "" Then
                    InitMnuThayNhom_Line(newMSNC, newTenNC, mnu_ThayNhomB)
                End If
            ElseIf MSNC.StartsWith("N2") Then
                newMSNC = MSNC.Replace("N2", "N1")
                newTenNC = FindTenNC(newMSNC)
                If newTenNC <> "" Then
                    InitMnuThayNhom_Line(newMSNC, newTenNC, mnu_ThayNhomA)
                End If
                newMSNC = MSNC.Replace("N2", "N3")
                newTenNC = FindTenNC(newMSNC)
                If newTenNC <> "" Then
                    InitMnuThayNhom_Line(newMSNC, newTenNC, mnu_ThayNhomB)
                End If
            ElseIf MSNC.StartsWith("N3") Then
                newMSNC = MSNC.Replace("N3", "N1")
                newTenNC = FindTenNC(newMSNC)
                If newTenNC <> "" Then
                    InitMnuThayNhom_Line(newMSNC, newTenNC, mnu_ThayNhomA)
                End If
                newMSNC = MSNC.Replace("N3", "N2")
                newTenNC = FindTenNC(newMSNC)
                If newTenNC <> "" Then
                    InitMnuThayNhom_Line(newMSNC, newTenNC, mnu_ThayNhomB)
                End If
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaNC.InitMnuThayNhom", "", Nothing)
        End Try
    End Sub
    Private Sub mnu_ThayNhomAB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_ThayNhomA.Click, mnu_ThayNhomB.Click
        Try
            ' An empty Tag (item never set up) does nothing. The current row's MSVT must also be
            ' non-empty.
            If sender.Tag = "" Then Exit Sub

            Dim MSVT As String = ""
            If Me.DataRow(RangeSelected.RowIndex) IsNot Nothing Then
                MSVT = Converts.ToStr(Me.DataRow(RangeSelected.RowIndex).Item("MSVT"), "")
            End If
            If MSVT = "" Then Exit Sub


            ' The swap keeps the original price only when the project option
            ' GiuLaiGiaNCGocKhiChuyenNhomNC is on; it defaults to False. On success, MyGD.CTVT is
            ' cleared. Under the direct method, the parent's calculation grid is refilled before
            ' this grid.
            If MyGD.TLData.ThayVatTu(MSVT, _
                                     sender.Tag, LoaiHPEnum.NC, "", -1, _
                                     Converts.ToBool(DA.QuyetToans.Infos("GiuLaiGiaNCGocKhiChuyenNhomNC", CStr(False), False), False)) Then
                MyGD.CTVT = Nothing

                If MyGD.NC_CachTinhGiaNC = CachTinhGiaNCEnum.TinhTrucTiep Then
                    _MyParent.GridTinhGiaNC_FillData()
                End If
                FillData()
                Draw()
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaNC.mnu_ThayNhomAB_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Text copy of the hand-entered price table, written by RefreshCachTinhGiaNC and read back
    ''' when opt_NhapTay is chosen. It stays empty until the first save.
    ''' </summary>
    Private BangGiaNhapTay As String
End Class
