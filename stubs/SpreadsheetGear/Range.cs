// Stand-in for SpreadsheetGear (not served by NuGet): cell ranges on NPOI (0-based rows and columns, like the callers use).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using NPOI.SS.UserModel;
using NPOI.SS.Util;
using N = NPOI.SS.UserModel;

namespace SpreadsheetGear
{
    internal sealed partial class Rng : IRange
    {
        internal readonly Worksheet WS;
        internal readonly int R1, C1, R2, C2;
        readonly int _mode; // 0 cells, 1 rows, 2 columns

        internal Rng(Worksheet ws, int r1, int c1, int r2, int c2, int mode = 0)
        {
            WS = ws; R1 = Math.Min(r1, r2); R2 = Math.Max(r1, r2); C1 = Math.Min(c1, c2); C2 = Math.Max(c1, c2); _mode = mode;
        }
        Workbook B => WS.B;
        N.ISheet S => WS.S;
        bool AllRows => R1 == 0 && R2 >= B.MaxRow;
        bool AllCols => C1 == 0 && C2 >= B.MaxCol;

        // ---- addresses
        internal static string ColName(int c) { string s = ""; c++; while (c > 0) { int m = (c - 1) % 26; s = (char)('A' + m) + s; c = (c - 1) / 26; } return s; }
        static bool ParseCell(string a, out int r, out int c)
        {
            r = -1; c = -1; a = a.Replace("$", "").Trim().ToUpperInvariant();
            int i = 0, col = 0;
            while (i < a.Length && a[i] >= 'A' && a[i] <= 'Z') { col = col * 26 + (a[i] - 'A' + 1); i++; }
            string rest = a.Substring(i);
            int row = 0;
            if (rest.Length > 0 && !int.TryParse(rest, NumberStyles.None, CultureInfo.InvariantCulture, out row)) return false;
            if (i == 0 && rest.Length == 0) return false;
            c = col - 1; r = rest.Length == 0 ? -1 : row - 1;
            return true;
        }
        // Reads "A1", "$A$1:$B$2", "A:C", "3:5" (and "Sheet!A1") relative to this range's first cell.
        internal Rng Parse(string address)
        {
            if (address == null) throw new ArgumentNullException(nameof(address));
            string a = address.Trim();
            if (a.StartsWith("=")) a = a.Substring(1);
            Worksheet ws = WS; int br = R1, bc = C1;
            int bang = a.LastIndexOf('!');
            if (bang >= 0)
            {
                string sn = a.Substring(0, bang).Trim('\'');
                ws = (Worksheet)((IWorkbook)B).Worksheets[sn] ?? WS; a = a.Substring(bang + 1); br = 0; bc = 0;
            }
            int comma = a.IndexOf(',');
            // Only the first area of a comma-separated address is kept, so "A1,C3" gives A1 alone;
            // SpreadsheetGear gives a range of several areas for such an address.
            if (comma >= 0) a = a.Substring(0, comma);
            string[] p = a.Split(':');
            if (!ParseCell(p[0], out int r1, out int c1) || !ParseCell(p.Length > 1 ? p[1] : p[0], out int r2, out int c2))
            {
                var n = B.W.GetName(address);
                if (n != null) { var rr = (Rng)new NameOf(B, n).RefersToRange; if (rr != null) return rr; }
                throw new ArgumentException("Invalid address: " + address);
            }
            if (c1 < 0 && c2 < 0) { c1 = 0; c2 = B.MaxCol - bc; }
            if (r1 < 0 && r2 < 0) { r1 = 0; r2 = B.MaxRow - br; }
            if (r1 < 0) r1 = r2; if (r2 < 0) r2 = r1; if (c1 < 0) c1 = c2; if (c2 < 0) c2 = c1;
            return new Rng(ws, br + r1, bc + c1, Math.Min(B.MaxRow, br + r2), Math.Min(B.MaxCol, bc + c2));
        }

        public IRange this[int row, int column] => new Rng(WS, R1 + row, C1 + column, R1 + row, C1 + column);
        public IRange this[int row, int column, int row2, int column2] => new Rng(WS, R1 + row, C1 + column, R1 + row2, C1 + column2);
        public IRange this[string address] => Parse(address);
        public IRange Cells => new Rng(WS, R1, C1, R2, C2);
        public IRange Range => Cells;
        public IRange Self => this;
        public int Count => _mode == 1 ? RowCount : _mode == 2 ? ColumnCount : CellCount;
        public IRange Rows => new Rng(WS, R1, C1, R2, C2, 1);
        public IRange Columns => new Rng(WS, R1, C1, R2, C2, 2);
        public IRange EntireRow => new Rng(WS, R1, 0, R2, B.MaxCol);
        public IRange EntireColumn => new Rng(WS, 0, C1, B.MaxRow, C2);
        public IRange MergeArea
        {
            get
            {
                var m = MergedAt(R1, C1);
                return m == null ? new Rng(WS, R1, C1, R1, C1) : new Rng(WS, m.FirstRow, m.FirstColumn, m.LastRow, m.LastColumn);
            }
        }
        public IRange EntireMergeArea
        {
            get
            {
                int r1 = R1, c1 = C1, r2 = R2, c2 = C2;
                for (int i = 0; i < S.NumMergedRegions; i++)
                {
                    var m = S.GetMergedRegion(i);
                    if (m.FirstRow <= R2 && m.LastRow >= R1 && m.FirstColumn <= C2 && m.LastColumn >= C1)
                    { r1 = Math.Min(r1, m.FirstRow); r2 = Math.Max(r2, m.LastRow); c1 = Math.Min(c1, m.FirstColumn); c2 = Math.Max(c2, m.LastColumn); }
                }
                return new Rng(WS, r1, c1, r2, c2);
            }
        }
        CellRangeAddress MergedAt(int r, int c)
        {
            for (int i = 0; i < S.NumMergedRegions; i++) { var m = S.GetMergedRegion(i); if (m.IsInRange(r, c)) return m; }
            return null;
        }

        bool Filled(int r, int c) { var x = GetCell(r, c, false); return x != null && x.CellType != CellType.Blank && !(x.CellType == CellType.String && x.StringCellValue.Length == 0); }
        IRange End(int dr, int dc)
        {
            int r = R1, c = C1;
            bool Inside(int rr, int cc) => rr >= 0 && cc >= 0 && rr <= B.MaxRow && cc <= B.MaxCol;
            int last = Math.Max(S.LastRowNum, 0);
            if (dr > 0 && r > last) return new Rng(WS, B.MaxRow, c, B.MaxRow, c);
            if (dr < 0 && r > last + 1) r = last + 1;
            if (Inside(r + dr, c + dc) && Filled(r, c) && Filled(r + dr, c + dc))
            {
                while (Inside(r + dr, c + dc) && Filled(r + dr, c + dc)) { r += dr; c += dc; }
            }
            else
            {
                r += dr; c += dc;
                while (Inside(r, c) && !Filled(r, c)) { if (dr > 0 && r > last) { r = B.MaxRow; break; } r += dr; c += dc; }
                if (!Inside(r, c)) { r = Math.Max(0, Math.Min(B.MaxRow, r)); c = Math.Max(0, Math.Min(B.MaxCol, c)); }
            }
            return new Rng(WS, r, c, r, c);
        }
        public IRange EndUp => End(-1, 0);
        public IRange Offset(int rowOffset, int columnOffset) => new Rng(WS, R1 + rowOffset, C1 + columnOffset, R2 + rowOffset, C2 + columnOffset);
        public IWorksheet Worksheet => WS;
        public int Row => R1;
        public int Column => C1;
        public int RowCount => R2 - R1 + 1;
        public int ColumnCount => C2 - C1 + 1;
        public int CellCount => RowCount * ColumnCount;
        public string Address
        {
            get
            {
                if (AllCols) return "$" + (R1 + 1) + ":$" + (R2 + 1);
                if (AllRows) return "$" + ColName(C1) + ":$" + ColName(C2);
                string a = "$" + ColName(C1) + "$" + (R1 + 1);
                return R1 == R2 && C1 == C2 ? a : a + ":$" + ColName(C2) + "$" + (R2 + 1);
            }
        }

        // ---- cells
        internal N.IRow GetRow(int r, bool create) { var row = S.GetRow(r); if (row == null && create) row = S.CreateRow(r); return row; }
        internal N.ICell GetCell(int r, int c, bool create)
        {
            var row = GetRow(r, create); if (row == null) return null;
            var cell = row.GetCell(c);
            if (cell == null && create)
            {
                cell = row.CreateCell(c);
                var st = row.IsFormatted ? row.RowStyle : S.GetColumnStyle(c);
                if (st != null) cell.CellStyle = st;
            }
            return cell;
        }
        // Existing cells of the range, row by row (only those NPOI holds).
        internal IEnumerable<N.ICell> Existing()
        {
            int last = Math.Min(R2, S.LastRowNum);
            for (int r = R1; r <= last; r++)
            {
                var row = S.GetRow(r); if (row == null || row.FirstCellNum < 0) continue;
                int c2 = Math.Min(C2, row.LastCellNum - 1);
                for (int c = Math.Max(C1, row.FirstCellNum); c <= c2; c++) { var x = row.GetCell(c); if (x != null) yield return x; }
            }
        }
        // Every cell of the range, created where missing; a whole-row or whole-column range gives the existing ones.
        internal IEnumerable<N.ICell> All()
        {
            // Ranges of over 2,000,000 cells, like whole rows or columns, also yield only the
            // cells that already exist. Setting Value or Formula on them therefore leaves missing
            // cells empty, whereas SpreadsheetGear writes every cell of the range.
            if (AllRows || AllCols || (long)RowCount * ColumnCount > 2000000) { foreach (var x in Existing()) yield return x; yield break; }
            for (int r = R1; r <= R2; r++) for (int c = C1; c <= C2; c++) yield return GetCell(r, c, true);
        }

        object CellValue(N.ICell c)
        {
            if (c == null) return null;
            switch (c.CellType)
            {
                case CellType.Numeric: return c.NumericCellValue;
                case CellType.String: return c.StringCellValue.Length == 0 ? null : c.StringCellValue;
                case CellType.Boolean: return c.BooleanCellValue;
                case CellType.Error: return FormulaError.ForInt(c.ErrorCellValue).String;
                case CellType.Formula:
                    try
                    {
                        var v = B.Evaluator.Evaluate(c);
                        if (v == null) return null;
                        switch (v.CellType)
                        {
                            case CellType.Numeric: return v.NumberValue;
                            case CellType.String: return v.StringValue;
                            case CellType.Boolean: return v.BooleanValue;
                            case CellType.Error: return Circular(v) ? 0.0 : (object)FormulaError.ForInt(v.ErrorValue).String;
                            default: return null;
                        }
                    }
                    catch
                    {
                        switch (c.CachedFormulaResultType)
                        {
                            case CellType.Numeric: return c.NumericCellValue;
                            case CellType.String: return c.StringCellValue;
                            case CellType.Boolean: return c.BooleanCellValue;
                            default: return null;
                        }
                    }
            }
            return null;
        }
        // NPOI gives a formula that reaches its own cell (and those that read it) its own error "~CIRCULAR~REF~", which
        // Excel has not: there, with no iterative calculation, such a formula gives 0.
        static bool Circular(N.CellValue v) => v != null && v.CellType == CellType.Error && FormulaError.ForInt(v.ErrorValue) == FormulaError.CIRCULAR_REF;
        internal void SetCellValue(N.ICell c, object v)
        {
            if (v is DBNull) v = null;
            if (c.CellType == CellType.Formula) c.SetCellType(CellType.Blank);
            switch (v)
            {
                case null: c.SetBlank(); break;
                case string s: if (s.Length == 0) c.SetBlank(); else c.SetCellValue(s); break;
                case bool b: c.SetCellValue(b); break;
                case DateTime d: c.SetCellValue(d.ToOADate()); if (B.KeyOf(c.CellStyle).Format == "General") SetStyle(c, k => k.Format = "m/d/yyyy"); break;
                case char ch: c.SetCellValue(ch.ToString()); break;
                case IConvertible n:
                    try { c.SetCellValue(Convert.ToDouble(n, CultureInfo.InvariantCulture)); } catch { c.SetCellValue(v.ToString()); }
                    break;
                default: c.SetCellValue(v.ToString()); break;
            }
        }

        public object Value
        {
            get
            {
                if (R1 == R2 && C1 == C2) return CellValue(GetCell(R1, C1, false));
                var a = new object[RowCount, ColumnCount];
                foreach (var c in Existing()) a[c.RowIndex - R1, c.ColumnIndex - C1] = CellValue(c);
                return a;
            }
            set
            {
                if (value is object[,] arr)
                {
                    int n0 = arr.GetLength(0), n1 = arr.GetLength(1);
                    for (int r = 0; r < Math.Min(n0, RowCount); r++) for (int c = 0; c < Math.Min(n1, ColumnCount); c++) SetCellValue(GetCell(R1 + r, C1 + c, true), arr[r + arr.GetLowerBound(0), c + arr.GetLowerBound(1)]);
                }
                // A text is taken as Excel takes a text given as a cell's value: as entered (a number in the set's culture is a
                // number, a leading apostrophe is the quote prefix, so the parts write "'" & code to keep a code as text); a
                // number or percentage in the invariant culture, as the parts write numbers (and rates as "6.5%"), is that number.
                else foreach (var c in All()) { if (value is string s) { object n = Invariant(c, s); if (n != null) SetCellValue(c, n); else Enter(c, s, 0, 0); } else SetCellValue(c, value); }
                B.Changed();
            }
        }

        object Invariant(N.ICell c, string s)
        {
            if (B.KeyOf(c.CellStyle).Format == "@") return null;
            if (double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out double d)) return d;
            if (s.EndsWith("%") && double.TryParse(s.TrimEnd('%'), NumberStyles.Float, CultureInfo.InvariantCulture, out d)) return d / 100;
            return null;
        }

        string FormulaOf(N.ICell c)
        {
            if (c == null) return "";
            switch (c.CellType)
            {
                case CellType.Formula: return "=" + Formulas.FromInvariant(c.CellFormula, B.Culture);
                case CellType.Numeric: return c.NumericCellValue.ToString(B.Culture);
                case CellType.Boolean: return c.BooleanCellValue ? "TRUE" : "FALSE";
                case CellType.String: return c.StringCellValue;
                case CellType.Error: return FormulaError.ForInt(c.ErrorCellValue).String;
            }
            return "";
        }
        // Text entered as a user would: "=..." is a formula in the set's culture, a number or TRUE/FALSE is a value, the rest is text.
        void Enter(N.ICell c, string s, int dr, int dc)
        {
            if (s.StartsWith("=") && s.Length > 1)
            {
                string f = Formulas.ToInvariant(s.Substring(1), B.Culture);
                if (dr != 0 || dc != 0) f = Formulas.Shift(f, B, WS.Index, dr, dc);
                c.SetCellFormula(f);
                return;
            }
            if (s.StartsWith("'")) { SetCellValue(c, s.Substring(1)); return; }
            if (B.KeyOf(c.CellStyle).Format != "@")
            {
                if (double.TryParse(s, NumberStyles.Float | NumberStyles.AllowThousands, B.Culture, out double d)) { SetCellValue(c, d); return; }
                if (s.EndsWith("%") && double.TryParse(s.TrimEnd('%'), NumberStyles.Float, B.Culture, out d)) { SetCellValue(c, d / 100); return; }
                if (string.Equals(s, "TRUE", StringComparison.OrdinalIgnoreCase)) { SetCellValue(c, true); return; }
                if (string.Equals(s, "FALSE", StringComparison.OrdinalIgnoreCase)) { SetCellValue(c, false); return; }
            }
            SetCellValue(c, s);
        }
        internal void Enter(string s)
        {
            foreach (var c in All()) Enter(c, s ?? "", c.RowIndex - R1, c.ColumnIndex - C1);
            B.Changed();
        }
        public string Formula
        {
            get { return FormulaOf(GetCell(R1, C1, false)); }
            set { Enter(value); }
        }
        public string Text
        {
            get
            {
                var c = GetCell(R1, C1, false);
                if (c == null) return "";
                try
                {
                    var f = new DataFormatter(B.Culture);
                    if (c.CellType == CellType.Formula && Circular(B.Evaluator.Evaluate(c))) return f.FormatRawCellContents(0, c.CellStyle.DataFormat, c.CellStyle.GetDataFormatString());
                    return f.FormatCellValue(c, B.Evaluator);
                }
                catch { return Convert.ToString(CellValue(c), B.Culture) ?? ""; }
            }
        }
        public bool HasFormula { get { var c = GetCell(R1, C1, false); return c != null && c.CellType == CellType.Formula; } }
        public ValueType ValueType
        {
            get
            {
                object v = CellValue(GetCell(R1, C1, false));
                if (v == null) return ValueType.Empty;
                if (v is double) return ValueType.Number;
                if (v is bool) return ValueType.Logical;
                var c = GetCell(R1, C1, false);
                if (c.CellType == CellType.Error || (c.CellType == CellType.Formula && v is string s && s.StartsWith("#") && c.CachedFormulaResultType == CellType.Error)) return ValueType.Error;
                return ValueType.Text;
            }
        }
    }
}
