Imports Zendaria.Zendaria
Imports Zendaria.Zendaria.WelroVan
Friend Class uTienLuong
    ''' <summary>The norms window under the sheet (Form1's menu shows or hides it).</summary>
    Friend WithEvents pnDinhMuc As uDinhMucPanel

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        pnDinhMuc = New uDinhMucPanel With {.Dock = DockStyle.Bottom}
        Controls.Add(pnDinhMuc)

    End Sub

    Private Sub GridTL1_RangeSelectionChanged(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) Handles GridTL1.RangeSelectionChanged
        Try
            UFormulaBar1.Address = RangeDescription
            Dim Formula As String = ""
            'Cắt công thức  
            Dim R As Range = New Range(-1, -1, 0, 0)
            ' Without a data row the bar still shows the new address, with an empty formula.
            If DR IsNot Nothing Then
                Formula = Converts.ToStr(DR.Item(ColumnIndex), "")
                ' The bar shows R.Value parsed from the stored cell text, not the raw text.
                R.FromStr(1, 1, Formula)
                Formula = R.Value
            End If
            UFormulaBar1.Formular = Formula
            pnDinhMuc.GridDM1.Draw()
        Catch ex As Exception
            ' Errors are reported and swallowed, so a bad cell never breaks selection.
            BrameNix.mEEr.Report(ex, "GridTL1_RangeSelectionChanged", "")
        End Try
    End Sub
#Region "Timf kieems"
    Private Sub UFormulaBar1_FindNext(ByVal keyword As String) Handles UFormulaBar1.FindNext
        GridTL1.FindNext(keyword)
    End Sub

    Private Sub UFormulaBar1_FindPrev(ByVal keyword As String) Handles UFormulaBar1.FindPrev
        GridTL1.FindPrev(keyword)
    End Sub
#End Region

End Class
