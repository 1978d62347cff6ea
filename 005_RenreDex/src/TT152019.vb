' Reads a price list from the active sheet of a spreadsheet into the module-level DataLines and
' answers lookups by code from it. LoadData opens the workbook and hands the sheet to
' _LoadData_WS, which rebuilds the list. GetVL and getListVL read that shared list, and while it
' is still Nothing they try a load without a file name.
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports BrameNix
Imports MiraLio
Imports FenveVia
Imports System.IO
Module TT152019VL
#Region "KHAI BAO FILE"
    Dim DataLines As List(Of cGiaVLieu)
#End Region

#Region "LOAD DATA"
    Public Function LoadData(Optional fileName As String = "") As Boolean
        Dim Wbv As New WorkbookView()
        If String.IsNullOrEmpty(fileName) Then
            MessageBox.Show("Tên file không được để trống: " + fileName) : Wbv.Dispose() : Return False
        Else
            If Not System.IO.File.Exists(fileName) Then MessageBox.Show("Không tìm thấy file: " + fileName) : Wbv.Dispose() : Return False
            Try
                Wbv.ActiveWorkbook = SpreadsheetGear.Factory.GetWorkbookSet.Workbooks.OpenFromStream(IOExcel.Excel.Read(fileName))
            Catch
                Wbv.Dispose()
                ' Errors while opening are not reported here; the view is disposed and the
                ' exception goes to the caller.
                Throw
            End Try
        End If
        Wbv.GetLock()
        Try
            Dim MyWS As IWorksheet = Wbv.ActiveWorkbook.ActiveSheet
            If MyWS Is Nothing Then Return False
            Return _LoadData_WS(MyWS)
        Catch ex As Exception
            mEEr.Report(ex, "TT152019VL.LoadData")
            Return False
        Finally
            Wbv.ReleaseLock()
            Wbv.Dispose()
        End Try
    End Function

    Private Function _LoadData_WS(WS As IWorksheet) As Boolean
        Try
            DataLines = New List(Of cGiaVLieu)
            If WS Is Nothing Then Return False
            With WS
                ' Row 0 is skipped as a header, and Row + RowCount is one past the last used row.
                ' For used rows 0 to 9 the loop runs 1 to 10, and row 10 drops out as blank.
                For Row = 1 To WS.UsedRange.Row + WS.UsedRange.RowCount
                    Dim pLine As New cGiaVLieu
                    pLine.MaHieu = ToStr(.Cells(Row, 0).Value).Trim.ToUpper()
                    If pLine.MaHieu = "" Then Continue For
                    pLine.Ten = ToStr(.Cells(Row, 1).Value)
                    pLine.DonVi = ToStr(.Cells(Row, 2).Value)
                    pLine.Gia = EtaMath.Round(ToDbl(.Cells(Row, 3).Value), AppMain.MyCT.Round_ThanhTien)
                    DataLines.Add(pLine)
                Next
            End With
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "TT152019VL.LoadData_WS")
            Return False
        End Try
    End Function

    Friend Function GetVL(MSVT As String) As cGiaVLieu
        Return _GetVL(MSVT)
    End Function

    Private Function _GetVL(MSVT As String) As cGiaVLieu
        Try
            ' Without a name, LoadData only reports the empty name, so DataLines is set only if an
            ' earlier LoadData call with a path succeeded.
            If DataLines Is Nothing Then LoadData()
            If DataLines Is Nothing Then Return Nothing
            ' Equals is exact and case-sensitive, so MSVT must be trimmed and upper-case to match
            ' the stored codes; among duplicate codes the first row wins.
            Return DataLines.Find(Function(x) x.MaHieu.Equals(MSVT))
        Catch ex As Exception
            mEEr.Report(ex, "TT152019VL._GetDMMay")
            Return Nothing
        End Try
    End Function
    Function getListVL() As List(Of cGiaVLieu)
        If DataLines Is Nothing Then LoadData()
        If DataLines Is Nothing Then Return New List(Of cGiaVLieu)
        ' The shared list itself is returned, not a copy, so a caller's edits change later
        ' lookups.
        Return DataLines
    End Function
#End Region


End Module
Class cGiaVLieu
    Property MaHieu As String
    Property Ten As String
    Property DonVi As String
    Property Gia As Double

End Class
