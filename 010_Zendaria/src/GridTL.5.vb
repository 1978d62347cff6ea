' Implements a text search over the grid's bound DataTable, plus the handlers for the grid's
' context menu and its column-visibility checkbox. A search runs from Find through the FindNext
' function, which builds a DataTable.Select filter with KeyWordsToSQL, FilterLike and FilterText.
' A hit moves the selection and redraws. All parts share _Data, which must have a RowIndex column,
' along with RangeSelected, StartRow and Draw. Rows 0 to 4 are outside the searchable and markable
' area. The state-marking menu items write State and Height into the DataTable rows of one whole
' work item before redrawing.
Imports SpreadsheetGear
Imports Zendaria.WelroVan
Imports Zendaria.SVAppsTracNghiem
Imports Zendaria.ZENDARIAFast
Imports Zendaria.EGlobVar
Imports Zendaria.Enums

Partial Class GridTL
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Doubles single quotes so the value can sit inside a quoted literal of a DataTable filter; it
    ''' is used for exact matches, where wildcards play no part.
    ''' </summary>
    Private Function FilterText(ByVal Value As String) As String
        Return Replace(Value, "'", "''")
    End Function

    ''' <summary>
    ''' Escapes a value for a LIKE pattern in DataTable filter syntax: [, ], * and % are wrapped in
    ''' brackets so they match literally instead of acting as wildcards, and quotes are doubled, so
    ''' "5%" becomes "5[%]".
    ''' </summary>
    Private Function FilterLike(ByVal Value As String) As String
        Dim SB As New System.Text.StringBuilder
        For Each C As Char In Value
            Select Case C
                Case "["c, "]"c, "*"c, "%"c : SB.Append("[").Append(C).Append("]")
                Case "'"c : SB.Append("''")
                Case Else : SB.Append(C)
            End Select
        Next
        Return SB.ToString()
    End Function

    ''' <summary>
    ''' Returns "" for a numeric column when the keyword does not parse as a Double in the invariant
    ''' culture, and the caller takes "" as no search. Otherwise the keyword text itself goes into
    ''' the expression. For text the keyword is split on commas: the first term is placed according
    ''' to Match, and each later non-empty term must appear anywhere, joined by AND. For example,
    ''' "be,tong" with Containts on TenCV gives "(TenCV LIKE '%be%')AND(TenCV LIKE '%tong%')".
    ''' </summary>
    Private Function KeyWordsToSQL(ByVal TenCot As String, ByVal KeyWords As String, ByVal IsNum As Boolean, ByVal Match As Enums.mEnums.FindMatchEnum) As String
        If IsNum Then
            Dim N As Double
            If Not Double.TryParse(KeyWords, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, N) Then KeyWordsToSQL = "" : Exit Function
            KeyWordsToSQL = "(" & TenCot & " = " & KeyWords & ")" : Exit Function
        End If

        Dim K As String() = Split(KeyWords, ",")
        Select Case Match
            ' Equals and the default case compare against the whole keyword, commas included; only
            ' the LIKE cases use the split terms.
            Case mEnums.FindMatchEnum.Equals : KeyWordsToSQL = "(" & TenCot & " = '" & FilterText(KeyWords) & "')"
            Case mEnums.FindMatchEnum.BeginWith
                KeyWordsToSQL = "(" & TenCot & " LIKE '" & FilterLike(K(0)) & "%')"
                If K.Length > 1 Then
                    For I As Integer = 1 To K.Length - 1
                        If K(I) <> "" Then KeyWordsToSQL &= "AND(" & TenCot & " LIKE '%" & FilterLike(K(I)) & "%')"
                    Next
                End If
            Case mEnums.FindMatchEnum.Containts
                KeyWordsToSQL = "(" & TenCot & " LIKE '%" & FilterLike(K(0)) & "%')"
                If K.Length > 1 Then
                    For I As Integer = 1 To K.Length - 1
                        If K(I) <> "" Then KeyWordsToSQL &= "AND(" & TenCot & " LIKE '%" & FilterLike(K(I)) & "%')"
                    Next
                End If
            Case mEnums.FindMatchEnum.EndWith
                KeyWordsToSQL = "(" & TenCot & " LIKE '%" & FilterLike(K(0)) & "')"
                If K.Length > 1 Then
                    For I As Integer = 1 To K.Length - 1
                        If K(I) <> "" Then KeyWordsToSQL &= "AND(" & TenCot & " LIKE '%" & FilterLike(K(I)) & "%')"
                    Next
                End If
            Case Else : KeyWordsToSQL = "(" & TenCot & " = '" & FilterText(KeyWords) & "')"
        End Select

    End Function

    ''' <summary>
    ''' Returns the RowIndex of the nearest matching row strictly beyond CurrentRowIndex in
    ''' Direction, or -1 when there is none. The loop runs at most twice, because an upward search
    ''' that finds nothing is retried once as a downward search.
    ''' </summary>
    Friend Function FindNext(ByVal KeyWord As String, ByVal ColIndex As Integer, ByVal CurrentRowIndex As Integer, _
                             ByVal Match As Enums.mEnums.FindMatchEnum, _
                             ByVal Direction As mEnums.VDirectionEnum) As Integer
        Try
            Dim LastRowIndex As Integer
            Dim DR() As DataRow
            Dim ColName As String, IsNum As Boolean
            Dim StrSQL As String

            Do
                If KeyWord = "" Then Return -1
                If ColIndex < 0 Then Return -1
                If _Data Is Nothing Then Return -1
                If _Data.Rows.Count = 0 Then Return -1
                LastRowIndex = Me.LastRowIndex
                ' At the last row going down nothing lies below, so -1 is returned. At row 0 going
                ' up, 0 is returned.
                If Direction = mEnums.VDirectionEnum.Down AndAlso CurrentRowIndex = LastRowIndex Then Return -1
                If Direction = mEnums.VDirectionEnum.Up AndAlso CurrentRowIndex = 0 Then Return 0

                ColName = ""
                IsNum = False
                ' Only these grid columns can be searched; STT is compared as a number and the
                ' rest as text, and any other column index gives -1.
                Select Case ColIndex
                    Case AppMain.iState : ColName = "State"
                    Case AppMain.iSTT : ColName = "STT" : IsNum = True
                    Case AppMain.iMSCV : ColName = "MSCV"
                    Case AppMain.iTenCV : ColName = "TenCV"
                    Case AppMain.iDVTinh : ColName = "DVTinh"
                    Case AppMain.iDGVL : ColName = "DGVL"
                    Case AppMain.iDGVLp : ColName = "DGVLp"
                    Case AppMain.iDGNC : ColName = "DGNC"
                    Case AppMain.iDGM : ColName = "DGM"
                End Select
                If ColName = "" Then Return -1

                StrSQL = KeyWordsToSQL(ColName, KeyWord, IsNum, Match)
                If StrSQL = "" Then Return -1
                ' A negative CurrentRowIndex adds no bound, so the whole table is searched.
                If CurrentRowIndex >= 0 Then
                    If Direction = mEnums.VDirectionEnum.Up Then StrSQL &= "AND(RowIndex<" & CurrentRowIndex & ")" _
                    Else : StrSQL &= "AND(RowIndex>" & CurrentRowIndex & ")"
                End If
                DR = _Data.Select(StrSQL, "RowIndex")

                ' When nothing lies above, the search switches to Down from row 0, so the first
                ' match below row 0 is returned instead of -1. On the second pass Direction is
                ' Down, so this block is skipped and the loop ends.
                If Direction = mEnums.VDirectionEnum.Up Then
                    If CurrentRowIndex > 0 Then
                        If DR Is Nothing Then
                            CurrentRowIndex = 0
                            Direction = mEnums.VDirectionEnum.Down
                            Continue Do
                        ElseIf DR.Length = 0 Then
                            CurrentRowIndex = 0
                            Direction = mEnums.VDirectionEnum.Down
                            Continue Do
                        End If
                    End If
                End If
                Exit Do
            Loop

            If DR Is Nothing Then Return -1
            If DR.Length = 0 Then Return -1

            ' Because the rows are sorted by RowIndex, the last element is the nearest match above
            ' and the first is the nearest below.
            If Direction = mEnums.VDirectionEnum.Up Then _
                Return Converts.ToInt(DR(DR.Length - 1)("RowIndex"), 0) _
            Else : Return Converts.ToInt(DR(0)("RowIndex"), 0)
        Catch ex As Exception
            ' Any error is reported through EEr and treated as no match.
            EEr.EEr.Report(ex, "GridTL.FindNext", "")
            Return -1
        End Try
    End Function

    Friend Sub FindNext(ByVal keyword As String)
        Find(keyword, mEnums.VDirectionEnum.Down)
    End Sub

    Friend Sub FindPrev(ByVal keyword As String)
        Find(keyword, mEnums.VDirectionEnum.Up)
    End Sub

    ''' <summary>
    ''' Searches the selected column for the keyword with Containts matching, starting from the
    ''' selection. It wraps around once, then moves the selection to the hit.
    ''' </summary>
    Friend Sub Find(ByVal keyword As String, ByVal Direction As mEnums.VDirectionEnum)
        If RangeSelected Is Nothing Then Exit Sub

        Dim CurrentRowIndex As Integer = RangeSelected.RowIndex
        ' From rows 0 to 4, a search down starts after row 4, so row 5 is searched too; a search
        ' up starts at row 5.
        If CurrentRowIndex < 5 Then CurrentRowIndex = If(Direction = mEnums.VDirectionEnum.Down, 4, 5)
        Dim time As Integer = 0
        Dim rowIndex As Integer

        Do
            rowIndex = FindNext(keyword, RangeSelected.ColumnIndex, CurrentRowIndex, mEnums.FindMatchEnum.Containts, Direction)

            ' The first miss wraps: a downward search restarts after row 4 and an upward one from
            ' LastRowIndex. A second miss in a row ends the search with an information message
            ' box.
            If rowIndex < 0 Then
                If time = 0 Then
                    time += 1
                    If Direction = mEnums.VDirectionEnum.Down Then
                        CurrentRowIndex = 4
                    ElseIf Direction = mEnums.VDirectionEnum.Up Then
                        CurrentRowIndex = LastRowIndex
                    End If
                Else
                    MsgBox("Không tìm thấy kết quả nào phù hợp.", MsgBoxStyle.Information)
                    Exit Do
                End If
            Else
                Dim _ROWINDEX As Integer = rowIndex
                Dim _COLINDEX As Integer = RangeSelected.ColumnIndex

                ' Replaces the selection with a single cell at the found row in the same column,
                ' so a multi-cell selection collapses; the rectangle is recomputed from the new
                ' range.
                RangeSelected = New Zendaria.WelroVan.Range(-1, -1, 0, 0)
                RangeSelected.RowIndex = _ROWINDEX
                RangeSelected.ColumnIndex = _COLINDEX
                RangeSelected.RowCount = 1
                RangeSelected.ColumnCount = 1
                RangeSelected.Rectangle = GetRectangle(RangeSelected)

                ' The lock flag is cleared and StartRow is set to the found row before Draw, so
                ' the redraw uses the match as its starting row.
                Lock_VScrollBar1_ValueChanged = False
                StartRow = _ROWINDEX
                Draw()
                time = 0
                Exit Do
            End If
        Loop

    End Sub

    Private Sub CMS_Grid_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CMS_Grid.Opening
        ' A one-shot flag: when it is set, this opening is cancelled and the flag is cleared, so
        ' the next opening goes through.
        If CMS_Grid_Opening_Cancel Then _
        CMS_Grid_Opening_Cancel = False : e.Cancel = True
    End Sub

    ''' <summary>
    ''' The sender's name selects the state written to every row of the work item around the
    ''' selected row; Clear writes "".
    ''' </summary>
    Private Sub mnuS_ssss_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnus_Clear.Click, mnuS_Error.Click, _
                                      mnuS_OK.Click, mnuS_Warnning.Click
        Try
            If RangeSelected Is Nothing Then Exit Sub
            ' Rows 0 to 4 are never marked, matching the search, which also works only after row
            ' 4.
            If RangeSelected.RowIndex <= 4 Then Exit Sub

            Dim State As String = "NoChange"
            Select Case sender.Name
                Case mnuS_OK.Name : State = "OK"
                Case mnuS_Warnning.Name : State = "Warnning"
                Case mnuS_Error.Name : State = "Error"
                Case mnus_Clear.Name : State = ""
            End Select
            If State = "NoChange" Then Exit Sub
            If _Data Is Nothing Then Exit Sub
            If _Data.Rows.Count = 0 Then Exit Sub

            ' The block runs from GetPrevCVIndex to GetEndCVRowIndex, and an end before the start
            ' is clamped so at least the start row is included. A start below 5 changes nothing,
            ' but the grid is still redrawn.
            Dim PrevCV_iRowIndex As Integer = GetPrevCVIndex(RangeSelected.RowIndex)
            Dim EndCV_iRowIndex As Integer = GetEndCVRowIndex(RangeSelected.RowIndex)
            If PrevCV_iRowIndex >= 5 Then
                If EndCV_iRowIndex < PrevCV_iRowIndex Then EndCV_iRowIndex = PrevCV_iRowIndex
                Dim DRs() As DataRow = _Data.Select("(RowIndex>=" & PrevCV_iRowIndex & ")AND(RowIndex<=" & EndCV_iRowIndex & ")", "RowIndex")
                If DRs Is Nothing Then Exit Sub
                If DRs.Length = 0 Then Exit Sub


                Dim DR As DataRow
                For Each DR In DRs
                    DR("State") = State

                    ' Height becomes 0 when the checkbox for that state is ticked and -1
                    ' otherwise; clearing always writes 0.
                    Select Case State
                        Case "OK" : DR("Height") = IIf(chkHienCV_Dung.Checked, 0, -1)
                        Case "Error" : DR("Height") = IIf(chkHienCV_Sai.Checked, 0, -1)
                        Case "Warnning" : DR("Height") = IIf(chkHienCV_ChuaTD.Checked, 0, -1)
                        Case "" : DR("Height") = 0
                    End Select
                Next
            End If

            ' Draw is reached only when nothing throws, since errors here are swallowed silently.
            Draw()
        Catch ex As Exception
        End Try

    End Sub

    Private Sub mnu_Cut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Cut.Click
        ' Cut and Paste redraw afterwards because they change cells, while Copy does not; errors
        ' in all three are dropped silently.
        Try
            Cut()
            Draw()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub mnu_Copy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Copy.Click
        Try
            Copy()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub mnu_Paste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_Paste.Click
        Try
            Paste()
            Draw()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub mnu_RowInsert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_RowInsert.Click
        RowInsert(False)
    End Sub

    Private Sub mnu_RowRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu_RowRemove.Click
        RowRemove()
    End Sub

    Private Sub chk_HienCotHS_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_HienCotHS.CheckedChanged
        Try
            ' Both arrays hold 24 widths and differ only in the last three, which are 50 when
            ' ticked and 0 otherwise, so those columns get no width.
            If chk_HienCotHS.Checked Then
                ColWidths = New Integer() {40, 35, 85, 540, 65, 0, 0, 0, 0, 0, 0, 0, 85, 80, 0, 80, 80, 0, 0, 0, 0, 50, 50, 50}
            Else
                ColWidths = New Integer() {40, 35, 85, 540, 65, 0, 0, 0, 0, 0, 0, 0, 85, 80, 0, 80, 80, 0, 0, 0, 0, 0, 0, 0}
            End If

            ' The widths are applied first, then the scroll bar is reinitialised and the grid is
            ' drawn with the new layout.
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitScrollBar(-1)
            Draw()
        Catch ex As Exception
        End Try
    End Sub

    Friend Delegate Sub BeforeRangeSelectionChangedEventHandler()
    ''' <summary>
    ''' Signature for selection-change listeners, which receive a description of the range, its data
    ''' row and the range itself.
    ''' </summary>
    Friend Delegate Sub RangeSelectionChangedEventHandler(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal RangeSeleted As Zendaria.WelroVan.Range)
End Class
