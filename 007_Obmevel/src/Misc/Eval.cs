/*
 * Draws "[evaluation version]" in 7-point dark-blue Arial at (5, 4), between StartHyperlink and
 * EndHyperlink so that only this text carries the link.
 */
using Obmevel.Graphics.Fonts;

using Obmevel.Graphics;

namespace Obmevel.Misc
{
  internal static class Eval
  {
    public static void Draw(IGraphics graphics)
    {
      graphics.Font = new Arial(7);
      graphics.Brush = Brushes.DarkBlue;
      graphics.CharSpacing = 0;
      graphics.StartHyperlink("http://www.reportvendor.example");
      graphics.DrawString(5, 4, "[evaluation version]");
      graphics.EndHyperlink();
    }
  }
}
