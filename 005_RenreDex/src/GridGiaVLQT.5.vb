' Partial code of a grid user control that lists material prices ("VL" rows of the DataTable
' `_Data`). It covers importing values from a spreadsheet into the selected column and switching
' the price calculation mode, which decides which columns are visible. It also hides or shows
' materials with no transport charge, copies a price column into GiaGoc, hides or shows selected
' columns, and exports the material list to a workbook. The methods share `_Data`, `ColWidths`,
' `RangeSelected` and the stage object `AppMain.MyGD`, whose property bag stores column widths
' under "GiaVL_ColWidth_<column name>". After a width change the code applies the widths with
' `SheetView.SetColumns`, then calls `ColWidths_Save`, and only then redraws.
Imports MiraLio
Imports BrameNix
Imports FenveVia.Compression
Partial Public Class GridGiaVLQT
    Inherits UserControl

#Region "Các hằng số, biến ....."

#End Region

#Region "Load giá trị vào từ Excel"
    ''' <summary>
    ''' Asks for a file, then lets frmGiaTri turn it into rows of fields joined by sp_iDataRow
    ''' (code, name, unit, value). It builds a Hashtable from key to Double and passes it to
    ''' FillAndUpdateGiaTris with the key layout and the target column name. It returns False on
    ''' cancel, when no values are found, or after an exception is reported, since the function then
    ''' ends without a Return; it returns True after the update call.
    ''' </summary>
    Private Function LoadGiaTriFromExcel() As Boolean
        Try
            Dim dlg As New OpenFileDialog()
            dlg.Filter = "File Excel (*.xls;*.xlsx)|*.xls;*.xlsx"
            ' The last folder used is remembered under the ".xls" key for both extensions and
            ' updated after each pick, so the next dialog opens there.
            If AppMain.InitialDirectorys.ContainsKey(".xls") Then dlg.InitialDirectory = AppMain.InitialDirectorys(".xls")
            If dlg.ShowDialog <> Windows.Forms.DialogResult.OK Then Return False
            Dim ExcelFile As String = dlg.FileName
            If AppMain.InitialDirectorys.ContainsKey(".xls") Then
                AppMain.InitialDirectorys(".xls") = mSystem.FolderParent(ExcelFile)
            Else
                AppMain.InitialDirectorys.Add(".xls", mSystem.FolderParent(ExcelFile))
            End If

            Dim KieuDuLieu As String = ""
            Dim giaTriText As String = "giá TB"
            ' The label shown in the value form is "giá TB" unless the selected column is one of
            ' the three freight columns.
            Select Case RangeSelected.ColumnIndex
                Case ColIndex_CuocOto
                    giaTriText = "cước ô tô"
                Case ColIndex_CuocDuongSong
                    giaTriText = "cước sông"
                Case ColIndex_CuocSucNguoi
                    giaTriText = "cước bộ"
            End Select

            Dim frm = New DalleRa.ExcelIO.frmGiaTri()
            frm.GiaTriText = giaTriText
            frm.ExcelFile = dlg.FileName
            If frm.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Return False
            Dim data As List(Of String) = frm.Values
            Dim giaTris As New Hashtable()
            If data IsNot Nothing AndAlso data.Count > 0 Then
                Dim U_Ma As Boolean = False
                Dim U_Ten As Boolean = False
                Dim U_DonVi As Boolean = False
                ' Only the first row decides which of code, name and unit make up the key, and
                ' that choice is then used for every row.
                Dim arr() As String = Split(data(0), ConstDefinition.sp_iDataRow)
                U_Ma = (arr(0) <> "")
                U_Ten = (arr(1) <> "")
                U_DonVi = (arr(2) <> "")
                If U_Ma Then
                    KieuDuLieu = "MSVT"
                End If
                If U_Ten Then
                    KieuDuLieu = KieuDuLieu & ";TenVT"
                End If
                If U_DonVi Then
                    KieuDuLieu = KieuDuLieu & ";DVTinh"
                End If
                ' Drops the leading separator when there is no code: name plus unit gives
                ' ";TenVT;DVTinh", which becomes "TenVT;DVTinh".
                If KieuDuLieu.StartsWith(";") Then KieuDuLieu = KieuDuLieu.Substring(1)
                Dim keyStr As String = ""
                For Each v As String In data
                    arr = Split(v, ConstDefinition.sp_iDataRow)
                    ' Rows split into fewer than three fields are skipped rather than given a
                    ' partial key.
                    If arr.Length < 3 Then Continue For
                    keyStr = ""
                    If U_Ma Then keyStr = arr(0)
                    If U_Ten Then
                        If keyStr = "" Then
                            keyStr = arr(1)
                        Else
                            keyStr = keyStr & ConstDefinition.sp_iDataRow & arr(1)
                        End If
                    End If
                    If U_DonVi Then
                        keyStr = keyStr & ConstDefinition.sp_iDataRow & arr(2)
                    End If
                    ' Keys are trimmed and uppercased. For example, code "a1" and name "Cement "
                    ' give "A1" & sp_iDataRow & "CEMENT". A later row with the same key is
                    ' ignored, so the first value wins.
                    keyStr = keyStr.Trim.ToUpper
                    If Not giaTris.ContainsKey(keyStr) Then
                        ' The fourth field is parsed with 0.0 as the fallback passed to
                        ' Converts.ToDbl.
                        giaTris.Add(keyStr, Converts.ToDbl(arr(3), 0.0))
                    End If
                Next
            End If
            Dim nCount As Integer = 0
            If giaTris IsNot Nothing Then nCount = giaTris.Count
            If nCount = 0 Then
                MsgBox("Không tìm thấy giá trị nào.", MsgBoxStyle.Exclamation)
                Return False
            End If
            ' The name of the selected column tells FillAndUpdateGiaTris which data column
            ' receives the values.
            Dim ColName As String = _Data.Columns(RangeSelected.ColumnIndex).ColumnName

            'Gọi hàm để tùy chọn cập nhật giá trị.
            FillAndUpdateGiaTris(giaTris, KieuDuLieu, ColName)
            Return True

        Catch ex As Exception
            mEEr.Report(ex, "GridGiaVL.LoadGiaTriFromExcel")
        End Try
    End Function
#End Region

#Region "Properties"

    ''' <summary>
    ''' Set while a cell is being edited; txt_Focus_TextChanged only resizes the editor box when
    ''' this is True.
    ''' </summary>
    Private _IsEditing As Boolean
#End Region

#Region "Thay đổi chế độ.. Hiện VL ko tính cước.."

    ''' <summary>
    ''' The set of visible rows changes, so the scroll map is rebuilt before drawing.
    ''' </summary>
    Private Sub chk_HienVLKhac_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chk_HienVLKhac.CheckedChanged
        RefreshScrollMap()
        Draw()
    End Sub

    ''' <summary>
    ''' Shared by the four mode options. Each switch raises CheckedChanged on both the old and the
    ''' new option, so only the newly checked one triggers a refresh. A Nothing sender forces one.
    ''' MeLoadOK keeps this from running while the control is still loading.
    ''' </summary>
    Private Sub opts_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles opt_NhanHeSoVaCongCuocVC.CheckedChanged, opt_NhanHeSo.CheckedChanged, opt_CuocVC.CheckedChanged, opt_NhapTay.CheckedChanged
        If Not MeLoadOK Then Return
        Try
            If sender Is Nothing Then
                RefreshCachTinhGiaVL()
            Else
                If sender.Checked = True Then RefreshCachTinhGiaVL()
            End If
            txt_Focus.Focus()
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaVL.opts_CheckedChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Every mode-dependent column is first set to width 0, and then the chosen mode reopens its
    ''' own columns. The mode is stored in MyGD.VL_CachTinhGiaVL. The Return when MyGD is Nothing
    ''' still runs the Finally block, so DA.Changed is set even then, with the widths left at zero
    ''' and not applied.
    ''' </summary>
    Public Sub RefreshCachTinhGiaVL()
        If Not MeLoadOK Then Return
        Try
            ColWidths(ColIndex_HSGiaTB) = 0
            ColWidths(ColIndex_GiaTBxHS) = 0
            ColWidths(ColIndex_GiaHT) = 0
            ' Hides every column whose index lies between CuocOto and TongCuocVC inclusive.
            For i As Integer = ColIndex_CuocOto To ColIndex_TongCuocVC
                ColWidths(i) = 0
            Next i
            If AppMain.MyGD Is Nothing Then Return
            If opt_NhapTay.Checked Then
                AppMain.MyGD.VL_CachTinhGiaVL = mEnums.CachTinhGiaVLEnum.NhapTay
                Dim w As Integer
                With AppMain.MyGD
                    w = 70
                    ' Manual entry uses saved widths when present. Otherwise it uses the defaults
                    ' 70, 0, 67, 0 and 80 for truck, river, manual-haul, internal and total
                    ' freight. A saved value that fails conversion becomes 0, which hides the
                    ' column.
                    If .getProperties.ContainsKey("GiaVL_ColWidth_CuocOto") Then w = Converts.ToInt(.getProperties.Item("GiaVL_ColWidth_CuocOto", 0, False), 0)
                    ColWidths(ColIndex_CuocOto) = w

                    w = 0
                    If .getProperties.ContainsKey("GiaVL_ColWidth_CuocDuongSong") Then w = Converts.ToInt(.getProperties.Item("GiaVL_ColWidth_CuocDuongSong", 0, False), 0)
                    ColWidths(ColIndex_CuocDuongSong) = w

                    w = 67
                    If .getProperties.ContainsKey("GiaVL_ColWidth_CuocSucNguoi") Then w = Converts.ToInt(.getProperties.Item("GiaVL_ColWidth_CuocSucNguoi", 0, False), 0)
                    ColWidths(ColIndex_CuocSucNguoi) = w

                    w = 0
                    If .getProperties.ContainsKey("GiaVL_ColWidth_CuocVCNoiBo") Then w = Converts.ToInt(.getProperties.Item("GiaVL_ColWidth_CuocVCNoiBo", 0, False), 0)
                    ColWidths(ColIndex_CuocVCNoiBo) = w

                    w = 80
                    If .getProperties.ContainsKey("GiaVL_ColWidth_TongCuocVC") Then w = Converts.ToInt(.getProperties.Item("GiaVL_ColWidth_TongCuocVC", 0, False), 0)
                    ColWidths(ColIndex_TongCuocVC) = w

                End With
                ColWidths(ColIndex_GiaHT) = 80

            ElseIf opt_CuocVC.Checked Then
                AppMain.MyGD.VL_CachTinhGiaVL = mEnums.CachTinhGiaVLEnum.CongCuocVC
                ColWidths(ColIndex_CuocOto) = 80
                ColWidths(ColIndex_CuocDuongSong) = 80
                ColWidths(ColIndex_CuocSucNguoi) = 75
                ColWidths(ColIndex_TongCuocVC) = 80

                ColWidths(ColIndex_GiaHT) = 90
                ' Freight modes refill the truck freight table on the parent editor, which is
                ' found lazily from AppMain.MyHMEditor.UVatLieu1. An error here is reported, but
                ' the mode switch still goes on.
                Try
                    If _MyParent Is Nothing Then
                        _MyParent = AppMain.MyHMEditor.UVatLieu1
                    End If
                    _MyParent.es_CuocOto.FillData()
                Catch ex As Exception
                    mEEr.Report(ex, "Tính lại bảng cước 1")
                End Try

            ElseIf opt_NhanHeSo.Checked Then
                AppMain.MyGD.VL_CachTinhGiaVL = mEnums.CachTinhGiaVLEnum.NhanHeSo
                ColWidths(ColIndex_HSGiaTB) = 80

                ColWidths(ColIndex_GiaHT) = 90

            ElseIf opt_NhanHeSoVaCongCuocVC.Checked Then
                AppMain.MyGD.VL_CachTinhGiaVL = mEnums.CachTinhGiaVLEnum.NhanHeSoVaCongCuocVC
                ColWidths(ColIndex_HSGiaTB) = 80
                ColWidths(ColIndex_GiaTBxHS) = 95
                ColWidths(ColIndex_TongCuocVC) = 90

                ColWidths(ColIndex_GiaHT) = 90
                ' The combined mode needs truck, river and manual-haul freight, so all three
                ' tables are refilled.
                Try
                    If _MyParent Is Nothing Then
                        _MyParent = AppMain.MyHMEditor.UVatLieu1
                    End If
                    _MyParent.es_CuocOto.FillData()
                    _MyParent.es_CuocSong.FillData()
                    _MyParent.es_CuocTC.FillData()
                Catch ex As Exception
                    mEEr.Report(ex, "Tính lại bảng cước 1")
                End Try
            End If
            ' Tabs on the parent are refreshed, the widths are applied to the sheet and saved, and
            ' only then is the data refilled and drawn, so the layout matches the new mode.
            _MyParent.InitShowTabs()
            Me.SheetView.SetColumns(Me.ColWidths, Me.RowHeaderWidth, StartColumn)
            ColWidths_Save()

            Me.FillData()
            Me.Draw()
        Catch ex As Exception
            mEEr.Report(ex, "opt_TrucTiep_CheckedChanged")
        Finally
            ' Runs on success, on error and on the early Return alike, so any mode change marks
            ' the document as modified.
            AppMain.DA.Changed = True
        End Try
    End Sub

#End Region

    Private Sub mnu_SaveToExcel_Click(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Selects material rows whose total freight is "0", empty, or "0" followed by sp_iCell. For
    ''' example, "0" &amp; sp_iCell &amp; "x" matches, while "0.5" &amp; sp_iCell does not. It sets
    ''' their Height to -1 to hide them or 0 otherwise, then renumbers with ResetSTT.
    ''' </summary>
    Friend Sub AnHienVLKoTinhCuoc(ByVal IsHidden As Boolean)
        Try
            If _Data Is Nothing Then Exit Sub
            Dim dr() As DataRow = _Data.Select("(Nhom='VL')AND((TongCuocVC='0')OR(TongCuocVC='')OR(TongCuocVC LIKE '0" + ConstDefinition.sp_iCell + "%'))")
            If dr IsNot Nothing AndAlso dr.Length > 0 Then
                For i As Integer = 0 To dr.Length - 1
                    dr(i)("Height") = IIf(IsHidden, -1, 0)
                Next
            End If
            ResetSTT()
            dr = Nothing
        Catch ex As Exception
            mEEr.Report(ex, "AnHienVLKoTinhCuoc")
        End Try
    End Sub

    ''' <summary>
    ''' The menu's check state is kept in AnVLKoTinhCuoc. Since row visibility changes, the scroll
    ''' map is rebuilt before drawing.
    ''' </summary>
    Private Sub mnu_AnVLKoTinhCuoc_Click(sender As Object, e As EventArgs) Handles mnu_AnVLKoTinhCuoc.Click
        Try
            AnVLKoTinhCuoc = mnu_AnVLKoTinhCuoc.Checked

            AnHienVLKoTinhCuoc(AnVLKoTinhCuoc)
            RefreshScrollMap()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "mnu_AnVLKoTinhCuoc_Click")
        End Try
    End Sub

    ''' <summary>
    ''' After confirmation, copies GiaTB into GiaGoc for every material row. It then commits the
    ''' table with AcceptChanges, calls UpdateData(-1), flags the document as changed, and refills
    ''' and redraws.
    ''' </summary>
    Private Sub mnu_DatGiaGocBangGiaTB_Click(sender As Object, e As EventArgs) Handles mnu_DatGiaGocBangGiaTB.Click
        Try
            If _Data Is Nothing Then Exit Sub
            If MsgBox("Bạn có chắc chắn muốn đặt giá gốc bằng giá thông báo hay không?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Return
            Dim dr() As DataRow = _Data.Select("Nhom='VL'")
            If dr Is Nothing Then Return
            If dr.Length = 0 Then Return
            For i As Integer = 0 To dr.Length - 1
                dr(i)("GiaGoc") = dr(i)("GiaTB")
            Next
            _Data.AcceptChanges()
            UpdateData(-1)
            AppMain.DA.Changed = True
            FillData()
            Draw()
            dr = Nothing
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaVL.mnu_DatGiaGocBangGiaTB_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Works the same way as the GiaTB copy, but takes the site price GiaHT.
    ''' </summary>
    Private Sub mnu_DatGiaGocBangGiaHT_Click(sender As Object, e As EventArgs) Handles mnu_DatGiaGocBangGiaHT.Click
        Try
            If _Data Is Nothing Then Exit Sub
            If MsgBox("Bạn có chắc chắn muốn đặt giá gốc bằng giá hiện trường hay không?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Return
            Dim dr() As DataRow = _Data.Select("Nhom='VL'")
            If dr Is Nothing Then Return
            If dr.Length = 0 Then Return
            For i As Integer = 0 To dr.Length - 1
                dr(i)("GiaGoc") = dr(i)("GiaHT")
            Next
            _Data.AcceptChanges()
            UpdateData(-1)
            AppMain.DA.Changed = True
            FillData()
            Draw()
            dr = Nothing
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaVL.mnu_DatGiaGocBangGiaHT_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Hides the selected columns that lie strictly left of GiaHT and writes each width to the
    ''' property bag. GiaHT and the columns after it cannot be hidden from this menu.
    ''' </summary>
    Private Sub mnu_ColumnHide_Click(sender As Object, e As EventArgs) Handles mnu_ColumnHide.Click
        Try
            If RangeSelected Is Nothing Then Exit Sub
            Dim gd As RenreDex.Zendaria.ZendariaData.cGiaiDoan = AppMain.MyGD
            For i As Integer = RangeSelected.ColumnIndex To RangeSelected.RightColumnIndex
                If i < ColIndex_GiaHT Then
                    ColWidths(i) = 0
                    gd.getProperties.Item("GiaVL_ColWidth_" & _Data.Columns(i).ColumnName, "", True) = Me(i)
                End If
            Next i
            gd = Nothing
            Me.SheetView.SetColumns(Me.ColWidths, Me.RowHeaderWidth, StartColumn)
            RefreshScrollMap()
            ColWidths_Save()
            Me.Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaVL.mnu_ColumnHide_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Sets each selected column up to and including GiaHT to width 75. Unlike hiding, GiaHT itself
    ''' can be shown. Errors here are discarded without a report.
    ''' </summary>
    Private Sub mnu_ColumnShow_Click(sender As Object, e As EventArgs) Handles mnu_ColumnShow.Click
        Try
            If RangeSelected Is Nothing Then Exit Sub
            Dim gd As RenreDex.Zendaria.ZendariaData.cGiaiDoan = AppMain.MyGD
            For i As Integer = RangeSelected.ColumnIndex To RangeSelected.RightColumnIndex
                If i <= ColIndex_GiaHT Then
                    ColWidths(i) = 75
                    gd.getProperties.Item("GiaVL_ColWidth_" & _Data.Columns(i).ColumnName, "", True) = Me(i)
                End If
            Next i
            gd = Nothing
            Me.SheetView.SetColumns(Me.ColWidths, Me.RowHeaderWidth, StartColumn)
            RefreshScrollMap()
            ColWidths_Save()
            Me.Draw()
        Catch ex As Exception

        End Try

    End Sub

#Region "txt_Longs_Focus_TextChanged"
    ''' <summary>
    ''' Grows the floating editor to fit its text and never shrinks it. Text is measured within a
    ''' 500-pixel box, plus 16 for side padding. For example, a cell 81 wide with text measuring 100
    ''' gives max(80, 116) = 116.
    ''' </summary>
    Private Sub txt_Focus_TextChanged(sender As Object, e As EventArgs) Handles txt_Focus.TextChanged
        Try
            If Not _IsEditing Then Return
            txt_Focus.TextAlign = Me.GetAlignment(RangeSelected.RowIndex, RangeSelected.ColumnIndex)
            With txt_Focus
                Dim w As Integer = Math.Max(RangeSelected.Width - 1, gr.MeasureString(.Text, .Font, New SizeF(500, RangeSelected.Height - 1), RangeSelected.StringFormat).Width + 16) 'Thêm 16 là để bù vào đoạn căn cách 2 đầu bên trái và bên phải.
                If w > .Width Then .Width = w
            End With
        Catch
        End Try
    End Sub


#End Region

#Region "Save ra Excel"
    ''' <summary>
    ''' Writes the EmptyXLS template to the chosen path, overwriting any file there. It opens the
    ''' template, adds a "Giá VL" sheet with title rows 0–2 and headers in row 3, and writes
    ''' material rows from row 4 in RowIndex order. It then removes the template's default sheets
    ''' and saves.
    ''' </summary>
    Private Sub mnu_SaveExcel_Click(sender As Object, e As EventArgs) Handles mnu_SaveExcel.Click
        Try
            Dim strFileExcel As String = ""
            Dim dlg As New SaveFileDialog()
            dlg.Filter = "Excel 97-2003 Workbook(*.xls)|*.xls|Excel Workbook(*.xlsx)|*.xlsx"
            dlg.FilterIndex = 1
            If dlg.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub
            strFileExcel = dlg.FileName
            ' The empty workbook template is stored in resources as it is (Form1 writes it out the same way) and is
            ' written out under the chosen name before being opened and filled.
            Dim bytZipped() As Byte = My.Resources.EmptyXLS
            System.IO.File.WriteAllBytes(strFileExcel, bytZipped)
            System.Threading.Thread.Sleep(10)
            bytZipped = Nothing
            Dim excelView As New SpreadsheetGear.Windows.Forms.WorkbookView()
            ' The lock taken here is released after saving, or on failure; every access to the
            ' workbook set in between depends on it.
            Dim oSheet As SpreadsheetGear.IWorksheet = Nothing
            excelView.GetLock()
            Try
            ' The workbook is opened with the application culture, and its default font is set
            ' before any cells are written.
            excelView.ActiveWorkbook = SpreadsheetGear.Factory.GetWorkbook(strFileExcel, AppMain.MyCultureInfo)
            excelView.ActiveWorkbookSet.DefaultFontName = AppMain.DefaultFontName
            excelView.ActiveWorkbookSet.DefaultFontSize = AppMain.DefaultFontSize
            Dim RowIndex As Integer = 0
            oSheet = excelView.ActiveWorkbook.Worksheets.Add
            With oSheet
                .Name = "Giá VL"
                .Cells(0, 0).Value = ("BẢNG GIÁ THÔNG BÁO VẬT LIỆU")
                .Cells(1, 0).Value = ("(Theo thông báo giá ... của ... )")
                .Cells(2, 0).Value = ("Đơn vị tính: Đồng")
                .Cells(3, 0).Value = ("STT")
                .Cells(3, 1).Value = ("Mã hiệu")
                .Cells(3, 2).Value = ("Tên vật liệu")
                .Cells(3, 3).Value = ("Đơn vị")
                .Cells(3, 4).Value = ("Giá tháng")
                .Cells(3, 5).Value = ("Ghi chú")

                With .Range(3, 0, 3, 5)
                    .Font.Bold = True
                    .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                    .VerticalAlignment = SpreadsheetGear.VAlign.Center
                    .Interior.Color = Drawing.Color.WhiteSmoke
                End With
                Dim rng As WelroVan.Range
                RenreDex.SG.mSGFunctions.SetBorders_All(.Range(3, 0, 3, 5))
                RowIndex = 4
                Dim drs() As DataRow = _Data.Select("(Nhom='VL')", "RowIndex")
                For i As Integer = 0 To drs.Length - 1
                    ' STT is the position in the sorted selection, starting at 1, not a stored
                    ' value.
                    .Cells(RowIndex, 0).Value = i + 1
                    'Mã hiệu
                    rng = New WelroVan.Range(1, 1, Converts.ToStr(drs(i)("MSVT"), ""))
                    ' The leading apostrophe keeps codes as text, so a code such as "001" keeps
                    ' its zeros.
                    .Cells(RowIndex, 1).Value = "'" & rng.Value
                    'Vật tư
                    rng = New WelroVan.Range(1, 1, Converts.ToStr(drs(i)("TenVT"), ""))
                    .Cells(RowIndex, 2).Value = rng.Value
                    'Đơn vị
                    rng = New WelroVan.Range(1, 1, Converts.ToStr(drs(i)("DVTinh"), ""))
                    .Cells(RowIndex, 3).Value = rng.Value
                    'Giá TB
                    rng = New WelroVan.Range(1, 1, Converts.ToStr(drs(i)("GiaTB"), ""))
                    .Cells(RowIndex, 4).Value = rng.Value
                    RowIndex += 1
                Next
                .UsedRange.Font.Name = AppMain.DefaultFontName
                .UsedRange.Font.Size = AppMain.DefaultFontSize
                With .Range(0, 0, 0, 5)
                    .Merge()
                    .Font.Bold = True
                    .Font.Size = 14
                    .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                    .VerticalAlignment = SpreadsheetGear.VAlign.Center
                End With
                With .Range(1, 0, 1, 5)
                    .Merge()
                    .Font.Italic = True
                    .Font.Size = 11
                    .HorizontalAlignment = SpreadsheetGear.HAlign.Center
                    .VerticalAlignment = SpreadsheetGear.VAlign.Center
                End With
                With .Range(2, 0, 2, 5)
                    .Merge()
                    .Font.Italic = True
                    .Font.Size = 11
                    .HorizontalAlignment = SpreadsheetGear.HAlign.Right
                    .VerticalAlignment = SpreadsheetGear.VAlign.Center
                End With
                RenreDex.SG.mSGFunctions.SetBorders_Common(.Range(4, 0, RowIndex - 1, 5))
                ' Columns are autofitted and then widened by 10%. Width is read and set through
                ' row 5, but it applies to the whole column.
                .Range(4, 0, 4, 5).EntireColumn.AutoFit()
                For i As Integer = 0 To 5
                    .Cells(5, i).EntireColumn.ColumnWidth = .Cells(5, i).EntireColumn.ColumnWidth * 1.1
                Next i
                With .Range(4, 0, RowIndex - 1, 5)
                    .VerticalAlignment = SpreadsheetGear.VAlign.Top
                    .WrapText = True
                End With
                .Range(4, 0, RowIndex - 1, 0).HorizontalAlignment = SpreadsheetGear.HAlign.Center
                .Range(4, 3, RowIndex - 1, 3).HorizontalAlignment = SpreadsheetGear.HAlign.Center
                ' Prices are shown with thousands separators and one decimal, so 1234567 is shown
                ' as "1,234,567.0".
                .Range(4, 4, RowIndex - 1, 4).NumberFormat = "###,###,##0.0"
                ' Minimum widths: 40 for the material name column and 20 for the notes column.
                If .Cells(5, 2).EntireColumn.ColumnWidth < 40 Then .Cells(5, 2).EntireColumn.ColumnWidth = 40
                If .Cells(5, 5).EntireColumn.ColumnWidth < 20 Then .Cells(5, 5).EntireColumn.ColumnWidth = 20
            End With
            ' Deletes each of the template's default sheets Sheet1 to Sheet3 when it is found,
            ' leaving only "Giá VL".
            oSheet = excelView.ActiveWorkbook.Worksheets("Sheet1")
            If oSheet IsNot Nothing Then oSheet.Delete()
            oSheet = excelView.ActiveWorkbook.Worksheets("Sheet2")
            If oSheet IsNot Nothing Then oSheet.Delete()
            oSheet = excelView.ActiveWorkbook.Worksheets("Sheet3")
            If oSheet IsNot Nothing Then oSheet.Delete()
            ' An .xlsx target currently holds the template bytes, so the workbook is saved in
            ' OpenXML format to a side file. An .xls target is saved in place.
            If strFileExcel.EndsWith(".xlsx") Then
                excelView.ActiveWorkbook.SaveAs(strFileExcel & ".tmp.xlsx", SpreadsheetGear.FileFormat.OpenXMLWorkbook)
            Else
                excelView.ActiveWorkbook.Save()
            End If
            Finally
                ' Runs whether saving succeeds or fails, so the lock taken before opening is
                ' always released and the view disposed.
                excelView.ReleaseLock()
                excelView.Dispose()
            End Try
            ' The short pause comes after the view is disposed and before the side file replaces
            ' the target.
            System.Threading.Thread.Sleep(100)
            If strFileExcel.EndsWith(".xlsx") Then
                Try
                    If IO.File.Exists(strFileExcel & ".tmp.xlsx") Then
                        ' Errors from the swap are passed to the outer handler, so no success
                        ' message shows if the rename fails.
                        If IO.File.Exists(strFileExcel) Then Kill(strFileExcel)
                        Rename(strFileExcel & ".tmp.xlsx", strFileExcel)
                    End If
                Catch
                    Throw
                End Try
            End If

            ' Opens the file with the system's default program if asked; a failure to launch is
            ' ignored.
            If MsgBox("Đã xuất giá TB ra file Excel thành công. Bạn có muôn mở file Excel ngay bây giờ hay không?", MsgBoxStyle.Information + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                Try
                    System.Diagnostics.Process.Start(strFileExcel)
                Catch ex As Exception

                End Try
            End If
            oSheet = Nothing
            excelView = Nothing
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaVL.mnu_SaveExcel_Click")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Searches from the current position, downward by default, by delegating to _Find.
    ''' </summary>
    Friend Function Find(ByVal keyword As String, Optional ByVal FindDown As Boolean = True) As Boolean
        Return _Find(keyword, FindDown)
    End Function

End Class
