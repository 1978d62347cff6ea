' Reads a price list, with code, name, unit and price in columns C to F of a spreadsheet's active
' sheet, into the module-level DataLines for lookup by code. LoadData must first be called with a
' path, because GetCM and getListCM never load on their own. Until that call they give Nothing or
' an empty list.
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports BrameNix
Imports MiraLio
Imports FenveVia
Imports System.IO
Module TT152019CM
#Region "KHAI BAO FILE"
    Dim DataLines As List(Of cGiaCaMay)
#End Region

#Region "LOAD DATA"
    Public Function LoadData(fileName As String) As Boolean
        Dim Wbv As New WorkbookView()
        ' An empty name and a missing file both show the same message and return False without
        ' touching DataLines.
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
            mEEr.Report(ex, "TT152019CM.LoadData")
            Return False
        Finally
            Wbv.ReleaseLock()
            Wbv.Dispose()
        End Try
    End Function

    Private Function _LoadData_WS(WS As IWorksheet) As Boolean
        Try
            DataLines = New List(Of cGiaCaMay)
            If WS Is Nothing Then Return False
            With WS
                ' Starting at 1 passes the header row. The bound, one past the last used row, only
                ' adds a blank row that the code check drops.
                For Row = 1 To WS.UsedRange.Row + WS.UsedRange.RowCount
                    Dim pLine As New cGiaCaMay
                    ' Here the code is read from column 2, while the other list modules read it
                    ' from column 0.
                    pLine.MaHieu = ToStr(.Cells(Row, 2).Value).Trim.ToUpper()
                    If pLine.MaHieu = "" Then Continue For
                    pLine.Ten = ToStr(.Cells(Row, 3).Value)
                    pLine.DonVi = ToStr(.Cells(Row, 4).Value)
                    pLine.Gia = EtaMath.Round(ToDbl(.Cells(Row, 5).Value), AppMain.MyCT.Round_ThanhTien)
                    DataLines.Add(pLine)
                Next
            End With
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "TT152019CM.LoadData_WS")
            Return False
        End Try
    End Function

    Friend Function GetCM(MSVT As String) As cGiaCaMay
        Return _GetCM(MSVT)
    End Function

    Private Function _GetCM(MSVT As String) As cGiaCaMay
        Try
            If DataLines Is Nothing Then Return Nothing
            ' Exact, case-sensitive match against the trimmed upper-case codes.
            Return DataLines.Find(Function(x) x.MaHieu.Equals(MSVT))
        Catch ex As Exception
            mEEr.Report(ex, "TT152019CM._GetDMMay")
            Return Nothing
        End Try
    End Function
    Function getListCM() As List(Of cGiaCaMay)
        ' A new empty list is made on each call before loading, so items added to it are lost.
        If DataLines Is Nothing Then Return New List(Of cGiaCaMay)
        Return DataLines
    End Function
#End Region


End Module
Class cGiaCaMay
    Property MaHieu As String
    Property Ten As String
    Property DonVi As String
    Property Gia As Double
End Class
