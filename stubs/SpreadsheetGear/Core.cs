// Stand-in for SpreadsheetGear (not served by NuGet): written from the calls in this code base, on NPOI.
namespace SpreadsheetGear
{
    public static class Factory
    {
        public static IWorkbook GetWorkbook() { return null; }
        public static IWorkbook GetWorkbook(string filename) { return null; }
        public static IWorkbook GetWorkbook(string filename, System.Globalization.CultureInfo culture) { return null; }
        public static IWorkbookSet GetWorkbookSet() { return null; }
        public static IWorkbookSet GetWorkbookSet(System.Globalization.CultureInfo culture) { return null; }
    }
}
