' Part of a user control that keeps its rows in a DataTable. It builds row arrays in a fixed
' column order, ensures the table has a primary key on RowIndex so rows can be looked up by that
' value, and sets the option buttons to match the price calculation mode in AppMain.MyGD. Public
' FillData hands the work to _FillData.
Imports MiraLio
Imports BrameNix
Imports BrameNix.mConsts
Imports MiraLio.mConsts
Imports MiraLio.mEnums
Imports DalleRa.Exceptions
Imports DalleRa.ExcelIO
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports GalvoZa
Imports EtaExtensions
Imports BrameNix.sHamDungChung
Imports BrameNix.mTraHangVT
Imports BrameNix.sVatLieuNoiBo
Partial Public Class GridGiaVLQT
    Inherits System.Windows.Forms.UserControl

#Region "Mở rộng kiểu dữ liệu của cột"
    ''' <summary>
    ''' Builds a 30-slot row array, and position alone ties each argument to its slot: RowIndex
    ''' lands at index 25 and Height at 26, while the last three slots hold an empty string unless
    ''' given.
    ''' </summary>
    Private Function NewRowArr(ByVal iState As String, ByVal iSTT As String, ByVal iMSVT As String, ByVal iMSDM As String,
                               ByVal iTenVT As String, ByVal iDVTinh As String, ByVal iGiaGoc As String, ByVal iHSGiaGoc As String,
                               ByVal iGiaGocxHS As String, ByVal iGiaTB As String, ByVal iHSGiaTB As String, ByVal iGiaTBxHS As String,
                               ByVal iCuocOto As String, ByVal iCuocDuongSong As String, ByVal iCuocThoSo As String,
                               ByVal iCuocSucNguoi As String, ByVal iCuocVCNoiBo As String, ByVal iCuocTemp1 As String,
                               ByVal iCuocTemp2 As String, ByVal iCuocKhac As String, ByVal iTongCuocVC As String,
                               ByVal iGiaHT As String, ByVal iLoaiHP As String, ByVal iLVL As String, ByVal iNhom As String,
                               ByVal iRowIndex As Integer, ByVal iHeight As Integer, Optional ByVal iLastTime As String = "",
                               Optional ByVal iMoreInfo As String = "", Optional ByVal iTLRowIndexes As String = "") As Object()
        Return New Object() {
            iState,
            iSTT,
            iMSVT,
            iMSDM,
            iTenVT,
            iDVTinh,
            iGiaGoc,
            iHSGiaGoc,
            iGiaGocxHS,
            iGiaTB,
            iHSGiaTB,
            iGiaTBxHS,
            iCuocOto,
            iCuocDuongSong,
            iCuocThoSo,
            iCuocSucNguoi,
            iCuocVCNoiBo,
            iCuocTemp1,
            iCuocTemp2,
            iCuocKhac,
            iTongCuocVC,
            iGiaHT,
            iLoaiHP,
            iLVL,
            iNhom,
            iRowIndex,
            iHeight,
            iLastTime,
            iMoreInfo,
            iTLRowIndexes
            }
    End Function
#End Region

#Region "Properties"

    Private _Data As DataTable
    Public Property Data() As DataTable
        Get
            Return _Data
        End Get
        Set(value As DataTable)
            ' Assigning Nothing stores it and skips the key step. A table that already has a
            ' primary key keeps it; only a keyless table gets the RowIndex column as its key.
            _Data = value
            If Not _Data Is Nothing Then
                ' Treats both a Nothing key and an empty key array as having no primary key.
                Dim HasPrimaryKey As Boolean = If(_Data.PrimaryKey Is Nothing, False, _Data.PrimaryKey.Length > 0)
                If HasPrimaryKey = False Then
                    _Data.PrimaryKey = New DataColumn() {_Data.Columns("RowIndex")}
                End If
            End If
        End Set
    End Property

    Private Property DataRow(ByVal RowIndex As Integer) As DataRow
        Get
            ' Rows.Find searches on the table's primary key, so it matches on the RowIndex value
            ' rather than the row's position, and it returns Nothing when no row has that value.
            Return _Data.Rows.Find(RowIndex)
        End Get
        Set(ByVal value As DataRow)
            _Data.Rows.Find(RowIndex) 'tim row dua vao gia tri RowIndex
        End Set
    End Property

    Private ReadOnly Property RowCount As Integer
        Get
            ' A table that has not been set counts as empty instead of raising an error.
            If _Data Is Nothing Then Return 0
            Return _Data.Rows.Count
        End Get
    End Property

    Private ReadOnly Property LastRowIndex As Integer
        Get
            ' Worked from the row count, not from RowIndex values: 5 rows give 4, and a missing or
            ' empty table gives -1.
            If _Data Is Nothing Then Return -1
            If _Data.Rows.Count = 0 Then Return -1
            Return _Data.Rows.Count - 1
        End Get
    End Property

#End Region

#Region "Kiểm tra lại trạng thái của các Option Button khi có sự thay đổi trong qliDA"
    Private Sub CheckPPTinhGiaVLANDopts()
        ' Checks the option button for the current mode. A mode outside these four cases leaves
        ' every button as it is.
        Select Case AppMain.MyGD.VL_CachTinhGiaVL
            Case BrameNix.mEnums.CachTinhGiaVLEnum.NhapTay
                If opt_NhapTay.Checked = False Then opt_NhapTay.Checked = True
            Case BrameNix.mEnums.CachTinhGiaVLEnum.CongCuocVC
                If opt_CuocVC.Checked = False Then opt_CuocVC.Checked = True
            Case BrameNix.mEnums.CachTinhGiaVLEnum.NhanHeSo
                If opt_NhanHeSo.Checked = False Then opt_NhanHeSo.Checked = True
            Case BrameNix.mEnums.CachTinhGiaVLEnum.NhanHeSoVaCongCuocVC
                If opt_NhanHeSoVaCongCuocVC.Checked = False Then opt_NhanHeSoVaCongCuocVC.Checked = True
        End Select
    End Sub
#End Region

    ''' <summary>
    ''' Returns whatever _FillData returns.
    ''' </summary>
    Public Function FillData() As Boolean
        Return _FillData()
    End Function

End Class
