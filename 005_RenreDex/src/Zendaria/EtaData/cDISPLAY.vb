' Keeps cDonGia objects keyed by TenDG in one Hashtable, with one of them marked active, and
' answers lookups that search either the active entry or all entries. Load fills the table from a
' chosen .dge file and its sibling files in the same folder. It then rebuilds the merged, sorted
' DGArr and VTArr arrays that FilterVT searches. Lookups that walk all entries follow Hashtable
' enumeration order, which is not insertion order, so when several entries hold the same code,
' load order does not decide which one is returned. cInfoLine is a separate ten-field record that
' converts to and from a separator-joined string and to a grid row.
Namespace Zendaria.EtaData
Friend Class cDonGiaCollection
    'Bộ đơn giá tỉnh gồm nhiều file: XD_DG_xxxx, LD_DG_xxxx, KS_DG_xxxx, SC_DG_xxxx
    'Mỗi cDonGia là một file
    'cDonGiaColl là tập hợp của các cDonGia trong một tỉnh
    Private _DonGia As New Hashtable 'Hashtable of cDonGia
    Private _TenTinh As String
    ''' <summary>
    ''' Key of the entry used when a caller passes an empty name. Only Load sets it, and Load does
    ''' not clear it first, so a key from an earlier Load stays unless it is reassigned.
    ''' </summary>
    Private _ActiveDonGia As String
    Public ReadOnly Property Exists(ByVal TenDG As String) As Boolean
        Get
            ' The name is trimmed before the lookup, while the indexer and Add use keys exactly as
            ' given.
            Return _DonGia.ContainsKey(Trim(TenDG))
        End Get
    End Property
    Default Public ReadOnly Property DonGia(ByVal TenDG As String) As cDonGia
        Get
            ' An empty name selects the active entry. An unknown name, or an empty name with no
            ' active entry, yields Nothing rather than throwing.
            If TenDG = "" Then
                TenDG = _ActiveDonGia
            End If
            If TenDG = "" Then Return Nothing

            If _DonGia.ContainsKey(TenDG) = False Then
                Return Nothing
            End If
            Return _DonGia(TenDG)
        End Get
    End Property
    Public Property TenTinh() As String
        Get
            Return _TenTinh
        End Get
        Set(ByVal Value As String)
            _TenTinh = Value
        End Set
    End Property
    Public ReadOnly Property Count() As Integer
        Get
            Return _DonGia.Count
        End Get
    End Property
    Public ReadOnly Property DSDonGia() As String()
        Get
            ' Returns Nothing, not an empty array, when nothing is loaded, so callers check both
            ' cases. Key order follows the Hashtable, not the order of Add.
            If _DonGia.Count = 0 Then
                Return Nothing
            End If
            Dim ts(_DonGia.Count - 1) As String
            _DonGia.Keys.CopyTo(ts, 0)
            Return ts
        End Get
    End Property
    Public Function Add(ByVal DG As cDonGia) As Boolean
        ' Stores the entry under its TenDG, replacing any entry with the same key. A Nothing
        ' object or blank name returns Nothing, which a Boolean function turns into False. Adding
        ' does not refresh DGArr or VTArr, so DGs2DGArr and VTs2VTArr must run again before
        ' FilterVT sees the change.
        If DG Is Nothing Then
            Return Nothing
        End If
        If Trim(DG.TenDG) = "" Then Return Nothing

        If _DonGia.ContainsKey(DG.TenDG) = False Then
            _DonGia.Add(DG.TenDG, DG)
        Else
            _DonGia(DG.TenDG) = DG
        End If
        Return True
    End Function
    Public Function Load(ByVal DGEFile As String) As Boolean
        Try
            ' Starts from an empty table on every call, so entries from a previous Load are
            ' dropped even if this load fails.
            _DonGia = New Hashtable
            _TenTinh = ""

            Dim parts() As String
            Dim pref As String

            '1. Load from dge file name
            Dim dgs() As String
            Dim TryLoadDefault As Boolean = False
            If System.IO.File.Exists(DGEFile) = False Then Return False
            ' The check runs on the full path, so a folder name containing one of the four codes
            ' also enters this branch.
            If DGEFile.Contains("XD_DG") Or DGEFile.Contains("LD_DG") Or DGEFile.Contains("SC_DG") Or DGEFile.Contains("KS_DG") Then 'Cac don gia dac biet
                parts = DGEFile.Split("\")
                parts = parts(parts.Length - 1).Split("_")
                Dim tentinh0 As String = parts(0)
                ' Only names that split into exactly three parts on underscores take the sibling
                ' search; other names fall through to the single-file load below.
                If parts.Length = 3 Then
                    pref = parts(0) + "_" + parts(1)
                    ' Dropping the last two characters of the second part leaves the prefix shared
                    ' by all four groups. Example: ABC_XD_DG0102.dge splits into ABC, XD and
                    ' DG0102.dge, giving pref ABC_.
                    pref = pref.Substring(0, pref.Length - 2)
                    Dim version As String = ""
                    If parts.Length >= 3 Then
                        ' Version characters come after the first two characters of the third
                        ' part, whose length includes the .dge extension. DG0102.dge has 10
                        ' characters and gives 01, and DG12.dge has 8 and gives 1. Anything
                        ' shorter gives an empty version, so the pattern matches every version.
                        If parts(2).Length >= 10 Then
                            version = parts(2).Substring(2, 2)
                        ElseIf parts(2).Length >= 8 Then
                            version = parts(2).Substring(2, 1)
                        End If
                    End If

                    ' For this name the version is dropped, so every version of each group in the
                    ' folder matches.
                    If tentinh0.ToLower = "tuyenquang" Then
                        version = ""
                    End If

                    Dim dgefolder As String = FolderParent(DGEFile)
                    ' In the example the pattern is ABC_XD_DG01*.dge. If nothing matches, the
                    ' search widens to any XD_DG file in the folder, whatever its prefix.
                    dgs = System.IO.Directory.GetFiles(dgefolder, pref + "XD_DG" + version + "*.dge")
                    If dgs Is Nothing Then
                        dgs = System.IO.Directory.GetFiles(dgefolder, "*XD_DG*.dge")
                    ElseIf dgs.Length = 0 Then
                        dgs = System.IO.Directory.GetFiles(dgefolder, "*XD_DG*.dge")
                    End If
                    If dgs IsNot Nothing Then
                        If dgs.Length > 0 Then
                            Dim DGColl As New cDonGia
                            For i = 0 To dgs.Length - 1
                                ' The requested file is loaded if it is among the matches (full
                                ' path, case-insensitive, either slash); otherwise the last match is loaded
                                ' instead.
                                If dgs(i).Replace("/", "\").ToLower = DGEFile.Replace("/", "\").ToLower Then
                                    DGColl.Load(dgs(i))
                                    Exit For
                                End If
                            Next
                            If DGColl.Count = 0 Then DGColl.Load(dgs(dgs.Length - 1))
                            ' A group is added only if it loaded at least one entry. TenTinh is
                            ' overwritten by each group that loads, so the last successful group
                            ' of the four sets it.
                            If DGColl.Count > 0 Then
                                Add(DGColl)
                                TryLoadDefault = True
                                _TenTinh = DGColl.TenTinh
                                ' The active key is set only when the requested file is the last
                                ' match in the returned order. A requested file found earlier in
                                ' the list is loaded but not made active here.
                                If dgs(dgs.Length - 1).Replace("/", "\").ToLower = DGEFile.Replace("/", "\").ToLower Then
                                    _ActiveDonGia = DGColl.TenDG
                                End If
                            End If
                        End If
                    End If
                    
                    ' The LD, SC and KS groups repeat the XD steps with the same pref and version.
                    ' Each adds an entry keyed by that entry's TenDG, so if two groups yield the
                    ' same TenDG, only the later one remains.
                    dgs = System.IO.Directory.GetFiles(dgefolder, pref + "LD_DG" + version + "*.dge")
                    If dgs Is Nothing Then
                        dgs = System.IO.Directory.GetFiles(dgefolder, "*LD_DG*.dge")
                    ElseIf dgs.Length = 0 Then
                        dgs = System.IO.Directory.GetFiles(dgefolder, "*LD_DG*.dge")
                    End If
                    If dgs IsNot Nothing Then
                        If dgs.Length > 0 Then
                            Dim DGColl As New cDonGia
                            For i = 0 To dgs.Length - 1
                                If dgs(i).Replace("/", "\").ToLower = DGEFile.Replace("/", "\").ToLower Then
                                    DGColl.Load(dgs(i))
                                    Exit For
                                End If
                            Next
                            If DGColl.Count = 0 Then DGColl.Load(dgs(dgs.Length - 1))
                            If DGColl.Count > 0 Then
                                Add(DGColl)
                                TryLoadDefault = True
                                _TenTinh = DGColl.TenTinh
                                If dgs(dgs.Length - 1).Replace("/", "\").ToLower = DGEFile.Replace("/", "\").ToLower Then
                                    _ActiveDonGia = DGColl.TenDG
                                End If
                            End If
                        End If
                    End If

                    dgs = System.IO.Directory.GetFiles(dgefolder, pref + "SC_DG" + version + "*.dge")
                    If dgs Is Nothing Then
                        dgs = System.IO.Directory.GetFiles(dgefolder, "*SC_DG*.dge")
                    ElseIf dgs.Length = 0 Then
                        dgs = System.IO.Directory.GetFiles(dgefolder, "*SC_DG*.dge")
                    End If
                    If dgs IsNot Nothing Then
                        If dgs.Length > 0 Then
                            Dim DGColl As New cDonGia
                            For i = 0 To dgs.Length - 1
                                If dgs(i).Replace("/", "\").ToLower = DGEFile.Replace("/", "\").ToLower Then
                                    DGColl.Load(dgs(i))
                                    Exit For
                                End If
                            Next
                            If DGColl.Count = 0 Then DGColl.Load(dgs(dgs.Length - 1))
                            If DGColl.Count > 0 Then
                                Add(DGColl)
                                TryLoadDefault = True
                                _TenTinh = DGColl.TenTinh
                                If dgs(dgs.Length - 1).Replace("/", "\").ToLower = DGEFile.Replace("/", "\").ToLower Then
                                    _ActiveDonGia = DGColl.TenDG
                                End If
                            End If
                        End If
                    End If

                    dgs = System.IO.Directory.GetFiles(dgefolder, pref + "KS_DG" + version + "*.dge")
                    If dgs Is Nothing Then
                        dgs = System.IO.Directory.GetFiles(dgefolder, "*KS_DG*.dge")
                    ElseIf dgs.Length = 0 Then
                        dgs = System.IO.Directory.GetFiles(dgefolder, "*KS_DG*.dge")
                    End If
                    If dgs IsNot Nothing Then
                        If dgs.Length > 0 Then
                            Dim DGColl As New cDonGia
                            For i = 0 To dgs.Length - 1
                                If dgs(i).Replace("/", "\").ToLower = DGEFile.Replace("/", "\").ToLower Then
                                    DGColl.Load(dgs(i))
                                    Exit For
                                End If
                            Next
                            If DGColl.Count = 0 Then DGColl.Load(dgs(dgs.Length - 1))
                            If DGColl.Count > 0 Then
                                Add(DGColl)
                                TryLoadDefault = True
                                _TenTinh = DGColl.TenTinh
                                If dgs(dgs.Length - 1).Replace("/", "\").ToLower = DGEFile.Replace("/", "\").ToLower Then
                                    _ActiveDonGia = DGColl.TenDG
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            'Default
            If TryLoadDefault = False Then
                ' Reached for names outside the four-group pattern, or when no group loaded
                ' anything. The file is loaded alone, becomes active and supplies TenTinh.
                Dim dm As New cDonGia
                If dm.Load(DGEFile) Then
                    Add(dm)
                    TryLoadDefault = True
                    If _TenTinh="" Then _TenTinh = dm.TenTinh
                    _ActiveDonGia = dm.TenDG
                End If
            End If
            ' The merged arrays are rebuilt after every Load so that FilterVT searches the entries
            ' just loaded. Their results do not affect the return value.
            DGs2DGArr()
            VTs2VTArr()
            Return TryLoadDefault
        Catch ex As Exception
            ' Any failure, such as an unreadable folder, is reported and gives False. The table
            ' may then hold only the groups added before the failure.
            EEr.Report(ex, "cDonGiaCollection.Load", "")
            Return False
        End Try
    End Function

    Public Function GetDGs(ByVal MSCV As String) As String
        ' Returns the DGs value for MSCV from the first entry holding that code, in Hashtable
        ' order, or an empty string when no entry has it.
        Dim dgs() As String = DSDonGia
        If dgs Is Nothing Then Return ""
        If dgs.Length = 0 Then Return ""

        Dim dg As cDonGia = New cDonGia
        Dim i As Integer
        For i = 0 To dgs.Length - 1
            dg = Me.DonGia(dgs(i))
            If dg IsNot Nothing Then
                If dg.DGs IsNot Nothing Then
                    If dg.dgs.ContainsKey(MSCV) = True Then
                        Return CStr(dg.DGs(MSCV))
                    End If
                End If
            End If
        Next
        Return ""
    End Function
    Public Function GetVTs(ByVal MSVT As String, Optional ByRef TenDG As String="") As String
        ' Works like GetDGs but over vts. TenDG is set only on a hit, so on a miss the caller's
        ' value is left unchanged.
        Dim dgs() As String = DSDonGia
        If dgs Is Nothing Then Return ""
        If dgs.Length = 0 Then Return ""

        Dim dg As cDonGia = New cDonGia
        Dim i As Integer
        For i = 0 To dgs.Length - 1
            dg = Me.DonGia(dgs(i))
            If dg IsNot Nothing Then
                If dg.vts IsNot Nothing Then
                    If dg.vts.ContainsKey(MSVT) = True Then
                        TenDG = dg.TenDG
                        Return CStr(dg.vts(MSVT))
                    End If
                End If
            End If
        Next
        Return ""
    End Function
    Public Function SetVTs(ByVal MSVT As String, ByVal VTsValue As String) As Boolean
        ' Overwrites the value in the first entry holding MSVT and returns True, and Add stores
        ' the same object again under its own key. A code held by no entry gives False and changes
        ' nothing. VTArr is not rebuilt here.
        Dim dgs() As String = DSDonGia
        If dgs Is Nothing Then Return False
        If dgs.Length = 0 Then Return False

        Dim dg As cDonGia = New cDonGia
        Dim i As Integer
        For i = 0 To dgs.Length - 1
            dg = Me.DonGia(dgs(i))
            If dg IsNot Nothing Then
                If dg.vts IsNot Nothing Then
                    If dg.vts.ContainsKey(MSVT) = True Then
                        dg.vts(MSVT) = VTsValue
                        Me.Add(dg)
                        Return True
                    End If
                End If
            End If
        Next
        Return False
    End Function
    Public Property VTs() As Hashtable
        Get
            ' Reads the active entry's table. With no active entry a fresh empty Hashtable is
            ' returned, so changes made to it are not kept.
            Dim dg As cDonGia = Me.DonGia(Me._ActiveDonGia)
            If dg Is Nothing Then Return New Hashtable
            Return dg.VTs
        End Get
        Set(ByVal value As Hashtable)
            ' With no active entry the assignment is ignored.
            Dim dg As cDonGia = Me.DonGia(Me._ActiveDonGia)
            If dg IsNot Nothing Then
                dg.VTs = value
                Me.Add(dg)
            End If
        End Set
    End Property

    'ALL DM OF TINH (for fast accessing)
    Private _DGArr() As String
    Public Property DGArr() As String()
        Get
            ' Filled by DGs2DGArr from all entries and rebuilt on every Load.
            Return _DGArr
        End Get
        Set(ByVal value() As String)
            _DGArr = value
        End Set
    End Property

    'ALL VT OF TINH (for fast accessing)
    Private _VTArr() As String
    Public Property VTArr() As String()
        Get
            ' Filled by VTs2VTArr; FilterVT reads this array, not the entries themselves.
            Return _VTArr
        End Get
        Set(ByVal value() As String)
            _VTArr = value
        End Set
    End Property

    Public Function FilterVT(ByVal keyword As String, Optional ByVal LoaiHP As String = "") As String()
        Dim vts() As String
        ' The VB Filter function keeps elements that contain the given text anywhere, ignoring
        ' case. LoaiHP VL, NC or NL keeps rows holding that code between two sp_iDataRow
        ' separators. M removes rows holding any of the three codes, and any other value skips
        ' this step.
        vts = VTArr

        If LoaiHP = "VL" Then
            vts = Filter(vts, AppMain.sp_iDataRow & "VL" & AppMain.sp_iDataRow, True, CompareMethod.Text)
        ElseIf LoaiHP = "NC" Then
            vts = Filter(vts, AppMain.sp_iDataRow & "NC" & AppMain.sp_iDataRow, True, CompareMethod.Text)
        ElseIf LoaiHP = "NL" Then
            vts = Filter(vts, AppMain.sp_iDataRow & "NL" & AppMain.sp_iDataRow, True, CompareMethod.Text)
        ElseIf LoaiHP = "M" Then
            vts = Filter(vts, AppMain.sp_iDataRow & "VL" & AppMain.sp_iDataRow, False, CompareMethod.Text)
            vts = Filter(vts, AppMain.sp_iDataRow & "NC" & AppMain.sp_iDataRow, False, CompareMethod.Text)
            vts = Filter(vts, AppMain.sp_iDataRow & "NL" & AppMain.sp_iDataRow, False, CompareMethod.Text)
        End If

        If keyword = "" Then Return vts
        ' Comma-separated keywords are applied in turn, so a row must contain every one. Example:
        ' "abc, ,def" filters by abc, skips the middle item because it is blank after trimming,
        ' then filters by def.
        Dim keys() As String = Split(keyword, ",")
        Dim i As Integer
        For i = 0 To keys.Length - 1
            If Trim(keys(i)) = "" Then GoTo nextkey
            vts = Filter(vts, Trim(keys(i)), True, CompareMethod.Text)
nextkey:
        Next
        Return vts
    End Function
    Friend Function DGs2DGArr() As Boolean
        Try
            ' Concatenates every entry's DGArr and sorts the result. When only one entry
            ' contributes, _DGArr is that entry's own array object, so the sort reorders the
            ' entry's array too. With more entries, ReDim Preserve allocates a new array and
            ' copies into it before each append.
            _DGArr = Nothing

            Dim dgs() As String = DSDonGia
            If dgs Is Nothing = False Then
                Dim dg As cDonGia
                For i As Integer = 0 To dgs.Length - 1
                    dg = Me.DonGia(dgs(i))
                    If dg IsNot Nothing Then
                        Dim ds() As String = dg.DGArr
                        If ds Is Nothing = False Then
                            If _DGArr Is Nothing Then
                                _DGArr = ds
                            Else
                                Dim oldLen As Integer = _DGArr.Length
                                ' Example: 5 existing items and 3 new ones give upper bound 7, and
                                ' the new items are copied in starting at index 5.
                                ReDim Preserve _DGArr(oldLen + ds.Length - 1)
                                ds.CopyTo(_DGArr, oldLen)
                            End If
                        End If
                    End If
                Next
                dg = Nothing
            End If
            Array.Sort(_DGArr)

            dgs = Nothing

            Return True
        Catch ex As Exception
            EEr.Report(ex, "cTDVT.VTs2VTArr", "")
            Return False
        End Try
    End Function
    Friend Function VTs2VTArr() As Boolean
        Try
            ' Same merge and sort as DGs2DGArr, applied to each entry's VTArr.
            _VTArr = Nothing

            Dim dgs() As String = DSDonGia
            If dgs Is Nothing = False Then
                Dim dg As cDonGia
                For i As Integer = 0 To dgs.Length - 1
                    dg = Me.DonGia(dgs(i))
                    If dg IsNot Nothing Then
                        Dim ds() As String = dg.VTArr
                        If ds Is Nothing = False Then
                            If _VTArr Is Nothing Then
                                _VTArr = ds
                            Else
                                Dim oldLen As Integer = _VTArr.Length
                                ReDim Preserve _VTArr(oldLen + ds.Length - 1)
                                ds.CopyTo(_VTArr, oldLen)
                            End If
                        End If
                    End If
                Next
                dg = Nothing
            End If
            Array.Sort(_VTArr)

            dgs = Nothing

            Return True
        Catch ex As Exception
            EEr.Report(ex, "cDonGiaColl.VTs2VTArr", "")
            Return False
        End Try
    End Function

    Public Function LayGiaGoc(ByVal MSVT As String, Optional ByVal DefaultValue As Double = 0.0) As Double
        ' Looks up MSVT only in the active entry, parses the stored string with cVatTu and
        ' converts its GiaGoc to Double.
        If MSVT = "" Then Return DefaultValue
        If Me.VTs Is Nothing Then Return DefaultValue
        If Me.VTs.ContainsKey(MSVT) = False Then Return DefaultValue
        Dim vt As cVatTu = New cVatTu(Me.VTs(MSVT))
        Return Converts.ToDbl(vt.GiaGoc, 0.0)
    End Function

    'Tim don gia (nho nhat) cung cap he so
    Public Function FindDonGiaContants(ByVal MSDM As String) As String
        Try
            ' Returns the key of the first entry, in Hashtable order, whose dms holds MSDM. If no
            ' entry holds it, or an error is reported, the result is an empty string.
            Dim dgs() As String = DSDonGia
            If dgs Is Nothing Then Return ""
            If dgs.Length = 0 Then Return ""

            Dim dg As cDonGia = New cDonGia
            Dim i As Integer
            For i = 0 To dgs.Length - 1
                dg = Me.DonGia(dgs(i))
                If dg IsNot Nothing Then
                    If dg.DGs IsNot Nothing Then
                        If dg.dms.ContainsKey(MSDM) = True Then
                            Return dgs(i)
                        End If
                    End If
                End If
            Next
            Return ""
        Catch ex As Exception
            EEr.Report(ex, "cDonGiaColl.FindDonGiaContants", "")
            Return ""
        End Try
    End Function
    Public Function GetVT(ByVal MSVT As String, ByVal KL As Double, Optional ByVal TenDG As String = "") As cHP
        Try
            ' Resolves MSVT to a cHP for quantity KL. If the named or active entry is missing, the
            ' member access below throws, and the catch reports the error and returns Nothing.
            If MSVT = "" Then Return Nothing

            Dim VTDetail As String
            If TenDG = "" Then
                VTDetail = Converts.ToStr(Me.DonGia("").vts.Item(MSVT), "")
            Else
                VTDetail = Converts.ToStr(Me.DonGia(TenDG).vts.Item(MSVT), "")
            End If

            ' Falls back to AppMain.TDVT.VTs when the entry has no value for this code.
            If VTDetail = "" Then VTDetail = CStr(AppMain.TDVT.VTs.Item(MSVT))

            ' A code found nowhere, or one whose parsed MSVT is empty, gives Nothing.
            If VTDetail = "" = False Then
                Dim vt As New cVatTu(VTDetail)
                If vt.MSVT = "" = False Then
                    Return vt.ToHP(KL)
                End If
            End If

            Return Nothing
        Catch ex As Exception
            EEr.Report(ex, "cDonGiaColl.GetVT", "")
            Return Nothing
        End Try
    End Function
    Public Function GetVTThanhPhan(ByVal MSDM As String, Optional ByVal TenDG As String = "") As cHP()
        Try
            ' Returns one cHP per row of the element's detail, in row order. A row whose code
            ' GetVT cannot resolve leaves a Nothing slot, so callers must skip null entries.
            Dim DMDetail As String = ""

            If TenDG = "" Then
                ' With no name given, the first entry holding MSDM is used. If no entry holds it,
                ' TenDG stays empty and GetVT reads the active entry.
                TenDG = FindDonGiaContants(MSDM)
            End If
            If TenDG <> "" Then
                DMDetail = Converts.ToStr(Me.DonGia(TenDG).dms.Item(MSDM), "")
            End If
            If DMDetail = "" Then
                ' Falls back to AppMain.TDVT.DMs when no entry supplies the detail.
                DMDetail = Converts.ToStr(AppMain.TDVT.DMs.Item(MSDM), "")
            End If
            If DMDetail = "" Then Return Nothing

            Dim ds() As String = Split(DMDetail, AppMain.sp_iDataRow)
            Dim TPs() As String
            For i As Integer = 0 To ds.Length - 1
                TPs = Split(ds(i), ";")
                If TPs(1) = "" Then Exit For
            Next

            ' Each row is split on semicolons: field 1 is the item code and field 2 its quantity,
            ' parsed with 0 as the default. Example: row x;V01;2.5 calls GetVT("V01", 2.5, TenDG).
            ' A row with fewer than three fields throws, and the catch returns Nothing for the
            ' whole call.
            ds = Split(DMDetail, AppMain.sp_iDataRow)
            DMDetail = ""
            Dim hps(ds.Length - 1) As cHP, hp As cHP
            Dim TPstr As String = ""
            For i As Integer = 0 To ds.Length - 1
                TPs = Split(ds(i), ";")
                hps(i) = GetVT(TPs(1), Converts.ToDbl(TPs(2), 0), TenDG)

                If hps(i) IsNot Nothing Then
                    hp = hps(i)
                    ' KL and GiaGoc are rounded to six decimals on the returned object itself, so
                    ' callers receive the rounded values.
                    hp.KL = Math.Round(hp.KL, 6)
                    hp.GiaGoc = Math.Round(hp.GiaGoc, 6)
                    TPstr += AppMain.sp_iDataRow + hp.State + ";" + hp.MSVT + ";" + CStr(hp.KL) + ";" + hp.LVL + ";" + hp.LoaiHP + ";" + hp.LastTime + ";" + hp.MoreInfo
                    hp = Nothing
                End If
            Next
            Return hps
        Catch ex As Exception
            EEr.Report(ex, "cTDVT.GetChiVTThanhPhan", "")
            Return Nothing
        End Try
    End Function
End Class
''' <summary>
''' A ten-field text record. The string constructor and ToStrX use the same field order, so a record
''' survives a round trip as long as no field contains sp_iDataRow.
''' </summary>
Friend Class cInfoLine
    Public Property Nhom As String
    Public Property STT As String
    Public Property State As String
    Public Property InfoID As String
    Public Property InfoText As String
    Public Property InfoValue As String
    Public Property InfoValueType As String
    Public Property GhiChu As String
    Public Property LastTime As String
    Public Property MoreInfo As String
    Private Sub Clear()
        Nhom = ""
        STT = ""
        State = ""
        InfoID = ""
        InfoText = ""
        InfoValue = ""
        InfoValueType = ""
        GhiChu = ""
        LastTime = ""
        MoreInfo = ""
    End Sub
    Public Sub New(Optional ByVal Str As String = "")
        Clear()
        If Str = "" Then Exit Sub
        ' A string that does not split into exactly ten fields leaves every property empty rather
        ' than partly filled.
        Dim ds() As String = Split(Str, AppMain.sp_iDataRow)
        If ds.Length = 10 Then
            Nhom = ds(0)
            STT = ds(1)
            State = ds(2)
            InfoID = ds(3)
            InfoText = ds(4)
            InfoValue = ds(5)
            InfoValueType = ds(6)
            GhiChu = ds(7)
            LastTime = ds(8)
            MoreInfo = ds(9)
        End If
    End Sub
    Public Sub New(ByVal iNhom As String, ByVal iSTT As String, ByVal iState As String, ByVal iInfoID As String, ByVal iInfoText As String, ByVal iInfoValue As String, ByVal iInfoValueType As String, ByVal iGhiChu As String, ByVal iLastTime As String, ByVal iMoreInfo As String)
        ' All ten fields are assigned directly without Clear, so a Nothing argument stays Nothing
        ' instead of becoming an empty string.
        Nhom = iNhom
        STT = iSTT
        State = iState
        InfoID = iInfoID
        InfoText = iInfoText
        InfoValue = iInfoValue
        InfoValueType = iInfoValueType
        GhiChu = iGhiChu
        LastTime = iLastTime
        MoreInfo = iMoreInfo
    End Sub
    Public Function ToStrX() As String
        Return Nhom + AppMain.sp_iDataRow + STT + AppMain.sp_iDataRow + State + AppMain.sp_iDataRow + InfoID + AppMain.sp_iDataRow + InfoText + AppMain.sp_iDataRow + InfoValue + AppMain.sp_iDataRow + InfoValueType + AppMain.sp_iDataRow + GhiChu + AppMain.sp_iDataRow + LastTime + AppMain.sp_iDataRow + MoreInfo
    End Function
    Public Function ToArr(Optional ByVal iRowIndex As Integer = 0) As Object()
        Dim ts() As Object
        ' Builds an eight-slot grid row. Nhom, STT and InfoValueType are left out, and the
        ' caller's row index goes in slot 5, between GhiChu and LastTime.
        ReDim ts(7)
        ts(0) = State
        ts(1) = InfoID
        ts(2) = InfoText
        ts(3) = InfoValue
        ts(4) = GhiChu
        ts(5) = iRowIndex
        ts(6) = LastTime
        ts(7) = MoreInfo
        Return ts
    End Function
End Class

End Namespace
