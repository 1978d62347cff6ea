' Switches the grid between table layouts and keeps its column widths and row visibility in step.
' The menu handler sets a fixed set of display checkboxes, then derives widths from them and
' redraws. Widths are saved to and restored from the current HM's properties under the key
' "GridTHNC.ColWidths". When no usable stored widths exist, a table is chosen by the estimating
' method instead. The material-filter menu sets each row's Height, and AutoSTT then renumbers the
' visible rows.
Option Strict Off
Imports MiraLio
Imports MiraLio.ArrayEx
Imports BrameNix

Imports EProject = Telraren.THNC.EtaProject
Imports EProjectItem = Telraren.THNC.EtaProjectItem
Imports EFormula = Telraren.THNC.EtaFormula


Partial Public Class GridTHNC
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Per-column widths, passed with StartColumn to SheetView.SetColumns and persisted as a
    ''' ";"-separated list.
    ''' </summary>
    Public ColWidths As Integer()
    Private _Data As DataTable
    ''' <summary>
    ''' Column indexes into _Data rows whose values decide whether a material row is shown when the
    ''' filter is on.
    ''' </summary>
    Friend ColIndex_CLGiaHT As Integer
    Friend ColIndex_TTCLGiaHT As Integer
    Public StartColumn As Integer

    Friend WithEvents chk_HienGHT As CheckBox
    Friend WithEvents chk_HienGTB As CheckBox
    Friend WithEvents chk_HienGG As CheckBox
    Friend WithEvents chk_HienKL As CheckBox
    Friend WithEvents chk_HienCV As CheckBox
    Friend WithEvents chk_HienCotHeSo As CheckBox
    Friend WithEvents mnu_ChiHienVTCoCL As ToolStripMenuItem

    Private Sub mnu_bangGiaHTChiTiet_Click(sender As Object, e As EventArgs)

        Try
            ' The checkboxes are set while StartUpOK is False; the Finally block puts it back to
            ' True even if a step throws.
            StartUpOK = False

            chk_HienKL.Checked = True

            chk_HienKLTC.Checked = False
            chk_HienKLDM.Checked = False
            chk_HienKLHS.Checked = False
            chk_HienKLVT.Checked = True

            chk_HienCV.Checked = False
            chk_HienGG.Checked = False
            chk_HienGTB.Checked = False
            chk_HienCotHeSo.Checked = True

            chk_HienCLGTB.Checked = False
            chk_HienGHT.Checked = True
            chk_HienGHT_GiaHT.Checked = True
            chk_HienGHT_TT.Checked = True

            chk_HienCLGHT.Checked = False

            TenMnuBangDangXem = "mnu_BangGiaHT"

            StartUpOK = True

            ' Order matters: widths come from the checkboxes, are applied to the sheet, then the
            ' header ranges are rebuilt before drawing.
            GetColWidthsFromChks()
            SheetView.SetColumns(ColWidths, RowHeaderWidth, StartColumn)
            InitHeaderRanges()
            Draw()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHNC.mnu_BangGiaHT_Click", "", Nothing)
        Finally
            StartUpOK = True
        End Try
    End Sub

    ''' <summary>
    ''' tra ve true neu luu thanh cong
    ''' set Dirty = true
    ''' </summary>
    Friend Function ColWidths_Save() As Boolean

        ' Nothing or empty widths are not stored, and DA.Changed is left untouched.
        If ColWidths Is Nothing Then Return False
        If ColWidths.Length = 0 Then Return False


        ' luu vao file: personalProperties
        ' luu vao HM: Properties
        CurentHM.getProperties.Item("GridTHNC.ColWidths", "", True) = ArrayInt2Str(ColWidths, ";")


        ' luu file
        DA.Changed = True
        Return True
    End Function


    Friend Function ColWidths_FromMyHM() As Boolean
        If Not (CurentHM Is Nothing) _
            AndAlso Not (CurentHM.getProperties Is Nothing) _
            AndAlso (CurentHM.getProperties.ContainsKey("GridTHNC.ColWidths")) Then

            Dim strWidths = CurentHM.getProperties.Item("GridTHNC.ColWidths", "", True)
            ' A stored value is used only if it has a ";", at least 4 entries and at least one
            ' entry above 10; e.g. 5;8;10;12 is rejected, 5;8;10;11 is accepted.
            If strWidths.Contains(";") Then

                Dim arrs = Str2IntArray(strWidths, ";")
                If arrs.Length >= 4 Then
                    Dim valid As Boolean = False

                    For n = 0 To arrs.Length - 1
                        If arrs(n) > 10 Then
                            valid = True
                            Exit For

                        End If
                    Next
                    If valid Then
                        ' chi la lenh lay
                        ColWidths = arrs.Clone
                        arrs = Nothing
                        strWidths = Nothing
                        Return True
                    End If

                End If

            End If
        End If

        ' Fallback: "BuGia" opens the CL table and "TrucTiep" the GiaHT table; any other result
        ' leaves the layout as it is. This path has no Return, so the function yields False.
        Select Case AutoPhuongPhapTinhDuToan()
            Case "BuGia"
                mnu_BangCLGiaHT_Click(Nothing, Nothing)

            Case "TrucTiep"
                mnu_BangGiaHT_Click(Nothing, Nothing)


        End Select

        DA.Changed = True
    End Function


    Private Sub mnu_ChiHienVTCoCL_Click(sender As Object, e As EventArgs)
        Try
            ChiHienVTCoCL = mnu_ChiHienVTCoCL.Checked

            ' Takes material rows (TLRowIndex <= 0) other than the SUMVT total row, in RowIndex
            ' order.
            Dim dRows = _Data.Select("(TLRowIndex<=0)AND(MSVT<>'SUMVT')", "RowIndex")
            If dRows Is Nothing Then Exit Sub
            If dRows.Length = 0 Then Exit Sub

            For r = 0 To dRows.Length - 1
                With dRows(r)
                    If Not ChiHienVTCoCL Then
                        .Item("Height") = 0
                    Else
                        Dim clGiaHT As Double = ToDbl(.Item(ColIndex_CLGiaHT), 0)
                        Dim clSLHS As Double = ToDbl(.Item(ColIndex_TTCLGiaHT), 0)
                        ' A row stays visible (Height 0) if either value is nonzero, e.g. 0 and
                        ' 2.5; with both at 0 it gets Height -1. Turning the filter off sets every
                        ' selected row to 0.
                        Dim ok As Boolean = (clGiaHT <> 0) Or (clSLHS <> 0)
                        .Item("Height") = IIf(ok, 0, -1)
                    End If
                End With

            Next
            dRows = Nothing

            AutoSTT()
            Draw()

        Catch ex As Exception
            mEEr.Report(ex, "mnu_ChiHienVTCoCL_Click", "", Nothing)
        End Try
    End Sub

    Private Sub AutoSTT()
        Try
            If _Data Is Nothing Then Exit Sub
            ' Numbers rows in RowIndex order, stopping at the first SUMVT row; e.g. heights 0, -1,
            ' 0 give STT 1, 0, 2.
            Dim dRows = _Data.Select("TLRowIndex=-1", "RowIndex")
            If dRows.Length = 0 Then Exit Sub
            Dim ith As Integer = 0
            For r = 0 To dRows.Length - 1
                With dRows(r)
                    If .Item("MSVT") = "SUMVT" Then Exit For
                    If CInt(.Item("Height")) < 0 Then
                        .Item("STT") = 0
                    Else

                        ith += 1
                        .Item("STT") = ith
                    End If

                End With
            Next
            dRows = Nothing
            ' Commits the STT edits so the table holds no pending row changes.
            _Data.AcceptChanges()
        Catch ex As Exception
            mEEr.Report(ex, "GridTHNC.AutoSTT", "", Nothing)
        End Try

    End Sub


    Friend Delegate Sub BeforeRangeSelectionChangedEventHandler()
    ''' <summary>
    ''' Handler signature for a range selection change: a text description, the row and the column
    ''' index.
    ''' </summary>
    Friend Delegate Sub RangeSelectionChangedEventHandler(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal ColumnIndex As Integer)

End Class
