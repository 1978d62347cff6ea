''' <summary>
''' Written for the build from its callers (ucCuocBien, uTongHopVT): a panel that holds one workbook view
''' (WBV) filling it, with a lock that nested callers take once.
''' </summary>
Public Class SGView
    Inherits UserControl

    Friend WithEvents WBV As New SpreadsheetGear.Windows.Forms.WorkbookView

    Private _Locked As Boolean = False

    Public Sub New()
        WBV.Dock = DockStyle.Fill
        Me.Controls.Add(WBV)
    End Sub

    ''' <summary>
    ''' Takes the view's lock unless it is held already; True when this call took it, and only then does
    ''' ReleaseLock(True) let it go.
    ''' </summary>
    Friend Function GetLock() As Boolean
        If _Locked Then Return False
        WBV.GetLock()
        _Locked = True
        Return True
    End Function

    Friend Sub ReleaseLock(ByVal DoIt As Boolean)
        If Not DoIt Then Exit Sub
        _Locked = False
        WBV.ReleaseLock()
    End Sub
End Class
