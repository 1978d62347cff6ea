' Written for the build from its callers (ExportExcel_QT/WeltaFen mExport_CuocOto: uVatLieuQT.UcCuocOtoNew_5881
' .GetWB(iHMIndex)): the road freight sheet by decision 588 (FileCuoc588) of an item, in the plainest working form.
' The exports copy its "CuocVanChuyen" sheet for the items that keep 588 road freight data (DataCuoc588); the
' other items have no such sheet (Nothing), and the exports keep their own freight table.
Imports SpreadsheetGear

Public Class ucCuocOtoNew
    Inherits UserControl

    Friend SgView1 As New SGView With {.Dock = DockStyle.Fill}
    Private ctc As FileCuocOto = New FileCuoc588

    Public Sub New()
        Controls.Add(SgView1)
    End Sub

    ''' <summary>The 588 road freight workbook of item iHMIndex (template MauCuocOto588.xls in PathData, filled
    ''' with that item), or Nothing when the item keeps no 588 road data or the template is missing.</summary>
    Friend Function GetWB(ByVal iHMIndex As Integer) As IWorkbook
        If AppMain.MyCT Is Nothing OrElse iHMIndex < 0 OrElse iHMIndex >= AppMain.MyCT.HangMucs.Count Then Return Nothing
        Dim HM = AppMain.MyCT.HangMucs(iHMIndex)
        If HM.DataCuoc588 Is Nothing OrElse HM.DataCuoc588.Count = 0 Then Return Nothing
        Dim sFileMau As String = BrameNix.ZentaLio.PathData & "MauCuocOto588.xls"
        If Not IO.File.Exists(sFileMau) Then Return Nothing
        Dim iCurHMIndex As Integer = AppMain.HMIndex
        Dim MeLock As Boolean = SgView1.GetLock()
        Try
            AppMain.HMIndex = iHMIndex
            SgView1.WBV.ActiveWorkbook = Factory.GetWorkbook(sFileMau, AppMain.OpenExcelCultureInfo)
            SgView1.WBV.ActiveWorkbook.Worksheets("CuocVanChuyen").Select()
            ctc.FillData(SgView1.WBV)
            Return SgView1.WBV.ActiveWorkbook
        Catch ex As Exception
            Return Nothing
        Finally
            AppMain.HMIndex = iCurHMIndex
            SgView1.ReleaseLock(MeLock)
        End Try
    End Function
End Class
