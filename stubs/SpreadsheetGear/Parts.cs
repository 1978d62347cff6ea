// Stand-in for SpreadsheetGear (not served by NuGet): fonts, fills, borders, validation, comments of a range.
using System;
using System.Collections.Generic;
using System.Drawing;
using NPOI.SS.UserModel;
using NPOI.SS.Util;
using NPOI.XSSF.UserModel;
using N = NPOI.SS.UserModel;

namespace SpreadsheetGear
{
    internal sealed class FontOf : IFont
    {
        readonly Rng _r; public FontOf(Rng r) { _r = r; }
        public string Name { get { return _r.Key.FontName; } set { _r.Mutate(k => k.FontName = value); } }
        public double Size { get { return _r.Key.FontSize; } set { _r.Mutate(k => k.FontSize = value); } }
        public bool Bold { get { return _r.Key.Bold; } set { _r.Mutate(k => k.Bold = value); } }
        public bool Italic { get { return _r.Key.Italic; } set { _r.Mutate(k => k.Italic = value); } }
        public UnderlineStyle Underline
        {
            get { var u = _r.Key.Underline; return u == 0 ? UnderlineStyle.None : u == 2 ? UnderlineStyle.Double : UnderlineStyle.Single; }
            set { _r.Mutate(k => k.Underline = (byte)(value == UnderlineStyle.None ? 0 : value == UnderlineStyle.Double ? 2 : 1)); }
        }
        public bool Strikethrough { get { return _r.Key.Strike; } set { _r.Mutate(k => k.Strike = value); } }
        public Color Color { get { var c = Styles.ToColor(_r.Key.FontColor); return c.IsEmpty ? Color.Black : c; } set { _r.Mutate(k => k.FontColor = Styles.Argb(value)); } }
    }

    internal sealed class InteriorOf : IInterior
    {
        readonly Rng _r; public InteriorOf(Rng r) { _r = r; }
        public Color Color { get { var c = Styles.ToColor(_r.Key.Fill); return c.IsEmpty ? Color.White : c; } set { _r.Mutate(k => k.Fill = Styles.Argb(value)); } }
        public int ColorIndex
        {
            get { int f = _r.Key.Fill; return f == 0 ? -4142 : Styles.IndexOf(Styles.ToColor(f)); }
            set { _r.Mutate(k => k.Fill = value <= 0 ? 0 : Styles.Argb(Styles.FromIndex(value))); }
        }
    }

    // Borders of a range: all edges of every cell (index null) or one edge of the range.
    internal sealed class BordersOf : IBorders
    {
        readonly Rng _r; readonly BordersIndex? _i;
        public BordersOf(Rng r, BordersIndex? i) { _r = r; _i = i; }
        public IBorder this[BordersIndex index] => new BordersOf(_r, index);

        IEnumerable<char> Sides(int r, int c)
        {
            bool row = r >= 0, col = c >= 0;
            switch (_i)
            {
                case null: yield return 'L'; yield return 'T'; yield return 'R'; yield return 'B'; break;
                case BordersIndex.EdgeLeft: if (!col || c == _r.C1) yield return 'L'; break;
                case BordersIndex.EdgeRight: if (!col || c == _r.C2) yield return 'R'; break;
                case BordersIndex.EdgeTop: if (!row || r == _r.R1) yield return 'T'; break;
                case BordersIndex.EdgeBottom: if (!row || r == _r.R2) yield return 'B'; break;
                case BordersIndex.InsideVertical: if (col && c < _r.C2) yield return 'R'; if (col && c > _r.C1) yield return 'L'; break;
                case BordersIndex.InsideHorizontal: if (row && r < _r.R2) yield return 'B'; if (row && r > _r.R1) yield return 'T'; break;
            }
        }
        Rng Area
        {
            get
            {
                switch (_i)
                {
                    case BordersIndex.EdgeLeft: return new Rng(_r.WS, _r.R1, _r.C1, _r.R2, _r.C1);
                    case BordersIndex.EdgeRight: return new Rng(_r.WS, _r.R1, _r.C2, _r.R2, _r.C2);
                    case BordersIndex.EdgeTop: return new Rng(_r.WS, _r.R1, _r.C1, _r.R1, _r.C2);
                    case BordersIndex.EdgeBottom: return new Rng(_r.WS, _r.R2, _r.C1, _r.R2, _r.C2);
                }
                return _r;
            }
        }
        void Set(Func<BorderStyle, BorderStyle> st, int? color)
        {
            var bounds = _r;
            Area.Mutate((k, r, c) =>
            {
                foreach (char s in Sides(r, c))
                    switch (s)
                    {
                        case 'L': k.BL = st(k.BL); if (color.HasValue) k.CL = color.Value; break;
                        case 'T': k.BT = st(k.BT); if (color.HasValue) k.CT = color.Value; break;
                        case 'R': k.BR = st(k.BR); if (color.HasValue) k.CR = color.Value; break;
                        case 'B': k.BB = st(k.BB); if (color.HasValue) k.CB = color.Value; break;
                    }
            });
        }
        BorderStyle Current
        {
            get
            {
                var k = Area.Key;
                switch (_i) { case BordersIndex.EdgeLeft: return k.BL; case BordersIndex.EdgeRight: case BordersIndex.InsideVertical: return k.BR; case BordersIndex.EdgeTop: return k.BT; default: return k.BB; }
            }
        }
        static void Split(BorderStyle b, out LineStyle ls, out BorderWeight w)
        {
            w = BorderWeight.Thin; ls = LineStyle.Continuous;
            switch (b)
            {
                case BorderStyle.None: ls = LineStyle.None; break;
                case BorderStyle.Hair: w = BorderWeight.Hairline; break;
                case BorderStyle.Medium: w = BorderWeight.Medium; break;
                case BorderStyle.Thick: w = BorderWeight.Thick; break;
                case BorderStyle.Dashed: ls = LineStyle.Dash; break;
                case BorderStyle.MediumDashed: ls = LineStyle.Dash; w = BorderWeight.Medium; break;
                case BorderStyle.Dotted: ls = LineStyle.Dot; break;
                case BorderStyle.DashDot: ls = LineStyle.DashDot; break;
                case BorderStyle.MediumDashDot: ls = LineStyle.DashDot; w = BorderWeight.Medium; break;
                case BorderStyle.DashDotDot: ls = LineStyle.DashDotDot; break;
                case BorderStyle.MediumDashDotDot: ls = LineStyle.DashDotDot; w = BorderWeight.Medium; break;
                case BorderStyle.Double: ls = LineStyle.Double; w = BorderWeight.Thick; break;
                case BorderStyle.SlantedDashDot: ls = LineStyle.SlantDashDot; w = BorderWeight.Medium; break;
            }
        }
        static BorderStyle Join(LineStyle ls, BorderWeight w)
        {
            bool med = w == BorderWeight.Medium || w == BorderWeight.Thick;
            switch (ls)
            {
                case LineStyle.None: return BorderStyle.None;
                case LineStyle.Dash: return med ? BorderStyle.MediumDashed : BorderStyle.Dashed;
                case LineStyle.Dot: return BorderStyle.Dotted;
                case LineStyle.DashDot: return med ? BorderStyle.MediumDashDot : BorderStyle.DashDot;
                case LineStyle.DashDotDot: return med ? BorderStyle.MediumDashDotDot : BorderStyle.DashDotDot;
                case LineStyle.Double: return BorderStyle.Double;
                case LineStyle.SlantDashDot: return BorderStyle.SlantedDashDot;
            }
            return w == BorderWeight.Hairline ? BorderStyle.Hair : w == BorderWeight.Medium ? BorderStyle.Medium : w == BorderWeight.Thick ? BorderStyle.Thick : BorderStyle.Thin;
        }
        public LineStyle LineStyle
        {
            get { Split(Current, out var ls, out _); return ls; }
            set { Set(b => { Split(b, out _, out var w); return Join(value, b == BorderStyle.None ? BorderWeight.Thin : w); }, null); }
        }
        public BorderWeight Weight
        {
            get { Split(Current, out _, out var w); return w; }
            set { Set(b => { Split(b, out var ls, out _); return Join(ls == LineStyle.None ? LineStyle.Continuous : ls, value); }, null); }
        }
        public Color Color
        {
            get { var k = Area.Key; var c = Styles.ToColor(_i == BordersIndex.EdgeLeft ? k.CL : _i == BordersIndex.EdgeTop ? k.CT : _i == BordersIndex.EdgeRight ? k.CR : k.CB); return c.IsEmpty ? Color.Black : c; }
            set { Set(b => b, Styles.Argb(value)); }
        }
        public int ColorIndex { get { return Styles.IndexOf(Color); } set { Set(b => b, value <= 0 ? 0 : Styles.Argb(Styles.FromIndex(value))); } }
    }

    internal sealed class ValidationOf : IValidation
    {
        readonly Rng _r; public ValidationOf(Rng r) { _r = r; }
        N.ISheet S => _r.WS.S;
        CellRangeAddressList Where => new CellRangeAddressList(_r.R1, Math.Min(_r.R2, _r.WS.B.MaxRow), _r.C1, _r.C2);
        IDataValidation Found
        {
            get
            {
                foreach (var v in S.GetDataValidations())
                    foreach (var a in v.Regions.CellRangeAddresses) if (a.IsInRange(_r.R1, _r.C1)) return v;
                return null;
            }
        }
        public void Add(ValidationType type, ValidationAlertStyle alertStyle, ValidationOperator op, string formula1, string formula2)
        {
            var h = S.GetDataValidationHelper();
            var ci = _r.WS.B.Culture;
            string f1 = Formulas.ToInvariant(Workbook.StripEq(formula1), ci), f2 = formula2 == null ? null : Formulas.ToInvariant(Workbook.StripEq(formula2), ci);
            IDataValidationConstraint c;
            int o = (int)op - 1;
            switch (type)
            {
                case ValidationType.List:
                    if (formula1 != null && formula1.StartsWith("=")) c = h.CreateFormulaListConstraint(f1);
                    else c = h.CreateExplicitListConstraint((formula1 ?? "").Split(new[] { ci.TextInfo.ListSeparator, "," }, StringSplitOptions.None));
                    break;
                case ValidationType.WholeNumber: c = h.CreateintConstraint(o, f1, f2); break;
                case ValidationType.Decimal: c = h.CreateDecimalConstraint(o, f1, f2); break;
                case ValidationType.TextLength: c = h.CreateTextLengthConstraint(o, f1, f2); break;
                case ValidationType.Date: c = h.CreateDateConstraint(o, f1, f2, ""); break;
                case ValidationType.Time: c = h.CreateTimeConstraint(o, f1, f2); break;
                default: c = h.CreateCustomConstraint(f1); break;
            }
            var v = h.CreateValidation(c, Where);
            v.ErrorStyle = alertStyle == ValidationAlertStyle.Stop ? 0 : alertStyle == ValidationAlertStyle.Warning ? 1 : 2;
            v.ShowErrorBox = true;
            if (type == ValidationType.List) { v.SuppressDropDownArrow = S is XSSFSheet ? true : false; }
            S.AddValidationData(v);
        }
        public void Delete()
        {
            // Only sheets of .xlsx workbooks are handled, so on an .xls sheet this call does
            // nothing, whereas SpreadsheetGear's Delete removes the range's validation on any
            // sheet.
            if (S is XSSFSheet xs)
            {
                var ct = xs.GetCTWorksheet().dataValidations;
                if (ct?.dataValidation == null) return;
                // Each validation whose area merely overlaps the range is removed whole, including
                // its cells outside the range, while SpreadsheetGear's Delete clears validation
                // only from the range's own cells.
                ct.dataValidation.RemoveAll(v =>
                {
                    foreach (var part in (v.sqref ?? "").Split(' '))
                    {
                        if (part.Length == 0) continue;
                        var a = CellRangeAddress.ValueOf(part);
                        if (a.FirstRow <= _r.R2 && a.LastRow >= _r.R1 && a.FirstColumn <= _r.C2 && a.LastColumn >= _r.C1) return true;
                    }
                    return false;
                });
                ct.count = (uint)ct.dataValidation.Count;
                ct.countSpecified = true;
            }
        }
    }

    internal sealed class CommentOf : IComment
    {
        readonly N.ICell _c; public CommentOf(N.ICell c) { _c = c; }
        public override string ToString() => _c.CellComment?.String?.String ?? "";
    }

    // The conditional formats that reach the range, each with its first formula and its font.
    internal sealed class FormatConditionsOf : IFormatConditions
    {
        readonly List<IConditionalFormattingRule> _rules = new List<IConditionalFormattingRule>();
        readonly N.IWorkbook _w;
        public FormatConditionsOf(Rng r)
        {
            _w = r.WS.B.W;
            var cf = r.WS.S.SheetConditionalFormatting;
            for (int i = 0; i < cf.NumConditionalFormattings; i++)
            {
                var f = cf.GetConditionalFormattingAt(i);
                foreach (var a in f.GetFormattingRanges())
                    if (a.FirstRow <= r.R2 && a.LastRow >= r.R1 && a.FirstColumn <= r.C2 && a.LastColumn >= r.C1)
                    { for (int j = 0; j < f.NumberOfRules; j++) _rules.Add(f.GetRule(j)); break; }
            }
        }
        public int Count => _rules.Count;
        public IFormatCondition this[int index] => new FormatConditionOf(_w, _rules[index]);
    }

    internal sealed class FormatConditionOf : IFormatCondition, IFont
    {
        readonly N.IWorkbook _w; readonly IConditionalFormattingRule _rule;
        public FormatConditionOf(N.IWorkbook w, IConditionalFormattingRule rule) { _w = w; _rule = rule; }
        public string Formula1 => _rule.Formula1 == null ? "" : "=" + _rule.Formula1;
        public IFont Font => this;
        IFontFormatting F => _rule.FontFormatting ?? _rule.CreateFontFormatting();
        public string Name { get { return ""; } set { throw new NotSupportedException("A conditional format holds no font name."); } }
        public double Size { get { return F.FontHeight / 20.0; } set { F.FontHeight = (int)(value * 20); } }
        public bool Bold { get { return F.IsBold; } set { F.SetFontStyle(F.IsItalic, value); } }
        public bool Italic { get { return F.IsItalic; } set { F.SetFontStyle(value, F.IsBold); } }
        public UnderlineStyle Underline { get { return F.UnderlineType == FontUnderlineType.None ? UnderlineStyle.None : UnderlineStyle.Single; } set { F.UnderlineType = value == UnderlineStyle.None ? FontUnderlineType.None : FontUnderlineType.Single; } }
        public bool Strikethrough { get { return false; } set { throw new NotSupportedException("A conditional format holds no strikethrough here."); } }
        public Color Color
        {
            get
            {
                var c = F.FontColor;
                if (c is XSSFColor x && x.RGB != null) return Styles.ToColor(Styles.Argb(x.RGB));
                if (c is NPOI.HSSF.Util.HSSFColor h) return Styles.ToColor(Styles.Argb(h.RGB));
                return Color.Black;
            }
            set { F.FontColorIndex = (short)Styles.IndexOf(value); }
        }
    }
}
