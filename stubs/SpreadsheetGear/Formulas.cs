// Stand-in for SpreadsheetGear (not served by NuGet): formula text in the workbook set's culture and moved references.
using System;
using System.Globalization;
using System.Text;
using NPOI.HSSF.UserModel;
using NPOI.SS.Formula;
using NPOI.SS.Formula.PTG;
using NPOI.XSSF.UserModel;

namespace SpreadsheetGear
{
    internal static class Formulas
    {
        // The culture's list separator and decimal mark (e.g. ";" and ",") become "," and "." outside quotes.
        internal static string ToInvariant(string f, CultureInfo ci)
        {
            string ls = ci.TextInfo.ListSeparator, ds = ci.NumberFormat.NumberDecimalSeparator;
            if (ls == "," && ds == ".") return f;
            return Map(f, (c, num) => ls.Length == 1 && c == ls[0] ? ',' : num && ds.Length == 1 && c == ds[0] ? '.' : c);
        }
        internal static string FromInvariant(string f, CultureInfo ci)
        {
            string ls = ci.TextInfo.ListSeparator, ds = ci.NumberFormat.NumberDecimalSeparator;
            if (ls == "," && ds == ".") return f;
            return Map(f, (c, num) => num && c == '.' && ds.Length == 1 ? ds[0] : c == ',' && ls.Length == 1 ? ls[0] : c);
        }
        // m gets each character outside quotes and whether it stands between two digits.
        static string Map(string f, Func<char, bool, char> m)
        {
            if (f == null) return null;
            var sb = new StringBuilder(f.Length);
            char q = '\0';
            for (int i = 0; i < f.Length; i++)
            {
                char c = f[i];
                if (q != '\0') { sb.Append(c); if (c == q) q = '\0'; continue; }
                if (c == '"' || c == '\'') { q = c; sb.Append(c); continue; }
                bool num = i > 0 && char.IsDigit(f[i - 1]) && i + 1 < f.Length && char.IsDigit(f[i + 1]);
                sb.Append(m(c, num));
            }
            return sb.ToString();
        }

        static object EvalBook(Workbook b)
        {
            if (b.W is XSSFWorkbook x) return XSSFEvaluationWorkbook.Create(x);
            return HSSFEvaluationWorkbook.Create((HSSFWorkbook)b.W);
        }

        // The formula (invariant, without "=") with its relative references moved by dr rows and dc columns.
        internal static string Shift(string f, Workbook b, int sheetIndex, int dr, int dc)
        {
            if (dr == 0 && dc == 0) return f;
            var ew = EvalBook(b);
            Ptg[] ptgs = FormulaParser.Parse(f, (IFormulaParsingWorkbook)ew, FormulaType.Cell, sheetIndex);
            foreach (var p in ptgs)
            {
                if (p is RefPtgBase r)
                {
                    if (r.IsRowRelative) r.Row += dr;
                    if (r.IsColRelative) r.Column += dc;
                    // A relative reference moved above the first row or left of the first column
                    // throws here, while Excel-style copying, which SpreadsheetGear follows,
                    // leaves a #REF! error inside the formula text.
                    if (r.Row < 0 || r.Column < 0) throw new InvalidOperationException("#REF!");
                }
                else if (p is AreaPtgBase a)
                {
                    if (a.IsFirstRowRelative) a.FirstRow += dr;
                    if (a.IsLastRowRelative) a.LastRow += dr;
                    if (a.IsFirstColRelative) a.FirstColumn += dc;
                    if (a.IsLastColRelative) a.LastColumn += dc;
                    if (a.FirstRow < 0 || a.FirstColumn < 0) throw new InvalidOperationException("#REF!");
                }
            }
            return FormulaRenderer.ToFormulaString((IFormulaRenderingWorkbook)ew, ptgs);
        }
    }
}
