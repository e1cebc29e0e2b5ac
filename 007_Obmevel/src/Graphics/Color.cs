/*
 * Holds an immutable ARGB colour, built from four bytes, from three bytes with full alpha, from a
 * packed uint or from a System.Drawing colour. Equality is by value. ToString and Parse
 * round-trip, because opaque colours print six hex digits and Parse fills the missing alpha with
 * 255. ToNative hands the GDI+ colour to drawing code.
 */
using System;
using System.Globalization;

namespace Obmevel.Graphics
{
    /// <summary>
    /// An ARGB colour. Written as "#RRGGBB" when opaque and "#AARRGGBB" otherwise; Parse also
    /// takes the known colour names.
    /// </summary>
    public class Color
    {
        private readonly byte _a;
        private readonly byte _r;
        private readonly byte _g;
        private readonly byte _b;

        public Color(byte a, byte r, byte g, byte b)
        {
            _a = a;
            _r = r;
            _g = g;
            _b = b;
        }

        public Color(byte r, byte g, byte b) : this(255, r, g, b)
        {
        }

        /// <summary>
        /// Packed as 0xAARRGGBB.
        /// </summary>
        public Color(uint argb) : this((byte)(argb >> 24), (byte)(argb >> 16), (byte)(argb >> 8), (byte)argb)
        {
        }

        public Color(System.Drawing.Color color) : this(color.A, color.R, color.G, color.B)
        {
        }

        public byte A { get { return _a; } }

        public byte R { get { return _r; } }

        public byte G { get { return _g; } }

        public byte B { get { return _b; } }

        public override int GetHashCode()
        {
            // Packs the bytes the same way the uint constructor unpacks them, so equal colours
            // hash alike; an alpha of 128 or more makes the result negative.
            return (_a << 24) | (_r << 16) | (_g << 8) | _b;
        }

        public override bool Equals(object obj)
        {
            Color color = obj as Color;
            // Only another Color with the same four bytes is equal; a System.Drawing.Color
            // argument, for one, gives false.
            return color != null && color._a == _a && color._r == _r && color._g == _g && color._b == _b;
        }

        /// <summary>
        /// "#AARRGGBB", the form XPS markup takes.
        /// </summary>
        public string ToHex()
        {
            return "#" + Utils.Converter.ToHex(_a) + Utils.Converter.ToHex(_r) + Utils.Converter.ToHex(_g) + Utils.Converter.ToHex(_b);
        }

        public override string ToString()
        {
            // Opaque colours drop the alpha pair, so 0xFF336699 prints as #336699 while 0x80336699
            // prints as #80336699.
            if (_a == 255)
            {
                return "#" + Utils.Converter.ToHex(_r) + Utils.Converter.ToHex(_g) + Utils.Converter.ToHex(_b);
            }
            return ToHex();
        }

        /// <summary>
        /// Reads "#RRGGBB", "#AARRGGBB" or a known colour name such as "Black" (any case).
        /// </summary>
        public static Color Parse(string s)
        {
            if (s == null)
            {
                throw new ArgumentNullException("s");
            }
            s = s.Trim();
            uint value;
            // Anything but exactly six or eight hex digits after the hash falls through to the
            // name test, and from there to the FormatException.
            if (s.StartsWith("#") && (s.Length == 7 || s.Length == 9) &&
                uint.TryParse(s.Substring(1), NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture, out value))
            {
                // The six-digit form gets alpha FF ORed in, so "#336699" yields 0xFF336699; the
                // eight-digit form is taken as it stands.
                return s.Length == 7 ? new Color(0xff000000 | value) : new Color(value);
            }
            System.Drawing.KnownColor known;
            // The letter test keeps numeric strings, which Enum.TryParse would accept as enum
            // values, off the name path; an empty string also fails here.
            if (s.Length > 0 && char.IsLetter(s[0]) && Enum.TryParse(s, true, out known))
            {
                return new Color(System.Drawing.Color.FromKnownColor(known));
            }
            throw new FormatException("Not a colour: " + s);
        }

        internal object ToNative(Native.Platform platform)
        {
            // Only the GDI+ platform has a native colour, a boxed System.Drawing.Color; any other
            // platform gets null.
            if (platform == Native.Platform.GDIPlus)
            {
                return System.Drawing.Color.FromArgb(_a, _r, _g, _b);
            }
            return null;
        }
    }
}
