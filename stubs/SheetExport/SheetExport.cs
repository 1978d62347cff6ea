// Stand-in for the outside sheet exporter, which is not in this code base: 005's Form1 (File menu, "save the sheet to a
// file", mnu_SavePDF_Click) runs it by the command line in testEtaExport.txt (beside the program's Data folder) and waits.
// Its arguments, as Form1 passes them: "output file" (.xlsx, .xls or .pdf), the sheet's class name, "data file" (the
// sheet's table as mDataTable.WriteTempForSave writes it, compressed by CompressFuns.CompressByte with Form1's key), the
// sheet's column widths joined by commas, and the sheet's info (a StringHash.ToStrX compressed by CompressString): the
// project and item names and the price methods. It writes the project and item names, then the table's column names and
// cells (a packed cell's value), by RowIndex where the table has one, of the sheet's columns (the table's first ones,
// one a width), into one worksheet named after the class, with the sheet's widths, as .xls or .xlsx by the output's
// extension; for .pdf the same on landscape A4 pages through PDFsharp, the columns the sheet shows (width above 0) as
// wide as there, scaled to the page.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using BrameNix;
using FenveVia.Compression;
using MiraLio.EtaData;
using PdfSharp.Drawing;
using PdfSharp.Fonts;
using PdfSharp.Pdf;
using SpreadsheetGear;

static class SheetExport
{
    static int Main(string[] args)
    {
        if (args.Length < 4) return 1;
        string output = args[0], className = args[1], dataFile = args[2];
        // An empty width list leaves no argument of its own: the info is always the last one.
        string widths = args.Length > 4 ? args[3] : "", info = args[args.Length - 1];
        string ext = Path.GetExtension(output).ToLowerInvariant();
        if (ext != ".xls" && ext != ".xlsx" && ext != ".pdf") return 0;
        string[] w = widths.Split(',');
        // The sheet's columns: as many as it gives widths (the table's own columns follow them).
        int n = widths == "" ? int.MaxValue : w.Length;

        var hash = new StringHash(CompressFuns.DeCompressString(info, ""));
        byte[] data = CompressFuns.DecompressByte(File.ReadAllBytes(dataFile), "837246t1783as");
        string text = data == null ? "" : new UTF8Encoding(false).GetString(data);

        IWorkbook wb = Factory.GetWorkbook();
        IWorksheet ws = wb.Worksheets[0];
        ws.Name = className;
        ws.Cells[0, 0].Value = hash["TenCongTrinh", "", false];
        ws.Cells[1, 0].Value = hash["TenHangMuc", "", false];
        string[] rows = text == "" ? new string[0] : text.Split(new[] { ConstDefinition.sp_oDataRow }, StringSplitOptions.None);
        // The table stores rows in the order they were added; a table with a RowIndex column is put in the sheet's
        // order by it, as the program's own exporters take a sheet (Select("", "RowIndex")).
        int ri = rows.Length < 2 ? -1 : Array.FindIndex(rows[0].Split(new[] { ConstDefinition.sp_iDataRow }, StringSplitOptions.None), h => h.Split(';')[0] == "RowIndex");
        if (ri >= 0) rows = rows.Take(1).Concat(rows.Skip(1).OrderBy(x =>
        {
            string[] cells = x.Split(new[] { ConstDefinition.sp_iDataRow }, StringSplitOptions.None);
            double d;
            return cells.Length > ri && double.TryParse(cells[ri], NumberStyles.Any, CultureInfo.InvariantCulture, out d) ? d : double.MaxValue;
        })).ToArray();
        Type[] types = new Type[0];
        for (int r = 0; r < rows.Length; r++)
        {
            string[] cells = rows[r].Split(new[] { ConstDefinition.sp_iDataRow }, StringSplitOptions.None);
            if (r == 0) types = new Type[cells.Length];
            for (int c = 0; c < Math.Min(cells.Length, n); c++)
            {
                if (r == 0)
                {
                    // The header: "name;type" of each column.
                    int i = cells[c].LastIndexOf(';');
                    types[c] = i < 0 ? typeof(string) : Type.GetType(cells[c].Substring(i + 1)) ?? typeof(string);
                    ws.Cells[3, c].Value = i < 0 ? cells[c] : cells[c].Substring(0, i);
                    continue;
                }
                // A packed cell (its value, formula, font... joined by sp_iCell) gives its value, as the program's cell
                // reader (MiraLio.Converts.CellValue) reads it; a number there is written as a number.
                bool packed = cells[c].Contains(ConstDefinition.sp_iCell);
                object v = packed ? new MiraLio.WelroVan.Range(1, 1, cells[c]).Value : cells[c];
                string s = Convert.ToString(v, CultureInfo.CurrentCulture);
                double d = 0;
                if (v is double || v is int) ws.Cells[3 + r, c].Value = Convert.ToDouble(v);
                else if ((packed || c < types.Length && types[c] != typeof(string)) &&
                    double.TryParse(s, NumberStyles.Any, CultureInfo.CurrentCulture, out d)) ws.Cells[3 + r, c].Value = d;
                else if (s != "") ws.Cells[3 + r, c].Value = s;
            }
        }
        for (int c = 0; c < w.Length; c++)
        {
            int px;
            // The sheet's widths are pixels; a character of the default font is about 7.
            if (int.TryParse(w[c], out px) && px > 0) ws.Cells[0, c].ColumnWidth = px / 7.0;
        }
        if (ext == ".pdf") WritePdf(ws, widths == "" ? Enumerable.Repeat("100", types.Length).ToArray() : w, rows.Length + 2, output);
        else wb.SaveAs(output, ext == ".xls" ? FileFormat.Excel8 : FileFormat.OpenXMLWorkbook);
        return 0;
    }

    // The worksheet's rows 0 to last on landscape A4 pages: the names across the page, then the cells of each column
    // of a width above 0 (100 px each where the sheet gives none), cut to its width.
    static void WritePdf(IWorksheet ws, string[] w, int last, string output)
    {
        GlobalFontSettings.FontResolver = new OneFont();
        var cols = new List<int>();
        var px = new List<double>();
        for (int c = 0; c < w.Length; c++)
        {
            int p;
            if (int.TryParse(w[c], out p) && p > 0) { cols.Add(c); px.Add(p); }
        }
        var doc = new PdfDocument();
        XGraphics g = null;
        double margin = 28, width = 842 - 2 * margin, scale = 1, y = 0, total = 0;
        px.ForEach(p => total += p);
        if (total > 0) scale = width / total;
        var font = new XFont("Sans", Math.Max(4, Math.Min(9, 9 * scale)), XFontStyle.Regular, new XPdfFontOptions(PdfFontEncoding.Unicode));
        double h = font.Size * 1.6;
        for (int r = 0; r <= last; r++)
        {
            if (g == null || y + h > 595 - margin)
            {
                PdfPage page = doc.AddPage();
                page.Orientation = PdfSharp.PageOrientation.Landscape;
                g = XGraphics.FromPdfPage(page);
                y = margin;
            }
            double x = margin;
            for (int i = 0; i < (r < 3 ? 1 : cols.Count); i++)
            {
                string t = Convert.ToString(ws.Cells[r, r < 3 ? 0 : cols[i]].Value, CultureInfo.CurrentCulture);
                double cw = r < 3 ? width : px[i] * scale - 2;
                while (t.Length > 0 && g.MeasureString(t, font).Width > cw) t = t.Substring(0, t.Length - 1);
                g.DrawString(t, font, XBrushes.Black, x, y + font.Size);
                if (r >= 3) x += px[i] * scale;
            }
            y += h;
        }
        doc.Save(output);
    }
}

// The PDF's one font, with Vietnamese: Liberation Sans (Debian's fonts-liberation2, Arial's metrics), else Arial. Not
// DejaVu Sans: it builds the letters with two marks (ấ, ề, ẳ) of composites nested in composites, and the font subset
// PDFsharp 1.50 embeds takes only the first level's parts, so the marks were drawn without outline.
class OneFont : IFontResolver
{
    public FontResolverInfo ResolveTypeface(string family, bool bold, bool italic) { return new FontResolverInfo("Sans"); }

    public byte[] GetFont(string face)
    {
        string f = "/usr/share/fonts/truetype/liberation2/LiberationSans-Regular.ttf";
        return File.ReadAllBytes(File.Exists(f) ? f : Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "arial.ttf"));
    }
}
