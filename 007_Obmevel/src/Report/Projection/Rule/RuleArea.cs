/*
 * Draws a horizontal rule across the scene width with the rule's pen, inside a saved graphics
 * state.
 */
using Obmevel.Graphics;
using Obmevel.Utils.Geometry;


namespace Obmevel.Report.Projection.Rule
{
    class RuleArea : Area
    {
        private Obmevel.Report.Rule _rule;


        public RuleArea(Obmevel.Report.Rule rule)
        {
            _rule = rule;
        }


        public override void Draw(IGraphics graphics)
        {
            if (_width <= 0 || _height <= 0) return;

            graphics.SaveState();

            float xa = ClientToView(0, 0).X + _scene.Left;
            // The line is moved down by half the pen width so a thick stroke, which spreads to
            // both sides of its path, stays below the scene top. A 4-unit pen draws at scene top +
            // 2.
            float ya = ClientToView(0, 0).Y + _scene.Top + _rule.Pen.Width/2;
            float xb = xa + _scene.Width;
            float yb = ya;

            graphics.Pen = _rule.Pen;
            graphics.DrawLine(xa, ya, xb, yb);

            graphics.RestoreState();
        }
    }
}
