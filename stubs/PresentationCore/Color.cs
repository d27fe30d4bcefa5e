// Stand-in for WPF's PresentationCore, which Mono does not have: only the colour types that 001's config uses,
// so the tests can load it. The program on Windows uses the real assembly.
using System.Globalization;

namespace System.Windows.Media
{
    public struct Color
    {
        public byte A, R, G, B;

        public static Color FromArgb(byte a, byte r, byte g, byte b) { return new Color { A = a, R = r, G = g, B = b }; }

        public override string ToString() { return string.Format(CultureInfo.InvariantCulture, "#{0:X2}{1:X2}{2:X2}{3:X2}", A, R, G, B); }
    }

    public class ColorConverter
    {
        // "#AARRGGBB", "#RRGGBB" or a colour name.
        public static object ConvertFromString(string value)
        {
            if (value == null) throw new NotSupportedException();
            string text = value.Trim();
            if (text.StartsWith("#"))
            {
                uint argb = uint.Parse(text.Substring(1), NumberStyles.HexNumber, CultureInfo.InvariantCulture);
                if (text.Length == 7) argb |= 0xFF000000;
                else if (text.Length != 9) throw new FormatException(value);
                return Color.FromArgb((byte)(argb >> 24), (byte)(argb >> 16), (byte)(argb >> 8), (byte)argb);
            }
            var named = System.Drawing.Color.FromName(text);
            if (!named.IsKnownColor) throw new FormatException(value);
            return Color.FromArgb(named.A, named.R, named.G, named.B);
        }
    }
}
