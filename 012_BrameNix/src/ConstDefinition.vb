' Written for the build from its callers (ConstDefinition.X, or X with Imports BrameNix.ConstDefinition).
' The separators of the program's packed data text: sp_iDataRow, sp_oDataRow and sp_iCell carry the values the
' first commit gives them elsewhere (AppMain of 008, mFriends); the others are own marks of the same kind.
Public Module ConstDefinition
    Public sp_iDataRow As String = Chr(150) & Chr(&H9F)
    Public sp_oDataRow As String = Chr(150) & Chr(&HA0)
    Public sp_iCell As String = Chr(150) & Chr(185)
    Public sp_iDataTable As String = Chr(150) & Chr(&HA1)
    Public sp_oDataTable As String = Chr(150) & Chr(&HA2)
    Public sp_iHMInfos As String = Chr(150) & Chr(&HA3)
    Public sp_oHMInfos As String = Chr(150) & Chr(&HA4)
    Public sp_iHangMuc As String = Chr(150) & Chr(&HA5)
    Public sp_oHangMuc As String = Chr(150) & Chr(&HA6)
    Public sp_iCongTrinh As String = Chr(150) & Chr(&HA7)
    Public sp_iCongViec As String = Chr(150) & Chr(&HA8)
    Public sp_iDuAn As String = Chr(150) & Chr(&HA9)
    Public sp_iQuyetToan As String = Chr(150) & Chr(&HAA)
    Public sp_oGiaiDoan As String = Chr(150) & Chr(&HAB)
    Public sp_iHPs As String = Chr(150) & Chr(&HAC)

    ''' <summary>
    ''' The addresses of the maker's web site and data service. The first commit does not hold them, so the
    ''' site's stay empty: a page that needs one fails as it does offline.
    ''' </summary>
    Public ReadOnly HomePage As String = ""
    Public ReadOnly HomePageForum As String = ""
    ' The data service: the setting DataETAvn of the program's .config (the update server stand-in, stubs/UpdateServer).
    Public ReadOnly DataETAvn As String = If(System.Configuration.ConfigurationManager.AppSettings("DataETAvn"), "")
End Module
