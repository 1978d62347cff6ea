Namespace Zendaria.SheetLinks
    ''' <summary>
    ''' Written for the build from its callers (GridTHVLQT.FillData, GridTHMQT.FillData, GridBGCMQT): the tables the
    ''' summary sheets last filled, kept where other sheets can reach them.
    ''' </summary>
    Friend Module mLinks
        Friend DataTHVL As DataTable
        Friend DataTHM As DataTable
    End Module
End Namespace
