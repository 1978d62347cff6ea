' Keeps a fixed table of price-document keys paired with display labels, and looks up wage
' coefficients per document. Each entry is one string of key, the sp_iDataRow separator and label,
' which the lookups split apart. VanbanGiaNCs_Inits must run first, or the table stays empty.
Imports BrameNix.ConstDefinition


Namespace Zendaria.NhanCongs
Friend Module mNhanCongs
    Friend VanbanGiaNCs As New List(Of String)
    Friend Sub VanbanGiaNCs_Inits()
        ' Builds a new list instead of appending, so repeated initialisation does not duplicate
        ' entries.
        VanbanGiaNCs = New List(Of String)
        With VanbanGiaNCs '- Key - Value
            .Add("ND2052004" & sp_iDataRow & "NĐ 205/2004/NĐ-CP")
            .Add("TT012015" & sp_iDataRow & "TT 01/2015/TT-BXD")
            .Add("TT052016" & sp_iDataRow & "TT 05/2016/TT-BXD")
            .Add("TT152019" & sp_iDataRow & "TT 15/2019/TT-BXD")
            .Add("TT132021" & sp_iDataRow & "TT 13/2021/TT-BXD")

        End With
    End Sub

    Friend Function VanbanGiaNCs_GetKey(ByVal Value As String) As String
        If Value = "" Then Return ""
        ' Contains also matches labels that only begin with Value, so the split label is compared
        ' exactly below.
        Dim LR As List(Of String) = VanbanGiaNCs.FindAll(Function(c As String) c.Contains(sp_iDataRow & Value))
        If LR.Count = 0 Then Return ""
        For Each Item As String In LR
            Dim TmpArr() As String = Split(Item, sp_iDataRow)
            If TmpArr(1) = Value Then Return TmpArr(0)
        Next
        Return ""
    End Function

    Friend Function VanbanGiaNCs_GetValue(ByVal key As String) As String
        If key = "" Then Return ""
        ' This prefilter also matches keys that only end with key, so the split key must equal it
        ' exactly.
        Dim LR As List(Of String) = VanbanGiaNCs.FindAll(Function(c As String) c.Contains(key & sp_iDataRow))
        If LR.Count = 0 Then Return ""
        For Each Item As String In LR
            Dim TmpArr() As String = Split(Item, sp_iDataRow)
            If TmpArr(0) = key Then Return TmpArr(1)
        Next
        Return ""
    End Function

    Friend Function VanbanGiaNCs_Values() As String()
        ' With an empty table the upper bound is -1, which gives a zero-length array.
        Dim _Result(VanbanGiaNCs.Count - 1) As String
        Dim TmpStr() As String
        For i As Integer = 0 To VanbanGiaNCs.Count - 1
            TmpStr = Split(VanbanGiaNCs(i), sp_iDataRow)
            _Result(i) = TmpStr(1)
        Next
        Return _Result
    End Function

    Friend Function GetHSLuong(ByVal MSVT As String, ByVal VanBan As String) As Double
        Return _GetHSLuong(MSVT, VanBan)
    End Function

    Private Function _GetHSLuong(ByVal MSVT As String, ByVal VanBan As String) As Double
        Dim DG As Double = DGCollection.DGCollect.HSLuong(MSVT, VanBan)
        ' For TT052016, a positive TT012015 coefficient replaces its own value: an own value of
        ' 2.5 with TT012015 at 2.3 gives 2.3, while a TT012015 result of 0 keeps 2.5.
        If VanBan = "TT052016" Then
            Dim temp As Double = GetHSLuong(MSVT, "TT012015")
            If temp > 0 Then
                If DG <> temp Then DG = temp
            End If
        End If
        Return DG
    End Function

End Module
End Namespace
