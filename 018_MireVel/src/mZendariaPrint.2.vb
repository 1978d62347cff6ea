' Holds the shared print state: module-wide settings, the paper size and preview flags. InitPrint
' is a one-time warm-up. It opens and immediately closes a minimized preview of the worksheet.
' ShowPreview runs that warm-up first. It then builds a fresh preview for the sheet, copies its
' page count into PrintSettings and shows the preview modally. It reports any exception as False.
Imports System.Drawing.Printing
Imports SpreadsheetGear
Imports MireVel.Color
Imports System.Windows.Forms

Public Module mZendariaPrint
    Public PrintSettings As New cPrintSettings
    ''' <summary>
    ''' PaperSize uses hundredths of an inch, so 827 x 1169 means 8.27 x 11.69 inches.
    ''' </summary>
    Friend PrintPaperSize As New Printing.PaperSize("A4", 827, 1169)
    Public IsPrintPreview As Boolean = True
    Public ShowMarginGrids As Boolean = True
    Friend Const ColumnWidthEpsilon As Double = 7.9
    Friend Const RowHeightEpsilon As Double = 1.33

    Friend GetPageSizeOK As Boolean = False

    ''' <summary>
    ''' A new PrinterSettings starts out on the system default printer, so each read reflects the
    ''' current default.
    ''' </summary>
    Friend ReadOnly Property DefaultPrinterName() As String
        Get
            Dim Printerdoc As New System.Drawing.Printing.PrinterSettings
            DefaultPrinterName = Printerdoc.PrinterName
        End Get
    End Property

    Friend InNhomKieuCu As Boolean = False

    Dim InitPrintOK As Boolean = False

    ''' <summary>
    ''' InitPrintOK is set only after the warm-up succeeds. Outside debug builds a failure is
    ''' swallowed and retried on the next call. In debug builds the failure reaches the caller.
    ''' </summary>
    Friend Sub InitPrint(ByVal WS As IWorksheet)
        If Not InitPrintOK Then
#If Not debug Then
            Try
#End If
            Dim NullPreView As New frmPrintPreview
            ' Nothing in this module resets Landscape, so later previews keep it.
            PrintSettings.Landscape = True
            NullPreView.prPage = New prSGWorkSheet(WS)
            NullPreView.WindowState = FormWindowState.Minimized
            NullPreView.Show()
            NullPreView.Close()
            InitPrintOK = True
#If Not debug Then
                Catch ex As Exception
                End Try
#End If
        End If
    End Sub

    Public Function ShowPreview(ByVal WS As IWorksheet, Optional ByVal IsThamTraMode As Boolean = False) As Boolean
        Return _ShowPreview(WS, IsThamTraMode)
    End Function

    Private Function _ShowPreview(ByVal WS As IWorksheet, Optional ByVal IsThamTraMode As Boolean = False) As Boolean
        Try
            InitPrint(WS)
            Dim NewPreView As New frmPrintPreview
            NewPreView.prPage = New prSGWorkSheet(WS)
            PrintSettings.PageCount = NewPreView.prPage.PageCount
            Dim prPageName() As String
            prPageName = Split(NewPreView.prPage.GetType.ToString, ".", , vbBinaryCompare)
            Dim ScaleFactor As Single = 1
            NewPreView.prPage.ScaleFactor = ScaleFactor
            NewPreView.prPage.IsThamTraMode = IsThamTraMode
            NewPreView.ShowDialog()
            ' A form shown with ShowDialog is not disposed when closed, so it is released here.
            NewPreView.Dispose()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Friend Function ShowPrintDialog() As Boolean
        Try
            Dim NewPrintDialog As New frmPrintDialog
            NewPrintDialog.ShowDialog()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Friend Function ListPrinters() As String()
        Try
            ' With no printers this returns Nothing, not an empty array.
            If System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count = 0 Then Return Nothing
            Dim CountPrinter As Integer = System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count
            ' A VB array bound is the upper index, so Count - 1 gives exactly Count slots for
            ' CopyTo.
            Dim PrinerList(CountPrinter - 1) As String
            System.Drawing.Printing.PrinterSettings.InstalledPrinters.CopyTo(PrinerList, 0)
            Return PrinerList
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Module
