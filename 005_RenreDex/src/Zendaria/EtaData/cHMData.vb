Imports BrameNix.ConstDefinition

Namespace Zendaria.EtaData

    ''' <summary>
    ''' One item of work as the Excel exports read it (one row of the export data, after the works header): the
    ''' item's name and its tables by name (Datas: "Data2", "Data9", "GridChietTinh", ... as DataTable) with each
    ''' table's settings text (DatasInfos). Row layout: TenHM, then one entry per table, all joined by sp_oHMInfos;
    ''' an entry is Name sp_iHMInfos Info sp_iHMInfos the table (MiraLio DataTable2Str, compressed with
    ''' FenveVia CompressString so that it holds no separator of the row).
    ''' </summary>
    Friend Class cHMData
        Friend TenHM As String = ""
        Friend Datas As New Hashtable
        Friend DatasInfos As New Hashtable

        Friend Sub New(ByVal HMStr As String)
            If HMStr = "" Then Exit Sub
            Dim entries() As String = Split(HMStr, sp_oHMInfos)
            TenHM = entries(0)
            For i As Integer = 1 To entries.Length - 1
                Dim s() As String = Split(entries(i), sp_iHMInfos)
                If s.Length < 3 OrElse s(0) = "" OrElse Datas.ContainsKey(s(0)) Then Continue For
                DatasInfos.Add(s(0), s(1))
                Dim tb As DataTable = Nothing
                If s(2) <> "" Then tb = MiraLio.EtaDataTable.mDataTable.DataTableFromStr(FenveVia.Compression.CompressFuns.DeCompressString(s(2)))
                Datas.Add(s(0), tb)
            Next
            ' The estimate export's unit price analysis (WeltaFen mExport_ChietTinh) reads the analysis table and its
            ' settings as Data14 and the machine price compensation settings as Data10.
            For Each n() As String In New String()() {New String() {"Data14", "GridChietTinh"}, New String() {"Data10", "GridBGCM"}}
                If Datas.ContainsKey(n(1)) AndAlso Not Datas.ContainsKey(n(0)) Then Datas.Add(n(0), Datas(n(1))) : DatasInfos.Add(n(0), DatasInfos(n(1)))
            Next
        End Sub
    End Class

End Namespace
