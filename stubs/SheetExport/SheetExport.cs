// Stand-in for the outside sheet exporter, which is not in this code base: 005's Form1 (File menu, "save the sheet to a
// file", mnu_SavePDF_Click) runs it by the command line in testEtaExport.txt (beside the program's Data folder) and waits.
// Its arguments, as Form1 passes them: "output file" (.xlsx, .xls or .pdf), the sheet's class name, "data file" (the
// sheet's table as mDataTable.WriteTempForSave writes it, compressed by CompressFuns.CompressByte with Form1's key), the
// sheet's column widths joined by commas, and the sheet's info (a StringHash.ToStrX compressed by CompressString): the
// project and item names and the price methods. It writes the project and item names, then the table's column names and
// cells (a packed cell's value), into one worksheet named after the class, with the sheet's widths, as .xls or .xlsx by
// the output's extension.
// A .pdf it does not write (Form1 then finds no file and says nothing).
using System;
using System.Globalization;
using System.IO;
using System.Text;
using BrameNix;
using FenveVia.Compression;
using MiraLio.EtaData;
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
        if (ext != ".xls" && ext != ".xlsx") return 0;

        var hash = new StringHash(CompressFuns.DeCompressString(info, ""));
        byte[] data = CompressFuns.DecompressByte(File.ReadAllBytes(dataFile), "837246t1783as");
        string text = data == null ? "" : new UTF8Encoding(false).GetString(data);

        IWorkbook wb = Factory.GetWorkbook();
        IWorksheet ws = wb.Worksheets[0];
        ws.Name = className;
        ws.Cells[0, 0].Value = hash["TenCongTrinh", "", false];
        ws.Cells[1, 0].Value = hash["TenHangMuc", "", false];
        string[] rows = text == "" ? new string[0] : text.Split(new[] { ConstDefinition.sp_oDataRow }, StringSplitOptions.None);
        Type[] types = new Type[0];
        for (int r = 0; r < rows.Length; r++)
        {
            string[] cells = rows[r].Split(new[] { ConstDefinition.sp_iDataRow }, StringSplitOptions.None);
            if (r == 0) types = new Type[cells.Length];
            for (int c = 0; c < cells.Length; c++)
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
        string[] w = widths.Split(',');
        for (int c = 0; c < w.Length; c++)
        {
            int px;
            // The sheet's widths are pixels; a character of the default font is about 7.
            if (int.TryParse(w[c], out px) && px > 0) ws.Cells[0, c].ColumnWidth = px / 7.0;
        }
        wb.SaveAs(output, ext == ".xls" ? FileFormat.Excel8 : FileFormat.OpenXMLWorkbook);
        return 0;
    }
}
