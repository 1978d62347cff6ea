' A Windows Forms user control that keeps its grid rows in a DataTable of text columns keyed by an
' integer RowIndex column. The shared table _Data is built empty by DataClear or supplied through
' Data, and the setter adds the RowIndex key when the table has none. Lookups such as DataRow,
' PrevMayRow and Cell read this table. DataRow reads _Data without a null check, so a table must
' be set before it is used.
Imports MiraLio.WelroVan
Imports RenreDex.GridTinhGiaNC
Imports MiraLio
Imports BrameNix


Partial Public Class GridTinhGiaMQT
    Inherits System.Windows.Forms.UserControl

#Region "Thuộc tính"
    Friend Property MyParent As uMayQT
    ''' <summary>
    ''' Raw column widths, read through the default Item property, which adjusts them.
    ''' </summary>
    Public ColWidths() As Integer

#Region "    Property: ColWidth  "
    Friend Default ReadOnly Property Item(index As Integer) As Integer
        Get
            ' A zero width is returned unchanged; any other width gets cColumn.hightScreen added,
            ' so a width of 50 comes back as 50 plus that value.
            If ColWidths(index) = 0 Then Return ColWidths(index)
            Return ColWidths(index) + cColumn.hightScreen
        End Get
    End Property

#End Region
#End Region

#Region "Xử lý dữ liệu"
    Private _Data As DataTable

    Private Sub DataClear()
        _Data = New DataTable
        _Data.Columns.Add("State", GetType(String))
        _Data.Columns.Add("STT", GetType(String))
        _Data.Columns.Add("MSVT", GetType(String))
        _Data.Columns.Add("TenVT", GetType(String))
        _Data.Columns.Add("DVTinh", GetType(String))
        _Data.Columns.Add("DinhMuc", GetType(String))
        _Data.Columns.Add("Gia", GetType(String))
        _Data.Columns.Add("SoCaTrenNam", GetType(String))
        _Data.Columns.Add("HSPhu", GetType(String))
        _Data.Columns.Add("ThanhTien", GetType(String))
        _Data.Columns.Add("Nhom", GetType(String))
        _Data.Columns.Add("RowIndex", GetType(Integer))
        _Data.Columns.Add("Height", GetType(Integer))
        _Data.Columns.Add("LastTime", GetType(String))
        _Data.Columns.Add("MoreInfo", GetType(String))
        ' Keying on RowIndex is what lets Rows.Find look up rows, and a second row with an
        ' existing RowIndex is rejected with a constraint error.
        _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
    End Sub
    Private Function NewRowArr(iState As String, iSTT As String _
                               , iMSVT As String, iTenVT As String, iDVTinh As String _
                               , iDinhMuc As String, iGia As String _
                               , iSoCaTrenNam As String _
                               , iHSPhu As String _
                               , iThanhTien As String _
                               , iNhom As String _
                               , iRowIndex As Integer, iHeight As Integer _
                               , iLastTime As String _
                               , iMoreInfo As String) As Object()
        ' The element order matches the column order added in DataClear, so the array lines up
        ' with a row's item values.
        Return New Object() {iState, iSTT, iMSVT, iTenVT, iDVTinh _
                             , iDinhMuc, iGia _
                             , iSoCaTrenNam _
                             , iHSPhu _
                             , iThanhTien _
                             , iNhom _
                             , iRowIndex, iHeight _
                             , iLastTime _
                             , iMoreInfo}
    End Function
    Public Property Data As DataTable
        Get
            Return _Data
        End Get
        Set(value As DataTable)
            _Data = value
            If _Data IsNot Nothing Then
                Dim HasKey As Boolean = False
                ' An existing key is kept; only a table with no key columns is keyed on RowIndex.
                If _Data.PrimaryKey IsNot Nothing Then HasKey = _Data.PrimaryKey.Length > 0
                If Not HasKey Then
                    _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
                End If
            End If
        End Set
    End Property
    Private Property DataRow(RowIndex As Integer) As DataRow
        Get
            ' Finds the row by its RowIndex key value and returns Nothing when no row has that
            ' key.
            Return _Data.Rows.Find(RowIndex)
        End Get
        Set(value As DataRow)
            Dim Ro As DataRow = _Data.Rows.Find(RowIndex)
        End Set
    End Property
    Private ReadOnly Property RowCount As Integer
        Get
            If _Data Is Nothing Then Return 0
            Return _Data.Rows.Count
        End Get
    End Property
    Private ReadOnly Property LastRowIndex As Integer
        Get
            If _Data Is Nothing Then Return -1
            If _Data.Rows.Count = 0 Then Return -1
            ' A position, not a RowIndex value: five rows give 4, and a missing or empty table
            ' gives -1.
            Return _Data.Rows.Count - 1
        End Get
    End Property
    Friend ReadOnly Property Cell(R As DataRow, ColumnIndex As Integer, RangeStr As String) As Range
        Get
            ' Reads the value in column ColumnIndex as text and parses it into a Range that starts
            ' as (-1, -1, 0, 0), with FromStr given row 0 and that column.
            If R Is Nothing Then Return Nothing
            Dim RangeStrI As String
            RangeStrI = Converts.ToStr(R(ColumnIndex), "")
            Dim CurR As New Range(-1, -1, 0, 0)
            CurR.FromStr(0, ColumnIndex, RangeStrI)
            Return CurR
        End Get
    End Property
    Private Function PrevMayRow(RowIndex As Integer) As DataRow
        If _Data Is Nothing Then Return Nothing
        ' The filter includes the given row itself, and the descending sort puts the nearest match
        ' first. With Nhom 'M' rows at RowIndex 2 and 7, asking for 5 gives row 2, and asking for
        ' 7 gives row 7. No match returns Nothing.
        Dim rs() As DataRow = _Data.Select("(RowIndex<=" & RowIndex & ")AND(Nhom='M')", "RowIndex DESC")
        If rs Is Nothing Then Return Nothing
        If rs.Length = 0 Then Return Nothing
        Return rs(0)
    End Function

#End Region

#Region "Các control"
    ''' <summary>
    ''' WithEvents lets handlers bind to these controls with Handles clauses.
    ''' </summary>
    Public WithEvents txt_Focus As TextBox
    Friend WithEvents pn_Right As Panel
    Public WithEvents VScrollBar1 As VScrollBar
    Friend WithEvents CMS_Grid As ContextMenuStrip
    Friend WithEvents Pic_Main As PictureBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents mnu_NCThem As ToolStripMenuItem
    Friend WithEvents mnu_NCXoa As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents mnu_NLThem As ToolStripMenuItem
    Friend WithEvents mnu_NLXoa As ToolStripMenuItem
    Friend WithEvents chk_HienMSVT As CheckBox
    Friend WithEvents chk_TuTinhGiaNC As CheckBox
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents mnu_TDNL As ToolStripMenuItem
    Friend WithEvents mnu_SP As ToolStripSeparator
    Friend WithEvents mnu_ReportErr As ToolStripMenuItem
    Friend WithEvents mnu_CopyDMMay As ToolStripMenuItem
    Friend WithEvents mnu_PasteDMMay As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents mnu_CachTinhGiaHTTL As ToolStripMenuItem
    Friend WithEvents ucs_LuongNCs As uComboSelect
    Friend WithEvents ucs_DMHaoPhi As uComboSelect
    Friend WithEvents chk_ApDungTT062016TTBXD As CheckBox
    Friend WithEvents mnu_LoadGiaNL As ToolStripMenuItem

#End Region
End Class
