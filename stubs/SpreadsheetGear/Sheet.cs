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
            set { int i = B.W.GetSheetIndex(S); if (S.SheetName != value) B.W.SetSheetName(i, value); }
        }
        public int Index
        {
            get { return B.W.GetSheetIndex(S); }
            set { B.W.SetSheetOrder(S.SheetName, value); B.Reorder(); }
        }
        public SheetVisibility Visible
        {
            get { int i = B.W.GetSheetIndex(S); return B.W.IsSheetVeryHidden(i) ? SheetVisibility.VeryHidden : B.W.IsSheetHidden(i) ? SheetVisibility.Hidden : SheetVisibility.Visible; }
            set
            {
                int i = B.W.GetSheetIndex(S);
                B.W.SetSheetHidden(i, value == SheetVisibility.Visible ? SheetState.Visible : value == SheetVisibility.Hidden ? SheetState.Hidden : SheetState.VeryHidden);
            }
        }
        public IWorkbook Workbook => B;
        public IWorkbookSet WorkbookSet => B.Set;
        public void Delete() { B.Remove(this); }
        public void Select() { B.Activate(this); }
        public ISheet CopyAfter(ISheet sheet) { return CopyTo(((Worksheet)sheet).B, ((Worksheet)sheet).Index + 1); }
        public ISheet CopyBefore(ISheet sheet) { return CopyTo(((Worksheet)sheet).B, ((Worksheet)sheet).Index); }
        Worksheet CopyTo(Workbook target, int index)
        {
            var ws = (Worksheet)target.Add();
            string n = Name;
            for (int i = 2; target.W.GetSheet(n) != null; i++) n = Name + " (" + i + ")";
            ws.Name = n;
            ws.CopyLayoutFrom(this);
            var ur = (Rng)UsedRange;
            ur.CopyTo(ws, ur.R1, ur.C1, true);
            ws.Index = index;
            return ws;
        }
        public void MoveAfter(ISheet sheet) { Index = ((Worksheet)sheet).Index + (Index < ((Worksheet)sheet).Index ? 0 : 1); }
        public void MoveBefore(ISheet sheet) { Index = ((Worksheet)sheet).Index - (Index < ((Worksheet)sheet).Index ? 1 : 0); }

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
        public double StandardWidth { get { return S.DefaultColumnWidth; } set { S.DefaultColumnWidth = value; } }
        public double StandardHeight { get { return S.DefaultRowHeightInPoints; } set { S.DefaultRowHeightInPoints = (float)value; } }
        public bool ProtectContents => S.Protect;
        public void Protect(string password) { S.ProtectSheet(password ?? ""); }
        public void Unprotect(string password) { S.ProtectSheet(null); }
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
            TabColorCopy(f);
        }
        void TabColorCopy(Worksheet f) { if (!f._tab.IsEmpty) Color = f._tab; }

        // ITab
        public Color Color
        {
            get { return _tab; }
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
        public bool DisplayHeadings { get { return S.DisplayRowColHeadings; } set { S.DisplayRowColHeadings = value; } }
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
        public int ScrollColumn { get; set; }
        public int ScrollRow { get; set; }
        public int SplitRows { get; set; }
        public int SplitColumns { get; set; }
        public int Zoom { get; set; } = 100;

        // INames (sheet scope)
        int INames.Count => System.Linq.Enumerable.Count(B.W.GetAllNames(), n => n.SheetIndex == Index);
        IName INames.this[int index] => new NameOf(B, System.Linq.Enumerable.ToList(System.Linq.Enumerable.Where(B.W.GetAllNames(), n => n.SheetIndex == Index))[index]);
        IName INames.this[string name] { get { foreach (var n in B.W.GetNames(name)) if (n.SheetIndex == Index) return new NameOf(B, n); return null; } }
        IName INames.Add(string name, string refersTo) => B.AddName(name, refersTo, Index);
        IName INames.Add(string name, string refersTo, ReferenceStyle referenceStyle) => B.AddName(name, refersTo, Index);

        // IHPageBreaks
        int IHPageBreaks.Count => S.RowBreaks.Length;
        IHPageBreak IHPageBreaks.this[int index] => new PageBreak(this, S.RowBreaks[index]);
        public IHPageBreak Add(IRange location) { S.SetRowBreak(((Rng)location).R1 - 1); return new PageBreak(this, ((Rng)location).R1 - 1); }
        public void Reset() { foreach (int r in S.RowBreaks) S.RemoveRowBreak(r); }
    }

    internal sealed class PageBreak : IHPageBreak
    {
        readonly Worksheet _s; readonly int _row;
        public PageBreak(Worksheet s, int row) { _s = s; _row = row; }
        public IRange Location => new Rng(_s, _row + 1, 0, _row + 1, 0);
        public void Delete() { _s.S.RemoveRowBreak(_row); }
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
        public double HeaderMargin { get { return _s.S.GetMargin(MarginType.HeaderMargin) * 72; } set { _s.S.SetMargin(MarginType.HeaderMargin, value / 72); } }
        public double FooterMargin { get { return _s.S.GetMargin(MarginType.FooterMargin) * 72; } set { _s.S.SetMargin(MarginType.FooterMargin, value / 72); } }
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
        public bool CenterHorizontally { get { return _s.S.HorizontallyCenter; } set { _s.S.HorizontallyCenter = value; } }
        public bool CenterVertically { get { return _s.S.VerticallyCenter; } set { _s.S.VerticallyCenter = value; } }
        public bool FitToPages { get { return _s.S.FitToPage; } set { _s.S.FitToPage = value; } }
        public int FitToPagesWide { get { return P.FitWidth; } set { P.FitWidth = (short)value; } }
        public int FitToPagesTall { get { return P.FitHeight; } set { P.FitHeight = (short)value; } }
        public string LeftHeader { get { return _s.S.Header.Left; } set { _s.S.Header.Left = value; } }
        public string CenterHeader { get { return _s.S.Header.Center; } set { _s.S.Header.Center = value; } }
        public string RightHeader { get { return _s.S.Header.Right; } set { _s.S.Header.Right = value; } }
        public string LeftFooter { get { return _s.S.Footer.Left; } set { _s.S.Footer.Left = value; } }
        public string CenterFooter { get { return _s.S.Footer.Center; } set { _s.S.Footer.Center = value; } }
        public string RightFooter { get { return _s.S.Footer.Right; } set { _s.S.Footer.Right = value; } }
    }
}
