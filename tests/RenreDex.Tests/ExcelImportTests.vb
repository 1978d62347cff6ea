Imports Xunit
Imports System.Windows.Forms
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

  ' A workbook of one work on its sheet "Tiên lượng": AB.11312, Đào móng, m3 (B-D), quantity 25 (G), labour price 85,000 (I).
  Private Shared Function WorkFile() As String
    Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), "TienLuong" & Guid.NewGuid().ToString("N") & ".xls")
    Dim wb As New HSSFWorkbook()
    Dim ws = wb.CreateSheet("Tiên lượng")
    ws.CreateRow(0).CreateCell(1).SetCellValue("Mã hiệu")
    Dim r = ws.CreateRow(1)
    r.CreateCell(1).SetCellValue("AB.11312") : r.CreateCell(2).SetCellValue("Đào móng") : r.CreateCell(3).SetCellValue("m3")
    r.CreateCell(6).SetCellValue(25.0) : r.CreateCell(8).SetCellValue(85000.0)
    Using fs As New IO.FileStream(file, IO.FileMode.Create)
      wb.Write(fs)
    End Using
    Return file
  End Function

  ' The user's answers to File > import from Excel into the item on screen (started): File, its sheet, its columns
  ' (code B, name C, unit D, quantity G, labour price I) and the first data row, then keeps the file's data.
  Private Shared Function Answering(ByVal File As String) As Timer
    Dim answer As New Timer With {.Interval = 100}
    AddHandler answer.Tick,
      Sub()
        For Each b As Form In Application.OpenForms.Cast(Of Form).ToList()
          If b.GetType.Name = "DialogForm" Then
            b.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = File
            b.AcceptButton.PerformClick()
          ElseIf TypeOf b Is DalleRa.ExcelIO.frmCustomImport Then
            Dim f = CType(b, DalleRa.ExcelIO.frmCustomImport)
            f.cb_TenSheet.SelectedIndex = 0 : f.DongBD = "2"
            f.txt_MSCV.Text = "B" : f.txt_TenCV.Text = "C" : f.txt_DVTinh.Text = "D" : f.txt_KL.Text = "G" : f.txt_DGNC.Text = "I"
            f.cmd_OK.PerformClick()
          ElseIf TypeOf b Is RenreDex.MsgBoxYesNo Then
            CType(b, RenreDex.MsgBoxYesNo).cmd_No.PerformClick()
          End If
        Next
      End Sub
    answer.Start()
    Return answer
  End Function

  ' File > import from Excel into the item on screen, from the README's start (book HaNoi_2024, a work typed), the
  ' file's data kept: its work comes after the typed one with the file's quantity and labour price, the typed
  ' work keeps its own, and the item's unit price breakdown (its bid prices tab) takes both; no error box.
  <Fact>
  Public Sub ExcelWorksComeAfterTheItemsWorksWithTheFilesPrices()
    Dim file As String = WorkFile()
    Dim answer As Timer = Nothing
    Try
      Using t As New ToolBarBookTests
        t.ChooseBook()
        t.TypeWork(5, "AF.11111", "2")
        Dim typed As Double = MiraLio.GetCellDouble(CStr(AppMain.CurentHM.TLData(5)("GTNC")), 0)
        answer = Answering(file)
        Assert.Equal("", BoxesShownBy(Sub()
                                        t.Main.mnu_OpenExcelToCurTienLuong.PerformClick()
                                        t.Main.UMainContents1.UHMEditor1.TabControl_Content.SelectedIndex = 4
                                      End Sub, True))
        Dim w As DataRow = AppMain.CurentHM.TLData.Data.Select("MSCV='AB.11312'").Single()
        Assert.True(CInt(w("RowIndex")) > 5)
        Assert.Equal(2125000.0, MiraLio.GetCellDouble(CStr(w("GTNC")), 0))
        Assert.Equal(typed, MiraLio.GetCellDouble(CStr(AppMain.CurentHM.TLData(5)("GTNC")), 0))
        Dim bang As DataTable = t.Main.UMainContents1.UHMEditor1.UDuThau1.GridChietTinh1.BangChietTinh.Data
        Assert.Equal({"AF.11111", "AB.11312"}, bang.Select("Nhom='CV'", "RowIndex").Select(Function(x) Split(CStr(x("MSCV")), BrameNix.ConstDefinition.sp_iCell)(0)))
      End Using
    Finally
      answer?.Dispose()
      IO.File.Delete(file)
    End Try
  End Sub

  ' The same import into a project just saved (unchanged) leaves it changed, so File > Open, New and Exit ask to save
  ' it ("Dữ liệu công trình đã có sự thay đổi…") and the imported works are not lost.
  <Fact>
  Public Sub ExcelWorksLeaveTheProjectChanged()
    Dim file As String = WorkFile(), eta As String = IO.Path.ChangeExtension(file, ".eta")
    Dim answer As Timer = Nothing
    Try
      Using t As New ToolBarBookTests
        t.ChooseBook()
        AppMain.DA.FullName = eta : t.Main.mnu_Save.PerformClick()
        Assert.False(AppMain.DA.Changed)
        answer = Answering(file)
        Assert.Equal("", BoxesShownBy(Sub() t.Main.mnu_OpenExcelToCurTienLuong.PerformClick(), True))
        Assert.Equal(1, AppMain.CurentHM.TLData.Data.Select("MSCV='AB.11312'").Length)
        Assert.True(AppMain.DA.Changed)
      End Using
    Finally
      answer?.Dispose()
      IO.File.Delete(file) : IO.File.Delete(eta)
    End Try
  End Sub
  ' The custom import's first row: text that is no number gives no row (-1) rather than an error.
  <Fact>
  Public Sub CustomImportFirstRowThatIsNoNumberGivesNoRow()
    Using frm As New DalleRa.ExcelIO.frmCustomImport
      frm.DongBD = "abc"
      Assert.Equal(-1, CInt(frm.DongBD))
    End Using
  End Sub
End Class
