/*
 * Copies or appends worksheets from one SpreadsheetGear workbook into a target workbook, carrying
 * cell contents, column widths, row heights, hidden flags, window view settings and page setup,
 * with paper size always set to A4. Each public method wraps a private worker in a catch that
 * turns any exception into false. Before pasting, each worker collects the source formulas that
 * contain "!" through getListFormula. After the paste it writes that formula text back into the
 * target while holding the workbook set lock. The append variants paste at the caller's row
 * rowIndex and advance it, so repeated calls stack blocks down one sheet; the 588 and TC variants
 * also record target rows in a caller's Hashtable. Two byte helpers round-trip a workbook through
 * one shared temporary .xls file.
 */
using System;
using System.IO;
using BrameNix;
using SpreadsheetGear;
using System.Collections;
namespace ZenriRen
{
    public class SGFuncs
    {
        /// <summary>
        /// Any exception escaping the worker becomes false, so callers see only true or false; on
        /// false the target may already hold a partly built sheet, since nothing is undone.
        /// </summary>
        public static bool CopySheet2WB(IWorksheet fromWS, string toSheetName,ref IWorkbook ToWB, bool OverWriteSheet = true)
        {
            try
            {
                return _CopySheet2WB(fromWS, toSheetName, ref ToWB, OverWriteSheet);
            }
            catch (Exception ex)
            {
                return false;
            }
        }

        /// <summary>
        /// Copies fromWS into ToWB as toSheetName at the same cell positions. With OverWriteSheet
        /// true, an existing sheet of that name is reused and written over; with false, a free name
        /// with a numeric suffix is chosen.
        /// </summary>
        static bool _CopySheet2WB(IWorksheet fromWS, string toSheetName, ref IWorkbook ToWB,bool OverWriteSheet = true)
        {
            try
            {
                // A null source gives false before ToWB is touched.
                if (fromWS == null)
                    return false;

                string sheetName = toSheetName;
                if (!OverWriteSheet && ToWB.Worksheets[sheetName] != null)
                {
                    // Tries "Name(1)" through "Name(99)" and stops at the first name not present;
                    // e.g. if "Cost" and "Cost(1)" exist, the copy goes to "Cost(2)". If all 99
                    // exist, the loop ends on "Name(99)", which is then reused.
                    for (int i = 1; i <= 99; i++)
                    {
                        sheetName = toSheetName + "(" + i.ToString() + ")";
                        if (ToWB.Worksheets[sheetName] == null)
                            break;
                    }
                }


                // Captured from the source before anything in the target changes; getListFormula
                // decides which formulas are kept.
                Hashtable formulaByAddress = getListFormula(fromWS);

                var toWS = ToWB.Worksheets[sheetName];
                // A new sheet is named on the next line; an existing one keeps its object, and
                // only its contents, layout and settings are written over.
                if (toWS == null)
                    toWS = ToWB.Worksheets.Add();

                toWS.Name = sheetName;
                toWS.Tab.Color = fromWS.Tab.Color;
                toWS.Tab.ColorIndex = fromWS.Tab.ColorIndex;

                toWS.WindowInfo.DisplayGridlines = fromWS.WindowInfo.DisplayGridlines;
                toWS.WindowInfo.DisplayZeros = fromWS.WindowInfo.DisplayZeros;
                toWS.WindowInfo.FreezePanes = fromWS.WindowInfo.FreezePanes;
                toWS.WindowInfo.RangeSelection = fromWS.WindowInfo.RangeSelection;
                toWS.WindowInfo.ScrollColumn = fromWS.WindowInfo.ScrollColumn;
                toWS.WindowInfo.ScrollRow = fromWS.WindowInfo.ScrollRow;
                toWS.WindowInfo.Zoom = fromWS.WindowInfo.Zoom;

                // UsedRange lands at its own address, so the target keeps the source's positions.
                fromWS.UsedRange.Copy(toWS.Range[fromWS.UsedRange.Address]);
                // maxCol and maxRow are zero-based indexes of the last used column and row; a used
                // range starting at row 2 with 5 rows gives maxRow 6.
                int maxCol = fromWS.UsedRange.Column + fromWS.UsedRange.ColumnCount - 1; //from
                int maxRow = fromWS.UsedRange.Row + fromWS.UsedRange.RowCount - 1;  //from
                // Starts at column 0 rather than the used range's first column, so widths and
                // hidden flags left of the used range are copied too. Each column is matched by
                // its address, e.g. "$C:$C", which names the same column in both sheets.
                for (int i = 0; i <= maxCol; i++)//tu 0 la do co gan usedrange
                {
                    IRange col = toWS.Cells[0, i].EntireColumn;
                    col.Hidden = fromWS.Range[col.Address].EntireColumn.Hidden;
                    col.ColumnWidth = fromWS.Range[col.Address].EntireColumn.ColumnWidth;
                }

                // Rows are handled the same way, from row 0 through maxRow, matched by whole-row
                // address.
                for (int i = 0; i <= maxRow; i++)//tu 0 la do cod gan usedrange
                {
                    IRange row = toWS.Cells[i, 0].EntireRow;
                    row.Hidden = fromWS.Range[row.Address].EntireRow.Hidden;
                    row.RowHeight = fromWS.Range[row.Address].EntireRow.RowHeight;
                }

                try
                {
                    // The lock is held while formulas are written; finally releases it, also on
                    // the early return false from the inner catch.
                    ToWB.WorkbookSet.GetLock();
                    foreach (string addr in formulaByAddress.Keys)
                    {
                        try
                        {
                            // Writes the source's formula text into the same address, replacing
                            // what the paste left there; a null entry becomes an empty formula.
                            // The first cell that rejects its formula is reported through
                            // mEEr.Report and ends the copy with false, and formulas already
                            // written stay.
                            toWS.Cells[addr].Formula = formulaByAddress[addr]?.ToString() ?? "";
                        }
                        catch (Exception e)
                        {
                            mEEr.Report(e, "mSGFuncs._CopySheet2WB", "");
                            return false;
                        }
                    }
                }
                finally
                {
                    ToWB.WorkbookSet.ReleaseLock();
                }

                // Orientation, zoom, left and right margins and print area come from the source,
                // but paper size is always A4 regardless of the source; top and bottom margins are
                // not copied.
                IPageSetup toPS = ToWB.Worksheets[sheetName].PageSetup;
                toPS.Orientation = fromWS.PageSetup.Orientation;
                toPS.PaperSize = PaperSize.A4;
                toPS.Zoom = fromWS.PageSetup.Zoom;
                toPS.LeftMargin = fromWS.PageSetup.LeftMargin;
                toPS.RightMargin = fromWS.PageSetup.RightMargin;
                toPS.PrintArea = fromWS.PageSetup.PrintArea;

                return true;
            }
            catch (Exception ex)
            {
                return false;
            }
        }

        /// <summary>
        /// rowIndex is both input, the one-based target row where the block starts, and output,
        /// advanced for the next block.
        /// </summary>
        public static bool AppendSheet2WB(int iHMIndex, IWorksheet fromWS, string toSheetName, ref IWorkbook ToWB, ref int rowIndex)
        {
            try
            {
                return _AppendSheet2WB(iHMIndex, fromWS, toSheetName, ref ToWB, ref rowIndex);
            }
            catch (Exception ex) { return false; }
        }

        /// <summary>
        /// Pastes the source's used range into toSheetName at column A of one-based row rowIndex,
        /// then advances rowIndex. An existing sheet of that name is always reused, which lets
        /// repeated calls stack blocks on one sheet.
        /// </summary>
        static bool _AppendSheet2WB(int iHMIndex, IWorksheet fromWS, string toSheetName, ref IWorkbook ToWB, ref int rowIndex)
        {

            if (fromWS == null)
                return false;

            int maxRow = fromWS.UsedRange.Row + fromWS.UsedRange.RowCount - 1;//from

            Hashtable formulaByAddress = getListFormula(fromWS);


            var toWS = ToWB.Worksheets[toSheetName];
            if (toWS == null)
                toWS = ToWB.Worksheets.Add();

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


            // Range["A" + rowIndex] is A1 notation, so rowIndex is one-based here, while the Cells
            // indexes below are zero-based.
            fromWS.UsedRange.Copy(toWS.Range["A" + rowIndex.ToString()]);
            int maxCol = fromWS.UsedRange.Column + fromWS.UsedRange.ColumnCount - 1; //from
            maxRow = fromWS.UsedRange.Row + fromWS.UsedRange.RowCount - 1;  //from
            // rowOffset maps a zero-based source row to its zero-based target row. Example:
            // rowIndex 10 and a used range starting at row 2 give 10 - 1 - 2 = 7, so source row 2
            // lands on target row 9, one-based row 10, where the paste began.
            int rowOffset = rowIndex - 1 - fromWS.UsedRange.Row;
            // rowIndex grows by maxRow, the zero-based index of the source's last used row, not by
            // the pasted row count; e.g. rowIndex 10 and used rows 0 to 4 give maxRow 4 and a new
            // rowIndex of 14.
            rowIndex = rowIndex + maxRow;

            #region ColWidth and RowHeight
            // Widths and hidden flags are copied by column position from 0, so each appended block
            // overwrites the column settings left by earlier blocks.
            for (int i = 0; i <= maxCol; i++)//tu 0 la do co gan usedrange
            {
                IRange col = toWS.Cells[0, i].EntireColumn;
                col.Hidden = fromWS.Range[col.Address].EntireColumn.Hidden;
                col.ColumnWidth = fromWS.Range[col.Address].EntireColumn.ColumnWidth;
            }

            // Row heights are copied to the rows offset by rowIndex where the content was pasted.
            for (int i = fromWS.UsedRange.Row; i <= maxRow; i++)//tu dong dau usedrange
            {
                IRange row = toWS.Cells[i + rowOffset, 0].EntireRow;
                row.Hidden = fromWS.Cells[i, 0].EntireRow.Hidden;
                row.RowHeight = fromWS.Cells[i, 0].EntireRow.RowHeight;
            }
            #endregion
            #region AddFormullarRange
            try
            {
                ToWB.WorkbookSet.GetLock();
                // Formulas go to the pasted rows, offset by rowIndex.
                foreach (string addr in formulaByAddress.Keys)
                {
                    try
                    {
                        // Only the target row moves; the formula text is written unchanged, so its
                        // row references still name the rows the source formula named.
                        toWS.Cells[addr].Offset(rowOffset, 0).Formula = formulaByAddress[addr]?.ToString() ?? "";
                    }
                    catch (Exception e)
                    {
                        mEEr.Report(e, "mSGFuncs._CopySheet2WB", "");
                        return false;
                    }
                }
            }
            finally
            {
                ToWB.WorkbookSet.ReleaseLock();
            }
            #endregion
            #region PageSetup
            // Every appended block sets the page setup again, so the last sheet appended decides
            // the target's orientation, zoom, margins and print area.
            IPageSetup toPS = ToWB.Worksheets[toSheetName].PageSetup;
            toPS.Orientation = fromWS.PageSetup.Orientation;
            toPS.PaperSize = PaperSize.A4;
            toPS.Zoom = fromWS.PageSetup.Zoom;
            toPS.LeftMargin = fromWS.PageSetup.LeftMargin;
            toPS.RightMargin = fromWS.PageSetup.RightMargin;
            toPS.PrintArea = fromWS.PageSetup.PrintArea;
            #endregion
            return true;
        }


        /// <summary>
        /// CuocOto588_VTMap is filled in place and keeps its entries even if a later step returns
        /// false.
        /// </summary>
        public static bool AppendSheet2WB588(
            int iHMIndex,
            Hashtable CuocOto588_VTMap,
            IWorksheet fromWS,
            string toSheetName,
            ref IWorkbook ToWB,
            ref int rowIndex
)
        {
            try
            {
                return _AppendSheet2WB588(iHMIndex, CuocOto588_VTMap, fromWS, toSheetName, ref ToWB, ref rowIndex);
            }
            catch (Exception ex) { return false; }
        }

        /// <summary>
        /// Append variant for one sheet layout that also records target row positions into
        /// CuocOto588_VTMap; when iHMIndex is above 0, only the used range from its third row on is
        /// pasted.
        /// </summary>
        static bool _AppendSheet2WB588(
            int iHMIndex,
            Hashtable CuocOto588_VTMap,
            IWorksheet fromWS,
            string toSheetName,
            ref IWorkbook ToWB,
            ref int rowIndex
            )
        {

            if (fromWS == null)
                return false;

            int maxRow = fromWS.UsedRange.Row + fromWS.UsedRange.RowCount - 1;//from
            // rowFromNhanCong is subtracted from a source row index when computing its target
            // position: 1 when the whole used range is pasted, 3 when the copy starts at the used
            // range's third row.
            int rowFromNhanCong = 1;
            if (0 < iHMIndex)
            {
                rowFromNhanCong = 3;
            }

            #region MapCut_Vitri588

            // The map is built before rowIndex advances, so its values refer to this block's
            // start. Zero-based rows 5 up to, but excluding, maxRow are scanned; the last used row
            // is never mapped.
            for (int i = 5; i < maxRow; i++)
            {
                // The key joins the text of columns B, C and D with no separator and then appends
                // iHMIndex; e.g. "X", null and "12" with iHMIndex 2 give "X122". Rows with all
                // three empty are skipped, and for a repeated key only the first row is kept.
                string ma = fromWS.Cells[i, 1].Value?.ToString() + fromWS.Cells[i, 2].Value?.ToString() + fromWS.Cells[i, 3].Value?.ToString();
                if (!string.IsNullOrEmpty(ma))
                {
                    ma += iHMIndex.ToString();
                    if (!CuocOto588_VTMap.ContainsKey(ma))
                    {
                        // With the used range starting at A1, the value is the zero-based target
                        // row the source row lands on: rowIndex 10, i 5 and iHMIndex 0 give 14,
                        // one-based row 15. With iHMIndex 1 the same row gives 12, since the paste
                        // begins two source rows lower.
                        CuocOto588_VTMap.Add(ma, rowIndex + i - rowFromNhanCong);
                    }
                }
            }
            #endregion

            Hashtable formulaByAddress = getListFormula(fromWS);

            var toWS = ToWB.Worksheets[toSheetName];
            if (toWS == null)
                toWS = ToWB.Worksheets.Add();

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
            #region Copy
            //khac cho nay
            if (iHMIndex == 0)
            {
                fromWS.UsedRange.Copy(toWS.Range["A" + rowIndex.ToString()]);
            }
            else
            {
                IRange source = fromWS.UsedRange;
                // An IRange indexer is relative to that range's top-left cell, so this takes the
                // used range's third row through its last, columns A to AQ only; 40 used rows give
                // "A3:AQ40", 38 rows.
                source = source["A3:AQ" + source.RowCount.ToString()];
                source.Copy(toWS.Range["A" + rowIndex.ToString()]);
            }

            int maxCol = fromWS.UsedRange.Column + fromWS.UsedRange.ColumnCount - 1; //from
            maxRow = fromWS.UsedRange.Row + fromWS.UsedRange.RowCount - 1;  //from
            // Looks for the end of the table: the first row from 5 on where column M is empty and
            // columns A to J are all empty. If none is found, maxRow stays at the last used row.
            for (int i = 5; i <= maxRow; i++)
            {
                var c = fromWS.Cells[i, 12].Value;
                if (null != c && !string.IsNullOrEmpty(c.ToString()))
                    continue;

                bool check = true;
                for (int j = 0; j < 10; j++)
                {
                    c = fromWS.Cells[i, j].Value;
                    if (null != c && !string.IsNullOrEmpty(c.ToString()))
                    {
                        check = false;
                        break;
                    }
                }
                if (check == true)
                {
                    // Example: a blank row at i 20 gives maxRow 20 + 4 - 1 = 23 with iHMIndex 0,
                    // or 21 with iHMIndex 1. This maxRow limits the row-height loop and the
                    // rowIndex advance.
                    maxRow = i + 4 - rowFromNhanCong;
                    break;//end sxd
                }
            }

            // firstRow is the zero-based source row that lands at rowIndex. Example: a used range
            // at row 0, iHMIndex 1 and rowIndex 10 give firstRow 2 and rowOffset 7, so source row
            // 2 goes to target row 9, one-based 10.
            int firstRow = fromWS.UsedRange.Row + rowFromNhanCong - 1;
            int rowOffset = rowIndex - 1 - firstRow;
            rowIndex = rowIndex + maxRow;
            #endregion
            #region ColWidth and RowHeight
            for (int i = 0; i <= maxCol; i++)//tu 0 la do co gan usedrange
            {
                IRange col = toWS.Cells[0, i].EntireColumn;
                col.Hidden = fromWS.Range[col.Address].EntireColumn.Hidden;
                col.ColumnWidth = fromWS.Range[col.Address].EntireColumn.ColumnWidth;
            }

            for (int i = firstRow; i <= maxRow; i++)//tu dong dau usedrange
            {
                IRange row = toWS.Cells[i + rowOffset, 0].EntireRow;
                row.Hidden = fromWS.Cells[i, 0].EntireRow.Hidden;
                row.RowHeight = fromWS.Cells[i, 0].EntireRow.RowHeight;
            }
            #endregion
            #region AddFormullarRange
            try
            {
                ToWB.WorkbookSet.GetLock();
                foreach (string addr in formulaByAddress.Keys)
                {
                    // Formulas above firstRow were not pasted and are skipped; every formula from
                    // firstRow down is written, including any below the computed maxRow.
                    if (toWS.Cells[addr].Row < firstRow)
                        continue;
                    try
                    {
                        toWS.Cells[addr].Offset(rowOffset, 0).Formula = formulaByAddress[addr]?.ToString() ?? "";
                    }
                    catch (Exception e)
                    {
                        mEEr.Report(e, "mSGFuncs._CopySheet2WB", "");
                        return false;
                    }
                }
            }
            finally
            {
                ToWB.WorkbookSet.ReleaseLock();
            }
            #endregion
            #region PageSetup
            IPageSetup toPS = ToWB.Worksheets[toSheetName].PageSetup;
            toPS.Orientation = fromWS.PageSetup.Orientation;
            toPS.PaperSize = PaperSize.A4;
            toPS.Zoom = fromWS.PageSetup.Zoom;
            toPS.LeftMargin = fromWS.PageSetup.LeftMargin;
            toPS.RightMargin = fromWS.PageSetup.RightMargin;
            toPS.PrintArea = fromWS.PageSetup.PrintArea;
            #endregion
            return true;
        }




        public static bool AppendSheet2WBTC(int iHMIndex, Hashtable Cuoc_VTMap,
            IWorksheet fromWS, string toSheetName, ref IWorkbook ToWB, ref int rowIndex)
        {
            try
            {
                return _AppendSheet2WBTC(iHMIndex, Cuoc_VTMap, fromWS, toSheetName, ref ToWB, ref rowIndex);
            }
            catch (Exception ex) { return false; }
        }


        static bool _AppendSheet2WBTC(int iHMIndex, Hashtable Cuoc_VTMap, IWorksheet fromWS, string toSheetName, ref IWorkbook ToWB, ref int rowIndex)
        {

            if (fromWS == null)
                return false;

            int maxRow = fromWS.UsedRange.Row + fromWS.UsedRange.RowCount - 1;//from
            int rowFromNhanCong = 1;
            if (0 < iHMIndex)
            {
                // 8 matches a paste starting at the used range's eighth row (the "A8" range
                // below): with the used range at A1, source row i lands on target row rowIndex + i
                // - 8.
                rowFromNhanCong = 8;
            }

            #region MapCut_Vitri588

            // Same key rule as the 588 variant, feeding Cuoc_VTMap, from row 11 up to but
            // excluding maxRow.
            for (int i = 11; i < maxRow; i++)
            {
                string ma = fromWS.Cells[i, 1].Value?.ToString() + fromWS.Cells[i, 2].Value?.ToString() + fromWS.Cells[i, 3].Value?.ToString();
                if (!string.IsNullOrEmpty(ma))
                {
                    ma += iHMIndex.ToString();
                    if (!Cuoc_VTMap.ContainsKey(ma))
                    {
                        Cuoc_VTMap.Add(ma, rowIndex + i - rowFromNhanCong);
                    }
                }
            }
            #endregion

            Hashtable formulaByAddress = getListFormula(fromWS);

            var toWS = ToWB.Worksheets[toSheetName];
            if (toWS == null)
                toWS = ToWB.Worksheets.Add();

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
            #region Copy
            //khac cho nay
            if (iHMIndex == 0)
            {
                fromWS.UsedRange.Copy(toWS.Range["A" + rowIndex.ToString()]);
            }
            else
            {
                IRange source = fromWS.UsedRange;
                source = source["A8:AQ" + source.RowCount.ToString()];
                source.Copy(toWS.Range["A" + rowIndex.ToString()]);
            }

            int maxCol = fromWS.UsedRange.Column + fromWS.UsedRange.ColumnCount - 1; //from
            maxRow = fromWS.UsedRange.Row + fromWS.UsedRange.RowCount - 1;  //from

            for (int i = 11; i <= maxRow; i++)
            {
                var c = fromWS.Cells[i, 8].Value;
                if(null != c && !string.IsNullOrEmpty(c.ToString()))
                    continue;

                bool check = true;
                for (int j = 0; j < 10; j++)
                {
                    c = fromWS.Cells[i, j].Value;
                    if (null != c && !string.IsNullOrEmpty(c.ToString()))
                    {
                        check = false;
                        break;
                    }                    
                }
                if ( check == true )
                {
                    // Example: a blank row at i 30 gives maxRow 30 + 1 - 8 = 23 with iHMIndex 1,
                    // or 30 with iHMIndex 0; the added term is 1 here, not 4 as in the 588
                    // variant.
                    maxRow = i + 1 - rowFromNhanCong;
                    break;//end of table
                }
            }

            // firstRow is the used range's first row, or seven rows below it when iHMIndex is
            // above 0; a used range at row 0 gives 7, and rowIndex 10 then gives rowOffset 2.
            int firstRow = fromWS.UsedRange.Row + rowFromNhanCong - 1;
            int rowOffset = rowIndex - 1 - firstRow;
            rowIndex = rowIndex + maxRow;
            #endregion
            #region ColWidth and RowHeight
            for (int i = 0; i <= maxCol; i++)//tu 0 la do co gan usedrange
            {
                IRange col = toWS.Cells[0, i].EntireColumn;
                col.Hidden = fromWS.Range[col.Address].EntireColumn.Hidden;
                col.ColumnWidth = fromWS.Range[col.Address].EntireColumn.ColumnWidth;
            }

            for (int i = firstRow; i <= maxRow; i++)//tu dong dau usedrange
            {
                IRange row = toWS.Cells[i + rowOffset, 0].EntireRow;
                row.Hidden = fromWS.Cells[i, 0].EntireRow.Hidden;
                row.RowHeight = fromWS.Cells[i, 0].EntireRow.RowHeight;
            }
            #endregion
            #region AddFormullarRange
            try
            {
                ToWB.WorkbookSet.GetLock();
                foreach (string addr in formulaByAddress.Keys)
                {
                    if (toWS.Cells[addr].Row < firstRow)
                        continue;
                    try
                    {
                        toWS.Cells[addr].Offset(rowOffset, 0).Formula = formulaByAddress[addr]?.ToString() ?? "";
                    }
                    catch (Exception e)
                    {
                        mEEr.Report(e, "mSGFuncs._CopySheet2WB", "");
                        return false;
                    }
                }
            }
            finally
            {
                ToWB.WorkbookSet.ReleaseLock();
            }
            #endregion
            #region PageSetup
            IPageSetup toPS = ToWB.Worksheets[toSheetName].PageSetup;
            toPS.Orientation = fromWS.PageSetup.Orientation;
            toPS.PaperSize = PaperSize.A4;
            toPS.Zoom = fromWS.PageSetup.Zoom;
            toPS.LeftMargin = fromWS.PageSetup.LeftMargin;
            toPS.RightMargin = fromWS.PageSetup.RightMargin;
            toPS.PrintArea = fromWS.PageSetup.PrintArea;
            #endregion
            return true;
        }

        /// <summary>
        /// Collects each formula whose text contains "!" from row 0 and column 0 through the last
        /// used row and column, keyed by the string from IRange.Address. Each cell is visited once,
        /// so Hashtable.Add never sees a duplicate key; the work grows with rows times columns up
        /// to the used range's far corner.
        /// </summary>
        static System.Collections.Hashtable getListFormula(IWorksheet fromWS)
        {
            int maxCol = fromWS.UsedRange.Column + fromWS.UsedRange.ColumnCount - 1; //from
            int maxRow = fromWS.UsedRange.Row + fromWS.UsedRange.RowCount - 1;  //from
            System.Collections.Hashtable formulaByAddress = new System.Collections.Hashtable();
            for (int row = 0; row <= maxRow; row++)
            {
                for (int col = 0; col <= maxCol; col++)//Range xay ra tren cac cot AB then quet theo cot
                {
                    IRange cell = fromWS.Cells[row, col];
                    if (cell.HasFormula == true && cell.Formula.Contains("!") == true)
                    {
                        formulaByAddress.Add(cell.Address, cell.Formula);
                    }
                }
            }
            return formulaByAddress;
        }

        /// <summary>
        /// Saves in Excel 97-2003 format (FileFormat.Excel8), so the bytes are an .xls image bound
        /// by that format's limits, such as 65,536 rows.
        /// </summary>
        public static byte[] Workbook_To_Bytes(SpreadsheetGear.IWorkbook wb)
        {
            // Both byte helpers use this same file name in the folder from ZentaLio.PathData().
            string f = ZentaLio.PathData() + "tmp.xls";
            wb.SaveAs(f, SpreadsheetGear.FileFormat.Excel8);
            byte[] b = File.ReadAllBytes(f);

            // If SaveAs or the read throws, the delete is skipped and the exception goes to the
            // caller.
            File.Delete(f);
            return b;
        }

        public static SpreadsheetGear.IWorkbook Workbook_From_Bytes(byte[] b)
        {
            // WriteAllBytes replaces any existing file of that name before loading.
            string f = ZentaLio.PathData() + "tmp.xls";
            File.WriteAllBytes(f, b);

            // The culture starts from en-US but uses a decimal comma, a dot as group separator and
            // ";" as list separator, and is passed to GetWorkbook as the workbook's culture.
            System.Globalization.CultureInfo ci = new System.Globalization.CultureInfo("en-US");
            ci.NumberFormat.NumberDecimalSeparator = ",";
            ci.NumberFormat.NumberGroupSeparator = ".";
            ci.NumberFormat.NegativeSign = "-";
            ci.TextInfo.ListSeparator = ";";
            SpreadsheetGear.IWorkbook wb = SpreadsheetGear.Factory.GetWorkbook(f, ci);
            // The file is deleted only after a successful load; if GetWorkbook throws, the file
            // stays and the exception goes to the caller.
            File.Delete(f);
            return wb;
        }
    }
}
