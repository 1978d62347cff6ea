' Where the sheet writers of the Excel exports (settlement ExportExcel_QT and WeltaFen) put the rows they wrote,
' for the sheets written later to link to by formula. Root namespace: both exports read them. Each writer clears
' and fills its own maps (Write_TienLuong, Write_THM, Write_THVL).

''' <summary>Rows of the quantities sheet ("Tiên lượng").</summary>
Friend Module mExport_TienLuong
    ''' <summary>Work key -> sheet row.</summary>
    Friend TienLuong_CVMap As New Hashtable
    ''' <summary>Row of the item's quantities -> sheet row.</summary>
    Friend TienLuong_RowIndexConversion As New Hashtable
    ''' <summary>Sheet row -> row of the item's quantities.</summary>
    Friend TienLuong_RowIndexConversionInv As New Hashtable
    ''' <summary>Item index -> last sheet row of the item.</summary>
    Friend TienLuong_THMMap As New Hashtable
End Module

''' <summary>Rows of the machine summary sheet ("THM").</summary>
Friend Module mExport_THM
    ''' <summary>"item>work code>quantities row" -> sheet row of the machine.</summary>
    Friend THM_CVMap As New Hashtable
    ''' <summary>"THM" &amp; item index -> first sheet row of the item.</summary>
    Friend THM_Map As New Hashtable
    ''' <summary>Group name ("NhomT", "NhomQ") -> sheet row of the group total.</summary>
    Friend THM_RowsMap As New Hashtable
End Module

''' <summary>Rows of the material summary sheet ("THVL").</summary>
Friend Module mExport_THVL
    ''' <summary>"THVL"/"THVLChinh"/"THVLPhu" &amp; item index -> sheet row.</summary>
    Friend THVL_Map As New Hashtable
End Module

''' <summary>Row links between the sheets of an export, by "item index sp_iDataRow row".</summary>
Friend Module mRowIndexs
    Friend PTVT_TienLuong As New MiraLio.EtaData.StringHash("")
    Friend TL_xlsTL As New MiraLio.EtaData.StringHash("")
End Module
