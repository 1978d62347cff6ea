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

        ''' <summary>The fuel prices its rates follow are those shown in rows 3 and 5 (Giá NL gốc, Giá NL hiện tại: column TenVT, where they are entered), kept in the Infos.</summary>
        Friend Overrides Function CalcAll() As Boolean
            If _Data IsNot Nothing AndAlso DataRow(3) IsNot Nothing Then GiaNLGoc = BrameNix.Converts.ToDbl(DataRow(3)("TenVT"), 0)
            If _Data IsNot Nothing AndAlso DataRow(5) IsNot Nothing Then GiaNLHienTai = BrameNix.Converts.ToDbl(DataRow(5)("TenVT"), 0)
            Return CalcAll_CaoBang()
        End Function

        Friend Overrides Function CuocThem(ByVal CuocCoBan As Double) As Double
            Return nsCuocThem(CuocCoBan)
        End Function

        ''' <summary>Besides the grid's input cells, the fuel prices (rows 3 and 5), a material's goods class, loading norm and other costs, and a leg's road class.</summary>
        Friend Overrides Function IsReadOnlyCell(ByVal RowIndex As Integer, ByVal ColumnIndex As Integer) As Boolean
            If (RowIndex = 3 OrElse RowIndex = 5) AndAlso ColumnIndex = ColIndex_TenVT AndAlso RangeSelected IsNot Nothing Then Return False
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
