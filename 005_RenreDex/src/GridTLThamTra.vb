' Keeps the rows of a custom-drawn grid in a DataTable and provides the row editing behind it:
' adding, inserting, removing and looking up rows. Each row's position is stored in its RowIndex
' column rather than in table order, so lookups go through DataTable.Select on that column. Every
' insert or remove first renumbers the neighbouring rows so the indices stay contiguous and
' unique, then commits with AcceptChanges. RowInsert is the user-facing entry point: it picks a
' position from the current selection, calls RowAdd, and then rebuilds the scroll bar and redraws.
Imports MiraLio.WelroVan

Imports System.Runtime.InteropServices

Partial Friend Class GridTLThamTra
    Inherits System.Windows.Forms.UserControl

#Region "Const Area"

    Dim _MyParent As uTienLuongThamTra
    Public Property MyParent As uTienLuongThamTra
        Get
            Return _MyParent
        End Get
        Set(value As uTienLuongThamTra)
            _MyParent = value
        End Set
    End Property

    Dim _MyForm As frmThamTra
    Public Property MyForm As frmThamTra
        Get
            Return _MyForm
        End Get
        Set(value As frmThamTra)
            _MyForm = value
        End Set
    End Property

    ''' <summary>
    ''' Adds up RowHeights entries 0 to 2. GroupHeaderHeight adds up entries 3 and 4, so between
    ''' them they cover the five leading rows that come before StartRow.
    ''' </summary>
    Public ReadOnly Property ReportHeaderHeight() As Integer
        Get
            Return RowHeights(0) + RowHeights(1) + RowHeights(2)
        End Get
    End Property
    Public ReadOnly Property GroupHeaderHeight() As Integer
        Get
            Return RowHeights(3) + RowHeights(4)
        End Get
    End Property

    Public RowHeaderWidth As Integer = 27
    Public ColumnHeaderHeight As Integer = 18

    ''' <summary>
    ''' Chiều cao của dòng khi không có giá trị
    ''' </summary>
    Public DefaultRowHeight As Integer = 20

    ''' <summary>
    ''' A table assigned here replaces the rows wholesale, and it needs at least the RowIndex and
    ''' MSCV columns. Every lookup below filters or sorts on RowIndex, and the code-block searches
    ''' read MSCV.
    ''' </summary>
    Dim _Data As DataTable = New DataTable
    Public Property Data As DataTable
        Get
            Return _Data
        End Get
        Set(value As DataTable)
            _Data = value
        End Set
    End Property

    ''' <summary>
    ''' Dữ liệu NewRowArr phải cùng cấu trúc DB
    ''' </summary>
    Friend Sub DataClear()
        ' Rebuilds an empty table with 37 columns. Rows are added as positional object arrays from
        ' NewRowArr, so this column order and NewRowArr's argument order must change together.
        ' RowIndex and Height are Int32 and every other column is text.
        _Data = New DataTable
        _Data.Columns.Add("State", Type.GetType("System.String"))
        _Data.Columns.Add("STT", Type.GetType("System.String"))
        _Data.Columns.Add("MSCV", Type.GetType("System.String"))
        _Data.Columns.Add("TenCV", Type.GetType("System.String"))
        _Data.Columns.Add("DVTinh", Type.GetType("System.String"))
        _Data.Columns.Add("TenCK", Type.GetType("System.String"))
        _Data.Columns.Add("SoCK", Type.GetType("System.String"))
        _Data.Columns.Add("Dai", Type.GetType("System.String"))
        _Data.Columns.Add("Rong", Type.GetType("System.String"))
        _Data.Columns.Add("Cao", Type.GetType("System.String"))
        _Data.Columns.Add("HSPhu", Type.GetType("System.String"))
        _Data.Columns.Add("KLPhu", Type.GetType("System.String"))
        _Data.Columns.Add("KL", Type.GetType("System.String"))
        _Data.Columns.Add("DGVL", Type.GetType("System.String"))
        _Data.Columns.Add("DGVLp", Type.GetType("System.String"))
        _Data.Columns.Add("DGNC", Type.GetType("System.String"))
        _Data.Columns.Add("DGM", Type.GetType("System.String"))
        _Data.Columns.Add("GTVL", Type.GetType("System.String"))
        _Data.Columns.Add("GTVLp", Type.GetType("System.String"))
        _Data.Columns.Add("GTNC", Type.GetType("System.String"))
        _Data.Columns.Add("GTM", Type.GetType("System.String"))
        _Data.Columns.Add("HSVL", Type.GetType("System.String"))
        _Data.Columns.Add("HSNC", Type.GetType("System.String"))
        _Data.Columns.Add("HSM", Type.GetType("System.String"))
        _Data.Columns.Add("RowIndex", Type.GetType("System.Int32"))
        _Data.Columns.Add("Height", Type.GetType("System.Int32"))

        _Data.Columns.Add("TenTinh", Type.GetType("System.String"))
        _Data.Columns.Add("TenDG", Type.GetType("System.String"))
        _Data.Columns.Add("DG_Goc", Type.GetType("System.String"))
        _Data.Columns.Add("DG_TB", Type.GetType("System.String"))
        _Data.Columns.Add("DG_HT", Type.GetType("System.String"))
        _Data.Columns.Add("VTs", Type.GetType("System.String"))
        _Data.Columns.Add("TienDo", Type.GetType("System.String"))
        _Data.Columns.Add("DGChietTinh", Type.GetType("System.String"))

        _Data.Columns.Add("Infos", Type.GetType("System.String"))
        _Data.Columns.Add("Nhom", Type.GetType("System.String"))
        _Data.Columns.Add("MoreInfo", Type.GetType("System.String"))
    End Sub

    ''' <summary>
    ''' Returns its arguments unchanged in column order. iField3 therefore ends up in the Nhom
    ''' column.
    ''' </summary>
    Friend Shared Function NewRowArr(ByVal iState As String, ByVal iSTT As String, ByVal iMSCV As String, ByVal iTenCV As String, ByVal iDVTinh As String, ByVal iTenCK As String, ByVal iSoCK As String, ByVal iDai As String, ByVal iRong As String, ByVal iCao As String, ByVal iHSPhu As String, ByVal iKLPhu As String, ByVal iKL As String, ByVal iDGVL As String, ByVal iDGVLp As String, ByVal iDGNC As String, ByVal iDGM As String, ByVal iGTVL As String, ByVal iGTVLp As String, ByVal iGTNC As String, ByVal iGTM As String, ByVal iHSVL As String, ByVal iHSNC As String, ByVal iHSM As String, ByVal iRowIndex As Integer, ByVal iHeight As Integer, ByVal iTenTinh As String, ByVal iTenDG As String, ByVal iDG_Goc As String, ByVal iDG_TB As String, ByVal iDG_HT As String, ByVal iVTs As String, ByVal iTienDo As String, ByVal iDGChietTinh As String, ByVal iInfos As String, ByVal iField3 As String, ByVal iMoreInfo As String) As Object()
        Return {iState, iSTT, iMSCV, iTenCV, iDVTinh, iTenCK, iSoCK, iDai, iRong, iCao, iHSPhu, iKLPhu, iKL, iDGVL, iDGVLp, iDGNC, iDGM, iGTVL, iGTVLp, iGTNC, iGTM, iHSVL, iHSNC, iHSM, iRowIndex, iHeight, iTenTinh, iTenDG, iDG_Goc, iDG_TB, iDG_HT, iVTs, iTienDo, iDGChietTinh, iInfos, iField3, iMoreInfo}
    End Function

    Friend ReadOnly Property RowCount As Integer
        Get
            If _Data Is Nothing Then Return 0
            Return _Data.Rows.Count
        End Get
    End Property

    Private Property DataRow(ByVal RowIndex As Integer) As DataRow
        Get
            ' Finds the row by its RowIndex value, not by its position in the table. If no row has
            ' that index, the getter returns Nothing.
            Dim mRows() As DataRow = _Data.Select("RowIndex=" & RowIndex)
            If mRows Is Nothing Then Return Nothing
            If mRows.Length = 0 Then Return Nothing
            Return mRows(0)
        End Get
        Set(ByVal value As DataRow)
            ' Copies the whole ItemArray of the given row onto the first row with that RowIndex.
            ' When no row matches, nothing is written.
            Dim mRows() As DataRow = _Data.Select("RowIndex=" & RowIndex)
            If mRows IsNot Nothing Then
                If mRows.Length > 0 Then
                    mRows(0).ItemArray = value.ItemArray
                End If
            End If
        End Set
    End Property

    Friend ReadOnly Property LastRowIndex As Integer
        Get
            If _Data Is Nothing Then Return -1
            ' An empty filter selects every current row sorted ascending by RowIndex, so the last
            ' element holds the largest index. For example, rows 0, 1 and 2 give 2, and an empty
            ' table gives -1.
            Dim mRows() As DataRow = _Data.Select("", "RowIndex")
            If mRows Is Nothing Then Return -1
            If mRows.Length = 0 Then Return -1
            Return mRows(mRows.Length - 1)("RowIndex")
        End Get
    End Property

    Friend Function GetPrevCVIndex(ByVal RowIndex As Integer) As Integer
        If _Data Is Nothing Then Return -1
        If _Data.Rows.Count = 0 Then Return -1
        ' Takes the rows at or before RowIndex in ascending order, then walks them backwards to
        ' find the nearest row whose MSCV holds a value.
        Dim mRows() As DataRow = _Data.Select("RowIndex<=" & RowIndex, "RowIndex")
        If mRows Is Nothing Then Return -1
        If mRows.Length = 0 Then Return -1
        Dim mMSCV As String = ""
        Dim mRange As New Range(-1, -1, 0, 0)
        Dim mValue As String
        For i As Integer = mRows.Length - 1 To 0 Step -1
            mMSCV = BrameNix.Converts.ToStr(mRows(i)("MSCV"), "")
            ' The MSCV text is loaded into a Range, and the trimmed, upper-cased Value decides
            ' whether the row counts. Rows whose value is blank are skipped.
            mRange.FromStr(1, 1, mMSCV)
            mValue = BrameNix.Converts.ToStr(mRange.Value, "").Trim.ToUpper
            If mValue <> "" Then
                ' If the nearest non-blank code is HM, THM, * or T*, the search stops with -1
                ' instead of returning that row or looking further back.
                If mValue = "HM" Or mValue = "THM" Or mValue = "*" Or mValue = "T*" Then
                    Return -1
                End If
                Return mRows(i)("RowIndex")
            End If
        Next
        Return -1
    End Function

    Friend Function GetEndCVRowIndex(ByVal RowIndex As Integer) As Integer
        If _Data Is Nothing Then Return -1
        If _Data.Rows.Count = 0 Then Return -1
        ' Looks only at rows strictly after RowIndex, in ascending order. The first one whose MSCV
        ' value is non-blank marks where the next block starts.
        Dim mRows() As DataRow = _Data.Select("RowIndex>" & RowIndex, "RowIndex")
        If mRows Is Nothing Then Return -1
        If mRows.Length = 0 Then Return -1
        Dim mMSCV As String = ""
        Dim mRange As New Range(-1, -1, 0, 0)
        For i As Integer = 0 To mRows.Length - 1
            mMSCV = BrameNix.Converts.ToStr(mRows(i)("MSCV"), "")
            mRange.FromStr(1, 1, mMSCV)
            If BrameNix.Converts.ToStr(mRange.Value, "").Trim.ToUpper <> "" Then
                ' The block ends on the row just before the next code row. For example, if the
                ' next code is at row 7, the result is 6. When no later code row exists, the
                ' result is -1, not the last row.
                Return mRows(i)("RowIndex") - 1
            End If
        Next
        Return -1
    End Function

    Public Function RowAdd() As Integer
        ' LastRowIndex is -1 on an empty table, so the first appended row gets index 0.
        Dim mRowIndex As Integer = LastRowIndex + 1
        ' A new row is blank except for three things: HSVL, HSNC and HSM get 1, RowIndex gets the
        ' new index, and Height gets 0.
        Dim mArr() As Object = NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", 1, 1, 1, mRowIndex, 0, "", "", "", "", "", "", "", "", "", "", "")
        _Data.Rows.Add(mArr)
        _Data.AcceptChanges()
        Return mRowIndex
    End Function

    Public Sub RowAdd(ByVal RowIndex As Integer, Optional ByVal rCount As Integer = 1)
        If _Data.Rows.Count > 0 Then
            ' Existing rows at or after the insertion point are shifted up by rCount before any
            ' new row is added, so two rows never share an index. For example, with rows 0 to 4,
            ' RowAdd(2, 2) moves 2, 3 and 4 to 4, 5 and 6, then adds new rows 2 and 3.
            Dim mRows() As DataRow = _Data.Select("RowIndex>=" & RowIndex, "RowIndex")
            If mRows IsNot Nothing Then
                For i As Integer = 0 To mRows.Length - 1
                    With mRows(i)
                        .Item("RowIndex") = .Item("RowIndex") + rCount
                    End With
                Next
                mRows = Nothing
            End If
        End If
        ' LastRowIndex is read after the shift. A target beyond the end is pulled back to the next
        ' free index: inserting at 10 into rows 0 to 4 adds the new rows at 5 onwards.
        If RowIndex > LastRowIndex Then
            RowIndex = LastRowIndex + 1
        End If
        For i As Integer = 1 To rCount
            Dim mArr() As Object = NewRowArr("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", 1, 1, 1, RowIndex, 0, "", "", "", "", "", "", "", "", "", "", "")
            _Data.Rows.Add(mArr)
            RowIndex += 1
        Next
        _Data.AcceptChanges()
    End Sub

    Public Sub RowRemove(ByVal RowIndex As Integer, Optional ByVal rCount As Integer = 1)
        ' Deletes the rows whose indices fall in RowIndex to RowIndex+rCount-1 inclusive. Delete
        ' only marks them, so the next Select, which returns current rows only, no longer sees
        ' them.
        Dim mRows() As DataRow = _Data.Select("(RowIndex>=" & RowIndex & ") AND (RowIndex<=" & (RowIndex + rCount - 1) & ")", "RowIndex")
        If mRows IsNot Nothing Then
            For i As Integer = 0 To mRows.Length - 1
                mRows(i).Delete()
            Next
        End If
        ' Rows after the removed range move down by rCount to close the gap. For example,
        ' RowRemove(2, 2) on rows 0 to 6 deletes 2 and 3 and renumbers 4, 5 and 6 to 2, 3 and 4.
        mRows = _Data.Select("RowIndex>" & (RowIndex + rCount - 1), "RowIndex")
        If mRows IsNot Nothing Then
            For i As Integer = 0 To mRows.Length - 1
                With mRows(i)
                    .Item("RowIndex") = .Item("RowIndex") - rCount
                End With
            Next
            mRows = Nothing
        End If
        ' Committing here physically drops the rows marked deleted and clears the row states left
        ' by the edits.
        _Data.AcceptChanges()
    End Sub

    Friend Sub RowInsert(Optional ByVal NhieuDong As Boolean = False)
        Try
            If NhieuDong Then
                Using frm As New frmInsertRows
                    If frm.ShowDialog() <> DialogResult.OK Then
                        Return
                    End If
                    ' With Above chosen, the rows go in at the selected row and push it down.
                    ' Otherwise they go in just below it.
                    Dim mOffset As Integer = 1
                    If frm.Above Then
                        mOffset = 0
                    End If
                    RowAdd(RangeSelected.RowIndex + mOffset, frm.RowCount)
                End Using
            Else
                ' A single insert always goes at the selected row's index, which moves the
                ' selected row down by one.
                RowAdd(RangeSelected.RowIndex, 1)
            End If
            ' The scroll bar is rebuilt and the grid redrawn only after the data change, so both
            ' reflect the new row count.
            InitScrollBar(-1)
            Draw()
        Catch ex As Exception
            ' Any failure during the insert or the redraw is passed to the shared error reporter
            ' with a label naming this routine, and is not rethrown.
            BrameNix.mEEr.Report(ex, "GridTL.RowInsert", "", Nothing)
        End Try
    End Sub

#End Region

#Region "Draw Area"

    ''' <summary>
    ''' StartRow is 5, one past rows 0 to 4, whose heights make up the report and group headers.
    ''' </summary>
    Dim StartRow As Integer = 5

    Dim StartColumn As Integer = 0

    ''' <summary>
    ''' Three colours are kept, one for each price field: black for DG_Goc, blue for DG_TB and green
    ''' for DG_HT. They come from the shared system brushes.
    ''' </summary>
    Dim GiaGoc_Brush As SolidBrush = Brushes.Black
    Dim GiaTB_Brush As SolidBrush = Brushes.Blue
    Dim GiaHT_Brush As SolidBrush = Brushes.Green
#End Region

#Region "Controls Area"

    ''' <summary>
    ''' Child controls and menus are declared WithEvents so that their handlers can be attached with
    ''' Handles clauses.
    ''' </summary>
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Pic_ExpandBG As System.Windows.Forms.PictureBox
    Public WithEvents txt_Focus As System.Windows.Forms.TextBox
    Friend WithEvents Pic_Main As System.Windows.Forms.PictureBox
    Friend WithEvents CMS_Grid As System.Windows.Forms.ContextMenuStrip

    Friend WithEvents mnu_Cut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Copy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_Paste As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnu_RowInsert As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnu_RowRemove As System.Windows.Forms.ToolStripMenuItem

    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' This second context menu holds the OK, warning and error items plus a clear item, kept apart
    ''' from the main grid menu's cut, copy, paste and row items.
    ''' </summary>
    Friend WithEvents CMS_State As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuS_OK As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuS_Warnning As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuS_Error As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnus_Clear As System.Windows.Forms.ToolStripMenuItem

#End Region

End Class
