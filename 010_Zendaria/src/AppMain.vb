''' <summary>
''' The program-wide values that the files of this part reach as AppMain.X (or by bare name): the
''' separators of BrameNix.ConstDefinition, the fonts and string formats of MiraLio, the column
''' indexes of the quantities grid, the loaded price books (DonGia) and master table (TDVT).
''' </summary>
Friend Module AppMain
    ' Column indexes of the quantities grid (GridTL's _Data).
    Friend Const iState = 0
    Friend Const iSTT = 1
    Friend Const iMSCV = 2
    Friend Const iTenCV = 3
    Friend Const iDVTinh = 4
    Friend Const iDGVL = 13
    Friend Const iDGVLp = 14
    Friend Const iDGNC = 15
    Friend Const iDGM = 16

    Friend ReadOnly Property sp_iDataRow As String
        Get
            Return ConstDefinition.sp_iDataRow
        End Get
    End Property
    Friend ReadOnly Property sp_oDataRow As String
        Get
            Return ConstDefinition.sp_oDataRow
        End Get
    End Property
    Friend ReadOnly Property sp_iCell As String
        Get
            Return ConstDefinition.sp_iCell
        End Get
    End Property

    Friend ReadOnly Property sp_iDuAn As String
        Get
            Return ConstDefinition.sp_iDuAn
        End Get
    End Property
    Friend ReadOnly Property sp_iCongTrinh As String
        Get
            Return ConstDefinition.sp_iCongTrinh
        End Get
    End Property
    Friend ReadOnly Property sp_oHangMuc As String
        Get
            Return ConstDefinition.sp_oHangMuc
        End Get
    End Property
    Friend ReadOnly Property sp_iHMInfos As String
        Get
            Return ConstDefinition.sp_iHMInfos
        End Get
    End Property
    Friend ReadOnly Property sp_oHMInfos As String
        Get
            Return ConstDefinition.sp_oHMInfos
        End Get
    End Property

    ''' <summary>The key that the program's own compressed files go under (as MiraLio's mSystem writes it).</summary>
    Friend BasePassword As String = "COMPRESSION_KEY_PLACEHOLDER"
    ''' <summary>Keys of other programs' project files: none is known here.</summary>
    Friend DAPs() As String = {}

    Friend DonGia As New Global.Zendaria.Zendaria.EtaData.cDonGiaCollection
    Friend TDVT As New Global.Zendaria.Zendaria.EtaData.cTDVT

    Friend ReadOnly Property MyCultureInfo As Globalization.CultureInfo
        Get
            Return ZentaLio.GetCultureInfos
        End Get
    End Property
    Friend ReadOnly Property FontTimesBase As Font
        Get
            Return mFonts.BaseFonts_Base
        End Get
    End Property
    Friend ReadOnly Property FontTimesBaseBold As Font
        Get
            Return mFonts.BaseFonts_BaseBold
        End Get
    End Property
    Friend ReadOnly Property TieuDeBangFont As Font
        Get
            Return mFonts.TieuDeBangFont
        End Get
    End Property
    Friend ReadOnly Property TenCongTrinhFont As Font
        Get
            Return mFonts.TenCongTrinhFont
        End Get
    End Property
    Friend ReadOnly Property StrFormatTopLeft As StringFormat
        Get
            Return mStringFormats.StrFormatTopLeft
        End Get
    End Property
    Friend ReadOnly Property StrFormatMiddleCenter As StringFormat
        Get
            Return mStringFormats.StrFormatMiddleCenter
        End Get
    End Property
End Module
