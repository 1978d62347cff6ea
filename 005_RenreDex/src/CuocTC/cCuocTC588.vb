Imports System.Windows.Forms
Imports SpreadsheetGear

Namespace CuocTC
    ''' <summary>
    ''' Written for the build from its callers: the manual freight tab's sheet of the workbook methods (588, TT 10 and
    ''' TT 12 of mCuocTC.DSCachTinhCuocTC), the sheet type cCuocTC588 whose workbook the settlement export copies from
    ''' MyCT.ExcelAdditions("HM.n.CuocTC588WB"), in its plainest form. It shows the method's template (PathData\
    ''' MauCuocTC588.xls; MauCuocTCTT10.xls, of the same columns, for TT 10 and TT 12) filled with the item's materials
    ''' by the method's rule (cCuocTC_588, cCuocTC_TT10, cCuocTC_TT12), hands each entry to the rule, and keeps the
    ''' rule's lines with the item and the workbook with the project under the key the export reads. The method is kept
    ''' in its Infos (CachTinhCuocTC).
    ''' </summary>
    Public Class cCuocTC588
        Implements MiraLio.Interfaces.iSoltaVex

        Private ReadOnly View As New SGView With {.Dock = DockStyle.Fill}
        Private WithEvents WBV As SpreadsheetGear.Windows.Forms.WorkbookView = View.WBV
        Private WithEvents cb_CachTinhCuocTC As ComboBox
        Private Rule As cCuocTC
        Private Filling As Boolean
        Private _Infos As New MiraLio.EtaData.StringHash("")
        Private _Data As New DataTable
        Private Pic_Main As PictureBox, pn_ToolBar As Panel

        ''' <summary>A new sheet of the method CachTinhCuocTC, of its type from the first time the item keeps it (a kept sheet
        ''' takes the item's Infos, and its method, before its first fill).</summary>
        Friend Sub New(ByVal CachTinhCuocTC As String)
            _Infos.Item("CachTinhCuocTC", "", True) = CachTinhCuocTC
            _Infos.Item("SheetType", "", True) = Me.GetType.ToString
        End Sub

        Public Event CustomEvent As MiraLio.Interfaces.iSoltaVex.CustomEventEventHandler Implements MiraLio.Interfaces.iSoltaVex.CustomEvent
        Public Event ToolBar_Item_SelectedIndexChanged As MiraLio.Interfaces.iSoltaVex.ToolBar_Item_SelectedIndexChangedEventHandler Implements MiraLio.Interfaces.iSoltaVex.ToolBar_Item_SelectedIndexChanged
        Public Event ToolBar_Item_CheckedChanged As MiraLio.Interfaces.iSoltaVex.ToolBar_Item_CheckedChangedEventHandler Implements MiraLio.Interfaces.iSoltaVex.ToolBar_Item_CheckedChanged
        Public Event ToolBar_Item_Click As MiraLio.Interfaces.iSoltaVex.ToolBar_Item_ClickEventHandler Implements MiraLio.Interfaces.iSoltaVex.ToolBar_Item_Click
        Public Event BeforeRangeSelectionChanged As MiraLio.Interfaces.iSoltaVex.BeforeRangeSelectionChangedEventHandler Implements MiraLio.Interfaces.iSoltaVex.BeforeRangeSelectionChanged
        Public Event RangeSelectionChanged As MiraLio.Interfaces.iSoltaVex.RangeSelectionChangedEventHandler Implements MiraLio.Interfaces.iSoltaVex.RangeSelectionChanged

        Public Property RangeSelected As MiraLio.WelroVan.Range Implements MiraLio.Interfaces.iSoltaVex.RangeSelected

        Public Property Infos As MiraLio.EtaData.StringHash Implements MiraLio.Interfaces.iSoltaVex.Infos
            Get
                Return _Infos
            End Get
            Set(ByVal value As MiraLio.EtaData.StringHash)
                _Infos = value
            End Set
        End Property

        ''' <summary>No table: the lines are the workbook's (an empty table, so that the item keeps the sheet's Infos).</summary>
        Public Property Data As DataTable Implements MiraLio.Interfaces.IDataGrid.Data
            Get
                Return _Data
            End Get
            Set(ByVal value As DataTable)
            End Set
        End Property

        Default Public Property DataRow(ByVal RowIndex As Integer) As DataRow Implements MiraLio.Interfaces.IDataGrid.DataRow
            Get
                Return Nothing
            End Get
            Set(ByVal value As DataRow)
            End Set
        End Property

        Public ReadOnly Property RowCount As Integer Implements MiraLio.Interfaces.IDataGrid.RowCount
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property LastRowIndex As Integer Implements MiraLio.Interfaces.IDataGrid.LastRowIndex
            Get
                Return -1
            End Get
        End Property

        Public ReadOnly Property CanUndo As Boolean Implements MiraLio.Interfaces.iSoltaVex.CanUndo
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property CanRedo As Boolean Implements MiraLio.Interfaces.iSoltaVex.CanRedo
            Get
                Return False
            End Get
        End Property

        Public Function Undo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean Implements MiraLio.Interfaces.iSoltaVex.Undo
            Return False
        End Function

        Public Function Redo(Optional ByVal DrawWhenOK As Boolean = True) As Boolean Implements MiraLio.Interfaces.iSoltaVex.Redo
            Return False
        End Function

        Public Sub Initialize(ByVal Host As MiraLio.Interfaces.IHost) Implements MiraLio.Interfaces.iSoltaVex.Initialize
        End Sub

        Public Function GetColWidths() As Integer() Implements MiraLio.Interfaces.IDataGrid.GetColWidths
            Return New Integer() {}
        End Function

        ''' <summary>The workbook view paints itself.</summary>
        Public Function Draw(Optional ByRef gr As Drawing.Graphics = Nothing) As Boolean Implements MiraLio.Interfaces.IEtaCanDraw.Draw
            Return True
        End Function

        Public Function Preview() As Drawing.Bitmap Implements MiraLio.Interfaces.IEtaCanDraw.Preview
            Return Nothing
        End Function

        Public Sub DisposeComponents() Implements MiraLio.Interfaces.iSoltaVex.DisposeComponents
            View.Dispose()
        End Sub

        ''' <summary>The host's controls: the workbook view goes from the surface it was on to the new one.</summary>
        Public Sub SetControls(ByVal zpic_Main As PictureBox, ByVal ztxt_Focus As TextBox, ByVal zcb_Focus As ComboBox, _
                               ByVal zVScrollBar1 As VScrollBar, ByVal zHScrollBar1 As HScrollBar, ByVal zCMS_Main As ContextMenuStrip, _
                               ByVal zpn_ToolBar As Panel, ByVal zpn_Bottom As Panel, ByVal zuFormulaBar1 As MiraLio.uFormulaBar) Implements MiraLio.Interfaces.iSoltaVex.SetControls
            If Pic_Main IsNot Nothing Then Pic_Main.Controls.Remove(View)
            Pic_Main = zpic_Main
            pn_ToolBar = zpn_ToolBar
        End Sub

        ''' <summary>The toolbar's method list (the other methods open their sheets), and the workbook on the surface.</summary>
        Public Sub Initialize_Controls() Implements MiraLio.Interfaces.iSoltaVex.Initialize_Controls
            pn_ToolBar.Controls.Clear()
            Dim lb As New Label With {.Text = "Cách tính:", .AutoSize = True, .Location = New Point(2, 7)}
            Dim cb As New ComboBox With {.Name = "cb_CachTinhCuocTC", .DropDownStyle = ComboBoxStyle.DropDownList, .Width = 160, .Location = New Point(lb.PreferredWidth + 6, 3)}
            cb.Items.AddRange(mCuocTC.DSCachTinhCuocTC)
            cb.SelectedItem = _Infos.Item("CachTinhCuocTC", "", True)
            pn_ToolBar.Controls.Add(lb)
            pn_ToolBar.Controls.Add(cb)
            cb_CachTinhCuocTC = cb
            Pic_Main.Controls.Add(View)
        End Sub

        Private Sub cb_CachTinhCuocTC_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cb_CachTinhCuocTC.SelectedIndexChanged
            RaiseEvent ToolBar_Item_SelectedIndexChanged(sender, e)
        End Sub

        ''' <summary>
        ''' The method's template filled with the item's materials by its rule; the lines the rule kept come back with
        ''' their entries, and those with a distance are priced again as their entry prices them.
        ''' </summary>
        Public Function FillData() As Boolean Implements MiraLio.Interfaces.IDataGrid.FillData
            If Not AppMain.StartUpOK OrElse AppMain.CurentHM Is Nothing Then Return False
            Dim MeLock As Boolean = View.GetLock()
            Try
                Filling = True
                Dim Mau As String = "MauCuocTCTT10.xls"
                Select Case Array.IndexOf(mCuocTC.DSCachTinhCuocTC, _Infos.Item("CachTinhCuocTC", "", True))
                    Case 6 : Rule = New cCuocTC_TT10
                    Case 7 : Rule = New cCuocTC_TT12
                    Case Else : Rule = New cCuocTC_588 : Mau = "MauCuocTC588.xls"
                End Select
                _Infos.Item("CotTongCuoc", "", True) = mMath.ABCHex(Rule.Col_TongCuoc)
                WBV.ActiveWorkbook = Factory.GetWorkbook(BrameNix.ZentaLio.PathData & Mau, AppMain.OpenExcelCultureInfo)
                WBV.ActiveWorkbook.Worksheets(0).Select()
                Rule.InitLoaiHinhVanChuyen(WBV)
                ' The item's materials list is made again where it has none (as the road sheets do).
                If AppMain.CurentHM.CTVT.Data.Rows.Count = 0 Then AppMain.TaoCTVT()
                Rule.FillData(WBV)
                Dim ws As IWorksheet = WBV.ActiveWorksheet
                For r As Integer = 11 To ws.UsedRange.Row + ws.UsedRange.RowCount
                    If BrameNix.Converts.ToDbl(ws.Cells(r, Rule.Col_CuLy).Value, 0) > 0 Then Rule.RangeChanged(WBV, New SpreadsheetGear.Windows.Forms.RangeChangedEventArgs(ws.Cells(r, Rule.Col_CuLy)))
                Next
                Keep()
                Return True
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocTC588.FillData", "", Nothing)
                Return False
            Finally
                Filling = False
                View.ReleaseLock(MeLock)
            End Try
        End Function

        ''' <summary>An entry of the user's goes to the rule, which prices its line; the item keeps the lines.</summary>
        Private Sub WBV_RangeChanged(ByVal sender As Object, ByVal e As SpreadsheetGear.Windows.Forms.RangeChangedEventArgs) Handles WBV.RangeChanged
            If Filling OrElse Rule Is Nothing Then Exit Sub
            Dim MeLock As Boolean = View.GetLock()
            Try
                Rule.RangeChanged(WBV, e)
                Keep()
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "cCuocTC588.WBV_RangeChanged", "", Nothing)
            Finally
                View.ReleaseLock(MeLock)
            End Try
        End Sub

        ''' <summary>The rule's lines (GetCurData), this sheet (GridData_CuocTC) and the workbook (the export's key) kept; each
        ''' material's total goes to the item's manual freight (VL_CuocTC, "price&lt;&gt;row") as the other manual sheets hand it
        ''' to the material price sheet.</summary>
        Private Sub Keep()
            Rule.GetCurData(WBV)
            Dim ws As IWorksheet = WBV.ActiveWorksheet
            AppMain.CurentHM.VL_CuocTC.Clear()
            For r As Integer = 11 To ws.UsedRange.Row + ws.UsedRange.RowCount
                Dim VT() As String = {Rule.Col_MSVT, Rule.Col_TenVT, Rule.Col_DVTinh}.Select(Function(c) BrameNix.Converts.ToStr(ws.Cells(r, c).Value, "").Trim).ToArray
                Dim Key As String = String.Join(BrameNix.ConstDefinition.sp_iDataRow, VT)
                If VT(0) <> "" AndAlso Not AppMain.CurentHM.VL_CuocTC.ContainsKey(Key) Then AppMain.CurentHM.VL_CuocTC.Add(Key, BrameNix.Converts.ToDbl(ws.Cells(r, Rule.Col_TongCuoc).Value, 0) & "<>" & r)
            Next
            AppMain.CurentHM.get_GridData_CuocTC(True)
            AppMain.MyCT.ExcelAdditions("HM." & AppMain.HMIndex & ".CuocTC588WB") = WBV.ActiveWorkbook
        End Sub
    End Class
End Namespace
