Namespace Zendaria.EtaPrint
Public Class prCuocTC442
    Inherits cPrintBase

    Private sheet As CuocTC.cCuocTC_DongThap

    Public Sub New(ByVal isheet As MiraLio.Interfaces.iSoltaVex)
        MyBase.New()
        MakeNew(isheet)
    End Sub

    Private Sub MakeNew(ByVal isheet As MiraLio.Interfaces.iSoltaVex)
        ' The sheet must be a cCuocTC_DongThap; any other iSoltaVex fails this conversion at run
        ' time.
        sheet = isheet
        If sheet Is Nothing Then
            Data = Nothing
            ColWidths = Nothing
        Else
            Data = sheet.Data
            ColWidths = sheet.ColWidths
        End If

        ' These sections stay hidden even when no sheet is given.
        Me.ReportHeader.Visible = False
        Me.GroupHeader.Visible = False
        Me.ReportFooter.Visible = False
    End Sub

End Class
End Namespace
