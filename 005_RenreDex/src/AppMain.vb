Imports System.Drawing
Imports BrameNix
Imports MiraLio.EtaData
Imports RenreDex.Zendaria.EtaData
Imports RenreDex.Zendaria.ZendariaData

''' <summary>
''' The running program's state: the open project (DA) with its works (MyCT, which is also DA.QuyetToans), the item
''' of work on screen (CurentHM by HMIndex; MyGD is the same item, as the item's sheets name it), the settings and the
''' drawing defaults that the grids share. Written from its callers.
''' </summary>
Friend Module AppMain

    Friend Const AppName As String = "RenreDex"

    ''' <summary>Where a selection moves; the same members, in the same order, as BrameNix.mEnums.DirectionEnum.</summary>
    Friend Enum DirectionEnum
        Left
        Right
        Up
        Down
        Auto
    End Enum

    ''' <summary>Keys the project files that DCR.GetStandard_ETA opens may be packed under: the program's own (cDuAn.DAPass).</summary>
    Friend DAPs() As String = {cDuAn.DAPass}

    ''' <summary>Codes of the fuels whose site prices a stage keeps (cGiaiDoan.GiaNLHT): electricity, petrol, diesel, fuel oil.
    ''' Set before DA, whose new project reads it (the module's fields are set in this order).</summary>
    Private ReadOnly MaNhienLieus() As String = {"Đ", "X", "D", "M"}
    ''' <summary>The open project.</summary>
    Friend DA As New cDuAn
    ''' <summary>Index of the item of work on screen in MyCT.HangMucs.</summary>
    Friend HMIndex As Integer = 0
    ''' <summary>Index of the item on screen in DA.QuyetToans.GiaiDoans (the works' items): HMIndex itself.</summary>
    Friend Property GDIndex As Integer
        Get
            Return HMIndex
        End Get
        Set(ByVal value As Integer)
            HMIndex = value
        End Set
    End Property
    Friend StartUpOK As Boolean = False
    ''' <summary>The item editor on screen (quantities, labour, machines, summary tabs); set by the main window.</summary>
    Friend MyHMEditor As uHMEditor
    Friend TL_RangeSelected As MiraLio.WelroVan.Range
    Friend cbTinhTP As New ComboBox

    Friend ReadOnly Property MyCT As cCongTrinh
        Get
            Return DA.CongTrinh
        End Get
    End Property

    Friend ReadOnly Property CurentHM As cHangMuc
        Get
            If DA.CongTrinh Is Nothing Then Return Nothing
            If HMIndex < 0 OrElse HMIndex >= DA.CongTrinh.HangMucs.Count Then Return Nothing
            Return DA.CongTrinh.HangMucs(HMIndex)
        End Get
    End Property

    ''' <summary>
    ''' The item on screen as the item's sheets (GridTLQT, the price sheets, ...) read and write it: stage GDIndex of
    ''' DA.QuyetToans, which are the works' items (CurentHM) unless stages were given to it.
    ''' </summary>
    Friend ReadOnly Property MyGD As cGiaiDoan
        Get
            If DA.QuyetToans Is Nothing OrElse DA.QuyetToans.GiaiDoans Is Nothing Then Return Nothing
            If GDIndex < 0 OrElse GDIndex >= DA.QuyetToans.GiaiDoans.Count Then Return Nothing
            Return DA.QuyetToans.GiaiDoans(GDIndex)
        End Get
    End Property

    ' Separators of the stored strings (BrameNix.ConstDefinition), reached as AppMain.sp_*.
    Friend ReadOnly Property sp_iDataRow As String
        Get
            Return ConstDefinition.sp_iDataRow
        End Get
    End Property
    Friend ReadOnly Property sp_oDataRow As String
        Get
            Return ConstDefinition.sp_oDataRow
        End Get
    End Property
    Friend ReadOnly Property sp_iCell As String
        Get
            Return ConstDefinition.sp_iCell
        End Get
    End Property

    ' Number format of the running culture.
    Friend ReadOnly Property Derchar As String
        Get
            Return BrameNix.Converts.DerChar
        End Get
    End Property
    Friend ReadOnly Property SepChar As String
        Get
            Return BrameNix.Converts.SepChar
        End Get
    End Property
    Friend ReadOnly Property MyCultureInfo As Globalization.CultureInfo
        Get
            Return ZentaLio.GetCultureInfos
        End Get
    End Property
    Friend ReadOnly Property OpenExcelCultureInfo As Globalization.CultureInfo
        Get
            Return ZentaLio.GetCultureInfos
        End Get
    End Property

    ' Drawing defaults of the grids and the Excel exports.
    Friend DefaultFontName As String = "Times New Roman"
    Friend DefaultFontSize As Single = 11
    Friend ColumnTitleBackColor As Color = Color.FromArgb(230, 235, 245)
    Friend Color_ColTitleBG As Color = ColumnTitleBackColor
    Friend Brush_ColTitleBG As New SolidBrush(ColumnTitleBackColor)
    Friend Color_GroupBG As Color = Color.FromArgb(255, 255, 204)
    Friend GroupColor() As Color = {Color.FromArgb(255, 255, 204), Color.FromArgb(230, 255, 230), Color.FromArgb(230, 240, 255), Color.FromArgb(255, 235, 235)}
    Friend Color_CVTongHop_Child As Color = Color.FromArgb(0, 0, 160)
    Friend Color_TamTinh As Color = Color.FromArgb(255, 230, 200)
    Friend EnableCellColor As Color = Color.FromArgb(255, 255, 225)
    Friend ErrorCellColor As Color = Color.FromArgb(255, 200, 200)
    Friend GridPen As New Pen(Color.FromArgb(200, 200, 200))
    Friend GridDotPen As New Pen(Color.FromArgb(200, 200, 200))

    ' Headers of the printed and exported sheets.
    Friend BeginCTHeader As String = "Công trình: "
    Friend BeginHMHeader As String = "Hạng mục: "
    Friend TenMauTHKPHMMacDinh As String = "Mặc định"

    ' Switches of the grids.
    Friend QuanDoiMode As Boolean = False
    Friend QuanDoiMode_TenNhomNCThuong As String = "Nhân công thường"
    Friend QuanDoiMode_TenNhomNCQuanDoi As String = "Nhân công quân đội"
    Friend QuanDoiMode_TenNhomMayThuong As String = "Máy thường"
    Friend QuanDoiMode_TenNhomMayQuanDoi As String = "Máy quân đội"
    Friend GridTL_DienGiaiColor As Boolean = True
    Friend GridTL_SUMTB As Boolean = False
    Friend TL_HienThiTongNhom As Boolean = False
    Friend DanhDauSaiLechDG_Enabled As Boolean = False
    Friend DGTH99_GopVLCVoiVLP As Boolean = False
    Friend LamTron_BGCM As Boolean = False
    Friend Lock_GridData_SaveAll As Boolean = False
    Friend PhanTichAll_CongTrinh_DangPhanTich As Boolean = False
    Friend ExportExcel_TempFile_Time As String = ""

    ' Settings: Settings.ini in the data folder, and the default values of the dialogs.
    ''' <summary>The program's settings file (PathData\EtaSettings.ess), read at start and written on close.</summary>
    Friend MySettings As New cEtaSettings
    Friend Settings_ini As New StringHash("")
    Friend InitialDirectorys As New Hashtable

    Friend Sub Settings_ini_Save()
        Try
            IO.File.WriteAllText(ZentaLio.PathData & "Settings.ini", Settings_ini.ToStrX)
        Catch ex As Exception
            mEEr.Report(ex, "Settings_ini_Save", "", Nothing)
        End Try
    End Sub

    Private _DefaultValues As StringHash
    Private ReadOnly Property DefaultValues As StringHash
        Get
            If _DefaultValues Is Nothing Then
                Dim f As String = ZentaLio.PathData & "DefaultValues.ini"
                _DefaultValues = New StringHash(If(IO.File.Exists(f), IO.File.ReadAllText(f), ""))
            End If
            Return _DefaultValues
        End Get
    End Property

    ''' <summary>A remembered value of a dialog; DefaultValue(key, default) = value stores one.</summary>
    Friend Property DefaultValue(ByVal key As String, ByVal iDefault As Object) As Object
        Get
            If Not DefaultValues.ContainsKey(key) Then Return iDefault
            Return DefaultValues.Item(key, "", False)
        End Get
        Set(value As Object)
            DefaultValues.Item(key) = If(value Is Nothing, "", value.ToString)
        End Set
    End Property

    Friend Sub SaveDefaultValues()
        Try
            IO.File.WriteAllText(ZentaLio.PathData & "DefaultValues.ini", DefaultValues.ToStrX)
        Catch ex As Exception
            mEEr.Report(ex, "SaveDefaultValues", "", Nothing)
        End Try
    End Sub

    ''' <summary>Remembers a fuel's site price as the default of new items (saved to the default values when Save).</summary>
    Friend Sub SetDefaultValue_GiaHTNhienLieu(ByVal MSVT As String, ByVal Gia As Double, Optional ByVal Save As Boolean = False)
        DefaultValue("GiaHTNhienLieu_" & MSVT.ToUpper, Nothing) = Gia
        If Save Then SaveDefaultValues()
    End Sub

    ''' <summary>Gives a new item or stage the remembered default values (the fuel site prices).</summary>
    Friend Sub SetDefaultValues_ToGD(ByVal GD As cGiaiDoan)
        For Each ms As String In MaNhienLieus
            Dim v As Object = DefaultValue("GiaHTNhienLieu_" & ms, Nothing)
            If v IsNot Nothing Then GD.GiaNLHT(ms) = BrameNix.Converts.ToDbl(v, 0)
        Next
    End Sub

    ''' <summary>Key of a material row: the given columns joined by sp_iDataRow.</summary>
    Friend Function GetVTKey(ByVal dr As DataRow, ByVal ParamArray Cols() As String) As String
        Dim s As New List(Of String)
        For Each c As String In Cols
            s.Add(BrameNix.Converts.ToStr(dr(c), "").Trim)
        Next
        Return String.Join(ConstDefinition.sp_iDataRow, s.ToArray)
    End Function

    ''' <summary>
    ''' Builds the materials/labour/machines list (CTVT) of the item on screen (and of MyGD when stages were given
    ''' to the settlement) again from its quantities (after norms, prices or quantities changed).
    ''' </summary>
    Friend Sub TaoCTVT()
        If CurentHM IsNot Nothing Then
            CurentHM.CTVT = Nothing
            Dim ct As cCTVT = CurentHM.CTVT
        End If
        If MyGD IsNot Nothing AndAlso MyGD IsNot CurentHM Then
            MyGD.CTVT = Nothing
            Dim ct As cCTVT = MyGD.CTVT
        End If
    End Sub

    ''' <summary>The province chosen (its name as the province box shows it, e.g. "Nghệ An").</summary>
    Friend ReadOnly Property TinhTP_UniName As String
        Get
            If cbTinhTP Is Nothing Then Return ""
            Return BrameNix.Converts.ToStr(cbTinhTP.Text, "").Trim
        End Get
    End Property

    ''' <summary>The province's name without diacritics and spaces (e.g. "BacNinh"), as the data site and the code name it.</summary>
    Friend ReadOnly Property TinhTP_FolderName As String
        Get
            Return BrameNix.Converts.ChuyenSangKhongDau(TinhTP_UniName).Replace(" ", "")
        End Get
    End Property

    ''' <summary>The province's data folder (PathDataTinhTP\&lt;province&gt;\, the folders the province box lists).</summary>
    Friend ReadOnly Property TinhTP_Path As String
        Get
            Return ZentaLio.PathDataTinhTP() & TinhTP_UniName & "\"
        End Get
    End Property

    ''' <summary>
    ''' Lists the provinces that have a data folder in the province box (keeping the choice); once the main window is
    ''' up, cbTinhTP is its tool bar's province box.
    ''' </summary>
    Friend Sub Refresh_cb_TinhTP()
        For Each f As Form In Application.OpenForms
            If TypeOf f Is Form1 Then cbTinhTP = CType(f, Form1).UToolBar1.cb_TinhTP
        Next
        Dim chon As String = cbTinhTP.Text
        cbTinhTP.Items.Clear()
        Dim ds As New List(Of String)
        For Each d As String In IO.Directory.GetDirectories(ZentaLio.PathDataTinhTP())
            ds.Add(IO.Path.GetFileName(d))
        Next
        ds.Sort()
        cbTinhTP.Items.AddRange(ds.ToArray)
        cbTinhTP.Text = chon
    End Sub

    ''' <summary>The unit-price books loaded (DGCollection.DGCollect).</summary>
    Friend ReadOnly Property DonGia As Zendaria.EtaData.cDonGiaCollection
        Get
            Return DGCollection.DGCollect
        End Get
    End Property

    ''' <summary>The master table of materials and norms (Zendaria.EtaData.cTDVT).</summary>
    Friend TDVT As New Zendaria.EtaData.cTDVT

    ''' <summary>The circulars on cost rates (PathData\ThongTu.edb, read on first use).</summary>
    Friend ThongTus As New Zendaria.ThongTuHeSoChiPhi.cThongTuCollection

    ''' <summary>The cost summary templates of an item (PathData\MauTHKPHM\*.kphm), sorted.</summary>
    Friend Function DSFileMauTHKPHM() As String()
        Dim p As String = ZentaLio.PathData() & "MauTHKPHM"
        If Not IO.Directory.Exists(p) Then Return New String() {}
        Dim fs() As String = IO.Directory.GetFiles(p, "*.kphm")
        Array.Sort(fs)
        Return fs
    End Function

    ''' <summary>True for a work code that a loaded unit-price book holds.</summary>
    Friend Function IsMSCVChuan(ByVal MSCV As String) As Boolean
        If MSCV Is Nothing OrElse MSCV.Trim = "" Then Return False
        Return DGCollection.DGCollect.GetDGs(MSCV.Trim) <> ""
    End Function

    ''' <summary>This computer's hardware id (FenveVia's).</summary>
    Friend ReadOnly Property HexHID As String
        Get
            Return FenveVia.aPublic.HexHID
        End Get
    End Property

    ''' <summary>The estimating methods AutoPhuongPhapTinhDuToan names: price differences added, site prices, indirect.</summary>
    Friend Const PPTD_BuGia As String = "BuGia"
    Friend Const PPTD_TrucTiep As String = "TrucTiep"
    Friend Const PPTD_GianTiep As String = "GianTiep"

    ''' <summary>
    ''' The estimating method of the item on screen (MyGD, else CurentHM), read from its cost summary template as
    ''' the template files name it ("... BuGia", "... truc tiep", "... gian tiep"; the kinds cGiaiDoan looks for when it
    ''' opens one): PPTD_BuGia, PPTD_TrucTiep, PPTD_GianTiep, or "" when the template names none.
    ''' </summary>
    Friend Function AutoPhuongPhapTinhDuToan() As String
        Dim gd As cGiaiDoan = If(MyGD, CType(CurentHM, cGiaiDoan))
        If gd Is Nothing Then Return ""
        Dim m As Zendaria.cMauTHKPHM = gd.MauTHKPHM(True)
        If m Is Nothing Then Return ""
        Dim ten As String = BrameNix.Converts.ChuyenSangKhongDau(m.TenMau & " " & IO.Path.GetFileNameWithoutExtension(If(m.Path, ""))).ToLower.Replace("_", " ")
        If ten.Contains("bugia") OrElse ten.Contains("bu gia") Then Return PPTD_BuGia
        If ten.Contains("tructiep") OrElse ten.Contains("truc tiep") Then Return PPTD_TrucTiep
        If ten.Contains("giantiep") OrElse ten.Contains("gian tiep") Then Return PPTD_GianTiep
        Return ""
    End Function

    ''' <summary>
    ''' True for a survey work code (the survey norms' codes: "C" and a letter, e.g. CA.01101), whose labour the
    ''' circulars on labour prices put in group 1.
    ''' </summary>
    Friend Function IsMSCVKhaoSat(ByVal MSCV As String) As Boolean
        If MSCV Is Nothing Then Return False
        Return MSCV.Trim.ToUpper Like "C[A-Z][.0-9]*"
    End Function

    ''' <summary>
    ''' Opens the material dictionary (frmTDVT) on page Tab: 0 materials, 1 labour, 2 machines, 3 fuels. The master
    ''' table (TDVT) is read from PathData\TDVT.edb on first use.
    ''' </summary>
    Friend Sub ShowForms_TDVT(Optional ByVal Tab As Integer = 0)
        If TDVT.VTArr Is Nothing Then TDVT.Load(ZentaLio.PathData() & "TDVT.edb")
        Using f As New frmTDVT
            If Tab >= 0 AndAlso Tab < f.TabControl1.TabCount Then f.TabControl1.SelectedIndex = Tab
            f.ShowDialog()
        End Using
    End Sub

End Module
