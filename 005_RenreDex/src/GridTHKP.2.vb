' Handles keyboard navigation and editing keys for a grid user control, and paints its row and
' column header bands. The focus text box's KeyDown handler turns arrows, paging, Home/End,
' function keys and Ctrl shortcuts into changes of RangeSelected, edit begin/commit/cancel, row
' commands and formatting. Most movement keys commit the current edit before moving. Positions go
' through SheetView's scroll maps: VScrollMap/HScrollMap turn a scroll position into a row or
' column index, and the matching Indexes arrays turn an index back into a position. Exceptions are
' passed to mEEr.Report instead of reaching the caller.
Imports BrameNix
Imports MiraLio
Imports MiraLio.WelroVan
Imports RenreDex.ToolBar
Partial Public Class GridTHKP
    Inherits UserControl

    ''' <summary>
    ''' Full size of the drawing surface: DrawHeaders stretches the column header band across its
    ''' width and the row header band down its height.
    ''' </summary>
    Dim PicSize As Size

    ''' <summary>
    ''' Fill colour for both header bands in DrawHeaders.
    ''' </summary>
    Friend HeaderBackColor As Color
    ''' <summary>
    ''' Outlines both header bands and draws the separator line under the top-left corner.
    ''' </summary>
    Dim HeaderGridPen As Pen

    ''' <summary>
    ''' Raised with a size text such as "3R x 2C", the item the default property returns for the
    ''' selected row, and the selected column index.
    ''' </summary>
    Private Event RangeSelectionChanged As RangeSelectionChangedEventHandler

    ''' <summary>
    ''' When this and _IsEditing are both True, Left, Right, Home and End leave the handler before
    ''' the key is suppressed, so the text box handles them.
    ''' </summary>
    Private EditOnF2 As Boolean
    ''' <summary>
    ''' While True, F2, F5, F8, Insert, Delete, Ctrl shortcuts and typing are ignored, and Escape is
    ''' acted on only in this state.
    ''' </summary>
    Private _IsEditing As Boolean

#Region "Di chuyen buffer trong luoi"
    ''' <summary>
    ''' Scrolls so the view starts three entries before the end of the horizontal map and selects
    ''' the last entry. Example: with a map length of 10, StartColumn = HScrollMap(7) and
    ''' ColumnIndex = HScrollMap(9).
    ''' </summary>
    Private Sub GotoCell_LastColumn()
        Try
            '--- Chuyen buffer ---
            StartColumn = SheetView.HScrollMap(SheetView.HScrollMapLength - 3) '-- add them 3 --'


            Me.RangeSelected.ColumnIndex = SheetView.HScrollMap(SheetView.HScrollMapLength - 1)

            ' The flag is raised around the assignment so the ValueChanged handler, which checks
            ' it, ignores this change made in code. The bar value is StartColumn's map position.
            Lock_HScrollBar1_ValueChanged = True
            Me.HScrollBar1.Value = SheetView.HScrollMapIndexes(StartColumn)
            Lock_HScrollBar1_ValueChanged = False

            ' Listeners are told about the new selection before the grid is repainted.
            RaiseEvent RangeSelectionChanged(Me.RangeSelected.RowCount & "R x " & Me.RangeSelected.ColumnCount & "C", Me(Me.RangeSelected.RowIndex), Me.RangeSelected.ColumnIndex)
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.GotoCell_LastColumn", "", Nothing)
        End Try
    End Sub
#End Region

#Region "Xu ly phim bam"
    ''' <summary>
    ''' Every exception is reported here, and the failing action leaves the key ignored.
    ''' </summary>
    Private Sub txt_Focus_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            ' Keys listed below with empty bodies are swallowed on purpose: they do nothing and
            ' never reach Case Else, so they cannot start an edit.
            Select Case e.KeyCode
                ' Enter commits the edit and moves down, the same as Down without Ctrl.
                Case Is = Keys.Enter
                    e.SuppressKeyPress = True
                    EndEdit()
                    GotoCell_Down()

                Case Is = Keys.Down
                    e.SuppressKeyPress = True
                    EndEdit()
                    ' Reads the live keyboard state through My.Computer instead of e.Control.
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_LastRow()
                    Else
                        GotoCell_Down()
                    End If

                Case Is = Keys.Up
                    e.SuppressKeyPress = True
                    EndEdit()
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_FirstRow()
                    Else
                        GotoCell_Up()
                    End If
                Case Is = Keys.Left
                    ' When the edit began with F2, the arrows move the caret inside the text
                    ' rather than changing cells.
                    If Me._IsEditing And Me.EditOnF2 Then Exit Sub
                    e.SuppressKeyPress = True
                    EndEdit()
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_FirstColumn()
                    Else
                        GotoCell_Left()
                    End If

                Case Is = Keys.Right
                    If Me._IsEditing And EditOnF2 Then Exit Sub
                    e.SuppressKeyPress = True
                    EndEdit()
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_LastColumn()
                    Else
                        GotoCell_Right()
                    End If

                Case Is = Keys.PageDown
                    e.SuppressKeyPress = True
                    EndEdit()
                    ' Moves one page, ViewDataRowCount map positions, and clamps to the last
                    ' position. Example: position 40, 20 rows per page, map length 50 gives
                    ' Min(60, 49) = 49, so RowIndex = VScrollMap(49).
                    Dim VScrollMapIndex As Integer = System.Math.Min(SheetView.VScrollMapIndexes(Me.RangeSelected.RowIndex) + ViewDataRowCount, SheetView.VScrollMapLength - 1)
                    RangeSelected.RowIndex = SheetView.VScrollMap(VScrollMapIndex)
                    ' If the bar already holds this value, assigning it would change nothing, so
                    ' the grid is redrawn directly.
                    If VScrollBar1.Value = VScrollMapIndex Then
                        Me.Draw()
                    Else
                        VScrollBar1.Value = VScrollMapIndex
                    End If

                Case Is = Keys.PageUp
                    e.SuppressKeyPress = True
                    EndEdit()
                    ' Clamps at the first position. Example: position 5 minus 20 gives Max(-15, 0)
                    ' = 0.
                    Dim VScrollMapIndex As Integer = System.Math.Max(SheetView.VScrollMapIndexes(Me.RangeSelected.RowIndex) - ViewDataRowCount, 0)
                    RangeSelected.RowIndex = SheetView.VScrollMap(VScrollMapIndex)
                    If VScrollBar1.Value = VScrollMapIndex Then
                        Me.Draw()
                    Else
                        VScrollBar1.Value = VScrollMapIndex
                    End If

                ' Home without Ctrl goes to the first column; with Ctrl it calls GotoCell_Home.
                Case Is = Keys.Home
                    If Me._IsEditing And Me.EditOnF2 Then Exit Sub
                    e.SuppressKeyPress = True
                    EndEdit()
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_Home()
                    Else
                        GotoCell_FirstColumn()
                    End If

                Case Is = Keys.End
                    If Me._IsEditing And Me.EditOnF2 Then Exit Sub
                    e.SuppressKeyPress = True
                    EndEdit()
                    If My.Computer.Keyboard.CtrlKeyDown Then
                        GotoCell_End()
                    Else
                        GotoCell_LastColumn()
                    End If

                ' F2 and typing both start an edit, but they pass BeginEdit opposite flag
                ' arguments.
                Case Is = Keys.F2
                    If Me._IsEditing Then Exit Sub
                    e.SuppressKeyPress = True
                    BeginEdit(False, True)

                Case Is = Keys.F5
                    If Me._IsEditing Then Exit Sub
                    e.SuppressKeyPress = True
                    RefreshMe()

                ' F8, Insert and Delete reuse the context-menu handlers and pass Nothing as sender
                ' and arguments.
                Case Is = Keys.F8
                    If Me._IsEditing Then Exit Sub
                    e.SuppressKeyPress = True
                    mnu_RowDelete_Click(Nothing, Nothing)

                Case Is = Keys.Insert
                    If Me._IsEditing Then Exit Sub
                    e.SuppressKeyPress = True
                    mnu_RowAdd_Click(Nothing, Nothing)

                Case Is = Keys.Delete
                    If Me._IsEditing Then Exit Sub
                    e.SuppressKeyPress = True
                    mnu_Clear_Click(Nothing, Nothing)

                ' Escape is not suppressed and does nothing unless an edit is open.
                Case Is = Keys.Escape
                    If Not Me._IsEditing Then Exit Sub
                    CancelEdit()

                Case Is = Keys.Tab

                Case Is = Keys.ShiftKey

                Case Is = Keys.ControlKey

                Case Is = Keys.Menu

                Case Is = Keys.Pause

                Case Is = Keys.CapsLock

                Case Is = Keys.PrintScreen

                Case Is = Keys.LWin, Keys.RWin

                Case Is = Keys.F1

                Case Is = Keys.F3

                Case Is = Keys.F4

                Case Is = Keys.F6

                Case Is = Keys.F7

                Case Is = Keys.F9

                Case Is = Keys.F10

                Case Is = Keys.F11

                Case Is = Keys.F12

                Case Is = Keys.NumLock, Keys.Scroll

                Case Is = Keys.LMenu

                Case Is = Keys.LaunchMail

                Case Is = Keys.LaunchApplication1, Keys.LaunchApplication2

                Case Is = Keys.Shift, Keys.Control

                Case Is = Keys.Alt

                Case Else

                    ' Keys not listed above act only when no edit is open.
                    If Not _IsEditing Then
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            Select Case e.KeyCode
                                Case Is = Keys.B
                                    e.SuppressKeyPress = True
                                    Me.Bold()
                                    Me.Draw()

                                Case Is = Keys.H
                                    e.SuppressKeyPress = True
                                    Me.mnu_RowHide_Click(Nothing, Nothing)

                                Case Is = Keys.J
                                    e.SuppressKeyPress = True
                                    Me.mnu_RowUnHide_Click(Nothing, Nothing)

                                Case Is = Keys.I
                                    e.SuppressKeyPress = True
                                    Me.Italic()
                                    Me.Draw()

                                Case Is = Keys.U
                                    e.SuppressKeyPress = True
                                    Me.Underline()
                                    Me.Draw()

                                Case Is = Keys.Y
                                    e.SuppressKeyPress = True
                                    ' The toolbar state, the DA.Changed flag and the repaint are
                                    ' updated only when Redo or Undo reports success.
                                    If Me.Redo(True) Then
                                        mToolBar.ResetUndoRedoEnable()
                                        AppMain.DA.Changed = True
                                        Me.Draw()
                                    End If

                                Case Is = Keys.Z
                                    e.SuppressKeyPress = True
                                    If Me.Undo(True) Then
                                        mToolBar.ResetUndoRedoEnable()
                                        AppMain.DA.Changed = True
                                        Me.Draw()
                                    End If

                                Case Is = Keys.X
                                    e.SuppressKeyPress = True
                                    Me.Cut()
                                    Me.Draw()

                                Case Is = Keys.C
                                    e.SuppressKeyPress = True
                                    Me.Copy()
                                    Me.Draw()

                                Case Is = Keys.V
                                    e.SuppressKeyPress = True
                                    Me.Paste()
                                    Me.Draw()

                                ' Ctrl+D, E, F, G and W are accepted but do nothing, the same as
                                ' any other unlisted Ctrl combination.
                                Case Is = Keys.D

                                Case Is = Keys.E

                                Case Is = Keys.F

                                Case Is = Keys.G

                                Case Is = Keys.W

                            End Select

                        Else
                            ' A plain key shrinks the selection to the single cell at
                            ' RowIndex/ColumnIndex and recomputes its rectangle before the editor
                            ' opens there.
                            RangeSelected.RowCount = 1
                            RangeSelected.ColumnCount = 1
                            RangeSelected.Rectangle = SheetView.GetRectangle(RangeSelected)
                            BeginEdit(True, False)
                        End If
                    End If
            End Select
        Catch ex As Exception
            mEEr.Report(ex, "GridTHVL.txt_Focus_KeyDown", "", Nothing)
        End Try
    End Sub

#End Region

#Region "Hien thi du lieu"
    ''' <summary>
    ''' Page size in rows for PageUp and PageDown.
    ''' </summary>
    Private _ViewDataRowCount As Integer
    Public Property ViewDataRowCount() As Integer
        Get
            Return _ViewDataRowCount
        End Get
        Set(ByVal value As Integer)
            _ViewDataRowCount = value
        End Set
    End Property

    ''' <summary>
    ''' Fills and outlines the column header strip (full width, ColumnHeaderHeight tall) and the row
    ''' header strip (RowHeaderWidth wide, full height) on gr. The two strips overlap in the
    ''' top-left corner. SheetView then lays out the columns, starting after the row header, from
    ''' StartColumn onward.
    ''' </summary>
    Private Sub DrawHeaders()
        Dim rect As New Rectangle(0, 0, PicSize.Width, ColumnHeaderHeight)
        ' The brush is created and disposed on each call; the pen is a field and is reused.
        Using HeaderBrush As New SolidBrush(HeaderBackColor)
            gr.FillRectangle(HeaderBrush, rect)
            gr.DrawRectangle(HeaderGridPen, rect)
            rect = New Rectangle(0, 0, RowHeaderWidth, PicSize.Height)
            gr.FillRectangle(HeaderBrush, rect)
            gr.DrawRectangle(HeaderGridPen, rect)
        End Using
        ' The horizontal line from x = 1 to RowHeaderWidth - 1 at y = ColumnHeaderHeight separates
        ' the corner from the row header band below it.
        gr.DrawLine(Me.HeaderGridPen, 1, ColumnHeaderHeight, RowHeaderWidth - 1, ColumnHeaderHeight)
        SheetView.SetColumns(Me.ColWidths, Me.RowHeaderWidth, Me.StartColumn)
    End Sub
#End Region
End Class
