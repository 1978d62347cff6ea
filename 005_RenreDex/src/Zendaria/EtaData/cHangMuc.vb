Imports RenreDex.Zendaria.ZendariaData

Namespace Zendaria.EtaData

    ''' <summary>
    ''' An item of work of the works (cCongTrinh.HangMucs). It holds what a settlement stage (cGiaiDoan) holds:
    ''' quantities (TLData), prices, labour and machine settings, summaries, all written by DataClass and read
    ''' back by New(HMStr) in the same layout.
    ''' </summary>
    <Serializable()> Friend Class cHangMuc
        Inherits cGiaiDoan

        Friend Sub New(Optional ByVal HMStr As String = "")
            MyBase.New(HMStr)
        End Sub
    End Class

End Namespace
