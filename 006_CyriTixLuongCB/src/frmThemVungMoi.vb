' Collects a new input salary level for the current province, builds one display name from the
' amount, issue date, document type, document number and region, and saves it. Every input's
' change handler calls autoTenHienThi, which puts either that name or a "Lỗi" message into
' cbTenHienThiDemo and colours it. That combo's style and colour are the only validity state
' cmdAdd_Click reads. On Add, _UpdateNewItem strips the amount off the name, writes a ¦-separated
' record through mData.UpdateFile, then POSTs the same record to the server.
Imports System.Net
Imports System.Text
Imports System.Collections.Specialized
Imports BrameNix.ConstDefinition

Public Class frmThemVungMoi
    ''' <summary>
    ''' Set only when Up or Down is released on the date picker; until then autoTenHienThi_GetText
    ''' treats a date equal to today as not yet chosen.
    ''' </summary>
    Dim dtpNgayBanHanh_HasChangedByKey As Boolean


    Private Sub frmThemVungMoi_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Keeps issue dates from going past the moment the form loaded.
        Me.dtpNgayBanHanh.MaxDate = Now
        Me.lbTitle.Text = "Thêm mức lương đầu vào của " & mMain.TinhTPUni
    End Sub
    Private Sub autoTenHienThi()
        Dim sTen As String = autoTenHienThi_GetText
        With Me.cbTenHienThiDemo
            ' The preview combo holds a single entry: the first call adds it, and later calls
            ' overwrite item 0.
            If .Items.Count = 0 Then : .Items.Add(sTen)
            Else : .Items(0) = sTen
            End If
            .SelectedIndex = 0
            ' Error texts make the combo editable and red; cmdAdd_Click checks exactly these two
            ' properties before saving.
            If sTen.StartsWith("Lỗi") Then
                .DropDownStyle = ComboBoxStyle.DropDown
                .BackColor = Color.Red
            Else
                .DropDownStyle = ComboBoxStyle.DropDownList
                .BackColor = Color.White
            End If
        End With
    End Sub
    ''' <summary>
    ''' Checks run in a fixed order and only the first failure is reported, so the user fixes one
    ''' field at a time; the wording must keep the fragments cbTenHienThiDemo_MouseClick searches
    ''' for.
    ''' </summary>
    Private Function autoTenHienThi_GetText() As String
        ' The amount counts as unset while it still sits at the control's minimum.
        If Me.nud_MucLuong.Value = Me.nud_MucLuong.Minimum Then
            Return "Lỗi: chưa điều chỉnh mức lương"
        End If
        If Me.cbLoaiVB.SelectedIndex < 0 Then
            Return "Lỗi: chưa chọn loại văn bản"
        End If
        If Me.cbVung.Text = "" Then
            Return "Lỗi: chưa chọn vùng"
        End If
        ' Relies on txtSoHieu_TextChanged having already coloured the box from txtSoHieu_OK.
        If Me.txtSoHieu.BackColor = Color.Red Then
            Return "Lỗi: Số hiệu văn bản không hợp lệ"
        End If
        Dim sTen As String
        sTen = Convert.ToInt32(Me.nud_MucLuong.Value)
        ' Groups thousands with dots: 1490000 becomes 1490.000, then 1.490.000, then gets đ and
        ' three spaces, which _UpdateNewItem later splits on.
        sTen = sTen.Insert(sTen.Length - 3, ".")
        sTen = sTen.Insert(sTen.Length - 7, ".") & "đ   "
        ' A date left on today without arrow-key input is reported as not chosen, even if today
        ' was meant.
        If Me.dtpNgayBanHanh_HasChangedByKey = False Then
            If Me.dtpNgayBanHanh.Value.Day = Now.Day Then
                If Me.dtpNgayBanHanh.Value.Month = Now.Month Then
                    If Me.dtpNgayBanHanh.Value.Year = Now.Year Then
                        Return "Lỗi: chưa chọn ngày ban hành văn bản"
                    End If
                End If
            End If
        End If
        ' The month is zero-padded, so March 2023 gives 2023.03.
        Dim sThang As String = dtpNgayBanHanh.Value.Month
        If sThang.Length = 1 Then
            sThang = "0" & sThang
        End If
        sThang = dtpNgayBanHanh.Value.Year & "." & sThang
        sTen = sTen & sThang
        sTen = sTen & " - "
        ' Unknown document types fall back to the word số before the number.
        Dim s As String = GetLoaiVBKey()
        If s = "" Then : s = "số"
        End If
        sTen = sTen & s & " "
        sTen = sTen & Me.txtSoHieu.Text.Trim
        sTen = sTen & " - " & Me.cbVung.Text
        ' Example result: 1.490.000đ   2023.03 - QĐ 12/2023/QĐ-UBND - followed by the region text.
        Return sTen
    End Function
    ''' <summary>
    ''' Case texts must match cbLoaiVB's items exactly; the returned keys also choose the number
    ''' template in cbTenHienThiDemo_MouseClick.
    ''' </summary>
    Private Function GetLoaiVBKey() As String
        Dim sLoaiVB As String = Me.cbLoaiVB.Text
        Select Case sLoaiVB
            Case "Thông tư" : Return "TT"
            Case "Quyết định" : Return "QĐ"
            Case "Công bố" : Return "CB"
            Case "Hướng dẫn" : Return "HD"
            Case "Công văn" : Return "CV"
            Case Else : Return ""
        End Select
    End Function
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
    Private Sub nud_MucLuong_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nud_MucLuong.ValueChanged
        autoTenHienThi()
    End Sub
    Private Sub cbVung_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbVung.SelectedIndexChanged
        autoTenHienThi()
    End Sub
    Private Sub cbVung_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbVung.TextChanged
        autoTenHienThi()
    End Sub
    Private Sub cbLoaiVB_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbLoaiVB.SelectedIndexChanged
        autoTenHienThi()
        ' Recolours the number box and rebuilds the preview after the type changes.
        txtSoHieu_TextChanged(Nothing, Nothing)
    End Sub
    Private Sub txtSoHieu_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSoHieu.TextChanged
        ' Skips validation while the form is open in the designer.
        If Me.DesignMode = True Then : Exit Sub
        End If
        Me.txtSoHieu.BackColor = If(txtSoHieu_OK() = True, Color.White, Color.Red)
        autoTenHienThi()
    End Sub
    Private Sub dtpNgayBanHanh_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dtpNgayBanHanh.KeyUp
        If e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then : Me.dtpNgayBanHanh_HasChangedByKey = True
        End If
    End Sub
    Private Sub dtpNgayBanHanh_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpNgayBanHanh.ValueChanged
        autoTenHienThi()
    End Sub
    ''' <summary>
    ''' After spaces are removed, the number needs at least four characters, no trailing dash, slash
    ''' or dot, at most three slash parts, a numeric first part and a dash in the last part.
    ''' Example: 01/2023/TT-BXD splits into 01, 2023 and TT-BXD, and TT-BXD splits into two on the
    ''' dash, so it passes; TT-BXD/01 fails because TT-BXD is not numeric.
    ''' </summary>
    Private Function txtSoHieu_OK() As Boolean
        Dim ten As String = Me.txtSoHieu.Text
        ' Length is checked before and again after space removal, since removal can shorten the
        ' text.
        If ten.Length < 4 Then : Return False
        End If
        If ten <> "" Then : ten = ten.Replace(" ", "").Trim
        End If
        If ten.Length < 4 Then : Return False
        End If

        If ten.EndsWith("-") = True Then : Return False
        End If
        If ten.EndsWith("/") = True Then : Return False
        End If
        If ten.EndsWith(".") = True Then : Return False
        End If
        If ten.Contains("/") = False Then : Return False
        End If
        If ten.Contains("-") = False Then : Return False
        End If

        Dim aPart() As String = Split(ten, "/")
        If aPart.Length > 3 Then : Return False
        End If
        If IsNumeric(aPart(0)) = False Then : Return False
        End If
        aPart = Split(aPart(aPart.Length - 1), "-")
        If aPart.Length = 1 Then : Return False
        End If

        Return True
    End Function
    Private Sub cbTenHienThiDemo_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cbTenHienThiDemo.MouseClick
        Dim sTen As String = Me.cbTenHienThiDemo.Text
        If sTen = "" Then : Exit Sub
        End If
        ' Routes the user to the field named in the error by matching fragments of the messages
        ' from autoTenHienThi_GetText.
        If sTen.StartsWith("Lỗi") Then
            If sTen.Contains("chọn vùng") Then
                Me.cbVung.DroppedDown = True
            ElseIf sTen.Contains("mức lương") Then
                Me.nud_MucLuong.Focus()
            ElseIf sTen.Contains("chọn loại v") Then
                Me.cbLoaiVB.DroppedDown = True
            ElseIf sTen.Contains("ố hiệu") Then
                ' An empty box gets a template such as .../TT-BXD with the dots selected, so
                ' typing replaces them; the template itself still fails txtSoHieu_OK because its
                ' first part is not numeric.
                If Me.txtSoHieu.Text = "" Then
                    sTen = GetLoaiVBKey()
                    Select Case sTen
                        Case "TT" : sTen = sTen & "-BXD"
                        Case "QĐ" : sTen = sTen & "-UBND"
                        Case "HD", "CB", "CV" : sTen = sTen & "-SXD"
                    End Select
                    Me.txtSoHieu.Text = ".../" & sTen
                    Me.txtSoHieu.SelectionStart = 0
                    Me.txtSoHieu.SelectionLength = 3
                End If
                Me.txtSoHieu.Focus()
            ElseIf sTen.Contains("ngày") Then
                Me.dtpNgayBanHanh.Focus()
            End If
        End If
    End Sub
    Private Sub cbTenHienThiDemo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbTenHienThiDemo.SelectedIndexChanged
    End Sub
    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        ' Saving goes ahead only when autoTenHienThi left a valid name, shown by the list style
        ' and a non-red background.
        If Me.cbTenHienThiDemo.DropDownStyle = ComboBoxStyle.DropDownList Then
            If Me.cbTenHienThiDemo.BackColor <> Color.Red Then
                Dim ss As String = Me._UpdateNewItem(mMain.TinhTPUni, Me.cbTenHienThiDemo.Text, Me.nud_MucLuong.Value, "")
                ' Both 1 and OK count as success; setting DialogResult closes the form when it was
                ' opened as a dialog.
                If ss = "1" OrElse ss = "OK" Then
                    MsgBox("Cập nhật thành công.", MsgBoxStyle.Information)
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                Else
                    MsgBox(ss)
                End If
                Exit Sub
            End If
        End If
        MsgBox("Bạn vui lòng chọn/nhập đầy đủ thông tin.", MsgBoxStyle.Exclamation)
    End Sub
    ''' <summary>
    ''' Returns 1 once the local write succeeds, or the exception message if building or writing the
    ''' record throws.
    ''' </summary>
    Private Function _UpdateNewItem(ByVal tinh As String, ByVal ten As String, ByVal luongCB As Double, ByVal ghichuVung As String) As String
        Try
            Dim ss As String = luongCB
            ss = ss.Insert(ss.Length - 3, ".")
            ss = ss.Insert(ss.Length - 7, ".")
            ' Cuts the amount prefix off by splitting on its last digit plus đ and three spaces:
            ' for 1.490.000đ   2023.03 - ..., splitting on 0đ leaves 2023.03 - ... in ssPart(1).
            ' Digits 1 to 9 are tried when 0 does not split; if none does, the whole name is kept.
            Dim ssPart() As String = Split(ten, "0đ   ")
            If ssPart.Length = 1 Then
                Dim i As Integer
                For i = 1 To 9
                    ssPart = Split(ten, i & "đ   ")
                    If ssPart.Length = 2 Then : Exit For
                    End If
                Next
            End If
            ten = ssPart(0)
            If ssPart.Length > 1 Then : ten = ssPart(1)
            End If
            ' Record layout: province, name without amount, grouped amount and region note,
            ' separated by ¦.
            ss = tinh & "¦" & ten & "¦" & ss & "¦" & ghichuVung
            mData.UpdateFile(ss)
            ' Upload errors are swallowed, so the returned result depends only on the local write.
            Try
                Using client As New WebClient()
                    Dim reqparm As New NameValueCollection()
                    reqparm.Add("DuLieu", ss)
                    Dim myUrl As String = DataETAvn & "postData/upluongcb/"
                    'Deliver POST
                    Dim responsebytes As Byte() = client.UploadValues(myUrl, "POST", reqparm)
                    Dim responsebody As String = (New UTF8Encoding).GetString(responsebytes)
                End Using
            Catch ex As Exception
            End Try
            Return "1"
        Catch ex As Exception
            Return "Error: " & ex.Message
        End Try
    End Function
End Class
