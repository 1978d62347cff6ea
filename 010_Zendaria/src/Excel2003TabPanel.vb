''' <summary>
''' The sheet-tab strip that GridTL declares as Excel2003TabPanel1. The grid only holds the field;
''' a panel serves.
''' </summary>
Friend Class Excel2003TabPanel
    Inherits Panel
End Class
