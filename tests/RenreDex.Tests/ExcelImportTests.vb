Imports Xunit
Imports NPOI.HSSF.UserModel

Public Class ExcelImportTests
  <Fact>
  Public Sub OpeningTheFileListsItsVisibleSheets()
    Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "TienLuong" & Guid.NewGuid().ToString("N") & ".xls")
    Dim wb As New HSSFWorkbook()
    wb.CreateSheet("Tiên lượng").CreateRow(0).CreateCell(0).SetCellValue("AB.11111")
    wb.CreateSheet("Ẩn")
    wb.CreateSheet("Đơn giá")
    wb.SetSheetHidden(1, NPOI.SS.UserModel.SheetState.Hidden)
    Using fs As New IO.FileStream(file, IO.FileMode.Create)
      wb.Write(fs)
    End Using
    Try
      Using frm As New DalleRa.ExcelIO.frmExcelImport
        frm.ExcelFile = file
        frm.Show()
        Assert.Equal({"Tiên lượng", "Đơn giá"}, frm.cb_TenSheet.Items.Cast(Of String)().ToArray())
        Assert.Equal("Tiên lượng", frm.cb_TenSheet.Text)
        Assert.Equal(file, frm.txt_FilePath.Text)
      End Using
    Finally
      IO.File.Delete(file)
    End Try
  End Sub
End Class
