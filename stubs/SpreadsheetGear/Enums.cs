// Stand-in for SpreadsheetGear (not served by NuGet): the enumerations, written from the calls in this code base.
namespace SpreadsheetGear
{
    public enum HAlign { General = 1, Left = -4131, Center = -4108, Right = -4152, Fill = 5, Justify = -4130, CenterAcrossSelection = 7, Distributed = -4117 }
    public enum VAlign { Top = -4160, Center = -4108, Bottom = -4107, Justify = -4130, Distributed = -4117 }
    public enum LineStyle { None = -4142, Continuous = 1, Continous = 1, Dash = -4115, DashDot = 4, DashDotDot = 5, Dot = -4118, Double = -4119, SlantDashDot = 13 }
    public enum BorderWeight { Hairline = 1, Thin = 2, Medium = -4138, Thick = 4 }
    public enum BordersIndex { DiagonalDown = 5, DiagonalUp = 6, EdgeLeft = 7, EdgeTop = 8, EdgeBottom = 9, EdgeRight = 10, InsideVertical = 11, InsideHorizontal = 12 }
    public enum ValidationType { InputOnly = 0, WholeNumber = 1, Decimal = 2, List = 3, Date = 4, Time = 5, TextLength = 6, Custom = 7 }
    public enum ValidationAlertStyle { Stop = 1, Warning = 2, Information = 3 }
    public enum ValidationOperator { Default = 0, Between = 1, NotBetween = 2, Equal = 3, NotEqual = 4, Greater = 5, Less = 6, GreaterEqual = 7, LessEqual = 8 }
    public enum InsertShiftDirection { Down = -4121, Right = -4161 }
    public enum DeleteShiftDirection { Up = -4162, Left = -4159 }
    public enum PageOrientation { Portrait = 1, Landscape = 2 }
    /// <summary>
    /// Only four sizes are listed; SpreadsheetGear's PaperSize names many more, so other sizes have
    /// no member here.
    /// </summary>
    public enum PaperSize { Letter = 1, A3 = 8, A4 = 9, A5 = 11 }
    public enum SheetVisibility { Visible = -1, Hidden = 0, VeryHidden = 2 }
    /// <summary>
    /// Only three formats are listed; SpreadsheetGear names others too, such as text and
    /// macro-enabled workbooks.
    /// </summary>
    public enum FileFormat { Excel8 = 56, OpenXMLWorkbook = 51, CSV = 6 }
    public enum ValueType { Empty = 0, Number = 1, Text = 2, Logical = 3, Error = 4 }
    public enum SearchOrder { ByRows = 1, ByColumns = 2 }
    public enum SearchDirection { Next = 1, Previous = 2 }
    public enum LookAt { Whole = 1, Part = 2 }
    public enum FindLookIn { Formulas = -4123, Values = -4163 }
    public enum Calculation { Automatic = -4105, Manual = -4135, SemiAutomatic = 2 }
    public enum UnderlineStyle { None = -4142, Single = 2, Double = -4119 }
    public enum Pattern { None = -4142, Solid = 1 }
    public enum PasteType { All = -4104, Formats = -4122, Formulas = -4123, Values = -4163, ColumnWidths = 8 }
    public enum PasteOperation { None = -4142, Add = 2, Subtract = 3, Multiply = 4, Divide = 5 }
    public enum ReferenceStyle { A1 = 1, R1C1 = -4150 }
}
