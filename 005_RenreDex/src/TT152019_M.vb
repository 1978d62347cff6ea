' Loads a price list holding only code, name and price, in columns A to C of a spreadsheet's
' active sheet, into the module-level DataLines and answers lookups by code. As in TT152019CM,
' LoadData must run first with a path, because GetGM and getListGM do not load by themselves.
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports BrameNix
Imports MiraLio
Imports FenveVia
Imports System.IO
Module TT152019M
#Region "KHAI BAO FILE"
    Dim DataLines As List(Of cGiaMay)
#End Region

#Region "LOAD DATA"
    Public Function LoadData(fileName As String) As Boolean
        Dim Wbv As New WorkbookView()
        If String.IsNullOrEmpty(fileName) OrElse Not System.IO.File.Exists(fileName) Then Wbv.Dispose() : MessageBox.Show("Không tìm thấy file: " + fileName) : Return False
        Try
            Wbv.ActiveWorkbook = SpreadsheetGear.Factory.GetWorkbookSet.Workbooks.OpenFromStream(IOExcel.Excel.Read(fileName))
        Catch
            Wbv.Dispose()
            Throw
        End Try
            Wbv.GetLock()
        Try
            Dim MyWS As IWorksheet = Wbv.ActiveWorkbook.ActiveSheet
            If MyWS Is Nothing Then Return False
            Return _LoadData_WS(MyWS)
        Catch ex As Exception
            mEEr.Report(ex, "TT152019M.LoadData")
            Return False
        Finally
            Wbv.ReleaseLock()
            Wbv.Dispose()
        End Try
    End Function

    Private Function _LoadData_WS(WS As IWorksheet) As Boolean
        Try
            ' The list is replaced before reading, so a failed load leaves an empty or partial
            ' list instead of the previous one.
            DataLines = New List(Of cGiaMay)
            If WS Is Nothing Then Return False
            With WS
                ' Starts at row 1 to pass the header row. Blank codes are skipped, including the
                ' extra row past the used range.
                For Row = 1 To WS.UsedRange.Row + WS.UsedRange.RowCount
                    Dim pLine As New cGiaMay
                    pLine.MaHieu = ToStr(.Cells(Row, 0).Value).Trim.ToUpper()
                    If pLine.MaHieu = "" Then Continue For
                    pLine.Ten = ToStr(.Cells(Row, 1).Value)
                    ' Price is read from column 2 because this layout has no unit column, and
                    ' cGiaMay has no DonVi.
                    pLine.Gia = EtaMath.Round(ToDbl(.Cells(Row, 2).Value), AppMain.MyCT.Round_ThanhTien)
                    DataLines.Add(pLine)
                Next
            End With
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "TT152019M.LoadData_WS")
            Return False
        End Try
    End Function

    Friend Function GetGM(MSVT As String) As cGiaMay
        Return _GetGM(MSVT)
    End Function

    Private Function _GetGM(MSVT As String) As cGiaMay
        Try
            If DataLines Is Nothing Then Return Nothing
            ' The first matching code wins, and MSVT must be trimmed and upper-case to match.
            Return DataLines.Find(Function(x) x.MaHieu.Equals(MSVT))
        Catch ex As Exception
            mEEr.Report(ex, "TT152019M._GetDMMay")
            Return Nothing
        End Try
    End Function
    Function getListGM() As List(Of cGiaMay)
        If DataLines Is Nothing Then Return New List(Of cGiaMay)
        ' Returns the shared list, so a caller's edits change later lookups.
        Return DataLines
    End Function
#End Region


End Module
Class cGiaMay
    Property MaHieu As String
    Property Ten As String
    Property Gia As Double
End Class
