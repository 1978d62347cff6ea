' Keeps one project record: most of its values live as text key/value pairs in Infos, beside a
' list of cGiaiDoan stages, an optional compressed cMauTHKP template and an equipment cost
' DataTable. FromStr rebuilds the record from one delimited string, with part 0 going to Infos,
' part 1 to the stages and part 2 to the table, and GiaiDoansToStr joins the stages back the same
' way. Reading Id checks the stored file id against the open document and can zero the record's
' ids. The class also reads and writes shared application state through AppMain.DA, AppMain.MyGD,
' AppMain.GDIndex and AppMain.Settings_ini. Two private helpers shift the row references inside
' serialized cell formulas.
Imports MiraLio.ZendariaData
Imports MiraLio.EtaDataTable.mDataTable
Imports BrameNix.ConstDefinition
Imports FenveVia.Compression
Imports RenreDex.Zendaria.WelroVan
Imports ZenriRen
Imports SpreadsheetGear

Namespace Zendaria.ZendariaData

    ''' <summary>
    ''' Marked Serializable, so every instance field travels with the object under .NET
    ''' serialization, including Infos, the stage list and the DataTable.
    ''' </summary>
    <Serializable()> Friend Class cQuyetToan
        Inherits cBasicCTrinh

        'Khai bao
        ''' <summary>
        ''' _ActiveNodeType = "QT": neu ko la sheet _
        '''   _ActiveNodeType = "QuyetToan": la sheet QuyetToan _
        '''   _ActiveNodeType = "ThongTinQuyetToan": la sheet ThongTinQuyetToan
        ''' </summary>
        ''' <remarks></remarks>
        Private _ActiveNodeType As String = "QT"
        ''' <summary>
        ''' Shared backing store for most properties below and for the Base64 workbooks kept by
        ''' ExcelAdditions. Because all of them share one key space, a workbook key must not collide
        ''' with a property name. _FromStr replaces the whole object instead of clearing it.
        ''' </summary>
        Friend Infos As New StringHash("")

        ''' <summary>
        ''' Ap dung cho PPTinhTheoTrucTiep==True<br></br>
        ''' Chi dung cho Tinh do lai
        ''' </summary>
        ''' <remarks></remarks>
        Private _MauTHKP As cMauTHKP
        ''' <summary>
        ''' Can be Nothing: Clear sets it so, and GiaiDoansFromStr leaves it so for empty input.
        ''' SoCongTac checks for Nothing, but ActiveGiaiDoan, HMInsert, the move methods, the VT
        ''' methods and the mismatch branch of _Check_IdCT all need a loaded list.
        ''' </summary>
        Private _GiaiDoans As List(Of cGiaiDoan)
        Private m_TenLoaiQuyetToan As String

        ''' <summary>
        ''' Kept outside Infos, and Clear does not reset it. _FromStr replaces it only when the
        ''' input has a third part, so a reused instance otherwise keeps its earlier table.
        ''' </summary>
        Private _THCPTBDataTable As DataTable
        'Khai bao 04:55 AM 12/10/2017
        Friend KyHieu_CPXDTruocThue As String = "Gtt"
        Friend KyHieu_CPThueVAT As String = "GTGT"
        Friend KyHieu_CPXDSauThue As String = "Gst"
        Friend KyHieu_CPLanTrai As String = "Gxdlt"

        ''' <summary>
        ''' _FromStr copies this from Infos, but assigning it does not write back to Infos.
        ''' </summary>
        Friend TenMauTHKP As String = ""
        Friend Property MauTHKP() As cMauTHKP
            Get
                Return _MauTHKP
            End Get
            Set(ByVal value As cMauTHKP)
                _MauTHKP = value
            End Set
        End Property
        Friend Property ActiveNodeType() As String
            Get
                Return _ActiveNodeType
            End Get
            Set(value As String)
                _ActiveNodeType = value
            End Set
        End Property
        'Kiem tra sheet la Quyet Toan or Quyet Toan
        Friend ReadOnly Property ActiveSheet
            Get
                ' The node type is read from AppMain.DA.QuyetToans, not from this instance. Only
                ' "QT" and an item's node ("HM", as Form1 names it) return a sheet, and only when MyGD exists.
                Select Case AppMain.DA.QuyetToans.ActiveNodeType
                    Case "QuyetToan"
                        Return Nothing
                    Case "ThongTinQuyetToan"
                        Return Nothing
                    Case "QT", "HM"
                        If AppMain.MyGD Is Nothing Then Return Nothing
                        Return AppMain.MyGD.ActiveSheet
                    Case Else
                        Return Nothing
                End Select
            End Get
        End Property
        'End of kiem tra
        '-------------------------------------------------------------------------------------------------'

        'Khai bao
        Friend Property Id() As Integer
            Get
                ' The value is parsed as Double and then rounded by CInt, which rounds halves to
                ' even: a stored "12.6" gives 13 and "12.5" gives 12. _Check_IdCT can then change
                ' the result to 0, and reading Id can also rewrite Infos, every stage Id and the
                ' document's Changed flag.
                Dim OutValue As Integer = CInt(BrameNix.Converts.ToDbl(Infos("Id")))
                _Check_IdCT(OutValue)
                Return OutValue
            End Get
            Set(ByVal value As Integer)
                Infos("Id") = value
            End Set
        End Property


        Friend Property TenCT() As String
            Get
                Return Infos("TenCT")
            End Get
            Set(ByVal value As String)
                Infos("TenCT") = value
            End Set
        End Property

        Friend Property ChuDauTu() As String
            Get
                Return Infos("ChuDauTu")
            End Get
            Set(ByVal value As String)
                Infos("ChuDauTu") = value
            End Set
        End Property

        Friend Property DonViThucHien() As String
            Get
                Return Infos("DonViThucHien")
            End Get
            Set(ByVal value As String)
                Infos("DonViThucHien") = value
            End Set
        End Property

        Friend Property DiaDiem() As String
            Get
                Return Infos("DiaDiem")
            End Get
            Set(ByVal value As String)
                Infos("DiaDiem") = value
            End Set
        End Property

        ''' <summary>
        ''' Kept in a field and not in Infos, so Clear and _FromStr leave it as it was.
        ''' </summary>
        Public Property TenLoaiQuyetToan() As String
            Get
                Return m_TenLoaiQuyetToan
            End Get
            Set(ByVal value As String)
                m_TenLoaiQuyetToan = value
            End Set
        End Property
        Friend Property LoaiThietKe() As BrameNix.mEnums.LoaiThietKeEnum
            Get
                ' A missing or non-numeric entry falls back to the enum member whose value is 0.
                ' Clear seeds the entry, but _FromStr then replaces Infos with whatever part 0
                ' holds.
                Return BrameNix.Converts.ToInt(Infos("LoaiThietKe"), 0)
            End Get
            Set(ByVal value As BrameNix.mEnums.LoaiThietKeEnum)
                Infos("LoaiThietKe") = BrameNix.Converts.ToInt(value)
            End Set
        End Property


        Friend Property LoaiDuToan() As String
            Get
                Return Infos("LoaiDuToan")
            End Get
            Set(ByVal value As String)
                Infos("LoaiDuToan") = value
            End Set
        End Property

        Friend Property PPTinh_hsCPC() As String
            Get
                Return Infos("PPTinh_hsCPC")
            End Get
            Set(ByVal value As String)
                Infos("PPTinh_hsCPC") = value
            End Set
        End Property
        Friend Property TinhDuToanTheoPPTrucTiep() As String
            Get
                ' The property is typed String, so the parsed Boolean comes back as "True" or
                ' "False". The setter stores the given text unchanged.
                Return BrameNix.Converts.ToBool(Infos("TinhDuToanTheoPPTrucTiep", "False", False))
            End Get
            Set(ByVal value As String)
                Infos("TinhDuToanTheoPPTrucTiep") = value
            End Set
        End Property
        Friend Property ApDungTT062016TTBXD() As String
            Get
                Return BrameNix.Converts.ToBool(Infos("ApDungTT062016TTBXD", "False", False))
            End Get
            Set(ByVal value As String)
                Infos("ApDungTT062016TTBXD") = value
            End Set
        End Property
        Friend Property Created_HID() As String
            Get
                Return Infos("Created_HID")
            End Get
            Set(ByVal value As String)
                Infos("Created_HID") = value
            End Set
        End Property
        Friend Property Created_Time() As String
            Get
                Return Infos("Created_Time")
            End Get
            Set(ByVal value As String)
                Infos("Created_Time") = value
            End Set
        End Property
        Friend Property Created_AppVersion() As String
            Get
                Return Infos("Created_AppVersion")
            End Get
            Set(ByVal value As String)
                Infos("Created_AppVersion") = value
            End Set
        End Property
        Friend Property Created_ComputerName() As String
            Get
                Return Infos("Created_ComputerName")
            End Get
            Set(ByVal value As String)
                Infos("Created_ComputerName") = value
            End Set
        End Property
        Friend Property Created_ComputerID() As String
            Get
                Return Infos("Created_ComputerID")
            End Get
            Set(ByVal value As String)
                Infos("Created_ComputerID") = value
            End Set
        End Property
        Friend Property LastSave_HID() As String
            Get
                Return Infos("LastSave_HID")
            End Get
            Set(ByVal value As String)
                Infos("LastSave_HID") = value
            End Set
        End Property
        Friend Property LastSave_Time() As String
            Get
                Return Infos("LastSave_Time")
            End Get
            Set(ByVal value As String)
                Infos("LastSave_Time") = value
            End Set
        End Property
        Friend Property LastSave_AppVersion() As String
            Get
                Return Infos("LastSave_AppVersion")
            End Get
            Set(ByVal value As String)
                Infos("LastSave_AppVersion") = value
            End Set
        End Property
        Friend Property LastSave_ComputerName() As String
            Get
                Return Infos("LastSave_ComputerName")
            End Get
            Set(ByVal value As String)
                Infos("LastSave_ComputerName") = value
            End Set
        End Property
        Friend Property LastSave_ComputerID() As String
            Get
                Return Infos("LastSave_ComputerID")
            End Get
            Set(ByVal value As String)
                Infos("LastSave_ComputerID") = value
            End Set
        End Property

        'Su dung mang Array
        Friend Overridable Property GiaiDoans() As List(Of cGiaiDoan)
            Get
                Return _GiaiDoans
            End Get
            Set(ByVal value As List(Of cGiaiDoan))
                _GiaiDoans = value
            End Set
        End Property
        'End of Su dung mang Array

        Friend ReadOnly Property SoCongTac() As Integer
            Get
                ' Adds up each stage's SoCongTac, and returns 0 when there are no stages. For
                ' example, stages with 4, 0 and 7 give 11.
                If _GiaiDoans Is Nothing Then Return 0
                If _GiaiDoans.Count = 0 Then Return 0

                Dim SoCongTacCrr As Integer = 0
                For idx As Integer = 0 To _GiaiDoans.Count - 1
                    SoCongTacCrr += _GiaiDoans(idx).SoCongTac
                Next
                Return SoCongTacCrr
            End Get
        End Property

        'Su dung mang array: return _HMs(AppMain.GDIndex)
        Friend ReadOnly Property ActiveGiaiDoan() As cGiaiDoan
            Get
                ' Indexes by the global AppMain.GDIndex and not by any state of this object, so an
                ' index outside 0..Count-1 throws.
                Return _GiaiDoans(AppMain.GDIndex)
            End Get
        End Property


        Friend Sub HMInsert(ByVal GD As cGiaiDoan, ByVal index As Integer)
            ' Accepts any index from 0 to Count. An index equal to Count appends the stage at the
            ' end.
            _GiaiDoans.Insert(index, GD)
        End Sub

        Friend Property TuDongLayGiaTBTuCacHMTren_VL() As Boolean

            Get
                ' Each of these three flags is stored under its property name and read with False
                ' passed as the lookup fallback.
                Return BrameNix.Converts.ToBool(Infos("TuDongLayGiaTBTuCacHMTren_VL", False, True))
            End Get
            Set(ByVal value As Boolean)
                Infos("TuDongLayGiaTBTuCacHMTren_VL") = value
            End Set
        End Property
        Friend Property TuDongLayGiaTBTuCacHMTren_NC() As Boolean

            Get
                Return BrameNix.Converts.ToBool(Infos("TuDongLayGiaTBTuCacHMTren_NC", False, True))
            End Get
            Set(ByVal value As Boolean)
                Infos("TuDongLayGiaTBTuCacHMTren_NC") = value
            End Set
        End Property
        Friend Property TuDongLayGiaTBTuCacHMTren_M() As Boolean

            Get
                Return BrameNix.Converts.ToBool(Infos("TuDongLayGiaTBTuCacHMTren_M", False, True))
            End Get
            Set(ByVal value As Boolean)
                Infos("TuDongLayGiaTBTuCacHMTren_M") = value
            End Set
        End Property

        ''' <summary>
        ''' Default indexer: Me("key") reads Infos(key) as a Double and writes a Double back. All
        ''' the cost properties further down go through it, so they live in Infos and are parsed
        ''' with part 0.
        ''' </summary>
        Friend Default Property DoubleValue(ByVal key As String) As Double
            Get
                Return BrameNix.Converts.ToDbl(Infos(key))
            End Get
            Set(ByVal value As Double)
                Infos(key) = value
            End Set
        End Property

        Public Property THCPTBDataTable() As DataTable
            Get
                Return _THCPTBDataTable
            End Get

            Set(ByVal value As DataTable)

                _THCPTBDataTable = value

            End Set
        End Property

        ''' <summary>
        ''' Resets the record to no stages and the first design type. Every constructor runs it,
        ''' directly or through FromStr.
        ''' </summary>
        Private Sub Clear()
            ' Resets only Infos and the stage list. _MauTHKP, _THCPTBDataTable, m_TenLoaiQuyetToan
            ' and TenMauTHKP keep their values.
            Infos.Clear()
            _GiaiDoans = Nothing
            Infos.Add("LoaiThietKe", BrameNix.mEnums.LoaiThietKeEnum.TK_1Buoc)
        End Sub

        Friend Sub New()
            Clear()
            ' Only this constructor seeds LamTron_BGCM; the string constructor takes it from the
            ' parsed data instead.
            Infos("LamTron_BGCM") = True
        End Sub

        Friend Sub New(ByVal iTenCT As String, _
                       ByVal iChuDauTu As String, _
                       ByVal iDVThucHien As String, _
                       ByVal iDiaDiem As String, _
                       ByVal iHMs As List(Of cGiaiDoan))
            Clear()
            Me.TenCT = iTenCT
            Me.ChuDauTu = iChuDauTu
            Me.DonViThucHien = iDVThucHien
            Me.DiaDiem = iDiaDiem
            ' The caller's list object is stored as it is, so later changes the caller makes to
            ' that list show up here.
            Me._GiaiDoans = iHMs

        End Sub
        Friend Sub New(ByVal Str As String)
            ' The Boolean result is dropped. A failed parse is reported inside _FromStr and leaves
            ' whatever state was set before the failure.
            FromStr(Str)
        End Sub

        Private Sub GiaiDoansFromStr(ByVal HMsStr As String)
            Try
                _GiaiDoans = Nothing
                ' Empty text leaves _GiaiDoans as Nothing. This differs from _FromStr's one-part
                ' case, which creates a single default stage.
                If HMsStr = "" Then Exit Sub
                Dim HMStrs() As String = Split(HMsStr, sp_oGiaiDoan)
                ' The new list is assigned through the overridable GiaiDoans property and then
                ' filled through the field.
                GiaiDoans = New List(Of cGiaiDoan)
                For idx As Integer = 0 To HMStrs.Length - 1
                    ' Every segment becomes a stage, empty ones included: text ending with a
                    ' separator, such as "A" & sp_oGiaiDoan, yields stages built from "A" and "".
                    _GiaiDoans.Add(New cGiaiDoan(HMStrs(idx)))
                Next
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cQuyetToan.GetInfoGromStr")
                ' Any failure discards all the stages, including those already parsed, so the
                ' record is left with no stage list at all.
                _GiaiDoans = Nothing
            End Try
        End Sub

        Friend Function FromStr(ByVal str As String) As Boolean
            Return _FromStr(str)
        End Function

        Private Function _FromStr(ByVal str As String) As Boolean
            Try
                ' Clears first so that keys and stages from an earlier load do not survive a new
                ' one.
                Clear()

                Dim Parts() As String = Nothing

                ' Empty input returns False and leaves the freshly cleared record, with only the
                ' LoaiThietKe entry.
                If str = "" Then Return False

                Dim xlen As Integer = str.Length
                Try
                    ' Part 0 is the info string, part 1 the stages and part 2 the equipment cost
                    ' table. If the split fails for a reason other than OutOfMemory, Parts stays
                    ' Nothing and the outer Catch reports the error and returns False.
                    Parts = Split(str, sp_iQuyetToan)
                    ' Releases the possibly very large input once Split has produced the parts.
                    str = Nothing
                Catch ex As Exception
                    ' Fallback for input too large to Split: it finds the separator positions by
                    ' hand and copies out at most the first three parts.
                    If ex.Message.Contains("OutOfMemory") Then
                        'Cách 2
                        'Tim so luong phan tu
                        Dim Cnt As Integer = 0
                        Dim index As Integer = -1
                        Dim List_Index As New List(Of Integer)
                        Do
                            index = str.IndexOf(sp_iQuyetToan, index + 1)
                            ' IndexOf returns -1 when nothing more is found. A match at position 0
                            ' also ends the scan.
                            If index <= 0 Then Exit Do
                            Cnt += 1
                            List_Index.Add(index)
                        Loop

                        ' Adds the string length as a last boundary, so the final part runs to the
                        ' end of the text.
                        List_Index.Add(str.Length)
                        If Cnt > 0 Then
                            ' Parts gets Cnt+1 slots. When Cnt is 0, Parts stays Nothing, and the
                            ' Parts.Length check below throws into the outer Catch.
                            ReDim Parts(Cnt)
                            index = 0
                            Dim nextIndex As Integer
                            ' Copies at most three parts. For example, separators at 10 and 25 in
                            ' a 40-character string give Parts(0)=chars 0-9, Parts(1)=from
                            ' 10+separator length up to 24, and Parts(2)=from 25+separator length
                            ' up to 39. Any slots past index 2 stay Nothing.
                            For idx As Integer = 0 To Math.Min(List_Index.Count - 1, 2)
                                nextIndex = List_Index(idx)
                                Parts(idx) = str.Substring(index, nextIndex - index)
                                index = nextIndex + sp_iQuyetToan.Length
                            Next
                        End If

                        str = Nothing
                    End If
                End Try

                'debug :: 21/10/2024
                If Parts.Length = 1 Then
                    ' Handles input that has no sp_iQuyetToan by splitting on the literal marker
                    ' "GetHMInfos" instead.
                    Parts = Split(Parts(0), "GetHMInfos")
                    If Parts.Length = 2 Then
                        ' With exactly one marker, part 0 loses its last two characters and part 1
                        ' gets the marker back: "abcXYGetHMInfosrest" becomes "abc" and
                        ' "GetHMInfosrest". Part 0 shorter than two characters throws into the
                        ' outer Catch. Two or more markers leave three or more unrepaired pieces,
                        ' and the third piece then goes to DataTableFromStr.
                        Parts(0) = Parts(0).Substring(0, Parts(0).Length - 2)
                        Parts(1) = "GetHMInfos" + Parts(1)
                    End If
                End If

                ' Replaces the StringHash that Clear prepared, so LoaiThietKe and every other key
                ' now come only from part 0.
                Infos = New StringHash(Parts(0))

                ' Rounding settings default to 4 places for KL, DGKL, HeSo and KLDM, and to 0 for
                ' DonGia and ThanhTien, when the key is missing.
                Round_KL = BrameNix.Converts.ToInt(Infos("Round_KL"), 4)
                Round_DGKL = BrameNix.Converts.ToInt(Infos("Round_DGKL"), 4)
                Round_DonGia = BrameNix.Converts.ToInt(Infos("Round_DonGia"), 0)
                Round_ThanhTien = BrameNix.Converts.ToInt(Infos("Round_ThanhTien"), 0)
                Round_HeSo = BrameNix.Converts.ToInt(Infos("Round_HeSo"), 4)
                Round_KLDM = BrameNix.Converts.ToInt(Infos("Round_KLDM"), 4)

                ' These read Infos as Double and write back through the class's own properties,
                ' which store into the same keys again. The stored text is therefore normalised to
                ' the converted number.
                ChiPhiXayDungTruocThue = BrameNix.Converts.ToDbl(Infos("ChiPhiXayDungTruocThue"))
                ChiPhiXayDungSauThue = BrameNix.Converts.ToDbl(Infos("ChiPhiXayDungSauThue"))
                ChiPhiXayDungLanTrai = BrameNix.Converts.ToDbl(Infos("ChiPhiXayDungLanTrai"))
                ChiPhiXayDungTong = BrameNix.Converts.ToDbl(Infos("ChiPhiXayDungTong"))

                Gtmdt = BrameNix.Converts.ToDbl(Infos("Gtmdt"))

                TenMauTHKP = Infos("TenMauTHKP")

                If Infos.ContainsKey("MauTHKP") Then
                    ' The template is stored compressed in Infos. An empty decompressed result
                    ' leaves _MauTHKP unchanged, and Clear does not reset it either.
                    Dim MauTHKPstr = CompressFuns.DeCompressString(Infos("MauTHKP"), "")
                    If MauTHKPstr <> "" Then
                        _MauTHKP = New cMauTHKP()
                        _MauTHKP.FromStr(MauTHKPstr, "")
                    End If
                End If

                ' Order matters here: the global flag takes the file's value first, and only
                ' afterwards is Infos overwritten from Settings_ini. So the application-wide flag
                ' reflects the file, while the record reflects the settings.
                AppMain.LamTron_BGCM = BrameNix.Converts.ToBool(Infos("LamTron_BGCM", False, False))
                If AppMain.Settings_ini.ContainsKey("LamTron_BGCM") Then Infos("LamTron_BGCM") = BrameNix.Converts.ToBool(AppMain.Settings_ini("LamTron_BGCM"))

                If Parts.Length = 1 Then
                    ' A one-part string still gives the record one usable stage, with a new
                    ' cTLData(10).
                    GiaiDoans = New List(Of cGiaiDoan)
                    Dim NewProject As New cGiaiDoan("")
                    NewProject.TLData = New cTLData(10)
                    GiaiDoans.Add(NewProject)
                Else
                    GiaiDoansFromStr(Parts(1))
                End If

                If Parts.Length >= 3 Then
                    ' Only input with at least three parts replaces the equipment table.
                    THCPTBDataTable = DataTableFromStr(Parts(2))
                End If

                Return True

            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cQuyetToan.FromStr")
                Return False
            End Try
        End Function

        Private Function GiaiDoansToStr() As String           'Chuoi day du (Day Du)
            Try
                If _GiaiDoans Is Nothing Then Return ""
                ' An empty list makes _GiaiDoans(0) throw, and the Catch turns that into "". A
                ' non-empty list joins each stage's DataClass with sp_oGiaiDoan, so stages "A",
                ' "B" and "C" give A, sp_oGiaiDoan, B, sp_oGiaiDoan, C, which GiaiDoansFromStr
                ' splits back into three stages.
                Dim OutStr As String = _GiaiDoans(0).DataClass
                If OutStr = "" Then Return ""
                If _GiaiDoans.Count > 1 Then
                    For idx As Integer = 1 To _GiaiDoans.Count - 1
                        Dim InStr As String = _GiaiDoans(idx).DataClass
                        ' All or nothing: a single stage with empty DataClass makes the whole
                        ' result "".
                        If InStr = "" Then Return ""
                        OutStr = OutStr & sp_oGiaiDoan & InStr
                    Next
                End If
                Return OutStr
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cQuyetToan.GiaiDoansToStr")
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Shifts the row numbers of a quantity formula by NewRowIndex minus OldRowIndex. Only
        ''' serialized cells that contain both "=" and sp_iCell are parsed. Formulas other than
        ''' SUM(...) or a single M reference are returned unchanged, and any exception returns the
        ''' input unchanged too.
        ''' </summary>
        Private Function thms_ResetFormula_KhoiLuong(ByVal KLCellStr As String, ByVal OldRowIndex As Integer, ByVal NewRowIndex As Integer) As String
            '"=L8"
            '"=SUM(L8:L11)"
            Try
                If KLCellStr = "" Then Return KLCellStr
                If KLCellStr.Trim = "" Then Return KLCellStr
                If KLCellStr.Contains("=") = False Then Return KLCellStr
                If KLCellStr.Contains(sp_iCell) = False Then Return KLCellStr
                Dim rngKL As New MiraLio.WelroVan.Range(1, 1, KLCellStr)
                Dim FormulaStr As String = rngKL.Formula
                Dim deltaIdx As Integer = NewRowIndex - OldRowIndex
                If FormulaStr <> "" AndAlso FormulaStr.StartsWith("=") Then
                    FormulaStr = FormulaStr.Substring(1)
                    If FormulaStr.StartsWith("SUM(") Then
                        ' Strips "SUM(" and the closing parenthesis. For example, with Old 5 and
                        ' New 8, the delta is 3: "=SUM(L8:L11)" gives "L8:L11", then "8:11", and
                        ' is rebuilt as "=SUM(L11:L14)".
                        FormulaStr = FormulaStr.Substring(4, FormulaStr.Length - 5)
                        'neu dang link n la  SUM(L%l1%:${gdi}$l%l2%)
                        FormulaStr = FormulaStr
                        ' Every "L" is removed and the formula is rebuilt with column L, so only
                        ' column-L row numbers come through as intended.
                        FormulaStr = FormulaStr.Replace("L", "")
                        Dim Cs() As String = Split(FormulaStr, ":")
                        FormulaStr = ""
                        For idx As Integer = 0 To Cs.Length - 1
                            Cs(idx) = BrameNix.Converts.ToInt(Cs(idx)) + deltaIdx
                            FormulaStr += ":L" + Cs(idx)
                        Next
                        FormulaStr = FormulaStr.Substring(1)
                        FormulaStr = "=SUM(" + FormulaStr + ")"
                        rngKL.Formula = FormulaStr
                        Return rngKL.ToStrX
                    Else
                        ' Handles a single M reference: "=M12" with a delta of 3 becomes "=M15".
                        ' And evaluates both sides, so a formula of just "=" makes Substring(1)
                        ' throw, and the Catch returns the input.
                        If (FormulaStr.StartsWith("M")) And MiraLio.Checks.IsNumber(FormulaStr.Substring(1)) Then
                            FormulaStr = FormulaStr.Substring(1)
                            FormulaStr = BrameNix.Converts.ToInt(FormulaStr) + deltaIdx
                            FormulaStr = "=M" + FormulaStr
                            rngKL.Formula = FormulaStr
                            Return rngKL.ToStrX
                        End If
                    End If
                End If
                Return KLCellStr
            Catch ex As Exception
                Return KLCellStr
            End Try
        End Function
        ''' <summary>
        ''' Repoints the coefficient factor of a two-factor product to row NewRowIndex+1. For
        ''' example, with colHeSo "n" and NewRowIndex 9, "=K7*N7" becomes "=K7*N10". Anything other
        ''' than exactly one "*" is left unchanged.
        ''' </summary>
        Private Function thms_ResetFormula_DonGia(ByVal DonGiaCellStr As String, ByVal NewRowIndex As Integer, ByVal colHeSo As String) As String
            '"=L8"
            '"=SUM(L8:L11)"
            Try
                If colHeSo = "" Then Return DonGiaCellStr
                If DonGiaCellStr = "" Then Return DonGiaCellStr
                If DonGiaCellStr.Contains("=") = False Then Return DonGiaCellStr
                If DonGiaCellStr.Contains(sp_iCell) = False Then Return DonGiaCellStr
                Dim rngKL As New MiraLio.WelroVan.Range(1, 1, DonGiaCellStr)
                Dim FormulaStr As String = rngKL.Formula.Trim
                If Not String.IsNullOrWhiteSpace(FormulaStr) Then
                    If FormulaStr.StartsWith("=") Then FormulaStr = FormulaStr.Substring(1)
                    Dim OpearetorAndCells() As String = Split(FormulaStr, "*")
                    ' The row check skips only the first character of the second factor, so it
                    ' expects a one-letter column. The factor must also begin with colHeSo,
                    ' compared without regard to case.
                    If OpearetorAndCells.Length = 2 AndAlso OpearetorAndCells(1).ToLower.StartsWith(colHeSo.ToLower) AndAlso BrameNix.Converts.ToInt(OpearetorAndCells(1).Substring(1).Trim(), 0) > 0 Then
                        OpearetorAndCells(1) = colHeSo.ToUpper() & (NewRowIndex + 1)
                        FormulaStr = "=" + OpearetorAndCells(0) + "*" + OpearetorAndCells(1)
                        rngKL.Formula = FormulaStr
                        Return rngKL.ToStrX
                    End If
                End If
                Return DonGiaCellStr
            Catch ex As Exception
                Return DonGiaCellStr
            End Try
        End Function

        ''' <summary>
        ''' Workbooks are kept in Infos as Base64 text under the caller's key, so they are saved and
        ''' loaded along with part 0.
        ''' </summary>
        Friend Property ExcelAdditions(ByVal key As String) As IWorkbook
            Get
                Return _ExcelAdditions_Get(key)
            End Get
            Set(ByVal value As IWorkbook)
                _ExcelAdditions_Set(key, value)
            End Set
        End Property

        Friend ReadOnly Property ExcelAdditions_ContainsKey(ByVal key As String) As Boolean
            Get
                ' Only tests whether the key is present. A key cleared by a Nothing workbook is
                ' still reported as present.
                If key = "" Then Return False
                Return Infos.ContainsKey(key)
            End Get
        End Property

        Private Function _ExcelAdditions_Get(ByVal key As String) As IWorkbook
            If key = "" Then Return Nothing
            If Me.Infos.ContainsKey(key) = False Then Return Nothing
            ' FromBase64String throws on text that is not valid Base64. Nothing here catches that,
            ' so the exception reaches the caller.
            Dim bytes() As Byte = System.Convert.FromBase64String(Me.Infos(key))
            If bytes Is Nothing Then Return Nothing
            Return SGFuncs.Workbook_From_Bytes(bytes)
        End Function

        Private Function _ExcelAdditions_Set(ByVal key As String, ByVal WB As IWorkbook) As Boolean
            If key = "" Then Return False
            ' Clears the entry first, so a Nothing workbook or a failed conversion leaves the key
            ' present with an empty value.
            Me.Infos(key) = ""
            If WB Is Nothing Then Return False
            Dim newVal() As Byte
            newVal = SGFuncs.Workbook_To_Bytes(WB)
            If newVal Is Nothing Then Return False
            Me.Infos(key) = System.Convert.ToBase64String(newVal)
            ' The document is marked changed only after a workbook has actually been stored.
            AppMain.DA.Changed = True
        End Function

        'Property karena dalam MAUSO1, dengan PP Trunline2 dan PP tinh Theo PhanTram, data nilai ini di set ke Info lalu dikembalikan saat load kembali data yg dimaksud
        Friend Property GiaDuThau() As Double
            Get
                Return Me("GiaDuThau")
            End Get
            Set(ByVal value As Double)
                Me("GiaDuThau") = value
            End Set
        End Property
        ''' <summary>
        ''' Gtmdt and the ChiPhiXayDung values are also reloaded and written back by _FromStr. The
        ''' other cost values here are only stored through the default indexer.
        ''' </summary>
        Friend Property Gtmdt() As Double
            Get
                Return Me("Gtmdt")
            End Get
            Set(ByVal value As Double)
                Me("Gtmdt") = value
            End Set

        End Property
        Friend Property ChiPhiXayDungTruocThue() As Double
            Get
                Return Me("ChiPhiXayDungTruocThue")
            End Get
            Set(ByVal value As Double)
                Me("ChiPhiXayDungTruocThue") = value
            End Set
        End Property
        Friend Property ChiPhiXayDungSauThue() As Double
            Get
                Return Me("ChiPhiXayDungSauThue")
            End Get
            Set(ByVal value As Double)
                Me("ChiPhiXayDungSauThue") = value
            End Set
        End Property
        Friend Property ChiPhiXayDungLanTrai() As Double
            Get
                Return Me("ChiPhiXayDungLanTrai")
            End Get
            Set(ByVal value As Double)
                Me("ChiPhiXayDungLanTrai") = value
            End Set
        End Property
        Friend Property ChiPhiXayDungTong() As Double
            Get
                Return Me("ChiPhiXayDungTong")
            End Get
            Set(ByVal value As Double)
                Me("ChiPhiXayDungTong") = value
            End Set
        End Property


        Friend Property ChiPhiThietBiTruocThue() As Double
            Get
                Return Me("ChiPhiThietBiTruocThue")
            End Get
            Set(ByVal value As Double)
                Me("ChiPhiThietBiTruocThue") = value
            End Set
        End Property

        Friend Property ChiPhiThietBiThue() As Double
            Get
                Return Me("ChiPhiThietBiThue")
            End Get
            Set(ByVal value As Double)
                Me("ChiPhiThietBiThue") = value
            End Set
        End Property


        Friend Property ChiPhiThietBiSauThue() As Double
            Get
                Return Me("ChiPhiThietBiSauThue")
            End Get
            Set(ByVal value As Double)
                Me("ChiPhiThietBiSauThue") = value
            End Set
        End Property

        Friend Property ChiPhiHMChungTruocThue() As Double
            Get
                Return Me("ChiPhiHMChungTruocThue")
            End Get
            Set(ByVal value As Double)
                Me("ChiPhiHMChungTruocThue") = value
            End Set
        End Property
        Friend Property ChiPhiHMChungSauThue() As Double
            Get
                Return Me("ChiPhiHMChungSauThue")
            End Get
            Set(ByVal value As Double)
                Me("ChiPhiHMChungSauThue") = value
            End Set
        End Property

        Friend Property ChiPhiGoiThauXD() As Double
            Get
                Return Me("ChiPhiGoiThauXD")
            End Get
            Set(ByVal value As Double)
                Me("ChiPhiGoiThauXD") = value
            End Set
        End Property
        Friend Property ChiPhiGoiThauXD_GXD() As Double
            Get
                Return Me("ChiPhiGoiThauXD_GXD")
            End Get
            Set(ByVal value As Double)
                Me("ChiPhiGoiThauXD_GXD") = value
            End Set
        End Property

        Friend Sub HM_MoveUp(ByVal index As Integer)
            ' Index 0 is a no-op. Otherwise the stage swaps with the one above it: [A,B,C] with
            ' index 2 gives [A,C,B]. An index at or beyond Count throws.
            If index <= 0 Then Exit Sub
            Dim GD As cGiaiDoan = _GiaiDoans(index)
            _GiaiDoans.RemoveAt(index)
            _GiaiDoans.Insert(index - 1, GD)
        End Sub
        Friend Sub HM_MoveDown(ByVal index As Integer)
            If index < 0 Then Exit Sub
            ' The last index is a no-op. Otherwise the stage swaps with the one below it: [A,B,C]
            ' with index 0 gives [B,A,C].
            If index = _GiaiDoans.Count - 1 Then Exit Sub
            Dim GD As cGiaiDoan = _GiaiDoans(index)
            _GiaiDoans.RemoveAt(index)
            _GiaiDoans.Insert(index + 1, GD)
        End Sub

        Friend Property ChuoiDinhMucMay(ByVal MSDM As String) As String
            Get
                ' Each MSDM has its own Infos key with the prefix "ChuoiDinhMucMay_", which
                ' _ChuoiDinhMucMay_Clear relies on to find them.
                Return Infos("ChuoiDinhMucMay_" & MSDM, "", False)
            End Get
            Set(ByVal value As String)
                Infos("ChuoiDinhMucMay_" & MSDM) = value
            End Set
        End Property

        Friend Property VTInfo(ByVal MSVT As String, ByVal InfoName As String) As String
            Get
                ' The key is "VTInfo_" & InfoName & "_" & MSVT. An empty InfoName makes reads
                ' return "" and makes writes do nothing.
                If InfoName = "" Then Return ""
                Return Infos("VTInfo_" & InfoName & "_" & MSVT, "", False)
            End Get
            Set(ByVal value As String)
                If InfoName = "" Then Exit Property
                Infos("VTInfo_" & InfoName & "_" & MSVT) = value
            End Set
        End Property

        Friend Function ChuoiDinhMucMay_Clear() As Boolean
            Return _ChuoiDinhMucMay_Clear()
        End Function

        Private Function _ChuoiDinhMucMay_Clear() As Boolean
            If Infos Is Nothing Then Return False
            ' VB Filter keeps every key that contains the text anywhere, compared without regard
            ' to case, so it is not limited to prefixes. It returns a new array, so removing from
            ' Infos inside the loop is allowed.
            Dim AllMaxCaInfos() As String = Filter(Infos.Keys(), "ChuoiDinhMucMay_", True, CompareMethod.Text)
            For Each key In AllMaxCaInfos
                Infos.Remove(key)
            Next
            Return True
        End Function

        Friend Function VTs_FromTLData(Optional ByVal LoaiHP As String = "") As List(Of String)
            Return _VTs_FromTLData(LoaiHP)
        End Function
        Private Function _VTs_FromTLData(Optional ByVal LoaiHP As String = "") As List(Of String)
            Dim OutValue As New List(Of String)
            ' Builds the union of every stage's list. Duplicates are dropped with List.Contains,
            ' which compares case-sensitively, and the result is sorted with the default string
            ' order.
            For Each GD In _GiaiDoans
                Dim tmpVTs As List(Of String) = GD.VTs_FromTLData(LoaiHP)
                If Not tmpVTs Is Nothing AndAlso tmpVTs.Count > 0 Then
                    For Each VTStr In tmpVTs
                        If OutValue.Contains(VTStr) = False Then OutValue.Add(VTStr)
                    Next
                End If
            Next
            OutValue.Sort()
            Return OutValue
        End Function
        Friend Function UpdateGiaTBsToTLData(ByVal VTLines As List(Of String)) As Integer
            ' An empty or Nothing list returns 0 without visiting any stage. The array overload
            ' below has no such check.
            If VTLines Is Nothing Then Return 0
            If VTLines.Count = 0 Then Return 0
            Return UpdateGiaTBsToTLData(VTLines.ToArray())
        End Function

        Friend Function UpdateGiaTBsToTLData(ByVal VTLines() As String) As Integer
            Return _UpdateGiaTBsToTLData(VTLines)
        End Function
        Private Function _UpdateGiaTBsToTLData(ByVal VTLines() As String) As Integer
            Dim CountOf_IBind_Error As Integer = 0
            For Each GD In _GiaiDoans
                ' The result is the sum of the counts returned by each stage.
                CountOf_IBind_Error += GD.UpdateGiaTBsToTLData(VTLines)
            Next
            Return CountOf_IBind_Error
        End Function
        'Add Kiem tra du lieu cua cong trinh ko khop voi Ten file dinh luong
        Private Sub _Check_IdCT(ByRef _Id As Integer)
            '------------------------------------------------------------------'           
            'Khong kiem tra neu _Id <=0
            If _Id <= 0 Then Exit Sub
            'Kiem tra neu la co ket noi den default
            Dim IdOfFile As String = Infos("IdOfFile", "", True)
            ' An empty IdOfFile skips the check. Otherwise it is compared with AppMain.DA.FullName
            ' after trimming, without regard to case: "a.dat" against "b.dat" with Id 12 turns the
            ' returned Id into 0.
            If IdOfFile <> "" Then
                'Kiem tra neu trung ten file
                If IdOfFile.Trim.ToLower = AppMain.DA.FullName.Trim.ToLower Then
                    'has been Exit Sub here                   
                Else
                    'BUG: Khong cung file >> Neu cung ket noi den default nhung khac file thi sua la SaveAs thanh ket noi thanh default >> Id neu != thi van giu nguyen ket noi den default
                    '---------------------------------------------------------------------------
                    _Id = 0
                    ' Goes through the setter, so Infos now holds 0, and later reads of Id stop at
                    ' the "_Id <= 0" check without repeating this branch.
                    Id = 0
                    'Neu khong cung file >>Id =0 new Ket noi default            
                    For idx = 0 To GiaiDoans.Count - 1
                        ' Every stage's Id is reset as well, so the record and its stages agree
                        ' before the document is marked changed.
                        GiaiDoans(idx).Id = 0
                    Next
                    'So sanh id giong nhau >> cho ket noi lai default
                    AppMain.DA.Changed = True
                End If
            End If
            '-------------------------------------------------------------------------------------------------'           
        End Sub
    End Class
End Namespace
