Namespace Zendaria.ExportData
    ''' <summary>The program's "save works to Excel" command: the settlement workbook export.</summary>
    Friend Module Export2ExcelFuncs
        Friend Sub Export2Excel()
            ExportExcel_QT.mExport_QuyetToan.Export2Excel()
        End Sub
    End Module
End Namespace
