' Partial definition of a Windows Forms user control that keeps a price grid's rows in a DataTable
' and exposes the row and column sizes used to lay it out. DataClear rebuilds the table with a
' fixed column order, and NewRowArr builds value arrays in that same order. RowIndex is the key
' that DataRow, RowCount and LastRowIndex use to look rows up and count them. FillAndDraw is the
' public entry that runs FillData and then Draw.
Option Explicit On
Option Strict On
Imports MiraLio.ConvertFont
Imports Telraren.QD79
Imports SpreadsheetGear

Partial Public Class GridGiaMQT
    Inherits System.Windows.Forms.UserControl
#Region "Use Parent"
    ''' <summary>
    ''' Declared WithEvents so that event handlers in the class can attach to these menu items with
    ''' Handles clauses.
    ''' </summary>
    Friend WithEvents mnu_LayGiaTBTuHMKhac As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_LoadGiaTBFromExcel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_DatGiaGocBangGiaTB As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_DatGiaGocBangGiaHT As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_LoadGiaFromDGE As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_TraLaiGiaGoc As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuGiaTBFromEtaCloud As System.Windows.Forms.ToolStripMenuItem

    Private _MyParent As uMayQT
    Friend Property MyParent() As uMayQT
        Get
            Return Me._MyParent
        End Get
        Set(ByVal value As uMayQT)
            Me._MyParent = value
        End Set
    End Property
#End Region
#Region "Col Info"
    Friend RowHeights() As Integer
    Public ColWidths() As Integer
    ''' <summary>
    ''' Zero marks a column with no width, so it is returned unchanged. Any other width gets
    ''' MiraLio.cColumn.hightScreen added, so a stored 80 becomes 80 plus that value.
    ''' </summary>
    Friend Default ReadOnly Property ColWidth(ByVal index As Integer) As Integer
        Get
            If Me.ColWidths(index) = 0 Then Return Me.ColWidths(index)
            Return Me.ColWidths(index) + MiraLio.cColumn.hightScreen
        End Get
    End Property

    ''' <summary>
    ''' Needs at least three entries in RowHeights. If the array is Nothing or shorter, this throws
    ''' instead of returning 0.
    ''' </summary>
    Public ReadOnly Property ReportHeaderHeight() As Integer
        Get
            Return Me.RowHeights(0) + Me.RowHeights(1) + Me.RowHeights(2)
        End Get
    End Property
    ''' <summary>
    ''' Reads the fourth entry, so RowHeights must hold at least four heights.
    ''' </summary>
    Public ReadOnly Property GroupHeaderHeight() As Integer
        Get
            Return Me.RowHeights(3)
        End Get
    End Property
#End Region
#Region "Data"

    ''' <summary>
    ''' Discards any earlier rows by putting a fresh table in _Data. Every column holds strings
    ''' except RowIndex and Height, which are Int32.
    ''' </summary>
    Private Sub DataClear()
        Me._Data = New DataTable
        Me._Data.Columns.Add("State", Type.GetType("System.String"))
        Me._Data.Columns.Add("STT", Type.GetType("System.String"))
        Me._Data.Columns.Add("MSVT", Type.GetType("System.String"))
        Me._Data.Columns.Add("MSDM", Type.GetType("System.String"))
        Me._Data.Columns.Add("TenVT", Type.GetType("System.String"))
        Me._Data.Columns.Add("DVTinh", Type.GetType("System.String"))
        Me._Data.Columns.Add("GiaGoc", Type.GetType("System.String"))
        Me._Data.Columns.Add("GiaTB", Type.GetType("System.String"))
        Me._Data.Columns.Add("HSGiaTB", Type.GetType("System.String"))
        Me._Data.Columns.Add("GiaTBxHS", Type.GetType("System.String"))
        Me._Data.Columns.Add("BuGiaNG", Type.GetType("System.String"))
        Me._Data.Columns.Add("BuGiaNC", Type.GetType("System.String"))
        Me._Data.Columns.Add("BuGiaNL", Type.GetType("System.String"))
        Me._Data.Columns.Add("BuGia", Type.GetType("System.String"))
        Me._Data.Columns.Add("GiaHT", Type.GetType("System.String"))
        Me._Data.Columns.Add("LoaiHP", Type.GetType("System.String"))
        Me._Data.Columns.Add("LVL", Type.GetType("System.String"))
        Me._Data.Columns.Add("Nhom", Type.GetType("System.String"))
        Me._Data.Columns.Add("RowIndex", Type.GetType("System.Int32"))
        Me._Data.Columns.Add("Height", Type.GetType("System.Int32"))
        Me._Data.Columns.Add("LastTime", Type.GetType("System.String"))
        Me._Data.Columns.Add("MoreInfo", Type.GetType("System.String"))
        Me._Data.Columns.Add("TLRowIndexes", Type.GetType("System.String"))
        ' Making RowIndex the primary key is what lets Rows.Find work. Adding a second row with
        ' the same RowIndex throws a ConstraintException.
        Me._Data.PrimaryKey = New DataColumn() {Me._Data.Columns("RowIndex")}
    End Sub

    ''' <summary>
    ''' Values are placed by position, so the order of parameters must stay the same as the column
    ''' order in DataClear. Adding a column there means adding it here at the same place.
    ''' </summary>
    Private Function NewRowArr(ByVal zState As String, ByVal zSTT As String, ByVal zMSVT As String, ByVal zMSDM As String _
                , ByVal zTenVT As String, ByVal zDVTinh As String, ByVal zGiaGoc As String, ByVal zGiaTB As String _
                , ByVal zHSGiaTB As String, ByVal zGiaTBxHS As String, ByVal zBuGiaNG As String, ByVal zBuGiaNC As String _
                , ByVal zBuGiaNL As String, ByVal zBuGia As String, ByVal zGiaHT As String, ByVal zLoaiHP As String _
                , ByVal zLVL As String, ByVal zNhom As String, ByVal zRowIndex As Integer, ByVal zHeight As Integer _
                , ByVal zLastTime As String, ByVal zMoreInfo As String, ByVal zTLRowIndexes As String) As Object()
        Return (New Object() {zState, zSTT, zMSVT, zMSDM, zTenVT, zDVTinh, zGiaGoc, zGiaTB _
                , zHSGiaTB, zGiaTBxHS, zBuGiaNG, zBuGiaNC, zBuGiaNL, zBuGia, zGiaHT, zLoaiHP _
                , zLVL, zNhom, zRowIndex, zHeight, zLastTime, zMoreInfo, zTLRowIndexes})
    End Function

    Private Property DataRow(ByVal RowIndex As Integer) As DataRow
        Get
            ' Looks the row up by its RowIndex key, not by its position in the table, and returns
            ' Nothing when no row has that key.
            Return Me._Data.Rows.Find(RowIndex)
        End Get
        Set(ByVal value As DataRow)
            Dim dr As DataRow = Me._Data.Rows.Find(RowIndex)
        End Set
    End Property

    Private ReadOnly Property RowCount() As Integer
        Get
            ' Returns 0 before DataClear has created the table, instead of failing.
            If Me._Data Is Nothing Then Return 0
            Return Me._Data.Rows.Count
        End Get
    End Property

    ''' <summary>
    ''' Returns -1 for no table or an empty table. It is worked out from the row count, so it equals
    ''' the highest RowIndex only when rows are numbered 0, 1, 2 and so on without gaps.
    ''' </summary>
    Friend ReadOnly Property LastRowIndex() As Integer
        Get
            If Me._Data Is Nothing Then Return -1
            If Me._Data.Rows.Count = 0 Then Return -1
            Return Me._Data.Rows.Count - 1
        End Get
    End Property
#End Region


    Public Sub FillAndDraw()
        ' The order matters: Draw runs only after FillData has returned.
        Me.FillData()
        Me.Draw()
    End Sub


End Class
