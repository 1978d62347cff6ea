Imports BrameNix

Namespace Zendaria.EtaData
''' <summary>
''' Written for the build (the price sheets call it, no part of cHPCV has it): replacing the code of a cost item
''' in a work item's lists, as the machine and labour price sheets do when the user changes a code in their table.
''' </summary>
Partial Friend Class cHPCV

    ''' <summary>
    ''' Gives the items of code MSVTCu in the lists of LoaiHP (VL: main and extra materials, NC: labour, M: machines,
    ''' All: every list) the code MSVTMoi, down to Depth levels of their own components (1: the list itself).
    ''' Returns how many items were changed.
    ''' </summary>
    Friend Function ThayMSVT(ByVal MSVTCu As String, ByVal MSVTMoi As String, ByVal LoaiHP As BrameNix.mEnums.LoaiHPEnum, ByVal Depth As Integer) As Integer
        Dim Lists As New List(Of ElriNia.cHP())
        Select Case LoaiHP
            Case BrameNix.mEnums.LoaiHPEnum.VL, BrameNix.mEnums.LoaiHPEnum.VLp : Lists.Add(VatLieuCs) : Lists.Add(VatLieuPs)
            Case BrameNix.mEnums.LoaiHPEnum.NC : Lists.Add(NhanCongs)
            Case BrameNix.mEnums.LoaiHPEnum.M : Lists.Add(Mays)
            Case Else : Lists.Add(VatLieuCs) : Lists.Add(VatLieuPs) : Lists.Add(NhanCongs) : Lists.Add(Mays)
        End Select
        Dim n As Integer = 0
        For Each HPs As ElriNia.cHP() In Lists
            n += ThayMSVT(HPs, MSVTCu, MSVTMoi, Depth)
        Next
        Return n
    End Function

    ''' <summary>The same over every list, to the first level of components.</summary>
    Friend Function ThayMSVT(ByVal MSVTCu As String, ByVal MSVTMoi As String) As Integer
        Return ThayMSVT(MSVTCu, MSVTMoi, BrameNix.mEnums.LoaiHPEnum.All, 2)
    End Function

    Private Shared Function ThayMSVT(ByVal HPs As ElriNia.cHP(), ByVal MSVTCu As String, ByVal MSVTMoi As String, ByVal Depth As Integer) As Integer
        If HPs Is Nothing OrElse Depth < 1 Then Return 0
        Dim n As Integer = 0
        Dim cu As String = MSVTCu.Trim.ToUpper
        For Each hp As ElriNia.cHP In HPs
            If hp Is Nothing Then Continue For
            If Converts.ToStr(hp.MSVT, "").Trim.ToUpper = cu Then
                hp.MSVT = MSVTMoi
                n += 1
            End If
            n += ThayMSVT(hp.HP, MSVTCu, MSVTMoi, Depth - 1)
        Next
        Return n
    End Function
End Class
End Namespace
