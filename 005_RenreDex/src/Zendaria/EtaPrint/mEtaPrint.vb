' Holds the shared print state and the entry points that open the preview and print dialogs.
' PrintSettings is taken from mZendariaPrint.PrintSettings when the module is first used, and the
' preview code sets its Landscape and PageCount before showing anything. ShowPreview first runs
' InitPrint once, then builds a fresh preview over the grid data and shows it modally. Each entry
' point reports exceptions through mEEr and returns a failure value instead of throwing.
Imports BrameNix
Imports System.Drawing.Printing
Namespace Zendaria.EtaPrint
Friend Module mEtaPrint

    Friend GetPageSizeOK As Boolean = False
    Friend PrintSettings As cPrintSettings = mZendariaPrint.PrintSettings
    ''' <summary>
    ''' Paper size in hundredths of an inch, as PaperSize uses; cPrintSettings swaps its Width and
    ''' Height for landscape pages.
    ''' </summary>
    Friend PrintPaperSize As New PaperSize("A4", 827, 1169)
    Friend InNhomKieuCu As Boolean = False


    Friend ReadOnly Property DefaultPrinterName() As String
        Get
            Dim pts As New Printing.PrinterSettings
            DefaultPrinterName = pts.PrinterName
        End Get
    End Property

    Private InitPrintOK As Boolean = False
    Private Sub InitPrint()
        ' InitPrintOK is set only after the preview opened and closed without error, so a failed
        ' warm-up is tried again on the next ShowPreview.
        If InitPrintOK Then Exit Sub
        Try
            Dim Ppv As New frmPrintPreview
            PrintSettings.Landscape = True
            Ppv.prPage = New prTienLuong(Form1.UMainContents1.UHMEditor1.UTienLuong1.GridTL1.TLData.Data)
            Ppv.WindowState = FormWindowState.Minimized
            Ppv.Show()
            Ppv.Close()
            InitPrintOK = True
        Catch ex As Exception
            mEEr.Report(ex, "mEtaPrint.InitPrint", "")
        End Try
    End Sub
    Friend Function ShowPreview() As Boolean
        Try
            InitPrint()
            Dim ppv As New frmPrintPreview
            PrintSettings.Landscape = True
            ppv.prPage = New prTienLuong(Form1.UMainContents1.UHMEditor1.UTienLuong1.GridTL1.TLData.Data)
            If Not ppv.prPage Is Nothing Then
                ' PageCount is copied before ShowDialog so the dialog sees the count of this page
                ' object rather than a previous one.
                PrintSettings.PageCount = ppv.prPage.PageCount
            End If
            ppv.ShowDialog()
            ppv.Dispose()
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "mEtaPrint.Preview", "")
            Return False
        End Try
    End Function
    Friend Function ShowPrintDialog() As Boolean
        Try
            Dim pv As New frmPrintDialog
            pv.ShowDialog()
            Return True
        Catch ex As Exception
            mEEr.Report(ex, "mEtaPrint.ShowPrintDialog", "")
            Return False
        End Try
    End Function


    Friend Function ListPrinters() As String()
        Try
            Dim PI() As String, n As Integer
            ' Returns Nothing, not an empty array, when no printer is installed, so callers must
            ' check for Nothing.
            If Printing.PrinterSettings.InstalledPrinters.Count = 0 Then Return Nothing
            n = Printing.PrinterSettings.InstalledPrinters.Count - 1
            ' Count - 1 is the upper bound, giving Count slots: with 3 printers PI runs from 0 to
            ' 2.
            ReDim PI(n)
            Printing.PrinterSettings.InstalledPrinters.CopyTo(PI, 0)
            Return PI
        Catch ex As Exception
            mEEr.Report(ex, "ListPrinters", "")
            Return Nothing
        End Try
    End Function
End Module
End Namespace
