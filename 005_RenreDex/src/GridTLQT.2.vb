Imports DataTable = System.Data.DataTable
Imports DataRow = System.Data.DataRow
Imports SpreadsheetGear
Imports SpreadsheetGear.Windows.Forms
Imports NortaDor.MyFunctions
Imports SpreadsheetGear.Advanced.Cells


Partial Public Class GridTLQT
    Inherits System.Windows.Forms.UserControl




End Class
