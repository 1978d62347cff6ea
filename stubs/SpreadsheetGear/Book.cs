// Stand-in for SpreadsheetGear (not served by NuGet): workbook sets, workbooks and sheets on NPOI.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Threading;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using NPOI.XSSF.UserModel;
using N = NPOI.SS.UserModel;

namespace SpreadsheetGear
{
    public static class Factory
    {
        public static IWorkbook GetWorkbook() { return new WorkbookSet(CultureInfo.CurrentCulture).Workbooks.Add(); }
        public static IWorkbook GetWorkbook(string filename) { return GetWorkbook(filename, CultureInfo.CurrentCulture); }
        public static IWorkbook GetWorkbook(string filename, CultureInfo culture) { return new WorkbookSet(culture).Open(filename); }
        public static IWorkbookSet GetWorkbookSet() { return new WorkbookSet(CultureInfo.CurrentCulture); }
        public static IWorkbookSet GetWorkbookSet(CultureInfo culture) { return new WorkbookSet(culture); }
    }

    internal sealed class WorkbookSet : IWorkbookSet, IWorkbooks
    {
        internal readonly List<Workbook> Books = new List<Workbook>();
        readonly object _lock = new object();
        public WorkbookSet(CultureInfo culture) { Culture = culture ?? CultureInfo.CurrentCulture; }
        public IWorkbooks Workbooks => this;
        public void GetLock() { Monitor.Enter(_lock); }
        public void ReleaseLock() { if (Monitor.IsEntered(_lock)) Monitor.Exit(_lock); }
        /// <summary>
        /// Changed clears the cached formula results whatever this mode holds, whereas
        /// SpreadsheetGear in Manual mode keeps the old results until Calculate is called.
        /// </summary>
        public Calculation Calculation { get; set; } = Calculation.Automatic;
        public CultureInfo Culture { get; }
        public void Calculate() { foreach (var b in Books) b.Calculate(); }
        public string DefaultFontName { get; set; } = "Arial";
        public double DefaultFontSize { get; set; } = 10;

        public IWorkbook Add()
        {
            var w = new XSSFWorkbook();
            w.CreateSheet("Sheet1");
            return Adopt(new Workbook(this, w, "Book" + (Books.Count + 1), FileFormat.OpenXMLWorkbook));
        }
        internal IWorkbook Open(string filename)
        {
            byte[] bytes = File.ReadAllBytes(filename);
            var b = (Workbook)OpenFromMemory(bytes);
            b.FullName = Path.GetFullPath(filename);
            return b;
        }
        public IWorkbook OpenFromStream(Stream stream)
        {
            var ms = new MemoryStream();
            stream.CopyTo(ms);
            return OpenFromMemory(ms.ToArray());
        }
        internal IWorkbook OpenFromMemory(byte[] bytes)
        {
            // Only xls and xlsx content opens here, through NPOI's WorkbookFactory;
            // SpreadsheetGear also opens CSV and text files.
            N.IWorkbook w = WorkbookFactory.Create(new MemoryStream(bytes));
            if (w.NumberOfSheets == 0) w.CreateSheet("Sheet1");
            return Adopt(new Workbook(this, w, "Book" + (Books.Count + 1), w is HSSFWorkbook ? FileFormat.Excel8 : FileFormat.OpenXMLWorkbook));
        }
        Workbook Adopt(Workbook b) { Books.Add(b); return b; }
    }

    internal sealed partial class Workbook : IWorkbook, IWorksheets, ISheets, INames
    {
        internal N.IWorkbook W;
        internal readonly WorkbookSet Set;
        readonly List<Worksheet> _sheets = new List<Worksheet>();
        string _name;
        IFormulaEvaluator _eval;

        internal Workbook(WorkbookSet set, N.IWorkbook w, string name, FileFormat format)
        {
            Set = set; W = w; _name = name; FileFormat = format;
            for (int i = 0; i < w.NumberOfSheets; i++) _sheets.Add(new Worksheet(this, w.GetSheetAt(i)));
        }

        internal CultureInfo Culture => Set.Culture;
        internal bool IsXls => W is HSSFWorkbook;
        internal int MaxRow => IsXls ? 65535 : 1048575;
        internal int MaxCol => IsXls ? 255 : 16383;
        internal IFormulaEvaluator Evaluator => _eval ?? (_eval = W.GetCreationHelper().CreateFormulaEvaluator());
        // Any change: formula results are worked out again, and views of the workbook repaint.
        internal event Action Touched;
        internal void Changed() { _eval?.ClearAllCachedResultValues(); Touched?.Invoke(); }

        public IWorksheets Worksheets => this;
        public ISheets Sheets => this;
        public IWorksheet ActiveWorksheet => _sheets[Math.Max(0, Math.Min(W.ActiveSheetIndex, _sheets.Count - 1))];
        public ISheet ActiveSheet => ActiveWorksheet;
        public IWorkbookSet WorkbookSet => Set;
        public INames Names => this;
        public string Name => _path != null ? Path.GetFileName(_path) : _name;
        // The file's full path once opened or saved; the book's name before that.
        public string FullName { get { return _path ?? _name; } set { _path = value; } }
        string _path;
        internal FileFormat FileFormat { get; private set; }
        public IWorkbookWindowInfo WindowInfo { get; } = new WorkbookWindowInfo();

        public void Save() { SaveAs(_path, FileFormat); }
        public void SaveAs(string filename, FileFormat fileFormat) { SaveAs(filename, fileFormat, null); }
        // The password is not applied: NPOI 2.7.2 cannot write an encrypted package (its encryptors fail), so the file is saved open.
        public void SaveAs(string filename, FileFormat fileFormat, string password)
        {
            if (string.IsNullOrEmpty(filename)) throw new InvalidOperationException("The workbook has no file name.");
            File.WriteAllBytes(filename, SaveToMemory(fileFormat));
            FullName = Path.GetFullPath(filename);
        }
        internal byte[] SaveToMemory(FileFormat fileFormat)
        {
            ConvertTo(fileFormat);
            if (W is XSSFWorkbook xw) xw.SetForceFormulaRecalculation(true);
            var ms = new MemoryStream();
            W.Write(ms, true);
            return ms.ToArray();
        }
        public void Close() { Set.Books.Remove(this); }
        /// <summary>
        /// Calculate here computes nothing itself: it clears NPOI's cached formula results and
        /// raises Touched, whereas SpreadsheetGear's Calculate recalculates the workbook at once.
        /// </summary>
        public void Calculate() { Changed(); }

        // Moves the content into an NPOI workbook of the other kind when the file format asks for it.
        void ConvertTo(FileFormat f)
        {
            // Every format but Excel8, CSV included, is written as an xlsx package here, whereas
            // SpreadsheetGear writes CSV as comma-separated text.
            bool wantXls = f == FileFormat.Excel8;
            if (wantXls == IsXls) { FileFormat = f; return; }
            N.IWorkbook nw = wantXls ? (N.IWorkbook)new HSSFWorkbook() : new XSSFWorkbook();
            var old = W;
            var oldSheets = new List<Worksheet>(_sheets);
            foreach (var s in oldSheets) nw.CreateSheet(s.S.SheetName);
            var target = new Workbook(Set, nw, _name, f);
            for (int i = 0; i < old.NumberOfNames; i++)
            {
                var n = old.GetNameAt(i);
                if (n.NameName.StartsWith("_xlnm")) continue;
                try { var nn = nw.CreateName(); if (n.SheetIndex >= 0) nn.SheetIndex = n.SheetIndex; nn.NameName = n.NameName; nn.RefersToFormula = n.RefersToFormula; } catch { }
            }
            for (int i = 0; i < oldSheets.Count; i++)
            {
                var from = oldSheets[i]; var to = target._sheets[i];
                to.CopyLayoutFrom(from);
                var pa = old.GetPrintArea(i);
                if (!string.IsNullOrEmpty(pa)) try { nw.SetPrintArea(i, pa.Substring(pa.LastIndexOf('!') + 1).Replace("$", "")); } catch { }
                if (old.IsSheetHidden(i) || old.IsSheetVeryHidden(i)) nw.SetSheetHidden(i, old.IsSheetVeryHidden(i) ? NPOI.SS.UserModel.SheetState.VeryHidden : NPOI.SS.UserModel.SheetState.Hidden);
                var ur = (Rng)from.UsedRange;
                ur.CopyTo(to, ur.R1, ur.C1, true);
            }
            nw.SetActiveSheet(old.ActiveSheetIndex);
            W = nw; FileFormat = f; _eval = null;
            StyleCache.Clear(); FontCache.Clear(); _keys.Clear();
            foreach (var kv in target.StyleCache) StyleCache[kv.Key] = kv.Value;
            foreach (var kv in target.FontCache) FontCache[kv.Key] = kv.Value;
            foreach (var kv in target._keys) _keys[kv.Key] = kv.Value;
            for (int i = 0; i < oldSheets.Count; i++) oldSheets[i].S = nw.GetSheetAt(i);
        }

        internal void Activate(Worksheet ws)
        {
            int i = W.GetSheetIndex(ws.S);
            W.SetActiveSheet(i);
            W.SetSelectedTab(i);
            Changed();
        }
        internal void Remove(Worksheet ws)
        {
            int i = W.GetSheetIndex(ws.S);
            if (i < 0) return;
            _sheets.Remove(ws);
            W.RemoveSheetAt(i);
            Changed();
        }
        internal void Reorder() { _sheets.Sort((a, b) => W.GetSheetIndex(a.S).CompareTo(W.GetSheetIndex(b.S))); Changed(); }

        string NewSheetName()
        {
            for (int i = _sheets.Count + 1; ; i++) { string n = "Sheet" + i; if (W.GetSheet(n) == null) return n; }
        }

        // IWorksheets / ISheets
        public int Count => _sheets.Count;
        IWorksheet IWorksheets.this[int index] => index >= 0 && index < _sheets.Count ? _sheets[index] : null;
        IWorksheet IWorksheets.this[string name] => _sheets.Find(s => string.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase));
        ISheet ISheets.this[int index] => index >= 0 && index < _sheets.Count ? _sheets[index] : null;
        ISheet ISheets.this[string name] => ((IWorksheets)this)[name];
        public IWorksheet Add()
        {
            var ws = new Worksheet(this, W.CreateSheet(NewSheetName()));
            _sheets.Add(ws);
            Changed();
            return ws;
        }
        IEnumerator IEnumerable.GetEnumerator() { return new List<Worksheet>(_sheets).GetEnumerator(); }

        // INames (workbook scope)
        IName INames.this[string name] { get { var n = W.GetName(name); return n == null ? null : new NameOf(this, n); } }
        IName INames.Add(string name, string refersTo) => AddName(name, refersTo, -1);
        /// <summary>
        /// The reference style is ignored, so refersTo is read as A1 even when R1C1 is asked for,
        /// unlike SpreadsheetGear.
        /// </summary>
        IName INames.Add(string name, string refersTo, ReferenceStyle referenceStyle) => AddName(name, refersTo, -1);
        internal IName AddName(string name, string refersTo, int sheetIndex)
        {
            N.IName n = null;
            foreach (var x in W.GetNames(name)) if (x.SheetIndex == sheetIndex) n = x;
            if (n == null) { n = W.CreateName(); if (sheetIndex >= 0) n.SheetIndex = sheetIndex; n.NameName = name; }
            n.RefersToFormula = Formulas.ToInvariant(StripEq(refersTo), Culture);
            Changed();
            return new NameOf(this, n);
        }
        internal static string StripEq(string s) { s = s ?? ""; return s.StartsWith("=") ? s.Substring(1) : s; }
    }

    internal sealed class WorkbookWindowInfo : IWorkbookWindowInfo
    {
        public bool DisplayWorkbookTabs { get; set; } = true;
    }

    internal sealed class NameOf : IName
    {
        readonly Workbook _b; readonly N.IName _n;
        public NameOf(Workbook b, N.IName n) { _b = b; _n = n; }
        public string Name => _n.NameName;
        public string RefersTo
        {
            get { return "=" + Formulas.FromInvariant(_n.RefersToFormula, _b.Culture); }
            set { _n.RefersToFormula = Formulas.ToInvariant(Workbook.StripEq(value), _b.Culture); _b.Changed(); }
        }
        public IRange RefersToRange
        {
            get
            {
                try
                {
                    var ar = new NPOI.SS.Util.AreaReference(_n.RefersToFormula, _b.IsXls ? NPOI.SS.SpreadsheetVersion.EXCEL97 : NPOI.SS.SpreadsheetVersion.EXCEL2007);
                    var f = ar.FirstCell; var l = ar.LastCell;
                    var ws = (Worksheet)((IWorkbook)_b).Worksheets[f.SheetName ?? _b.W.GetSheetName(Math.Max(0, _n.SheetIndex))];
                    return ws == null ? null : new Rng(ws, f.Row, f.Col, l.Row, l.Col);
                }
                catch { return null; }
            }
        }
        public void Delete() { _b.W.RemoveName(_n); _b.Changed(); }
    }
}
