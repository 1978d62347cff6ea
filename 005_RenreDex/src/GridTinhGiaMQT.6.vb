' Context-menu and checkbox handlers for the machine-pricing grid edit each machine's norm: its
' operators (NC), its fuels (NL) and its cost figures. A machine's norm is read back from the grid
' as a text string: the machine row, a fixed block of six rows, then its NC/NL rows up to the next
' machine row. Add and delete handlers load that string into a cDMMay, change it, and write it to
' mMays twice. They then save DGCollect, refill and redraw the grid, and enable the toolbar save
' button. Copy/paste moves the same string through the clipboard, compressed with a fixed key
' string, and paste unpacks it into DGCollect.
Imports System.ComponentModel
Imports EtaData = MiraLio.EtaData
Imports EtaMath = MiraLio.EtaMath
Imports BrameNix
Imports ElriNia
Imports FenveVia.Compression.CompressFuns
Imports MivaTix
Imports RenreDex.Zendaria.Mays
Imports RenreDex.ToolBar

Partial Public Class GridTinhGiaMQT
    Inherits UserControl


#Region "Menu Con máy"

    ''' <summary>
    ''' Adds an operator to the machine above the selected row. The change is persisted only when
    ''' ThoLais_Add reports success, and it starts with a norm of 1.
    ''' </summary>
    Private Sub mnu_NCThem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_NCThem.Click
        Try
            Dim MayRow = PrevMayRow(RangeSelected.RowIndex)
            If MayRow Is Nothing Then Exit Sub
            Dim vMSVT As String = MayRow("MSVT")
            If vMSVT = "" Then Exit Sub
            ' The norm is rebuilt from the grid cells rather than read from storage, so unsaved
            ' edits shown in the grid are carried into the new norm.
            Dim ChuoiDinhMucMay As String = GetChuoiDinhMucMay(MayRow)
            Dim DMMay As New cDMMay(ChuoiDinhMucMay)

            'Chọn vt
            Dim frm As New frmTraVT
            ' The insert and replace options are disabled so the picker can only return a chosen
            ' item. LoaiHP limits it to the NC group.
            frm.ChuoiTimKiem = ""
            frm.LoaiHP = "NC"
            frm.opt_Insert.Enabled = False
            frm.opt_ThayThe.Enabled = False
            frm.ShowDialog()
            Dim ChuoiVTChon As cVatTu = frm.ChuoiVTChon
            frm.Dispose()
            ' A cancelled picker leaves ChuoiVTChon as Nothing, and nothing is changed.
            If ChuoiVTChon Is Nothing Then Exit Sub

            'Thêm thợ lái vào định mức
            If DMMay.ThoLais_Add(ChuoiVTChon.MSVT, 1) Then
                'Ghi DMMay vào nguồn dữ liệu
                mMays.ChuoiDinhMucMay(MyCT, vMSVT, _VanBanTinhGiaCM) = DMMay.ToChuoiDinhMucMay
                ' The norm string is stored under two keys, once with MyCT and once without, so
                ' both lookups see the same norm.
                mMays.ChuoiDinhMucMay(vMSVT, _VanBanTinhGiaCM) = DMMay.ToChuoiDinhMucMay
                DGCollect.Save("", True)

                'Tính toán lại
                FillData()
                Draw()
            End If

            mToolBar.EnableSaveButton(True)
        Catch ex As Exception
            mEEr.Report(ex, "GridTinhGiaM.mnu_NCThem_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a fuel to the machine above the selected row with a norm of 0. Unlike the operator
    ''' case, the result of NhienLieus_Add is not checked, so the norm is always rewritten.
    ''' </summary>
    Private Sub mnu_NLThem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_NLThem.Click
        Try
            Dim MayRow = PrevMayRow(RangeSelected.RowIndex)
            If MayRow Is Nothing Then Exit Sub
            Dim vMSVT As String = MayRow("MSVT")
            If vMSVT = "" Then Exit Sub
            Dim ChuoiDinhMucMay As String = GetChuoiDinhMucMay(MayRow)
            Dim DMMay As New cDMMay(ChuoiDinhMucMay)

            'Chọn vt
            Dim frm As New frmTraVT
            frm.ChuoiTimKiem = ""
            frm.LoaiHP = "NL"
            frm.opt_Insert.Enabled = False
            frm.opt_ThayThe.Enabled = False
            frm.ShowDialog()
            Dim ChuoiVTChon As cVatTu = frm.ChuoiVTChon
            frm.Dispose()
            If ChuoiVTChon Is Nothing Then Exit Sub

            'Thêm NL vào định mức
            DMMay.NhienLieus_Add(ChuoiVTChon.MSVT, 0)

            'Ghi DMMay vào nguồn dữ liệu
            mMays.ChuoiDinhMucMay(MyCT, vMSVT, _VanBanTinhGiaCM) = DMMay.ToChuoiDinhMucMay
            mMays.ChuoiDinhMucMay(vMSVT, _VanBanTinhGiaCM) = DMMay.ToChuoiDinhMucMay
            DGCollect.Save("", True)

            'Tính toán lại
            FillAndDraw()

            mToolBar.EnableSaveButton(True)
        Catch ex As Exception
            mEEr.Report(ex, "GridTinhGiaM.mnu_NLThem_Click", "", Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' Handles both delete items. Operators are removed by position, because the same worker code
    ''' may appear more than once. Fuels are removed by their code.
    ''' </summary>
    Private Sub mnu_NCNLXoa_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_NCXoa.Click, mnu_NLXoa.Click
        Try
            Dim MayRow = PrevMayRow(RangeSelected.RowIndex)
            If MayRow Is Nothing = False Then
                Dim RowVT = DataRow(RangeSelected.RowIndex)
                Dim vMaMay As String = Converts.ToStr(MayRow("MSVT"), "")
                Dim vNhom As String = Converts.ToStr(RowVT("Nhom"), "")
                Dim vMSVT As String = Converts.ToStr(RowVT("MSVT"), "")
                If vMaMay <> "" And vMSVT <> "" Then

                    Dim ChuoiDinhMucMay As String = GetChuoiDinhMucMay(MayRow)
                    Dim DMMay As New cDMMay(ChuoiDinhMucMay)

                    'Tìm NC/NL
                    Dim Res As Boolean = False
                    If vNhom = "NC" Then
                        ' The operator index is its offset past the six fixed rows under the
                        ' machine. For a machine at RowIndex 10, an operator at RowIndex 17 gives
                        ' 17 - (10 + 6) = 1. This only matches when operator rows come before fuel
                        ' rows in the block.
                        Dim FindThoLai As Integer = RowVT("RowIndex") - (MayRow("RowIndex") + 6)
                        If FindThoLai >= 0 Then
                            Res = DMMay.ThoLais_RemoveAt(FindThoLai)
                        End If
                    ElseIf vNhom = "NL" Then
                        Res = DMMay.NhienLieus_Remove(vMSVT)
                    End If

                    'Ghi DMMay vào nguồn dữ liệu
                    If Res Then
                        mMays.ChuoiDinhMucMay(MyCT, vMaMay, _VanBanTinhGiaCM) = DMMay.ToChuoiDinhMucMay
                        mMays.ChuoiDinhMucMay(vMaMay, _VanBanTinhGiaCM) = DMMay.ToChuoiDinhMucMay
                        DGCollect.Save("", True)

                        'Tính toán lại
                        FillAndDraw()
                    End If
                End If
            End If
            mToolBar.EnableSaveButton(True)
        Catch ex As Exception
            mEEr.Report(ex, "GridTinhGiaM.mnu_NCNLXoa_Click", "", Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' Sets the enabled state and captions of the menu items from the row under the selection, just
    ''' before the menu shows.
    ''' </summary>
    Private Sub CMS_Grid_Opening(ByVal sender As Object, ByVal e As CancelEventArgs) Handles CMS_Grid.Opening
        Try
            If RangeSelected Is Nothing Then Exit Sub

            mnu_PasteDMMay.Enabled = False

            mnu_NCXoa.Enabled = False
            mnu_NLXoa.Enabled = False

            mnu_NCXoa.Text = "Xóa nhân công lái máy"
            mnu_NLXoa.Text = "Xóa nhiên liệu"

            Dim s As String
            Dim VTRow = DataRow(RangeSelected.RowIndex)
            If VTRow Is Nothing = False Then
                With VTRow
                    ' The NC or NL group of the selected row decides which delete item is offered,
                    ' and the item's caption quotes that row's TenVT.
                    s = Converts.ToStr(DataRow(RangeSelected.RowIndex)("Nhom"), "")
                    If s = "NC" Then
                        mnu_NCXoa.Text = "Xóa thợ lái: """ & .Item("TenVT") & """"
                        mnu_NCXoa.Enabled = True
                    ElseIf s = "NL" Then
                        mnu_NLXoa.Text = "Xóa nhiên liệu: """ & .Item("TenVT") & """"
                        mnu_NLXoa.Enabled = True
                    End If
                End With
            End If

            s = ""
            Dim MayRow = PrevMayRow(RangeSelected.RowIndex)
            ' Without a machine row above the selection, none of the machine-level actions apply.
            ' The add captions then quote an empty name.
            If MayRow Is Nothing Then
                mnu_NCThem.Enabled = False
                mnu_NLThem.Enabled = False
                mnu_ReportErr.Enabled = False

                mnu_CopyDMMay.Enabled = False
                mnu_PasteDMMay.Enabled = False
            Else
                s = Converts.ToStr(MayRow("TenVT"), "")
                mnu_NCThem.Enabled = True
                mnu_NLThem.Enabled = True
                mnu_ReportErr.Enabled = True

                mnu_CopyDMMay.Enabled = True
                mnu_PasteDMMay.Enabled = True
            End If
            mnu_NCThem.Text = "Thêm nhân công lái cho """ + s + """"
            mnu_NLThem.Text = "Thêm nhiên liệu cho """ + s + """"

            'PasteDMMay
            s = Converts.ToStr(Clipboard.GetText(), "")
            If s <> "" Then
                ' Text copied from anywhere else usually decompresses to an empty string with this
                ' key, and that keeps paste disabled.
                s = DeCompressString(s, "asjdkhausd786a879aodjasld")
                mnu_PasteDMMay.Enabled = mnu_PasteDMMay.Enabled AndAlso s <> ""
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridTinhGiaM.CMS_Grid_Opening", "", Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' Vẽ lại ...
    ''' </summary>
    Public Sub RefreshMe()
        Draw()
    End Sub

    Private Sub chk_TuTinhGiaNC_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chk_TuTinhGiaNC.CheckedChanged
        ' MeLoadOK stops recalculation while the control is still loading.
        If MeLoadOK = False Then Exit Sub
        Try
            'Tính toán lại
            FillAndDraw()
        Catch ex As Exception
            mEEr.Report(ex, "chk_TuTinhGiaNC_CheckedChanged", "", Nothing)
        End Try
    End Sub

    Private Sub chk_HienMSVT_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chk_HienMSVT.CheckedChanged
        If MeLoadOK = False Then Exit Sub
        ' Only the display changes here, so a redraw is enough and no data is recomputed.
        Draw()
    End Sub


    Private Sub Pic_Main_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Pic_Main.Click

    End Sub

    Private Sub mnu_TDNL_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_TDNL.Click
        Try
            ' After the dialog opened by ShowForms_TDVT(3) closes, the grid is refilled and
            ' redrawn to pick up any changes.
            ShowForms_TDVT(3)
            FillData()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridBGCM.mnu_TDNL_Click", "", Nothing)
        End Try
    End Sub


#End Region


#Region "Lấy chuoi dinh muc cua may"

    ''' <summary>
    ''' Overload for a grid row index. It finds the machine row above that row, returns its code
    ''' through MSVT (empty when there is no machine), and builds the norm string.
    ''' </summary>
    Private Function GetChuoiDinhMucMay(ByVal row As Integer, ByRef MSVT As String) As String
        Dim MayRow = PrevMayRow(row)
        MSVT = "" : If MayRow Is Nothing = False Then MSVT = MiraLio.Converts.GetCellValue(MayRow, Me.ColIndex_MSVT, "", False)
        GetChuoiDinhMucMay = GetChuoiDinhMucMay(MayRow)
        MayRow = Nothing
    End Function

    ''' <summary>
    ''' Rebuilds a machine's norm string from the grid. The header is
    ''' "NguyenGia;SoCaTrenNam;HSThuHoi;CPKhauHao;CPSuaChua;CPKhac///", followed by items of the
    ''' form ";code;norm;C;NC|NL;;", with "\\\" placed before every item after the first. Returns ""
    ''' when there is no machine, no code, too few rows, or an exception.
    ''' </summary>
    Private Function GetChuoiDinhMucMay(ByVal MayDR As DataRow) As String
        Try
            If MayDR Is Nothing Then Return ""

            Dim RangeA1 As New MiraLio.WelroVan.Range(-1, -1, 0, 0)

            Dim iMSVT As String = MayDR(Me.ColIndex_MSVT)
            Dim iRowIndex As Integer = MayDR("RowIndex")

            ' The code cell text is parsed through a Range, and an empty parsed value means the
            ' row carries no usable machine code.
            RangeA1.FromStr(1, 1, iMSVT)
            If Converts.ToStr(RangeA1.Value, "").ToUpper() = "" Then Return ""

            'Cac row tu may tro xuong, sap xep theo RowIndex
            Dim VTRows As DataRow() = _Data.Select("RowIndex>=" & iRowIndex, "RowIndex")
            If VTRows Is Nothing Then Return ""
            ' The machine row plus six fixed rows is the minimum block. With fewer rows, the fixed
            ' offsets used below would fall outside the array.
            If VTRows.Length < 7 Then Return ""

            'Lay o Gia va o So ca tren nam: VTRows(0)
            Dim h(1) As Double ' Nguyên giá: h(0), Số ca trên năm: h(1)
            ' Fixed layout: row 0 is the machine itself (price and shifts per year). Row 2 holds
            ' the depreciation percent in DinhMuc and the recovery factor in HSPhu. Row 3 holds
            ' the repair percent and row 4 the other-cost percent. Rows 1 and 5 are not read.
            h(0) = GetCellValueFromText(VTRows(0).Item(ColIndex_Gia), ColIndex_Gia)
            h(1) = GetCellValueFromText(VTRows(0).Item(ColIndex_SoCaTrenNam), ColIndex_SoCaTrenNam)
            Dim h1(4) As Double ' CPKhauHao: h1(1), HSThuHoi: h1(2), CPSuaChua: h1(3), CPKhac: h1(4)
            ' Percent cells are turned into fractions and rounded to 6 places. For example, 12
            ' becomes 0.12 and 5.5 becomes 0.055.
            h1(1) = EtaMath.mMath.Round(GetCellValueFromText(VTRows(2).Item(ColIndex_DinhMuc), ColIndex_DinhMuc) / 100, 6)
            h1(2) = EtaMath.mMath.Round(GetCellValueFromText(VTRows(2).Item(ColIndex_HSPhu), ColIndex_HSPhu), 6)
            h1(3) = EtaMath.mMath.Round(GetCellValueFromText(VTRows(3).Item(ColIndex_DinhMuc), ColIndex_DinhMuc) / 100, 6)
            h1(4) = EtaMath.mMath.Round(GetCellValueFromText(VTRows(4).Item(ColIndex_DinhMuc), ColIndex_DinhMuc) / 100, 6)
            ' Field order puts HSThuHoi before CPKhauHao, which differs from the array order.
            ' UpdateDMMayFrom_ChuoiDinhMuc reads the fields back in this string order.
            Dim lichs As String = CStr(h(0)) + ";" + CStr(h(1)) + ";" + CStr(h1(2)) + ";" + CStr(h1(1)) + ";" + CStr(h1(3)) + ";" + CStr(h1(4)) + "///"

            'Lay tho lai va nhien lieu
            Dim tmpsTho As String = ""
            Dim dlm As String
            Dim ss As String
            Dim mavt As String
            Dim dinhmuc As Double
            ' Rows from index 6 onward are this machine's operators and fuels. Rows of any other
            ' group are skipped.
            For i As Integer = 6 To VTRows.Length - 1 'Theo thứ tự mặc định, 6 row có sẵn

                Dim dr As DataRow = VTRows(i)
                ss = dr(ColIndex_Nhom)
                dlm = ""
                If ss = "NC" Then
                    dlm = "NC"
                ElseIf ss = "NL" Then
                    dlm = "NL"
                ElseIf ss = "M" Then
                    ' The next machine's row ends this machine's block.
                    Exit For
                End If

                If dlm <> "" Then
                    mavt = GetCellValueFromText(dr(ColIndex_MSVT), ColIndex_MSVT)
                    If mavt <> "" Then
                        dinhmuc = GetCellValueFromText(dr(ColIndex_DinhMuc), ColIndex_DinhMuc)

                        ' With a dot decimal separator, a worker N1 with norm 1 followed by a fuel
                        ' F1 with norm 2.5 appends ";N1;1;C;NC;;\\\;F1;2.5;C;NL;;" after "///".
                        tmpsTho = ";" + mavt + ";" + CStr(dinhmuc) + ";" + "C" + ";" + dlm + ";" + ";"

                        'Them vao chuoi lich su
                        lichs += IIf(lichs.EndsWith("///"), tmpsTho, "\\\" + tmpsTho)
                    End If
                End If
                dr = Nothing

            Next

            GetChuoiDinhMucMay = lichs
        Catch ex As Exception
            mEEr.Report(ex, "GridTinhGiaM.GetChuoiDinhMucMay", "", Nothing)
            GetChuoiDinhMucMay = ""
        End Try
    End Function


#End Region


#Region "Copy/Paste dinh muc may"

    Private Sub mnu_ReportErr_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_ReportErr.Click
        Try
            ' Opens ConstDefinition.HomePage through the shell. Any failure to start it is
            ' ignored.
            Process.Start(ConstDefinition.HomePage)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds the same norm string as GetChuoiDinhMucMay, but asks first when a cost figure is
    ''' zero. It then puts the compressed string on the clipboard for mnu_PasteDMMay_Click.
    ''' </summary>
    Private Sub mnu_CopyDMMay_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_CopyDMMay.Click
        Try
            If RangeSelected Is Nothing Then Exit Sub
            Dim MayRow = PrevMayRow(RangeSelected.RowIndex)
            If MayRow Is Nothing Then Exit Sub
            Dim RangeA1 As New MiraLio.WelroVan.Range(-1, -1, 0, 0)

            Dim iMSVT As String = MayRow(ColIndex_MSVT)
            Dim iRowIndex As Integer = MayRow("RowIndex")

            RangeA1.FromStr(1, 1, iMSVT)
            If Converts.ToStr(RangeA1.Value, "").ToUpper() = "" Then Exit Sub

            'Cac row tu may tro xuong, sap xep theo RowIndex
            Dim VTRows As DataRow() = _Data.Select("RowIndex>=" & iRowIndex, "RowIndex")
            If VTRows Is Nothing Then Exit Sub
            If VTRows.Length < 7 Then Exit Sub

            'Lay o Gia va o So ca tren nam: VTRows(0)
            Dim h(1) As Double ' Nguyên giá: h(0), Số ca trên năm: h(1)
            h(0) = GetCellValueFromText(VTRows(0).Item(ColIndex_Gia), ColIndex_Gia)
            h(1) = GetCellValueFromText(VTRows(0).Item(ColIndex_SoCaTrenNam), ColIndex_SoCaTrenNam)
            Dim h1(4) As Double ' CPKhauHao: h1(1), HSThuHoi: h1(2), CPSuaChua: h1(3), CPKhac: h1(4)
            h1(1) = EtaMath.mMath.Round(GetCellValueFromText(VTRows(2).Item(ColIndex_DinhMuc), ColIndex_DinhMuc) / 100, 6)
            h1(2) = EtaMath.mMath.Round(GetCellValueFromText(VTRows(2).Item(ColIndex_HSPhu), ColIndex_HSPhu), 6)
            h1(3) = EtaMath.mMath.Round(GetCellValueFromText(VTRows(3).Item(ColIndex_DinhMuc), ColIndex_DinhMuc) / 100, 6)
            h1(4) = EtaMath.mMath.Round(GetCellValueFromText(VTRows(4).Item(ColIndex_DinhMuc), ColIndex_DinhMuc) / 100, 6)
            ' HSThuHoi is not checked here. The message names only the first zero field, in this
            ' order.
            If h(0) = 0 Or h(1) = 0 Or h1(1) = 0 Or h1(3) = 0 Or h1(4) = 0 Then
                Dim s As String = ""
                If h(0) = 0 Then
                    s = "Nguyên giá"
                ElseIf h(1) = 0 Then
                    s = "Số ca trên năm"
                ElseIf h1(1) = 0 Then
                    s = "CP khấu hao"
                ElseIf h1(3) = 0 Then
                    s = "CP sửa chữa"
                ElseIf h1(4) = 0 Then
                    s = "CP khác"
                End If
                ' Any answer other than Yes, including Cancel, stops the copy and leaves the
                ' clipboard unchanged.
                If MsgBox(s + " bằng 0. Bạn có muốn tiếp tục Copy hay không?", MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNoCancel) <> MsgBoxResult.Yes Then Exit Sub
            End If
            Dim lichs As String = CStr(h(0)) + ";" + CStr(h(1)) + ";" + CStr(h1(2)) + ";" + CStr(h1(1)) + ";" + CStr(h1(3)) + ";" + CStr(h1(4)) + "///"

            'Lay tho lai va nhien lieu
            Dim tmpsTho As String = ""
            Dim dlm As String
            Dim ss As String
            Dim mavt As String
            Dim dinhmuc As Double
            For i As Integer = 6 To VTRows.Length - 1 'Theo thứ tự mặc định, 6 row có sẵn

                Dim dr As DataRow = VTRows(i)
                ss = dr(ColIndex_Nhom)
                dlm = ""
                If ss = "NC" Then
                    dlm = "NC"
                ElseIf ss = "NL" Then
                    dlm = "NL"
                ElseIf ss = "M" Then
                    Exit For
                End If

                If dlm <> "" Then
                    mavt = GetCellValueFromText(dr(ColIndex_MSVT), ColIndex_MSVT)
                    If mavt <> "" Then
                        dinhmuc = GetCellValueFromText(dr(ColIndex_DinhMuc), ColIndex_DinhMuc)

                        tmpsTho = ";" + mavt + ";" + CStr(dinhmuc) + ";" + "C" + ";" + dlm + ";" + ";"

                        'Them vao chuoi lich su
                        lichs += IIf(lichs.EndsWith("///"), tmpsTho, "\\\" + tmpsTho)
                    End If
                End If
                dr = Nothing
            Next
            ' Compressed with the same key string that CMS_Grid_Opening and paste use to
            ' decompress it.
            lichs = CompressString(lichs, "asjdkhausd786a879aodjasld")
            Clipboard.SetText(lichs)

        Catch ex As Exception
            mEEr.Report(ex, "mnu_CopyDMMay_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Applies a copied norm to the machine above the selection. The values go into DGCollect, and
    ''' the raw string goes into mMays under the MyCT key only. Then the grid is recomputed.
    ''' </summary>
    Private Sub mnu_PasteDMMay_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_PasteDMMay.Click
        Try
            If RangeSelected Is Nothing Then Exit Sub
            Dim MayRow = PrevMayRow(RangeSelected.RowIndex)
            If MayRow Is Nothing Then Exit Sub
            Dim RangeA1 As New MiraLio.WelroVan.Range(-1, -1, 0, 0)

            Dim iMSVT As String = MayRow(ColIndex_MSVT)
            Dim iRowIndex As Integer = MayRow("RowIndex")

            RangeA1.FromStr(1, 1, iMSVT)

            Dim MSVTMay As String = Converts.ToStr(RangeA1.Value, "").ToUpper
            If MSVTMay = "" Then Exit Sub

            Dim ss As String = Converts.ToStr(Clipboard.GetText(), "").Trim

            If ss = "" Then Exit Sub
            ' A result of "" after decompression means the clipboard did not hold a norm string,
            ' and nothing is changed.
            ss = DeCompressString(ss, "asjdkhausd786a879aodjasld")
            If ss = "" Then Exit Sub

            'Update vào nguồn
            UpdateDMMayFrom_ChuoiDinhMuc(MSVTMay, _VanBanTinhGiaCM, ss)
            If ss <> "" Then
                mMays.ChuoiDinhMucMay(MyCT, MSVTMay, _VanBanTinhGiaCM) = ss
            End If

            'Tính toán lại
            FillAndDraw()

            mToolBar.EnableSaveButton(True)
        Catch ex As Exception
            mEEr.Report(ex, "mnu_PasteDMMay_Click", "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Splits a norm string at "///" into the cost header and the item list. The header is written
    ''' to the machine's VTInfos hash, and the item list to the unit price entry containing the
    ''' machine. Key names are suffixed with VanBan. The function returns True for any non-empty
    ''' inputs that do not throw, even when the split does not give two parts.
    ''' </summary>
    Private Function UpdateDMMayFrom_ChuoiDinhMuc(ByVal MSVT As String, ByVal VanBan As String, ByVal ChuoiDinhMuc As String) As Boolean
        Try
            If MSVT = "" Then Return False
            If ChuoiDinhMuc = "" Then Return False

            'B1: Tách cdm
            If ChuoiDinhMuc <> "" Then
                Dim vVTs() As String = Split(ChuoiDinhMuc, "///")
                ' Exactly one "///" is expected. Otherwise nothing is written.
                If vVTs.Length = 2 Then
                    ' The "\\\" item separators are swapped for ConstDefinition.sp_iDataRow before
                    ' the list is passed to SetDM.
                    vVTs(1) = vVTs(1).Replace("\\\", ConstDefinition.sp_iDataRow) 'doi de ko crash chuoi co 3 dau \\\

                    'B2: Gan ketqua vao thong tin may va don gia
                    Dim res As Boolean = False
                    Dim vInfos() As String = Split(vVTs(0), ";")
                    ' The six header fields map in copy order: price, shifts per year, recovery
                    ' factor, depreciation, repair, other. A field that does not parse becomes 0.
                    If vInfos.Length = 6 Then
                        Dim hMay As EtaData.StringHash = DGCollect.VTInfos(MSVT)
                        ' A machine with no VTInfos entry yet gets a new hash, so the costs are
                        ' still recorded.
                        If hMay Is Nothing Then hMay = New EtaData.StringHash("")
                        hMay("NguyenGia" + VanBan, "", True) = Converts.ToDbl(vInfos(0), 0)
                        hMay("SoCaTrenNam" + VanBan, "", True) = Converts.ToDbl(vInfos(1), 0)
                        hMay("HSThuHoi" + VanBan, "", True) = Converts.ToDbl(vInfos(2), 0)
                        hMay("CPKhauHao" + VanBan, "", True) = Converts.ToDbl(vInfos(3), 0)
                        hMay("CPSuaChua" + VanBan, "", True) = Converts.ToDbl(vInfos(4), 0)
                        hMay("CPKhac" + VanBan, "", True) = Converts.ToDbl(vInfos(5), 0)
                        DGCollect.VTInfos(MSVT) = hMay
                        res = True
                    End If

                    'Them vao DG.Datum
                    Dim dg_Key As String = DGCollect.FindDonGiaContains(MSVT)
                    If dg_Key Is Nothing = False Then
                        DGCollect.Item(dg_Key).SetDM(MSVT + VanBan, vVTs(1))
                        res = True
                    End If

                    'ghi dgct
                    If res Then DGCollect.Save("", True)

                    Return True
                End If
            End If
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "UpdateDMMayFrom_ChuoiDinhMuc", "", Nothing)
            Return False
        End Try
    End Function

#End Region

End Class
