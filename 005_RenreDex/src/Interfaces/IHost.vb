' Contract letting an implementer hand a feedback string to its host.
Imports System.Windows.Forms
Namespace Interfaces
Public Interface IHost
    Sub ShowFeedback(ByVal strFeedback As String)
End Interface
End Namespace
