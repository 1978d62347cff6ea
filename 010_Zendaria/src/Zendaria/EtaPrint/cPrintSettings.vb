Imports System.Drawing.Printing
Namespace Zendaria.EtaPrint
''' <summary>
''' Page, margin and printer options. Margins are kept in cm and converted to page units by
''' multiplying by OnePointInCm; for example cmLeftMargin 2 gives 2 × 39.360268 ≈ 78.7.
''' </summary>
Friend Class cPrintSettings
    Friend OnePointInCm As Single = 39.360268
    Friend cmLeftMargin As Single = 2
    Friend cmTopMargin As Single = 0.5
    Friend cmRightMargin As Single = 1
    Friend cmBottomMargin As Single = 1
    Friend cmHeaderTopMargin As Single = 0
    Friend cmFooterBottomMargin As Single = 0

    Private _Landscape As Boolean = False

    Friend HeaderStr As String = ";;[Date]"
    Friend FooterStr As String = "Dự toán Eta 2012;Trang [Page];"

    Friend HeaderStrList As String = ""
    Friend FooterStrList As String = ""

    Friend PageCount As Integer = 1

    Friend frmPageSetup_SelectedTabIndex As Integer = 0
    Friend MarginButtonRecs As New Hashtable

    Friend StartPageNum As Integer = 1
    Friend IsDongGayDoc As Boolean = False

    Friend PrinterName As String = ""
    Private _PrintableArea As New RectangleF
    Friend PrintRange As PrintRange = PrintRange.CurrentPage
    Friend HardMarginX As Single = 0
    Friend HardMarginY As Single = 0
    Friend FromPage As Integer = 0
    Friend ToPage As Integer = 0
    Friend Collate As Boolean = False
    Friend AcceptColor As Boolean = False
    Friend Copies As Integer = 1

#Region "Margin"
    ''' <summary>
    ''' Hard margins are added only in preview. In landscape X and Y swap because the page is turned
    ''' 90 degrees.
    ''' </summary>
    Friend ReadOnly Property LeftMargin() As Single
        Get
            LeftMargin = cmLeftMargin * OnePointInCm _
            + IIf(IsPrintPreview, IIf(Landscape, HardMarginY, HardMarginX), 0)
        End Get
    End Property
    Friend ReadOnly Property TopMargin() As Single
        Get
            TopMargin = cmTopMargin * OnePointInCm _
            + IIf(IsPrintPreview, IIf(Landscape, HardMarginX, HardMarginY), 0)
        End Get
    End Property
    ''' <summary>
    ''' M is an Integer, so the converted margin is rounded: 1 cm gives 39. The unprintable strip
    ''' beyond PrintableArea is then added; page width 827 and PrintableArea.Right 811 give 39 + 16
    ''' = 55. Until PrintableArea is set it is empty, its edges are 0 and the whole page width is
    ''' added, so it has to be filled from the printer first. In landscape PrintableArea is read in
    ''' portrait axes, hence Bottom.
    ''' </summary>
    Friend ReadOnly Property RightMargin() As Single
        Get
            '= CmRightMargin tinh theo mm,
            'chuyen sang pointt can nhan them voi OnePointInCm
            'HardMargin co don vi Point nen khong nhan them voi OnePointInCm
            Dim M As Integer
            M = cmRightMargin * OnePointInCm
            If Landscape Then 'Xoay ngang
                'HardMargin la gia tri duoc tra ve khi goi ham 
                'PrintDocument.DefaultPageSettings.PrintableArea
                'tren may tinh dang dung
                'Hai thong so nay dung de xet truong hop
                'Gia tri CmRightMargin nho hon vung in cua may tinh
                'Khi do can tinh CmRightMargin theo HardMargin

                'Khong xu ly (them vao depend of physical condition)
                'neu khong didn't print anything in this area.
                'When Landspace then RotationAngle = 90
                'Va khi do Left+Right Rotate 90 thanh Bottom+Top 

                If PageWidth - PrintableArea.Bottom > 0 Then M += PageWidth - PrintableArea.Bottom
                Return M
            Else
                If PageWidth - PrintableArea.Right > 0 Then M += PageWidth - PrintableArea.Right
                Return M
            End If
        End Get
    End Property
    ''' <summary>
    ''' Same rule as RightMargin on the vertical axis; landscape reads PrintableArea.Right.
    ''' </summary>
    Friend ReadOnly Property BottomMargin() As Single
        Get
            '= CmBottomMargin tinh theo mm,
            'chuyen sang pointt can nhan them voi OnePointInCm
            'HardMargin co don vi Point nen khong nhan them voi OnePointInCm
            Dim M As Integer
            M = cmBottomMargin * OnePointInCm
            If Landscape Then 'Xoay ngang
                'HardMargin la gia tri duoc tra ve khi goi ham 
                'PrintDocument.DefaultPageSettings.PrintableArea
                'tren may tinh dang dung
                'Hai thong so nay dung de xet truong hop
                'Gia tri CmBottomMargin nho hon vung in cua may tinh
                'Khi do can tinh CmBottomMargin theo HardMargin

                'Khong xu ly (them vao depend of physical condition)
                'neu khong didn't print anything in this area.
                'When Landspace then RotationAngle = 90
                'Va khi do Left+Right Rotate 90 thanh Bottom+Top 

                If PageHeight - PrintableArea.Right > 0 Then M += PageHeight - PrintableArea.Right
                Return M
            Else
                If PageHeight - PrintableArea.Bottom > 0 Then M += PageHeight - PrintableArea.Bottom
                Return M
            End If
        End Get
    End Property
    ''' <summary>
    ''' Unlike LeftMargin and TopMargin, the hard margin is added whether or not a preview is shown.
    ''' </summary>
    Friend ReadOnly Property HeaderTopMargin() As Single
        Get
            '= CmHeaderTopMargin tinh theo mm,
            'chuyen sang pointt can nhan them voi OnePointInCm
            'HardMargin co don vi Point nen phai nhan them voi OnePointInCm
            Dim M As Integer
            M = cmHeaderTopMargin * OnePointInCm
            If Landscape Then 'Xoay ngang
                'HardMargin la gia tri duoc tra ve khi goi ham 
                'PrintDocument.DefaultPageSettings.PrintableArea
                'tren may tinh dang dung
                'Hai thong so nay dung de xet truong hop
                'Gia tri CmHeaderTopMargin nho hon vung in cua may tinh
                'Khi do can tinh CmHeaderTopMargin theo HardMargin
                M += HardMarginX
                Return M
            Else
                M += HardMarginY
                Return M
            End If
        End Get
    End Property
    ''' <summary>
    ''' No hard margin is added here.
    ''' </summary>
    Friend ReadOnly Property FooterBottomMargin() As Single
        Get
            '= CmFooterBottomMargin tinh theo mm,
            'chuyen sang pointt can nhan them voi OnePointInCm
            FooterBottomMargin = cmFooterBottomMargin * OnePointInCm
        End Get
    End Property

    Friend ReadOnly Property VerticalMargin() As Single
        Get
            Return TopMargin + BottomMargin
        End Get
    End Property
    Friend ReadOnly Property HorizontalMargin() As Single
        Get
            Return LeftMargin + RightMargin
        End Get
    End Property
#End Region
    Public Property Landscape() As Boolean
        Get
            Return _Landscape
        End Get
        Set(ByVal value As Boolean)
            _Landscape = value
        End Set
    End Property
    ''' <summary>
    ''' PrintPaperSize is portrait and shared by the whole module; landscape swaps width and height.
    ''' </summary>
    Public ReadOnly Property PageWidth() As Integer
        Get
            If Landscape Then
                Return PrintPaperSize.Height
            Else
                Return PrintPaperSize.Width
            End If
        End Get
    End Property
    Public ReadOnly Property PageHeight() As Integer
        Get
            If Landscape Then
                Return PrintPaperSize.Width
            Else
                Return PrintPaperSize.Height
            End If
        End Get
    End Property
    Public ReadOnly Property PageSize() As Size
        Get
            If Landscape Then
                Return New Size(PrintPaperSize.Height, PrintPaperSize.Width)
            Else
                Return New Size(PrintPaperSize.Width, PrintPaperSize.Height)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Width and height shrink by both margins on each axis. With an unset PrintableArea the right
    ''' and bottom margins include a whole page, so both go negative.
    ''' </summary>
    Public ReadOnly Property PrintArea() As Rectangle
        Get
            Return New Rectangle(LeftMargin, TopMargin, _
            PageWidth - HorizontalMargin, _
            PageHeight - VerticalMargin)
        End Get
    End Property

    ''' <summary>
    ''' Builds one 4-unit strip per margin line, spanning v - 1 to v + 2. It reads and writes the
    ''' module-level PrintSettings, not this instance. The strips go into a local table that is
    ''' assigned only at the end, so a failure keeps the previous table.
    ''' </summary>
    Friend Sub InitInMarginButtonRecs()
        Try
            Dim MarginButtonRecs As New Hashtable
            Dim PrtSettings As cPrintSettings = PrintSettings
            Dim PrintableArea As RectangleF = PrtSettings.PrintableArea

            Dim PageWidth As Integer = PrtSettings.PageWidth
            Dim PageHeight As Integer = PrtSettings.PageHeight
            Dim v As Integer
            'Header
            'v = CmHeaderTopMargin in Point + HardMargin Left/Top
            'CmHeaderTopMargin in Point =  CmHeaderTopMargin x OnePointInCm
            v = PrtSettings.cmHeaderTopMargin * PrtSettings.OnePointInCm _
                + IIf(PrtSettings.Landscape, PrintableArea.Left, PrintableArea.Top)
            MarginButtonRecs.Add("Header", New Rectangle(0, v - 1, PageWidth, 4))
            'Footer
            'PageHeight - PrtSettings.CmBottomMargin 
            'Footer la bottommargin nen lay PageHeight tru di
            'v = -CmBottomMargin in Point + HardMargin Right/Bottom + 1/3Line
            'Co tru them 1/3 Line (20 point) de Footer doi voi Header 
            v = -PrtSettings.cmBottomMargin * PrtSettings.OnePointInCm + 20 _
                + IIf(PrtSettings.Landscape, PrintableArea.Right, PrintableArea.Bottom)
            ' The footer strip sits 20 units below the bottom-margin line.
            MarginButtonRecs.Add("Footer", New Rectangle(0, v - 1, PageWidth, 4))

            'LeftMargin
            'v = CmLeftMargin in Point + HardMargin Left/Top
            'CmLeftMargin in Point =  CmLeftMargin x OnePointInCm
            v = PrtSettings.cmLeftMargin * PrtSettings.OnePointInCm _
                + IIf(PrtSettings.Landscape, PrintableArea.Top, PrintableArea.Left)
            MarginButtonRecs.Add("LeftMargin", New Rectangle(v - 1, 0, 4, PageHeight))

            'RightMargin
            'v = -CmRightMargin in Point + HardMargin Right/Bottom
            'Can tru them PageWidth vi v la RightMargin
            'CmRightMargin in Point =  CmRightMargin x OnePointInCm
            v = -PrtSettings.cmRightMargin * PrtSettings.OnePointInCm _
                + IIf(PrtSettings.Landscape, PrintableArea.Bottom, PrintableArea.Right)
            ' Right and bottom lines are measured inward from the far edge of PrintableArea, not
            ' from the page edge.
            MarginButtonRecs.Add("RightMargin", New Rectangle(v - 1, 0, 4, PageHeight))

            'TopMargin
            'v = CmTopMargin in Point + HardMargin Left/Top
            'CmTopMargin in Point =  CmTopMargin x OnePointInCm
            v = PrtSettings.cmTopMargin * PrtSettings.OnePointInCm _
                + IIf(PrtSettings.Landscape, PrintableArea.Left, PrintableArea.Top)
            MarginButtonRecs.Add("TopMargin", New Rectangle(0, v - 1, PageWidth, 4))

            'BottomMargin
            'v = -CmBottomMargin in Point + HardMargin Right/Bottom
            'Can tru them PageWidth/Height vi v la BottomMargin
            'CmRightMargin in Point =  CmRightMargin x OnePointInCm
            v = -PrtSettings.cmBottomMargin * PrtSettings.OnePointInCm _
                + IIf(PrtSettings.Landscape, PrintableArea.Right, PrintableArea.Bottom)
            MarginButtonRecs.Add("BottomMargin", New Rectangle(0, v - 1, PageWidth, 4))

            PrtSettings = Nothing

            PrintSettings.MarginButtonRecs = MarginButtonRecs
        Catch ex As Exception
            EEr.EEr.Report(ex, "EtaPrintPreview.InitInMarginButtonRecs", "")
        End Try
    End Sub

    Friend Property PrintableArea() As RectangleF
        Get
            Return _PrintableArea
        End Get
        Set(ByVal value As RectangleF)
            _PrintableArea = value
        End Set
    End Property

    ''' <summary>
    ''' Only these six values are copied; Landscape, paper size and AcceptColor are not.
    ''' PrinterSettings.Copies is a Short, so Copies above 32767 overflows.
    ''' </summary>
    Friend Function ToPrinterSettings() As PrinterSettings
        ToPrinterSettings = New PrinterSettings
        With ToPrinterSettings
            .PrinterName = PrinterName
            .Collate = Collate
            .Copies = Copies
            .PrintRange = PrintRange
            .FromPage = FromPage
            .ToPage = ToPage
        End With
    End Function

End Class
End Namespace
