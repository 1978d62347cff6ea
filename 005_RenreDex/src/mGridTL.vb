''' <summary>
''' Written for the build: a setting both quantities sheets read (GridTL_Paste, GridTLQT.14) and no
''' file declares. True writes the short name of the unit-price book into the State column of a
''' work just laid out.
''' </summary>
Friend Module mGridTL
    Friend GridTL_TenDGToState As Boolean = False
End Module
