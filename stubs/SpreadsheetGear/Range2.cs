// Stand-in for SpreadsheetGear (not served by NuGet): formats, merges, inserted/deleted rows and copies of ranges on NPOI.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using NPOI.SS.UserModel;
using NPOI.SS.Util;
using N = NPOI.SS.UserModel;

namespace SpreadsheetGear
{
    internal sealed partial class Rng
    {
        // ---- formats
        internal StyleKey Key
        {
            get
            {
                var c = GetCell(R1, C1, false);
                if (c != null) return B.KeyOf(c.CellStyle);
                var row = S.GetRow(R1);
                if (row != null && row.IsFormatted) return B.KeyOf(row.RowStyle);
                return B.KeyOf(S.GetColumnStyle(C1));
            }
        }
        void SetStyle(N.ICell c, Action<StyleKey> f) { var k = B.KeyOf(c.CellStyle).Clone(); f(k); c.CellStyle = B.StyleFor(k); }
        internal void Mutate(Action<StyleKey, int, int> f)
        {
            // For whole columns this stub sets column styles only up to column index 255. For
            // whole rows over 10000 rows long, it stops one row past the last used row.
            // SpreadsheetGear formats the entire range.
            if (AllRows)
                for (int c = C1; c <= Math.Min(C2, Math.Max(C1, 255)); c++)
                {
                    var k = B.KeyOf(S.GetColumnStyle(c)).Clone(); f(k, -1, c); S.SetDefaultColumnStyle(c, B.StyleFor(k));
                }
            else if (AllCols)
                for (int r = R1, last = RowCount <= 10000 ? R2 : Math.Min(R2, Math.Max(S.LastRowNum + 1, R1)); r <= last; r++)
                {
                    var row = GetRow(r, true);
                    var k = B.KeyOf(row.IsFormatted ? row.RowStyle : null).Clone(); f(k, r, -1); row.RowStyle = B.StyleFor(k);
                }
            foreach (var c in All()) { int r = c.RowIndex, cc = c.ColumnIndex; SetStyle(c, k => f(k, r, cc)); }
            B.Changed();
        }
        internal void Mutate(Action<StyleKey> f) { Mutate((k, r, c) => f(k)); }

        public string NumberFormat { get { return Key.Format; } set { Mutate(k => k.Format = string.IsNullOrEmpty(value) ? "General" : value); } }
        public IFont Font => new FontOf(this);
        public IInterior Interior => new InteriorOf(this);
        public IBorders Borders => new BordersOf(this, null);
        public IValidation Validation => new ValidationOf(this);
        public HAlign HorizontalAlignment
        {
            get
            {
                switch (Key.HA) { case N.HorizontalAlignment.Left: return HAlign.Left; case N.HorizontalAlignment.Center: return HAlign.Center; case N.HorizontalAlignment.Right: return HAlign.Right; case N.HorizontalAlignment.Fill: return HAlign.Fill; case N.HorizontalAlignment.Justify: return HAlign.Justify; case N.HorizontalAlignment.CenterSelection: return HAlign.CenterAcrossSelection; case N.HorizontalAlignment.Distributed: return HAlign.Distributed; }
                return HAlign.General;
            }
            set
            {
                var a = value == HAlign.Left ? N.HorizontalAlignment.Left : value == HAlign.Center ? N.HorizontalAlignment.Center : value == HAlign.Right ? N.HorizontalAlignment.Right : value == HAlign.Fill ? N.HorizontalAlignment.Fill : value == HAlign.Justify ? N.HorizontalAlignment.Justify : value == HAlign.CenterAcrossSelection ? N.HorizontalAlignment.CenterSelection : value == HAlign.Distributed ? N.HorizontalAlignment.Distributed : N.HorizontalAlignment.General;
                Mutate(k => k.HA = a);
            }
        }
        public VAlign VerticalAlignment
        {
            get { switch (Key.VA) { case N.VerticalAlignment.Top: return VAlign.Top; case N.VerticalAlignment.Center: return VAlign.Center; case N.VerticalAlignment.Justify: return VAlign.Justify; case N.VerticalAlignment.Distributed: return VAlign.Distributed; } return VAlign.Bottom; }
            set
            {
                var a = value == VAlign.Top ? N.VerticalAlignment.Top : value == VAlign.Center ? N.VerticalAlignment.Center : value == VAlign.Justify ? N.VerticalAlignment.Justify : value == VAlign.Distributed ? N.VerticalAlignment.Distributed : N.VerticalAlignment.Bottom;
                Mutate(k => k.VA = a);
            }
        }
        public bool WrapText { get { return Key.Wrap; } set { Mutate(k => k.Wrap = value); } }
        public bool Locked { get { return Key.Locked; } set { Mutate(k => k.Locked = value); } }
        public void ClearFormats()
        {
            var k0 = B.KeyOf(null);
            Mutate(k => { var b = k0.Clone(); k.FontName = b.FontName; k.FontSize = b.FontSize; k.Bold = k.Italic = k.Strike = false; k.Underline = 0; k.FontColor = 0; k.Fill = 0; k.HA = b.HA; k.VA = b.VA; k.Wrap = false; k.Format = "General"; k.Locked = true; k.BL = k.BT = k.BR = k.BB = BorderStyle.None; k.CL = k.CT = k.CR = k.CB = 0; });
        }

        // ---- merges
        void RemoveMerges(int r1, int c1, int r2, int c2)
        {
            for (int i = S.NumMergedRegions - 1; i >= 0; i--)
            {
                var m = S.GetMergedRegion(i);
                if (m.FirstRow <= r2 && m.LastRow >= r1 && m.FirstColumn <= c2 && m.LastColumn >= c1) S.RemoveMergedRegion(i);
            }
        }
        public void Merge()
        {
            RemoveMerges(R1, C1, R2, C2);
            if (CellCount > 1) S.AddMergedRegion(new CellRangeAddress(R1, R2, C1, C2));
            B.Changed();
        }
        public void UnMerge() { RemoveMerges(R1, C1, R2, C2); B.Changed(); }

        // ---- rows, columns
        public bool Hidden
        {
            get { return AllRows ? S.IsColumnHidden(C1) : (S.GetRow(R1)?.ZeroHeight ?? false); }
            set
            {
                if (AllRows) { for (int c = C1; c <= C2; c++) S.SetColumnHidden(c, value); B.Changed(); return; }
                for (int r = R1; r <= R2; r++) { if (!value && S.GetRow(r) == null) continue; GetRow(r, true).ZeroHeight = value; }
                B.Changed();
            }
        }
        public double ColumnWidth
        {
            get { return S.GetColumnWidth(C1) / 256.0; }
            set { for (int c = C1; c <= C2; c++) S.SetColumnWidth(c, (int)Math.Round(Math.Max(0, Math.Min(255, value)) * 256)); B.Changed(); }
        }
        public double RowHeight
        {
            get { var row = S.GetRow(R1); return row == null ? S.DefaultRowHeightInPoints : row.HeightInPoints; }
            set { int r2 = AllRows ? Math.Max(S.LastRowNum, R1) : R2; for (int r = R1; r <= r2; r++) GetRow(r, true).HeightInPoints = (float)value; B.Changed(); }
        }
        public double Width { get { double w = 0; for (int c = C1; c <= C2; c++) w += S.GetColumnWidthInPixels(c) * 0.75; return w; } }
        public double Height { get { double h = 0; int r2 = Math.Min(R2, R1 + 65535); for (int r = R1; r <= r2; r++) h += S.GetRow(r)?.HeightInPoints ?? S.DefaultRowHeightInPoints; return h; } }
        public void AutoFit()
        {
            // Column fitting is left to NPOI, with its errors swallowed. Rows are not measured at
            // all: their height is set to -1, which NPOI takes as the default height.
            // SpreadsheetGear, by contrast, fits rows to their content.
            if (AllRows) { for (int c = C1; c <= C2; c++) try { S.AutoSizeColumn(c, true); } catch { } }
            else for (int r = R1; r <= Math.Min(R2, S.LastRowNum); r++) { var row = S.GetRow(r); if (row != null) row.Height = -1; }
        }

        // Moves the block of cells [r1..r2, c1..c2] by dr rows and dc columns (values, formulas as written, formats), clearing where it was.
        void MoveCells(int r1, int c1, int r2, int c2, int dr, int dc)
        {
            var src = new Rng(WS, r1, c1, r2, c2);
            var snap = new List<N.ICell>(src.Existing());
            var data = snap.ConvertAll(c => new CellCopy(this, c));
            foreach (var c in snap) c.Row.RemoveCell(c);
            foreach (var d in data) d.WriteTo(this, d.Row + dr, d.Col + dc, 0, 0, true);
        }
        public void Insert(InsertShiftDirection shift)
        {
            if (shift == InsertShiftDirection.Down)
            {
                int n = RowCount, last = S.LastRowNum;
                if (AllCols)
                {
                    if (R1 <= last) S.ShiftRows(R1, last, n, true, false);
                    var above = S.GetRow(R1 - 1);
                    if (above != null)
                        for (int r = R1; r < R1 + n; r++)
                        {
                            var row = GetRow(r, true); row.Height = above.Height;
                            if (above.IsFormatted) row.RowStyle = above.RowStyle;
                            foreach (N.ICell c in above) row.CreateCell(c.ColumnIndex).CellStyle = c.CellStyle;
                        }
                }
                else if (R1 <= last) MoveCells(R1, C1, last, C2, n, 0);
            }
            else
            {
                int n = ColumnCount;
                int lastCol = 0; foreach (N.IRow row in S) lastCol = Math.Max(lastCol, row.LastCellNum);
                if (C1 < lastCol) MoveCells(AllRows ? 0 : R1, C1, AllRows ? Math.Max(0, S.LastRowNum) : R2, lastCol, 0, n);
                if (AllRows) for (int c = lastCol + n; c >= C1 + n; c--) S.SetColumnWidth(c, S.GetColumnWidth(c - n));
            }
            B.Changed();
        }
        public void Insert() { Insert(AllRows ? InsertShiftDirection.Right : InsertShiftDirection.Down); }
        public void Delete(DeleteShiftDirection shift)
        {
            if (shift == DeleteShiftDirection.Up)
            {
                int n = RowCount, last = S.LastRowNum;
                if (AllCols)
                {
                    for (int i = S.NumMergedRegions - 1; i >= 0; i--) { var m = S.GetMergedRegion(i); if (m.FirstRow >= R1 && m.LastRow <= R2) S.RemoveMergedRegion(i); }
                    for (int r = R1; r <= Math.Min(R2, last); r++) { var row = S.GetRow(r); if (row != null) S.RemoveRow(row); }
                    if (R2 < last) S.ShiftRows(R2 + 1, last, -n, true, false);
                }
                else
                {
                    foreach (var c in new List<N.ICell>(Existing())) c.Row.RemoveCell(c);
                    if (R2 < last) MoveCells(R2 + 1, C1, last, C2, -n, 0);
                }
            }
            else
            {
                int n = ColumnCount;
                foreach (var c in new List<N.ICell>(Existing())) c.Row.RemoveCell(c);
                int lastCol = 0; foreach (N.IRow row in S) lastCol = Math.Max(lastCol, row.LastCellNum);
                if (C2 + 1 < lastCol) MoveCells(AllRows ? 0 : R1, C2 + 1, AllRows ? Math.Max(0, S.LastRowNum) : R2, lastCol, 0, -n);
                if (AllRows) for (int c = C1; c < lastCol; c++) S.SetColumnWidth(c, S.GetColumnWidth(c + n));
            }
            B.Changed();
        }
        public void Delete() { Delete(AllRows ? DeleteShiftDirection.Left : DeleteShiftDirection.Up); }

        // ---- clear
        public void Clear() { ClearContents(); ClearFormats(); }
        public void ClearContents()
        {
            foreach (var c in new List<N.ICell>(Existing())) { if (c.CellType == CellType.Formula) c.SetCellType(CellType.Blank); c.SetBlank(); }
            B.Changed();
        }
        public void ClearComments() { foreach (var c in Existing()) if (c.CellComment != null) c.RemoveCellComment(); }
        public void ClearOutline()
        {
            try { if (AllRows) S.UngroupColumn(C1, C2); else S.UngroupRow(R1, Math.Min(R2, Math.Max(R1, S.LastRowNum))); } catch { }
        }
        public IFormatConditions FormatConditions => new FormatConditionsOf(this);
        public IComment Comment { get { var c = GetCell(R1, C1, false); return c?.CellComment == null ? null : new CommentOf(c); } }

        // ---- copy
        public void Copy(IRange destination) { Copy(destination, PasteType.All, PasteOperation.None, false, false); }
        /// <summary>
        /// The pasteOperation, skipBlanks and transpose arguments are ignored in this stub, and
        /// merges are copied only with PasteType.All. SpreadsheetGear, unlike this stub, combines
        /// values by the paste operation, leaves destination cells under blank source cells as they
        /// were, and swaps rows with columns when transpose is set.
        /// </summary>
        public void Copy(IRange destination, PasteType pasteType, PasteOperation pasteOperation, bool skipBlanks, bool transpose)
        {
            var d = (Rng)destination;
            CopyTo(d.WS, d.R1, d.C1, pasteType == PasteType.All, pasteType);
        }
        internal void CopyTo(Worksheet to, int tr, int tc, bool merges, PasteType what = PasteType.All)
        {
            int dr = tr - R1, dc = tc - C1;
            var data = new List<CellCopy>();
            foreach (var c in Existing()) data.Add(new CellCopy(this, c));
            var dest = new Rng(to, tr, tc, Math.Min(to.B.MaxRow, tr + RowCount - 1), Math.Min(to.B.MaxCol, tc + ColumnCount - 1));
            if (what == PasteType.All || what == PasteType.Values || what == PasteType.Formulas)
                foreach (var c in new List<N.ICell>(dest.Existing())) if (!data.Exists(x => x.Row + dr == c.RowIndex && x.Col + dc == c.ColumnIndex)) c.Row.RemoveCell(c);
            foreach (var x in data) x.WriteTo(dest, x.Row + dr, x.Col + dc, dr, dc, to.B == B, what);
            if (merges)
            {
                dest.RemoveMerges(dest.R1, dest.C1, dest.R2, dest.C2);
                for (int i = 0; i < S.NumMergedRegions; i++)
                {
                    var m = S.GetMergedRegion(i);
                    if (m.FirstRow >= R1 && m.LastRow <= R2 && m.FirstColumn >= C1 && m.LastColumn <= C2)
                        to.S.AddMergedRegion(new CellRangeAddress(m.FirstRow + dr, m.LastRow + dr, m.FirstColumn + dc, m.LastColumn + dc));
                }
            }
            to.B.Changed();
        }

        // ---- selection
        public void Select() { WS.Select(); WS.Selection = new Rng(WS, R1, C1, R2, C2); }

        public IRange Resize(int rowSize, int columnSize) => new Rng(WS, R1, C1, R1 + rowSize - 1, C1 + columnSize - 1);
        public IRange Find(object what, IRange after, FindLookIn lookIn, LookAt lookAt, SearchOrder searchOrder, SearchDirection searchDirection, bool matchCase)
        {
            string w = Convert.ToString(what, B.Culture) ?? "";
            var cmp = matchCase ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
            var cells = new List<N.ICell>(Existing());
            if (searchOrder == SearchOrder.ByColumns) cells.Sort((a, b) => a.ColumnIndex != b.ColumnIndex ? a.ColumnIndex.CompareTo(b.ColumnIndex) : a.RowIndex.CompareTo(b.RowIndex));
            if (searchDirection == SearchDirection.Previous) cells.Reverse();
            // The search starts with the cell that follows "after" (the range's first cell when none is given) and wraps round.
            var af = (Rng)after;
            int ar = af?.R1 ?? R1, ac = af?.C1 ?? C1;
            bool byCols = searchOrder == SearchOrder.ByColumns, back = searchDirection == SearchDirection.Previous;
            Func<N.ICell, bool> isAfter = c =>
            {
                int d = byCols ? (c.ColumnIndex != ac ? c.ColumnIndex.CompareTo(ac) : c.RowIndex.CompareTo(ar)) : (c.RowIndex != ar ? c.RowIndex.CompareTo(ar) : c.ColumnIndex.CompareTo(ac));
                return back ? d < 0 : d > 0;
            };
            int start = cells.FindIndex(c => isAfter(c));
            if (start < 0) start = 0;
            for (int n = 0; n < cells.Count; n++)
            {
                var c = cells[(start + n) % cells.Count];
                string t = lookIn == FindLookIn.Formulas ? FormulaOf(c) : Convert.ToString(CellValue(c), B.Culture) ?? "";
                if (lookAt == LookAt.Whole ? string.Equals(t, w, cmp) : t.IndexOf(w, cmp) >= 0) return new Rng(WS, c.RowIndex, c.ColumnIndex, c.RowIndex, c.ColumnIndex);
            }
            return null;
        }
        public IEnumerator GetEnumerator()
        {
            if (_mode == 1) { for (int r = R1; r <= R2; r++) yield return new Rng(WS, r, C1, r, C2); yield break; }
            if (_mode == 2) { for (int c = C1; c <= C2; c++) yield return new Rng(WS, R1, c, R2, c); yield break; }
            for (int r = R1; r <= R2; r++) for (int c = C1; c <= C2; c++) yield return new Rng(WS, r, c, r, c);
        }
    }

    // One cell's content and format, read before a copy or a move writes anything.
    internal sealed class CellCopy
    {
        internal readonly int Row, Col; readonly object _value; readonly string _formula; readonly StyleKey _key; readonly ICellStyle _style; readonly Workbook _from; readonly int _sheet;
        internal CellCopy(Rng r, N.ICell c)
        {
            Row = c.RowIndex; Col = c.ColumnIndex; _from = r.WS.B; _sheet = r.WS.Index; _style = c.CellStyle; _key = _from.KeyOf(c.CellStyle);
            if (c.CellType == CellType.Formula) { _formula = c.CellFormula; _value = ((Rng)r[0, 0].Worksheet.Cells[Row, Col]).Value; }
            else _value = ((Rng)r.WS.Cells[Row, Col]).Value;
        }
        internal void WriteTo(Rng dest, int row, int col, int dr, int dc, bool sameBook, PasteType what = PasteType.All)
        {
            if (row < 0 || col < 0 || row > dest.WS.B.MaxRow || col > dest.WS.B.MaxCol) return;
            var c = dest.GetCell(row, col, true);
            if (what == PasteType.All || what == PasteType.Formats) c.CellStyle = sameBook ? _style : dest.WS.B.StyleFor(_key);
            if (what == PasteType.Formats) return;
            if (_formula != null && what != PasteType.Values)
            {
                try
                {
                    string f = Formulas.Shift(_formula, _from, _sheet, dr, dc);
                    c.SetCellFormula(f);
                    return;
                }
                catch { }
            }
            dest.SetCellValue(c, _value);
        }
    }
}
