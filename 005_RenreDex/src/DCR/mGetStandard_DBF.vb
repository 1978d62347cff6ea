' Pulls fixed-width 286-character records out of a file, turns each into a delimited text row, and
' returns the joined rows as compressed bytes. The whole file is decoded with the system default
' encoding. The text "1.0001.000" locates one record, and the index of "HSMAY" bounds how far back
' the records are taken. Each record is cut at fixed offsets into sixteen fields, then the rows
' are UTF-8 encoded and compressed. Any exception is reported and yields Nothing.
Imports BrameNix
Imports BrameNix.ConstDefinition
Imports FenveVia.Compression
Imports FenveVia.Paende

Namespace DCR
Module mGetStandard_DBF
    Friend Function GetStandard_DBF(ByVal file As String) As Byte()

        Dim dt As Date = Now

        Try
            Dim lFileContent As Byte() = System.IO.File.ReadAllBytes(file)
            Dim lTextFile As String = System.Text.Encoding.Default.GetString(lFileContent)


            Dim iMD As Integer = lTextFile.IndexOf("HSMAY")
            Dim iDongStart As Integer = lTextFile.IndexOf("1.0001.000")
            Dim aLine() As String = Nothing
            Dim iAx As Integer = 0
            If iDongStart > 0 Then
                iDongStart += "1.0001.000".Length
                ' Steps back one whole record at a time from just past the marker, staying after
                ' the HSMAY index; e.g. marker at 1000 and HSMAY at 100 gives 1010, 724, 438, then
                ' stops at 152.
                Do While iDongStart - 286 >= iMD
                    iDongStart -= 286
                    If iDongStart - 286 <= iMD Then
                        Exit Do
                    End If
                Loop

                ' If the chosen start falls on a character outside printable ASCII, the start
                ' moves forward one record.
                If Asc(lTextFile(iDongStart)) < Asc(" ") Or Asc(lTextFile(iDongStart)) > Asc("~") Then
                    iDongStart += 286
                End If
                ' Because of the strict comparison, a record is taken only when at least one
                ' character follows it.
                Do While iDongStart + 286 < lTextFile.Length
                    ReDim Preserve aLine(iAx)
                    aLine(iAx) = lTextFile.Substring(iDongStart, 286)
                    iDongStart += 286
                    iAx += 1
                Loop
            End If

            ' A missing marker, or one found at index 0, leaves aLine as Nothing and the function
            ' returns Nothing.
            If aLine Is Nothing Then Return Nothing
            If aLine.Length = 0 Then Return Nothing

            Dim sTotaltxt As String = ""
            Dim txtopen As String
            Dim txtclose As String
            Dim txtdetail_tmp As String
            Dim txtHSC As String = 1
            For dd As Integer = 0 To aLine.Length - 1
                If aLine(dd).Length = 286 Then
                    ' Characters 0–9 hold the row number; 10–209 and 210–214 pass through
                    ' Converts.ABC2Uni; characters 215–219 are never read.
                    Dim txtSTT As String = Trim(aLine(dd).Substring(0, 10))
                    txtopen = Trim(aLine(dd).Substring(10, 200))
                    txtopen = Converts.ABC2Uni(txtopen)
                    txtclose = Trim(aLine(dd).Substring(210, 5))
                    txtclose = Converts.ABC2Uni(txtclose)


                    ''DG VL
                    Dim txtlnkVL As String = Converts.ToDbl(Trim(aLine(dd).Substring(220, 11)), 0)
                    Dim txtDGVL As String = Converts.ToDbl(Trim(aLine(dd).Substring(231, 15)), 0)
                    Dim txtNC As String = Converts.ToDbl(Trim(aLine(dd).Substring(246, 15)), 0)
                    Dim txtMay As String = Converts.ToDbl(Trim(aLine(dd).Substring(261, 15)), 0)

                    txtHSC = 1


                    Dim Huphao As String = Converts.ToDbl(Trim(aLine(dd).Substring(276, 5)), 0)
                    Dim HeSoTL1 As String = Converts.ToDbl(Trim(aLine(dd).Substring(281, 5)), 0)

                    ' Every field is followed by sp_iDataRow, so each row ends with a separator.
                    ' The empty fields and the fixed 0 hold later values at fixed column
                    ' positions.
                    txtdetail_tmp = txtSTT & sp_iDataRow
                    txtdetail_tmp &= txtopen & sp_iDataRow
                    txtdetail_tmp &= txtclose & sp_iDataRow

                    txtdetail_tmp &= sp_iDataRow 'DVT
                    txtdetail_tmp &= sp_iDataRow
                    txtdetail_tmp &= sp_iDataRow
                    txtdetail_tmp &= sp_iDataRow
                    txtdetail_tmp &= sp_iDataRow
                    txtdetail_tmp &= txtlnkVL & sp_iDataRow
                    txtdetail_tmp &= txtDGVL & sp_iDataRow
                    txtdetail_tmp &= 0 & sp_iDataRow
                    txtdetail_tmp &= txtNC & sp_iDataRow
                    txtdetail_tmp &= txtMay & sp_iDataRow
                    txtdetail_tmp &= txtHSC & sp_iDataRow
                    txtdetail_tmp &= Huphao & sp_iDataRow
                    txtdetail_tmp &= HeSoTL1 & sp_iDataRow
                    ' Rows are joined with sp_oDataRow, with no separator before the first row.
                    If dd = 0 Then
                        sTotaltxt = txtdetail_tmp
                    Else
                        sTotaltxt = sTotaltxt & sp_oDataRow & txtdetail_tmp
                    End If

                End If
            Next
            Return CompressFuns.CompressByte(System.Text.Encoding.UTF8.GetBytes(sTotaltxt), PAEnde.GS(""))

        Catch ex As Exception
            mEEr.Report(ex, "ImportData.ImportHCE", "", Nothing)
        End Try
        Return Nothing
    End Function
End Module
End Namespace
