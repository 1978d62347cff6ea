''' <summary>
''' Holds the shared column slot positions, separator strings and the number culture used across the
''' program. Init_MyCultureInfo rebuilds that culture once with fixed decimal, group, sign and list
''' separators, so code that formats or parses through MyCultureInfo should call it first. A failure
''' is reported through EEr.mEEr.Report and leaves the flag unset, so the next call tries again.
''' </summary>
Module AppMain
    ''' <summary>
    ''' Zero-based slot positions running without gaps from 0 to 33, so an array indexed by them
    ''' needs 34 elements.
    ''' </summary>
    Friend Const iState = 0
    Friend Const iSTT = 1
    Friend Const iMSCV = 2
    Friend Const iTenCV = 3
    Friend Const iDVTinh = 4
    Friend Const iTenCK = 5
    Friend Const iSoCK = 6
    Friend Const iDai = 7
    Friend Const iRong = 8
    Friend Const iCao = 9
    Friend Const iHSPhu = 10
    Friend Const iKLPhu = 11
    Friend Const iKL = 12
    Friend Const iDGVL = 13
    Friend Const iDGVLp = 14
    Friend Const iDGNC = 15
    Friend Const iDGM = 16
    Friend Const iGTVL = 17
    Friend Const iGTVLp = 18
    Friend Const iGTNC = 19
    Friend Const iGTM = 20
    Friend Const iHSVL = 21
    Friend Const iHSNC = 22
    Friend Const iHSM = 23

    Friend Const iRowIndex = 24
    Friend Const iHeight = 25
    Friend Const iTenTinh = 26

    Friend Const iTenDG = 27
    Friend Const iDG_Goc = 28
    Friend Const iDG_TB = 29
    Friend Const iDG_HT = 30
    Friend Const iVTs = 31

    Friend Const iMoreInfo = 32

    Friend Const iDGChietTinh = 33

    Friend sp_iDataRow As String = Chr(150) & Chr(&H9F)
    Friend sp_oDataRow As String = Chr(150) & Chr(&HA0)
    Friend sp_iCell As String = Chr(150) & Chr(185)

    Friend MyCultureInfo As New System.Globalization.CultureInfo("en-US")
    Private Init_MyCultureInfo_OK As Boolean = False
    Friend Sub Init_MyCultureInfo()
        ' The flag turns later calls into no-ops, so the separators below are set at most once per
        ' successful run.
        If Not Init_MyCultureInfo_OK Then
            Try
                MyCultureInfo = New System.Globalization.CultureInfo("en-US")
                MyCultureInfo.NumberFormat.NumberDecimalSeparator = "."
                MyCultureInfo.NumberFormat.NumberGroupSeparator = ","
                MyCultureInfo.NumberFormat.NegativeSign = "-"
                MyCultureInfo.TextInfo.ListSeparator = ";"
                Init_MyCultureInfo_OK = True
            Catch ex As Exception
                Call EEr.mEEr.Report(ex, "Init_MyCultureInfo")
            End Try
        End If
    End Sub
End Module
