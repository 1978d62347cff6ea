' Written for the build (the first commit names DCR.cGetStandard and declares it nowhere): the reader behind
' GetStandard_Excel, in its plainest working form. It asks the sheet, the columns and the first row of the
' quantities (008's frmCustomImport over the workbook), keeps them as a MauExcelStructure and reads the rows
' into the DCR readers' form: code, name, unit, SoCK, Dai, Rong, Cao, HSPhu, KL, DGVL, DGVLp, DGNC, DGM, HSVL,
' HSNC, HSM (split by sp_iDataRow, rows by sp_oDataRow), packed with the readers' key.
Imports System.Windows.Forms
Imports BrameNix.ConstDefinition

Namespace DCR
Friend Class cGetStandard
    Friend ParentForm As Object
    Friend Filename As String

    Friend Function GetStandard() As Byte()
        If Not IO.File.Exists(Filename) Then Return Nothing
        Dim WBV As New SpreadsheetGear.Windows.Forms.WorkbookView
        WBV.ActiveWorkbook = SpreadsheetGear.Factory.GetWorkbook(Filename, Globalization.CultureInfo.InvariantCulture)
        Using frm As New DalleRa.ExcelIO.frmCustomImport
            frm.WBV = WBV
            If frm.ShowDialog(TryCast(ParentForm, IWin32Window)) <> DialogResult.OK Then Return Nothing
            Dim Mau As New MauExcelStructure("", "", "", CInt(frm.DongBD), frm(2), frm(3), frm(4), frm(13), frm(14), frm(15), frm(16),
                frm(6), frm(7), frm(8), frm(9), frm(10), "0", frm(12), frm(21), frm(22), frm(23),
                WBV.ActiveWorkbook.Worksheets(frm.TLIndex).Name, False, 0)
            Return Read(Mau)
        End Using
    End Function

    ''' <summary>The rows of the template's sheet from its first row on that have a code or a name.</summary>
    Friend Function Read(ByVal Mau As MauExcelStructure) As Byte()
        Dim WS As SpreadsheetGear.IWorksheet = SpreadsheetGear.Factory.GetWorkbook(Filename, Globalization.CultureInfo.InvariantCulture).Worksheets(Mau.SheetName)
        If WS Is Nothing Then Return Nothing
        Dim Cols() As Integer = {Mau.iMSCV, Mau.iTenCV, Mau.iDVTinh, Mau.iSCK, Mau.iDai, Mau.iRong, Mau.iCao, Mau.iHSP, Mau.iKL,
            Mau.iDGVL, Mau.iDGVLp, Mau.iDGNC, Mau.iDGM, ColIndex(Mau.HSVL), ColIndex(Mau.HSNC), ColIndex(Mau.HSM)}
        Dim LastRow As Integer = WS.UsedRange.Row + WS.UsedRange.RowCount - 1
        Dim Rows As New List(Of String)
        For r As Integer = Mau.DongBD To LastRow
            Dim f(Cols.Length - 1) As String
            For i As Integer = 0 To Cols.Length - 1
                f(i) = If(Cols(i) < 0, If(i >= 13, "1", ""), WS.Cells(r, Cols(i)).Text.Trim)
            Next
            If f(0) = "" AndAlso f(1) = "" Then Continue For
            Rows.Add(String.Join(sp_iDataRow, f))
        Next
        If Rows.Count = 0 Then Return Nothing
        Return FenveVia.Compression.CompressFuns.CompressByte(System.Text.Encoding.UTF8.GetBytes(String.Join(sp_oDataRow, Rows)), FenveVia.Paende.PAEnde.GS(""))
    End Function

    Private Shared Function ColIndex(ByVal Col As String) As Integer
        Return If(Col = "0" OrElse Col = "", -1, ABCHexU(Col))
    End Function
End Class
End Namespace
