Namespace Zendaria

    ''' <summary>
    ''' The cost summary template of the whole works (cQuyetToan.MauTHKP / cCongTrinh.MauTHKP). It has the layout
    ''' and members of an item's template (cMauTHKPHM: name, sector, rates, lines, FromStr/ToStrX, Path).
    ''' </summary>
    <Serializable()> Public Class cMauTHKP
        Inherits cMauTHKPHM
    End Class

End Namespace
