Namespace Interfaces

    ''' <summary>
    ''' Contract through which a sheet reports text back to whatever hosts it; an instance of it is
    ''' handed over in Initialize.
    ''' </summary>
    Public Interface IHost
        Sub ShowFeedback(ByVal strFeedback As String)
    End Interface

    ''' <summary>
    ''' Contract for a sheet. Initialize receives the host, whose only member is ShowFeedback.
    ''' </summary>
    Public Interface iSoltaVex
        Inherits IDataGrid, IEtaCanDraw

        ''' <summary>
        ''' Implementers can hold on to this host so that later work can call ShowFeedback.
        ''' </summary>
        Sub Initialize(ByVal Host As IHost)

        Property Infos() As MiraLio.EtaData.StringHash



        ''' <summary>
        ''' General-purpose event: EventName says which event it is, and sender, EventArgs and Data
        ''' are all typed as Object, so listeners must test the name and cast the payload
        ''' themselves.
        ''' </summary>
        Event CustomEvent(ByVal EventName As String, ByVal sender As Object, ByVal EventArgs As Object, ByVal Data As Object)

        '##########################################
        'TOOLBAR
        Event ToolBar_Item_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Event ToolBar_Item_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Event ToolBar_Item_Click(ByVal sender As Object, ByVal e As System.EventArgs)


        ''' <summary>
        ''' Read-write, so the host can both read and set the current selection.
        ''' </summary>
        Property RangeSelected() As MiraLio.WelroVan.Range
        ''' <summary>
        ''' Carries no arguments, so a listener that needs the old selection must read RangeSelected
        ''' while handling it.
        ''' </summary>
        Event BeforeRangeSelectionChanged()
        ''' <summary>
        ''' Passes the new range together with a text description and a DataRow.
        ''' </summary>
        Event RangeSelectionChanged(ByVal RangeDescription As String, ByVal DR As System.Data.DataRow, ByVal Range As MiraLio.WelroVan.Range)
        'Çizgi Çek
        Sub DisposeComponents()
        ReadOnly Property CanUndo() As Boolean
        ReadOnly Property CanRedo() As Boolean
        ''' <summary>
        ''' Undo and Redo each return a Boolean, and DrawWhenOK defaults to True when omitted.
        ''' </summary>
        Function Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean
        Function Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean

        Sub Initialize_Controls()

        ''' <summary>
        ''' The host owns these controls and passes them in for the sheet to use.
        ''' </summary>
        Sub SetControls(ByVal zpic_Main As System.Windows.Forms.PictureBox, ByVal ztxt_Focus As System.Windows.Forms.TextBox, _
                        ByVal zcb_Focus As System.Windows.Forms.ComboBox, ByVal zVScrollBar1 As System.Windows.Forms.VScrollBar, _
                        ByVal zHScrollBar1 As System.Windows.Forms.HScrollBar, ByVal zCMS_Main As System.Windows.Forms.ContextMenuStrip, _
                        ByVal zpn_ToolBar As System.Windows.Forms.Panel, ByVal zpn_Bottom As System.Windows.Forms.Panel, ByVal zuFormulaBar1 As uFormulaBar)

    End Interface

End Namespace
