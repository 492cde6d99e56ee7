// Stand-in for WPF's PresentationCore under mono (see the .csproj): Color, SolidColorBrush and BrushConverter,
// which reads "#RGB", "#ARGB", "#RRGGBB", "#AARRGGBB" and the named colours as WPF does.
using System.ComponentModel;
using System.Globalization;

namespace System.Windows.Media
{
    public struct Color
    {
        public byte A { get; set; }
        public byte R { get; set; }
        public byte G { get; set; }
        public byte B { get; set; }

        public static Color FromArgb(byte a, byte r, byte g, byte b) { return new Color { A = a, R = r, G = g, B = b }; }

        public override string ToString() { return string.Format("#{0:X2}{1:X2}{2:X2}{3:X2}", A, R, G, B); }
    }

    public class Brush { }

    public sealed class SolidColorBrush : Brush
    {
        public SolidColorBrush(Color color) { Color = color; }

        public Color Color { get; set; }
    }

    public sealed class BrushConverter : TypeConverter
    {
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType) { return sourceType == typeof(string); }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            string s = (value as string ?? throw new NotSupportedException()).Trim();
            if (!s.StartsWith("#"))
            {
                Drawing.Color named = Drawing.Color.FromName(s);
                if (!named.IsKnownColor) throw new FormatException("Token is not valid.");
                return new SolidColorBrush(Color.FromArgb(named.A, named.R, named.G, named.B));
            }
            string hex = s.Substring(1);
            if (hex.Length == 3 || hex.Length == 4)
                hex = string.Concat(Array.ConvertAll(hex.ToCharArray(), c => new string(c, 2)));
            if (hex.Length == 6) hex = "FF" + hex;
            uint argb;
            if (hex.Length != 8 || !uint.TryParse(hex, NumberStyles.HexNumber, CultureInfo.InvariantCulture, out argb))
                throw new FormatException("Token is not valid.");
            return new SolidColorBrush(Color.FromArgb((byte)(argb >> 24), (byte)(argb >> 16), (byte)(argb >> 8), (byte)argb));
        }
    }
}
