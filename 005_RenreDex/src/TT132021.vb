' Reads the TT132021.xls workbook into the same kind of cMay list and looks rows up by their
' MSVTEta codes, in the same way as TT112019 but with its own cache. On the first GetDMMay call,
' _LoadData opens the file and passes Sheet1 to _LoadData_WS. That walk keeps each row with a
' non-blank first cell and rewrites the fuel and labour cells into semicolon-delimited records. If
' the file is missing, DataLines stays Nothing and each lookup repeats the attempt.
Imports BrameNix

Module TT132021
#Region "public cấp số nhãn của Thang lương"
    Private DataLines As List(Of cMay)
    Private Function _LoadData() As Boolean
        ' PathData is joined to the file name with no separator, so it must already end with one.
        Dim pFilePath As String = ZentaLio.PathData & "TT132021.xls"
        If IO.File.Exists(pFilePath) = False Then
            MessageBox.Show("Không tìm thấy file: TT132021.xls")
            Return False
        End If
        Dim wb As New SpreadsheetGear.Windows.Forms.WorkbookView()
        ' Released and disposed in Finally on every exit path, including exceptions and the
        ' missing-sheet return.
        wb.GetLock()
        Try
            wb.ActiveWorkbook = SpreadsheetGear.Factory.GetWorkbook(pFilePath, AppMain.MyCultureInfo)
            '------Read code--------
            Dim WS As SpreadsheetGear.IWorksheet = wb.ActiveWorkbook.Worksheets("Sheet1")
            If WS Is Nothing Then
                Return False
            End If
            Return _LoadData_WS(WS)
        Catch ex As Exception
            mEEr.Report(ex, "TT132021._LoadData", "", Nothing)
            Return False
        Finally
            wb.ReleaseLock()
            wb.Dispose()
        End Try
    End Function

    Private Function _LoadData_WS(ByVal WS As SpreadsheetGear.IWorksheet) As Boolean
        Try
            ' Creating the list before the checks means any failure past this point still marks
            ' the data as loaded, with an empty list.
            DataLines = New List(Of cMay)
            If WS Is Nothing Then Return False
            Dim _FirstCot As Integer = WS.UsedRange.Column
            Dim _LastCot As Integer = _FirstCot + WS.UsedRange.ColumnCount
            '-------
            With WS
                ' The loop starts at row 0 whatever the used range's first row is, and runs one
                ' row beyond its end; that extra row has a blank key and is skipped.
                For rIndex As Integer = 0 To WS.UsedRange.Row + WS.UsedRange.RowCount
                    Dim MayData As New cMay
                    'Cấp số nhãn
                    MayData.MaHieu = Converts.ToStr(.Cells(rIndex, 0).Value, "").Trim.ToUpper
                    If MayData.MaHieu = "" Then GoTo NEXT_Line
                    MayData.Ten = Converts.ToStr(.Cells(rIndex, 1).Value, "")
                    MayData.SoCaNam = Converts.ToStr(.Cells(rIndex, 2).Value, "")
                    MayData.DMKhauHao = Converts.ToStr(.Cells(rIndex, 3).Value, "")
                    MayData.DMSuaChua = Converts.ToStr(.Cells(rIndex, 4).Value, "")
                    MayData.DMChiPhiKhac = Converts.ToStr(.Cells(rIndex, 5).Value, "")
                    'NguyenNhien
                    MayData.DMNhienLieu = _GetDMMay_ConvertDMNL(Converts.ToStr(.Cells(rIndex, 8).Value, ""))
                    MayData.DMThoLai = _GetDMMay_ConvertDMTL(Converts.ToStr(.Cells(rIndex, 10).Value, ""))
                    MayData.MSVTEta = Converts.ToStr(.Cells(rIndex, 11).Value, "")
                    MayData.NguyenGia = Converts.ToStr(.Cells(rIndex, 14).Value, "")
                    DataLines.Add(MayData)
NEXT_Line:
                Next
            End With
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "TT132021._LoadData_WS", "", Nothing)
            Return False
        End Try
    End Function
#Region " VL "

    ''' <summary>
    ''' Builds ';&lt;code&gt;;&lt;amount&gt;;C;NL;;' from a cell like '2,5D': the last character 'D'
    ''' is the code and '2,5' the amount. A '+'-joined cell is converted part by part, and the
    ''' results are separated by three backslashes.
    ''' </summary>
    Private Function _GetDMMay_ConvertDMNL(ByVal orgStr As String) As String
        Dim _orgStr As String = orgStr
        Select Case _orgStr
            Case ""
                Return ""
            Case Else
                If _orgStr.Contains("+") Then
                    Dim sa As String() = Split(_orgStr, "+")
                    _orgStr = _GetDMMay_ConvertDMNL(sa(0))
                    For i As Integer = 1 To sa.Length - 1
                        _orgStr &= "\\\" & _GetDMMay_ConvertDMNL(sa(i))
                    Next
                Else
                    If _orgStr.Contains(".") AndAlso _orgStr.Contains(",") Then
                        ' When both separators appear, the one that comes first is the thousands
                        ' mark: '1.000,0D' becomes '1000.0D' and '1,000.0D' becomes '1000.0D'.
                        If _orgStr.IndexOf(".") < _orgStr.IndexOf(",") Then
                            _orgStr = _orgStr.Replace(".", "")
                            _orgStr = _orgStr.Replace(",", ".")
                        Else
                            _orgStr = _orgStr.Replace(",", "")
                        End If
                    End If
                    Dim msvt_NhienLieu As String = _orgStr.Substring(_orgStr.Length - 1, 1)
                    ' Any comma still present is read as a decimal point; Converts.ToDbl gets 0 as
                    ' its fallback.
                    Dim dinhmucMoi As Double = Converts.ToDbl(_orgStr.Substring(0, _orgStr.Length - 1).Replace(",", "."), 0)
                    _orgStr = ";" & msvt_NhienLieu & ";" & dinhmucMoi & ";C;NL;;"
                End If
                Return _orgStr
        End Select
    End Function

    ''' <summary>
    ''' Builds ';&lt;code&gt;;&lt;amount&gt;;C;NC;;' from '&lt;amount&gt;x&lt;grade&gt;', converting
    ''' '+'-joined parts one by one. '3x7/7' maps to code 'N1707'. A cell without exactly one
    ''' lowercase 'x' gives an empty code and amount 0.
    ''' </summary>
    Private Function _GetDMMay_ConvertDMTL(ByVal orgStr As String) As String
        Dim _orgStr As String = orgStr
        Select Case _orgStr
            Case ""
                Return ""
            Case Else
                Dim sa As String()
                If _orgStr.Contains("+") Then
                    sa = Split(_orgStr, "+")
                    _orgStr = _GetDMMay_ConvertDMTL(sa(0))
                    For i As Integer = 1 To sa.Length - 1
                        _orgStr &= "\\\" & _GetDMMay_ConvertDMTL(sa(i))
                    Next
                Else
                    Dim msvt_TienLuong As String = "", DinhMuc As Double
                    sa = Split(_orgStr, "x")
                    If sa.Length = 2 Then
                        DinhMuc = Converts.ToDbl(sa(0), 0)
                        Select Case sa(1).Trim
                            Case "2/7" : msvt_TienLuong = "N1207"
                            Case "3/7" : msvt_TienLuong = "N1307"
                            Case "4/7" : msvt_TienLuong = "N1407"
                            Case "5/7" : msvt_TienLuong = "N1507"
                            Case "6/7" : msvt_TienLuong = "N1607"
                            Case "7/7" : msvt_TienLuong = "N1707"
                            Case Else
                                If sa(1).StartsWith("NLX") Then
                                    msvt_TienLuong = sa(1)
                                Else
                                    msvt_TienLuong = sa(1)
                                End If
                        End Select
                        ' Replace changes every 'NTH.' in the code, not only the leading one.
                        If msvt_TienLuong.StartsWith("NTH.") Then _
                            msvt_TienLuong = msvt_TienLuong.Replace("NTH.", "NTTH.")
                    End If
                    _orgStr = ";" & msvt_TienLuong & ";" & DinhMuc & ";C;NC;;"
                End If
                Return _orgStr
        End Select
    End Function
#End Region

    ''' <summary>
    ''' Lazily loads the table, then scans the rows in sheet order and returns the first whose
    ''' ';'-separated MSVTEta pieces include MSVT exactly. A failed load, no match or a reported
    ''' error gives Nothing.
    ''' </summary>
    Friend Function GetDMMay(ByVal MSVT As String) As cMay
        Try
            If DataLines Is Nothing Then _LoadData()

            If DataLines Is Nothing Then
                Return Nothing
            Else
                Return DataLines.Find(Function(m As cMay)
                                          Dim MSVTVL As String = m.MSVTEta
                                          If String.IsNullOrEmpty(MSVTVL) = True Then
                                              Return False
                                          Else
                                              Dim aMSVTEta As String() = MSVTVL.Split(";"c)
                                              For Each oMSVTEta As String In aMSVTEta
                                                  If oMSVTEta = MSVT Then
                                                      Return True
                                                  End If
                                              Next
                                              Return False
                                          End If
                                      End Function)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "TT132021._GetDMMay", "", Nothing)
            Return Nothing
        End Try
    End Function
#End Region

End Module
