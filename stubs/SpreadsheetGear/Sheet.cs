// Stand-in for SpreadsheetGear (not served by NuGet): worksheets on NPOI.
using System;
using System.Drawing;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using NPOI.SS.Util;
using NPOI.XSSF.UserModel;
using N = NPOI.SS.UserModel;

namespace SpreadsheetGear
{
    internal sealed class Worksheet : IWorksheet, ITab, IWorksheetWindowInfo, INames, IHPageBreaks
    {
        internal N.ISheet S;
        internal readonly Workbook B;
        internal Rng Selection;
        Color _tab = Color.Empty;

        internal Worksheet(Workbook b, N.ISheet s) { B = b; S = s; }

        public string Name
        {
            get { return S.SheetName; }
            set { int i = B.W.GetSheetIndex(S); if (S.SheetName != value) { B.W.SetSheetName(i, value); B.Changed(); } }
        }
        internal int Index
        {
            get { return B.W.GetSheetIndex(S); }
            set
            {
                // NPOI keeps the references to a moved sheet only in part (a sheet moved after others were removed and added
                // loses them to #REF!): every formula is set again from its text, by sheet names, after the move.
                var fs = new System.Collections.Generic.List<System.Tuple<N.ICell, string>>();
                for (int i = 0; i < B.W.NumberOfSheets; i++)
                    foreach (N.IRow r in B.W.GetSheetAt(i)) foreach (N.ICell c in r) if (c.CellType == CellType.Formula) fs.Add(System.Tuple.Create(c, c.CellFormula));
                B.W.SetSheetOrder(S.SheetName, value);
                foreach (var f in fs) f.Item1.SetCellFormula(f.Item2);
                B.Reorder();
            }
        }
        public SheetVisibility Visible
        {
            get { int i = B.W.GetSheetIndex(S); return B.W.IsSheetVeryHidden(i) ? SheetVisibility.VeryHidden : B.W.IsSheetHidden(i) ? SheetVisibility.Hidden : SheetVisibility.Visible; }
            set
            {
                int i = B.W.GetSheetIndex(S);
                B.W.SetSheetHidden(i, value == SheetVisibility.Visible ? SheetState.Visible : value == SheetVisibility.Hidden ? SheetState.Hidden : SheetState.VeryHidden);
                B.Changed();
            }
        }
        public IWorkbook Workbook => B;
        public IWorkbookSet WorkbookSet => B.Set;
        public void Delete() { B.Remove(this); }
        public void Select() { B.Activate(this); }
        public void MoveAfter(ISheet sheet) { Index = ((Worksheet)sheet).Index + (Index < ((Worksheet)sheet).Index ? 0 : 1); }

        public IRange Cells => new Rng(this, 0, 0, B.MaxRow, B.MaxCol);
        public IRange Range => Cells;
        public IRange UsedRange
        {
            get
            {
                int r1 = int.MaxValue, r2 = -1, c1 = int.MaxValue, c2 = -1;
                foreach (IRow row in S)
                {
                    if (row.FirstCellNum < 0) continue;
                    bool any = false;
                    foreach (ICell c in row)
                    {
                        if (c.CellType == CellType.Blank && c.CellStyle.Index == 0) continue;
                        any = true;
                        c1 = Math.Min(c1, c.ColumnIndex); c2 = Math.Max(c2, c.ColumnIndex);
                    }
                    if (any) { r1 = Math.Min(r1, row.RowNum); r2 = Math.Max(r2, row.RowNum); }
                }
                for (int i = 0; i < S.NumMergedRegions; i++)
                {
                    var m = S.GetMergedRegion(i);
                    r1 = Math.Min(r1, m.FirstRow); r2 = Math.Max(r2, m.LastRow); c1 = Math.Min(c1, m.FirstColumn); c2 = Math.Max(c2, m.LastColumn);
                }
                if (r2 < 0) return new Rng(this, 0, 0, 0, 0);
                return new Rng(this, r1, c1, r2, c2);
            }
        }
        public IPageSetup PageSetup => new PageSetup(this);
        public ITab Tab => this;
        public IWorksheetWindowInfo WindowInfo => this;
        public INames Names => this;
        public IHPageBreaks HPageBreaks => this;

        // Column widths, row heights, hidden state and window settings taken over from another sheet.
        internal void CopyLayoutFrom(Worksheet f)
        {
            var ur = (Rng)f.UsedRange;
            for (int c = 0; c <= ur.C2; c++) { S.SetColumnWidth(c, Math.Min(255 * 256, f.S.GetColumnWidth(c))); S.SetColumnHidden(c, f.S.IsColumnHidden(c)); }
            for (int r = 0; r <= ur.R2; r++)
            {
                var fr = f.S.GetRow(r); if (fr == null) continue;
                var tr = S.GetRow(r) ?? S.CreateRow(r);
                tr.Height = fr.Height; tr.ZeroHeight = fr.ZeroHeight;
            }
            S.DisplayGridlines = f.S.DisplayGridlines; S.DisplayZeros = f.S.DisplayZeros;
            var p = f.S.PrintSetup;
            S.PrintSetup.Landscape = p.Landscape; S.PrintSetup.PaperSize = p.PaperSize; S.PrintSetup.Scale = p.Scale;
            S.PrintSetup.FitWidth = p.FitWidth; S.PrintSetup.FitHeight = p.FitHeight; S.FitToPage = f.S.FitToPage;
            foreach (var m in new[] { MarginType.LeftMargin, MarginType.RightMargin, MarginType.TopMargin, MarginType.BottomMargin, MarginType.HeaderMargin, MarginType.FooterMargin }) S.SetMargin(m, f.S.GetMargin(m));
            var pane = f.S.PaneInformation;
            if (pane != null && pane.IsFreezePane()) S.CreateFreezePane(pane.VerticalSplitPosition, pane.HorizontalSplitPosition);
            TabColorCopy(f);
        }
        void TabColorCopy(Worksheet f) { if (!f._tab.IsEmpty) Color = f._tab; }

        // ITab
        public Color Color
        {
            get { return _tab; }
            // The tab colour is kept on this object and written only to .xlsx sheets. It starts
            // empty instead of being read from the file, and setting Color.Empty leaves a colour
            // already written in place. In SpreadsheetGear the tab colour reflects and updates the
            // workbook.
            set
            {
                _tab = value;
                if (S is XSSFSheet xs && !value.IsEmpty) xs.TabColor = new XSSFColor(new byte[] { value.R, value.G, value.B });
            }
        }
        public int ColorIndex
        {
            get { return _tab.IsEmpty ? -4142 : Styles.IndexOf(_tab); }
            set { Color = value <= 0 ? Color.Empty : Styles.FromIndex(value); }
        }

        // IWorksheetWindowInfo
        public bool DisplayGridlines { get { return S.DisplayGridlines; } set { S.DisplayGridlines = value; } }
        public bool DisplayZeros { get { return S.DisplayZeros; } set { S.DisplayZeros = value; } }
        public bool DisplayWorkbookTabs { get; set; } = true;
        public bool FreezePanes
        {
            get { var p = S.PaneInformation; return p != null && p.IsFreezePane(); }
            set
            {
                if (!value) { S.CreateFreezePane(0, 0); return; }
                var a = (Rng)(Selection ?? new Rng(this, 0, 0, 0, 0));
                S.CreateFreezePane(a.C1, a.R1);
            }
        }
        public IRange RangeSelection
        {
            get { return Selection ?? (Selection = new Rng(this, 0, 0, 0, 0)); }
            set { var r = (Rng)value; Selection = r == null ? null : new Rng(this, r.R1, r.C1, r.R2, r.C2); }
        }
        /// <summary>
        /// ScrollColumn, ScrollRow and Zoom live only on this object and are never read from or
        /// written to the NPOI sheet. They therefore start at their defaults on load and are not
        /// saved, unlike SpreadsheetGear's window settings.
        /// </summary>
        public int ScrollColumn { get; set; }
        public int ScrollRow { get; set; }
        public int Zoom { get; set; } = 100;

        // INames (sheet scope)
        IName INames.this[string name] { get { foreach (var n in B.W.GetNames(name)) if (n.SheetIndex == Index) return new NameOf(B, n); return null; } }
        IName INames.Add(string name, string refersTo) => B.AddName(name, refersTo, Index);
        /// <summary>
        /// The referenceStyle argument is ignored, so refersTo is always read in A1 notation.
        /// SpreadsheetGear reads it in R1C1 notation when ReferenceStyle.R1C1 is given.
        /// </summary>
        IName INames.Add(string name, string refersTo, ReferenceStyle referenceStyle) => B.AddName(name, refersTo, Index);

        // IHPageBreaks: a break above the location's row.
        public void Add(IRange location) { if (((Rng)location).R1 > 0) S.SetRowBreak(((Rng)location).R1 - 1); }
    }

    internal sealed class PageSetup : IPageSetup
    {
        readonly Worksheet _s;
        public PageSetup(Worksheet s) { _s = s; }
        IPrintSetup P => _s.S.PrintSetup;
        public PageOrientation Orientation { get { return P.Landscape ? PageOrientation.Landscape : PageOrientation.Portrait; } set { P.Landscape = value == PageOrientation.Landscape; } }
        public PaperSize PaperSize { get { return (PaperSize)P.PaperSize; } set { P.PaperSize = (short)value; } }
        public double Zoom { get { return P.Scale; } set { P.Scale = (short)Math.Max(10, Math.Min(400, value)); } }
        public double LeftMargin { get { return _s.S.GetMargin(MarginType.LeftMargin) * 72; } set { _s.S.SetMargin(MarginType.LeftMargin, value / 72); } }
        public double RightMargin { get { return _s.S.GetMargin(MarginType.RightMargin) * 72; } set { _s.S.SetMargin(MarginType.RightMargin, value / 72); } }
        public double TopMargin { get { return _s.S.GetMargin(MarginType.TopMargin) * 72; } set { _s.S.SetMargin(MarginType.TopMargin, value / 72); } }
        public double BottomMargin { get { return _s.S.GetMargin(MarginType.BottomMargin) * 72; } set { _s.S.SetMargin(MarginType.BottomMargin, value / 72); } }
        public string PrintArea
        {
            get { var a = _s.B.W.GetPrintArea(_s.Index); if (a == null) return ""; int i = a.LastIndexOf('!'); return i >= 0 ? a.Substring(i + 1) : a; }
            set
            {
                if (string.IsNullOrEmpty(value)) { _s.B.W.RemovePrintArea(_s.Index); return; }
                string v = Workbook.StripEq(value); int i = v.LastIndexOf('!'); if (i >= 0) v = v.Substring(i + 1);
                _s.B.W.SetPrintArea(_s.Index, v.Replace("$", ""));
            }
        }
        public string PrintTitleRows
        {
            get { var r = _s.S.RepeatingRows; return r == null ? "" : "$" + (r.FirstRow + 1) + ":$" + (r.LastRow + 1); }
            set { if (string.IsNullOrEmpty(value)) _s.S.RepeatingRows = null; else _s.S.RepeatingRows = CellRangeAddress.ValueOf(Workbook.StripEq(value)); }
        }
        public bool BlackAndWhite { get { return P.NoColor; } set { P.NoColor = value; } }
        public string LeftFooter { get { return _s.S.Footer.Left; } set { _s.S.Footer.Left = value; } }
        public string CenterFooter { get { return _s.S.Footer.Center; } set { _s.S.Footer.Center = value; } }
    }
}
