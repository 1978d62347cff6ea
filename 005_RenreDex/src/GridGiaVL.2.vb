' Puts a suggested value into a fixed column of the selected grid row: the selection moves to that
' column, an edit cycle writes the value, and then the original column is restored and the grid
' redrawn.
Imports MiraLio.WelroVan
Imports BrameNix

Partial Public Class GridGiaVL
    Inherits UserControl

    ''' <summary>
    ''' Column that receives the value passed to UGiaTBSuggest1_GiaTBSelected.
    ''' </summary>
    Friend ColIndex_GiaTB As Integer
    Public RangeSelected As Range
    Public WithEvents txt_Focus As System.Windows.Forms.TextBox

    Public Delegate Sub RangeSelectionChangedEventHandler(ByVal RangeDescription As String, ByVal DR As System.Data.DataRow, ByVal RangeSeleted As Range)

#Region " Event "

    Private Sub UGiaTBSuggest1_GiaTBSelected(ByVal GiaTB As Double, ByVal VanBan As String)
        Try
            ' The current column is saved so it can be restored once the value has been written.
            Dim CurCol = RangeSelected.ColumnIndex

            RangeSelected.ColumnIndex = ColIndex_GiaTB
            BeginEdit(False)
            ' The Double value is implicitly converted to text for the edit box.
            txt_Focus.Text = GiaTB
            EndEdit()
            Dim DR = Me.DataRow(RangeSelected.RowIndex)
            ' With no data row, the saved column is restored and the grid redrawn before leaving.
            If DR Is Nothing Then
                RangeSelected.ColumnIndex = CurCol
                Draw()
                Exit Sub
            End If
            Dim SoHieuVT As String = DR("MSVT") & ConstDefinition.sp_iDataRow & DR("TenVT") & ConstDefinition.sp_iDataRow & DR("DVTinh")
            RangeSelected.ColumnIndex = CurCol
            Draw()
        Catch ex As Exception
            ' Any exception is reported through mEEr rather than raised to the caller.
            mEEr.Report(ex, "", "", Nothing)
        End Try
    End Sub
#End Region

    Public Delegate Sub BeforeRangeSelectionChangedEventHandler()

End Class
