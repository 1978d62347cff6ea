' Builds the labour-wage table behind this grid and decides which worker groups and allowance
' columns are visible. For each labour code it computes the base wage, the allowances, the monthly
' total and the daily wage. FillData first sets the wage-document choice in ucs_LuongNCs while its
' change handler is locked, then hands over to _FillData; FillAndDraw refills and then redraws.
' Settings live in the shared AppMain.MyGD object: the document code, allowance coefficients,
' saved column widths, and the NC_GiaTrucTieps dictionary that FillDataRow adds daily rates to.
' Rows are keyed by RowIndex, and their Height column hides a row at -1 and shows it at 0.
Imports EtaImport
Imports MiraLio
Imports MiraLio.WelroVan
Imports BrameNix
Imports BrameNix.Enums
Imports BrameNix.Converts
Imports BrameNix.ConstDefinition

Partial Class GridTinhGiaNCQT
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents mnu_TachNCXLvaLM As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pn_ChonVungDDEELL As System.Windows.Forms.Panel
    Friend WithEvents cb_ChonVung_QuanHuyen As System.Windows.Forms.ComboBox
    Friend WithEvents cb_ChonVung_TinhTP As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ucs_LuongNCs As RenreDex.uComboSelect
    Friend WithEvents cb_ChonVung_XaPhuong As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents cbLuongCBSelector As CyriTix.LuongCB.Selector

#Region "Lưu dữ liệu"
    ''' <summary>
    ''' Refills before drawing so the grid reflects settings just changed, such as the group-split
    ''' menu.
    ''' </summary>
    Public Sub FillAndDraw()
        _FillData()
        Me.Draw()
    End Sub

    Friend Property MyParent As uNhanCongQT

    ''' <summary>
    ''' A zero width stays zero so a hidden column stays hidden. Any other width gets
    ''' cColumn.hightScreen added, so a stored 80 becomes 80 + hightScreen.
    ''' </summary>
    Private ReadOnly Property ColWidth(ByVal index As Integer) As Integer
        Get
            If ColWidths(index) = 0 Then Return ColWidths(index)
            Return ColWidths(index) + cColumn.hightScreen
        End Get
    End Property

    'DataSource
    Private Sub DataClear()
        '----------------------------------
        ' Định dạng DataColumnHeader
        '----------------------------------
        _Data = New DataTable
        ' Column order must match NewRowArr's array order, because Rows.Add maps values by
        ' position. Only RowIndex and Height are integers, and RowIndex is made the primary key so
        ' Rows.Find can locate a row.
        _Data.Columns.Add("State", Type.GetType("System.String"))
        _Data.Columns.Add("STT", Type.GetType("System.String"))
        _Data.Columns.Add("MSVT", Type.GetType("System.String"))
        _Data.Columns.Add("TenVT", Type.GetType("System.String"))
        _Data.Columns.Add("DVTinh", Type.GetType("System.String"))
        _Data.Columns.Add("HSLuong", Type.GetType("System.String"))
        _Data.Columns.Add("LuongCB", Type.GetType("System.String"))
        _Data.Columns.Add("PCKhuVuc", Type.GetType("System.String"))
        _Data.Columns.Add("PCLuuDong", Type.GetType("System.String"))
        _Data.Columns.Add("TrachNhiem", Type.GetType("System.String"))
        _Data.Columns.Add("DocHai", Type.GetType("System.String"))
        _Data.Columns.Add("LuongPhu", Type.GetType("System.String"))
        _Data.Columns.Add("KhoanTrucTiep", Type.GetType("System.String"))
        _Data.Columns.Add("KhongOnDinhSX", Type.GetType("System.String"))
        _Data.Columns.Add("PCThuHut", Type.GetType("System.String"))
        _Data.Columns.Add("TongLuong", Type.GetType("System.String"))
        _Data.Columns.Add("LuongNgayCong", Type.GetType("System.String"))
        _Data.Columns.Add("Nhom", Type.GetType("System.String"))
        _Data.Columns.Add("RowIndex", Type.GetType("System.Int32"))
        _Data.Columns.Add("Height", Type.GetType("System.Int32"))
        _Data.Columns.Add("LastTime", Type.GetType("System.String"))
        _Data.Columns.Add("MoreInfo", Type.GetType("System.String"))
        '----------------------------------
        ' Định dạng ParmaryKey
        '----------------------------------
        _Data.PrimaryKey = New DataColumn() {_Data.Columns.Item("RowIndex")}
    End Sub
    ''' <summary>
    ''' FillDataRow passes Doubles and an Integer STT into these String parameters, so the wage
    ''' figures are stored as text.
    ''' </summary>
    Private Function NewRowArr( _
       ByVal iState As String, ByVal iSTT As String, ByVal iMSVT As String, ByVal iTenVT As String, ByVal iDVTinh As String, ByVal iHSLuong As String _
       , ByVal iLuongCB As String, ByVal iPCKhuVuc As String, ByVal iPCLuuDong As String, ByVal iTrachNhiem As String, ByVal iDocHai As String _
       , ByVal iLuongPhu As String, ByVal iKhoanTrucTiep As String, ByVal iKhongOnDinhSX As String, ByVal iPCThuHut As String _
       , ByVal iTongLuong As String, ByVal iLuongNgayCong As String, ByVal iNhom As String _
       , ByVal iRowIndex As Integer, ByVal iHeight As Integer, ByVal iLastTime As String, ByVal iMoreInfo As String) As Object()
        Return New Object() {iState, iSTT, iMSVT, iTenVT, iDVTinh, iHSLuong, iLuongCB, iPCKhuVuc, iPCLuuDong, iTrachNhiem, iDocHai _
                             , iLuongPhu, iKhoanTrucTiep, iKhongOnDinhSX, iPCThuHut, iTongLuong, iLuongNgayCong, iNhom, iRowIndex, iHeight, iLastTime, iMoreInfo}
    End Function
    Public Property Data() As DataTable
        Get
            Return _Data
        End Get
        Set(ByVal Value As DataTable)
            _Data = Value
            ' A Nothing table is accepted as is. A table with no primary key gets RowIndex as its
            ' key, so DataRow's Find keeps working on tables built elsewhere.
            If _Data Is Nothing Then Exit Property
            Dim dk As Boolean = False
            If Not (_Data.PrimaryKey Is Nothing) Then dk = _Data.PrimaryKey.Length > 0
            If Not dk Then _Data.PrimaryKey = New DataColumn() {_Data.Columns.Item("RowIndex")}
        End Set
    End Property
    Private Property DataRow(ByVal RowIndex As Integer) As DataRow
        Get
            ' Looks up by the RowIndex primary key and returns Nothing when no row has that index.
            Return _Data.Rows.Find(RowIndex)
        End Get
        Set(ByVal value As DataRow)
            _Data.Rows.Find(RowIndex)
        End Set
    End Property
    Private ReadOnly Property RowCount As Integer
        Get
            If _Data Is Nothing Then Return 0
            Return _Data.Rows.Count
        End Get
    End Property
    Private ReadOnly Property LastRowIndex As Integer
        Get
            If _Data Is Nothing Then Return -1
            If _Data.Rows.Count = 0 Then Return -1
            ' Row indexes start at StartDataRow, so with StartDataRow 3 and 10 rows the last index
            ' is 12. A null or empty table gives -1.
            Return StartDataRow + _Data.Rows.Count - 1
        End Get
    End Property
    Friend ReadOnly Property Cell(ByVal R As DataRow, ByVal ColumnIndex As Integer, ByVal RangeStr As String) As Range
        Get
            ' Parses the cell's text into a Range at row 0 of the given column. A missing row
            ' yields Nothing.
            If R Is Nothing Then Return Nothing
            Dim Rangestr2 As String = ToStr(R.Item(ColumnIndex), "")
            Dim r1 As New Range(-1, -1, 0, 0)
            r1.FromStr(0, ColumnIndex, Rangestr2)
            Return r1
        End Get
    End Property

    Private Function PrevMayRow(ByVal RowIndex As Integer) As DataRow
        If _Data Is Nothing Then Return Nothing
        ' Sorting by RowIndex descending puts the closest 'NC' row at or before RowIndex first.
        ' With NC rows at 2 and 5, asking for 6 returns row 5.
        Dim Rs() As DataRow = _Data.Select("(RowIndex<=" & RowIndex & ")AND(Nhom='NC')", "RowIndex DESC")
        If Rs Is Nothing Then Return Nothing
        If Rs.Length = 0 Then Return Nothing
        Return Rs(0)
    End Function
    ''' <summary>
    ''' The input must split into exactly three parts (code, name, unit) with a non-empty code;
    ''' otherwise it returns False and adds nothing. RowIndex is ByRef and advances only after a row
    ''' is added, so the caller's counter points at the next free slot.
    ''' </summary>
    Private Function FillDataRow(ByVal MSVT_TenVT_DVTinh As String, ByVal STT As Integer, ByRef RowIndex As Integer _
                                 , ByVal LuongTTChung As Double, ByVal LuongTTVung As Double, ByVal Nhom As String) As Boolean
        If MSVT_TenVT_DVTinh = "" Then Return False
        Dim v() As String = Split(MSVT_TenVT_DVTinh, ConstDefinition.sp_iDataRow)
        If v.Length <> 3 Then Return False
        Dim strMSVT As String = v(0)
        If strMSVT = "" Then Return False
        Dim strTenVT As String = v(1)
        Dim StrDVTinh As String = v(2)

        ' The salary coefficient depends on which wage document is currently selected.
        Dim HSLuong As Double = Zendaria.NhanCongs.mNhanCongs.GetHSLuong(strMSVT, _VanBanTinhGiaNC)

        'Kiểm tra-> thành lập để tính toán
        Dim gd As Zendaria.ZendariaData.cGiaiDoan = AppMain.MyGD
        Dim LuongTTC As Double = LuongTTChung
        ' Allowances tied to the minimum wage use the regional wage instead of the general one
        ' when PCLuuDongTheoLuongTTVung is set.
        If AppMain.MyGD.PCLuuDongTheoLuongTTVung Then LuongTTC = LuongTTVung
        '-------------------------------------------------------------

        Dim LuongCB As Double = HSLuong * LuongTTVung
        Dim PCKhuVuc As Double = LuongTTC * gd.PCKhuVuc
        ' For these two documents the area allowance ignores gd.PCKhuVuc and uses the regional
        ' wage times _PCKhuVuc_TT012015.
        If isTT012015orTT052016 Then
            PCKhuVuc = (LuongTTVung * _PCKhuVuc_TT012015)
        End If
        Dim PCLD As Double = LuongTTC * gd.PCLuuDong
        Dim TrachNhiem As Double = LuongTTC * gd.TrachNhiem
        Dim DocHai As Double = LuongTTC * gd.PCDocHai
        ' These four amounts scale the base wage, while the four above scale the minimum wage
        ' LuongTTC.
        Dim LuongPhu As Double = LuongCB * gd.LuongPhu
        Dim KhoanTT As Double = LuongCB * gd.KhoanTrucTiep
        Dim KhongOnDinh As Double = LuongCB * gd.KhongOnDinhSX
        Dim PCT As Double = LuongCB * gd.PCThuHut
        Dim sumTongLuong As Double
        If isTT012015orTT052016 Then
            ' Document mode adds only the area coefficient, for example (2.0 + 0.2) × 1,000,000 =
            ' 2,200,000, and rounds it. The other allowances are still computed and stored but do
            ' not enter the total.
            sumTongLuong = (HSLuong + _PCKhuVuc_TT012015) * LuongTTVung
            sumTongLuong = EtaMath.mMath.Round(sumTongLuong)
        Else
            ' Outside document mode the total is the unrounded sum of the base wage and all eight
            ' allowances.
            sumTongLuong = LuongCB + PCKhuVuc + PCLD + TrachNhiem + DocHai + LuongPhu + KhoanTT + KhongOnDinh + PCT
        End If
        ' Divides the monthly total by the working days per month, so 2,600,000 over 26 days gives
        ' 100,000 before rounding.
        Dim TongLuongNgayCong As Double = EtaMath.mMath.Round(sumTongLuong / AppMain.MyGD.SoNgayCongTrenThang)
        _Data.Rows.Add(NewRowArr("", STT, strMSVT, strTenVT, StrDVTinh, HSLuong _
                                       , LuongCB, PCKhuVuc, PCLD, TrachNhiem, DocHai, LuongPhu, KhoanTT _
                                       , KhongOnDinh, PCT, sumTongLuong, TongLuongNgayCong, Nhom, RowIndex, 0, "", ""))
        ' The key is the trimmed upper-case code, then the name, then the unit. The first entry
        ' for a key wins. Because + binds tighter than &, a RowIndex of 4 stores ";Q5".
        Dim Key As String = Converts.ToStr(strMSVT.Trim.ToUpper & sp_iDataRow & strTenVT & sp_iDataRow & StrDVTinh, "")
        If Not AppMain.MyGD.NC_GiaTrucTieps.ContainsKey(Key) Then
            AppMain.MyGD.NC_GiaTrucTieps.Add(Key, TongLuongNgayCong & ";Q" & RowIndex + 1)
        End If
        ' Machine-operator rows also get a second entry whose key ends in the group name, so their
        ' rate can be looked up apart from a builder row with the same code.
        If Nhom = "NCLaiMay" Then
            Key = Key & sp_iDataRow & Nhom
            If Not AppMain.MyGD.NC_GiaTrucTieps.ContainsKey(Key) Then
                AppMain.MyGD.NC_GiaTrucTieps.Add(Key, TongLuongNgayCong & ";Q" & RowIndex + 1)
            End If
        End If
        RowIndex += 1
        Return True
    End Function
    Public Function FillData() As Boolean
        ' Changing ucs_LuongNCs.Text here must not fire its change handler, so the lock is held
        ' until the text is set.
        Lock_ucs_LuongNCs_SelectedIndexChanged = True
        If Not (AppMain.MyGD Is Nothing) Then
            Dim vbTinhGiaNC As String = AppMain.MyGD.VanBanTinhGiaNC
            ' An unset document defaults to TT052016, and the default is saved back into MyGD.
            If vbTinhGiaNC = "" Then
                vbTinhGiaNC = "TT052016"
                AppMain.MyGD.VanBanTinhGiaNC = vbTinhGiaNC
            End If
            ucs_LuongNCs.Text = Zendaria.NhanCongs.mNhanCongs.VanbanGiaNCs_GetValue(vbTinhGiaNC)
        End If
        ' Covers both a missing MyGD and a lookup that returned nothing.
        If ucs_LuongNCs.Text = "" Then
            ucs_LuongNCs.Text = "TT 15/2019/TT-BXD"
        End If
        Lock_ucs_LuongNCs_SelectedIndexChanged = False

        Return _FillData()
    End Function

    '----------------------------------
    ' Tính giá nhân công theo văn bản nào
    '----------------------------------
    Friend Property VanBanTinhGiaNC As String
        Get
            ' Loads the value from MyGD lazily while the cached value is empty. The setter writes
            ' both the cache and MyGD so they stay in step.
            If _VanBanTinhGiaNC = "" Then _VanBanTinhGiaNC = AppMain.MyGD.VanBanTinhGiaNC
            Return _VanBanTinhGiaNC
        End Get
        Set(value As String)
            _VanBanTinhGiaNC = value
            AppMain.MyGD.VanBanTinhGiaNC = value
        End Set
    End Property
    Friend ReadOnly Property isTT012015orTT052016 As Boolean
        Get
            ' Exact, case-sensitive match on the two document codes that use the simplified total.
            Return VanBanTinhGiaNC = "TT012015" OrElse VanBanTinhGiaNC = "TT052016"
        End Get
    End Property
#End Region

#Region "Ẩn hiện nhóm, các cột"
    ''' <summary>
    ''' Group 'NC' also covers 'NC0', and 'NCLaiMay' also covers 'NCL0'. Matching rows get Height 0
    ''' to show or -1 to hide. An empty group, or no matching rows, returns False; errors are
    ''' reported and also return False.
    ''' </summary>
    Private Function AnHienNhomNhanCong(ByVal Nhom As String, ByVal isShow As Boolean) As Boolean
        Try
            If Nhom = "" Then Exit Function
            If _Data Is Nothing Then Return False
            Dim StrSelect As String = "(Nhom='" & Nhom & "')"
            If Nhom = "NC" Then
                StrSelect = StrSelect & "OR(Nhom='NC0')"
            ElseIf Nhom = "NCLaiMay" Then
                StrSelect = StrSelect & "OR(Nhom='NCL0')"
            End If
            Dim Rows() As DataRow = _Data.Select(StrSelect)
            If Rows Is Nothing Then Return False
            If Rows.Length = 0 Then Return False
            Dim Height As Integer = IIf(isShow, 0, -1)
            For i As Integer = 0 To Rows.Length - 1
                Rows(i)("Height") = Height
            Next
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "GridTinhGiaNC.AnHienNhomNhanCong")
            Return False
        End Try
    End Function

    Private Sub _ShowHideColumns()
        ' In document mode these allowances do not enter the total, so their menus are disabled.
        mnu_PCLuuDongTheoLuongTTVung.Enabled = Not isTT012015orTT052016
        mnu_HienPCLD.Enabled = Not isTT012015orTT052016
        mnu_HienPCKV.Enabled = Not isTT012015orTT052016
        mnu_HienPCTN.Enabled = Not isTT012015orTT052016
        mnu_HienPCDH.Enabled = Not isTT012015orTT052016
        mnu_HienLuongPhu.Enabled = Not isTT012015orTT052016
        mnu_HienKhoanTT.Enabled = Not isTT012015orTT052016
        mnu_HienPCKoOnDinhSX.Enabled = Not isTT012015orTT052016
        mnu_HienPCThuHut.Enabled = Not isTT012015orTT052016

        ' The area-allowance box stays enabled in both modes. In document mode it is highlighted
        ' and is checked when the coefficient is positive; otherwise it is checked when the saved
        ' column width is positive.
        chk_PC_KhuVuc.Enabled = True
        If isTT012015orTT052016 Then
            chk_PC_KhuVuc.BackColor = Color.Yellow
            chk_PC_KhuVuc.Checked = (_PCKhuVuc_TT012015 > 0)
        Else
            chk_PC_KhuVuc.BackColor = Color.Transparent
            chk_PC_KhuVuc.Checked = (ToInt(AppMain.MyGD.getProperties("GridTinhGiaNC_ColWidth_PCKhuVuc", 0), 0) > 0)
        End If

        chk_PC_LuuDong.Enabled = Not isTT012015orTT052016
        chk_PC_TrachNhiem.Enabled = Not isTT012015orTT052016
        chk_PC_DocHai.Enabled = Not isTT012015orTT052016
        chk_PC_LuongPhu.Enabled = Not isTT012015orTT052016
        chk_PC_KhoanTT.Enabled = Not isTT012015orTT052016
        chk_PC_KhongOnDinhSX.Enabled = Not isTT012015orTT052016
        chk_PC_ThuHut.Enabled = Not isTT012015orTT052016
        ' Document mode shows LuongCB and PCKhuVuc only when the area coefficient is positive, and
        ' otherwise hides the whole LuongCB to PCThuHut range. This relies on those column indexes
        ' being contiguous in that order.
        If isTT012015orTT052016 Then
            If _PCKhuVuc_TT012015 > 0 Then
                ColWidths(ColIndex_LuongCB) = 80
                ColWidths(ColIndex_PCKhuVuc) = 70
                For iCol As Integer = ColIndex_PCLuuDong To ColIndex_PCThuHut
                    ColWidths(iCol) = 0
                Next
            Else
                For iCol As Integer = ColIndex_LuongCB To ColIndex_PCThuHut
                    ColWidths(iCol) = 0
                Next
            End If
        Else
            With AppMain.MyGD
                ' Outside document mode, widths come from saved properties. A default of 0 keeps
                ' PCKhuVuc, TrachNhiem, DocHai and PCThuHut hidden until the user saves a width.
                ColWidths(ColIndex_LuongCB) = ToInt(AppMain.MyGD.getProperties("GridTinhGiaNC_ColWidth_LuongCB", 80), 80)
                ColWidths(ColIndex_PCKhuVuc) = ToInt(AppMain.MyGD.getProperties("GridTinhGiaNC_ColWidth_PCKhuVuc", 0), 0)
                ColWidths(ColIndex_PCLuuDong) = ToInt(AppMain.MyGD.getProperties("GridTinhGiaNC_ColWidth_LuuDong", 70), 70)

                ColWidths(ColIndex_TrachNhiem) = ToInt(AppMain.MyGD.getProperties("GridTinhGiaNC_ColWidth_TrachNhiem", 0), 0)
                ColWidths(ColIndex_DocHai) = ToInt(AppMain.MyGD.getProperties("GridTinhGiaNC_ColWidth_DocHai", 0), 0)
                ColWidths(ColIndex_LuongPhu) = ToInt(AppMain.MyGD.getProperties("GridTinhGiaNC_ColWidth_LuongPhu", 70), 70)
                ColWidths(ColIndex_KhoanTrucTiep) = ToInt(AppMain.MyGD.getProperties("GridTinhGiaNC_ColWidth_KhoanTrucTiep", 70), 70)
                ColWidths(ColIndex_KhongOnDinhSX) = ToInt(AppMain.MyGD.getProperties("GridTinhGiaNC_ColWidth_KhongOnDinhSX", 70), 70)
                ColWidths(ColIndex_PCThuHut) = ToInt(AppMain.MyGD.getProperties("GridTinhGiaNC_ColWidth_PCThuHut", 0), 0)
            End With
        End If
    End Sub

#End Region

#Region "Tách NC XL và LM"
    ''' <summary>
    ''' Stored as a project property that defaults to True. With no MyGD the getter returns True and
    ''' the setter does nothing.
    ''' </summary>
    Friend Property TachNhomNC_XayLap_LaiMay As Boolean
        Get
            If AppMain.MyGD Is Nothing Then Return True
            Return ToBool(AppMain.MyGD.getProperties("GridTinhGiaNC.TachNhomNC_XayLap_LaiMay", "True"), True)
        End Get
        Set(value As Boolean)
            If AppMain.MyGD Is Nothing Then Exit Property
            AppMain.MyGD.getProperties("GridTinhGiaNC.TachNhomNC_XayLap_LaiMay") = value
        End Set
    End Property
    ''' <summary>
    ''' Saves the menu's checked state, then refills and redraws so the group split takes effect at
    ''' once.
    ''' </summary>
    Private Sub mnu_TachNCXLvaLM_Click(sender As Object, e As EventArgs) Handles mnu_TachNCXLvaLM.Click
        TachNhomNC_XayLap_LaiMay = mnu_TachNCXLvaLM.Checked
        Me.FillAndDraw()
    End Sub
#End Region

End Class
