' A user control that wraps a Sheet object, which does the drawing and the cell logic, and passes
' its public properties, methods and events through to it. The Load handler moves the focus text
' box and the combo box into Pic_Main. It then hands those and the other child controls to the
' sheet through SetControls, and only then sets MeLoadOK. Resizing, scrolling and painting the
' bottom panel all do nothing until MeLoadOK is set. Scroll bar positions are mapped to a first
' row and column, and the sheet is redrawn; mouse input on Pic_Main is forwarded to the sheet.
Imports BrameNix

Public Class WorkSheet
    Friend StartDataRow As Integer = 5 ' Vị trí dòng bắt đầu lấy dữ liệu nhập thêm dòng mới
    ''' <summary>
    ''' Stays False if Load throws, so the resize, scroll and paint handlers never reach a sheet
    ''' that SetControls did not finish setting up.
    ''' </summary>
    Public MeLoadOK As Boolean = False


#Region "Exposed Sheet Methods and properties"
    Public Event CustomEvent(ByVal EventName As String, ByVal sender As Object, ByVal EventArgs As Object, ByVal Data As Object)
    Public Event NotifyDataChanged()                       'Whenever the Data changes, notify the dependent module
    Public Event RangeSelectionChanged(RangeDescription As String, DR As DataRow, Rge As CellRange)                      'Whenever the selected range changes, notify the dependent module

    Public Property RangeSelected() As CellRange
        Get
            If _sheet Is Nothing Then Return Nothing
            Return _sheet.RangeSelected

        End Get
        Set(ByVal value As CellRange)
            If _sheet IsNot Nothing Then _sheet.RangeSelected = value


        End Set
    End Property
    Public Property ShowFormulaBar() As Boolean
        Get
            If UFormulaBar1 Is Nothing Then Return False
            Return UFormulaBar1.Visible
        End Get
        Set(ByVal value As Boolean)
            If UFormulaBar1 IsNot Nothing Then UFormulaBar1.Visible = value

        End Set
    End Property
    Public Function Draw() As Object
        ' With no sheet this returns a boxed False; otherwise it returns whatever the sheet's Draw
        ' returns.
        If _sheet Is Nothing Then Return False
        Return _sheet.Draw()
    End Function
    Public Property DataTbl() As DataTable
        Get
            ' Unlike the other members, which skip the call when there is no sheet, this getter
            ' throws.
            If _sheet Is Nothing Then Throw New Exception("sheet is empty")
            Return _sheet.DataTbl

        End Get
        Set(ByVal value As DataTable)
            If _sheet IsNot Nothing Then _sheet.DataTbl = value


        End Set
    End Property
    Public Sub SetColumns(ByVal ColWidths As Integer(), Optional ByVal RowHeaderWidth As Integer = 0)
        If _sheet IsNot Nothing Then _sheet.SetColumns(ColWidths, RowHeaderWidth)

    End Sub
    Public Sub GotoCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer)
        If _sheet IsNot Nothing Then _sheet.RangeSelected = New CellRange(RowIndex, ColumnIndex, "")
    End Sub
#End Region

#Region "Sheet Object - Important properties and events - Important methods"
    Private WithEvents _sheet As New Sheet()                          'This is the spreadsheet object attached to this control will handle most of events and properties
    'It can be replaced by a grid or any other visible materials
    Private Sub SoltaVex_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Each control is checked for Nothing before use, and any exception is reported, so
            ' one missing designer control does not stop the load.
            If Me.CMS_Main IsNot Nothing Then Me.CMS_Main.Renderer = New clsMenuRenderer()
            If Me.txt_Focus IsNot Nothing Then
                With Me.txt_Focus
                    .Parent = Me.Pic_Main
                    .BorderStyle = BorderStyle.None
                    .Multiline = True
                    ' Moves the box to the left of Pic_Main by its own width plus 3 pixels, so it
                    ' sits just outside the visible area; a 100-pixel-wide box gets Left = -103.
                    .Left = -Me.txt_Focus.Width - 3
                End With
            End If
            If Me.cb_Focus IsNot Nothing Then
                With Me.cb_Focus
                    .Parent = Me.Pic_Main
                    .Visible = False
                End With
            End If
            If Me.Pic_Main IsNot Nothing Then Me.Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_Cross
            ' This must run before MeLoadOK is set, because every later redraw depends on the
            ' sheet holding these controls.
            _sheet.SetControls(Pic_Main, txt_Focus, cb_Focus, VScrollBar1, HScrollBar1, CMS_Main, pn_Bottom, UFormulaBar1)
            MeLoadOK = True
        Catch ex As Exception
            mEEr.Report(ex, "SoltaVex_Load", "", Nothing)
        End Try

    End Sub
#End Region

    Private StartRow As Integer = 5
    Private StartColumn As Integer = 0
    Private CoDinhTieuDebang As Boolean = False
    Private Sub WorkSheet_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        If MeLoadOK Then Draw()

    End Sub


#Region "_Sheet event handlers"


    Private Sub _Sheet_CustomEvent(ByVal EventName As String, ByVal sender As Object, ByVal EventArgs As Object, ByVal Data As Object) Handles _sheet.CustomEvent
        RaiseEvent CustomEvent(EventName, sender, EventArgs, Data)
    End Sub

    Private Sub _Sheet_NotifyDataChanged() Handles _sheet.NotifyDataChanged
        RaiseEvent NotifyDataChanged()
    End Sub
    ''' <summary>
    ''' The outside event is raised first, and then the formula bar is filled from the selected data
    ''' row.
    ''' </summary>
    Private Sub _Sheet_RangeSelectionChanged(RangeDescription As String, DR As DataRow, Rge As CellRange) Handles _sheet.RangeSelectionChanged
        RaiseEvent RangeSelectionChanged(RangeDescription, DR, Rge)
        Try
            Dim Formula As String = ""
            If DR IsNot Nothing AndAlso Rge IsNot Nothing Then
                ' The cell text is read from the row column at the cell's ColumnIndex plus
                ' Sheet.colDeferData; with ColumnIndex 2, that is column 2 + colDeferData. A
                ' temporary CellRange is built from this text, which Converts.ToStr falls back to
                ' "" for, so the text can be read back as Formula or Value.
                Dim Rge2 As New CellRange(1, 1, BrameNix.Converts.ToStr(DR(Rge.ColumnIndex + Sheet.colDeferData), ""))
                Formula = Rge2.Formula
                ' Text that does not start with "=" is shown as the cell's value rather than as a
                ' formula.
                If Formula IsNot Nothing AndAlso Not Formula.StartsWith("=") Then
                    Formula = CStr(Rge2.Value)
                End If
            End If
            ' When DR or Rge is Nothing, Formula is still "" and the bar is cleared.
            UFormulaBar1.Formular = Formula
        Catch ex As Exception
            mEEr.Report(ex, "WorkSheet._Sheet_RangeSelectionChanged", "", Nothing)
        End Try
    End Sub

#End Region

#Region "Mouse handler for displaying proper Cursor"
    Private Sub Pic_Main_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseDown

        _sheet.Pic_Main_MouseDown(e)

    End Sub

    Private Sub Pic_Main_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseUp
        _sheet.Pic_Main_MouseUp(e)
    End Sub
    Private Sub Pic_Main_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseDoubleClick
        _sheet.Pic_Main_MouseDoubleClick(e)
    End Sub
    Private Sub txt_Focus_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txt_Focus.MouseWheel, Pic_Main.MouseWheel
        Dim NewValue As Integer = Me.VScrollBar1.Value
        ' Integer division gives one scroll step per 40 units of wheel delta: a standard notch of
        ' +120 moves the bar up 3, and -120 moves it down 3. The result is then clamped to the
        ' range 0 to Maximum.
        NewValue = NewValue - e.Delta \ 40
        If NewValue > Me.VScrollBar1.Maximum Then
            NewValue = Me.VScrollBar1.Maximum
        ElseIf NewValue < 0 Then
            NewValue = 0
        End If
        ' Setting Value fires VScrollBar1_ValueChanged, which does the actual redraw.
        Me.VScrollBar1.Value = NewValue
    End Sub
    ''' <summary>
    ''' While set, the vertical scroll handler returns without changing the start row or redrawing.
    ''' </summary>
    Private Lock_VScrollBar1_ValueChanged As Boolean = False
    Private Sub VScrollBar1_ValueChanged(sender As Object, e As System.EventArgs) Handles VScrollBar1.ValueChanged ' vertical
        If Not MeLoadOK OrElse Lock_VScrollBar1_ValueChanged Then Return
        Try
            ' The bar position is turned into a start row through the sheet's vScrollMap rather
            ' than used as a row directly, and is kept in StartRow as well as pushed to the sheet.
            StartRow = _sheet.vScrollMap(Me.VScrollBar1.Value)
            _sheet.setStartRow = StartRow
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "WorkSheet.VScrollBar1_ValueChanged", "", Nothing)
        End Try
    End Sub
    Private Lock_HScrollBar1_ValueChanged As Boolean = False
    Private Sub HScrollBar1_ValueChanged(sender As Object, e As System.EventArgs) Handles HScrollBar1.ValueChanged 'Horizontal
        If Not MeLoadOK OrElse Lock_HScrollBar1_ValueChanged Then Return
        Try

            ' This works like the vertical case: hScrollMap turns the bar position into the first
            ' column to draw, and then the sheet is redrawn.
            StartColumn = _sheet.hScrollMap(Me.HScrollBar1.Value)
            _sheet.setStartColumnIndex = StartColumn
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "WorkSheet.HScrollBar1_ValueChanged", "", Nothing)
        End Try
    End Sub

    Private Sub pn_Bottom_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles pn_Bottom.Paint
        If Not MeLoadOK Then Return
        Using p1 As New Pen(Color.FromArgb(172, 168, 153))
            ' Draws a one-pixel line along the top of the bottom panel, from its left edge up to
            ' where the horizontal scroll bar starts.
            e.Graphics.DrawLine(p1, 0, 0, HScrollBar1.Left, 0)
        End Using
        Using p2 As New Pen(Color.FromArgb(126, 125, 104))
            ' Draws a second, darker line down the panel's left edge for its full height.
            e.Graphics.DrawLine(p2, 0, 0, 0, pn_Bottom.Height - 1)
        End Using
    End Sub

    Private Sub Pic_Main_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Pic_Main.MouseMove
        ' Raises this control's own MouseMove so outside subscribers see the movement, and then
        ' lets the sheet handle it.
        OnMouseMove(e)
        _sheet.Pic_Main_MouseMove(e)
    End Sub

#End Region

End Class
