''' <summary>
''' Written for the build from its callers: GridTLQT's designer places it (hidden) on the sheet and
''' handles its Load; nothing else uses it.
''' </summary>
Public Class TLQuickToolBar
    Inherits System.Windows.Forms.UserControl
End Class
