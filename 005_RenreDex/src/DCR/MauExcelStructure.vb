Imports BrameNix
Namespace DCR
Friend Structure MauExcelStructure
    Public TenMau As String

    ''Tên cột sẽ nhập 
    Public OTenCT As String ' Tên cột nhập tên công tác
    Public OTenHM As String 'Tên cột hiển thị tên hợp mục
    Public DongBD As Integer 'Dòng bắt đầu nhập công tác


    'Tên cột tr thư viện VL 
    Public MSCV As String  'Tên cột mã VL
    Public TenCV As String  'Tên cột Tên VL
    Public DVTinh As String  'Tên cột nhập đơn vị tính
    Public DGVL As String  'Tên cột nhập đơn giá vật liệu chưa có phụ phí
    Public DGVLp As String  'Tên cột nhập đơn giá vật liệu đã có phụ phí
    Public DGNC As String  'Tên cột nhập đơn giá nhân công
    Public DGM As String  'Tên cột nhập đơn giá máy
    Public SCK As String  'Tên cột số công khuôn VL
    Public Dai As String 'Tên cột chiều dài khối lượng
    Public Rong As String  'Tên cột chiều rộng khối lượng
    Public Cao As String  'Tên cột chiều cao khối lượng
    Public HSP As String
    Public KLP As String
    Public KL As String
    Public HSVL As String
    Public HSNC As String
    Public HSM As String

    Public iMSCV As Integer
    Public iTenCV As Integer
    Public iDVTinh As Integer
    Public iDGVL As Integer
    Public iDGVLp As Integer
    Public iDGNC As Integer
    Public iDGM As Integer
    Public iSCK As Integer
    Public iDai As Integer
    Public iRong As Integer
    Public iCao As Integer
    Public iHSP As Integer
    Public iKLP As Integer
    Public iKL As Integer
    Public SheetName As String
    Public CoNhapDRC As Boolean
    Public FontType As Integer

    Public Sub New(ByVal xTenMau As String,
                   ByVal xOTenCT As String, ByVal xOTenHM As String, ByVal xDongBD As Integer,
                   ByVal xMSCV As String, ByVal xTenCV As String, ByVal xDVTinh As String, ByVal xDGVL As String, ByVal xDGVLp As String, ByVal xDGNC As String, ByVal xDGM As String, ByVal xSCK As String,
                   ByVal xDai As String, ByVal xRong As String, ByVal xCao As String,
                   ByVal xHSPhu As String, ByVal xKLPhu As String, ByVal xKL As String, ByVal xHSVL As String, ByVal xHSNC As String, ByVal xHSM As String,
                   ByVal xSheetName As String, ByVal xCoNhapDRC As Boolean, ByVal xFontIndex As Integer)

        Me.TenMau = xTenMau
        Me.OTenCT = xOTenCT
        Me.OTenHM = xOTenHM
        Me.DongBD = xDongBD
        Me.MSCV = xMSCV
        Me.TenCV = xTenCV
        Me.DVTinh = xDVTinh
        Me.DGVL = xDGVL
        Me.DGVLp = xDGVLp
        Me.DGNC = xDGNC
        Me.DGM = xDGM
        Me.SCK = xSCK
        Me.Dai = xDai
        Me.Rong = xRong
        Me.Cao = xCao
        Me.HSP = xHSPhu
        Me.KLP = xKLPhu
        Me.KL = xKL
        Me.HSVL = xHSVL
        Me.HSNC = xHSNC
        Me.HSM = xHSM
        Me.SheetName = xSheetName
        Me.CoNhapDRC = xCoNhapDRC
        Me.FontType = xFontIndex
        Me.ColName2ColNum()
    End Sub

    Sub ColName2ColNum()
        Me.iMSCV = IIf(Me.MSCV = "0", -1, ABCHexU(Me.MSCV))
        Me.iTenCV = IIf(Me.TenCV = "0", -1, ABCHexU(Me.TenCV))
        Me.iDVTinh = IIf(Me.DVTinh = "0", -1, ABCHexU(Me.DVTinh))
        Me.iDGVL = IIf(Me.DGVL = "0", -1, ABCHexU(Me.DGVL))
        Me.iDGVLp = IIf(Me.DGVLp = "0", -1, ABCHexU(Me.DGVLp))
        Me.iDGNC = IIf(Me.DGNC = "0", -1, ABCHexU(Me.DGNC))
        Me.iDGM = IIf(Me.DGM = "0", -1, ABCHexU(Me.DGM))
        Me.iSCK = IIf(Me.SCK = "0", -1, ABCHexU(Me.SCK))
        Me.iDai = IIf(Me.Dai = "0", -1, ABCHexU(Me.Dai))
        Me.iRong = IIf(Me.Rong = "0", -1, ABCHexU(Me.Rong))
        Me.iCao = IIf(Me.Cao = "0", -1, ABCHexU(Me.Cao))
        Me.iHSP = IIf(Me.HSP = "0", -1, ABCHexU(Me.HSP))
        Me.iKLP = IIf(Me.KLP = "0", -1, ABCHexU(Me.KLP))
        Me.iKL = IIf(Me.KL = "0", -1, ABCHexU(Me.KL))
    End Sub
End Structure
End Namespace
