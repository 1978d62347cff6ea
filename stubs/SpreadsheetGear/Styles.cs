// Stand-in for SpreadsheetGear (not served by NuGet): cell formats kept as NPOI cell styles, one style per distinct format.
using System;
using System.Collections.Generic;
using System.Drawing;
using NPOI.HSSF.UserModel;
using NPOI.SS.UserModel;
using NPOI.XSSF.UserModel;
using N = NPOI.SS.UserModel;

namespace SpreadsheetGear
{
    /// <summary>
    /// Only the formats held in these fields survive a change. Once any format of a cell is
    /// changed, its fill patterns other than solid, indent, text rotation and diagonal borders are
    /// dropped, whereas SpreadsheetGear keeps them.
    /// </summary>
    internal sealed class StyleKey : IEquatable<StyleKey>
    {
        public string FontName = "Arial"; public double FontSize = 10; public bool Bold, Italic, Strike; public byte Underline;
        public int FontColor; public int Fill;
        public HorizontalAlignment HA = HorizontalAlignment.General; public N.VerticalAlignment VA = N.VerticalAlignment.Bottom;
        public bool Wrap; public string Format = "General"; public bool Locked = true;
        public BorderStyle BL, BT, BR, BB; public int CL, CT, CR, CB;

        public StyleKey Clone() { return (StyleKey)MemberwiseClone(); }
        public bool Equals(StyleKey o) =>
            o != null && FontName == o.FontName && FontSize == o.FontSize && Bold == o.Bold && Italic == o.Italic && Strike == o.Strike && Underline == o.Underline &&
            FontColor == o.FontColor && Fill == o.Fill && HA == o.HA && VA == o.VA && Wrap == o.Wrap && Format == o.Format && Locked == o.Locked &&
            BL == o.BL && BT == o.BT && BR == o.BR && BB == o.BB && CL == o.CL && CT == o.CT && CR == o.CR && CB == o.CB;
        public override bool Equals(object obj) => Equals(obj as StyleKey);
        public override int GetHashCode() => ((FontName ?? "").GetHashCode() * 31 + FontSize.GetHashCode()) * 31 + (Format ?? "").GetHashCode() ^ Fill ^ FontColor * 7 ^ ((int)HA << 3) ^ ((int)VA << 6) ^ ((int)BL << 9) ^ ((int)BT << 13) ^ ((int)BR << 17) ^ ((int)BB << 21) ^ (Bold ? 1 << 25 : 0) ^ (Italic ? 1 << 26 : 0) ^ (Wrap ? 1 << 27 : 0);
    }

    internal static class Styles
    {
        static readonly int[] Palette = {
            0x000000, 0xFFFFFF, 0xFF0000, 0x00FF00, 0x0000FF, 0xFFFF00, 0xFF00FF, 0x00FFFF, 0x800000, 0x008000, 0x000080, 0x808000, 0x800080, 0x008080,
            0xC0C0C0, 0x808080, 0x9999FF, 0x993366, 0xFFFFCC, 0xCCFFFF, 0x660066, 0xFF8080, 0x0066CC, 0xCCCCFF, 0x000080, 0xFF00FF, 0xFFFF00, 0x00FFFF,
            0x800080, 0x800000, 0x008080, 0x0000FF, 0x00CCFF, 0xCCFFFF, 0xCCFFCC, 0xFFFF99, 0x99CCFF, 0xFF99CC, 0xCC99FF, 0xFFCC99, 0x3366FF, 0x33CCCC,
            0x99CC00, 0xFFCC00, 0xFF9900, 0xFF6600, 0x666699, 0x969696, 0x003366, 0x339966, 0x003300, 0x333300, 0x993300, 0x993366, 0x333399, 0x333333 };

        // Excel's default 56-colour palette: index 1 to 56.
        internal static Color FromIndex(int i) { return i >= 1 && i <= 56 ? Color.FromArgb(255, Color.FromArgb(Palette[i - 1])) : Color.Black; }
        internal static int IndexOf(Color c)
        {
            int best = 1, d = int.MaxValue;
            for (int i = 0; i < Palette.Length; i++)
            {
                int p = Palette[i]; int dr = ((p >> 16) & 255) - c.R, dg = ((p >> 8) & 255) - c.G, db = (p & 255) - c.B;
                int x = dr * dr + dg * dg + db * db; if (x < d) { d = x; best = i + 1; }
            }
            return best;
        }
        internal static int Argb(Color c) => c.IsEmpty ? 0 : (int)(0xFF000000 | (uint)(c.R << 16 | c.G << 8 | c.B));
        internal static Color ToColor(int argb) => argb == 0 ? Color.Empty : Color.FromArgb(255, Color.FromArgb(argb & 0xFFFFFF));
        internal static int Argb(byte[] rgb) => rgb == null || rgb.Length < 3 ? 0 : (int)(0xFF000000 | (uint)(rgb[rgb.Length - 3] << 16 | rgb[rgb.Length - 2] << 8 | rgb[rgb.Length - 1]));
    }

    internal sealed partial class Workbook
    {
        internal readonly Dictionary<StyleKey, ICellStyle> StyleCache = new Dictionary<StyleKey, ICellStyle>();
        internal readonly Dictionary<string, N.IFont> FontCache = new Dictionary<string, N.IFont>();
        readonly Dictionary<short, StyleKey> _keys = new Dictionary<short, StyleKey>();

        int HssfArgb(short index)
        {
            if (index == 64 || index == 0x7FFF || index <= 0) return 0;
            var c = ((HSSFWorkbook)W).GetCustomPalette().GetColor(index);
            if (c == null) return 0;
            var t = c.RGB; return Styles.Argb(t);
        }
        short HssfIndex(int argb)
        {
            var c = Styles.ToColor(argb);
            var p = ((HSSFWorkbook)W).GetCustomPalette();
            var x = p.FindColor(c.R, c.G, c.B) ?? p.FindSimilarColor(c.R, c.G, c.B);
            return x.Indexed;
        }
        static int X(XSSFColor c) => c == null || c.IsAuto ? 0 : Styles.Argb(c.RGB);

        internal StyleKey KeyOf(ICellStyle st)
        {
            if (st == null) st = W.GetCellStyleAt(0);
            if (_keys.TryGetValue(st.Index, out var k)) return k;
            k = new StyleKey();
            var f = st.GetFont(W);
            k.FontName = f.FontName; k.FontSize = f.FontHeightInPoints; k.Bold = f.IsBold; k.Italic = f.IsItalic; k.Strike = f.IsStrikeout; k.Underline = (byte)f.Underline;
            k.HA = st.Alignment; k.VA = st.VerticalAlignment; k.Wrap = st.WrapText; k.Format = st.GetDataFormatString() ?? "General"; k.Locked = st.IsLocked;
            k.BL = st.BorderLeft; k.BT = st.BorderTop; k.BR = st.BorderRight; k.BB = st.BorderBottom;
            if (st is XSSFCellStyle xs)
            {
                k.FontColor = X(((XSSFFont)f).GetXSSFColor());
                if (st.FillPattern == FillPattern.SolidForeground) k.Fill = X((XSSFColor)xs.FillForegroundColorColor);
                k.CL = X(xs.LeftBorderXSSFColor); k.CT = X(xs.TopBorderXSSFColor); k.CR = X(xs.RightBorderXSSFColor); k.CB = X(xs.BottomBorderXSSFColor);
            }
            else
            {
                k.FontColor = f.Color == N.IndexedColors.Automatic.Index || f.Color == 8 ? 0 : HssfArgb(f.Color);
                if (st.FillPattern == FillPattern.SolidForeground) k.Fill = HssfArgb(st.FillForegroundColor);
                k.CL = HssfArgb(st.LeftBorderColor); k.CT = HssfArgb(st.TopBorderColor); k.CR = HssfArgb(st.RightBorderColor); k.CB = HssfArgb(st.BottomBorderColor);
            }
            _keys[st.Index] = k;
            StyleCache[k] = st;
            return k;
        }

        internal ICellStyle StyleFor(StyleKey k)
        {
            if (StyleCache.TryGetValue(k, out var st)) return st;
            st = W.CreateCellStyle();
            st.SetFont(FontFor(k));
            st.Alignment = k.HA; st.VerticalAlignment = k.VA; st.WrapText = k.Wrap; st.IsLocked = k.Locked;
            st.DataFormat = W.CreateDataFormat().GetFormat(k.Format ?? "General");
            st.BorderLeft = k.BL; st.BorderTop = k.BT; st.BorderRight = k.BR; st.BorderBottom = k.BB;
            if (st is XSSFCellStyle xs)
            {
                if (k.Fill != 0) { xs.SetFillForegroundColor(XColor(k.Fill)); xs.FillPattern = FillPattern.SolidForeground; }
                if (k.CL != 0) xs.SetLeftBorderColor(XColor(k.CL));
                if (k.CT != 0) xs.SetTopBorderColor(XColor(k.CT));
                if (k.CR != 0) xs.SetRightBorderColor(XColor(k.CR));
                if (k.CB != 0) xs.SetBottomBorderColor(XColor(k.CB));
            }
            else
            {
                if (k.Fill != 0) { st.FillForegroundColor = HssfIndex(k.Fill); st.FillPattern = FillPattern.SolidForeground; }
                if (k.CL != 0) st.LeftBorderColor = HssfIndex(k.CL);
                if (k.CT != 0) st.TopBorderColor = HssfIndex(k.CT);
                if (k.CR != 0) st.RightBorderColor = HssfIndex(k.CR);
                if (k.CB != 0) st.BottomBorderColor = HssfIndex(k.CB);
            }
            var key = k.Clone();
            StyleCache[key] = st; _keys[st.Index] = key;
            return st;
        }
        static XSSFColor XColor(int argb) { var c = Styles.ToColor(argb); return new XSSFColor(new byte[] { c.R, c.G, c.B }); }

        N.IFont FontFor(StyleKey k)
        {
            string id = k.FontName + "|" + k.FontSize + "|" + k.Bold + k.Italic + k.Strike + k.Underline + "|" + k.FontColor;
            if (FontCache.TryGetValue(id, out var f)) return f;
            f = W.CreateFont();
            f.FontName = k.FontName; f.FontHeightInPoints = k.FontSize; f.IsBold = k.Bold; f.IsItalic = k.Italic; f.IsStrikeout = k.Strike; f.Underline = (FontUnderlineType)k.Underline;
            if (k.FontColor != 0)
            {
                if (f is XSSFFont xf) xf.SetColor(XColor(k.FontColor)); else f.Color = HssfIndex(k.FontColor);
            }
            FontCache[id] = f;
            return f;
        }
    }
}
