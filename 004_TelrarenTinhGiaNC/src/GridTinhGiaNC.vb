' Holds two lists of cNhanCong records and a string-keyed hash of wage parameters. It turns the
' lists into one compressed string and back, and fills a SpreadsheetGear worksheet from them.
' _FilData takes the view's lock, loads a packaged template when the view still shows Book1, and
' prepares the TinhGiaNC sheet. It then hands the lists, Infos and the caller's hashtable to
' TinhGiaNC_NhanHeSo.mTinhGiaNC_NhanHeSo._FillData, which writes the cells. When a summary row is
' edited, WBV_CellEndEdit copies the value back into Infos and raises CustomEvent so other grids
' can resync.
Imports SpreadsheetGear
Imports BrameNix
Imports FenveVia
Imports FenveVia.Compression
Imports MiraLio

''' <summary>
''' Five-field record that ToString and FromString convert by position, with sp_iDataRow between
''' fields.
''' </summary>
<Serializable()> _
Public Class cNhanCong
    Public Property MSVT() As String
    Public Property TenVT() As String
    ''' <summary>
    ''' The default unit is kept when FromString receives fewer than five fields.
    ''' </summary>
    Public Property DVTinh() As String = "công"
    Public Property HSLuong() As Double
    Public Property LoaiNC() As String

    ''' <summary>
    ''' An empty or short string leaves every field at its default, because FromString needs at
    ''' least five pieces.
    ''' </summary>
    Public Sub New(Optional ByVal str As String = "")
        FromString(str)
    End Sub
    Public Sub New(ByVal iMSVT As String, ByVal iTenVT As String, ByVal iDVTinh As String, ByVal iHSLuong As Double, ByVal iLoaiNC As String)
        MSVT = iMSVT
        TenVT = iTenVT
        DVTinh = iDVTinh
        HSLuong = iHSLuong
        LoaiNC = iLoaiNC
    End Sub
    ''' <summary>
    ''' Fields are joined in the fixed order MSVT, TenVT, DVTinh, HSLuong, LoaiNC, and FromString
    ''' reads them back by that position, so the two must change together. CStr formats HSLuong with
    ''' the current thread culture.
    ''' </summary>
    Public Overloads Function ToString() As String
        ToString = MSVT + sp_iDataRow + TenVT + sp_iDataRow + DVTinh + sp_iDataRow + CStr(HSLuong) + sp_iDataRow + LoaiNC
    End Function
    Public Sub FromString(ByVal str As String)
        Dim arr As String() = Split(str, sp_iDataRow)
        ' Fewer than five pieces leave the object unchanged, and pieces past the fifth are
        ' ignored. Example: a string that splits into four pieces keeps DVTinh as "công" and
        ' HSLuong as 0. A fourth piece that does not convert gives HSLuong 0 through the fallback.
        If arr.Length > 4 Then
            MSVT = arr(0)
            TenVT = arr(1)
            DVTinh = arr(2)
            HSLuong = Converts.ToDbl(arr(3), 0)
            LoaiNC = arr(4)
        End If
    End Sub
End Class
Public Class GridTinhGiaNC

#Region "Declare With Events"
    ''' <summary>
    ''' The sheet named TinhGiaNC, set by the parameterless _FilData before the fill.
    ''' </summary>
    Private WS As IWorksheet
    ''' <summary>Culture the template workbook is opened with; New sets it.</summary>
    Private ExcelCultureInfo As Globalization.CultureInfo
    Public Event CustomEvent(ByVal EventName As String, ByVal EventData As Object)
#End Region

#Region "Properties"
    ''' <summary>
    ''' Backing store for all twelve wage properties. Each getter passes the same default to the
    ''' lookup and to Converts.ToDbl, and each setter writes the Double under the property's own
    ''' name.
    ''' </summary>
    Public Property Infos As MiraLio.EtaData.StringHash
#Region "Thong So - Chi Phi Nhan Cong Truc Tiep"
    ''' <summary>
    ''' Defaults across the twelve: LuongTT1 is 730000 everywhere. LuongTT2 is 1550000 except
    ''' LuongLaiMayGoc_LuongTT2, which is 730000. PCKhuVuc is 0 for the Goc groups and 0.3 for the
    ''' HT groups.
    ''' </summary>
    Public Property LuongXayLapGoc_LuongTT1() As Double
        Get
            Return Converts.ToDbl(Infos("LuongXayLapGoc_LuongTT1", 730000), 730000)
        End Get
        Set(ByVal Value As Double)
            Infos("LuongXayLapGoc_LuongTT1") = Value
        End Set
    End Property
    Public Property LuongXayLapGoc_LuongTT2() As Double
        Get
            Return Converts.ToDbl(Infos("LuongXayLapGoc_LuongTT2", 1550000), 1550000)
        End Get
        Set(ByVal Value As Double)
            Infos("LuongXayLapGoc_LuongTT2") = Value
        End Set
    End Property
    Public Property LuongXayLapGoc_PCKhuVuc() As Double
        Get
            Return Converts.ToDbl(Infos("LuongXayLapGoc_PCKhuVuc", 0), 0)
        End Get
        Set(ByVal Value As Double)
            Infos("LuongXayLapGoc_PCKhuVuc") = Value
        End Set
    End Property


    Public Property LuongXayLapHT_LuongTT1() As Double
        Get
            Return Converts.ToDbl(Infos("LuongXayLapHT_LuongTT1", 730000), 730000)
        End Get
        Set(ByVal Value As Double)
            Infos("LuongXayLapHT_LuongTT1") = Value
        End Set
    End Property

    Public Property LuongXayLapHT_LuongTT2() As Double
        Get
            Return Converts.ToDbl(Infos("LuongXayLapHT_LuongTT2", 1550000), 1550000)
        End Get
        Set(ByVal Value As Double)
            Infos("LuongXayLapHT_LuongTT2") = Value
        End Set
    End Property

    Public Property LuongXayLapHT_PCKhuVuc() As Double
        Get
            ' Only this getter recreates Infos when it is Nothing; the other accessors index Infos
            ' directly.
            If Infos Is Nothing Then
                Infos = New MiraLio.EtaData.StringHash
            End If
            Return Converts.ToDbl(Infos("LuongXayLapHT_PCKhuVuc", 0.3), 0.3)
        End Get
        Set(ByVal Value As Double)
            Infos("LuongXayLapHT_PCKhuVuc") = Value
        End Set
    End Property

    Public Property LuongLaiMayGoc_LuongTT1() As Double
        Get
            Return Converts.ToDbl(Infos("LuongLaiMayGoc_LuongTT1", 730000), 730000)
        End Get
        Set(ByVal Value As Double)
            Infos("LuongLaiMayGoc_LuongTT1") = Value
        End Set
    End Property
    Public Property LuongLaiMayGoc_LuongTT2() As Double
        Get
            Return Converts.ToDbl(Infos("LuongLaiMayGoc_LuongTT2", 730000), 730000)
        End Get
        Set(ByVal Value As Double)
            Infos("LuongLaiMayGoc_LuongTT2") = Value
        End Set
    End Property

    Public Property LuongLaiMayGoc_PCKhuVuc() As Double
        Get
            Return Converts.ToDbl(Infos("LuongLaiMayGoc_PCKhuVuc", 0), 0)
        End Get
        Set(ByVal Value As Double)
            Infos("LuongLaiMayGoc_PCKhuVuc") = Value
        End Set
    End Property

    Public Property LuongLaiMayHT_LuongTT1() As Double
        Get
            Return Converts.ToDbl(Infos("LuongLaiMayHT_LuongTT1", 730000), 730000)
        End Get
        Set(ByVal Value As Double)
            Infos("LuongLaiMayHT_LuongTT1") = Value
        End Set
    End Property

    Public Property LuongLaiMayHT_LuongTT2() As Double
        Get
            Return Converts.ToDbl(Infos("LuongLaiMayHT_LuongTT2", 1550000), 1550000)
        End Get
        Set(ByVal Value As Double)
            Infos("LuongLaiMayHT_LuongTT2") = Value
        End Set
    End Property

    Public Property LuongLaiMayHT_PCKhuVuc() As Double
        Get
            Return Converts.ToDbl(Infos("LuongLaiMayHT_PCKhuVuc", 0.3), 0.3)
        End Get
        Set(ByVal Value As Double)
            Infos("LuongLaiMayHT_PCKhuVuc") = Value
        End Set
    End Property
    ''' <summary>
    ''' Shared by the string conversion, the worksheet fill and nothing else here. NCs_FromString
    ''' replaces both instances rather than clearing them.
    ''' </summary>
    Public Property NCXayLaps As New List(Of cNhanCong)
    Public Property NCLaiMays As New List(Of cNhanCong)
    Public Overloads Function NCs_ToString() As String
        Return _NCs_ToString()
    End Function
    ''' <summary>
    ''' Writes the XayLap rows joined by sp_oDataRow, then sp_iDataTable, then each LaiMay row
    ''' prefixed by sp_oDataRow, and compresses the result with a fixed key. Example, with R as the
    ''' row separator and T as the table separator: rows a, b and c give aRbTRc. Two empty lists
    ''' give just T, which reads back as two empty lists.
    ''' </summary>
    Private Function _NCs_ToString() As String
        Dim str As String
        Dim oNC As cNhanCong
        str = ""
        If NCXayLaps IsNot Nothing AndAlso NCXayLaps.Count > 0 Then
            For Each oNC In NCXayLaps
                If str = "" Then
                    str = oNC.ToString
                Else
                    str = str & sp_oDataRow & oNC.ToString
                End If
            Next
        End If

        str = str & sp_iDataTable
        If NCLaiMays IsNot Nothing AndAlso NCLaiMays.Count > 0 Then
            For Each oNC In NCLaiMays
                str = str & sp_oDataRow & oNC.ToString
            Next
        End If
        Return CompressFuns.CompressString(str, "87haiu%&yuh")
    End Function
    Public Overloads Function NCs_FromString(ByVal str As String) As Boolean
        Return _NCs_FromString(str)
    End Function
    ''' <summary>
    ''' Reverses _NCs_ToString. Both lists are replaced with new empty lists before parsing, so a
    ''' False return leaves them empty. Splitting aRbTRc on T gives aRb and Rc. Rc splits into an
    ''' empty piece and c, and empty pieces are skipped, so the leading separator adds no row.
    ''' </summary>
    Private Function _NCs_FromString(ByVal str As String) As Boolean
        Dim arr1 As String(), arr As String(), i As Integer
        NCXayLaps = New List(Of cNhanCong)
        NCLaiMays = New List(Of cNhanCong)

        str = CompressFuns.DeCompressString(str, "87haiu%&yuh")

        ' Decompression must use the same key as _NCs_ToString; an empty result counts as failure.
        If str = "" Then Return False

        arr1 = Split(str, sp_iDataTable)
        ' Exactly one table separator is required. Zero or several separators return False with
        ' both lists empty.
        If arr1.Length <> 2 Then Return False

        If arr1(0) <> "" Then
            arr = Split(arr1(0), sp_oDataRow)
            For i = 0 To arr.Length - 1
                If arr(i) <> "" Then
                    NCXayLaps.Add(New cNhanCong(arr(i)))
                End If
            Next
        End If

        If arr1(1) <> "" Then
            arr = Split(arr1(1), sp_oDataRow)
            For i = 0 To arr.Length - 1
                If arr(i) <> "" Then
                    NCLaiMays.Add(New cNhanCong(arr(i)))
                End If
            Next
        End If
        Return True
    End Function
#End Region        
#End Region

#Region "Grid Functions"

    ''' <summary>
    ''' Sets the calling thread's culture to en-US with a dot decimal, comma grouping and semicolon
    ''' list separator. This affects every later culture-dependent conversion on that thread.
    ''' ExcelCultureInfo instead uses a comma decimal and dot grouping for opening the template.
    ''' Infos starts as an empty hash so the property getters can index it.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent(  ) call.
        System.Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = "."
        System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NumberGroupSeparator = ","
        System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.PositiveSign = ""
        System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.NegativeSign = "-"
        System.Threading.Thread.CurrentThread.CurrentCulture.TextInfo.ListSeparator = ";"

        ExcelCultureInfo = New Globalization.CultureInfo("en-US")
        With ExcelCultureInfo
            .NumberFormat.NumberDecimalSeparator = ","
            .NumberFormat.NumberGroupSeparator = "."
            .NumberFormat.NegativeSign = "-"
            .NumberFormat.PositiveSign = ""
            .TextInfo.ListSeparator = ";"
        End With

        Infos = New EtaData.StringHash("")
    End Sub

    Private Sub GridTinhGiaNC_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.pn_ToolBar.Visible = False
    End Sub

    ''' <summary>
    ''' Discards the Boolean result of FilData.
    ''' </summary>
    Public Sub FillAndDraw(ByRef GiaTrucTieps As Hashtable)
        FilData(GiaTrucTieps)
    End Sub

    Public Function FilData(ByRef GiaTrucTieps As Hashtable) As Boolean
        Return _FilData(GiaTrucTieps)
    End Function

    ''' <summary>
    ''' All workbook access happens between GetLock and the ReleaseLock in Finally, which also runs
    ''' on the early Return and on exceptions. Exceptions are reported through mEEr.Report and turn
    ''' into False.
    ''' </summary>
    Private Function _FilData(ByRef GiaTrucTieps As Hashtable) As Boolean
        Try
            Me.WBV.GetLock()
            ' A view still showing Book1 gets the packaged template instead. The resource is
            ' decompressed and written to a tick-named file under the Temp folder of
            ' ZentaLio.PathRoot(). The file is opened with ExcelCultureInfo, then deleted, with
            ' any delete failure swallowed.
            If Me.WBV.ActiveWorkbook.FullName = "Book1" Then
                Dim FileName As String
                FileName = ZentaLio.PathRoot() & "Temp\" & Now.Ticks & ".tmp"
                Dim barr() As Byte
                barr = My.Resources.EmptyXLS
                barr = CompressFuns.DecompressByte(barr, "hsa#%4e5aHGV")
                System.IO.File.WriteAllBytes(FileName, barr)
                Threading.Thread.Sleep(100)
                GC.SuppressFinalize(barr)
                barr = Nothing

                Dim iBook As IWorkbook = Factory.GetWorkbook(FileName, ExcelCultureInfo)
                Try
                    System.IO.File.Delete(FileName)
                Catch
                End Try
                Me.WBV.ActiveWorkbook = iBook
            End If
            With Me.WBV.ActiveWorkbook
                'Khởi tạo các control chính
                Me.WS = .Worksheets("TinhGiaNC")
                If Me.WS Is Nothing Then
                    Me.WS = .Worksheets.Add
                End If
                Me.WS.Name = "TinhGiaNC"
                Me.WS.WindowInfo.DisplayGridlines = False
                .WindowInfo.DisplayWorkbookTabs = False

                ' Fills from row 1 with the control's own lists and Infos.
                Return Me._FilData(Me.WS, 1, Me.NCXayLaps, Me.NCLaiMays, Me.Infos, GiaTrucTieps)
            End With
        Catch ex As Exception
            mEEr.Report(ex, "GridTinhGiaNC._FilData", "", Nothing)
            Return False
        Finally
            Me.WBV.ReleaseLock()
        End Try
    End Function
    ''' <summary>
    ''' Fills any given worksheet without the template and sheet setup above. ByRef lets the called
    ''' routine replace the caller's WS, Infos and GiaTrucTieps references.
    ''' </summary>
    Public Function FilData(ByRef WS As IWorksheet, _
                              ByVal StartRow As Integer, _
                              ByVal NCXayLaps As List(Of cNhanCong), _
                              ByVal NCLaiMays As List(Of cNhanCong), _
                              ByRef Infos As EtaData.StringHash, _
                              ByRef GiaTrucTieps As Hashtable) As Boolean
        Return _FilData(WS, StartRow, NCXayLaps, NCLaiMays, Infos, GiaTrucTieps)
    End Function

    Private Function _FilData(ByRef WS As IWorksheet, _
                              ByVal StartRow As Integer, _
                              ByVal NCXayLaps As List(Of cNhanCong), _
                              ByVal NCLaiMays As List(Of cNhanCong), _
                              ByRef Infos As EtaData.StringHash, _
                              ByRef GiaTrucTieps As Hashtable) As Boolean
        ' This method only forwards; all cell writing happens in the called _FillData.
        Return TinhGiaNC_NhanHeSo.mTinhGiaNC_NhanHeSo._FillData(WS, StartRow, NCXayLaps, NCLaiMays, Infos, GiaTrucTieps)
    End Function
    Private Sub GridTinhGiaNC_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
    End Sub
#End Region

#Region "Grid Events"
    ''' <summary>
    ''' Copies edits on summary rows back into the twelve wage properties, then raises CustomEvent
    ''' with the edited range. Row and Col are zero-based, so sheet rows 1 to 10 are ignored without
    ''' raising the event. Columns 5, 9 and 11 are F, J and L. An exception is reported and skips
    ''' the event, and Finally releases the lock on every path, including Exit Sub.
    ''' </summary>
    Private Sub WBV_CellEndEdit(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.CellEndEditEventArgs) Handles WBV.CellEndEdit
        Try
            Me.WBV.GetLock()
            Dim Row As Integer = e.RangeSelection.Row
            If Row <= 9 Then Exit Sub
            Dim Col As Integer = e.RangeSelection.Column
            With Me.WBV.ActiveWorksheet
                ' A row counts as a summary row when the cell directly above it in the same column
                ' is empty.
                If Converts.ToStr(.Cells(Row - 1, Col).Value, "") = "" Then ' Hàng tổng
                    ' Row is zero-based while A1 addresses are one-based, so "Z" & Row + 1 names
                    ' column Z of the edited row itself. Its trimmed, upper-cased text selects the
                    ' group. Example: an edit at zero-based row 12, column 9, with Z13 holding
                    ' xlgoc, sets LuongXayLapGoc_LuongTT2. Any other code changes nothing, but the
                    ' event is still raised.
                    Dim strLoaiNC As String = Converts.ToStr(.Cells("Z" & Row + 1).Value, "").Trim.Trim.ToUpper
                    If strLoaiNC = "XLGoc".ToUpper Then
                        ' Entries that do not convert are stored as 0.
                        Select Case Col
                            Case 5
                                Me.LuongXayLapGoc_LuongTT1 = Converts.ToDbl(e.Entry, 0)
                            Case 9
                                Me.LuongXayLapGoc_LuongTT2 = Converts.ToDbl(e.Entry, 0)
                            Case 11
                                Me.LuongXayLapGoc_PCKhuVuc = Converts.ToDbl(e.Entry, 0)
                        End Select
                    ElseIf strLoaiNC = "XL" OrElse strLoaiNC = "XLHT" Then
                        Select Case Col
                            Case 5
                                Me.LuongXayLapHT_LuongTT1 = Converts.ToDbl(e.Entry, 0)
                            Case 9
                                Me.LuongXayLapHT_LuongTT2 = Converts.ToDbl(e.Entry, 0)
                            Case 11
                                Me.LuongXayLapHT_PCKhuVuc = Converts.ToDbl(e.Entry, 0)
                        End Select
                    ElseIf strLoaiNC = "LMGoc".ToUpper Then
                        Select Case Col
                            Case 5
                                Me.LuongLaiMayGoc_LuongTT1 = Converts.ToDbl(e.Entry, 0)
                            Case 9
                                Me.LuongLaiMayGoc_LuongTT2 = Converts.ToDbl(e.Entry, 0)
                            Case 11
                                Me.LuongLaiMayGoc_PCKhuVuc = Converts.ToDbl(e.Entry, 0)
                        End Select
                    ElseIf strLoaiNC = "LM" OrElse strLoaiNC = "LMHT" Then
                        Select Case Col
                            Case 5
                                Me.LuongLaiMayHT_LuongTT1 = Converts.ToDbl(e.Entry, 0)
                            Case 9
                                Me.LuongLaiMayHT_LuongTT2 = Converts.ToDbl(e.Entry, 0)
                            Case 11
                                Me.LuongLaiMayHT_PCKhuVuc = Converts.ToDbl(e.Entry, 0)
                        End Select
                    End If
                End If
            End With

            ' Gọi sự kiện để đồng bộ các grid với nhau
            RaiseEvent CustomEvent("ThongSoTinhLuong_Changed", e.RangeSelection)
        Catch ex As Exception
            mEEr.Report(ex, "WBV_CellEndEdit", "", Nothing)
        Finally
            Me.WBV.ReleaseLock()
        End Try
    End Sub

#End Region

End Class
