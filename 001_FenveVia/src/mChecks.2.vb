' Written for the build: the two members of mChecks that ReCheck and Init_KCInfos call and no file holds.
' Both read the key as _Check does; _Check_Direct reads it whatever the IO mode, as ReCheck asks.
Partial Public Module mChecks

  Private Function _Check_Direct() As String
    Dim Mode As aPublic.IOModeEnum = aPublic.IOMode
    aPublic.IOMode = aPublic.IOModeEnum.Local
    Try
      Return _Check()
    Finally
      aPublic.IOMode = Mode
    End Try
  End Function

  Private Function _Init_KCInfos() As String
    Return _Check()
  End Function

End Module
