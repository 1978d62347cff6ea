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

    public partial class WorkbookView : Control
    {
        public event CellEndEditEventHandler CellEndEdit;
        public event RangeChangedEventHandler RangeChanged;
        public event RangeSelectionChangedEventHandler RangeSelectionChanged;
        public event ActiveTabChangedEventHandler ActiveTabChanged;
        public IWorkbook ActiveWorkbook { get; set; }
        public IWorksheet ActiveWorksheet { get; set; }
        public ISheet ActiveSheet { get; set; }
        public IRange ActiveCell { get; }
        public IRange RangeSelection { get; }
        public IWorkbookSet ActiveWorkbookSet { get; set; }
        public IWorkbookWindowInfo ActiveWorkbookWindowInfo { get; }
        public string WorkbookSetState { get; set; }
        public void GetLock() { }
        public void ReleaseLock() { }
    }

    public partial class FormulaBar : Control
    {
        public WorkbookView WorkbookView { get; set; }
    }
}
