/*
 * Copies one worksheet from a source workbook into a target workbook and saves the target. The
 * copy takes the cell contents, the tab colour, the window settings, and the width, height and
 * hidden state of columns and rows. The file-to-file CopySheet opens the target in a locked
 * WorkbookView, and the WorkbookView overload passes its active workbook to the IWorkbook
 * overload, which delegates to _CopySheet; CopySheetWB2WB goes straight to _CopySheetWB2WB when
 * both workbooks are already open. Files are opened with one shared culture built by
 * InitCultureInfo. Exceptions raised during a copy are caught and reported as false.
 */
using System;
using Microsoft.VisualBasic;
using SpreadsheetGear;
using SpreadsheetGear.Windows.Forms;

namespace Zendaria.SG
{
    public static class mSGFuncs
    {

        /// <summary>
        /// Stays null until InitCultureInfo runs, and is then reused by every later workbook load.
        /// </summary>
        private static System.Globalization.CultureInfo _CultureInfo = null;

        internal static System.Drawing.Font DefaultFont = new System.Drawing.Font("Times New Roman", 11f, System.Drawing.FontStyle.Regular);

        /// <summary>
        /// Guards InitCultureInfo so the culture is built and adjusted only on its first call.
        /// </summary>
        private static bool _InitCultureInfo_OK = false;
        internal static System.Globalization.CultureInfo CultureInfo
        {
            get
            {
                return _CultureInfo;
            }
            set
            {
                _CultureInfo = value;
            }
        }

        /// <summary>
        /// Builds the culture used to open files: comma as decimal separator, dot as group
        /// separator and semicolon as list separator, so 1234.5 written with grouping reads as
        /// 1.234,5.
        /// </summary>
        internal static void InitCultureInfo()
        {

            if (!_InitCultureInfo_OK)
            {
                // A culture created by name is writable, which lets the NumberFormat and TextInfo
                // changes below take effect.
                CultureInfo = new System.Globalization.CultureInfo("en-US");
                System.Globalization.CultureInfo cul = CultureInfo;
                cul.NumberFormat.NumberDecimalSeparator = ",";
                cul.NumberFormat.NumberGroupSeparator = ".";
                cul.NumberFormat.NegativeSign = "-";
                cul.NumberFormat.PositiveSign = "";
                cul.TextInfo.ListSeparator = ";";

                _InitCultureInfo_OK = true;
            }
        }

        /// <summary>
        /// Thin public-to-module entry point over _ToStr.
        /// </summary>
        internal static string ToStr(object obj, string DefaultValue = "")
        {
            return _ToStr(obj, DefaultValue);
        }

        // English : To get a string convert from a object
        private static string _ToStr(object obj, string DefaultValue = "")
        {

            string result = default;

            // Null, DBNull and a ToString call that throws all yield DefaultValue, so the caller
            // never receives an exception from this conversion.
            if (obj is null)
            {
                result = DefaultValue;
            }
            else if (obj == DBNull.Value)
            {
                result = DefaultValue;
            }
            else
            {
                try
                {
                    result = obj.ToString();
                }
                catch (Exception ex)
                {
                    result = DefaultValue;
                }
            }

            return result;
        }

        // English : To copy a sheet in a spreadsheetgear file to another spreadsheetgear file
        public static bool CopySheet(string sheetName, string fromFile, string ToFile, bool OverWriteSheet = true)
        {
            // This method owns the target view: it creates it here and disposes it in the finally
            // block, whether or not the copy succeeds.
            WorkbookView ToWBV = new WorkbookView();

            ToWBV.GetLock();
            try
            {
                InitCultureInfo();
                // Loads the target file into the view so the inner overloads can work on its
                // active workbook.
                ToWBV.ActiveWorkbook = Factory.GetWorkbook(ToFile, CultureInfo);

                // The lock is already held by this method, so the inner overload is told neither
                // to take nor to release it.
                bool copied = CopySheet(sheetName, fromFile, ref ToWBV, false, OverWriteSheet);
                // The target has already been saved inside _CopySheet, so closing it here only
                // frees the loaded workbook.
                ToWBV.ActiveWorkbook.Close();
                return copied;
            }
            catch (Exception ex)
            {
                return false;
            }

            finally
            {
                ToWBV.ReleaseLock();
                ToWBV.Dispose();
            }
        }


        // English : To copy a sheet in a spreadsheetgear file to another spreadsheetgear opened workbookview 
        public static bool CopySheet(string sheetName, string fromFile, ref WorkbookView ToWBV, bool DoGetLock = true, bool OverWriteSheet = true)
        {
            try
            {
                // Only when DoGetLock is true does this method take the lock here and release it
                // in the finally block; a caller passing false must manage the lock itself.
                if (DoGetLock)
                    ToWBV.GetLock();

                IWorkbook toWB = ToWBV.ActiveWorkbook;
                bool copied = CopySheet(sheetName, fromFile, ref toWB, OverWriteSheet);
                // Writes back whatever the ref call leaves in toWB, so the view shows the workbook
                // that was changed.
                ToWBV.ActiveWorkbook = toWB;
                return copied;
            }
            catch (Exception ex)
            {
                return false;
            }

            finally
            {
                if (DoGetLock)
                    ToWBV.ReleaseLock();
            }
        }


        // English : To copy a sheet in a spreadsheetgear workbook to another spreadsheetgear opened workbook
        public static bool CopySheetWB2WB(string sheetName, IWorkbook fromWB, ref IWorkbook ToWB, bool DoGetLock = true, bool OverWriteSheet = true)
        {
            // Works on two workbooks that are already open, with no view or lock involved.
            try
            {
                return _CopySheetWB2WB(sheetName, fromWB, ref ToWB, OverWriteSheet);
            }
            catch (Exception ex)
            {
                return false;
            }
        }


        // English : To copy a sheet in a spreadsheetgear file to another spreadsheetgear opened workbook
        public static bool CopySheet(string sheetName, string fromFile, ref IWorkbook ToWB, bool OverWriteSheet = true)
        {
            // Has no catch of its own; _CopySheet catches exceptions from the copy and returns
            // false.
            return _CopySheet(sheetName, fromFile, ref ToWB, OverWriteSheet);
        }

        // English : To copy a sheet in a spreadsheetgear file to another spreadsheetgear opened workbook
        private static bool _CopySheet(string sheetName, string fromFile, ref IWorkbook ToWB, bool OverWriteSheet = true)
        {
            // The source is loaded into a private view that is locked here and disposed in the
            // finally block; the source workbook is never saved.
            WorkbookView fromWBV = new WorkbookView();

            fromWBV.GetLock();
            try
            {
                InitCultureInfo();
                fromWBV.ActiveWorkbook = Factory.GetWorkbook(fromFile, CultureInfo);
                // Indexing Worksheets by a missing name yields null, which ends the copy with
                // false before the target is touched.
                IWorksheet fromWS = fromWBV.ActiveWorkbook.Worksheets[sheetName];
                if (fromWS is null)
                    return false;

                string toSheetName = sheetName;

                // With OverWriteSheet false and the name taken, this tries Name(1) up to Name(99):
                // if Data and Data(1) exist, the copy becomes Data(2). If all 99 are taken, the
                // name stays Name(99) and that sheet is replaced below.
                if (!OverWriteSheet && ToWB.Worksheets[toSheetName] is object)
                {
                    for (int i = 1; i <= 99; i++)
                    {
                        toSheetName = sheetName + "(" + i.ToString() + ")";
                        if (ToWB.Worksheets[toSheetName] is null)
                            break;
                    }
                }

                // An existing sheet of the chosen name is deleted before a fresh one is added, so
                // the copy never merges into old content.
                if (ToWB.Worksheets[toSheetName] is object)
                    ToWB.Worksheets[toSheetName].Delete();

                // The sheet is added first and renamed afterwards, so the name must still be free
                // at this point, which the delete above ensures.
                IWorksheet toWS = ToWB.Worksheets.Add();
                toWS.Name = toSheetName;
                toWS.Tab.Color = fromWS.Tab.Color;
                toWS.Tab.ColorIndex = fromWS.Tab.ColorIndex;
                toWS.WindowInfo.DisplayGridlines = fromWS.WindowInfo.DisplayGridlines;
                toWS.WindowInfo.DisplayZeros = fromWS.WindowInfo.DisplayZeros;
                toWS.WindowInfo.FreezePanes = fromWS.WindowInfo.FreezePanes;
                toWS.WindowInfo.RangeSelection = fromWS.WindowInfo.RangeSelection;
                toWS.WindowInfo.ScrollColumn = fromWS.WindowInfo.ScrollColumn;
                toWS.WindowInfo.ScrollRow = fromWS.WindowInfo.ScrollRow;
                toWS.WindowInfo.Zoom = fromWS.WindowInfo.Zoom;
                // Pastes the used range at its original position. A used range starting at C5
                // therefore lands at C5 in the target, matching the width and height loops
                // below, which work on the original column and row numbers.
                fromWS.UsedRange.Copy(toWS.Cells[fromWS.UsedRange.Row, fromWS.UsedRange.Column]);

                // set columns and rows propreties

                int UR_lastCol = fromWS.UsedRange.Column + fromWS.UsedRange.ColumnCount - 1;
                // Last used row and column are zero-based: a used range starting at row 4 with 3
                // rows gives a last row of 6.
                int UR_lastRow = fromWS.UsedRange.Row + fromWS.UsedRange.RowCount - 1;

                // copy columns and rows width, visibility, hidden
                for (int Col = 0; Col <= UR_lastCol; Col++)
                {
                    // Columns are walked from 0, not from the used range start, so columns left of
                    // the data also get their width and hidden state. Each source column is found
                    // through the target column's address.
                    IRange entireCol = toWS.Cells[0, Col].EntireColumn;
                    entireCol.Hidden = fromWS.Range[entireCol.Address].EntireColumn.Hidden;
                    entireCol.ColumnWidth = fromWS.Range[entireCol.Address].EntireColumn.ColumnWidth;
                }
                // Rows are walked the same way, from row 0 through the last used row, copying
                // hidden state and height.
                for (int Row = 0; Row <= UR_lastRow; Row++)
                {
                    IRange entireRow = toWS.Cells[Row, 0].EntireRow;
                    entireRow.Hidden = fromWS.Range[entireRow.Address].EntireRow.Hidden;
                    entireRow.RowHeight = fromWS.Range[entireRow.Address].EntireRow.RowHeight;
                }

                // Saves the target workbook to its own file, so even the IWorkbook overload
                // changes the file on disk.
                ToWB.Save();
                return true;
            }
            catch (Exception ex)
            {
                return false;
            }

            finally
            {
                fromWBV.ReleaseLock();
                fromWBV.Dispose();
            }
        }

        // English : To copy a sheet in a spreadsheetgear workbook to another spreadsheetgear opened workbook
        private static bool _CopySheetWB2WB(string sheetName, IWorkbook fromWB, ref IWorkbook ToWB, bool OverWriteSheet = true)
        {
            try
            {
                // Same steps as _CopySheet, but the source is an open workbook supplied by the
                // caller, who also keeps ownership of both workbooks.
                IWorksheet fromWS = fromWB.Worksheets[sheetName];
                if (fromWS is null)
                    return false;

                string toSheetName = sheetName;

                // Same rename rule: Name(1) to Name(99) when overwriting is off and the name is
                // taken.
                if (!OverWriteSheet && ToWB.Worksheets[toSheetName] is object)
                {
                    for (int i = 1; i <= 99; i++)
                    {
                        toSheetName = sheetName + "(" + i.ToString() + ")";
                        if (ToWB.Worksheets[toSheetName] is null)
                            break;
                    }
                }

                if (ToWB.Worksheets[toSheetName] is object)
                    ToWB.Worksheets[toSheetName].Delete();

                IWorksheet toWS = ToWB.Worksheets.Add();
                toWS.Name = toSheetName;
                toWS.Tab.Color = fromWS.Tab.Color;
                toWS.Tab.ColorIndex = fromWS.Tab.ColorIndex;
                toWS.WindowInfo.DisplayGridlines = fromWS.WindowInfo.DisplayGridlines;
                toWS.WindowInfo.DisplayZeros = fromWS.WindowInfo.DisplayZeros;
                toWS.WindowInfo.FreezePanes = fromWS.WindowInfo.FreezePanes;
                toWS.WindowInfo.RangeSelection = fromWS.WindowInfo.RangeSelection;
                toWS.WindowInfo.ScrollColumn = fromWS.WindowInfo.ScrollColumn;
                toWS.WindowInfo.ScrollRow = fromWS.WindowInfo.ScrollRow;
                toWS.WindowInfo.Zoom = fromWS.WindowInfo.Zoom;
                // Pastes at the source's own row and column so that the width and height loops
                // below line up with the pasted cells.
                fromWS.UsedRange.Copy(toWS.Cells[fromWS.UsedRange.Row, fromWS.UsedRange.Column]);

                // set columns and rows propreties

                int UR_lastCol = fromWS.UsedRange.Column + fromWS.UsedRange.ColumnCount - 1;
                int UR_lastRow = fromWS.UsedRange.Row + fromWS.UsedRange.RowCount - 1;

                // copy columns and rows width, visibility, hidden
                for (int Col = 0; Col <= UR_lastCol; Col++)
                {
                    IRange entireCol = toWS.Cells[0, Col].EntireColumn;
                    entireCol.Hidden = fromWS.Range[entireCol.Address].EntireColumn.Hidden;
                    entireCol.ColumnWidth = fromWS.Range[entireCol.Address].EntireColumn.ColumnWidth;
                }
                for (int Row = 0; Row <= UR_lastRow; Row++)
                {
                    IRange entireRow = toWS.Cells[Row, 0].EntireRow;
                    entireRow.Hidden = fromWS.Range[entireRow.Address].EntireRow.Hidden;
                    entireRow.RowHeight = fromWS.Range[entireRow.Address].EntireRow.RowHeight;
                }

                // Saving here persists the target workbook to its file before success is reported.
                ToWB.Save();
                return true;
            }
            catch (Exception ex)
            {
                return false;
            }
        }
    }
}
