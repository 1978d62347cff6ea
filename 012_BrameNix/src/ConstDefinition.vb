' Written for the build: the separators of the program's packed data text, which the callers use as
' ConstDefinition.X; the values are those the first commit gives them elsewhere (AppMain of 008, mFriends).
Public Module ConstDefinition
    Public sp_iDataRow As String = Chr(150) & Chr(&H9F)
    Public sp_oDataRow As String = Chr(150) & Chr(&HA0)
    Public sp_iCell As String = Chr(150) & Chr(185)
End Module
