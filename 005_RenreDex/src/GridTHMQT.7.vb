' Part of a grid user control that switches between column presets, stores and restores column
' widths, and filters and renumbers rows. Each preset handler sets a fixed pattern of visibility
' check boxes, records the menu name and table title, and then rebuilds the sheet in a fixed
' order: widths from the boxes, sheet columns, header ranges, redraw. Column widths are kept as
' one ";"-separated string under the project property "GridTHM.ColWidths". When no usable saved
' widths exist, a preset is chosen from AutoPhuongPhapTinhDuToan instead. The row filter writes a
' Height of 0 or -1 on each data row, and AutoSTT then gives sequence numbers only to rows that
' stay visible.
Imports MiraLio
Imports MiraLio.WelroVan
Imports BrameNix
Imports RenreDex.TinhKhoiLuongXDCBs
Imports System.Runtime.InteropServices

Partial Public Class GridTHMQT
    Inherits UserControl



    ''' <summary>
    ''' Applies the preset with original price, current price and current price difference columns,
    ''' with its amount column, and no average-price or adjustment groups. ColWidths_FromMyHM also
    ''' calls it directly, with Nothing arguments, as the fallback when the estimate method is
    ''' "BuGia".
    ''' </summary>
    Private Sub mnu_BangCLGiaHT_Click(sender As Object, e As System.EventArgs) Handles mnu_BangCLGiaHT.Click
        Try
            'Sub Below Is Trigger By Menu Click , Radio ...
            'So We Must Set Check Property Of All Option Element
            '===============================================
            StartUpOK = False
            ' A parent box is set together with its child boxes. A group that is switched off,
            ' such as chk_HienGTB here, keeps whatever child states it had before.
            chk_HienKL.Checked = True
            chk_HienKLTC.Checked = False
            chk_HienKLDM.Checked = False
            chk_HienKLHS.Checked = False
            chk_HienKLVT.Checked = True
            chk_HienCV.Checked = False
            chk_HienGG.Checked = True
            chk_HienGG_GiaGoc.Checked = True
            chk_HienGG_TT.Checked = False
            chk_HienGTB.Checked = False
            chk_HienCLGTB.Checked = False
            chk_HienBuGia.Checked = False
            chk_HienGHT.Checked = True
            chk_HienGHT_GiaHT.Checked = True
            chk_HienGHT_TT.Checked = False
            chk_HienCLGHT.Checked = True
            chk_HienCLGHT_CL.Checked = True
            chk_HienCLGHT_TT.Checked = True
        
            ' The stored menu name and title mark which preset is in use, so they must be set
            ' before the sheet is rebuilt.
            TenMnuBangDangXem = "mnu_BangCLGiaHT"
            txt_TieuDeBang = "BẢNG TỔNG HỢP MÁY VÀ CHÊNH LỆCH GIÁ"
            '===============================================
            '===============================================
            StartUpOK = True
            ' ColWidths is computed from the check boxes before SetColumns reads it. Header ranges
            ' are rebuilt for the new columns before Draw paints them.
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.mnu_BangCLGiaHT_Click", "", Nothing)
        Finally
            ' Restores the flag even when a step above throws, so a failed rebuild does not leave
            ' StartUpOK cleared.
            StartUpOK = True
        End Try
    End Sub
    ''' <summary>
    ''' Preset that shows the average-price group, its difference and the adjustment columns, with
    ''' the current price and its amount, and hides the current price difference group entirely.
    ''' </summary>
    Private Sub mnu_BangGiaTB_BuGia_Click(sender As Object, e As System.EventArgs) Handles mnu_BangGiaTB_BuGia.Click
        Try
            'Sub Below Is Trigger By Menu Click , Radio ...
            'So We Must Set Check Property Of All Option Element
            '===============================================
            StartUpOK = False
            chk_HienKL.Checked = True
            chk_HienKLTC.Checked = False
            chk_HienKLDM.Checked = False
            chk_HienKLHS.Checked = False
            chk_HienKLVT.Checked = True
            chk_HienCV.Checked = False
            chk_HienGG.Checked = True
            chk_HienGG_GiaGoc.Checked = True
            chk_HienGG_TT.Checked = False
            chk_HienGTB.Checked = True
            chk_HienGTB_GiaTB.Checked = True
            chk_HienGTB_TT.Checked = False
            chk_HienCLGTB.Checked = True
            chk_HienCLGTB_CL.Checked = True
            chk_HienCLGTB_TT.Checked = True
            chk_HienBuGia.Checked = True
            chk_HienBuGia_BG.Checked = True
            chk_HienBuGia_TT.Checked = True

            chk_HienGHT.Checked = True
            chk_HienGHT_GiaHT.Checked = True
            chk_HienGHT_TT.Checked = True
            chk_HienCLGHT.Checked = False
            chk_HienCLGHT_CL.Checked = False
            chk_HienCLGHT_TT.Checked = False

            TenMnuBangDangXem = "mnu_BangGiaTB_BuGia"
            txt_TieuDeBang = "BẢNG TỔNG HỢP MÁY THI CÔNG"
            '===============================================
            '===============================================
            StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()

        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.mnu_BangGiaTB_BuGia_Click", "", Nothing)
        Finally
            StartUpOK = True
        End Try
    End Sub
    ''' <summary>
    ''' Full preset that shows every quantity breakdown and the work-item columns. It hides the
    ''' average-price groups and shows the adjustment group only for the TinhTheoBuGia price method.
    ''' </summary>
    Private Sub mnu_BangDayDu_Click(sender As Object, e As System.EventArgs) Handles mnu_BangDayDu.Click
        Try
            'Sub Below Is Trigger By Menu Click , Radio ...
            'So We Must Set Check Property Of All Option Element
            '===============================================
            StartUpOK = False
            chk_HienKL.Checked = True
            chk_HienKLTC.Checked = True
            chk_HienKLDM.Checked = True
            chk_HienKLHS.Checked = True
            chk_HienKLVT.Checked = True
            chk_HienCV.Checked = True
            chk_HienSTTCV.Checked = True
            chk_HienMSCV.Checked = True
            chk_HienDVCV.Checked = True
            chk_HienGG.Checked = True
            chk_HienGG_GiaGoc.Checked = True
            chk_HienGG_TT.Checked = True
            chk_HienGTB.Checked = False
            chk_HienCLGTB.Checked = False
            ' Price-adjustment columns appear in the full table only when the machine price method
            ' is TinhTheoBuGia.
            If MyGD.May_CachTinhGiaMay = mEnums.CachTinhGiaMayEnum.TinhTheoBuGia Then
                chk_HienBuGia.Checked = True
                chk_HienBuGia_BG.Checked = True
                chk_HienBuGia_TT.Checked = True
            Else
                chk_HienBuGia.Checked = False
            End If
            chk_HienGHT.Checked = True
            chk_HienGHT_GiaHT.Checked = True
            chk_HienGHT_TT.Checked = True
            chk_HienCLGHT.Checked = True
            chk_HienCLGHT_CL.Checked = True
            chk_HienCLGHT_TT.Checked = True

            TenMnuBangDangXem = "mnu_BangDayDu"
            txt_TieuDeBang = "BẢNG TỔNG HỢP MÁY"
            '===============================================
            '===============================================
            StartUpOK = True
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()

        Catch ex As Exception
            mEEr.Report(ex, "GridTHM.mnu_BangDayDu_Click", "", Nothing)
        Finally
            StartUpOK = True
        End Try
    End Sub


    ''' <summary>
    ''' Returns False when there are no widths to store, and also when an exception is swallowed,
    ''' because the function then ends without a Return.
    ''' </summary>
    Friend Function ColWidths_Save() As Boolean
        Try
            If ColWidths Is Nothing Then Return False
            If ColWidths.Length = 0 Then Return False
            ' Widths are joined with ";", so a saved set such as {40, 120, 60, 60} is stored as
            ' "40;120;60;60" and later parsed back by ColWidths_FromMyHM.
            MyGD.getProperties.Item("GridTHM.ColWidths", "", True) = Converts.ArrayInt2Str(ColWidths, ";")
            ' Marks the document as changed so that the new property value is saved with it.
            DA.Changed = True
            Return True
        Catch ex As Exception

        End Try
    End Function
    ''' <summary>
    ''' Loads saved column widths when they pass three checks, and otherwise applies a default
    ''' preset based on the estimate method.
    ''' </summary>
    Friend Function ColWidths_FromMyHM() As Boolean
        Try
            Dim s As String
            If (MyGD IsNot Nothing) AndAlso _
               (MyGD.getProperties IsNot Nothing) AndAlso _
               (MyGD.getProperties.ContainsKey("GridTHM.ColWidths")) Then
                s = MyGD.getProperties.Item("GridTHM.ColWidths", "", True)
                ' A string without ";" cannot hold two or more widths, so it is skipped and the
                ' default preset is used.
                If s.Contains(";") = True Then
                    Dim Widths As Integer() = Converts.Str2IntArray(s, ";")
                    ' Fewer than four stored widths are treated as unusable.
                    If Widths.Length >= 4 Then
                        Dim BinhThuong As Boolean = False
                        For I As Integer = 0 To Widths.Length - 1
                            ' At least one width must exceed 10. "5;5;5;5" is rejected and falls
                            ' through to the preset, while "5;40;5;5" is accepted.
                            If Widths(I) > 10 Then
                                BinhThuong = True
                                Exit For
                            End If
                        Next
                        If BinhThuong = True Then
                            ' A clone is stored, so ColWidths does not share the parsed array.
                            Me.ColWidths = CType(Widths.Clone, Integer())
                            Widths = Nothing : s = Nothing
                            Exit Function
                        End If
                    End If
                End If
            End If

            'Nếu không có :
            Select Case AutoPhuongPhapTinhDuToan()
                ' Only the results "BuGia" and "TrucTiep" pick a preset. Any other result leaves
                ' the columns unchanged, but DA.Changed is still set.
                Case "BuGia" : mnu_BangCLGiaHT_Click(Nothing, Nothing)
                Case "TrucTiep" : mnu_BangGiaHT_Click(Nothing, Nothing)
            End Select
            DA.Changed = True
        Catch ex As Exception

        End Try
    End Function

#Region " CÁC THUỘC TÍNH  "
    ''' <summary>
    ''' Delegate types for range-selection notifications. The second one passes a description, the
    ''' data row and the selected Range.
    ''' </summary>
    Public Delegate Sub BeforeRangeSelectionChangedEventHandler()
    Public Delegate Sub RangeSelectionChangedEventHandler(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal RangeSeleted As Range)
  
    ''' <summary>
    ''' Toggles between showing every material row and showing only the rows that have a current
    ''' price difference, then renumbers and redraws.
    ''' </summary>
    Private Sub mnu_ChiHienVTCoCL_Click(sender As Object, e As EventArgs) Handles mnu_ChiHienVTCoCL.Click
        Me.ChiHienVTCoCL = mnu_ChiHienVTCoCL.Checked
        ' Takes the rows with TLRowIndex 0 or below, in RowIndex order, and leaves out the SUMVT
        ' total row so it is never hidden.
        Dim Drs() As DataRow = _Data.Select("(TLRowIndex<=0)AND(MSVT<>'SUMVT')", "RowIndex")
        If Drs Is Nothing OrElse Drs.Length = 0 Then Exit Sub
        For Each R As DataRow In Drs
            ' When the filter is off, every selected row gets Height 0, the visible state.
            If ChiHienVTCoCL = False Then
                R("Height") = 0
            Else
                Dim CL As Double = Converts.ToDbl(R.Item(ColIndex_CLGiaHT), 0)
                Dim CL_TT As Double = Converts.ToDbl(R.Item(ColIndex_TTCLGiaHT), 0)
                ' A row stays visible if either the unit difference or its amount is non-zero. For
                ' example, CL = 0 and CL_TT = 1500 gives Height 0, while both zero gives Height
                ' -1.
                Dim ChiHien As Boolean = (CL <> 0) Or (CL_TT <> 0)
                R("Height") = IIf(ChiHien = True, 0, -1)
            End If
        Next
        ' Renumbering must follow the Height changes, because AutoSTT reads Height to decide which
        ' rows are numbered.
        AutoSTT()
        Me.Draw()
    End Sub
    ''' <summary>
    ''' Gives visible top-level rows consecutive STT numbers and sets STT to 0 for hidden rows.
    ''' Errors are swallowed.
    ''' </summary>
    Private Sub AutoSTT()
        Try

            If _Data Is Nothing Then Exit Sub
            ' Only rows with TLRowIndex exactly -1 are numbered, in RowIndex order.
            Dim Drs() As DataRow = _Data.Select("TLRowIndex=-1", "RowIndex")
            If Drs.Length = 0 Then Exit Sub
            Dim iSTT As Integer = 0
            For Each R As DataRow In Drs
                ' Numbering stops at the first SUMVT row, so rows sorted after it keep their old
                ' STT.
                If R!MSVT = "SUMVT" Then Exit For
                ' A negative Height means hidden. Heights 0, -1, 0 give STT 1, 0, 2.
                If CInt(R!Height) < 0 Then
                    R!STT = 0
                Else
                    iSTT += 1
                    R!STT = iSTT
                End If
               
            Next
            ' Commits the STT and Height edits so that the table shows no pending changes
            ' afterwards.
            _Data.AcceptChanges()
        Catch ex As Exception

        End Try
    End Sub
#End Region

End Class
