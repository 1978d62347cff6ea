' Contract for a component that holds rows in a DataTable, fills and draws them, and raises events
' for range selection, toolbar items and custom notifications. It receives an IHost through
' Initialize, and it receives the form's picture box, editors, scroll bars, menu, panels and
' formula bar through SetControls.
Imports System
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Data.SqlTypes
Imports Microsoft.VisualBasic
Namespace Interfaces
Public Interface iSoltaVex
    Sub Initialize(ByVal Host As IHost)
    Property Infos() As RenreDex.Zendaria.EtaData.StringHash
    Property Data() As DataTable
    ReadOnly Property RowCount() As Integer
    ReadOnly Property LastRowIndex() As Integer
    ''' <summary>
    ''' Single general-purpose event that carries a name, sender, arguments and payload, so that a
    ''' new kind of notification can be raised without declaring a new event.
    ''' </summary>
    Event CustomEvent(ByVal EventName As String, ByVal sender As Object, ByVal EventArgs As Object, ByVal Data As Object)
    Function FillData() As Boolean
    Function GetColWidths() As Integer()
    Event ToolBar_Item_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
    Event ToolBar_Item_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
    Event ToolBar_Item_Click(ByVal sender As Object, ByVal e As EventArgs)

    Property RangeSelected() As RenreDex.Zendaria.WelroVan.Range
    Event BeforeRangeSelectionChanged()
    Event RangeSelectionChanged(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal Range As RenreDex.Zendaria.WelroVan.Range)

    ''' <summary>
    ''' Since gr is optional and ByRef, a caller may pass a Graphics or omit it, and an
    ''' implementation may reassign the caller's variable.
    ''' </summary>
    Function Draw(Optional ByRef gr As Graphics = Nothing) As Boolean
    Function Preview() As Bitmap
    Sub DisposeComponents()

    Sub Initialize_Controls()
    Sub SetControls(ByVal zpic_Main As PictureBox, ByVal ztxt_Focus As TextBox, ByVal zcb_Focus As ComboBox, _
                  ByVal zVScrollBar1 As VScrollBar, ByVal zHScrollBar1 As HScrollBar, ByVal zCMS_Main As ContextMenuStrip, _
                  ByVal zpn_ToolBar As Panel, ByVal zpn_Bottom As Panel, ByVal zuFormulaBar1 As uFormulaBar)

End Interface

End Namespace
