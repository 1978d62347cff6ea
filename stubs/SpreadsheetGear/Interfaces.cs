// Stand-in for SpreadsheetGear (not served by NuGet): the interfaces, written from the calls in this code base.
using System;
using System.Drawing;
using System.Globalization;
using System.IO;

namespace SpreadsheetGear
{
    public interface IWorkbookSet
    {
        IWorkbooks Workbooks { get; }
        void GetLock();
        void ReleaseLock();
        Calculation Calculation { get; set; }
        CultureInfo Culture { get; }
        void Calculate();
        string DefaultFontName { get; set; }
        double DefaultFontSize { get; set; }
    }

    public interface IWorkbooks
    {
        int Count { get; }
        IWorkbook this[int index] { get; }
        IWorkbook this[string name] { get; }
        IWorkbook Add();
        IWorkbook Open(string filename);
        IWorkbook OpenFromStream(Stream stream);
        IWorkbook OpenFromMemory(byte[] bytes);
    }

    public interface IWorkbook
    {
        IWorksheets Worksheets { get; }
        ISheets Sheets { get; }
        IWorksheet ActiveWorksheet { get; }
        ISheet ActiveSheet { get; }
        IWorkbookSet WorkbookSet { get; }
        INames Names { get; }
        string Name { get; }
        string FullName { get; set; }
        FileFormat FileFormat { get; }
        void Save();
        void SaveAs(string filename, FileFormat fileFormat);
        void SaveAs(string filename, FileFormat fileFormat, string password);
        IWorkbookWindowInfo WindowInfo { get; }
        void SaveToStream(Stream stream, FileFormat fileFormat);
        byte[] SaveToMemory(FileFormat fileFormat);
        void Close();
        void Activate();
        void Calculate();
    }

    public interface ISheet
    {
        string Name { get; set; }
        int Index { get; set; }
        SheetVisibility Visible { get; set; }
        IWorkbook Workbook { get; }
        void Delete();
        void Select();
        ISheet CopyAfter(ISheet sheet);
        ISheet CopyBefore(ISheet sheet);
        void MoveAfter(ISheet sheet);
        void MoveBefore(ISheet sheet);
    }

    public interface ISheets : System.Collections.IEnumerable
    {
        int Count { get; }
        ISheet this[int index] { get; }
        ISheet this[string name] { get; }
    }

    public interface IWorksheets : System.Collections.IEnumerable
    {
        int Count { get; }
        IWorksheet this[int index] { get; }
        IWorksheet this[string name] { get; }
        IWorksheet Add();
        IWorksheet AddAfter(ISheet sheet);
        IWorksheet AddBefore(ISheet sheet);
    }

    public interface IWorksheet : ISheet
    {
        IRange Cells { get; }
        IRange Range { get; }
        IRange UsedRange { get; }
        IPageSetup PageSetup { get; }
        ITab Tab { get; }
        IWorksheetWindowInfo WindowInfo { get; }
        INames Names { get; }
        double StandardWidth { get; set; }
        double StandardHeight { get; set; }
        bool ProtectContents { get; }
        IHPageBreaks HPageBreaks { get; }
        IWorkbookSet WorkbookSet { get; }
        void Protect(string password);
        void Unprotect(string password);
    }

    public interface IRange : System.Collections.IEnumerable
    {
        IRange this[int row, int column] { get; }
        IRange this[int row, int column, int row2, int column2] { get; }
        IRange this[string address] { get; }
        IRange Cells { get; }
        IRange Range { get; }
        IRange Self { get; }
        int Count { get; }
        IRange Rows { get; }
        IRange Columns { get; }
        IRange EntireRow { get; }
        IRange EntireColumn { get; }
        IRange MergeArea { get; }
        IRange CurrentRegion { get; }
        IRange EndUp { get; }
        IRange EndDown { get; }
        IRange EndLeft { get; }
        IRange EndRight { get; }
        IWorksheet Worksheet { get; }
        int Row { get; }
        int Column { get; }
        int RowCount { get; }
        int ColumnCount { get; }
        int CellCount { get; }
        string Address { get; }
        object Value { get; set; }
        string Formula { get; set; }
        string Text { get; }
        bool HasFormula { get; }
        string NumberFormat { get; set; }
        IFont Font { get; }
        IInterior Interior { get; }
        IBorders Borders { get; }
        IValidation Validation { get; }
        HAlign HorizontalAlignment { get; set; }
        VAlign VerticalAlignment { get; set; }
        bool WrapText { get; set; }
        bool MergeCells { get; set; }
        bool Hidden { get; set; }
        bool Locked { get; set; }
        double ColumnWidth { get; set; }
        double RowHeight { get; set; }
        ValueType ValueType { get; }
        void Merge();
        void UnMerge();
        void Insert(InsertShiftDirection shift);
        void Insert();
        void Delete(DeleteShiftDirection shift);
        void Delete();
        void Clear();
        void ClearContents();
        void ClearFormats();
        void ClearComments();
        void ClearOutline();
        IFormatConditions FormatConditions { get; }
        IRange EntireMergeArea { get; }
        double Width { get; }
        double Height { get; }
        IComment Comment { get; }
        void Copy(IRange destination);
        void Copy(IRange destination, PasteType pasteType, PasteOperation pasteOperation, bool skipBlanks, bool transpose);
        void Select();
        void Activate();
        void AutoFit();
        IRange Offset(int rowOffset, int columnOffset);
        IRange Resize(int rowSize, int columnSize);
        IRange Intersect(IRange range);
        IRange Union(IRange range);
        IRange Find(object what, IRange after, FindLookIn lookIn, LookAt lookAt, SearchOrder searchOrder, SearchDirection searchDirection, bool matchCase);
        string GetAddress(bool rowAbsolute, bool columnAbsolute, ReferenceStyle referenceStyle, bool external, IRange relativeTo);
    }

    public interface IFont
    {
        string Name { get; set; }
        double Size { get; set; }
        bool Bold { get; set; }
        bool Italic { get; set; }
        UnderlineStyle Underline { get; set; }
        bool Strikethrough { get; set; }
        Color Color { get; set; }
    }

    public interface IInterior
    {
        Color Color { get; set; }
        int ColorIndex { get; set; }
        Pattern Pattern { get; set; }
    }

    public interface IBorder
    {
        LineStyle LineStyle { get; set; }
        BorderWeight Weight { get; set; }
        Color Color { get; set; }
        int ColorIndex { get; set; }
    }

    public interface IBorders : IBorder
    {
        IBorder this[BordersIndex index] { get; }
    }

    public interface IValidation
    {
        void Add(ValidationType type, ValidationAlertStyle alertStyle, ValidationOperator op, string formula1, string formula2);
        void Delete();
        bool InCellDropdown { get; set; }
        bool IgnoreBlank { get; set; }
        bool ShowError { get; set; }
        bool ShowInput { get; set; }
        string ErrorMessage { get; set; }
        string ErrorTitle { get; set; }
        string InputMessage { get; set; }
        string InputTitle { get; set; }
        string Formula1 { get; }
        ValidationType Type { get; }
    }

    public interface IPageSetup
    {
        PageOrientation Orientation { get; set; }
        PaperSize PaperSize { get; set; }
        double Zoom { get; set; }
        double LeftMargin { get; set; }
        double RightMargin { get; set; }
        double TopMargin { get; set; }
        double BottomMargin { get; set; }
        double HeaderMargin { get; set; }
        double FooterMargin { get; set; }
        string PrintArea { get; set; }
        string PrintTitleRows { get; set; }
        bool BlackAndWhite { get; set; }
        bool CenterHorizontally { get; set; }
        bool CenterVertically { get; set; }
        bool FitToPages { get; set; }
        int FitToPagesWide { get; set; }
        int FitToPagesTall { get; set; }
        string LeftHeader { get; set; }
        string CenterHeader { get; set; }
        string RightHeader { get; set; }
        string LeftFooter { get; set; }
        string CenterFooter { get; set; }
        string RightFooter { get; set; }
    }

    public interface ITab
    {
        Color Color { get; set; }
        int ColorIndex { get; set; }
    }

    public interface IWorksheetWindowInfo
    {
        bool DisplayGridlines { get; set; }
        bool DisplayZeros { get; set; }
        bool DisplayHeadings { get; set; }
        bool DisplayWorkbookTabs { get; set; }
        bool FreezePanes { get; set; }
        IRange RangeSelection { get; set; }
        int ScrollColumn { get; set; }
        int ScrollRow { get; set; }
        int SplitRows { get; set; }
        int SplitColumns { get; set; }
        int Zoom { get; set; }
    }

    public interface IName
    {
        string Name { get; }
        string RefersTo { get; set; }
        IRange RefersToRange { get; }
        void Delete();
    }

    public interface INames
    {
        int Count { get; }
        IName this[int index] { get; }
        IName this[string name] { get; }
        IName Add(string name, string refersTo);
        IName Add(string name, string refersTo, ReferenceStyle referenceStyle);
    }
}
namespace SpreadsheetGear
{
    public interface IWorkbookWindowInfo
    {
        bool DisplayWorkbookTabs { get; set; }
        bool DisplayHorizontalScrollBar { get; set; }
        bool DisplayVerticalScrollBar { get; set; }
    }
    public interface IHPageBreaks
    {
        int Count { get; }
        IHPageBreak this[int index] { get; }
        IHPageBreak Add(IRange location);
        void Reset();
    }
    public interface IHPageBreak { IRange Location { get; } void Delete(); }
    public interface IComment { string Text { get; set; } void Delete(); }
    public interface IFormatConditions { int Count { get; } void Delete(); }
}
