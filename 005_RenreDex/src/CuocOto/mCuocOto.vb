Namespace CuocOto
    ''' <summary>
    ''' Shared parts of the road freight sheets (cCuocOto_*): the list of freight methods, the
    ''' toolbar and context menu every sheet starts from, and the reading of old item data.
    ''' Written from its callers (the sheets, FileCuoc*, cGiaiDoan).
    ''' </summary>
    Partial Friend Module mCuocOto

        ''' <summary>
        ''' The methods the toolbar offers. A sheet finds its entry by the name it keeps in
        ''' CachTinhCuocOto (Contains), so each entry holds that name: 89, Cao Bằng, Cao Bằng Thêm,
        ''' Khánh Hòa, Quảng Bình, Quảng Ninh.
        ''' </summary>
        Friend DSCachTinhCuocOto() As String = New String() {"Theo QĐ 89", "Cao Bằng", "Cao Bằng Thêm", "Khánh Hòa", "Quảng Bình", "Quảng Ninh"}
        Private DSSheetCuocOto() As String = New String() {"cCuocOto_89", "cCuocOto_CaoBang", "cCuocOto_CaoBangThem", "cCuocOto_KhanhHoa", "cCuocOto_QuangBinh", "cCuocOto_QuangNinh"}

        ''' <summary>
        ''' The sheet of a method: by its name in DSCachTinhCuocOto, or by the sheet's type as its Infos keep it
        ''' (SheetType); the QĐ 89 sheet for any other.
        ''' </summary>
        Friend Function NewSheet(ByVal CachTinhCuocOto As String) As MiraLio.Interfaces.iSoltaVex
            Dim i As Integer = Array.IndexOf(DSCachTinhCuocOto, CachTinhCuocOto)
            If i < 0 Then i = Array.IndexOf(DSSheetCuocOto, CachTinhCuocOto.Substring(CachTinhCuocOto.LastIndexOf(".") + 1))
            Select Case i
                Case 1 : Return New cCuocOto_CaoBang
                Case 2 : Return New cCuocOto_CaoBangThem
                Case 3 : Return New cCuocOto_KhanhHoa
                Case 4 : Return New cCuocOto_QuangBinh
                Case 5 : Return New cCuocOto_QuangNinh
            End Select
            Return New cCuocOto_89
        End Function

        ''' <summary>
        ''' Fills the sheet's toolbar: the method combo (showing CachTinhCuocOto), the combo of rate
        ''' tables and the edit and load buttons. The controls come back to the caller's variables
        ''' (ByRef), so the sheet's WithEvents handlers take them.
        ''' </summary>
        Friend Sub Initialize_Controls_Base(ByRef pn_ToolBar As Panel, _
                                           ByRef cb_CachTinhCuocOto As ComboBox, _
                                           ByRef cb_DSBangCuoc As ComboBox, _
                                           ByRef cmd_SuaBangCuoc As Button, _
                                           ByRef cmd_TaiBangCuoc As Button, _
                                           ByVal CachTinhCuocOto As String)
            Try
                If pn_ToolBar Is Nothing Then Exit Sub
                pn_ToolBar.Controls.Clear()

                Dim lb As New Label
                With lb
                    .Name = "lb_CachTinh"
                    .AccessibleDescription = "FixControl"
                    .Text = "Cách tính:"
                    .AutoSize = True
                    .Location = New Point(2, 7)
                End With
                pn_ToolBar.Controls.Add(lb)

                Dim cb As New ComboBox
                With cb
                    .Name = "cb_CachTinhCuocOto"
                    .AccessibleDescription = "FixControl"
                    .DropDownStyle = ComboBoxStyle.DropDownList
                    .Items.AddRange(DSCachTinhCuocOto)
                    .Width = 160
                    .Location = New Point(lb.Right + 4, 3)
                    If .Items.Contains(CachTinhCuocOto) Then .SelectedItem = CachTinhCuocOto
                End With
                pn_ToolBar.Controls.Add(cb)

                Dim lbBang As New Label
                With lbBang
                    .Name = "lb_BangCuoc"
                    .AccessibleDescription = "FixControl"
                    .Text = "Bảng cước:"
                    .AutoSize = True
                    .Location = New Point(cb.Right + 10, 7)
                End With
                pn_ToolBar.Controls.Add(lbBang)

                Dim cbBang As New ComboBox
                With cbBang
                    .Name = "cb_DSBangCuoc"
                    .AccessibleDescription = "FixControl"
                    .DropDownStyle = ComboBoxStyle.DropDownList
                    .Width = 220
                    .Location = New Point(lbBang.Right + 4, 3)
                End With
                pn_ToolBar.Controls.Add(cbBang)

                Dim cmdSua As New Button
                With cmdSua
                    .Name = "cmd_SuaBangCuoc"
                    .AccessibleDescription = "FixControl"
                    .Text = "Sửa bảng cước"
                    .AutoSize = True
                    .Location = New Point(cbBang.Right + 4, 2)
                End With
                pn_ToolBar.Controls.Add(cmdSua)

                Dim cmdTai As New Button
                With cmdTai
                    .Name = "cmd_TaiBangCuoc"
                    .AccessibleDescription = "FixControl"
                    .Text = "Tải bảng cước"
                    .AutoSize = True
                    .Location = New Point(cmdSua.Right + 4, 2)
                    .Visible = False
                End With
                pn_ToolBar.Controls.Add(cmdTai)

                cb_CachTinhCuocOto = cb
                cb_DSBangCuoc = cbBang
                cmd_SuaBangCuoc = cmdSua
                cmd_TaiBangCuoc = cmdTai
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "mCuocOto.Initialize_Controls_Base", "", Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Clears the sheet's context menu down to its fixed items and puts Cut, Copy and Paste
        ''' first; the sheet adds its own items after them.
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
                BrameNix.mEEr.Report(ex, "mCuocOto.Initialize_CMS_Base", "", Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Item data saved before the table name was kept with the sheet: the sheet's Infos take
        ''' the item's table name (TenBangCuocOto) when they have none, so the sheet opens on it.
        ''' </summary>
        Friend Function Convert_OldCuoc89_to_NewCuoc89_StringHash(ByVal GridData As MiraLio.EtaData.StringHash, _
                                                                  ByVal TenBangCuoc As String) As MiraLio.EtaData.StringHash
            Try
                If GridData Is Nothing OrElse TenBangCuoc = "" Then Return GridData
                Dim sInfos As String = GridData.Item("Infos", "", True)
                Dim Infos As MiraLio.EtaData.StringHash
                If sInfos = "" Then
                    Infos = New MiraLio.EtaData.StringHash("")
                Else
                    Infos = New MiraLio.EtaData.StringHash(Global.FenveVia.Compression.CompressFuns.DeCompressString(sInfos, ""))
                End If
                If Infos.Item("TenBangCuocOto", "", True) = "" Then
                    Infos.Item("TenBangCuocOto", "", True) = TenBangCuoc
                    GridData.Item("Infos", "", True) = Global.FenveVia.Compression.CompressFuns.CompressString(Infos.ToStrX, "")
                End If
                Return GridData
            Catch ex As Exception
                BrameNix.mEEr.Report(ex, "mCuocOto.Convert_OldCuoc89_to_NewCuoc89_StringHash", "", Nothing)
                Return GridData
            End Try
        End Function

    End Module
End Namespace
