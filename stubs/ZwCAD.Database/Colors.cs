// Part of the plain stand-in for ZwCAD's .NET API: ZwSoft.ZwCAD.Colors (index, true colour, ByLayer, ByBlock).
using System;
using System.Linq;

namespace ZwSoft.ZwCAD.Colors
{
    /// <summary>
    /// Only four colour methods exist here (ByLayer, ByBlock, ByColor, ByAci), with the host's
    /// numeric values; unlike ZwCAD, which also has methods such as None, ByPen and Foreground, no
    /// colour in this stub can take another method.
    /// </summary>
    public enum ColorMethod
    {
        ByBlock = 0xC1, ByLayer = 0xC0, ByColor = 0xC2, ByAci = 0xC3
    }

    /// <summary>
    /// ToString gives the index for an index colour ("7"), "BYLAYER", "BYBLOCK", or "R,G,B" for a true colour;
    /// Parse reads the same forms.
    /// </summary>
    public sealed class Color
    {
        public ColorMethod ColorMethod { get; }
        readonly short index;
        readonly byte r, g, b;

        Color(ColorMethod method, short index, byte r, byte g, byte b) { ColorMethod = method; this.index = index; this.r = r; this.g = g; this.b = b; }

        public static Color FromColorIndex(ColorMethod method, short index)
        {
            if (index == 256 || method == ColorMethod.ByLayer) return new Color(ColorMethod.ByLayer, 256, 0, 0, 0);
            if (index == 0 || method == ColorMethod.ByBlock) return new Color(ColorMethod.ByBlock, 0, 0, 0, 0);
            if (index < 1 || index > 255) throw new ArgumentOutOfRangeException(nameof(index));
            return new Color(ColorMethod.ByAci, index, 0, 0, 0);
        }
        public static Color FromRgb(byte red, byte green, byte blue) => new Color(ColorMethod.ByColor, 0, red, green, blue);

        public bool IsByLayer => ColorMethod == ColorMethod.ByLayer;
        public bool IsByBlock => ColorMethod == ColorMethod.ByBlock;
        public bool IsByColor => ColorMethod == ColorMethod.ByColor;

        /// <summary>The index; a true colour answers the nearest index colour.</summary>
        public short ColorIndex
        {
            get
            {
                if (ColorMethod != ColorMethod.ByColor) return index;
                return (short)Enumerable.Range(1, 255).OrderBy(i => { var c = Aci(i); return Sq(c.R - r) + Sq(c.G - g) + Sq(c.B - b); }).First();
            }
        }
        static int Sq(int v) => v * v;

        public System.Drawing.Color ColorValue => ColorMethod == ColorMethod.ByColor ? System.Drawing.Color.FromArgb(r, g, b)
            : ColorMethod == ColorMethod.ByAci ? Aci(index) : System.Drawing.Color.FromArgb(255, 255, 255);
        public byte Red => ColorValue.R;
        public byte Green => ColorValue.G;
        public byte Blue => ColorValue.B;

        /// <summary>The AutoCAD Color Index palette: 1-9 named colours, 10-249 by hue/shade, 250-255 greys.</summary>
        internal static System.Drawing.Color Aci(int i)
        {
            var basic = new[] { 0x000000, 0xFF0000, 0xFFFF00, 0x00FF00, 0x00FFFF, 0x0000FF, 0xFF00FF, 0xFFFFFF, 0x808080, 0xC0C0C0 };
            if (i < 10) return System.Drawing.Color.FromArgb(255, System.Drawing.Color.FromArgb(basic[i]));
            if (i >= 250) { int v = new[] { 51, 91, 132, 173, 214, 255 }[i - 250]; return System.Drawing.Color.FromArgb(v, v, v); }
            double hue = (i / 10 - 1) * 15.0, value = new[] { 1.0, 0.8, 0.6, 0.5, 0.3 }[(i % 10) / 2], sat = i % 2 == 0 ? 1.0 : 0.5;
            Func<double, int> ch = n => { double k = (n + hue / 60) % 6; return (int)Math.Round(255 * value * (1 - sat * Math.Max(0, Math.Min(Math.Min(k, 4 - k), 1)))); };
            return System.Drawing.Color.FromArgb(ch(5), ch(3), ch(1));
        }

        public override string ToString() =>
            IsByLayer ? "BYLAYER" : IsByBlock ? "BYBLOCK" : IsByColor ? $"{r},{g},{b}" : index.ToString();

        public static Color Parse(string s)
        {
            s = (s ?? "").Trim();
            if (s.Equals("BYLAYER", StringComparison.OrdinalIgnoreCase) || s == "") return FromColorIndex(ColorMethod.ByLayer, 256);
            if (s.Equals("BYBLOCK", StringComparison.OrdinalIgnoreCase)) return FromColorIndex(ColorMethod.ByBlock, 0);
            var p = s.Split(',');
            if (p.Length == 3) return FromRgb(byte.Parse(p[0]), byte.Parse(p[1]), byte.Parse(p[2]));
            return FromColorIndex(ColorMethod.ByAci, short.Parse(s));
        }

        public override bool Equals(object o) => o is Color c && c.ColorMethod == ColorMethod && c.index == index && c.r == r && c.g == g && c.b == b;
        public override int GetHashCode() => ToString().GetHashCode();
        public static bool operator ==(Color a, Color b) => ReferenceEquals(a, null) ? ReferenceEquals(b, null) : a.Equals(b);
        public static bool operator !=(Color a, Color b) => !(a == b);
    }
}
