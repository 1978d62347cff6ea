' Written for the build (the first commit names Zendaria.ImportData.ImportData and declares it nowhere): File > open,
' open another estimate program's file and open from Excel, in their plainest working form, from the callers
' (Form1, GridTLQT). The program's own file (*.eta) opens as the project (cDuAn.Open); another program's file goes
' through the program's DCR readers (DCR.GetStandard_*), whose rows become the quantities of a new project.
Imports System.IO
Imports System.Windows.Forms

Namespace Zendaria.ImportData
    Friend Module ImportData

        ''' <summary>Which files the open dialog offers.</summary>
        Friend Enum FileFilterEnum
            DuToan_All
            DuToan_EtaLAN
            DuToan_G8
            DuToan_Escon
            DuToan_Delta
            DuToan_Gxd
            DuToan_Acitt
            DuToan_ADTPro
            ExcelFiles
            All_Files
        End Enum

        Private Function FilterText(ByVal Filter As FileFilterEnum) As String
            Select Case Filter
                Case FileFilterEnum.DuToan_EtaLAN : Return "File dự toán (*.eta)|*.eta"
                Case FileFilterEnum.DuToan_G8 : Return "File dự toán G8 (*.hce)|*.hce"
                Case FileFilterEnum.DuToan_Escon : Return "File dự toán Escon (*.esn;*.esu)|*.esn;*.esu"
                Case FileFilterEnum.DuToan_Delta : Return "File dự toán Delta (*.dtc;*.dtc8)|*.dtc;*.dtc8"
                Case FileFilterEnum.DuToan_Gxd : Return "File dự toán GXD (*.xls;*.xlsx)|*.xls;*.xlsx"
                Case FileFilterEnum.DuToan_Acitt : Return "File dự toán Acitt (*.xls;*.xlsx)|*.xls;*.xlsx"
                Case FileFilterEnum.DuToan_ADTPro : Return "File dự toán ADTPro (*.xls;*.xlsx)|*.xls;*.xlsx"
                Case FileFilterEnum.ExcelFiles : Return "File Excel (*.xls;*.xlsx)|*.xls;*.xlsx"
                Case FileFilterEnum.All_Files : Return "Tất cả (*.*)|*.*"
                Case Else
                    Return "File dự toán|*.eta;*.etax;*.telraren;*.hce;*.esn;*.esu;*.dtc;*.dtc8;*.xls;*.xlsx;*.dbf|Tất cả (*.*)|*.*"
            End Select
        End Function

        ''' <summary>Asks for a file when FileName is empty; True when the file became the open project.</summary>
        Friend Function Import(ByVal FileName As String, ByVal Filter As FileFilterEnum) As Boolean
            Try
                If FileName = "" Then
                    Using dlg As New OpenFileDialog
                        dlg.Filter = FilterText(Filter)
                        If dlg.ShowDialog() <> DialogResult.OK Then Return False
                        FileName = dlg.FileName
                    End Using
                End If
                If Not File.Exists(FileName) Then
                    MsgBox("Không tồn tại file.", MsgBoxStyle.Exclamation, AppMain.AppName) : Return False
                End If

                If AppMain.DA.Changed Then
                    Select Case MsgBox("Dữ liệu công trình đã có sự thay đổi. Bạn có muốn lưu lại hay không?", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, AppMain.AppName)
                        Case MsgBoxResult.Cancel : Return False
                        Case MsgBoxResult.Yes : If Not Zendaria.IO.mIO.SaveDA(False) Then Return False
                    End Select
                End If

                If Path.GetExtension(FileName).ToLower = ".eta" Then
                    If Not AppMain.DA.Open(FileName) Then
                        MsgBox("Mở file thất bại.", MsgBoxStyle.Exclamation, AppMain.AppName) : Return False
                    End If
                Else
                    Dim s() As Byte = GetStandard(FileName)
                    If s Is Nothing Then
                        MsgBox("Mở file thất bại.", MsgBoxStyle.Exclamation, AppMain.AppName) : Return False
                    End If
                    AppMain.DA.CreateDefault()
                    AppMain.HMIndex = 0
                    AddRows(s, AppMain.CurentHM.TLData.Data)
                    AppMain.CurentHM.TLData.AutoSTT(AppMain.CurentHM, False)
                    AppMain.CurentHM.TLData.CalcSheet(-1)
                    AppMain.DA.Changed = True
                End If

                With Form1
                    ' The project's own book (TinhTP, TenDG) is chosen before its first item is shown and worked out.
                    .SetDonGia()
                    .ULeftPanel1.RefreshInfo()
                    .ULeftPanel1.SelectNode("n_hm0")
                    .UMainContents1.UHMEditor1.UTienLuong1.GridTL1.Draw()
                    .RefreshTitle()
                End With
                ToolBar.mToolBar.RecentProjects_Add(FileName)
                Return True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "ImportData.Import", FileName, Nothing)
                Return False
            End Try
        End Function

        ''' <summary>Adds the quantities of an Excel file to the end of Data (a quantities table); True, and the project changed, when rows came.</summary>
        Friend Function ImportExcelToHM(ByVal FileName As String, ByVal Data As DataTable) As Boolean
            Try
                If FileName = "" Then
                    Using dlg As New OpenFileDialog
                        dlg.Filter = FilterText(FileFilterEnum.ExcelFiles)
                        If dlg.ShowDialog() <> DialogResult.OK Then Return False
                        FileName = dlg.FileName
                    End Using
                End If
                Dim s() As Byte = DCR.GetStandard_Excel(FileName, Form1)
                If s Is Nothing Then Return False
                If AddRows(s, Data) = 0 Then Return False
                AppMain.DA.Changed = True
                Return True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "ImportData.ImportExcelToHM", FileName, Nothing)
                Return False
            End Try
        End Function

        ''' <summary>The DCR reader of the file's kind, by its extension.</summary>
        Private Function GetStandard(ByVal FileName As String) As Byte()
            Select Case Path.GetExtension(FileName).ToLower
                Case ".hce" : Return DCR.GetStandard_HCE(FileName)
                Case ".esn", ".esu" : Return DCR.GetStandard_ESU(FileName)
                Case ".dtc" : Return DCR.GetStandard_DTC(FileName)
                Case ".dtc8", ".dtc9" : Return DCR.GetStandard_DTC8(FileName, Form1)
                Case ".dbf" : Return DCR.GetStandard_DBF(FileName)
                Case ".etax" : Return Global.Zendaria.DCR.GetStandard_ETAX(FileName)
                Case ".telraren" : Return DCR.GetStandard_ETA(FileName)
                Case ".xls", ".xlsx" : Return DCR.GetStandard_Excel(FileName, Form1)
                Case Else : Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' A DCR reader's rows (packed with the readers' key) into quantity rows, each a blank row that cTLData.RowAdd
        ''' adds after the last row of Data (its text cells empty, not null): fields 0-2 are the code, name and
        ''' unit, 3-7 the dimensions (SoCK, Dai, Rong, Cao, HSPhu), 8-12 the quantity and the unit prices (KL, DGVL,
        ''' DGVLp, DGNC, DGM), 13-15 the factors (HSVL, HSNC, HSM; numbers, 1 where not one). Rows of ten fields or fewer are skipped.
        ''' </summary>
        Private Function AddRows(ByVal s() As Byte, ByVal Data As DataTable) As Integer
            s = FenveVia.Compression.CompressFuns.DecompressByte(s, FenveVia.Paende.PAEnde.GS(""))
            If s Is Nothing Then Return 0
            Dim n As Integer = 0
            Dim TLData As New WelroVan.cTLData With {.Data = Data}
            Dim Cols() As String = {"MSCV", "TenCV", "DVTinh", "SoCK", "Dai", "Rong", "Cao", "HSPhu", "KL", "DGVL", "DGVLp", "DGNC", "DGM", "HSVL", "HSNC", "HSM"}
            For Each rowStr As String In Split(System.Text.Encoding.UTF8.GetString(s), ConstDefinition.sp_oDataRow)
                Dim f() As String = Split(rowStr, ConstDefinition.sp_iDataRow)
                If f.Length <= 10 Then Continue For
                Dim dr As DataRow = TLData.RowAdd()(0)
                For i As Integer = 0 To Math.Min(f.Length, Cols.Length) - 1
                    dr(Cols(i)) = If(i >= 13, CObj(BrameNix.Converts.ToDbl(f(i), 1)), f(i))
                Next
                n += 1
            Next
            Return n
        End Function
    End Module
End Namespace
