Imports BrameNix

Namespace ExportExcel_QT
Module mHangMuc2Str
  ''' <summary>
  ''' Private, so only this module can read or change these values.
  ''' </summary>
  Private mHangMuc2StrPass As String = ""
  Private NotReadyTablesNameWarnEnable As Boolean = False
End Module
End Namespace
