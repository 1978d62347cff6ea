' Shows a note when a cost-estimate row's work code has a revised norm, and rewrites the row to
' use that norm. A compressed, lazily loaded table maps work codes to a revised name and decision
' number, and an optional text file adds a note for each code. DMThayDoi and GetDMNote both load
' the table on first use, translate old "BA." codes through ThayDoiMSDM, and compare the row's
' material list with the revised one through SoSanhDM. GetDMNote writes a styled prompt into the
' given RichTextBox. CapNhatDM then rebuilds the row's materials from a price set, keeping the
' row's mortar codes and material prices.
Namespace NoteDM
Module mDMSuaDoiNote

#Region " ------------------------ File DMSuaDois ----------------------------- "
    'key: MS
    'value:    Tendm=MSDm
    'mat1201;Bê tông dầm giằng, xà dầm, giằng nhà=DM0001

    Private DMSuaDois As New Hashtable
    ''' <summary>
    ''' Note text for each work code, filled by DMSuaDoisINF_Load. GetDMNote reads it only if it
    ''' already holds entries, because nothing in this module loads it.
    ''' </summary>
    Private DMSuaDoisINF As New Hashtable
    ''' <summary>
    ''' Rebuilds DMSuaDois from the compressed data file. Each line holds three fields split by
    ''' sp_oDataRow: code, norm name and norm number. The key is the trimmed, upper-cased code, and
    ''' the value rejoins the name and number. Returns False if the file is missing or cannot be
    ''' decompressed.
    ''' </summary>
    Private Function DMSuaDois_Load() As Boolean
        Try
            '1. Create new Hashtable
            DMSuaDois = New Hashtable
            '2. check File DMSuaDois exist
            If Not System.IO.File.Exists(PathRoot() & "Data\DMSuaDois.edb") Then
                Return False
            End If
            '3. InputFile DMSuaDois
            Dim DMSuaDoisB() As Byte = System.IO.File.ReadAllBytes(PathRoot() & "Data\DMSuaDois.edb")
            ' If decompression returns Nothing, the file is read again and decompressed with a
            ' second key variant. The load fails only when both attempts give Nothing.
            DMSuaDoisB = Global.Zendaria.Zendaria.Compression.CompressFuns.DecompressByte(DMSuaDoisB, "ajsdh76t7agshd")
            If DMSuaDoisB Is Nothing Then
                DMSuaDoisB = System.IO.File.ReadAllBytes(PathRoot() & "Data\DMSuaDois.edb")
                DMSuaDoisB = Global.Zendaria.Zendaria.Compression.CompressFuns.DecompressByte(DMSuaDoisB, "ajsdh76t7agshd""")
            End If
            If DMSuaDoisB Is Nothing Then Return False 'Error
            Dim DMSuaDoisTs() As String = Split(System.Text.Encoding.UTF8.GetString(DMSuaDoisB), vbCrLf)
            Dim DMSuaDoiVs() As String = Nothing
            '4. Save Data
            Dim DMSuaDoi, MS As String
            For i As Integer = 0 To DMSuaDoisTs.Length - 1
                ' Lines that do not split into exactly three fields, such as a trailing empty
                ' line, are skipped.
                DMSuaDoiVs = Split(DMSuaDoisTs(i), sp_oDataRow)
                If DMSuaDoiVs.Length <> 3 Then Continue For
                DMSuaDoi = DMSuaDoiVs(1) & sp_oDataRow & DMSuaDoiVs(2)
                MS = DMSuaDoiVs(0).Trim.ToUpper
                ' "AE." codes tied to norm number DM1172 are blanked so that the check below
                ' leaves them out of the table.
                If MS.StartsWith("AE.") Then
                    If DMSuaDoiVs(2) = "DM1172" Then MS = ""
                End If
                If MS <> "" Then
                    ' When a code appears twice, the first line wins.
                    If DMSuaDois.ContainsKey(MS) = False Then
                        DMSuaDois.Add(MS, DMSuaDoi)
                    End If
                End If
            Next
            '5. Free
            Erase DMSuaDoisB
            Erase DMSuaDoisTs
            Erase DMSuaDoiVs
            ' On an exception the error is reported and the function returns the Boolean default,
            ' False.
            Return True
        Catch ex As Exception : mEEr.Report(ex, "DMSuaDois_Load", "", Nothing)
        End Try
    End Function
    ''' <summary>
    ''' Writes the table back in the layout the load expects: keys sorted, one "key, separator,
    ''' value" line each, joined by CRLF, then compressed with the primary key.
    ''' </summary>
    Private Function DMSuaDois_Save() As Boolean
        Try
            '1. Check
            If DMSuaDois Is Nothing Then Return False
            ' An empty table returns False before writing, so the data file is never overwritten
            ' with nothing.
            If DMSuaDois.Count = 0 Then Return False

            Dim Keys(DMSuaDois.Count - 1) As String
            DMSuaDois.Keys.CopyTo(Keys, 0)
            Array.Sort(Keys)

            ' The first line is written before the loop so that CRLF only appears between lines,
            ' with no trailing empty line.
            Dim Data As String = Keys(0) & sp_oDataRow & DMSuaDois(Keys(0))
            For i As Integer = 1 To Keys.Length - 1
                Data &= vbCrLf & Keys(i) & sp_oDataRow & DMSuaDois(Keys(i))
            Next
            '4. Bin
            Dim DMSuaDoisB() As Byte = System.Text.Encoding.UTF8.GetBytes(Data)
            DMSuaDoisB = Global.Zendaria.Zendaria.Compression.CompressFuns.CompressByte(DMSuaDoisB, "ajsdh76t7agshd")
            '5. Save
            System.IO.File.WriteAllBytes(PathRoot() & "Data\DMSuaDois.edb", DMSuaDoisB)
            '6. Free
            Erase DMSuaDoisB
            Return True
        Catch ex As Exception : mEEr.Report(ex, "DMSuaDois_Save", "", Nothing) : Return False
        End Try
    End Function
    ''' <summary>
    ''' Parses the note file into DMSuaDoisINF. A line starting with "#" opens a new key, and the
    ''' lines that follow are joined with CRLF as its value. For example, "#BA.11101", "a", "b"
    ''' gives the key BA.11101 the value "a" CRLF "b".
    ''' </summary>
    Friend Function DMSuaDoisINF_Load() As Boolean
        Try
            DMSuaDoisINF = New Hashtable
            If Not System.IO.File.Exists(PathData() & "DMSuaDois.inf") Then Return False
            'Read the file
            Dim Ts() As String = System.IO.File.ReadAllLines(PathData() & "DMSuaDois.inf", System.Text.Encoding.UTF8)
            Dim Key As String = ""
            Dim V As String = ""
            'Parsing
            For i As Integer = 0 To Ts.Length - 1
                If Ts(i).Trim.StartsWith("#") Then
                    'this is a key
                    Dim K2 As String = Ts(i).Trim.Substring(1)
                    ' The finished pair is stored only when both key and value are non-empty and
                    ' the key is new. Text before the first "#" line is therefore dropped, because
                    ' its key is still empty.
                    If Key <> "" Then If V <> "" Then If DMSuaDoisINF.ContainsKey(Key) = False Then DMSuaDoisINF.Add(Key, V) 'add previous pair
                    Key = K2
                    V = ""
                Else
                    If V = "" Then
                        V = Ts(i)
                    Else
                        V &= vbCrLf & Ts(i)
                    End If
                End If
            Next
            'Add pair in the end of file
            If Key <> "" Then If V <> "" Then If DMSuaDoisINF.ContainsKey(Key) = False Then DMSuaDoisINF.Add(Key, V) 'add previous pair
            Return True
        Catch ex As Exception : mEEr.Report(ex, "DMSuaDoisINF_Load", "", Nothing) : Return False
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Public entry point that only forwards to _DMThayDoi.
    ''' </summary>
    Friend Function DMThayDoi(ByVal DR As DataRow) As Boolean
        Return _DMThayDoi(DR)
    End Function
    ''' <summary>
    ''' Returns True when the row's code has a revised norm whose material quantities differ from
    ''' those in the row. It uses the same lookup as GetDMNote but builds no message.
    ''' </summary>
    Private Function _DMThayDoi(ByVal DR As DataRow) As Boolean
        Try
            ' Rows with marker codes ("#", "@", "TT", or codes starting with "*" or "Ñ") never
            ' have revised norms.
            If DR Is Nothing Then Return False
            Dim MS As String = Converts.ToStr(DR("MSCV"), "").Trim
            If MS = "" Then Return False
            If MS = "#" Then Return False
            If MS = "@" Then Return False
            If MS.StartsWith("*") Then Return False
            If MS.StartsWith("Ñ") Then Return False
            If MS = "TT" Then Return False
            ' Lazy load: while the table is empty, for example because the file is missing, every
            ' call tries to load it again.
            If DMSuaDois Is Nothing Then
                DMSuaDois_Load()
            Else
                If DMSuaDois.Count = 0 Then DMSuaDois_Load()
            End If
            If DMSuaDois.Count = 0 Then Return False
            'Find MS for check
            Dim NewMS As String = ThayDoiMSDM(MS)
            If DMSuaDois.ContainsKey(NewMS) = False Then Return False
            'Nếu đã tồn tại MSDM
            Dim DM() As String = Split(DMSuaDois(NewMS), sp_oDataRow)
            ' A stored value must split into exactly two parts: the revised norm name and the norm
            ' number.
            If DM.Length <> 2 Then Return False
            Dim DMnew As String = DM(0)
            Dim SoHieu As String = DM(1).Replace("DM", "")
            'DMnew=Tendm=MSDm
            Return SoSanhDM(DMnew, GetDMStrFromTLDataRow(DR)) <> ""
        Catch ex As Exception : mEEr.Report(ex, "_DMThayDoi", "", Nothing) : Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the revised norm's quantities differ from the row's. In that case it
    ''' writes a styled message into rtxt, stores the norm number and new code in rtxt.Tag, and sets
    ''' the link text. In every other case the controls are left untouched.
    ''' </summary>
    Friend Function GetDMNote(ByVal DR As DataRow, _
                              ByRef rtxt As RichTextBox, _
                              ByRef lk As LinkLabel) As Boolean
        ' Progress marker updated at each step and included in the error report, so a logged
        ' failure shows how far the method got.
        Dim st As String = "000000" 'For try/catch
        Try
            'Exit
            If DR Is Nothing Then Return False
            Dim MS As String = Converts.ToStr(DR("MSCV"), "")
            If MS <> "" Then MS = MS.Trim
            If MS = "" Then Return False
            If MS = "#" Then Return False
            If MS = "@" Then Return False
            If MS = "TT" Then Return False
            If MS.StartsWith("*") Then Return False
            If MS.StartsWith("Ñ") Then Return False
            'Init
            st = "11111"
            ' Same lazy load as _DMThayDoi.
            If DMSuaDois Is Nothing Then
                DMSuaDois_Load()
            Else
                If DMSuaDois.Count = 0 Then DMSuaDois_Load()
            End If
            If DMSuaDois Is Nothing Then Return False 'Error
            If DMSuaDois.Count = 0 Then Return False 'DM chưa đổi

            st = "222222"
            'Find MS for check
            Dim NewMS As String = ThayDoiMSDM(MS)
            ' ThayDoiMSDM returns its input for unknown codes, so this is empty only when MS is
            ' empty, which was already excluded.
            If NewMS = "" Then Return False
            '-------------------------------------------------------------------------------
            st = "33333"
            ' Removing AK.32130 from the shared table means it never produces a note. The removal
            ' lasts for later calls, since the table is reloaded only when it becomes empty.
            If DMSuaDois.ContainsKey("AK.32130") Then DMSuaDois.Remove("AK.32130")
            '--------------------------------------------------------------------------------
            st = "444444"
            'Nếu đã tồn tại MSDM
            If DMSuaDois.ContainsKey(NewMS) = False Then Return False
            st = "55555"
            Dim oDM As Object = DMSuaDois(NewMS)
            If oDM = "" Then Return False
            st = "6666"
            Dim DM() As String = Split(CStr(oDM), sp_oDataRow)
            st = "77777"
            ' Same two-part layout rule as in _DMThayDoi, and the norm number must also be
            ' non-empty.
            If DM.Length <> 2 Then Return False
            If DM(1) = "" Then Return False
            Dim DMnew As String = DM(0)
            ' The "DM" prefix is stripped, so "DM1172" becomes "1172", the value used for the
            ' suffix choice, the link text and the Tag.
            Dim SoHieu As String = DM(1).Replace("DM", "")
            Dim ts As String = SoHieu
            st = "88888"
            ' Known norm numbers are replaced by a full decision description. Any other number
            ' stays as the bare number in the message.
            Select Case SoHieu
                Case "1091" : ts = " số 1091/QĐ-BXD ngày 26/12/2011 của Bộ Xây dựng."
                Case "1172" : ts = " số 1172/QĐ-BXD ngày 26/12/2012 của Bộ Xây dựng."
                Case "1173" : ts = " số 1173/QĐ-BXD ngày 26/12/2012 của Bộ Xây dựng."
                Case "587" : ts = " số 587/QĐ-BXD ngày 29/05/2014 của Bộ xây dựng."
                Case "588" : ts = " số 588/QĐ-BXD ngày 29/05/2014 của Bộ xây dựng."
            End Select
            '-------------------------------------------------------------------------------
            st = "999999"
            Dim DMSS As String = SoSanhDM(DMnew, GetDMStrFromTLDataRow(DR))
            '-------------------------------------------------------------------------------
            st = "aaaaa"
            ' An empty result from SoSanhDM means the quantities match, so no message is shown and
            ' the method returns False.
            If DMSS <> "" Then
                Dim ts1 As String = "Định mức đã sửa đổi: "
                Dim ts2 As String
                ' The wording depends on whether ThayDoiMSDM renamed the code or the code itself
                ' was revised.
                If NewMS <> MS Then
                    ts2 = "  Mã hiệu định mức '" & MS & "' đã được thay thế bằng mã hiệu '" & NewMS & "' theo Định mức " & _
                        ts.Replace("DM", "")
                Else
                    ts2 = "  Mã hiệu định mức '" & MS & "' đã được sửa đổi trong Định mức " & _
                        ts.Replace("DM", "")
                End If
                st = "bbbb"
                Dim ts00 As String = ""
                ' The extra note is looked up by the row's original code, not the translated one.
                If DMSuaDoisINF IsNot Nothing Then If DMSuaDoisINF.ContainsKey(MS) Then ts00 = DMSuaDoisINF(MS)
                st = "cccc"
                Dim ts3 As String = "Bạn có muốn áp dụng định mức mới hay không?"
                Dim ts0 As String = ts1 & vbCrLf
                ts0 &= ts2 & vbCrLf
                If ts00 <> "" Then ts0 &= vbCrLf & ts00 & vbCrLf
                ts0 &= vbCrLf & ts3
                rtxt.Text = ts0
                st = "ddddd"
                'Style
                Dim ivs As Integer = 0
                ' Each styling step has its own Try, so a failed selection or font leaves the text
                ' in place and moves on to the next part.
                Try
                    rtxt.Select(ivs, ts1.Length)
                    rtxt.SelectionFont = New System.Drawing.Font(rtxt.SelectionFont.FontFamily, 10, FontStyle.Bold)
                    rtxt.SelectionColor = Color.Red
                    ivs += ts1.Length + vbCrLf.Length - 1
                Catch ex As Exception
                End Try
                st = "eeeee"
                Try
                    rtxt.Select(ivs, ts2.Length)
                    rtxt.SelectionFont = New System.Drawing.Font(rtxt.SelectionFont.FontFamily, 9, FontStyle.Regular)
                    rtxt.SelectionColor = Color.Black
                    ivs += ts2.Length + vbCrLf.Length - 1
                Catch ex As Exception
                End Try
                st = "fffff"
                If ts00 <> "" Then
                    ' Skips the blank line that comes before the extra note.
                    ivs += vbCrLf.Length - 1
                    Try
                        rtxt.Select(ivs, ts00.Length)
                        rtxt.SelectionFont = New System.Drawing.Font(rtxt.SelectionFont.FontFamily, 9, FontStyle.Regular)
                        rtxt.SelectionColor = Color.Brown
                        ivs += ts00.Length + vbCrLf.Length - 1
                    Catch ex As Exception
                    End Try
                End If
                st = "gggg"
                Try
                    ' ivs is not advanced for the line break before ts3, so the selection starts
                    ' on that newline. The extra character in the length keeps ts3 fully covered.
                    rtxt.Select(ivs, ts3.Length + 1)
                    rtxt.SelectionFont = New System.Drawing.Font(rtxt.SelectionFont.FontFamily, 9, FontStyle.Bold)
                    rtxt.SelectionColor = Color.Blue
                Catch ex As Exception
                End Try
                ivs += ts3.Length
                'Return
                st = "hhhhh"
                ' Norm number and new code joined by sp_iDataRow, for the caller to read back from
                ' the Tag.
                rtxt.Tag = SoHieu & sp_iDataRow & NewMS
                lk.Text = "Tải định mức " & SoHieu
                st = "iiiiii"
                Return True
            End If
            st = "kkkkk"
            Return False
        Catch ex As Exception : mEEr.Report(ex, "mDMSuaDoiNote.GetDMNote: st=" & st, "", Nothing) : Return False
        End Try
    End Function
#Region " ------------------------ Biên soạn DMSửa đổi ----------------------------- "
    '_____________________________________________________________
    Private Function ThayDoiMSDM(ByVal oldMSDM As String) As String
        'Hàm này sẽ trả về MS ĐM mới tương ứng
        Select Case oldMSDM
            ' Translates old "BA." codes to their replacements. Several old codes can share one
            ' target: BA.11201 and BA.11202 both become BA.11140. Any other code is returned
            ' unchanged.
            Case "BA.11101" : Return "BA.11110"
            Case "BA.11102" : Return "BA.11120"
            Case "BA.11201", "BA.11202" : Return "BA.11140"
            Case "BA.11301", "BA.11302" : Return "BA.11130"
            '----------------------------------------------------------------------
            Case "BA.11401" : Return "BA.11210"
            Case "BA.11402" : Return "BA.11220"
            Case "BA.11403" : Return "BA.11230"
            Case "BA.11404" : Return "BA.11240"
            '----------------------------------------------------------------------
            Case "BA.11501" : Return "BA.11310"
            Case "BA.11502" : Return "BA.11320"
            Case "BA.11503" : Return "BA.11330"
            Case "BA.11504" : Return "BA.11340"
            '----------------------------------------------------------------------
            Case "BA.12201" : Return "BA.12210"
            Case "BA.12202" : Return "BA.12220"
            Case "BA.12203" : Return "BA.12230"
            Case "BA.12204" : Return "BA.12240"
            '----------------------------------------------------------------------
            Case "BA.13201" : Return "BA.13210"
            Case "BA.13202" : Return "BA.13220"
            Case "BA.13203" : Return "BA.13230"
            Case "BA.13301" : Return "BA.13310"
            Case "BA.13302" : Return "BA.13320"
            Case "BA.13303" : Return "BA.13330"
            Case "BA.13304" : Return "BA.13340"
            '----------------------------------------------------------------------
            Case "BA.13401" : Return "BA.13410"
            Case "BA.13402" : Return "BA.13420"
            Case "BA.13403" : Return "BA.13430"
            Case "BA.13404" : Return "BA.13440"
            '----------------------------------------------------------------------
            Case "BA.13501" : Return "BA.13510"
            Case "BA.13502" : Return "BA.13520"
            Case "BA.13503" : Return "BA.13530"
            Case "BA.13504" : Return "BA.13540"
            '----------------------------------------------------------------------
            Case "BA.14101" : Return "BA.14110"
            Case "BA.14102" : Return "BA.14120"
            Case "BA.14103" : Return "BA.14130"
            Case "BA.14104" : Return "BA.14140"
            Case "BA.14105" : Return "BA.14150"
            Case "BA.14106" : Return "BA.14160"
            '----------------------------------------------------------------------
            Case "BA.14201" : Return "BA.14210"
            Case "BA.14202" : Return "BA.14220"
            Case "BA.14203" : Return "BA.14230"
            Case "BA.14204" : Return "BA.14240"
            Case "BA.14205" : Return "BA.14250"
            Case "BA.14206" : Return "BA.14260"
            Case Else
                Return oldMSDM
        End Select
    End Function
    ''' <summary>
    ''' Returns "" when the two material lists match in their quantities, and "Unknown" otherwise. A
    ''' different number of entries always gives "Unknown".
    ''' </summary>
    Private Function SoSanhDM(ByVal DM1 As String, ByVal DM2 As String) As String
        'Trả về "" nếu như 2 định mức chỉ khác nhau về giá
        If DM1 = DM2 Then Return ""
        Dim M1() As String = Split(DM1, sp_iDataRow)
        Dim M2() As String = Split(DM2, sp_iDataRow)
        If M1.Length <> M2.Length Then Return "Unknown"
        Dim MS1(M1.Length - 1) As String
        Dim MS2(M1.Length - 1) As String
        Dim Ts() As String
        For i As Integer = 0 To M1.Length - 1
            Ts = Split(M1(i), ";")
            ' Only entries with at least seven ";" fields provide a value, taken from their third
            ' field. Other entries leave their slot as Nothing.
            If Ts.Length >= 7 Then
                Ts(0) = "" : MS1(i) = Ts(2)
            End If

            Ts = Split(M2(i), ";")
            If Ts.Length >= 7 Then
                Ts(0) = "" : MS2(i) = Ts(2)
            End If
        Next
        Dim SS As String = ""
        ' Both arrays are sorted, so the comparison ignores the order of entries. For example,
        ' third fields ("0.5", "1.2") and ("1.2", "0.5") compare as equal.
        Array.Sort(MS1)
        Array.Sort(MS2)
        For i As Integer = 0 To MS1.Length - 1
            ' Sorting is by text, but each pair is compared as numbers, so "1.20" and "1.2" count
            ' as equal.
            If Converts.ToDbl(MS1(i), 0) <> Converts.ToDbl(MS2(i), 0) Then
                SS = "Unknown" : Exit For
            End If
        Next
        Return SS
    End Function
    ''' <summary>
    ''' Parses the row's VTs column into a material list and renders it in the same form that
    ''' SoSanhDM compares against the table's norm strings.
    ''' </summary>
    Private Function GetDMStrFromTLDataRow(ByRef DR As DataRow) As String
        Dim HPCV As New Zendaria.EtaData.cHPCV(CStr(DR("VTs")))
        Return HPCV.ToDMs
    End Function
#End Region

    'CapNhatDM khi đổi Định mức
    Friend Function CapNhatDM(ByRef DR As DataRow, ByVal DG As Zendaria.EtaData.cDonGia, ByVal MSDM As String, ByVal ThayTenCVKhiTraLaiCV As Boolean, Optional ByVal SetDGs_Bang_0 As Boolean = False) As Boolean
        Return _CapNhatDM(DR, DG, MSDM, ThayTenCVKhiTraLaiCV, SetDGs_Bang_0)
    End Function
    ''' <summary>
    ''' Rewrites the row for code MSDM using price set DG. Returns False when DG is Nothing or has
    ''' no matching job. The materials are rebuilt from DG, and the old row's mortar codes and
    ''' prices carry over where they match.
    ''' </summary>
    Private Function _CapNhatDM(ByRef DR As DataRow, ByVal DG As Zendaria.EtaData.cDonGia, ByVal MSDM As String, ByVal ThayTenCVKhiTraLaiCV As Boolean, Optional ByVal SetDGs_Bang_0 As Boolean = False) As Boolean
        Try
            If MSDM = "AK.56160" Then
                MSDM = MSDM
            End If
            If DG Is Nothing Then Return False
            Dim Nmon As String = MSDM
            ' If DG lacks the exact norm, the last character is replaced with "0", so "AK.56161"
            ' becomes "AK.56160" when DG has that job. MSCV still receives the original MSDM.
            If Not DG.ContainsDM(Nmon) Then
                If Not Nmon.EndsWith("0") Then
                    If DG.ContainsCV(Nmon.Substring(0, Nmon.Length - 1) & "0") Then
                        Nmon = Nmon.Substring(0, Nmon.Length - 1) & "0"
                    End If
                End If

            End If
            If Not DG.ContainsCV(Nmon) Then Return False
            Dim RowIndex As Integer = DR("RowIndex")
            Dim Cv As CongViec = DG.GetCViec(Nmon)

            With DR
                .Item("STT") = 0
                .Item("MSCV") = MSDM
                If ThayTenCVKhiTraLaiCV Then
                    .Item("TenCV") = Cv.TenCV
                    .Item("DVTinh") = Cv.DVTinh
                End If
                '=======================================================
                If SetDGs_Bang_0 Then
                    ' The cost cells become zero formulas that point at the row's quantity
                    ' columns. For example, RowIndex 4 gives "=0*V5", "=0*W5" and "=0*X5".
                    .Item("Tvl") = "=0*V" & (RowIndex + 1)
                    .Item("Tnc") = "=0*V" & (RowIndex + 1)
                    .Item("Tm") = "=0*W" & (RowIndex + 1)
                    .Item("TIM") = "=0*X" & (RowIndex + 1)

                    Dim sChuoi As String = String.Concat(Cv.DGVL, ";", Cv.DGVLp, ";", Cv.DGNC, ";", Cv.DGM)
                    .Item("BPTHVL") = sChuoi
                    .Item("BPTHNC") = sChuoi
                    .Item("BPTHM") = sChuoi
                End If
                Dim VTs As New cHPCV(.Item("VTs"))

                Dim HPCVt As New cHPCV
                Dim DGc As New cDonGiaCollection
                ' A one-item collection is built so that FromMSDM takes its materials only from
                ' DG.
                DGc.setDonGias(New List(Of cDonGia))
                DGc.getDonGias.Add(DG)
                HPCVt.FromMSDM(Nmon, DGc, CurentHM.GiaTBs)
                '-----------------------------------------------------------
                'Đổi vữa 
                VTs.RepairLoaiHP_Vua()
                ' Each mortar in the new list is matched with an old mortar of the same quantity,
                ' rounded to 4 decimals, and takes that old mortar's material code. The user's
                ' chosen mortar grade is kept this way.
                Dim Vuas() As cHP = VTs.Vuas
                If Vuas IsNot Nothing Then
                    If Vuas.Length > 0 Then
                        Vuas = Vuas.Clone
                        Dim MSVT As String, KL As Double

                        For i = 0 To HPCVt.VatLieuCs.Length - 1
                            MSVT = HPCVt.VatLieuCs(i).MSVT
                            KL = HPCVt.VatLieuCs(i).KL

                            If _IsVua(MSVT) Then
                                For j = 0 To Vuas.Length - 1
                                    If EtaMath.mMath.Round(Vuas(j).KL, 4) = EtaMath.mMath.Round(KL, 4) Then
                                        HPCVt.VatLieuCs(i).MSVT = Vuas(j).MSVT
                                        ' The matched old mortar's quantity is overwritten so it
                                        ' cannot match a later material with the same quantity.
                                        Vuas(j).KL = -192374
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                    End If
                    Vuas = Nothing
                End If

                If HPCVt Is Nothing Then
                    .Item("VTs") = ""
                Else
                    '-------------------------------------------------
                    Dim GVT3 As New Hashtable
                    If VTs IsNot Nothing Then
                        GVT3 = VTs.GiaVTs
                        VTs = Nothing
                    End If
                    Dim GiaVL As Double = -1, GiaM As Double = -1
                    Dim Chuoi As String
                    Dim Tbs() As String
                    Dim GVT As New Hashtable
                    If GVT3 IsNot Nothing Then
                        If GVT3.Count > 0 Then
                            ' Each old price entry is "GiaVL;GiaM". "1500;1200" gives 1500 and
                            ' 1200, while "1500" gives GiaM = -1. GVT records which codes already
                            ' have a carried price.
                            For Each MSVT As String In GVT3.Keys
                                Chuoi = GVT3(MSVT)
                                Tbs = Split(Chuoi, ";")
                                GiaVL = Converts.ToDbl(Tbs(0), -1)
                                If Tbs.Length >= 2 Then GiaM = Converts.ToDbl(Tbs(1), -1) Else GiaM = -1

                                HPCVt.SetGiaVT(MSVT, GiaVL, GiaM)

                                GVT.Add(MSVT, GiaVL)
                            Next
                        End If
                    End If
                    ' Materials that are new to the row take their base price from the active
                    ' price set. The same value is used for both prices.
                    If DGCollection.DGCollect.ActiveDonGia IsNot Nothing Then
                        If DGCollection.DGCollect.ActiveDonGia <> "" Then
                            If HPCVt.GiaVTs IsNot Nothing Then
                                If DGCollection.DGCollect(DGCollection.DGCollect.ActiveDonGia) IsNot Nothing Then
                                    For Each MSVT As String In HPCVt.GiaVTs.Keys
                                        If Not GVT.ContainsKey(MSVT) Then
                                            GiaVL = DGCollection.DGCollect(DGCollection.DGCollect.ActiveDonGia).GiaGoc(MSVT, 0)
                                            GiaM = GiaVL

                                            HPCVt.SetGiaVT(MSVT, GiaVL, GiaM)

                                            GVT.Add(MSVT, GiaVL)
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End If
                    '-------------------------------------------------
                    .Item("VTs") = HPCVt.ToStrX
                    HPCVt = Nothing
                End If

            End With
            ' On an exception the error is reported and the function returns the Boolean default,
            ' False.
            Return True
        Catch ex As Exception : mEEr.Report(ex, "mDMSuaDoiNote._CapNhatDM", "", Nothing)
        End Try
    End Function
    ''' <summary>
    ''' Decides from the material code's prefix or numeric range whether it is a mortar. Codes
    ''' starting with "A" other than "AO" reach the final Return False.
    ''' </summary>
    Private Function _IsVua(ByVal MSVT As String) As Boolean
        If MSVT = "" Then Return False
        Select Case MSVT.Chars(0)
            Case "A"
                If MSVT.StartsWith("AO") Then Return True

            Case "B"
                If MSVT.StartsWith("B1") Then Return True
                If MSVT.StartsWith("B2") Then Return True
                If MSVT.StartsWith("B3") Then Return True

            Case "C"
                If MSVT.StartsWith("C2") Then Return True
                If MSVT.StartsWith("C3") Then Return True

            Case "1"
                ' The ranges compare strings, not numbers. For 5-digit codes this matches numeric
                ' order, so "12350" is inside the range and "12390" is not.
                If "12300" <= MSVT And MSVT <= "12380" Then Return True
                ' The semicolons around the code keep a single-code check from matching part of a
                ' longer code.
                If ";12392;12393;12394;12395;12397;12398;12399;".Contains(";" & MSVT & ";") Then Return True
                If "12400" <= MSVT And MSVT <= "12408" Then Return True
                If ";12409;12427;12428;12429;".Contains(";" & MSVT & ";") Then Return True
                If "12430" <= MSVT And MSVT <= "12489" Then Return True

            Case Else : Return False
        End Select
        Return False
    End Function
End Module
End Namespace
