/*
 * Builds the library color from a GDI+ color's alpha, red, green and blue.
 */
namespace Obmevel.Wrappers.GDIPlus
{
    public class Color : Obmevel.Graphics.Color
    {
        public Color(System.Drawing.Color color)
            : base(color.A, color.R, color.G, color.B)
        {
        }
    }
}
