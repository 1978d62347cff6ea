Namespace CuocTC
    ''' <summary>
    ''' Shared parts of the manual-transport sheets (cCuocTC442, _1778, _DienBien, _DongThap, _LaoCai), written from
    ''' their callers: the list of methods, the toolbar and context menu every sheet starts from, and the goods
    ''' group of a material.
    ''' </summary>
    Friend Module mCuocTC

        ''' <summary>The methods the toolbar offers, in the order of DSSheetCuocTC (the sheet classes; the workbook methods
        ''' 588, TT 10 and TT 12 share the workbook sheet cCuocTC588, which keeps its method).</summary>
        Friend DSCachTinhCuocTC() As String = New String() {"Theo TT 442", "Theo QĐ 1778", "Điện Biên", "Đồng Tháp", "Lào Cai", "Theo QĐ 588", "Theo TT 10", "Theo TT 12"}
        Private DSSheetCuocTC() As String = New String() {"cCuocTC442", "cCuocTC_1778", "cCuocTC_DienBien", "cCuocTC_DongThap", "cCuocTC_LaoCai", "cCuocTC588", "cCuocTC588", "cCuocTC588"}

        ''' <summary>The method name of a sheet class ("" for an unknown class).</summary>
        Friend Function GetTenCachTinhCuocTC(ByVal SheetType As String) As String
            Dim i As Integer = Array.IndexOf(DSSheetCuocTC, SheetType)
            If i < 0 Then Return ""
            Return DSCachTinhCuocTC(i)
        End Function

        ''' <summary>
        ''' The sheet of a method: by its name in DSCachTinhCuocTC, or by the sheet's type as its Infos keep it
        ''' (SheetType); the TT 442 sheet for any other.
        ''' </summary>
        Friend Function NewSheet(ByVal CachTinhCuocTC As String) As MiraLio.Interfaces.iSoltaVex
            Dim i As Integer = Array.IndexOf(DSCachTinhCuocTC, CachTinhCuocTC)
            If i < 0 Then i = Array.IndexOf(DSSheetCuocTC, CachTinhCuocTC.Substring(CachTinhCuocTC.LastIndexOf(".") + 1))
            Select Case i
                Case 1 : Return New cCuocTC_1778
                Case 2 : Return New cCuocTC_DienBien
                Case 3 : Return New cCuocTC_DongThap
                Case 4 : Return New cCuocTC_LaoCai
                Case 5, 6, 7 : Return New cCuocTC588(DSCachTinhCuocTC(i))
            End Select
            Return New cCuocTC442
        End Function

        ''' <summary>
        ''' Fills the sheet's toolbar: the method combo (showing CachTinhCuocTC), the combo of rate tables and the
        ''' add, edit and load buttons. The controls come back to the caller's variables (ByRef), so the sheet's
        ''' WithEvents handlers take them.
        ''' </summary>
        Friend Sub Initialize_Controls_Base(ByRef pn_ToolBar As Panel, _
                                           ByRef cb_CachTinhCuocTC As ComboBox, _
                                           ByRef cb_DSBangCuoc As ComboBox, _
                                           ByRef cmd_ThemBangCuoc As Button, _
                                           ByRef cmd_SuaBangCuoc As Button, _
                                           ByRef cmd_TaiBangCuoc As Button, _
                                           ByVal CachTinhCuocTC As String)
            Try
                If pn_ToolBar Is Nothing Then Exit Sub
                pn_ToolBar.Controls.Clear()
                Dim l As Integer = 2
                Dim lb As New Label With {.Name = "lb_CachTinh", .AccessibleDescription = "FixControl", .Text = "Cách tính:", .AutoSize = True, .Location = New Point(l, 7)}
                pn_ToolBar.Controls.Add(lb)
                l = lb.Right + 4

                cb_CachTinhCuocTC = New ComboBox With {.Name = "cb_CachTinhCuocTC", .AccessibleDescription = "FixControl", .DropDownStyle = ComboBoxStyle.DropDownList, .Width = 160, .Location = New Point(l, 3)}
                cb_CachTinhCuocTC.Items.AddRange(DSCachTinhCuocTC)
                If cb_CachTinhCuocTC.Items.Contains(CachTinhCuocTC) Then cb_CachTinhCuocTC.SelectedItem = CachTinhCuocTC
                pn_ToolBar.Controls.Add(cb_CachTinhCuocTC)
                l = cb_CachTinhCuocTC.Right + 10

                Dim lbBang As New Label With {.Name = "lb_BieuCuoc", .AccessibleDescription = "FixControl", .Text = "Biểu cước:", .AutoSize = True, .Location = New Point(l, 7)}
                pn_ToolBar.Controls.Add(lbBang)
                l = lbBang.Right + 4

                cb_DSBangCuoc = New ComboBox With {.Name = "cb_DSBangCuoc", .AccessibleDescription = "FixControl", .DropDownStyle = ComboBoxStyle.DropDownList, .Width = 220, .Location = New Point(l, 3)}
                pn_ToolBar.Controls.Add(cb_DSBangCuoc)
                l = cb_DSBangCuoc.Right + 4

                cmd_SuaBangCuoc = New Button With {.Name = "cmd_SuaBangCuoc", .AccessibleDescription = "FixControl", .Text = "Thêm sửa bảng cước", .AutoSize = True, .Location = New Point(l, 2)}
                pn_ToolBar.Controls.Add(cmd_SuaBangCuoc)
                l = cmd_SuaBangCuoc.Right + 2

                cmd_ThemBangCuoc = New Button With {.Name = "cmd_ThemBangCuoc", .AccessibleDescription = "FixControl", .Text = "Thêm bảng cước", .AutoSize = True, .Location = New Point(l, 2)}
                pn_ToolBar.Controls.Add(cmd_ThemBangCuoc)
                l = cmd_ThemBangCuoc.Right + 2

                cmd_TaiBangCuoc = New Button With {.Name = "cmd_TaiBangCuoc", .AccessibleDescription = "FixControl", .Text = "Tải bảng cước", .AutoSize = True, .Location = New Point(l, 2)}
                pn_ToolBar.Controls.Add(cmd_TaiBangCuoc)
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "mCuocTC.Initialize_Controls_Base", "", Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Clears the sheet's context menu down to its fixed items and puts Cut, Copy and Paste first; the sheet
        ''' adds its own items after them.
        ''' </summary>
        Friend Sub Initialize_CMS_Base(ByRef CMS_Main As ContextMenuStrip)
            Try
                If CMS_Main Is Nothing Then CMS_Main = New ContextMenuStrip
                With CMS_Main
                    .Renderer = New MiraLio.clsMenuRenderer
                    Dim CMS_Remove As New List(Of ToolStripItem)
                    For Each IT As ToolStripItem In .Items
                        If IT.AccessibleDescription <> "FixControl" Then CMS_Remove.Add(IT)
                    Next
                    For Each IT As ToolStripItem In CMS_Remove
                        .Items.Remove(IT)
                    Next
                    For Each m As String() In New String()() {New String() {"mnu_Cut", "Cut", "Ctrl+X"}, _
                                                             New String() {"mnu_Copy", "Copy", "Ctrl+C"}, _
                                                             New String() {"mnu_Paste", "Paste", "Ctrl+V"}}
                        If Not .Items.ContainsKey(m(0)) Then
                            Dim mnu As New ToolStripMenuItem(m(1))
                            mnu.Name = m(0)
                            mnu.AccessibleDescription = "FixControl"
                            mnu.ShortcutKeyDisplayString = m(2)
                            .Items.Add(mnu)
                        End If
                    Next
                    .Items.Add(New ToolStripSeparator)
                End With
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "mCuocTC.Initialize_CMS_Base", "", Nothing)
            End Try
        End Sub

        ''' <summary>The goods group of a rate table that fits the material (see CuocOto.mCuocOto).</summary>
        Friend Function AutoDetectNhomHang(ByVal TenVT As String, ByVal NhomHangs As Hashtable) As String
            If NhomHangs Is Nothing Then Return ""
            Return CuocOto.mCuocOto.AutoDetectNhomHang(TenVT, NhomHangs.Keys.Cast(Of String)())
        End Function

        Friend Function AutoDetectNhomHang(ByVal TenVT As String, ByVal NhomHangsArr() As String) As String
            Return CuocOto.mCuocOto.AutoDetectNhomHang(TenVT, NhomHangsArr)
        End Function

        ''' <summary>
        ''' The sheets' "load rate table" button: copies the rate tables (.txt) the user picks into
        ''' PathData\CuocVCThuCong\Folder. True when one was copied, so the sheet reloads its list.
        ''' </summary>
        Friend Function TaiBangCuoc(ByVal Folder As String) As Boolean
            Dim HasChanged As Boolean = False
            Try
                Using dlg As New OpenFileDialog
                    dlg.Filter = "Bảng cước (*.txt)|*.txt"
                    dlg.Multiselect = True
                    If dlg.ShowDialog() = DialogResult.OK Then
                        Dim Path As String = BrameNix.ZentaLio.PathData & "CuocVCThuCong\" & Folder & "\"
                        If Not IO.Directory.Exists(Path) Then IO.Directory.CreateDirectory(Path)
                        For Each f As String In dlg.FileNames
                            IO.File.Copy(f, Path & IO.Path.GetFileName(f), True)
                            HasChanged = True
                        Next
                    End If
                End Using
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "mCuocTC.TaiBangCuoc")
            End Try
            Return HasChanged
        End Function

        ''' <summary>
        ''' Draws one data row of a manual-transport sheet at top edge T and moves T below it: its stored Height
        ''' (DefaultRowHeight when 0; a negative Height hides the row), the row number, then each visible column
        ''' from StartColumn to LastColumn. Columns in NumberColumns are right-aligned numbers with Digits digits.
        ''' </summary>
        Friend Sub DrawDataRow(ByVal S As MiraLio.cBaseSheet, ByRef gr As Graphics, ByVal DR As DataRow, ByRef T As Integer, _
                               ByVal LastColumn As Integer, ByVal NumberColumns() As Integer, Optional ByVal Digits As Integer = 2)
            Dim vH As Integer = BrameNix.Converts.ToInt(DR("Height"), 0)
            If vH < 0 Then Exit Sub
            If vH = 0 Then vH = S.DefaultRowHeight
            Dim vRowIndex As Integer = BrameNix.Converts.ToInt(DR("RowIndex"), 0)
            gr.DrawString(CStr(vRowIndex + 1), MiraLio.mFonts.HeaderFont, Brushes.Black, New Rectangle(-2, T, S.RowHeaderWidth + 4, vH), MiraLio.mStringFormats.StrFormatBottomCenter)
            S.SheetView.RowAdd(vRowIndex, New Rectangle(0, T, S.RowHeaderWidth, vH))
            Dim L As Integer = S.RowHeaderWidth
            For c As Integer = S.StartColumn To LastColumn
                If S.ColWidths(c) <= 1 Then Continue For
                Dim RC As New Rectangle(L, T, S.ColWidth(c), vH)
                Dim ST As String = BrameNix.Converts.ToStr(MiraLio.Converts.GetCellValue(DR, c, "", False), "")
                Dim SF As StringFormat = MiraLio.mStringFormats.StrFormatMiddleLeft
                If Array.IndexOf(NumberColumns, c) >= 0 Then
                    If ST <> "" Then ST = BrameNix.Converts.FormatDouble(BrameNix.Converts.ToDbl(ST, 0), Digits)
                    SF = MiraLio.mStringFormats.StrFormatMiddleRight
                End If
                If ST <> "" Then gr.DrawString(ST, MiraLio.mFonts.CellFont, Brushes.Black, RC, SF)
                gr.DrawLine(Pens.Black, RC.Right, RC.Top, RC.Right, RC.Bottom)
                L = RC.Right
            Next
            T += vH
            gr.DrawLine(S.GridDotPen, S.RowHeaderWidth, T, L, T)
        End Sub
    End Module
End Namespace
