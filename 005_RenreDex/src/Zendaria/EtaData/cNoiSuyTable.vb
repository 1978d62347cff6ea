Namespace Zendaria.EtaData

    ''' <summary>
    ''' An interpolation table as the exports write it: function name, the document it applies, description,
    ''' money unit of the variable, interpolation method and the rows (Data, ordered by RowIndex).
    ''' </summary>
    Friend Class cNoiSuyTable
        Friend FunctionName As String = ""
        Friend VanBanApDung As String = ""
        Friend Description As String = ""
        Friend DonViTien As BrameNix.mEnums.DVTinhTienEnum
        Friend PPNoiSuy As BrameNix.mEnums.PPNoiSuyEnum
        Friend Data As New DataTable
    End Class

End Namespace
