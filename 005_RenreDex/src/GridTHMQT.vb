' Holds the state behind a grid user control: a DataTable of rows keyed by RowIndex, arrays of row
' heights and column widths, and a Boolean flag kept in the application's shared property store.
' DataClear builds the empty table schema, and NewRowArr packs one row's values in the same column
' order. The Data property accepts an outside table and gives it a RowIndex key if it has none.
' Row lookups go through Rows.Find, so that key must exist before DataRow is read. LastRowIndex
' and the header-height properties turn the table and the height array into grid positions offset
' by StartDataRow.
Imports MiraLio
Partial Public Class GridTHMQT
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Controls are declared WithEvents, so their events can be wired to handlers with Handles
    ''' clauses.
    ''' </summary>
    Friend WithEvents chk_HienKLTC As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienKLDM As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienKLHS As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienKLVT As System.Windows.Forms.CheckBox
    Friend WithEvents pn_KL_Chks As System.Windows.Forms.Panel
    Friend WithEvents chk_HienGHT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienGTB As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienGG As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienKL As System.Windows.Forms.CheckBox
    Friend WithEvents chk_AutoHideAHCot As System.Windows.Forms.CheckBox
    Friend WithEvents chk_AutoChangeColumnHeader As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents txt_Focus As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents pn_ShowHideColumns As System.Windows.Forms.Panel
    Friend WithEvents pn_CLGTB_Chks As System.Windows.Forms.Panel
    Friend WithEvents chk_HienCLGTB As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pn_GHT_Chks As System.Windows.Forms.Panel
    Friend WithEvents pn_GTB_Chks As System.Windows.Forms.Panel
    Friend WithEvents pn_GG_Chks As System.Windows.Forms.Panel
    Friend WithEvents mnu_BangDayDu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents pn_BuGia_Chks As System.Windows.Forms.Panel
    Friend WithEvents chk_HienBuGia_BG As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienBuGia_TT As System.Windows.Forms.CheckBox
    Friend WithEvents chk_HienBuGia As System.Windows.Forms.CheckBox
    Friend WithEvents mnu_BangGiaHTDayDu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BangBuGia As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_BangGiaTB_BuGia As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_ChiHienVTCoCL As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Backing field for MyParent; the property only reads and writes it.
    ''' </summary>
    Private _MyParent As uMayQT
    Friend Property MyParent As uMayQT
        Get
            Return _MyParent
        End Get
        Set(value As uMayQT)
            _MyParent = value
        End Set
    End Property

    ''' <summary>
    ''' Grid row number where the first data row goes; LastRowIndex adds the table's row count to
    ''' it.
    ''' </summary>
    Friend StartDataRow As Integer
    ''' <summary>
    ''' Header row heights by position: entries 0 to 2 sum to ReportHeaderHeight and entries 3 to 4
    ''' to GroupHeaderHeight, so the array needs at least five entries.
    ''' </summary>
    Friend RowHeights() As Integer
    ''' <summary>
    ''' Raw column widths, read through the default ColWidth property, which adjusts each nonzero
    ''' width.
    ''' </summary>
    Public ColWidths() As Integer

    Friend Property ChiHienVTCoCL As Boolean
        Get
            ' Reads return False when no store is loaded, so callers can query this before
            ' AppMain.MyGD is set.
            If AppMain.MyGD Is Nothing Then Return False
            If AppMain.MyGD.getProperties Is Nothing Then Return False
            ' The value is kept under the key THM.ChiHienVTCoCL, and ToBool turns it into a
            ' Boolean with False as the fallback.
            Return BrameNix.Converts.ToBool(AppMain.MyGD.getProperties("THM.ChiHienVTCoCL", False), False)
        End Get
        Set(value As Boolean)
            ' Writes with no store are dropped, leaving both the value and AppMain.DA.Changed
            ' untouched.
            If AppMain.MyGD Is Nothing Then Exit Property
            If AppMain.MyGD.getProperties Is Nothing Then Exit Property
            ' Saved as the Boolean's string form, True or False, which the getter's ToBool reads
            ' back; the next line then flags the data as modified.
            AppMain.MyGD.getProperties("THM.ChiHienVTCoCL") = value.ToString
            AppMain.DA.Changed = True
        End Set
    End Property

    ''' <summary>
    ''' Default property, so grid(i) gives the drawn width of column i. A zero width stays zero; any
    ''' other width gets cColumn.hightScreen added, so a stored 80 becomes 80 plus that amount.
    ''' </summary>
    Friend Default ReadOnly Property ColWidth(ByVal index As Integer) As Integer
        Get
            If ColWidths(index) = 0 Then Return ColWidths(index)
            Return ColWidths(index) + cColumn.hightScreen
        End Get
    End Property
    ''' <summary>
    ''' Sum of the first three row heights; for example, 20, 18 and 18 give 56.
    ''' </summary>
    Public ReadOnly Property ReportHeaderHeight As Integer
        Get
            Return RowHeights(0) + _
            RowHeights(1) + _
            RowHeights(2)
        End Get
    End Property
    ''' <summary>
    ''' Sum of row heights 3 and 4, the two entries after the report header rows.
    ''' </summary>
    Public ReadOnly Property GroupHeaderHeight As Integer
        Get
            Return RowHeights(3) + _
            RowHeights(4)
        End Get
    End Property

#Region "Data"

    Private _Data As DataTable
    ''' <summary>
    ''' Replaces the table with a new empty one. The column order here must match the value order in
    ''' NewRowArr, because a row array is matched to columns by position.
    ''' </summary>
    Private Sub DataClear()
        _Data = New DataTable
        _Data.Columns.Add("State", Type.GetType("System.String"))
        _Data.Columns.Add("STT", Type.GetType("System.Int32"))
        _Data.Columns.Add("MSVT", Type.GetType("System.String"))
        _Data.Columns.Add("MSDM", Type.GetType("System.String"))
        _Data.Columns.Add("TenVT", Type.GetType("System.String"))
        _Data.Columns.Add("DVTinh", Type.GetType("System.String"))

        _Data.Columns.Add("KLTC", Type.GetType("System.Double"))
        _Data.Columns.Add("KLDM", Type.GetType("System.Double"))
        _Data.Columns.Add("KLHS", Type.GetType("System.Double"))
        _Data.Columns.Add("KLVT", Type.GetType("System.Double"))

        _Data.Columns.Add("GiaGoc", Type.GetType("System.Double"))
        _Data.Columns.Add("TTGiaGoc", Type.GetType("System.Double"))

        _Data.Columns.Add("GiaTB", Type.GetType("System.Double"))
        _Data.Columns.Add("TTGiaTB", Type.GetType("System.Double"))
        _Data.Columns.Add("CLGiaTB", Type.GetType("System.Double"))
        _Data.Columns.Add("TTCLGiaTB", Type.GetType("System.Double"))
        _Data.Columns.Add("HSGiaTB", Type.GetType("System.Double"))

        _Data.Columns.Add("GiaTBxHS", Type.GetType("System.Double"))
        _Data.Columns.Add("TTGiaTBxHS", Type.GetType("System.Double"))
        _Data.Columns.Add("CLGiaTBxHS", Type.GetType("System.Double"))
        _Data.Columns.Add("TTCLGiaTBxHS", Type.GetType("System.Double"))

        _Data.Columns.Add("BuGia", Type.GetType("System.Double"))
        _Data.Columns.Add("TTBuGia", Type.GetType("System.Double"))

        _Data.Columns.Add("GiaHT", Type.GetType("System.Double"))
        _Data.Columns.Add("TTGiaHT", Type.GetType("System.Double"))
        _Data.Columns.Add("CLGiaHT", Type.GetType("System.Double"))
        _Data.Columns.Add("TTCLGiaHT", Type.GetType("System.Double"))

        _Data.Columns.Add("LoaiHP", Type.GetType("System.String"))
        _Data.Columns.Add("LVL", Type.GetType("System.String"))

        _Data.Columns.Add("RowIndex", Type.GetType("System.Int32"))
        _Data.Columns.Add("Height", Type.GetType("System.Int32"))
        _Data.Columns.Add("LastTime", Type.GetType("System.String"))
        _Data.Columns.Add("MoreInfo", Type.GetType("System.String"))
        _Data.Columns.Add("TLRowIndex", Type.GetType("System.Int32"))

        ' RowIndex is the key that Rows.Find searches in DataRow, and adding two rows with the
        ' same RowIndex raises a ConstraintException.
        _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
    End Sub
    ''' <summary>
    ''' Packs one row's values into an object array in the column order that DataClear builds, 34
    ''' values in all. It only builds the array and does not add it to any table.
    ''' </summary>
    Private Function NewRowArr(ByVal iState As String, _
                          ByVal iSTT As String, _
                          ByVal iMSVT As String, _
                          ByVal iMSDM As String, _
                          ByVal iTenVT As String, _
                          ByVal iDVTinh As String, _
                          ByVal iKLTC As Double, _
                          ByVal iKLDM As Double, _
                          ByVal iKLHS As Double, _
                          ByVal iKLVT As Double, _
                          ByVal iGiaGoc As Double, _
                          ByVal iTTGiaGoc As Double, _
                          ByVal iGiaTB As Double, _
                          ByVal iTTGiaTB As Double, _
                          ByVal iCLGiaTB As Double, _
                          ByVal iTTCLGiaTB As Double, _
                          ByVal iHSGiaTB As Double, _
                          ByVal iGiaTBxHS As Double, _
                          ByVal iTTGiaTBxHS As Double, _
                          ByVal iCLGiaTBxHS As Double, _
                          ByVal iTTCLGiaTBxHS As Double, _
                          ByVal iBuGia As Double, _
                          ByVal iTTBuGia As Double, _
                          ByVal iGiaHT As Double, _
                          ByVal iTTGiaHT As Double, _
                          ByVal iCLGiaHT As Double, _
                          ByVal iTTCLGiaHT As Double, _
                          ByVal iLoaiHP As String, _
                          ByVal iLVL As String, _
                          ByVal iRowIndex As Integer, _
                          ByVal iHeight As Integer, _
                          ByVal iLastTime As String, _
                          ByVal iMoreInfo As String, _
                          ByVal iTLRowIndex As Integer) As Object()
        Dim row() As Object = {iState, _
                          iSTT, _
                          iMSVT, _
                          iMSDM, _
                          iTenVT, _
                          iDVTinh, _
                          iKLTC, _
                          iKLDM, _
                          iKLHS, _
                          iKLVT, _
                          iGiaGoc, _
                          iTTGiaGoc, _
                          iGiaTB, _
                          iTTGiaTB, _
                          iCLGiaTB, _
                          iTTCLGiaTB, _
                          iHSGiaTB, _
                          iGiaTBxHS, _
                          iTTGiaTBxHS, _
                          iCLGiaTBxHS, _
                          iTTCLGiaTBxHS, _
                          iBuGia, _
                          iTTBuGia, _
                          iGiaHT, _
                          iTTGiaHT, _
                          iCLGiaHT, _
                          iTTCLGiaHT, _
                          iLoaiHP, _
                          iLVL, _
                          iRowIndex, _
                          iHeight, _
                          iLastTime, _
                          iMoreInfo, _
                          iTLRowIndex}
        Return row
    End Function

    Public Property Data As DataTable
        Get
            Return _Data
        End Get
        Set(value As DataTable)
            ' The incoming table is taken as it is, and a Nothing value clears the current table.
            _Data = value
            If _Data Is Nothing Then Exit Property
            Dim hasKey As Boolean = False
            If _Data.PrimaryKey IsNot Nothing Then hasKey = _Data.PrimaryKey.Length > 0
            ' A table that already has a primary key keeps it, and Rows.Find then searches that
            ' key instead of RowIndex.
            If hasKey Then Exit Property
            ' Needs a RowIndex column, which lets DataRow lookups work on tables not built by
            ' DataClear.
            _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
        End Set
    End Property
    Private Property DataRow(ByVal RowIndex As Integer) As DataRow
        Get
            ' Returns Nothing when no row has that RowIndex.
            Return _Data.Rows.Find(RowIndex)
        End Get
        Set(value As DataRow)
            Dim aRow As DataRow = _Data.Rows.Find(RowIndex)
        End Set
    End Property
    Private ReadOnly Property RowCount As Integer
        Get
            ' Zero before any table is assigned, so callers need no null check.
            If _Data Is Nothing Then Return 0
            Return _Data.Rows.Count
        End Get
    End Property
    ''' <summary>
    ''' Grid index of the last data row: StartDataRow 5 with 3 rows gives 5 + 3 - 1 = 7.
    ''' </summary>
    Friend ReadOnly Property LastRowIndex As Integer
        Get
            If _Data Is Nothing Then Return -1
            ' -1 stands for no data rows, both when the table is empty and when no table is
            ' assigned.
            If _Data.Rows.Count = 0 Then Return -1
            Return StartDataRow + _Data.Rows.Count - 1
        End Get
    End Property
#End Region

End Class
