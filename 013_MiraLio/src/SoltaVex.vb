' Hosts a pluggable sheet engine, an iSoltaVex held in Sheet, inside a user control that owns the
' drawing surface, focus text box, combo editor, scroll bars, menu, tool bar, bottom panel and
' formula bar. Assigning Sheet hands these widgets to the engine, then initializes, fills and
' draws it. Most public members forward to the current engine and do nothing, or return Nothing or
' False, when none is set. Events raised by the engine are re-raised unchanged to client code, and
' selection changes also refresh the formula bar text.
Imports System.ComponentModel
Imports System.Drawing
Imports MiraLio.Interfaces

Public Class SoltaVex

    ''' <summary>
    ''' Becomes True only when SoltaVex_Load finishes without an exception; pn_Bottom_Paint checks
    ''' it so the bottom border is not drawn before load has run.
    ''' </summary>
    Public MeLoadOK As Boolean = False

    ''' <summary>
    ''' Fire when fire event of underling Sheet, maybe is TelteTroSheet, ...
    ''' Parameter as same as parameter sending to underling Sheet object
    ''' </summary>
    ''' <param name="EventName">Name of event name fired from underling Sheet</param>
    ''' <param name="sender">Sender to be sended to client code</param>
    ''' <param name="EventArgs">Event Args to be sended to client code</param>
    ''' <param name="Data">Event Data to be sended to client code</param>
    ''' <remarks>Created date 25/06/2012, Modified date 26/06/2012</remarks>
    Public Event CustomEvent(ByVal EventName As String, ByVal sender As Object, ByVal EventArgs As Object, ByVal Data As Object)

    ''' <summary>
    ''' Relayed unchanged from the current sheet engine by the handlers in the Private Events
    ''' region.
    ''' </summary>
    Public Event BeforeRangeSelectionChanged()
    Public Event RangeSelectionChanged(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal Range As WelroVan.Range)

    Public Event ToolBar_Item_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event ToolBar_Item_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event ToolBar_Item_Click(ByVal sender As Object, ByVal e As System.EventArgs)

#Region "Initialize"

    ''' <summary>
    ''' Sets up the child controls once the control loads; each step checks for Nothing so a missing
    ''' designer control is skipped rather than failing the whole load.
    ''' </summary>
    Private Sub SoltaVex_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If Me.CMS_Main Is Nothing = False Then
                Me.CMS_Main.Renderer = New clsMenuRenderer
            End If

            ' The focus text box is moved into Pic_Main and pushed past its left edge so it can
            ' hold keyboard focus without being seen, e.g. a width of 100 gives Left = -103.
            If Me.txt_Focus Is Nothing = False Then

                With Me.txt_Focus
                    .Parent = Me.Pic_Main
                    .BorderStyle = System.Windows.Forms.BorderStyle.None
                    .Multiline = True
                    .Left = -Me.txt_Focus.Width - 3
                End With

            End If

            If Me.cb_Focus Is Nothing = False Then
                Me.cb_Focus.Parent = Me.Pic_Main
                Me.cb_Focus.Visible = False

            End If

            If Me.Pic_Main Is Nothing = False Then
                Me.Pic_Main.Cursor = Skins.Cursors.mCursors.Cursor_Cross
            End If

            Me.MeLoadOK = True

        Catch ex As Exception
            ' Any failure is passed to the shared reporting routine, and MeLoadOK stays False.
            BrameNix.mEEr.Report(ex, "SoltaVex_Load", "", Nothing)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below follow whichever engine is currently
    ''' assigned; assigning Nothing disconnects them.
    ''' </summary>
    Private WithEvents _Sheet As iSoltaVex

    Public Property Sheet() As iSoltaVex
        Get
            Return Me._Sheet
        End Get
        Set(ByVal value As iSoltaVex)
            ' The outgoing engine is handed new, unparented controls so it stops holding this
            ' control's real widgets before the new engine takes them.
            If Me._Sheet Is Nothing = False Then
                Me._Sheet.SetControls(New PictureBox, _
                                      New TextBox, _
                                      New ComboBox, _
                                      New VScrollBar, _
                                      New HScrollBar, _
                                      New ContextMenuStrip, _
                                      New Panel, _
                                      New Panel, _
                                      New uFormulaBar)
            End If
            ' Hides the combo editor so a drop-down left open by the previous engine does not stay
            ' on screen.
            Me.cb_Focus.Visible = False
            Me._Sheet = value
            If Me._Sheet Is Nothing = False Then
                With Me._Sheet
                    ' Order matters: the engine must have its controls before Initialize_Controls,
                    ' and data must be filled before Draw paints it.
                    .SetControls(Me.Pic_Main, _
                                 Me.txt_Focus, _
                                 Me.cb_Focus, _
                                 Me.VScrollBar1, _
                                 Me.HScrollBar1, _
                                 Me.CMS_Main, _
                                 Me.pn_ToolBar, _
                                 Me.pn_Bottom, _
                                 Me.UFormulaBar1)
                    .Initialize_Controls()
                    .FillData()
                    .Draw()
                    ' Records the engine's runtime type name, for example "MiraLio.TelteTroSheet",
                    ' under the key "SheetType".
                    .Infos("SheetType") = Me._Sheet.GetType.ToString
                End With

            End If
        End Set
    End Property

    ''' <summary>
    ''' RangeSelected
    ''' </summary>
    Public Property RangeSelected() As WelroVan.Range
        Get
            If Me._Sheet Is Nothing Then Return Nothing
            Return Me._Sheet.RangeSelected
        End Get
        Set(ByVal value As WelroVan.Range)
            If Me._Sheet Is Nothing Then Exit Property
            Me._Sheet.RangeSelected = value
        End Set
    End Property

    Public Property Infos() As EtaData.StringHash
        Get
            If Me._Sheet Is Nothing Then Return Nothing
            Return Me._Sheet.Infos
        End Get
        Set(ByVal value As EtaData.StringHash)
            If Me._Sheet Is Nothing Then Exit Property
            Me._Sheet.Infos = value
        End Set
    End Property

    Public Property ShowFormulaBar() As Boolean
        Get
            If Me.UFormulaBar1 Is Nothing Then Return False
            Return Me.UFormulaBar1.Visible
        End Get
        Set(ByVal value As Boolean)
            If Me.UFormulaBar1 Is Nothing Then Exit Property
            Me.UFormulaBar1.Visible() = value
        End Set
    End Property

    Public Property ShowToolBar() As Boolean
        Get
            Return Me.pn_ToolBar.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.pn_ToolBar.Visible = value
        End Set
    End Property

    Public Property Data() As DataTable
        Get
            If Me._Sheet Is Nothing Then Return Nothing
            Return Me._Sheet.Data
        End Get
        Set(ByVal value As DataTable)
            If Me._Sheet Is Nothing Then Exit Property
            Me._Sheet.Data = value
        End Set
    End Property

    ''' <summary>
    ''' Returns False when no engine is set, otherwise the engine's own FillData result.
    ''' </summary>
    Public Function FillData() As Boolean
        If Me._Sheet Is Nothing Then Return False
        Return Me._Sheet.FillData()
    End Function

    Public Sub Draw()
        If Me._Sheet Is Nothing Then Exit Sub
        Me._Sheet.Draw()
    End Sub

    ''' <summary>
    ''' Reloads the data and repaints in one call, in the same fill-then-draw order used when the
    ''' engine is assigned.
    ''' </summary>
    Public Sub FillAndDraw()
        If Me._Sheet Is Nothing Then Exit Sub
        Me._Sheet.FillData()
        Me._Sheet.Draw()
    End Sub

    ''' <summary>
    ''' Goto spectain cell (by Row Index and Column Index)
    ''' </summary>
    ''' <param name="RowIndex">Row Index</param>
    ''' <param name="ColumnIndex">Column Index</param>
    Public Sub GotoCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer)
        If Me._Sheet Is Nothing Then Exit Sub
        ' The empty text argument gives a range with no content; selection then depends on how the
        ' engine handles the RangeSelected assignment.
        Me._Sheet.RangeSelected = New WelroVan.Range(RowIndex, ColumnIndex, "")
    End Sub


#Region "Private Events"
    Private Sub _Sheet_CustomEvent(ByVal EventName As String, ByVal sender As Object, ByVal EventArgs As Object, ByVal Data As Object) Handles _Sheet.CustomEvent
        RaiseEvent CustomEvent(EventName, sender, EventArgs, Data)
    End Sub

    Private Sub _Sheet_BeforeRangeSelectionChanged() Handles _Sheet.BeforeRangeSelectionChanged
        RaiseEvent BeforeRangeSelectionChanged()
    End Sub

    Private Sub _Sheet_RangeSelectionChanged(ByVal RangeDescription As String, ByVal DR As System.Data.DataRow, ByVal Range As WelroVan.Range) Handles _Sheet.RangeSelectionChanged
        ' Client handlers run first, then the formula bar is updated.
        RaiseEvent RangeSelectionChanged(RangeDescription, DR, Range)

        Try
            ' The bar is cleared when the row or range is Nothing.
            Dim Value As String = ""
            If DR Is Nothing = False AndAlso Range Is Nothing = False Then
                ' The cell's raw text is parsed through a temporary range at 1,1. If its Formula
                ' starts with "=", e.g. "=A1+1", that formula is shown; otherwise the parsed Value
                ' is shown instead.
                Dim mRange As New WelroVan.Range(1, 1, BrameNix.Converts.ToStr(DR(Range.ColumnIndex), ""))
                Value = mRange.Formula
                If Value.StartsWith("=") = False Then
                    Value = CStr(mRange.Value)
                End If
            End If

            Me.UFormulaBar1.Formular = Value

        Catch ex As Exception
            ' On an exception the bar keeps its previous text, because the assignment above is
            ' skipped.
            BrameNix.mEEr.Report(ex, "_Sheet_RangeSelectionChanged", "", Nothing)
        End Try

    End Sub

    Private Sub _Sheet_ToolBar_Item_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Sheet.ToolBar_Item_SelectedIndexChanged
        RaiseEvent ToolBar_Item_SelectedIndexChanged(sender, e)
    End Sub

    Private Sub _Sheet_ToolBar_Item_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Sheet.ToolBar_Item_CheckedChanged
        RaiseEvent ToolBar_Item_CheckedChanged(sender, e)
    End Sub

    Private Sub _Sheet_ToolBar_Item_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Sheet.ToolBar_Item_Click
        RaiseEvent ToolBar_Item_Click(sender, e)
    End Sub


    Private Sub pn_ToolBar_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pn_ToolBar.Paint
        ' Draws a bevel: a gray line with a white line under it along the top, and a darker line
        ' with a white line inside it down the left edge.
        With e.Graphics
            .DrawLine(Pens.Gray, 0, 0, Me.pn_ToolBar.Width - 1, 0)
            .DrawLine(Pens.White, 0, 1, Me.pn_ToolBar.Width - 1, 1)
            Using tbPen As New Pen(Color.FromArgb(126, 125, 104))
                .DrawLine(tbPen, 0, 0, 0, Me.pn_ToolBar.Height - 1)
            End Using
            .DrawLine(Pens.White, 1, 1, 1, Me.pn_ToolBar.Height - 2)
        End With
    End Sub

    Private Sub pn_Bottom_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pn_Bottom.Paint
        If MeLoadOK Then
            Using topPen As New Pen(Color.FromArgb(172, 168, 153)), leftPen As New Pen(Color.FromArgb(126, 125, 104))
                ' The top line stops at the horizontal scroll bar's left edge, so it only spans
                ' the part of the panel left of the scroll bar.
                e.Graphics.DrawLine(topPen, 0, 0, Me.HScrollBar1.Left, 0)
                e.Graphics.DrawLine(leftPen, 0, 0, 0, Me.pn_Bottom.Height - 1)
            End Using
        End If
    End Sub

    Private Sub pn_Main_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles HScrollBar1.MouseMove, Pic_Main.MouseMove, pn_ToolBar.MouseMove, pn_Bottom.MouseMove, UFormulaBar1.MouseMove
        ' Re-raises mouse movement over child controls as this control's own MouseMove; the
        ' coordinates stay relative to the child that raised it.
        MyBase.OnMouseMove(e)
    End Sub

    Private Sub pn_ToolBar_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles pn_ToolBar.SizeChanged
        ' The engine is redrawn because it was handed the tool bar panel, so a size change can
        ' affect its layout.
        If Me._Sheet Is Nothing Then Exit Sub
        Me._Sheet.Draw()
    End Sub
#End Region

    Private _zColumns As New List(Of EtaColumn)
    ''' <summary>
    ''' Hidden from designer serialization, so the list is not written into the form's generated
    ''' code.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property Columns() As List(Of EtaColumn)
        Get
            Return Me._zColumns
        End Get
        Set(ByVal value As List(Of EtaColumn))
            Dim OldCount As Integer = 0
            If Me._zColumns Is Nothing = False Then
                OldCount = Me._zColumns.Count
            End If
            Me._zColumns = value
            ' When a non-empty assignment changes the column count, the drawing surface's back
            ' color cycles red, green, blue, then back to red. Any other back color restarts at
            ' red.
            If Me._zColumns Is Nothing = False AndAlso Me._zColumns.Count <> OldCount AndAlso Me.Pic_Main Is Nothing = False Then
                Select Case Me.Pic_Main.BackColor
                    Case Color.Red
                        Me.Pic_Main.BackColor = Color.Green
                    Case Color.Green
                        Me.Pic_Main.BackColor = Color.Blue
                    Case Color.Blue
                        Me.Pic_Main.BackColor = Color.Red
                    Case Else
                        Me.Pic_Main.BackColor = Color.Red
                End Select
            End If
        End Set
    End Property

    ''' <summary>
    ''' Column description with name, type, width and hidden flag; the parameterless constructor
    ''' leaves Name and Type Nothing and Width 0.
    ''' </summary>
    Public Class EtaColumn
        Public Property Name() As String
        Public Property Type() As String
        Public Property Width() As Integer
        Public Property Hidden() As Boolean = False


        Public Sub New()
        End Sub

        Public Sub New(ByVal zName As String, ByVal zType As String, ByVal zWidth As Integer, ByVal zHidden As Boolean)
            Me.Name = zName
            Me.Type = zType
            Me.Width = zWidth
            Me.Hidden = zHidden
        End Sub

    End Class

    ''' <summary>
    ''' Returns Nothing without an engine; otherwise the engine computes the widths.
    ''' </summary>
    Public ReadOnly Property ColWidths() As Integer()
        Get
            If Me._Sheet Is Nothing Then
                Return Nothing
            Else
                Return Me._Sheet.GetColWidths
            End If
        End Get
    End Property

    Private _DesignForm As String = ""
    ''' <summary>
    ''' Edited at design time through myFormPropertyEditor; setting it invalidates the control so it
    ''' repaints.
    ''' </summary>
    <DefaultValue(""), Editor(GetType(myFormPropertyEditor), GetType(System.Drawing.Design.UITypeEditor))> _
       Public Property DesignForm() As String
        Get
            Return _DesignForm
        End Get
        Set(ByVal Value As String)
            _DesignForm = Value
            Me.Invalidate()
        End Set
    End Property

End Class
