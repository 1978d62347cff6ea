' Finds sheet rows for the material lines of a priced item, builds group-total formulas in column
' J, and moves formula text from one row to another. FindMRow and FindPTVTRow read coded cell text
' from a DataRow through Range, build a key from it, and look the key up with GiaM_Map_Find or
' PTVT_Map_Find. FindMRow also caches its results in the module-level LogVTRows. EndNhomVT runs
' when a group of rows closes and writes the header's J formula; the BuGia case uses the
' module-level RowIndex_NhomBuGia. RelocateFormula recursively rewrites row numbers in formula
' text by NewRowIndex minus OldRowIndex and resolves symbols through KyHieu_RowIndexMap. Failures
' go to mEEr.Report; lookups then return -1 and RelocateFormula returns its input.
Imports System.Collections.Generic
Imports MiraLio.Checks
Imports MiraLio.WelroVan
Imports MiraLio.EtaMath
Imports BrameNix
Namespace ExportExcel_QT
Partial Module mExport_ChietTinh
    ''' <summary>
    ''' Returns the mapped row for a material line of item iHMIndex, or -1 when there is no match or
    ''' a failure. A found row is served from LogVTRows on later calls with the same key.
    ''' </summary>
    Friend Function FindMRow(ByVal DR As DataRow, ByVal iHMIndex As Integer) As Integer
        Try
            If DR Is Nothing Then
                Return -1
            End If
            ' One Range object is reused for every column: FromStr refills it from the cell text,
            ' and Value reads the parsed content back.
            Dim rng As New Range(-1, -1, 0, 0)
            Dim sCell As String = DR("MSVT")
            rng.FromStr(1, 1, sCell)
            Dim MSVT As String = rng.Value
            If iHMIndex = 5 Then
                iHMIndex = 5
            End If
            Dim TenVT As String
            sCell = DR("ThanhPhanHP")
            rng.FromStr(1, 1, sCell)
            ' Drops the first three characters of the component text. Text shorter than three
            ' characters throws, and the Catch then returns -1.
            sCell = Converts.ToStr(rng.Value, "").Substring(3)
            TenVT = sCell
            sCell = DR("DVTinh")
            rng.FromStr(1, 1, sCell)
            Dim DV As String = rng.Value
            Dim DG As Double
            sCell = DR("DonGia")
            rng.FromStr(1, 1, sCell)
            DG = Converts.ToDbl(rng.Value, 0)
            ' The cache key joins the item index, code, name, unit, price rounded to 2 places and
            ' the CoBuGiaCM flag. For example, item 3, code "A1", name "X", unit "m", price 12.5
            ' and the flag on give "3|||A1|||X|||m|||12.5|||True".
            Dim OldKey As String = iHMIndex & "|||" & MSVT & "|||" & TenVT & "|||" & DV & "|||" & mMath.Round(DG, 2) & "|||" & CoBuGiaCM
            If LogVTRows.ContainsKey(OldKey) Then
                ' A cached -1 does not count as a hit, so a line that missed before is looked up
                ' again.
                If LogVTRows(OldKey) <> -1 Then
                    Return LogVTRows(OldKey)
                End If
            End If
            If CoBuGiaCM Then
                ' With CoBuGiaCM set, the price is first matched in one argument slot and, failing
                ' that, in a later slot. Without the flag it goes in the last slot.
                FindMRow = GiaM_Map_Find(iHMIndex, MSVT, TenVT, DV, -1, DG, -1, -1, -1, -1, -1, -1, -1)
                If FindMRow = -1 Then
                    FindMRow = GiaM_Map_Find(iHMIndex, MSVT, TenVT, DV, -1, -1, -1, DG, -1, -1, -1, -1, -1)
                End If
            Else
                FindMRow = GiaM_Map_Find(iHMIndex, MSVT, TenVT, DV, -1, -1, -1, -1, -1, -1, -1, -1, DG)
            End If
            If LogVTRows.ContainsKey(OldKey) Then
                ' The result is stored even when it is -1, and the next call then overwrites it.
                LogVTRows(OldKey) = FindMRow
            Else
                LogVTRows.Add(OldKey, FindMRow)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "mExport_ChietTinh.FindVLRow", "", Nothing)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Unlike FindMRow, this lookup is not cached.
    ''' </summary>
    Friend Function FindPTVTRow(ByVal DR As DataRow, ByVal iHMIndex As Integer, ByVal iExcelTLRowIndex As Integer) As Integer
        Try
            If DR Is Nothing Then
                Return -1
            End If
            ' Each column gets a fresh Range built from its text, with null cells turned into
            ' empty strings first.
            Dim MSVT As String = (New Range(1, 1, Converts.ToStr(DR("MSVT"), ""))).Value
            Dim TenVT As String = Converts.ToStr((New Range(1, 1, Converts.ToStr(DR("ThanhPhanHP"), ""))).Value, "").Substring(3)
            Dim DV As String = (New Range(1, 1, Converts.ToStr(DR("DVTinh"), ""))).Value
            ' The price is read by column position 6 rather than by the "DonGia" name that
            ' FindMRow uses.
            Dim DG As Double = Converts.ToDbl((New Range(1, 1, Converts.ToStr(DR(6), ""))).Value, 0)
            If MSVT = "07679" Then
                MSVT = MSVT
            End If
            ' The lookup is keyed to the "VT" kind and the worksheet row iExcelTLRowIndex, with
            ' the price in the eighth argument.
            Return PTVT_Map_Find("VT", iHMIndex, iExcelTLRowIndex, MSVT, TenVT, DV, -1, DG, -1, "", 0, "")
        Catch ex As Exception
            mEEr.Report(ex, "mExport_ChietTinh.FindVLRow", "", Nothing)
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Returns the number stored in mExport_THM.THM_CVMap for the first key that starts with
    ''' "item&gt;code&gt;", or -1 when the map is missing, empty or has no such key.
    ''' </summary>
    Private Function FindCLGiaMayKhacRowFromTHM(ByVal iHMIndex As Integer, ByVal MSCV As String) As Integer
        If mExport_THM.THM_CVMap Is Nothing Then
            Return -1
        End If
        If mExport_THM.THM_CVMap.Count = 0 Then
            Return -1
        End If
        ' Keys are copied to an array so Array.FindAll can filter them. The prefix ends with ">",
        ' so code "AB" does not match keys for "AB1".
        Dim KeyArr(mExport_THM.THM_CVMap.Count - 1) As String
        mExport_THM.THM_CVMap.Keys.CopyTo(KeyArr, 0)
        ' Keeps the keys of this item and code, one per quantity row. ks(0) is whichever match
        ' Hashtable enumeration lists first.
        Dim ks() As String = Array.FindAll(KeyArr, Function(k) k.StartsWith(iHMIndex & ">" & MSCV & ">"))
        If ks Is Nothing Then
            Return -1
        End If
        If ks.Length = 0 Then
            Return -1
        End If
        Dim ksLen As Integer = ks.Length
        ' The stored value is converted with 0 as the fallback.
        Return Converts.ToInt(mExport_THM.THM_CVMap(ks(0)), 0)
    End Function
    ''' <summary>
    ''' Closes a group by writing the total formula into column J (index 9) of the group's header
    ''' row, chosen by the group kind in OldNhom.
    ''' </summary>
    Friend Sub EndNhomVT(ByRef WS As SpreadsheetGear.IWorksheet, ByVal OldNhom As String, ByVal RowIndex_NhomVT As Integer, ByVal RowIndex As Integer)
        Try
            ' Row 0 or a negative row means no header row was recorded, so nothing is written.
            If RowIndex_NhomVT <= 0 Then
                RowIndex_NhomVT = RowIndex_NhomVT
                Exit Sub
            End If
            If OldNhom = "VT" Then
                ' Cells is zero-based, so this writes J(RowIndex_NhomVT+1). With RowIndex_NhomVT 10 and
                ' RowIndex 15 the header gets "=SUM(J12:J15)", which is zero-based rows 11 to 14.
                ' RowIndex is therefore the row after the group's last item.
                WS.Cells(RowIndex_NhomVT, 9).Formula = "=SUM(J" & RowIndex_NhomVT + 2 & ":J" & RowIndex & ")"
            ElseIf OldNhom.StartsWith("HSCP:") Then
                ' The header simply refers to J{RowIndex}, which is zero-based row RowIndex-1, the
                ' last row before the group ends.
                WS.Cells(RowIndex_NhomVT, 9).Formula = "=J" & RowIndex
            ElseIf OldNhom.StartsWith("HSCP:") Then
                WS.Cells(RowIndex_NhomVT, 9).Formula = "=J" & RowIndex
            ElseIf OldNhom = "BuGia" Then
                ' The subtotal is written only when RowIndex_NhomBuGia lies strictly inside the group.
                If RowIndex_NhomBuGia > RowIndex_NhomVT And RowIndex_NhomBuGia < RowIndex Then
                    Dim fml As String = "=SUM(J" & RowIndex_NhomVT + 2 & ":J" & RowIndex_NhomBuGia + 1 & ")"
                    Dim ofml As String = WS.Cells(RowIndex_NhomBuGia - 1, 9).Formula
                    If ofml <> "" Then
                        ' If the J cell above RowIndex_NhomBuGia holds a formula starting "=H", only the two
                        ' J rows RowIndex_NhomBuGia and RowIndex_NhomBuGia+1 are added.
                        If ofml.StartsWith("=H") Then
                            fml = "=J" & RowIndex_NhomBuGia & "+J" & RowIndex_NhomBuGia + 1
                        End If
                    End If
                    WS.Cells(RowIndex_NhomVT, 9).Formula = fml
                End If
            End If
        Catch ex As Exception
            ' Errors are reported and swallowed, and the header cell keeps whatever it held.
            mEEr.Report(ex, "mExport_ChietTinh.EndNhomVT", "", Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Rewrites formula text so row references shift by NewRowIndex-OldRowIndex. The text is peeled
    ''' pattern by pattern, and the function calls itself on the pieces. Results may come back with
    ''' or without a leading "=".
    ''' </summary>
    Friend Function RelocateFormula(ByVal OldFormula As String, ByVal OldRowIndex As Integer, ByVal NewRowIndex As Integer) As String
        Try
            If OldFormula = "" Then
                Return OldFormula
            End If
            If OldFormula = "=" Then
                ' A lone "=" becomes the constant 0, and empty "()" groups become 0.
                Return "0"
            End If
            OldFormula = OldFormula.Replace("()", "0")
            Dim GiaoDat As String
            If IsNumber(OldFormula) Then
                ' Plain numbers are returned as they are, with a decimal comma turned into a dot.
                Return OldFormula.Replace(",", ".")
            End If
            If IsNumber(OldFormula.Replace(",", ".")) Then
                Return OldFormula.Replace(",", ".")
            End If
            ' One trailing operator is dropped per check, in the order + - * /. For example, "J5*"
            ' becomes "J5".
            If OldFormula.EndsWith("+") Then
                OldFormula = OldFormula.Substring(0, OldFormula.Length - 1)
            End If
            If OldFormula.EndsWith("-") Then
                OldFormula = OldFormula.Substring(0, OldFormula.Length - 1)
            End If
            If OldFormula.EndsWith("*") Then
                OldFormula = OldFormula.Substring(0, OldFormula.Length - 1)
            End If
            If OldFormula.EndsWith("/") Then
                OldFormula = OldFormula.Substring(0, OldFormula.Length - 1)
            End If
            If OldFormula.StartsWith("=(") Then
                If OldFormula.EndsWith(")") Then
                    ' "=(...)" is unwrapped, its inside is relocated, and it is wrapped again.
                    ' "=(J5+J6)" recurses on "J5+J6".
                    OldFormula = "=(" & RelocateFormula(OldFormula.Substring(2, OldFormula.Length - 3), OldRowIndex, NewRowIndex) & ")"
                    Return OldFormula
                ElseIf OldFormula.Contains(")*") Then
                    Dim arr() As String = Split(OldFormula, ")*", 2)
                    ' Only the first ")*" splits. Both sides are relocated, and the result has no
                    ' leading "=".
                    Return "(" & RelocateFormula(arr(0).Substring(2), OldRowIndex, NewRowIndex) & ")*" & RelocateFormula(arr(1), OldRowIndex, NewRowIndex)
                End If
            ElseIf OldFormula.EndsWith(")") AndAlso Not OldFormula.Contains("(") Then
                ' A stray closing parenthesis is set aside, and the text before it is relocated.
                Return RelocateFormula(OldFormula.Substring(0, OldFormula.Length - 1), OldRowIndex, NewRowIndex) & ")"
            End If
            Dim iSim As Integer
            If OldFormula.ToUpper.StartsWith("=ROUND(") Then
                ' The first ROUND argument runs from index 7 up to the ";" position that
                ' EtaMath.TimKyTuNgangHang returns. The digits argument and the close in GiaoDat
                ' are kept unchanged.
                iSim = EtaMath.TimKyTuNgangHang(OldFormula, ";", 6)
                If iSim > 7 Then
                    GiaoDat = OldFormula.Substring(iSim)
                    OldFormula = "=" & OldFormula.Substring(7, iSim - 7)
                    OldFormula = RelocateFormula(OldFormula, OldRowIndex, NewRowIndex)
                    If OldFormula.StartsWith("=") Then
                        OldFormula = OldFormula.Substring(1)
                    End If
                    Return "=ROUND(" & OldFormula & GiaoDat
                End If
            ElseIf OldFormula.StartsWith("=PRODUCT(") Then
                If Not OldFormula.Contains("+") Then
                    If OldFormula.EndsWith(")") Then
                        GiaoDat = OldFormula.Substring("=PRODUCT(".Length)
                        GiaoDat = GiaoDat.Substring(0, GiaoDat.Length - 1)
                        GiaoDat = GiaoDat
                        Dim arr() As String = Split(GiaoDat, ";")
                        If arr.Length = 3 Then
                            GiaoDat = ""
                            For i = 0 To arr.Length - 1
                                ' Each of the three PRODUCT arguments keeps only its first
                                ' character and points at the new row. With NewRowIndex 20,
                                ' "=PRODUCT(E8;F8;G8)" becomes "PRODUCT(E21;F21;G21)".
                                arr(i) = arr(i)(0) & (NewRowIndex + 1)
                                GiaoDat = GiaoDat & ";" & arr(i)
                            Next
                            GiaoDat = GiaoDat.Substring(1)
                            GiaoDat = "PRODUCT(" & GiaoDat & ")"
                            Return GiaoDat
                        End If
                    End If
                End If
            End If
            If OldFormula.StartsWith("=") Then
                OldFormula = OldFormula.Substring(1)
            End If
            If OldFormula.Contains("*G") Then
                ' A sum of J cells times G is shifted term by term, and G is tied to the new row.
                ' With OldRowIndex 10 and NewRowIndex 30, "(J9+J10)*G11" becomes "(J29+J30)*G31".
                ' A shifted row of 0 or below becomes 0.
                Dim arr() As String = Split(OldFormula, "*")
                If arr.Length = 2 Then
                    OldFormula = arr(0)
                    If OldFormula.StartsWith("(") Then
                        OldFormula = OldFormula.Substring(1)
                    End If
                    If OldFormula.EndsWith(")") Then
                        OldFormula = OldFormula.Substring(0, OldFormula.Length - 1)
                    End If
                    OldFormula = OldFormula.Replace("J", "")
                    arr = Split(OldFormula, "+")
                    OldFormula = ""
                    For i = 0 To arr.Length - 1
                        iSim = NewRowIndex + (Converts.ToInt(arr(i), 0) - OldRowIndex)
                        If iSim > 0 Then
                            OldFormula = OldFormula & "+" & "J" & iSim
                        Else
                            OldFormula = OldFormula & "+" & "0"
                        End If
                    Next
                    OldFormula = OldFormula.Substring(1)
                    OldFormula = "(" & OldFormula & ")*G" & NewRowIndex + 1
                    Return OldFormula
                ElseIf arr.Length = 3 Then
                    For i = 0 To 2
                        arr(i) = RelocateFormula(arr(i), OldRowIndex, NewRowIndex)
                        If arr(i).StartsWith("=") Then
                            arr(i) = arr(i).Substring(1)
                        End If
                    Next
                    OldFormula = arr(0) & "*" & arr(1) & "*" & arr(2)
                    Return OldFormula
                End If
                Return "0"
            ElseIf OldFormula.StartsWith("G" & OldRowIndex + 1 & "*") Then
                Dim arr() As String = Split(OldFormula, "*")
                If arr.Length = 2 Then
                    OldFormula = arr(1)
                    If OldFormula.StartsWith("(") Then
                        OldFormula = OldFormula.Substring(1)
                    End If
                    If OldFormula.EndsWith(")") Then
                        OldFormula = OldFormula.Substring(0, OldFormula.Length - 1)
                    End If
                    OldFormula = OldFormula.Replace("J", "")
                    arr = Split(OldFormula, "+")
                    OldFormula = ""
                    For i = 0 To arr.Length - 1
                        iSim = NewRowIndex + (Converts.ToInt(arr(i), 0) - OldRowIndex)
                        If iSim > 0 Then
                            OldFormula = OldFormula & "+" & "J" & iSim
                        Else
                            OldFormula = OldFormula & "+" & "0"
                        End If
                    Next
                    OldFormula = OldFormula.Substring(1)
                    OldFormula = "G" & NewRowIndex + 1 & "*(" & OldFormula & ")"
                    Return OldFormula
                End If
                Return "0"
            ElseIf OldFormula.Replace(" ", "").StartsWith("(1+G") And OldFormula.Replace(" ", "").EndsWith(")") Then
                OldFormula = OldFormula.Replace(" ", "")
                OldFormula = OldFormula.Substring(4, OldFormula.Length - 5)
                iSim = NewRowIndex + (Converts.ToInt(OldFormula, 0) - OldRowIndex)
                OldFormula = "(1+G" & iSim & ")"
                Return OldFormula
            ElseIf OldFormula.StartsWith("SUM(J") And OldFormula.EndsWith(")") Then
                OldFormula = OldFormula.Replace("SUM(", "")
                OldFormula = OldFormula.Replace(")", "")
                OldFormula = OldFormula.Replace("J", "")
                Dim arr() As String = Split(OldFormula, ":")
                ' Both ends of the range are shifted. "SUM(J5:J9)" moved from row 10 to row 30
                ' becomes "SUM(J25:J29)".
                Return "SUM(J" & NewRowIndex + (Converts.ToInt(arr(0), 0) - OldRowIndex) & ":J" & NewRowIndex + (Converts.ToInt(arr(1), 0) - OldRowIndex) & ")"
            ElseIf OldFormula.EndsWith("%") And OldFormula.Contains("*") Then
                OldFormula = OldFormula.Replace(" ", "")
                Dim arr() As String = Split(OldFormula, "*")
                ' Each factor of a percentage product is relocated on its own, and decimal commas
                ' become dots.
                OldFormula = RelocateFormula(arr(0), OldRowIndex, NewRowIndex)
                For i = 1 To arr.Length - 1
                    OldFormula = OldFormula & "*" & RelocateFormula(arr(i), OldRowIndex, NewRowIndex)
                Next
                Return OldFormula.Replace(",", ".")
            ElseIf OldFormula(0) >= "A" And OldFormula(0) <= "Z" And IsInt(OldFormula.Substring(1)) Then
                Dim ck As String = OldFormula(0)
                OldFormula = OldFormula.Replace(" ", "")
                OldFormula = OldFormula.Replace(ck, "")
                iSim = NewRowIndex + (Converts.ToInt(OldFormula, 0) - OldRowIndex)
                Return ck & iSim
            ElseIf KyHieu_RowIndexMap.ContainsKey(OldFormula) Then
                ' A known symbol becomes a J reference to its stored zero-based row plus one.
                Return "J" & KyHieu_RowIndexMap(OldFormula) + 1
            ElseIf OldFormula.ToUpper.StartsWith("ROUND(") Then
                ' The first argument of ROUND is relocated, and a missing digits argument defaults
                ' to 0. If anything follows the closing parenthesis, its first character is taken
                ' as an operator and the rest is relocated.
                iSim = EtaMath.TimNgoacDong(OldFormula, 5)
                If iSim > 5 Then
                    If OldFormula.Length > iSim + 1 Then
                        Dim o1 As String = OldFormula.Substring(6, iSim - 5 - 1)
                        Dim arr() As String = Split(o1, ";")
                        arr(0) = RelocateFormula(arr(0), OldRowIndex, NewRowIndex)
                        If arr.Length = 1 Then
                            o1 = arr(0) & ";0"
                        Else
                            o1 = arr(0) & ";" & arr(1)
                        End If
                        Dim o2 As String = OldFormula(iSim + 1)
                        Dim o3 As String = OldFormula.Substring(iSim + 2)
                        o3 = RelocateFormula(o3, OldRowIndex, NewRowIndex)
                        OldFormula = "ROUND(" & o1 & ")" & o2 & o3
                    Else
                        Dim o1 As String = OldFormula.Substring(6, iSim - 5 - 1)
                        Dim arr() As String = Split(o1, ";")
                        arr(0) = RelocateFormula(arr(0), OldRowIndex, NewRowIndex)
                        If arr.Length = 1 Then
                            o1 = arr(0) & ";0"
                        Else
                            o1 = arr(0) & ";" & arr(1)
                        End If
                        OldFormula = "ROUND(" & o1 & ")"
                    End If
                End If
                Return OldFormula
            ElseIf OldFormula.Contains("%*(J") And OldFormula.EndsWith(")") Then
                ' "a%*(J...)" is split so the percentage and the bracketed J terms are each
                ' relocated, then joined again with "*".
                Dim arr() As String = Split(OldFormula, "%*(J")
                If arr.Length = 2 Then
                    OldFormula = RelocateFormula(arr(0) & "%", OldRowIndex, NewRowIndex)
                    OldFormula = OldFormula & "*" & RelocateFormula("(J" & arr(1), OldRowIndex, NewRowIndex)
                    Return OldFormula
                End If
                Return "0"
            End If
            OldFormula = OldFormula.Replace(" ", "")
            ' Spaces are removed, and the formula is split on the first separator present, tried
            ' in the order + - * / ^ ; :. Each piece is then relocated. "J5*J6+J7" splits at "+"
            ' first.
            Dim sp As String = "+-*/^;:"
            For i = 0 To sp.Length - 1
                Dim arr() As String = Split(OldFormula, sp(i))
                Dim o2 As String
                If arr.Length > 1 Then
                    o2 = RelocateFormula(arr(0), OldRowIndex, NewRowIndex)
                    For j = 1 To arr.Length - 1
                        o2 = o2 & sp(i) & RelocateFormula(arr(j), OldRowIndex, NewRowIndex)
                    Next
                    Return o2
                End If
            Next
        Catch ex As Exception
            mEEr.Report(ex, "RelocateFormula", "", Nothing)
            ' On failure the caller gets the formula as far as it was rewritten.
            Return OldFormula
        End Try
        ' Text that matches no pattern and has no separator becomes 0.
        Return "0"
    End Function
End Module
End Namespace
