/*
 * Provides shared, read-only colour, brush and pen instances for a fixed set of names, each brush
 * and pen built from the Colors field of the same name. GetBrush maps a colour's string form back
 * to one of these shared brushes, so callers reuse an existing instance instead of making a new
 * one. Pens covers only six of the colours. Static field initializers run in textual order, so
 * each class sees the fields it depends on already set.
 */
namespace Obmevel.Graphics
{
    /// <summary>
    /// Named colours.
    /// </summary>
    public static class Colors
    {
        /// <summary>
        /// Values are packed as 0xAARRGGBB; Transparent is the only one with alpha zero, and every
        /// other colour here is opaque.
        /// </summary>
        public static readonly Color Transparent = new Color(0x00ffffff);
        public static readonly Color Black = new Color(0xff000000);
        public static readonly Color White = new Color(0xffffffff);
        public static readonly Color Red = new Color(0xffff0000);
        public static readonly Color Green = new Color(0xff008000);
        public static readonly Color Blue = new Color(0xff0000ff);
        public static readonly Color DarkBlue = new Color(0xff00008b);
        public static readonly Color Gray = new Color(0xff808080);
        public static readonly Color DarkGray = new Color(0xffa9a9a9);
        public static readonly Color LightGray = new Color(0xffd3d3d3);
        public static readonly Color Gainsboro = new Color(0xffdcdcdc);
        public static readonly Color WhiteSmoke = new Color(0xfff5f5f5);
        public static readonly Color SaddleBrown = new Color(0xff8b4513);
        public static readonly Color LightGoldenrodYellow = new Color(0xfffafad2);
    }

    /// <summary>
    /// Solid brushes of the named colours.
    /// </summary>
    public static class Brushes
    {
        /// <summary>
        /// Each brush is built from the Colors field of the same name, which is initialized before
        /// Brushes is used.
        /// </summary>
        public static readonly SolidColorBrush Black = new SolidColorBrush(Colors.Black);
        public static readonly SolidColorBrush White = new SolidColorBrush(Colors.White);
        public static readonly SolidColorBrush Red = new SolidColorBrush(Colors.Red);
        public static readonly SolidColorBrush Green = new SolidColorBrush(Colors.Green);
        public static readonly SolidColorBrush Blue = new SolidColorBrush(Colors.Blue);
        public static readonly SolidColorBrush DarkBlue = new SolidColorBrush(Colors.DarkBlue);
        public static readonly SolidColorBrush Gray = new SolidColorBrush(Colors.Gray);
        public static readonly SolidColorBrush DarkGray = new SolidColorBrush(Colors.DarkGray);
        public static readonly SolidColorBrush LightGray = new SolidColorBrush(Colors.LightGray);
        public static readonly SolidColorBrush Gainsboro = new SolidColorBrush(Colors.Gainsboro);
        public static readonly SolidColorBrush WhiteSmoke = new SolidColorBrush(Colors.WhiteSmoke);
        public static readonly SolidColorBrush SaddleBrown = new SolidColorBrush(Colors.SaddleBrown);
        public static readonly SolidColorBrush LightGoldenrodYellow = new SolidColorBrush(Colors.LightGoldenrodYellow);

        /// <summary>
        /// The lookup order for GetBrush. It has thirteen entries, one for each public brush above,
        /// and since their colours are all distinct, at most one can match. It is declared after
        /// those fields, so none of its entries is null.
        /// </summary>
        private static readonly SolidColorBrush[] All = { Black, White, Red, Green, Blue, DarkBlue, Gray, DarkGray, LightGray, Gainsboro, WhiteSmoke, SaddleBrown, LightGoldenrodYellow };

        /// <summary>
        /// The predefined brush whose color has this string form, or null.
        /// </summary>
        public static SolidColorBrush GetBrush(string color)
        {
            foreach (SolidColorBrush brush in All)
            {
                // An exact, case-sensitive comparison with Color.ToString, so only the #RRGGBB
                // form of these opaque colours matches. A name such as "Black", an #AARRGGBB
                // string or null returns null.
                if (brush.Color.ToString() == color)
                {
                    return brush;
                }
            }
            return null;
        }
    }

    /// <summary>
    /// One-point solid pens of the named colours.
    /// </summary>
    public static class Pens
    {
        /// <summary>
        /// Only six colours have pens; there is no Pens.Red, Pens.Blue and so on.
        /// </summary>
        public static readonly Pen Black = new Pen(Colors.Black);
        public static readonly Pen White = new Pen(Colors.White);
        public static readonly Pen Green = new Pen(Colors.Green);
        public static readonly Pen Gray = new Pen(Colors.Gray);
        public static readonly Pen DarkGray = new Pen(Colors.DarkGray);
        public static readonly Pen LightGray = new Pen(Colors.LightGray);
    }
}
