' Builds the toolbar and context menu for a charge-table screen and guesses three values from a
' material's name and unit. Initialize_Controls_Base fills a panel with labels, two combo boxes
' and three buttons, placed left to right by a running x position, and hands them back through
' ByRef arguments. Initialize_CMS_Base resets a context menu to Cut, Copy and Paste plus a
' separator. AutoDetectBacHang first asks the material catalog in DGCollection.DGCollect for a
' stored "BacHang" value and only then falls back to keyword rules. The two CaoBang functions pick
' a loading norm and a loss percentage from ordered keyword rules.
Imports MiraLio.clsExcel

Namespace CuocSong
Friend Module mCuocSong
    Friend DSBangCuocSongs As Hashtable

    ''' <summary>
    ''' Each control is returned through its ByRef argument, so the caller ends up holding the same
    ''' instance that sits on the panel, whether it was just built or found by name.
    ''' </summary>
    Friend Sub Initialize_Controls_Base(ByRef pn_ToolBar As Panel, _
                                       ByRef cb_CachTinhCuocSong As ComboBox, _
                                       ByRef cb_DSBangCuoc As ComboBox, _
                                       ByRef cmd_ThemBangCuoc As Button, _
                                       ByRef cmd_SuaBangCuoc As Button, _
                                       ByRef cmd_TaiBangCuoc As Button _
                                       )
        Try
            With pn_ToolBar

                ' Clearing first means each ContainsKey test below finds nothing. Every call
                ' therefore builds a fresh set of controls, and the ByRef arguments always receive
                ' new instances.
                .Controls.Clear()

                ' l is the x position for the next control. Each control is placed at l, and l
                ' then moves to that control's Right edge plus a gap. For example, a label at x 2
                ' that autosizes to 60 pixels ends at 62, so the combo box starts at 62 and ends
                ' at 242, and the next label starts at 252.
                Dim l As Integer = 2
                If Not .Controls.ContainsKey("lb_CachTinh") Then
                    Dim lb_NgChC As New Label
                    With lb_NgChC
                        .Name = "Label1"
                        .AccessibleDescription = "FixControl"
                        .Location = New Point(2, 7)
                        .Text = "Cách tính:"
                        .Visible = True
                        .AutoSize = True
                    End With
                    pn_ToolBar.Controls.Add(lb_NgChC)
                    l = lb_NgChC.Right
                End If

                '************************Cách tính*********************
                If Not .Controls.ContainsKey("cb_CachTinhCuocSong") Then
                    cb_CachTinhCuocSong = New ComboBox
                    With cb_CachTinhCuocSong
                        .AccessibleDescription = "FixControl"
                        .Name = "cb_CachTinhCuocSong"

                        ' The items come straight from DSCachTinhCuocSong, so their order here
                        ' matches that array and index 0 is the first choice.
                        For n As Integer = 0 To DSCachTinhCuocSong.Length - 1
                            .Items.Add(DSCachTinhCuocSong(n))
                        Next

                        .Width = 180
                        .DropDownStyle = ComboBoxStyle.DropDownList
                        .Visible = True
                        ' An empty stored value is replaced with the first entry, and this writes
                        ' back into AppMain.CurentHM, not just into the combo box.
                        If AppMain.CurentHM.VL_CachTinhCuocSong = "" Then AppMain.CurentHM.VL_CachTinhCuocSong = DSCachTinhCuocSong(0)
                        .Text = AppMain.CurentHM.VL_CachTinhCuocSong
                        .Location = New Point(l, 4)
                        l = .Right + 10
                        ' With one entry or none there is nothing to choose, so the list is
                        ' locked.
                        If .Items.Count <= 1 Then .Enabled = False
                    End With
                    pn_ToolBar.Controls.Add(cb_CachTinhCuocSong)
                Else
                    cb_CachTinhCuocSong = (pn_ToolBar.Controls("cb_CachTinhCuocSong"))
                End If

                '****************Biểu đơn giá
                If Not .Controls.ContainsKey("lb_BieuCuoc") Then
                    Dim lb_NgChC As New Label
                    With lb_NgChC
                        .AccessibleDescription = "FixControl"
                        .Location = New Point(l, 7) '7 là do ở trên có Combobox
                        .Text = "Biểu cước:"
                        .Visible = True
                        .AutoSize = True
                    End With
                    pn_ToolBar.Controls.Add(lb_NgChC)
                    l = lb_NgChC.Right
                End If

                '************************CB Chọn Bảng********
                If Not .Controls.ContainsKey("cb_DSBangCuoc") Then
                    cb_DSBangCuoc = New ComboBox
                    With cb_DSBangCuoc
                        .Name = "cb_DSBangCuoc"
                        .AccessibleDescription = "FixControl"
                        .Width = 180
                        .DropDownStyle = ComboBoxStyle.DropDownList
                        .Visible = True
                        .Location = New Point(l, 4)
                        ' The combo box is added to the panel before l is read from .Right, so the
                        ' position just set is the one used for spacing.
                        pn_ToolBar.Controls.Add(cb_DSBangCuoc)
                        l = .Right + 6
                    End With
                Else
                    cb_DSBangCuoc = (pn_ToolBar.Controls("cb_DSBangCuoc"))
                End If

                '************************Nút Sửa Bảng Cước*********
                If Not .Controls.ContainsKey("cmd_SuaBangCuoc") Then
                    cmd_SuaBangCuoc = New Button
                    With cmd_SuaBangCuoc
                        .Name = "cmd_SuaBangCuoc"
                        .AccessibleDescription = "FixControl"
                        .Text = "Thêm sửa bảng cước"
                        .ImageAlign = ContentAlignment.MiddleLeft
                        .AutoSize = True
                        .FlatStyle = FlatStyle.Standard
                        .UseVisualStyleBackColor = True
                        .Location = New Point(l, 3)
                        pn_ToolBar.Controls.Add(cmd_SuaBangCuoc)
                        l = .Right + 2
                    End With
                Else
                    cmd_SuaBangCuoc = (pn_ToolBar.Controls("cmd_SuaBangCuoc"))
                End If

                '************************Nút Add Bảng Cước*********
                If Not .Controls.ContainsKey("cmd_ThemBangCuoc") Then
                    cmd_ThemBangCuoc = New Button
                    With cmd_ThemBangCuoc
                        .Name = "cmd_ThemBangCuoc"
                        .AccessibleDescription = "FixControl"
                        .Text = "     Thêm bảng cước"
                        ' The leading spaces in the text leave room for the image, which is
                        ' aligned to the left edge of the button.
                        .Image = My.Resources.Resources.Add
                        .ImageAlign = ContentAlignment.MiddleLeft
                        .AutoSize = True
                        .FlatStyle = FlatStyle.Standard
                        .UseVisualStyleBackColor = True
                        .Location = New Point(l, 3)
                        pn_ToolBar.Controls.Add(cmd_ThemBangCuoc)
                        l = .Right
                    End With
                Else
                    cmd_ThemBangCuoc = (pn_ToolBar.Controls("cmd_ThemBangCuoc"))
                End If

                '************************Nút Tải Bảng Cước*********
                If Not .Controls.ContainsKey("cmd_TaiBangCuoc") Then
                    cmd_TaiBangCuoc = New Button
                    With cmd_TaiBangCuoc
                        .Name = "cmd_TaiBangCuoc"
                        .AccessibleDescription = "FixControl"
                        .Text = "     Tải bảng cước"
                        .Image = My.Resources.Resources.downloadDG
                        .ImageAlign = ContentAlignment.MiddleLeft
                        .AutoSize = True
                        .FlatStyle = FlatStyle.Standard
                        .UseVisualStyleBackColor = True
                        .Location = New Point(l, 3)
                        pn_ToolBar.Controls.Add(cmd_TaiBangCuoc)
                        l = .Right
                    End With
                Else
                    cmd_TaiBangCuoc = (pn_ToolBar.Controls("cmd_TaiBangCuoc"))
                End If

            End With
        Catch ex As Exception
            ' Controls built before the failure are already assigned to their ByRef arguments.
            ' Arguments not yet reached keep whatever the caller passed in.
            BrameNix.mEEr.Report(ex, "mCuocSong.Initialize_Controls_Base", "", Nothing)

            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' ByRef lets a Nothing argument come back as a newly created menu.
    ''' </summary>
    Friend Sub Initialize_CMS_Base(ByRef CMS_Main As ContextMenuStrip)
        Try
            If CMS_Main Is Nothing Then CMS_Main = New ContextMenuStrip
            With CMS_Main
                ' A new renderer object is assigned on every call, replacing the previous one.
                .Renderer = New MiraLio.clsMenuRenderer

                'Remove all ... except Fixcontrol
                Dim CMS_Remove As New Hashtable
                ' The items to drop are gathered into a Hashtable first, because removing from
                ' .Items while a For Each walks it would break the enumeration. Only items whose
                ' AccessibleDescription is "FixControl" survive.
                For Each IT As Object In .Items
                    If IT.AccessibleDescription <> "FixControl" Then
                        CMS_Remove.Add(IT, "")
                    End If
                Next
                For Each obj In CMS_Remove.Keys
                    .Items.Remove(obj)
                Next

                ' The lookup is by Name. Because the surviving items are marked FixControl, a
                ' second call finds them and does not add them again.
                If Not .Items.ContainsKey("mnu_Cut") Then
                    Dim ctrCut As New ToolStripMenuItem("Cut", My.Resources.Cut)
                    With ctrCut
                        .Name = "mnu_Cut"
                        .AccessibleDescription = "FixControl"
                        .ShortcutKeyDisplayString = "Ctrl+X"
                    End With
                    .Items.Add(ctrCut)
                End If

                If Not .Items.ContainsKey("mnu_Copy") Then
                    Dim ctrCopy As New ToolStripMenuItem("Copy", My.Resources.CopyHS)
                    With ctrCopy
                        .Name = "mnu_Copy"
                        .AccessibleDescription = "FixControl"
                        .ShortcutKeyDisplayString = "Ctrl+C"
                    End With
                    .Items.Add(ctrCopy)
                End If
                If Not .Items.ContainsKey("mnu_Paste") Then
                    Dim ctrPaste As New ToolStripMenuItem("Paste", My.Resources.Paste)
                    With ctrPaste
                        .Name = "mnu_Paste"
                        .AccessibleDescription = "FixControl"
                        .ShortcutKeyDisplayString = "Ctrl+V"
                    End With
                    .Items.Add(ctrPaste)
                End If

                ' The separator is not marked FixControl, so the next call removes it and adds a
                ' new one. This leaves one trailing separator after each call. Any items the
                ' caller adds later are dropped on the next call unless they are marked
                ' FixControl.
                .Items.Add(New ToolStripSeparator)

            End With
        Catch ex As Exception
        End Try
    End Sub

#Region "AutoDetectBacHang, Mẫu Cà Mau"
    ''' <summary>
    ''' Index 0 is the default that Initialize_Controls_Base writes into the stored setting when
    ''' that setting is empty.
    ''' </summary>
    Friend DSCachTinhCuocSong() As String = New String() {"Mẫu chung", "Mẫu Cà Mau"}
    ''' <summary>
    ''' Returns a text such as "Bậc 2". A value found in the catalog takes priority over the keyword
    ''' rules below.
    ''' </summary>
    Friend Function AutoDetectBacHang(ByVal TenVT As String) As String
        ' The name is lowercased before the lookup, so the catalog filter receives lowercase text.
        Dim LstVT As List(Of ElriNia.cVatTu) = DGCollection.DGCollect.FilterAllVTs(TenVT.ToLower)
        If (LstVT IsNot Nothing) AndAlso (0 < LstVT.Count) Then
            Dim t As String
            For Each HG As ElriNia.cVatTu In LstVT
                t = HG.InfosStringHash("BacHang", "", True)
                ' The range test compares strings, not numbers. "3" yields "Bậc 3", and a longer
                ' value that starts with 1 to 8, such as "25", also passes. The first catalog
                ' entry with a passing value wins.
                If (t <> "") AndAlso (t >= "1" And t <= "9") Then
                    Return "Bậc " & t
                End If
            Next
        End If

        ' The keyword tests use TenVT lowercased, as the catalog lookup above does. The first
        ' matching branch wins, so the order of the branches sets the result.
        TenVT = TenVT.ToLower
        If TenVT.StartsWith("ngói") Then
            Return "Bậc 2"
        ElseIf TenVT.StartsWith("cây") Then
            Return "Bậc 2"
        ElseIf TenVT.Contains("than ") Then
            Return "Bậc 2"
        ElseIf TenVT.Contains("quặng") Then
            Return "Bậc 2"
        ElseIf TenVT.Contains("sơn") Then
            Return "Bậc 2"
        ElseIf TenVT.Contains("tranh") Then
            Return "Bậc 2"
        ElseIf TenVT.Contains("tre ") Then
            Return "Bậc 2"
        ElseIf TenVT.Contains("sành") Then
            Return "Bậc 2"
        ElseIf TenVT.Contains("sứ") Then
            Return "Bậc 2"
        ElseIf TenVT.Contains("gỗ") Then
            ' If none of the inner keywords match, no branch returns, and control falls to the
            ' final Return after the If chain, giving Bậc 1.
            If TenVT.Contains("cửa") Then
                Return "Bậc 2"
            ElseIf TenVT.Contains("tủ") Then
                Return "Bậc 2"
            ElseIf TenVT.Contains("bàn") Then
                Return "Bậc 2"
            ElseIf TenVT.Contains("ghế") Then
                Return "Bậc 2"
            ElseIf TenVT.Contains("chấn song") Then 'Co the la Bac 3
                Return "Bậc 2"
            End If
        ElseIf TenVT.Contains("sắt") Or TenVT.Contains("thép") Then
            If TenVT.Contains("ống") And Not TenVT.Contains("nước") Then
                Return "Bậc 2"
            ElseIf TenVT.Contains("cửa") Then
                Return "Bậc 2"
            ElseIf TenVT.Contains("tủ") Then
                Return "Bậc 2"
            ElseIf TenVT.Contains("bàn") Then
                Return "Bậc 2"
            ElseIf TenVT.Contains("ghế") Then
                Return "Bậc 2"
            ElseIf TenVT.Contains("chấn song") Then '"Co the la Bac 3"
                Return "Bậc 2"
            ElseIf TenVT.Contains("thanh") Then
                Return "Bậc 2"
            ElseIf TenVT.Contains("thỏi") Then
                Return "Bậc 2"
            ElseIf TenVT.Contains("dầm") Then
                Return "Bậc 2"
            ElseIf TenVT.Contains("tấm") Then
                Return "Bậc 2"
            ElseIf TenVT.Contains("cuộn") Then
                Return "Bậc 2"
            ElseIf TenVT.Contains("dây") Then
                Return "Bậc 2"
            End If

        ElseIf TenVT.Contains("xi măng") Then
            Return "Bậc 3"
        ElseIf TenVT.Contains("vôi") Then
            Return "Bậc 3"
        ElseIf TenVT.Contains("phân bón") Then
            Return "Bậc 3"
        ElseIf TenVT.Contains("xăng") Then
            Return "Bậc 3"
        ElseIf TenVT.Contains("dầu") Then
            Return "Bậc 3"
        ElseIf TenVT.Contains("thuốc") Then
            Return "Bậc 3"
        ElseIf TenVT.Contains("giấy") Then
            Return "Bậc 3"
        ElseIf TenVT.Contains("giống") Then
            Return "Bậc 3"
        ElseIf TenVT.Contains("cây") And TenVT.Contains("trồng") Then
            Return "Bậc 3"
        ElseIf TenVT.Contains("nhựa") And Not TenVT.Contains("nhũ tương") Then
            Return "Bậc 3"
        ElseIf TenVT.Contains("cột") Then
            Return "Bậc 3"
        ElseIf TenVT.Contains("ống") And TenVT.Contains("nước") Then
            Return "Bậc 3" 'Co thể là Bậc 2
        ElseIf TenVT.Contains("vôi") Then
            Return "Bậc 3"
        ElseIf TenVT.Contains("nhũ tương") Then
            Return "Bậc 4"
        ElseIf TenVT.Contains("muối") Then
            Return "Bậc 4"
        ElseIf TenVT.Contains("kính") Then
            Return "Bậc 4"
        ElseIf TenVT.Contains("thủy tinh") Then
            Return "Bậc 4"
        ElseIf TenVT.Contains("phi ") And TenVT.Contains("xăng") Or TenVT.Contains("dầu") Then
            Return "Bậc 4"
        Else
            ' Any name matching no keyword gets Bậc 1.
            Return "Bậc 1"
        End If

        ' This line is reached only when the "gỗ" or the "sắt"/"thép" branch matched but none of
        ' its inner keywords did.
        Return "Bậc 1"
    End Function

#End Region

#Region "AutoDetect một số dm bốc xếp, gạo rơm, hao hụt của Mẫu Cà Mau"

    ''' <summary>
    ''' Returns a norm chosen first by unit and then by name, or 0 when nothing matches. Each unit
    ''' block is checked in turn, and within a block the first matching name wins. Units must match
    ''' one of the listed spellings exactly after lowercasing, so a spelling with extra spaces or
    ''' other symbols falls through to 0.
    ''' </summary>
    Friend Function AutoDetect_DMBocXep_CaoBang(ByVal TenVT As String, ByVal DVTinh As String) As Double
        TenVT = TenVT.ToLower
        DVTinh = DVTinh.ToLower

        If DVTinh = "m2" Then
            If TenVT.StartsWith("gạch lát") Then
                Return 0.013
            ElseIf TenVT.StartsWith("gạch men") Then
                Return 0.012
            ElseIf TenVT.StartsWith("đá ốp") Then
                Return 0.014
            ElseIf TenVT.StartsWith("đá lát") Then
                Return 0.014
            ElseIf TenVT.Contains("kính") Then
                Return 0.021
            End If
        End If

        ' These values are 100 times the per-m2 values above; for example, "gạch lát" is 0.013 per
        ' m2 and 1.3 per 100 m2. "kính" has a rule only in the m2 block.
        If DVTinh = "100m2" Or DVTinh = "100 m2" Then
            If TenVT.StartsWith("tấm lợp") Then
                Return 0.23
            ElseIf TenVT.StartsWith("gạch lát") Then
                Return 1.3
            ElseIf TenVT.StartsWith("gạch men") Then
                Return 1.2
            ElseIf TenVT.StartsWith("đá ốp") Then
                Return 1.4
            ElseIf TenVT.StartsWith("đá lát") Then
                Return 1.4
            End If
        End If

        If DVTinh = "m3" Then
            If TenVT.StartsWith("cát") Then
                Return 0.17
            ElseIf TenVT.StartsWith("than xỉ") Then
                Return 0.17
            ElseIf TenVT.StartsWith("gạch vỡ") Then
                Return 0.17
            ElseIf TenVT.StartsWith("sỏi") Then
                Return 0.26
            ElseIf TenVT.StartsWith("đá dăm") Then
                Return 0.26
            ElseIf TenVT.StartsWith("đá 0") Then
                Return 0.26
            ElseIf TenVT.StartsWith("đá 1") Then
                Return 0.26
            ElseIf TenVT.StartsWith("đá 2") Then
                Return 0.26
            ElseIf TenVT.StartsWith("đá 3") Then
                Return 0.26
            ElseIf TenVT.StartsWith("đá 4") Then
                Return 0.26
            ElseIf TenVT.StartsWith("đá 5") Then
                Return 0.26
            ElseIf TenVT.StartsWith("đá 6") Then
                Return 0.26
            ElseIf TenVT.StartsWith("đất sét") Then
                Return 0.286
            ElseIf TenVT.StartsWith("đất dính") Then
                Return 0.286
            ElseIf TenVT.StartsWith("đá ba") Then
                Return 0.35
            ElseIf TenVT.StartsWith("đá hộc") Then
                Return 0.35
            ElseIf TenVT.StartsWith("đá chẻ") Then
                Return 0.35
            ElseIf TenVT.StartsWith("đá xanh") Then
                Return 0.35
            ElseIf TenVT.StartsWith("gỗ") Then
                Return 0.23
            ElseIf TenVT.Contains("rác") Then
                Return 0.27
            ElseIf TenVT.Contains("thải") Then
                Return 0.27
            ElseIf TenVT.Contains("nước") Then
                Return 0.27
            End If
        End If

        ' This is the m3 water rate divided by 1000: 0.27 / 1000 = 0.00027 per litre.
        If (DVTinh = "lít" Or DVTinh = "lit" Or DVTinh = "l") AndAlso TenVT.Contains("nước") Then
            Return 0.00027
        End If

        If DVTinh = "tấn" Or DVTinh = "t" Then
            ' The trailing spaces in these prefixes mean "bột" or "vôi" must be followed by a
            ' space; a bare "vôi" with nothing after it does not match.
            If TenVT.StartsWith("bột ") Then
                Return 0.15
            ElseIf TenVT.StartsWith("vôi ") Then
                Return 0.3
            ElseIf TenVT.StartsWith("xi măng ") Then
                Return 0.21
            ElseIf TenVT.Contains("sắt") Then
                Return 0.41
            ElseIf TenVT.Contains("thép") Then
                Return 0.41
            ElseIf TenVT.Contains("đúc sẵn") AndAlso (TenVT.Contains("bt") Or TenVT.Contains("bê tông")) Then
                Return 0.41
            End If
        End If

        ' These are the per-tonne values divided by 1000. For example, "xi măng pcb40" in kg gives
        ' 0.21 / 1000, stored as 0.00020999999999999998.
        If DVTinh = "kg" Then
            If TenVT.StartsWith("bột ") Then
                Return 0.00015
            ElseIf TenVT.StartsWith("vôi ") Then
                Return 0.0003
            ElseIf TenVT.StartsWith("xi măng ") Then
                Return 0.00020999999999999998
            ElseIf TenVT.Contains("sắt") Then
                Return 0.00041
            ElseIf TenVT.Contains("thép") Then
                Return 0.00041
            ElseIf TenVT.Contains("đúc sẵn") AndAlso (TenVT.Contains("bt") Or TenVT.Contains("bê tông")) Then
                Return 0.00041
            End If
        End If

        If DVTinh = "1000v" Or DVTinh = "1000 v" Or DVTinh = "1000viên" Or DVTinh = "1000 viên" Then
            If TenVT.StartsWith("gạch sil") Then
                Return 0.7
            ElseIf TenVT.StartsWith("gạch chỉ") Then
                Return 0.45
            ElseIf TenVT.StartsWith("gạch thẻ") Then
                Return 0.45
            ElseIf TenVT.StartsWith("gạch rỗng") Then
                Return 0.5
            ElseIf TenVT.StartsWith("gạch đất nung") Then
                Return 0.5
            ElseIf TenVT.StartsWith("gạch bê tông") Then
                Return 0.495
            ElseIf TenVT.StartsWith("gạch bt") Then
                Return 0.495
            ElseIf TenVT.StartsWith("ngói") Then
                Return 0.495
            End If
        End If

        ' These are the per-1000-unit values divided by 1000; for example, "gạch chỉ" is 0.45 per
        ' 1000 and 0.00045 per unit.
        If DVTinh = "viên" Or DVTinh = "v" Then
            If TenVT.StartsWith("gạch sil") Then
                Return 0.0007
            ElseIf TenVT.StartsWith("gạch chỉ") Then
                Return 0.00045
            ElseIf TenVT.StartsWith("gạch thẻ") Then
                Return 0.00045
            ElseIf TenVT.StartsWith("gạch rỗng") Then
                Return 0.0005
            ElseIf TenVT.StartsWith("gạch đất nung") Then
                Return 0.0005
            ElseIf TenVT.StartsWith("gạch bê tông") Then
                Return 0.000495
            ElseIf TenVT.StartsWith("gạch bt") Then
                Return 0.000495
            ElseIf TenVT.StartsWith("ngói") Then
                Return 0.000495
            End If
        End If

        ' Only bamboo names beginning with "tre" have a rule here. The per-unit value is the
        ' per-100 value 0.682 divided by 100.
        If DVTinh = "cây" Then
            If TenVT.StartsWith("tre") Then
                Return 0.0068200000000000005
            End If
        ElseIf DVTinh = "100cây" Or DVTinh = "100 cây" Then
            If TenVT.StartsWith("tre") Then
                Return 0.682
            End If
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Returns a loss percentage as text, chosen only from the name; DVTinh is lowercased but no
    ''' test reads it. The first matching branch wins, so narrower rules are placed before broader
    ''' ones that share a prefix.
    ''' </summary>
    Friend Function AutoDetect_DMhaoHut_CaoBang(ByVal TenVT As String, ByVal DVTinh As String) As String
        TenVT = TenVT.ToLower
        DVTinh = DVTinh.ToLower
        ' "đá dăm 1x2" becomes "đá 1x2", so it is caught by the digit rules further down and
        ' yields 2%.
        If TenVT.StartsWith("đá dăm ") Then TenVT = TenVT.Replace("đá dăm ", "đá ")
        If TenVT.StartsWith("bột đá") And TenVT.Contains("không bao") Then
            ' The number is joined to "%" by string concatenation, giving "2%". This branch sits
            ' before the general "bột đá" rule so that the "không bao" case is not caught as
            ' 0.25%.
            Return 2 & "%"
        ElseIf TenVT.StartsWith("bột đá") Then
            Return "0.25%"
        ElseIf TenVT.StartsWith("bột") And TenVT.Contains("chịu lửa") Then
            Return "0.25%"
        ElseIf TenVT.StartsWith("bột màu") Or TenVT.StartsWith("bột mầu") Then
            Return "0.25%"
        ElseIf TenVT.StartsWith("cát vàng") Then
            Return "3%"
        ElseIf TenVT.StartsWith("cát mịn") Then
            Return "2%"
        ElseIf TenVT.StartsWith("cuống sứ") Then
            Return "0.5%"
        ElseIf TenVT.StartsWith("cột tre") Then
            Return "0.25%"
        ElseIf TenVT.StartsWith("công tắc") Then
            Return "0.5%"
        ElseIf TenVT.StartsWith("cầu chì") Then
            Return "0.5%"
        ElseIf TenVT.StartsWith("sứ") Then
            Return "0.5%"
        ElseIf TenVT.StartsWith("đui") Then
            Return "0.5%"
        ElseIf TenVT.StartsWith("bóng") Then
            Return "0.5%"
        ElseIf TenVT.Contains("đay") Then
            Return "1%"
        ElseIf TenVT.StartsWith("đá 0") Then
            Return "2%"
        ElseIf TenVT.StartsWith("đá 1") Then
            Return "2%"
        ElseIf TenVT.StartsWith("đá 2") Then
            Return "1%"
        ElseIf TenVT.StartsWith("đá 3") Then
            Return "1%"
        ElseIf TenVT.StartsWith("đá 4") Then
            Return "1%"
        ElseIf TenVT.StartsWith("đá 5") Then
            Return "1%"
        ElseIf TenVT.StartsWith("đá 6") Then
            Return "1%"
        ElseIf TenVT.StartsWith("đá 7") Then
            Return "1%"
        ElseIf TenVT.StartsWith("đá 8") Then
            Return "1%"
        ElseIf TenVT.StartsWith("đá hộc") Then
            Return "0.5%"
        ElseIf TenVT.StartsWith("đá đẽo") Then
            Return "1%"
        ElseIf TenVT.StartsWith("đá ong") Then
            Return "1%"
        ElseIf TenVT.StartsWith("đá láng") Then
            Return "0.25%"
        ElseIf TenVT.StartsWith("đá mạt") Then
            Return "2%"
        ElseIf TenVT.StartsWith("gạch đất nung") Then
            Return "2%"
        ElseIf TenVT.StartsWith("gạch") And TenVT.Contains("nung") And Not TenVT.Contains("không nung") Then
            Return "1%"
        ElseIf TenVT.StartsWith("gạch sil") Then
            Return "2%"
        ElseIf TenVT.StartsWith("gạch xi măng") Then
            Return "2%"
        ElseIf TenVT.StartsWith("gạch block") Then
            Return "2%"
        ElseIf TenVT.StartsWith("gạch xm") Then
            Return "2%"
        ElseIf TenVT.StartsWith("gạch sành") Then
            Return "0.5%"
        ElseIf TenVT.StartsWith("gạch lát x") Or TenVT.StartsWith("gạch lá ") Then
            Return "0.5%"
        ElseIf TenVT.StartsWith("gạch cẩm") Then
            Return "0.25%"
        ElseIf TenVT.StartsWith("gạch lát gr") Then
            Return "0.25%"
        ElseIf TenVT.StartsWith("gạch kính") Then
            Return "0.5%"
        ElseIf TenVT.StartsWith("gạch trang trí") Then
            Return "0.5%"
        ElseIf TenVT.StartsWith("gạch men") Then
            Return "0.5%"
        ElseIf TenVT.StartsWith("gạch cer") Then
            Return "0.5%"
        ElseIf TenVT.StartsWith("gạch gra") Then
            Return "0.5%"
        ElseIf TenVT.StartsWith("gạch chịu") Then
            Return "0.5%"
        ElseIf TenVT.StartsWith("phib") And TenVT.Contains("xi măng") Then
            Return "1.5%"
        ElseIf TenVT.StartsWith("kính") Then
            Return "2.5%"
        ElseIf TenVT.StartsWith("muối") Then
            Return "0.5%"
        ElseIf TenVT.StartsWith("ngói") And TenVT.Contains("13") Then
            Return "1.5%"
        ElseIf TenVT.StartsWith("ngói dẹt") Then
            Return "3%"
        ElseIf TenVT.StartsWith("ngói") Then
            Return "2%"
        ElseIf TenVT.StartsWith("pu") Then
            Return "0,5%"
        ElseIf TenVT.StartsWith("sỏi") Then
            Return "1%"
        ElseIf TenVT.StartsWith("than") Then
            Return "1%"
        ElseIf TenVT.StartsWith("tre") Then
            Return "0,5%"
        ElseIf TenVT.Contains("thừng") Then
            Return "0,5%"
        ElseIf TenVT.StartsWith("vôi") Then
            Return "2%"
        ElseIf TenVT.StartsWith("vec") Or TenVT.StartsWith("véc") Then
            Return "1%"
        ElseIf TenVT.StartsWith("xà gồ") Then
            Return "0.5%"
        ElseIf TenVT.StartsWith("xăng") Then
            Return "0.5%"
        ElseIf TenVT.StartsWith("dầu") Then
            Return "0.5%"
        ElseIf TenVT.StartsWith("xi măng") Then
            Return "0.5%"
        ElseIf TenVT.StartsWith("cây chống") Then
            Return "1%"
        ElseIf TenVT.StartsWith("gỗ chống") Then
            Return "1%"
        End If

        ' With no match, the Integer 0 is converted to the returned String and comes back as "0",
        ' without a percent sign.
        Return 0
    End Function
#End Region

End Module
End Namespace
