''' <summary>
''' Written for the build from its callers (GridTLQT/GridTL sheets, frmTraCV): the work-code search
''' box. Filter lists the work the loaded unit-price books hold under the typed code
''' (DGCollection.DGCollect.getDonGias(MSCV), as GridTLQT.ShowfrmTraCV looks it up); Enter, a
''' double click or the check boxes pick it and CVSelected hands it to the sheet.
''' </summary>
Public Class uTraCV
    Inherits System.Windows.Forms.UserControl

    Public Event CVSelected(ByVal Arr As List(Of ElriNia.CongViec))
    Public Event Suggest_LinkClicked(ByVal SuggestTenFileDG As String)

    Friend WithEvents lv As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .CheckBoxes = True, .HideSelection = False, .MultiSelect = False}
    Friend WithEvents lk_Suggest As New LinkLabel With {.Dock = DockStyle.Bottom, .Visible = False, .Height = 18}

    ''' <summary>Row indexes of the list whose box is ticked.</summary>
    Public ReadOnly CheckedRowIndex As New List(Of Integer)
    Public Property InSheetTienLuong As Boolean
    Public Property pnRightWidth As Integer
    Public Property PrevMSCVs As String = ""

    Private _Works As New List(Of ElriNia.CongViec)
    Private WithEvents _txt_Focus As TextBox

    Public Sub New()
        lv.Columns.Add("Mã hiệu", 100)
        lv.Columns.Add("Tên công việc", 380)
        lv.Columns.Add("Đơn vị", 60)
        lv.Columns.Add("Đơn giá", 150)
        Me.Controls.Add(lv)
        Me.Controls.Add(lk_Suggest)
    End Sub

    ''' <summary>The editor box whose keys (Up, Down, Space, Enter) drive the list while it shows.</summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Property txt_Focus As TextBox
        Get
            Return _txt_Focus
        End Get
        Set(value As TextBox)
            _txt_Focus = value
        End Set
    End Property

    ''' <summary>Lists the works of every loaded unit-price book that hold the typed code.</summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public WriteOnly Property Filter As String
        Set(value As String)
            Dim MSCV As String = Converts.ToStr(value, "").Trim.ToUpper
            Dim Works As New List(Of ElriNia.CongViec)
            If MSCV <> "" Then
                Dim cv As ElriNia.CongViec = DGCollection.DGCollect.getDonGias(MSCV)
                If cv IsNot Nothing Then Works.Add(cv)
            End If
            ShowWorks(Works)
            lk_Suggest.Visible = (lv.Items.Count = 0 AndAlso MSCV <> "")
            lk_Suggest.Text = "Không tìm thấy mã hiệu " & MSCV & " trong các bộ đơn giá đang dùng."
        End Set
    End Property

    ''' <summary>Lists the given works, the first one selected (Filter: a book's work; GridTLQT.mnu_SelectCVDuToan: the estimate's).</summary>
    Friend Sub ShowWorks(ByVal Works As List(Of ElriNia.CongViec))
        _Works.Clear()
        CheckedRowIndex.Clear()
        lv.BeginUpdate()
        lv.Items.Clear()
        For Each cv As ElriNia.CongViec In Works
            _Works.Add(cv)
            lv.Items.Add(New ListViewItem(New String() {cv.MSCV, cv.TenCV, cv.DVTinh, cv.TenDG}))
        Next
        If lv.Items.Count > 0 Then lv.Items(0).Selected = True
        lv.EndUpdate()
        lk_Suggest.Visible = False
    End Sub

    Private Sub Choose()
        Dim arr As New List(Of ElriNia.CongViec)
        For Each i As Integer In CheckedRowIndex
            If i >= 0 AndAlso i < _Works.Count Then arr.Add(_Works(i))
        Next
        If arr.Count = 0 AndAlso lv.SelectedIndices.Count > 0 Then arr.Add(_Works(lv.SelectedIndices(0)))
        If arr.Count = 0 Then Exit Sub
        Me.Visible = False
        RaiseEvent CVSelected(arr)
    End Sub

    Private Sub lv_ItemChecked(sender As Object, e As ItemCheckedEventArgs) Handles lv.ItemChecked
        If e.Item.Checked Then
            If Not CheckedRowIndex.Contains(e.Item.Index) Then CheckedRowIndex.Add(e.Item.Index)
        Else
            CheckedRowIndex.Remove(e.Item.Index)
        End If
    End Sub

    Private Sub lv_DoubleClick(sender As Object, e As EventArgs) Handles lv.DoubleClick
        Choose()
    End Sub

    Private Sub lv_KeyDown(sender As Object, e As KeyEventArgs) Handles lv.KeyDown
        If e.KeyCode = Keys.Enter Then e.SuppressKeyPress = True : Choose()
    End Sub

    Private Sub _txt_Focus_KeyDown(sender As Object, e As KeyEventArgs) Handles _txt_Focus.KeyDown
        If Not Me.Visible OrElse lv.Items.Count = 0 Then Exit Sub
        Dim i As Integer = If(lv.SelectedIndices.Count > 0, lv.SelectedIndices(0), 0)
        Select Case e.KeyCode
            Case Keys.Down
                i = Math.Min(i + 1, lv.Items.Count - 1)
            Case Keys.Up
                i = Math.Max(i - 1, 0)
            Case Keys.Space
                If e.Control Then lv.Items(i).Checked = Not lv.Items(i).Checked
            Case Keys.Enter
                e.SuppressKeyPress = True : e.Handled = True
                Choose()
                Exit Sub
            Case Else
                Exit Sub
        End Select
        e.Handled = True
        lv.Items(i).Selected = True
        lv.EnsureVisible(i)
    End Sub

    Private Sub lk_Suggest_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lk_Suggest.LinkClicked
        RaiseEvent Suggest_LinkClicked("")
    End Sub
End Class
