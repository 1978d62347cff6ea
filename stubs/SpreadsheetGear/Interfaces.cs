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
        IWorkbook Add();
        IWorkbook OpenFromStream(Stream stream);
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
        void Save();
        void SaveAs(string filename, FileFormat fileFormat);
        void SaveAs(string filename, FileFormat fileFormat, string password);
        IWorkbookWindowInfo WindowInfo { get; }
        void Close();
        void Calculate();
    }

    public interface ISheet
    {
        string Name { get; set; }
        SheetVisibility Visible { get; set; }
        IWorkbook Workbook { get; }
        void Delete();
        void Select();
        void MoveAfter(ISheet sheet);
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
        IHPageBreaks HPageBreaks { get; }
        IWorkbookSet WorkbookSet { get; }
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
        IRange EndUp { get; }
        IRange Offset(int rowOffset, int columnOffset);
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
        void AutoFit();
        IRange Resize(int rowSize, int columnSize);
        IRange Find(object what, IRange after, FindLookIn lookIn, LookAt lookAt, SearchOrder searchOrder, SearchDirection searchDirection, bool matchCase);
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
        string PrintArea { get; set; }
        string PrintTitleRows { get; set; }
        bool BlackAndWhite { get; set; }
        string LeftFooter { get; set; }
        string CenterFooter { get; set; }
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
        bool DisplayWorkbookTabs { get; set; }
        bool FreezePanes { get; set; }
        IRange RangeSelection { get; set; }
        int ScrollColumn { get; set; }
        int ScrollRow { get; set; }
        int Zoom { get; set; }
    }

    public interface IName
    {
        string Name { get; }
        IRange RefersToRange { get; }
        void Delete();
    }

    public interface INames
    {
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
    }
    public interface IHPageBreaks
    {
        void Add(IRange location);
    }
    public interface IComment { }
    public interface IFormatConditions { int Count { get; } IFormatCondition this[int index] { get; } }
    public interface IFormatCondition { string Formula1 { get; } IFont Font { get; } }
}
