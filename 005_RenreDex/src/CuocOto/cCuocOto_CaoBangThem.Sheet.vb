' Written for the build: the Cao Bằng (thêm) sheet's part of the shared grid cCuocOtoSheet that no part of it holds:
' its rule (cCuocOtoSheet.CaoBang.vb, with the fuel-price change of nsCuocThem), its rows drawn and its input cells.
Namespace CuocOto
    Partial Public Class cCuocOto_CaoBangThem

        Friend Overrides Sub RaiseRangeSelectionChanged(ByVal RangeDescription As String, ByVal DR As DataRow, ByVal Range As MiraLio.WelroVan.Range)
            RaiseEvent RangeSelectionChanged(RangeDescription, DR, Range)
        End Sub

        Friend Overrides Sub DrawDataRow(ByRef gr As Graphics, ByVal DR As DataRow, ByRef T As Integer)
            DrawCellsRow(gr, DR, T)
        End Sub

        Friend Overrides Function CalcAll() As Boolean
            Return CalcAll_CaoBang()
        End Function

        Friend Overrides Function CuocThem(ByVal CuocCoBan As Double) As Double
            Return nsCuocThem(CuocCoBan)
        End Function

        ''' <summary>Besides the grid's input cells, a material's goods class, loading norm and other costs, and a leg's road class.</summary>
        Friend Overrides Function IsReadOnlyCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Boolean
            If RowIndex > 7 AndAlso RangeSelected IsNot Nothing Then
                Select Case ColumnIndex
                    Case ColIndex_BacHang, ColIndex_DMBocDo, ColIndex_CuocKhac
                        Return DataRow(RowIndex) Is Nothing OrElse BrameNix.Converts.ToStr(DataRow(RowIndex)("Nhom"), "") <> "VT"
                    Case ColIndex_LoaiDuong
                        Return False
                End Select
            End If
            Return MyBase.IsReadOnlyCell(RowIndex, ColumnIndex)
        End Function

    End Class
End Namespace
