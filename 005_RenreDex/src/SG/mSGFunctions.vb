Imports SpreadsheetGear

Namespace SG
    ''' <summary>
    ''' Sheet formatting helpers the Excel exports call (borders, number formats, print setup, names).
    ''' </summary>
    Friend Module mSGFunctions

        Friend Sub SetBorders(ByVal Rng As IRange, Optional ByVal BorderWeight As SpreadsheetGear.BorderWeight = SpreadsheetGear.BorderWeight.Thin, Optional ByVal LineStyle As SpreadsheetGear.LineStyle = SpreadsheetGear.LineStyle.Continuous)
            If Rng Is Nothing Then Exit Sub
            For Each i As BordersIndex In New BordersIndex() {BordersIndex.EdgeLeft, BordersIndex.EdgeTop, BordersIndex.EdgeBottom, BordersIndex.EdgeRight, BordersIndex.InsideVertical}
                Rng.Borders(i).LineStyle = SpreadsheetGear.LineStyle.Continuous
                Rng.Borders(i).Weight = SpreadsheetGear.BorderWeight.Thin
            Next
            Rng.Borders(BordersIndex.InsideHorizontal).LineStyle = LineStyle
            Rng.Borders(BordersIndex.InsideHorizontal).Weight = BorderWeight
        End Sub

        Friend Sub SetBorders_All(ByVal Rng As IRange)
            SetBorders(Rng, BorderWeight.Thin, LineStyle.Continuous)
        End Sub

        Friend Sub SetBorders_Common(ByVal Rng As IRange)
            SetBorders(Rng, BorderWeight.Hairline, LineStyle.Continuous)
        End Sub

        Friend Sub SetNumberFormat(ByVal Rng As IRange, ByVal Format As String)
            If Rng IsNot Nothing Then Rng.NumberFormat = Format
        End Sub

        ''' <summary>A coefficient cell: input colour, shown as a percentage when it is a fraction.</summary>
        Friend Sub AutoPercentageCellFormat(ByVal Cell As IRange, ByVal InputColor As System.Drawing.Color)
            If Cell Is Nothing Then Exit Sub
            Cell.Interior.Color = InputColor
            Dim v As Double = BrameNix.Converts.ToDbl(Cell.Value, 0)
            If v <> 0 AndAlso Math.Abs(v) < 1 Then
                Cell.NumberFormat = "0.00%"
            Else
                Cell.NumberFormat = "#,##0.000"
            End If
        End Sub

        ''' <summary>Hides column Col when every coefficient in rows FromRow..ToRow (all rows with -1) is 1 or empty.</summary>
        Friend Sub AnHeSoBang1(ByVal WS As IWorksheet, ByVal Col As String, ByVal FromRow As Integer, ByVal ToRow As Integer)
            If WS Is Nothing Then Exit Sub
            If FromRow < 0 Then FromRow = 0
            If ToRow < 0 Then ToRow = WS.UsedRange.Row + WS.UsedRange.RowCount - 1
            For r As Integer = FromRow To ToRow
                Dim v As Object = WS.Cells(Col & (r + 1)).Value
                If v IsNot Nothing AndAlso CStr(v) <> "" AndAlso BrameNix.Converts.ToDbl(v, 1) <> 1 Then Exit Sub
            Next
            WS.Cells(Col & "1").EntireColumn.Hidden = True
        End Sub

        ''' <summary>The zero-based row the workbook name refers to, or DefaultValue without such a name.</summary>
        Friend Function GetNameRow(ByVal WB As IWorkbook, ByVal Name As String, Optional ByVal DefaultValue As Integer = -1) As Integer
            If WB Is Nothing Then Return DefaultValue
            Dim n As IName = WB.Names(Name)
            If n Is Nothing OrElse n.RefersToRange Is Nothing Then Return DefaultValue
            Return n.RefersToRange.Row
        End Function

        ''' <summary>
        ''' The address the workbook name refers to (with its sheet unless WithSheetName is False), or the name
        ''' itself when the workbook has no such name (callers link a cell to the name only when it exists).
        ''' </summary>
        Friend Function GetNameAddress(ByVal WB As IWorkbook, ByVal Name As String, Optional ByVal WithSheetName As Boolean = True) As String
            If WB Is Nothing OrElse Name = "" Then Return Name
            Dim n As IName = WB.Names(Name)
            If n Is Nothing OrElse n.RefersToRange Is Nothing Then Return Name
            If WithSheetName Then Return "'" & n.RefersToRange.Worksheet.Name & "'!" & n.RefersToRange.Address
            Return n.RefersToRange.Address
        End Function

        ''' <summary>Sets the horizontal alignment of columns Cols (letters) in the zero-based rows FromRow..ToRow.</summary>
        Friend Sub SetHorizontalAlignment(ByVal WS As IWorksheet, ByVal Cols As String(), ByVal Align As HAlign, ByVal FromRow As Integer, ByVal ToRow As Integer)
            If WS Is Nothing OrElse Cols Is Nothing OrElse ToRow < FromRow Then Exit Sub
            For Each c As String In Cols
                WS.Range(c & (FromRow + 1) & ":" & c & (ToRow + 1)).HorizontalAlignment = Align
            Next
        End Sub

        Friend Function GetLastRow(ByRef WS As IWorksheet, ByVal BatDau As Long, Optional Col2Find As String = "A", Optional Col2Find1 As String = "B", Optional Col2Find2 As String = "C") As Long
            Return DalleRa.ExcelIO.SG.mSGFuncs.GetLastRow(WS, BatDau, Col2Find, Col2Find1, Col2Find2)
        End Function

        ''' <summary>
        ''' Marks the prices of a material whose price is zero: in rows FromRow..ToRow with a name in NameCol, the
        ''' cells FirstPriceCol..LastPriceCol get a red font when the price in LastPriceCol is 0.
        ''' </summary>
        Friend Sub FormatGiaVTColor(ByVal WS As IWorksheet, ByVal NameCol As Integer, ByVal FirstPriceCol As Integer, ByVal LastPriceCol As Integer, ByVal FromRow As Integer, ByVal ToRow As Integer)
            If WS Is Nothing Then Exit Sub
            For r As Integer = FromRow To ToRow
                If BrameNix.Converts.ToStr(WS.Cells(r, NameCol).Value, "") = "" Then Continue For
                If WS.Cells(r, LastPriceCol).Value Is Nothing OrElse BrameNix.Converts.ToDbl(WS.Cells(r, LastPriceCol).Value, 0) <> 0 Then Continue For
                WS.Range(r, FirstPriceCol, r, LastPriceCol).Font.Color = System.Drawing.Color.Red
            Next
        End Sub

        ''' <summary>
        ''' Print setup of an exported sheet: columns A..EndColumn (rows up to the last used) on one page wide,
        ''' footers, title rows and margins (points).
        ''' </summary>
        Friend Sub PageSetup(ByVal WS As IWorksheet, ByVal EndColumn As String, ByVal Landscape As Boolean, ByVal Zoom As Integer,
                             ByVal LeftFooter As String, ByVal CenterFooter As String, Optional ByVal RightFooter As String = "",
                             Optional ByVal PrintTitleRows As String = "", Optional ByVal PrintArea As String = "",
                             Optional ByVal FitToPagesWide As Integer = 1, Optional ByVal FitToPagesTall As Integer = 0,
                             Optional ByVal LeftMargin As Double = 54, Optional ByVal RightMargin As Double = 54)
            If WS Is Nothing Then Exit Sub
            With WS.PageSetup
                .Orientation = If(Landscape, PageOrientation.Landscape, PageOrientation.Portrait)
                .Zoom = Zoom
                .LeftFooter = LeftFooter
                .CenterFooter = CenterFooter
                .LeftMargin = LeftMargin
                .RightMargin = RightMargin
                If PrintTitleRows <> "" Then .PrintTitleRows = PrintTitleRows
                If PrintArea = "" Then PrintArea = "A1:" & EndColumn & (WS.UsedRange.Row + WS.UsedRange.RowCount)
                .PrintArea = PrintArea
            End With
        End Sub

    End Module
End Namespace
