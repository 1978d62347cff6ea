' Builds a new password-protected .gtbx workbook with one "TDVT" sheet: a header for a list of
' commonly used materials, then one row per distinct material taken from every .dge price file in
' a province folder. CreateNew passes straight to _CreateNew, which opens an empty template, saves
' it under the new name with the "gtbx" keys as password, has _CreateNew_TDVT fill the sheet, then
' saves and closes it. The _GetAllVLs overloads chain from a file list to single files to each
' loaded cDonGia, and all of them add to one shared list of unique entries.
Imports RenreDex.Zendaria.ZendariaData
Imports SpreadsheetGear
Imports SGU = RenreDex.SG.mSGFunctions
Namespace GiaTBs.GTBX
Module mGTBX
    Public Function CreateNew(ByVal gtbxFile As String, ByVal TinhTPFolder As String) As Boolean
        Return _CreateNew(gtbxFile, TinhTPFolder)
    End Function

    Private Function _CreateNew(ByVal gtbxFile As String, ByVal TinhTPFolder As String) As Boolean
        Try
            ' The extension check ignores case, so "Bang1" becomes "Bang1.gtbx" while "Bang1.GTBX"
            ' is kept as is.
            If Not gtbxFile.ToLower.EndsWith(".gtbx") Then gtbxFile &= ".gtbx"
            Dim Keys = ZendariaXEnde.mZendariaXEnde.GetKeys("gtbx")
            Dim mWbV As New SpreadsheetGear.Windows.Forms.WorkbookView
            ' The lock is held around all workbook work and released just before the view is
            ' disposed.
            mWbV.GetLock()
            mWbV.ActiveWorkbook = SpreadsheetGear.Factory.GetWorkbook(BrameNix.ZentaLio.AppDataPath() & "EmptyXLS.xls", AppMain.OpenExcelCultureInfo)
            ' Saving before filling fixes the target path and format, so the later Save writes
            ' back to the .gtbx file.
            mWbV.ActiveWorkbook.SaveAs(gtbxFile, SpreadsheetGear.FileFormat.OpenXMLWorkbook, Keys)

            Call _CreateNew_TDVT(mWbV.ActiveWorkbook, TinhTPFolder)

            mWbV.ActiveWorkbook.Save()
            mWbV.ActiveWorkbook.Close()
            mWbV.ReleaseLock()
            mWbV.Dispose()
            Return True
        Catch ex As Exception
            ' After reporting, control falls through, so the function returns False, the default
            ' Boolean.
            BrameNix.mEEr.Report(ex, "mGTBX._CreateNew", "", Nothing)
        End Try
    End Function
    ''' <summary>
    ''' Builds and formats the header first. If the DonGia folder is missing, it returns False with
    ''' no data rows, but the caller still saves the header-only sheet.
    ''' </summary>
    Private Function _CreateNew_TDVT(ByVal WB As SpreadsheetGear.IWorkbook, ByVal TinhTPFolder As String) As Boolean
        Dim WS = WB.Worksheets.Add()
        WS.Name = "TDVT"
        WS.Tab.Color = System.Drawing.Color.Red
        WS.WindowInfo.DisplayZeros = False

        WS.Cells("A1").Value = "DANH SÁCH VẬT TƯ THƯỜNG DÙNG"
        WS.Range("A1:H1").Merge()

        WS.Cells("A2").Value = "STT"
        WS.Range("A2:A3").Merge()
        WS.Cells("B2").Value = "Mã hiệu"
        WS.Range("B2:B3").Merge()
        WS.Cells("C2").Value = "Tên vật tư"
        WS.Range("C2:C3").Merge()
        WS.Cells("D2").Value = "Đơn vị"
        WS.Range("D2:D3").Merge()

        WS.Cells("E2").Value = "Giá thông báo tại tp/tx/huyện"
        WS.Range("E2:K2").Merge()

        WS.Cells("E3").Value = "Huyện A"
        WS.Cells("F3").Value = "Huyện B"
        WS.Cells("G3").Value = "Huyện C"
        WS.Cells("H3").Value = "Huyện ..."
        WS.Range("A1:H3").Font.Bold = True

        With WS.Range("A2:H3")
            .HorizontalAlignment = HAlign.Center
            .VerticalAlignment = VAlign.Center
            .Interior.Color = System.Drawing.Color.WhiteSmoke
        End With

        ' Selecting row 4 before freezing keeps rows 1 to 3 visible while scrolling.
        Call WS.Range("F4:H4").EntireRow.Select()
        WS.WindowInfo.FreezePanes = True
        WS.Cells("E4").Select()

        ' Normalizes the folder, e.g. "D:\HaNoi" becomes "D:\HaNoi\DonGia\", while a path already
        ' ending in "\DonGia\" in any case is left alone.
        If Not TinhTPFolder.EndsWith("\") Then TinhTPFolder &= "\"
        If Not TinhTPFolder.ToLower.EndsWith("\dongia\") Then TinhTPFolder &= "DonGia\"
        If Not System.IO.Directory.Exists(TinhTPFolder) Then Return False

        Dim ss As String
        Dim lst = _GetAllVLs(System.IO.Directory.GetFiles(TinhTPFolder, "*.dge"))
        lst.Sort()
        ' Cells indexes are zero-based, so index 3 is sheet row 4, the first row under the header.
        Dim iR As Integer = 3
        Dim sp() As String
        For k = 0 To lst.Count - 1
            ss = lst(k)
            sp = Split(ss, AppMain.sp_iDataRow)
            ' Bare codes without name and unit are skipped here, and because the STT value is k +
            ' 1, the numbering then has gaps.
            If sp.Length < 3 Then Continue For
            WS.Cells(iR, 0).Value = k + 1
            ' The apostrophe stores the code as text, so a code like "01.0001" keeps its leading
            ' zero.
            WS.Cells(iR, 1).Value = "'" & sp(0)
            WS.Cells(iR, 2).Value = sp(1)
            WS.Cells(iR, 3).Value = sp(2)
            iR += 1
        Next
        SGU.SetBorders_All(WS.Range("A1:H3"))
        ' After the loop iR is one past the last written index, which read as a 1-based row number
        ' is exactly the last data row.
        SGU.SetBorders_Common(WS.Range("A4:H" & iR))
        SGU.SetNumberFormat(WS.Range("E4:Y" & iR), "###.###.##0")
        WS.Range("D4:D" & iR).HorizontalAlignment = HAlign.Center

        WS.Range("C5").EntireColumn.ColumnWidth = 3 * WS.Range("C5").EntireColumn.ColumnWidth

        With WS.UsedRange.Font
            .Name = "Times New Roman"
            .Size = 11
        End With
        WS = Nothing
        ' All three deletions share one Try, so if one sheet is missing its exception is ignored
        ' and the later deletions are skipped.
        Try
            WB.Worksheets("Sheet1").Delete()
            WB.Worksheets("Sheet2").Delete()
            WB.Worksheets("Sheet3").Delete()
        Catch ex As Exception
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Collects materials from every file into one list in file order, and an entry found in
    ''' several files is kept once.
    ''' </summary>
    Private Function _GetAllVLs(ByVal files() As String) As List(Of String)
        Dim lst As New List(Of String)
        For Each f In files
            Call _GetAllVLs(lst, f)
        Next
        Return lst
    End Function
    Private Function _GetAllVLs(ByRef lst As List(Of String), ByVal file As String) As Integer
        Dim DG As New cDonGia
        ' A file that fails to load adds nothing and counts as zero.
        If DG.Load(file, False) Then
            Return _GetAllVLs(lst, DG)
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Each usable entry needs at least six fields. Field 5 gives the kind, and entries of kind M,
    ''' NC or NL are left out.
    ''' </summary>
    Private Function _GetAllVLs(ByRef lst As List(Of String), ByVal DG As cDonGia) As Integer
        Dim sp() As String
        Dim sMH$
        If DG.VTs.Count = 0 Then Return 0
        For Each s As String In DG.VTs.Values
            If s = "" Then Continue For
            sp = Split(s, AppMain.sp_iDataRow)
            If sp.Length <= 5 Then Continue For
            Select Case sp(5)
                Case "M", "NC", "NL"
                    sMH = ""
                Case Else
                    sMH = sp(1).Trim.ToUpper
                    ' Only codes longer than two characters that start with a digit get name and
                    ' unit appended. For example, code " 01.0001 ", name "Xi măng" and unit "kg"
                    ' give "01.0001", then the separator, "Xi măng", the separator and "kg". Other
                    ' codes stay bare and are later dropped by the three-part check.
                    If sMH.Length > 2 Then
                        If "0" <= sMH(0) AndAlso sMH(0) <= "9" Then
                            sMH &= AppMain.sp_iDataRow & sp(3).Trim & _
                                AppMain.sp_iDataRow & sp(4).Trim
                        End If
                    End If
            End Select
            If sMH <> "" Then
                ' Contains compares whole entries, so the same code with a different name or unit
                ' is kept twice.
                If Not lst.Contains(sMH) Then lst.Add(sMH)
            End If
        Next
    End Function
End Module
End Namespace
