' Builds and exposes the DataTable behind this grid control. Every cell is stored as a string, and
' rows are located by the integer RowIndex column, which serves as the primary key. DataClear
' creates the empty schema, NewRowArr produces value arrays in that same column order, and the
' Data setter accepts an outside table while making sure it has a key. The row helpers all read
' the shared _Data field. DataRow looks rows up by key without checking _Data for Nothing, so
' DataClear or the Data setter must run first.
Imports MiraLio
Imports MiraLio.WelroVan
Imports BrameNix.Converts

Partial Public Class GridTinhGiaM
    Inherits System.Windows.Forms.UserControl

#Region "Access to form controls"

    Private _MyParent As uMay

    Friend Property MyParent() As uMay
        Get
            Return _MyParent
        End Get
        Set(ByVal value As uMay)
            _MyParent = value
        End Set
    End Property

    <Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Public ColWidths() As Integer

    <Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Private ReadOnly Property ColWidth(ByVal index As Integer) As Integer

        Get
            ' A stored width of zero is returned unchanged, while any other width is widened by
            ' cColumn.hightScreen; for example, a stored 80 becomes 80 plus that offset.
            If ColWidths(index) = 0 Then
                Return ColWidths(index)
            Else
                Return ColWidths(index) + cColumn.hightScreen
            End If
        End Get

    End Property

#End Region

#Region "Data layout"

    Private Sub DataClear()

        ' A new table replaces any earlier one, so rows taken from the previous table no longer
        ' belong to _Data.
        _Data = New DataTable()
        _Data.Columns.Add("State", Type.GetType("System.String"))   'Trạng thái của dòng, nếu = "D" thì nghĩa là dòng đã bị xóa
        _Data.Columns.Add("STT", Type.GetType("System.String"))
        _Data.Columns.Add("MSVT", Type.GetType("System.String"))
        _Data.Columns.Add("TenVT", Type.GetType("System.String"))
        _Data.Columns.Add("DVTinh", Type.GetType("System.String"))
        _Data.Columns.Add("DinhMuc", Type.GetType("System.String"))
        _Data.Columns.Add("Gia", Type.GetType("System.String"))
        _Data.Columns.Add("SoCaTrenNam", Type.GetType("System.String"))  'Giá trị đang được lưu vào CSDL
        _Data.Columns.Add("HSPhu", Type.GetType("System.String"))  'Giá trị đang được lưu vào CSDL
        _Data.Columns.Add("ThanhTien", Type.GetType("System.String"))
        _Data.Columns.Add("Nhom", Type.GetType("System.String")) 'Nhóm vật tư   N,V,M,C
        _Data.Columns.Add("RowIndex", Type.GetType("System.Int32")) 'Vị trí của dòng
        _Data.Columns.Add("Height", Type.GetType("System.Int32")) 'Chiều cao của dòng
        _Data.Columns.Add("LastTime", Type.GetType("System.String"))
        _Data.Columns.Add("MoreInfo", Type.GetType("System.String"))
        'MoreInfo được dùng để chứa các thông tin bổ xung, hiện tại đang chứa 4 thông tin:
        '  Giá Nhân Công &  Giá Ca Máy & Tên Ca Máy & Số Ca Từ Giá Cơ Sở & STT Mã Hiệu CPXD
        _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
    End Sub

    ''' <summary>
    ''' The array fits Rows.Add only because its items follow the column order set in DataClear, so
    ''' reordering either side puts values in the wrong columns.
    ''' </summary>
    Private Function NewRowArr(ByVal iState As String, ByVal iSTT As String, ByVal iMSVT As String, ByVal iTenVT As String, ByVal iDVTinh As String, ByVal iDinhMuc As String, ByVal iGia As String, ByVal iSoCaTrenNam As String, ByVal iHSPhu As String, ByVal iThanhTien As String, ByVal iNhom As String, ByVal iRowIndex As Integer, ByVal iHeight As Integer, ByVal iLastTime As String, ByVal iMoreInfo As String) As Object()
        Return New Object() {iState, iSTT, iMSVT, iTenVT, iDVTinh, iDinhMuc, iGia, iSoCaTrenNam, iHSPhu, iThanhTien, iNhom, iRowIndex, iHeight, iLastTime, iMoreInfo}
    End Function

    <Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Public Property Data() As DataTable
        Set(ByVal value As DataTable)
            _Data = value
            If Not (_Data Is Nothing) Then
                Dim hasPK As Boolean = False
                ' A table with no key, or an empty key array, gets RowIndex as its key; a key it
                ' already has is kept, and Find then searches that key instead.
                If Not (_Data.PrimaryKey Is Nothing) Then
                    hasPK = (_Data.PrimaryKey.Length > 0)
                End If
                If Not hasPK Then
                    _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
                End If
            End If
        End Set
        Get
            Return _Data
        End Get
    End Property

    Private Property DataRow(ByVal RowIndex As Integer) As DataRow
        Get
            ' Find matches the key value, not a position in Rows, and returns Nothing when no row
            ' carries that RowIndex.
            Return _Data.Rows.Find(RowIndex)
        End Get
        Set(ByVal value As DataRow)
            Dim R As DataRow = _Data.Rows.Find(RowIndex)
        End Set

    End Property

    Private ReadOnly Property RowCount() As Integer

        Get
            If _Data Is Nothing Then
                Return 0
            Else
                Return _Data.Rows.Count
            End If
        End Get

    End Property

    Private ReadOnly Property LastRowIndex() As Integer

        Get
            If _Data Is Nothing Then
                Return -1
            Else
                If _Data.Rows.Count = 0 Then
                    Return -1
                Else
                    ' The result comes from the row count, not from stored RowIndex values: three
                    ' rows give 2, and an empty or missing table gives -1.
                    Return _Data.Rows.Count - 1
                End If
            End If

        End Get

    End Property

    Friend ReadOnly Property Cell(ByVal R As DataRow, ByVal ColumnIndex As Integer, ByVal RangeStr As String) As Range

        Get
            If R Is Nothing Then
                Return Nothing
            Else
                ' The text is read with an empty default, and FromStr receives row 0, the
                ' ColumnIndex and that text.
                Dim tmpStr As String = ToStr(R(ColumnIndex), "")
                Dim ResultRangeStr As New Range(-1, -1, 0, 0)
                ResultRangeStr.FromStr(0, ColumnIndex, tmpStr)
                Return ResultRangeStr
            End If

        End Get

    End Property

    Private Function PrevMayRow(ByVal RowIndex As Integer) As DataRow

        If _Data Is Nothing Then Return Nothing
        ' Sorting descending makes the first match the closest group M row at or above RowIndex.
        ' With M rows at 2 and 5, RowIndex 7 gives row 5, 5 gives row 5 itself, and 1 gives
        ' Nothing.
        Dim tmpDRs() As DataRow = _Data.Select("(RowIndex<=" & CStr(RowIndex) & ")AND(Nhom='M')", "RowIndex DESC")

        If tmpDRs Is Nothing Then Return Nothing
        ' Select returns an empty array when nothing matches, which this turns into Nothing.
        If tmpDRs.Length = 0 Then Return Nothing
        Return tmpDRs(0)

    End Function

#End Region

End Class
