' Holds the price menu handlers of a user control that edit the GiaGoc column of the shared _Data
' table. One handler copies GiaHT into GiaGoc. Two others look up each material code, one in a
' chosen .dge file and one in DGCollection, and write back only positive prices. A last path
' applies an averaged-price table from a file picked in a dialog. After any edit, the handlers
' redraw, through UpdateData/FillData/Draw or through Update2TLData/Draw, and pass exceptions to
' mEEr.Report.
Imports System.Data
Imports BrameNix
Imports MiraLio
Imports MivaTix
Imports BrameNix.TinhGiaNC
Imports DalleRa.ExcelIO

Partial Public Class GridGiaM
    Inherits UserControl

    ''' <summary>
    ''' Material codes. The only use here is that a Nothing or empty list stops the cloud price
    ''' dialog from opening.
    ''' </summary>
    Private AllMSVTs As List(Of String)
    ''' <summary>
    ''' Price table shared by all handlers. They read the columns MSVT, RowIndex, GiaGoc and GiaHT.
    ''' </summary>
    Private _Data As DataTable

    ''' <summary>
    ''' After a Yes answer, overwrites GiaGoc with GiaHT on every row whose MSVT is not empty. A No
    ''' answer or a missing table leaves the data untouched.
    ''' </summary>
    Private Sub mnu_DatGiaGocBangGiaHT_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If _Data Is Nothing Then Exit Sub
            If (MsgBox("Bạn có chắc chắn muốn đặt giá gốc bằng giá hiện trường hay không?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) <> MsgBoxResult.Yes) Then Exit Sub
            Dim ArrDr() As DataRow
            ArrDr = _Data.Select("MSVT<>''")
            If ArrDr Is Nothing Then Return
            If ArrDr.Length = 0 Then Return
            Dim COlGiaGoc As DataColumn = _Data.Columns("GiaGoc")
            Dim COlGiaHT As DataColumn = _Data.Columns("GiaHT")
            For i As Integer = 0 To ArrDr.Length - 1
                ArrDr(i)(COlGiaGoc) = ArrDr(i)(COlGiaHT)
            Next
            ArrDr = Nothing

            ' Commits the copied values so the rows no longer count as modified before
            ' UpdateData(-1), FillData and Draw run.
            _Data.AcceptChanges()
            UpdateData(-1)
            FillData()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaVL.mnu_DatGiaGocBangGiaHT_Click")
        End Try
    End Sub

    ''' <summary>
    ''' The counter n counts only rows that got a positive price. A cancelled dialog, a failed Load
    ''' or no matches leaves n at 0, so the grid is neither refreshed nor the message shown.
    ''' </summary>
    Private Sub mnu_LoadGiaFromDGE_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim n As Integer = 0
            Dim KH As New OpenFileDialog()
            KH.Filter = "File đơn giá Eta (*.dge)|*.dge"
            If KH.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Dim DG As New Zendaria.EtaData.cDonGia
                If DG.Load(KH.FileName, AppMain.TinhTP_FolderName) Then
                    ' Skips rows with RowIndex below 4 and rows with empty codes, and processes
                    ' the rest in RowIndex order.
                    Dim arrDr() As DataRow = _Data.Select("(RowIndex>=4)AND(MSVT<>'')", "RowIndex")
                    If arrDr Is Nothing Then Exit Sub
                    If arrDr.Length <= 0 Then Exit Sub
                    Dim ColGiaGoc As DataColumn = _Data.Columns("GiaGoc")
                    Dim MSHH As String
                    Dim GiaGoc As Double
                    For i As Integer = 0 To arrDr.Length - 1
                        ' Codes are trimmed and upper-cased before lookup, so " ab12 " is searched
                        ' as "AB12".
                        MSHH = Converts.ToStr(arrDr(i)("MSVT"), "").Trim.ToUpper
                        If MSHH <> "" Then
                            Dim EtaVT As ElriNia.cVatTu = DG.GetVatTu(MSHH)
                            If (Not EtaVT Is Nothing) Then
                                GiaGoc = Converts.ToDbl(EtaVT.GiaGoc, 0)
                                ' A zero, negative or unconvertible price (ToDbl falls back to 0)
                                ' keeps the row's existing GiaGoc.
                                If GiaGoc > 0 Then
                                    arrDr(i)(ColGiaGoc) = GiaGoc
                                    n += 1
                                End If
                            End If
                        End If
                    Next
                    arrDr = Nothing
                End If
                DG = Nothing
            End If
            KH = Nothing
            If n > 0 Then
                Update2TLData(-1)
                Draw()
                MsgBox(n & " vật liệu đã được cập nhật giá gốc.", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly)
            End If
        Catch ex As Exception
            mEEr.Report(ex, "GridGiaNC.mnu_LoadGiaFromDGE_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Same row filter and positive-price rule as the .dge loader, but looks up prices through
    ''' DGCollection.DGCollect.GetVT and shows no count message.
    ''' </summary>
    Private Sub mnu_TraLaiGiaGoc_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If MsgBox("Bạn có chắc chắn muốn tra lại giá gốc hay không?", MsgBoxStyle.Information Or MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then Exit Sub
            Dim arrDr() As DataRow = _Data.Select("(RowIndex>=4)AND(MSVT<>'')")
            If arrDr Is Nothing Then Exit Sub
            If arrDr.Length <= 0 Then Exit Sub
            Dim MSHH As String
            Dim newGiaGoc As Double
            Dim ColGiaGoc As DataColumn = _Data.Columns("GiaGoc")
            Dim NumberOfChanged As Integer = 0
            For i As Integer = 0 To arrDr.Length - 1
                MSHH = Converts.ToStr(arrDr(i)("MSVT"), "").Trim.ToUpper
                If MSHH <> "" Then
                    Dim VT As ElriNia.cVatTu = DGCollection.DGCollect.GetVT(MSHH)
                    If (Not VT Is Nothing) Then
                        newGiaGoc = Converts.ToDbl(VT.GiaGoc, 0)
                        If newGiaGoc > 0 Then
                            arrDr(i)(ColGiaGoc) = newGiaGoc
                            NumberOfChanged += 1
                        End If
                    End If
                End If
            Next
            If NumberOfChanged > 0 Then
                Update2TLData(-1)
                Draw()
            End If
            arrDr = Nothing
        Catch ex As Exception
            mEEr.Report(ex, "mnu_TraLaiGiaGoc_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when the file does not exist or the reader sets IsErr. The reader receives the
    ''' file's directory, not the file path.
    ''' </summary>
    Friend Function ApDungGiaTB(ByVal file As String) As Boolean
        If System.IO.File.Exists(file) = False Then
            Return False
        End If
        Dim Err As String = ""
        Dim IsErr As Boolean = False
        Dim GiaTB As Hashtable = GiaTBIO.mGiaTBIO.OpenFromFile(IO.Path.GetDirectoryName(file), Err, IsErr)
        If IsErr Then Return False
        Me.ApDungGiaTBMay(GiaTB, Err)
        ' Only when the province combo shows this text and the file name starts with this prefix
        ' (compared in lower case) are four fixed SpecialGia values written. This happens after
        ' the table has been applied.
        If AppMain.cbTinhTP.Text = "Bình Định" AndAlso IO.Path.GetFileName(file).ToLower.StartsWith("GiaCM_2015.05_2101".ToLower) Then
            With AppMain.CurentHM
                .SpecialGia("GiaNLGoc_Đ") = 1518
                .SpecialGia("GiaNLGoc_D") = 14536
                .SpecialGia("GiaNLGoc_X") = 16018
                .SpecialGia("GiaNLGoc_M") = 10202.49
            End With
        End If
        Return True
    End Function
    ''' <summary>
    ''' Declared WithEvents so the dialog's ApGiaSelectedEvent reaches the handler below. A new
    ''' dialog replaces it each time the menu item is clicked.
    ''' </summary>
    Private WithEvents UApGiaTBList As frmEtaGiaTBMay
    Private Sub mnuGiaTBFromEtaCloud_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If AllMSVTs Is Nothing OrElse AllMSVTs.Count <= 0 Then
            MessageBox.Show("Không có vật liệu nào cần áp giá", "Eta", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        UApGiaTBList = New frmEtaGiaTBMay
        UApGiaTBList.fileExt = "GCM"
        UApGiaTBList.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' Forwards the file chosen in the dialog. The Boolean result of ApDungGiaTB is discarded.
    ''' </summary>
    Private Sub UApGiaTBList_ApGiaMinEvent(ByVal file As String) Handles UApGiaTBList.ApGiaSelectedEvent
        Me.ApDungGiaTB(file)
    End Sub

    Public Delegate Sub BeforeRangeSelectionChangedEventHandler()
    ''' <summary>
    ''' Signature for range selection notices: a text description, the related row and the selected
    ''' range.
    ''' </summary>
    Public Delegate Sub RangeSelectionChangedEventHandler(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal RangeSeleted As MiraLio.WelroVan.Range)
End Class
