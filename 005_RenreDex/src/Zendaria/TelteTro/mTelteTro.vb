' Stores and reads a table title for each grid under the key GridName & ".TieuDeBang". Four named
' grids keep it in MyCT.Infos, and all other grids keep it in the properties of a MyCT.HangMucs
' entry chosen by index, or of CurentHM by default. A missing or empty title falls back to
' Settings_ini.
Imports RenreDex.Zendaria.ZendariaData

Namespace Zendaria.TelteTro
Module mTelteTro
  Friend Property TieuDeBang(GridName As String, Optional iHMIndex As Integer = -1) As String
    Set(ByVal value As String)
      ' The order of the checks matters: one of the four named grids uses Infos even when iHMIndex
      ' is given.
      If is_zCongTrinh(GridName) Then
        AppMain.MyCT.Infos.Item(GridName & ".TieuDeBang") = value
      ElseIf iHMIndex >= 0 Then
        AppMain.MyCT.HangMucs(iHMIndex).getProperties.Item(GridName & ".TieuDeBang") = value
      Else
        AppMain.CurentHM.getProperties.Item(GridName & ".TieuDeBang") = value
      End If
    End Set
    Get
      Dim s As String = ""
      If is_zCongTrinh(GridName) Then
        With AppMain.MyCT
          If .Infos.ContainsKey(GridName & ".TieuDeBang") Then
            s = .Infos.Item(GridName & ".TieuDeBang")
          End If
        End With
      ElseIf iHMIndex >= 0 Then
        With AppMain.MyCT.HangMucs.Item(iHMIndex)
          If .getProperties.ContainsKey(GridName & ".TieuDeBang") Then
            s = .getProperties.Item(GridName & ".TieuDeBang")
          End If
        End With
      Else
        With AppMain.CurentHM
          If .getProperties.ContainsKey(GridName & ".TieuDeBang") Then
            s = .getProperties.Item(GridName & ".TieuDeBang")
          End If
        End With
      End If
      ' An empty stored title triggers the fallback, so storing "" can never hide the ini value.
      If s = "" Then s = TieuDeBang_From_Settings_ini(GridName)
      Return s
    End Get
  End Property

  Private Function TieuDeBang_From_Settings_ini(GridName As String) As String
    'tìm tieeufn đề bảng cho từng bảng tính theo quy ước GridName & ".TieuDeBang"
    'nếu tìm được thì trả về giá trị tìm thấy ở settings_ini
    If AppMain.Settings_ini Is Nothing Then Return ""
    ' A missing key gives "", which the getter then returns unchanged.
    If Not AppMain.Settings_ini.ContainsKey(GridName & ".TieuDeBang") Then Return ""
    Return AppMain.Settings_ini.Item((GridName & ".TieuDeBang"))
  End Function
  Private Function is_zCongTrinh(GridName As String) As Boolean
    ' For example, "GridTHKP" returns True, while a name such as "GridABC" returns False.
    If GridName = "GridTHGiaDuThau" Then Return True
    If GridName = "GridTHCPXD" Then Return True
    If GridName = "GridTHCPTB" Then Return True
    If GridName = "GridTHKP" Then Return True
    Return False
  End Function
End Module
End Namespace
