' Copies the "Tra Cứu", "Trượt giá" and summary sheets from a source workbook into a target
' workbook, then rewires the copied summary sheet. It strips a fixed external-workbook prefix from
' some formulas. It points marker rows' column G at rows found by scanning the target's THKPHM,
' THCPTB, HM chung and GGTXD sheets for marker text. Row indexes are zero-based in the API, so
' each is given +1 when building an A1 address. The linking step reads the copied sheets and must
' run after all copies succeed.
Imports System.Runtime.InteropServices.Marshal
Imports Zendaria.SG
Imports SpreadsheetGear
Imports SpreadsheetGear.Advanced.Cells
Imports Zendaria.SG.mSGFuncs

Friend Module mWrite2Excel

    ''' <summary>
    ''' Returns True only when all three sheet copies succeed. On the first failed copy it returns
    ''' False, and sheets copied before it stay in exWB.
    ''' </summary>
    Friend Function Write2Excel(ByRef exWB As IWorkbook, _
                                      ByVal wbTHKP As IWorkbook) As Boolean

        Return _Write2Excel(exWB, wbTHKP)

    End Function

    Private Function _Write2Excel(ByRef exWB As IWorkbook, ByVal wbTHKP As IWorkbook) As Boolean
        ' Both possible summary sheet names are removed from the target first. This means the
        ' sheet later looked up as shTHKPName is the freshly copied one. The checks rely on a
        ' missing name returning Nothing.
        Dim shTHKP As IWorksheet = exWB.Worksheets("THKP")
        If shTHKP IsNot Nothing Then
            shTHKP.Delete()
        End If

        Dim shTHKPName As String = "THKP79"
        shTHKP = exWB.Worksheets(shTHKPName)
        If shTHKP IsNot Nothing Then
            shTHKP.Delete()
        End If

        ' The source's THKP79 sheet wins when it exists, and its tab is colored yellow in the
        ' source. Otherwise the sheet named THKP is copied. Example: a source holding both sheets
        ' gets THKP79 copied and THKP skipped.
        shTHKP = wbTHKP.Worksheets(shTHKPName)
        If shTHKP Is Nothing Then
            shTHKPName = "THKP"
        Else
            shTHKP.Tab.Color = System.Drawing.Color.Yellow
            GC.SuppressFinalize(shTHKP)
            shTHKP = Nothing
        End If

        If Not CopySheetWB2WB("Tra Cứu", wbTHKP, exWB, False, True) Then
            Return False
        End If

        If Not CopySheetWB2WB("Trượt giá", wbTHKP, exWB, False, True) Then
            Return False
        End If

        If Not CopySheetWB2WB(shTHKPName, wbTHKP, exWB, False, True) Then
            Return False
        Else
            ' Orientation, zoom and print area are taken from the source sheet, while the paper
            ' size is always set to A4.
            With exWB.Worksheets(shTHKPName).PageSetup
                .Orientation = wbTHKP.Worksheets(shTHKPName).PageSetup.Orientation
                .PaperSize = SpreadsheetGear.PaperSize.A4
                .Zoom = wbTHKP.Worksheets(shTHKPName).PageSetup.Zoom
                .PrintArea = wbTHKP.Worksheets(shTHKPName).PageSetup.PrintArea
            End With
            _Initt_Links(exWB, shTHKPName)
            Return True
        End If

    End Function

    Private Sub _Initt_Links(ByRef WB As IWorkbook, shTHKPName As String)
        ' keys is used as a map from marker text to a zero-based row on the summary sheet. A
        ' missing key gives Nothing, which CInt turns into 0, so the "> 0" checks below skip that
        ' link.
        Dim keys As Hashtable = aShare.getKyHieuRows(WB.Worksheets(shTHKPName))
        If keys IsNot Nothing Then
            Dim rThKp As Integer = 0
            Dim rThCpTB As Integer = 0
            Dim str As String = ""
            Dim shTHKP As IWorksheet = WB.Worksheets(shTHKPName)
            ' Scanning is capped at 100. Row + RowCount is one past the last used row, so the loop
            ' reads one extra row. Example: 30 used rows from row 0 give rEnd 30, and cells D5
            ' through D31 are read.
            Dim rEnd As Integer = Math.Min(shTHKP.UsedRange.Row + shTHKP.UsedRange.RowCount, 100)
            For rThKp = 4 To rEnd
                str = shTHKP.Cells("D" & rThKp + 1).Formula
                If Not String.IsNullOrEmpty(str) AndAlso str <> "" Then
                    ' Removing the prefix leaves references aimed at the same-named sheets inside
                    ' this workbook.
                    str = str.Replace("C:\RenreDex\Data\MauTHKP\[QD792017.xls]", "")
                    shTHKP.Cells("D" & rThKp + 1).Formula = str
                End If
            Next

            ' These two single cells get the same prefix removal. "Tra Cứu" exists here only
            ' because it was copied earlier.
            str = WB.Worksheets("Tra Cứu").Cells("C1").Formula
            If Not String.IsNullOrEmpty(str) Then WB.Worksheets("Tra Cứu").Cells("C1").Formula = Replace(str, "C:\RenreDex\Data\MauTHKP\[QD792017.xls]", "")

            str = shTHKP.Cells("I61").Formula
            If Not String.IsNullOrEmpty(str) Then shTHKP.Cells("I61").Formula = Replace(str, "C:\RenreDex\Data\MauTHKP\[QD792017.xls]", "")

            ' The n-th non-survey GXD row (key n-1) is linked to the marker "Gxd.n". Each key
            ' carries its own number, so the Hashtable's enumeration order does not matter.
            Dim Gxd As Hashtable = _getRow_GXDs(WB)
            If Gxd IsNot Nothing AndAlso Gxd.Count > 0 Then
                For Each idx As Integer In Gxd.Keys
                    str = "Gxd." & idx + 1
                    If keys.Contains(str) Then

                        rThKp = CInt(keys(str))
                        Dim strRngs As String = CStr(Gxd(idx))
                        ' The stored value is a single row number, so strs(0) is that row.
                        ' Example: row 12 gives =ROUND('THKPHM'!F13/1.1;0).
                        Dim strs() As String = Split(strRngs, "|")

                        shTHKP.Cells("G" & rThKp + 1).Formula = "=ROUND('THKPHM'!F" & CInt(strs(0)) + 1 & "/1.1" & ";0)"
                    End If

                Next
            End If

            rThKp = CInt(keys("Gtb"))
            If rThKp > 0 Then
                rThCpTB = _getRow_CPThietBi(WB)
                If rThCpTB > 0 Then shTHKP.Cells("G" & rThKp + 1).Formula = "=ROUND('THCPTB'!I" & rThCpTB + 1 & ";0)"
            End If

            ' Every survey GXD row is summed as separate rounded terms. Example: rows 7 and 12
            ' give =ROUND('THKPHM'!F8/1.1;0)+ROUND('THKPHM'!F13/1.1;0).
            rThKp = CInt(keys("Gks"))
            If rThKp > 0 Then
                Dim lstKSs As List(Of Integer) = _getRow_THKPHMKhaoSat(WB)
                If lstKSs IsNot Nothing AndAlso lstKSs.Count > 0 Then
                    str = "=ROUND('THKPHM'!F" & lstKSs(0) + 1 & "/" & "1.1" & ";0)"
                    For i As Integer = 1 To lstKSs.Count - 1
                        str += "+ROUND('THKPHM'!F" & lstKSs(i) + 1 & "/" & "1.1" & ";0)"
                    Next
                    shTHKP.Cells("G" & rThKp + 1).Formula = str
                End If
            End If

            rThKp = CInt(keys("Ghmc"))
            If rThKp > 0 Then
                rThCpTB = _getRow_HMChung(WB)
                If rThCpTB > 0 Then shTHKP.Cells("G" & rThKp + 1).Formula = "=ROUND('HM chung'!F" & rThCpTB + 1 & ";0)"
            End If

            ' Both links read column D of GGTXD, using the first row whose column G text is GXD or
            ' GGTXD respectively.
            Gxd = _getRow_Ggtxd(WB)
            If Gxd IsNot Nothing AndAlso Gxd.Count > 0 Then
                rThKp = CInt(keys("GXDgtxd"))
                If rThKp > 0 AndAlso Gxd.ContainsKey("GXD") Then
                    rThCpTB = CInt(Gxd("GXD"))
                    If rThCpTB > 0 Then shTHKP.Cells("G" & rThKp + 1).Formula = "=ROUND('GGTXD'!D" & rThCpTB + 1 & ";0)"
                End If

                rThKp = CInt(keys("Ggtxd"))
                If rThKp > 0 AndAlso Gxd.ContainsKey("GGTXD") Then
                    rThCpTB = CInt(Gxd("GGTXD"))
                    If rThCpTB > 0 Then shTHKP.Cells("G" & rThKp + 1).Formula = "=ROUND('GGTXD'!D" & rThCpTB + 1 & ";0)"
                End If

            End If
            rThKp = CInt(keys("Gtmdt"))
            ' Falls back to the marker spelled with đ when the plain spelling is absent or gives
            ' row 0.
            If rThKp <= 0 Then rThKp = CInt(keys("Gtmđt"))

            If rThKp > 0 Then
                ' Column index 0 is column A. The amount-in-words formula is written only when
                ' that cell is part of a merge covering more than one cell.
                With shTHKP.Cells(rThKp + 1, 0)
                    If .MergeArea.CellCount > 1 Then
                        .Formula = "=""Bằng chữ: "" &BangChu(ROUND(I" & rThKp + 1 & ";0)) & ""./."""
                    End If
                End With
            End If
            shTHKP = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Numbers THKPHM rows whose trimmed, upper-cased D text is GXD and whose A text is not exactly
    ''' HMKS, giving 0, 1, 2… in scan order from row 5. An exception ends the scan and returns the
    ''' rows already collected, so the result is never Nothing.
    ''' </summary>
    Private Function _getRow_GXDs(WB As IWorkbook) As Hashtable
        Dim hTable As New Hashtable
        Dim idx As Integer = 0
        Try
            With WB.Worksheets("THKPHM")

                Dim str As String
                Dim r As Integer
                Dim rEnd As Integer = Math.Min(500, .UsedRange.Row + .UsedRange.RowCount)
                For r = 5 To rEnd
                    str = .Cells("D" & r + 1).Text

                    If str <> "" Then str = str.ToUpper.Trim
                    If str = "GXD" Then
                        If .Cells("A" & r + 1).Text <> "HMKS" Then
                            hTable.Add(idx, r)
                            idx += 1
                        End If

                    End If
                Next
            End With
        Catch ex As Exception

        End Try

        Return hTable
    End Function


    ''' <summary>
    ''' Returns the first zero-based row from 5 whose D text is CHMC, ignoring case and spaces.
    ''' Returns -1 when no row matches or the sheet cannot be read; the caller treats -1 as no link.
    ''' </summary>
    Private Function _getRow_HMChung(WB As IWorkbook) As Integer
        Try
            With WB.Worksheets("HM chung")

                Dim str As String
                Dim r As Integer
                Dim rEnd As Integer = Math.Min(100, .UsedRange.Row + .UsedRange.RowCount)
                For r = 5 To rEnd
                    str = .Cells("D" & r + 1).Text

                    If str <> "" AndAlso str.ToUpper.Trim = "CHMC" Then
                        Return r
                    End If
                Next
            End With
        Catch ex As Exception
            Return -1
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Picks the same GXD rows as _getRow_GXDs, but keeps only those whose A text is exactly HMKS.
    ''' That test is case-sensitive and untrimmed, unlike the D test.
    ''' </summary>
    Private Function _getRow_THKPHMKhaoSat(WB As IWorkbook) As List(Of Integer)
        Dim lst As New List(Of Integer)
        Try
            With WB.Worksheets("THKPHM")

                Dim str As String
                Dim r As Integer
                Dim rEnd As Integer = Math.Min(500, .UsedRange.Row + .UsedRange.RowCount)
                For r = 5 To rEnd
                    str = .Cells("D" & r + 1).Text

                    If str <> "" Then str = str.ToUpper.Trim
                    If str = "GXD" Then
                        If .Cells("A" & r + 1).Text = "HMKS" Then
                            lst.Add(r)
                        End If

                    End If
                Next
            End With
        Catch ex As Exception

        End Try

        Return lst
    End Function

    ''' <summary>
    ''' Returns the first row whose B cell lies in a merge of more than one cell and whose
    ''' upper-cased text contains CỘNG. An unmerged cell's merge area is just itself, so its count
    ''' of 1 skips it.
    ''' </summary>
    Private Function _getRow_CPThietBi(WB As IWorkbook) As Integer
        Try
            With WB.Worksheets("THCPTB")

                Dim str As String
                Dim r As Integer
                Dim rEnd As Integer = Math.Min(500, .UsedRange.Row + .UsedRange.RowCount)
                For r = 5 To rEnd
                    With .Cells("B" & r + 1)
                        If .MergeArea IsNot Nothing Then
                            If .MergeArea.CellCount > 1 Then
                                str = .Text

                                If str <> "" Then
                                    str = str.ToUpper.Trim
                                    If str.Contains("CỘNG") Then
                                        Return r
                                    End If

                                End If
                            End If

                        End If
                    End With


                Next
            End With
        Catch ex As Exception
            Return -1
        End Try
        Return -1
    End Function

    ''' <summary>
    ''' Maps each distinct trimmed, upper-cased G text to the first row where it appears. Later
    ''' duplicates are ignored. Unlike the other scanners, this one returns Nothing on any
    ''' exception, which the caller checks.
    ''' </summary>
    Private Function _getRow_Ggtxd(WB As IWorkbook) As Hashtable
        Try
            Dim hTable As New Hashtable
            With WB.Worksheets("GGTXD")

                Dim str As String
                Dim r As Integer
                Dim rEnd As Integer = Math.Min(500, .UsedRange.Row + .UsedRange.RowCount)
                For r = 5 To rEnd
                    str = .Cells("G" & r + 1).Text
                    If str <> "" Then str = str.ToUpper.Trim
                    If str <> "" AndAlso Not hTable.ContainsKey(str) Then
                        hTable.Add(str, r)
                    End If
                Next
            End With
            Return hTable
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Module
