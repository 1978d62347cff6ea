' Written for the build from its callers: the data folder under the names 005 uses for it (mGTBX reads
' EmptyXLS.xls there, which Form1 writes to PathData; mInternetMode keeps its token there).
Partial Public Module ZentaLio
  Public Function AppDataPath() As String
    Return PathData()
  End Function
  Public Function RootDataPath() As String
    Return PathData()
  End Function
End Module
