' A user control wrapping a combo box that lists salary regions for the province in TinhTP, read
' through mData.GetList. Setting TinhTP rebuilds the list with a placeholder first, one
' amount-and-name item per stored line, and an add-new entry last. Picking an item parses the
' amount and name back out of its text and raises SelectedChanged, while picking the last entry
' opens frmThemVungMoi. The first time the control becomes visible with items, it selects the
' placeholder and asks mData for a one-time cloud update.
Imports System.Windows.Forms
Imports CyriTix.LuongCB.EEr

Public Class Selector
    Public Event SelectedChanged(ByVal txt As String, ByVal MucLuong As Double)

    Private _showingLst As List(Of String)

    Private Sub Selector_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub
    Public Sub UpdateFromCloud()
        mData.UpdateFromCloud()
    End Sub

    Public Sub RefreshCombo()
        _RefreshCombo()
    End Sub
    ''' <summary>
    ''' Rebuilds the items, widens the combo to the widest measured item, then sizes the control to
    ''' the combo's preferred width; any exception goes to mEEr.Report.
    ''' </summary>
    Private Sub _RefreshCombo()
        ' Refresh lại combo
        Try
            Dim strLen As Integer = 0
            Dim maxStrLen As Integer = 0
            Dim I As Integer = 0
            Using G As Graphics = ComboBox1.CreateGraphics
            Dim textSize As New SizeF

            With ComboBox1
                .Items.Clear()
                ' With no province set, the combo is left empty.
                If TinhTP Is Nothing Then Exit Sub

                _showingLst = mData.GetList(TinhTP)
                If _showingLst Is Nothing OrElse _showingLst.Count = 0 Then
                    Exit Sub
                End If

                .Items.Add("Click để chọn vùng...")

                For I = 0 To _showingLst.Count - 1
                    ' Stored fields are province¦name¦amount¦timestamp, so a line with fewer than
                    ' four fields adds no item.
                    Dim arr() As String = Split(_showingLst(I), "¦")
                    If arr.Length > 3 Then
                        Dim xTen As String = arr(1).Trim ' tên vùng
                        Dim xDTSoTien As String = arr(2).Trim
                        ' The three spaces are the separator that SelectedIndexChanged splits on,
                        ' so both places must change together.
                        .Items.Add(xDTSoTien & "đ   " & xTen)
                    End If


                    textSize = G.MeasureString(.GetItemText(ComboBox1.Items(.Items.Count - 1)), _
                                               ComboBox1.Font)
                    strLen = textSize.Width
                    If strLen > maxStrLen Then maxStrLen = strLen
                Next

                ' Kept last because SelectedIndexChanged treats the last index as add-new.
                .Items.Add("Thêm mới...")
                ' Set the ComboBox width to the width of the widest item.
                ComboBox1.Width = maxStrLen
            End With

            ' Resize the control to the ComboBox's preferred width.
            Dim preferredSize As Size = ComboBox1.GetPreferredSize(ComboBox1.Size)
            Me.Width = preferredSize.Width
            End Using

        Catch ex As Exception
            mEEr.Report(ex, "RefreshCombo")
        End Try
    End Sub

    Private Sub Selector_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        Me.Height = ComboBox1.Height
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        ' Index 0 is the placeholder and raises nothing.
        If Me.DesignMode OrElse Not Me.Visible OrElse ComboBox1.SelectedIndex = 0 Then Exit Sub

        Dim tTen As String = ""
        Dim dtSotien As Integer = 0

        If ComboBox1.SelectedIndex = ComboBox1.Items.Count - 1 Then
            ' chọn thêm mới vùng

            ThemVungMoi()
            ComboBox1.DroppedDown = False

            Exit Sub
        ElseIf ComboBox1.SelectedIndex > 0 Then
            tTen = ComboBox1.Items(ComboBox1.SelectedIndex)
            Dim arr() As String = Split(tTen, "   ")
            If arr.Length >= 2 Then
                ' For "1.800.000đ   Zone A" the split gives "1.800.000đ" and "Zone A"; stripping đ
                ' and the dots yields 1800000.
                dtSotien = CDbl(arr(0).Replace("đ", "").Replace(".", "").Trim)
                tTen = arr(1)
            End If
        End If

        ' A cleared selection (index -1) reaches here with an empty name and 0.
        RaiseEvent SelectedChanged(tTen, dtSotien)
    End Sub

    Private Sub Selector_VisibleChanged(sender As Object, e As System.EventArgs) Handles Me.VisibleChanged
        ' vào: nếu chưa chọn khu nào mà combo lại có items (tức là đã có dữ liệu, đang chọn sớm nhất thôi) thì chọn khu đầu tiên mặc định
        If Me.DesignMode OrElse Not Me.Visible OrElse ComboBox1.SelectedIndex >= 0 OrElse ComboBox1.Items.Count <= 0 Then Exit Sub

        ' Selecting index 0 fires SelectedIndexChanged, which stops at the placeholder; passing
        ' True lets mData skip the download once one has completed.
        ComboBox1.SelectedIndex = 0
        mData.UpdateFromCloud(True)
    End Sub

    Private Sub ThemVungMoi()
        Using frm As New frmThemVungMoi
        If frm.ShowDialog(Me) = DialogResult.OK Then
            _RefreshCombo()
            ' Reopens the list so the newly added region is in view.
            ComboBox1.DroppedDown = True
        End If
        End Using
    End Sub

#Region "TinhTP"
    Public Property TinhTP As String
        Get
            Return TinhTPUni
        End Get
        Set(ByVal value As String)
            ' TinhTPUni is a shared module field, so every Selector reads the same province, but
            ' only this instance refreshes.
            TinhTPUni = value
            _RefreshCombo()
        End Set
    End Property
#End Region
End Class
