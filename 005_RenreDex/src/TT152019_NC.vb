' Loads a price list keyed by code into the module-level DataLines from the first worksheet of a
' spreadsheet. The file name decides both how the file is opened and which column layout is
' parsed. getListNC loads on first use and falls back to TT152019NC.xls in the data folder. GetNC
' looks codes up through getListNC, so callers need not call LoadData themselves.
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports BrameNix
Imports MiraLio
Imports FenveVia
Imports System.IO
Imports System.Collections.Generic

Module TT152019NC
#Region "KHAI BAO FILE"
    Dim DataLines As List(Of cNhanCong)
#End Region

#Region "LOAD DATA"
    Public Function LoadData(Optional fileName As String = "") As Boolean
        Dim Wbv As New WorkbookView()
        Try
            ' Any name other than empty, EVN234.xls or TT132021NC.xls is treated as a full path
            ' and read through IOExcel. Those three bare names are resolved against PathData() and
            ' opened directly with the app culture.
            If Not String.IsNullOrEmpty(fileName) AndAlso fileName <> "EVN234.xls" AndAlso fileName <> "TT132021NC.xls" Then
                If Not System.IO.File.Exists(fileName) Then MessageBox.Show("Không tìm thấy file: " + fileName) : Wbv.Dispose() : Return False
                Wbv.ActiveWorkbook = SpreadsheetGear.Factory.GetWorkbookSet.Workbooks.OpenFromStream(IOExcel.Excel.Read(fileName))
            Else
                ' Reassigning the name here means the later layout check sees the default file
                ' name.
                If String.IsNullOrEmpty(fileName) Then fileName = "TT152019NC.xls"
                Dim filePath As String = BrameNix.ZentaLio.PathData() & fileName
                If Not System.IO.File.Exists(filePath) Then MessageBox.Show("Không tìm thấy file: " + fileName) : Wbv.Dispose() : Return False
                Wbv.ActiveWorkbook = SpreadsheetGear.Factory.GetWorkbook(filePath, AppMain.MyCultureInfo)
            End If
        Catch
            Wbv.Dispose()
            Throw
        End Try
        Wbv.GetLock()
        Try
            ' The first worksheet is used, not the active one as in the other list modules.
            Dim MyWS As IWorksheet = Wbv.ActiveWorkbook.Worksheets.Item(0)
            If MyWS Is Nothing Then Return False
            ' Contains also matches a full path ending in EVN234.xls. Such a file was opened by
            ' the path branch above but is still parsed with the EVN layout.
            If fileName.Contains("EVN234.xls") Then
                Return _LoadData_WSEVN(MyWS)
            Else
                Return _LoadData_WS(MyWS)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "TT152019NC.LoadData")
            Return False
        Finally
            Wbv.ReleaseLock()
            Wbv.Dispose()
        End Try
    End Function
    Private Function _LoadData_WS(WS As IWorksheet) As Boolean
        Try
            DataLines = New List(Of cNhanCong)
            If WS Is Nothing Then Return False
            With WS
                For Row = 1 To .UsedRange.Row + .UsedRange.RowCount
                    Dim pLine As New cNhanCong
                    pLine.MaHieu = ToStr(.Cells(Row, 0).Value).Trim.ToUpper()
                    If pLine.MaHieu = "" Then Continue For
                    pLine.Ten = ToStr(.Cells(Row, 1).Value)
                    pLine.DonVi = ToStr(.Cells(Row, 2).Value)
                    ' Price comes from column 5; columns 3 and 4 are not read.
                    pLine.Gia = EtaMath.Round(ToDbl(.Cells(Row, 5).Value), AppMain.MyCT.Round_ThanhTien)

                    DataLines.Add(pLine)
                Next
            End With
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "TT152019NC.LoadData_WS")
            Return False
        End Try
    End Function
    Private Function _LoadData_WSEVN(WS As IWorksheet) As Boolean
        Try
            DataLines = New List(Of cNhanCong)
            If WS Is Nothing Then Return False
            With WS
                For Row = 1 To .UsedRange.Row + .UsedRange.RowCount
                    Dim pLine As New cNhanCong
                    pLine.MaHieu = ToStr(.Cells(Row, 0).Value).Trim.ToUpper()
                    If pLine.MaHieu = "" Then Continue For
                    pLine.Ten = ToStr(.Cells(Row, 1).Value)
                    ' This layout takes no unit from the sheet, so every row gets this fixed unit,
                    ' and the price is read from column 10.
                    pLine.DonVi = "công"
                    pLine.Gia = EtaMath.Round(ToDbl(.Cells(Row, 10).Value), AppMain.MyCT.Round_ThanhTien)
                    DataLines.Add(pLine)
                Next
            End With
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "TT152019NC.LoadData_WS")
            Return False
        End Try
    End Function

    Friend Function GetNC(MSVT As String) As cNhanCong
        Try
            ' Goes through getListNC, so the first lookup may load the default file.
            Return getListNC().Find(Function(x) x.MaHieu.Equals(MSVT))
        Catch ex As Exception
            mEEr.Report(ex, "TT152019NC._GetDMMay")
            Return Nothing
        End Try
    End Function
    Public Function getListNC(Optional fileName As String = "") As List(Of cNhanCong)
        ' fileName only matters while nothing is loaded; once DataLines is set, later names are
        ' ignored. A missing file leaves DataLines Nothing, so each call retries the load and
        ' shows the message again.
        If DataLines Is Nothing Then LoadData(fileName)
        If DataLines Is Nothing Then Return New List(Of cNhanCong)
        Return DataLines
    End Function
#End Region


End Module
<Serializable>
Class cNhanCong
    Property MaHieu As String
    Property Ten As String
    Property DonVi As String
    Property Gia As Double
End Class
