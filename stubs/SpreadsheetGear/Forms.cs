// Stand-in for SpreadsheetGear (not served by NuGet): the Windows Forms controls, written from the calls in this code base.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace SpreadsheetGear.Windows.Forms
{
    public class CellEndEditEventArgs : EventArgs
    {
        public CellEndEditEventArgs(IRange rangeSelection, string entry) { RangeSelection = rangeSelection; Entry = entry; }
        public IRange RangeSelection { get; }
        public string Entry { get; }
        public bool Cancel { get; set; }
    }
    public class RangeChangedEventArgs : EventArgs
    {
        public RangeChangedEventArgs(IRange range) { Range = range; }
        public IRange Range { get; }
    }
    public class RangeSelectionChangedEventArgs : EventArgs
    {
        public RangeSelectionChangedEventArgs(IRange rangeSelection) { RangeSelection = rangeSelection; }
        public IRange RangeSelection { get; }
    }
    public class ActiveTabChangedEventArgs : EventArgs
    {
        public ActiveTabChangedEventArgs(ISheet sheet) { Sheet = sheet; }
        public ISheet Sheet { get; }
    }
    public delegate void CellEndEditEventHandler(object sender, CellEndEditEventArgs e);
    public delegate void RangeChangedEventHandler(object sender, RangeChangedEventArgs e);
    public delegate void RangeSelectionChangedEventHandler(object sender, RangeSelectionChangedEventArgs e);
    public delegate void ActiveTabChangedEventHandler(object sender, ActiveTabChangedEventArgs e);

    // A grid that shows the active sheet of its workbook: select cells with mouse or keys, edit them in place, switch sheets on the tabs.
    public class WorkbookView : Control
    {
        public event CellEndEditEventHandler CellEndEdit;
        public event RangeChangedEventHandler RangeChanged;
        public event RangeSelectionChangedEventHandler RangeSelectionChanged;
        public event ActiveTabChangedEventHandler ActiveTabChanged;

        const int HeaderH = 20, HeaderW = 40, TabH = 22;
        IWorkbook _book;
        IWorkbookSet _set;
        readonly System.Collections.Generic.Stack<IWorkbookSet> _locks = new System.Collections.Generic.Stack<IWorkbookSet>();
        readonly VScrollBar _v = new VScrollBar { Dock = DockStyle.Right, Minimum = 0, Maximum = 1000, SmallChange = 1, LargeChange = 10 };
        readonly HScrollBar _h = new HScrollBar { Dock = DockStyle.Bottom, Minimum = 0, Maximum = 200, SmallChange = 1, LargeChange = 5 };
        readonly TextBox _editor = new TextBox { Visible = false, BorderStyle = BorderStyle.FixedSingle };
        Point? _dragFrom;

        public WorkbookView()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.Selectable | ControlStyles.ResizeRedraw, true);
            BackColor = Color.White; TabStop = true;
            Controls.Add(_editor); Controls.Add(_v); Controls.Add(_h);
            _v.Scroll += (s, e) => { var w = Sheet; if (w != null) { w.WindowInfo.ScrollRow = _v.Value; Invalidate(); } };
            _h.Scroll += (s, e) => { var w = Sheet; if (w != null) { w.WindowInfo.ScrollColumn = _h.Value; Invalidate(); } };
            _editor.KeyDown += Editor_KeyDown;
        }

        public IWorkbook ActiveWorkbook
        {
            get { if (_book == null) ActiveWorkbook = ActiveWorkbookSet.Workbooks.Add(); return _book; }
            set
            {
                HideEditor();
                if (_book is Workbook old) old.Touched -= Repaint;
                _book = value;
                if (value is Workbook b) b.Touched += Repaint;
                if (value != null) _set = value.WorkbookSet;
                SyncScroll(); Invalidate();
            }
        }
        public IWorksheet ActiveWorksheet
        {
            get { return ActiveWorkbook.ActiveWorksheet; }
            set { ActiveSheet = value; }
        }
        public ISheet ActiveSheet
        {
            get { return ActiveWorksheet; }
            set
            {
                if (value == null) return;
                HideEditor();
                if (value.Workbook != _book) ActiveWorkbook = value.Workbook;
                value.Select(); SyncScroll(); Invalidate();
                ActiveTabChanged?.Invoke(this, new ActiveTabChangedEventArgs(value));
            }
        }
        IWorksheet Sheet => _book?.ActiveWorksheet;
        public IRange ActiveCell { get { var s = ActiveWorksheet.WindowInfo.RangeSelection; return s[0, 0]; } }
        public IRange RangeSelection => ActiveWorksheet.WindowInfo.RangeSelection;
        public IWorkbookSet ActiveWorkbookSet
        {
            get { return _set ?? (_set = Factory.GetWorkbookSet()); }
            set { _set = value; }
        }
        public IWorkbookWindowInfo ActiveWorkbookWindowInfo => ActiveWorkbook.WindowInfo;
        public string WorkbookSetState { get; set; }
        public void GetLock() { var s = ActiveWorkbookSet; s.GetLock(); _locks.Push(s); }
        public void ReleaseLock() { if (_locks.Count > 0) _locks.Pop().ReleaseLock(); Repaint(); }
        bool _dirty;
        void Repaint()
        {
            if (_dirty || !IsHandleCreated || IsDisposed) return;
            _dirty = true;
            BeginInvoke(new Action(() => { _dirty = false; SyncScroll(); Invalidate(); }));
        }

        // ---- geometry
        static int ColPx(IWorksheet ws, int c) { var r = ws.Cells[0, c].EntireColumn; return r.Hidden ? 0 : Math.Max(0, (int)Math.Round(r.ColumnWidth * 7 + 5)); }
        static int RowPx(IWorksheet ws, int r) { var x = ws.Cells[r, 0].EntireRow; return x.Hidden ? 0 : Math.Max(0, (int)Math.Round(x.RowHeight * 96 / 72)); }
        bool Tabs => _book == null || _book.WindowInfo.DisplayWorkbookTabs;
        Rectangle GridArea => new Rectangle(HeaderW, HeaderH, Math.Max(0, ClientSize.Width - HeaderW - _v.Width), Math.Max(0, ClientSize.Height - HeaderH - _h.Height - (Tabs ? TabH : 0)));
        int ColX(IWorksheet ws, int c) { int x = HeaderW; for (int i = ws.WindowInfo.ScrollColumn; i < c; i++) x += ColPx(ws, i); return x; }
        int RowY(IWorksheet ws, int r) { int y = HeaderH; for (int i = ws.WindowInfo.ScrollRow; i < r; i++) y += RowPx(ws, i); return y; }
        bool HitCell(Point p, out int row, out int col)
        {
            row = col = -1; var ws = Sheet; if (ws == null || !GridArea.Contains(p)) return false;
            int x = HeaderW; for (col = ws.WindowInfo.ScrollColumn; col < 16384; col++) { x += ColPx(ws, col); if (x > p.X) break; }
            int y = HeaderH; for (row = ws.WindowInfo.ScrollRow; row < 1048576; row++) { y += RowPx(ws, row); if (y > p.Y) break; }
            return true;
        }
        void SyncScroll()
        {
            var ws = Sheet; if (ws == null) return;
            var u = ws.UsedRange;
            _v.Maximum = Math.Max(u.Row + u.RowCount + 50, ws.WindowInfo.ScrollRow + 50);
            _h.Maximum = Math.Max(u.Column + u.ColumnCount + 10, ws.WindowInfo.ScrollColumn + 10);
            _v.Value = Math.Min(_v.Maximum, ws.WindowInfo.ScrollRow);
            _h.Value = Math.Min(_h.Maximum, ws.WindowInfo.ScrollColumn);
        }

        // ---- painting
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var g = e.Graphics; var ws = Sheet;
            if (ws == null) return;
            var area = GridArea;
            int r0 = ws.WindowInfo.ScrollRow, c0 = ws.WindowInfo.ScrollColumn;
            var cols = new System.Collections.Generic.List<int>(); var xs = new System.Collections.Generic.List<int>();
            for (int c = c0, x = HeaderW; x < area.Right && c < 16384; c++) { xs.Add(x); cols.Add(c); x += ColPx(ws, c); }
            var rows = new System.Collections.Generic.List<int>(); var ys = new System.Collections.Generic.List<int>();
            for (int r = r0, y = HeaderH; y < area.Bottom && r < 1048576; r++) { ys.Add(y); rows.Add(r); y += RowPx(ws, r); }
            var sel = ws.WindowInfo.RangeSelection;
            using (var grid = new Pen(Color.FromArgb(218, 220, 224)))
            using (var hdr = new SolidBrush(Color.FromArgb(240, 240, 240)))
            using (var sf = new StringFormat { LineAlignment = StringAlignment.Center, Alignment = StringAlignment.Center, Trimming = StringTrimming.None, FormatFlags = StringFormatFlags.NoWrap })
            {
                g.SetClip(area);
                var cells = new System.Collections.Generic.List<Tuple<IRange, Rectangle>>();
                for (int i = 0; i < rows.Count; i++)
                    for (int j = 0; j < cols.Count; j++)
                    {
                        int h = RowPx(ws, rows[i]), w = ColPx(ws, cols[j]);
                        if (h == 0 || w == 0) continue;
                        var cell = ws.Cells[rows[i], cols[j]];
                        var ma = cell.MergeArea;
                        var rect = new Rectangle(xs[j], ys[i], w, h);
                        if (ma.CellCount > 1)
                        {
                            if (ma.Row != rows[i] && rows[i] != r0 || ma.Column != cols[j] && cols[j] != c0) continue;
                            rect = new Rectangle(ColX(ws, ma.Column), RowY(ws, ma.Row), 0, 0);
                            int ww = 0; for (int c = ma.Column; c < ma.Column + ma.ColumnCount; c++) ww += ColPx(ws, c);
                            int hh = 0; for (int r = ma.Row; r < ma.Row + ma.RowCount; r++) hh += RowPx(ws, r);
                            rect.Width = ww; rect.Height = hh; cell = ma[0, 0];
                        }
                        cells.Add(Tuple.Create(cell, rect));
                    }
                // Three passes draw fills and gridlines, then text, then borders; pictures, charts
                // and other shapes on the sheet are not drawn, though SpreadsheetGear's view shows
                // them.
                for (int pass = 0; pass < 3; pass++)
                    foreach (var t in cells) DrawCell(g, ws, t.Item1, t.Item2, grid, sf, pass);
                // selection
                if (sel != null)
                {
                    var a = new Rectangle(ColX(ws, sel.Column), RowY(ws, sel.Row), 0, 0);
                    for (int c = sel.Column; c < sel.Column + Math.Min(sel.ColumnCount, 200); c++) a.Width += ColPx(ws, c);
                    for (int r = sel.Row; r < sel.Row + Math.Min(sel.RowCount, 500); r++) a.Height += RowPx(ws, r);
                    using (var p = new Pen(Color.FromArgb(33, 115, 70), 2)) g.DrawRectangle(p, a);
                }
                g.ResetClip();
                // headers
                g.FillRectangle(hdr, 0, 0, ClientSize.Width, HeaderH); g.FillRectangle(hdr, 0, 0, HeaderW, area.Bottom);
                for (int j = 0; j < cols.Count; j++) { var rc = new Rectangle(xs[j], 0, ColPx(ws, cols[j]), HeaderH); if (rc.Width == 0) continue; g.DrawRectangle(grid, rc); g.DrawString(Rng.ColName(cols[j]), Font, Brushes.Black, rc, sf); }
                for (int i = 0; i < rows.Count; i++) { var rc = new Rectangle(0, ys[i], HeaderW, RowPx(ws, rows[i])); if (rc.Height == 0) continue; g.DrawRectangle(grid, rc); g.DrawString((rows[i] + 1).ToString(), Font, Brushes.Black, rc, sf); }
                // sheet tabs
                if (Tabs && _book != null)
                {
                    // Tabs are laid out from the left edge with no scrolling, so tabs past the
                    // control's width cannot be reached; SpreadsheetGear's tab bar has buttons to
                    // move through the sheets.
                    int ty = ClientSize.Height - _h.Height - TabH, tx = 2;
                    g.FillRectangle(hdr, 0, ty, ClientSize.Width, TabH);
                    foreach (var t in TabRects())
                    {
                        bool act = t.Item1 == ws;
                        g.FillRectangle(act ? Brushes.White : hdr, t.Item2); g.DrawRectangle(Pens.Gray, t.Item2);
                        g.DrawString(t.Item1.Name, Font, Brushes.Black, t.Item2, sf);
                    }
                }
            }
        }
        System.Collections.Generic.List<Tuple<IWorksheet, Rectangle>> TabRects()
        {
            var l = new System.Collections.Generic.List<Tuple<IWorksheet, Rectangle>>();
            if (_book == null) return l;
            int ty = ClientSize.Height - _h.Height - TabH, tx = 2;
            using (var g = CreateGraphics())
                foreach (IWorksheet s in _book.Worksheets)
                {
                    if (s.Visible != SheetVisibility.Visible) continue;
                    int w = (int)g.MeasureString(s.Name, Font).Width + 16;
                    l.Add(Tuple.Create(s, new Rectangle(tx, ty + 1, w, TabH - 3))); tx += w + 2;
                }
            return l;
        }
        void DrawCell(Graphics g, IWorksheet ws, IRange cell, Rectangle rect, Pen grid, StringFormat sf0, int pass)
        {
            var k = ((Rng)cell).Key;
            if (pass == 0)
            {
                if (k.Fill != 0) using (var b = new SolidBrush(Styles.ToColor(k.Fill))) g.FillRectangle(b, rect);
                if (ws.WindowInfo.DisplayGridlines) g.DrawRectangle(grid, rect);
                return;
            }
            if (pass == 2)
            {
                DrawBorder(g, k.BL, k.CL, rect.Left, rect.Top, rect.Left, rect.Bottom);
                DrawBorder(g, k.BT, k.CT, rect.Left, rect.Top, rect.Right, rect.Top);
                DrawBorder(g, k.BR, k.CR, rect.Right, rect.Top, rect.Right, rect.Bottom);
                DrawBorder(g, k.BB, k.CB, rect.Left, rect.Bottom, rect.Right, rect.Bottom);
                return;
            }
            string text = cell.Text;
            if (!ws.WindowInfo.DisplayZeros && cell.Value is double d && d == 0) text = "";
            if (text.Length > 0)
            {
                var st = (k.Bold ? FontStyle.Bold : 0) | (k.Italic ? FontStyle.Italic : 0) | (k.Underline != 0 ? FontStyle.Underline : 0) | (k.Strike ? FontStyle.Strikeout : 0);
                Font f; try { f = new Font(k.FontName ?? "Arial", (float)Math.Max(1, k.FontSize), st); } catch { f = new Font(Font, st); }
                using (f)
                using (var sf = new StringFormat(sf0))
                using (var b = new SolidBrush(k.FontColor == 0 ? Color.Black : Styles.ToColor(k.FontColor)))
                {
                    var ha = cell.HorizontalAlignment;
                    bool num = cell.Value is double;
                    sf.Alignment = ha == HAlign.Center || ha == HAlign.CenterAcrossSelection ? StringAlignment.Center : ha == HAlign.Right || (ha == HAlign.General && num) ? StringAlignment.Far : StringAlignment.Near;
                    var va = cell.VerticalAlignment;
                    sf.LineAlignment = va == VAlign.Top ? StringAlignment.Near : va == VAlign.Center ? StringAlignment.Center : StringAlignment.Far;
                    if (k.Wrap) sf.FormatFlags &= ~StringFormatFlags.NoWrap;
                    // Text stays inside its cell, clipped to DrawString's layout rectangle;
                    // SpreadsheetGear, like Excel, lets unwrapped text run over into empty cells
                    // beside it.
                    var tr = Rectangle.Inflate(rect, -2, -1);
                    g.DrawString(text, f, b, tr, sf);
                }
            }
        }
        static void DrawBorder(Graphics g, NPOI.SS.UserModel.BorderStyle b, int color, int x1, int y1, int x2, int y2)
        {
            if (b == NPOI.SS.UserModel.BorderStyle.None) return;
            float w = b == NPOI.SS.UserModel.BorderStyle.Medium || b.ToString().StartsWith("Medium") ? 2 : b == NPOI.SS.UserModel.BorderStyle.Thick || b == NPOI.SS.UserModel.BorderStyle.Double ? 3 : 1;
            using (var p = new Pen(color == 0 ? Color.Black : Styles.ToColor(color), w))
            {
                string n = b.ToString();
                if (n.Contains("Dash")) p.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash;
                else if (n.Contains("Dot") || b == NPOI.SS.UserModel.BorderStyle.Hair) p.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot;
                g.DrawLine(p, x1, y1, x2, y2);
            }
        }

        // ---- selection and editing
        void SelectRange(int r1, int c1, int r2, int c2)
        {
            var ws = Sheet; if (ws == null) return;
            r1 = Math.Max(0, r1); c1 = Math.Max(0, c1); r2 = Math.Max(0, r2); c2 = Math.Max(0, c2);
            var r = ws.Cells[Math.Min(r1, r2), Math.Min(c1, c2), Math.Max(r1, r2), Math.Max(c1, c2)];
            ws.WindowInfo.RangeSelection = r;
            ScrollInto(r1, c1);
            Invalidate();
            RangeSelectionChanged?.Invoke(this, new RangeSelectionChangedEventArgs(ws.WindowInfo.RangeSelection));
        }
        void ScrollInto(int r, int c)
        {
            var ws = Sheet; var a = GridArea;
            if (r < ws.WindowInfo.ScrollRow) ws.WindowInfo.ScrollRow = r;
            while (RowY(ws, r + 1) > a.Bottom && ws.WindowInfo.ScrollRow < r) ws.WindowInfo.ScrollRow++;
            if (c < ws.WindowInfo.ScrollColumn) ws.WindowInfo.ScrollColumn = c;
            while (ColX(ws, c + 1) > a.Right && ws.WindowInfo.ScrollColumn < c) ws.WindowInfo.ScrollColumn++;
            SyncScroll();
        }
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e); Focus();
            foreach (var t in TabRects()) if (t.Item2.Contains(e.Location)) { if (t.Item1 != Sheet) ActiveSheet = t.Item1; return; }
            if (!HitCell(e.Location, out int r, out int c)) return;
            CommitEditor();
            var sel = Sheet.WindowInfo.RangeSelection;
            if ((ModifierKeys & Keys.Shift) != 0 && sel != null) SelectRange(sel.Row, sel.Column, r, c);
            else SelectRange(r, c, r, c);
            _dragFrom = new Point(c, r);
        }
        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (_dragFrom == null || e.Button != MouseButtons.Left || !HitCell(e.Location, out int r, out int c)) return;
            var sel = Sheet.WindowInfo.RangeSelection;
            int r1 = Math.Min(_dragFrom.Value.Y, r), c1 = Math.Min(_dragFrom.Value.X, c);
            if (sel.Row == r1 && sel.Column == c1 && sel.RowCount == Math.Abs(r - _dragFrom.Value.Y) + 1 && sel.ColumnCount == Math.Abs(c - _dragFrom.Value.X) + 1) return;
            SelectRange(_dragFrom.Value.Y, _dragFrom.Value.X, r, c);
        }
        protected override void OnMouseUp(MouseEventArgs e) { base.OnMouseUp(e); _dragFrom = null; }
        protected override void OnMouseDoubleClick(MouseEventArgs e) { base.OnMouseDoubleClick(e); if (HitCell(e.Location, out _, out _)) ShowEditor(null); }
        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e); var ws = Sheet; if (ws == null) return;
            ws.WindowInfo.ScrollRow = Math.Max(0, ws.WindowInfo.ScrollRow - Math.Sign(e.Delta) * 3); SyncScroll(); Invalidate();
        }
        protected override bool IsInputKey(Keys keyData) { return (keyData & Keys.KeyCode) >= Keys.Left && (keyData & Keys.KeyCode) <= Keys.Down || base.IsInputKey(keyData); }
        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e); var ws = Sheet; if (ws == null || e.Handled) return;
            var a = ActiveCell; int r = a.Row, c = a.Column;
            // Only the arrows, Enter, Tab, F2 and Delete act here, and Shift with Tab or Enter
            // still moves forward; SpreadsheetGear's view also handles keys such as Page Up, Page
            // Down, Home, Shift-extended selection and the clipboard shortcuts.
            switch (e.KeyCode)
            {
                case Keys.Up: r--; break;
                case Keys.Down: case Keys.Enter: r++; break;
                case Keys.Left: c--; break;
                case Keys.Right: case Keys.Tab: c++; break;
                case Keys.F2: ShowEditor(null); return;
                case Keys.Delete:
                    var sel = RangeSelection; sel.ClearContents(); Invalidate();
                    RangeChanged?.Invoke(this, new RangeChangedEventArgs(sel)); return;
                default: return;
            }
            e.Handled = true;
            SelectRange(r, c, r, c);
        }
        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            if (!e.Handled && !char.IsControl(e.KeyChar) && Sheet != null) { ShowEditor(e.KeyChar.ToString()); e.Handled = true; }
        }
        /// <summary>
        /// Editing starts here without an event; SpreadsheetGear raises CellBeginEdit first, which
        /// can cancel it.
        /// </summary>
        void ShowEditor(string start)
        {
            var ws = Sheet; if (ws == null) return;
            var a = ActiveCell.MergeArea;
            int w = 0; for (int c = a.Column; c < a.Column + a.ColumnCount; c++) w += ColPx(ws, c);
            int h = 0; for (int r = a.Row; r < a.Row + a.RowCount; r++) h += RowPx(ws, r);
            _editor.Bounds = new Rectangle(ColX(ws, a.Column), RowY(ws, a.Row), Math.Max(w, 40), Math.Max(h, 18));
            _editor.Text = start ?? Convert.ToString(ActiveCell.Formula);
            _editor.Tag = ActiveCell;
            _editor.Visible = true; _editor.Focus();
            _editor.SelectionStart = _editor.Text.Length;
        }
        void HideEditor() { _editor.Visible = false; _editor.Tag = null; }
        void Editor_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Escape) { HideEditor(); Focus(); e.Handled = true; }
            else if (e.KeyCode == Keys.Enter || e.KeyCode == Keys.Tab)
            {
                e.Handled = true; e.SuppressKeyPress = true;
                var cell = _editor.Tag as IRange;
                CommitEditor(); Focus();
                if (cell != null) { if (e.KeyCode == Keys.Enter) SelectRange(cell.Row + 1, cell.Column, cell.Row + 1, cell.Column); else SelectRange(cell.Row, cell.Column + 1, cell.Row, cell.Column + 1); }
            }
        }
        void CommitEditor()
        {
            if (!_editor.Visible || !(_editor.Tag is IRange cell)) return;
            string text = _editor.Text;
            HideEditor();
            Enter(cell, text);
        }
        // The entry a user made in a cell: CellEndEdit first (it may cancel), then the cell takes it and RangeChanged follows.
        internal void Enter(IRange cell, string text)
        {
            var ee = new CellEndEditEventArgs(cell, text);
            CellEndEdit?.Invoke(this, ee);
            if (ee.Cancel) { Invalidate(); return; }
            ((Rng)cell).Enter(text);
            Invalidate();
            RangeChanged?.Invoke(this, new RangeChangedEventArgs(cell));
        }
        protected override void OnResize(EventArgs e) { base.OnResize(e); HideEditor(); }
        protected override void OnLostFocus(EventArgs e) { base.OnLostFocus(e); Invalidate(); }
    }

    // The address of the active cell and its formula; Enter puts the text into the cell through the view.
    public class FormulaBar : Control
    {
        readonly Label _addr = new Label { Dock = DockStyle.Left, Width = 70, TextAlign = ContentAlignment.MiddleCenter, BorderStyle = BorderStyle.FixedSingle };
        readonly TextBox _text = new TextBox { Dock = DockStyle.Fill };
        WorkbookView _view;

        public FormulaBar()
        {
            Height = 24;
            Controls.Add(_text); Controls.Add(_addr);
            _text.KeyDown += (s, e) =>
            {
                if (e.KeyCode == Keys.Enter && WorkbookView != null) { e.Handled = true; e.SuppressKeyPress = true; WorkbookView.Enter(WorkbookView.ActiveCell, _text.Text); WorkbookView.Focus(); }
                else if (e.KeyCode == Keys.Escape) Show();
            };
        }
        public WorkbookView WorkbookView
        {
            get
            {
                if (_view == null && Parent != null) foreach (Control c in Parent.Controls) if (c is WorkbookView v) { WorkbookView = v; break; }
                return _view;
            }
            set
            {
                if (_view != null) { _view.RangeSelectionChanged -= Changed; _view.RangeChanged -= Changed; _view.ActiveTabChanged -= Changed; }
                _view = value;
                if (_view != null) { _view.RangeSelectionChanged += Changed; _view.RangeChanged += Changed; _view.ActiveTabChanged += Changed; }
                Show();
            }
        }
        void Changed(object sender, EventArgs e) { Show(); }
        new void Show()
        {
            var v = _view; if (v == null || v.ActiveWorkbook == null) { _addr.Text = ""; _text.Text = ""; return; }
            var c = v.ActiveCell;
            _addr.Text = c.Address.Replace("$", "");
            _text.Text = Convert.ToString(c.Formula);
        }
        protected override void OnParentChanged(EventArgs e) { base.OnParentChanged(e); var v = WorkbookView; }
        protected override void OnVisibleChanged(EventArgs e) { base.OnVisibleChanged(e); var v = WorkbookView; }
    }
}
