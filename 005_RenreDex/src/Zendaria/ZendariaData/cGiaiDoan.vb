' Holds one cGiaiDoan item: its settings in the _Properties string hash, a compressed snapshot of
' each editor sheet, the material, labour and machine tables, the breakdown options and the cost
' summary template. DataClass writes the item as named entries joined by sp_oHMInfos and
' sp_iHMInfos. The constructor passes such a string to FromStr, which clears the item, reads the
' entries back by name, and applies defaults when the string is empty. Grid snapshots are rebuilt
' from the window controls only when a GridData_ getter is called with ReGetFromGrid True, as
' GridData_SaveAll does; otherwise the getters return what was stored. The average price table
' GiaTBs is filled from data rows and searched by code.
Imports MiraLio
Imports MiraLio.ZendariaData
Imports BrameNix
Imports BrameNix.ConstDefinition
Imports BrameNix.mEnums
Imports BrameNix.ZentaLio

Namespace Zendaria.ZendariaData
    <Serializable()> _
    Partial Friend Class cGiaiDoan
        Implements cBasicHMuc

#Region "Cac Properties hiển thị mã nguồn cũ"
        ''' <summary>
        ''' Sheet hiện tại mà GD đang chứa
        ''' </summary>
        ''' <remarks>Lưu ý thời điểm gán, vì các dữ liệu trên sheet này sẽ đc lưu vào Grid</remarks>
        <NonSerialized()> _
        Dim _ActiveSheet As Object
        ''' <summary>
        ''' The backing field is NonSerialized, so a serialized copy of the item comes back with no
        ''' sheet attached.
        ''' </summary>
        Friend Property ActiveSheet As Object
            Get
                Return _ActiveSheet
            End Get
            Set(ByVal value As Object)
                _ActiveSheet = value
            End Set
        End Property
        ''' <summary>
        ''' item(key) giá trị kiểu String gồm chuỗi có dạng: "C4:D10". SheetName
        ''' </summary>
        ''' <remarks></remarks>
        Dim _RangeSelected As New Hashtable

        ''' <summary>
        ''' Default property keyed by GridEnum. The getter returns Nothing for an absent key or an
        ''' empty table, and the setter adds or replaces the entry. A value of Nothing is stored
        ''' like any other, after which the getter returns Nothing just as it does for an absent
        ''' key.
        ''' </summary>
        Default Friend Property RangeSelected(ByVal GE As GridEnum) As MiraLio.WelroVan.Range
            Get
                If _RangeSelected Is Nothing Then
                    Return Nothing
                ElseIf _RangeSelected.Count = 0 Then
                    Return Nothing
                ElseIf _RangeSelected.ContainsKey(GE) Then
                    Return _RangeSelected.Item(GE)
                Else
                    Return Nothing
                End If
            End Get
            Set(ByVal value As MiraLio.WelroVan.Range)
                If _RangeSelected IsNot Nothing Then
                    If _RangeSelected.ContainsKey(GE) Then
                        _RangeSelected.Item(GE) = value
                    Else
                        _RangeSelected.Add(GE, value)
                    End If
                End If
            End Set
        End Property
        ''' <summary>
        ''' Dùng để biết xem trước khi thoát Grid này, người dùng đang đứng ở Tab mấy
        ''' </summary>
        ''' <remarks></remarks>
        Friend Property GridDMTabIndex As Integer

        Dim _VScrollValue As New Hashtable

        ''' <summary>
        ''' Scroll position per grid, 0 when the grid has no entry. The Hashtable holds Objects, so
        ''' the getter relies on implicit conversion back to Integer.
        ''' </summary>
        Friend Property VScrollValue(ByVal GE As GridEnum) As Integer
            Get
                If _VScrollValue Is Nothing Then
                    Return 0
                ElseIf _VScrollValue.ContainsKey(GE) Then
                    Return _VScrollValue.Item(GE)
                Else
                    Return 0
                End If
            End Get
            Set(ByVal value As Integer)
                If _VScrollValue IsNot Nothing Then
                    If _VScrollValue.ContainsKey(GE) Then
                        _VScrollValue.Item(GE) = value
                    Else
                        _VScrollValue.Add(GE, value)
                    End If
                End If
            End Set
        End Property

        Dim _HScrollValue As New Hashtable

        ''' <summary>
        ''' Same scheme as VScrollValue, for the horizontal position.
        ''' </summary>
        Friend Property HScrollValue(ByVal GE As GridEnum) As Integer
            Get
                If _HScrollValue Is Nothing Then
                    Return 0
                ElseIf _HScrollValue.ContainsKey(GE) Then
                    Return _HScrollValue.Item(GE)
                Else
                    Return 0
                End If
            End Get
            Set(ByVal value As Integer)
                If _HScrollValue IsNot Nothing Then
                    If _HScrollValue.ContainsKey(GE) Then
                        _HScrollValue.Item(GE) = value
                    Else
                        _HScrollValue.Add(GE, value)
                    End If
                End If
            End Set
        End Property

        Dim _TenGD As String

        Dim _isLock As Boolean = False
        Public Property isLock() As Boolean Implements cBasicHMuc.isLock
            Get
                Return _isLock
            End Get
            Set(ByVal value As Boolean)
                _isLock = value
            End Set
        End Property
        ''' <summary>
        ''' Chữ ký của B1 .. của ... biên soạn hồ sơ
        ''' </summary>
        ''' <remarks></remarks>
        Dim _SignCollection As New cSignatureCollection
        Friend ReadOnly Property SignCollection As cSignatureCollection
            Get
                Return _SignCollection
            End Get
        End Property
        Friend IdChanged As Boolean = False
        ''' <summary>
        ''' Có thể phân tích lại dc?
        ''' </summary>
        ''' <remarks></remarks>
        Dim _CanPhanTichLai As Boolean = False

        ''' <summary>
        ''' Central store for settings that survive saving. GetHMInfos appends its ToStrX text to
        ''' the item string, SetHMInfos rebuilds it from that text, and setProperties replaces it
        ''' wholesale. Many properties in this class read and write it by key.
        ''' </summary>
        Dim _Properties As New StringHash("")

        ''' <summary>
        ''' The stored text is converted with Converts.ToDbl and then implicitly to Integer. A
        ''' fractional value is therefore rounded, with halves going to the even neighbour.
        ''' </summary>
        Friend Property Id As Integer
            Get
                Return Converts.ToDbl(_Properties.Item("Id", "", True), 0)
            End Get
            Set(ByVal value As Integer)
                _Properties.Item("Id", "", True) = value
            End Set
        End Property

        ''' <summary>
        ''' The name is kept in _TenGD, outside _Properties, and is saved as the first positional
        ''' field of GetHMInfos.
        ''' </summary>
        Friend Property TenHM() As String
            Get
                Return _TenGD
            End Get
            Set(ByVal value As String)
                _TenGD = value
            End Set
        End Property

        ''' <summary>
        ''' When the item has no value yet, it is seeded once from
        ''' AppMain.CurentHM.VanBanTinhGiaNCLaiMay, the item AppMain currently holds, and stored.
        ''' From then on the item's own text is returned, and "TT052016" is the default passed to
        ''' the read.
        ''' </summary>
        Friend Property VanBanTinhGiaNC As String
            Get
                If _Properties.ContainsKey("VanBanTinhGiaNC") = False Then
                    _Properties.Item("VanBanTinhGiaNC", "", True) = AppMain.CurentHM.VanBanTinhGiaNCLaiMay
                End If
                Return _Properties.Item("VanBanTinhGiaNC", "TT052016", True)
            End Get
            Set(ByVal value As String)
                _Properties.Item("VanBanTinhGiaNC", "", True) = value
            End Set
        End Property

        ''' <summary>
        ''' The default "QD11342015" is passed on each read. SetHMInfos moves an old "TT012015"
        ''' value from this key to VanBanTinhGiaNC.
        ''' </summary>
        Friend Property VanBanTinhGiaCM As String
            Get
                Return _Properties.Item("VanBanTinhGiaCM", "QD11342015", True)
            End Get
            Set(ByVal value As String)
                _Properties.Item("VanBanTinhGiaCM", "", True) = value
            End Set
        End Property

        ''' <summary>
        ''' Seeded from DGCollection.DGCollect("") on first read, provided that returns an object.
        ''' When it returns Nothing, the key stays absent and every read tries again, returning the
        ''' default in the meantime.
        ''' </summary>
        Friend Property VanBanTinhGiaNCLaiMay As String
            Get
                If _Properties.ContainsKey("VanBanTinhGiaNCLaiMay") = False Then
                    If DGCollection.DGCollect("") IsNot Nothing Then
                        _Properties.Item("VanBanTinhGiaNCLaiMay", "", True) = DGCollection.DGCollect("").VanBanTinhGiaNCLaiMay
                    End If
                End If
                Return _Properties.Item("VanBanTinhGiaNCLaiMay", "", True)
            End Get
            Set(ByVal value As String)
                _Properties.Item("VanBanTinhGiaNCLaiMay", "", True) = value
            End Set
        End Property

#Region "interface cBasicHMuc, cấp PhanTichLai"
        Private Property CanPhanTichLai() As Boolean Implements cBasicHMuc.CanPhanTichLai
            Get
                Return _CanPhanTichLai
            End Get
            Set(ByVal value As Boolean)
                _CanPhanTichLai = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the live hash itself, so callers that edit the result change this item.
        ''' setProperties swaps in the caller's hash, so any later edit that caller makes through
        ''' its own reference also shows up here.
        ''' </summary>
        Friend Function getProperties() As StringHash Implements cBasicHMuc.getProperties
            Return _Properties
        End Function
        Friend Sub setProperties(ByVal sh As StringHash) Implements cBasicHMuc.setProperties
            _Properties = sh
        End Sub
#End Region

        ''' <summary>
        ''' Priority is the item's own stored value, then the application setting in
        ''' AppMain.Settings_ini (copied into the item on first read), then True. The setter writes
        ''' both the item and the application setting and saves the settings. Every item without a
        ''' value of its own therefore follows the last choice made on any item.
        ''' </summary>
        Friend Property TuDongNoiSuyNguyenGiaGoc As Boolean
            Get
                'Bắt đầu 18.7.2014 tùy biến, để các hạng mục giống nhau, vì mục này (Tự động nội suy nguyên giá gốc vật tư) không quá đặc thù hạng mục
                Dim r As Boolean = True
                If _Properties.ContainsKey("TuDongNoiSuyNguyenGiaGoc") Then
                    r = Converts.ToBool(_Properties.Item("TuDongNoiSuyNguyenGiaGoc", "", True), True)
                Else
                    If AppMain.Settings_ini.ContainsKey("TuDongNoiSuyNguyenGiaGoc") Then
                        r = Converts.ToBool(AppMain.Settings_ini("TuDongNoiSuyNguyenGiaGoc"), True)
                        _Properties.Item("TuDongNoiSuyNguyenGiaGoc", "", True) = r
                    End If
                End If
                Return r
            End Get
            Set(ByVal value As Boolean)
                _Properties.Item("TuDongNoiSuyNguyenGiaGoc", "", True) = value
                'Bắt đầu 18.7.2014 tùy biến, để các hạng mục giống nhau, vì mục này (Tự động nội suy nguyên giá gốc vật tư) không quá đặc thù hạng mục
                If AppMain.Settings_ini.ContainsKey("TuDongNoiSuyNguyenGiaGoc") Then
                    AppMain.Settings_ini("TuDongNoiSuyNguyenGiaGoc") = value
                Else
                    AppMain.Settings_ini.Add("TuDongNoiSuyNguyenGiaGoc", value)
                End If
                AppMain.Settings_ini_Save()
            End Set
        End Property
        ''' <summary>
        ''' Tự động nội suy giá gốc nhân công
        ''' </summary>
        ''' <remarks></remarks>
        Friend Property TuDongNoiSuyGiaGocNC As Boolean
            Get
                ' Defaults to False when absent. FromStr loads it from the entry named
                ' "May_TuDongNoiSuyGiaGocNC", where unreadable text counts as True instead.
                Return Converts.ToBool(_Properties.Item("TuDongNoiSuyGiaGocNC", "", True), False)
            End Get
            Set(ByVal value As Boolean)
                _Properties.Item("TuDongNoiSuyGiaGocNC", "", True) = value
            End Set
        End Property

        Friend Property CachTinhGiaHTNCLaiMay As String
            Get
                Return _Properties.Item("CachTinhGiaHTNCLaiMay", "", True)
            End Get
            Set(ByVal value As String)
                _Properties.Item("CachTinhGiaHTNCLaiMay", "", True) = value
            End Set
        End Property
        ''' <summary>
        ''' Not kept in _Properties. GetGridTLInfos writes it into the quantities sheet entry, and
        ''' SetGridTLInfos reads it back from there.
        ''' </summary>
        Friend Property LinkDonGiaTuChietTinh As Boolean = False

        Friend DataStr_GiaVL As String
        ''' <summary>
        ''' Dữ liệu các loại Grid Lưu trữ ở dạng String đặc biệt: Dùng ký tự \t để phân cách giữa các Cell, dùng ký tự \r để phân cách giữa các Row
        ''' key1: Data，dữ liệu các cell có thể gõ vào Grid
        ''' key: ColWidths, lưu trữ độ rộng của Grid lúc thoát, lần sau sẽ hiển thị chính xác như lúc này
        ''' </summary>
        ''' <remarks></remarks>
#Region "Grid Properties"
        ''' <summary>
        ''' item(key) giá trị kiểu Integer
        ''' </summary>
        ''' <param name="sheetName"></param>
        ''' <param name="ColumnIndex"></param>
        ''' <param name="DefaultValue"></param>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property ColumnRound(ByVal sheetName As String, ByVal ColumnIndex As Integer, Optional ByVal DefaultValue As Integer = 6) As Integer
            Get
                ' Rounding digits per sheet column, stored under sheetName & "_ColumnRound_" &
                ' ColumnIndex. A missing key yields DefaultValue and an unreadable one yields -1;
                ' any result outside 0..9 is replaced by DefaultValue. The setter clamps instead.
                ' Example: setting 12 stores 9, while a stored "-3" reads back as the default 6.
                Dim r As Integer = Converts.ToInt(_Properties.Item(sheetName & "_ColumnRound_" & ColumnIndex, DefaultValue, True), -1)
                If r < 0 Then r = DefaultValue
                If r > 9 Then r = DefaultValue
                Return r
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                If value > 9 Then value = 9
                _Properties.Item(sheetName & "_ColumnRound_" & ColumnIndex, "", True) = value
            End Set
        End Property

        ''' <summary>
        ''' These three flags are stored as Boolean text. A missing or unreadable value reads as
        ''' True, True and False respectively.
        ''' </summary>
        Friend Property CoPhanTich_VLKhac As Boolean
            Get
                Return Converts.ToBool(_Properties.Item("CoPhanTich_VLKhac", True, False), True)
            End Get
            Set(value As Boolean)
                _Properties.Item("CoPhanTich_VLKhac", "", True) = value.ToString
            End Set
        End Property

        Friend Property CoPhanTich_MayKhac As Boolean
            Get
                Return Converts.ToBool(_Properties.Item("CoPhanTich_MayKhac", True, False), True)
            End Get
            Set(value As Boolean)
                _Properties.Item("CoPhanTich_MayKhac", "", True) = value.ToString
            End Set
        End Property

        Friend Property LaHangMucKhaoSat As Boolean
            Get
                Return Converts.ToBool(_Properties.Item("LaHangMucKhaoSat", False, False), False)
            End Get
            Set(value As Boolean)
                _Properties.Item("LaHangMucKhaoSat", "", True) = value.ToString
            End Set
        End Property

        ''' <summary>
        ''' The key is "VTComment(" &amp; col &amp; "): " &amp; VTKey, so the same item code has a
        ''' separate comment for each column. An absent key reads as "".
        ''' </summary>
        Friend Property VTComment(ByVal VTKey As String, ByVal col As Integer) As String
            Get
                Return _Properties.Item("VTComment(" & col & "): " & VTKey, "", False)
            End Get
            Set(ByVal value As String)
                _Properties.Item("VTComment(" & col & "): " & VTKey, "", True) = value
            End Set
        End Property
#End Region

#Region "Print Settings"
        ''' <summary>
        ''' The key is SheetType &amp; ".PrintSettings." &amp; PropertyName. A missing key returns
        ''' DefaultValue as passed, unconverted. A present key is converted by name: "Landscape" to
        ''' Boolean, the six margin names and "ScaleFactor" to Double, and anything else is returned
        ''' as the stored text. Example: "Landscape" stored as "True" returns True, while an
        ''' unreadable margin falls back to DefaultValue.
        ''' </summary>
        Friend Property PrintSettings(ByVal SheetType As String, ByVal PropertyName As String, Optional ByVal DefaultValue As Object = Nothing) As Object
            Get
                If _Properties Is Nothing Then Return DefaultValue
                If _Properties.ContainsKey(SheetType & ".PrintSettings." & PropertyName) = False Then Return DefaultValue
                Dim rs As String = _Properties.Item(SheetType & ".PrintSettings." & PropertyName, "", False)
                Select Case PropertyName
                    Case "Landscape"
                        Return Converts.ToBool(rs, DefaultValue)
                    Case "cmLeftMargin", "cmRightMargin", "cmTopMargin", "cmBottomMargin", "cmHeaderTopMargin", "cmFooterBottomMargin"
                        Return Converts.ToDbl(rs, DefaultValue)
                    Case "ScaleFactor"
                        Return Converts.ToDbl(rs, DefaultValue)
                    Case Else
                        Return rs
                End Select
            End Get
            Set(ByVal value As Object)
                If _Properties Is Nothing Then _Properties = New StringHash("")
                _Properties.Item(SheetType & ".PrintSettings." & PropertyName, "", True) = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' A new phase takes the default cost summary template (AppMain.TenMauTHKPHMMacDinh) of the templates folder,
        ''' as its cost summary tab chooses it (uTHKPHM_Load: files without "_" in their names, by the template's name),
        ''' and attaches it as a record read without a template attaches its own. No such file, no template.
        ''' </summary>
        Private Sub MauTHKPHMMacDinh()
            For Each fileMau As String In AppMain.DSFileMauTHKPHM()
                ' Each candidate file is opened in turn. The first one that opens and carries the
                ' default template name is attached and ends the search; if none qualifies, the
                ' item is left without a template here.
                If System.IO.Path.GetFileName(fileMau).Contains("_") Then Continue For
                Dim Mau As New cMauTHKPHM
                If Not Mau.Open(fileMau) OrElse Mau.TenMau <> AppMain.TenMauTHKPHMMacDinh Then Continue For
                ' Setting MauTHKPHM also copies the template's name into TenMauTHKPHM. ParentGD is
                ' assigned before SetHeSosToParentHangMuc is called, the same order FromStr uses.
                MauTHKPHM(True) = Mau
                Mau.ParentGD = Me
                Mau.SetHeSosToParentHangMuc()
                Exit Sub
            Next
        End Sub

        ''' <summary>
        ''' Resets only the name, template, CTVT and signatures before AppMain.SetDefaultValues_ToGD
        ''' applies its defaults. _Properties, the grid snapshots and the tables are left untouched.
        ''' FromStr calls this at its start on a freshly built item.
        ''' </summary>
        Private Sub Clear()
            _TenGD = ""
            _MauTHKPHM = Nothing
            ' Builds a cCTVT without TL data. The CTVT getter only builds one from _TLData when
            ' this field is Nothing, which happens after _UpdateGiaTBsToTLData clears it or after
            ' deserialization, since the field is NonSerialized.
            _CTVT = New cCTVT
            _SignCollection.SetDefault()
            AppMain.SetDefaultValues_ToGD(Me)
        End Sub

        ''' <summary>
        ''' An empty string gives a new item with defaults; any other string is parsed by FromStr,
        ''' whose result is not used here.
        ''' </summary>
        Friend Sub New(Optional ByVal HMStr As String = "")
            FromStr(HMStr)
        End Sub

#Region "Tiến lượng"
        ''' <summary>
        ''' Dữ liệu tiến lượng được lưu ở đây
        ''' </summary>
        ''' <remarks></remarks>
        Dim _TLData As RenreDex.Zendaria.WelroVan.cTLData
        Public Property TLData() As RenreDex.Zendaria.WelroVan.cTLData Implements cBasicHMuc.TLData
            Get
                Return _TLData
            End Get
            Set(ByVal value As RenreDex.Zendaria.WelroVan.cTLData)
                _TLData = value
            End Set
        End Property
        ''' <summary>
        ''' Returns 0 until TL data exists.
        ''' </summary>
        Friend ReadOnly Property SoCongTac() As Integer
            Get
                If _TLData Is Nothing Then
                    Return 0
                Else
                    Return _TLData.SoCongTac
                End If
            End Get
        End Property
        <NonSerialized()> _
        Dim _CTVT As cCTVT
        ''' <summary>
        ''' Builds the works list lazily from _TLData. It records in "Co_CongTacTongHop" whether any
        ''' summary parent row indexes were found, and that flag is written only when a new instance
        ''' is built here.
        ''' </summary>
        Friend Property CTVT() As cCTVT
            Get
                If _CTVT Is Nothing Then
                    _CTVT = New cCTVT(_TLData)
                    getProperties().Item("Co_CongTacTongHop", "", True) = (_CTVT.CVTongHopParentRowIndex.Count > 0)
                End If
                Return _CTVT
            End Get
            Set(ByVal value As cCTVT)
                _CTVT = value
            End Set
        End Property
#End Region

        Friend Sub GridData_SaveAll()
            ' The getters fill the item's sheets for the snapshot; a fill that lays a sheet's columns out anew marks the
            ' project changed, which a snapshot (as on opening a project or choosing an item) is not: it stays as it was.
            Dim Changed As Boolean = AppMain.DA.Changed
            Try
                ' Exit Sub inside Try still runs Finally, so the changed flag is restored on this
                ' path too.
                If AppMain.Lock_GridData_SaveAll Then Exit Sub
                Dim sh As StringHash
                ' Every call goes to AppMain.MyGD, not Me, with ReGetFromGrid True, so the item on
                ' screen is snapshotted whichever instance this runs on. The returned hashes are
                ' discarded; what matters is that each getter refreshes its stored snapshot.
                sh = AppMain.MyGD.GridData_TienLuong(True)
                sh = AppMain.MyGD.GridData_GiaVL(True)
                sh = AppMain.MyGD.GridData_THVL(True)
                sh = AppMain.MyGD.GridData_CuocTC(True)
                sh = AppMain.MyGD.GridData_GiaNC(True)
                sh = AppMain.MyGD.GridData_THNC(True)
                sh = AppMain.MyGD.GridData_TinhGiaNC(True)
                sh = AppMain.MyGD.GridData_GiaM(True)
                sh = AppMain.MyGD.GridData_THM(True)
                sh = AppMain.MyGD.GridData_BuGiaCM(True)
                sh = AppMain.MyGD.GridData_TinhGiaM(True)
                sh = AppMain.MyGD.GridData_THTL(True)
                sh = AppMain.MyGD.GridData_THNL(True)
                sh = AppMain.MyGD.GridData_ChietTinh(True)
                ' The item's "ChiTinhCPVatTu" setting picks one of the two unit price summaries,
                ' and the other one keeps its earlier snapshot.
                If Converts.ToBool(AppMain.MyGD.getProperties().Item("ChiTinhCPVatTu", "", True), False) Then
                    sh = AppMain.MyGD.GridData_DGTH99(True)
                Else
                    sh = AppMain.MyGD.GridData_DGTH(True)
                End If
                sh = AppMain.MyGD.GridData_QTKLHT(True)
                sh = AppMain.MyGD.GridData_QTKLPS(True)
                sh = AppMain.MyGD.GridData_PTVT(True)
                sh = AppMain.MyGD.GridData_THGiaDuThau(True)
                sh = AppMain.MyGD.GridData_THCPXD(True)
                sh = AppMain.MyGD.GridData_THCPTB(True)
                sh = AppMain.MyGD.GridData_THKP(True)
                sh = AppMain.MyGD.GridData_Bia(True)
            Catch ex As Exception
                mEEr.Report(ex, "cGiaiDoan.GridData_SaveAll", "", Nothing)
            Finally
                ' Restores the project's changed flag to its value on entry, after an exception as
                ' well.
                AppMain.DA.Changed = Changed
            End Try
        End Sub

#Region "Grid Data"
        ''' <summary>
        ''' The main window's item editor while it shows this item, else Nothing. Its sheets fill for the item on screen
        ''' (AppMain.MyGD) when their tab is shown and hold it until filled for another, so the item's sheets are kept
        ''' from them only then, each filled for the item first; otherwise the item keeps what it held.
        ''' </summary>
        Private ReadOnly Property Editor() As uHMEditor
            Get
                If AppMain.MyHMEditor Is Nothing OrElse AppMain.MyHMEditor.HM IsNot Me Then Return Nothing
                Return AppMain.MyHMEditor
            End Get
        End Property

        Dim _GridData_TienLuong As New StringHash("")
        ''' <summary>
        ''' item(Key) giá trị kiểu: StringHash gồm 2 key: Data, ColWidths, trường hợp tạo bảng trong SG tạm không copy đc, phần lưu thì lưu ở SG chính
        ''' </summary>
        ''' <param name="ReGetFromGrid"></param>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property GridData_TienLuong(Optional ByVal ReGetFromGrid As Boolean = False) As StringHash
            Get
                ' Pattern shared by the grid properties below. With ReGetFromGrid True, while the main
                ' window's item editor shows this item, the stored hash is replaced by a new one built
                ' from the editor's sheet, so any extra key set on the old hash is lost. "Data" is the
                ' grid table turned into text and compressed. "ColWidths" is a comma list such as
                ' "40,120,60". Otherwise the last snapshot is returned as it is.
                If ReGetFromGrid = True AndAlso Editor IsNot Nothing Then
                    _GridData_TienLuong = New StringHash("")
                    ' No fill runs first. The data is taken from the sheet's TLData as it stands.
                    Dim g As GridTLQT = Editor.UTienLuong1.GridTL1
                    _GridData_TienLuong.Item("Data", "", True) = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(g.TLData.Data), "")
                    _GridData_TienLuong.Item("ColWidths", "", True) = Converts.ArrayInt2Str(g.ColWidths, ",")
                    g = Nothing
                End If
                Return _GridData_TienLuong
            End Get
            Set(ByVal Value As StringHash)
                _GridData_TienLuong = Value
            End Set
        End Property

        Dim _GridData_GiaVL As New StringHash("")

        Friend Property GridData_GiaVL(Optional ByVal ReGetFromGrid As Boolean = False) As StringHash
            Get
                If ReGetFromGrid = True AndAlso Editor IsNot Nothing Then
                    _GridData_GiaVL = New StringHash("")
                    Dim g As GridGiaVLQT = Editor.UVatLieu1.GridGiaVL1
                    ' A fill that lays the columns out for the item's method keeps their widths with the item, which a
                    ' snapshot does not: the item keeps the widths it had, or none.
                    Dim Widths As String = _Properties.Item("GridGiaVL.ColWidths", Nothing)
                    ' The freight step runs before the fill, and the snapshot below is read from
                    ' the sheet after both have run on it.
                    Editor.UVatLieu1.NhanCuocVC() : g.FillData()
                    ' Passing Nothing as the default distinguishes an absent key from an empty
                    ' one. If the key was absent before, it is removed again; otherwise the
                    ' earlier text is put back over whatever FillData wrote.
                    If Widths Is Nothing Then _Properties.Remove("GridGiaVL.ColWidths") Else _Properties.Item("GridGiaVL.ColWidths") = Widths
                    _GridData_GiaVL.Item("Data", "", True) = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(g.Data), "")
                    _GridData_GiaVL.Item("ColWidths", "", True) = Converts.ArrayInt2Str(g.ColWidths, ",")
                    ' The pricing method is stored with the snapshot as the enum member's name,
                    ' because ToString on an Enum gives the name. DataClass saves the same field
                    ' as a number.
                    _GridData_GiaVL.Item("VL_CachTinhGiaVL", "", True) = VL_CachTinhGiaVL.ToString
                    g = Nothing
                End If
                Return _GridData_GiaVL
            End Get
            Set(ByVal Value As StringHash)
                _GridData_GiaVL = Value
            End Set
        End Property

        Dim _GridData_THVL As New StringHash("")

        Friend Property GridData_THVL(Optional ByVal ReGetFromGrid As Boolean = False) As StringHash
            Get
                If ReGetFromGrid = True AndAlso Editor IsNot Nothing Then
                    _GridData_THVL = New StringHash("")
                    Dim g As GridTHVLQT = Editor.UVatLieu1.GridTHVL1
                    ' A fill that finds nothing to sum (a locked item, no works) leaves the rows it held.
                    If g.FillData(g.TachVLChinhPhu) Then _GridData_THVL.Item("Data", "", True) = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(g.Data), "")
                    ' The widths and the detail flag are written whether or not the fill
                    ' succeeded, so after a failed fill the new hash has these keys but no "Data".
                    _GridData_THVL.Item("ColWidths", "", True) = Converts.ArrayInt2Str(g.ColWidths, ",")
                    _GridData_THVL.Item("HienChiTietKL", "", True) = g.HienChiTietKL.ToString
                    g = Nothing
                End If
                Return _GridData_THVL
            End Get
            Set(ByVal Value As StringHash)
                _GridData_THVL = Value
            End Set
        End Property

        Dim _GridData_CuocOto As New StringHash("")
        ''' <summary>
        ''' Giá trị 
        ''' </summary>
        ''' <param name="ReGetFromGrid"></param>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property GridData_CuocOto(Optional ByVal ReGetFromGrid As Boolean = False) As StringHash
            Get
                ' The old snapshot is replaced only when the editor shows this item and its
                ' freight sheet, the sheet object and the data all exist. In every other case the
                ' stored hash is returned unchanged.
                If ReGetFromGrid = True Then
                    ' The freight sheet of the main window's item editor, while the editor shows this item.
                    Dim g As SoltaVex = If(Editor IsNot Nothing, Editor.UVatLieu1.es_CuocOto, Nothing)
                    If g IsNot Nothing AndAlso g.Sheet IsNot Nothing AndAlso g.Data IsNot Nothing Then
                        _GridData_CuocOto = New StringHash("")
                        _GridData_CuocOto.Item("Data", "", True) = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(g.Data), "")
                        _GridData_CuocOto.Item("ColWidths", "", True) = Converts.ArrayInt2Str(g.Sheet.GetColWidths, ",")
                        'Bắt đầu 04.11.2014 chỉnh sửa ColWidth ngay ở mục .Infos để lưu vào file mdb hiện tại, để khi Upload lên trình chủ sẽ không bị lỗi ngược version
                        If g.Infos IsNot Nothing Then
                            ' The widths are also written into the sheet's own Infos before Infos
                            ' is compressed, so "ColWidths" and the widths inside "Infos" agree.
                            ' Without Infos the key is stored as "", so it is always present once
                            ' "Data" is.
                            g.Infos.Item("ColWidths", "", True) = Converts.ArrayInt2Str(g.Sheet.GetColWidths, ",")
                            _GridData_CuocOto.Item("Infos", "", True) = FenveVia.Compression.CompressFuns.CompressString(g.Infos.ToStrX, "")
                        Else
                            _GridData_CuocOto.Item("Infos", "", True) = ""
                        End If
                    End If
                    g = Nothing
                End If
                Return _GridData_CuocOto
            End Get
            Set(ByVal Value As StringHash)
                _GridData_CuocOto = Value
            End Set
        End Property

        Dim _GridData_CuocSong As New StringHash("")
        ''' <summary>
        ''' Giá trị 
        ''' </summary>
        ''' <param name="ReGetFromGrid"></param>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property GridData_CuocSong(Optional ByVal ReGetFromGrid As Boolean = False) As StringHash
            Get
                ' Same steps as GridData_CuocOto, applied to es_CuocSong.
                If ReGetFromGrid = True Then
                    ' The freight sheet of the main window's item editor, while the editor shows this item.
                    Dim g As SoltaVex = If(Editor IsNot Nothing, Editor.UVatLieu1.es_CuocSong, Nothing)
                    If g IsNot Nothing AndAlso g.Sheet IsNot Nothing AndAlso g.Data IsNot Nothing Then
                        _GridData_CuocSong = New StringHash("")
                        _GridData_CuocSong.Item("Data", "", True) = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(g.Data), "")
                        _GridData_CuocSong.Item("ColWidths", "", True) = Converts.ArrayInt2Str(g.Sheet.GetColWidths, ",")
                        'Bắt đầu 04.11.2014 chỉnh sửa ColWidth ngay ở mục .Infos để lưu vào file mdb hiện tại, để khi Upload lên trình chủ sẽ không bị lỗi ngược version
                        If g.Infos IsNot Nothing Then
                            g.Infos.Item("ColWidths", "", True) = Converts.ArrayInt2Str(g.Sheet.GetColWidths, ",")
                            _GridData_CuocSong.Item("Infos", "", True) = FenveVia.Compression.CompressFuns.CompressString(g.Infos.ToStrX, "")
                        Else
                            _GridData_CuocSong.Item("Infos", "", True) = ""
                        End If
                    End If
                    g = Nothing
                End If
                Return _GridData_CuocSong
            End Get
            Set(ByVal Value As StringHash)
                _GridData_CuocSong = Value
            End Set
        End Property

        Dim _GridData_CuocTC As New StringHash("")
        ''' <summary>
        ''' Giá trị 
        ''' </summary>
        ''' <param name="ReGetFromGrid"></param>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property GridData_CuocTC(Optional ByVal ReGetFromGrid As Boolean = False) As StringHash
            Get
                ' Same steps as GridData_CuocOto, applied to es_CuocTC.
                If ReGetFromGrid = True Then
                    ' The freight sheet of the main window's item editor, while the editor shows this item.
                    Dim g As SoltaVex = If(Editor IsNot Nothing, Editor.UVatLieu1.es_CuocTC, Nothing)
                    If g IsNot Nothing AndAlso g.Sheet IsNot Nothing AndAlso g.Data IsNot Nothing Then
                        _GridData_CuocTC = New StringHash("")
                        _GridData_CuocTC.Item("Data", "", True) = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(g.Data), "")
                        _GridData_CuocTC.Item("ColWidths", "", True) = Converts.ArrayInt2Str(g.Sheet.GetColWidths, ",")
                        'Bắt đầu 04.11.2014 chỉnh sửa ColWidth ngay ở mục .Infos để lưu vào file mdb hiện tại, để khi Upload lên trình chủ sẽ không bị lỗi ngược version
                        If g.Infos IsNot Nothing Then
                            g.Infos.Item("ColWidths", "", True) = Converts.ArrayInt2Str(g.Sheet.GetColWidths, ",")
                            _GridData_CuocTC.Item("Infos", "", True) = FenveVia.Compression.CompressFuns.CompressString(g.Infos.ToStrX, "")
                        Else
                            _GridData_CuocTC.Item("Infos", "", True) = ""
                        End If
                    End If
                    g = Nothing
                End If
                Return _GridData_CuocTC
            End Get
            Set(ByVal Value As StringHash)
                _GridData_CuocTC = Value
            End Set
        End Property

        Dim _GridData_GiaNC As New StringHash("")

        Friend Property GridData_GiaNC(Optional ByVal ReGetFromGrid As Boolean = False) As StringHash
            Get
                If ReGetFromGrid = True AndAlso Editor IsNot Nothing Then
                    _GridData_GiaNC = New StringHash("")
                    Dim g As GridGiaNCQT = Editor.UNhanCong1.GridGiaNC1
                    ' FillData refreshes the sheet for this item before it is read, so the
                    ' snapshot does not carry rows the shared sheet kept from another item.
                    g.FillData()
                    _GridData_GiaNC.Item("Data", "", True) = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(g.Data), "")
                    _GridData_GiaNC.Item("ColWidths", "", True) = Converts.ArrayInt2Str(g.ColWidths, ",")
                    ' The enum value is stored as it is, next to the data. FromStr reads the
                    ' pricing method from the separate "NC_CachTinhGiaNC" entry, not from this
                    ' key.
                    _GridData_GiaNC.Item("CachTinhGiaNC", "", True) = NC_CachTinhGiaNC
                    g = Nothing
                End If
                Return _GridData_GiaNC
            End Get
            Set(ByVal Value As StringHash)
                _GridData_GiaNC = Value
            End Set
        End Property

        Dim _GridData_THNC As New StringHash("")

        Friend Property GridData_THNC(Optional ByVal ReGetFromGrid As Boolean = False) As StringHash
            Get
                If ReGetFromGrid = True AndAlso Editor IsNot Nothing Then
                    _GridData_THNC = New StringHash("")
                    Dim g As GridTHNC = Editor.UNhanCong1.GridTHNC1
                    g.FillData()
                    _GridData_THNC.Item("Data", "", True) = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(g.Data), "")
                    _GridData_THNC.Item("ColWidths", "", True) = Converts.ArrayInt2Str(g.ColWidths, ",")
                    ' HienChiTietKL is kept as Boolean text, as in the material and machine
                    ' summaries.
                    _GridData_THNC.Item("HienChiTietKL", "", True) = g.HienChiTietKL.ToString
                    g = Nothing
                End If
                Return _GridData_THNC
            End Get
            Set(ByVal Value As StringHash)
                _GridData_THNC = Value
            End Set
        End Property

        Dim _GridData_TinhGiaNC As New StringHash("")

        Friend Property GridData_TinhGiaNC(Optional ByVal ReGetFromGrid As Boolean = False) As StringHash
            Get
                ' The calculation sheets are kept where the item's price method uses them (its price sheet
                ' fills them then); otherwise the item keeps what it had.
                If ReGetFromGrid = True AndAlso Editor IsNot Nothing AndAlso NC_CachTinhGiaNC = CachTinhGiaNCEnum.TinhTrucTiep Then
                    _GridData_TinhGiaNC = New StringHash("")
                    Dim g As uNhanCongQT = Editor.UNhanCong1
                    ' The sheet is chosen by comparing the text of AppMain.cbTinhTP with a fixed
                    ' string. The matching branch stores Infos text and the labour list, joined by
                    ' sp_oDataRow, in "Data" and writes no "ColWidths". The other branch fills
                    ' GridTinhGiaNC1 and stores its table and widths.
                    If Converts.ToStr(AppMain.cbTinhTP.Text, "") = "Lâm Đồngzzz" Then
                        Dim t As Telraren.TinhGiaNC.GridTinhGiaNC = g.GridTinhGiaNC2
                        _GridData_TinhGiaNC.Item("Data", "", True) = FenveVia.Compression.CompressFuns.CompressString(t.Infos.ToStrX() & sp_oDataRow & t.NCs_ToString(), "")
                        t = Nothing
                    Else
                        Dim t As GridTinhGiaNCQT = g.GridTinhGiaNC1
                        t.FillData()
                        _GridData_TinhGiaNC.Item("Data", "", True) = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(t.Data), "")
                        _GridData_TinhGiaNC.Item("ColWidths", "", True) = Converts.ArrayInt2Str(t.ColWidths, ",")
                        t = Nothing
                    End If
                    g = Nothing
                End If
                Return _GridData_TinhGiaNC
            End Get
            Set(ByVal Value As StringHash)
                _GridData_TinhGiaNC = Value
            End Set
        End Property

        Dim _GridData_GiaM As New StringHash("")

        Friend Property GridData_GiaM(Optional ByVal ReGetFromGrid As Boolean = False) As StringHash
            Get
                If ReGetFromGrid = True AndAlso Editor IsNot Nothing Then
                    _GridData_GiaM = New StringHash("")
                    Dim g As GridGiaMQT = Editor.UMay1.GridGiaM1
                    g.FillData()
                    _GridData_GiaM.Item("Data", "", True) = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(g.Data), "")
                    _GridData_GiaM.Item("ColWidths", "", True) = Converts.ArrayInt2Str(g.ColWidths, ",")
                    g = Nothing
                End If
                Return _GridData_GiaM
            End Get
            Set(ByVal Value As StringHash)
                _GridData_GiaM = Value
            End Set
        End Property

        Dim _GridData_THM As New StringHash("")

        Friend Property GridData_THM(Optional ByVal ReGetFromGrid As Boolean = False) As StringHash
            Get
                If ReGetFromGrid = True AndAlso Editor IsNot Nothing Then
                    _GridData_THM = New StringHash("")
                    Dim g As GridTHMQT = Editor.UMay1.GridTHM1
                    ' As the materials summary, a fill that finds nothing leaves the rows it held.
                    If g.FillData() Then _GridData_THM.Item("Data", "", True) = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(g.Data), "")
                    _GridData_THM.Item("ColWidths", "", True) = Converts.ArrayInt2Str(g.ColWidths, ",")
                    _GridData_THM.Item("HienChiTietKL", "", True) = g.HienChiTietKL.ToString
                    g = Nothing
                End If
                Return _GridData_THM
            End Get
            Set(ByVal Value As StringHash)
                _GridData_THM = Value
            End Set
        End Property

        Dim _GridData_BuGiaCM As New StringHash("")

        Friend Property GridData_BuGiaCM(Optional ByVal ReGetFromGrid As Boolean = False) As StringHash
            Get
                ' Refreshes only when the machine method is TinhTheoBuGia or NhanHeSoVaBuGia. For
                ' other methods the earlier snapshot stays, even while the editor shows this item.
                If ReGetFromGrid = True AndAlso Editor IsNot Nothing AndAlso (May_CachTinhGiaMay = CachTinhGiaMayEnum.TinhTheoBuGia OrElse May_CachTinhGiaMay = CachTinhGiaMayEnum.NhanHeSoVaBuGia) Then
                    _GridData_BuGiaCM = New StringHash("")
                    Dim g As GridBGCMQT = Editor.UMay1.GridBGCM1
                    g.FillData()
                    _GridData_BuGiaCM.Item("Data", "", True) = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(g.Data), "")
                    _GridData_BuGiaCM.Item("ColWidths", "", True) = Converts.ArrayInt2Str(g.ColWidths, ",")
                    ' Read from AppMain.MyGD rather than Me. txt_TieuDeBang keeps the sheet's
                    ' table title.
                    _GridData_BuGiaCM.Item("CachTinhGiaHTNCLaiMay", "", True) = AppMain.MyGD.CachTinhGiaHTNCLaiMay
                    _GridData_BuGiaCM.Item("txt_TieuDeBang", "", True) = g.txt_TieuDeBang
                    g = Nothing
                End If
                Return _GridData_BuGiaCM
            End Get
            Set(ByVal Value As StringHash)
                _GridData_BuGiaCM = Value
            End Set
        End Property

        Dim _GridData_TinhGiaM As New StringHash("")

        Friend Property GridData_TinhGiaM(Optional ByVal ReGetFromGrid As Boolean = False) As StringHash
            Get
                ' Refreshes only for TinhTrucTiepTuNguyenGia; with any other machine method the
                ' earlier snapshot stays.
                If ReGetFromGrid = True AndAlso Editor IsNot Nothing AndAlso May_CachTinhGiaMay = CachTinhGiaMayEnum.TinhTrucTiepTuNguyenGia Then
                    _GridData_TinhGiaM = New StringHash("")
                    Dim g As GridTinhGiaMQT = Editor.UMay1.GridTinhGiaM1
                    g.FillData()
                    _GridData_TinhGiaM.Item("Data", "", True) = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(g.Data), "")
                    _GridData_TinhGiaM.Item("ColWidths", "", True) = Converts.ArrayInt2Str(g.ColWidths, ",")
                    g = Nothing
                End If
                Return _GridData_TinhGiaM
            End Get
            Set(ByVal Value As StringHash)
                _GridData_TinhGiaM = Value
            End Set
        End Property

        Dim _GridData_THNL As New StringHash("")

        Friend Property GridData_THNL(Optional ByVal ReGetFromGrid As Boolean = False) As StringHash
            Get
                ' No fill runs. The sheet's rows are taken as they stand, and the extra test skips
                ' the snapshot when the editor has no such sheet.
                If ReGetFromGrid = True AndAlso Editor IsNot Nothing AndAlso Editor.UMay1.GridTHNL1 IsNot Nothing Then
                    _GridData_THNL = New StringHash("")
                    Dim g As GridTHNLQT = Editor.UMay1.GridTHNL1
                    _GridData_THNL.Item("Data", "", True) = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(g.Data), "")
                    _GridData_THNL.Item("ColWidths", "", True) = Converts.ArrayInt2Str(g.ColWidths, ",")
                    g = Nothing
                End If
                Return _GridData_THNL
            End Get
            Set(ByVal Value As StringHash)
                _GridData_THNL = Value
            End Set
        End Property

        Dim _GridData_THTL As New StringHash("")

        Friend Property GridData_THTL(Optional ByVal ReGetFromGrid As Boolean = False) As StringHash
            Get
                ' Same as GridData_THNL, for GridTHTL1.
                If ReGetFromGrid = True AndAlso Editor IsNot Nothing AndAlso Editor.UMay1.GridTHTL1 IsNot Nothing Then
                    _GridData_THTL = New StringHash("")
                    Dim g As GridTHTLQT = Editor.UMay1.GridTHTL1
                    _GridData_THTL.Item("Data", "", True) = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(g.Data), "")
                    _GridData_THTL.Item("ColWidths", "", True) = Converts.ArrayInt2Str(g.ColWidths, ",")
                    g = Nothing
                End If
                Return _GridData_THTL
            End Get
            Set(ByVal Value As StringHash)
                _GridData_THTL = Value
            End Set
        End Property

        Dim _GridData_ChietTinh As New StringHash("")

        Friend Property GridData_ChietTinh(Optional ByVal ReGetFromGrid As Boolean = False) As StringHash
            Get
                If ReGetFromGrid = True AndAlso Editor IsNot Nothing Then
                    Dim g As GridChietTinh = Editor.UDuThau1.GridChietTinh1
                    ' Filled with the table type and settings the item keeps, before they are reset.
                    g.FillData()
                    ' The hash is replaced after the fill. When the sheet has no table, the new
                    ' hash stays empty and the previous snapshot is dropped.
                    _GridData_ChietTinh = New StringHash("")
                    If g.BangChietTinh IsNot Nothing Then
                        _GridData_ChietTinh.Item("Data", "", True) = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(g.BangChietTinh.Data), "")
                        _GridData_ChietTinh.Item("ColWidths", "", True) = Converts.ArrayInt2Str(g.BangChietTinh.ColWidths, ",")
                        ' GetType.ToString stores the runtime type's full name, so the kind of
                        ' table in use is recorded along with its data.
                        _GridData_ChietTinh.Item("BangChietTinh", "", True) = g.BangChietTinh.GetType.ToString
                        _GridData_ChietTinh.Item("CoPhanTichBuGia", "", True) = g.BangChietTinh.CoPhanTichBuGia.ToString
                        ' This flag comes from the item's ChietTinh_NhanHeSoTruocBuGiaCM; the
                        ' neighbouring flags come from the table.
                        _GridData_ChietTinh.Item("NhanHeSoTruocBuGiaCM", "", True) = ChietTinh_NhanHeSoTruocBuGiaCM.ToString
                        _GridData_ChietTinh.Item("HienMSVT", "", True) = g.BangChietTinh.HienMSVT.ToString
                    End If
                    g = Nothing
                End If
                Return _GridData_ChietTinh
            End Get
            Set(ByVal Value As StringHash)
                _GridData_ChietTinh = Value
            End Set
        End Property

        Dim _GridData_DGTH As New StringHash("")

        Friend Property GridData_DGTH(Optional ByVal ReGetFromGrid As Boolean = False) As StringHash
            Get
                If ReGetFromGrid = True AndAlso Editor IsNot Nothing Then
                    _GridData_DGTH = New StringHash("")
                    Dim g As GridDGTH = Editor.UDuThau1.GridDGTH1
                    ' From the works' unit prices that the breakdown (kept just before) worked out.
                    g.FillData()
                    _GridData_DGTH.Item("Data", "", True) = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(g.Data), "")
                    _GridData_DGTH.Item("ColWidths", "", True) = Converts.ArrayInt2Str(g.ColWidths, ",")
                    g = Nothing
                End If
                Return _GridData_DGTH
            End Get
            Set(ByVal Value As StringHash)
                _GridData_DGTH = Value
            End Set
        End Property

        Dim _GridData_DGTH99 As New StringHash("")

        Friend Property GridData_DGTH99(Optional ByVal ReGetFromGrid As Boolean = False) As StringHash
            Get
                If ReGetFromGrid = True AndAlso FrmQuyetToan.getInstance().Visible Then
                    ' The settlement window's sheets (the main window holds none of these) while it is open;
                    ' otherwise the item keeps what it has.
                    _GridData_DGTH99 = New StringHash("")
                    ' Reached through the settlement window's nested editor. No fill runs, so the
                    ' rows are taken as the sheet holds them.
                    Dim g As GridDGTH99 = FrmQuyetToan.getInstance().UMainContentsQT1.UGDEditor1.UDuThau1.GridDGTH991
                    _GridData_DGTH99.Item("Data", "", True) = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(g.Data), "")
                    _GridData_DGTH99.Item("ColWidths", "", True) = Converts.ArrayInt2Str(g.ColWidths, ",")
                    g = Nothing
                End If
                Return _GridData_DGTH99
            End Get
            Set(ByVal Value As StringHash)
                _GridData_DGTH99 = Value
            End Set
        End Property

        Dim _GridData_QTKLHT As New StringHash("")

        Friend Property GridData_QTKLHT(Optional ByVal ReGetFromGrid As Boolean = False) As StringHash
            Get
                If ReGetFromGrid = True AndAlso FrmQuyetToan.getInstance().Visible Then
                    _GridData_QTKLHT = New StringHash("")
                    Dim g As GridQTKLHT = FrmQuyetToan.getInstance().UMainContentsQT1.UGDEditor1.UQTKLHThanh1.GridQTKLHT1
                    ' Draw runs before the data is read. "TenMau" holds the sheet's template or ""
                    ' when there is none, so the key is always present.
                    g.Draw()
                    _GridData_QTKLHT.Item("Data", "", True) = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(g.Data), "")
                    If g.MauQTKLHT IsNot Nothing Then
                        _GridData_QTKLHT.Item("TenMau", "", True) = g.MauQTKLHT
                    Else
                        _GridData_QTKLHT.Item("TenMau", "", True) = ""
                    End If
                    _GridData_QTKLHT.Item("ColWidths", "", True) = Converts.ArrayInt2Str(g.ColWidths, ",")
                    g = Nothing
                End If
                Return _GridData_QTKLHT
            End Get
            Set(ByVal Value As StringHash)
                _GridData_QTKLHT = Value
            End Set
        End Property

        Dim _GridData_QTKLPS As New StringHash("")

        Friend Property GridData_QTKLPS(Optional ByVal ReGetFromGrid As Boolean = False) As StringHash
            Get
                If ReGetFromGrid = True AndAlso FrmQuyetToan.getInstance().Visible Then
                    _GridData_QTKLPS = New StringHash("")
                    Dim g As GridQTKLPS = FrmQuyetToan.getInstance().UMainContentsQT1.UGDEditor1.UQTKLPSinh1.GridQTKLPS1
                    ' Same steps as GridData_QTKLHT, for GridQTKLPS1 and its template.
                    g.Draw()
                    _GridData_QTKLPS.Item("Data", "", True) = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(g.Data), "")
                    If g.MauQTKLPS IsNot Nothing Then
                        _GridData_QTKLPS.Item("TenMau", "", True) = g.MauQTKLPS
                    Else
                        _GridData_QTKLPS.Item("TenMau", "", True) = ""
                    End If
                    _GridData_QTKLPS.Item("ColWidths", "", True) = Converts.ArrayInt2Str(g.ColWidths, ",")
                    g = Nothing
                End If
                Return _GridData_QTKLPS
            End Get
            Set(ByVal Value As StringHash)
                _GridData_QTKLPS = Value
            End Set
        End Property

        Dim _GridData_PTVT As New StringHash("")

        Friend Property GridData_PTVT(Optional ByVal ReGetFromGrid As Boolean = False) As StringHash
            Get
                ' There is no visibility or editor check. With ReGetFromGrid True, the settlement
                ' window's sheet is always filled and read, and its table name TenBangPTVT is kept
                ' with it.
                If ReGetFromGrid = True Then
                    _GridData_PTVT = New StringHash("")
                    Dim g As GridPTVTQT = FrmQuyetToan.getInstance().UMainContentsQT1.UGDEditor1.UPTVT1.GridPTVT1
                    g.FillData()
                    _GridData_PTVT.Item("Data", "", True) = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(g.Data), "")
                    _GridData_PTVT.Item("ColWidths", "", True) = Converts.ArrayInt2Str(g.ColWidths, ",")
                    _GridData_PTVT.Item("TenBangPTVT", "", True) = g.TenBangPTVT
                    g = Nothing
                End If
                Return _GridData_PTVT
            End Get
            Set(ByVal Value As StringHash)
                _GridData_PTVT = Value
            End Set
        End Property

        Dim _GridData_THGiaDuThau As New StringHash("")

        Friend Property GridData_THGiaDuThau(Optional ByVal ReGetFromGrid As Boolean = False) As StringHash
            Get
                ' Read from the main form's sheet without an editor check, as are the next three.
                ' The print options come from the parent panel's check boxes when the grid has a
                ' parent; otherwise those keys are absent.
                If ReGetFromGrid = True Then
                    _GridData_THGiaDuThau = New StringHash("")
                    Dim g As GridTHGiaDuThau = Form1.UMainContents1.UTHGiaDuThau1.GridTHGiaDuThau1
                    _GridData_THGiaDuThau.Item("Data", "", True) = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(g.Data), "")
                    _GridData_THGiaDuThau.Item("ColWidths", "", True) = Converts.ArrayInt2Str(g.ColWidths, ",")
                    If g.MyParent IsNot Nothing Then
                        _GridData_THGiaDuThau.Item("CoInQuocHieu", "", True) = Converts.ToStr(g.MyParent.chk_CoInQuocHieu.Checked, "")
                        _GridData_THGiaDuThau.Item("CoInChuKy", "", True) = Converts.ToStr(g.MyParent.chk_CoInChuKy.Checked, "")
                    End If
                    g = Nothing
                End If
                Return _GridData_THGiaDuThau
            End Get
            Set(ByVal Value As StringHash)
                _GridData_THGiaDuThau = Value
            End Set
        End Property

        Dim _GridData_THCPXD As New StringHash("")

        Friend Property GridData_THCPXD(Optional ByVal ReGetFromGrid As Boolean = False) As StringHash
            Get
                If ReGetFromGrid = True Then
                    _GridData_THCPXD = New StringHash("")
                    Dim g As GridTHCPXD = Form1.UMainContents1.UTHCPXD1.GridTHCPXD1
                    _GridData_THCPXD.Item("Data", "", True) = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(g.Data), "")
                    _GridData_THCPXD.Item("ColWidths", "", True) = Converts.ArrayInt2Str(g.ColWidths, ",")
                    If g.MyParent IsNot Nothing Then
                        _GridData_THCPXD.Item("CoInQuocHieu", "", True) = Converts.ToStr(g.MyParent.chk_CoInQuocHieu.Checked, "")
                        _GridData_THCPXD.Item("CoInChuKy", "", True) = Converts.ToStr(g.MyParent.chk_CoInChuKy.Checked, "")
                    End If
                    g = Nothing
                End If
                Return _GridData_THCPXD
            End Get
            Set(ByVal Value As StringHash)
                _GridData_THCPXD = Value
            End Set
        End Property

        Dim _GridData_THCPTB As New StringHash("")

        Friend Property GridData_THCPTB(Optional ByVal ReGetFromGrid As Boolean = False) As StringHash
            Get
                If ReGetFromGrid = True Then
                    _GridData_THCPTB = New StringHash("")
                    Dim g As GridTHCPTB = Form1.UMainContents1.UTHCPTB1.GridTHCPTB1
                    _GridData_THCPTB.Item("Data", "", True) = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(g.Data), "")
                    _GridData_THCPTB.Item("ColWidths", "", True) = Converts.ArrayInt2Str(g.ColWidths, ",")
                    If g.MyParent IsNot Nothing Then
                        _GridData_THCPTB.Item("CoInQuocHieu", "", True) = Converts.ToStr(g.MyParent.chk_CoInQuocHieu.Checked, "")
                        _GridData_THCPTB.Item("CoInChuKy", "", True) = Converts.ToStr(g.MyParent.chk_CoInChuKy.Checked, "")
                    End If
                    g = Nothing
                End If
                Return _GridData_THCPTB
            End Get
            Set(ByVal Value As StringHash)
                _GridData_THCPTB = Value
            End Set
        End Property

        Dim _GridData_THKP As New StringHash("")

        Friend Property GridData_THKP(Optional ByVal ReGetFromGrid As Boolean = False) As StringHash
            Get
                If ReGetFromGrid = True Then
                    _GridData_THKP = New StringHash("")
                    Dim g As GridTHKP = Form1.UMainContents1.UTHKP1.GridTHKP1
                    _GridData_THKP.Item("Data", "", True) = FenveVia.Compression.CompressFuns.CompressString(RenreDex.EtaMDB.MDBFunctions.DataTable2Str(g.Data), "")
                    _GridData_THKP.Item("ColWidths", "", True) = Converts.ArrayInt2Str(g.ColWidths, ",")
                    ' Here the signature flag is read from the grid itself, and no "CoInQuocHieu"
                    ' key is written.
                    _GridData_THKP.Item("CoInChuKy", "", True) = Converts.ToStr(g.CoInChuKy, "")
                    g = Nothing
                End If
                Return _GridData_THKP
            End Get
            Set(ByVal Value As StringHash)
                _GridData_THKP = Value
            End Set
        End Property

        Dim _GridData_Bia As New StringHash("")

        Friend Property GridData_Bia(Optional ByVal ReGetFromGrid As Boolean = False) As StringHash
            Get
                ' Nothing is read from a sheet; a refresh only resets the snapshot to an empty
                ' hash.
                If ReGetFromGrid = True Then
                    _GridData_Bia = New StringHash("")
                End If
                Return _GridData_Bia
            End Get
            Set(ByVal Value As StringHash)
                _GridData_Bia = Value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' DataClass does not write ChiPhiTrucTiep or GiaTriXDSauThue, so they start at 0 after
        ''' loading. GiaTriDGTH, GiaTriXDTruocThue, GiaTriThueVAT and GiaTriXDLanTrai are written
        ''' and read back by name.
        ''' </summary>
        Friend ChiPhiTrucTiep As Double = 0
        ''' <summary>
        ''' Giá trị XD trước thuế
        ''' </summary>
        ''' <remarks></remarks>
        Dim _GiaTriXDTruocThue As Double = 0
        Friend Property GiaTriXDTruocThue() As Double
            Get
                Return _GiaTriXDTruocThue
            End Get
            Set(ByVal value As Double)
                _GiaTriXDTruocThue = value
            End Set
        End Property

        Friend GiaTriThueVAT As Double = 0

        Friend GiaTriXDSauThue As Double = 0

        Friend GiaTriXDLanTrai As Double = 0

        Dim _GiaTriTHKPHM As Double = 0

        ''' <summary>
        ''' Saved inside _Properties under "GiaTriTHKPHM" by GetHMInfos and read back by SetHMInfos,
        ''' not as an entry of its own.
        ''' </summary>
        Friend Property GiaTriTHKPHM() As Double
            Get
                Return _GiaTriTHKPHM
            End Get
            Set(ByVal value As Double)
                _GiaTriTHKPHM = value
            End Set
        End Property

        Dim _GiaTriDGTH As Double = 0

        Friend Property GiaTriDGTH() As Double
            Get
                Return _GiaTriDGTH
            End Get
            Set(ByVal value As Double)
                _GiaTriDGTH = value
            End Set
        End Property

#Region "DataClass"

        ''' <summary>
        ''' Các thông tin: tên gói thầu, lương tối thiểu chung, phụ cấp lưu động, ... Dấu phân cách |
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetHMInfos() As String
            ' Sixteen fields joined by sp_iDataRow, in the order SetHMInfos reads them by index:
            ' name, the two wage bases, eight allowance rates, template name and four fuel prices.
            ' The backing fields are written raw, so an unset rate goes out as its negative marker
            ' rather than as the looked-up default. sp_oDataRow then separates the list from the
            ' properties text.
            Dim hminfs As String = _TenGD & sp_iDataRow & _LuongTTChung & sp_iDataRow & _LuongTTvung & sp_iDataRow & _PCKhuVuc & sp_iDataRow _
                                            & _PCLuuDong & sp_iDataRow & _TrachNhiem & sp_iDataRow & _PCDocHai & sp_iDataRow _
                                            & _LuongPhu & sp_iDataRow & _PCKhoanTT & sp_iDataRow & _PCKoOnDinhSX & sp_iDataRow & _PCThuHut & sp_iDataRow & _TenMauTHKPHM _
                                            & sp_iDataRow & GiaNLHT_Dien & sp_iDataRow & GiaNLHT_Xang & sp_iDataRow & GiaNLHT_Diezel & sp_iDataRow & GiaNLHT_Mazut & sp_oDataRow
            If _Properties Is Nothing Then
                _Properties = New StringHash("")
            End If
            ' Written into the hash just before ToStrX, so the summary value travels with the
            ' properties text. The GiaNLHT prices are in the hash as well, because SpecialGia
            ' stores them there.
            _Properties.Item("GiaTriTHKPHM", "", True) = GiaTriTHKPHM
            hminfs &= _Properties.ToStrX

            Return hminfs
        End Function

        Private Sub SetHMInfos(ByVal str As String)
            ' Splits at sp_oDataRow. With exactly two parts, the second rebuilds _Properties; with
            ' any other count, the properties are left as they were. The positional values are
            ' applied afterwards, so the four fuel prices from the list overwrite the same keys
            ' just read from the properties.
            If str = "" Then Exit Sub
            Dim is1 As String() = Split(str, sp_oDataRow)
            If is1.Length = 2 Then
                _Properties = New StringHash(is1(1))
                If _Properties.ContainsKey("GiaTriTHKPHM") Then
                    GiaTriTHKPHM = Converts.ToDbl(_Properties.Item("GiaTriTHKPHM", "", True), 0)
                End If
                ' When VanBanTinhGiaCM holds "TT012015", that value moves to VanBanTinhGiaNC and
                ' VanBanTinhGiaCM becomes "TT062010".
                If _Properties.Item("VanBanTinhGiaCM", "", True) = "TT012015" Then
                    _Properties.Item("VanBanTinhGiaNC", "", True) = "TT012015"
                    _Properties.Item("VanBanTinhGiaCM", "", True) = "TT062010"
                End If
            End If
            is1 = Split(is1(0), sp_iDataRow)
            _TenGD = is1(0)
            ' Each field is read only when the list is long enough, so a shorter list leaves the
            ' later values as they were. Values pass through the property setters into the backing
            ' fields. Unreadable text becomes 0, and 0 counts as a value set on the item.
            If is1.Length >= 2 Then LuongTTChung = Converts.ToDbl(is1(1), 0)
            If is1.Length >= 3 Then LuongTTVung = Converts.ToDbl(is1(2), 0)
            If is1.Length >= 4 Then PCKhuVuc = Converts.ToDbl(is1(3), 0)
            If is1.Length >= 5 Then PCLuuDong = Converts.ToDbl(is1(4), 0)
            If is1.Length >= 6 Then TrachNhiem = Converts.ToDbl(is1(5), 0)
            If is1.Length >= 7 Then PCDocHai = Converts.ToDbl(is1(6), 0)
            If is1.Length >= 8 Then LuongPhu = Converts.ToDbl(is1(7), 0)
            If is1.Length >= 9 Then KhoanTrucTiep = Converts.ToDbl(is1(8), 0)
            If is1.Length >= 10 Then KhongOnDinhSX = Converts.ToDbl(is1(9), 0)
            If is1.Length >= 11 Then PCThuHut = Converts.ToDbl(is1(10), 0)
            If is1.Length >= 12 Then TenMauTHKPHM = is1(11)
            If is1.Length >= 13 Then GiaNLHT_Dien = Converts.ToDbl(is1(12), 0)
            If is1.Length >= 14 Then GiaNLHT_Xang = Converts.ToDbl(is1(13), 0)
            If is1.Length >= 15 Then GiaNLHT_Diezel = Converts.ToDbl(is1(14), 0)
            If is1.Length >= 16 Then GiaNLHT_Mazut = Converts.ToDbl(is1(15), 0)
            is1 = Nothing
        End Sub

        Private Function GetGridTLInfos() As String
            Try
                ' Reads the main window's quantities sheet. On any exception it reports and returns "", and
                ' DataClass still writes the entry with an empty value.
                Dim g As GridTLQT = AppMain.MyHMEditor.UTienLuong1.GridTL1
                Dim shinfos As New StringHash("")
                shinfos.Add("chk_AnDienGiaiKL", g.chk_AnDienGiaiKL.Checked)
                shinfos.Add("chk_ShowCols_DonGia", g.chk_ShowCols_DonGia.Checked)
                shinfos.Add("chk_ShowCols_HeSo", g.chk_ShowCols_HeSo.Checked)
                shinfos.Add("chk_ShowCols_KichThuoc", g.chk_ShowCols_KichThuoc.Checked)
                shinfos.Add("chk_ShowCols_ThanhTien", g.chk_ShowCols_ThanhTien.Checked)
                shinfos.Add("chk_ShowCols_VLPhu", g.chk_ShowCols_VLPhu.Checked)
                shinfos.Add("StartRow", g.StartRow)
                shinfos.Add("StartColumn", g.StartColumn)
                ' When the sheet has no selection, one is created on the sheet itself, not only in
                ' the saved text.
                If g.RangeSelected Is Nothing Then g.RangeSelected = New MiraLio.WelroVan.Range(5, 2, 1, 1)
                shinfos.Add("RangeSelectedRowIndex", g.RangeSelected.RowIndex)
                shinfos.Add("RangeSelectedColumnIndex", g.RangeSelected.ColumnIndex)
                shinfos.Add("ColWidths", Converts.ArrayInt2Str(g.ColWidths, ","))
                ' The item's own flag is saved alongside the sheet settings, and SetGridTLInfos
                ' reads it back from this entry.
                shinfos.Add("LinkDonGiaTuChietTinh", LinkDonGiaTuChietTinh)
                shinfos.Add("txt_TieuDeBang", g.txt_TieuDeBang)
                ' Column headers are joined with "|", so a header text containing "|" splits into
                ' extra headers on load.
                shinfos.Add("txt_ColHeaders", Join(g.txt_ColHeaders, "|"))
                Return shinfos.ToStrX
            Catch ex As Exception
                mEEr.Report(ex, "GetGridTLInfos", "", Nothing)
                Return ""
            End Try
        End Function

        Private Function SetGridTLInfos(ByVal str As String) As Boolean
            Try
                ' Returns False for empty text or on any exception (which is reported). It returns
                ' True only after every setting has been applied.
                If str = "" Then Return False
                Dim shinfos As New StringHash(str)
                Dim ss As String
                Dim g As GridTLQT = AppMain.MyHMEditor.UTienLuong1.GridTL1
                ' MeLoadOK stays False while the check boxes and positions are set, and is turned
                ' back on at the end.
                g.MeLoadOK = False
                'load
                g.chk_AnDienGiaiKL.Checked = Converts.ToBool(shinfos.Item("chk_AnDienGiaiKL", "", True), False)
                g.chk_ShowCols_DonGia.Checked = Converts.ToBool(shinfos.Item("chk_ShowCols_DonGia", "", True), False)
                g.chk_ShowCols_HeSo.Checked = Converts.ToBool(shinfos.Item("chk_ShowCols_HeSo", "", True), False)
                g.chk_ShowCols_KichThuoc.Checked = Converts.ToBool(shinfos.Item("chk_ShowCols_KichThuoc", "", True), False)
                g.chk_ShowCols_ThanhTien.Checked = Converts.ToBool(shinfos.Item("chk_ShowCols_ThanhTien", "", True), False)
                g.chk_ShowCols_VLPhu.Checked = Converts.ToBool(shinfos.Item("chk_ShowCols_VLPhu", "", True), False)
                LinkDonGiaTuChietTinh = Converts.ToBool(shinfos.Item("LinkDonGiaTuChietTinh", False, True), False)
                g.StartRow = Converts.ToInt(shinfos.Item("StartRow", "", True), 0)
                g.StartColumn = Converts.ToInt(shinfos.Item("StartColumn", "", True), 0)
                ' A missing selection is created before its two indexes are assigned, and missing
                ' or unreadable indexes become 0.
                If g.RangeSelected Is Nothing Then g.RangeSelected = New MiraLio.WelroVan.Range(-1, -1, 0, 0)
                g.RangeSelected.RowIndex = Converts.ToInt(shinfos.Item("RangeSelectedRowIndex", "", True), 0)
                g.RangeSelected.ColumnIndex = Converts.ToInt(shinfos.Item("RangeSelectedColumnIndex", "", True), 0)
                Dim iss As Integer() = Converts.Str2IntArray(shinfos.Item("ColWidths", "", True), ",")
                ' Widths are applied only when at least 23 are stored, and only the first 23 are
                ' used. Example: 25 stored widths set columns 0 to 22 and ignore the last two,
                ' while 20 stored widths set none.
                If iss IsNot Nothing AndAlso iss.Length >= 23 Then
                    'khắc phục trường hợp thêm Cột
                    For i As Integer = 0 To 22
                        g.ColumnWidth(i) = iss(i)
                    Next
                End If
                ' Title and headers replace the sheet's own only when non-blank. The headers also
                ' need at least one "|".
                ss = shinfos.Item("txt_TieuDeBang", "", False).Trim
                If ss <> "" Then g.txt_TieuDeBang = ss
                ss = shinfos.Item("txt_ColHeaders", "", False).Trim
                If ss <> "" AndAlso ss.Contains("|") Then g.txt_ColHeaders = Split(ss, "|")
                g.MeLoadOK = True
                g = Nothing
                shinfos = Nothing
                Return True
            Catch ex As Exception
                mEEr.Report(ex, "SetGridTLInfos", "", Nothing)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Builds the item string as name/value entries: sp_oHMInfos separates entries and
        ''' sp_iHMInfos separates each name from its value. FromStr finds entries by name, so the
        ''' names here must match the ones it looks up, such as "_GridData_CuocSong" and
        ''' "GridData_CuocTC". Any exception reports and returns "", discarding the whole string.
        ''' </summary>
        Friend Function DataClass() As String
            Try
                Dim st As String = "GetHMInfos" & sp_iHMInfos & GetHMInfos()
                ' Written only when TL data exists. FromStr builds a new TL object when this entry
                ' is absent.
                If _TLData IsNot Nothing Then st &= sp_oHMInfos & "_TLData.DataClass" & sp_iHMInfos & _TLData.DataClass()
                ' Reads the main window's quantities sheet, whichever item that sheet currently
                ' shows.
                st &= sp_oHMInfos & "GetGridTLInfos" & sp_iHMInfos & GetGridTLInfos()
                st &= sp_oHMInfos & "VL_CachTinhGiaVL" & sp_iHMInfos & Converts.ToInt(VL_CachTinhGiaVL, 0)
                ' Snapshots are written as stored, without re-reading the sheets; GridData_SaveAll
                ' is what refreshes them.
                If GridData_CuocOto(False) IsNot Nothing Then st &= sp_oHMInfos & "GridData_CuocOto" & sp_iHMInfos & GridData_CuocOto(False).ToStrX
                If _GridData_CuocSong IsNot Nothing Then st &= sp_oHMInfos & "_GridData_CuocSong" & sp_iHMInfos & _GridData_CuocSong.ToStrX
                If _GridData_CuocTC IsNot Nothing Then st &= sp_oHMInfos & "GridData_CuocTC" & sp_iHMInfos & _GridData_CuocTC.ToStrX
                st &= sp_oHMInfos & "VL_TenBangCuocOto" & sp_iHMInfos & VL_TenBangCuocOto
                st &= sp_oHMInfos & "VL_TenBangCuocTC" & sp_iHMInfos & VL_TenBangCuocTC
                st &= sp_oHMInfos & "NC_CachTinhGiaNC" & sp_iHMInfos & Converts.ToInt(NC_CachTinhGiaNC, 0)
                ' The wage bases are written again here, raw. FromStr applies these entries after
                ' SetHMInfos, so they win over the positional values.
                st &= sp_oHMInfos & "LuongTTChung" & sp_iHMInfos & _LuongTTChung
                st &= sp_oHMInfos & "LuongTTVung" & sp_iHMInfos & _LuongTTvung
                st &= sp_oHMInfos & "May_CachTinhGiaMay" & sp_iHMInfos & Converts.ToInt(May_CachTinhGiaMay, 0)
                st &= sp_oHMInfos & "May_CoBuNguyenGia" & sp_iHMInfos & May_CoBuNguyenGia.ToString()
                st &= sp_oHMInfos & "May_CoBuGiaNC" & sp_iHMInfos & May_CoBuGiaNC.ToString()
                st &= sp_oHMInfos & "May_CoBuGiaNL" & sp_iHMInfos & May_CoBuGiaNL.ToString()
                st &= sp_oHMInfos & "May_TuDongNoiSuyGiaGocNC" & sp_iHMInfos & TuDongNoiSuyGiaGocNC.ToString()
                ' Appends the breakdown options to st through the ByRef parameter.
                ChietTinh_GetInfos(st)
                If MauTHKPHM(True) IsNot Nothing Then st &= sp_oHMInfos & "MauTHKPHM" & sp_iHMInfos & MauTHKPHM(True).ToStrX
                If _GridData_QTKLHT IsNot Nothing Then st &= sp_oHMInfos & "GridData_THKPHM" & sp_iHMInfos & _GridData_QTKLHT.ToStrX
                st &= sp_oHMInfos & "GiaTriDGTH" & sp_iHMInfos & GiaTriDGTH
                st &= sp_oHMInfos & "GiaTriXDTruocThue" & sp_iHMInfos & GiaTriXDTruocThue
                st &= sp_oHMInfos & "GiaTriThueVAT" & sp_iHMInfos & GiaTriThueVAT
                st &= sp_oHMInfos & "GiaTriXDLanTrai" & sp_iHMInfos & GiaTriXDLanTrai
                ' The signatures go last, as their ToStrX text, which FromStr hands to a new
                ' cSignatureCollection.
                If _SignCollection IsNot Nothing Then st &= sp_oHMInfos & "_SignCollection" & sp_iHMInfos & _SignCollection.ToStrX
                Return st
            Catch ex As Exception
                mEEr.Report(ex, "cGiaiDoan.DataClass", "", Nothing)
                Return ""
            End Try
        End Function

        ''' <summary>
        '''  Khởi tạo
        ''' </summary>
        ''' <param name="HMStr"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function FromStr(ByVal HMStr As String) As Boolean
            Try
                ' Clear runs first, so the template, CTVT and signatures are reset before any
                ' entry is applied.
                Clear()
                If HMStr = "" Then
                    ' A new phase rounds columns 6 and 7 of GridDGTH1 to whole numbers, takes the
                    ' default cost summary template and returns False.
                    ColumnRound("GridDGTH1", 6) = 0
                    ColumnRound("GridDGTH1", 7) = 0
                    MauTHKPHMMacDinh()
                    Return False
                End If
                ' Each sp_oHMInfos part is split again at sp_iHMInfos. Parts without that
                ' separator are dropped, and a value keeps only the piece before any further
                ' sp_iHMInfos. A repeated name makes Hashtable.Add throw, which the outer Catch
                ' reports, so no entry is applied.
                Dim is1() As String = Split(HMStr, sp_oHMInfos)
                Dim s() As String = Nothing
                Dim shi As New Hashtable
                For i As Integer = 0 To is1.Length - 1
                    s = Split(is1(i), sp_iHMInfos)
                    If s.Length >= 2 Then
                        shi.Add(s(0), s(1))
                    End If
                Next

                ' GetHMInfos is applied first, so later entries such as "LuongTTChung" override
                ' its positional values.
                If shi.ContainsKey("GetHMInfos") Then
                    SetHMInfos(shi.Item("GetHMInfos"))
                End If

                If shi.ContainsKey("_TLData.DataClass") Then
                    ' Only the text before any further sp_iHMInfos is used to build the TL data.
                    ' The quantities sheet settings are applied only together with TL data.
                    s = Split(shi.Item("_TLData.DataClass"), sp_iHMInfos)
                    _TLData = New RenreDex.Zendaria.WelroVan.cTLData(s(0))
                    If shi.ContainsKey("GetGridTLInfos") Then SetGridTLInfos(shi.Item("GetGridTLInfos"))
                End If
                ' From here on _TLData is set, unless an earlier step threw. CTVT, _VTs_FromTLData
                ' and GetGiaTBs read it.
                If _TLData Is Nothing Then _TLData = New RenreDex.Zendaria.WelroVan.cTLData(10)
                If shi.ContainsKey("GetGridTLInfos") Then
                    ' The column widths from this entry are also copied into the tender grid
                    ' snapshot.
                    Dim shinfos As New StringHash(shi.Item("GetGridTLInfos"))
                    If shinfos IsNot Nothing AndAlso shinfos.ContainsKey("ColWidths") Then
                        If _GridData_TienLuong Is Nothing Then _GridData_TienLuong = New StringHash("")
                        _GridData_TienLuong.Item("ColWidths", "", True) = shinfos.Item("ColWidths", "", True)
                    End If
                End If
                If shi.ContainsKey("VL_CachTinhGiaVL") Then
                    VL_CachTinhGiaVL = Converts.ToInt(shi.Item("VL_CachTinhGiaVL"), 0)
                    ' The settlement window's material price sheet gets its option button set to
                    ' match. MeLoadOK is off during the change and then restored to its earlier
                    ' state. A method value not listed leaves the buttons as they are.
                    Dim g As GridGiaVLQT = FrmQuyetToan.getInstance().UMainContentsQT1.UGDEditor1.UVatLieu1.GridGiaVL1
                    Dim oldMeLoadOK As Boolean = g.MeLoadOK
                    g.MeLoadOK = False
                    Select Case VL_CachTinhGiaVL
                        Case CachTinhGiaVLEnum.NhapTay
                            g.opt_NhapTay.Checked = True
                        Case CachTinhGiaVLEnum.NhanHeSo
                            g.opt_NhanHeSo.Checked = True
                        Case CachTinhGiaVLEnum.CongCuocVC
                            g.opt_CuocVC.Checked = True
                        Case CachTinhGiaVLEnum.NhanHeSoVaCongCuocVC
                            g.opt_NhanHeSoVaCongCuocVC.Checked = True
                    End Select
                    g.MeLoadOK = oldMeLoadOK
                    g = Nothing
                End If

                ' The freight snapshot passes through
                ' mCuocOto.Convert_OldCuoc89_to_NewCuoc89_StringHash together with the table name
                ' entry. When that entry is absent, the Hashtable indexer returns Nothing for it.
                If shi.ContainsKey("GridData_CuocOto") Then GridData_CuocOto(False) = RenreDex.CuocOto.mCuocOto.Convert_OldCuoc89_to_NewCuoc89_StringHash( _
                         New StringHash(shi.Item("GridData_CuocOto")), shi.Item("VL_TenBangCuocOto"))
                If shi.ContainsKey("_GridData_CuocSong") Then _GridData_CuocSong = New StringHash(shi.Item("_GridData_CuocSong"))
                If shi.ContainsKey("GridData_CuocTC") Then _GridData_CuocTC = New StringHash(shi.Item("GridData_CuocTC"))
                If shi.ContainsKey("VL_TenBangCuocOto") Then VL_TenBangCuocOto = shi.Item("VL_TenBangCuocOto")
                If shi.ContainsKey("VL_TenBangCuocTC") Then VL_TenBangCuocTC = shi.Item("VL_TenBangCuocTC")

                If shi.ContainsKey("NC_CachTinhGiaNC") Then
                    NC_CachTinhGiaNC = Converts.ToInt(shi.Item("NC_CachTinhGiaNC"), 0)
                    ' The labour option buttons are set on the settlement window's labour sheet,
                    ' without the MeLoadOK guard used for materials.
                    Dim g As GridGiaNCQT = FrmQuyetToan.getInstance().UMainContentsQT1.UGDEditor1.UNhanCong1.GridGiaNC1
                    Select Case NC_CachTinhGiaNC
                        Case CachTinhGiaNCEnum.NhapTay
                            g.opt_NhapTay.Checked = True
                        Case CachTinhGiaNCEnum.NhanHeSo
                            g.opt_NhanHeSo.Checked = True
                        Case CachTinhGiaNCEnum.TinhTrucTiep
                            g.opt_TrucTiep.Checked = True
                    End Select
                    g = Nothing
                End If
                ' These override the positional values SetHMInfos applied, because they come
                ' later.
                If shi.ContainsKey("LuongTTChung") Then LuongTTChung = Converts.ToDbl(shi.Item("LuongTTChung"), 0)
                If shi.ContainsKey("LuongTTVung") Then LuongTTVung = Converts.ToDbl(shi.Item("LuongTTVung"), 0)
                ' The machine option buttons follow the five listed methods; any other value
                ' leaves them as they are.
                If shi.ContainsKey("May_CachTinhGiaMay") Then
                    May_CachTinhGiaMay = Converts.ToInt(shi.Item("May_CachTinhGiaMay"), 0)
                    Dim g As GridGiaMQT = FrmQuyetToan.getInstance().UMainContentsQT1.UGDEditor1.UMay1.GridGiaM1
                    Select Case May_CachTinhGiaMay
                        Case CachTinhGiaMayEnum.NhapTay
                            g.opt_NhapTay.Checked = True
                        Case CachTinhGiaMayEnum.TinhTheoBuGia
                            g.opt_BuGia.Checked = True
                        Case CachTinhGiaMayEnum.TinhTrucTiepTuNguyenGia
                            g.opt_TrucTiep.Checked = True
                        Case CachTinhGiaMayEnum.NhanHeSo
                            g.opt_NhanHeSo.Checked = True
                        Case CachTinhGiaMayEnum.NhanHeSoVaBuGia
                            g.opt_NhanHeSoVaBuGia.Checked = True
                    End Select
                    g = Nothing
                End If
                If shi.ContainsKey("May_CoBuNguyenGia") Then May_CoBuNguyenGia = Converts.ToBool(shi.Item("May_CoBuNguyenGia"), False)
                If shi.ContainsKey("May_CoBuGiaNC") Then May_CoBuGiaNC = Converts.ToBool(shi.Item("May_CoBuGiaNC"), False)
                If shi.ContainsKey("May_CoBuGiaNL") Then May_CoBuGiaNL = Converts.ToBool(shi.Item("May_CoBuGiaNL"), False)
                If shi.ContainsKey("May_TuDongNoiSuyGiaGocNC") Then TuDongNoiSuyGiaGocNC = Converts.ToBool(shi.Item("May_TuDongNoiSuyGiaGocNC"), True)
                If shi.ContainsKey("MauTHKPHM") Then
                    Dim mat As String = shi.Item("MauTHKPHM")
                    ' Read before it is set, so that the item takes the template's name (TenMauTHKPHM).
                    Dim Mau As cMauTHKPHM = If(MauTHKPHM(True), New cMauTHKPHM)
                    Mau.FromStr(mat, "")
                    MauTHKPHM(True) = Mau
                End If
                ' From here on _MauTHKPHM is not Nothing. When it has no lines, a file is looked
                ' for under PathData() & "MauTHKPHM": the named file first, then the first match
                ' of "*bu*.kphm", then "*truc *.kphm", then any ".kphm". Directory.GetFiles
                ' returns files in no guaranteed order. A missing folder throws, which ends the
                ' load through the Catch.
                If _MauTHKPHM Is Nothing Then _MauTHKPHM = New cMauTHKPHM
                If _MauTHKPHM IsNot Nothing Then
                    If _MauTHKPHM.Lines Is Nothing Then
                        If System.IO.File.Exists(PathData() & "MauTHKPHM\Mau TT06_2016_TT_BXD_BuGia.kphm") Then
                            _MauTHKPHM.Open(PathData() & "MauTHKPHM\Mau TT06_2016_TT_BXD_BuGia.kphm")
                        Else
                            Dim fns As String() = System.IO.Directory.GetFiles(PathData() & "MauTHKPHM", "*bu*.kphm")
                            If fns.Length > 0 Then
                                _MauTHKPHM.Open(fns(0))
                            Else
                                fns = System.IO.Directory.GetFiles(PathData() & "MauTHKPHM", "*truc *.kphm")
                                If fns.Length > 0 Then
                                    _MauTHKPHM.Open(fns(0))
                                Else
                                    fns = System.IO.Directory.GetFiles(PathData() & "MauTHKPHM", "*.kphm")
                                    If fns.Length > 0 Then
                                        _MauTHKPHM.Open(fns(0))
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Whether it was loaded from the string or opened from a file, the template
                    ' gets this item as parent before SetHeSosToParentHangMuc runs.
                    _MauTHKPHM.ParentGD = Me
                    _MauTHKPHM.SetHeSosToParentHangMuc()
                End If
                ' Breakdown options absent from the string keep the current values of their
                ' fields.
                ChietTinh_SetInfos(shi)
                If shi.ContainsKey("GiaTriDGTH") Then GiaTriDGTH = Converts.ToDbl(shi.Item("GiaTriDGTH"), 0)
                If shi.ContainsKey("GiaTriXDTruocThue") Then GiaTriXDTruocThue = Converts.ToDbl(shi.Item("GiaTriXDTruocThue"), 0)
                If shi.ContainsKey("GiaTriThueVAT") Then GiaTriThueVAT = Converts.ToDbl(shi.Item("GiaTriThueVAT"), 0)
                If shi.ContainsKey("GiaTriXDLanTrai") Then GiaTriXDLanTrai = Converts.ToDbl(shi.Item("GiaTriXDLanTrai"), 0)

                ' A stored signature entry replaces the set that Clear reset to defaults.
                If shi.ContainsKey("_SignCollection") Then _SignCollection = New cSignatureCollection(shi.Item("_SignCollection"))

                is1 = Nothing : s = Nothing
            Catch ex As Exception
                ' Loading stops at the failing step. Entries already applied stay, and the rest
                ' keep what Clear and the field defaults gave.
                mEEr.Report(ex, "cGiaiDoan.FromStr", "", Nothing)
            End Try
        End Function
#End Region
#End Region

#Region "Vật liệu"
        ''' <summary>
        ''' ,
        ''' String
        ''' Object = TextLines
        ''' </summary>
        ''' <remarks></remarks>
        Friend Property VatLieus As Hashtable = New Hashtable
        Friend Property NhanCongs As Hashtable = New Hashtable

        Dim _Mays As New Hashtable
        Public Property Mays As Hashtable Implements cBasicHMuc.Mays
            Get
                Return _Mays
            End Get
            Set(ByVal value As Hashtable)
                _Mays = value
            End Set
        End Property

        ''' <summary>
        ''' Entry point; the work is done in _VTs_FromTLData.
        ''' </summary>
        Friend Function VTs_FromTLData(Optional ByVal LoaiHP As String = "") As List(Of String)
            Return _VTs_FromTLData(LoaiHP)
        End Function

        ''' <summary>
        ''' Lists the resources used by the works rows. The filter keeps rows whose MSCV is not
        ''' empty, not "Ñ", not "@" and does not start with "#" (the * is the LIKE wildcard of
        ''' DataTable expressions), in RowIndex order. LoaiHP "" takes all three kinds, "VL", "NC"
        ''' and "M" take one kind each, and any other value takes none. Any exception returns an
        ''' empty list without a report.
        ''' </summary>
        Private Function _VTs_FromTLData(Optional ByVal LoaiHP As String = "") As List(Of String)
            Try
                Dim ra As New List(Of String)
                Dim drs() As DataRow = _TLData.Data.Select("(MSCV<>'')AND(MSCV<>'Ñ')AND(MSCV NOT LIKE '#*')AND(MSCV<>'@')", "RowIndex")
                If drs Is Nothing Then Return ra
                If drs.Length < 1 Then Return ra
                Dim coVL As Boolean = (LoaiHP = "") Or (LoaiHP = "VL")
                Dim coNC As Boolean = (LoaiHP = "") Or (LoaiHP = "NC")
                Dim coMay As Boolean = (LoaiHP = "") Or (LoaiHP = "M")
                Dim hpcv As cHPCV = Nothing
                For i As Integer = 0 To drs.Length - 1
                    Dim vts As String
                    Dim hp As ElriNia.cHP
                    Dim s As String
                    Dim rowIndex As Integer
                    rowIndex = drs(i).Item("RowIndex")
                    vts = Converts.ToStr(drs(i).Item("VTs"), "")
                    If vts <> "" Then
                        hpcv = New cHPCV(vts)
                        If coVL AndAlso hpcv.ShowedVatLieus IsNot Nothing Then
                            For Each hp In hpcv.ShowedVatLieus
                                If hp IsNot Nothing AndAlso hp.MSVT <> "ZV999" Then
                                    ' Each line is Key6 with sp_iDataRow turned into tabs,
                                    ' followed by a tab and the row index. _UpdateGiaTBToTLDataRow
                                    ' reads such lines, taking the average price from field 5 and
                                    ' the row index from field 6. Materials coded "ZV999" and
                                    ' machines coded "ZM999" are left out.
                                    s = hp.Key6.Replace(sp_iDataRow, vbTab) & vbTab & rowIndex
                                    ' The same resource on the same row is listed once; on
                                    ' different rows it yields one line per row.
                                    If Not ra.Contains(s) Then ra.Add(s)
                                End If
                            Next
                        End If
                        If coNC AndAlso hpcv.NhanCongs IsNot Nothing Then
                            For Each hp In hpcv.NhanCongs
                                If hp IsNot Nothing Then
                                    s = hp.Key6.Replace(sp_iDataRow, vbTab) & vbTab & rowIndex
                                    If Not ra.Contains(s) Then ra.Add(s)
                                End If
                            Next
                        End If
                        If coMay AndAlso hpcv.Mays IsNot Nothing Then
                            For Each hp In hpcv.Mays
                                If hp IsNot Nothing AndAlso hp.MSVT <> "ZM999" Then
                                    s = hp.Key6.Replace(sp_iDataRow, vbTab) & vbTab & rowIndex
                                    If Not ra.Contains(s) Then ra.Add(s)
                                End If
                            Next
                        End If
                    End If
                Next
                drs = Nothing
                hpcv = Nothing
                ' The list is sorted with the default string comparer, so the final order follows
                ' the line text rather than the row order.
                ra.Sort()
                Return ra
            Catch ex As Exception
                Return New List(Of String)
            End Try
        End Function

        Friend Function UpdateGiaTBsToTLData(ByVal VTLines() As String) As Integer
            Return _UpdateGiaTBsToTLData(VTLines)
        End Function

        ''' <summary>
        ''' Counts the lines that changed a row; a Nothing array returns 0. Any change sets _CTVT to
        ''' Nothing, so the next CTVT read rebuilds the works list from the updated TL data.
        ''' </summary>
        Private Function _UpdateGiaTBsToTLData(ByVal VTLines() As String) As Integer
            If VTLines Is Nothing Then Return 0
            Dim n As Integer = 0
            For i As Integer = 0 To VTLines.Length - 1
                If _UpdateGiaTBToTLDataRow(VTLines(i)) Then n += 1
            Next
            If n > 0 Then _CTVT = Nothing
            Return n
        End Function

        ''' <summary>
        ''' Expects at least seven tab fields: code, name and unit in 0 to 2, the average price in 5
        ''' and the row index in 6; fewer fields return False. CInt on the row index is outside any
        ''' Try, so non-numeric text throws to the caller.
        ''' </summary>
        Private Function _UpdateGiaTBToTLDataRow(ByVal VTLine As String) As Boolean
            Dim ss() As String = Split(VTLine, vbTab)
            If ss.Length < 7 Then Return False
            Dim msvt As String = ss(0)
            Dim tenvt As String = ss(1)
            Dim dvtinh As String = ss(2)
            Dim giatb As Double = Converts.ToDbl(ss(5), 0)
            Dim rowIndex As Integer = CInt(ss(6))
            Dim ra As Boolean = False
            Dim drs() As DataRow = _TLData.Data.Select("RowIndex=" & rowIndex)
            If drs Is Nothing Then Return False
            If drs.Length < 1 Then Return False
            ' The text in column index 31 of the matched row is parsed as a cHPCV. It is rewritten
            ' with ToStrX only when SetGiaTB accepts the code, name and unit; an empty cell
            ' returns False.
            Dim vts As String = Converts.ToStr(drs(0).Item(31), "")
            If vts <> "" Then
                Dim hpcv As New cHPCV(vts)
                If hpcv.SetGiaTB(msvt, tenvt, dvtinh, giatb) Then
                    drs(0).Item(31) = hpcv.ToStrX
                    ra = True
                End If
            End If
            drs = Nothing
            ss = Nothing
            Return ra
        End Function

        Friend GiaVL_RowMaps As Hashtable

        Friend Function GiaVL_RowMaps_Find(ByVal MSVT As String, ByVal TenVT As String, ByVal DVTinh As String, Optional ByVal GiaGoc As Double = -1, Optional ByVal GiaTB As Double = -1) As Integer
            Return _GiaVL_RowMaps_Find(MSVT, TenVT, DVTinh, GiaGoc, GiaTB)
        End Function

        ''' <summary>
        ''' Narrows the map's keys by substring with Filter, which by default matches anywhere in
        ''' the key and respects case. It returns the row stored for the first remaining key, or 0.
        ''' Name and unit are trimmed and lower-cased and matched between "|||" separators, and the
        ''' average price is matched without a trailing "|||". Example: code "V01", name " Cát " and
        ''' GiaGoc 1000 filter by "V01|||", "|||cát|||" and "|||1000|||". Key order is unspecified,
        ''' so with several matches the pick is not fixed.
        ''' </summary>
        Private Function _GiaVL_RowMaps_Find(ByVal MSVT As String, ByVal TenVT As String, ByVal DVTinh As String, Optional ByVal GiaGoc As Double = -1, Optional ByVal GiaTB As Double = -1) As Integer
            Try
                Dim ra As Integer = 0
                If GiaVL_RowMaps Is Nothing Then Return ra
                If GiaVL_RowMaps.Count = 0 Then Return ra
                Dim ks(GiaVL_RowMaps.Count - 1) As String
                GiaVL_RowMaps.Keys.CopyTo(ks, 0)
                If MSVT <> "" Then ks = Filter(ks, MSVT & "|||")
                If TenVT <> "" Then ks = Filter(ks, "|||" & TenVT.Trim.ToLower & "|||")
                If DVTinh <> "" Then ks = Filter(ks, "|||" & DVTinh.Trim.ToLower & "|||")
                If GiaGoc >= 0 Then ks = Filter(ks, "|||" & GiaGoc & "|||")
                If GiaTB >= 0 Then ks = Filter(ks, "|||" & GiaTB)
                If ks.Length > 0 Then ra = GiaVL_RowMaps.Item(ks(0))
                ks = Nothing
                Return ra
            Catch ex As Exception
                mEEr.Report(ex, "GridGiaVL._RowMaps_Find", "", Nothing)
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' CachTinhGiaVL wraps this field. DataClass saves it as a number, and FromStr reads it
        ''' back and sets the material sheet's option buttons to match.
        ''' </summary>
        Friend VL_CachTinhGiaVL As CachTinhGiaVLEnum

        Friend Property CachTinhGiaVL As CachTinhGiaVLEnum
            Get
                Return VL_CachTinhGiaVL
            End Get
            Set(ByVal value As CachTinhGiaVLEnum)
                VL_CachTinhGiaVL = value
            End Set
        End Property

        Friend Property VL_txtCachTinh As String
            Get
                Return getProperties().Item("VL_txtCachTinh", "", True)
            End Get
            Set(ByVal value As String)
                getProperties().Item("VL_txtCachTinh", "", True) = value
            End Set
        End Property
        ''' <summary>
        ''' item(key) giá trị kiểu String
        ''' </summary>
        ''' <remarks></remarks>
        Friend VL_CuocOto As New Hashtable
        Friend VL_TenBangCuocOto As String = ""

        Friend VL_CuocOto588_HasLoaded As Boolean = False

        ''' <summary>
        ''' key
        ''' </summary>
        ''' <remarks></remarks>
        Friend VL_CuocSong As New Hashtable
        ''' <summary>
        ''' key = MSVT, mỗi MSVT có 1 hoặc nhiều TextLines
        ''' value = TenBangCuocSong
        ''' </summary>
        ''' <remarks></remarks>
        Friend VL_TenBangCuocSong As String = ""

        ''' <summary>
        ''' item(key) giá trị kiểu String. value = chuỗi với dấu phân cách là: \t = úúú
        ''' </summary>
        ''' <remarks></remarks>
        Friend VL_CuocTC As New Hashtable
        ''' <summary>
        ''' key = MSVT, mỗi MSVT có 1 hoặc nhiều TextLines
        ''' value = TenBangCuocTC
        ''' </summary>
        ''' <remarks></remarks>
        Friend VL_TenBangCuocTC As String = ""

        Friend VL_CuocTC588_HasLoaded As Boolean = False

#End Region

#Region "Nhân công truoc 01.2015"
        ''' <summary>
        ''' Divisor TinhGiaNC uses to turn a monthly wage into a daily one.
        ''' </summary>
        Friend SoNgayCongTrenThang As Double = 26

        ''' <summary>
        ''' -0.000000001 marks a value as not set. The getters use a field only when it is zero or
        ''' more, so a stored 0 is honoured while an untouched field falls back to
        ''' DGCollection.DGCollect(""). SetHMInfos and FromStr turn unreadable text into 0, which
        ''' counts as set.
        ''' </summary>
        Friend _LuongTTChung As Double = -0.000000001
        Friend _LuongTTvung As Double = -0.000000001
        Friend _PCKhuVuc As Double = -0.000000001
        Friend _PCLuuDong As Double = -0.000000001
        Friend _TrachNhiem As Double = -0.000000001
        Friend _PCDocHai As Double = -0.000000001
        Friend _LuongPhu As Double = -0.000000001
        Friend _PCKhoanTT As Double = -0.000000001
        Friend _PCKoOnDinhSX As Double = -0.000000001
        Friend _PCThuHut As Double = -0.000000001
        ''' <summary>
        ''' Labour pricing method. GridData_TinhGiaNC refreshes its snapshot only under
        ''' TinhTrucTiep, and FromStr sets the labour option buttons from it.
        ''' </summary>
        Friend NC_CachTinhGiaNC As CachTinhGiaNCEnum
#End Region

#Region "Máy"
        ''' <summary>
        ''' Machine pricing method, wrapped by CachTinhGiaMay. It decides whether GridData_BuGiaCM
        ''' and GridData_TinhGiaM refresh their snapshots.
        ''' </summary>
        Friend May_CachTinhGiaMay As CachTinhGiaMayEnum
        'Lưu ý ZendariaData mới: giá trị kiểu Boolean
        Dim _May_CoBuNguyenGia As Boolean = False
        ''' <summary>
        ''' _May_CoBuGiaNC and _May_CoBuGiaNL default to True and _May_CoBuNguyenGia to False.
        ''' FromStr replaces them from the item string, reading unreadable text as False.
        ''' </summary>
        Dim _May_CoBuGiaNC As Boolean = True
        Dim _May_CoBuGiaNL As Boolean = True

        ''' <summary>
        ''' Đơn giá bù giá. lưu ý ZendariaData mới: Sử dụng giá trị kiểu string
        ''' </summary>
        ''' <remarks></remarks>
        Friend May_BuGias As New Hashtable

        ''' <summary>
        ''' value gồm: Tên máy, giá
        ''' </summary>
        ''' <remarks></remarks>
        Friend May_GiaTrucTieps As New Hashtable

        ''' <summary>
        ''' item(key) = MSMay + sp_oDataRow + TinhTrangMay
        ''' value: item(key) = MSNLTL + sp_oDataRow + KLNLTL + sp_oDataRow + LoaiNLTL
        ''' </summary>
        ''' <remarks></remarks>
        Friend May_BangGia As New Hashtable

        Friend NCLaiMays As New Hashtable
        ''' <summary>
        ''' item(key1)= Mã NC có giá lưu trữ, item(key2), trường hợp có giá chi tiết thì trả ra 0
        ''' </summary>
        ''' <remarks></remarks>
        Friend NCLaiMays_GiaGoc As New Hashtable

        ''' <summary>
        ''' item(key) giá trị kiểu String -> chuyển thành giá trị kiểu tuple (List<cHSMay>)
        ''' </summary>
        ''' <remarks></remarks>
        Private _THM_CLGiaMayKhac As New Hashtable

        ''' <summary>
        ''' Fuel usage groups, built by May_THNLTL_Add and searched by May_THNLTL_FindByMSNLTL;
        ''' May_THNLTL_Clear swaps in a new table.
        ''' </summary>
        Friend May_THNLTL As New Hashtable
#End Region

#Region "Chiết tính"
        ''' <summary>
        ''' Default breakdown template name, kept until ChietTinh_SetInfos finds one in the item
        ''' string.
        ''' </summary>
        Dim _ChietTinh_MauChietTinh As String = "Dự thầu dọc - Thông thường"
        Public Property ChietTinh_MauChietTinh As String Implements cBasicHMuc.ChietTinh_MauChietTinh
            Get
                Return _ChietTinh_MauChietTinh
            End Get
            Set(ByVal value As String)
                _ChietTinh_MauChietTinh = value
            End Set
        End Property

        Dim _ChietTinh_GiaVTTheo As GiaEnum = GiaEnum.GiaHT

        Dim _ChietTinh_HienMSVT As Boolean = False

        ''' <summary>
        ''' Có
        ''' </summary>
        ''' <remarks></remarks>
        Dim _ChietTinh_CoVL As Boolean = True
        Dim _ChietTinh_CoNC As Boolean = True
        Dim _ChietTinh_CoMay As Boolean = True
        Dim _ChietTinh_TachVLChinhPhu As Boolean = True
        Dim _ChietTinh_CPCTheoNC As Boolean = False
        Dim _ChietTinh_CoTinhCPLanTrai As Boolean = True

        Dim _ChietTinh_CoTinhCPDBGiaoThong As Boolean = False

        Dim _ChietTinh_HienHaoPhiAo As Boolean = True

        Dim _ChietTinh_GopCacCongTacGiongNhau As Boolean = False

        Dim _ChietTinh_CoPhanTichBuGiaCM As Boolean = True '27.09.2013 33333
        Dim _ChietTinh_NhanHeSoTruocBuGiaCM As Boolean = False
        Dim _ChietTinh_HienChiTietBuGiaCM As Boolean = False
        Dim _ChietTinh_AnCotHeSo As Boolean = False
        Friend ChietTinh_ChiTinhCPVatTu As Boolean = False
        Dim _ChietTinh_MoiHSVT1Dong As Boolean = True

        Friend Property ChietTinh_GiaVTTheo As GiaEnum
            Get
                Return _ChietTinh_GiaVTTheo
            End Get
            Set(ByVal value As GiaEnum)
                _ChietTinh_GiaVTTheo = value
            End Set
        End Property

        Friend Property ChietTinh_HienMSVT As Boolean
            Get
                Return _ChietTinh_HienMSVT
            End Get
            Set(ByVal value As Boolean)
                _ChietTinh_HienMSVT = value
            End Set
        End Property

        Friend Property ChietTinh_CoVL As Boolean
            Get
                Return _ChietTinh_CoVL
            End Get
            Set(ByVal value As Boolean)
                _ChietTinh_CoVL = value
            End Set
        End Property

        Friend Property ChietTinh_CoNC As Boolean
            Get
                Return _ChietTinh_CoNC
            End Get
            Set(ByVal value As Boolean)
                _ChietTinh_CoNC = value
            End Set
        End Property

        Friend Property ChietTinh_CoMay As Boolean
            Get
                Return _ChietTinh_CoMay
            End Get
            Set(ByVal value As Boolean)
                _ChietTinh_CoMay = value
            End Set
        End Property

        Friend Property ChietTinh_TachVLChinhPhu As Boolean
            Get
                Return _ChietTinh_TachVLChinhPhu
            End Get
            Set(ByVal value As Boolean)
                _ChietTinh_TachVLChinhPhu = value
            End Set
        End Property

        Friend Property ChietTinh_CPCTheoNC As Boolean
            Get
                Return _ChietTinh_CPCTheoNC
            End Get
            Set(ByVal value As Boolean)
                _ChietTinh_CPCTheoNC = value
            End Set
        End Property

        Friend Property ChietTinh_CoTinhCPLanTrai As Boolean
            Get
                Return _ChietTinh_CoTinhCPLanTrai
            End Get
            Set(ByVal value As Boolean)
                _ChietTinh_CoTinhCPLanTrai = value
            End Set
        End Property

        Friend Property ChietTinh_CoTinhCPDBGiaoThong As Boolean
            Get
                Return _ChietTinh_CoTinhCPDBGiaoThong
            End Get
            Set(ByVal value As Boolean)
                _ChietTinh_CoTinhCPDBGiaoThong = value
            End Set
        End Property

        Friend Property ChietTinh_HienHaoPhiAo As Boolean
            Get
                Return _ChietTinh_HienHaoPhiAo
            End Get
            Set(ByVal value As Boolean)
                _ChietTinh_HienHaoPhiAo = value
            End Set
        End Property

        Friend Property ChietTinh_GopCacCongTacGiongNhau As Boolean
            Get
                Return _ChietTinh_GopCacCongTacGiongNhau
            End Get
            Set(ByVal value As Boolean)
                _ChietTinh_GopCacCongTacGiongNhau = value
            End Set
        End Property

        Friend Property ChietTinh_CoPhanTichBuGiaCM As Boolean
            Get
                Return _ChietTinh_CoPhanTichBuGiaCM
            End Get
            Set(ByVal value As Boolean)
                _ChietTinh_CoPhanTichBuGiaCM = value
            End Set
        End Property

        Friend Property ChietTinh_NhanHeSoTruocBuGiaCM As Boolean
            Get
                Return _ChietTinh_NhanHeSoTruocBuGiaCM
            End Get
            Set(ByVal value As Boolean)
                _ChietTinh_NhanHeSoTruocBuGiaCM = value
            End Set
        End Property

        Friend Property ChietTinh_HienChiTietBuGiaCM As Boolean
            Get
                Return _ChietTinh_HienChiTietBuGiaCM
            End Get
            Set(ByVal value As Boolean)
                _ChietTinh_HienChiTietBuGiaCM = value
            End Set
        End Property

        Friend Property ChietTinh_AnCotHeSo As Boolean
            Get
                Return _ChietTinh_AnCotHeSo
            End Get
            Set(ByVal value As Boolean)
                _ChietTinh_AnCotHeSo = value
            End Set
        End Property

        Public Property ChietTinh_MoiHSVT1Dong As Boolean Implements cBasicHMuc.ChietTinh_MoiHSVT1Dong
            Get
                Return _ChietTinh_MoiHSVT1Dong
            End Get
            Set(ByVal value As Boolean)
                _ChietTinh_MoiHSVT1Dong = value
            End Set
        End Property

        ''' <summary>
        ''' Writes the same eighteen entries, in the same order and format, that ChietTinh_GetInfos
        ''' appends to a string. A new option has to be added here, there and in ChietTinh_SetInfos,
        ''' or it is lost on save or load.
        ''' </summary>
        Private Sub ChietTinh_GetInfos_ToStreamWriter(ByRef sw As IO.StreamWriter)
            sw.Write(sp_oHMInfos & "ChietTinh_MauChietTinh" & sp_iHMInfos & ChietTinh_MauChietTinh)
            sw.Write(sp_oHMInfos & "ChietTinh_GiaVTTheo" & sp_iHMInfos & Converts.ToInt(ChietTinh_GiaVTTheo, 0))
            sw.Write(sp_oHMInfos & "ChietTinh_HienMSVT" & sp_iHMInfos & ChietTinh_HienMSVT.ToString)
            sw.Write(sp_oHMInfos & "ChietTinh_CoVL" & sp_iHMInfos & ChietTinh_CoVL.ToString)
            sw.Write(sp_oHMInfos & "ChietTinh_CoNC" & sp_iHMInfos & ChietTinh_CoNC.ToString)
            sw.Write(sp_oHMInfos & "ChietTinh_CoMay" & sp_iHMInfos & ChietTinh_CoMay.ToString)
            sw.Write(sp_oHMInfos & "ChietTinh_TachVLChinhPhu" & sp_iHMInfos & ChietTinh_TachVLChinhPhu.ToString)
            sw.Write(sp_oHMInfos & "ChietTinh_CPCTheoNC" & sp_iHMInfos & ChietTinh_CPCTheoNC.ToString)
            sw.Write(sp_oHMInfos & "ChietTinh_CoTinhCPLanTrai" & sp_iHMInfos & ChietTinh_CoTinhCPLanTrai.ToString)
            sw.Write(sp_oHMInfos & "ChietTinh_CoTinhCPDBGiaoThong" & sp_iHMInfos & ChietTinh_CoTinhCPDBGiaoThong.ToString)
            sw.Write(sp_oHMInfos & "ChietTinh_HienHaoPhiAo" & sp_iHMInfos & ChietTinh_HienHaoPhiAo.ToString)
            sw.Write(sp_oHMInfos & "ChietTinh_GopCacCongTacGiongNhau" & sp_iHMInfos & ChietTinh_GopCacCongTacGiongNhau.ToString)
            sw.Write(sp_oHMInfos & "ChietTinh_CoPhanTichBuGiaCM" & sp_iHMInfos & ChietTinh_CoPhanTichBuGiaCM.ToString)
            sw.Write(sp_oHMInfos & "ChietTinh_NhanHeSoTruocBuGiaCM" & sp_iHMInfos & ChietTinh_NhanHeSoTruocBuGiaCM.ToString)
            sw.Write(sp_oHMInfos & "ChietTinh_HienChiTietBuGiaCM" & sp_iHMInfos & ChietTinh_HienChiTietBuGiaCM.ToString)
            sw.Write(sp_oHMInfos & "ChietTinh_AnCotHeSo" & sp_iHMInfos & ChietTinh_AnCotHeSo.ToString)
            sw.Write(sp_oHMInfos & "ChietTinh_ChiTinhCPVatTu" & sp_iHMInfos & ChietTinh_ChiTinhCPVatTu.ToString)
            sw.Write(sp_oHMInfos & "ChietTinh_MoiHSVT1Dong" & sp_iHMInfos & ChietTinh_MoiHSVT1Dong.ToString)
        End Sub

        ''' <summary>
        ''' Appends to the caller's string through ByRef. The price basis is written as its enum
        ''' number and the flags as "True"/"False".
        ''' </summary>
        Private Sub ChietTinh_GetInfos(ByRef InfosStr As String)
            InfosStr &= sp_oHMInfos & "ChietTinh_MauChietTinh" & sp_iHMInfos & ChietTinh_MauChietTinh
            InfosStr &= sp_oHMInfos & "ChietTinh_GiaVTTheo" & sp_iHMInfos & Converts.ToInt(ChietTinh_GiaVTTheo, 0)
            InfosStr &= sp_oHMInfos & "ChietTinh_HienMSVT" & sp_iHMInfos & ChietTinh_HienMSVT.ToString
            InfosStr &= sp_oHMInfos & "ChietTinh_CoVL" & sp_iHMInfos & ChietTinh_CoVL.ToString
            InfosStr &= sp_oHMInfos & "ChietTinh_CoNC" & sp_iHMInfos & ChietTinh_CoNC.ToString
            InfosStr &= sp_oHMInfos & "ChietTinh_CoMay" & sp_iHMInfos & ChietTinh_CoMay.ToString
            InfosStr &= sp_oHMInfos & "ChietTinh_TachVLChinhPhu" & sp_iHMInfos & ChietTinh_TachVLChinhPhu.ToString
            InfosStr &= sp_oHMInfos & "ChietTinh_CPCTheoNC" & sp_iHMInfos & ChietTinh_CPCTheoNC.ToString
            InfosStr &= sp_oHMInfos & "ChietTinh_CoTinhCPLanTrai" & sp_iHMInfos & ChietTinh_CoTinhCPLanTrai.ToString
            InfosStr &= sp_oHMInfos & "ChietTinh_CoTinhCPDBGiaoThong" & sp_iHMInfos & ChietTinh_CoTinhCPDBGiaoThong.ToString
            InfosStr &= sp_oHMInfos & "ChietTinh_HienHaoPhiAo" & sp_iHMInfos & ChietTinh_HienHaoPhiAo.ToString
            InfosStr &= sp_oHMInfos & "ChietTinh_GopCacCongTacGiongNhau" & sp_iHMInfos & ChietTinh_GopCacCongTacGiongNhau.ToString
            InfosStr &= sp_oHMInfos & "ChietTinh_CoPhanTichBuGiaCM" & sp_iHMInfos & ChietTinh_CoPhanTichBuGiaCM.ToString
            InfosStr &= sp_oHMInfos & "ChietTinh_NhanHeSoTruocBuGiaCM" & sp_iHMInfos & ChietTinh_NhanHeSoTruocBuGiaCM.ToString
            InfosStr &= sp_oHMInfos & "ChietTinh_HienChiTietBuGiaCM" & sp_iHMInfos & ChietTinh_HienChiTietBuGiaCM.ToString
            InfosStr &= sp_oHMInfos & "ChietTinh_AnCotHeSo" & sp_iHMInfos & ChietTinh_AnCotHeSo.ToString
            InfosStr &= sp_oHMInfos & "ChietTinh_ChiTinhCPVatTu" & sp_iHMInfos & ChietTinh_ChiTinhCPVatTu.ToString
            InfosStr &= sp_oHMInfos & "ChietTinh_MoiHSVT1Dong" & sp_iHMInfos & ChietTinh_MoiHSVT1Dong.ToString
        End Sub

        ''' <summary>
        ''' Sets only the options present in the table; absent ones keep their current values.
        ''' Unreadable flags become False, except ChietTinh_MoiHSVT1Dong, which becomes True, and an
        ''' unreadable price basis becomes 0. Example: "ChietTinh_CoVL" with the text "abc" turns
        ''' materials off, while an absent entry leaves the default of True.
        ''' </summary>
        Private Sub ChietTinh_SetInfos(ByVal tempHT As Hashtable)
            If tempHT IsNot Nothing Then
                If tempHT.ContainsKey("ChietTinh_MauChietTinh") Then ChietTinh_MauChietTinh = tempHT("ChietTinh_MauChietTinh")
                If tempHT.ContainsKey("ChietTinh_GiaVTTheo") Then ChietTinh_GiaVTTheo = Converts.ToInt(tempHT("ChietTinh_GiaVTTheo"), 0)
                If tempHT.ContainsKey("ChietTinh_HienMSVT") Then ChietTinh_HienMSVT = Converts.ToBool(tempHT("ChietTinh_HienMSVT"), False)
                If tempHT.ContainsKey("ChietTinh_CoVL") Then ChietTinh_CoVL = Converts.ToBool(tempHT("ChietTinh_CoVL"), False)
                If tempHT.ContainsKey("ChietTinh_CoNC") Then ChietTinh_CoNC = Converts.ToBool(tempHT("ChietTinh_CoNC"), False)
                If tempHT.ContainsKey("ChietTinh_CoMay") Then ChietTinh_CoMay = Converts.ToBool(tempHT("ChietTinh_CoMay"), False)
                If tempHT.ContainsKey("ChietTinh_TachVLChinhPhu") Then ChietTinh_TachVLChinhPhu = Converts.ToBool(tempHT("ChietTinh_TachVLChinhPhu"), False)
                If tempHT.ContainsKey("ChietTinh_CPCTheoNC") Then ChietTinh_CPCTheoNC = Converts.ToBool(tempHT("ChietTinh_CPCTheoNC"), False)
                If tempHT.ContainsKey("ChietTinh_CoTinhCPLanTrai") Then ChietTinh_CoTinhCPLanTrai = Converts.ToBool(tempHT("ChietTinh_CoTinhCPLanTrai"), False)
                If tempHT.ContainsKey("ChietTinh_CoTinhCPDBGiaoThong") Then ChietTinh_CoTinhCPDBGiaoThong = Converts.ToBool(tempHT("ChietTinh_CoTinhCPDBGiaoThong"), False)
                If tempHT.ContainsKey("ChietTinh_HienHaoPhiAo") Then ChietTinh_HienHaoPhiAo = Converts.ToBool(tempHT("ChietTinh_HienHaoPhiAo"), False)
                If tempHT.ContainsKey("ChietTinh_GopCacCongTacGiongNhau") Then ChietTinh_GopCacCongTacGiongNhau = Converts.ToBool(tempHT("ChietTinh_GopCacCongTacGiongNhau"), False)
                If tempHT.ContainsKey("ChietTinh_CoPhanTichBuGiaCM") Then ChietTinh_CoPhanTichBuGiaCM = Converts.ToBool(tempHT("ChietTinh_CoPhanTichBuGiaCM"), False)
                If tempHT.ContainsKey("ChietTinh_NhanHeSoTruocBuGiaCM") Then ChietTinh_NhanHeSoTruocBuGiaCM = Converts.ToBool(tempHT("ChietTinh_NhanHeSoTruocBuGiaCM"), False)
                If tempHT.ContainsKey("ChietTinh_HienChiTietBuGiaCM") Then ChietTinh_HienChiTietBuGiaCM = Converts.ToBool(tempHT("ChietTinh_HienChiTietBuGiaCM"), False)
                If tempHT.ContainsKey("ChietTinh_AnCotHeSo") Then ChietTinh_AnCotHeSo = Converts.ToBool(tempHT("ChietTinh_AnCotHeSo"), False)
                If tempHT.ContainsKey("ChietTinh_ChiTinhCPVatTu") Then ChietTinh_ChiTinhCPVatTu = Converts.ToBool(tempHT("ChietTinh_ChiTinhCPVatTu"), False)
                If tempHT.ContainsKey("ChietTinh_MoiHSVT1Dong") Then ChietTinh_MoiHSVT1Dong = Converts.ToBool(tempHT("ChietTinh_MoiHSVT1Dong"), True)
            End If
        End Sub
#End Region

#Region "Biểu đồ nhân lực"
        Friend Property TenMauQTKLHT As String
        Friend Property TenMauQTKLPS As String

#End Region

#Region "32.09.2013 2. Hạng mục có thể TUỲ BIẾN MẪU THỐNG KÊ HAO PHÍ MÁY VÀO DỰ TOÁN"

        ''' <summary>
        ''' Tên mẫu được chọn
        ''' </summary>
        ''' <remarks></remarks>
        Friend Property TenMauTHKPHM As String = ""

        Dim _MauTHKPHM As cMauTHKPHM

        ''' <summary>
        ''' The setter also copies the template's TenMau into TenMauTHKPHM; setting Nothing leaves
        ''' the old name in place.
        ''' </summary>
        Public Property MauTHKPHM(Optional ByVal Hasappmtpll As Boolean = True) As cMauTHKPHM Implements cBasicHMuc.MauTHKPHM
            Get
                Return _MauTHKPHM
            End Get
            Set(ByVal Value As cMauTHKPHM)
                _MauTHKPHM = Value
                If _MauTHKPHM IsNot Nothing Then TenMauTHKPHM = _MauTHKPHM.TenMau
            End Set
        End Property
#End Region

#Region "Giá trung bình dự toán và quyết toán"
        ''' <summary>
        ''' Keys are either a bare upper-case code or code, name, unit and rounded base price joined
        ''' by sp_iDataRow; values are Doubles. UpdateGiaTBsFromDataRow fills it.
        ''' </summary>
        Friend GiaTBs As Hashtable = New Hashtable

        ''' <summary>
        ''' Filter with CompareMethod.Text keeps keys that contain the code anywhere, ignoring case.
        ''' A key is then kept only if it equals the code or starts with the code (as given or
        ''' upper-cased) plus sp_iDataRow. Example: for "086A", the keys "086A" and
        ''' "086A"+sp_iDataRow+… are returned, but "086AB"+sp_iDataRow+… is not. Each result is the
        ''' key, sp_iDataRow and the value; an empty code returns an empty list.
        ''' </summary>
        Friend Function GiaTBs_FindByMSVT(ByVal MSVT As String) As List(Of String)
            Dim ra As New List(Of String)
            If MSVT = "" Then Return ra
            If GiaTBs Is Nothing Then Return ra
            If GiaTBs.Count = 0 Then Return ra
            Dim ks(GiaTBs.Count - 1) As String
            GiaTBs.Keys.CopyTo(ks, 0)
            ks = Filter(ks, MSVT, True, CompareMethod.Text)
            If ks.Length > 0 Then
                For i As Integer = 0 To ks.Length - 1
                    'Bắt đầu 01.10.2014, sửa lỗi khi xem phân tích NC lại Máy có 1 vật tư 086xxx2 và 086xxx thì Phân tích NC Lại Máy ở dòng đầu tiên có Giá TB không chính xác.
                    If ks(i) = MSVT Then
                        ra.Add(ks(i) & sp_iDataRow & GiaTBs.Item(ks(i)))
                    ElseIf ks(i).StartsWith(MSVT & sp_iDataRow) Then
                        ra.Add(ks(i) & sp_iDataRow & GiaTBs.Item(ks(i)))
                    ElseIf ks(i).StartsWith(MSVT.ToUpper & sp_iDataRow) Then
                        ra.Add(ks(i) & sp_iDataRow & GiaTBs.Item(ks(i)))
                    End If
                Next
            End If
            ks = Nothing
            Return ra
        End Function

        ''' <summary>
        ''' Removes labour prices. Candidates are keys containing "N" in any case. A key goes when
        ''' its first sp_iDataRow field, trimmed and upper-cased, has at most 8 characters and
        ''' starts with "N", or is longer and starts with "NHÂN CÔNG" or contains "THỢ ". Example:
        ''' "N1234" is removed, while "V001" stays even if its name contains n. Removal works on a
        ''' copied key array, so the loop is not disturbed.
        ''' </summary>
        Friend Sub GiaTBs_RemoveAllNC()
            If GiaTBs Is Nothing Then Exit Sub
            If GiaTBs.Count = 0 Then Exit Sub
            Dim ks(GiaTBs.Count - 1) As String
            GiaTBs.Keys.CopyTo(ks, 0)
            ks = Filter(ks, "N", True, CompareMethod.Text)
            If ks.Length > 0 Then
                Dim s As String
                For i As Integer = 0 To ks.Length - 1
                    s = Split(ks(i), sp_iDataRow)(0).Trim.ToUpper
                    If s.Length <= 8 Then
                        If s.StartsWith("N") Then GiaTBs.Remove(ks(i))
                    Else
                        If s.StartsWith("NHÂN CÔNG") Then
                            GiaTBs.Remove(ks(i))
                        ElseIf s.Contains("THỢ ") Then
                            GiaTBs.Remove(ks(i))
                        End If
                    End If
                Next
            End If
            ks = Nothing
        End Sub

        Friend Sub AddGiaTBs(ByVal VT() As ElriNia.cHP, ByRef RE As Hashtable)
            _AddGiaTBsFromHPs(VT, RE)
        End Sub
        ''' <summary>
        ''' Walks each cHP and its HP children depth-first, adding Key4 with GiaTB. The first value
        ''' met for a key wins and later duplicates are skipped. RE is a Hashtable reference, so the
        ''' additions reach the caller's table.
        ''' </summary>
        Private Sub _AddGiaTBsFromHPs(ByVal VT() As ElriNia.cHP, ByRef RE As Hashtable)
            If VT Is Nothing OrElse VT.Length = 0 Then Exit Sub
            For i As Integer = 0 To VT.Length - 1
                If VT(i) IsNot Nothing Then
                    With VT(i)
                        If Not RE.ContainsKey(.Key4) Then RE.Add(.Key4, .GiaTB)
                        If .HP IsNot Nothing Then _AddGiaTBsFromHPs(.HP, RE)
                    End With
                End If
            Next
        End Sub
        ''' <summary>
        ''' Giá trung bình ở đây sẽ bỏ qua tất cả nhân công
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Function GetGiaTBs() As Hashtable
            Try
                Dim ra As New Hashtable
                ' Builds a new table from every row whose MSCV is not empty and not "Ñ". Unlike
                ' _VTs_FromTLData, rows starting with "#" and "@" are included. Main materials,
                ' secondary materials, labour and machines are added in that order, and GiaTBs
                ' itself is not changed. A failure is reported and an empty table returned.
                Dim drs() As DataRow = _TLData.Data.Select("(MSCV<>'')AND(MSCV<>'Ñ')", "RowIndex")
                If drs Is Nothing Then Return ra
                If drs.Length = 0 Then Return ra
                Dim VTs As String = Nothing
                For i As Integer = 0 To drs.Length - 1
                    VTs = Converts.ToStr(drs(i).Item("VTs"), "")
                    If VTs <> "" Then
                        With New cHPCV(VTs)
                            AddGiaTBs(.VatLieuCs, ra)
                            AddGiaTBs(.VatLieuPs, ra)
                            AddGiaTBs(.NhanCongs, ra)
                            AddGiaTBs(.Mays, ra)
                        End With
                    End If
                Next
                drs = Nothing
                VTs = Nothing
                Return ra
            Catch ex As Exception
                mEEr.Report(ex, "cGiaiDoan.GetGiaTBs", "", Nothing)
                Return New Hashtable
            End Try
        End Function

        Friend Function UpdateGiaTBsFromDataTable(ByVal _Data As DataTable _
                           , ByVal MSVTCol As String _
                           , ByVal TenVTCol As String _
                           , ByVal DVTinhCol As String _
                           , ByVal GiaGocCol As String _
                           , ByVal GiaTBCol As String _
                           ) As Boolean
            ' Returns False without doing any work when the table, the code column or the average
            ' column is missing. Rows are sorted by a "RowIndex" column, so a table without one
            ' throws and is reported. Otherwise True is returned, even if no row had a price.
            Try
                If _Data Is Nothing Then Return False
                If MSVTCol = "" Then Return False
                If GiaTBCol = "" Then Return False
                Dim drs() As DataRow = _Data.Select("", "RowIndex")
                If drs Is Nothing Then Return False
                If drs.Length = 0 Then Return False
                For i As Integer = 0 To drs.Length - 1
                    UpdateGiaTBsFromDataRow(drs(i), MSVTCol, TenVTCol, DVTinhCol, GiaGocCol, GiaTBCol)
                Next
                drs = Nothing
                Return True
            Catch ex As Exception
                mEEr.Report(ex, "cGiaiDoan.UpdateGiaTBsFromDataTable", "", Nothing)
                Return False
            End Try
        End Function

        Friend Function UpdateGiaTBsFromDataRow(ByVal DR As DataRow _
                           , ByVal MSVTCol As String _
                           , ByVal TenVTCol As String _
                           , ByVal DVTinhCol As String _
                           , ByVal GiaGocCol As String _
                           , ByVal GiaTBCol As String _
                           ) As Boolean
            Try
                Dim s, t As String
                Dim tenvt As String = Nothing
                Dim dvtinh As String = Nothing
                Dim giagoc As Double
                Dim giavthientruong As Double
                Dim msvgoc As String = ""
                ' gtbs is the same table object as GiaTBs, so writes go straight into the item's
                ' field. A Nothing GiaTBs ends in the Catch, which returns False.
                Dim gtbs As Hashtable = GiaTBs

                ' A cell may hold several parts; only the text before sp_iCell is used. The code
                ' is trimmed and upper-cased, and the name and unit are trimmed.
                s = Converts.ToStr(DR.Item(MSVTCol), "")
                If s = "" Then Return False
                t = Split(s, sp_iCell)(0).Trim.ToUpper
                If t = "" Then Return False
                If TenVTCol <> "" Then
                    s = Converts.ToStr(DR.Item(TenVTCol), "")
                    If s <> "" Then tenvt = Split(s, sp_iCell)(0).Trim()
                End If
                If DVTinhCol <> "" Then
                    s = Converts.ToStr(DR.Item(DVTinhCol), "")
                    If s <> "" Then dvtinh = Split(s, sp_iCell)(0).Trim()
                End If
                ' Without a base price column, giagoc stays 0 and the key ends in the rounded 0.
                If GiaGocCol <> "" Then giagoc = Checks.GetCellDouble(Converts.ToStr(DR.Item(GiaGocCol), ""), 0)
                ' Worked example: code "v001", name "Cát", unit "m3" and average 1500. The key is
                ' "V001", sp_iDataRow, "Cát", sp_iDataRow, "m3", sp_iDataRow, then the base price
                ' rounded to one decimal with mMath.Round, and it maps to 1500. A blank name or
                ' unit stays Nothing and adds nothing between the separators.
                msvgoc = t & sp_iDataRow _
                        & tenvt & sp_iDataRow _
                        & dvtinh & sp_iDataRow _
                        & ZendariaMath.mMath.Round(giagoc, 1).ToString

                If msvgoc <> "" Then
                    giavthientruong = Checks.GetCellDouble(Converts.ToStr(DR.Item(GiaTBCol), ""), 0)
                    ' A zero average writes nothing and returns False. Otherwise the full key and
                    ' then the bare code are set, so the bare code ends up holding the price of
                    ' the last row that carries that code.
                    If giavthientruong <> 0 Then
                        If gtbs.ContainsKey(msvgoc) Then
                            gtbs.Item(msvgoc) = giavthientruong
                        Else
                            gtbs.Add(msvgoc, giavthientruong)
                        End If
                        msvgoc = t
                        If gtbs.ContainsKey(msvgoc) Then
                            gtbs.Item(msvgoc) = giavthientruong
                        Else
                            gtbs.Add(msvgoc, giavthientruong)
                        End If
                        Return True
                    End If
                End If

                gtbs = Nothing
                Return False
            Catch ex As Exception
                mEEr.Report(ex, "cGiaiDoan.UpdateGiaTBsFromDataRow", "", Nothing)
                Return False
            End Try
        End Function
#End Region

    End Class
End Namespace
