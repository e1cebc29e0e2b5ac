/*
 * Numeric constants for Windows Metafile (WMF) data, grouped by the record or object field they
 * fill: header key, GDI modes, brush, hatch and pen styles, record function codes, and text
 * alignment and output options. The values follow the WMF format, so changing one breaks agreement
 * with other metafile readers.
 */
namespace Obmevel.WMF
{
    internal static class Defs
    {
        /// <summary>
        /// First 32-bit value of a placeable WMF header; data that starts with any other value has
        /// no such header.
        /// </summary>
        public const uint PlaceableKey = 0x9AC6CDD7;
        /// <summary>
        /// Font weight cutoff for bold; 600 falls between the Windows normal (400) and bold (700)
        /// weights.
        /// </summary>
        public const short BoldThreshold = 600;

        /// <summary>
        /// Values of the SetBkMode record: Transparent leaves the background behind text and
        /// hatches unpainted, Opaque fills it with the background color.
        /// </summary>
        public static class BackMode
        {
            public const short Transparent = 1;
            public const short Opaque = 2;
        }

        /// <summary>
        /// Brush style values of a WMF log brush; Null paints no fill, and Hatched takes its
        /// pattern from HatchStyle.
        /// </summary>
        public static class BrushStyle
        {
            public const short Solid = 0;
            public const short Null = 1;
            public const short Hatched = 2;
            public const short Pattern = 3;
            public const short Indexed = 4;
            public const short DIBPattern = 5;
            public const short DIBPatternPt = 6;
            public const short Pattern8x8 = 7;
            public const short DIBPattern8x8 = 8;
        }

        /// <summary>
        /// Polygon fill rules of SetPolyFillMode: Alternate fills by even-odd crossings, Winding
        /// fills every area with a nonzero winding number.
        /// </summary>
        public static class FillMode
        {
            public const short Alternate = 1;
            public const short Winding = 2;
        }

        public static class FontStyle
        {
            public const short Regular = 1;
            public const short Bold = 2;
            public const short Italic = 2;
            public const short Pattern = 3;
            public const short Indexed = 4;
            public const short DIBPattern = 5;
            public const short DIBPatternPt = 6;
            public const short Pattern8x8 = 7;
            public const short DIBPattern8x8 = 8;
        }

        /// <summary>
        /// Record function codes, the value in each WMF record header that names the drawing call
        /// the record holds.
        /// </summary>
        public static class Functions
        {
            public const short Arc = 0x0817;
            public const short Chord = 0x0830;
            public const short CreateBitmap = 0x06FE;
            public const short CreateBitmapIndirect = 0x02FD;
            public const short CreateBrushIndirect = 0x02FC;
            public const short CreateDIBPatternBrush = 0x0142;
            public const short CreateFontIndirect = 0x02FB;
            public const short CreatePalette = 0x00F7;
            public const short CreatePatternBrush = 0x01F9;
            public const short CreatePenIndirect = 0x02FA;
            public const short CreateRegion = 0x06FF;
            public const short DeleteObject = 0x01F0;
            public const short DibStretchBlt = 0x0B41;
            public const short Ellipse = 0x0418;
            public const short ExtTextOut = 0x0A32;
            public const short LineTo = 0x0213;
            public const short MoveTo = 0x0214;
            public const short OffsetWindowOrg = 0x020F;			
            public const short Pie = 0x081A;
            public const short Polygon = 0x0324;
            public const short Polyline = 0x0325;
            public const short PolyPolygon = 0x0538;
            public const short Rectangle = 0x041B;
            public const short RestoreDC = 0x0127;
            public const short RoundRect = 0x061C;
            public const short SaveDC = 0x001E;
            public const short SelectObject = 0x012D;
            public const short SetBkColor = 0x0201;
            public const short SetBkMode = 0x0102;
            public const short SetPixel = 0x041F;
            public const short SetPolyFillMode = 0x0106;
            public const short SetTextAlign = 0x012E;
            public const short SetTextCharExtra = 0x0108;
            public const short SetTextColor = 0x0209;
            public const short SetWindowExt = 0x020C;
            public const short SetWindowOrg = 0x020B;
            public const short StretchDIBits = 0x0F43;
            public const short TextOut = 0x0521;
        }

        /// <summary>
        /// Hatch patterns for a brush whose style is Hatched.
        /// </summary>
        public static class HatchStyle
        {
            public const short Horizontal = 0;
            public const short Vertical = 1;
            public const short ForwardDiagonal = 2;
            public const short BackwardDiagonal = 3;
            public const short Cross = 4;
            public const short DiagonalCross = 5;
        }

        /// <summary>
        /// Pen line styles; Null draws no line.
        /// </summary>
        public static class PenStyle
        {
            public const short Solid = 0;
            public const short Dash = 1;
            public const short Dot = 2;
            public const short DashDot = 3;
            public const short DashDotDot = 4;
            public const short Null = 5;
        }

        /// <summary>
        /// SetTextAlign bits, which combine bitwise, so some values share bits.
        /// </summary>
        public static class TextAlignment
        {
            public const short Position = 1;
		    public const short Right = 2;
		    /// <summary>
		    /// Center (6) contains the Right bit (2): 6 &amp; 2 = 2, so a test for Right alone also
		    /// matches centered text.
		    /// </summary>
		    public const short Center = 6;
		    public const short Bottom = 8;
		    /// <summary>
		    /// BaseLine (24) contains the Bottom bit (8): 24 &amp; 8 = 8, so a Bottom test alone
		    /// also matches baseline alignment.
		    /// </summary>
		    public const short BaseLine = 24;
        }

        /// <summary>
        /// Option bits of ExtTextOut records: Opaque fills the text rectangle with the background
        /// color, Clipped clips text to it, and both together give 6.
        /// </summary>
        public static class TextOut
        {
	        public const short Opaque = 2;
	        public const short Clipped = 4;
        }
    }
}
