' Written for the build: what the two Cao Bằng sheets (cCuocOto_CaoBang, cCuocOto_CaoBangThem) call and no part of them
' holds, and the row drawing they share with the Quảng Ninh sheet (DrawCells, moved here from it). Their rule, from their own columns and defaults (FillDataRow) and their rate table (a cNoiSuyCuoc89 read by
' nsCuoc, always linear):
'   A material is its "VT" row and the rows under it (the legs of its route); TongCuLy = the route's whole length.
'   Each leg: CuocCoBan = the table's rate of its road class at TongCuLy (the leg's own CuLy for a vehicle whose
'   coefficient carries "*"); CuocThem = the fuel-price change on it (the Thêm sheet only); ThanhTienVC =
'   (CuocCoBan + CuocThem) x CuLy x the material's KLDonVi and HSBacHang x the leg's HSPhuongTien x HSDieuChinhGiaCuoc.
'   The material: ThanhTienBocDo = DMBocDo x the loading wage (row 3); ThanhTienHaoHut = DMHaoHut x GiaTB; TongCuoc =
'   its legs' ThanhTienVC + ThanhTienBocDo (when CoTinhChiPhiBocDo) + ThanhTienHaoHut (when CoTinhChiPhiHaoHut) + CuocKhac.
Imports BrameNix.Converts

Namespace CuocOto
Partial Public MustInherit Class cCuocOtoSheet

    ''' <summary>The loss and storage cost tick of the Cao Bằng sheets (the grid's CoTinhHaoHut).</summary>
    Friend Property CoTinhChiPhiHaoHut As Boolean
        Get
            Return CoTinhHaoHut
        End Get
        Set(ByVal value As Boolean)
            CoTinhHaoHut = value
        End Set
    End Property

    ''' <summary>"Cố định tiêu đề": the eight rows above the materials (titles, wage/VAT/adjustment, column titles) stay on screen.</summary>
    Friend Property CoDinhTieuDe As Boolean
        Get
            Return FreezeRowCount > 0
        End Get
        Set(ByVal value As Boolean)
            FreezeRowCount = If(value, 8, 0)
        End Set
    End Property

    ''' <summary>The fuel-price change on a base rate (CuocThem); none but on the Cao Bằng thêm sheet.</summary>
    Friend Overridable Function CuocThem(ByVal CuocCoBan As Double) As Double
        Return 0
    End Function

    Private Function CellDbl(ByVal DR As DataRow, ByVal Column As String) As Double
        If Not DR.Table.Columns.Contains(Column) Then Return 0
        Return ToDbl(Split(ToStr(DR(Column), ""), BrameNix.ConstDefinition.sp_iCell)(0), 0)
    End Function

    ''' <summary>The rule of the Cao Bằng sheets (see the head of this file); the totals go to the price sheets as CalcAll's do.</summary>
    Friend Function CalcAll_CaoBang() As Boolean
        Try
            If _Data Is Nothing Then Return False
            Dim DRs() As DataRow = _Data.Select("(Nhom<>'TH')AND(Nhom<>'LU')AND(Nhom<>'CH')", "RowIndex")
            Dim Groups As New List(Of List(Of DataRow))
            For Each DR As DataRow In DRs
                If ToStr(DR("Nhom"), "") = "VT" Then
                    Groups.Add(New List(Of DataRow))
                ElseIf Groups.Count = 0 Then
                    Continue For
                End If
                Groups(Groups.Count - 1).Add(DR)
            Next
            Dim Luong As Double = GetLuongNC()
            For Each G As List(Of DataRow) In Groups
                Dim VT As DataRow = G(0)
                Dim TongCuLy As Double = 0
                For Each DR As DataRow In G
                    TongCuLy += CellDbl(DR, "CuLy")
                Next
                Dim ThanhTienVC As Double = 0
                For Each DR As DataRow In G
                    DR("TongCuLy") = TongCuLy
                    Dim CuLy As Double = CellDbl(DR, "CuLy")
                    Dim LoaiDuong As String = ToStr(DR("LoaiDuong"), "")
                    Dim CuocCoBan As Double = nsCuoc(LoaiDuong, TongCuLy)
                    Dim PhuongTien As String = ToStr(DR("PhuongTien"), "")
                    If PhuongTiens.ContainsKey(PhuongTien) AndAlso ToStr(PhuongTiens(PhuongTien), "").Contains("*") Then CuocCoBan = nsCuoc(LoaiDuong, CuLy)
                    Dim Them As Double = CuocThem(CuocCoBan)
                    Dim TT As Double = (CuocCoBan + Them) * CuLy * CellDbl(VT, "KLDonVi") * CellDbl(VT, "HSBacHang") * CellDbl(DR, "HSPhuongTien") * HSDieuChinhGiaCuoc
                    DR("CuocCoBan") = CuocCoBan
                    If _Data.Columns.Contains("CuocThem") Then DR("CuocThem") = Them
                    DR("ThanhTienVC") = TT
                    ThanhTienVC += TT
                Next
                Dim BocDo As Double = CellDbl(VT, "DMBocDo") * Luong
                Dim HaoHut As Double = CellDbl(VT, "DMHaoHut") * CellDbl(VT, "GiaTB")
                VT("ThanhTienBocDo") = BocDo
                VT("ThanhTienHaoHut") = HaoHut
                VT("TongCuoc") = ThanhTienVC + If(CoTinhChiPhiBocDo, BocDo, 0) + If(CoTinhChiPhiHaoHut, HaoHut, 0) + CellDbl(VT, "CuocKhac")
            Next
            Return True
        Catch ex As Exception
            BrameNix.mEEr.Report(ex, "cCuocOtoSheet.CalcAll_CaoBang")
            Return False
        Finally
            If AppMain.CurentHM IsNot Nothing Then
                With AppMain.CurentHM
                    .SetGiaCollections(.VL_CuocOto, Me._Data, "Nhom='VT'", "MSVT", "TenVT", "DVTinh", "TongCuoc")
                End With
            End If
        End Try
    End Function

    ''' <summary>
    ''' A row of a sheet of its own layout (Quảng Ninh's, the Cao Bằng sheets'), cell by cell from STT to TongCuoc, h high:
    ''' a column-title row ("CH") spans a caption over the count after sp_iCell, its "Hide" cells are covered; a cell's
    ''' Range text gives its value; from FirstDataRow on, a leg shows no material columns and input cells are shaded.
    ''' </summary>
    Friend Sub DrawCells(ByRef gr As Graphics, ByVal DR As DataRow, ByRef T As Integer, ByVal Fnt As Font, ByVal h As Integer, ByVal FirstDataRow As Integer)
        Dim RIX As Integer = BrameNix.Converts.ToInt(DR("RowIndex"))
        Dim rg As New MiraLio.WelroVan.Range(-1, -1, 0, 0)
        For C As Integer = ColIndex_State + 1 To ColIndex_TongCuoc
            If ColWidths(C) <= 0 Then Continue For
            If BrameNix.Converts.ToStr(DR(C), "") = "Hide" Then Continue For
            Dim R As New Rectangle(SheetView.ColLeft(C), T, ColWidths(C), h)
            Dim txt As String = BrameNix.Converts.ToStr(DR(C), "")
            If RIX >= FirstDataRow AndAlso C <= ColIndex_DVTinh AndAlso BrameNix.Converts.ToStr(DR("Nhom"), "") <> "VT" Then txt = ""
            If BrameNix.Converts.ToStr(DR("Nhom"), "") = "CH" AndAlso txt.Contains(BrameNix.ConstDefinition.sp_iCell) Then
                Dim Span() As String = Split(txt, BrameNix.ConstDefinition.sp_iCell)
                txt = Span(0)
                For I As Integer = 1 To BrameNix.Converts.ToInt(Span(1)) - 1
                    If C + I <= ColIndex_TongCuoc Then R.Width += ColWidths(C + I)
                Next
            ElseIf txt.Contains(BrameNix.ConstDefinition.sp_iCell) Then
                rg.FromStr(1, 1, txt)
                txt = CStr(rg.Value)
            End If
            If txt = "Hide" Then txt = ""
            If RIX >= FirstDataRow AndAlso Not IsReadOnlyCell(RIX, C) Then gr.FillRectangle(EnableCellBrush, R.X + 1, R.Y + 1, R.Width - 1, R.Height - 1)
            If txt <> "" Then gr.DrawString(txt, Fnt, Brushes.Black, R, mStringFormats.StrFormatMiddleCenter)
            gr.DrawLine(Pens.Black, R.Right, R.Top, R.Right, R.Bottom)
        Next
        SheetView.RowAdd(RIX, New Rectangle(0, T, RowHeaderWidth, h))
        SheetView.ReDrawRowHeaderCell(gr, RIX, T, RowHeaderWidth, h)
        T += h
        gr.DrawLine(HeaderGridPen, 1, T, RowHeaderWidth - 1, T)
        gr.DrawLine(GridDotPen, RowHeaderWidth + 2, T, Pic_Main.Width, T)
    End Sub

    ''' <summary>A row of the Cao Bằng sheets below their titles (DrawCells; data from row 8), as high as its Height (0: the
    ''' default height; -1: hidden, not drawn).</summary>
    Friend Sub DrawCellsRow(ByRef gr As Graphics, ByVal DR As DataRow, ByRef T As Integer)
        Dim h As Integer = ToInt(DR("Height"), 0)
        If h < 0 Then Exit Sub
        DrawCells(gr, DR, T, mFonts.CellFont, If(h = 0, DefaultRowHeight, h), 8)
    End Sub

End Class
End Namespace
