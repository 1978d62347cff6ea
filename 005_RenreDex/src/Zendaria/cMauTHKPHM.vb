' Keeps a serializable template made of four text fields, a HeSo table and an array of
' cMauTHKPHMLine rows, and stores it as one string of six "¿"-separated fields. Save and ToStrX
' build that string from HeSoToStr and LinesToStr. Open reads the file, and FromStr splits it back
' through HeSoFromStr and LinesFromStr. Each HeSo value is itself "Æ"-separated: field 0 is the
' number that HeSoValue reads, a middle field may hold a formula evaluated by CalcHeSo, and the
' last field holds a note. GetHeSosFromParentHangMuc and SetHeSosToParentHangMuc copy the entries
' between this table and ParentHM's properties, and every read of the HeSo property pulls from the
' parent first.
Imports RenreDex.Zendaria.ZendariaData
Imports SpreadsheetGear
Namespace Zendaria
    <Serializable()> Public Class cMauTHKPHM
#Region "Members"
        ''' <summary>
        ''' Back-reference used only to exchange HeSo entries with the parent's properties; it is
        ''' not part of the saved string.
        ''' </summary>
        Private _ParentHM As cHangMuc
        Friend Property ParentHM() As cHangMuc
            Get
                Return _ParentHM
            End Get
            Set(ByVal value As cHangMuc)
                _ParentHM = value
            End Set
        End Property
        Private _ParentGD As cGiaiDoan
        Friend Property ParentGD() As cGiaiDoan
            Get
                Return _ParentGD
            End Get
            Set(ByVal value As cGiaiDoan)
                _ParentGD = value
            End Set
        End Property
        ''' <summary>
        ''' _Path is the default target for Save and Open when they get no file name, and FromStr
        ''' sets it to the file that was read.
        ''' </summary>
        Private _TenMau, _Nganh, _NguoiTao, _CreatedTime, _Path As String
        ''' <summary>
        ''' Maps a key to an "Æ"-joined string such as "1ÆNote" or "6,5%Æ6,5%ÆNote"; field 0 is the
        ''' value and the last field is the note.
        ''' </summary>
        Private _HeSo As New Hashtable
        ''' <summary>
        ''' Only stored through KindHeSo; ToStrX and FromStr neither write nor read it.
        ''' </summary>
        Private _KindHeSo As String
        Private _Lines() As cMauTHKPHMLine
#End Region
#Region "Properties"
        ''' <summary>
        ''' Resets every field that ToStrX writes, so FromStr never mixes old and new data;
        ''' ParentHM, ParentGD, _KindHeSo and _ThongTuLoaiCT keep their values.
        ''' </summary>
        Private Sub Clear()
            _TenMau = ""
            _Nganh = ""
            _NguoiTao = ""
            _CreatedTime = ""
            _Path = ""
            _HeSo = New Hashtable
            _Lines = Nothing
        End Sub
        Public Property TenMau() As String
            Get
                Return _TenMau
            End Get
            Set(ByVal value As String)
                _TenMau = value
            End Set
        End Property
        Public Property Nganh() As String
            Get
                Return _Nganh
            End Get
            Set(ByVal value As String)
                _Nganh = value
            End Set
        End Property
        Public Property NguoiTao() As String
            Get
                Return _NguoiTao
            End Get
            Set(ByVal value As String)
                _NguoiTao = value
            End Set
        End Property
        Public Property CreatedTime() As String
            Get
                Return _CreatedTime
            End Get
            Set(ByVal value As String)
                _CreatedTime = value
            End Set
        End Property
        Public Property Path() As String
            Get
                Return _Path
            End Get
            Set(ByVal value As String)
                _Path = value
            End Set
        End Property

        ''' <summary>
        ''' Created lazily on first read and never serialized, so it is lost on Save and Open.
        ''' </summary>
        Private _ThongTuLoaiCT As Hashtable
        Public Property ThongTuLoaiCT() As Hashtable
            Get
                If _ThongTuLoaiCT Is Nothing Then _ThongTuLoaiCT = New Hashtable
                Return _ThongTuLoaiCT
            End Get
            Set(ByVal value As Hashtable)
                _ThongTuLoaiCT = value
            End Set
        End Property
        Public Property HeSo() As Hashtable
            Get
                ' Each read overwrites matching entries with the parent's values and may rewrite
                ' hsCPC or hsTLTTT from the TenMau rules, so even a read has side effects.
                ' HeSoValue reads _HeSo directly and skips this step.
                GetHeSosFromParentHangMuc()
                Return _HeSo
            End Get
            Set(ByVal value As Hashtable)
                _HeSo = value
            End Set
        End Property
        Public Property KindHeSo() As String
            Get
                Return _KindHeSo
            End Get
            Set(ByVal value As String)
                _KindHeSo = value
            End Set
        End Property
        ''' <summary>
        ''' Works on field 0 of an entry; a missing key, an empty key or a null table returns
        ''' DefaultValue. Commas are turned into dots before conversion, so "1,2" reads as 1.2.
        ''' </summary>
        Default Public Property HeSoValue(ByVal key As String, Optional ByVal DefaultValue As Double = 0, Optional ByVal isPecent As Boolean = False, Optional ByVal GhiChu As String = "") As Double
            Get
                If key = "" Then Return DefaultValue
                If _HeSo Is Nothing Then Return DefaultValue
                If Not _HeSo.ContainsKey(key) Then Return DefaultValue
                Return BrameNix.Converts.ToDbl(Split(_HeSo(key), "Æ")(0).Replace(",", "."), 0)
            End Get
            Set(ByVal value As Double)
                If key = "" Then Exit Property
                If _HeSo Is Nothing Then _HeSo = New Hashtable
                ' For a new key the array starts with one empty slot, so the stored entry is only
                ' the value, or the value and a note.
                Dim Words() As String = New String() {Nothing}
                If _HeSo.ContainsKey(key) Then Words = Split(_HeSo(key), "Æ")
                Dim ss As String = value
                ' With isPecent, 0.5 is stored as "50%"; without it, as "0.5".
                If (isPecent = True) Then ss = (100 * value) & "%"
                Words(0) = ss
                ' Entries with three or more fields hold a formula in field 1. If that formula
                ' contains an operator, field 0 is recomputed from it and the assigned value is
                ' ignored. A leading minus and " x " also count as operators.
                If (Words.Length > 2) Then
                    If (Words(1).Contains("*") OrElse Words(1).Contains("/") OrElse Words(1).Contains("+") OrElse Words(1).Contains("-") OrElse Words(1).Contains(" x ")) Then
                        Words(0) = CalcHeSo(Words(1))
                    Else
                        Dim ss2 As String = value
                        If (isPecent = True) Then ss2 = (100 * value) & "%"
                        Words(1) = ss2
                    End If
                End If
                If GhiChu <> "" Then
                    ' The note always goes into the last field, so a one-field entry grows to two.
                    ' Example: value 0.5 with note "N" on a new key gives "0.5ÆN".
                    If Words.Length < 2 Then ReDim Preserve Words(1)
                    Words(Words.Length - 1) = GhiChu
                End If
                If _HeSo.ContainsKey(key) Then
                    _HeSo(key) = Join(Words, "Æ")
                Else
                    _HeSo.Add(key, Join(Words, "Æ"))
                End If
            End Set
        End Property
        ''' <summary>
        ''' Normalises the spacing around operators, turns " x " into "*", brackets into parentheses
        ''' and commas into dots, then evaluates the result. Example: "2 x 3" becomes "2*3" and
        ''' returns "6". If a "%" is present, each one becomes "/100" and the result is printed back
        ''' as a percent: "5% + 1%" gives 0.06, returned as "6%".
        ''' </summary>
        Public Shared Function CalcHeSo(ByVal Formula As String) As String
            Try
                Dim isPercent As Boolean = False
                Formula = Formula.Trim
                Formula = Formula.Replace(",", ".")
                Formula = Formula.Replace(" x ", "*")
                Formula = Formula.Replace("+ ", "+")
                Formula = Formula.Replace(" +", "+")
                Formula = Formula.Replace("- ", "-")
                Formula = Formula.Replace(" -", "-")
                Formula = Formula.Replace("* ", "*")
                Formula = Formula.Replace(" *", "*")
                Formula = Formula.Replace("/ ", "/")
                Formula = Formula.Replace(" /", "/")
                Formula = Formula.Replace("[", "(")
                Formula = Formula.Replace("]", ")")
                Formula = Formula.Replace("( ", "(")
                Formula = Formula.Replace(" )", ")")
                If Formula.Contains("%") Then
                    isPercent = True
                    Formula = Formula.Replace("%", "/100")
                End If
                Dim xValue As String = BrameNix.Converts.ToDbl(MiraLio.EtaMath.EtaMath.EvaluateExpression(Formula, Nothing), 0)
                If isPercent Then
                    xValue = (100 * BrameNix.Converts.ToDbl(xValue, 0)) & "%"
                End If
                Return xValue
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "frmThemSuaHeSo.CalcHeSo", "", Nothing)
                ' Any parse or evaluation error is reported and returns "0", so the caller stores
                ' a zero instead of the formula's value.
                Return 0
            End Try
        End Function
        ''' <summary>
        ''' Builds "key;value|key;value" in Hashtable enumeration order, which is not guaranteed to
        ''' match insertion order. HeSoFromStr reverses it.
        ''' </summary>
        Private Function HeSoToStr() As String
            Try
                If _HeSo Is Nothing Then Return ""
                If _HeSo.Count < 1 Then Return ""
                Dim Keys(_HeSo.Count - 1) As String
                _HeSo.Keys.CopyTo(Keys, 0)
                Dim ss As String = Keys(0) & ";" & _HeSo(Keys(0))
                If Keys.Length > 1 Then
                    For i As Int32 = 1 To Keys.Length - 1
                        ss += "|" & Keys(i) & ";" & _HeSo(Keys(i))
                    Next
                End If
                Return ss
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cMauTHKPHM.HeSoToStr", "", Nothing)
                Return ""
            End Try
        End Function
        ''' <summary>
        ''' Returns True only when at least one "key;value" pair was parsed. A pair whose value
        ''' contains ";" splits into more than two parts and is dropped.
        ''' </summary>
        Private Function HeSoFromStr(ByVal Str As String) As Boolean
            Try
                _HeSo = New Hashtable
                ' An empty string returns True straight away, before the default entries below are
                ' added, so the table stays empty.
                If Str = "" Then Return True
                Dim ss() As String = Split(Str, "|")
                Dim ss2() As String
                Dim rs As Boolean = False
                For i As Int32 = 0 To ss.Length - 1
                    If ss(i) <> "" Then
                        ss2 = Split(ss(i), ";")
                        If ss2.Length = 2 AndAlso Trim(ss2(0)) <> "" Then
                            _HeSo.Add(ss2(0), ss2(1))
                            rs = True
                        End If
                    End If
                Next
                ' Fills in the standard keys only when the file lacked them; stored values always
                ' take priority. These adds do not change the return value.
                With _HeSo
                    If Not .ContainsKey("hsBGM") Then .Add("hsBGM", "1Æ" & "Hệ số bù giá ca máy")
                    If Not .ContainsKey("hsBGNC") Then .Add("hsBGNC", "1Æ" & "Hệ số bù giá nhân công")
                    If Not .ContainsKey("hsCPC") Then .Add("hsCPC", "6,5%Æ" & "Hệ số chi phí chung")
                    If Not .ContainsKey("hsKVM") Then .Add("hsKVM", "1Æ" & "Hệ số phụ cấp khu vực máy")
                    If Not .ContainsKey("hsKVNC") Then .Add("hsKVNC", "1Æ" & "Hệ số phụ cấp khu vực nhân công")
                    If Not .ContainsKey("hsLTNT") Then .Add("hsLTNT", "1%Æ" & "Hệ số lán trại, nhà tạm")
                    If Not .ContainsKey("hsRVL") Then .Add("hsRVL", "1Æ" & "Hệ số riêng vật liệu")
                    If Not .ContainsKey("hsRNC") Then .Add("hsRNC", "1Æ" & "Hệ số riêng nhân công")
                    If Not .ContainsKey("hsRM") Then .Add("hsRM", "1Æ" & "Hệ số riêng máy")
                    If Not .ContainsKey("hsTLTTT") Then .Add("hsTLTTT", "5,5%Æ" & "Tỉ lệ thuế tính trước")
                    If Not .ContainsKey("hsTTPK") Then .Add("hsTTPK", "2,5%Æ" & "Trực tiếp phí khác")
                    If Not .ContainsKey("hsVAT") Then .Add("hsVAT", "10%Æ" & "Thuế giá trị gia tăng")
                End With
                Return rs
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cMauTHKPHM.HeSoFromToStr", "", Nothing)
                Return False
            End Try
        End Function
        Public Property Lines() As cMauTHKPHMLine()
            Get
                Return _Lines
            End Get
            Set(ByVal value As cMauTHKPHMLine())
                _Lines = value
            End Set
        End Property
        ''' <summary>
        ''' Joins each line's ToStrX with "Æ". The line fields themselves are separated by "Ç", so
        ''' the two levels do not collide.
        ''' </summary>
        Private Function LinesToStr() As String
            Try
                If _Lines Is Nothing Then Return ""
                If _Lines.Length < 1 Then Return ""
                Dim ss As String = _Lines(0).ToStrX
                If _Lines.Length > 1 Then
                    For i As Int32 = 1 To _Lines.Length - 1
                        ss += "Æ" & _Lines(i).ToStrX
                    Next
                End If
                Return ss
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cMauTHKPHM.HeSoToStr", "", Nothing)
                Return ""
            End Try
        End Function
        ''' <summary>
        ''' One spare row is always kept ready to parse into. A row that fails FromStr is cleared
        ''' and reused for the next piece, so only valid rows remain. Trace for "goodÆbad": the good
        ''' piece fills row 0 and makes row 1, the bad piece leaves row 1 empty, and the final trim
        ''' cuts the array to one row.
        ''' </summary>
        Private Function LinesFromStr(ByVal Str As String) As Boolean
            Try
                _Lines = Nothing
                ' Returns False on empty input, but FromStr only calls this when the lines field
                ' is non-empty, so an empty field still loads.
                If Str = "" Then Return False
                Dim ss() As String = Split(Str, "Æ")
                Dim Idx As Int32 = 0
                Dim rs As Boolean = False
                ReDim _Lines(Idx)
                _Lines(Idx) = New cMauTHKPHMLine
                For i As Int32 = 0 To ss.Length - 1
                    If _Lines(Idx).FromStr(ss(i)) Then
                        Idx += 1
                        If i < ss.Length - 1 Then
                            ReDim Preserve _Lines(Idx)
                            _Lines(Idx) = New cMauTHKPHMLine
                        End If
                        rs = True
                    End If
                Next
                ' With no valid rows at all, Idx is 0 and this gives an empty array, not Nothing.
                If _Lines.Length > Idx Then ReDim Preserve _Lines(Idx - 1)
                Return rs
            Catch ex As Exception
                Return False
            End Try
        End Function
        Public Function Save(Optional ByVal File As String = "") As Boolean
            Try
                ' The order of fallbacks is the explicit argument, then _Path, then a save dialog.
                If File = "" Then File = _Path
                If File = "" Then
                    Dim sav As New SaveFileDialog
                    sav.Filter = "File mẫu THKPHM(*.kphm)|*.kphm"
                    sav.InitialDirectory = BrameNix.ZentaLio.PathData & "MauTHKPHM"
                    If sav.ShowDialog <> DialogResult.OK Then Return False
                    File = sav.FileName
                End If
                ' The name check comes after the dialog, so the user can pick a file and still get
                ' False with nothing written.
                If _TenMau = "" Then
                    Return False
                End If
                ' The string is built the same way as ToStrX, so FromStr can read both.
                Dim ss As String = _TenMau & "¿" & _Nganh & "¿" & _NguoiTao & "¿" & _CreatedTime & "¿" & HeSoToStr() & "¿" & LinesToStr()
                Return MiraLio.mSystem.WriteStrFile(File, ss, True, "MauTHKPHM")
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cMauTHKPHM.Save", "", Nothing)
                Return False
            End Try
        End Function
        Public Function Open(Optional ByVal File As String = "") As Boolean
            Try
                If File = "" Then File = _Path
                If Not System.IO.File.Exists(File) Then Return False
                ' The table and lines are cleared before reading, so a failed read leaves the
                ' object empty rather than holding the old data.
                _HeSo = New Hashtable
                _Lines = Nothing
                Dim ss As String = MiraLio.mSystem.ReadStrFile(File, True, "MauTHKPHM")
                ' If the first read returns nothing, the file is read again with a different last
                ' argument.
                If ss = "" Then ss = MiraLio.mSystem.ReadStrFile(File, True, "Ujash%%$7as6%$ATSG")
                If ss = "" Then Return False
                Return FromStr(ss, File)
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cMauTHKPHM.Open", "", Nothing)
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Pulls values from the parent's properties only for keys that already exist in _HeSo;
        ''' parent keys that are not in the table are ignored. It returns False, changing nothing,
        ''' if there is no parent, no properties or an empty table.
        ''' </summary>
        Public Function GetHeSosFromParentHangMuc() As Boolean
            If ParentHM Is Nothing Then Return False
            If ParentHM.getProperties Is Nothing Then Return False
            If _HeSo Is Nothing Then Return False
            If _HeSo.Count <= 0 Then Return False
            Dim HKeys(_HeSo.Count - 1) As String
            _HeSo.Keys.CopyTo(HKeys, 0)
            With ParentHM
                For iKey As Int32 = 0 To HKeys.Length - 1
                    If .getProperties.ContainsKey(HKeys(iKey)) Then
                        _HeSo(HKeys(iKey)) = .getProperties.Item(HKeys(iKey))
                    End If
                Next
            End With
            ' For TenMau values containing this text, hsCPC and hsTLTTT are forced to fixed
            ' three-field entries whenever field 0 converts to a number at or below, or different
            ' from, the thresholds shown. Stored values that fail conversion count as 0, so they
            ' are replaced too.
            If TenMau.Contains("17/2013") Then
                Dim ss() As String
                If _HeSo.ContainsKey("hsCPC") Then
                    ss = Split(_HeSo("hsCPC"), "Æ")
                    If BrameNix.Converts.ToDbl(ss(0), 0) <= 0.065 Then
                        ss = New String() {Nothing}
                        ReDim Preserve ss(2)
                        ss(0) = "65%"
                        ss(1) = "65%"
                        ss(2) = "Hệ số chi phí chung"
                        _HeSo("hsCPC") = Join(ss, "Æ")
                    End If
                End If
                If _HeSo.ContainsKey("hsTLTTT") Then
                    ss = Split(_HeSo("hsTLTTT"), "Æ")
                    If BrameNix.Converts.ToDbl(ss(0), 0) <> 0.06 Then
                        ss = New String() {Nothing}
                        ReDim Preserve ss(2)
                        ss(0) = "6%"
                        ss(1) = "6%"
                        ss(2) = "Thu nhập chịu thuế tính trước"
                        _HeSo("hsTLTTT") = Join(ss, "Æ")
                    End If
                End If
            End If
            ' The check also depends on AppMain.MyCT, so the same template can resolve hsCPC
            ' differently for different current projects.
            If TenMau.Contains("TT06/2016") Then
                ' The ContainsKey check guards both alternatives; without an hsCPC key the
                ' branch is skipped.
                If _HeSo.ContainsKey("hsCPC") AndAlso ((AppMain.MyCT.LoaiCongTrinh = BrameNix.mEnums.Dan_Dung AndAlso AppMain.MyCT.TenLoaiCongTrinh Is Nothing) Or
                    AppMain.MyCT.TenLoaiCongTrinh IsNot Nothing AndAlso AppMain.MyCT.TenLoaiCongTrinh.Contains("dân dụng")) Then
                    Dim ss() As String = Split(_HeSo("hsCPC"), "Æ")
                    If BrameNix.Converts.ToDbl(ss(0), 0) <= 0.051 Then
                        ss = New String() {Nothing}
                        ReDim Preserve ss(2)
                        ss(0) = "6,5%"
                        ss(1) = "6,5%"
                        ss(2) = "Hệ số chi phí chung"
                        _HeSo("hsCPC") = Join(ss, "Æ")
                    End If
                End If
            End If
            Return True
        End Function
        ''' <summary>
        ''' Pushes every entry, formula and note included, into the parent's properties, adding keys
        ''' the parent lacks. When the parent has no properties yet, an empty StringHash is created
        ''' first.
        ''' </summary>
        Public Function SetHeSosToParentHangMuc() As Boolean
            If _HeSo Is Nothing OrElse _HeSo.Count = 0 Then Return False
            If ParentHM Is Nothing Then Return False
            If ParentHM.getProperties Is Nothing Then ParentHM.setProperties(New MiraLio.EtaData.StringHash(""))
            Dim HKeys(_HeSo.Count - 1) As String
            _HeSo.Keys.CopyTo(HKeys, 0)
            With ParentHM
                For iKey As Int32 = 0 To HKeys.Length - 1
                    .getProperties.Item(HKeys(iKey)) = _HeSo(HKeys(iKey))
                Next
            End With
            Return True
        End Function
        ''' <summary>
        ''' The getter is decided by the first line whose KyHieu cell value is "C" and whose
        ''' ThanhTien formula is non-empty. It returns True when that formula, lowercased, starts
        ''' with NC times something. Lines after that first match are never checked.
        ''' </summary>
        Public Property CPCTheoNC As Boolean
            Get
                If _Lines Is Nothing Then Return False
                Dim rs As String
                Dim Cell As New MiraLio.WelroVan.Range(-1, -1, 0, 0), Formula As String
                For i As Int32 = 0 To _Lines.Length - 1
                    rs = _Lines(i).KyHieu
                    ' KyHieu holds a serialized cell, so it is loaded into a Range before its
                    ' Value is compared.
                    Cell.FromStr(1, 1, rs)
                    rs = Cell.Value
                    If rs = "C" Then
                        rs = _Lines(i).ThanhTien
                        Cell.FromStr(1, 1, rs)
                        Formula = Cell.Formula
                        If Formula <> "" Then
                            Formula = Formula.ToLower
                            Return (Formula.StartsWith("=nc x ") Or Formula.StartsWith("=nc * ") Or Formula.StartsWith("=nc*"))
                        End If
                    End If
                Next
                Return False
            End Get
            Set(ByVal value As Boolean)
                If _Lines Is Nothing Then Return
                Dim rs As String
                Dim Cell As New MiraLio.WelroVan.Range(-1, -1, 0, 0), Formula As String
                For i As Int32 = 0 To _Lines.Length - 1
                    rs = _Lines(i).KyHieu
                    Cell.FromStr(1, 1, rs)
                    rs = Cell.Value
                    If rs = "C" Then
                        rs = _Lines(i).DienGiaiCongThuc
                        Cell.FromStr(1, 1, rs)
                        Formula = Cell.Formula
                        ' The setter tests DienGiaiCongThuc, while the getter tests ThanhTien.
                        ' Only lines whose formula exactly equals one of the two known forms are
                        ' switched, so edited formulas are left alone.
                        If Formula = "=NC x hsCPC" Or Formula = "=T x hsCPC" Then
                            ' The same formula is written into both DienGiaiCongThuc and
                            ' ThanhTien, so a later read of the getter reflects the new value.
                            Cell.Formula = IIf(value, "=NC x hsCPC", "=T x hsCPC")
                            _Lines(i).DienGiaiCongThuc = Cell.ToStrX
                            rs = _Lines(i).ThanhTien
                            Cell.FromStr(1, 1, rs)
                            Cell.Formula = IIf(value, "=NC x hsCPC", "=T x hsCPC")
                            _Lines(i).ThanhTien = Cell.ToStrX
                        End If
                    End If
                Next
            End Set
        End Property

#End Region
#Region "Functions"
        ''' <summary>
        ''' The layout matches what Save writes and what FromStr expects: exactly six "¿" fields, so
        ''' a "¿" inside any text field breaks loading.
        ''' </summary>
        Public Function ToStrX() As String
            Return _TenMau & "¿" & _Nganh & "¿" & _NguoiTao & "¿" & _CreatedTime & "¿" & HeSoToStr() & "¿" & LinesToStr()
        End Function
        Public Function FromStr(ByVal str As String, ByVal iPath As String) As Boolean
            Try
                Clear()
                If str = "" Then Return False
                Dim ss() As String = Split(str, "¿")
                ' Any count other than six fields rejects the string; Clear has already emptied
                ' the object at this point.
                If ss.Length <> 6 Then Return False
                _TenMau = ss(0)
                _Nganh = ss(1)
                _NguoiTao = ss(2)
                _CreatedTime = ss(3)
                _Path = iPath
                ' And does not short-circuit, so the summary lines are parsed even when the rates
                ' fail; the load succeeds only if both return True, and an empty lines field is
                ' accepted as no lines.
                Return HeSoFromStr(ss(4)) And (ss(5) = "" OrElse LinesFromStr(ss(5)))
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cMauTHKPHM.FromStr", "", Nothing)
                Return False
            End Try
        End Function
        Public Function Clone() As cMauTHKPHM
            ' The clone shares the parent links and ThongTuLoaiCT with the original. The rate
            ' table is copied, and its values are immutable strings; each summary line is cloned.
            Dim rs As cMauTHKPHM = MemberwiseClone()
            rs.HeSo = _HeSo.Clone
            If _Lines IsNot Nothing Then rs.Lines = Array.ConvertAll(Of cMauTHKPHMLine, cMauTHKPHMLine)(_Lines, Function(l) l.Clone())
            Return rs
        End Function
#End Region
    End Class
#Region "cMauTHKPHMLine"
    ''' <summary>
    ''' One row of the template, kept as ten text or number fields and serialized as a "Ç"-joined
    ''' string. Row position in the parent array comes only from array order.
    ''' </summary>
    <Serializable()> Public Class cMauTHKPHMLine
#Region "Members"
        Private _State As String
        Private _STT As String
        Private _KMCP As String
        Private _KyHieu As String
        Private _DienGiaiCongThuc As String
        Private _ThanhTien As String
        Private _CongThucTinh As String
        Private _Height As Int32
        ''' <summary>
        ''' Clear sets this to -1, so a row built without a DataRow or string has -1 here.
        ''' </summary>
        Private _RowIndex As Int32
        Private _MoreInfo As String

#End Region
#Region "Functions"
        Private Sub Clear()
            _State = ""
            _STT = ""
            _KMCP = ""
            _KyHieu = ""
            _DienGiaiCongThuc = ""
            _ThanhTien = ""
            _CongThucTinh = ""
            _Height = 0
            _RowIndex = -1
            _MoreInfo = ""
        End Sub
        Public Sub New()
            Clear()
        End Sub
        Public Sub New(ByVal iState As String, ByVal iSTT As String, ByVal iKMCP As String, ByVal iKyHieu As String, ByVal iDienGiaiCongThuc As String, ByVal iThanhTien As String, ByVal iCongThucTinh As String)
            Clear()
            _State = iState
            _STT = iSTT
            _KMCP = iKMCP
            _KyHieu = iKyHieu
            _DienGiaiCongThuc = iDienGiaiCongThuc
            _ThanhTien = iThanhTien
            _CongThucTinh = iCongThucTinh
        End Sub
        ''' <summary>
        ''' Reads the row by column name; the "CongThuc" column goes into CongThucTinh. Every listed
        ''' column must exist, and a missing column throws out of the constructor.
        ''' </summary>
        Public Sub New(ByVal DR As DataRow)
            Clear()
            If DR Is Nothing Then Return
            With DR
                _State = .Item("State")
                _STT = .Item("STT")
                _KMCP = .Item("KMCP")
                _KyHieu = .Item("KyHieu")
                _DienGiaiCongThuc = .Item("DienGiaiCongThuc")
                _ThanhTien = .Item("ThanhTien")
                _CongThucTinh = .Item("CongThuc")
                _Height = .Item("Height")
                _RowIndex = .Item("RowIndex")
                _MoreInfo = .Item("MoreInfo")
            End With
        End Sub
        Public Property State() As String
            Get
                Return _State
            End Get
            Set(ByVal value As String)
                _State = value
            End Set
        End Property
        Public Property STT() As String
            Get
                Return _STT
            End Get
            Set(ByVal value As String)
                _STT = value
            End Set
        End Property
        Public Property KMCP() As String
            Get
                Return _KMCP
            End Get
            Set(ByVal value As String)
                _KMCP = value
            End Set
        End Property
        Public Property KyHieu() As String
            Get
                Return _KyHieu
            End Get
            Set(ByVal value As String)
                _KyHieu = value
            End Set
        End Property
        Public Property DienGiaiCongThuc() As String
            Get
                Return _DienGiaiCongThuc
            End Get
            Set(ByVal value As String)
                _DienGiaiCongThuc = value
            End Set
        End Property
        Public Property ThanhTien() As String
            Get
                Return _ThanhTien
            End Get
            Set(ByVal value As String)
                _ThanhTien = value
            End Set
        End Property
        Public Property CongThucTinh() As String
            Get
                Return _CongThucTinh
            End Get
            Set(ByVal value As String)
                _CongThucTinh = value
            End Set
        End Property
        Public Property Height() As Int32
            Get
                Return _Height
            End Get
            Set(ByVal value As Int32)
                _Height = value
            End Set
        End Property
        Public Property RowIndex() As Int32
            Get
                Return _RowIndex
            End Get
            Set(ByVal value As Int32)
                _RowIndex = value
            End Set
        End Property
        Public Property MoreInfo() As String
            Get
                Return _MoreInfo
            End Get
            Set(ByVal value As String)
                _MoreInfo = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the values in the same order as ToStrX, so an array and a string map to the same
        ''' positions.
        ''' </summary>
        Public Function ToArr() As Object()
            Return New Object() {_State, _STT, _KMCP, _KyHieu, _DienGiaiCongThuc, _ThanhTien, _CongThucTinh, _Height, _RowIndex, _MoreInfo}
        End Function
        Public Function ToStrX() As String
            Return _State & "Ç" & _STT & "Ç" & _KMCP & "Ç" & _KyHieu & "Ç" & _DienGiaiCongThuc & "Ç" & _ThanhTien & "Ç" & _CongThucTinh & "Ç" & _Height & "Ç" & _RowIndex & "Ç" & _MoreInfo
        End Function
        ''' <summary>
        ''' Needs exactly ten "Ç" fields, because the count check below rejects any other number.
        ''' Height and RowIndex are converted implicitly; a non-numeric value throws here, and
        ''' LinesFromStr then catches it and returns False.
        ''' </summary>
        Public Function FromStr(ByVal Str As String) As Boolean
            Clear()
            If Str = "" Then Return False
            Dim ss() As String = Split(Str, "Ç")
            If ss.Length <> 10 Then Return False
            _State = ss(0)
            _STT = ss(1)
            _KMCP = ss(2)
            _KyHieu = ss(3)
            _DienGiaiCongThuc = ss(4)
            _ThanhTien = ss(5)
            _CongThucTinh = ss(6)
            _Height = ss(7)
            _RowIndex = ss(8)
            _MoreInfo = ss(9)
            Return True
        End Function
        ''' <summary>
        ''' Every field is a string or an integer, so the shallow copy can be changed without
        ''' affecting the original row.
        ''' </summary>
        Public Function Clone() As cMauTHKPHMLine
            Return MemberwiseClone()
        End Function
#End Region
    End Class
#End Region
End Namespace
